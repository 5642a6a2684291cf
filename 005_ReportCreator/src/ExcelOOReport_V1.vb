' Fills a spreadsheet template through the office UNO automation API from a text data file, then
' saves each filled copy as a spreadsheet or HTML, or prints it to a named printer for PDF output.
' OOCalc_CaricaFileEdAggiorna_V1 drives the whole process. It places a picture over the tallest
' drawing shape, caches every sheet's cell formulas in flat per-sheet matrices, then reads the
' data file as pairs of lines: a placeholder code and its value. Searches run on the matrices, so
' every replacement writes to both the cell and its matrix slot to keep them in step. Module
' fields share the picture size and the document controller between calls.
Imports Microsoft.VisualBasic.Compatibility.VB6

Module ExcelOOReport_V1

    Public DestinationFileOO As String

    ''' <summary>
    ''' The header buffer is declared 0 To BUFFERSIZE, so 65536 bytes are read. Every JPEG scan
    ''' stops 10 bytes short of the end, so reads up to eight bytes ahead of the current offset stay
    ''' inside the array.
    ''' </summary>
    Const BUFFERSIZE As Integer = 65535
    ''' <summary>
    ''' varOOReadImageInfoV1 fills these four fields, and OOCalc_AddBitmapSUM reads them right after
    ''' calling it. They stay 0 and itUNKNOWN when the header matches none of the known layouts.
    ''' </summary>
    Dim m_Width As Integer
    Dim m_Height As Integer
    Dim m_Depth As Byte
    Dim m_ImageType As ExcelReport.eImageType

    ''' <summary>
    ''' The loader sets this to the current workbook's controller and resets it whenever a new copy
    ''' is loaded. The replace and picture methods switch the active sheet through it, so it must
    ''' belong to the workbook they are editing.
    ''' </summary>
    Public objDocController
    Public objDocFrame
    Public obj2DocController
    Public obj2DocFrame
    Public objCoreReflection
    Public oResult
    Public desktop
    ''' <summary>
    ''' OOCalc_CaricaFileEdAggiorna_V1 creates this dispatch helper, and reportOO_Save uses it to
    ''' send the print command for PDF output.
    ''' </summary>
    Public dispatcher
    Public document
    Public oframe
    Public owindow
    Public pnameSheet
    Public subOO
    Public templateSheet
    Public tempSubtemplateSheet

    Public objsAppDocController 'controller document
    Public objsAppDocFrame 'frame document


    ''' <summary>
    ''' Chiamata per verificare le dimensioni dell'immagine e il formato dell'immagine.
    ''' </summary>
    Public Sub varOOReadImageInfoV1(ByVal sFileName As String)
        Dim iFileHandle As Short

        On Error GoTo varOOReadImageInfoV1_Err

        Dim bytTmp(0 To BUFFERSIZE) As Byte

        ' All four results are reset first. A file that matches no signature, or a JPEG scan that
        ' runs out of buffer, therefore leaves width and height at 0 and the type unknown, which
        ' the picture code treats as "use the frame's size".
        m_Width = 0
        m_Height = 0
        m_Depth = 0
        m_ImageType = ExcelReport.eImageType.itUNKNOWN 'Image type not recognised

        iFileHandle = FreeFile()
        ' FreeFile returns an unused file number. The file is opened in binary mode, read from its
        ' first byte into the whole buffer and closed at once, so all parsing below works only on
        ' the buffer.
        FileOpen(iFileHandle, sFileName, OpenMode.Binary, OpenAccess.Default, OpenShare.Default, -1)
        FileGet(iFileHandle, bytTmp, 1, False, False)
        FileClose(iFileHandle)

        ' The first three bytes are compared with the signature the code treats as PNG. The three
        ' signature tests are separate Ifs, but their first bytes differ (137, 71 and 66), so at
        ' most one of them can match.
        If bytTmp(0) = 137 And bytTmp(1) = 80 And bytTmp(2) = 78 Then
            m_ImageType = ExcelReport.eImageType.itPNG

            ' The byte at offset 25 decides how the byte at offset 24 becomes bits per pixel.
            ' Values 0, 2, 4 and 6 multiply it by 1, 3, 2 and 4, value 3 gives a flat 8, and any
            ' other value marks the type unknown. Example: 8 at offset 24 and 6 at offset 25 give
            ' a depth of 32.
            Select Case bytTmp(25)
                Case 0
                    m_Depth = bytTmp(24)
                Case 2
                    m_Depth = bytTmp(24) * 3
                Case 3
                    m_Depth = 8
                Case 4
                    m_Depth = bytTmp(24) * 2
                Case 6
                    m_Depth = bytTmp(24) * 4
                Case Else
                    m_ImageType = ExcelReport.eImageType.itUNKNOWN
            End Select

            If m_ImageType Then
                ' Width and height are read as big-endian two-byte values at offsets 18–19 and
                ' 22–23, because varOOMultV1 takes the low byte first. Example: bytes 1 and 44 at
                ' offsets 18 and 19 give 44 + 1 × 256 = 300.
                m_Width = varOOMultV1(bytTmp(19), bytTmp(18))
                m_Height = varOOMultV1(bytTmp(23), bytTmp(22))
            End If
        End If

        ' For GIF, width and height are little-endian at offsets 6–7 and 8–9, so bytes 44 and 1
        ' give 300. The depth is the low three bits of offset 10 plus one, which keeps it between
        ' 1 and 8.
        If bytTmp(0) = 71 And bytTmp(1) = 73 And bytTmp(2) = 70 Then
            m_ImageType = ExcelReport.eImageType.itGIF
            m_Width = varOOMultV1(bytTmp(6), bytTmp(7))
            m_Height = varOOMultV1(bytTmp(8), bytTmp(9))
            m_Depth = (bytTmp(10) And 7) + 1
        End If

        ' For BMP, width and height are read as two little-endian bytes each at offsets 18–19 and
        ' 22–23, and the depth is the single byte at offset 28.
        If bytTmp(0) = 66 And bytTmp(1) = 77 Then
            m_ImageType = ExcelReport.eImageType.itBMP
            m_Width = varOOMultV1(bytTmp(18), bytTmp(19))
            m_Height = varOOMultV1(bytTmp(22), bytTmp(23))
            m_Depth = bytTmp(28)
        End If

        If m_ImageType = ExcelReport.eImageType.itUNKNOWN Then

            Dim lOffset As Integer
            ' JPEG is tried only when no other signature matched. This loop looks anywhere in the
            ' buffer for the sequence 255, 216, 255, and the two added afterward put lOffset on
            ' the second 255, the first marker. If the sequence is missing, the scan stops at
            ' BUFFERSIZE - 10 and the sub exits with the type still unknown.
            Do Until (bytTmp(lOffset) = 255 And bytTmp(lOffset + 1) = 216 And bytTmp(lOffset + 2) = 255) Or lOffset >= BUFFERSIZE - 10
                lOffset = lOffset + 1
            Loop
            lOffset = lOffset + 2
            If lOffset >= BUFFERSIZE - 10 Then
                Exit Sub
            End If

            ' Each pass of this marker walk first moves to the next 255 that is not followed by
            ' another 255, then steps onto the marker code after it. It stops on one of the listed
            ' codes; for any other code it jumps over the segment using the big-endian length in
            ' the next two bytes. Hitting the buffer limit at any step exits with the type
            ' unknown.
            Do
                Do While (bytTmp(lOffset) <> 255) Or (bytTmp(lOffset + 1) = 255)
                    lOffset = lOffset + 1
                    If lOffset >= BUFFERSIZE - 10 Then
                        Exit Sub
                    End If
                Loop
                lOffset = lOffset + 1
                Select Case bytTmp(lOffset)
                    Case 192, 193, 194, 195, 197, 198, 199, 201, 202, 203, 205, 206, 207
                        Exit Do
                End Select
                ' Example: with lOffset on a marker code followed by bytes 0 and 16, lOffset moves
                ' 16 bytes on, to the segment's last byte. The inner loop then looks for the next
                ' 255 from there.
                lOffset = lOffset + varOOMultV1(bytTmp(lOffset + 2), bytTmp(lOffset + 1))
                If lOffset >= BUFFERSIZE - 10 Then
                    Exit Sub
                End If
            Loop

            ' After one of the listed codes, offset +3 is skipped. Height is big-endian at +4..+5
            ' and width at +6..+7. Depth is the byte at +8 times 8, so a value of 3 there gives
            ' 24.
            m_ImageType = ExcelReport.eImageType.itJPEG
            m_Height = varOOMultV1(bytTmp(lOffset + 5), bytTmp(lOffset + 4))
            m_Width = varOOMultV1(bytTmp(lOffset + 7), bytTmp(lOffset + 6))
            m_Depth = bytTmp(lOffset + 8) * 8
        End If

        Exit Sub

varOOReadImageInfoV1_Err:
        ' Any runtime error is logged under this routine's name, and the sub returns with the
        ' fields as they stood when the error occurred.
        CreazioneScheda.WriteErrorLog(Err.Number, Err.Description, Erl, "varOOReadImageInfoV1")

    End Sub

    ''' <summary>
    ''' Combines two bytes into a value from 0 to 65535 as lsb + 256 × msb. Callers choose which
    ''' header byte goes in each argument, which lets the same helper read both byte orders.
    ''' Example: lsb 44 and msb 1 give 300.
    ''' </summary>
    Private Function varOOMultV1(ByVal lsb As Byte, ByVal msb As Byte) As Integer
        On Error GoTo Err_varOOMultV1

        varOOMultV1 = lsb + (msb * 256)

        Exit Function

