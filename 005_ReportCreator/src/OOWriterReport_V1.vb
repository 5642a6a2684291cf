' Fills a Writer prototype in the office suite from a control file of name/value line pairs, and
' saves one or more filled copies. It drives the suite through its COM service manager with
' late-bound calls. CaricaScheda_OOWriter opens the control file and the prototype, hands both to
' CaricaFileEdAggiorna_OOWriter_V1, then prints, shuts the suite down, deletes the bitmap and may
' reopen the result. The fill swaps placeholders for text, colours, text files, rich text or
' pictures; when the entries need more numbered pages than the prototype holds, it saves the copy,
' reloads the prototype and carries on. The picture helpers read module fields that
' varOOReadImageInfoWriterV1 must fill just before, and frame, window and controller references
' are shared through ExcelOOReport_V1.
Imports Microsoft.VisualBasic.Compatibility

Module OOWriterReport_V1

    ''' <summary>
    ''' The header buffer is declared with upper bound BUFFERSIZE, so it holds 65536 bytes; the JPEG
    ''' scan stops 10 bytes short of that bound so its look-ahead reads stay inside the array.
    ''' </summary>
    Private Const BUFFERSIZE = 65535

    ''' <summary>
    ''' Pixel size and bits per pixel of the image last read by varOOReadImageInfoWriterV1. They are
    ''' reset to 0 on each call and stay 0 when no header matches or the JPEG scan gives up;
    ''' BitmapReplace_OO and BitmapDaRuotare_OOWriter_V1 read them right after that call.
    ''' </summary>
    Private m_Width As Integer, m_Height As Integer
    Private m_Depth As Byte
    Private m_ImageType As ExcelReport.eImageType

    '-----------------------------------------
    Private Sub AddBitmapSUM_OOWriter_V1(ByRef CurrentDocument As Object, ByVal NameFile As String)
        ' Puts the picture NameFile into the tallest shape on the document's draw page, keeping
        ' the earlier shape on equal heights; e.g. heights 3000, 5000, 5000 pick index 1. With one
        ' shape the scan is skipped and index 0 is used; with an empty page (MaxPosiz -1) nothing
        ' is replaced.
        On Error GoTo err_label

        Dim j As Short, oShape As Object, TmpBitmapPos As Short
        Dim MaxValor As Double, MaxPosiz As Short, SumDrawPage As Object

        TmpBitmapPos = 0
        MaxValor = -1
        SumDrawPage = CurrentDocument.getDrawpage()
        MaxPosiz = SumDrawPage.getCount() - 1
        If (MaxPosiz > 0) Then
            For j = 0 To (SumDrawPage.getCount() - 1)
                oShape = SumDrawPage.getByIndex(j)
                If j = 0 Then
                    MaxValor = oShape.Size.Height
                    TmpBitmapPos = 0
                ElseIf MaxValor < oShape.Size.Height Then
                    MaxValor = oShape.Size.Height
                    TmpBitmapPos = j
                End If
            Next j
        End If
        If MaxPosiz >= 0 Then
            ReplaceShape(CurrentDocument, TmpBitmapPos, False, NameFile)
        End If
        Exit Sub
err_label:
        CreazioneScheda.WriteErrorLog(Err.Number, Err.Description, Erl(), "AddBitmapSUM_OOWriter_V1")
    End Sub

    Private Sub FileReplace_OOWriter_V1(ByRef CurrentDocument As Object, ByVal textOld As String, ByVal filename As String)
        ' Cerca nel documento la prima occorrenza di textOld e la sostituisce inserendo al suo posto il
        ' contenuto del file, filename
        On Error GoTo err_label

        Dim bPagina As Boolean = False
        Dim SearchItem As Object, CellaDiTesto As String, NumeroDelFile As Short, riga As String
        Dim SearchDescriptor As Object

        SearchDescriptor = CurrentDocument.createSearchDescriptor
        ' Setto le proprieta' per l'oggetto che effettua la ricerca
        With SearchDescriptor
            .SearchString = textOld ' lui cerca questa stringa
            .SearchWords = False ' Se True cerca parole intere, altrimenti trova parole contenenti la stringa
            .SearchCaseSensitive = False ' Se True rispetta minuscole e maiucole
        End With

        ' Effettua la ricerca nel documento e restituisce un oggetto che rappresenta la cella contenente il testo
        SearchItem = CurrentDocument.findFirst(SearchDescriptor)

        If Not SearchItem Is Nothing Then
            ' The file is read only when a match exists, and each line, the last one too, gets a
            ' trailing Chr(13); e.g. a file with lines a and b gives "a" & CR & "b" & CR.
            NumeroDelFile = FreeFile()
            FileOpen(NumeroDelFile, filename, OpenMode.Input, OpenAccess.Default)

            ' Leggo il file riga alla volta e sommo le ed aggiungo l'a-capo
            Do While Not EOF(NumeroDelFile)
                riga = LineInput(NumeroDelFile)
                CellaDiTesto &= riga & Chr(13)
            Loop
            FileClose(NumeroDelFile)

            ' Rimpiazzo il contenuto della cella con il contenuto intero del file
            SearchItem.setstring(CellaDiTesto)
        End If
        Exit Sub
err_label:
        CreazioneScheda.WriteErrorLog(Err.Number, Err.Description, Erl(), "FileReplace_OOWriter_V1")
    End Sub

    Private Sub BitmapReplace_OO(ByRef CurrentDocument As Object, ByVal codice As String, ByVal valore As String)
        On Error GoTo err_label

        ' The picture valore takes the place of every whole-word, case-sensitive match of codice, at
        ' its own size (pixels at 96 dpi, in 1/100 mm), as BitmapReplace_WORD does in Word.
        Dim SearchDescriptor As Object, SearchItem As Object, ListOfBmp As Object, Picture As Object, PictureSize As Object

        ' This call must come first, because the sizes set in the loop come from the m_Width and
        ' m_Height fields it fills.
        varOOReadImageInfoWriterV1(valore)
        ListOfBmp = CurrentDocument.createInstance("com.sun.star.drawing.BitmapTable")
        ' The picture is registered once in the document's bitmap table under a fixed name, and
        ' getByName then gives the URL each new shape takes as its graphicurl; backslashes become
        ' slashes to form a file URL.
        ListOfBmp.insertByName("CODEPICTURE", "file:///" & Replace(valore, "\", "/"))
        SearchDescriptor = CurrentDocument.createSearchDescriptor
        With SearchDescriptor
            .SearchString = codice
            .SearchWords = True
            .SearchCaseSensitive = True
        End With
        SearchItem = CurrentDocument.findFirst(SearchDescriptor)
        Do While Not SearchItem Is Nothing
            Picture = CurrentDocument.createInstance("com.sun.star.drawing.GraphicObjectShape")
            Picture.graphicurl = ListOfBmp.getByName("CODEPICTURE")
            SearchItem.getText().insertTextContent(SearchItem, Picture, True)
            PictureSize = Picture.Size
            ' Example: a 96-pixel-wide image gives 96 * 2540 / 96 = 2540, i.e. 25.4 mm.
            PictureSize.Width = m_Width * 2540 / 96
            PictureSize.Height = m_Height * 2540 / 96
            Picture.setSize(PictureSize)
            ' findFirst starts from the top each time; the loop moves on because insertTextContent
            ' with absorb True replaced the matched text, so that spot no longer matches.
            SearchItem = CurrentDocument.findFirst(SearchDescriptor)
        Loop
        ' The name is free again for the next call, as in ReplaceShape.
        ListOfBmp.removeByName("CODEPICTURE")
        Exit Sub

err_label:
        CreazioneScheda.WriteErrorLog(Err.Number, Err.Description, Erl(), "BitmapReplace_OO")
    End Sub

    '-----------------------------------------
    Private Sub varOOReadImageInfoWriterV1(ByVal sFileName As String)
        ' Detects PNG, GIF, BMP or JPEG from the first 65536 bytes of sFileName and stores type,
        ' size and depth in the module fields. Whatever the type, the file is first copied to
        ' tmp\copyFile.bmp under the application directory, and only that copy is opened.
        On Error GoTo err_label
        Dim TmpFile As String
        ' Start image analysis
        ' **************************************************
        ' Reset global variables
        m_Width = 0
        m_Height = 0
        m_Depth = 0
        m_ImageType = ExcelReport.eImageType.itUNKNOWN

        ' Open file

        Dim FileNr As Short
        Dim bBuffer(BUFFERSIZE) As Byte '  Buffer per leggere il file

        ' start analysis
        ' ===============================================
        FileNr = FreeFile()
        TmpFile = My.Application.Info.DirectoryPath & "\tmp\copyFile.bmp"

        FileCopy(sFileName, TmpFile)
        FileOpen(FileNr, TmpFile, OpenMode.Binary, OpenAccess.Default)

        ' Init and get the file header
        FileGet(FileNr, bBuffer, 1)

        ' FileGet read from byte position 1, the first byte of the file, so bBuffer(0) holds file
        ' byte 0 and the offsets below are 0-based file offsets.
        FileClose(FileNr)
        ' --- Check PNG
        ' 137 80 78 71
        If (bBuffer(0) = 137 And bBuffer(1) = 80 And bBuffer(2) = 78) Then
            ' Width and height are the big-endian IHDR fields at offsets 16–19 and 20–23, of which
            ' the two low bytes are combined with the later byte as lsb; e.g. width 800 is stored
            ' 0 0 3 32, so bBuffer(18)=3 and bBuffer(19)=32 give 32 + 3*256 = 800. Byte 24 is the
            ' bit depth and byte 25 the colour type.
            m_ImageType = ExcelReport.eImageType.itPNG
            ' Read PNG Depth: http://www.w3.org/TR/PNG-IHDR
            Select Case bBuffer(25)
                Case 0 ' Grayscale - Allowed bit depths: 1, 2, 4, 8, 16
                    m_Depth = bBuffer(24)
                Case 2 ' Truecolor - Allowed bit depths: 8, 16
                    m_Depth = bBuffer(24) * 3
                Case 3 ' Indexed - Allowed bit depths: 1, 2, 4, 8
                    m_Depth = 8
                Case 4 ' Grayscale with alpha - Allowed bit depths: 8, 16
                    m_Depth = bBuffer(24) * 2
                Case 6 ' Truecolor with alpha - Allowed bit depths: 8, 16
                    m_Depth = bBuffer(24) * 4
                Case Else
                    m_ImageType = ExcelReport.eImageType.itUNKNOWN
            End Select

            ' The size is read only when m_ImageType is still nonzero after the Select, which
            ' resets it for colour types not listed.
            If m_ImageType Then
                m_Width = varOOMultWriterV1(bBuffer(19), bBuffer(18))
                m_Height = varOOMultWriterV1(bBuffer(23), bBuffer(22))
            End If
        End If

        ' --- Check GIF
        ' "GIF8"
        ' 71 73 70 56
        If (bBuffer(0) = 71 And bBuffer(1) = 73 And bBuffer(2) = 70) Then
            ' GIF keeps the screen width and height little-endian at offsets 6–7 and 8–9; depth is
            ' the low three bits of the packed byte at offset 10 plus one, e.g. 247 gives (247 And
            ' 7) + 1 = 8.
            m_ImageType = ExcelReport.eImageType.itGIF
            ' Read GIF dimensions
            m_Width = varOOMultWriterV1(bBuffer(6), bBuffer(7))
            m_Height = varOOMultWriterV1(bBuffer(8), bBuffer(9))
            ' Read GIF Depth: http://php.net/manual/en/function.getimagesize.php
            m_Depth = (bBuffer(10) And 7) + 1
        End If

        ' --- Check BMP
        ' "BM"
        ' 66 77
        If (bBuffer(0) = 66 And bBuffer(1) = 77) Then
            ' BMP width and height are little-endian at offsets 18 and 22, of which the two low
            ' bytes are used, and the bits per pixel is at offset 28.
            m_ImageType = ExcelReport.eImageType.itBMP
            m_Width = varOOMultWriterV1(bBuffer(18), bBuffer(19))
            m_Height = varOOMultWriterV1(bBuffer(22), bBuffer(23))
            m_Depth = bBuffer(28)
        End If

        ' --- check JPEG
        If (m_ImageType = ExcelReport.eImageType.itUNKNOWN) Then
            ' Search for the first 0xFFC0
            Dim nIndex As Integer

            ' JPEG is tried only when no other signature matched; the scan looks for the byte run
            ' 255 216 255 anywhere in the buffer and gives up near its end, leaving size and depth
            ' at 0.
            Do Until (bBuffer(nIndex) = 255 And bBuffer(nIndex + 1) = 216 And bBuffer(nIndex + 2) = 255) Or nIndex >= BUFFERSIZE - 10
                ' google 255 216
                nIndex = nIndex + 1
            Loop

            ' Skipping the 255 216 pair leaves nIndex on the 255 that opens the first marker
            ' segment.
            nIndex = nIndex + 2
            If (nIndex >= BUFFERSIZE - 10) Then Exit Sub ' no

            While (True)
                ' A 255 followed by a non-255 byte is a marker, and nIndex then points at its
                ' code; the listed codes are the start-of-frame markers that carry the image size,
                ' and any other segment is skipped by its big-endian length. Example: 255 224 0 16
                ' at p..p+3 puts nIndex at p+1, adding 16 reaches p+17, the segment's last byte,
                ' and the Else branch then steps to p+18.
                If (bBuffer(nIndex) = 255 And bBuffer(nIndex + 1) <> 255) Then
                    nIndex = nIndex + 1
                    Select Case bBuffer(nIndex)
                        Case &HC0, &HC1, &HC2, &HC3, &HC5, &HC6, &HC7, &HC9, &HCA, &HCB, &HCD, &HCE, &HCF
                            Exit While
                    End Select
                    nIndex = nIndex + varOOMultWriterV1(bBuffer(nIndex + 2), bBuffer(nIndex + 1))
                    If (nIndex >= BUFFERSIZE - 10) Then Exit Sub ' no
                Else
                    nIndex = nIndex + 1
                    If (nIndex >= BUFFERSIZE - 10) Then Exit Sub ' no
                End If
            End While

            m_ImageType = ExcelReport.eImageType.itJPEG
            ' After the marker the frame header holds length (2 bytes), precision (1), height (2),
            ' width (2) and component count (1), big-endian, hence offsets 4 to 8; depth is 8 bits
            ' per component, e.g. 3 components give 24.
            m_Height = varOOMultWriterV1(bBuffer(nIndex + 5), bBuffer(nIndex + 4))
            m_Width = varOOMultWriterV1(bBuffer(nIndex + 7), bBuffer(nIndex + 6))
            m_Depth = bBuffer(nIndex + 8) * 8
        End If

        ' The temporary copy is deleted only on this normal path.
        Kill(TmpFile)
        ' ===============================================
        Exit Sub
err_label:
        CreazioneScheda.WriteErrorLog(Err.Number, Err.Description, Erl(), "varOOReadImageInfoWriterV1")
    End Sub

    ''' <summary>
    ''' Joins two bytes into a 16-bit value as lsb + msb * 256, e.g. lsb 16 and msb 2 give 528;
    ''' big-endian callers pass the later byte as lsb.
    ''' </summary>
    Private Function varOOMultWriterV1(ByVal lsb As Byte, ByVal msb As Byte) As Integer
        On Error GoTo err_label

        varOOMultWriterV1 = lsb + (msb * 256)
        Exit Function
err_label:
        CreazioneScheda.WriteErrorLog(Err.Number, Err.Description, Erl(), "varOOMultWriterV1")
    End Function

    ''' <summary>
    ''' True when the image's orientation differs from the zone's. That means a landscape zone with
    ''' a portrait image, or a portrait or square zone with a landscape image; an image with equal
    ''' sides never rotates. Example: zone 10000 × 5000 and image 600 × 800 give True. On error the
    ''' result is False.
    ''' </summary>
    Private Function BitmapDaRuotare_OOWriter_V1(ByVal NameFile As String, ByVal WidthBmp As Single, ByVal HeightBmp As Single) As Boolean
        On Error GoTo err_label

        'NameFile=nome del bitmap
        'WidthBmp=larghezza della zona su cui va messo il bitmap
        'HeightBmp=altezza della zona su cui va messo il bitmap
        Call varOOReadImageInfoWriterV1(NameFile)

        If WidthBmp > HeightBmp Then
            If m_Width < m_Height Then BitmapDaRuotare_OOWriter_V1 = True
        Else
            If m_Width > m_Height Then BitmapDaRuotare_OOWriter_V1 = True
        End If

        Exit Function
err_label:
        CreazioneScheda.WriteErrorLog(Err.Number, Err.Description, Erl(), "BitmapDaRuotare_OOWriter_V1")
        Return False
    End Function

    '-----------------------------------------
    Private Sub ReplaceShape(ByRef CurrentDocument As Object, ByVal Index As Short, ByVal isInlineShape As Boolean, ByVal NameFile As String)
        ' Swaps the picture of draw-page shape Index for the file NameFile. The shape's size, read
        ' after the swap, is the zone passed to BitmapDaRuotare_OOWriter_V1 to decide the
        ' rotation.
        On Error GoTo err_label

        Dim foundShape As Object, Height As Single, Width As Single
        Dim foundT As String, ListOfBmp As Object, UrlPrecedente As String, UrlFileBmp As String
        Dim SumDrawPage As Object

        UrlFileBmp = "file:///" & NameFile

        ListOfBmp = CurrentDocument.createInstance("com.sun.star.drawing.BitmapTable")
        ' The file URL goes into the document's bitmap table under a fixed name so getByName
        ' returns a URL the shape's graphicurl takes; the name is removed right after so the next
        ' call can register it again.
        If Not (ListOfBmp Is Nothing) Then ListOfBmp.insertByName("MAINPICTURE", UrlFileBmp)
        If Not (ListOfBmp Is Nothing) Then foundT = ListOfBmp.getByName("MAINPICTURE")
        SumDrawPage = CurrentDocument.getDrawpage()
        foundShape = SumDrawPage.getByIndex(Index)
        UrlPrecedente = foundShape.graphicurl
        foundShape.graphicurl = foundT
        ListOfBmp.removeByName("MAINPICTURE")
        Height = foundShape.Size.Height
        Width = foundShape.Size.Width
        ListOfBmp = Nothing

        ' RotateAngle is in hundredths of a degree, so -9000 is a quarter turn.
        If BitmapDaRuotare_OOWriter_V1(NameFile, Width, Height) = True Then foundShape.RotateAngle = -9000
        ListOfBmp = Nothing
        SumDrawPage = Nothing
        foundShape = Nothing
        Exit Sub
err_label:
        CreazioneScheda.WriteErrorLog(Err.Number, Err.Description, Erl(), "ReplaceShape")
    End Sub

    ''' <summary>
    ''' Replaces only the first "." with the first character of the separator; e.g. "1234.56" with
    ''' "," gives "1234,56" and "1.234.5" gives "1,234.5". Text without a dot comes back unchanged.
    ''' </summary>
    Private Function OOWriter_FormatNumericalString( _
ByVal TextToReplacement As String, _
ByVal stringaDelSeparatoreDeiDecimali As String _
) As String

        On Error GoTo err_label

        Dim IndiceDelPunto As Short

        IndiceDelPunto = InStr(TextToReplacement, ".", CompareMethod.Binary)
        ' cerca se c'e' il punto
        If IndiceDelPunto > 0 Then
            ' se ce' il punto, lo sostituisce con la virgola
            Mid(TextToReplacement, IndiceDelPunto, 1) = stringaDelSeparatoreDeiDecimali
        End If

        Return TextToReplacement
err_label:
        CreazioneScheda.WriteErrorLog(Err.Number, Err.Description, Erl(), "OOWriter_FormatNumericalString")
    End Function

    ''' <summary>
    ''' True when TextToFind occurs anywhere as a substring, regardless of case; an error also gives
    ''' False. The fill uses it to probe placeholders and to count page suffixes.
    ''' </summary>
    Private Function TextFind_OOWriter_V1(ByRef CurrentDocument As Object, ByVal TextToFind As String) As Boolean
        On Error GoTo err_label

        Dim SearchDescriptor As Object, SearchItem As Object
        Dim TextFindOK As Boolean = False

        SearchDescriptor = CurrentDocument.createSearchDescriptor
        With SearchDescriptor
            .SearchString = TextToFind
            .SearchWords = False
            .SearchCaseSensitive = False
        End With


        SearchItem = CurrentDocument.findFirst(SearchDescriptor)

        If Not SearchItem Is Nothing Then
            TextFindOK = True
        End If

        Return TextFindOK
err_label:
        CreazioneScheda.WriteErrorLog(Err.Number, Err.Description, Erl(), "TextFind_OOWriter_V1")
        Return False
    End Function

    ''' <summary>
    ''' Replaces every whole-word, case-insensitive match of textOld with textNew. Each pass calls
    ''' findFirst from the top again, so the loop ends only when no match is left, and textNew must
    ''' not itself match textOld. A nonzero ColorToDeflection is set as CharColor on the match
    ''' before the text is written; 0 leaves the colour alone.
    ''' </summary>
    Private Sub TextReplace_OOWriter_V1(ByRef CurrentDocument As Object, ByVal textOld As String, ByVal textNew As String, ByVal ColorToDeflection As Integer)
        On Error GoTo err_label

        Dim bPagina As Boolean = False, SearchItem As Object
        Dim SearchDescriptor As Object

        SearchDescriptor = CurrentDocument.createSearchDescriptor
        With SearchDescriptor
            .SearchString = textOld
            .SearchWords = True
            .SearchCaseSensitive = False
        End With

        Do
            SearchItem = CurrentDocument.findFirst(SearchDescriptor)

            If SearchItem Is Nothing Then Exit Sub ' Non ha trovato niente, esce


            ' Modifica il colore della parte di testo se richiesto
            If ColorToDeflection <> 0 Then
                SearchItem.CharColor = ColorToDeflection
            End If

            ' Sostituisce il testo

            SearchItem.setstring(textNew)

        Loop While 0 = 0

        Exit Sub
err_label:
        CreazioneScheda.WriteErrorLog(Err.Number, Err.Description, Erl(), "TextReplace_OOWriter_V1")
    End Sub

    ''' <summary>
    ''' Inserts the file's text for every whole-word match of textOld: the file is loaded into the
    ''' hidden rich-text control of CreazioneSchedaForm, and its Text property, plain text without
    ''' formatting, is what gets written. An empty filename erases the placeholder.
    ''' </summary>
    Private Sub NoteReplace_OOWriter_V1(ByRef CurrentDocument As Object, ByVal textOld As String, ByVal filename As String)
        On Error GoTo err_label

        ' Sostituisce textOld con il contenuto del file filename interpretato come Rich Text Format

        If filename <> "" Then

            My.Forms.CreazioneSchedaForm.rtfData.Visible = False
            Call My.Forms.CreazioneSchedaForm.rtfData.LoadFile(filename)

            ' Assegna il rich text alla zona di editing rtf che poi copia tutta nella sheet.
            ' L' intermediazione e' necessaria perche' dare il comando diretto di copia di un rich text
            ' dal file di origine (rtf non per forza) a quello di destinazione copia tutto il contenuto
            ' degli oggetti rtf, sia quelli visibili che non.

            Call TextReplace_OOWriter_V1(CurrentDocument, textOld, My.Forms.CreazioneSchedaForm.rtfData.Text, 0)

            Exit Sub

        Else

            Call TextReplace_OOWriter_V1(CurrentDocument, textOld, "", 0)

        End If
        Exit Sub
