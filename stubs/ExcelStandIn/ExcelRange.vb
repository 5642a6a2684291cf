' Stand-in for Microsoft Excel's automation object model: the Range object (cells, rows and
' columns of a sheet) with its Font, Interior and Borders, only as ReportCreator calls them, over
' NPOI's cells and cell styles. Find and Replace work as Excel's do on displayed values: * and ?
' wildcards (~ escapes), a part match (the only LookAt the report asks for), case ignored, by rows or
' by columns, next or previous, starting after the After cell and wrapping round.

Namespace Microsoft.Office.Interop.Excel

    Public Class Range
        ' What Copy took; shared like the system clipboard, so it pastes into another Excel.
        Friend Shared Clipboard As Range

        Friend ReadOnly Sheet As Worksheet
        Friend ReadOnly Row1, Col1, Row2, Col2 As Integer
        ' Rows gives the same cells, counted and indexed as rows; other ranges count columns.
        Private ReadOnly asRows As Boolean

        Friend Sub New(ByVal sheet As Worksheet, ByVal row1 As Integer, ByVal col1 As Integer, ByVal row2 As Integer, ByVal col2 As Integer, Optional ByVal asRows As Boolean = False)
            Me.Sheet = sheet
            Me.Row1 = row1
            Me.Col1 = col1
            Me.Row2 = row2
            Me.Col2 = col2
            Me.asRows = asRows
        End Sub

        Public ReadOnly Property Row As Integer
            Get
                Return Row1
            End Get
        End Property

        Public ReadOnly Property Column As Integer
            Get
                Return Col1
            End Get
        End Property

        ' The report counts only Rows and Columns.
        Public ReadOnly Property Count As Integer
            Get
                Return If(asRows, Row2 - Row1 + 1, Col2 - Col1 + 1)
            End Get
        End Property

        Public ReadOnly Property Rows As Range
            Get
                Return New Range(Sheet, Row1, Col1, Row2, Col2, True)
            End Get
        End Property

        Public ReadOnly Property Columns As Range
            Get
                Return New Range(Sheet, Row1, Col1, Row2, Col2)
            End Get
        End Property

        Public ReadOnly Property Cells As Range
            Get
                Return New Range(Sheet, Row1, Col1, Row2, Col2)
            End Get
        End Property

        ' Characters without a start and length: all of the text, so its Font is the cells' font.
        Public ReadOnly Property Characters As Range
            Get
                Return Me
            End Get
        End Property

        ' Cells(row, column) counts from the range's top-left cell, the column also by letters;
        ' Rows(i) takes the i-th row (the only single index the report gives); Rows("3:5") and
        ' Columns("A:C") name them on the sheet. Cells(row, column) = value sets the cell's value.
        Default Public Property Item(ByVal RowIndex As Object, Optional ByVal ColumnIndex As Object = Nothing) As Object
            Get
                If TypeOf RowIndex Is String AndAlso ColumnIndex Is Nothing Then Return Sheet.Range(RowIndex)
                Dim i = CInt(RowIndex)
                If ColumnIndex Is Nothing Then Return New Range(Sheet, Row1 + i - 1, Col1, Row1 + i - 1, Col2)
                Dim c = If(TypeOf ColumnIndex Is String, Address(CStr(ColumnIndex).ToUpper())(1), CInt(ColumnIndex))
                Return New Range(Sheet, Row1 + i - 1, Col1 + c - 1, Row1 + i - 1, Col1 + c - 1)
            End Get
            Set(ByVal value As Object)
                CType(Item(RowIndex, ColumnIndex), Range).Value = value
            End Set
        End Property

        ' The top-left cell's number, text or truth value; Nothing when empty. Setting a number (the
        ' report sets numbers or "") sets every cell of the range; "" or Nothing empties them and
        ' keeps their format.
        Public Property Value As Object
            Get
                Dim cell = Sheet.GetCell(Row1, Col1, False)
                If cell Is Nothing Then Return Nothing
                Select Case If(cell.CellType = CellType.Formula, cell.CachedFormulaResultType, cell.CellType)
                    Case CellType.Numeric : Return cell.NumericCellValue
                    Case CellType.String : Return cell.StringCellValue
                    Case CellType.Boolean : Return cell.BooleanCellValue
                End Select
                Return Nothing
            End Get
            Set(ByVal value As Object)
                For r = Row1 To Row2
                    For c = Col1 To Col2
                        Dim cell = Sheet.GetCell(r, c, True)
                        If value Is Nothing OrElse TypeOf value Is String AndAlso CStr(value) = "" Then
                            cell.SetCellType(CellType.Blank)
                        Else
                            cell.SetCellValue(CDbl(value))
                        End If
                    Next
                Next
            End Set
        End Property

        ' The top-left cell as typed: "=..." for a formula, a number in invariant form, else its text.
        Public ReadOnly Property Formula As String
            Get
                Dim cell = Sheet.GetCell(Row1, Col1, False)
                If cell Is Nothing Then Return ""
                If cell.CellType = CellType.Formula Then Return "=" & cell.CellFormula
                If cell.CellType = CellType.Numeric Then Return cell.NumericCellValue.ToString(CultureInfo.InvariantCulture)
                Return Text(cell)
            End Get
        End Property

        Private Shared ReadOnly Formatter As New DataFormatter()

        ' A cell's displayed value ("" for none).
        Friend Shared Function Text(ByVal cell As ICell) As String
            If cell Is Nothing Then Return ""
            Select Case If(cell.CellType = CellType.Formula, cell.CachedFormulaResultType, cell.CellType)
                Case CellType.String : Return cell.StringCellValue
                Case CellType.Numeric : Return If(cell.CellType = CellType.Formula, cell.NumericCellValue.ToString(CultureInfo.InvariantCulture), Formatter.FormatCellValue(cell))
                Case CellType.Boolean : Return If(cell.BooleanCellValue, "TRUE", "FALSE")
            End Select
            Return ""
        End Function

        ' "AB12" gives {12, 28}; a missing row or column part gives 0.
        Friend Shared Function Address(ByVal text As String) As Integer()
            Dim column = 0, row = 0
            For Each ch In text.Trim().Replace("$", "")
                If Char.IsLetter(ch) Then column = column * 26 + AscW(ch) - AscW("A"c) + 1 Else row = row * 10 + AscW(ch) - AscW("0"c)
            Next
            Return {row, column}
        End Function

        Friend Function ExistingCells() As List(Of ICell)
            Dim found As New List(Of ICell)
            For r = Math.Max(Row1, Sheet.Sheet.FirstRowNum + 1) To Math.Min(Row2, Sheet.Sheet.LastRowNum + 1)
                Dim row = Sheet.Sheet.GetRow(r - 1)
                If row Is Nothing Then Continue For
                For Each cell In row.Cells
                    If cell.ColumnIndex + 1 >= Col1 AndAlso cell.ColumnIndex + 1 <= Col2 Then found.Add(cell)
                Next
            Next
            Return found
        End Function

        Private Shared Function Pattern(ByVal what As String) As Regex
            Dim expression As New System.Text.StringBuilder()
            Dim i = 0
            While i < what.Length
                If what(i) = "~"c AndAlso i + 1 < what.Length Then
                    i += 1
                    expression.Append(Regex.Escape(what(i)))
                ElseIf what(i) = "*"c Then
                    expression.Append(".*")
                ElseIf what(i) = "?"c Then
                    expression.Append(".")
                Else
                    expression.Append(Regex.Escape(what(i)))
                End If
                i += 1
            End While
            Return New Regex(expression.ToString(), RegexOptions.IgnoreCase Or RegexOptions.Singleline)
        End Function

        ' The next (or previous) cell whose displayed value matches What, after the After cell (the
        ' range's top-left by default) in row or column order, wrapping round; Nothing when none.
        ' Empty cells never match.
        Public Function Find(Optional ByVal What As Object = Nothing, Optional ByVal After As Object = Nothing, _
                             Optional ByVal LookIn As Object = Nothing, Optional ByVal LookAt As Object = Nothing, _
                             Optional ByVal SearchOrder As Object = Nothing, Optional ByVal SearchDirection As Object = Nothing, _
                             Optional ByVal MatchCase As Object = Nothing, Optional ByVal SearchFormat As Object = Nothing) As Range
            Dim expression = Pattern(CStr(What))
            Dim byColumns = SearchOrder IsNot Nothing AndAlso CInt(SearchOrder) = XlSearchOrder.xlByColumns
            Dim previous = SearchDirection IsNot Nothing AndAlso CInt(SearchDirection) = XlSearchDirection.xlPrevious
            Dim start = If(After Is Nothing, Me, CType(After, Range))
            Dim startKey = Key(start.Row1, start.Col1, byColumns)
            Dim best As ICell = Nothing, wrapped As ICell = Nothing
            Dim bestKey, wrappedKey As Long
            For Each cell In ExistingCells()
                Dim shown = Text(cell)
                If shown = "" OrElse Not expression.IsMatch(shown) Then Continue For
                Dim k = Key(cell.RowIndex + 1, cell.ColumnIndex + 1, byColumns)
                If previous Then
                    If k < startKey AndAlso (best Is Nothing OrElse k > bestKey) Then best = cell : bestKey = k
                    If wrapped Is Nothing OrElse k > wrappedKey Then wrapped = cell : wrappedKey = k
                Else
                    If k > startKey AndAlso (best Is Nothing OrElse k < bestKey) Then best = cell : bestKey = k
                    If wrapped Is Nothing OrElse k < wrappedKey Then wrapped = cell : wrappedKey = k
                End If
            Next
            Dim found = If(best, wrapped)
            If found Is Nothing Then Return Nothing
            Return New Range(Sheet, found.RowIndex + 1, found.ColumnIndex + 1, found.RowIndex + 1, found.ColumnIndex + 1)
        End Function

        Private Shared Function Key(ByVal r As Integer, ByVal c As Integer, ByVal byColumns As Boolean) As Long
            Return If(byColumns, CLng(c) * 10000000 + r, CLng(r) * 100000 + c)
        End Function

        ' Replaces every part of the range's cells that matches What (wildcards as in Find), in the
        ' formula of a formula cell; True when a cell changed. The result is kept as text, and a
        ' cell that the replacement leaves as it was is not touched.
        Public Function Replace(ByVal What As Object, ByVal Replacement As Object) As Boolean
            Dim expression = Pattern(CStr(What))
            Dim changed = False
            Dim literal As MatchEvaluator = Function(m) CStr(If(Replacement, ""))
            For Each cell In ExistingCells()
                Dim before = If(cell.CellType = CellType.Formula, cell.CellFormula, Text(cell))
                Dim after = expression.Replace(before, literal)
                If before = "" OrElse after = before Then Continue For
                If cell.CellType = CellType.Formula Then
                    cell.SetCellFormula(after)
                ElseIf after = "" Then
                    cell.SetCellType(CellType.Blank)
                Else
                    cell.SetCellValue(after)
                End If
                changed = True
            Next
            Return changed
        End Function

        Public ReadOnly Property Font As Font
            Get
                Return New Font(Me)
            End Get
        End Property

        Public ReadOnly Property Interior As Interior
            Get
                Return New Interior(Me)
            End Get
        End Property

        Public Function Borders(ByVal Index As Object) As Border
            Return New Border(Me, CInt(Index))
        End Function

        ' Gives each cell of the range a style like its own, changed by apply; styles are made once
        ' for each style and change.
        Friend Sub Restyle(ByVal change As String, ByVal apply As Action(Of ICellStyle, IFont), Optional ByVal cells As IEnumerable(Of ICell) = Nothing)
            Dim book = Sheet.Book.Book
            For Each cell In If(cells, ExistingCells())
                Dim key = cell.CellStyle.Index & "|" & change
                Dim style As ICellStyle = Nothing
                If Not Sheet.Book.Styles.TryGetValue(key, style) Then
                    style = book.CreateCellStyle()
                    style.CloneStyleFrom(cell.CellStyle)
                    Dim old = cell.CellStyle.GetFont(book), font = book.CreateFont()
                    font.FontName = old.FontName
                    font.FontHeight = old.FontHeight
                    font.IsBold = old.IsBold
                    font.IsItalic = old.IsItalic
                    font.IsStrikeout = old.IsStrikeout
                    font.Underline = old.Underline
                    font.TypeOffset = old.TypeOffset
                    font.Color = old.Color
                    apply(style, font)
                    style.SetFont(font)
                    Sheet.Book.Styles(key) = style
                End If
                cell.CellStyle = style
            Next
        End Sub

        Public Property RowHeight As Double
            Get
                Return Sheet.RowHeightPoints(Row1)
            End Get
            Set(ByVal value As Double)
                For r = Row1 To Row2
                    Dim row = If(Sheet.Sheet.GetRow(r - 1), Sheet.Sheet.CreateRow(r - 1))
                    row.HeightInPoints = CSng(value)
                Next
            End Set
        End Property

        ' In characters of the standard font, as Excel counts it.
        Public Property ColumnWidth As Double
            Get
                Return Sheet.Sheet.GetColumnWidth(Col1 - 1) / 256
            End Get
            Set(ByVal value As Double)
                For c = Col1 To Col2
                    Sheet.Sheet.SetColumnWidth(c - 1, Math.Min(255, value) * 256)
                Next
            End Set
        End Property

        Public ReadOnly Property Left As Double
            Get
                Return Sheet.ColumnLeft(Col1)
            End Get
        End Property

        Public ReadOnly Property Top As Double
            Get
                Return Sheet.RowTop(Row1)
            End Get
        End Property

        Public Sub [Select]()
            Sheet.Activate()
            Sheet.Selection = Me
        End Sub

        Public Sub Copy()
            Clipboard = Me
        End Sub

        Public Sub PasteSpecial(Optional ByVal Paste As Object = Nothing, Optional ByVal Operation As Object = Nothing, _
                                Optional ByVal SkipBlanks As Object = Nothing, Optional ByVal Transpose As Object = Nothing)
            PasteFrom(Clipboard, CInt(Paste))
        End Sub

        ' Puts the source's cells at this range's top-left: what = 0 everything (values, formats,
        ' merged cells; a source cell that does not exist empties its target), xlPasteFormats the
        ' formats, xlPasteColumnWidths the widths.
        Friend Sub PasteFrom(ByVal source As Range, ByVal what As Integer)
            Dim used = source.Sheet.UsedRange
            Dim lastRow = Math.Min(source.Row2, used.Row2), lastCol = Math.Min(source.Col2, used.Col2)
            Dim dr = Row1 - source.Row1, dc = Col1 - source.Col1
            If what = XlPasteType.xlPasteColumnWidths Then
                For c = source.Col1 To lastCol
                    Sheet.Sheet.SetColumnWidth(c + dc - 1, source.Sheet.Sheet.GetColumnWidth(c - 1))
                Next
                Return
            End If
            For r = source.Row1 To lastRow
                For c = source.Col1 To lastCol
                    Dim from = source.Sheet.GetCell(r, c, False)
                    If from Is Nothing Then
                        Dim target = Sheet.GetCell(r + dr, c + dc, False)
                        If what = 0 AndAlso target IsNot Nothing Then target.Row.RemoveCell(target)
                        Continue For
                    End If
                    Dim into = Sheet.GetCell(r + dr, c + dc, True)
                    into.CellStyle = ImportStyle(from.CellStyle, source.Sheet.Book)
                    If what = 0 Then CopyValue(from, into)
                Next
            Next
            If what <> 0 Then Return
            For i = 0 To source.Sheet.Sheet.NumMergedRegions - 1
                Dim m = source.Sheet.Sheet.GetMergedRegion(i)
                If m.FirstRow + 1 >= source.Row1 AndAlso m.LastRow + 1 <= lastRow AndAlso m.FirstColumn + 1 >= source.Col1 AndAlso m.LastColumn + 1 <= lastCol Then
                    Sheet.Merge(New CellRangeAddress(m.FirstRow + dr, m.LastRow + dr, m.FirstColumn + dc, m.LastColumn + dc))
                End If
            Next
        End Sub

        ' A style of another workbook is copied into this one once. Styles do not cross between an
        ' .xls and an .xlsx workbook: the cell then keeps the default style.
        Private Function ImportStyle(ByVal style As ICellStyle, ByVal from As Workbook) As ICellStyle
            If from Is Sheet.Book Then Return style
            Dim key = "from " & System.Runtime.CompilerServices.RuntimeHelpers.GetHashCode(from.Book) & "|" & style.Index
            Dim copied As ICellStyle = Nothing
            If Not Sheet.Book.Styles.TryGetValue(key, copied) Then
                copied = Sheet.Book.Book.CreateCellStyle()
                If from.Book.GetType() Is Sheet.Book.Book.GetType() Then copied.CloneStyleFrom(style)
                Sheet.Book.Styles(key) = copied
            End If
            Return copied
        End Function

        Private Shared Sub CopyValue(ByVal from As ICell, ByVal into As ICell)
            Select Case from.CellType
                Case CellType.Numeric : into.SetCellValue(from.NumericCellValue)
                Case CellType.String : into.SetCellValue(from.StringCellValue)
                Case CellType.Boolean : into.SetCellValue(from.BooleanCellValue)
                Case CellType.Formula : into.SetCellFormula(from.CellFormula)
                Case Else : into.SetCellType(CellType.Blank)
            End Select
        End Sub

        ' Whole rows move the rows below up; whole columns move the columns to the right left.
        Public Sub Delete(Optional ByVal Shift As Object = Nothing)
            Dim sh = Sheet.Sheet
            If Col1 = 1 AndAlso Col2 = Sheet.MaxColumn Then
                For r = Row1 To Math.Min(Row2, sh.LastRowNum + 1)
                    Dim row = sh.GetRow(r - 1)
                    If row IsNot Nothing Then sh.RemoveRow(row)
                Next
                For i = sh.NumMergedRegions - 1 To 0 Step -1
                    If sh.GetMergedRegion(i).FirstRow + 1 >= Row1 AndAlso sh.GetMergedRegion(i).LastRow + 1 <= Row2 Then sh.RemoveMergedRegion(i)
                Next
                If sh.LastRowNum + 1 > Row2 Then sh.ShiftRows(Row2, sh.LastRowNum, Row1 - Row2 - 1)
            ElseIf Row1 = 1 AndAlso Row2 = Sheet.MaxRow Then
                Dim n = Col2 - Col1 + 1
                For Each row As IRow In sh
                    For Each cell In row.Cells.ToList()
                        If cell.ColumnIndex + 1 > Col2 Then
                            Dim moved = row.CreateCell(cell.ColumnIndex - n)
                            moved.CellStyle = cell.CellStyle
                            CopyValue(cell, moved)
                        End If
                        If cell.ColumnIndex + 1 >= Col1 Then row.RemoveCell(cell)
                    Next
                Next
            Else
                Throw New NotSupportedException("Only whole rows or whole columns are deleted")
            End If
        End Sub

        Public Sub ClearContents()
            For Each cell In ExistingCells()
                cell.SetCellType(CellType.Blank)
            Next
        End Sub
    End Class

    ' Font.Color is an RGB value as VB's RGB() makes it (red in the low byte); in an .xls workbook
    ' it becomes the palette's nearest colour, as Excel does there.
    Public Class Font
        Private ReadOnly owner As Range

        Friend Sub New(ByVal owner As Range)
            Me.owner = owner
        End Sub

        Public WriteOnly Property Color As Integer
            Set(ByVal value As Integer)
                Dim rgb = {CByte(value And &HFF), CByte((value >> 8) And &HFF), CByte((value >> 16) And &HFF)}
                owner.Restyle("color " & value, Sub(style, font)
                                                    Dim book = TryCast(owner.Sheet.Book.Book, HSSFWorkbook)
                                                    If book Is Nothing Then
                                                        CType(font, XSSFFont).SetColor(New XSSFColor(rgb))
                                                    Else
                                                        font.Color = book.GetCustomPalette().FindSimilarColor(rgb(0), rgb(1), rgb(2)).Indexed
                                                    End If
                                                End Sub)
            End Set
        End Property

        ' 1 to 56 are the palette's colours; anything else is the automatic colour.
        Public WriteOnly Property ColorIndex As Integer
            Set(ByVal value As Integer)
                owner.Restyle("colorindex " & value, Sub(style, font) font.Color = If(value >= 1 AndAlso value <= 56, CShort(value + 7), IndexedColors.Automatic.Index))
            End Set
        End Property

        Public WriteOnly Property Bold As Boolean
            Set(ByVal value As Boolean)
                owner.Restyle("bold " & value, Sub(style, font) font.IsBold = value)
            End Set
        End Property

        Public WriteOnly Property Italic As Boolean
            Set(ByVal value As Boolean)
                owner.Restyle("italic " & value, Sub(style, font) font.IsItalic = value)
            End Set
        End Property

        Public WriteOnly Property Underline As Integer
            Set(ByVal value As Integer)
                owner.Restyle("underline " & value, Sub(style, font) font.Underline = If(value = XlUnderlineStyle.xlUnderlineStyleNone, FontUnderlineType.None, FontUnderlineType.Single))
            End Set
        End Property
    End Class

    Public Class Interior
        Private ReadOnly owner As Range

        Friend Sub New(ByVal owner As Range)
            Me.owner = owner
        End Sub

        ' xlNone takes the fill away; 1 to 56 fill with that palette colour.
        Public WriteOnly Property ColorIndex As Integer
            Set(ByVal value As Integer)
                owner.Restyle("fill " & value, Sub(style, font)
                                                   If value >= 1 AndAlso value <= 56 Then
                                                       style.FillForegroundColor = CShort(value + 7)
                                                       style.FillPattern = FillPattern.SolidForeground
                                                   Else
                                                       style.FillPattern = FillPattern.NoFill
                                                   End If
                                               End Sub)
            End Set
        End Property
    End Class

    ' One of a range's borders: an outer edge, the lines inside, or a diagonal of each cell.
    Public Class Border
        Private ReadOnly owner As Range
        Private ReadOnly index As Integer

        Friend Sub New(ByVal owner As Range, ByVal index As Integer)
            Me.owner = owner
            Me.index = index
        End Sub

        ' Reads the top-left cell: xlNone, or 1 (xlContinuous) for a line of any kind. Setting
        ' xlNone takes the line away, anything else draws a thin line.
        Public Property LineStyle As Integer
            Get
                Dim cell = owner.Sheet.GetCell(owner.Row1, owner.Col1, False)
                If cell IsNot Nothing Then
                    For Each side In Sides(cell)
                        If HasLine(cell.CellStyle, side) Then Return 1
                    Next
                End If
                Return Constants.xlNone
            End Get
            Set(ByVal value As Integer)
                Dim line = If(value = Constants.xlNone, BorderStyle.None, BorderStyle.Thin)
                For Each cell In owner.ExistingCells()
                    Dim these = Sides(cell)
                    If these = "" Then Continue For
                    owner.Restyle("border " & these & line, Sub(style, font)
                                                                 For Each side In these
                                                                     SetLine(style, side, line)
                                                                 Next
                                                             End Sub, {cell})
                Next
            End Set
        End Property

        ' The cell's sides that this border is: Left, Right, Top, Bottom, Down or Up diagonal.
        Private Function Sides(ByVal cell As ICell) As String
            Dim r = cell.RowIndex + 1, c = cell.ColumnIndex + 1
            Select Case index
                Case XlBordersIndex.xlEdgeLeft : Return If(c = owner.Col1, "L", "")
                Case XlBordersIndex.xlEdgeRight : Return If(c = owner.Col2, "R", "")
                Case XlBordersIndex.xlEdgeTop : Return If(r = owner.Row1, "T", "")
                Case XlBordersIndex.xlEdgeBottom : Return If(r = owner.Row2, "B", "")
                Case XlBordersIndex.xlInsideVertical : Return If(c > owner.Col1, "L", "") & If(c < owner.Col2, "R", "")
                Case XlBordersIndex.xlInsideHorizontal : Return If(r > owner.Row1, "T", "") & If(r < owner.Row2, "B", "")
                Case XlBordersIndex.xlDiagonalDown : Return "D"
                Case XlBordersIndex.xlDiagonalUp : Return "U"
            End Select
            Return ""
        End Function

        Private Shared Function HasLine(ByVal style As ICellStyle, ByVal side As Char) As Boolean
            Select Case side
                Case "L"c : Return style.BorderLeft <> BorderStyle.None
                Case "R"c : Return style.BorderRight <> BorderStyle.None
                Case "T"c : Return style.BorderTop <> BorderStyle.None
                Case "B"c : Return style.BorderBottom <> BorderStyle.None
                Case "D"c : Return style.BorderDiagonal = BorderDiagonal.Backward OrElse style.BorderDiagonal = BorderDiagonal.Both
            End Select
            Return style.BorderDiagonal = BorderDiagonal.Forward OrElse style.BorderDiagonal = BorderDiagonal.Both
        End Function

        Private Shared Sub SetLine(ByVal style As ICellStyle, ByVal side As Char, ByVal line As BorderStyle)
            Select Case side
                Case "L"c : style.BorderLeft = line
                Case "R"c : style.BorderRight = line
                Case "T"c : style.BorderTop = line
                Case "B"c : style.BorderBottom = line
                Case Else
                    ' The down diagonal runs from top-left (backward), the up one from bottom-left.
                    Dim down = HasLine(style, "D"c), up = HasLine(style, "U"c)
                    If side = "D"c Then down = line <> BorderStyle.None Else up = line <> BorderStyle.None
                    style.BorderDiagonal = If(down, If(up, BorderDiagonal.Both, BorderDiagonal.Backward), If(up, BorderDiagonal.Forward, BorderDiagonal.None))
                    If down OrElse up Then style.BorderDiagonalLineStyle = BorderStyle.Thin
            End Select
        End Sub
    End Class

End Namespace
