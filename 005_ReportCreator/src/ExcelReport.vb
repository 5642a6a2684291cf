' Fills a spreadsheet prototype with field/value pairs read from a text file, then saves, prints
' or shows the result. When the data needs more numbered copies than the prototype has, the work
' is split over several output files. CaricaScheda_EXCEL opens the data file as file number 1 and
' reads the prototype path and a second line kept in globalBitmapName. It then hands the
' still-open file to a fill routine for either Excel or a UNO document. Excel_CaricaFileEdAggiorna
' reads the remaining lines in pairs and drives the find and replace helpers. These work on
' worksheets directly or, while EnableOptimizer_ByMatrix is True, on per-sheet text mirrors kept
' in step with them; ReadImageInfo fills module fields that Excel_AddBitmapSUM reads right after
' calling it, to swap the tallest shape for a picture.
Imports Microsoft.Office.Interop
Imports Microsoft.VisualBasic.PowerPacks.Printing.Compatibility.VB6

Module ExcelReport
    ''' <summary>
    ''' Second line of the data file, set by CaricaScheda_EXCEL and passed on as
    ''' NomeDellaPrimaScheda, from which the output file names are built.
    ''' </summary>
    Public globalBitmapName As String
    ''' <summary>
    ''' Read by CaricaScheda_EXCEL as the path of the document reopened visibly on the UNO path when
    ''' loadResult is set.
    ''' </summary>
    Public globalUltimaSchedaSalvata As String
    ''' <summary>
    ''' Declared without a type, so it holds an Object; Excel_CaricaFileEdAggiorna sets it True,
    ''' which routes every find and replace through the in-memory sheet mirrors instead of Excel's
    ''' Find.
    ''' </summary>
    Public EnableOptimizer_ByMatrix

#Region "Function di calcolo misure Immagine inserite"
    ''' <summary>
    ''' Upper bound of the read buffer: the array runs 0 to 65535, so up to 65536 bytes from the
    ''' start of the file are parsed, and the JPEG scans stop 10 bytes short so their look-ahead
    ''' indexes stay in range.
    ''' </summary>
    Private Const BUFFERSIZE As Integer = 65535

    'Declare image types
    Public Enum eImageType
        ''' <summary>
        ''' Left in m_ImageType when no header matches, or when a PNG color type is not one of those
        ''' handled.
        ''' </summary>
        itUNKNOWN
        itGIF
        itJPEG
        itPNG
        itBMP
    End Enum

    'Declare module variables
    Private m_Width As Integer
    ''' <summary>
    ''' Results of the last ReadImageInfo call, read by Excel_AddBitmapSUM right after it; width and
    ''' height are pixel counts built from two bytes, so 0 to 65535.
    ''' </summary>
    Private m_Height As Integer
    ''' <summary>
    ''' Bits per pixel; a Byte is enough, since the largest PNG case, 16-bit samples with alpha,
    ''' gives 16 * 4 = 64.
    ''' </summary>
    Private m_Depth As Byte
    Private m_ImageType As eImageType

    ''' <summary>
    ''' Detects the image type from the first bytes of sFileName and fills the module fields. Each
    ''' call zeroes them first, so a file that matches no format leaves width, height and depth at
    ''' 0. The file is opened, read once into the buffer and closed before any parsing starts.
    ''' </summary>
    Sub ReadImageInfo(ByRef sFileName As String)
        Dim l As Integer
        Dim nDataArr(BUFFERSIZE) As Byte
        Dim intFileNum As Short

        'Clear / reset module variables
        m_Width = 0
        m_Height = 0
        m_Depth = 0
        m_ImageType = eImageType.itUNKNOWN

        'Open image file in binary mode
        intFileNum = FreeFile()
        ' FreeFile returns an unused number, so this does not collide with file number 1, which
        ' CaricaScheda_EXCEL keeps open while this runs.
        FileOpen(intFileNum, sFileName, OpenMode.Binary, OpenAccess.Default, OpenShare.Default)

        'Read first 65536 characters into byte array
        FileGet(intFileNum, nDataArr, 1)

        'Close file
        FileClose(intFileNum)

        ' PNG Image -   1st byte = 137, 2nd - 4th byte = "PNG" converted to ASCII
        If ((nDataArr(0) = 137) And (nDataArr(1) = 80) And (nDataArr(2) = 78)) Then

            'Set image type
            m_ImageType = eImageType.itPNG

            'Get depth
            Select Case nDataArr(25)
                ' Byte 24 is the IHDR bit depth and byte 25 the color type; depth is bit depth
                ' times samples per pixel, e.g. color type 2 at 8 bits gives 8 * 3 = 24, and color
                ' type 6 gives 8 * 4 = 32.
                Case 0
                    m_Depth = nDataArr(24)
                Case 2
                    m_Depth = nDataArr(24) * 3
                Case 3
                    ' Palette images are reported as 8 bits whatever byte 24 holds.
                    m_Depth = 8
                Case 4
                    m_Depth = nDataArr(24) * 2
                Case 6
                    m_Depth = nDataArr(24) * 4
                Case Else
                    ' An unknown color type resets the type, which skips the size step and lets
                    ' the JPEG scan below run on the buffer.
                    m_ImageType = eImageType.itUNKNOWN
            End Select

            'Get width and height
            If m_ImageType <> eImageType.itUNKNOWN Then
                ' PNG stores width and height big-endian in bytes 16-19 and 20-23; only the two
                ' low bytes are combined, e.g. 00 00 02 80 gives Mult(&H80, &H02) = 128 + 2 * 256
                ' = 640.
                m_Width = Mult(nDataArr(19), nDataArr(18))
                m_Height = Mult(nDataArr(23), nDataArr(22))
            End If

        End If

        ' GIF Image -   1st - 3rd byte = "GIF" converted to ASCII
        If ((nDataArr(0) = 71) And (nDataArr(1) = 73) And (nDataArr(2) = 70)) Then

            'Set image type
            m_ImageType = eImageType.itGIF

            'Get width and height
            m_Width = Mult(nDataArr(6), nDataArr(7))
            ' GIF screen width and height are little-endian at bytes 6-7 and 8-9, low byte first;
            ' the depth below is the low three bits of packed byte 10 plus one, e.g. &HF7 gives 7
            ' + 1 = 8.
            m_Height = Mult(nDataArr(8), nDataArr(9))

            'Get depth
            m_Depth = (CShort(nDataArr(10) And &H7) + 1)

        End If

        ' BMP Image -   1st - 2nd byte = "BM" converted to ASCII
        If ((nDataArr(0) = 66) And (nDataArr(1) = &H4D)) Then

            'Set image type
            m_ImageType = eImageType.itBMP

            'Get width and height
            m_Width = Mult(nDataArr(18), nDataArr(19))
            ' BMP width and height come from the low two bytes of the little-endian header fields
            ' at offsets 18 and 22, and the depth from the low byte at offset 28.
            m_Height = Mult(nDataArr(22), nDataArr(23))

            'Get depth
            m_Depth = (CShort(nDataArr(28)))

        End If

        ' JPEG Image -  1st byte = &hFF, 2nd byte = &HD8, last 
        '               byte(s) = &H**D9 or &H(**+1)D9
        If (m_ImageType = eImageType.itUNKNOWN) Then

            'Scan through bytes until SOI marker is found, or maximum
            'characters scanned
            l = 0
            ' Looks for FF D8 FF; if none appears before index 65525 the loop stops there, the
            ' segment loop below never runs and the type stays unknown.
            Do Until ((nDataArr(l) = &HFF) And (nDataArr(l + 1) = &HD8) And (nDataArr(l + 2) = &HFF)) Or (l >= (BUFFERSIZE - 10))
                l = l + 1
            Loop

            'Increment l by 2 the position just after the 2-byte SOI marker
            l = l + 2

            'Loop through JPEG segments until a SOF marker is found
            'or until end buffer reached
            Do While (l < (BUFFERSIZE - 10))
                'Read first byte - should be &hFF, skip byte if not
                If (nDataArr(l) = &HFF) And (nDataArr(l + 1) <> &HFF) Then
                    ' Only an &HFF followed by a non-&HFF byte starts a marker; runs of &HFF are
                    ' fill bytes and the Else branch steps over them one at a time.
                    l = l + 1 'move to next byte in segment

                    ' l now points at the marker code byte, with the two-byte big-endian segment
                    ' length at l+1 and l+2.
                    Select Case nDataArr(l)
                        'SOF Marker
                        Case &HC0, &HC1, &HC2, &HC3, &HC5, &HC6, &HC7, &HC9, &HCA, &HCB, &HCD, &HCE, &HCF
                            'Set image type
                            m_ImageType = eImageType.itJPEG

                            'get dimensions
                            m_Height = Mult(nDataArr(l + 5), nDataArr(l + 4))
                            ' In an SOF segment the code at l is followed by the length (l+1,
                            ' l+2), the precision (l+3), height (l+4, l+5) and width (l+6, l+7),
                            ' both big-endian, then the component count (l+8), which times 8 gives
                            ' the depth: 3 components give 24.
                            m_Width = Mult(nDataArr(l + 7), nDataArr(l + 6))

                            'get depth
                            m_Depth = (CShort(nDataArr(l + 8)) * 8)
                            ' Stops at the first SOF found, so only the first frame header counts.
                            Exit Do

                        'Skip segment
                        Case Else
                            ' The length includes its own two bytes, so l + length lands on the
                            ' segment's last byte and the next pass steps onto the following
                            ' marker: with SOI at 0-1 and the APP0 code at 3, a length of 16 moves
                            ' l to 19, and the next &HFF is at 20.
                            l = l + Mult(nDataArr(l + 2), nDataArr(l + 1))

                    End Select
                Else
                    l = l + 1
                End If

            Loop

        End If 'end IF

    End Sub

    ''' <summary>
    ''' Combines two bytes little-endian, lsb + msb * 256, giving 0 to 65535; big-endian fields are
    ''' passed with their bytes swapped.
    ''' </summary>
    Private Function Mult(ByRef lsb As Byte, ByRef msb As Byte) As Integer
        Mult = lsb + (msb * 256)
    End Function
#End Region

    ''' <summary>
    ''' One worksheet's used range flattened row by row into a 1-based array: cell (r, c) sits at (r
    ''' - 1) * columnsCounter + c and slot 0 is unused. rowsCounter is Int16, so a used range over
    ''' 32767 rows overflows when assigned.
    ''' </summary>
    Public Structure Worksheet_Matrix_struct 'Pagina di excel espansa a matrice
        ''' <summary>
        ''' Holds the text taken from each cell's Formula, and the optimized replace updates it so
        ''' it keeps matching the sheet.
        ''' </summary>
        Dim arrayContents() As Object 'La matrice dei contenuti
        Dim rowsCounter As Int16 'Counter delle righe
        Dim columnsCounter As Integer 'Counter delle colonne
    End Structure

    ''' <summary>
    ''' One mirror per worksheet, indexed by the same 1-based worksheet number; slot 0 is unused and
    ''' arrayMatrixsCounter bounds the search loops.
    ''' </summary>
    Public Structure Workbook_Matrixs_struct 'Workbook di excel espansa a matrice
        Dim arrayMatrixs() As Worksheet_Matrix_struct 'Array a matrice
        Dim arrayMatrixsCounter As Int16
    End Structure


    ''' <summary>
    ''' ANSI (A-suffixed) Win32 declarations for INI file access and shell launching; the buffer
    ''' passed to GetPrivateProfileString as lpReturnedString must be sized by the caller, matching
    ''' nSize.
    ''' </summary>
    Public Declare Function GetPrivateProfileInt Lib "kernel32" Alias "GetPrivateProfileIntA" (ByVal lpApplicationName As String, ByVal lpKeyName As String, ByVal nDefault As Integer, ByVal lpFileName As String) As Integer
    Public Declare Function GetPrivateProfileString Lib "kernel32" Alias "GetPrivateProfileStringA" (ByVal lpApplicationName As String, ByVal lpKeyName As Object, ByVal lpDefault As String, ByVal lpReturnedString As String, ByVal nSize As Integer, ByVal lpFileName As String) As Integer
    Public Declare Function ShellExecute Lib "shell32.dll" Alias "ShellExecuteA" (ByVal hWnd As Integer, ByVal lpOperation As String, ByVal lpFile As String, ByVal lpParameters As String, ByVal lpDirectory As String, ByVal nShowCmd As Integer) As Integer
    Public Declare Function WritePrivateProfileString Lib "kernel32" Alias "WritePrivateProfileStringA" (ByVal lpApplicationName As String, ByVal lpKeyName As Object, ByVal lpString As Object, ByVal lpFileName As String) As Integer

    ''' <summary>
    ''' Replaces the tallest shape on any worksheet with the picture in NameFile, scaled to fit that
    ''' shape's box and turned by -90 degrees when the picture's orientation differs from the box's.
    ''' Returns True also when the workbook has no shapes, and False only after a logged error.
    ''' </summary>
    Public Function Excel_AddBitmapSUM(ByVal CurrentWorkbook As Object, ByVal NameFile As String) As Boolean
        On Error GoTo err_Excel_AddBitmapSUM
        Dim IsVerticale As Boolean
        Dim immagine As Object
        Dim OriginalWidthCalculated As Integer
        Dim OriginalHeightCalculated As Integer
        Dim CurrentW As Excel.Worksheet
        Dim BitmapHeight As Double
        Dim BitmapWidth As Double
        Dim TargetLeft As Integer
        Dim TargetTop As Integer
        Dim Faktor As Double
        Dim FaktorH As Double
        Dim FaktorW As Double
        Dim shpCounter As Int16
        Dim shpCounterClosest As Int16
        Dim sheetCounterClosest As Int16
        Dim wsCounter As Int16
        Dim shpMaxHeight As Int16
        Dim sheetCounter As Int16
        Dim ImmagineHeight As Integer
        Dim ImmagineWidth As Integer
        Dim ImageType As Int16

        Excel_AddBitmapSUM = False

        sheetCounter = 0
        sheetCounterClosest = 0
        shpCounterClosest = 0

        'Serve a trovare la dimensione di riferimento per l'immagine da aggiungere
        shpMaxHeight = 0
        ' Each sheet is activated before its shapes are selected, since a shape can be selected
        ' only on the active sheet. A shape replaces the current pick only when strictly taller,
        ' so among equal heights the first one found wins.
        For wsCounter = 1 To CurrentWorkbook.Worksheets.Count
            CurrentW = CurrentWorkbook.Worksheets(wsCounter)
            sheetCounter = 1
            CurrentW.Activate()

            For shpCounter = 1 To CurrentW.Shapes.Count
                CurrentW.Shapes.Item(shpCounter).Select()
                ' shpCounterClosest = 0 means no shape has been picked yet, so the first shape
                ' seen becomes the initial pick.
                If shpCounterClosest = 0 Then
                    ' shpMaxHeight is Int16, so heights in points are rounded to whole numbers
                    ' before they are compared.
                    shpMaxHeight = CurrentW.Shapes.Item(shpCounter).Height
                    sheetCounterClosest = wsCounter
                    shpCounterClosest = shpCounter
                Else
                    If shpMaxHeight < CurrentW.Shapes.Item(shpCounter).Height Then
                        shpMaxHeight = CurrentW.Shapes.Item(shpCounter).Height
                        sheetCounterClosest = wsCounter
                        shpCounterClosest = shpCounter
                    End If
                End If
            Next
        Next
        If sheetCounterClosest > 0 And shpCounterClosest > 0 Then

            CurrentW = CurrentWorkbook.Worksheets(sheetCounterClosest)

            ' The box is kept in Integer variables, so its size and position are rounded to whole
            ' points.
            OriginalHeightCalculated = CurrentW.Shapes.Item(shpCounterClosest).Height
            OriginalWidthCalculated = CurrentW.Shapes.Item(shpCounterClosest).Width
            TargetLeft = CurrentW.Shapes.Item(shpCounterClosest).Left
            TargetTop = CurrentW.Shapes.Item(shpCounterClosest).Top

            ' Fills m_Width and m_Height in pixels; they stay 0 when the file is not a recognized
            ' image.
            ReadImageInfo(NameFile)

            ImmagineWidth = m_Width
            ImmagineHeight = m_Height
            ' When the size is unknown, -1 is passed so AddPicture keeps the picture's own size,
            ' which is then read back from the new shape.
            If ImmagineWidth = 0 Or ImmagineHeight = 0 Then
                ImmagineWidth = -1
                ImmagineHeight = -1
            End If
            ImageType = 2 'indica che è un'immagine, 1 indica che è un OLE Object
            If ImageType = 2 Then
                ' Inserted at the placeholder's top-left corner, with pixel counts used as the
                ' size in points, unlinked and saved inside the workbook.
                immagine = CurrentW.Shapes.AddPicture(NameFile, False, True, TargetLeft, TargetTop, ImmagineWidth, ImmagineHeight)
            Else
                immagine = CurrentW.Shapes.AddOLEObject(, NameFile, False, False)
            End If
            If ImmagineWidth < 0 Then
                ImmagineWidth = immagine.Width
                ImmagineHeight = immagine.Height
            End If

            ' The placeholder is deleted only after its box was copied, because that box drives
            ' both the scaling and the placement.
            CurrentW.Shapes.Item(shpCounterClosest).Delete()

            ' Dividing by the larger of the two ratios fits the picture inside the box and keeps
            ' its proportions: a 400 x 100 picture in a 200 x 100 box gives FaktorW = 2 and
            ' FaktorH = 1, so it becomes 200 x 50.
            FaktorH = immagine.Height / OriginalHeightCalculated
            FaktorW = immagine.Width / OriginalWidthCalculated

            If FaktorH > FaktorW Then
                Faktor = FaktorH
            Else
                Faktor = FaktorW
            End If

            immagine.Left = TargetLeft
            immagine.Top = TargetTop

            BitmapHeight = immagine.Height
            BitmapWidth = immagine.Width

            BitmapHeight = BitmapHeight / Faktor
            BitmapWidth = BitmapWidth / Faktor

            immagine.Height = BitmapHeight
            immagine.Width = BitmapWidth

            ' Orientation compares the box in points with the picture in pixels: a wide box with a
            ' tall picture, or a tall or square box with a wide picture, sets IsVerticale.
            IsVerticale = False
            If OriginalWidthCalculated > OriginalHeightCalculated Then
                If ImmagineWidth < ImmagineHeight Then
                    IsVerticale = True
                End If
            Else
                If ImmagineWidth > ImmagineHeight Then
                    IsVerticale = True
                End If
            End If

            If IsVerticale Then
                ' Excel rotates a shape about its centre, so each coordinate is shifted by half
                ' the difference between the box's sides and then by half the space left after
                ' fitting, before the -90 degree turn.
                immagine.Left = TargetLeft - ((OriginalHeightCalculated - OriginalWidthCalculated) / 2) + (OriginalWidthCalculated - BitmapWidth) / 2
                immagine.Top = TargetTop - ((OriginalWidthCalculated - OriginalHeightCalculated) / 2) + (OriginalHeightCalculated - BitmapHeight) / 2
                immagine.IncrementRotation(-90)
            End If
        End If

        ' sheetCounter is 1 whenever the workbook has a worksheet, so the first sheet ends up
        ' active again after the scan.
        If sheetCounter > 0 Then
            CurrentWorkbook.Worksheets(sheetCounter).Activate()
        End If

        Excel_AddBitmapSUM = True

        Exit Function