Err_varOOMultV1:
        CreazioneScheda.WriteErrorLog(Err.Number, Err.Description, Erl, "varOOMultV1")
    End Function

    ''' <summary>
    ''' <para>
    ''' Sostituisce il testo indicato in TextToFind col testo TextToReplacement sul foglio 'CurrentWorksheet' specificato come parametro.
    ''' </para>
    ''' <para>
    ''' Vale True se il testo TextToFind è stato trovato, False negli altri casi
    ''' </para>
    ''' </summary>
    Private Function OOCalc_ReplaceText_OnWorksheet_Optimizer(ByRef CurrentWorksheet As Object, ByVal TextToFind$, ByVal TextToReplacement$, ByVal TextColor%, ByVal ValueIsNumber As Boolean, ByVal EmptyToEnd As Boolean, ByVal CarattereDiRicerca As String, ByRef Worksheet_Matrix As Worksheet_Matrix_struct) As Boolean

        On Error GoTo mem_err

        Dim ColonnaCorrente As Short
        Dim ContenutoCella$
        Dim ToAll As Boolean

        Dim NuovoContenutoCella$
        Dim iRow As Short
        Dim ColonnaDaSvuotare As Short
        Dim Replacement_successful As Boolean = False

        Dim EmptyToEndCheck As Boolean 'flag solo temporaneo per backward compatibility

        Dim RigaCorrente As Short
        Dim ultimaRigaFoglioCorrente, ultimaColonnaCorrente As Integer

        Dim counterIndex As Integer

        RigaCorrente = 0
        ColonnaCorrente = 0
        ToAll = False

        Dim rangeAddress As Object
        Dim scursor As Object

        ' The used area is taken from the live sheet on every call. Its last row and column only
        ' bound the EmptyToEnd clearing below; the search itself never reads the sheet.
        scursor = CurrentWorksheet.createCursor()
        scursor.gotoStartOfUsedArea(False)
        scursor.gotoEndOfUsedArea(True)

        rangeAddress = scursor.getRangeAddress()

        ultimaRigaFoglioCorrente = rangeAddress.endrow
        ultimaColonnaCorrente = rangeAddress.EndColumn

        ' The hit is looked up in the cached matrix with substring matching, because ToAll is
        ' False. The first cell in row-major order whose cached text contains TextToFind wins. Row
        ' and column map straight to sheet positions because the matrix starts at cell (0,0).
        ' Example: row 2, column 3 of a 10-column matrix is slot 23.
        If OOCalc_FindText_IntoMatrix(Worksheet_Matrix, TextToFind, RigaCorrente, ColonnaCorrente, ToAll) Then
            counterIndex = (RigaCorrente * Worksheet_Matrix.columnsCounter) + ColonnaCorrente

            With CurrentWorksheet

                ' In numeric mode the whole cell is replaced, not just the placeholder: the string
                ' is cleared and Val of the replacement becomes the cell's number. "12.5" gives
                ' 12.5, "12,5" gives 12, and a non-numeric text gives 0. An empty replacement
                ' always takes the text path instead.
                If ValueIsNumber And TextToReplacement <> "" Then
                    .getCellByPosition(ColonnaCorrente, RigaCorrente).setstring("")

                    .getCellByPosition(ColonnaCorrente, RigaCorrente).SetValue(Val(TextToReplacement))

                    Replacement_successful = True
                    ' The cached slot takes the replacement text, which removes the placeholder
                    ' from the cache so the caller's next search moves past this cell.
                    Worksheet_Matrix.arrayContents(counterIndex) = TextToReplacement
                Else

                    ' Text mode replaces every occurrence inside the cell's displayed string, and
                    ' counts as success only when the string actually changes. If the cached
                    ' formula contains TextToFind but the displayed string does not, nothing is
                    ' written and False is returned, which ends the caller's repeat loop for this
                    ' sheet.
                    ContenutoCella = .getCellByPosition(ColonnaCorrente, RigaCorrente).getstring()

                    NuovoContenutoCella = Replace(ContenutoCella, TextToFind, TextToReplacement)
                    Replacement_successful = False
                    If ContenutoCella <> NuovoContenutoCella Then
                        Replacement_successful = True
                    End If

                    If Replacement_successful Then
                        .getCellByPosition(ColonnaCorrente, RigaCorrente).setstring(NuovoContenutoCella)
                        ' The same replacement is applied to the cached text so the cache keeps
                        ' mirroring the cell. Without it, the same cell would be found again on
                        ' the next search.
                        Worksheet_Matrix.arrayContents(counterIndex) = Replace(CStr(Worksheet_Matrix.arrayContents(counterIndex)), TextToFind, TextToReplacement)
                    End If
                End If

                ' A TextColor of 0 leaves the colour unchanged; any other value becomes the
                ' character colour of the whole cell.
                If Replacement_successful And TextColor <> 0 Then
                    .getCellByPosition(ColonnaCorrente, RigaCorrente).CharColor = TextColor
                End If

                If Replacement_successful And EmptyToEnd = True Then

                    EmptyToEndCheck = True
                    ' iRow runs over row numbers from the hit down to the last used
                    ' row. The hit row is always cleared. A lower row is cleared from the found
                    ' column to the last used column only if its cell in that column contains
                    ' CarattereDiRicerca; rows without it are skipped and do not stop the walk.
                    For iRow = RigaCorrente To ultimaRigaFoglioCorrente

                        If iRow = RigaCorrente Then
                            EmptyToEndCheck = True
                        Else

                            ContenutoCella = .getCellByPosition(ColonnaCorrente, iRow).getstring()

                            If InStr(ContenutoCella, CarattereDiRicerca) > 0 Then
                                EmptyToEndCheck = True
                            Else
                                EmptyToEndCheck = False
                            End If

                            ' For a lower row, the cached slot in the found column is blanked
                            ' whether or not the row itself is cleared. Later searches therefore
                            ' no longer see that cell even when the sheet still shows its text.
                            counterIndex = (iRow * Worksheet_Matrix.columnsCounter) + ColonnaCorrente
                            Worksheet_Matrix.arrayContents(counterIndex) = ""
                        End If


                        If EmptyToEndCheck Then

                            For ColonnaDaSvuotare = ColonnaCorrente To ultimaColonnaCorrente

                                CurrentWorksheet.getCellByPosition(ColonnaDaSvuotare, iRow).setstring("")

                                counterIndex = (iRow * Worksheet_Matrix.columnsCounter) + ColonnaDaSvuotare
                                Worksheet_Matrix.arrayContents(counterIndex) = ""

                            Next ColonnaDaSvuotare

                        End If

                    Next iRow

                End If

            End With

        End If

        ' Returns False when nothing was found or nothing changed; after a logged error the
        ' function also ends with False.
        Return Replacement_successful

mem_err:
        CreazioneScheda.WriteErrorLog(Err.Number, Err.Description, Erl, "OOCalc_ReplaceText_OnWorksheet_Optimizer")

    End Function

    ''' <summary>
    ''' <para>
    ''' Sostituisce il testo indicato in TextToFind col testo TextToReplacement sul foglio 'CurrentWorksheet' specificato come parametro.
    ''' </para>
    ''' <para>
    ''' Vale True se TextToFind viene trovato,False negli altri casi
    ''' </para>
    ''' </summary>
    Function OOCalc_ReplaceText_OnWorksheet(ByRef CurrentWorksheet As Object, ByVal TextToFind$, ByVal TextToReplacement$, ByVal TextColor%, ByVal ValueIsNumber As Boolean, ByVal EmptyToEnd As Boolean, ByVal CarattereDiRicerca As String, ByRef Worksheet_Matrix As Worksheet_Matrix_struct) As Boolean

        On Error GoTo mem_err

        ' Passes every argument through unchanged. Worksheet_Matrix is passed by reference, so the
        ' cache updates made by the inner call reach this function's caller.
        Return OOCalc_ReplaceText_OnWorksheet_Optimizer(CurrentWorksheet, TextToFind, TextToReplacement, TextColor, ValueIsNumber, EmptyToEnd, CarattereDiRicerca, Worksheet_Matrix)

