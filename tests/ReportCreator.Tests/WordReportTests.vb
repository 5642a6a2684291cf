Imports NPOI.XWPF.UserModel

' The Word job: a .docx or .doc template filled through Word's object model (the Word stand-in), read back
' with NPOI.
Public Class WordReportTests

    <Fact>
    Public Sub FillsGlobalAndPagedCodesOverTwoFilesWithColourAndPicture()
        Dim folder = NewFolder()
        ' The global code is split over two runs; two slots per page; placeholders 200 and 20 tall.
        Dim template = WriteTemplate(folder, {200, 20}, "Title @|1@", "Item @5@/1@ price @6@/1@", "Item @5@/2@ price @6@/2@")
        Dim script = WriteScript(folder, template, Path.Combine(folder, "report.doc"), WritePicture(folder),
                                 "@1@", "ACME",
                                 "@1124@/1@", "255", "@5@/1@", "Bolt", "@6@/1@", "1.50",
                                 "@1124@/2@", "0", "@5@/2@", "Nut", "@6@/2@", "0.20",
                                 "@1124@/3@", "255", "@5@/3@", "Gear", "@6@/3@", "9.99")

        Dim log = RunAndReadLog(script)

        ' A third row starts a second copy of the template; its unused slot is emptied.
        Dim first = Read(Path.Combine(folder, "report.doc"))
        Dim second = Read(Path.Combine(folder, "report2.doc"))
        Assert.Equal({"Title ACME", "Item Bolt price 1.50", "Item Nut price 0.20", "", ""}, first.Paragraphs.Select(Function(p) p.Text))
        Assert.Equal({"Title ACME", "Item Gear price 9.99", "Item  price ", "", ""}, second.Paragraphs.Select(Function(p) p.Text))
        ' Colour 255 (red) holds for its page's values, 0 leaves the text as it was.
        Dim runs = first.Paragraphs.SelectMany(Function(p) p.Runs).ToList()
        Assert.Equal("FF0000", runs.Single(Function(r) r.Text = "Bolt").GetColor())
        Assert.Equal("FF0000", runs.Single(Function(r) r.Text = "1.50").GetColor())
        Assert.Null(runs.Single(Function(r) r.Text = "Item Nut price 0.20").GetColor())
        ' The 60 x 30 picture (45 x 22.5 points) takes the tallest placeholder's place, in its 100 x 200
        ' box: scaled by the larger ratio, it ends 100 x 50. Each copy gets it.
        Assert.Equal({"picture.png 100x50", "placeholder.png 100x20"}, Pictures(first))
        Assert.Equal({"picture.png 100x50", "placeholder.png 100x20"}, Pictures(second))
        Assert.DoesNotContain("[BitmapDaRuotare]", log)
        Directory.Delete(folder, True)
    End Sub

    <Fact>
    Public Sub WritesHtmlWithTheNoteAndThePictures()
        Dim folder = NewFolder()
        Dim template = WriteTemplate(folder, {200}, "Title @1@", "Note @1200@", "Picture @1204@")
        Dim note = Path.Combine(folder, "note.rtf")
        File.WriteAllText(note, "{\rtf1\ansi First line\par Second line\par}")
        Dim picture = WritePicture(folder)
        Dim script = WriteScript(folder, template, Path.Combine(folder, "page.html"), picture,
                                 "@1@", "ACME", "@1200@", note, "@1204@", picture)

        RunAndReadLog(script)

        Dim html = File.ReadAllText(Path.Combine(folder, "page.html"))
        Assert.StartsWith("<!DOCTYPE html>", html)
        Assert.Contains("<p>Title ACME</p>", html)
        ' The note's text comes through the clipboard; the @1204@ picture and the placeholder's.
        Assert.Contains("<p>Note First line<br>Second line", html)
        Assert.Equal(2, Text.RegularExpressions.Regex.Matches(html, "<img src=""data:image/png;base64,").Count)
        Assert.DoesNotContain("@", html)
        Directory.Delete(folder, True)
    End Sub

    <Fact>
    Public Sub FillsABinaryDocTemplate()
        Dim folder = NewFolder()
        ' LibreOffice turns the .docx template into a Word 97-2003 template.doc, with a profile of its own.
        Dim start As New Diagnostics.ProcessStartInfo("soffice", "--headless -env:UserInstallation=" & New Uri(Path.Combine(folder, "profile")).AbsoluteUri &
                                                      " --convert-to doc --outdir """ & folder & """ """ & WriteTemplate(folder, {200}, "Title @1@", "Note @1200@") & """")
        start.UseShellExecute = False
        Using office = Diagnostics.Process.Start(start)
            office.WaitForExit()
        End Using
        Dim note = Path.Combine(folder, "note.rtf")
        File.WriteAllText(note, "{\rtf1\ansi First line\par Second line\par}")

        RunAndReadLog(WriteScript(folder, Path.Combine(folder, "template.doc"), Path.Combine(folder, "report.doc"), WritePicture(folder), "@1@", "ACME", "@1200@", note))

        ' Filled the Word way (a .docx, not the RTF engine's text), the picture in the placeholder's place.
        Dim report = Read(Path.Combine(folder, "report.doc"))
        Assert.Contains("Title ACME", report.Paragraphs.Select(Function(p) p.Text))
        Assert.StartsWith("picture.png ", Pictures(report).Single())
        ' The note's lines are split by line breaks (text wrapping), not by page breaks.
        Dim noteParagraph = report.Paragraphs.Single(Function(p) p.Text.StartsWith("Note "))
        Assert.StartsWith("Note First line" & vbLf & "Second line", noteParagraph.Text)
        Assert.All(noteParagraph.Runs.SelectMany(Function(r) r.GetCTR().GetBrList()),
                   Sub(br) Assert.Equal(NPOI.OpenXmlFormats.Wordprocessing.ST_BrType.textWrapping, br.type))
        Directory.Delete(folder, True)
    End Sub

    ' The last pair of the script is the one that starts the next file.
    <Fact>
    Public Sub WritesTheLastPairWhenItStartsTheNextFile()
        Dim folder = NewFolder()
        Dim template = WriteTemplate(folder, {200}, "Item @5@/1@", "Item @5@/2@")

        RunAndReadLog(WriteScript(folder, template, Path.Combine(folder, "report.doc"), WritePicture(folder), "@5@/1@", "Bolt", "@5@/2@", "Nut", "@5@/3@", "Gear"))

        Assert.Equal("Item Gear", Read(Path.Combine(folder, "report2.doc")).Paragraphs(0).Text)
        Directory.Delete(folder, True)
    End Sub

    ' The next file gets the note again, not its path.
    <Fact>
    Public Sub PutsTheNoteInTheNextFileToo()
        Dim folder = NewFolder()
        Dim template = WriteTemplate(folder, {200}, "Item @5@/1@", "Note @1200@")
        Dim note = Path.Combine(folder, "note.rtf")
        File.WriteAllText(note, "{\rtf1\ansi Handle with care\par}")

        RunAndReadLog(WriteScript(folder, template, Path.Combine(folder, "report.doc"), WritePicture(folder), "@1200@", note, "@5@/1@", "Bolt", "@5@/2@", "Nut"))

        Assert.StartsWith("Note Handle with care", Read(Path.Combine(folder, "report2.doc")).Paragraphs(1).Text)
        Directory.Delete(folder, True)
    End Sub

    ' One paragraph a line, "|" starting a new run, then one paragraph for each placeholder picture,
    ' 100 points wide and as tall as given.
    Private Shared Function WriteTemplate(ByVal folder As String, ByVal heights() As Integer, ByVal ParamArray lines() As String) As String
        Dim document As New XWPFDocument()
        For Each line In lines
            Dim paragraph = document.CreateParagraph()
            For Each part In line.Split("|"c)
                paragraph.CreateRun().SetText(part)
            Next
        Next
        For Each height In heights
            Using data As New MemoryStream(File.ReadAllBytes(WritePicture(folder)))
                document.CreateParagraph().CreateRun().AddPicture(data, PictureType.PNG, "placeholder.png", 100 * 12700, height * 12700)
            End Using
        Next
        Dim template = Path.Combine(folder, "template.docx")
        Using output = File.Create(template)
            document.Write(output)
        End Using
        Return template
    End Function

    ' A 60 x 30 pixel PNG at 96 dpi: 45 x 22.5 points.
    Private Shared Function WritePicture(ByVal folder As String) As String
        Dim picture = Path.Combine(folder, "picture.png")
        Using image As New Drawing.Bitmap(60, 30)
            image.Save(picture, Drawing.Imaging.ImageFormat.Png)
        End Using
        Return picture
    End Function

    Private Shared Function Read(ByVal file As String) As XWPFDocument
        Using input = IO.File.OpenRead(file)
            Return New XWPFDocument(input)
        End Using
    End Function

    ' "name WxH" (points) of each inline picture, in order.
    Private Shared Function Pictures(ByVal document As XWPFDocument) As IEnumerable(Of String)
        Return From paragraph In document.Paragraphs, run In paragraph.Runs, shape In run.GetCTR().GetDrawingList()
               Let inline = shape.inline(0)
               Select inline.docPr.descr & " " & inline.extent.cx / 12700 & "x" & inline.extent.cy / 12700
    End Function

End Class