err_Excel_AddBitmapSUM:
        ' Any Excel or file error ends the routine here: it is logged with Err.Number,
        ' Err.Description, Erl and the routine name, and False is returned.
        WriteErrorLog(Err.Number, Err.Description, Erl, "Excel_AddBitmapSUM")
        On Error GoTo 0
        Excel_AddBitmapSUM = False

    End Function

    ''' <summary>
    ''' Searches the sheet's used range for TextToFind in cell values and reports whether any cell
    ''' matches. Find options that are not passed, such as whole or partial match, follow the
    ''' settings Excel kept from its last Find or Replace.
    ''' </summary>
    Public Function Excel_FindText_OnWorksheet(ByVal CurrentWorksheet As Excel.Worksheet, ByVal TextToFind As String) As Boolean
        Dim FindingCells As Excel.Range
        Dim found As Excel.Range
        Dim findingtext As Boolean

        FindingCells = CurrentWorksheet.UsedRange
        found = FindingCells.Find(What:=TextToFind, LookIn:=Excel.XlFindLookIn.xlValues, SearchDirection:=Excel.XlSearchDirection.xlNext)
        If Not found Is Nothing Then
            findingtext = True
        Else
            findingtext = False
        End If
        FindingCells = Nothing
        Excel_FindText_OnWorksheet = findingtext
    End Function

    ''' <summary>
    ''' Searches the whole workbook through the mirrors when EnableOptimizer_ByMatrix is True,
    ''' otherwise through Excel's Find on each sheet; the mirror search matches TextToFind anywhere
    ''' inside a cell's formula text.
    ''' </summary>
    Private Function Excel_FindText_OnAllWorksheets(ByVal CurrentWorkbook As Object, ByVal TextToFind As String, ByRef Workbook_Matrixs As Workbook_Matrixs_struct) As Boolean
        Dim FindWholeText As Boolean
        Dim ReturnedValue As Boolean

        FindWholeText = False

        ReturnedValue = False
        If EnableOptimizer_ByMatrix = True Then
            ReturnedValue = Excel_FindText_OnAllMatrixs(TextToFind, Workbook_Matrixs, FindWholeText)
        Else
            ReturnedValue = Excel_FindText_OnAllWorksheets_Originale(CurrentWorkbook, TextToFind)
        End If
        Excel_FindText_OnAllWorksheets = ReturnedValue
    End Function

    ''' <summary>
    ''' Activates each sheet in turn and stops at the first one holding TextToFind, then activates
    ''' sheet 1 again; a workbook with no sheets returns False.
    ''' </summary>
    Private Function Excel_FindText_OnAllWorksheets_Originale(ByVal CurrentWorkbook As Object, ByVal TextToFind As String) As Boolean
        Dim wsCounter As Int16
        Dim CurrentW As Excel.Worksheet
        Dim findingtext As Boolean
        Dim startsheet As Int16

        Dim Ws_Counter As Int16

        Ws_Counter = CurrentWorkbook.Worksheets.Count

        startsheet = 0

        If Ws_Counter > 0 Then
            startsheet = 1
        End If

        For wsCounter = 1 To Ws_Counter
            CurrentW = CurrentWorkbook.Worksheets(wsCounter)
            CurrentW.Activate()
            If Excel_FindText_OnWorksheet(CurrentW, TextToFind) Then
                findingtext = True
                Exit For
            End If
        Next

        If startsheet > 0 Then
            CurrentWorkbook.Worksheets(startsheet).Activate()
        End If
        Excel_FindText_OnAllWorksheets_Originale = findingtext
    End Function

    ''' <summary>
    ''' Replaces the first occurrence of TextToFind on one sheet, through the mirror or through
    ''' Excel's Find as EnableOptimizer_ByMatrix selects, and returns True if a cell changed.
    ''' Excel_ReplaceText_OnAllWorksheets calls it until it returns False, and Worksheet_Matrix must
    ''' be the mirror of this same sheet.
    ''' </summary>
    Public Function Excel_ReplaceText_OnWorksheet(ByVal CurrentWorksheet As Excel.Worksheet, ByVal TextToFind As String, ByVal TextToReplacement As String, ByVal TextColor As Int32, ByVal ValueIsNumber As Boolean, ByVal EmptyToEnd As Boolean, ByVal CarattereDiRicerca As String, ByRef Worksheet_Matrix As Worksheet_Matrix_struct) As Boolean
        On Error GoTo err_Excel_ReplaceText_OnWorksheet
        Dim ReturnValue_Replcace As Boolean

        ReturnValue_Replcace = False

        If EnableOptimizer_ByMatrix = True Then
            ReturnValue_Replcace = Excel_ReplaceText_OnWorksheet_Optimizer(CurrentWorksheet, TextToFind, TextToReplacement, TextColor, ValueIsNumber, EmptyToEnd, CarattereDiRicerca, Worksheet_Matrix)
        Else
            ReturnValue_Replcace = Excel_ReplaceText_OnWorksheet_Originale(CurrentWorksheet, TextToFind, TextToReplacement, TextColor, ValueIsNumber, EmptyToEnd, CarattereDiRicerca)
        End If
        Excel_ReplaceText_OnWorksheet = ReturnValue_Replcace

        Exit Function

