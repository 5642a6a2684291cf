' Copies one row of a template sheet, named by wrapping arobj(nobj) in dollar signs, into a
' scratch sheet. The first routine drives Excel and the second drives an OpenOffice-style suite
' through UNO dispatch commands. Both rely on selection: select and copy the source, activate the
' target, select a cell, then paste, so the steps must stay in that order. Errors are logged and
' the routine returns without raising.
Imports ReportCreator.CreazioneScheda

Partial Module ExcelOOReport_V3

#Region "FILLING CODE"

    Public Sub varOOInsertTemplate(ByRef eApp As Object, ByRef wb As Object, ByRef sApp As Object, ByRef swb As Object, arobj As Object, nobj As Short, arars As Object, currentfilenumber As Short, pname As String, StartCodeColumn As Short, arow As Short)
        On Error GoTo Err_
        Dim yl As Integer

        Dim k As Short
        Dim y1 As String
        Dim y2 As String

        ' Copies columns B to AA of row arars(0) and reads its height before leaving the source
        ' sheet.
        wb.Sheets(("$" & arobj(nobj) & "$")).Select()
        eApp.Range("B" & arars(0) & ":AA" & arars(0)).Copy()
        yl = eApp.Range("B" & arars(0) & ":AA" & arars(0)).RowHeight
        swb.Worksheets("SUBOO").Select()
        y1 = varColNumConvert(0 + StartCodeColumn)
        y2 = varColNumConvert(25 + StartCodeColumn)
        sApp.Range("A" & arars(0)).Select()

        ' The paste lands on the cell selected above, so source column B goes to column A of the
        ' same row.
        swb.Sheets("SUBOO").Paste()
        sApp.Range(y1 & arars(0) & ":" & y2 & arars(0)).RowHeight = yl


        ' Because of that one-column shift, SUBOO column k takes the width of source column k+1,
        ' from A gets B's up to AD gets AE.
        For k = 1 To 30
            y2 = varColNumConvert(k + 1)
            y1 = varColNumConvert(k)
            swb.Sheets("SUBOO").Columns(y1 & ":" & y1).ColumnWidth = wb.Sheets(("$" & arobj(nobj) & "$")).Columns((y2 & ":" & y2)).ColumnWidth
        Next

        Exit Sub
Err_:
        WriteErrorLog(Err.Number, Err.Description, Erl(), "varOOInsertTemplate")
    End Sub

    Public Sub varOOCreateTempSubTemplate(ByRef MasterObjServiceManager As Object, ByRef wb As Object, ByRef swb As Object, arobj As Object, nobj As Short, arars As Object, currentfilenumber As Short, pname As String, StartCodeColumn As Short, arow As Short)
        On Error GoTo Err_

        Dim sheet As Object
        Dim y1 As String
        Dim y2 As String
        Dim mrArgs(0) As Object


        sheet = wb.getSheets.getByName("$" & arobj(nobj) & "$")
        objDocController.setActiveSheet(sheet)
        mrArgs(0) = MasterObjServiceManager.Bridge_GetStruct("com.sun.star.beans.PropertyValue")
        mrArgs(0).Name = "ToPoint"
        ' The copied row is one below arars(0): arars(0) = 4 gives $B$5:$AA$5. GoToCell selects it
        ' so .uno:Copy acts on it.
        mrArgs(0).Value = "$B$" & (CShort(arars(0)) + 1) & ":$AA$" & (CShort(arars(0)) + 1)
        dispatcher.executeDispatch(objDocFrame, ".uno:GoToCell", "", 0, mrArgs)
        dispatcher.executeDispatch(objDocFrame, ".uno:Copy", "", 0, New Object() {})
        sheet = wb.getSheets.getByName("TEMPSUBOO")
        objDocController.setActiveSheet(sheet)

        y1 = varColNumConvert(0 + StartCodeColumn)
        y2 = varColNumConvert(25 + StartCodeColumn)
        mrArgs(0) = MasterObjServiceManager.Bridge_GetStruct("com.sun.star.beans.PropertyValue")
        mrArgs(0).Name = "ToPoint"
        mrArgs(0).Value = "$A$" & CStr(arow)
        ' The paste goes to column A of row arow on TEMPSUBOO.
        dispatcher.executeDispatch(objDocFrame, ".uno:GoToCell", "", 0, mrArgs)
        dispatcher.executeDispatch(objDocFrame, ".uno:Paste", "", 0, New Object() {})


        Exit Sub
Err_:
        WriteErrorLog(Err.Number, Err.Description, Erl(), "varOOCreateTempSubTemplate")
    End Sub

#End Region


End Module
