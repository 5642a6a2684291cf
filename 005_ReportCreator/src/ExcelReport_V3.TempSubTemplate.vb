' Copies one row (columns B to CC) from a "$name$" sheet into row arow of TEMPSUBXLS, keeping its
' row height, and for row 1 also copies column widths. Errors go to the handler and are logged,
' not raised.
Partial Module ExcelReport_V3
    Public Sub varExcelCreateTempSubTemplate(ByRef eApp As Object, ByRef wb As Object, ByRef swb As Object, ByVal arobj As Object, ByVal nobj As Short, _
                                             ByVal arars As Object, ByVal currentfilenumber As Short, ByVal pname As String, ByVal StartCodeColumn As Short, ByVal arow As Short)
        On Error GoTo l0

        wb.Sheets("$" & arobj(nobj) & "$").Select()
        ' Unqualified eApp.Range acts on the active sheet, so the preceding selections fix the
        ' source and target.
        eApp.Range("B" & arars(0) & ":CC" & arars(0)).Copy()
        Dim rowHeight As Double = eApp.Range("B" & arars(0) & ":CC" & arars(0)).RowHeight
        wb.Worksheets("TEMPSUBXLS").Select()
        Dim startcolumn As String = varColNumConvert(0 + StartCodeColumn)
        Dim endcolumn As String = varColNumConvert(25 + StartCodeColumn)
        ' The paste lands at the selected cell, so source column B arrives in column A.
        eApp.Range("A" & arow).Select()
        wb.Sheets("TEMPSUBXLS").Paste()
        eApp.Range(startcolumn & arow & ":" & endcolumn & arow).RowHeight = rowHeight
        If arow = 1 Then
            ' Widths shift one column left to match the paste, e.g. i = 1 gives
            ' varColNumConvert(1) the width of source varColNumConvert(2).
            For i As Short = 1 To 30
                Dim k As String = varColNumConvert(i + 1)
                Dim j As String = varColNumConvert(i)
                wb.Sheets("TEMPSUBXLS").Columns(j & ":" & j).ColumnWidth = wb.Sheets("$" & arobj(nobj) & "$").Columns(k & ":" & k).ColumnWidth
            Next i
        End If
        Exit Sub
l0: WriteErrorLog(Err().Number, Err().Description, Erl(), "varExcelCreateTempSubTemplate")
    End Sub

End Module