err_Excel_ReplaceText_OnWorksheet:
        ' Logs and returns False, which also ends the caller's repeat loop for this sheet.
        WriteErrorLog(Err.Number, Err.Description, Erl, "Excel_ReplaceText_OnWorksheet")
        On Error GoTo 0
        Excel_ReplaceText_OnWorksheet = False
    End Function

    ''' <summary>
    ''' Replaces TextToFind in the first matching cell of the used range only. ValueIsNumber with a
    ''' non-empty replacement writes a number instead of text, TextColor 0 leaves the colour alone,
    ''' and EmptyToEnd also clears rows below the match.
    ''' </summary>
    Public Function Excel_ReplaceText_OnWorksheet_Originale(ByVal CurrentWorksheet As Excel.Worksheet, ByVal TextToFind As String, ByVal TextToReplacement As String, ByVal TextColor As Int32, ByVal ValueIsNumber As Boolean, ByVal EmptyToEnd As Boolean, ByVal CarattereDiRicerca As String) As Boolean
        On Error GoTo err_Excel_ReplaceText_OnWorksheet_Originale
        Dim found As Excel.Range
        Dim ReturnValue_Replcace As Boolean
        Dim FindingCells As Excel.Range
        Dim contenutocella As String
        Dim EmptyToEndCheck As Boolean
        Dim iCol As Int16
        Dim iRow As Int16

        If TextToFind = "$1106$" Or TextToFind = "$1106$/5$" Then
        End If

        FindingCells = CurrentWorksheet.UsedRange
        found = FindingCells.Find(What:=TextToFind, LookIn:=Excel.XlFindLookIn.xlValues, SearchDirection:=Excel.XlSearchDirection.xlNext)

        If Not found Is Nothing Then
            If ValueIsNumber And TextToReplacement <> "" Then
                ' The cell is emptied, then given Val of the replacement, so it holds a number;
                ' Val reads only the leading numeric part, with '.' as decimal point, so '12.5 kg'
                ' gives 12.5 and '12,5' gives 12.
                FindingCells.Cells(found.Row, found.Column) = ""
                FindingCells.Cells(found.Row, found.Column) = Val(TextToReplacement)
                ReturnValue_Replcace = True

            Else
                ' Range.Replace on the found cell alone swaps every occurrence inside that cell
                ' and returns its Boolean result.
                ReturnValue_Replcace = found.Replace(TextToFind, TextToReplacement)
            End If

            If ReturnValue_Replcace And TextColor <> 0 Then
                ' Colours the whole text of the found cell, not only the part that was replaced.
                found.Characters.Font.Color = TextColor
            End If
            If ReturnValue_Replcace And EmptyToEnd Then
                EmptyToEndCheck = True
                ' Walks from the match row down to the used range's row count. The match row is
                ' always cleared from the match column to the last used column; each later row is
                ' cleared only when its cell in the match column contains CarattereDiRicerca, and
                ' a row without it is skipped, not a stop.
                For iRow = found.Row To CurrentWorksheet.UsedRange.Rows.Count
                    If iRow = found.Row Then
                        EmptyToEndCheck = True
                    Else
                        contenutocella = FindingCells.Cells(iRow, found.Column)
                        If InStr(contenutocella, CarattereDiRicerca) > 0 Then
                            EmptyToEndCheck = True
                        Else
                            EmptyToEndCheck = False
                        End If
                    End If
                    If EmptyToEndCheck Then
                        For iCol = found.Column To CurrentWorksheet.UsedRange.Columns.Count
                            CurrentWorksheet.UsedRange.Cells(iRow, iCol) = ""
                        Next
                    End If
                Next
            End If
        Else
            ReturnValue_Replcace = False
        End If

        FindingCells = Nothing
        Excel_ReplaceText_OnWorksheet_Originale = ReturnValue_Replcace
        Exit Function

err_Excel_ReplaceText_OnWorksheet_Originale:
        WriteErrorLog(Err.Number, Err.Description, Erl, "Excel_ReplaceText_OnWorksheet_Originale")
        On Error GoTo 0
        Excel_ReplaceText_OnWorksheet_Originale = False
    End Function

    ''' <summary>
    ''' Replaces every occurrence of TextToFind on every sheet: for each sheet it repeats the single
    ''' replace until nothing more is found, passing that sheet's mirror, and returns True if at
    ''' least one replacement happened. The loop ends only once no cell still matches, so a
    ''' replacement that itself contains TextToFind keeps it going.
    ''' </summary>
    Private Function Excel_ReplaceText_OnAllWorksheets(ByVal CurrentWorkbook As Object, ByVal TextToFind As String, ByVal TextToReplacement As String, ByVal TextColor As Int32, ByVal ValueIsNumber As Boolean, ByVal EmptyToEnd As Boolean, ByVal CarattereDiRicerca As String, ByRef Workbook_Matrixs As Workbook_Matrixs_struct) As Boolean
        Dim wsCounter As Int16
        Dim CurrentW As Excel.Worksheet
        Dim NewReplaced As Boolean
        Dim startsheet As Int16

        Dim Ws_Counter As Int16

        Ws_Counter = CurrentWorkbook.Worksheets.Count

        startsheet = 0

        If Ws_Counter > 0 Then
            startsheet = 1
        End If

        For wsCounter = 1 To Ws_Counter
            CurrentW = CurrentWorkbook.Worksheets(wsCounter)
            CurrentW.Activate()
            ' Indexing arrayMatrixs by wsCounter relies on the mirrors having been built in
            ' worksheet order under the same index.
            Do While Excel_ReplaceText_OnWorksheet(CurrentW, TextToFind, TextToReplacement, TextColor, ValueIsNumber, EmptyToEnd, CarattereDiRicerca, Workbook_Matrixs.arrayMatrixs(wsCounter))
                NewReplaced = True
            Loop
        Next

        ' Sheet 1 is activated again after the pass, as the search routine does.
        If startsheet > 0 Then
            CurrentWorkbook.Worksheets(startsheet).Activate()
        End If
        Excel_ReplaceText_OnAllWorksheets = NewReplaced


    End Function

    ''' <summary>
    ''' Fills the open prototype from the data file and saves each filled copy. After one image
    ''' line, the file holds pairs of lines: a field token and its value. A token with a '/n' suffix
    ''' addresses the nth numbered copy of a field in the prototype; when n passes the copies
    ''' available, the workbook is saved, the prototype is reopened in a new Excel instance and
    ''' numbering continues there. ExcelApp is ByRef, so the caller ends up holding the instance
    ''' with the last output.
    ''' </summary>
    Private Sub Excel_CaricaFileEdAggiorna(ByRef ExcelApp As Object, ByVal CurrentWorkbook As Object, ByVal IndiceDelFileDaCaricare As Int16, ByVal NomeDelPrototipo As String, ByVal NomeDellaPrimaScheda As String, ByVal converHTML As Boolean)
        On Error GoTo err_Excel_CaricaFileEdAggiorna
        Dim riga As String 'Input Data
        Dim riga2 As String ' sotto Input Data
        Dim ImmagineDaVisualizzareOStampare As String
        Dim CampiDelRecord() As String
        Dim ValoriCampiDeltaLoop() As String
        Dim Testattr() As String
        Dim CampiDelRecord_Copia() As String
        Dim ValoriCampiDeltaLoop_Copia() As String

        Dim SuffissoDaCercare As String
        Dim Simbolo1124 As String
        Dim Simbolo1102 As String
        Dim Simbolo1162 As String
        Dim Simbolo1163 As String
        Dim Simbolo1211 As String
        Dim Simbolo1212 As String
        Dim Simbolo1301 As String
        Dim Simbolo1304 As String
        Dim Simbolo1308 As String
        Dim Simbolo1200 As String

        Dim Simbolo16 As String
        Dim Simbolo17 As String
        Dim Simbolo18 As String
        Dim Simbolo19 As String
        Dim Simbolo34 As String
        Dim Simbolo41 As String
        Dim Simbolo132 As String
        Dim Simbolo210 As String
        Dim Simbolo311 As String
        Dim Simbolo427 As String

        Dim ValoreIndice As Int32
        Dim ColoreDelTesto As Int32
        Dim ValoreIndiceOffsets As Int16
        Dim Offsets As Int16
        Dim TotaleLoopUtilizzabili As Int16
        Dim TotaleLoopUtilizzabiliOffsets As Int16
        Dim indice As Int16
        Dim IndiceReplace As Int16
        Dim IndiceDelSuffisso As Int16
        Dim PosizioneDelSuffisso As Int16
        Dim IndiceCampoDelRecord As Int16
        Dim IndiceCampoReplicato As Int16
        Dim ValoreDelSuffisso As Int16
        Dim ValoreDelSuffissoPrecedente As Int16
        Dim Prefisso As String
        Dim TrovatoSimbolo As Boolean
        Dim VieneReplicato As Boolean
        Dim wSuffisso As String
        Dim CurrentW As Excel.Worksheet
        Dim PercorsoEstratto As Object
        Dim FilenameSP As String
        Dim temppath As String
        Dim PrinterName As String
        Dim CounterSchedaInCorso As Int16

        Dim Workbook_Matrixs As Workbook_Matrixs_struct

        Dim NomeDellaPrimaScheda_Temp As String

        Dim PrefissoDelSuffisso As String
        Dim SuffissoCercato As String
        Dim TestAttributi As Boolean
        Dim RiceviamoSuffisso As Boolean
        Dim NuovaSchedaDoveInserire As Boolean
        Dim NomeDellaNuovaScheda As String
        Dim retValue As Boolean
        Dim currentdas As String

        Dim pdfExcelApp As Object
        Dim pdfWorkbook As Object
        Dim Ws_Counter As Int16
        Dim wCounter As Int16

        NomeDellaPrimaScheda_Temp = NomeDellaPrimaScheda

        ' Forces the mirror path for every search and replace in this fill; the mirrors are built
        ' next, before any search runs.
        EnableOptimizer_ByMatrix = True

        ' Third line of the data file: the image to place, read before the field pairs start.
        ImmagineDaVisualizzareOStampare = LineInput(IndiceDelFileDaCaricare)

        'Preleva l'immagine e, se è più larga che alta, la mette in orizzontale
        Call Excel_AddBitmapSUM(CurrentWorkbook, ImmagineDaVisualizzareOStampare)

        ValoreDelSuffisso = 0
        TotaleLoopUtilizzabili = 0

        ' Indexes 1 to 1000 hold per-field data, so about 1000 entries per array is the limit, and
        ' going past it raises an index error that ends in the error handler. Testattr is a String
        ' array: False is stored as text and read back through CBool.
        ReDim CampiDelRecord(1000)
        ReDim ValoriCampiDeltaLoop(1000)
        ReDim Testattr(1000)
        ReDim CampiDelRecord_Copia(1000)
        ReDim ValoriCampiDeltaLoop_Copia(1000)
        For indice = 1 To 1000 'Cancella il contenuto delle matrici in memoria
            CampiDelRecord(indice) = ""
            ValoriCampiDeltaLoop(indice) = ""
            Testattr(indice) = False
            CampiDelRecord_Copia(indice) = ""
            ValoriCampiDeltaLoop_Copia(indice) = ""
        Next

        ' ValoreIndiceOffsets is the suffix number probed next, and TotaleLoopUtilizzabiliOffsets
        ' counts the consecutive copies found, starting from copy 1.
        ValoreIndiceOffsets = 1
        TotaleLoopUtilizzabiliOffsets = 1
        TrovatoSimbolo = True

        'Ridefinisce i parametri della pagina
        Ws_Counter = CurrentWorkbook.Worksheets.Count
        ' Each worksheet's mirror is sized to its used range and filled from the cells' formula
        ' text; the same rebuild runs whenever the prototype is reopened.
        Workbook_Matrixs.arrayMatrixsCounter = Ws_Counter
        ReDim Workbook_Matrixs.arrayMatrixs(Ws_Counter)
        For wCounter = 1 To Ws_Counter
            CurrentW = CurrentWorkbook.Worksheets(wCounter)

            CurrentW.Activate()
            Workbook_Matrixs.arrayMatrixs(wCounter).rowsCounter = CurrentW.UsedRange.Rows.Count
            Workbook_Matrixs.arrayMatrixs(wCounter).columnsCounter = CurrentW.UsedRange.Columns.Count

            ' ReDim(n) gives slots 0 to n, enough for the 1-based index up to rows * columns.
            ReDim Workbook_Matrixs.arrayMatrixs(wCounter).arrayContents(Workbook_Matrixs.arrayMatrixs(wCounter).rowsCounter * Workbook_Matrixs.arrayMatrixs(wCounter).columnsCounter)

            If EnableOptimizer_ByMatrix = True Then
                Excel_From_Worksheet_To_Matrix(CurrentW, Workbook_Matrixs.arrayMatrixs(wCounter))
            End If
            'Fine parametri
        Next

        ' The prototype marks fields with '@' unless some sheet contains '$/1'; in that case every
        ' token read from the data file has its '@' turned into '$'.
        Prefisso = "@"

        If Excel_FindText_OnAllWorksheets(CurrentWorkbook, "$/1", Workbook_Matrixs) Then
            Prefisso = "$"
        End If

        ' Built with the chosen prefix so they compare equal to the part before '/' of a token
        ' after substitution.
        Simbolo1124 = Prefisso + "1124" + Prefisso
        Simbolo1102 = Prefisso + "1102" + Prefisso

        Simbolo1162 = Prefisso + "1162" + Prefisso
        Simbolo1163 = Prefisso + "1163" + Prefisso
        Simbolo1211 = Prefisso + "1211" + Prefisso
        Simbolo1212 = Prefisso + "1212" + Prefisso

        Simbolo1301 = Prefisso + "1301" + Prefisso
        Simbolo1304 = Prefisso + "1304" + Prefisso
        Simbolo1308 = Prefisso + "1308" + Prefisso
        Simbolo1200 = Prefisso + "1200" + Prefisso

        Simbolo16 = Prefisso + "16" + Prefisso
        Simbolo17 = Prefisso + "17" + Prefisso
        Simbolo18 = Prefisso + "18" + Prefisso
        Simbolo19 = Prefisso + "19" + Prefisso
        Simbolo34 = Prefisso + "34" + Prefisso
        Simbolo41 = Prefisso + "41" + Prefisso
        Simbolo132 = Prefisso + "132" + Prefisso
        Simbolo210 = Prefisso + "210" + Prefisso
        Simbolo311 = Prefisso + "311" + Prefisso
        Simbolo427 = Prefisso + "427" + Prefisso

        TestAttributi = False

        'Conta quante copie dei suffissi sono presenti nel prototipo
        Do While TrovatoSimbolo

            ' Probes '/2' plus prefix, then '/3' and so on, until one is missing from the whole
            ' workbook: a prototype with copies /1 to /3 finds /2 and /3, misses /4 and leaves
            ' TotaleLoopUtilizzabiliOffsets at 3. The trailing prefix keeps '/2' from matching
            ' '/20'.
            ValoreIndiceOffsets = ValoreIndiceOffsets + 1

            SuffissoCercato = "/" + Trim(Str(ValoreIndiceOffsets)) + Prefisso

            TrovatoSimbolo = Excel_FindText_OnAllWorksheets(CurrentWorkbook, SuffissoCercato, Workbook_Matrixs)

            If TrovatoSimbolo Then
                TotaleLoopUtilizzabiliOffsets = TotaleLoopUtilizzabiliOffsets + 1
            End If

        Loop

        ' CounterSchedaInCorso numbers the output files, Offsets is subtracted from each data
        ' suffix so that later files restart at copy 1, and VieneReplicato carries a pending pair
        ' into the next file.
        CounterSchedaInCorso = 0
        Offsets = 0
        VieneReplicato = False
        NuovaSchedaDoveInserire = True

        ' Each pass fills one copy of the prototype. A pass that sets NuovaSchedaDoveInserire
        ' saves, reopens the prototype and runs again; the last pass saves and leaves.
        While NuovaSchedaDoveInserire
            NuovaSchedaDoveInserire = False
            CounterSchedaInCorso = CounterSchedaInCorso + 1
            IndiceCampoDelRecord = 1
            IndiceCampoReplicato = 1

            ' Reads pairs until the data file ends or a new file is needed; a pending pair from
            ' the previous file keeps the loop going even at end of file.
            While (Not EOF(IndiceDelFileDaCaricare) Or VieneReplicato) And Not NuovaSchedaDoveInserire

                'Nella copia successiva viene riutilizzata la riga rimasta in sospeso
                If CounterSchedaInCorso > 1 And VieneReplicato Then
                    ' The pair that overflowed the previous file is still in riga and riga2, so it
                    ' is processed now without reading.
                    VieneReplicato = False
                Else
                    riga = LineInput(IndiceDelFileDaCaricare)
                    riga2 = LineInput(IndiceDelFileDaCaricare) ' riga sotto Input Data
                End If

                ' For tokens without '/', this sets TestAttributi, which is later passed as
                ' ValueIsNumber: the listed tokens are written as text, all others as numbers when
                ' their value is not empty. It tests the raw '@' form, before prefix substitution;
                ' suffixed tokens reset the flag below.
                Select Case riga
                    Case "@319@" 'Parziale con schede multiple
                        TestAttributi = False
                    Case "@1006@", "@1007@", "@1200@", "@1203@", "@1204@", "@1205@", "@99@", "@1100@", "@1149@", "@1150@", "@1020@", "@1021@"
                        TestAttributi = False
                    Case "@1306@", "@1307@", "@1310@", "@1313@"
                        TestAttributi = False
                    Case "@44@", "@50@", "@100@", "@1005@", "@1202@"
                        TestAttributi = False
                    Case "@2001@", "@2002@", "@2003@", "@2004@", "@2005@", "@2006@", "@2007@", "@2008@", "@2009@", "@2010@"
                        TestAttributi = False
                    Case "@2011@", "@2012@", "@2013@", "@2014@", "@2015@", "@2016@", "@2017@", "@2018@", "@2019@", "@2020@"
                        TestAttributi = False
                    Case "@2021@", "@2022@", "@2023@", "@2024@", "@2025@", "@2026@", "@2027@", "@2028@", "@2029@", "@2030@"
                        TestAttributi = False
                    Case "@2031@", "@2032@", "@2033@", "@2034@", "@2035@", "@2036@", "@2037@", "@2038@", "@2039@", "@2040@"
                        TestAttributi = False
                    Case "@2041@", "@2042@", "@2043@", "@2044@", "@2045@", "@2046@", "@2047@", "@2048@", "@2049@", "@2050@"
                        TestAttributi = False
                    Case "@2051@", "@2052@", "@2053@", "@2054@", "@2055@", "@2056@", "@2057@", "@2058@", "@2059@", "@2060@"
                        TestAttributi = False
                    Case "@2061@", "@2062@", "@2063@", "@2064@", "@2065@", "@2066@", "@2067@", "@2068@", "@2069@", "@2070@"
                        TestAttributi = False
                    Case "@2071@", "@2072@", "@2073@", "@2074@", "@2075@", "@2076@", "@2077@", "@2078@", "@2079@", "@2080@"
                        TestAttributi = False
                    Case "@2081@", "@2082@", "@2083@", "@2084@", "@2085@", "@2086@", "@2087@", "@2088@", "@2089@", "@2090@"
                        TestAttributi = False
                    Case "@2091@", "@2092@", "@2093@", "@2094@", "@2095@", "@2096@", "@2097@", "@2098@", "@2099@", "@2100@"
                        TestAttributi = False
                    Case Else
                        TestAttributi = True
                End Select

                'Sostituisce il carattere @ con il prefisso usato nel prototipo
                If Prefisso <> "@" Then
                    ' Swaps every '@' in the token, one at a time, for the prototype's prefix.
                    Do
                        IndiceReplace = InStr(riga, "@")
                        If IndiceReplace > 0 Then
                            Mid(riga, IndiceReplace, 1) = Prefisso
                        End If
                    Loop Until IndiceReplace <= 0
                End If

                SuffissoDaCercare = riga

                ' Only the first '/' splits the token into field name and copy number.
                IndiceDelSuffisso = InStr(SuffissoDaCercare, "/")
                If IndiceDelSuffisso > 0 Then

                    'estrazione prefisso
                    PrefissoDelSuffisso = Left(SuffissoDaCercare, IndiceDelSuffisso - 1)
                    ' A suffixed token is numeric by default; the fields compared below switch it
                    ' back to text.
                    TestAttributi = True
                    If PrefissoDelSuffisso = Simbolo1124 Then
                        ' This field's value becomes the colour for this and every later suffixed
                        ' field, since ColoreDelTesto is taken from ValoreIndice, which is 0 (no
                        ' colour change) until set. A non-numeric value makes CInt fail and sends
                        ' the whole fill to the error handler.
                        ValoreIndice = CInt(riga2)

                    ElseIf PrefissoDelSuffisso = Simbolo1102 Then ' @ScalaXWPF@
                        TestAttributi = False
                    ElseIf PrefissoDelSuffisso = Simbolo1211 Then   '5- @ScalaW@
                        TestAttributi = False
                    ElseIf PrefissoDelSuffisso = Simbolo1212 Then   '6- @ScalaH@
                        TestAttributi = False
                    End If

                    If PrefissoDelSuffisso = Simbolo1162 Then ' @OriginalWWPF@
                        TestAttributi = False
                    ElseIf PrefissoDelSuffisso = Simbolo1163 Then  ' @OriginalHWPF@
                        TestAttributi = False
                    End If

                    'id del radio group
                    If PrefissoDelSuffisso = Simbolo1301 Then
                        TestAttributi = False
                    ElseIf PrefissoDelSuffisso = Simbolo1304 Then
                        TestAttributi = False
                    ElseIf PrefissoDelSuffisso = Simbolo1308 Then
                        TestAttributi = False
                    End If

                    '- Controlli sulla scala da inserire
                    If PrefissoDelSuffisso = Simbolo16 Then      '- @LatitudineMax_Mappa@
                        TestAttributi = False

                    ElseIf PrefissoDelSuffisso = Simbolo17 Then  '- @LongitudineMin_Mappa@
                        TestAttributi = False

                    ElseIf PrefissoDelSuffisso = Simbolo18 Then  '- @LatitudineMax_Mappa@
                        TestAttributi = False

                    ElseIf PrefissoDelSuffisso = Simbolo19 Then  '- @LongitudineMax_Mappa@
                        TestAttributi = False

                    ElseIf PrefissoDelSuffisso = Simbolo34 Then      '- @MaxLC@
                        TestAttributi = False
                    ElseIf PrefissoDelSuffisso = Simbolo41 Then      '- @MinLC@
                        TestAttributi = False
                    ElseIf PrefissoDelSuffisso = Simbolo132 Then      '- @Longitudine_Segn@
                        TestAttributi = False
                    ElseIf PrefissoDelSuffisso = Simbolo210 Then    ' Altitude
                        TestAttributi = False
                    ElseIf PrefissoDelSuffisso = Simbolo311 Then    ' AltitudeMAX
                        TestAttributi = False
                    ElseIf PrefissoDelSuffisso = Simbolo427 Then    ' AltitudeMIN
                        TestAttributi = False
                    End If

                    ColoreDelTesto = ValoreIndice
                    ValoreDelSuffissoPrecedente = ValoreDelSuffisso
                    ' Copy number relative to the current file: with three copies per prototype
                    ' and Offsets 3 in the second file, a token ending in '/4' plus prefix gives 4
                    ' - 3 = 1. Val reads the digits and stops at the trailing prefix.
                    ValoreDelSuffisso = CShort(Val(Mid(SuffissoDaCercare, IndiceDelSuffisso + 1)) - Offsets)
                    If CounterSchedaInCorso > 1 Then
                        ' In later files the token is rebuilt with the relative copy number,
                        ' because the reopened prototype again numbers its copies from 1.
                        SuffissoDaCercare = PrefissoDelSuffisso + "/" + Trim(Str(ValoreDelSuffisso)) + Prefisso
                    End If

                    If ValoreDelSuffisso = 1 Then
                        ' Copy 1 fields are remembered in the order they arrive. Testattr marks
                        ' those the prototype actually contained, which later decides which fields
                        ' are written into higher copies and cleared from unused ones.
                        CampiDelRecord(IndiceCampoDelRecord) = PrefissoDelSuffisso
                        ValoriCampiDeltaLoop(IndiceCampoDelRecord) = riga2
                        If Excel_ReplaceText_OnAllWorksheets(CurrentWorkbook, SuffissoDaCercare, riga2, ColoreDelTesto, TestAttributi, False, Prefisso, Workbook_Matrixs) Then
                            Testattr(IndiceCampoDelRecord) = True
                        End If
                        IndiceCampoDelRecord = IndiceCampoDelRecord + 1
                    ElseIf ValoreDelSuffisso > 1 Then
                        ' A number higher than the last one starts a new copy.
                        ' IndiceCampoReplicato restarts at 1 so each field of that copy is matched
                        ' by position to the copy 1 fields, which assumes every copy lists its
                        ' fields in copy 1's order.
                        If ValoreDelSuffisso > ValoreDelSuffissoPrecedente Then
                            If ValoreDelSuffisso > TotaleLoopUtilizzabiliOffsets Then
                                'Il prototipo non ha altre copie: serve una nuova scheda
                                NuovaSchedaDoveInserire = True
                                ' Keeps ValoreDelSuffisso at the last copy filled in this file,
                                ' since the clearing pass below starts from the next number.
                                ValoreDelSuffisso = ValoreDelSuffisso - 1
                            Else
                                IndiceCampoReplicato = 1
                            End If
                        End If
                        ' A field of a later copy is written only if the same position in copy 1
                        ' was found in the prototype.
                        If Not NuovaSchedaDoveInserire And CBool(Testattr(IndiceCampoReplicato)) Then
                            Call Excel_ReplaceText_OnAllWorksheets(CurrentWorkbook, SuffissoDaCercare, riga2, ColoreDelTesto, TestAttributi, False, Prefisso, Workbook_Matrixs)
                        End If
                        If Not NuovaSchedaDoveInserire Then
                            IndiceCampoReplicato = IndiceCampoReplicato + 1
                        End If
                    Else
                        ' Copy numbers of zero or below are replaced as they stand, with no copy
                        ' bookkeeping.
                        Call Excel_ReplaceText_OnAllWorksheets(CurrentWorkbook, SuffissoDaCercare, riga2, ColoreDelTesto, TestAttributi, False, Prefisso, Workbook_Matrixs)
                    End If

                Else
                    ' Fields without a suffix are stored so they can be replayed into each
                    ' reopened prototype. A non-empty value for Simbolo1200 is stored but not
                    ' written here.
                    TotaleLoopUtilizzabili = TotaleLoopUtilizzabili + 1
                    CampiDelRecord_Copia(TotaleLoopUtilizzabili) = SuffissoDaCercare
                    ValoriCampiDeltaLoop_Copia(TotaleLoopUtilizzabili) = riga2
                    If Not (SuffissoDaCercare = Simbolo1200 And riga2 <> "") Then
                        Call Excel_ReplaceText_OnAllWorksheets(CurrentWorkbook, SuffissoDaCercare, riga2, 0, TestAttributi, False, Prefisso, Workbook_Matrixs)
                    End If
                End If

            End While

            'Svuota i campi delle copie non utilizzate
            RiceviamoSuffisso = False
            ' Clears the copies left unused in this file. Starting at the copy after
            ' ValoreDelSuffisso, each suffix still present has every recorded field carrying it
            ' replaced by an empty string, until a suffix number is missing: with 3 copies and 2
            ' used, '/3' is cleared and '/4' ends the pass.
            ValoreIndiceOffsets = 1
            TrovatoSimbolo = True
            While TrovatoSimbolo

                wSuffisso = "/" + Trim(Str(ValoreDelSuffisso + ValoreIndiceOffsets)) + Prefisso
                ValoreIndiceOffsets = ValoreIndiceOffsets + 1

                TrovatoSimbolo = Excel_FindText_OnAllWorksheets(CurrentWorkbook, wSuffisso, Workbook_Matrixs)
                If TrovatoSimbolo Then
                    For indice = 1 To IndiceCampoDelRecord
                        If Testattr(indice) Then
                            currentdas = CampiDelRecord(indice) + wSuffisso
                            ' RiceviamoSuffisso is False here, so EmptyToEnd is off and only the
                            ' placeholder text itself is removed.
                            retValue = Excel_ReplaceText_OnAllWorksheets(CurrentWorkbook, currentdas, "", 0, TestAttributi, RiceviamoSuffisso, Prefisso, Workbook_Matrixs)

                            If retValue And RiceviamoSuffisso Then
                                Exit While
                            End If
                        End If
                    Next
                End If

            End While

            ' The bare prefix character is matched anywhere; if any remains, each copy 1 field
            ' name without its suffix is replaced by its copy 1 value.
            TrovatoSimbolo = Excel_FindText_OnAllWorksheets(CurrentWorkbook, Prefisso, Workbook_Matrixs) ' C'è un suffisso in eccedenza derivata dall'assenza di valori sul prototipo, poichè non è presente nella lista dei valori
            If TrovatoSimbolo Then
                For indice = 1 To IndiceCampoDelRecord
                    Call Excel_ReplaceText_OnAllWorksheets(CurrentWorkbook, CampiDelRecord(indice), ValoriCampiDeltaLoop(indice), 0, TestAttributi, False, Prefisso, Workbook_Matrixs)
                Next
            End If

            ' The output name is NomeDellaPrimaScheda up to its last dot, plus the file number
            ' from the second file on, plus an extension chosen by OutputReportHTML, then
            ' OutputReportPDF, else .xls: 'out.xls' gives out.xls, out2.xls, out3.xls. A name
            ' without a dot makes Left fail and ends in the error handler.
            PosizioneDelSuffisso = InStrRev(NomeDellaPrimaScheda, ".") 'IL suffisso si deve trovare dopo l'ultimo punto nel nome della prima scheda
            NomeDellaNuovaScheda = Left(NomeDellaPrimaScheda, PosizioneDelSuffisso - 1)
            If CounterSchedaInCorso = 1 Then
                If OutputReportHTML Then
                    NomeDellaPrimaScheda_Temp = NomeDellaNuovaScheda + ".html"
                Else
                    If OutputReportPDF Then
                        NomeDellaPrimaScheda_Temp = NomeDellaNuovaScheda + ".pdf"
                    Else
                        NomeDellaPrimaScheda_Temp = NomeDellaNuovaScheda + ".xls"
                    End If
                End If
            Else
                If OutputReportHTML Then
                    NomeDellaPrimaScheda_Temp = NomeDellaNuovaScheda + Trim(Str(CounterSchedaInCorso)) + ".html"
                Else
                    If OutputReportPDF Then
                        NomeDellaPrimaScheda_Temp = NomeDellaNuovaScheda + Trim(Str(CounterSchedaInCorso)) + ".pdf"
                    Else
                        NomeDellaPrimaScheda_Temp = NomeDellaNuovaScheda + Trim(Str(CounterSchedaInCorso)) + ".xls"
                    End If
                End If
            End If

            ' Saved here only when the pass ran out of copies; afterwards the prototype is
            ' reopened for the next pass.
            If NuovaSchedaDoveInserire Then
                If OutputReportHTML Then
                    CurrentWorkbook.SaveAs(NomeDellaPrimaScheda_Temp, FileFormat:=Excel.XlFileFormat.xlHTML)
                ElseIf OutputReportPDF Then
                    'Converte in PDF
                    PrinterName = "PDFCreator"

                    ' Only when the named printer is installed: the workbook is saved in the app's
                    ' tmp folder under the output file name with '.pdf' replaced by '.xls', opened
                    ' read-only in a second hidden Excel and printed to that printer. Without the
                    ' printer nothing is written for this file.
                    If PrinterExists(PrinterName) Then
                        temppath = NomeDellaPrimaScheda_Temp
                        temppath = Replace(temppath, "\", "/")

                        PercorsoEstratto = Split(temppath, "/")
                        ' Only the last part of the output path is kept; backslashes were turned
                        ' into '/' first so that Split handles both separators.
                        FilenameSP = My.Application.Info.DirectoryPath + "\tmp\" & PercorsoEstratto(UBound(PercorsoEstratto))
                        FilenameSP = Replace(FilenameSP, "\", "/")
                        FilenameSP = Replace(FilenameSP, ".pdf", ".xls")

                        CurrentWorkbook.SaveAs(FilenameSP)

                        pdfExcelApp = CreateObject("Excel.Application")
                        pdfExcelApp.Visible = False
                        pdfExcelApp.Application.ScreenUpdating = False
                        pdfExcelApp.Application.DisplayAlerts = False
                        pdfWorkbook = pdfExcelApp.Workbooks.Open(FilenameSP, True, True)
                        pdfWorkbook.PrintOut(Preview:=False, ActivePrinter:="PDFCreator")
                        pdfWorkbook.Close()
                        pdfExcelApp.Quit()
                    End If
                Else
                    CurrentWorkbook.SaveAs(NomeDellaPrimaScheda_Temp)
                End If

                'unica applicazione
                ExcelApp.Quit()

                ' Quitting and recreating Excel gives each output file a fresh instance, and
                ' because ExcelApp is ByRef the caller sees the new one.
                ExcelApp = CreateObject("Excel.Application")
                ExcelApp.DisplayAlerts = False

                ' The third argument of Workbooks.Open is ReadOnly, so the prototype on disk stays
                ' unchanged and each copy is written only through SaveAs.
                CurrentWorkbook = ExcelApp.Workbooks.Open(NomeDelPrototipo, , True)

                ' The mirrors must be rebuilt for the new workbook, since the old ones reflect the
                ' filled copy that was just saved.
                Ws_Counter = CurrentWorkbook.Worksheets.Count
                Workbook_Matrixs.arrayMatrixsCounter = Ws_Counter
                ReDim Workbook_Matrixs.arrayMatrixs(Ws_Counter)

                For wCounter = 1 To Ws_Counter
                    CurrentW = CurrentWorkbook.Worksheets(wCounter)

                    CurrentW.Activate()
                    Workbook_Matrixs.arrayMatrixs(wCounter).rowsCounter = CurrentW.UsedRange.Rows.Count
                    Workbook_Matrixs.arrayMatrixs(wCounter).columnsCounter = CurrentW.UsedRange.Columns.Count

                    ReDim Workbook_Matrixs.arrayMatrixs(wCounter).arrayContents(Workbook_Matrixs.arrayMatrixs(wCounter).rowsCounter * Workbook_Matrixs.arrayMatrixs(wCounter).columnsCounter)

                    If EnableOptimizer_ByMatrix = True Then
                        Excel_From_Worksheet_To_Matrix(CurrentW, Workbook_Matrixs.arrayMatrixs(wCounter))
                    End If
                Next

                ' The image is placed again because the reopened prototype still holds its
                ' placeholder shape.
                Excel_AddBitmapSUM(CurrentWorkbook, ImmagineDaVisualizzareOStampare)

                'Riporta sulla nuova scheda i campi senza suffisso
                For indice = 1 To TotaleLoopUtilizzabili
                    ' Same text-or-number choice as for incoming tokens, but listing both '@' and
                    ' '$' forms, since stored tokens already carry the substituted prefix.
                    Select Case CampiDelRecord_Copia(indice)
                        Case "@319@"
                            TestAttributi = False
                        Case "$319$"
                            TestAttributi = False
                        Case "@1006@", "@1007@", "@1200@", "@1203@", "@1204@", "@1205@", "@99@", "@1100@", "@1149@", "@1150@", "@1020@", "@1021@"
                            TestAttributi = False
                        Case "$1006$", "$1007$", "$1200$", "$1203$", "$1204$", "$1205$", "$99$", "$1100$", "$1149$", "$1150$", "$1020$", "$1021$"
                            TestAttributi = False
                        Case "@1306@", "@1307@", "@1310@", "@1313@" ' FileStatus
                            TestAttributi = False
                        Case "$1306$", "$1307$", "$1310$", "$1313$" ' FileStatus
                            TestAttributi = False
                        Case "@44@", "@50@", "@100@", "@1005@", "@1202@"
                            TestAttributi = False
                        Case "$44$", "$50$", "$100$", "$1005$", "$1202$"
                            TestAttributi = False
                        Case "@2001@", "@2002@", "@2003@", "@2004@", "@2005@", "@2006@", "@2007@", "@2008@", "@2009@", "@2010@"
                            TestAttributi = False
                        Case "@2011@", "@2012@", "@2013@", "@2014@", "@2015@", "@2016@", "@2017@", "@2018@", "@2019@", "@2020@"
                            TestAttributi = False
                        Case "@2021@", "@2022@", "@2023@", "@2024@", "@2025@", "@2026@", "@2027@", "@2028@", "@2029@", "@2030@"
                            TestAttributi = False
                        Case "@2031@", "@2032@", "@2033@", "@2034@", "@2035@", "@2036@", "@2037@", "@2038@", "@2039@", "@2040@"
                            TestAttributi = False
                        Case "@2041@", "@2042@", "@2043@", "@2044@", "@2045@", "@2046@", "@2047@", "@2048@", "@2049@", "@2050@"
                            TestAttributi = False
                        Case "@2051@", "@2052@", "@2053@", "@2054@", "@2055@", "@2056@", "@2057@", "@2058@", "@2059@", "@2060@"
                            TestAttributi = False
                        Case "@2061@", "@2062@", "@2063@", "@2064@", "@2065@", "@2066@", "@2067@", "@2068@", "@2069@", "@2070@"
                            TestAttributi = False
                        Case "@2071@", "@2072@", "@2073@", "@2074@", "@2075@", "@2076@", "@2077@", "@2078@", "@2079@", "@2080@"
                            TestAttributi = False
                        Case "@2081@", "@2082@", "@2083@", "@2084@", "@2085@", "@2086@", "@2087@", "@2088@", "@2089@", "@2090@"
                            TestAttributi = False
                        Case "@2091@", "@2092@", "@2093@", "@2094@", "@2095@", "@2096@", "@2097@", "@2098@", "@2099@", "@2100@"
                            TestAttributi = False
                        Case "$2001$", "$2002$", "$2003$", "$2004$", "$2005$", "$2006$", "$2007$", "$2008$", "$2009$", "$2010$"
                            TestAttributi = False
                        Case "$2011$", "$2012$", "$2013$", "$2014$", "$2015$", "$2016$", "$2017$", "$2018$", "$2019$", "$2020$"
                            TestAttributi = False
                        Case "$2021$", "$2022$", "$2023$", "$2024$", "$2025$", "$2026$", "$2027$", "$2028$", "$2029$", "$2030$"
                            TestAttributi = False
                        Case "$2031$", "$2032$", "$2033$", "$2034$", "$2035$", "$2036$", "$2037$", "$2038$", "$2039$", "$2040$"
                            TestAttributi = False
                        Case "$2041$", "$2042$", "$2043$", "$2044$", "$2045$", "$2046$", "$2047$", "$2048$", "$2049$", "$2050$"
                            TestAttributi = False
                        Case "$2051$", "$2052$", "$2053$", "$2054$", "$2055$", "$2056$", "$2057$", "$2058$", "$2059$", "$2060$"
                            TestAttributi = False
                        Case "$2061$", "$2062$", "$2063$", "$2064$", "$2065$", "$2066$", "$2067$", "$2068$", "$2069$", "$2070$"
                            TestAttributi = False
                        Case "$2071$", "$2072$", "$2073$", "$2074$", "$2075$", "$2076$", "$2077$", "$2078$", "$2079$", "$2080$"
                            TestAttributi = False
                        Case "$2081$", "$2082$", "$2083$", "$2084$", "$2085$", "$2086$", "$2087$", "$2088$", "$2089$", "$2090$"
                            TestAttributi = False
                        Case "$2091$", "$2092$", "$2093$", "$2094$", "$2095$", "$2096$", "$2097$", "$2098$", "$2099$", "$2100$"
                            TestAttributi = False
                        Case Else
                            TestAttributi = True
                    End Select

                    ' Unsuffixed fields are written with no colour, and here the Simbolo1200
                    ' exception used while reading does not apply.
                    Call Excel_ReplaceText_OnAllWorksheets(CurrentWorkbook, CampiDelRecord_Copia(indice), ValoriCampiDeltaLoop_Copia(indice), 0, TestAttributi, False, Prefisso, Workbook_Matrixs)

                Next

                TestAttributi = True
                ' Shifts numbering by one prototype's worth of copies, and VieneReplicato makes
                ' the next pass start with the pair that did not fit.
                Offsets = Offsets + TotaleLoopUtilizzabiliOffsets
                VieneReplicato = True

            ElseIf OutputReportHTML Then
                ' Last pass: saved once under the name chosen above, with the same printer rule
                ' for PDF.
                CurrentWorkbook.SaveAs(NomeDellaPrimaScheda_Temp, FileFormat:=Excel.XlFileFormat.xlHTML)
            ElseIf OutputReportPDF Then
                PrinterName = "PDFCreator"
                If PrinterExists(PrinterName) Then
                    temppath = NomeDellaPrimaScheda_Temp
                    temppath = Replace(temppath, "\", "/")

                    PercorsoEstratto = Split(temppath, "/")
                    FilenameSP = My.Application.Info.DirectoryPath + "\tmp\" & PercorsoEstratto(UBound(PercorsoEstratto))
                    FilenameSP = Replace(FilenameSP, "\", "/")
                    FilenameSP = Replace(FilenameSP, ".pdf", ".xls")

                    CurrentWorkbook.SaveAs(FilenameSP)

                    pdfExcelApp = CreateObject("Excel.Application")
                    pdfExcelApp.Visible = False
                    pdfExcelApp.Application.ScreenUpdating = False
                    pdfExcelApp.Application.DisplayAlerts = False
                    pdfWorkbook = pdfExcelApp.Workbooks.Open(FilenameSP, True, True)
                    pdfWorkbook.PrintOut(Preview:=False, ActivePrinter:="PDFCreator")
                    pdfWorkbook.Close()
                    pdfExcelApp.Quit()
                End If
            Else
                CurrentWorkbook.SaveAs(NomeDellaPrimaScheda_Temp)
            End If

        End While

        Exit Sub

err_Excel_CaricaFileEdAggiorna:
        ' Logs the error and leaves; nothing is saved for the pass under way, and the data file
        ' stays open for the caller to close.
        WriteErrorLog(Err.Number, Err.Description, Erl, "Excel_CaricaFileEdAggiorna")
        On Error GoTo 0

    End Sub

    ''' <summary>
    ''' Returns the Value of the first element, in array order, whose Name equals cPropName, or an
    ''' empty string when none matches; elements are late-bound, so each must expose Name and Value.
    ''' </summary>
    Public Function findproperty(ByRef aArrayOfProperties As Object, ByRef cPropName As Object) As String
        Dim Ccicl As Int16
        Dim cProp As Object
        'Cerca la proprietà stringa cPropName e ne restituisce il valore
        For Ccicl = LBound(aArrayOfProperties) To UBound(aArrayOfProperties)
            cProp = aArrayOfProperties(Ccicl)
            If cProp.Name = cPropName Then
                findproperty = cProp.Value
                Exit Function
            End If
        Next
        findproperty = ""
    End Function

    ''' <summary>
    ''' Opens the data file as number 1, reads the prototype path and globalBitmapName, and fills
    ''' the prototype in Excel or, for a name ending in '.ods' in any case, through the UNO desktop.
    ''' It then prints, shows or closes the result according to printResult, loadResult and the
    ''' output flags. Returns True only when the Excel path ran; the UNO path returns False even on
    ''' success.
    ''' </summary>
    Public Function CaricaScheda_EXCEL(ByVal nomeDelFileDaCaricare As String, ByVal loadResult As Boolean, ByVal printResult As Boolean, ByVal converHTML As Boolean) As Boolean
        On Error GoTo err_CaricaScheda_EXCEL
        Dim asppEXCEL As String
        Dim ExcelApp_Prof As Object
        Dim ExcelApp As Object
        Dim WasRunning As Boolean
        Dim CaricataExcel As Boolean
        Dim Aperto As Boolean
        Dim CurrentWorkbook As Object
        Dim oDocument As Object
        Dim oFrame As Object
        Dim NomeDelPrototipo As String
        Dim aProps()
        Dim IndicedelFileDaAprire As Int16
        Dim bContainer As Object
        Dim eContainerf As Object
        Dim RiceviamoSuffisso As Boolean

        RiceviamoSuffisso = True
        WasRunning = False
        CaricataExcel = False
        Aperto = False
        IndicedelFileDaAprire = 1

        ' The number is fixed at 1 and the file stays open while the fill routines read from it;
        ' they receive this same number.
        FileOpen(IndicedelFileDaAprire, nomeDelFileDaCaricare, OpenMode.Input)
        NomeDelPrototipo = LineInput(IndicedelFileDaAprire)

        globalBitmapName = LineInput(IndicedelFileDaAprire)
        Aperto = True

        ReDim aProps(0)

        ' Any prototype not ending in '.ods', compared without case, goes to Excel.
        If UCase(Right(NomeDelPrototipo, 4)) = ".ODS" Then


            ExcelApp_Prof = CreateObject("com.sun.star.ServiceManager")
            ExcelApp = ExcelApp_Prof.createInstance("com.sun.star.frame.Desktop")

            aProps(0) = ExcelApp_Prof.Bridge_GetStruct("com.sun.star.beans.PropertyValue")
            aProps(0).Name = "Hidden"
            aProps(0).Value = False
            oDocument = (ExcelApp.Loadcomponentfromurl("file:///" + NomeDelPrototipo, "_blank", 0, aProps))
            oFrame = ExcelApp.ActiveFrame()
            eContainerf = oFrame.GetContainerWindow()
            eContainerf.setvisible(False)

            ' varOOCheckV3 picks between the two fill routines; the object they return is what the
            ' cleanup below closes.
            If Not varOOCheckV3(oDocument) Then
                bContainer = OOCalc_CaricaFileEdAggiorna_V1(ExcelApp_Prof, ExcelApp, oFrame, eContainerf, oDocument, IndicedelFileDaAprire, NomeDelPrototipo, globalBitmapName, False)
            Else
                bContainer = OOCalc_CaricaFileEdAggiorna_V3(ExcelApp_Prof, ExcelApp, oFrame, eContainerf, oDocument, IndicedelFileDaAprire, NomeDelPrototipo, globalBitmapName)
            End If

            FileClose(IndicedelFileDaAprire)

            Aperto = False

            asppEXCEL = "OOCalc"

        Else
            asppEXCEL = "EXCEL"
            ExcelApp = CreateObject("Excel.Application")
            ' Excel runs hidden, without screen updates or alert dialogs, so SaveAs during the
            ' fill overwrites existing files without prompting.
            ExcelApp.Visible = False
            With ExcelApp
                .ScreenUpdating = False
                .DisplayAlerts = False

            End With

            CaricataExcel = True
            CurrentWorkbook = (ExcelApp.Workbooks.Open(NomeDelPrototipo))

            ' varExcelCheckV3 picks the fill routine, which is handed file 1 still open after its
            ' first two lines.
            If Not varExcelCheckV3(ExcelApp, CurrentWorkbook) Then
                Call Excel_CaricaFileEdAggiorna(ExcelApp, CurrentWorkbook, IndicedelFileDaAprire, NomeDelPrototipo, globalBitmapName, converHTML)
                FileClose(IndicedelFileDaAprire)

                FileClose(IndicedelFileDaAprire)

                Aperto = False
            Else
                Call Excel_CaricaFileEdAggiorna_V3(ExcelApp, CurrentWorkbook, IndicedelFileDaAprire, NomeDelPrototipo, globalBitmapName, converHTML)
                FileClose(IndicedelFileDaAprire)

                Aperto = False

            End If
        End If

        Dim oServiceManager
        Dim oDispatcher
        Dim oDesktop
        Dim dummy()

        ReDim dummy(4)

        If (asppEXCEL = "EXCEL") Then
            ' For HTML or PDF output Excel is only quit here; Excel_CaricaFileEdAggiorna has
            ' already saved its files.
            If OutputReportHTML Then
                ExcelApp.Visible = False
                ExcelApp.Quit
                ExcelApp = Nothing
                CurrentWorkbook = Nothing
            End If
            If OutputReportPDF Then
                ExcelApp.Visible = False
                ExcelApp.Quit
                ExcelApp = Nothing
                CurrentWorkbook = Nothing
            End If
            ' After Excel_CaricaFileEdAggiorna, ExcelApp is the instance holding the last filled
            ' copy, so ActiveWorkbook is what gets printed and shown.
            If Not OutputReportHTML And Not OutputReportPDF Then
                If printResult Then
                    ExcelApp.ActiveWorkbook.PrintOut
                End If
                If loadResult Then
                    ExcelApp.Visible = True
                    ExcelApp.Application.ScreenUpdating = True
                Else
                    ExcelApp.Visible = False
                    ExcelApp.Quit
                    ExcelApp = Nothing
                    CurrentWorkbook = Nothing

                End If
            End If
        ElseIf (asppEXCEL = "OOCalc") Then

            ' Without a container window, the object returned by the fill routine is closed
            ' directly.
            If eContainerf Is Nothing Then
                bContainer.Close(True)
                bContainer = Nothing
            Else
                If OutputReportHTML Then
                    eContainerf.Visible = False
                    bContainer.Close(True)
                    bContainer = Nothing
                End If
                If OutputReportPDF Then
                    eContainerf.Visible = False
                    bContainer.Close(True)
                    bContainer = Nothing
                End If
                If Not OutputReportHTML And Not OutputReportPDF Then
                    If printResult Then
                        ' Prints through the dispatch helper with one collated copy, waiting
                        ' synchronously for the job, then closes the document.
                        oServiceManager = ExcelApp_Prof.createInstance("com.sun.star.frame.DispatchHelper")

                        dummy(0) = ExcelApp_Prof.Bridge_GetStruct("com.sun.star.beans.PropertyValue")
                        dummy(1) = ExcelApp_Prof.Bridge_GetStruct("com.sun.star.beans.PropertyValue")
                        dummy(2) = ExcelApp_Prof.Bridge_GetStruct("com.sun.star.beans.PropertyValue")
                        dummy(3) = ExcelApp_Prof.Bridge_GetStruct("com.sun.star.beans.PropertyValue")
                        dummy(0).Name = "Copies"
                        dummy(0).Value = 1
                        dummy(1).Name = "Collate"
                        dummy(1).Value = True
                        dummy(2).Name = "Wait"
                        dummy(2).Value = True
                        dummy(3).Name = "Asynchron"
                        dummy(3).Value = False
                        oServiceManager.executeDispatch(oFrame, ".uno:Print", "", 0, dummy)
                        eContainerf.Visible = False
                        bContainer.Close(True)
                        bContainer = Nothing
                    End If
                End If
            End If

            oDispatcher = Nothing
            oFrame = Nothing
            eContainerf = Nothing
            oDocument = Nothing
            ' Terminate ends the UNO desktop; when the result is to be shown, a new service
            ' manager then loads globalUltimaSchedaSalvata visibly.
            ExcelApp.Terminate()
            ExcelApp = Nothing
            ExcelApp_Prof = Nothing
            If Not OutputReportHTML And Not OutputReportPDF Then
                If loadResult Then
                    ExcelApp_Prof = CreateObject("com.sun.star.ServiceManager")

                    oDesktop = ExcelApp_Prof.createInstance("com.sun.star.frame.Desktop")
                    aProps(0) = ExcelApp_Prof.Bridge_GetStruct("com.sun.star.beans.PropertyValue")
                    aProps(0).Name = "Hidden"
                    aProps(0).Value = False
                    oDocument = oDesktop.loadcomponentfromurl("file:///" + globalUltimaSchedaSalvata, "_blank", 0, aProps)

                    oFrame = oDesktop.ActiveFrame()
                    eContainerf = oFrame.GetContainerWindow()
                    eContainerf.setvisible(True)
                End If
            End If
        End If

        CaricaScheda_EXCEL = CaricataExcel
        CurrentWorkbook = Nothing
        Exit Function

