' The Calc (.ods template) and Writer (.odt template) reports, through the OpenOffice stand-in, on
' OpenDocument templates made here and read back from the files the program writes.

Public Class OpenOfficeReportTests

    ''' <summary>
    ''' Builds small OpenDocument spreadsheet and text templates in a fresh folder, runs the program
    ''' on a script, and reads the written package's content.xml back to check text, numbers,
    ''' colours, frames and picture parts. The script is given as the template, an output path and a
    ''' picture path, then code/value pairs. WritePackage and Sheet compose the templates. Content,
    ''' PartNames and SheetRows turn the results into XML or flat strings that the assertions
    ''' compare. The namespace fields are shared by the writing and reading sides, so element names
    ''' built on one side match those looked up on the other.
    ''' </summary>
    Private Shared ReadOnly OfficeNs As XNamespace = "urn:oasis:names:tc:opendocument:xmlns:office:1.0"
    Private Shared ReadOnly TableNs As XNamespace = "urn:oasis:names:tc:opendocument:xmlns:table:1.0"
    Private Shared ReadOnly TextNs As XNamespace = "urn:oasis:names:tc:opendocument:xmlns:text:1.0"
    Private Shared ReadOnly DrawNs As XNamespace = "urn:oasis:names:tc:opendocument:xmlns:drawing:1.0"
    Private Shared ReadOnly XlinkNs As XNamespace = "http://www.w3.org/1999/xlink"
    ''' <summary>
    ''' StyleNs and FoNs are only used for reading: they find the automatic style the program gives
    ''' a cell or span, whose fo:color is checked.
    ''' </summary>
    Private Shared ReadOnly StyleNs As XNamespace = "urn:oasis:names:tc:opendocument:xmlns:style:1.0"
    Private Shared ReadOnly FoNs As XNamespace = "urn:oasis:names:tc:opendocument:xmlns:xsl-fo-compatible:1.0"
    Private Shared ReadOnly SvgNs As XNamespace = "urn:oasis:names:tc:opendocument:xmlns:svg-compatible:1.0"

    ' An OpenDocument package: its mimetype and a content.xml with body inside office:body.
    Private Shared Function WritePackage(ByVal path As String, ByVal kind As String, ByVal body As String) As String
        ' The package holds just two entries, mimetype first and then content.xml; there is no
        ' manifest or styles part.
        Using zip As New ZipArchive(File.Create(path), ZipArchiveMode.Create)
            ' Each part is a two-string array literal: part(0) is the entry name and part(1) its
            ' text. The root declares every prefix that the Sheet strings and the test bodies use;
            ' its svg URI is the one in SvgNs.
            For Each part In {({"mimetype", "application/vnd.oasis.opendocument." & kind}),
                              ({"content.xml", "<office:document-content xmlns:office=""" & OfficeNs.NamespaceName & """ xmlns:table=""" & TableNs.NamespaceName &
                                """ xmlns:text=""" & TextNs.NamespaceName & """ xmlns:draw=""" & DrawNs.NamespaceName & """ xmlns:xlink=""" & XlinkNs.NamespaceName &
                                """ xmlns:svg=""urn:oasis:names:tc:opendocument:xmlns:svg-compatible:1.0""><office:body>" & body & "</office:body></office:document-content>"})}
                ' Disposing the writer closes the entry before the next CreateEntry, as a
                ' ZipArchive in Create mode allows only one open entry at a time.
                Using writer As New StreamWriter(zip.CreateEntry(part(0)).Open())
                    writer.Write(part(1))
                End Using
            Next
        End Using
        Return path
    End Function

    ' A sheet: each row's cells separated by ";".
    Private Shared Function Sheet(ByVal name As String, ByVal ParamArray rows() As String) As String
        ' Each row is split on ";", and an empty piece still becomes an empty table-cell so later
        ' cells keep their column. For example, "Item;;@5@/1@" gives a string cell, an empty cell
        ' and a string cell. A row given as "" is one empty cell.
        Return "<table:table table:name=""" & name & """>" & String.Concat(rows.Select(Function(row) "<table:table-row>" & String.Concat(row.Split(";"c).Select(
            Function(text) If(text = "", "<table:table-cell/>", "<table:table-cell office:value-type=""string""><text:p>" & text & "</text:p></table:table-cell>"))) & "</table:table-row>")) & "</table:table>"
    End Function

    Private Shared Function Content(ByVal path As String) As XDocument
        ' XDocument.Load reads the whole entry before the stream and archive are disposed, in
        ' reverse order, so the returned document stays usable.
        Using zip As New ZipArchive(File.OpenRead(path), ZipArchiveMode.Read), stream = zip.GetEntry("content.xml").Open()
            Return XDocument.Load(stream)
        End Using
    End Function

    ''' <summary>
    ''' ToArray takes the names before the archive is disposed; the tests compare image hrefs
    ''' against these names.
    ''' </summary>
    Private Shared Function PartNames(ByVal path As String) As String()
        Using zip As New ZipArchive(File.OpenRead(path), ZipArchiveMode.Read)
            Return zip.Entries.Select(Function(e) e.FullName).ToArray()
        End Using
    End Function

    ' Each sheet's name, then its rows: cells separated by ";" without the empty ones at the end, a
    ' number written as #value.
    Private Shared Function SheetRows(ByVal path As String) As String()
        ' Tables are taken in document order, each as a "[name]" line followed by one line per
        ' table-row. A float cell reads as "#" plus its office:value, and any other cell as its
        ' joined text:p values. TrimEnd drops trailing empty cells, so a row of "Item" and an
        ' empty cell reads "Item", and a row holding only empty cells reads "".
        Return Content(path).Descendants(TableNs + "table").SelectMany(Function(table) {"[" & table.Attribute(TableNs + "name").Value & "]"}.Concat(
            table.Elements(TableNs + "table-row").Select(Function(row) String.Join(";", row.Elements(TableNs + "table-cell").Select(
                Function(cell) If(CStr(cell.Attribute(OfficeNs + "value-type")) = "float", "#" & cell.Attribute(OfficeNs + "value").Value, String.Concat(cell.Elements(TextNs + "p").Select(Function(p) p.Value))))).TrimEnd(";"c)))).ToArray()
    End Function

    ''' <summary>
    ''' One sheet with a global row, two paged slots (/1 and /2) and a total row. The .ods and HTML
    ''' tests both use it, so they check the same layout.
    ''' </summary>
    Private Shared Function PagedCalcTemplate(ByVal folder As String) As String
        Return WritePackage(Path.Combine(folder, "template.ods"), "spreadsheet", "<office:spreadsheet>" &
                            Sheet("Report", "Title;@1006@", "Item;@1102@/1@;@5@/1@", "Item;@1102@/2@;@5@/2@", "Total;@7@") & "</office:spreadsheet>")
    End Function

    ' @1006@ and the paged @1102@ keep their text, other codes become numbers; a third item starts a
    ' second file, where the unused slot is blanked and the global codes are filled again.
    Private Shared ReadOnly PagedCalcCodes() As String = {"@1006@", "ACME", "@7@", "42", "@1102@/1@", "Bolt", "@5@/1@", "1.5",
                                                          "@1102@/2@", "Nut", "@5@/2@", "0.2", "@1102@/3@", "Gear", "@5@/3@", "9.99"}

    <Fact>
    Public Sub CalcV1FillsGlobalAndPagedCodesOverTwoFiles()
        Dim folder = NewFolder()
        Dim template = PagedCalcTemplate(folder)

        ' The picture path is never created. Three items over two slots a file put Bolt and Nut in
        ' report.ods and Gear in report2.ods.
        RunAndReadLog(WriteScript(folder, {template, Path.Combine(folder, "report.ods"), Path.Combine(folder, "none.png")}.Concat(PagedCalcCodes).ToArray()))

        ' The numeric codes come back as float cells, which is why they read "#1.5" and "#42".
        Assert.Equal({"[Report]", "Title;ACME", "Item;Bolt;#1.5", "Item;Nut;#0.2", "Total;#42"}, SheetRows(Path.Combine(folder, "report.ods")))
        ' In the second file slot 2 is blank, leaving "Item", while Title and Total are filled
        ' again.
        Assert.Equal({"[Report]", "Title;ACME", "Item;Gear;#9.99", "Item", "Total;#42"}, SheetRows(Path.Combine(folder, "report2.ods")))
        Directory.Delete(folder, True)
    End Sub

    ' A used area of 1100 rows by 30 columns, more cells than a Short counts.
    <Fact>
    Public Sub CalcV1FillsASheetOfMoreThan32767Cells()
        Dim folder = NewFolder()
        ' Row 1 holds the code, 1098 empty rows follow, and row 1100 has 29 separators before
        ' "end", so its 30th cell is filled. That gives 1100 × 30 = 33000 cells.
        Dim rows = {"Title;@1006@"}.Concat(Enumerable.Repeat("", 1098)).Concat({New String(";"c, 29) & "end"}).ToArray()
        Dim template = WritePackage(Path.Combine(folder, "template.ods"), "spreadsheet", "<office:spreadsheet>" & Sheet("Report", rows) & "</office:spreadsheet>")

        Dim log = RunAndReadLog(WriteScript(folder, template, Path.Combine(folder, "report.ods"), Path.Combine(folder, "none.png"), "@1006@", "ACME"))

        Assert.Equal("", log)
        ' Index 1 because index 0 is the "[Report]" line.
        Assert.Equal("Title;ACME", SheetRows(Path.Combine(folder, "report.ods"))(1))
        Directory.Delete(folder, True)
    End Sub

    ' A cell with two codes, and a last pair that starts the next file.
    <Fact>
    Public Sub CalcV1FillsTwoCodesInACellAndTheLastPair()
        Dim folder = NewFolder()
        Dim template = WritePackage(Path.Combine(folder, "template.ods"), "spreadsheet", "<office:spreadsheet>" &
                                    Sheet("Report", "Title;@1006@ / @1007@", "Item;@1102@/1@", "Item;@1102@/2@") & "</office:spreadsheet>")

        RunAndReadLog(WriteScript(folder, template, Path.Combine(folder, "report.ods"), Path.Combine(folder, "none.png"), "@1006@", "ACME", "@1007@", "Plant 3",
                                  "@1102@/1@", "Bolt", "@1102@/2@", "Nut", "@1102@/3@", "Gear"))

        ' Both codes in the title cell are replaced in the second file too; Gear takes slot 1 and
        ' slot 2 is blanked.
        Assert.Equal({"[Report]", "Title;ACME / Plant 3", "Item;Gear", "Item"}, SheetRows(Path.Combine(folder, "report2.ods")))
        Directory.Delete(folder, True)
    End Sub

    ' A picture whose size the program cannot read from its header (TIFF) fills the 4 x 6 cm frame, on
    ' a V1 and on a V3 template.
    <Fact>
    Public Sub CalcPutsAnUnreadPictureInTheFrame()
        Dim folder = NewFolder()
        ' An empty-href picture frame of 4 × 6 cm at 1 cm, 1 cm, which the program's picture
        ' should fill.
        Dim frame = "<table:shapes><draw:frame svg:x=""1cm"" svg:y=""1cm"" svg:width=""4cm"" svg:height=""6cm""><draw:image xlink:href=""""/></draw:frame></table:shapes>"
        ' Two passes: a V1 sheet with one plain code, and a V3 sheet with the $1220$ marker, the
        ' $1221$/$1222$ range and an $ITEM$ sub-template sheet.
        For Each sheets In {Sheet("Report", "Title;@1006@"), Sheet("Report", "$1220$;Title;$1006$", "$1221$", "", "$1222$") & Sheet("$ITEM$", "$1232$;$99$/1$")}
            ' Replace puts the shapes as the first child of the Report table. File.Create
            ' overwrites the previous pass's template.
            Dim template = WritePackage(Path.Combine(folder, "template.ods"), "spreadsheet", "<office:spreadsheet>" & sheets.Replace("""Report"">", """Report"">" & frame) & "</office:spreadsheet>")
            Dim picture = Path.Combine(folder, "picture.tif")
            Using bitmap As New Drawing.Bitmap(200, 120)
                bitmap.Save(picture, Drawing.Imaging.ImageFormat.Tiff)
            End Using

            ' Both passes get the same script, with a global code and one ITEM object.
            Dim log = RunAndReadLog(WriteScript(folder, template, Path.Combine(folder, "report.ods"), picture, "@1006@", "ACME", "@1121@", "ITEM", "@1120@", "G1", "@99@", "Bolt"))

            Assert.Equal("", log)
            ' The name pattern with Single accepts report.ods or a numbered report1.ods, as long
            ' as exactly one report was written.
            Dim report = Content(Directory.GetFiles(folder, "report*.ods").Single())
            Dim placed = report.Descendants(DrawNs + "frame").Single()
            ' The frame keeps its template size, written back in millimetres.
            Assert.Equal({"40mm", "60mm"}, {placed.Attribute(SvgNs + "width").Value, placed.Attribute(SvgNs + "height").Value})
            ' Removing the reports lets the second pass's Single see only its own output.
            Array.ForEach(Directory.GetFiles(folder, "report*.ods"), AddressOf File.Delete)
        Next
        Directory.Delete(folder, True)
    End Sub

    <Fact>
    Public Sub CalcHtmlOutputHoldsTheSheets()
        Dim folder = NewFolder()
        Dim template = PagedCalcTemplate(folder)

        ' Same template and codes, but the output path ends in .html.
        RunAndReadLog(WriteScript(folder, {template, Path.Combine(folder, "report.html"), Path.Combine(folder, "none.png")}.Concat(PagedCalcCodes).ToArray()))

        Dim first = File.ReadAllText(Path.Combine(folder, "report.html"))
        Assert.Contains("<tr><td>Item</td><td>Bolt</td><td>1.5</td></tr>", first)
        Assert.Contains("<tr><td>Total</td><td>42</td></tr>", first)
        Assert.Contains("<tr><td>Item</td><td>Gear</td><td>9.99</td></tr>", File.ReadAllText(Path.Combine(folder, "report2.html")))
        ' No .ods is left beside the HTML output.
        Assert.False(File.Exists(Path.Combine(folder, "report.ods")))
        Directory.Delete(folder, True)
    End Sub

    <Fact>
    Public Sub CalcV3FillsItemsFromTheirSubTemplateSheet()
        Dim folder = NewFolder()
        ' $1220$ makes it a V3 template: items go below $1221$, one $ITEM$ row each, down to $1222$.
        Dim template = WritePackage(Path.Combine(folder, "template.ods"), "spreadsheet", "<office:spreadsheet>" &
                                    Sheet("Report", "$1220$;Title;$1006$", "$1221$", "", "", "", "$1222$") &
                                    Sheet("$ITEM$", "$1232$;$99$/1$;$60$/1$") & "</office:spreadsheet>")

        ' The script's @99@ and @60@ carry no slot suffix, while the sub-template uses $99$/1$ and
        ' $60$/1$. In the expected rows, row 1 loses its $1220$ cell (hence the leading ";"). The
        ' $1221$ row becomes "", and the items fill rows 3 and 4. The sub-template's column A
        ' marker is dropped, so Bolt lands in column A.
        RunAndReadLog(WriteScript(folder, template, Path.Combine(folder, "report.ods"), Path.Combine(folder, "none.png"), "@1006@", "ACME",
                                  "@1121@", "ITEM", "@1120@", "G1", "@99@", "Bolt", "@60@", "1.5",
                                  "@1121@", "ITEM", "@1120@", "G2", "@99@", "Nut", "@60@", "0.2"))

        ' One file, numbered, that keeps only the page: the markers are gone, the sub-template sheets too.
        Assert.Equal({"[Page 1]", ";Title;ACME", "", "Bolt;#1.5", "Nut;#0.2", "", ""}, SheetRows(Path.Combine(folder, "report1.ods")))
        ' Both items fit between the markers, so no second file is written.
        Assert.False(File.Exists(Path.Combine(folder, "report2.ods")))
        Directory.Delete(folder, True)
    End Sub

    ' With $1226$ each page gets the picture again, at the $1229$ cell (D1): a third item starts page 2.
    <Fact>
    Public Sub CalcV3PutsThePictureAtItsInsertPointOnTheNextPage()
        Dim folder = NewFolder()
        ' Row 1 holds $1220$, $1226$, Title and $1229$ in columns A to D. Only one empty row lies
        ' between $1221$ and $1222$.
        Dim template = WritePackage(Path.Combine(folder, "template.ods"), "spreadsheet", "<office:spreadsheet>" &
                                    Sheet("Report", "$1220$;$1226$;Title;$1229$", "$1221$", "", "$1222$") & Sheet("$ITEM$", "$1232$;$99$/1$") & "</office:spreadsheet>")
        Dim picture = Path.Combine(folder, "picture.png")
        Using bitmap As New Drawing.Bitmap(40, 20)
            bitmap.Save(picture, Drawing.Imaging.ImageFormat.Png)
        End Using

        RunAndReadLog(WriteScript(folder, template, Path.Combine(folder, "report.ods"), picture, "@1121@", "ITEM", "@1120@", "G1", "@99@", "Bolt",
                                  "@1121@", "ITEM", "@1120@", "G2", "@99@", "Nut", "@1121@", "ITEM", "@1120@", "G3", "@99@", "Gear"))

        ' The second page carries a single frame, the picture placed again.
        Dim placed = Content(Path.Combine(folder, "report2.ods")).Descendants(DrawNs + "frame").Single()
        ' Three default columns of 22.58 mm to the left of D.
        Assert.Equal({"67.74mm", "0mm"}, {placed.Attribute(SvgNs + "x").Value, placed.Attribute(SvgNs + "y").Value})
        Directory.Delete(folder, True)
    End Sub

    ' A script of items only (no page-level code), the first in a colour given as RGB(r,g,b), the last
    ' with no codes.
    <Fact>
    Public Sub CalcV3TakesAScriptOfItemsOnlyWithAColour()
        Dim folder = NewFolder()
        Dim template = WritePackage(Path.Combine(folder, "template.ods"), "spreadsheet", "<office:spreadsheet>" &
                                    Sheet("Report", "$1220$;Title", "$1221$", "", "", "", "$1222$") &
                                    Sheet("$ITEM$", "$1232$;$99$/1$;$60$/1$") & "</office:spreadsheet>")

        ' G1 carries a colour code; G2 carries only its tag and serial.
        RunAndReadLog(WriteScript(folder, template, Path.Combine(folder, "report.ods"), Path.Combine(folder, "none.png"),
                                  "@1121@", "ITEM", "@1120@", "G1", "@1128@", "RGB(0,0,255)", "@99@", "Bolt", "@60@", "1.5",
                                  "@1121@", "ITEM", "@1120@", "G2"))

        ' G2's row stays empty, reading "".
        Assert.Equal({"[Page 1]", ";Title", "", "Bolt;#1.5", "", "", ""}, SheetRows(Path.Combine(folder, "report1.ods")))
        Dim report = Content(Path.Combine(folder, "report1.ods"))
        ' The cell whose text is Bolt gives the style name whose text colour is checked.
        Dim boltStyle = report.Descendants(TableNs + "table-cell").Single(Function(cell) cell.Value = "Bolt").Attribute(TableNs + "style-name").Value
        ' RGB(0,0,255) comes back as the hex colour #0000ff.
        Assert.Equal("#0000ff", report.Descendants(StyleNs + "style").Single(Function(style) style.Attribute(StyleNs + "name").Value = boltStyle).Element(StyleNs + "text-properties").Attribute(FoNs + "color").Value)
        Directory.Delete(folder, True)
    End Sub

    ' The last pair of the script is the one that starts the next file.
    <Fact>
    Public Sub WriterWritesTheLastPairWhenItStartsTheNextFile()
        Dim folder = NewFolder()
        ' Two paragraphs, each with one slot of the paged code @5@.
        Dim template = WritePackage(Path.Combine(folder, "template.odt"), "text", "<office:text><text:p>Item @5@/1@</text:p><text:p>Item @5@/2@</text:p></office:text>")

        ' The output is named .doc, yet the files checked are .odt.
        RunAndReadLog(WriteScript(folder, template, Path.Combine(folder, "report.doc"), Path.Combine(folder, "none.png"), "@5@/1@", "Bolt", "@5@/2@", "Nut", "@5@/3@", "Gear"))

        ' Gear fills slot 1 of the second file; slot 2 is blanked, leaving the trailing space of
        ' "Item ".
        Assert.Equal({"Item Gear", "Item "}, Content(Path.Combine(folder, "report2.odt")).Descendants(TextNs + "p").Select(Function(p) p.Value))
        Directory.Delete(folder, True)
    End Sub

    ' The next file gets the note and the text file's content again, not their paths.
    <Fact>
    Public Sub WriterPutsTheNoteAndTheTextFileInTheNextFileToo()
        Dim folder = NewFolder()
        Dim template = WritePackage(Path.Combine(folder, "template.odt"), "text", "<office:text><text:p>Item @5@/1@</text:p><text:p>Note: @1200@</text:p><text:p>Text: @1203@</text:p></office:text>")
        Dim note = Path.Combine(folder, "note.rtf")
        File.WriteAllText(note, "{\rtf1\ansi Handle with care\par}")
        Dim text = Path.Combine(folder, "text.txt")
        File.WriteAllText(text, "Keep dry")

        ' The note and text codes take file paths as their values, ahead of two items.
        RunAndReadLog(WriteScript(folder, template, Path.Combine(folder, "report.doc"), Path.Combine(folder, "none.png"), "@1200@", note, "@1203@", text, "@5@/1@", "Bolt", "@5@/2@", "Nut"))

        For Each report In {"report.odt", "report2.odt"}
            Dim paragraphs = Content(Path.Combine(folder, report)).Descendants(TextNs + "p").Select(Function(p) p.Value).ToArray()
            ' Skip(1) passes over the item paragraph, which differs between the files. Both files
            ' show the RTF note's text and the text file's content.
            Assert.Equal({"Note: Handle with care", "Text: Keep dry"}, paragraphs.Skip(1))
        Next
        Directory.Delete(folder, True)
    End Sub

    ' A colour that is not a number ends the fill with its error, and nothing is opened after it.
    <Fact>
    Public Sub WriterStopsAfterAnErrorInTheFill()
        Dim folder = NewFolder()
        Dim template = WritePackage(Path.Combine(folder, "template.odt"), "text", "<office:text><text:p>Item @5@/1@</text:p></office:text>")

        ' The value for the colour code @1124@/1@ is "red", which is not a number.
        Dim log = RunAndReadLog(WriteScript(folder, template, Path.Combine(folder, "report.doc"), Path.Combine(folder, "none.png"), "@1124@/1@", "red", "@5@/1@", "Bolt"))

        ' The log is checked by bracketed names: the first must appear and the second must not.
        Assert.Contains("[CaricaFileEdAggiorna_OOWriter_V1]", log)
        Assert.DoesNotContain("[CaricaScheda_OOWriter]", log)
        Directory.Delete(folder, True)
    End Sub

    ' Under a language with a decimal comma, a number's point becomes that comma.
    <Fact>
    Public Sub WriterWritesNumbersWithTheDecimalCommaOfTheLanguage()
        Dim folder = NewFolder()
        Dim template = WritePackage(Path.Combine(folder, "template.odt"), "text", "<office:text><text:p>Qty @6@</text:p></office:text>")

        ' The second argument is the locale name under which the program runs.
        RunAndReadLog(WriteScript(folder, template, Path.Combine(folder, "report.doc"), Path.Combine(folder, "none.png"), "@6@", "1.5"), "it_IT.UTF-8")

        ' The script's "1.5" is written as "1,5".
        Assert.Equal({"Qty 1,5"}, Content(Path.Combine(folder, "report.odt")).Descendants(TextNs + "p").Select(Function(p) p.Value))
        Directory.Delete(folder, True)
    End Sub

    <Fact>
    Public Sub WriterFillsTextCodesAndPutsThePictures()
        Dim folder = NewFolder()
        ' Two pictures: main.png (30 × 60) is the script's own picture for the frame, and code.png
        ' (40 × 20) is the value of @1204@.
        Dim mainPicture = Path.Combine(folder, "main.png")
        Dim codePicture = Path.Combine(folder, "code.png")
        Using picture As New Drawing.Bitmap(30, 60)
            picture.Save(mainPicture, Drawing.Imaging.ImageFormat.Png)
        End Using
        Using picture As New Drawing.Bitmap(40, 20)
            picture.Save(codePicture, Drawing.Imaging.ImageFormat.Png)
        End Using
        ' The frame is the shape the line-3 picture replaces; @1204@ is the picture code.
        Dim template = WritePackage(Path.Combine(folder, "template.odt"), "text", "<office:text>" &
            "<draw:frame text:anchor-type=""page"" svg:width=""4cm"" svg:height=""6cm""><draw:image xlink:href=""""/></draw:frame>" &
            "<text:p>Title @1@</text:p><text:p>Item @5@/1@ qty @6@/1@</text:p><text:p>Photo: @1204@ end</text:p></office:text>")

        ' The value 255 for @1124@/1@ colours that row's item text.
        RunAndReadLog(WriteScript(folder, template, Path.Combine(folder, "report.doc"), mainPicture, "@1@", "ACME",
                                  "@1124@/1@", "255", "@5@/1@", "Bolt", "@6@/1@", "1.5", "@1204@", codePicture))

        ' Saved as .odt; the line-3 picture file is deleted once used.
        Dim report = Path.Combine(folder, "report.odt")
        Dim text = Content(report).Descendants(TextNs + "p").ToArray()
        ' "Photo:  end" keeps both spaces around the removed code because the picture is placed as
        ' a frame inside the paragraph and adds no text.
        Assert.Equal({"Title ACME", "Item Bolt qty 1.5", "Photo:  end"}, text.Select(Function(p) p.Value))
        ' Colour 255 of the paged row, as UNO reads it (0xRRGGBB): blue.
        Dim boltStyle = text(1).Elements(TextNs + "span").Single(Function(span) span.Value = "Bolt").Attribute(TextNs + "style-name").Value
        Assert.Equal("#0000ff", Content(report).Descendants(StyleNs + "style").Single(Function(style) style.Attribute(StyleNs + "name").Value = boltStyle).Element(StyleNs + "text-properties").Attribute(FoNs + "color").Value)
        ' Two images are expected: the filled template frame and the one put in place of @1204@.
        Dim pictures = Content(report).Descendants(DrawNs + "image").Select(Function(image) image.Attribute(XlinkNs + "href").Value).ToArray()
        Assert.Equal(2, pictures.Length)
        ' The last image in the document is the one inside the last paragraph's frame, that is,
        ' the @1204@ picture.
        Assert.Equal(pictures.Last(), text.Last().Element(DrawNs + "frame").Element(DrawNs + "image").Attribute(XlinkNs + "href").Value)
        ' Each href names a part inside the package.
        Assert.All(pictures, Sub(picture) Assert.Contains(picture, PartNames(report)))
        Assert.False(File.Exists(mainPicture))
        Directory.Delete(folder, True)
    End Sub

End Class
