' Stand-in for the OpenOffice/LibreOffice UNO automation bridge: what Calc and Writer documents share.
' A document is a real OpenDocument file, a zip of XML parts read with System.IO.Compression; its
' content.xml is changed in place with System.Xml and written back by storeAsURL, or written as plain
' HTML with an "HTML (StarCalc)" or "HTML (StarWriter)" filter. Draw pages, shapes and the bitmap
' table put pictures into the package.

Namespace OpenOfficeStandIn

    ''' <summary>
    ''' Reads an OpenDocument zip into a dictionary of parts and a parsed content.xml, and picks a
    ''' spreadsheet or a text document by whether content.xml has an office:spreadsheet element.
    ''' Shapes, draw pages and the bitmap table all edit that one XmlDocument and the shared parts
    ''' dictionary. AddPicture copies a picture file into Pictures/ and, when the package has a
    ''' manifest, adds an entry for it there. storeAsURL writes Content back into content.xml and
    ''' rebuilds the zip with mimetype first and uncompressed; with any filter name it writes an
    ''' HTML page from the subclass's HtmlBody instead. The style helpers find or clone automatic
    ''' styles and turn ODF lengths into 1/100 mm.
    ''' </summary>
    Public MustInherit Class OfficeDocument
        Friend Const NsOffice = "urn:oasis:names:tc:opendocument:xmlns:office:1.0"
        Friend Const NsStyle = "urn:oasis:names:tc:opendocument:xmlns:style:1.0"
        Friend Const NsText = "urn:oasis:names:tc:opendocument:xmlns:text:1.0"
        Friend Const NsTable = "urn:oasis:names:tc:opendocument:xmlns:table:1.0"
        Friend Const NsDraw = "urn:oasis:names:tc:opendocument:xmlns:drawing:1.0"
        Friend Const NsFo = "urn:oasis:names:tc:opendocument:xmlns:xsl-fo-compatible:1.0"
        Friend Const NsSvg = "urn:oasis:names:tc:opendocument:xmlns:svg-compatible:1.0"
        Friend Const NsXlink = "http://www.w3.org/1999/xlink"
        Friend Const NsManifest = "urn:oasis:names:tc:opendocument:xmlns:manifest:1.0"
        Private Const ManifestPart = "META-INF/manifest.xml"

        Friend ReadOnly Content As XmlDocument
        Friend ReadOnly Names As New XmlNamespaceManager(New NameTable())
        Friend ReadOnly Controller As New Controller()
        ' The package's parts as read (content.xml is written anew from Content) and the pictures added.
        Private ReadOnly parts As Dictionary(Of String, Byte())
        ' The bitmap table: a name and the URL of its picture.
        Private ReadOnly bitmaps As New Dictionary(Of String, String)

        Public Property Printer As Object

        Protected Sub New(ByVal parts As Dictionary(Of String, Byte()), ByVal content As XmlDocument)
            Me.parts = parts
            Me.Content = content
            Names.AddNamespace("office", NsOffice)
            Names.AddNamespace("style", NsStyle)
            Names.AddNamespace("text", NsText)
            Names.AddNamespace("table", NsTable)
            Names.AddNamespace("draw", NsDraw)
            Names.AddNamespace("svg", NsSvg)
        End Sub

        Friend Shared Function Load(ByVal path As String) As OfficeDocument
            Dim parts As New Dictionary(Of String, Byte())
            Using zip As New ZipArchive(File.OpenRead(path), ZipArchiveMode.Read)
                For Each entry In zip.Entries.Where(Function(e) Not e.FullName.EndsWith("/"))
                    Using data = entry.Open(), copy As New MemoryStream()
                        data.CopyTo(copy)
                        parts(entry.FullName) = copy.ToArray()
                    End Using
                Next
            End Using
            Dim content As New XmlDocument() With {.PreserveWhitespace = True}
            content.Load(New MemoryStream(parts("content.xml")))
            If content.GetElementsByTagName("spreadsheet", NsOffice).Count > 0 Then Return New SpreadsheetDocument(parts, content)
            Return New TextDocument(parts, content)
        End Function

        Public Function getCurrentController() As Controller
            Return Controller
        End Function

        Public ReadOnly Property CurrentController As Controller
            Get
                Return Controller
            End Get
        End Property

        ''' <summary>
        ''' Only these two services are made here, and any other name throws ArgumentException,
        ''' whereas the real document factory offers many more services.
        ''' </summary>
        Public Function createInstance(ByVal serviceName As String) As Object
            Select Case serviceName
                Case "com.sun.star.drawing.BitmapTable" : Return New BitmapTable(bitmaps)
                Case "com.sun.star.drawing.GraphicObjectShape" : Return New Shape(Me, Content.CreateElement("draw", "frame", NsDraw))
            End Select
            Throw New ArgumentException("No service " & serviceName)
        End Function

        ' Without a filter the OpenDocument package, with a filter (the reports only give "HTML (StarCalc)"
        ' or "HTML (StarWriter)") a plain HTML page.
        Public Sub storeAsURL(ByVal url As String, ByVal arguments As Object())
            Dim path = FileUrl.ToPath(url)
            Select Case CStr(PropertyValue.Find(arguments, "FilterName"))
                Case "", Nothing
                    parts("content.xml") = Serialized(Content)
                    Using zip As New ZipArchive(File.Create(path), ZipArchiveMode.Create)
                        For Each name In {"mimetype"}.Concat(parts.Keys).Distinct().Where(AddressOf parts.ContainsKey)
                            Using stream = zip.CreateEntry(name, If(name = "mimetype", CompressionLevel.NoCompression, CompressionLevel.Optimal)).Open()
                                stream.Write(parts(name), 0, parts(name).Length)
                            End Using
                        Next
                    End Using
                ' Any non-empty filter name lands here and gives only the encoded text from
                ' HtmlBody, whereas a real HTML export keeps tables and formatting, and other
                ' filter names write other formats.
                Case Else
                    File.WriteAllText(path, "<html><body>" & HtmlBody() & "</body></html>")
            End Select
        End Sub

        ''' <summary>
        ''' Does nothing here, whereas closing a UNO document releases it; Load has already read the
        ''' whole file and closed it, so nothing is left open.
        ''' </summary>
        Public Sub Close(ByVal deliverOwnership As Boolean)
        End Sub

        Protected MustOverride Function HtmlBody() As String

        Friend Shared Function Html(ByVal text As String) As String
            Return WebUtility.HtmlEncode(text).Replace(vbLf, "<br>")
        End Function

        ' The text of a cell or paragraph: its paragraphs on lines of their own, without frames
        ' and annotations.
        Friend Shared Function TextOf(ByVal element As XmlNode) As String
            Dim text As New StringBuilder()
            If element Is Nothing Then Return ""
            For Each node As XmlNode In element.ChildNodes
                If TypeOf node Is XmlCharacterData AndAlso Not TypeOf node Is XmlComment Then
                    text.Append(node.Value)
                ElseIf node.NamespaceURI = NsDraw OrElse node.LocalName = "annotation" OrElse TypeOf node Is XmlComment Then
                    Continue For
                ElseIf node.LocalName = "s" Then
                    Dim count = CType(node, XmlElement).GetAttribute("c", NsText)
                    text.Append(" "c, If(count = "", 1, CInt(count)))
                ElseIf node.LocalName = "tab" Then
                    text.Append(vbTab)
                ElseIf node.LocalName = "line-break" Then
                    text.Append(vbLf)
                ElseIf node.LocalName = "p" OrElse node.LocalName = "h" Then
                    text.Append(If(text.Length > 0, vbLf, "")).Append(TextOf(node))
                Else
                    text.Append(TextOf(node))
                End If
            Next
            Return text.ToString()
        End Function

        Friend Shared Function Serialized(ByVal document As XmlDocument) As Byte()
            Using stream As New MemoryStream()
                Using writer = XmlWriter.Create(stream, New XmlWriterSettings With {.Encoding = New UTF8Encoding(False)})
                    document.Save(writer)
                End Using
                Return stream.ToArray()
            End Using
        End Function

        ' Puts the picture file into the package and returns its name there.
        Friend Function AddPicture(ByVal url As String) As String
            Dim file = FileUrl.ToPath(url)
            Dim name = "Pictures/" & Guid.NewGuid().ToString("N") & Path.GetExtension(file)
            parts(name) = IO.File.ReadAllBytes(file)
            If parts.ContainsKey(ManifestPart) Then
                Dim manifest As New XmlDocument()
                manifest.Load(New MemoryStream(parts(ManifestPart)))
                Dim entry = manifest.CreateElement("manifest", "file-entry", NsManifest)
                entry.SetAttribute("full-path", NsManifest, name)
                entry.SetAttribute("media-type", NsManifest, "image/" & Path.GetExtension(file).TrimStart("."c).ToLowerInvariant())
                manifest.DocumentElement.AppendChild(entry)
                parts(ManifestPart) = Serialized(manifest)
            End If
            Return name
        End Function

        ' The automatic style of that name, or Nothing.
        Friend Function AutomaticStyle(ByVal name As String) As XmlElement
            If name = "" Then Return Nothing
            Return Content.SelectSingleNode("//office:automatic-styles/style:style[@style:name='" & name & "']", Names)
        End Function

        ' A style like baseName (an automatic style is copied, a common one becomes the parent) with
        ' the text colour 0xRRGGBB.
        Friend Function ColouredStyle(ByVal baseName As String, ByVal family As String, ByVal color As Integer) As String
            Dim hex = (color And &HFFFFFF).ToString("x6")
            Dim name = If(baseName = "", family, baseName) & "-" & hex
            If AutomaticStyle(name) IsNot Nothing Then Return name
            Dim style = AutomaticStyle(baseName)
            If style IsNot Nothing Then
                style = style.CloneNode(True)
            Else
                style = Content.CreateElement("style", "style", NsStyle)
                style.SetAttribute("family", NsStyle, family)
                If baseName <> "" Then style.SetAttribute("parent-style-name", NsStyle, baseName)
            End If
            style.SetAttribute("name", NsStyle, name)
            Dim properties As XmlElement = style.SelectSingleNode("style:text-properties", Names)
            If properties Is Nothing Then properties = style.AppendChild(Content.CreateElement("style", "text-properties", NsStyle))
            properties.SetAttribute("color", NsFo, "#" & hex)
            Dim styles = Content.DocumentElement.SelectSingleNode("office:automatic-styles", Names)
            If styles Is Nothing Then styles = Content.DocumentElement.InsertBefore(Content.CreateElement("office", "automatic-styles", NsOffice), Content.DocumentElement.SelectSingleNode("office:body", Names))
            styles.AppendChild(style)
            Return name
        End Function

        ' A length of a style attribute ("2.5cm", "72pt" ...) in 1/100 mm, or the fallback.
        Friend Function StyleLength(ByVal styleName As String, ByVal attribute As String, ByVal fallback As Integer) As Integer
            Dim style = AutomaticStyle(styleName)
            Dim length = If(style Is Nothing, Nothing, style.SelectSingleNode("*/@style:" & attribute, Names))
            Return If(length Is Nothing, fallback, HundredthsOfMm(length.Value))
        End Function

        Friend Shared Function HundredthsOfMm(ByVal length As String) As Integer
            If length = "" Then Return 0
            Dim unitStart = length.Length
            While Char.IsLetter(length(unitStart - 1))
                unitStart -= 1
            End While
            Dim number = Double.Parse(length.Substring(0, unitStart), CultureInfo.InvariantCulture)
            Select Case length.Substring(unitStart)
                Case "cm" : Return CInt(number * 1000)
                Case "mm" : Return CInt(number * 100)
                Case "in" : Return CInt(number * 2540)
                Case "pt" : Return CInt(number * 2540 / 72)
                Case "pc" : Return CInt(number * 2540 / 6)
                Case Else : Return CInt(number * 2540 / 96)
            End Select
        End Function

        Friend Shared Function Millimetres(ByVal hundredths As Integer) As String
            Return (hundredths / 100.0).ToString("0.##", CultureInfo.InvariantCulture) & "mm"
        End Function

    End Class

    ' The document's bitmap table. getByName gives back the picture's URL, which a shape's GraphicURL
    ' takes into the package.
    Public Class BitmapTable
        Private ReadOnly bitmaps As Dictionary(Of String, String)

        Friend Sub New(ByVal bitmaps As Dictionary(Of String, String))
            Me.bitmaps = bitmaps
        End Sub

        Public Sub insertByName(ByVal name As String, ByVal url As String)
            bitmaps.Add(name, url)
        End Sub

        Public Function getByName(ByVal name As String) As String
            Return bitmaps(name)
        End Function

        ''' <summary>
        ''' A name that is not in the table is ignored here, whereas UNO's removeByName throws
        ''' NoSuchElementException.
        ''' </summary>
        Public Sub removeByName(ByVal name As String)
            bitmaps.Remove(name)
        End Sub
    End Class

    ' The shapes of a sheet or of a text's body: drawing elements with a width.
    Public Class DrawPage
        Private ReadOnly document As OfficeDocument
        Private ReadOnly root As XmlElement

        Friend Sub New(ByVal document As OfficeDocument, ByVal root As XmlElement)
            Me.document = document
            Me.root = root
        End Sub

        Private Function Shapes() As XmlNodeList
            Return root.SelectNodes(".//draw:*[@svg:width]", document.Names)
        End Function

        Public Function getCount() As Integer
            Return Shapes().Count
        End Function

        ''' <summary>
        ''' An index at or past the count gives a Shape over Nothing here, because XmlNodeList
        ''' returns Nothing for it, whereas UNO throws IndexOutOfBoundsException.
        ''' </summary>
        Public Function getByIndex(ByVal index As Integer) As Shape
            Return New Shape(document, Shapes()(index))
        End Function

        ' Into the sheet's table:shapes.
        Public Sub add(ByVal shape As Shape)
            Dim container = root.SelectSingleNode("table:shapes", document.Names)
            If container Is Nothing Then container = root.InsertAfter(document.Content.CreateElement("table", "shapes", OfficeDocument.NsTable), root.SelectSingleNode("office:forms", document.Names))
            container.AppendChild(shape.Element)
        End Sub
    End Class

    Public Class Shape
        Friend ReadOnly Document As OfficeDocument
        Friend ReadOnly Element As XmlElement

        Friend Sub New(ByVal document As OfficeDocument, ByVal element As XmlElement)
            Me.Document = document
            Me.Element = element
        End Sub

        Private Function Length(ByVal attribute As String) As Integer
            Return OfficeDocument.HundredthsOfMm(Element.GetAttribute(attribute, OfficeDocument.NsSvg))
        End Function

        Public ReadOnly Property Size As Size
            Get
                Return New Size With {.Width = Length("width"), .Height = Length("height")}
            End Get
        End Property

        Public Sub setSize(ByVal size As Size)
            Element.SetAttribute("width", OfficeDocument.NsSvg, OfficeDocument.Millimetres(size.Width))
            Element.SetAttribute("height", OfficeDocument.NsSvg, OfficeDocument.Millimetres(size.Height))
        End Sub

        Public ReadOnly Property Position As Point
            Get
                Return New Point With {.X = Length("x"), .Y = Length("y")}
            End Get
        End Property

        Public Sub setPosition(ByVal position As Point)
            Element.SetAttribute("x", OfficeDocument.NsSvg, OfficeDocument.Millimetres(position.X))
            Element.SetAttribute("y", OfficeDocument.NsSvg, OfficeDocument.Millimetres(position.Y))
        End Sub

        ' In 1/100 degree; ODF turns the shape about its origin, which moves into the translation.
        Public WriteOnly Property RotateAngle As Integer
            Set(ByVal angle As Integer)
                ' RotateAngle can only be set in this class, while the UNO shape property can also
                ' be read.
                Dim x = Element.GetAttribute("x", OfficeDocument.NsSvg), y = Element.GetAttribute("y", OfficeDocument.NsSvg)
                Element.SetAttribute("transform", OfficeDocument.NsDraw, String.Format(CultureInfo.InvariantCulture, "rotate ({0}) translate ({1} {2})", angle * Math.PI / 18000, If(x = "", "0mm", x), If(y = "", "0mm", y)))
                Element.RemoveAttribute("x", OfficeDocument.NsSvg)
                Element.RemoveAttribute("y", OfficeDocument.NsSvg)
            End Set
        End Property

        ' The picture of a graphic frame: setting a picture's URL puts the picture into the package.
        Public Property GraphicURL As String
            Get
                Dim image As XmlElement = Element.SelectSingleNode("draw:image", Document.Names)
                Return If(image Is Nothing, "", image.GetAttribute("href", OfficeDocument.NsXlink))
            End Get
            Set(ByVal url As String)
                If Element.LocalName <> "frame" Then Throw New MissingMemberException("GraphicURL")
                For Each old In Element.SelectNodes("draw:image", Document.Names).Cast(Of XmlNode).ToList()
                    Element.RemoveChild(old)
                Next
                Dim image = Document.Content.CreateElement("draw", "image", OfficeDocument.NsDraw)
                image.SetAttribute("href", OfficeDocument.NsXlink, Document.AddPicture(url))
                image.SetAttribute("type", OfficeDocument.NsXlink, "simple")
                image.SetAttribute("show", OfficeDocument.NsXlink, "embed")
                image.SetAttribute("actuate", OfficeDocument.NsXlink, "onLoad")
                Element.AppendChild(image)
            End Set
        End Property

        Public Sub dispose()
            Element.ParentNode.RemoveChild(Element)
        End Sub
    End Class

    Public Class SearchDescriptor
        Public Property SearchString As String
        Public Property SearchWords As Boolean
        Public Property SearchCaseSensitive As Boolean

        ' Where the search string first stands in text, or -1; an empty one is never found.
        Friend Function IndexIn(ByVal text As String) As Integer
            If String.IsNullOrEmpty(SearchString) Then Return -1
            Dim comparison = If(SearchCaseSensitive, StringComparison.Ordinal, StringComparison.OrdinalIgnoreCase)
            Dim index = text.IndexOf(SearchString, comparison)
            While index >= 0 AndAlso SearchWords AndAlso Not IsWholeWord(text, index)
                index = text.IndexOf(SearchString, index + 1, comparison)
            End While
            Return index
        End Function

        Private Function IsWholeWord(ByVal text As String, ByVal index As Integer) As Boolean
            Dim after = index + SearchString.Length
            Return (index = 0 OrElse Not Char.IsLetterOrDigit(text(index - 1))) AndAlso (after = text.Length OrElse Not Char.IsLetterOrDigit(text(after)))
        End Function
    End Class

End Namespace
