' Copies the used area of a source sheet into a destination sheet of another spreadsheet document
' through dispatcher copy and paste. It then matches row heights and column widths and deletes the
' columns past the copied width. A second pair of routines clears each cell containing "$" on
' sheets whose name starts with PAGE, then activates the second sheet when there is one. The
' routines share module-level controller and frame fields, which both the paste routine and the
' worksheet clearing routine reassign, and they log errors instead of raising them.
Partial Module ExcelOOReport_V3
    '****************************************************************************
    'NAME:                 varOOPasteSUBOOUsedRange    
    'PURPOSE:              Incolla i dati del subordinato nello scheda
    '****************************************************************************
    Public Sub varOOPasteSUBOOUsedRange(ByRef MasterObjServiceManager, ByRef subobj, ByRef wsorig, ByRef wsdest)
        On Error GoTo FoglioErrore

        Dim objCellrangeaddress1
        Dim args(0)
        Dim colLetter As String
        Dim rc, cc As Integer
        Dim m As Short
        Dim varOOCursor
        Dim i As Integer
        Dim wsFoglioOrig, wsFoglioDest

        'Copia delle informazioni sul foglio excel
        'Seleziono solo l'area utille
        wsFoglioOrig = wsorig

        ' The source sheet is activated first because the GoToCell and Copy dispatches act on the
        ' active sheet of the frame they are sent to.
        objDocController.setActiveSheet(wsFoglioOrig)

        ' The cursor is collapsed to the start of the used area and then extended to its end, so
        ' its range address spans the used cells.
        varOOCursor = wsFoglioOrig.createCursor
        varOOCursor.gotoStartOfUsedArea(False)
        varOOCursor.gotoEndOfUsedArea(True)

        objCellrangeaddress1 = varOOCursor.getRangeAddress
        rc = objCellrangeaddress1.endrow
        cc = objCellrangeaddress1.EndColumn

        ' Range addresses are zero-based, so one is added; a used area ending at row index 9 and
        ' column index 3 gives rc 10 and cc 4.
        rc = rc + 1
        cc = cc + 1

        args(0) = MasterObjServiceManager.Bridge_GetStruct("com.sun.star.beans.PropertyValue")
        args(0).Name = "ToPoint"
        args(0).Value = "$A$1:$" & varOOColNumConvert(cc) & "$" & rc
        dispatcher.executeDispatch(objDocFrame, ".uno:GoToCell", "", 0, args)

        ' Copy fills the clipboard, which the paste below reads into the other document's frame.
        dispatcher.executeDispatch(objDocFrame, ".uno:Copy", "", 0, New Object() {})

        'Su scheda
        objsAppDocController = subobj.getCurrentController
        objsAppDocFrame = objsAppDocController.getFrame

        wsFoglioDest = wsdest

        'Seleziono l'intera area con i dati 
        objsAppDocController.setActiveSheet(wsFoglioDest)

        args(0) = MasterObjServiceManager.Bridge_GetStruct("com.sun.star.beans.PropertyValue")
        args(0).Name = "ToPoint"
        args(0).Value = "$A$1"
        ' Only the top-left cell is selected, so the paste lays the copied block out from A1.
        dispatcher.executeDispatch(objsAppDocFrame, ".uno:GoToCell", "", 0, args)

        dispatcher.executeDispatch(objsAppDocFrame, ".uno:Paste", "", 0, New Object() {})

        'Imposto i Rows per mantenere la stessa dimensione del foglio originale
        For i = 1 To rc
            wsFoglioDest.Rows(CStr(i) & ":" & CStr(i)).Height = wsFoglioOrig.Rows(CStr(i) & ":" & CStr(i)).Height
        Next

        'Imposto la dimensione delle colonne
        For m = 1 To 30
            colLetter = varColNumConvert(m)
            wsFoglioDest.Columns(colLetter & ":" & colLetter).Width = wsFoglioOrig.Columns(colLetter & ":" & colLetter).Width
        Next m

        'Dati cancellati
        wsdest.getColumns.removeByIndex(cc, 30)

        Exit Sub
FoglioErrore:
        Call WriteErrorLog(Err.Number, Err.Description, Erl(), "varOOPasteSUBOOUsedRange")

    End Sub
    Public Function varOOReplaceBlankCodesOnWorksheet(ByRef sApp, ByRef wsname) As Boolean
        On Error GoTo FoglioErrore

        Dim SearchString As Object
        Dim cLoop, wsFoglio
        Dim varReplaced As Boolean = False

        objsAppDocController = sApp.getCurrentController
        objsAppDocFrame = objsAppDocController.getFrame

        wsFoglio = wsname
        'Il workbook utilizzato
        objsAppDocController.setActiveSheet(wsFoglio)
        'SEARCH ENTRY FOR EACH SEARCH ITEM IN THE EXCEL FILE
        SearchString = wsFoglio.createSearchDescriptor
        SearchString.SearchString = "$"
        cLoop = wsFoglio.findFirst(SearchString)

        ' A cleared cell no longer contains "$", so each pass finds the next match from the top,
        ' and the loop ends when no cell holds one.
        While Not (cLoop Is Nothing)
            cLoop.setstring("")
            cLoop = wsFoglio.findFirst(SearchString)
        End While

        Return varReplaced
FoglioErrore:
        Call WriteErrorLog(Err.Number, Err.Description, Erl(), "varOOReplaceBlankCodesOnWorksheet")

    End Function
    Private Sub varOOReplaceBlankCodesOnAllWorksheets(ByRef CurrentWorkbook)
        On Error GoTo FoglioErrore

        Dim ws, pag_ws
        Dim wsloop As Short
        Dim pagspecial_ws As Short
        Dim varReplaced As Boolean

        'Cancella i codici su tutti i fogli PAGE
        ws = CurrentWorkbook.getSheets
        Dim wsLast As Short = ws.Count - 1
        pagspecial_ws = 0
        ' pagspecial_ws becomes 1 only when the workbook has at least two sheets.
        If wsLast > 0 Then
            pagspecial_ws = 1
        End If

        ' Sheets are visited from last to first, and only those whose name starts with PAGE, in
        ' any letter case, are cleared.
        For wsloop = ws.Count - 1 To 0 Step -1

            pag_ws = CurrentWorkbook.getSheets.getByIndex(wsloop)

            If UCase(Microsoft.VisualBasic.Left(pag_ws.Name, 4)) = "PAGE" Then
                objDocController.setActiveSheet(pag_ws)

                If varOOReplaceBlankCodesOnWorksheet(CurrentWorkbook, pag_ws) Then
                    varReplaced = True
                Else
                    varReplaced = False
                End If
            End If
        Next wsloop

        'Se ci sono almeno due fogli, attiviamo il secondo
        If pagspecial_ws > 0 Then
            pag_ws = CurrentWorkbook.getSheets.getByIndex(pagspecial_ws)
            objDocController.setActiveSheet(pag_ws)
        End If

        Exit Sub
FoglioErrore:
        Call WriteErrorLog(Err.Number, Err.Description, Erl(), "varOOReplaceBlankCodesOnAllWorksheets")
    End Sub


End Module