mem_err:
        CreazioneScheda.WriteErrorLog(Err.Number, Err.Description, Erl, "OOCalc_ReplaceText_OnWorksheet")


    End Function

    ''' <summary>
    ''' Sostituisce il testo indicato in TextToFind col testo TextToReplacement su tutti i fogli della 'curWorkbook' passata.
    ''' </summary>
    Private Function OOCalc_ReplaceText_OnAllWorksheets(ByRef curWorkbook As Object, ByVal TextToFind$, ByVal TextToReplacement$, ByVal TextColor%, ByVal ValueIsNumber As Boolean, ByVal EmptyToEnd As Boolean, ByVal CarattereDiRicerca As String, ByRef Workbook_Matrixs As Workbook_Matrixs_struct) As Boolean

        On Error GoTo mem_err

        Dim ultimoFoglio, indiceFoglio As Short
        Dim counterSheets As Short

        Dim foglio

        Dim found As Boolean

        found = False 'Identifies the macro if find anything

        ' getSheets.Count - 1 is the last sheet index. Matrices are indexed the same way, so
        ' matrix i always belongs to sheet i.
        ultimoFoglio = curWorkbook.getSheets.Count - 1
        counterSheets = 0

        For indiceFoglio = 0 To ultimoFoglio

            foglio = curWorkbook.getSheets.getByIndex(indiceFoglio)

            ' The sheet named LEGEND FIELDS (in any letter case, with surrounding spaces ignored)
            ' is never edited. The loader builds no matrix for it either.
            If Trim(UCase(foglio.Name)) <> "LEGEND FIELDS" Then

                objDocController.setActiveSheet(foglio)
                ' Each call replaces a single cell, so this loop repeats until a call reports no
                ' change. By then every cached occurrence on the sheet has been handled, and found
                ' records whether any replacement happened at all.
                Do While OOCalc_ReplaceText_OnWorksheet(foglio, TextToFind, TextToReplacement, TextColor, ValueIsNumber, EmptyToEnd, CarattereDiRicerca, Workbook_Matrixs.arrayMatrixs(indiceFoglio))
                    found = True
                Loop

            End If

        Next indiceFoglio

        'Setto il primo foglio come attivo
        objDocController.setActiveSheet(curWorkbook.getSheets.getByIndex(counterSheets))

        Return found

mem_err:
        CreazioneScheda.WriteErrorLog(Err.Number, Err.Description, Erl, "OOCalc_ReplaceText_OnAllWorksheets")

    End Function

    ''' <summary>
    ''' Replaces the tallest drawing shape in the workbook with the picture from NameFile. The
    ''' picture keeps its aspect ratio, is scaled to fit inside that shape's size and takes its
    ''' position. It is turned a quarter turn when its orientation differs from the frame's. If no
    ''' sheet has any drawing shape, nothing is placed. The function returns False on every path.
    ''' </summary>
    Function OOCalc_AddBitmapSUM(ByRef MasterObjServiceManager As Object, ByRef curWorkbook As Object, ByVal NameFile As String) As Boolean

        Dim MaxRowSheet As Integer
        Dim counter_sheets As Short
        Dim Sheet As Object
        Dim DrawPage As Object
        Dim oDrawPage As Object
        Dim oImage As Object
        Dim oNewImage As Object
        Dim oShape As Object = Nothing
        Dim oImageName As String

        Dim m_URL As String
        Dim SizeHR As Double
        Dim SizeWR As Double
        Dim ratio As Double
        Dim LoopIndex As Short
        Dim worksheetcounter, targetsheetindex, targetimageindex As Short
        Dim RowPosition, ColumnPosition, targetheigth, targetwidth As Integer
        Dim oService As Object

        Dim largezza As Integer
        Dim altezza As Integer
        Dim SizeHV, SizeWV As Double
        Dim Bitmaps As Object

        Dim IsDocumentOriented As Boolean

        Dim Position As Object
        Dim Size As Object

        On Error GoTo mem_err

        IsDocumentOriented = False 'Initializes the macro to not found horizontal/landscape documents

        'Modo per trovare lo sheet più lungo in cui compare l'immagine
        worksheetcounter = 0
        targetsheetindex = 0
        targetimageindex = -1
        MaxRowSheet = 0

        oService = MasterObjServiceManager.Bridge_GetStruct("com.sun.star.awt.Size")

        ' Every sheet is made active in turn, and shapes are compared by height only. The first
        ' shape seen starts the record, and a later one replaces it only when strictly taller, so
        ' ties keep the earliest sheet and index. targetimageindex stays -1 when no sheet has any
        ' shape.
        For counter_sheets = 0 To curWorkbook.getSheets.Count - 1

            worksheetcounter = -1

            Sheet = curWorkbook.getSheets.getByIndex(counter_sheets)
            objDocController.setActiveSheet(Sheet)
            DrawPage = Sheet.getDrawpage()

            For LoopIndex = 0 To DrawPage.getCount - 1

                oImage = DrawPage.getByIndex(LoopIndex)

                If targetimageindex = -1 Then
                    MaxRowSheet = oImage.Size.Height
                    targetsheetindex = counter_sheets
                    targetimageindex = LoopIndex
                Else
                    If MaxRowSheet < DrawPage.getByIndex(LoopIndex).Size.Height Then
                        MaxRowSheet = DrawPage.getByIndex(LoopIndex).Size.Height
                        targetsheetindex = counter_sheets
                        targetimageindex = LoopIndex
                    End If

                End If

            Next LoopIndex

        Next counter_sheets

        ' targetsheetindex starts at 0 and is only ever set to real sheet indices, so this block
        ' runs exactly when some shape was found.
        If targetsheetindex > -1 And targetimageindex > -1 Then

            'Vado sullo sheet più lungo per prendere la mia immagine e la dimensione più piccola
            Sheet = curWorkbook.getSheets.getByIndex(targetsheetindex)
            objDocController.setActiveSheet(Sheet)

            DrawPage = Sheet.getDrawpage()
            oImage = DrawPage.getByIndex(targetimageindex)

            ' The frame's size and position are saved before the frame is disposed; they later
            ' bound and place the new picture.
            targetheigth = oImage.Size.Height
            targetwidth = oImage.Size.Width

            ColumnPosition = oImage.Position.x
            RowPosition = oImage.Position.y

            ' Fills m_Width and m_Height in pixels; for an unrecognised type both stay 0, and the
            ' picture then takes the frame's size.
            varOOReadImageInfoV1(NameFile)

            largezza = m_Width
            altezza = m_Height
            If largezza = 0 Or altezza = 0 Then largezza = targetwidth : altezza = targetheigth

            Select Case 2 '0-options for the image width, 1-height, 2-the larger of those two

                Case 2

                    NameFile = Replace(NameFile, "\", "/")

                    With Sheet

                        m_URL = "file:///" & NameFile

                        oDrawPage = .getDrawpage()

                        'DUPLICARE L'IMMAGINE NEL PROPRIO SERVICE DEL FILE CORRENTE
                        Bitmaps = curWorkbook.createInstance("com.sun.star.drawing.BitmapTable")
                        ' The URL is registered in this document's bitmap table under the fixed
                        ' name IMG1. The string read back from the table is what the new shape's
                        ' graphic URL receives.
                        Bitmaps.insertByName("IMG1", m_URL)

                        oImageName = Bitmaps.getByName("IMG1")

                        oNewImage = curWorkbook.createInstance("com.sun.star.drawing.GraphicObjectShape")
                        Size = oNewImage.Size
                        Size.Width = largezza
                        Size.Height = altezza
                        ' The starting size is 30 units per pixel, so 200 × 100 pixels give 6000 ×
                        ' 3000. Only the proportion matters here, because the size is rescaled to
                        ' the frame below.
                        Size.Width = largezza * 30
                        Size.Height = altezza * 30
                        oNewImage.setSize(Size)

                        Position = oNewImage.Position
                        Position.x = ColumnPosition
                        Position.y = RowPosition
                        oNewImage.SetPosition(Position)

                        oDrawPage.Add(oNewImage)
                        oNewImage.graphicurl = oImageName

                    End With

            End Select


            ' The original frame shape is removed; its size and position were kept above.
            oImage.dispose()


            ' ratio is the larger of the two scale factors, so dividing both sides by it makes the
            ' picture fit inside the frame with its proportions kept. Example: a 5000 × 3000 frame
            ' and a 6000 × 3000 start give factors 1.0 and 1.2, so the picture ends at 5000 ×
            ' 2500. With the frame-size fallback both factors are 30 and the picture ends at
            ' exactly the frame's size.
            SizeHR = oNewImage.Size.Height / targetheigth
            SizeWR = oNewImage.Size.Width / targetwidth

            If SizeHR > SizeWR Then
                ratio = SizeHR
            Else
                ratio = SizeWR
            End If

            Position = oNewImage.Position
            Position.x = ColumnPosition
            Position.y = RowPosition
            oNewImage.SetPosition(Position)

            SizeHV = oNewImage.Size.Height
            SizeWV = oNewImage.Size.Width
            SizeHV = SizeHV / ratio
            SizeWV = SizeWV / ratio

            Size = oNewImage.Size
            Size.Width = SizeWV
            Size.Height = SizeHV

            oNewImage.setSize(Size)

            ' A landscape frame with a portrait picture, or a portrait or square frame with a
            ' landscape picture, sets IsDocumentOriented. Pixel sizes are compared, so a square
            ' picture is never turned.
            If targetwidth > targetheigth Then
                If largezza < altezza Then
                    IsDocumentOriented = True
                End If
            Else
                If largezza > altezza Then
                    IsDocumentOriented = True
                End If

            End If

            If IsDocumentOriented Then

                ' Before the turn, the position is moved by half the difference of the frame's
                ' sides plus half the space left inside the frame. Example: a frame at (1000,
                ' 2000), 4000 wide and 2000 high, with a fitted picture of 1000 × 2000 gives x =
                ' 1000 + 1000 + 1500 = 3500 and y = 2000 - 1000 + 0 = 1000.
                ColumnPosition = ColumnPosition - (targetheigth - targetwidth) / 2 + (targetwidth - SizeWV) / 2
                RowPosition = RowPosition - (targetwidth - targetheigth) / 2 + (targetheigth - SizeHV) / 2

                Position = oNewImage.Position
                Position.x = ColumnPosition
                Position.y = RowPosition
                oNewImage.SetPosition(Position)

                ' RotateAngle is measured in hundredths of a degree, so -9000 is a 90-degree turn.
                oNewImage.RotateAngle = -9000

            End If

        End If

        'Setto il primo foglio come attivo
        If worksheetcounter > 0 Then

            Sheet = curWorkbook.getSheets.getByIndex(worksheetcounter)
            objDocController.setActiveSheet(Sheet)

        End If


        Return False

mem_err:
        CreazioneScheda.WriteErrorLog(Err.Number, Err.Description, Erl, "OOCalc_AddBitmapSUM")

    End Function

    ''' <summary>
    ''' <para>
    ''' Cerca il testo indicato in TextToFind sul foglio 'CurrentWorksheet' specificato
    ''' </para>
    ''' <para>
    ''' Vale True se il testo TextToFind è stato trovato, False negli altri casi
    ''' </para>
    ''' </summary>
    Function OOCalc_FindText_OnWorksheet(ByRef CurrentWorksheet As Object, ByVal TextToFind$) As Boolean
        On Error GoTo OOCalc_FindText_OnWorksheet_Err

        Dim SearchStr As Object
        Dim founded As Boolean

        founded = False

        ' This searches the live sheet through its search descriptor, not the cached matrix. Only
        ' SearchString is set, so all other search options keep their defaults. Any match returned
        ' by findFirst gives True.
        SearchStr = CurrentWorksheet.createSearchDescriptor
        SearchStr.SearchString = TextToFind

        If CurrentWorksheet.findFirst(SearchStr) Is Nothing Then
        Else
            founded = True
        End If

        Return founded

OOCalc_FindText_OnWorksheet_Err:
        CreazioneScheda.WriteErrorLog(Err.Number, Err.Description, Erl, "OOCalc_FindText_OnWorksheet")

    End Function

    ''' <summary>
    ''' Cerca la stringa 'TextToFind' nella matrice 'WS_Matrix' e vale True se trovata
    ''' </summary>
    Function OOCalc_FindText_IntoMatrix(ByRef WS_Matrix As Worksheet_Matrix_struct, ByVal TextToFind As String, ByRef RowFound As Short, ByRef ColumnFound As Short, ByVal FindWholeText As Boolean) As Boolean

        On Error GoTo OOCalc_FindText_IntoMatrix_Err

        Dim founded As Boolean
        Dim TextContent As String
        Dim counterIndex As Integer

        Dim pos1 As Short

        counterIndex = 0

        founded = False

        ' Both outputs are reset to 0 first, so after a miss they read row 0, column 0. Callers
        ' must check the returned flag before using them.
        RowFound = 0
        ColumnFound = 0

        For RowIndex As Short = 0 To WS_Matrix.rowsCounter - 1
            For ColumnIndex As Short = 0 To WS_Matrix.columnsCounter - 1

                counterIndex = (RowIndex * WS_Matrix.columnsCounter) + ColumnIndex

                ' Slots that were never filled hold Nothing, which VB compares equal to "", so
                ' they are skipped like empty cells. A sheet without a matrix has zero counters,
                ' so neither loop runs for it.
                TextContent = WS_Matrix.arrayContents(counterIndex)

                If TextContent <> "" Then

                    ' FindWholeText requires the whole cached text to equal TextToFind; otherwise
                    ' a contained substring is enough. Row-major order means the top-most row wins
                    ' first, then the left-most column.
                    If FindWholeText Then

                        If TextContent = TextToFind Then
                            founded = True
                            RowFound = RowIndex
                            ColumnFound = ColumnIndex
                            Exit For

                        End If

                    Else

                        ' InStr returns 1 for an empty TextToFind, so an empty search text matches
                        ' the first non-empty cell.
                        pos1 = InStr(TextContent, TextToFind)

                        If pos1 > 0 Then
                            founded = True
                            RowFound = RowIndex
                            ColumnFound = ColumnIndex
                            Exit For

                        End If

                    End If

                End If

            Next ColumnIndex

            ' Exit For in the column loop leaves only that loop, so this test is what stops the
            ' row loop and keeps the first hit.
            If founded Then
                Exit For
            End If

        Next RowIndex

        Return founded

