' Helpers for a spreadsheet report driven over the office UNO bridge. One routine copies the used
' area of sheet TEMPSUBOO through the dispatcher clipboard into sheet SUBOO of a second document,
' then carries the row heights and column widths across; another empties the application's tmp
' folder. varOOReadImageInfo reads a file's first bytes into the module fields m_Width, m_Height,
' m_Depth and m_ImageType, which varOOInsertBitmap then reads to size a graphic shape placed at a
' cell. Each routine traps errors, logs them with its own name and returns whatever it had set so
' far.
Option Strict Off
Option Explicit On

Imports VB = Microsoft.VisualBasic
Partial Module ExcelOOReport_V3



    ''' <summary>
    ''' The source sheet is activated through objDocController and copied through objDocFrame, so
    ''' those module fields must already belong to wb's window; objsAppDocController and
    ''' objsAppDocFrame are overwritten here with sApp's.
    ''' </summary>
    Public Sub varOOCopyToFileTemp(ByRef MasterObjServiceManager As Object, ByRef wb As Object, ByRef tempws As Object, ByRef sApp As Object, ByVal endrow As Short)
        On Error GoTo Errore
        Dim args2(0) As Object
        Dim Target
        Dim charnumcrt As String
        Dim charcolend As String
        Dim ColNum As Short
        Dim srows As Object
        Dim LastRowOO, LastColOO As Object
        Dim ws As Object
        Dim args3(0) As Object
        Dim CurRange, StartCell As Object
        Dim Struct As Object
        Dim k As Short
        'Selects range to be copied
        CurRange = wb.getSheets.getByName("TEMPSUBOO")
        objDocController.setActiveSheet(CurRange)
        StartCell = CurRange.createCursor()
        StartCell.gotoStartOfUsedArea(False)
        StartCell.gotoEndOfUsedArea(True)
        Target = StartCell.getRangeAddress()
        LastRowOO = Target.endrow
        LastColOO = Target.EndColumn
        ' UNO range addresses are zero-based, so adding 1 gives the 1-based numbers the A1 string
        ' needs: a used area ending at row index 9 gives row 10.
        LastRowOO = CInt(LastRowOO) + 1
        LastColOO = CInt(LastColOO) + 1
        args2(0) = MasterObjServiceManager.Bridge_GetStruct("com.sun.star.beans.PropertyValue")
        args2(0).Name = "ToPoint"
        args2(0).Value = "$A$1:$" & varOOColNumConvert(LastColOO) & "$" & LastRowOO
        dispatcher.executeDispatch(objDocFrame, ".uno:GoToCell", "", 0, args2)
        ' The copy goes to the clipboard, and the paste below inserts whatever the clipboard holds
        ' at that moment.
        dispatcher.executeDispatch(objDocFrame, ".uno:Copy", "", 0, New Object() {})
        'and copies it in the CLIPBOARD (here is the magic with OO)
        objsAppDocController = sApp.getCurrentController
        objsAppDocFrame = objsAppDocController.getFrame()
        ws = sApp.getSheets.getByName("SUBOO")
        objsAppDocController.setActiveSheet(ws)
        'pastes from the clipboard
        args2(0) = MasterObjServiceManager.Bridge_GetStruct("com.sun.star.beans.PropertyValue")
        args2(0).Name = "ToPoint"
        args2(0).Value = "$A$1"
        dispatcher.executeDispatch(objsAppDocFrame, ".uno:GoToCell", "", 0, args2)
        dispatcher.executeDispatch(objsAppDocFrame, ".uno:Paste", "", 0, New Object() {})

        'Transmog row heights
        For k = 1 To endrow
            ws.Rows(k & ":" & k).Height = CurRange.Rows(k & ":" & k).Height
        Next
        ' Transmog col widths
        For ColNum = 1 To 30
            charnumcrt = ExcelReport_V3.varColNumConvert(ColNum)
            ws.Columns(charnumcrt & ":" & charnumcrt).Width = CurRange.Columns(charnumcrt & ":" & charnumcrt).Width
        Next

        Exit Sub
Errore:
        CreazioneScheda.WriteErrorLog(Err.Number, Err.Description, CStr(Erl), "varOOCopyToFileTemp")

    End Sub
    Public Sub varOOClearTempFiles()
        On Error GoTo Errore
        Dim Curfile As String
        ' Dir with a pattern starts the listing, and each later Dir() with no argument returns the
        ' next name, or "" when the listing is done.
        Curfile = Dir(My.Application.Info.DirectoryPath & "/tmp/" & "*.*")
        Do While Curfile <> ""
            Kill(My.Application.Info.DirectoryPath & "/tmp/" & Curfile)
            Curfile = Dir()
        Loop
        Exit Sub
Errore:
        CreazioneScheda.WriteErrorLog(Err.Number, Err.Description, CStr(Erl), "varOOClearTempFiles")
    End Sub
    'Funcs below may be used NOT ONLY for OO.Report!!!

    Public Sub varOOReadImageInfo(ByVal sFileName As String)
        ' Only the first 64 KB are read. The BUFFERSIZE - 10 limits below keep reads up to
        ' nPos+8 inside this buffer.
        Dim abData(BUFFERSIZE) As Byte
        Dim nPos As Integer
        On Error GoTo Errore
        ' The fields are reset first, so a file that fails to open or matches no format leaves
        ' zero sizes and itUNKNOWN.
        m_Width = 0
        m_Height = 0
        m_Depth = 0
        m_ImageType = ExcelReport.eImageType.itUNKNOWN
        Dim nFileNumber As Short
        nFileNumber = FreeFile()
        FileOpen(nFileNumber, sFileName, OpenMode.Binary)
        FileGet(nFileNumber, abData, 1)
        FileClose(nFileNumber)
        'Test for PNG Header
        If abData(0) = 137 Then
            If abData(1) = Asc("P") Then
                If abData(2) = Asc("N") Then
                    'We'll assume it's a valid PNG file
                    m_ImageType = ExcelReport.eImageType.itPNG
                    ' Byte 24 is the PNG bit depth and byte 25 the colour type: for example, RGB
                    ' with 8 bits per channel gives 8 * 3 = 24.
                    Select Case abData(25)
                        Case 0
                            'Grayscale
                            m_Depth = abData(24)
                        Case 2
                            'RGB
                            m_Depth = abData(24) * 3
                        Case 3
                            'Palettized
                            m_Depth = 8
                        Case 4
                            'Grayscale and alpha
                            m_Depth = abData(24) * 2
                        Case 6
                            'RGB and alpha
                            m_Depth = abData(24) * 4
                        Case Else
                            'Unrecognized type
                            m_ImageType = ExcelReport.eImageType.itUNKNOWN
                    End Select
                    If m_ImageType Then
                        ' PNG stores width and height as 4-byte big-endian values, so the low byte
                        ' (19 or 23) is passed as lsb and only the low two bytes are used.
                        m_Width = varOOMultV2(abData(19), abData(18))
                        m_Height = varOOMultV2(abData(23), abData(22))
                    End If
                End If
            End If
        End If
        'Test for GIF Header
        If abData(0) = Asc("G") Then
            If abData(1) = Asc("I") Then
                If abData(2) = Asc("F") Then
                    'We'll assume it's a valid GIF file
                    m_ImageType = ExcelReport.eImageType.itGIF
                    ' GIF stores the screen size little-endian, and the low three bits of byte 10
                    ' encode depth minus one: a value of 7 there gives 8.
                    m_Width = varOOMultV2(abData(6), abData(7))
                    m_Height = varOOMultV2(abData(8), abData(9))
                    m_Depth = (abData(10) And 7) + 1
                End If
            End If
        End If
        'Test for BMP Header
        If abData(0) = Asc("B") Then
            If abData(1) = Asc("M") Then
                'We'll assume it's a valid BMP file .BMP or .DIB?
                m_ImageType = ExcelReport.eImageType.itBMP
                ' BMP width and height are read from the low two bytes of their little-endian
                ' fields, and byte 28 holds the low byte of the bits-per-pixel.
                m_Width = varOOMultV2(abData(18), abData(19))
                m_Height = varOOMultV2(abData(22), abData(23))
                'Only 1 byte needed
                m_Depth = abData(28)
            End If
        End If
        'Test for JPG Header
        If m_ImageType = ExcelReport.eImageType.itUNKNOWN Then
            'Test for 0xFF 0xD8 0xFF
            'Seeks the first two bytes
            While Not ((abData(nPos) = 255) And (abData(nPos + 1) = 216) And (abData(nPos + 2) = 255) Or nPos >= BUFFERSIZE - 10)
                nPos = nPos + 1
            End While
            nPos = nPos + 2
            If nPos >= BUFFERSIZE - 10 Then Exit Sub
            Do
                ' Skips ahead to a 0xFF that is not followed by another 0xFF, so nPos+1 lands on
                ' the marker code.
                While Not ((abData(nPos) = 255) And (Not (abData(nPos + 1) = 255)))
                    nPos = nPos + 1
                    If nPos >= BUFFERSIZE - 10 Then Exit Sub
                End While
                nPos = nPos + 1
                'When found, test for SOF segment
                Select Case abData(nPos)
                    Case 192, 193, 194, 195, 197, 198, 199, 201, 202, 203, 205, 206, 207
                        GoTo HaveTheHeader
                    Case Else
                        ' For any other marker, the two-byte big-endian segment length is added to
                        ' nPos: bytes 00 10 after the marker advance it by 16, to that segment's
                        ' last byte.
                        nPos = nPos + varOOMultV2(abData(nPos + 2), abData(nPos + 1))
                        If nPos >= BUFFERSIZE - 10 Then Exit Sub
                End Select
            Loop
HaveTheHeader:
            'We'll assume it's a JPEG file
            m_ImageType = ExcelReport.eImageType.itJPEG
            'The first byte is number 0, so byte number 5 is:
            'nPos+4 !!!
            'the 6th byte
            m_Height = varOOMultV2(abData(nPos + 5), abData(nPos + 4))
            m_Width = varOOMultV2(abData(nPos + 7), abData(nPos + 6))
            'the 9th byte. Bits per pixel (grayscale = 1)
            m_Depth = abData(nPos + 8) * 8
        End If
        Exit Sub
Errore:
        CreazioneScheda.WriteErrorLog(Err.Number, Err.Description, CStr(Erl), "varOOReadImageInfo")
    End Sub

    Private Function varOOMultV2(ByVal lsb As Byte, ByVal msb As Byte) As Integer
        On Error GoTo Errore
        ' For example, lsb 32 and msb 1 give 32 + 256 = 288.
        varOOMultV2 = lsb + (msb * 256)
        Exit Function
Errore:
        CreazioneScheda.WriteErrorLog(Err.Number, Err.Description, CStr(Erl), "varOOMultV2")
    End Function

    Public Function varOOInsertBitmap(ByRef CurrentWorkbook As Object, ByVal ws As Object, ByVal rowBitmap As Short, ByVal colBitmap As Short, ByVal iwidth As Short, ByVal iheight As Short, ByVal NameFile As String) As Boolean
        On Error GoTo Errore
        Dim argsBitmap(0) As Object
        Dim Cell As Object
        Dim height, width As Integer
        Dim img, Position As Object
        Dim url, ImgComponent As String
        Dim drawPage, MyImage As Object
        Dim ws1 As Object
        Dim Size As Object
        Dim args(0) As Object
        Dim ic As Short
        ' The result stays False unless every step through SetPosition succeeds.
        varOOInsertBitmap = False
        ws1 = ws
        'get the Width an Heigth of the image
        varOOReadImageInfo((NameFile))
        'The height and width data are set
        width = m_Width
        height = m_Height
        If iwidth > 0 Then
            width = iwidth
        End If
        If iheight > 0 Then
            height = iheight
        End If
        NameFile = Replace(NameFile, "\", "/")
        objDocController.setActiveSheet(ws)
        drawPage = ws.getDrawpage
        'loads the picture
        url = "file:///" + NameFile
        ImgComponent = "com.sun.star.drawing.GraphicObjectShape"
        img = CurrentWorkbook.createInstance(ImgComponent)
        img.graphicurl = url
        drawPage.Add(img)
        'set the position and size of the picture
        Size = img.Size
        Size.Width = width
        Size.Height = height
        ' The two lines above are overwritten here; a width of 100 and a height of 50 give a shape
        ' size of 8700 by 4500.
        Size.Width = width * 87
        Size.Height = height * 90
        img.setSize(Size)
        ' getCellByPosition takes the column first and then the row, both zero-based, and the
        ' shape's top-left corner is placed at that cell's position.
        Cell = ws.getCellByPosition(colBitmap, rowBitmap)
        Position = img.Position
        Position.x = Cell.Position.x
        Position.y = Cell.Position.y
        img.SetPosition(Position)
        varOOInsertBitmap = True
        Exit Function
Errore:
        CreazioneScheda.WriteErrorLog(Err.Number, Err.Description, CStr(Erl), "varOOInsertBitmap")
    End Function

    Public Function varOOFindTextValueOnWorksheet(ByRef CurrentWorksheet As Object, ByVal TextToFind As String) As String
        On Error GoTo Errore
        Dim Found As Object
        Dim SearchDescriptor As Object
        varOOFindTextValueOnWorksheet = ""
        ' A new descriptor keeps its default search options, and only the search string is set.
        SearchDescriptor =
        CurrentWorksheet.createSearchDescriptor()
        SearchDescriptor.SearchString = TextToFind
        Found = CurrentWorksheet.findFirst(SearchDescriptor)
        ' Returns the whole text of the first matching cell, not just the matched part; if nothing
        ' matches, the result stays "".
        If Not Found Is Nothing Then varOOFindTextValueOnWorksheet = Found.getstring()
        Exit Function
Errore:
        CreazioneScheda.WriteErrorLog(Err.Number, Err.Description, CStr(Erl), "varOOFindTextValueOnWorksheet")
    End Function

End Module
