' Decides whether the next report object still fits in the current output or needs a new file or
' sheet, by adding up the fixed, header, footer and dynamic rows it would use and comparing the
' total with the free rows left. It also sorts a workbook's sheets by name through the sheets
' collection's getCount, getByIndex and moveByName calls. Errors in either routine are written to
' the shared error log.
Imports Microsoft.Office.Interop
Imports Microsoft.Office.Core

Module ExcelOOReport_V3
    ''' <summary>
    ''' When True, any change of object type from strprevobjtype forces a new sheet, whatever the
    ''' row count.
    ''' </summary>
    Public blnOONewPageAfterSubTemplate As Boolean

    Public Function reportOONeedNewFile(ByRef curWorkbook As Object, ByVal lastobject As String, ByVal arobj As Object, ByVal nobj As Short, _
                                         ByVal maxrow As Short, ByVal nfreerows As Integer, ByVal strprevobjtype As String, _
                                         ByVal headerRows As String, ByVal fixedRows As String, ByVal hmDynamicRows As String, _
                                         ByVal footerRows As String) As Boolean
        On Error GoTo errHand
        Dim ret As Boolean = False
        Dim ntotrow As Short

        ' Example: fixedRows "1;2" gives 2, a new object adds headerRows "3" for 3, and maxrow 10
        ' capped by hmDynamicRows "5" makes 8, so nfreerows 7 gives True.
        ntotrow = countRows(fixedRows)
        If lastobject <> arobj(nobj) Then
            ntotrow = ntotrow + countRows(headerRows)
        End If
        If nobj < UBound(arobj) Then
            If arobj(nobj) <> arobj(nobj + 1) Then
                ntotrow = ntotrow + countRows(footerRows)
            End If
        End If
        ' hmDynamicRows must convert to a number, or control jumps to errHand.
        If maxrow > CShort(hmDynamicRows) Then maxrow = CShort(hmDynamicRows)
        ntotrow = ntotrow + maxrow
        If ntotrow > nfreerows Then ret = True

        ' Il template parcellare deve creare una nuova scheda.
        If blnOONewPageAfterSubTemplate Then
            If Trim(CStr(arobj(nobj))) <> Trim(strprevobjtype) Then
                ret = True
            End If
        End If


        Return ret
' After logging, the function ends without a Return, so it yields False.
errHand:
        Call CreazioneScheda.WriteErrorLog(CStr(Err.Number), Err.Description, CStr(Erl()), "reportOONeedNewFile")

    End Function

    Function countRows(ByVal rows As String) As Integer
        If rows = "" Then Return 0
        ' Counts the ';'-separated entries, empty ones included, so "a;b;" gives 3.
        Return UBound(Split(rows, ";")) + 1
    End Function

    Public Sub varOOSortSheets(ByRef wb As Object)
        On Error GoTo errHand
        Dim nc As Short
        Dim wsheets As Object

        wsheets = wb.Sheets
        If wsheets.getCount > 1 Then
            Dim exchg As Boolean
            ' Bubble sort: each pass moves a sheet in front of any neighbour whose name compares
            ' greater, repeating until a pass makes no move.
            Do
                exchg = False
                For nc = 0 To wsheets.getCount - 2
                    If wsheets.getByIndex(nc).Name > wsheets.getByIndex(nc + 1).Name Then
                        wsheets.moveByName(wsheets.getByIndex(nc + 1).Name, nc)
                        exchg = True
                    End If
                Next
            Loop While exchg
        End If
        Return

errHand:
        Call CreazioneScheda.WriteErrorLog(CStr(Err.Number), Err.Description, CStr(Erl()), "varOOSortSheets")
    End Sub
End Module
