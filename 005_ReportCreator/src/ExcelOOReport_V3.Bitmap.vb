' Places a picture file into an OpenOffice Calc document through the UNO bridge, and reads runs of
' tagged rows from a sheet. varOOAddBitmapSUM scans every sheet's drawpage for the tallest shape
' and puts a graphic shape at that shape's position. It then disposes the old shape and scales the
' graphic to fit the old shape's box, turning it a quarter turn when their orientations differ. It
' needs objDocController to be set for the document, and reads m_Width and m_Height right after
' calling varOOReadImageInfo. Both functions log failures through CreazioneScheda.WriteErrorLog.
Option Strict Off
Option Explicit On
Imports VB = Microsoft.VisualBasic
Imports Microsoft.Office.Interop
Imports Microsoft.VisualBasic.PowerPacks
Imports Microsoft.Office.Interop.Excel
Partial Module ExcelOOReport_V3


    ''' <summary>
    ''' Returns True only when a shape was found and replaced by the picture. It returns False when
    ''' no sheet holds any shape, or when an error reaches the handler.
    ''' </summary>
    Public Function varOOAddBitmapSUM(ByRef MasterObjServiceManager As Object, ByRef CurrentWorkbook As Object, ByVal NameFile As String) As Boolean
        On Error GoTo errHandler
        Dim oImageGraphic As Object
        Dim oImageURL As String
        Dim oImage As String
        Dim lPagIndex As Short
        Dim oSheet As Object
        Dim oShapes As Object
        Dim oShape2 As Object
        Dim fShapeWidth As Double
        Dim fShapeLength As Double
        Dim nFound As Boolean
        Dim nHeight As Short
        Dim nHShapes As Short
        Dim iIndexJ As Short
        Dim nIndexI As Short
        Dim nIndexJ As Short
        Dim varMyWidth As Integer
        Dim varMyHeight As Integer
        Dim xPages As Object
        Dim oGraphicBitmapTable As Object
        Dim PageWidth As Integer
        Dim PageHeight As Integer
        Dim ArchType As Short
        Dim Ratio As Double
        Dim CurrWidth As Double
        Dim CurrHeight As Double
        Dim oPage As Object
        Dim oPageShapes As Object
        Dim oImageProps As Object
        Dim oPos As Object
        Dim oldX As Integer
        Dim oldY As Integer
        Dim varToResize As Boolean
        Dim oSizeStruct As Object

        nIndexI = 0
        nIndexJ = 0
        ' The value -1 means no shape has been seen yet, so the first shape met becomes the
        ' starting candidate.
        nHShapes = -1
        nHeight = 0

        oSizeStruct = MasterObjServiceManager.Bridge_GetStruct("com.sun.star.awt.Size")

        xPages = CurrentWorkbook.getSheets

        For lPagIndex = 0 To xPages.Count - 1

            nIndexI = -1
            oSheet = CurrentWorkbook.getSheets.getByIndex(lPagIndex)
            ' A sheet that cannot be activated during the scan is skipped over rather than
            ' aborting the whole function.
            On Error Resume Next
            objDocController.setActiveSheet(oSheet)
            On Error GoTo errHandler
            oShapes = oSheet.getDrawpage
            For iIndexJ = 0 To oShapes.getCount - 1
                oShape2 = oShapes.getByIndex(iIndexJ)
                If nHShapes = -1 Then
                    nHeight = oShape2.Size.Height
                    nIndexJ = lPagIndex
                    nHShapes = iIndexJ
                Else
                    ' The strict comparison keeps the earliest shape, in sheet then shape order,
                    ' when heights tie.
                    If nHeight < (oShapes.getByIndex(iIndexJ)).Size.Height Then
                        nHeight = (oShapes.getByIndex(iIndexJ)).Size.Height
                        nIndexJ = lPagIndex
                        nHShapes = iIndexJ
                    End If
                End If
            Next iIndexJ
        Next lPagIndex


        ' nIndexJ starts at 0 and is only ever set to sheet indices, so this test really turns on
        ' whether any shape was found.
        If (nIndexJ > -1 And nHShapes > -1) Then

            oSheet = CurrentWorkbook.getSheets.getByIndex(nIndexJ)

            objDocController.setActiveSheet(oSheet)

            oShapes = oSheet.getDrawpage
            oShape2 = oShapes.getByIndex(nHShapes)
            ' The old shape's size and position are saved before it is disposed, and serve as the
            ' target box and anchor for the picture.
            varMyHeight = oShape2.Size.Height
            varMyWidth = oShape2.Size.Width
            oldX = oShape2.Position.x
            oldY = oShape2.Position.y

            Call varOOReadImageInfo(NameFile)

            ' A picture whose size cannot be read takes the placeholder's size.
            PageWidth = m_Width
            PageHeight = m_Height
            If PageWidth = 0 Or PageHeight = 0 Then PageWidth = varMyWidth : PageHeight = varMyHeight
            ' ArchType is fixed at 2, so Case 2 is the branch that always runs.
            ArchType = 2
            Select Case ArchType


                Case 2

                    'Trasformo gli slash
                    NameFile = Replace(NameFile, "\", "/")


                    oPage = oSheet


                    oImageURL = "file:///" & NameFile

                    'creazione della pagina corrente
                    oPageShapes = oPage.getDrawpage
                    'creazione delle immagini della provincia corrente e aggiunta della pagina


                    oGraphicBitmapTable = CurrentWorkbook.createInstance("com.sun.star.drawing.BitmapTable")
                    ' The picture is registered in the document's bitmap table under "IMG1", and
                    ' the string read back from the table is what graphicurl receives.
                    oGraphicBitmapTable.insertByName("IMG1", oImageURL)

                    oImage = oGraphicBitmapTable.getByName("IMG1")

                    oImageGraphic = CurrentWorkbook.createInstance("com.sun.star.drawing.GraphicObjectShape")

                    '_________________________________________
                    'Tentativo sul calcolo delle proporzioni dell'immagine
                    ' Creo la size provvisoria
                    oImageProps = oImageGraphic.Size

                    ' modifico la size
                    oImageProps.Width = PageWidth
                    oImageProps.Height = PageHeight
                    ' Multiplying by 30 gives a provisional size that keeps the picture's aspect
                    ' ratio. Only that ratio matters, because the size is shrunk to the box below.
                    oImageProps.Width = PageWidth * 30
                    oImageProps.Height = PageHeight * 30

                    'imposto la size
                    oImageGraphic.setSize(oImageProps)
                    'Leggo le coordinate
                    oPos = oImageGraphic.Position
                    ' Modifico le coordinate
                    oPos.x = oldX
                    oPos.y = oldY
                    'assegno le coordinate all'immagine
                    oImageGraphic.SetPosition(oPos)

                    ' The shape is added to the drawpage before its graphic is assigned.
                    oPageShapes.Add(oImageGraphic)
                    oImageGraphic.graphicurl = oImage
            End Select

            oShape2.dispose()
            ' The larger of the two scale factors is used, so dividing by it fits both sides
            ' inside the box. For example, a 600x800 picture gives 18000x24000 against a 4000x3000
            ' box. The factors are 8 and 4.5, so the ratio is 8 and the result is 2250x3000.
            CurrHeight = oImageGraphic.Size.Height / varMyHeight
            CurrWidth = oImageGraphic.Size.Width / varMyWidth
            If CurrHeight > CurrWidth Then
                Ratio = CurrHeight
            Else
                Ratio = CurrWidth
            End If


            'Leggo le coordinate
            oPos = oImageGraphic.Position
            ' Modifico le coordinate
            oPos.x = oldX
            oPos.y = oldY
            'assegno le coordinate all'immagine
            oImageGraphic.SetPosition(oPos)
            'Leggo le perporzioni originali dello shape
            fShapeLength = oImageGraphic.Size.Height
            fShapeWidth = oImageGraphic.Size.Width
            'Riporto le stesse proporzioni
            fShapeLength = fShapeLength / Ratio
            fShapeWidth = fShapeWidth / Ratio
            'Leggo la dimensione originale dello shape e modifico (quella dell'immagine provvisoria)
            oImageProps = oImageGraphic.Size
            oImageProps.Width = fShapeWidth
            oImageProps.Height = fShapeLength
            oImageGraphic.setSize(oImageProps)
            ' Aggiusto la dimensione
            If (varMyWidth > varMyHeight) Then
                ' The picture is turned when the box is landscape and the picture portrait, or the
                ' other way round.
                If PageWidth < PageHeight Then
                    varToResize = True
                End If
            Else
                If PageWidth > PageHeight Then
                    varToResize = True
                End If
            End If

            If varToResize Then
                ' This shifts the anchor so the turned shape stays centred in the old box. With a
                ' 4000x3000 box and a 2250x3000 shape, X moves by +1375 and Y moves by -500.
                oldX = oldX - ((varMyHeight - varMyWidth) / 2) + (varMyWidth - fShapeWidth) / 2
                oldY = oldY - (varMyWidth - varMyHeight) / 2 + (varMyHeight - fShapeLength) / 2
                oPos = oImageGraphic.Position
                oPos.x = oldX
                oPos.y = oldY
                oImageGraphic.SetPosition(oPos)
                ' RotateAngle is in hundredths of a degree, so -9000 is -90 degrees.
                oImageGraphic.RotateAngle = -9000
            End If

            nFound = True
        End If


        If nIndexI > 0 Then
            oSheet = CurrentWorkbook.getSheets.getByIndex(nIndexI)

            objDocController.setActiveSheet(oSheet)
        End If

        varOOAddBitmapSUM = nFound

        Exit Function
