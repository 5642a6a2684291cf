' Stand-in for the OpenOffice/LibreOffice UNO automation bridge: Writer's text document, its search
' and the text ranges it finds, over the paragraphs of a real .odt file's content.xml.

Namespace OpenOfficeStandIn

    Public Class TextDocument
        Inherits OfficeDocument

        Private ReadOnly body As XmlElement

        Friend Sub New(ByVal parts As Dictionary(Of String, Byte()), ByVal content As XmlDocument)
            MyBase.New(parts, content)
            body = content.SelectSingleNode("//office:text", Names)
        End Sub

        Private Function Paragraphs() As IEnumerable(Of XmlElement)
            Return body.SelectNodes(".//text:p|.//text:h", Names).Cast(Of XmlElement)()
        End Function

        Public Function createSearchDescriptor() As SearchDescriptor
            Return New SearchDescriptor()
        End Function

        ' The first match, paragraph by paragraph, or Nothing.
        Public Function findFirst(ByVal descriptor As SearchDescriptor) As TextRange
            For Each paragraph In Paragraphs()
                Dim index = descriptor.IndexIn(String.Concat(TextRange.Segments(paragraph).Select(Function(s) s.Data)))
                If index >= 0 Then Return New TextRange(Me, paragraph, index, descriptor.SearchString.Length)
            Next
            Return Nothing
        End Function

        Public Function getDrawPage() As DrawPage
            Return New DrawPage(Me, body)
        End Function

        ' A shape goes where the range starts, as a character of the text; absorb drops the range's text.
        Public Sub insertTextContent(ByVal range As TextRange, ByVal content As Shape, ByVal absorb As Boolean)
            ' The shape is always anchored as a character and loses its x and y here, whereas
            ' Writer keeps whatever AnchorType and position the shape was given.
            content.Element.SetAttribute("anchor-type", NsText, "as-char")
            content.Element.RemoveAttribute("x", NsSvg)
            content.Element.RemoveAttribute("y", NsSvg)
            range.InsertAtStart(content.Element)
            If absorb Then range.setString("")
        End Sub

        Protected Overrides Function HtmlBody() As String
            Return String.Concat(Paragraphs().Select(Function(p) "<p>" & Html(TextOf(p)) & "</p>"))
        End Function
    End Class

    ' Characters start to start + length of one paragraph's text.
    Public Class TextRange
        Private ReadOnly document As TextDocument
        Private ReadOnly paragraph As XmlElement
        Private ReadOnly start As Integer
        Private length As Integer

        Friend Sub New(ByVal document As TextDocument, ByVal paragraph As XmlElement, ByVal start As Integer, ByVal length As Integer)
            Me.document = document
            Me.paragraph = paragraph
            Me.start = start
            Me.length = length
        End Sub

        ' The text nodes of the paragraph, in order, leaving out those of frames, annotations and
        ' paragraphs inside it.
        Friend Shared Function Segments(ByVal paragraph As XmlElement) As List(Of XmlCharacterData)
            Dim result As New List(Of XmlCharacterData)
            For Each node As XmlCharacterData In paragraph.SelectNodes(".//text()")
                Dim parent = node.ParentNode
                While parent IsNot paragraph AndAlso parent.NamespaceURI <> OfficeDocument.NsDraw AndAlso {"p", "h", "annotation"}.All(Function(n) n <> parent.LocalName)
                    parent = parent.ParentNode
                End While
                If parent Is paragraph Then result.Add(node)
            Next
            Return result
        End Function

        Public Function getText() As TextDocument
            Return document
        End Function

        ' Line breaks in the new text become text:line-break elements.
        Public Sub setString(ByVal value As String)
            Dim position = 0, anchor As XmlCharacterData = Nothing, anchorOffset = 0
            For Each node In Segments(paragraph)
                Dim nodeStart = position
                position += node.Length
                If anchor Is Nothing AndAlso start < position Then anchor = node : anchorOffset = start - nodeStart
                Dim from = Math.Max(start - nodeStart, 0), upTo = Math.Min(start + length - nodeStart, node.Length)
                If from < upTo Then node.DeleteData(from, upTo - from)
            Next
            If anchor Is Nothing Then anchor = paragraph.AppendChild(document.Content.CreateTextNode(""))
            Dim lines = value.Replace(vbCrLf, vbLf).Replace(vbCr, vbLf).Split(CChar(vbLf))
            Dim rest = anchor.Data.Substring(anchorOffset)
            anchor.Data = anchor.Data.Substring(0, anchorOffset) & lines(0)
            Dim last As XmlNode = anchor
            For Each line In lines.Skip(1)
                last = last.ParentNode.InsertAfter(document.Content.CreateElement("text", "line-break", OfficeDocument.NsText), last)
                last = last.ParentNode.InsertAfter(document.Content.CreateTextNode(line), last)
            Next
            CType(last, XmlCharacterData).AppendData(rest)
            length = value.Length - lines.Length + 1
        End Sub

        ' The range's characters go into spans of an automatic text style of that colour.
        Public WriteOnly Property CharColor As Integer
            Set(ByVal color As Integer)
                ' The colour can only be set in this stub; UNO's CharColor can also be read back.
                Dim style = document.ColouredStyle("", "text", color)
                Dim position = 0
                For Each node In Segments(paragraph)
                    Dim nodeStart = position
                    position += node.Length
                    Dim from = Math.Max(start - nodeStart, 0), upTo = Math.Min(start + length - nodeStart, node.Length)
                    If from < upTo Then
                        Dim span = document.Content.CreateElement("text", "span", OfficeDocument.NsText)
                        span.SetAttribute("style-name", OfficeDocument.NsText, style)
                        span.AppendChild(document.Content.CreateTextNode(node.Data.Substring(from, upTo - from)))
                        node.ParentNode.InsertAfter(document.Content.CreateTextNode(node.Data.Substring(upTo)), node)
                        node.ParentNode.InsertAfter(span, node)
                        node.Data = node.Data.Substring(0, from)
                    End If
                Next
            End Set
        End Property

        ' Puts element before the range's first character.
        Friend Sub InsertAtStart(ByVal element As XmlElement)
            Dim position = 0
            For Each node In Segments(paragraph)
                position += node.Length
                If start < position Then
                    Dim offset = start - (position - node.Length)
                    node.ParentNode.InsertAfter(document.Content.CreateTextNode(node.Data.Substring(offset)), node)
                    node.ParentNode.InsertAfter(element, node)
                    node.Data = node.Data.Substring(0, offset)
                    Return
                End If
            Next
            paragraph.AppendChild(element)
        End Sub
    End Class

End Namespace
