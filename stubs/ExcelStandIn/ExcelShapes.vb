' Stand-in for Microsoft Excel's automation object model: a sheet's Shapes (drawn shapes and
' pictures) and OLEObjects (embedded workbooks), only as ReportCreator calls them. Drawn shapes
' and pictures are NPOI's shapes of the sheet's drawing (.xls or .xlsx), placed in points as Excel
' gives them. There is no OLE: an embedded workbook is placed as its cells (see
' OLEObjects.Add), and its object only keeps the position and size that the report reads back.

Namespace Microsoft.Office.Interop.Excel

    Public Class Shapes
        Private ReadOnly sheet As Worksheet

        Friend Sub New(ByVal sheet As Worksheet)
            Me.sheet = sheet
        End Sub

        ' The sheet's drawn shapes in drawing order, then its embedded objects.
        Private Function List() As List(Of Shape)
            Dim found As New List(Of Shape)
            Dim drawing = sheet.Sheet.DrawingPatriarch
            If TypeOf drawing Is HSSFPatriarch Then found.AddRange(CType(drawing, HSSFPatriarch).Children.Select(Function(drawn) New Shape(sheet, drawn)))
            If TypeOf drawing Is XSSFDrawing Then found.AddRange(CType(drawing, XSSFDrawing).GetShapes().Select(Function(drawn) New Shape(sheet, drawn)))
            found.AddRange(sheet.Embedded)
            Return found
        End Function

        Public ReadOnly Property Count As Integer
            Get
                Return List().Count
            End Get
        End Property

        Default Public ReadOnly Property Item(ByVal Index As Object) As Shape
            Get
                Return List()(CInt(Index) - 1)
            End Get
        End Property

        ' The picture file goes in as it is when PNG or JPEG, else turned into PNG; Left, Top,
        ' Width and Height are in points, and a Width or Height of -1 keeps the file's own size.
        Public Function AddPicture(ByVal Filename As String, ByVal LinkToFile As Object, ByVal SaveWithDocument As Object, _
                                   ByVal Left As Double, ByVal Top As Double, ByVal Width As Double, ByVal Height As Double) As Shape
            Dim data = File.ReadAllBytes(Filename)
            Dim type = PictureType.PNG
            If data(0) = &HFF AndAlso data(1) = &HD8 Then
                type = PictureType.JPEG
            ElseIf data(0) <> &H89 OrElse data(1) <> &H50 Then
                Using image = System.Drawing.Image.FromStream(New MemoryStream(data)), png As New MemoryStream()
                    image.Save(png, System.Drawing.Imaging.ImageFormat.Png)
                    data = png.ToArray()
                End Using
            End If
            If Width < 0 OrElse Height < 0 Then
                Using image = System.Drawing.Image.FromStream(New MemoryStream(data))
                    If Width < 0 Then Width = image.Width * 72 / image.HorizontalResolution
                    If Height < 0 Then Height = image.Height * 72 / image.VerticalResolution
                End Using
            End If
            Dim drawing = If(sheet.Sheet.DrawingPatriarch, sheet.Sheet.CreateDrawingPatriarch())
            Dim picture As New Shape(sheet, CType(drawing.CreatePicture(drawing.CreateAnchor(0, 0, 0, 0, 0, 0, 0, 0), sheet.Book.Book.AddPicture(data, type)), IShape))
            picture.Place(Left, Top, Width, Height)
            Return picture
        End Function
    End Class

    Public Class Shape
        Private ReadOnly sheet As Worksheet
        ' The drawn shape (HSSF or XSSF) and its anchor; Nothing for an embedded object, which keeps its box itself.
        Private ReadOnly drawn As IShape
        Private ReadOnly anchor As IClientAnchor
        Private kept As Double()

        Friend Sub New(ByVal sheet As Worksheet, ByVal drawn As IShape)
            Me.sheet = sheet
            Me.drawn = drawn
            anchor = CType(If(TypeOf drawn Is XSSFShape, CType(drawn, XSSFShape).GetAnchor(), drawn.Anchor), IClientAnchor)
        End Sub

        Friend Sub New(ByVal sheet As Worksheet, ByVal name As String, ByVal box As Double())
            Me.sheet = sheet
            Me.Name = name
            kept = box
        End Sub

        Public Property Name As String

        ' Excel's ShapeRange.Line.Visible: kept, nothing is drawn for it here.
        Public ReadOnly Property ShapeRange As Shape
            Get
                Return Me
            End Get
        End Property

        Public ReadOnly Property Line As New LineFormat()

        Public Property Left As Double
            Get
                Return Box()(0)
            End Get
            Set(ByVal value As Double)
                Place(value, Top, Width, Height)
            End Set
        End Property

        Public Property Top As Double
            Get
                Return Box()(1)
            End Get
            Set(ByVal value As Double)
                Place(Left, value, Width, Height)
            End Set
        End Property

        Public Property Width As Double
            Get
                Return Box()(2)
            End Get
            Set(ByVal value As Double)
                Place(Left, Top, value, Height)
            End Set
        End Property

        Public Property Height As Double
            Get
                Return Box()(3)
            End Get
            Set(ByVal value As Double)
                Place(Left, Top, Width, value)
            End Set
        End Property

        ' Left, top, width and height in points, from the cells that the shape's anchor names.
        Private Function Box() As Double()
            If drawn Is Nothing Then Return kept
            Dim a = anchor
            Dim x1 = sheet.ColumnLeft(a.Col1 + 1) + a.Dx1 / Units(1024, sheet.ColumnWidthPoints(a.Col1 + 1)) * sheet.ColumnWidthPoints(a.Col1 + 1)
            Dim y1 = sheet.RowTop(a.Row1 + 1) + a.Dy1 / Units(256, sheet.RowHeightPoints(a.Row1 + 1)) * sheet.RowHeightPoints(a.Row1 + 1)
            Dim x2 = sheet.ColumnLeft(a.Col2 + 1) + a.Dx2 / Units(1024, sheet.ColumnWidthPoints(a.Col2 + 1)) * sheet.ColumnWidthPoints(a.Col2 + 1)
            Dim y2 = sheet.RowTop(a.Row2 + 1) + a.Dy2 / Units(256, sheet.RowHeightPoints(a.Row2 + 1)) * sheet.RowHeightPoints(a.Row2 + 1)
            Return {x1, y1, x2 - x1, y2 - y1}
        End Function

        ' The anchor units across a cell of that size (points): an .xls anchor cuts its cell into parts
        ' (1024 across, 256 down), an .xlsx one counts EMU, 12700 a point.
        Private Function Units(ByVal parts As Integer, ByVal size As Double) As Double
            Return If(TypeOf drawn Is HSSFShape, parts, size * NPOI.Util.Units.EMU_PER_POINT)
        End Function

        Friend Sub Place(ByVal x As Double, ByVal y As Double, ByVal w As Double, ByVal h As Double)
            If drawn Is Nothing Then
                kept = {x, y, w, h}
                Return
            End If
            Dim a = anchor
            Dim f As Double
            a.Col1 = sheet.ColumnAt(x, f) - 1 : a.Dx1 = CInt(f * Units(1023, sheet.ColumnWidthPoints(a.Col1 + 1)))
            a.Row1 = sheet.RowAt(y, f) - 1 : a.Dy1 = CInt(f * Units(255, sheet.RowHeightPoints(a.Row1 + 1)))
            a.Col2 = sheet.ColumnAt(x + w, f) - 1 : a.Dx2 = CInt(f * Units(1023, sheet.ColumnWidthPoints(a.Col2 + 1)))
            a.Row2 = sheet.RowAt(y + h, f) - 1 : a.Dy2 = CInt(f * Units(255, sheet.RowHeightPoints(a.Row2 + 1)))
        End Sub

        Public Sub [Select]()
            sheet.Activate()
        End Sub

        ' An .xlsx shape goes with its anchor from the drawing's XML.
        Public Sub Delete()
            If drawn Is Nothing Then
                sheet.Embedded.Remove(Me)
            ElseIf TypeOf drawn Is HSSFShape Then
                CType(sheet.Sheet.DrawingPatriarch, HSSFPatriarch).RemoveShape(CType(drawn, HSSFShape))
            Else
                CType(drawn, XSSFShape).GetDrawing().GetCTDrawing().CellAnchors.Remove(CType(drawn, XSSFShape).cellanchor)
            End If
        End Sub

        ' Only pictures turn on an .xlsx sheet (the report turns no other shape), by 60000ths of a degree.
        Public Sub IncrementRotation(ByVal Increment As Double)
            If TypeOf drawn Is HSSFShape Then
                CType(drawn, HSSFShape).RotationDegree = CShort(CType(drawn, HSSFShape).RotationDegree + Increment)
            ElseIf TypeOf drawn Is XSSFPicture Then
                CType(drawn, XSSFPicture).GetCTPicture().spPr.xfrm.rot += CInt(Increment * 60000)
            End If
        End Sub
    End Class

    Public Class LineFormat
        Public Property Visible As Integer = -1
    End Class

    Public Class OLEObjects
        Private ReadOnly sheet As Worksheet

        Friend Sub New(ByVal sheet As Worksheet)
            Me.sheet = sheet
        End Sub

        ' By the name that Shapes gives the object.
        Default Public ReadOnly Property Item(ByVal Index As Object) As Shape
            Get
                Return sheet.Embedded.First(Function(shape) shape.Name = CStr(Index))
            End Get
        End Property

        ' Stand-in: with no OLE, the file's first sheet is placed as cells (values, formats, merged
        ' cells, row heights and column widths, from A1 to the end of its used range) at the active
        ' cell, which is plainer than a picture of it. The object returned keeps the place and size
        ' of those cells; moving it later leaves the cells where they are.
        Public Function Add(Optional ByVal ClassType As Object = Nothing, Optional ByVal Filename As Object = Nothing, _
                            Optional ByVal Link As Object = Nothing, Optional ByVal DisplayAsIcon As Object = Nothing) As Shape
            Dim first = CType(Workbooks.Read(sheet.Book.App, CStr(Filename)).Worksheets(1), Worksheet)
            Dim used = first.UsedRange
            Dim source As New Range(first, 1, 1, used.Row2, used.Col2)
            Dim at = sheet.CurrentSelection
            at.PasteFrom(source, 0)
            at.PasteFrom(source, XlPasteType.xlPasteColumnWidths)
            For r = 1 To used.Row2
                sheet.Range(CStr(at.Row1 + r - 1) & ":" & CStr(at.Row1 + r - 1)).RowHeight = first.RowHeightPoints(r)
            Next
            Dim embedded As New Shape(sheet, "Object " & (sheet.Embedded.Count + 1), {at.Left, at.Top, _
                sheet.ColumnLeft(at.Col1 + used.Col2) - at.Left, sheet.RowTop(at.Row1 + used.Row2) - at.Top})
            sheet.Embedded.Add(embedded)
            Return embedded
        End Function
    End Class

End Namespace
