' Stand-in for Microsoft Word's automation object model (Microsoft.Office.Interop.Word, and the
' "Word.Application" that CreateObject starts): only the members that ReportCreator's Word report
' calls. Documents are real .docx files, read, changed and written through NPOI's XWPF (Story.vb); a
' binary .doc is first converted to .docx by LibreOffice (soffice), and a file that XWPF cannot read
' (an .rtf) makes Documents.Open raise. Word's window, printer and alert members only keep what is
' set. Enum values are Word's own constants.
Imports NPOI.OpenXmlFormats.Dml.WordProcessing
Imports NPOI.XWPF.UserModel

Namespace Microsoft.Office.Interop.Word

    <ProgId("Word.Application")>
    Public Class ApplicationClass
        Public Property Visible As Boolean
        Public Property DisplayAlerts As Object = True
        Public Property ActivePrinter As String = ""
        Public ReadOnly Property Documents As New Documents()

        Public ReadOnly Property Application As ApplicationClass
            Get
                Return Me
            End Get
        End Property

        ' The document opened last of those still open.
        Public ReadOnly Property ActiveDocument As Document
            Get
                Return Documents.Opened.LastOrDefault()
            End Get
        End Property

        ' Open documents are dropped unsaved.
        Public Sub Quit(Optional ByVal SaveChanges As Object = Nothing)
            Documents.Opened.Clear()
        End Sub
    End Class

    Public Class Documents
        Friend ReadOnly Opened As New List(Of Document)

        ' The file is read whole, so it stays untouched whatever ReadOnly says; SaveAs writes elsewhere.
        ' A binary Word 97-2003 file (an OLE2 compound file) is read as LibreOffice's .docx of it.
        Public Function Open(ByVal FileName As Object, Optional ByVal ConfirmConversions As Object = Nothing,
                             Optional ByVal [ReadOnly] As Object = Nothing) As Document
            Dim data = File.ReadAllBytes(CStr(FileName))
            If data.Length >= 4 AndAlso BitConverter.ToUInt32(data, 0) = &HE011CFD0UI Then data = ConvertedDoc(data)
            Dim opening As New Document(Me, New XWPFDocument(New MemoryStream(data)))
            Opened.Add(opening)
            Return opening
        End Function

        ' soffice converts a copy in a folder of its own, with a profile of its own there (two conversions
        ' at once cannot share one); the folder goes afterwards. No .docx out makes Open raise.
        Private Shared Function ConvertedDoc(ByVal doc As Byte()) As Byte()
            Dim folder = Path.Combine(Path.GetTempPath(), "wordstandin" & Guid.NewGuid().ToString("N"))
            Directory.CreateDirectory(folder)
            Try
                File.WriteAllBytes(Path.Combine(folder, "template.doc"), doc)
                Dim start As New Diagnostics.ProcessStartInfo("soffice", String.Format("--headless ""-env:UserInstallation={0}"" --convert-to docx --outdir ""{1}"" ""{2}""",
                    New Uri(Path.Combine(folder, "profile")).AbsoluteUri, folder, Path.Combine(folder, "template.doc")))
                start.UseShellExecute = False
                Using office = Diagnostics.Process.Start(start)
                    office.WaitForExit()
                End Using
                Return File.ReadAllBytes(Path.Combine(folder, "template.docx"))
            Finally
                Directory.Delete(folder, True)
            End Try
        End Function
    End Class

    Public Class Document
        Private ReadOnly owner As Documents
        Friend ReadOnly Xwpf As XWPFDocument

        Friend Sub New(ByVal documents As Documents, ByVal xwpfDocument As XWPFDocument)
            owner = documents
            Xwpf = xwpfDocument
            InlineShapes = New InlineShapes(Me)
            Shapes = New Shapes(Me)
        End Sub

        Public ReadOnly Property InlineShapes As InlineShapes
        Public ReadOnly Property Shapes As Shapes

        ' Find on any range searches the main text from its start, as from Range(0, 0).
        Public Function Range(Optional ByVal Start As Object = Nothing, Optional ByVal [End] As Object = Nothing) As Range
            Return New Range(Me)
        End Function

        Public ReadOnly Property Content As Range
            Get
                Return New Range(Me)
            End Get
        End Property

        ' The document's own format (.docx) whatever the name, or HTML for wdFormatHTML.
        Public Sub SaveAs(ByVal FileName As Object, Optional ByVal FileFormat As Object = Nothing)
            If FileFormat IsNot Nothing AndAlso CInt(FileFormat) = WdSaveFormat.wdFormatHTML Then
                File.WriteAllText(CStr(FileName), Html(Xwpf))
            Else
                File.WriteAllBytes(CStr(FileName), Docx(Xwpf))
            End If
        End Sub

        ' There is no printer here: nothing is printed.
        Public Sub PrintOut()
        End Sub

        Public Sub Close()
            owner.Opened.Remove(Me)
        End Sub
    End Class

    ' A stretch of the main text: text that Find found, or the run that holds a shape.
    Public Class Range
        Friend ReadOnly Document As Document
        Friend Paragraph As XWPFParagraph
        Friend Start, Length As Integer
        Friend Run As XWPFRun

        Friend Sub New(ByVal owner As Document, Optional ByVal paragraph As XWPFParagraph = Nothing,
                       Optional ByVal start As Integer = 0, Optional ByVal length As Integer = 0, Optional ByVal run As XWPFRun = Nothing)
            Document = owner
            Me.Paragraph = paragraph
            Me.Start = start
            Me.Length = length
            Me.Run = run
            Find = New Find(Me)
            Font = New Font(Me)
        End Sub

        Public ReadOnly Property Find As Find
        Public ReadOnly Property Font As Font
    End Class

    Public Class Font
        Private ReadOnly range As Range

        Friend Sub New(ByVal owner As Range)
            range = owner
        End Sub

        ' Word's colour value (red + 256 * green + 65536 * blue) on the range's text.
        Public WriteOnly Property Color As Integer
            Set(ByVal value As Integer)
                Colour(range, String.Format("{0:X2}{1:X2}{2:X2}", value And 255, (value >> 8) And 255, (value >> 16) And 255))
            End Set
        End Property
    End Class

    Public Class Find
        Private ReadOnly range As Range

        Friend Sub New(ByVal owner As Range)
            range = owner
        End Sub

        Public Property Text As String

        ' There are no format conditions to clear: Find matches text alone.
        Public Sub ClearFormatting()
        End Sub

        ' Without ReplaceWith the range becomes the first match. With it, the first match (or every one for
        ' wdReplaceAll) is replaced; "^c" stands for the clipboard's content. FindText defaults to Text.
        Public Function Execute(Optional ByVal FindText As Object = Nothing, Optional ByVal MatchCase As Object = Nothing,
                                Optional ByVal MatchWholeWord As Object = Nothing, Optional ByVal Format As Object = Nothing,
                                Optional ByVal ReplaceWith As Object = Nothing, Optional ByVal Replace As Object = Nothing) As Boolean
            Dim searched = CStr(If(FindText, Text))
            Dim match = Search(range.Document, searched, CBool(If(MatchCase, False)), CBool(If(MatchWholeWord, False)))
            If match Is Nothing Then Return False
            If ReplaceWith Is Nothing Then
                range.Paragraph = match.Paragraph
                range.Start = match.Start
                range.Length = match.Length
                Return True
            End If
            Do
                match = Story.Replace(match, CStr(ReplaceWith))
                If Replace Is Nothing OrElse CInt(Replace) <> WdReplace.wdReplaceAll Then Return True
                match = Search(range.Document, searched, CBool(If(MatchCase, False)), CBool(If(MatchWholeWord, False)), match)
            Loop While match IsNot Nothing
            Return True
        End Function
    End Class

    ' The document's pictures of one kind (inline or floating), counted and numbered from 1.
    Public MustInherit Class ShapeList(Of T)
        Protected ReadOnly document As Document

        Friend Sub New(ByVal owner As Document)
            document = owner
        End Sub

        Friend MustOverride Function List() As List(Of T)

        Public ReadOnly Property Count As Integer
            Get
                Return List().Count
            End Get
        End Property

        Default Public ReadOnly Property Item(ByVal Index As Object) As T
            Get
                Return List()(CInt(Index) - 1)
            End Get
        End Property
    End Class

    Public Class InlineShapes
        Inherits ShapeList(Of InlineShape)

        Friend Sub New(ByVal owner As Document)
            MyBase.New(owner)
        End Sub

        Friend Overrides Function List() As List(Of InlineShape)
            Return Drawings(document).Where(Function(d) If(d.Item3.inline?.Count, 0) > 0).
                Select(Function(d) New InlineShape(document, d.Item1, d.Item2, d.Item3)).ToList()
        End Function

        ' The picture at its own size, just before the range's run.
        Public Function AddPicture(ByVal FileName As String, ByVal LinkToFile As Object, ByVal SaveWithDocument As Object,
                                   ByVal Range As Range) As InlineShape
            Dim run = NewRunAt(Range.Paragraph, Range.Paragraph.Runs.IndexOf(Range.Run))
            Return New InlineShape(document, Range.Paragraph, run, AddPictureFile(run, FileName, 0, 0))
        End Function
    End Class

    Public Class Shapes
        Inherits ShapeList(Of Shape)

        Friend Sub New(ByVal owner As Document)
            MyBase.New(owner)
        End Sub

        Friend Overrides Function List() As List(Of Shape)
            Return Drawings(document).Where(Function(d) If(d.Item3.anchor?.Count, 0) > 0).
                Select(Function(d) New Shape(document, d.Item1, d.Item2, d.Item3)).ToList()
        End Function

        ' A floating picture of the given box (points), anchored just before the anchor's run.
        Public Function AddPicture(ByVal FileName As String, ByVal LinkToFile As Object, ByVal SaveWithDocument As Object,
                                   ByVal Left As Single, ByVal Top As Single, ByVal Width As Single, ByVal Height As Single,
                                   ByVal Anchor As Range) As Shape
            Dim run = NewRunAt(Anchor.Paragraph, Anchor.Paragraph.Runs.IndexOf(Anchor.Run))
            Dim drawing = AddPictureFile(run, FileName, Width, Height)
            Float(drawing, Left, Top)
            Return New Shape(document, Anchor.Paragraph, run, drawing)
        End Function
    End Class

    ' A picture of the document: its drawing, in its run of its paragraph.
    Public MustInherit Class Picture
        Protected ReadOnly document As Document
        Protected ReadOnly paragraph As XWPFParagraph
        Protected ReadOnly run As XWPFRun
        Protected ReadOnly drawing As CT_Drawing

        Friend Sub New(ByVal owner As Document, ByVal paragraph As XWPFParagraph, ByVal run As XWPFRun, ByVal drawing As CT_Drawing)
            document = owner
            Me.paragraph = paragraph
            Me.run = run
            Me.drawing = drawing
        End Sub

        Public Sub Delete()
            RemoveDrawing(run, drawing)
        End Sub
    End Class

    ' A picture in the text's flow. Sizes are in points.
    Public Class InlineShape
        Inherits Picture

        Friend Sub New(ByVal owner As Document, ByVal paragraph As XWPFParagraph, ByVal run As XWPFRun, ByVal drawing As CT_Drawing)
            MyBase.New(owner, paragraph, run, drawing)
        End Sub

        Public Property Height As Single
            Get
                Return drawing.inline(0).extent.cy / EmuPerPoint
            End Get
            Set(ByVal value As Single)
                drawing.inline(0).extent.cy = CLng(value * EmuPerPoint)
            End Set
        End Property

        Public Property Width As Single
            Get
                Return drawing.inline(0).extent.cx / EmuPerPoint
            End Get
            Set(ByVal value As Single)
                drawing.inline(0).extent.cx = CLng(value * EmuPerPoint)
            End Set
        End Property

        Public ReadOnly Property Range As Range
            Get
                Return New Range(document, paragraph, run:=run)
            End Get
        End Property

        ' The same picture, floating at the top left of its paragraph's column.
        Public Function ConvertToShape() As Shape
            Float(drawing, 0, 0)
            Return New Shape(document, paragraph, run, drawing)
        End Function

    End Class

    ' A floating picture, placed from its paragraph's column (Left) and top (Top). Sizes are in points.
    Public Class Shape
        Inherits Picture

        Friend Sub New(ByVal owner As Document, ByVal paragraph As XWPFParagraph, ByVal run As XWPFRun, ByVal drawing As CT_Drawing)
            MyBase.New(owner, paragraph, run, drawing)
        End Sub

        Public ReadOnly Property Height As Single
            Get
                Return drawing.anchor(0).extent.cy / EmuPerPoint
            End Get
        End Property

        Public ReadOnly Property Width As Single
            Get
                Return drawing.anchor(0).extent.cx / EmuPerPoint
            End Get
        End Property

        Public Property Left As Single
            Get
                Return If(drawing.anchor(0).positionH.posOffset, 0) / EmuPerPoint
            End Get
            Set(ByVal value As Single)
                drawing.anchor(0).positionH.align = Nothing
                drawing.anchor(0).positionH.posOffset = CInt(value * EmuPerPoint)
            End Set
        End Property

        Public Property Top As Single
            Get
                Return If(drawing.anchor(0).positionV.posOffset, 0) / EmuPerPoint
            End Get
            Set(ByVal value As Single)
                drawing.anchor(0).positionV.align = Nothing
                drawing.anchor(0).positionV.posOffset = CInt(value * EmuPerPoint)
            End Set
        End Property

        Public ReadOnly Property Anchor As Range
            Get
                Return New Range(document, paragraph, run:=run)
            End Get
        End Property

        ' Degrees, clockwise.
        Public Sub IncrementRotation(ByVal Increment As Single)
            Rotate(drawing.anchor(0).graphic, Increment)
        End Sub

    End Class

    Public Enum WdSaveFormat
        wdFormatHTML = 8
    End Enum

    Public Enum WdReplace
        wdReplaceAll = 2
    End Enum

End Namespace
