' Stand-in for Microsoft Excel's automation object model (Excel.Application, which CreateObject
' finds by its ProgId, and the workbooks, sheets and windows below it): only the members that
' ReportCreator's Excel report calls, early- or late-bound. Workbook files are read and written by
' NPOI (.xls and .xlsx); windows and the screen are plain state that the report reads back. Enum
' values are Excel's own constants. Ranges are in ExcelRange.vb, shapes and embedded objects in
' ExcelShapes.vb.

Namespace Microsoft.Office.Interop.Excel

    <ProgId("Excel.Application")>
    Public Class Application
        ' No screen here: these keep what is set.
        Public Property Visible As Boolean
        Public Property ScreenUpdating As Boolean = True
        Public Property DisplayAlerts As Boolean = True
        Public ReadOnly Property Workbooks As Workbooks

        Public Sub New()
            Workbooks = New Workbooks(Me)
        End Sub

        Public ReadOnly Property Application As Application
            Get
                Return Me
            End Get
        End Property

        ' The workbook last opened or activated whose window is not hidden.
        Public ReadOnly Property ActiveWorkbook As Workbook
            Get
                Return Workbooks.Books.LastOrDefault(Function(book) book.Window.Visible)
            End Get
        End Property

        Public ReadOnly Property ActiveWindow As Window
            Get
                Return ActiveWorkbook.Window
            End Get
        End Property

        Public ReadOnly Property ActiveSheet As Worksheet
            Get
                Return ActiveWorkbook.ActiveSheet
            End Get
        End Property

        Public ReadOnly Property Selection As Range
            Get
                Return ActiveSheet.CurrentSelection
            End Get
        End Property

        Public Function Range(ByVal Cell1 As Object, Optional ByVal Cell2 As Object = Nothing) As Range
            Return ActiveSheet.Range(Cell1, Cell2)
        End Function

        Public ReadOnly Property Columns As Range
            Get
                Return ActiveSheet.Columns
            End Get
        End Property

        Public Sub Quit()
            Workbooks.Books.Clear()
        End Sub
    End Class

    Public Class Window
        Public Property Visible As Boolean = True
    End Class

    Public Class Workbooks
        ' Open workbooks, the last activated one last.
        Friend ReadOnly Books As New List(Of Workbook)
        Private ReadOnly app As Application

        Friend Sub New(ByVal app As Application)
            Me.app = app
        End Sub

        Public Function Open(ByVal Filename As String, Optional ByVal UpdateLinks As Object = Nothing, Optional ByVal [ReadOnly] As Object = Nothing) As Workbook
            Return Activate(Read(app, Filename))
        End Function

        ' A new workbook holds one empty sheet, "Sheet1", and is written as .xls.
        Public Function Add() As Workbook
            Dim book As New HSSFWorkbook()
            book.CreateSheet("Sheet1")
            Return Activate(New Workbook(app, book))
        End Function

        ' The file is read whole, so it stays free to be saved over or deleted while open.
        Friend Shared Function Read(ByVal app As Application, ByVal filename As String) As Workbook
            Return New Workbook(app, WorkbookFactory.Create(New MemoryStream(File.ReadAllBytes(filename))))
        End Function

        Friend Function Activate(ByVal book As Workbook) As Workbook
            Books.Remove(book)
            Books.Add(book)
            Return book
        End Function
    End Class

    Public Class Workbook
        Friend ReadOnly App As Application
        Friend ReadOnly Book As IWorkbook
        Friend ReadOnly Window As New Window()
        ' Cell styles made by formatting or pasting, by what they were made from.
        Friend ReadOnly Styles As New Dictionary(Of String, ICellStyle)
        Private ReadOnly wrappers As New Dictionary(Of ISheet, Worksheet)
        Private active As Worksheet

        Friend Sub New(ByVal app As Application, ByVal book As IWorkbook)
            Me.App = app
            Me.Book = book
            Worksheets = New Sheets(Me)
        End Sub

        ' Worksheets(index or name), Count, Add() and For Each; Sheets is the same collection.
        Public ReadOnly Property Worksheets As Sheets

        Public ReadOnly Property Sheets As Sheets
            Get
                Return Worksheets
            End Get
        End Property

        Public ReadOnly Property ActiveSheet As Worksheet
            Get
                If active Is Nothing OrElse Book.GetSheetIndex(active.Sheet) < 0 Then active = Wrap(Book.GetSheetAt(Book.ActiveSheetIndex))
                Return active
            End Get
        End Property

        Friend Sub Activate(ByVal sheet As Worksheet)
            active = sheet
            App.Workbooks.Activate(Me)
        End Sub

        Friend Function Wrap(ByVal sheet As ISheet) As Worksheet
            If Not wrappers.ContainsKey(sheet) Then wrappers(sheet) = New Worksheet(Me, sheet)
            Return wrappers(sheet)
        End Function

        ' The format is HTML when FileFormat is xlHTML or the name ends in .htm or .html; otherwise
        ' the workbook's own format (.xls or .xlsx, as it was opened), as Excel keeps it without a
        ' FileFormat.
        Public Sub SaveAs(Optional ByVal Filename As Object = Nothing, Optional ByVal FileFormat As Object = Nothing, _
                          Optional ByVal AccessMode As XlSaveAsAccessMode = XlSaveAsAccessMode.xlNoChange)
            Dim name = CStr(Filename)
            If (FileFormat IsNot Nothing AndAlso CInt(FileFormat) = XlFileFormat.xlHTML) OrElse Path.GetExtension(name).ToLower().StartsWith(".htm") Then
                File.WriteAllText(name, Html())
                Return
            End If
            ' Only the active sheet is selected, so the file opens on it and with no sheets grouped.
            Dim index = Book.GetSheetIndex(ActiveSheet.Sheet)
            For i = 0 To Book.NumberOfSheets - 1
                Book.GetSheetAt(i).IsSelected = (i = index)
            Next
            Book.SetActiveSheet(index)
            Using output = File.Create(name)
                Book.Write(output)
            End Using
        End Sub

        ' One plain table a sheet, of the used range's displayed values.
        Private Function Html() As String
            Dim page As New System.Text.StringBuilder("<html><head><meta charset=""utf-8""></head><body>" & vbLf)
            For Each sheet As Worksheet In Worksheets
                page.Append("<h2>").Append(Net.WebUtility.HtmlEncode(sheet.Name)).Append("</h2>" & vbLf & "<table border=""1"">" & vbLf)
                Dim used = sheet.UsedRange
                For r = used.Row1 To used.Row2
                    page.Append("<tr>")
                    For c = used.Col1 To used.Col2
                        page.Append("<td>").Append(Net.WebUtility.HtmlEncode(Range.Text(sheet.GetCell(r, c, False)))).Append("</td>")
                    Next
                    page.Append("</tr>" & vbLf)
                Next
                page.Append("</table>" & vbLf)
            Next
            Return page.Append("</body></html>" & vbLf).ToString()
        End Function

        ' There is no printer here: nothing is printed.
        Public Sub PrintOut(Optional ByVal Preview As Object = Nothing, Optional ByVal ActivePrinter As Object = Nothing)
        End Sub

        Public Sub Close()
            App.Workbooks.Books.Remove(Me)
        End Sub
    End Class

    Public Class Sheets
        Implements IEnumerable

        Private ReadOnly owner As Workbook

        Friend Sub New(ByVal owner As Workbook)
            Me.owner = owner
        End Sub

        Public ReadOnly Property Count As Integer
            Get
                Return owner.Book.NumberOfSheets
            End Get
        End Property

        ' By 1-based index or by name, whatever its case; a missing name is error 9, as in Excel.
        Default Public ReadOnly Property Item(ByVal Index As Object) As Object
            Get
                If TypeOf Index Is String Then
                    For Each sheet As Worksheet In Me
                        If String.Equals(sheet.Name, CStr(Index), StringComparison.OrdinalIgnoreCase) Then Return sheet
                    Next
                    Throw New IndexOutOfRangeException("Subscript out of range: no sheet named """ & CStr(Index) & """")
                End If
                Return owner.Wrap(owner.Book.GetSheetAt(CInt(Index) - 1))
            End Get
        End Property

        ' The new sheet goes before the active one and becomes active, as in Excel.
        Public Function Add() As Worksheet
            Dim n = Count + 1
            While owner.Book.GetSheet("Sheet" & n) IsNot Nothing
                n += 1
            End While
            Dim before = owner.Book.GetSheetIndex(owner.ActiveSheet.Sheet)
            Dim sheet = owner.Book.CreateSheet("Sheet" & n)
            owner.Book.SetSheetOrder(sheet.SheetName, before)
            Dim added = owner.Wrap(sheet)
            added.Activate()
            Return added
        End Function

        ' A copy of the list, so a loop may delete the sheets it walks.
        Public Function GetEnumerator() As IEnumerator Implements IEnumerable.GetEnumerator
            Dim list As New List(Of Worksheet)
            For i = 0 To Count - 1
                list.Add(owner.Wrap(owner.Book.GetSheetAt(i)))
            Next
            Return list.GetEnumerator()
        End Function
    End Class

    Public Class Worksheet
        Friend ReadOnly Book As Workbook
        Friend ReadOnly Sheet As ISheet
        Friend Selection As Range
        ' The embedded objects placed on the sheet (see OLEObjects.Add).
        Friend ReadOnly Embedded As New List(Of Shape)

        Friend Sub New(ByVal book As Workbook, ByVal sheet As ISheet)
            Me.Book = book
            Me.Sheet = sheet
        End Sub

        Public Property Name As String
            Get
                Return Sheet.SheetName
            End Get
            Set(ByVal value As String)
                Book.Book.SetSheetName(Book.Book.GetSheetIndex(Sheet), value)
            End Set
        End Property

        Public Sub Activate()
            Book.Activate(Me)
        End Sub

        Public Sub [Select]()
            Activate()
        End Sub

        ' Excel keeps at least one sheet in a workbook.
        Public Sub Delete()
            If Book.Book.NumberOfSheets = 1 Then Throw New InvalidOperationException("A workbook must keep at least one sheet")
            Book.Book.RemoveSheetAt(Book.Book.GetSheetIndex(Sheet))
        End Sub

        ' The copy goes before or after the given sheet of the same workbook and becomes active.
        Public Sub Copy(Optional ByVal Before As Object = Nothing, Optional ByVal After As Object = Nothing)
            Dim copied = Book.Book.CloneSheet(Book.Book.GetSheetIndex(Sheet))
            Dim place = If(Before IsNot Nothing, Book.Book.GetSheetIndex(CType(Before, Worksheet).Sheet), _
                                                 Book.Book.GetSheetIndex(CType(After, Worksheet).Sheet) + 1)
            Book.Book.SetSheetOrder(copied.SheetName, place)
            Book.Wrap(copied).Activate()
        End Sub

        ' Pastes what Range.Copy took (values, formats and merged cells) at the selection's top-left.
        Public Sub Paste()
            CurrentSelection.PasteFrom(Excel.Range.Clipboard, 0)
        End Sub

        Friend ReadOnly Property CurrentSelection As Range
            Get
                Return If(Selection, Range("A1"))
            End Get
        End Property

        Public ReadOnly Property Cells As Range
            Get
                Return New Range(Me, 1, 1, MaxRow, MaxColumn)
            End Get
        End Property

        Public ReadOnly Property Rows As Range
            Get
                Return Cells.Rows
            End Get
        End Property

        Public ReadOnly Property Columns As Range
            Get
                Return Cells.Columns
            End Get
        End Property

        ' From the first to the last row and column that hold a cell, value or format; A1 when none.
        Public ReadOnly Property UsedRange As Range
            Get
                Dim r1 = 0, c1 = 0, r2 = 0, c2 = 0
                For Each row As IRow In Sheet
                    For Each cell In row.Cells
                        If r1 = 0 OrElse row.RowNum + 1 < r1 Then r1 = row.RowNum + 1
                        r2 = Math.Max(r2, row.RowNum + 1)
                        If c1 = 0 OrElse cell.ColumnIndex + 1 < c1 Then c1 = cell.ColumnIndex + 1
                        c2 = Math.Max(c2, cell.ColumnIndex + 1)
                    Next
                Next
                If r1 = 0 Then Return New Range(Me, 1, 1, 1, 1)
                Return New Range(Me, r1, c1, r2, c2)
            End Get
        End Property

        ' Range("B5:AA5"), Range("A1"), Range("3:3"), Range("A:C") or Range(cell, cell).
        Public Function Range(ByVal Cell1 As Object, Optional ByVal Cell2 As Object = Nothing) As Range
            If Cell2 IsNot Nothing Then
                Dim first = CType(Cell1, Range), last = CType(Cell2, Range)
                Return New Range(Me, Math.Min(first.Row1, last.Row1), Math.Min(first.Col1, last.Col1), Math.Max(first.Row2, last.Row2), Math.Max(first.Col2, last.Col2))
            End If
            If TypeOf Cell1 Is Range Then Return CType(Cell1, Range)
            Dim parts = CStr(Cell1).ToUpper().Split(":"c)
            Dim a = Excel.Range.Address(parts(0)), b = Excel.Range.Address(parts(parts.Length - 1))
            ' A part without a row number names whole columns, one without a letter whole rows.
            Return New Range(Me, If(a(0) = 0, 1, a(0)), If(a(1) = 0, 1, a(1)), If(b(0) = 0, MaxRow, b(0)), If(b(1) = 0, MaxColumn, b(1)))
        End Function

        ' Typed Object, as the report's early-bound code reaches the collection late-bound.
        Public ReadOnly Property Shapes As Object
            Get
                Return New Shapes(Me)
            End Get
        End Property

        Public ReadOnly Property OLEObjects As OLEObjects
            Get
                Return New OLEObjects(Me)
            End Get
        End Property

        Friend ReadOnly Property MaxRow As Integer
            Get
                Return Book.Book.SpreadsheetVersion.MaxRows
            End Get
        End Property

        Friend ReadOnly Property MaxColumn As Integer
            Get
                Return Book.Book.SpreadsheetVersion.MaxColumns
            End Get
        End Property

        ' Row r and column c count from 1.
        Friend Function GetCell(ByVal r As Integer, ByVal c As Integer, ByVal create As Boolean) As ICell
            Dim row = Sheet.GetRow(r - 1)
            If row Is Nothing AndAlso create Then row = Sheet.CreateRow(r - 1)
            If row Is Nothing Then Return Nothing
            Dim cell = row.GetCell(c - 1)
            If cell Is Nothing AndAlso create Then cell = row.CreateCell(c - 1)
            Return cell
        End Function

        ' Sizes and positions in points, as Excel gives them.
        Friend Function ColumnWidthPoints(ByVal c As Integer) As Double
            Return Sheet.GetColumnWidthInPixels(c - 1) * 0.75
        End Function

        Friend Function RowHeightPoints(ByVal r As Integer) As Double
            Dim row = Sheet.GetRow(r - 1)
            Return If(row Is Nothing, Sheet.DefaultRowHeightInPoints, row.HeightInPoints)
        End Function

        Friend Function ColumnLeft(ByVal c As Integer) As Double
            Dim x = 0.0
            For i = 1 To c - 1
                x += ColumnWidthPoints(i)
            Next
            Return x
        End Function

        Friend Function RowTop(ByVal r As Integer) As Double
            Dim y = 0.0
            For i = 1 To r - 1
                y += RowHeightPoints(i)
            Next
            Return y
        End Function

        ' The column that holds the point x, and where in it (0 to 1).
        Friend Function ColumnAt(ByVal x As Double, ByRef fraction As Double) As Integer
            Dim c = 1
            While x >= ColumnWidthPoints(c) AndAlso c < MaxColumn
                x -= ColumnWidthPoints(c)
                c += 1
            End While
            fraction = Math.Max(0, x) / ColumnWidthPoints(c)
            Return c
        End Function

        Friend Function RowAt(ByVal y As Double, ByRef fraction As Double) As Integer
            Dim r = 1
            While y >= RowHeightPoints(r) AndAlso r < MaxRow
                y -= RowHeightPoints(r)
                r += 1
            End While
            fraction = Math.Max(0, y) / RowHeightPoints(r)
            Return r
        End Function

        ' Merges the area, dropping the merges it overlaps, as a paste over them does.
        Friend Sub Merge(ByVal area As CellRangeAddress)
            For i = Sheet.NumMergedRegions - 1 To 0 Step -1
                If Sheet.GetMergedRegion(i).Intersects(area) Then Sheet.RemoveMergedRegion(i)
            Next
            Sheet.AddMergedRegion(area)
        End Sub
    End Class

    Public Enum Constants
        xlNone = -4142
    End Enum

    Public Enum XlSearchDirection
        xlNext = 1
        xlPrevious = 2
    End Enum

    Public Enum XlSearchOrder
        xlByRows = 1
        xlByColumns = 2
    End Enum

    Public Enum XlFindLookIn
        xlValues = -4163
    End Enum

    Public Enum XlLookAt
        xlPart = 2
    End Enum

    Public Enum XlBordersIndex
        xlDiagonalDown = 5
        xlDiagonalUp = 6
        xlEdgeLeft = 7
        xlEdgeTop = 8
        xlEdgeBottom = 9
        xlEdgeRight = 10
        xlInsideVertical = 11
        xlInsideHorizontal = 12
    End Enum

    Public Enum XlFileFormat
        xlHTML = 44
    End Enum

    Public Enum XlUnderlineStyle
        xlUnderlineStyleNone = -4142
    End Enum

    Public Enum XlSaveAsAccessMode
        xlNoChange = 1
    End Enum

    Public Enum XlDirection
        xlUp = -4162
        xlToLeft = -4159
    End Enum

    Public Enum XlPasteType
        xlPasteFormats = -4122
        xlPasteColumnWidths = 8
    End Enum

End Namespace
