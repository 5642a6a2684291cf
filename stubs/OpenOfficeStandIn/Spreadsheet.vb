' Stand-in for the OpenOffice/LibreOffice UNO automation bridge: Calc's spreadsheet document, its
' sheets, cells, cell ranges and cursors, over the table:table elements of a real .ods file's
' content.xml. Row and column numbers count from 0, as in UNO.

Namespace OpenOfficeStandIn

    Public Class SpreadsheetDocument
        Inherits OfficeDocument

        Private ReadOnly sheetList As Sheets

        Friend Sub New(ByVal parts As Dictionary(Of String, Byte()), ByVal content As XmlDocument)
            MyBase.New(parts, content)
            sheetList = New Sheets(Me, content.SelectSingleNode("//office:spreadsheet", Names))
            ' The first sheet is always made active here, whereas Calc opens a document on the
            ' sheet that its saved view settings name as active.
            Controller.ActiveSheet = sheetList.getByIndex(0)
        End Sub

        Public Function getSheets() As Sheets
            Return sheetList
        End Function

        Public ReadOnly Property Sheets As Sheets
            Get
                Return sheetList
            End Get
        End Property

        Protected Overrides Function HtmlBody() As String
            Dim page As New StringBuilder()
            For Each table In sheetList.List
                page.Append("<h2>").Append(Html(table.Name)).Append("</h2><table border=""1"">")
                For Each row In table.RowElements()
                    page.Append("<tr>")
                    For Each cell In Sheet.CellElements(row)
                        page.Append("<td>").Append(Html(TextOf(cell))).Append("</td>")
                    Next
                    page.Append("</tr>")
                Next
                page.Append("</table>")
            Next
            Return page.ToString()
        End Function
    End Class

    Public Class Sheets
        Private ReadOnly document As SpreadsheetDocument
        Private ReadOnly spreadsheet As XmlElement
        Friend ReadOnly List As New List(Of Sheet)

        Friend Sub New(ByVal document As SpreadsheetDocument, ByVal spreadsheet As XmlElement)
            Me.document = document
            Me.spreadsheet = spreadsheet
            For Each table As XmlElement In spreadsheet.SelectNodes("table:table", document.Names)
                List.Add(New Sheet(document, table))
            Next
        End Sub

        Public ReadOnly Property Count As Integer
            Get
                Return List.Count
            End Get
        End Property

        Public Function getCount() As Integer
            Return List.Count
        End Function

        Public Function getByIndex(ByVal index As Integer) As Sheet
            ' An index out of range throws ArgumentOutOfRangeException in this stub, unlike UNO's
            ' getByIndex, which throws IndexOutOfBoundsException.
            Return List(index)
        End Function

        Public Function getByName(ByVal name As String) As Sheet
            Dim found = List.FirstOrDefault(Function(s) s.Name = name)
            ' A missing name throws KeyNotFoundException in this stub, unlike UNO, which throws
            ' NoSuchElementException; removeByName, moveByName and copyByName throw the same way
            ' because they look the sheet up here.
            If found Is Nothing Then Throw New KeyNotFoundException("No sheet " & name)
            Return found
        End Function

        Default Public ReadOnly Property Item(ByVal name As String) As Sheet
            Get
                Return getByName(name)
            End Get
        End Property

        ' The copy goes before the sheet now at position destination.
        Public Sub copyByName(ByVal name As String, ByVal copyName As String, ByVal destination As Integer)
            Dim copy As New Sheet(document, getByName(name).Table.CloneNode(True))
            copy.Name = copyName
            Insert(copy, destination)
        End Sub

        Public Sub moveByName(ByVal name As String, ByVal destination As Integer)
            Dim sheet = getByName(name)
            Dim index = List.IndexOf(sheet)
            removeByName(name)
            Insert(sheet, If(destination > index, destination - 1, destination))
        End Sub

        Public Sub removeByName(ByVal name As String)
            Dim sheet = getByName(name)
            spreadsheet.RemoveChild(sheet.Table)
            List.Remove(sheet)
        End Sub

        Private Sub Insert(ByVal sheet As Sheet, ByVal index As Integer)
            index = Math.Min(index, List.Count)
            If index < List.Count Then
                spreadsheet.InsertBefore(sheet.Table, List(index).Table)
            Else
                spreadsheet.InsertAfter(sheet.Table, List.Last().Table)
            End If
            List.Insert(index, sheet)
        End Sub
    End Class

    Public Class Sheet
        Friend ReadOnly Document As SpreadsheetDocument
        Friend ReadOnly Table As XmlElement

        ' Repeated rows and cells are written out one by one, but for the blank ones that end the
        ' sheet or a row, which are dropped (a row keeps one cell).
        Friend Sub New(ByVal document As SpreadsheetDocument, ByVal table As XmlElement)
            Me.Document = document
            Me.Table = table
            Dim rows = RowElements()
            While rows.Count > 0 AndAlso CellElements(rows.Last()).All(AddressOf IsBlank)
                rows.Last().ParentNode.RemoveChild(rows.Last())
                rows.RemoveAt(rows.Count - 1)
            End While
            For Each row In rows
                Dim cells = CellElements(row)
                While cells.Count > 1 AndAlso IsBlank(cells.Last())
                    row.RemoveChild(cells.Last())
                    cells.RemoveAt(cells.Count - 1)
                End While
                If cells.Count > 0 AndAlso IsBlank(cells.Last()) Then cells.Last().RemoveAttribute("number-columns-repeated", OfficeDocument.NsTable)
                For Each cell In cells
                    Unrepeat(cell, "number-columns-repeated")
                Next
                Unrepeat(row, "number-rows-repeated")
            Next
        End Sub

        Private Shared Sub Unrepeat(ByVal element As XmlElement, ByVal attribute As String)
            Dim count = element.GetAttribute(attribute, OfficeDocument.NsTable)
            If count = "" Then Return
            element.RemoveAttribute(attribute, OfficeDocument.NsTable)
            For i = 2 To CInt(count)
                element.ParentNode.InsertAfter(element.CloneNode(True), element)
            Next
        End Sub

        Friend Shared Function IsBlank(ByVal cell As XmlElement) As Boolean
            Return cell Is Nothing OrElse Not (cell.HasChildNodes OrElse cell.HasAttribute("value-type", OfficeDocument.NsOffice) OrElse cell.HasAttribute("formula", OfficeDocument.NsTable))
        End Function

        Friend Function RowElements() As List(Of XmlElement)
            Return Table.SelectNodes(".//table:table-row", Document.Names).Cast(Of XmlElement).ToList()
        End Function

        Friend Shared Function CellElements(ByVal row As XmlElement) As List(Of XmlElement)
            Return row.ChildNodes.OfType(Of XmlElement).Where(Function(e) e.LocalName = "table-cell" OrElse e.LocalName = "covered-table-cell").ToList()
        End Function

        ' The cell's element, made (with the rows and cells before it) when create is set, else Nothing
        ' where the sheet has none.
        Friend Function CellElement(ByVal column As Integer, ByVal row As Integer, ByVal create As Boolean) As XmlElement
            Dim rows = RowElements()
            If row >= rows.Count AndAlso Not create Then Return Nothing
            While row >= rows.Count
                Dim newRow = Document.Content.CreateElement("table", "table-row", OfficeDocument.NsTable)
                If rows.Count = 0 Then Table.AppendChild(newRow) Else rows.Last().ParentNode.InsertAfter(newRow, rows.Last())
                rows.Add(newRow)
            End While
            Dim cells = CellElements(rows(row))
            If column >= cells.Count AndAlso Not create Then Return Nothing
            While column >= cells.Count
                cells.Add(rows(row).AppendChild(Document.Content.CreateElement("table", "table-cell", OfficeDocument.NsTable)))
            End While
            Return cells(column)
        End Function

        Friend Sub SetCellElement(ByVal column As Integer, ByVal row As Integer, ByVal element As XmlElement)
            Dim old = CellElement(column, row, True)
            old.ParentNode.ReplaceChild(Document.Content.ImportNode(element, True), old)
        End Sub

        ' From the first to the last row and column that hold a cell that is not blank.
        Friend Function UsedArea() As CellRangeAddress
            Dim used As New CellRangeAddress With {.Sheet = Index(), .StartColumn = Integer.MaxValue, .StartRow = Integer.MaxValue}
            Dim rows = RowElements()
            For row = 0 To rows.Count - 1
                Dim cells = CellElements(rows(row))
                For column = 0 To cells.Count - 1
                    If Not IsBlank(cells(column)) Then
                        used.StartColumn = Math.Min(used.StartColumn, column)
                        used.StartRow = Math.Min(used.StartRow, row)
                        used.EndColumn = Math.Max(used.EndColumn, column)
                        used.EndRow = Math.Max(used.EndRow, row)
                    End If
                Next
            Next
            If used.StartRow = Integer.MaxValue Then used.StartColumn = 0 : used.StartRow = 0
            Return used
        End Function

        Friend Function Index() As Integer
            Return Document.getSheets().List.IndexOf(Me)
        End Function

        ' The left edge of a column and the top of a row, from the column and row styles' sizes.
        Friend Function ColumnOffset(ByVal column As Integer) As Integer
            Dim offset = 0
            For Each definition As XmlElement In Table.SelectNodes(".//table:table-column", Document.Names)
                Dim repeated = definition.GetAttribute("number-columns-repeated", OfficeDocument.NsTable)
                For i = 1 To If(repeated = "", 1, CInt(repeated))
                    If column = 0 Then Return offset
                    offset += Document.StyleLength(definition.GetAttribute("style-name", OfficeDocument.NsTable), "column-width", 2258)
                    column -= 1
                Next
            Next
            Return offset + column * 2258
        End Function

        Friend Function RowOffset(ByVal row As Integer) As Integer
            Dim rows = RowElements()
            Return Enumerable.Range(0, row).Sum(Function(r) If(r < rows.Count, Document.StyleLength(rows(r).GetAttribute("style-name", OfficeDocument.NsTable), "row-height", 452), 452))
        End Function

        Public Property Name As String
            Get
                Return Table.GetAttribute("name", OfficeDocument.NsTable)
            End Get
            Set(ByVal value As String)
                Table.SetAttribute("name", OfficeDocument.NsTable, value)
            End Set
        End Property

        Public Function getCellByPosition(ByVal column As Integer, ByVal row As Integer) As Cell
            Return New Cell(Me, column, row)
        End Function

        ' "B5:AA5", "$A$1:$C$4" or one cell.
        Public Function getCellRangeByName(ByVal rangeName As String) As CellRange
            ' Only cell addresses are read in this stub; a named range, which Calc's
            ' getCellRangeByName also resolves, is not looked up.
            Dim corners = rangeName.Replace("$", "").Split(":"c)
            Dim first = CellAddress.Parse(corners(0)), last = CellAddress.Parse(corners.Last())
            Return New CellRange(Me, first.Column, first.Row, last.Column, last.Row)
        End Function

        Public Function createCursor() As SheetCursor
            Dim used = UsedArea()
            Return New SheetCursor(Me, 0, 0, used.EndColumn, used.EndRow)
        End Function

        Public Function createSearchDescriptor() As SearchDescriptor
            Return New SearchDescriptor()
        End Function

        ' The first cell, row by row, whose text holds the search string.
        Public Function findFirst(ByVal descriptor As SearchDescriptor) As Cell
            Dim rows = RowElements()
            For row = 0 To rows.Count - 1
                Dim cells = CellElements(rows(row))
                For column = 0 To cells.Count - 1
                    If descriptor.IndexIn(OfficeDocument.TextOf(cells(column))) >= 0 Then Return New Cell(Me, column, row)
                Next
            Next
            Return Nothing
        End Function

        Public Function getDrawPage() As DrawPage
            Return New DrawPage(Document, Table)
        End Function

        Public Function getRows() As TableRows
            Return New TableRows(Me)
        End Function

        Public ReadOnly Property Rows As TableRows
            Get
                Return New TableRows(Me)
            End Get
        End Property

        ' Copies the cells of source (on any sheet of the document) with their formats to destination.
        Public Sub copyRange(ByVal destination As CellAddress, ByVal source As CellRangeAddress)
            Dim from As New CellRange(Document.getSheets().getByIndex(source.Sheet), source.StartColumn, source.StartRow, source.EndColumn, source.EndRow)
            Call New CellRange(Document.getSheets().getByIndex(destination.Sheet), destination.Column, destination.Row, destination.Column, destination.Row).PasteCells(from.CopyCells())
        End Sub
    End Class

    Public Class TableRows
        Private ReadOnly sheet As Sheet

        Friend Sub New(ByVal sheet As Sheet)
            Me.sheet = sheet
        End Sub

        Public Sub removeByIndex(ByVal index As Integer, ByVal count As Integer)
            For Each row In sheet.RowElements().Skip(index).Take(count)
                row.ParentNode.RemoveChild(row)
            Next
        End Sub
    End Class

    Public Class CellRange
        Friend ReadOnly Sheet As Sheet
        Friend StartColumn, StartRow, EndColumn, EndRow As Integer

        Friend Sub New(ByVal sheet As Sheet, ByVal startColumn As Integer, ByVal startRow As Integer, ByVal endColumn As Integer, ByVal endRow As Integer)
            Me.Sheet = sheet
            Me.StartColumn = startColumn
            Me.StartRow = startRow
            Me.EndColumn = endColumn
            Me.EndRow = endRow
        End Sub

        Public Function getRangeAddress() As CellRangeAddress
            Return New CellRangeAddress With {.Sheet = Sheet.Index(), .StartColumn = StartColumn, .StartRow = StartRow, .EndColumn = EndColumn, .EndRow = EndRow}
        End Function

        ' Copies of the range's cells, row by row.
        Friend Function CopyCells() As XmlElement(,)
            Dim cells(EndRow - StartRow, EndColumn - StartColumn) As XmlElement
            For row = StartRow To EndRow
                For column = StartColumn To EndColumn
                    Dim cell = Sheet.CellElement(column, row, False)
                    cells(row - StartRow, column - StartColumn) = If(cell Is Nothing, Sheet.Document.Content.CreateElement("table", "table-cell", OfficeDocument.NsTable), cell.CloneNode(True))
                Next
            Next
            Return cells
        End Function

        ' Puts copied cells here, from the range's first cell on.
        Friend Sub PasteCells(ByVal cells As XmlElement(,))
            For row = 0 To cells.GetUpperBound(0)
                For column = 0 To cells.GetUpperBound(1)
                    Sheet.SetCellElement(StartColumn + column, StartRow + row, cells(row, column))
                Next
            Next
        End Sub
    End Class

    Public Class SheetCursor
        Inherits CellRange

        Friend Sub New(ByVal sheet As Sheet, ByVal startColumn As Integer, ByVal startRow As Integer, ByVal endColumn As Integer, ByVal endRow As Integer)
            MyBase.New(sheet, startColumn, startRow, endColumn, endRow)
        End Sub

        Public Sub gotoStartOfUsedArea(ByVal expand As Boolean)
            Dim used = Sheet.UsedArea()
            StartColumn = used.StartColumn
            StartRow = used.StartRow
            If Not expand Then EndColumn = StartColumn : EndRow = StartRow
        End Sub

        Public Sub gotoEndOfUsedArea(ByVal expand As Boolean)
            Dim used = Sheet.UsedArea()
            EndColumn = used.EndColumn
            EndRow = used.EndRow
            If Not expand Then StartColumn = EndColumn : StartRow = EndRow
        End Sub
    End Class

    Public Class Cell
        Inherits CellRange

        Friend Sub New(ByVal sheet As Sheet, ByVal column As Integer, ByVal row As Integer)
            MyBase.New(sheet, column, row, column, row)
        End Sub

        Private Function Element() As XmlElement
            Return Sheet.CellElement(StartColumn, StartRow, True)
        End Function

        Public Function getString() As String
            Return OfficeDocument.TextOf(Sheet.CellElement(StartColumn, StartRow, False))
        End Function

        ' Text cells give their text, number cells their value, formula cells their formula.
        Public Function getFormula() As String
            Dim cell = Sheet.CellElement(StartColumn, StartRow, False)
            If cell Is Nothing Then Return ""
            ' Only the leading of: is swapped, so references keep the file's bracketed form such
            ' as [.A1], whereas UNO's getFormula gives them in its own form such as A1.
            If cell.HasAttribute("formula", OfficeDocument.NsTable) Then Return cell.GetAttribute("formula", OfficeDocument.NsTable).Replace("of:=", "=")
            If cell.HasAttribute("value", OfficeDocument.NsOffice) Then Return cell.GetAttribute("value", OfficeDocument.NsOffice)
            Return getString()
        End Function

        ' An empty text leaves the cell blank.
        Public Sub setString(ByVal text As String)
            Dim cell = Clear()
            If text = "" Then Return
            cell.SetAttribute("value-type", OfficeDocument.NsOffice, "string")
            Write(cell, text)
        End Sub

        Public Sub setValue(ByVal value As Double)
            Dim cell = Clear()
            cell.SetAttribute("value-type", OfficeDocument.NsOffice, "float")
            cell.SetAttribute("value", OfficeDocument.NsOffice, value.ToString("R", CultureInfo.InvariantCulture))
            Write(cell, value.ToString(CultureInfo.InvariantCulture))
        End Sub

        ' The cell without its value, formula and paragraphs; its style and shapes stay.
        Private Function Clear() As XmlElement
            Dim cell = Element()
            For Each attribute In cell.Attributes.Cast(Of XmlAttribute).ToList()
                If attribute.NamespaceURI = OfficeDocument.NsOffice OrElse attribute.LocalName = "value-type" OrElse attribute.LocalName = "formula" Then cell.Attributes.Remove(attribute)
            Next
            For Each paragraph In cell.SelectNodes("text:p", Sheet.Document.Names).Cast(Of XmlNode).ToList()
                cell.RemoveChild(paragraph)
            Next
            Return cell
        End Function

        Private Sub Write(ByVal cell As XmlElement, ByVal text As String)
            For Each line In text.Split(CChar(vbLf))
                Dim paragraph = Sheet.Document.Content.CreateElement("text", "p", OfficeDocument.NsText)
                paragraph.InnerText = line
                cell.InsertBefore(paragraph, cell.SelectSingleNode("draw:*", Sheet.Document.Names))
            Next
        End Sub

        ''' <summary>
        ''' The colour can only be set in this stub; UNO's CharColor can also be read back.
        ''' </summary>
        Public WriteOnly Property CharColor As Integer
            Set(ByVal color As Integer)
                Dim cell = Element()
                cell.SetAttribute("style-name", OfficeDocument.NsTable, Sheet.Document.ColouredStyle(cell.GetAttribute("style-name", OfficeDocument.NsTable), "table-cell", color))
            End Set
        End Property

        Public ReadOnly Property Position As Point
            Get
                Return New Point With {.X = Sheet.ColumnOffset(StartColumn), .Y = Sheet.RowOffset(StartRow)}
            End Get
        End Property

        Public Function getCellAddress() As CellAddress
            Return New CellAddress With {.Sheet = Sheet.Index(), .Column = StartColumn, .Row = StartRow}
        End Function

        Public ReadOnly Property CellAddress As CellAddress
            Get
                Return getCellAddress()
            End Get
        End Property
    End Class

    Public Class CellAddress
        Public Property Sheet As Integer
        Public Property Column As Integer
        Public Property Row As Integer

        ' "B5" is column 1, row 4.
        Friend Shared Function Parse(ByVal reference As String) As CellAddress
            Dim letters = New String(reference.TakeWhile(AddressOf Char.IsLetter).ToArray()).ToUpperInvariant()
            Return New CellAddress With {
                .Column = letters.Aggregate(0, Function(n, c) n * 26 + AscW(c) - AscW("A"c) + 1) - 1,
                .Row = CInt(reference.Substring(letters.Length)) - 1}
        End Function
    End Class

    Public Class CellRangeAddress
        Public Property Sheet As Integer
        Public Property StartColumn As Integer
        Public Property StartRow As Integer
        Public Property EndColumn As Integer
        Public Property EndRow As Integer
    End Class

End Namespace