err_label:
        CreazioneScheda.WriteErrorLog(Err.Number, Err.Description, Erl(), "NoteReplace_OOWriter_V1")
    End Sub

    ' ------------------------------------------------------------------
    Public Sub saveReport_OOWriter_V1(ByRef MasterObjServiceManager As Object, _
    ByRef CurrentDocument As Object, _
    ByVal NomeDellaScheda As String, _
    ByVal OutputReportHTML As Boolean, _
    ByVal OutputReportPDF As Boolean)

        ' ------------------------------------------------------------------------------------
        ' Salva il documento nella directory indicata in NomeDellaScheda
        ' ------------------------------------------------------------------------------------
        On Error GoTo err_label

        ' Saves CurrentDocument in one of three ways: HTML through the Writer HTML filter, PDF by
        ' printing a hidden copy to a PDF printer, or the document's native format. When both
        ' flags are set, HTML wins. Before any branch the name is normalised and stored in
        ' ExcelReport.globalUltimaSchedaSalvata.
        Dim aPrintOpts(0) As Object, NomeDellaSchedaTmp() As String, sHtmlFullPath As String, NomeDellaSchedaPdf As String
        Dim oStarBasic As Object, oDoc As Object, StrNomeTmp As String
        Dim oDocController As Object, oFrame As Object, oFrameToPrint As Object, oWindowToPrint As Object
        Dim aPrintOpts2() As Object, aPrintArgs() As Object
        Dim aPageArgs(1) As Object, oPrintReportFullPath As Object

        ReDim aPrintArgs(0)
        ReDim aPrintOpts2(4)

        ' --------------------------------------
        NomeDellaScheda = Replace(NomeDellaScheda, "\", "/", , -1, CompareMethod.Binary)
        ' Example: C:\out\rep2.doc becomes C:/out/rep2.odt; a .html or .pdf name only has its
        ' slashes changed.
        NomeDellaScheda = Replace(NomeDellaScheda, ".doc", ".odt", , -1, CompareMethod.Binary)
        ExcelReport.globalUltimaSchedaSalvata = NomeDellaScheda


        If OutputReportHTML = True Then
            NomeDellaSchedaTmp = Split(NomeDellaScheda, "/", , CompareMethod.Binary)
            StrNomeTmp = NomeDellaSchedaTmp(UBound(NomeDellaSchedaTmp))
            NomeDellaSchedaTmp(UBound(NomeDellaSchedaTmp)) = StrNomeTmp
            StrNomeTmp = Join(NomeDellaSchedaTmp, "/")
            sHtmlFullPath = StrNomeTmp

            ' salva il file rappresentazione del report corrente in formato html
            aPageArgs(0) = MasterObjServiceManager.Bridge_GetStruct("com.sun.star.beans.PropertyValue")
            aPageArgs(1) = MasterObjServiceManager.Bridge_GetStruct("com.sun.star.beans.PropertyValue")
            aPageArgs(0).Name = "FilterName"
            aPageArgs(0).Value = "HTML (StarWriter)"
            aPageArgs(1).Name = "Asynchron"
            aPageArgs(1).Value = False

            CurrentDocument.storeAsURL("file:///" & sHtmlFullPath, aPageArgs)

        ElseIf OutputReportPDF = True Then
            ' PDF output needs the named printer; when it is missing, nothing is saved and no
            ' error is raised.
            If ExcelReport.PrinterExists("PDFCreator") = True Then

                oPrintReportFullPath = NomeDellaScheda
                oPrintReportFullPath = Replace(oPrintReportFullPath, "\", "/", , -1, CompareMethod.Binary)
                NomeDellaSchedaTmp = Split(oPrintReportFullPath, "/", , CompareMethod.Binary)
                ' The document is first stored as .odt in the tmp folder of the application
                ' directory under the final file name, e.g. C:/out/rep.pdf gives tmp/rep.odt; that
                ' copy is reloaded hidden and printed, so the printer, not storeAsURL, makes the
                ' PDF.
                NomeDellaSchedaPdf = My.Application.Info.DirectoryPath & "\tmp\" & NomeDellaSchedaTmp(UBound(NomeDellaSchedaTmp))
                NomeDellaSchedaPdf = Replace(NomeDellaSchedaPdf, "\", "/", , -1, CompareMethod.Binary)

                NomeDellaSchedaPdf = Replace(NomeDellaSchedaPdf, ".pdf", ".odt", , -1, CompareMethod.Binary)

                CurrentDocument.storeAsURL("file:///" & NomeDellaSchedaPdf, New Object() {})

                oStarBasic = MasterObjServiceManager.createInstance("com.sun.star.frame.DispatchHelper")

                aPrintOpts(0) = MasterObjServiceManager.Bridge_GetStruct("com.sun.star.beans.PropertyValue")
                aPrintOpts(0).Name = "Hidden"
                aPrintOpts(0).Value = True

                oDoc = ExcelOOReport_V1.desktop.Loadcomponentfromurl("file:///" & NomeDellaSchedaPdf, "_blank", 0, aPrintOpts)

                oDocController = oDoc.getCurrentController()
                oFrame = oDocController.getFrame()
                oFrameToPrint = ExcelOOReport_V1.desktop.ActiveFrame
                oWindowToPrint = oFrameToPrint.GetContainerWindow()
                oWindowToPrint.setvisible(False)

                aPrintArgs(0) = MasterObjServiceManager.Bridge_GetStruct("com.sun.star.beans.PropertyValue")
                aPrintArgs(0).Name = "Name"
                aPrintArgs(0).Value = "PDFCreator"
                oDoc.Printer = VB6.CopyArray(aPrintArgs)

                aPrintOpts2(0) = MasterObjServiceManager.Bridge_GetStruct("com.sun.star.beans.PropertyValue")
                aPrintOpts2(1) = MasterObjServiceManager.Bridge_GetStruct("com.sun.star.beans.PropertyValue")
                aPrintOpts2(2) = MasterObjServiceManager.Bridge_GetStruct("com.sun.star.beans.PropertyValue")
                aPrintOpts2(3) = MasterObjServiceManager.Bridge_GetStruct("com.sun.star.beans.PropertyValue")
                aPrintOpts2(0).Name = "Copies"
                aPrintOpts2(0).Value = 1
                aPrintOpts2(1).Name = "Collate"
                aPrintOpts2(1).Value = True
                aPrintOpts2(2).Name = "Wait"
                aPrintOpts2(2).Value = True
                aPrintOpts2(3).Name = "Asynchron"
                aPrintOpts2(3).Value = False

                ' Wait True and Asynchron False ask for a synchronous print, which has to end
                ' before close(True) discards the hidden copy.
                oStarBasic.executeDispatch(oFrame, ".uno:Print", "", 0, aPrintOpts2)
                oDoc.close(True)
            End If

        Else

            ' With no FilterName the document is stored in its own format, under the .odt name set
            ' above.
            aPageArgs(0) = MasterObjServiceManager.Bridge_GetStruct("com.sun.star.beans.PropertyValue")
            aPageArgs(0).Name = "Asynchron"
            aPageArgs(0).Value = False

            CurrentDocument.storeAsURL("file:///" & NomeDellaScheda, aPageArgs)

        End If
        Exit Sub
err_label:
        CreazioneScheda.WriteErrorLog(Err.Number, Err.Description, Erl(), "saveReport_OOWriter_V1")
    End Sub

    ''' <summary>
    ''' Runs a whole report: reads the control file, starts the suite, fills and saves copies
    ''' through CaricaFileEdAggiorna_OOWriter_V1, optionally prints, shuts the suite down and
    ''' optionally reopens the last copy. A failing step clears OkToRun and skips the later steps
    ''' while the cleanup still runs, and the result is OkToRun.
    ''' </summary>
    Public Function CaricaScheda_OOWriter( _
    ByVal nomeDelFileDaCaricare As String, _
    ByVal loadResult As Boolean, _
    ByVal printResult As Boolean _
    ) As Boolean
        On Error GoTo err_label

        Dim IndiceDelFileDaCaricare As Short, NomeDellaPrimaScheda As String, MasterObjServiceManager As Object
        Dim NomeDelPrototipo As String, OkToRun As Boolean, CurrentDocument As Object
        Dim sDocURL As String, demoURL As String, i2 As Short, aProps(0) As Object
        Dim BitmapName As String, true_doc As Boolean, noPrototipo As Boolean

        ' ----------------------------------------------------------------------

        Dim oStarBasicDispatches As Object
        Dim aPrintOpts(3) As Object

        noPrototipo = False ' Se false vuol dire che non ha ancora aperto il prototipo
        true_doc = False ' Se false vuol dire quando va in errore non deve chiudere il file
        ' perche' non e' ancora stato aperto

        OkToRun = True
        IndiceDelFileDaCaricare = 1
        ' File number 1 is fixed rather than taken from FreeFile; the fill reads the rest of the
        ' file, as name/value line pairs, through this same number.
        FileOpen(IndiceDelFileDaCaricare, nomeDelFileDaCaricare, OpenMode.Input, OpenAccess.Default)
        ' Il primo rigo e' il nome del prototipo, il secondo rigo il nome della prima scheda, il terzo rigo e' il nome del file bmp
        NomeDelPrototipo = LineInput(IndiceDelFileDaCaricare) ' legge il nome del prototipo
        NomeDellaPrimaScheda = LineInput(IndiceDelFileDaCaricare) ' legge il nome della prima scheda
        BitmapName = LineInput(IndiceDelFileDaCaricare) ' legge il nome del bitmap
        true_doc = True ' inizializzo le variabili
        ExcelReport.globalBitmapName = BitmapName

        ' The service manager is the entry point to the suite; its Bridge_GetStruct builds the
        ' PropertyValue structs passed to every load, store and dispatch.
        MasterObjServiceManager = CreateObject("com.sun.star.ServiceManager")

        If MasterObjServiceManager Is Nothing Then
            OkToRun = False
        Else
            ExcelOOReport_V1.desktop = MasterObjServiceManager.createInstance("com.sun.star.frame.Desktop")
            If ExcelOOReport_V1.desktop Is Nothing Then
                OkToRun = False
                ' No desktop object, an error has occurred
            End If
            aProps(0) = MasterObjServiceManager.Bridge_GetStruct("com.sun.star.beans.PropertyValue")
        End If

        If OkToRun = True Then
            aProps(0).Name = "Hidden"
            aProps(0).Value = False
            ' The prototype opens in a new frame (_blank) with Hidden False; its frame and window
            ' are then taken from the desktop's ActiveFrame and hidden.
            CurrentDocument = ExcelOOReport_V1.desktop.Loadcomponentfromurl("file:///" & NomeDelPrototipo, "_blank", 0, aProps)
            Program.Sleep(1000)
            If CurrentDocument Is Nothing Then OkToRun = False
        End If

        If OkToRun = True Then
            ExcelOOReport_V1.oframe = ExcelOOReport_V1.desktop.ActiveFrame
            If ExcelOOReport_V1.oframe Is Nothing Then OkToRun = False
        End If
        ' For avoiding screen flicker
        If OkToRun = True Then
            ExcelOOReport_V1.owindow = ExcelOOReport_V1.oframe.GetContainerWindow
            If ExcelOOReport_V1.owindow Is Nothing Then
                OkToRun = False
            Else
                ExcelOOReport_V1.owindow.setvisible(False)
            End If
        End If
        If OkToRun = True Then
            ExcelOOReport_V1.objDocController = CurrentDocument.getCurrentController
            If ExcelOOReport_V1.objDocController Is Nothing Then OkToRun = False
        End If
        If OkToRun = True Then
            ExcelOOReport_V1.objDocFrame = ExcelOOReport_V1.objDocController.getFrame
            If ExcelOOReport_V1.objDocFrame Is Nothing Then OkToRun = False
        End If

        noPrototipo = True ' ha aperto il prototipo senza errori

        If OkToRun = True Then
            sDocURL = CaricaFileEdAggiorna_OOWriter_V1(MasterObjServiceManager, CurrentDocument, IndiceDelFileDaCaricare, NomeDelPrototipo, NomeDellaPrimaScheda, BitmapName)
            ' An error in the fill gives back no name: nothing is printed or opened after it.
            If sDocURL = "" Then OkToRun = False
        End If

        ' The control file is closed only after the fill, which reads from it; true_doc then tells
        ' the error handler there is nothing left to close.
        FileClose(IndiceDelFileDaCaricare)
        true_doc = False ' Dopo la chiusura del formo false perche' il file non e' piu aperto

        If OkToRun = True Then
            ' Printing targets ExcelOOReport_V1.oframe, which the fill sets again to
            ' desktop.ActiveFrame on each prototype reload.
            If printResult = True Then
                oStarBasicDispatches = MasterObjServiceManager.createInstance("com.sun.star.frame.DispatchHelper")
                aPrintOpts(0) = MasterObjServiceManager.Bridge_GetStruct("com.sun.star.beans.PropertyValue")
                aPrintOpts(1) = MasterObjServiceManager.Bridge_GetStruct("com.sun.star.beans.PropertyValue")
                aPrintOpts(2) = MasterObjServiceManager.Bridge_GetStruct("com.sun.star.beans.PropertyValue")
                aPrintOpts(3) = MasterObjServiceManager.Bridge_GetStruct("com.sun.star.beans.PropertyValue")
                aPrintOpts(0).Name = "Copies"
                aPrintOpts(0).Value = 1
                aPrintOpts(1).Name = "Collate"
                aPrintOpts(1).Value = True
                aPrintOpts(2).Name = "Wait"
                aPrintOpts(2).Value = True
                aPrintOpts(3).Name = "Asynchron"
                aPrintOpts(3).Value = False

                oStarBasicDispatches.executeDispatch(ExcelOOReport_V1.oframe, ".uno:Print", "", 0, aPrintOpts)
            End If
        End If

        ' Cleanup runs whatever OkToRun is: the document is closed, the suite terminated and every
        ' shared reference in ExcelOOReport_V1 cleared, so a later call starts from scratch.
        If Not ExcelOOReport_V1.owindow Is Nothing Then ExcelOOReport_V1.owindow.Visible = False
        If Not CurrentDocument Is Nothing Then CurrentDocument.Close(True)
        CurrentDocument = Nothing
        If Not ExcelOOReport_V1.desktop Is Nothing Then ExcelOOReport_V1.desktop.Terminate()
        oStarBasicDispatches = Nothing
        MasterObjServiceManager = Nothing
        ExcelOOReport_V1.desktop = Nothing
        ExcelOOReport_V1.oframe = Nothing
        ExcelOOReport_V1.owindow = Nothing
        ExcelOOReport_V1.objDocController = Nothing
        ExcelOOReport_V1.objDocFrame = Nothing

        Dim ora_save As Single

        ' The bitmap file is deleted with retries: an error in Kill jumps to cancel_err, whose
        ' Resume lands on error_label1 inside the loop, which waits 500 ms and tries again until
        ' 10 seconds from the first attempt have passed; a successful Kill leaves the loop at
        ' once.
        If Not Dir(BitmapName, FileAttribute.Normal) = "" Then
            ora_save = Timer
            On Error GoTo cancel_err
            Do While Timer < ora_save + 10
                Kill(BitmapName)
                Exit Do
error_label1:
                Program.Sleep(500)
                Application.DoEvents()
                ' lo tento in automatico per 10 sec ogni 500 millisec
            Loop
            ' The normal handler is restored so later errors are logged instead of retried.
            On Error GoTo err_label
        End If

        If loadResult = True And OkToRun = True Then

            If CreazioneScheda.OutputReportHTML = False And CreazioneScheda.OutputReportPDF = False Then

                ' Questo in teoria deve servire Per vedere il risultato della prima scheda
                sDocURL = Replace(sDocURL, ".doc", ".odt", , -1, CompareMethod.Binary)
                ' Only native-format output is reopened. ".doc" is turned into ".odt" above
                ' because saveReport_OOWriter_V1 wrote the file under that name, and a new service
                ' manager and desktop are made since the earlier desktop was terminated.
                MasterObjServiceManager = CreateObject("com.sun.star.ServiceManager")
                If MasterObjServiceManager Is Nothing Then
                    OkToRun = False
                Else
                    ExcelOOReport_V1.desktop = MasterObjServiceManager.createInstance("com.sun.star.frame.Desktop")
                    If ExcelOOReport_V1.desktop Is Nothing Then
                        OkToRun = False
                    End If
                End If
                If OkToRun = True Then
                    aProps(0) = MasterObjServiceManager.Bridge_GetStruct("com.sun.star.beans.PropertyValue")
                    aProps(0).Name = "Hidden"
                    aProps(0).Value = False
                    For i2 = 1 To Len(sDocURL)
                        If Mid(sDocURL, i2, 1) = ":" Then
                            demoURL = demoURL & "|"
                        ElseIf Mid(sDocURL, i2, 1) = "\" Then
                            demoURL = demoURL & "/"
                        Else
                            demoURL = demoURL & Mid(sDocURL, i2, 1)
                        End If
                    Next i2
                    Program.Sleep(5000)

                    ' The reopened document is shown (Hidden False) and left open.
                    CurrentDocument = ExcelOOReport_V1.desktop.Loadcomponentfromurl("file:///" & demoURL, "_blank", 0, aProps)
                End If
            End If
        End If
        CaricaScheda_OOWriter = OkToRun

        Exit Function
cancel_err:
        Resume error_label1
err_label:
        CreazioneScheda.WriteErrorLog(Err.Number, Err.Description, Err.Erl, "CaricaScheda_OOWriter")

        ' The control file is closed here only while true_doc marks it open, i.e. between reading
        ' its header and the end of the fill.
        If true_doc = True Then FileClose(IndiceDelFileDaCaricare)
        CaricaScheda_OOWriter = False ' Ritorna vero se tutto e' andato bene
    End Function


    ''' <summary>
    ''' Fills CurrentDocument from the pairs left in the control file and saves one or more copies,
    ''' returning the name of the last one. Names with a "/N" suffix address page slot N. When N
    ''' passes the slots the prototype holds (DiffMax), the copy is saved, the prototype is reloaded
    ''' into CurrentDocument (ByRef, so the caller gets the last copy) and numbering goes on with
    ''' nfoglioBase raised by DiffMax. On error the result is empty, which CaricaScheda_OOWriter
    ''' treats as failure.
    ''' </summary>
    Public Function CaricaFileEdAggiorna_OOWriter_V1( _
        ByRef MasterObjServiceManager As Object, _
        ByRef CurrentDocument As Object, _
        ByVal IndiceDelFileDaCaricare As Short, _
        ByVal NomeDelPrototipo As String, _
        ByVal NomeDellaPrimaScheda As String, _
        ByVal BitmapName As String _
        ) As String

        On Error GoTo err_label

        Dim current_text As String, Index As Short, Cnt As Short
        Dim aProps(0) As Object, finito As Boolean, Index0 As Short, valore As String, rigaGiaLetta As Boolean
        Dim nfoglio As Short, nfoglioPrec As Short, nfoglioBase As Short, i As Short, primavolta As Boolean, codice As String
        Dim PrefissoDelSuffisso As String, dispth As String, cod1204 As String, cod1203 As String, cod1200 As String, cod1124 As String
        Dim notemp() As String, filenotemp() As String, seek_search() As String, seek_bool() As String, seek_risp() As String
        Dim Cnt_note As Short, Cnt_seek As Short, Cnt_file As Short, DiffMax As Short
        Dim ColoreLetto As Integer, coloreDaInserire As Integer, PosChiocciola As Short, IndicePunto As Short
        Dim NomeBase As String, SeparatoreDecimali As String, StrSearch As String, StrPagina As String, StrVar As String
        Dim NomeDellaPrimaSchedaFinale As String = NomeDellaPrimaScheda

        ' The tables use indexes 1 to 300. The seek_* arrays record page-1 entries (prefix, value,
        ' and "True"/"False" as text for whether the placeholder was found); notemp/filenotemp
        ' record entries without a suffix, to replay on reloaded copies.
        nfoglio = 0
        Cnt_note = 0
        ReDim seek_search(300)
        ReDim seek_risp(300)
        ReDim seek_bool(300)
        ReDim notemp(300)
        ReDim filenotemp(300)
        For i = 1 To 300
            seek_search(i) = ""
            seek_risp(i) = ""
            seek_bool(i) = CStr(False)
            notemp(i) = ""
            filenotemp(i) = ""
        Next

        ' The bitmap named in the control file's third line fills the tallest shape before any
        ' text is replaced.
        AddBitmapSUM_OOWriter_V1(CurrentDocument, BitmapName)

        ' Il "/" indica quando e' l'effettivo nome della variabile
        ' e quando e' una variabile da sostituire
        ' Nelle variabili del prototipo il codice e' "$" prima e dopo, altrimenti "@" come prima e ultima lettera
        codice = "@"
        ' Placeholders are wrapped in "$" when the prototype holds "/1$", otherwise in "@". Below,
        ' cod1124 carries a colour, cod1200 a note file, cod1203 a text file and cod1204 a
        ' picture.
        If TextFind_OOWriter_V1(CurrentDocument, "/1$") = True Then codice = "$"

        cod1124 = codice & "1124" & codice
        cod1200 = codice & "1200" & codice
        cod1203 = codice & "1203" & codice
        cod1204 = codice & "1204" & codice

        ' The decimal separator is read from how the current culture writes 1.5: "1,5" gives ","
        ' and "1.5" gives ".".
        SeparatoreDecimali = Mid(CStr(1.5), InStr(CStr(1.5), "1", CompareMethod.Binary) + 1, 1)
        Cnt = 1
        DiffMax = 1
        '---------------------------------------------
        finito = True
        ' Counts the page slots in the prototype: suffix /1 is taken as present, and each
        ' following /2, /3, ... found adds one until the first gap; e.g. /1$, /2$ and /3$ give
        ' DiffMax 3.
        While finito
            Cnt = Cnt + 1
            StrSearch = "/" & Trim(Str(Cnt)) & codice
            finito = TextFind_OOWriter_V1(CurrentDocument, StrSearch)
            If finito Then
                DiffMax = DiffMax + 1
            End If
        End While
        '---------------------------------------------
        Index = 0
        nfoglioBase = 0
        rigaGiaLetta = False
        primavolta = True
        ' Each pass fills one copy; primavolta is set inside when an entry needs a slot past
        ' DiffMax, which saves the copy and starts another pass.
        While primavolta
            primavolta = False

            Index = Index + 1
            Cnt_seek = 1
            Cnt_file = 1
            ' Pairs are read until the file ends or the copy is full. On a new copy, the pair that
            ' overflowed the last one is still in current_text and valore, so rigaGiaLetta makes
            ' the first step reuse it instead of reading.
            While (Not EOF(IndiceDelFileDaCaricare) Or rigaGiaLetta) And Not primavolta
                If Index > 1 And rigaGiaLetta Then
                    rigaGiaLetta = False
                Else
                    ' Cerca le variabili nel testo
                    current_text = LineInput(IndiceDelFileDaCaricare)
                    valore = LineInput(IndiceDelFileDaCaricare)
                End If

                ' se e' un prototipo di excel lavora in modo diverso
                If codice <> "@" Then
                    ' With a "$" prototype every "@" in the name turns into "$", e.g. "@7@/4"
                    ' becomes "$7$/4".
                    Do
                        ' Se il generatore mette "@" al posto di "$"
                        ' serve sostituirlo ora con il codice del prototipo
                        PosChiocciola = InStr(current_text, "@", CompareMethod.Binary)
                        If PosChiocciola > 0 Then
                            Mid(current_text, PosChiocciola, 1) = codice
                        End If
                    Loop While PosChiocciola > 0
                End If


                ' Values of every name except those listed have their first "." turned into the
                ' local decimal separator.
                If SeparatoreDecimali <> "." AndAlso (current_text <> "@99@" And current_text <> "@1200@" And current_text <> "@1203@" And current_text <> "@1204@" And current_text <> "@1205@") Then
                    valore = OOWriter_FormatNumericalString(valore, SeparatoreDecimali)
                End If

                dispth = current_text
                Index0 = InStr(dispth, "/", CompareMethod.Binary)
                ' va nel modo multi file e aggiunge lo /X alla fine di ogni cognome o nome (tutto tranne i numeri)
                If Index0 > 0 Then
                    ' Come variabile excel
                    PrefissoDelSuffisso = Left(dispth, Index0 - 1)
                    ' A colour entry sets ColoreLetto, which then colours every later suffixed
                    ' entry until the next colour entry.
                    If PrefissoDelSuffisso = cod1124 Then
                        ColoreLetto = CInt(valore)
                    End If
                    coloreDaInserire = ColoreLetto
                    nfoglioPrec = nfoglio
                    ' Page numbers become relative to the current copy; Val stops at the first
                    ' non-digit, so "5$" gives 5. Example: with DiffMax 3 the second copy has
                    ' nfoglioBase 3, so "$7$/5$" becomes slot 2 and is searched as "$7$/2$".
                    nfoglio = CShort(Val(Mid(dispth, Index0 + 1)) - nfoglioBase)
                    If Index > 1 Then
                        dispth = PrefissoDelSuffisso & "/" & Trim(Str(nfoglio)) & codice
                    End If
                    ' Page-1 entries are stored in order at Cnt_seek whether or not their
                    ' placeholder exists, so the Cnt_file-th entry of a later page lines up with
                    ' the Cnt_file-th page-1 entry; a later page is filled only where that page-1
                    ' placeholder was found.
                    If nfoglio = 1 Then
                        ' la prima volta lo copia e basta anche perche' il file e' 1
                        seek_search(Cnt_seek) = PrefissoDelSuffisso
                        seek_risp(Cnt_seek) = valore
                        If (TextFind_OOWriter_V1(CurrentDocument, dispth)) Then
                            seek_bool(Cnt_seek) = CStr(True)
                            TextReplace_OOWriter_V1(CurrentDocument, dispth, valore, coloreDaInserire)
                        End If

                        Cnt_seek = Cnt_seek + 1
                    ElseIf nfoglio > 1 Then
                        ' A rising page number starts a new page. Past DiffMax it ends the copy,
                        ' and nfoglio drops back to the last slot used for the clearing below;
                        ' otherwise Cnt_file restarts at 1.
                        If nfoglio > nfoglioPrec Then

                            If nfoglio > DiffMax Then
                                primavolta = True
                                nfoglio = nfoglio - 1
                            Else
                                Cnt_file = 1
                            End If
                        End If
                        If Not primavolta And CBool(seek_bool(Cnt_file)) Then
                            TextReplace_OOWriter_V1(CurrentDocument, dispth, valore, coloreDaInserire)
                        End If
                        If Not primavolta Then
                            Cnt_file = Cnt_file + 1
                        End If
                    Else
                        ' Page numbers of 0 or less after the offset are replaced as written,
                        ' without the page-1 check.
                        TextReplace_OOWriter_V1(CurrentDocument, dispth, valore, coloreDaInserire)
                    End If
                    ' Come variabile di excel std.
                Else
                    ' Entries without "/" are kept for replay on later copies, then handled by
                    ' name: note, text file, picture, or plain text.
                    Cnt_note = Cnt_note + 1
                    notemp(Cnt_note) = dispth
                    filenotemp(Cnt_note) = valore
                    If dispth = cod1200 And valore <> "" Then
                        NoteReplace_OOWriter_V1(CurrentDocument, dispth, valore)
                    ElseIf dispth = cod1203 And valore <> "" Then
                        FileReplace_OOWriter_V1(CurrentDocument, dispth, valore)
                    ElseIf dispth = cod1204 And valore <> "" Then
                        BitmapReplace_OO(CurrentDocument, dispth, valore)
                    Else
                        TextReplace_OOWriter_V1(CurrentDocument, dispth, valore, 0)
                    End If
                End If
            End While

            ' Clears the slots this copy left unused: from nfoglio + 1 upward, while the suffix is
            ' found, every found page-1 placeholder with that suffix is emptied. Example: nfoglio
            ' 2 on a 3-slot prototype empties "$7$/3$" and stops when "/4$" is missing.
            Cnt = 1
            finito = True

            While finito

                StrPagina = "/" & Trim(Str(nfoglio + Cnt)) & codice
                Cnt = Cnt + 1

                finito = TextFind_OOWriter_V1(CurrentDocument, StrPagina)
                If finito Then
                    For i = 1 To Cnt_seek

                        If CBool(seek_bool(i)) = True Then
                            StrVar = seek_search(i) & StrPagina
                            TextReplace_OOWriter_V1(CurrentDocument, StrVar, "", 0)
                        End If
                    Next
                End If
            End While
            ' If any placeholder character remains, every page-1 prefix is replaced with its
            ' page-1 value, so bare placeholders with no suffix show the first page's values.
            finito = TextFind_OOWriter_V1(CurrentDocument, codice)
            If finito Then
                For i = 1 To Cnt_seek
                    TextReplace_OOWriter_V1(CurrentDocument, seek_search(i), seek_risp(i), 0)
                Next
            End If
            'Rinomina la pagina
            IndicePunto = InStrRev(NomeDellaPrimaScheda, ".", , CompareMethod.Binary)
            ' The first report name must contain a dot, since the copy number goes before the last
            ' one: C:\out\rep.doc gives rep.doc, rep2.doc, rep3.doc, with the extension set by the
            ' output flags. Without a dot, Left gets a negative length and the error handler ends
            ' the fill.
            NomeBase = Left(NomeDellaPrimaScheda, IndicePunto - 1)
            If Index = 1 Then
                If CreazioneScheda.OutputReportHTML = True Then
                    NomeDellaPrimaSchedaFinale = NomeBase & ".html"
                ElseIf CreazioneScheda.OutputReportPDF = True Then
                    NomeDellaPrimaSchedaFinale = NomeBase & ".pdf"
                Else
                    NomeDellaPrimaSchedaFinale = NomeBase & ".doc"
                End If
            Else
                If CreazioneScheda.OutputReportHTML = True Then
                    NomeDellaPrimaSchedaFinale = NomeBase & Trim(Str(Index)) & ".html"
                ElseIf CreazioneScheda.OutputReportPDF = True Then
                    NomeDellaPrimaSchedaFinale = NomeBase & Trim(Str(Index)) & ".pdf"
                Else
                    NomeDellaPrimaSchedaFinale = NomeBase & Trim(Str(Index)) & ".doc"
                End If
            End If

            ' A full copy is saved, and the prototype is reloaded as CurrentDocument with its
            ' frame references in ExcelOOReport_V1 set again and its window hidden. The bitmap and
            ' the entries without a suffix are then applied again.
            If primavolta Then
                saveReport_OOWriter_V1(MasterObjServiceManager, CurrentDocument, NomeDellaPrimaSchedaFinale, CreazioneScheda.OutputReportHTML, CreazioneScheda.OutputReportPDF)


                If CreazioneScheda.OutputReportHTML = True Then
                    NomeDellaPrimaSchedaFinale = NomeBase & Trim(Str(Index + 1)) & ".html"
                ElseIf CreazioneScheda.OutputReportPDF = True Then
                    NomeDellaPrimaSchedaFinale = NomeBase & Trim(Str(Index)) & ".pdf"
                Else
                    NomeDellaPrimaSchedaFinale = NomeBase & Trim(Str(Index + 1)) & ".doc"
                End If


                aProps(0) = MasterObjServiceManager.Bridge_GetStruct("com.sun.star.beans.PropertyValue")
                aProps(0).Name = "Hidden"
                aProps(0).Value = False

                CurrentDocument = ExcelOOReport_V1.desktop.Loadcomponentfromurl("file:///" & NomeDelPrototipo, "_blank", 0, aProps)
                ExcelOOReport_V1.objDocController = CurrentDocument.getCurrentController
                ExcelOOReport_V1.objDocFrame = ExcelOOReport_V1.objDocController.getFrame
                ExcelOOReport_V1.oframe = ExcelOOReport_V1.desktop.ActiveFrame
                ExcelOOReport_V1.owindow = ExcelOOReport_V1.oframe.GetContainerWindow
                ExcelOOReport_V1.owindow.setvisible(False)

                AddBitmapSUM_OOWriter_V1(CurrentDocument, BitmapName)
                ' Every entry without a page suffix is re-applied to the fresh copy, a note, text
                ' file or picture from its file as on the first copy.
                For i = 1 To Cnt_note
                    If notemp(i) = cod1200 And filenotemp(i) <> "" Then
                        NoteReplace_OOWriter_V1(CurrentDocument, notemp(i), filenotemp(i))
                    ElseIf notemp(i) = cod1203 And filenotemp(i) <> "" Then
                        FileReplace_OOWriter_V1(CurrentDocument, notemp(i), filenotemp(i))
                    ElseIf notemp(i) = cod1204 And filenotemp(i) <> "" Then
                        BitmapReplace_OO(CurrentDocument, notemp(i), filenotemp(i))
                    Else
                        TextReplace_OOWriter_V1(CurrentDocument, notemp(i), filenotemp(i), 0)
                    End If
                Next

                ' nfoglioBase moves on so that, with DiffMax 3, the next copy maps pages 4 to 6 to
                ' slots 1 to 3; rigaGiaLetta makes it process the overflowing pair first.
                nfoglioBase = nfoglioBase + DiffMax
                rigaGiaLetta = True
            Else
                ' The last copy is saved here, and the loop ends because primavolta stayed False.
                saveReport_OOWriter_V1(MasterObjServiceManager, CurrentDocument, NomeDellaPrimaSchedaFinale, CreazioneScheda.OutputReportHTML, CreazioneScheda.OutputReportPDF)
            End If

        End While

        ' Salva l'ultimo foglio
        CaricaFileEdAggiorna_OOWriter_V1 = NomeDellaPrimaSchedaFinale

        ' The name is returned as built above, before saveReport_OOWriter_V1 changes its slashes
        ' and ".doc" ending.
        Exit Function
err_label:

        CreazioneScheda.WriteErrorLog(Err.Number, Err.Description, Erl(), "CaricaFileEdAggiorna_OOWriter_V1")
    End Function
End Module
