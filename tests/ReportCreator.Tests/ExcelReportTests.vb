Imports NPOI.HSSF.UserModel
Imports NPOI.SS.UserModel

' The Excel job: an .xls (or .xlsx) template filled through Excel's object model (the Excel stand-in),
' read back with NPOI. @100@ and @1301@ are text codes, @2@ and @6@ are written as numbers.
Public Class ExcelReportTests

    ' Writes an .xls (or .xlsx, by the name) workbook whose sheets are given as a name followed by "A1=text" cells.
    Private Shared Function WriteTemplate(ByVal file As String, ByVal frame As Boolean, ByVal ParamArray sheets()() As String) As String
        Dim book As IWorkbook = If(file.EndsWith(".xlsx"), New NPOI.XSSF.UserModel.XSSFWorkbook(), New HSSFWorkbook())
        For Each cells In sheets
            Dim sheet = book.CreateSheet(cells(0))
            For Each entry In cells.Skip(1)
                Dim at = New NPOI.SS.Util.CellReference(entry.Split("="c)(0))
                Dim row = If(sheet.GetRow(at.Row), sheet.CreateRow(at.Row))
                row.CreateCell(at.Col).SetCellValue(entry.Substring(entry.IndexOf("="c) + 1))
            Next
        Next
        ' A rectangle over D2:F8, the frame that the script's picture takes the place of.
        If frame Then
            Dim drawing As Object = book.GetSheetAt(0).CreateDrawingPatriarch()
            drawing.CreateSimpleShape(drawing.CreateAnchor(0, 0, 0, 0, 3, 1, 6, 8))
        End If
        Using output = IO.File.Create(file)
            book.Write(output)
        End Using
        Return file
    End Function

    Private Shared Function ReadSheets(ByVal file As String) As List(Of ISheet)
        Dim book = WorkbookFactory.Create(New MemoryStream(IO.File.ReadAllBytes(file)))
        Return Enumerable.Range(0, book.NumberOfSheets).Select(Function(i) book.GetSheetAt(i)).ToList()
    End Function

    Private Shared Function Cell(ByVal sheet As ISheet, ByVal address As String) As Object
        Dim at = New NPOI.SS.Util.CellReference(address)
        Dim found = sheet.GetRow(at.Row)?.GetCell(at.Col)
        If found Is Nothing OrElse found.CellType = CellType.Blank Then Return Nothing
        If found.CellType = CellType.Numeric Then Return found.NumericCellValue
        Return found.StringCellValue
    End Function

    Private Shared ReadOnly V1Sheet As String() = {"Sheet1", "A1=Title @100@", "B1=@2@", "A3=@1301@/1@", "B3=@6@/1@", "A4=@1301@/2@", "B4=@6@/2@"}

    <Theory>
    <InlineData("xls")>
    <InlineData("xlsx")>
    Public Sub V1FillsGlobalAndPagedCodesOverTwoFilesAndPlacesThePicture(ByVal extension As String)
        Dim folder = NewFolder()
        Dim template = WriteTemplate(Path.Combine(folder, "template." & extension), True, V1Sheet)
        Dim picture = Path.Combine(folder, "picture.bmp")
        Using bitmap As New System.Drawing.Bitmap(200, 120)
            bitmap.Save(picture, System.Drawing.Imaging.ImageFormat.Bmp)
        End Using
        ' Two slots a page: the third row starts base2.xls.
        Dim log = RunAndReadLog(WriteScript(folder, template, Path.Combine(folder, "base.xls"), picture,
                                            "@100@", "ACME", "@2@", "42",
                                            "@1301@/1@", "Bolt", "@6@/1@", "1.5",
                                            "@1301@/2@", "Nut", "@6@/2@", "0.2",
                                            "@1301@/3@", "Gear", "@6@/3@", "9.99"))

        Assert.DoesNotContain("Excel", log)
        Dim first = ReadSheets(Path.Combine(folder, "base.xls")).Single()
        Dim second = ReadSheets(Path.Combine(folder, "base2.xls")).Single()
        For Each sheet In {first, second}
            Assert.Equal("Title ACME", Cell(sheet, "A1"))
            Assert.Equal(42.0, Cell(sheet, "B1"))
        Next
        Assert.Equal({"Bolt", 1.5, "Nut", 0.2}, {Cell(first, "A3"), Cell(first, "B3"), Cell(first, "A4"), Cell(first, "B4")})
        Assert.Equal({"Gear", 9.99, Nothing, Nothing}, {Cell(second, "A3"), Cell(second, "B3"), Cell(second, "A4"), Cell(second, "B4")})
        ' The picture has taken the frame's place on each file.
        For Each sheet In {first, second}
            Dim shapes = CObj(sheet.DrawingPatriarch).GetShapes()
            Assert.Equal(1, shapes.Count)
            Assert.IsAssignableFrom(Of IPicture)(shapes(0))
        Next
        Directory.Delete(folder, True)
    End Sub

    ' Faults on plain input: a cell with two codes, a last pair that starts the next file, and a picture
    ' whose size the program cannot read from its header (TIFF), which keeps the file's own size.
    <Fact>
    Public Sub V1FillsTwoCodesInACellTheLastPairAndAnUnreadPicture()
        Dim folder = NewFolder()
        Dim template = WriteTemplate(Path.Combine(folder, "template.xls"), True, {"Sheet1", "A1=@100@ / @1005@", "A3=@1301@/1@", "A4=@1301@/2@"})
        Dim picture = Path.Combine(folder, "picture.tif")
        Using bitmap As New System.Drawing.Bitmap(200, 120)
            bitmap.Save(picture, System.Drawing.Imaging.ImageFormat.Tiff)
        End Using

        Dim log = RunAndReadLog(WriteScript(folder, template, Path.Combine(folder, "base.xls"), picture, "@100@", "ACME", "@1005@", "Plant 3",
                                            "@1301@/1@", "Bolt", "@1301@/2@", "Nut", "@1301@/3@", "Gear"))

        Assert.Equal("", log)
        Dim first = ReadSheets(Path.Combine(folder, "base.xls")).Single()
        Dim second = ReadSheets(Path.Combine(folder, "base2.xls")).Single()
        Assert.Equal({"ACME / Plant 3", "Bolt", "Nut"}, {Cell(first, "A1"), Cell(first, "A3"), Cell(first, "A4")})
        Assert.Equal({"ACME / Plant 3", "Gear"}, {Cell(second, "A1"), Cell(second, "A3")})
        Dim shapes = CObj(first.DrawingPatriarch).GetShapes()
        Assert.Equal(1, shapes.Count)
        Dim anchor As IClientAnchor = shapes(0).Anchor
        ' Kept at the file's 5:3, it fills the width of the frame (D2:F8) and not all of its height.
        Assert.Equal({3, 0, 6, 0}, {anchor.Col1, anchor.Dx1, anchor.Col2, anchor.Dx2})
        Assert.InRange(anchor.Row2, 1, 7)
        Directory.Delete(folder, True)
    End Sub

    ' A used range of 1100 rows by 30 columns, more cells than an Int16 counts.
    <Fact>
    Public Sub V1FillsASheetOfMoreThan32767Cells()
        Dim folder = NewFolder()
        Dim template = WriteTemplate(Path.Combine(folder, "template.xls"), False, {"Sheet1", "A1=Title @100@", "AD1100=end"})

        Dim log = RunAndReadLog(WriteScript(folder, template, Path.Combine(folder, "base.xls"), Path.Combine(folder, "none.bmp"), "@100@", "ACME"))

        Assert.Equal("", log)
        Assert.Equal("Title ACME", Cell(ReadSheets(Path.Combine(folder, "base.xls")).Single(), "A1"))
        Directory.Delete(folder, True)
    End Sub

    <Fact>
    Public Sub V1WritesHtml()
        Dim folder = NewFolder()
        Dim template = WriteTemplate(Path.Combine(folder, "template.xls"), False, V1Sheet)

        RunAndReadLog(WriteScript(folder, template, Path.Combine(folder, "report.html"), Path.Combine(folder, "none.bmp"),
                                  "@100@", "ACME", "@2@", "42", "@1301@/1@", "Bolt", "@6@/1@", "1.5"))

        Dim html = IO.File.ReadAllText(Path.Combine(folder, "report.html"))
        Assert.Contains("<tr><td>Title ACME</td><td>42</td></tr>", html)
        Assert.Contains("<tr><td>Bolt</td><td>1.5</td></tr>", html)
        Assert.Contains("<tr><td></td><td></td></tr>", html)
        Directory.Delete(folder, True)
    End Sub

    ' $1220$ makes a V3 template; $1221$ marks the row where the objects start. Each object ($1121$ =
    ' tag, $1120$ = serial) takes the rows of the $tag$ sheet: column A tags a row as header ($1231$)
    ' or body ($1232$), and columns B on are copied. With $1228$ the rows are pasted onto the page,
    ' else each object is embedded as a workbook of its own.
    <Theory>
    <InlineData(True)>
    <InlineData(False)>
    Public Sub V3BuildsThePageFromTheSubTemplate(ByVal copyPaste As Boolean)
        Dim folder = NewFolder()
        Dim template = WriteTemplate(Path.Combine(folder, "template.xls"), False,
                                     {"Report", "A1=Title $1006$", "B1=$2$", "A2=$1220$", "A3=" & If(copyPaste, "$1228$", "Objects"), "A5=$1221$", "A20=$1222$"},
                                     {"$PART$", "A1=$1231$", "B1=Item", "C1=Price", "A2=$1232$", "B2=$1301$/1$", "C2=$6$/1$"})
        ' The embedded path writes each object's workbook to this file and embeds it from there.
        Dim subWorkbook = Path.Combine(ProgramFolder, "tmp", "tmpsubxls0.xls")
        If IO.File.Exists(subWorkbook) Then IO.File.Delete(subWorkbook)

        Dim log = RunAndReadLog(WriteScript(folder, template, Path.Combine(folder, "base.xls"), Path.Combine(folder, "none.bmp"),
                                            "@1006@", "ACME", "@2@", "42",
                                            "@1121@", "PART", "@1120@", "S1", "@1301@", "Bolt", "@6@", "1.5",
                                            "@1121@", "PART", "@1120@", "S2", "@1301@", "Nut", "@6@", "0.2"))

        Assert.DoesNotContain("Excel", log)
        Assert.Equal(Not copyPaste, IO.File.Exists(subWorkbook))
        ' The page is the only sheet left; the header row comes once, then one row an object.
        Dim page = ReadSheets(Path.Combine(folder, "base1.xls")).Single()
        Assert.Equal("Page 1", page.SheetName)
        Assert.Equal({"Title ACME", 42.0}, {Cell(page, "A1"), Cell(page, "B1")})
        Assert.Equal({"Item", "Price", "Bolt", 1.5, "Nut", 0.2, Nothing},
                     {Cell(page, "A5"), Cell(page, "B5"), Cell(page, "A6"), Cell(page, "B6"), Cell(page, "A7"), Cell(page, "B7"), Cell(page, "A8")})
        ' No code is left on the page.
        For Each row As IRow In page
            Assert.All(row.Cells, Sub(c) Assert.DoesNotContain("$", c.ToString()))
        Next
        Directory.Delete(folder, True)
    End Sub

    ' A script of objects only (no global code), the last one with no codes, on a page whose first row
    ' is empty, so that its used range does not start at A1.
    <Fact>
    Public Sub V3TakesAScriptOfObjectsOnlyOnAPageBelowRowOne()
        Dim folder = NewFolder()
        Dim template = WriteTemplate(Path.Combine(folder, "template.xls"), False,
                                     {"Report", "A2=$1220$", "A3=$1228$", "A5=$1221$", "A20=$1222$"},
                                     {"$PART$", "A1=$1232$", "B1=$1301$/1$", "C1=$6$/1$"})

        RunAndReadLog(WriteScript(folder, template, Path.Combine(folder, "base.xls"), Path.Combine(folder, "none.bmp"),
                                  "@1121@", "PART", "@1120@", "S1", "@1301@", "Bolt", "@6@", "1.5", "@1121@", "PART", "@1120@", "S2"))

        Dim page = ReadSheets(Path.Combine(folder, "base1.xls")).Single()
        Assert.Equal({"Bolt", 1.5, Nothing, Nothing}, {Cell(page, "A5"), Cell(page, "B5"), Cell(page, "A6"), Cell(page, "B6")})
        Directory.Delete(folder, True)
    End Sub

End Class