OOCalc_FindText_IntoMatrix_Err:
        CreazioneScheda.WriteErrorLog(Err.Number, Err.Description, Erl, "OOCalc_FindText_IntoMatrix")

    End Function

    Private Function OOCalc_FindText_OnAllMatrixs(ByVal TextToFind As String, ByRef Workbook_Matrixs As Workbook_Matrixs_struct, ByVal FindWholeText As Boolean) As Boolean

        On Error GoTo OOCalc_FindText_OnAllMatrixs_Err

        Dim ColumnFound As Short
        Dim RowFound As Short
        Dim nr_matrixs As Short
        Dim matrix_index As Short
        Dim founded As Boolean

        founded = False

        RowFound = 0
        ColumnFound = 0

        ' arrayMatrixsCounter holds the last index, not the count, so the loop includes it. The
        ' loop stops at the first matrix with a hit, and the row and column found are not passed
        ' back.
        nr_matrixs = Workbook_Matrixs.arrayMatrixsCounter

        For matrix_index = 0 To nr_matrixs
            If OOCalc_FindText_IntoMatrix(Workbook_Matrixs.arrayMatrixs(matrix_index), TextToFind, RowFound, ColumnFound, FindWholeText) Then
                founded = True
                Exit For
            End If
        Next matrix_index

        Return founded

OOCalc_FindText_OnAllMatrixs_Err:
        CreazioneScheda.WriteErrorLog(Err.Number, Err.Description, Erl, "OOCalc_FindText_OnAllMatrixs")


    End Function

    Private Function OOCalc_FindText_OnAllWorksheets(ByRef curWorkbook As Object, ByVal TextToFind$, ByRef Workbook_Matrixs As Workbook_Matrixs_struct) As Boolean
        On Error GoTo OOCalc_FindText_OnAllWorksheets_Err

        ' The search runs on the cached matrices with substring matching. A placeholder therefore
        ' counts as present until a replacement has removed it from the cache, whatever the sheet
        ' currently shows.
        Return OOCalc_FindText_OnAllMatrixs(TextToFind, Workbook_Matrixs, False)

