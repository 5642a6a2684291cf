' Copies formatted rows from per-item template sheets onto numbered "Page N" sheets and builds a
' text index of the template rows. varExcelCopyPaste works through the shared Excel selection and
' clipboard. It selects a source sheet, copies row B:AA, then selects the target sheet and range
' before pasting. varExcelGetTemplateRows reads a sheet top-down and returns "#"-separated
' records. Both routines log errors through CreazioneScheda.WriteErrorLog.
Option Strict Off
Option Explicit On


Imports Microsoft.Office.Interop.Excel

Partial Module ExcelReport_V3



    Sub varExcelCopyPaste(ByRef eApp As Object, _
                               ByRef wb As Object, _
                               arobj As Object, _
                               nobj As Short, _
                               arars As Object, _
                               currentfilenumber As Short, _
                               pname As String, _
                               StartCodeColumn As Short, _
                               arow As Short)

        On Error GoTo vbErrorHandler

        Dim strColLettSx As String
        Dim strColLettDx As String

        Dim rowHeight As Double


        wb.Sheets("$" & arobj(nobj) & "$").Select()
        eApp.Range("B" & arars(0) & ":AA" & arars(0)).Copy()


        ' Pasting a cell range does not carry the source row's height, so it is saved here and
        ' reapplied after the paste.
        rowHeight = eApp.Range("B" & arars(0) & ":AA" & arars(0)).RowHeight


        pname = "Page " & currentfilenumber
        wb.Sheets(pname).Select()


        '' Intestazione
        strColLettSx = varColNumConvert(0 + StartCodeColumn)
        ' Offset 25 makes the target span 26 columns, the same width as B:AA.
        strColLettDx = varColNumConvert(25 + StartCodeColumn)


        eApp.Range(strColLettSx & arow & ":" & strColLettDx & arow).Select()

        wb.Worksheets(pname).Paste()


        eApp.Range(strColLettSx & arow & ":" & strColLettDx & arow).RowHeight = rowHeight

        '' Corpo 
        wb.Sheets("$" & arobj(nobj) & "$").Select()
        ' The source row is copied again so the format and column-width pastes below have a
        ' current clipboard source.
        eApp.Range("B" & arars(0) & ":AA" & arars(0)).Copy()

        pname = "Page " & currentfilenumber
        wb.Sheets(pname).Select()

        eApp.Range(strColLettSx & arow & ":" & strColLettDx & arow).PasteSpecial(Paste:=XlPasteType.xlPasteFormats, Operation:=Microsoft.Office.Interop.Excel.Constants.xlNone, SkipBlanks:=False, Transpose:=False)
        eApp.Range(strColLettSx & arow & ":" & strColLettDx & arow).PasteSpecial(Paste:=XlPasteType.xlPasteColumnWidths, Operation:=Microsoft.Office.Interop.Excel.Constants.xlNone, SkipBlanks:=False, Transpose:=False)

        Exit Sub

vbErrorHandler:
        CreazioneScheda.WriteErrorLog(Err.Number, Err.Description, Erl, "varExcelCopyPaste")
    End Sub


    Function varExcelGetTemplateRows(ByRef wb As Object, ByRef wks As Object) As String

        On Error GoTo vbErrorHandler

        Dim curCol As Short

        Dim sScrittura, valore, curValue As String
        Dim curRiga, iChar As Integer
        Dim risultato As String


        risultato = ""

        curRiga = 1
        curValue = wks.Cells(1, 1).Value


        Do While Trim(wks.Cells(curRiga, 1).Value) <> ""
            ' Searching after column A in xlNext order gives the first non-blank cell right of A.
            ' Because Find wraps, a row filled only in A returns A itself.
            curCol = wks.Rows(curRiga).Find(What:="*", After:=wks.Cells(curRiga, 1), SearchDirection:=XlSearchDirection.xlNext, SearchOrder:=XlSearchOrder.xlByColumns).Column

            sScrittura = ""

            curValue = wks.Cells(curRiga, curCol).Value

            iChar = InStr(curValue, "/")

            ' Takes the text after the first "/". For "x/$12", iChar is 2, Mid gives "$12", and
            ' the Replace below leaves "12". Without a "/", iChar is 0 and the whole value is
            ' kept.
            valore = Mid(curValue, iChar + 1, Len(curValue) - iChar + 1)
            valore = Replace(valore, "$", "")


            If IsNumeric(valore) Then

                sScrittura = valore

            End If


            'scrivo
            If Trim(risultato) <> "" Then
                risultato = risultato & "#"
            End If

            ' Row 3 with A3 "$Total$" and value "12" adds "3;Total;12". A non-numeric value leaves
            ' the third field empty.
            risultato = risultato & curRiga & ";" & Replace(wks.Cells(curRiga, 1).Value, "$", "") & ";" & sScrittura

            curRiga = curRiga + 1

        Loop

        Return risultato

vbErrorHandler:
        CreazioneScheda.WriteErrorLog(Err.Number, Err.Description, Erl, "varExcelGetTemplateRows")
    End Function




End Module