errHandler:
        ' The function's result is never assigned on this path, so it returns False.
        CreazioneScheda.WriteErrorLog(CStr(Err.Number), Err.Description, CStr(Erl), "varOOAddBitmapSUM")
        Exit Function

    End Function

    ''' <summary>
    ''' Scans column A of wks from the second row down to the first empty cell. It returns the row
    ''' indices of the first unbroken run of cells whose trimmed text equals Tag, joined by
    ''' semicolons, or an empty string when nothing matches.
    ''' </summary>
    Public Function varOOGetHeaderRows(ByRef wks As Object, ByVal Tag As String) As Object

        On Error GoTo errorHandler
        Dim nCellValue As Object
        Dim blnFound As Boolean
        Dim blnFinished As Boolean

        blnFinished = False
        blnFound = False
        Dim sReturnValue As String = ""
        Dim intRow As Short

        ' getCellByPosition is zero-based, so index 1 is the second row.
        intRow = 1
        Do While (Trim(CStr(wks.getCellByPosition(0, intRow).getstring)) <> "")
            nCellValue = wks.getCellByPosition(0, intRow)
            ' Once a matching run has ended, blnFinished blocks any later matches.
            If (Trim(nCellValue.getstring) = Tag) And blnFinished = False Then
                blnFound = True
                If (Trim(sReturnValue) <> "") Then
                    sReturnValue = sReturnValue & ";"
                End If

                ' For example, if column A reads A, X, X, B, X from index 1 and Tag is X, the
                ' result is "2;3".
                sReturnValue = sReturnValue & CStr(intRow)
            Else
                If blnFound = True Then
                    blnFinished = True
                End If
            End If
            ' intRow is a Short, so more than 32767 filled rows overflow it and send control to
            ' the handler.
            intRow = intRow + 1
        Loop

        varOOGetHeaderRows = sReturnValue
        Exit Function

errorHandler:
        ' On error the result is never assigned, so the function returns Nothing.
        CreazioneScheda.WriteErrorLog(CStr(Err.Number), Err.Description, CStr(Erl), "varOOGetHeaderRows")
    End Function


End Module
