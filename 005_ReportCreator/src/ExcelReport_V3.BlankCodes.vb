' Copies the used area of a source sheet into a second sheet, clears cells whose values match "$*"
' there, and copies the source layout onto a destination sheet. varExcelPasteSUBXLSUsedRange finds
' the last valued row and column, then extends the row range over bordered rows on the "SUBXLS"
' sheet. It copies that block to "SUBXLSOK" and has varExcelReplaceBlankCodesOnWorksheet clear
' matching cells there. varExcelReplaceBlankCodesOnAllWorksheets applies the same clearing to
' every sheet whose name begins with "PAGE". Each routine sends runtime errors to WriteErrorLog
' and then returns.
Option Strict Off
Option Explicit On

Imports Microsoft.VisualBasic.Compatibility
Imports Microsoft.Office.Interop
Imports Microsoft.Office.Interop.Excel


Partial Module ExcelReport_V3

    ''' <summary>
    ''' Sets the module flag isSubXLSBottomValued to True only when no bordered row follows the last
    ''' valued row. The copy to "SUBXLSOK" works through selection, so it changes which sheet is
    ''' active.
    ''' </summary>
    Sub varExcelPasteSUBXLSUsedRange(ByRef subobj As Object, ByRef wb As Object, ByRef wsorig As Object, ByRef wsdest As Object)
        On Error GoTo ErrOp

        Dim y, c, lastcolumn As Int16
        Dim rowfound, nextRow As Int16
        Dim accessCode As String
        Dim stopriga As Boolean
        Dim rigavuota As Boolean

        ' Both searches run backwards from the end of the sheet, giving the last row and the last
        ' column that hold any value. On an empty sheet Find returns Nothing, so reading .Row
        ' raises an error and control jumps to ErrOp. Rows above 32767 overflow Int16 the same
        ' way.
        y = wsorig.Cells.Find(What:="*", SearchDirection:=XlSearchDirection.xlPrevious, SearchOrder:=XlSearchOrder.xlByRows).Row
        lastcolumn = wsorig.Cells.Find(What:="*", SearchDirection:=XlSearchDirection.xlPrevious, SearchOrder:=XlSearchOrder.xlByColumns).Column

        isSubXLSBottomValued = True

        stopriga = True
        rigavuota = False
        ' Rows below the last value are scanned one at a time, and the scan stops at the first
        ' row with no border in columns 1 to lastcolumn.
        nextRow = y
        ' Example: values end at row 10 and rows 11 and 12 have borders. Rows 11 and 12 set y to
        ' 12. Row 13 has no border, so the loop ends.
        Do While stopriga
            nextRow = nextRow + 1
            stopriga = False
            For c = 1 To lastcolumn
                accessCode = varColNumConvert(c)
                If wb.Worksheets("SUBXLS").Range(accessCode & nextRow).Borders(XlBordersIndex.xlDiagonalDown).LineStyle <> Constants.xlNone Then
                    stopriga = True
                End If
                If wb.Worksheets("SUBXLS").Range(accessCode & nextRow).Borders(XlBordersIndex.xlDiagonalUp).LineStyle <> Constants.xlNone Then
                    stopriga = True
                End If
                If wb.Worksheets("SUBXLS").Range(accessCode & nextRow).Borders(XlBordersIndex.xlEdgeLeft).LineStyle <> Constants.xlNone Then
                    stopriga = True
                End If
                If wb.Worksheets("SUBXLS").Range(accessCode & nextRow).Borders(XlBordersIndex.xlEdgeTop).LineStyle <> Constants.xlNone Then
                    stopriga = True
                End If
                If wb.Worksheets("SUBXLS").Range(accessCode & nextRow).Borders(XlBordersIndex.xlEdgeBottom).LineStyle <> Constants.xlNone Then
                    stopriga = True
                End If
                If wb.Worksheets("SUBXLS").Range(accessCode & nextRow).Borders(XlBordersIndex.xlEdgeRight).LineStyle <> Constants.xlNone Then
                    stopriga = True
                End If
                ' One bordered cell is enough to keep the row, so the remaining columns are
                ' skipped.
                If stopriga = True Then Exit For
            Next
            If stopriga = True Then
                y = nextRow
                rigavuota = True
                isSubXLSBottomValued = False
            End If
        Loop
        ' In the example above, y drops from 12 to 11 here. Without bordered rows, y stays at the
        ' last valued row.
        If rigavuota = True Then y = y - 1

        wb.Worksheets("SUBXLS").Select()
        subobj.Range("A1:" & varColNumConvert(lastcolumn) & y).Select()
        subobj.Selection.Copy()
        wb.Worksheets("SUBXLSOK").Select()
        subobj.Range("A1").Select()
        wb.Worksheets("SUBXLSOK").Paste()
        ' Clearing runs on the pasted copy, so the cells on "SUBXLS" keep their values.
        Call varExcelReplaceBlankCodesOnWorksheet(wb, "SUBXLSOK")

        'Righe da riportare
        For rowfound = 1 To y
            ' Heights and widths are copied cell by cell, because pasting cells does not bring
            ' them across.
            wsdest.Rows(rowfound & ":" & rowfound).RowHeight = wsorig.Rows(rowfound & ":" & rowfound).RowHeight
        Next
        For c = 1 To lastcolumn
            accessCode = varColNumConvert(c)
            wsdest.Columns(accessCode & ":" & accessCode).ColumnWidth = wsorig.Columns(accessCode & ":" & accessCode).ColumnWidth
        Next

        'Ottimizza foglio originale (BUG Excel)
        subobj.Columns(varColNumConvert(lastcolumn + 1) & ":CZ").delete(Shift:=XlDirection.xlToLeft)

        Exit Sub
ErrOp:
        ' The error is logged and not raised again, so any later steps are skipped and the caller
        ' carries on.
        WriteErrorLog(Err.Number, Err.Description, Erl(), "varExcelPasteSUBXLSUsedRange")

    End Sub

    ''' <summary>
    ''' Returns True if at least one cell was cleared. Returns False when the sheet is missing or
    ''' has no match.
    ''' </summary>
    Function varExcelReplaceBlankCodesOnWorksheet(ByRef wb As Object, ByVal wname As String) As Boolean
        On Error GoTo ErrOp

        Dim rngres As Excel.Range
        Dim rngarea As Object
        varExcelReplaceBlankCodesOnWorksheet = False
        If varExcelWorksheetExists(wb, wname) = True Then
            rngarea = wb.Worksheets(wname).Range("A1:DD65000")
            rngres = rngarea.Find("$*", LookIn:=XlFindLookIn.xlValues)
            Do While Not rngres Is Nothing
                ' Each search starts over from the top of the range. Emptying the found cell lets
                ' the next Find move on, and the loop ends once nothing matches.
                wb.Worksheets(wname).Cells(rngres.Row, rngres.Column) = ""
                varExcelReplaceBlankCodesOnWorksheet = True
                rngres = rngarea.Find("$*", LookIn:=XlFindLookIn.xlValues)
            Loop
            rngarea = Nothing
        End If

        Exit Function
ErrOp:
        WriteErrorLog(Err.Number, Err.Description, Erl(), "varExcelReplaceBlankCodesOnWorksheet")

    End Function

    Private Sub varExcelReplaceBlankCodesOnAllWorksheets(ByVal CurrentWorkbook As Object)
        On Error GoTo ErrOp

        Dim i, firstworksheet As Int16
        Dim edit As Boolean
        Dim CurrentWorksheet As Excel.Worksheet
        Dim wscount As Int16

        wscount = CurrentWorkbook.Worksheets.Count
        firstworksheet = 0
        If wscount > 0 Then firstworksheet = 1
        For i = 1 To wscount
            CurrentWorksheet = CurrentWorkbook.Worksheets(i)
            ' Sheet names are compared in uppercase, so "page1" and "Page1" are both handled.
            If UCase(Left(CurrentWorksheet.Name, 4)) = "PAGE" Then
                CurrentWorksheet.Activate()
                If varExcelReplaceBlankCodesOnWorksheet(CurrentWorkbook, CurrentWorksheet.Name) = True Then
                    edit = True
                End If
            End If
        Next
        ' The first sheet is activated again so that the workbook does not stay on the last "PAGE"
        ' sheet processed.
        If firstworksheet > 0 Then
            CurrentWorkbook.Worksheets(firstworksheet).Activate()
        End If

        Exit Sub
ErrOp:
        WriteErrorLog(Err.Number, Err.Description, Erl(), "varExcelReplaceBlankCodesOnAllWorksheets")

    End Sub


End Module
