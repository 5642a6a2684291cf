' Routines that finish an Excel report workbook through Office interop: they strip placeholder
' markers from a sheet, save the workbook as a plain workbook, HTML or PDF depending on global
' output flags, decide whether the next block of rows still fits, and look up worksheet names.
' Each routine traps its own errors and passes them to WriteErrorLog instead of raising them, so a
' caller gets the return value assigned before the failure, False if none was.
Option Explicit On
Imports Microsoft.Office.Interop
Imports System.Runtime.InteropServices.Marshal
Partial Module ExcelReport_V3

#Region "doc"
    Public Sub reportExcelDeleteCommands(ByRef curWorkbook As Object, _
                                         ByVal pname As String)
        On Error GoTo err_
        Dim esito As Boolean
        'rimuove gli eventuali comandi del tipo $nnnn$
        esito = varExcelReplaceTextOnWorksheetV3(curWorkbook.Worksheets(pname), "$1220$", "")
        esito = varExcelReplaceTextOnWorksheetV3(curWorkbook.Worksheets(pname), "$1221$", "")
        esito = varExcelReplaceTextOnWorksheetV3(curWorkbook.Worksheets(pname), "$1222$", "")
        esito = varExcelReplaceTextOnWorksheetV3(curWorkbook.Worksheets(pname), "$1223$", "")
        esito = varExcelReplaceTextOnWorksheetV3(curWorkbook.Worksheets(pname), "$1224$", "")
        esito = varExcelReplaceTextOnWorksheetV3(curWorkbook.Worksheets(pname), "$1225$", "")
        esito = varExcelReplaceTextOnWorksheetV3(curWorkbook.Worksheets(pname), "$1226$", "")
        esito = varExcelReplaceTextOnWorksheetV3(curWorkbook.Worksheets(pname), "$1227$", "")
        esito = varExcelReplaceTextOnWorksheetV3(curWorkbook.Worksheets(pname), "$1228$", "")
        esito = varExcelReplaceTextOnWorksheetV3(curWorkbook.Worksheets(pname), "$1229$", "")
        Exit Sub
err_:
        Call WriteErrorLog(Err.Number, Err.Description, Erl(), "reportExcelDeleteCommands")
    End Sub

    Public Sub reportExcelSave(ByRef curWorkbook As Object, ByVal NomeDellaScheda As String, _
                               ByVal NomeDellaPrimaScheda As String, _
                               ByVal currentfilenumber As Short)

        On Error GoTo err_

        Dim pdffile As String, htmlfile As String

        Dim fldrs() As String

        ' A plain SaveAs under NomeDellaScheda happens only when neither HTML nor PDF output is
        ' requested.
        If Not OutputReportHTML And Not OutputReportPDF Then
            curWorkbook.SaveAs(NomeDellaScheda)
        End If

        If OutputReportHTML Then
            ' Backslashes become slashes so Split can isolate the file name; only that last
            ' segment is renamed, then the path is joined back with slashes. For example
            ' "C:\out\rep.HTML" with currentfilenumber 3 becomes "C:/out/rep2.HTML".
            htmlfile = Replace(NomeDellaPrimaScheda, "\", "/")
            fldrs = Split(htmlfile, "/")
            htmlfile = fldrs(UBound(fldrs))
            If currentfilenumber - 1 > 0 Then
                ' The first file keeps its name; only an uppercase ".HTML" gets the number
                ' inserted.
                htmlfile = Replace(htmlfile, ".HTML", CStr(currentfilenumber - 1) & ".HTML")
            End If
            fldrs(UBound(fldrs)) = htmlfile
            htmlfile = Join(fldrs, "/")
            curWorkbook.SaveAs(htmlfile, xlHTML)
        End If

        If OutputReportPDF Then
            If varPrinterExists("PDFCreator") Then
                ' NomeDellaScheda is ByVal, so this rename does not reach the caller.
                NomeDellaScheda = Replace(NomeDellaScheda, ".xls", ".pdf")
                pdffile = NomeDellaScheda
                pdffile = Replace(pdffile, "\", "/")
                fldrs = Split(pdffile, "/")
                ' The PDF file keeps only the source file name and is placed in a tmp folder under
                ' the application directory, e.g. "D:\r\a.xls" becomes "<appdir>\tmp\a.pdf".
                pdffile = My.Application.Info.DirectoryPath & "\tmp\" & fldrs(UBound(fldrs))
                curWorkbook.SaveAs(pdffile)
                curWorkbook.PrintOut(Preview:=False, ActivePrinter:="PDFCreator")
            End If
        End If

        Exit Sub
err_:

        Call WriteErrorLog(Err.Number, Err.Description, Erl(), "reportExcelSave")

    End Sub

    Public Function reportExcelNeedNewFile(ByRef curWorkbook As Object, _
                                           ByVal lastobject As String, _
                                           ByVal arobj As Object, ByVal nobj As Short, _
                                           ByVal maxrow As Short, ByVal nfreerows As Integer, _
                                           ByVal strprevobjtype As String, ByVal headerRows As String, _
                                           ByVal fixedRows As String, ByVal hmDynamicRows As String, _
                                           ByVal footerRows As String) As Boolean
        On Error GoTo err_

        Dim vLen As Short
        reportExcelNeedNewFile = False
        ' Needed rows are the fixed rows, plus header rows when the object changes from the last
        ' one, plus footer rows when the next object differs. The count for the current object's
        ' data rows is capped at hmDynamicRows.
        vLen = countRows(fixedRows)
        If lastobject <> arobj(nobj) Then vLen = vLen + countRows(headerRows)

        If nobj < UBound(arobj) Then
            If arobj(nobj) <> arobj(nobj + 1) Then vLen = vLen + countRows(footerRows)
        End If


        ' A non-numeric hmDynamicRows makes CShort fail and jumps to err_. Example: fixed 2,
        ' header 3, footer 1, maxrow 10, hmDynamicRows "8" gives 14, so 12 free rows returns True.
        If maxrow > CShort(hmDynamicRows) Then maxrow = CShort(hmDynamicRows)
        'alterato per calcolo esatto dello spazio occupato
        vLen = vLen + maxrow
        If vLen > nfreerows Then reportExcelNeedNewFile = True

        'aggiunta la possibilità di aprire un nuovo foglio se cambia l'oggetto di riferimento rispetto all'iterazione precedente
        If blnXLSNewPageAfterSubTemplate Then
            If Trim(arobj(nobj)) <> Trim(strprevobjtype) Then reportExcelNeedNewFile = True
        End If

        Exit Function
err_:
        Call WriteErrorLog(Err.Number, Err.Description, Erl(), "reportExcelNeedNewFile")
    End Function

    Public Function varExcelWorksheetExists(ByRef curWorkbook As Object, _
                                            ByVal wname As String) As Boolean
        On Error GoTo errore
        Dim mysheet As Object

        varExcelWorksheetExists = False
        For Each mysheet In curWorkbook.Worksheets
            ' Only the sheet's name is trimmed, so a wname with surrounding spaces never matches.
            If Trim(mysheet.Name) = wname Then
                varExcelWorksheetExists = True
                Exit For
            End If
        Next
        Exit Function
errore:
        Call WriteErrorLog(Err.Number, Err.Description, CStr(Erl), "varExcelWorksheetExists")
    End Function
#End Region
End Module