' Any error ends here with False and nothing logged. File number 1 is closed and the
' spreadsheet instance is ended.
err_CaricaScheda_EXCEL:
        On Error Resume Next
        FileClose(IndicedelFileDaAprire)
        If Not ExcelApp Is Nothing Then
            ' CaricataExcel, set once the Excel instance exists, picks the shutdown call: Quit for
            ' Excel, Terminate for the UNO desktop.
            If CaricataExcel Then
                ExcelApp.Quit()
            Else
                ExcelApp.Terminate()
            End If
        End If

    End Function

    ''' <summary>
    ''' Copies Formula text rather than values, so matrix searches see formulas as typed.
    ''' </summary>
    Private Sub Excel_From_Worksheet_To_Matrix(ByRef CurrentWorksheet As Excel.Worksheet, ByRef WS_Matrix As Worksheet_Matrix_struct)
        ' Needs arrayContents sized to at least rows * columns + 1 and both counters set, as the
        ' fill routine does before calling; each cell is read through COM one at a time.
        On Error GoTo err_Excel_From_Worksheet_To_Matrix
        Dim index_constructor As Integer
        Dim index_iteration As Int16
        Dim index_test As Int16

        index_constructor = 1

        'qual'è l'indice reale? R * Numero di colonne + C
        'Costruttore
        For index_iteration = 1 To WS_Matrix.rowsCounter
            For index_test = 1 To WS_Matrix.columnsCounter
                ' With 3 columns, cell (2, 1) lands in slot (2 - 1) * 3 + 1 = 4.
                index_constructor = (index_iteration - 1) * WS_Matrix.columnsCounter + index_test
                WS_Matrix.arrayContents(index_constructor) = CurrentWorksheet.UsedRange.Cells(index_iteration, index_test).Formula
            Next
        Next
        Exit Sub

err_Excel_From_Worksheet_To_Matrix:
        ' A failure stops the copy midway and is only logged, leaving later slots as they were.
        WriteErrorLog(Err.Number, Err.Description, Erl, "Excel_From_Worksheet_To_Matrix")
        On Error GoTo 0

    End Sub

    ''' <summary>
    ''' Writes each mirror slot back into the used-range cell at the same row and column, the
    ''' reverse of Excel_From_Worksheet_To_Matrix.
    ''' </summary>
    Private Sub Excel_From_Matrix_To_Worksheet(ByRef CurrentWorksheet As Excel.Worksheet, ByRef WS_Matrix As Worksheet_Matrix_struct)
        On Error GoTo err_Excel_From_Matrix_To_Worksheet
        Dim index_constructor As Integer
        Dim index_iteration As Int16
        Dim index_test As Int16

        index_constructor = 1

        'qual'è l'indice reale? R * Numero di colonne + C
        'Costruttore
        For index_iteration = 1 To WS_Matrix.rowsCounter
            For index_test = 1 To WS_Matrix.columnsCounter
                index_constructor = (index_iteration - 1) * WS_Matrix.columnsCounter + index_test
                CurrentWorksheet.UsedRange.Cells(index_iteration, index_test) = WS_Matrix.arrayContents(index_constructor)
            Next
        Next
        Exit Sub

err_Excel_From_Matrix_To_Worksheet:
        WriteErrorLog(Err.Number, Err.Description, Erl, "Excel_From_Matrix_To_Worksheet")
        On Error GoTo 0

    End Sub

    ''' <summary>
    ''' Scans the mirror row by row and returns the first non-empty cell whose text equals
    ''' TextToFind (when FindWholeText) or contains it. RowFound and ColumnFound get its 1-based
    ''' position relative to the used range, which is how the optimized replace addresses
    ''' UsedRange.Cells; both stay 0 when nothing matches.
    ''' </summary>
    Public Function Excel_FindText_IntoMatrix(ByRef WS_Matrix As Worksheet_Matrix_struct, ByVal TextToFind As String, ByRef RowFound As Int16, ByRef ColumnFound As Int16, ByVal FindWholeText As Boolean) As Boolean
        On Error GoTo err_Excel_FindText_IntoMatrix
        Dim index_constructor As Integer
        Dim index_iteration As Int16
        Dim index_test As Int16
        Dim indexFinder As Int16
        Dim actualCellText As String
        Dim ReturnedValue As Boolean

        index_constructor = 1
        ReturnedValue = False
        RowFound = 0
        ColumnFound = 0
        'qual'è l'indice reale? R * Numero di colonne + C
        'Costruttore

        For index_iteration = 1 To WS_Matrix.rowsCounter
            For index_test = 1 To WS_Matrix.columnsCounter
                index_constructor = (index_iteration - 1) * WS_Matrix.columnsCounter + index_test
                ' Slots are Objects; converting one to String turns an empty slot into an empty
                ' string, which the check below skips.
                actualCellText = WS_Matrix.arrayContents(index_constructor)
                If actualCellText <> "" Then
                    If FindWholeText Then
                        If actualCellText = TextToFind Then
                            ReturnedValue = True
                            RowFound = index_iteration
                            ColumnFound = index_test
                            Exit For
                        End If
                    Else
                        indexFinder = InStr(actualCellText, TextToFind)
                        If indexFinder > 0 Then
                            ReturnedValue = True
                            RowFound = index_iteration
                            ColumnFound = index_test
                            Exit For
                        End If
                    End If
                End If
            Next
            ' Exit For leaves only the column loop, so the row loop checks the flag to stop as
            ' well.
            If ReturnedValue Then
                Exit For
            End If
        Next
        Excel_FindText_IntoMatrix = ReturnedValue

        Exit Function

err_Excel_FindText_IntoMatrix:
        ' On error the result stays False, because the return value is set only at the end.
        WriteErrorLog(Err.Number, Err.Description, Erl, "Excel_FindText_IntoMatrix")
        On Error GoTo 0

    End Function

    ''' <summary>
    ''' Stops at the first sheet mirror with a match; the position found is discarded.
    ''' </summary>
    Private Function Excel_FindText_OnAllMatrixs(ByVal TextToFind As String, ByRef Workbook_Matrixs As Workbook_Matrixs_struct, ByVal FindWholeText As Boolean) As Boolean
        Dim Offsets As Int16
        Dim relativeOffsets As Int16
        Dim i As Int16
        Dim ReturnedValue As Boolean
        Offsets = 0
        relativeOffsets = 0
        ReturnedValue = False
        For i = 1 To Workbook_Matrixs.arrayMatrixsCounter
            If Excel_FindText_IntoMatrix(Workbook_Matrixs.arrayMatrixs(i), TextToFind, Offsets, relativeOffsets, FindWholeText) Then
                ReturnedValue = True
                Exit For
            End If
        Next
        Excel_FindText_OnAllMatrixs = ReturnedValue

    End Function

    ''' <summary>
    ''' Mirror-based counterpart of Excel_ReplaceText_OnWorksheet_Originale. The match comes from
    ''' the mirror and the change goes to the same cell of the used range. The mirror slot is
    ''' updated along with it, so the next search from Excel_ReplaceText_OnAllWorksheets moves past
    ''' this occurrence.
    ''' </summary>
    Private Function Excel_ReplaceText_OnWorksheet_Optimizer(ByVal CurrentWorksheet As Excel.Worksheet, ByVal TextToFind As String, ByVal TextToReplacement As String, ByVal TextColor As Int32, ByVal ValueIsNumber As Boolean, ByVal EmptyToEnd As Boolean, ByVal CarattereDiRicerca As String, ByRef Worksheet_Matrix As Worksheet_Matrix_struct) As Boolean
        Dim ReturnValue_Replcace As Boolean
        Dim EmptyToEndCheck As Boolean
        Dim iRow As Int16
        Dim iColumn As Int16
        Dim iCounter As Integer
        Dim contenutocella As String
        Dim RowFound As Int16
        Dim ColumnFound As Int16
        Dim FindWholeText As Boolean

        ReturnValue_Replcace = False
        RowFound = 0
        ColumnFound = 0
        'qual'è l'indice reale? R * Numero di colonne + C
        FindWholeText = False

        If Excel_FindText_IntoMatrix(Worksheet_Matrix, TextToFind, RowFound, ColumnFound, FindWholeText) Then
            ' Slot of the matched cell, e.g. row 2, column 3 in a 5-column range gives (2 - 1) * 5
            ' + 3 = 8.
            iCounter = (RowFound - 1) * Worksheet_Matrix.columnsCounter + ColumnFound

            ' The handler covers only the worksheet edits; an error there logs and returns False,
            ' which ends the caller's loop for this sheet.
            On Error GoTo err_Excel_ReplaceText_OnWorksheet_Optimizer
            With CurrentWorksheet.UsedRange
                If ValueIsNumber And TextToReplacement <> "" Then
                    .Cells(RowFound, ColumnFound) = ""
                    .Cells(RowFound, ColumnFound) = Val(TextToReplacement)
                    ReturnValue_Replcace = True
                    ' The mirror keeps the replacement text, not the number written to the cell,
                    ' so later searches see the text.
                    Worksheet_Matrix.arrayContents(iCounter) = TextToReplacement

                Else
                    ReturnValue_Replcace = .Cells(RowFound, ColumnFound).Replace(TextToFind, TextToReplacement)
                    If ReturnValue_Replcace Then
                        ' Mirrors the cell edit with a VB Replace of every occurrence in the slot,
                        ' done only when Excel reported a change.
                        Worksheet_Matrix.arrayContents(iCounter) = Replace(CStr(Worksheet_Matrix.arrayContents(iCounter)), TextToFind, TextToReplacement)
                    End If
                End If

                If ReturnValue_Replcace And TextColor <> 0 Then
                    .Cells(RowFound, ColumnFound).Font.Color = TextColor
                End If
                If ReturnValue_Replcace And EmptyToEnd Then
                    EmptyToEndCheck = True
                    ' Same row rule as the direct version; each cell cleared on the sheet is also
                    ' emptied in the mirror so later searches no longer find it.
                    For iRow = RowFound To CurrentWorksheet.UsedRange.Rows.Count
                        If iRow = RowFound Then
                            EmptyToEndCheck = True
                        Else
                            contenutocella = .Cells(iRow, ColumnFound)
                            If InStr(contenutocella, CarattereDiRicerca) > 0 Then
                                EmptyToEndCheck = True
                            Else
                                EmptyToEndCheck = False
                            End If
                            iCounter = (iRow - 1) * Worksheet_Matrix.columnsCounter + ColumnFound
                            Worksheet_Matrix.arrayContents(iCounter) = ""
                        End If
                        If EmptyToEndCheck Then
                            For iColumn = ColumnFound To CurrentWorksheet.UsedRange.Columns.Count
                                CurrentWorksheet.UsedRange.Cells(iRow, iColumn) = ""
                                iCounter = (iRow - 1) * Worksheet_Matrix.columnsCounter + iColumn
                                Worksheet_Matrix.arrayContents(iCounter) = ""
                            Next
                        End If
                    Next
                End If
            End With
        End If

        Excel_ReplaceText_OnWorksheet_Optimizer = ReturnValue_Replcace

        Exit Function

err_Excel_ReplaceText_OnWorksheet_Optimizer:
        WriteErrorLog(Err.Number, Err.Description, Erl, "Excel_ReplaceText_OnWorksheet_Optimizer")
        On Error GoTo 0
        Excel_ReplaceText_OnWorksheet_Optimizer = False

    End Function

    ''' <summary>
    ''' Walks the installed printers in the VB6 compatibility Printers collection and returns True
    ''' at the first whose DeviceName equals PrinterName.
    ''' </summary>
    Public Function PrinterExists(ByRef PrinterName As String) As Boolean
        Dim PrinterCounter As Printer
        Dim ReturnedValue As Boolean

        ReturnedValue = False
        For Each PrinterCounter In Printers

            If PrinterCounter.DeviceName = PrinterName Then
                ReturnedValue = True
                Exit For
            End If
        Next
        PrinterExists = ReturnedValue
    End Function

End Module