OOCalc_FindText_OnAllWorksheets_Err:
        CreazioneScheda.WriteErrorLog(Err.Number, Err.Description, Erl, "OOCalc_FindText_OnAllWorksheets")
    End Function

    ''' <summary>
    ''' Copies each cell's formula text into the flat array in row-major order, from cell (0,0) up
    ''' to the matrix's last row and column. Because getFormula is used, a formula cell is cached as
    ''' its formula rather than its result, and a number as its text. arrayContents must already
    ''' hold at least rowsCounter × columnsCounter slots.
    ''' </summary>
    Private Sub OOCalc_From_Worksheet_To_Matrix(ByRef CurrentWorksheet As Object, ByRef WS_Matrix As Worksheet_Matrix_struct)

        On Error GoTo mem_err
        Dim counterIndex As Integer = 1


        For i As Short = 0 To WS_Matrix.rowsCounter - 1
            For j As Short = 0 To WS_Matrix.columnsCounter - 1

                counterIndex = (i * WS_Matrix.columnsCounter) + j
                WS_Matrix.arrayContents(counterIndex) = CurrentWorksheet.getCellByPosition(j, i).getFormula()

            Next j
        Next i


        Exit Sub
mem_err:
        CreazioneScheda.WriteErrorLog(Err.Number, Err.Description, Erl, "OOCalc_From_Worksheet_To_Matrix")


    End Sub

    ''' <summary>
    ''' Saves the workbook under NomeDellaScheda in the formats chosen by the output flags.
    ''' Backslashes become slashes, and every ".xls" in the name becomes ".ods". That name is stored
    ''' in globalUltimaSchedaSalvata whichever format is written. With neither flag set the workbook
    ''' is stored as it is; the HTML and PDF flags each add their own output and can both be set.
    ''' </summary>
    Public Sub reportOO_Save(ByRef desktop As Object, ByRef MasterObjServiceManager As Object, ByRef curWorkbook As Object, ByVal NomeDellaScheda As String)

        On Error GoTo mem_err

        Dim StarDictLoadParams(0) As Object
        Dim StarDictSaveParams(1) As Object
        Dim oPParam(0) As Object
        Dim OBJPrintPMF(4) As Object

        NomeDellaScheda = Replace(NomeDellaScheda, "\", "/")

        NomeDellaScheda = Replace(NomeDellaScheda, ".xls", ".ods")
        ExcelReport.globalUltimaSchedaSalvata = NomeDellaScheda

        If (CreazioneScheda.OutputReportHTML = False) And (CreazioneScheda.OutputReportPDF = False) Then

            ' Asynchron set to False makes storeAsURL return only after the file has been written.
            StarDictSaveParams(0) = MasterObjServiceManager.Bridge_GetStruct("com.sun.star.beans.PropertyValue")
            StarDictSaveParams(0).Name = "Asynchron"
            StarDictSaveParams(0).Value = False

            curWorkbook.storeAsURL("file:///" & NomeDellaScheda, StarDictSaveParams)

        End If

        If CreazioneScheda.OutputReportHTML Then
            Dim letter_parts() As String
            Dim NomeDellaScheda_html As String
            letter_parts = Split(NomeDellaScheda, "/")
            NomeDellaScheda_html = letter_parts(UBound(letter_parts))
            letter_parts(UBound(letter_parts)) = NomeDellaScheda_html
            NomeDellaScheda_html = Join(letter_parts, "/")

            Dim DestinationFile As String

            DestinationFile = NomeDellaScheda_html
            ' The HTML copy is written to the given path through the HTML filter named in the
            ' code. The name is not changed here, so the caller supplies the .html ending.
            StarDictSaveParams(0) = MasterObjServiceManager.Bridge_GetStruct("com.sun.star.beans.PropertyValue")
            StarDictSaveParams(1) = MasterObjServiceManager.Bridge_GetStruct("com.sun.star.beans.PropertyValue")

            StarDictSaveParams(0).Name = "FilterName"
            StarDictSaveParams(0).Value = "HTML (StarCalc)"
            StarDictSaveParams(1).Name = "Asynchron"
            StarDictSaveParams(1).Value = False

            curWorkbook.storeAsURL("file:///" & DestinationFile, StarDictSaveParams)

        End If

        If CreazioneScheda.OutputReportPDF Then

            ' PDF output works by printing, and happens only when the printer named in the code
            ' exists; otherwise nothing is produced for PDF. A copy is saved under the
            ' application's tmp folder with .pdf swapped for .ods, reloaded hidden, given that
            ' printer, printed with one collated copy and Wait set, and then closed.
            If ExcelReport.PrinterExists("PDFCreator") Then

                Dim ToPrint As Object
                ToPrint = NomeDellaScheda
                ToPrint = Replace(ToPrint, "\", "/")

                Dim letter_parts() As String = Split(ToPrint, "/")

                Dim DestinationFile2 As String = My.Application.Info.DirectoryPath & "\tmp\" & letter_parts(UBound(letter_parts))

                DestinationFile2 = Replace(DestinationFile2, "\", "/")
                DestinationFile2 = Replace(DestinationFile2, ".pdf", ".ods")

                ' An empty property array stores this copy with default settings.
                curWorkbook.storeAsURL("file:///" & DestinationFile2, New Object() {})

                Dim document
                Dim docController
                Dim docFrame
                Dim mDFrame
                Dim window

                StarDictLoadParams(0) = MasterObjServiceManager.Bridge_GetStruct("com.sun.star.beans.PropertyValue")
                StarDictLoadParams(0).Name = "Hidden"
                StarDictLoadParams(0).Value = True

                document = desktop.Loadcomponentfromurl("file:///" & DestinationFile2, "_blank", 0, StarDictLoadParams)

                docController = document.getCurrentController()
                docFrame = docController.getFrame()
                'specify the print options
                mDFrame = desktop.ActiveFrame()
                window = mDFrame.GetContainerWindow()
                window.setvisible(False)

                oPParam(0) = MasterObjServiceManager.Bridge_GetStruct("com.sun.star.beans.PropertyValue")
                oPParam(0).Name = "Name"
                oPParam(0).Value = "PDFCreator"
                document.Printer = CopyArray(oPParam)

                OBJPrintPMF(0) = MasterObjServiceManager.Bridge_GetStruct("com.sun.star.beans.PropertyValue")
                OBJPrintPMF(1) = MasterObjServiceManager.Bridge_GetStruct("com.sun.star.beans.PropertyValue")
                OBJPrintPMF(2) = MasterObjServiceManager.Bridge_GetStruct("com.sun.star.beans.PropertyValue")
                OBJPrintPMF(3) = MasterObjServiceManager.Bridge_GetStruct("com.sun.star.beans.PropertyValue")
                OBJPrintPMF(0).Name = "Copies"
                OBJPrintPMF(0).Value = 1
                OBJPrintPMF(1).Name = "Collate"
                OBJPrintPMF(1).Value = True
                OBJPrintPMF(2).Name = "Wait"
                OBJPrintPMF(2).Value = True
                OBJPrintPMF(3).Name = "Asynchron"
                OBJPrintPMF(3).Value = False

                ' dispatcher is the module field created by OOCalc_CaricaFileEdAggiorna_V1. If
                ' this runs before that field is set, the late-bound call fails and the error
                ' handler ends the save.
                dispatcher.executeDispatch(docFrame, ".uno:Print", "", 0, OBJPrintPMF)
                document.close(True)

            End If

        End If

        Exit Sub
mem_err:
        CreazioneScheda.WriteErrorLog(Err.Number, Err.Description, Erl, "reportOO_Save")


    End Sub

    ''' <summary>
    ''' Caches one sheet's cell formulas in a flat row-major array, where row r and column c sit at
    ''' r × columnsCounter + c. The counters run from cell (0,0) to the used area's last row and
    ''' column, so empty leading rows and columns are included. Zero counters mean the sheet has no
    ''' cache.
    ''' </summary>
    Structure Worksheet_Matrix_struct
        Dim arrayContents() As Object
        Dim rowsCounter As Short
        Dim columnsCounter As Integer
    End Structure

    ''' <summary>
    ''' Holds one matrix per sheet, indexed like the workbook's sheets. arrayMatrixsCounter is the
    ''' last index, one less than the sheet count.
    ''' </summary>
    Structure Workbook_Matrixs_struct
        Dim arrayMatrixs() As Worksheet_Matrix_struct
        Dim arrayMatrixsCounter As Short
    End Structure

    ''' <summary>
    ''' Fills the prototype workbook from an already-open data file and saves one report for each
    ''' template's worth of pages. The file starts with the picture path, followed by pairs of
    ''' lines: a placeholder code, then its value. Codes without "/" are replaced wherever they
    ''' appear and remembered for later copies. Codes with "/" carry a page number; when that
    ''' exceeds the template's page count, the copy is saved, the prototype is reloaded, and the
    ''' same line starts the next copy.
    ''' </summary>
    Public Function OOCalc_CaricaFileEdAggiorna_V1(ByRef MasterObjServiceManager As Object, ByRef desktop As Object, ByRef oframe As Object, ByRef owindow As Object, ByRef curWorkbook As Object, ByVal IndiceDelFileDaCaricare As Short, ByVal NomeDelPrototipo As String, ByVal NomeDellaPrimaScheda As String, ByVal converHTML As Boolean)

        Dim ControlString As String = ""
        Dim NomeDellaPrimaScheda_Temp As String
        Dim IndiceDelSuffisso As Short
        Dim ValoreDelSuffisso As Short
        Dim ValoreDelSuffissoPrecedente As Short
        Dim CampiDelRecord() As String
        Dim ValoriCampiDeltaLoop() As String
        Dim PrefissoDelSuffisso As String
        Dim TextToFind() As String
        Dim TextToReplacement() As String

        Dim TextToReplaceFoundAndReplaced() As String
        Dim Prefisso As String
        Dim BitmapName As String

        Dim NameToCheck, CounterSchedaInCorso As Int16

        Dim TextToFind_Counter As Short
        Dim TextToFind_RealCounter As Short
        Dim NameActual_Counter As Short
        Dim NameDest_Counter As Short
        Dim TotaleLoopUtilizzabili As Short
        Dim Offsets As Short
        Dim IndiceReplace As Short

        Dim leftParentTextLenIndexString As String

        Dim TestAttributi As Boolean

        Dim SuffissoCercato As String
        Dim NextPageText As String
        Dim ExitBecauseNoMoreText As Boolean
        Dim TextReplaced As Boolean

        Dim rangeAddress As Object

        Dim scursor_caricafile As Object

        Dim firstRigaCorrente, firstColonnaCorrente As Integer
        Dim ultimaRigaFoglioCorrente, ultimaColonnaCorrente As Integer

        Dim Nr_of_SheetName As Short

        Dim all_righetrovate As Boolean

        Dim FirstColumnWithTextIsFound As Boolean

        Dim Workbook_Matrixs As Workbook_Matrixs_struct

        Dim foglio

        Dim Resultpoint As Short
        Dim DestinationFile As String

        Dim riga1124Value As Integer
        Dim TextColor As Integer

        ' Each array has 1001 slots; index 0 is never used, and all counters start at 1.
        CampiDelRecord = New String(1000) {}
        ValoriCampiDeltaLoop = New String(1000) {}
        TextToReplaceFoundAndReplaced = New String(1000) {}
        TextToFind = New String(1000) {}
        TextToReplacement = New String(1000) {}
        Dim loadArgs(0) As Object

        On Error GoTo mem_err
        ' The controller must be set before the picture and matrix steps, because
        ' OOCalc_AddBitmapSUM and the replace methods switch sheets through objDocController. The
        ' dispatch helper is kept in a module field for reportOO_Save's printing.
        objDocController = curWorkbook.getCurrentController()
        objDocFrame = objDocController.getFrame()

        dispatcher = MasterObjServiceManager.createInstance("com.sun.star.frame.DispatchHelper")
        NomeDellaPrimaScheda_Temp = NomeDellaPrimaScheda

        ValoreDelSuffisso = 0
        TotaleLoopUtilizzabili = 0

        'Delete all data from arrays
        For TextToFind_Counter = 1 To 1000
            CampiDelRecord(TextToFind_Counter) = ""
            ValoriCampiDeltaLoop(TextToFind_Counter) = ""
            ' TextToReplaceFoundAndReplaced is a String array, so False is stored as the text
            ' "False", which converts back to False where it is tested.
            TextToReplaceFoundAndReplaced(TextToFind_Counter) = False
            TextToFind(TextToFind_Counter) = ""
            TextToReplacement(TextToFind_Counter) = ""

        Next TextToFind_Counter

        NameToCheck = 1
        NameActual_Counter = 1
        ExitBecauseNoMoreText = True
        TestAttributi = False

        ' The first line of the data file is the picture's path. It is kept globally and reused
        ' for every later copy.
        BitmapName = LineInput(IndiceDelFileDaCaricare)
        ExcelReport.globalBitmapName = BitmapName
        OOCalc_AddBitmapSUM(MasterObjServiceManager, curWorkbook, BitmapName)

        ' One matrix is built per sheet, sized from the used area's end row and end column plus
        ' one, because the cache starts at cell (0,0). Example: a used area ending at row 49 and
        ' column 9 gives 50 × 10 cells. LEGEND FIELDS gets no matrix and keeps zero counters.
        Workbook_Matrixs.arrayMatrixsCounter = CShort(curWorkbook.getSheets.Count - 1)
        ReDim Workbook_Matrixs.arrayMatrixs(Workbook_Matrixs.arrayMatrixsCounter)

        For Nr_of_SheetName = 0 To Workbook_Matrixs.arrayMatrixsCounter

            foglio = curWorkbook.getSheets.getByIndex(Nr_of_SheetName)

            If Trim(UCase(foglio.Name)) <> "LEGEND FIELDS" Then

                objDocController.setActiveSheet(foglio)
                scursor_caricafile = foglio.createCursor()

                scursor_caricafile.gotoStartOfUsedArea(False)
                scursor_caricafile.gotoEndOfUsedArea(True)

                rangeAddress = scursor_caricafile.getRangeAddress()

                firstRigaCorrente = rangeAddress.startrow
                firstColonnaCorrente = rangeAddress.startColumn
                ultimaRigaFoglioCorrente = rangeAddress.endrow
                ultimaColonnaCorrente = rangeAddress.EndColumn

                Workbook_Matrixs.arrayMatrixs(Nr_of_SheetName).rowsCounter = ultimaRigaFoglioCorrente + 1
                Workbook_Matrixs.arrayMatrixs(Nr_of_SheetName).columnsCounter = ultimaColonnaCorrente + 1
                ' ReDim to rows × columns gives indices 0 to rows × columns, which is one slot
                ' more than there are cells.
                ReDim Workbook_Matrixs.arrayMatrixs(Nr_of_SheetName).arrayContents(Workbook_Matrixs.arrayMatrixs(Nr_of_SheetName).rowsCounter * Workbook_Matrixs.arrayMatrixs(Nr_of_SheetName).columnsCounter)

                OOCalc_From_Worksheet_To_Matrix(foglio, Workbook_Matrixs.arrayMatrixs(Nr_of_SheetName))

            End If

        Next Nr_of_SheetName

        ' Placeholders use "@" unless some cell contains "$/1"; in that case the template uses
        ' "$", and every code read from the data is converted to it. The marker strings below are
        ' built with the chosen sign, for example "$1124$".
        Prefisso = "@"

        If OOCalc_FindText_OnAllWorksheets(curWorkbook, "$/1", Workbook_Matrixs) Then
            Prefisso = "$"
        End If

        Dim SuffissoDaCercare As String
        Dim riga1102String As String
        Dim riga1124String As String
        Dim riga1162String As String
        Dim riga1163String As String
        Dim riga1211String As String
        Dim riga1212String As String
        Dim riga1200String As String

        Dim riga1301String As String
        Dim riga1304String As String
        Dim riga1308String As String

        riga1124String = Prefisso & "1124" & Prefisso
        riga1102String = Prefisso & "1102" & Prefisso
        riga1162String = Prefisso & "1162" & Prefisso
        riga1163String = Prefisso & "1163" & Prefisso

        riga1211String = Prefisso & "1211" & Prefisso
        riga1212String = Prefisso & "1212" & Prefisso

        riga1200String = Prefisso & "1200" & Prefisso

        riga1301String = Prefisso & "1301" & Prefisso
        riga1304String = Prefisso & "1304" & Prefisso
        riga1308String = Prefisso & "1308" & Prefisso

        'Check for more than one page
        While ExitBecauseNoMoreText

            ' This loop counts the template's pages: starting at 2, "/n" followed by the sign is
            ' searched until one is missing. Example: a template with /1@, /2@ and /3@ finds 2 and
            ' 3, misses 4, and leaves NameActual_Counter at 3. The count is taken before any
            ' replacement, so it describes the fresh template.
            NameToCheck = NameToCheck + 1

            ' Str puts a space before a positive number, which Trim removes: Str(3) gives " 3".
            SuffissoCercato = "/" & Trim(Str(NameToCheck)) & Prefisso

            ExitBecauseNoMoreText = OOCalc_FindText_OnAllWorksheets(curWorkbook, SuffissoCercato, Workbook_Matrixs)

            If ExitBecauseNoMoreText Then
                NameActual_Counter = NameActual_Counter + 1
            End If
        End While

        CounterSchedaInCorso = 0
        Offsets = 0

        Dim NomeDellaSchedaTrovata As Boolean
        Dim riga2 As String

        all_righetrovate = False
        NomeDellaSchedaTrovata = True
        ' Each pass of this loop builds one report. NomeDellaSchedaTrovata becomes True only when
        ' a data line overflows the template's pages, which calls for another pass.
        While NomeDellaSchedaTrovata

            NomeDellaSchedaTrovata = False

            CounterSchedaInCorso = CounterSchedaInCorso + 1

            ' Both counters restart for each copy. The first page of data in this copy, page
            ' Offsets + 1, rebuilds the page-1 field list from index 1.
            TextToFind_RealCounter = 1
            NameDest_Counter = 1

            ' Reading goes on until the file ends or a line overflows; a waiting overflow line is
            ' still processed at end of file. Each read takes two lines, so the data must hold
            ' complete code and value pairs; a lone last line makes LineInput fail and the load
            ' ends in the error handler.
            While (EOF(IndiceDelFileDaCaricare) = False Or all_righetrovate) And (Not NomeDellaSchedaTrovata)

                'Looping for a CounterSchedaInCorso number of times if greather than 1 reading stessa riga

                If CounterSchedaInCorso > 1 And all_righetrovate Then
                    ' The line that overflowed the previous report is still in ControlString and
                    ' riga2, so it is used again instead of reading two new lines.
                    all_righetrovate = False
                Else
                    ControlString = LineInput(IndiceDelFileDaCaricare)
                    riga2 = LineInput(IndiceDelFileDaCaricare)

                End If

                ' TestAttributi is passed on as the ValueIsNumber argument. The codes
                ' listed here keep their value as text; any other non-empty value replaces the
                ' whole cell with Val of the value. The test runs before the "@" conversion below,
                ' so it matches the data line exactly as read. For lines with a page suffix the
                ' result is overwritten further down.
                Select Case ControlString

                    Case "@319@"

                        TestAttributi = False

                    Case "@1006@", "@1007@", "@1200@", "@1203@", "@1204@", "@1205@", "@99@", "@1100@", "@1149@", "@1150@", "@1020@", "@1021@"

                        TestAttributi = False

                    Case "@1306@", "@1307@", "@1310@", "@1313@"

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

                    Case Else 'ActualText

                        TestAttributi = True

                End Select

                ' "@" itself is not converted: replacing "@" with "@" would let InStr find the
                ' same position forever. Each pass swaps one "@", so "@500@/2@" becomes
                ' "$500$/2$".
                If Prefisso <> "@" Then

                    Do
                        IndiceReplace = InStr(ControlString, "@")
                        If IndiceReplace > 0 Then
                            Mid(ControlString, IndiceReplace, 1) = Prefisso
                        End If
                    Loop While IndiceReplace > 0

                End If

                SuffissoDaCercare = ControlString

                ' A "/" marks a paged code: the part before it is the field, and the number after
                ' it is the page.
                IndiceDelSuffisso = InStr(SuffissoDaCercare, "/")

                If IndiceDelSuffisso > 0 Then

                    PrefissoDelSuffisso = Left(SuffissoDaCercare, IndiceDelSuffisso - 1)

                    TestAttributi = True

                    ' The value on a 1124 line is converted with CInt; a non-numeric value ends
                    ' the load in the error handler. Codes 1102, 1211, 1212, 1162, 1163, 1301,
                    ' 1304 and 1308 keep their value as text, while other paged codes get numeric
                    ' replacement.
                    If PrefissoDelSuffisso = riga1124String Then
                        riga1124Value = CInt(riga2)
                    ElseIf PrefissoDelSuffisso = riga1102String Then
                        TestAttributi = False
                    ElseIf PrefissoDelSuffisso = riga1211String Then
                        TestAttributi = False
                    ElseIf PrefissoDelSuffisso = riga1212String Then
                        TestAttributi = False
                    End If

                    If PrefissoDelSuffisso = riga1162String Then
                        TestAttributi = False
                    ElseIf PrefissoDelSuffisso = riga1163String Then
                        TestAttributi = False
                    End If

                    If PrefissoDelSuffisso = riga1301String Then
                        TestAttributi = False
                    ElseIf PrefissoDelSuffisso = riga1304String Then
                        TestAttributi = False
                    ElseIf PrefissoDelSuffisso = riga1308String Then
                        TestAttributi = False
                    End If

                    ' TextColor stays 0 until a 1124 line is read; from then on that value colours
                    ' each paged line, including the 1124 line itself, until the next 1124 line.
                    TextColor = riga1124Value
                    ValoreDelSuffissoPrecedente = ValoreDelSuffisso
                    ' This gives the page number inside the current report. Example: "@500@/5@"
                    ' gives Val("5@") = 5; after one earlier three-page report Offsets is 3, so
                    ' it becomes page 2.
                    ValoreDelSuffisso = CShort(Val(Mid(SuffissoDaCercare, IndiceDelSuffisso + 1)) - Offsets)

                    ' In the second and later copies the page number is rewritten to its position
                    ' within the copy. Example: "$500$/5$" with Offsets 3 is searched as
                    ' "$500$/2$".
                    If CounterSchedaInCorso > 1 Then
                        SuffissoDaCercare = PrefissoDelSuffisso & "/" & Trim(Str(ValoreDelSuffisso)) & Prefisso
                    End If

                    ' Page-1 fields are recorded in the order they are read. CampiDelRecord and the
                    ' found flag at the same index later pair each field with its counterparts on
                    ' later pages and drive the blanking of unused pages.
                    If ValoreDelSuffisso = 1 Then
                        CampiDelRecord(TextToFind_RealCounter) = PrefissoDelSuffisso
                        ValoriCampiDeltaLoop(TextToFind_RealCounter) = riga2

                        If OOCalc_ReplaceText_OnAllWorksheets(curWorkbook, SuffissoDaCercare, riga2, TextColor, TestAttributi, False, Prefisso, Workbook_Matrixs) Then
                            TextToReplaceFoundAndReplaced(TextToFind_RealCounter) = True
                        End If

                        TextToFind_RealCounter = TextToFind_RealCounter + 1

                    Else

                        If ValoreDelSuffisso > 1 Then

                            ' A new page starts when the page number rises. A page beyond the
                            ' template's count ends this copy; otherwise NameDest_Counter
                            ' restarts, so the k-th line of the new page pairs with the k-th
                            ' page-1 field.
                            If ValoreDelSuffisso > ValoreDelSuffissoPrecedente Then
                                If ValoreDelSuffisso > NameActual_Counter Then

                                    NomeDellaSchedaTrovata = True

                                    ' This leaves ValoreDelSuffisso on the last page that
                                    ' was filled, which is where the clean-up below starts.
                                    ValoreDelSuffisso = ValoreDelSuffisso - 1
                                Else
                                    NameDest_Counter = 1
                                End If

                            End If

                            ' A later-page line is written only when the page-1 field at the same
                            ' position was found in the template. Later pages must therefore list
                            ' their fields in the same order as page 1.
                            If (NomeDellaSchedaTrovata = False) And TextToReplaceFoundAndReplaced(NameDest_Counter) Then
                                OOCalc_ReplaceText_OnAllWorksheets(curWorkbook, SuffissoDaCercare, riga2, TextColor, TestAttributi, False, Prefisso, Workbook_Matrixs)
                            End If

                            If NomeDellaSchedaTrovata = False Then
                                NameDest_Counter = NameDest_Counter + 1
                            End If

                        Else
                            ' This covers a page number of 0 or below after subtracting Offsets,
                            ' which includes no number after the slash. The line is replaced
                            ' directly, without page bookkeeping.
                            OOCalc_ReplaceText_OnAllWorksheets(curWorkbook, SuffissoDaCercare, riga2, TextColor, TestAttributi, False, Prefisso, Workbook_Matrixs)
                        End If

                    End If


                Else

                    ' TotaleLoopUtilizzabili counts from 1, and the arrays take indices up to 1000.
                    TotaleLoopUtilizzabili = TotaleLoopUtilizzabili + 1
                    TextToFind(TotaleLoopUtilizzabili) = SuffissoDaCercare

                    TextToReplacement(TotaleLoopUtilizzabili) = riga2

                    ' Non-paged lines are stored for replay and replaced now, except code 1200
                    ' with a non-empty value. That one stays in place here and is replaced only by
                    ' the replay when a later copy is loaded.
                    If SuffissoDaCercare <> riga1200String Or (riga2 = "") Then
                        OOCalc_ReplaceText_OnAllWorksheets(curWorkbook, SuffissoDaCercare, riga2, 0, TestAttributi, False, Prefisso, Workbook_Matrixs)
                    End If


                End If

            End While

            'new code to replace all content with ""

            FirstColumnWithTextIsFound = True
            NameToCheck = 1
            ' Unused pages are blanked next. Page ValoreDelSuffisso+1, +2, ... is searched
            ' for as long as it exists in the template.
            ExitBecauseNoMoreText = True

            While ExitBecauseNoMoreText

                ' Example: if page 2 was the last one filled, this searches for /3 followed by the
                ' sign, then /4, and so on until one is missing.
                NextPageText = "/" & Trim(Str(ValoreDelSuffisso + NameToCheck)) & Prefisso

                NameToCheck = NameToCheck + 1

                ExitBecauseNoMoreText = OOCalc_FindText_OnAllWorksheets(curWorkbook, NextPageText, Workbook_Matrixs)

                If ExitBecauseNoMoreText Then

                    ' For each page-1 field that was found, the field followed by the page text is
                    ' searched. The loop runs to TextToFind_RealCounter, one past the last
                    ' recorded field, where no field was found.
                    For TextToFind_Counter = 1 To TextToFind_RealCounter
                        If TextToReplaceFoundAndReplaced(TextToFind_Counter) Then

                            leftParentTextLenIndexString = CampiDelRecord(TextToFind_Counter) & NextPageText

                            ' EmptyToEnd is True here. The first page-1 field found on that page
                            ' is blanked together with the columns to its right, and so is every
                            ' lower row whose cell in that column still holds Prefisso. That
                            ' single hit ends the whole clean-up.
                            TextReplaced = OOCalc_ReplaceText_OnAllWorksheets(curWorkbook, leftParentTextLenIndexString, "", 0, TestAttributi, FirstColumnWithTextIsFound, Prefisso, Workbook_Matrixs)

                            If TextReplaced And FirstColumnWithTextIsFound Then
                                Exit While
                            End If
                        End If
                    Next TextToFind_Counter

                End If

            End While

            ' The output name is the part of NomeDellaPrimaScheda before its last ".", plus a copy
            ' number from the second copy on, plus an extension chosen HTML first, then PDF, else
            ' .ods. Example: C:\out\rep.xls gives C:\out\rep.pdf for the first copy and
            ' C:\out\rep2.pdf for the second. A name without "." makes Left fail, which ends in
            ' the error handler.
            Resultpoint = InStrRev(NomeDellaPrimaScheda, ".")

            DestinationFile = Left(NomeDellaPrimaScheda, Resultpoint - 1)

            If CreazioneScheda.OutputReportHTML Then
                If (Resultpoint > 1) And (CounterSchedaInCorso > 1) Then
                    NomeDellaPrimaScheda_Temp = DestinationFile & Trim(Str(CounterSchedaInCorso)) & ".html"
                Else
                    NomeDellaPrimaScheda_Temp = DestinationFile & ".html"
                End If

            Else

                If CreazioneScheda.OutputReportPDF Then
                    If (Resultpoint > 1) And (CounterSchedaInCorso > 1) Then
                        NomeDellaPrimaScheda_Temp = DestinationFile & Trim(Str(CounterSchedaInCorso)) & ".pdf"
                    Else
                        NomeDellaPrimaScheda_Temp = DestinationFile & ".pdf"
                    End If
                Else
                    If (Resultpoint > 1) And (CounterSchedaInCorso > 1) Then
                        NomeDellaPrimaScheda_Temp = DestinationFile & Trim(Str(CounterSchedaInCorso)) & ".ods"
                    Else
                        NomeDellaPrimaScheda_Temp = DestinationFile & ".ods"
                    End If
                End If

            End If

            ' After an overflow the order matters. This copy is saved first; then the prototype is
            ' loaded as a new document, the controller fields point at it, and its matrices,
            ' picture and non-paged values are rebuilt. Only then can the waiting line be
            ' processed.
            If NomeDellaSchedaTrovata Then

                reportOO_Save(desktop, MasterObjServiceManager, curWorkbook, NomeDellaPrimaScheda_Temp)

                loadArgs(0) = MasterObjServiceManager.Bridge_GetStruct("com.sun.star.beans.PropertyValue")
                loadArgs(0).Name = "Hidden"
                loadArgs(0).Value = False

                ' The prototype is loaded with Hidden set to False, and the window of the
                ' desktop's active frame is then hidden. Because curWorkbook is passed by
                ' reference, the caller's variable now points at this new copy.
                curWorkbook = desktop.Loadcomponentfromurl("file:///" & NomeDelPrototipo, "_blank", 0, loadArgs)

                objDocController = curWorkbook.getCurrentController()
                objDocFrame = objDocController.getFrame()

                oframe = desktop.ActiveFrame()

                owindow = oframe.GetContainerWindow()
                owindow.setvisible(False)

                Workbook_Matrixs.arrayMatrixsCounter = CShort(curWorkbook.getSheets.Count - 1)
                ReDim Workbook_Matrixs.arrayMatrixs(Workbook_Matrixs.arrayMatrixsCounter)

                For Nr_of_SheetName = 0 To Workbook_Matrixs.arrayMatrixsCounter

                    foglio = curWorkbook.getSheets.getByIndex(Nr_of_SheetName)

                    If Trim(UCase(foglio.Name)) <> "LEGEND FIELDS" Then

                        objDocController.setActiveSheet(foglio)
                        scursor_caricafile = foglio.createCursor()

                        scursor_caricafile.gotoStartOfUsedArea(False)
                        scursor_caricafile.gotoEndOfUsedArea(True)

                        rangeAddress = scursor_caricafile.getRangeAddress()

                        firstRigaCorrente = rangeAddress.startrow
                        firstColonnaCorrente = rangeAddress.startColumn
                        ultimaRigaFoglioCorrente = rangeAddress.endrow
                        ultimaColonnaCorrente = rangeAddress.EndColumn

                        Workbook_Matrixs.arrayMatrixs(Nr_of_SheetName).rowsCounter = ultimaRigaFoglioCorrente + 1
                        Workbook_Matrixs.arrayMatrixs(Nr_of_SheetName).columnsCounter = ultimaColonnaCorrente + 1
                        ReDim Workbook_Matrixs.arrayMatrixs(Nr_of_SheetName).arrayContents(Workbook_Matrixs.arrayMatrixs(Nr_of_SheetName).rowsCounter * Workbook_Matrixs.arrayMatrixs(Nr_of_SheetName).columnsCounter)

                        OOCalc_From_Worksheet_To_Matrix(foglio, Workbook_Matrixs.arrayMatrixs(Nr_of_SheetName))


                    End If

                Next Nr_of_SheetName

                OOCalc_AddBitmapSUM(MasterObjServiceManager, curWorkbook, BitmapName)

                For TextToFind_Counter = 1 To TotaleLoopUtilizzabili

                    ' TextToFind entries were stored after the "@" to Prefisso conversion, so
                    ' this list names both the "@" and "$" forms. The Select in the read loop runs
                    ' before that conversion and sees only the raw "@" lines.
                    Select Case TextToFind(TextToFind_Counter)

                        'NO REPLACING

                        Case "@319@"

                            TestAttributi = False

                        Case "$319$"

                            TestAttributi = False

                        Case "@1006@", "@1007@", "@1200@", "@1203@", "@1204@", "@1205@", "@99@", "@1100@", "@1149@", "@1150@", "@1020@", "@1021@"

                            TestAttributi = False

                        Case "$1006$", "$1007$", "$1200$", "$1203$", "$1204$", "$1205$", "$99$", "$1100$", "$1149$", "$1150$", "$1020$", "$1021$"

                            TestAttributi = False

                        Case "@1306@", "@1307@", "@1310@", "@1313@"

                            TestAttributi = False

                        Case "$1306$", "$1307$", "$1310$", "$1313$"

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

                        Case Else 'ActualText

                            TestAttributi = True

                    End Select

                    ' Each stored non-paged value is written into the new copy with colour 0,
                    ' using the text or number mode chosen by the list above.
                    OOCalc_ReplaceText_OnAllWorksheets(curWorkbook, TextToFind(TextToFind_Counter), TextToReplacement(TextToFind_Counter), 0, TestAttributi, False, Prefisso, Workbook_Matrixs)

                Next TextToFind_Counter

                TestAttributi = True

                ' Offsets grows by one template's page count per finished report, which maps
                ' data page numbers onto the new copy.
                Offsets = Offsets + NameActual_Counter
                all_righetrovate = True

            Else

                ' Without an overflow the file has ended and NomeDellaSchedaTrovata is False, so
                ' this save is the last step of the outer loop.
                reportOO_Save(desktop, MasterObjServiceManager, curWorkbook, NomeDellaPrimaScheda_Temp)

            End If

        End While 'NomeDellaSchedaTrovata


        Return curWorkbook

mem_err:

        ' On error the routine logs the failure and returns Nothing; the copy in progress is not
        ' saved.
        CreazioneScheda.WriteErrorLog(Err.Number, Err.Description, Erl, "OOCalc_CaricaFileEdAggiorna_V1")

    End Function


End Module
