' Part of the stand-in for Microsoft Word's automation object model (Word.vb): the work on a document's
' main text (the body's paragraphs, table cells' included) through NPOI's XWPF, and its output as
' .docx or as plain HTML. Text is the runs' w:t text; a match may span runs.
Imports NPOI.OpenXmlFormats.Dml.WordProcessing
Imports NPOI.OpenXmlFormats.Wordprocessing
Imports NPOI.XWPF.UserModel

Namespace Microsoft.Office.Interop.Word

    Friend Module Story

        Friend Const EmuPerPoint As Single = 12700

        Friend Function Paragraphs(ByVal elements As IEnumerable(Of IBodyElement)) As List(Of XWPFParagraph)
            Dim found As New List(Of XWPFParagraph)
            For Each element In elements
                If TypeOf element Is XWPFParagraph Then
                    found.Add(element)
                ElseIf TypeOf element Is XWPFTable Then
                    For Each row In CType(element, XWPFTable).Rows
                        For Each cell In row.GetTableCells()
                            found.AddRange(Paragraphs(cell.BodyElements))
                        Next
                    Next
                End If
            Next
            Return found
        End Function

        ' Each picture (inline or floating) of the main text with its paragraph and run, in document order.
        Friend Function Drawings(ByVal document As Document) As List(Of Tuple(Of XWPFParagraph, XWPFRun, CT_Drawing))
            Dim found As New List(Of Tuple(Of XWPFParagraph, XWPFRun, CT_Drawing))
            For Each paragraph In Paragraphs(document.Xwpf.BodyElements)
                For Each run In paragraph.Runs
                    For Each shape In run.GetCTR().GetDrawingList()
                        found.Add(Tuple.Create(paragraph, run, shape))
                    Next
                Next
            Next
            Return found
        End Function

        Friend Function RunText(ByVal run As XWPFRun) As String
            Return String.Concat(run.GetCTR().GetTList().Select(Function(t) t.Value))
        End Function

        ' Each line after the first goes in a run of its own, in the same format, after a line break.
        Private Sub SetRunText(ByVal run As XWPFRun, ByVal value As String)
            Dim ctr = run.GetCTR()
            Dim lines = value.Split(ControlChars.Lf)
            Dim first = If(ctr.GetTList().FirstOrDefault(), ctr.AddNewT())
            first.Value = lines(0)
            first.space = "preserve"
            For i = ctr.GetTList().Count - 1 To 1 Step -1
                ctr.RemoveT(i)
            Next
            Dim paragraph As XWPFParagraph = run.Parent
            For i = lines.Length - 1 To 1 Step -1
                Dim line = NewRunAt(paragraph, paragraph.Runs.IndexOf(run) + 1)
                line.GetCTR().rPr = CopyOf(ctr.rPr)
                line.AddBreak(BreakType.TEXTWRAPPING)
                SetRunText(line, lines(i))
            Next
        End Sub

        ' NPOI's InsertNewRun misplaces a run added at the end, so the end takes CreateRun.
        Friend Function NewRunAt(ByVal paragraph As XWPFParagraph, ByVal index As Integer) As XWPFRun
            Return If(index = paragraph.Runs.Count, paragraph.CreateRun(), paragraph.InsertNewRun(index))
        End Function

        ' Splits the run holding the paragraph's text position so that a run starts there; returns its index.
        Private Function RunAt(ByVal paragraph As XWPFParagraph, ByVal position As Integer) As Integer
            Dim offset = 0
            For i = 0 To paragraph.Runs.Count - 1
                Dim run = paragraph.Runs(i)
                Dim text = RunText(run)
                If position = offset Then Return i
                If position < offset + text.Length Then
                    Dim tail = NewRunAt(paragraph, i + 1)
                    tail.GetCTR().rPr = CopyOf(run.GetCTR().rPr)
                    SetRunText(tail, text.Substring(position - offset))
                    SetRunText(run, text.Substring(0, position - offset))
                    Return i + 1
                End If
                offset += text.Length
            Next
            Return paragraph.Runs.Count
        End Function

        ' A deep copy of a run's format.
        Private Function CopyOf(ByVal format As CT_RPr) As CT_RPr
            If format Is Nothing Then Return Nothing
            Dim formatter As New BinaryFormatter()
            Using data As New MemoryStream()
                formatter.Serialize(data, format)
                data.Position = 0
                Return formatter.Deserialize(data)
            End Using
        End Function

        ' The first match at or after the end of the range after, or from the start. An empty text matches nothing.
        Friend Function Search(ByVal document As Document, ByVal text As String, ByVal matchCase As Boolean,
                               ByVal wholeWord As Boolean, Optional ByVal after As Range = Nothing) As Range
            If text = "" Then Return Nothing
            Dim all = Paragraphs(document.Xwpf.BodyElements)
            For i = If(after Is Nothing, 0, all.IndexOf(after.Paragraph)) To all.Count - 1
                Dim line = String.Concat(all(i).Runs.Select(AddressOf RunText))
                Dim position = If(after IsNot Nothing AndAlso all(i) Is after.Paragraph, after.Start + after.Length, 0)
                Do
                    position = line.IndexOf(text, position, If(matchCase, StringComparison.Ordinal, StringComparison.OrdinalIgnoreCase))
                    If position < 0 Then Exit Do
                    If Not wholeWord OrElse ((position = 0 OrElse Not Char.IsLetterOrDigit(line(position - 1))) AndAlso
                        (position + text.Length = line.Length OrElse Not Char.IsLetterOrDigit(line(position + text.Length)))) Then
                        Return New Range(document, all(i), position, text.Length)
                    End If
                    position += 1
                Loop
            Next
            Return Nothing
        End Function

        ' Puts value in place of the match, in the format of its first character; "^c" puts the clipboard's
        ' content: the pictures of a file list, else the text of its RTF. Returns the range of what was put.
        Friend Function Replace(ByVal match As Range, ByVal value As String) As Range
            If value = "^c" Then
                If System.Windows.Forms.Clipboard.ContainsFileDropList() Then
                    Dim index = RunAt(match.Paragraph, match.Start)
                    For Each picture In System.Windows.Forms.Clipboard.GetFileDropList()
                        AddPictureFile(NewRunAt(match.Paragraph, index), picture, 0, 0)
                        index += 1
                    Next
                    Return Replace(match, "")
                End If
                Using box As New System.Windows.Forms.RichTextBox()
                    box.Rtf = CStr(System.Windows.Forms.Clipboard.GetData(System.Windows.Forms.DataFormats.Rtf))
                    value = box.Text.Replace(ControlChars.Cr, "")
                End Using
            End If
            Dim offset = 0, left = match.Length
            For Each run In match.Paragraph.Runs.ToList()
                Dim text = RunText(run)
                If left > 0 AndAlso match.Start < offset + text.Length Then
                    Dim from = Math.Max(match.Start - offset, 0)
                    Dim count = Math.Min(text.Length - from, left)
                    SetRunText(run, text.Substring(0, from) & value & text.Substring(from + count))
                    value = ""
                    left -= count
                End If
                offset += text.Length
            Next
            Return New Range(match.Document, match.Paragraph, match.Start, value.Replace(ControlChars.Lf, "").Length)
        End Function

        ' Gives the range's text the colour RRGGBB, in runs of its own.
        Friend Sub Colour(ByVal range As Range, ByVal colour As String)
            Dim first = RunAt(range.Paragraph, range.Start)
            Dim last = RunAt(range.Paragraph, range.Start + range.Length)
            For i = first To last - 1
                range.Paragraph.Runs(i).SetColor(colour)
            Next
        End Sub

        ' Puts the picture file (as PNG) inline in the run, at its own size unless a size (points) is given.
        Friend Function AddPictureFile(ByVal run As XWPFRun, ByVal fileName As String, ByVal width As Single, ByVal height As Single) As CT_Drawing
            Using stream = File.OpenRead(fileName), picture = Image.FromStream(stream), data As New MemoryStream()
                If width = 0 Then
                    width = picture.Width * 72 / picture.HorizontalResolution
                    height = picture.Height * 72 / picture.VerticalResolution
                End If
                picture.Save(data, Imaging.ImageFormat.Png)
                data.Position = 0
                run.AddPicture(data, PictureType.PNG, Path.GetFileName(fileName), CInt(width * EmuPerPoint), CInt(height * EmuPerPoint))
            End Using
            Return run.GetCTR().GetDrawingList().Last()
        End Function

        ' Makes the drawing's inline picture float at (left, top) points from its paragraph's column and top.
        Friend Sub Float(ByVal drawing As CT_Drawing, ByVal left As Single, ByVal top As Single)
            Dim inline = drawing.inline(0)
            drawing.anchor = New List(Of CT_Anchor) From {New CT_Anchor With {
                .simplePos = New NPOI.OpenXmlFormats.Dml.CT_Point2D(), .extent = inline.extent, .wrapNone = New CT_WrapNone(),
                .positionH = New CT_PosH With {.relativeFrom = ST_RelFromH.column, .posOffset = CInt(left * EmuPerPoint)},
                .positionV = New CT_PosV With {.relativeFrom = ST_RelFromV.paragraph, .posOffset = CInt(top * EmuPerPoint)},
                .docPr = inline.docPr, .cNvGraphicFramePr = inline.cNvGraphicFramePr, .graphic = inline.graphic,
                .relativeHeight = 1, .layoutInCell = True, .allowOverlap = True}}
            drawing.inline.Clear()
        End Sub

        Friend Sub RemoveDrawing(ByVal run As XWPFRun, ByVal drawing As CT_Drawing)
            run.GetCTR().RemoveDrawing(run.GetCTR().GetDrawingList().IndexOf(drawing))
        End Sub

        ' Turns the picture by degrees (clockwise), through the rot of its a:xfrm.
        Friend Sub Rotate(ByVal graphic As NPOI.OpenXmlFormats.Dml.CT_GraphicalObject, ByVal degrees As Single)
            Dim pictures = graphic.graphicData.Any
            Dim transform = Regex.Match(pictures(0), "<a:xfrm( rot=""(-?\d+)"")?")
            Dim angle = (CLng(Val(transform.Groups(2).Value) + degrees * 60000) Mod 21600000 + 21600000) Mod 21600000
            pictures(0) = pictures(0).Remove(transform.Index, transform.Length).Insert(transform.Index, "<a:xfrm rot=""" & angle & """")
        End Sub

        ' The document in its own format. NPOI writes a floating picture's wp:simplePos as a:simplePos,
        ' which no reader takes, so its name is put right in the written document part.
        Friend Function Docx(ByVal document As XWPFDocument) As Byte()
            Using data As New MemoryStream()
                Using written As New MemoryStream()
                    document.Write(written)
                    data.Write(written.ToArray(), 0, written.ToArray().Length)
                End Using
                Using zip As New ZipArchive(data, ZipArchiveMode.Update, True)
                    Dim part = zip.GetEntry("word/document.xml")
                    Dim xml As String
                    Using reader As New StreamReader(part.Open())
                        xml = reader.ReadToEnd()
                    End Using
                    part.Delete()
                    Using writer As New StreamWriter(zip.CreateEntry("word/document.xml").Open())
                        writer.Write(xml.Replace("<a:simplePos ", "<wp:simplePos "))
                    End Using
                End Using
                Return data.ToArray()
            End Using
        End Function

        ' Plain HTML: paragraphs, tables, coloured text and the pictures (inline data).
        Friend Function Html(ByVal document As XWPFDocument) As String
            Dim page As New Text.StringBuilder("<!DOCTYPE html>" & vbLf & "<html><head><meta charset=""utf-8""></head><body>" & vbLf)
            AppendHtml(document, document.BodyElements, page)
            Return page.Append("</body></html>" & vbLf).ToString()
        End Function

        Private Sub AppendHtml(ByVal document As XWPFDocument, ByVal elements As IEnumerable(Of IBodyElement), ByVal page As Text.StringBuilder)
            For Each element In elements
                If TypeOf element Is XWPFTable Then
                    page.Append("<table border=""1"">")
                    For Each row In CType(element, XWPFTable).Rows
                        page.Append("<tr>")
                        For Each cell In row.GetTableCells()
                            page.Append("<td>")
                            AppendHtml(document, cell.BodyElements, page)
                            page.Append("</td>")
                        Next
                        page.Append("</tr>")
                    Next
                    page.Append("</table>" & vbLf)
                ElseIf TypeOf element Is XWPFParagraph Then
                    page.Append("<p>")
                    For Each run In CType(element, XWPFParagraph).Runs
                        For Each shape In run.GetCTR().GetDrawingList()
                            Dim inline = If(shape.inline?.Count, 0) > 0
                            Dim extent = If(inline, shape.inline(0).extent, shape.anchor(0).extent)
                            Dim graphic = If(inline, shape.inline(0).graphic, shape.anchor(0).graphic)
                            Dim id = Regex.Match(String.Concat(graphic.graphicData.Any), "r:embed=""([^""]+)""").Groups(1).Value
                            Dim picture = If(id = "", Nothing, document.GetPictureDataByID(id))
                            If picture IsNot Nothing Then
                                page.AppendFormat("<img src=""data:image/{0};base64,{1}"" width=""{2}"" height=""{3}"">", picture.SuggestFileExtension(),
                                                  Convert.ToBase64String(picture.Data), extent.cx \ NPOI.Util.Units.EMU_PER_PIXEL, extent.cy \ NPOI.Util.Units.EMU_PER_PIXEL)
                            End If
                        Next
                        Dim text = Net.WebUtility.HtmlEncode(run.Text).Replace(vbLf, "<br>")
                        page.Append(If(run.GetColor() Is Nothing, text, "<span style=""color:#" & run.GetColor() & """>" & text & "</span>"))
                    Next
                    page.Append("</p>" & vbLf)
                End If
            Next
        End Sub

    End Module

End Namespace
