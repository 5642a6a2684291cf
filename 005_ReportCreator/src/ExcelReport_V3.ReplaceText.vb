' Excel interop helpers that fill report templates. They read a fixed-row count from a tagged row,
' replace placeholder text in a worksheet's used range, turn column numbers into letters and test
' a row for cell borders. The replace function can write the replacement as a number, recolour it,
' and blank the area below and to the right of each match. The V3 wrapper forwards to it with
' optional arguments in a different order. Each helper sends its errors to
' CreazioneScheda.WriteErrorLog.
Option Explicit On
Imports Microsoft.Office.Interop
Module ExcelReport_V3

    ''' <summary>
    ''' Scans column A from row 1 until the first blank cell. When more than one row matches Tag and
    ''' has a slash, the last one wins, because the scan keeps going after a match.
    ''' </summary>
    Public Function varExcelGetHowManyFixedRows(ByRef wb As Object, ByRef wks As Object, ByVal Tag As String) As String
        On Error GoTo ErrorHandler

        Dim tagCol As Integer
        Dim lCol As Integer
        Dim nFixedRows As Integer
        Dim FoundRow As Integer
        Dim nRow As Integer
        Dim r As String
        Dim tx As String
        Dim myPos As Integer

        nFixedRows = 0
        FoundRow = 0
        nRow = 1

        r = wks.Cells(nRow, 1).Value
        Do While Trim$(r) <> ""
            ' Find searches the row after column A, so it returns the first non-empty cell to the
            ' right of A. If there is none, Find wraps back to A itself.
            tagCol = wks.Rows(nRow).Find(What:="*", After:=wks.Cells(nRow, 1), SearchDirection:=Excel.XlSearchDirection.xlNext, SearchOrder:=Excel.XlSearchOrder.xlByColumns).Column
            tx = wks.Cells(nRow, tagCol).Value
            If Trim$(r) = Tag Then
                'Tag check
                If InStr(tx, "/") > 0 Then
                    FoundRow = nRow
                End If
            End If
            nRow = nRow + 1
            r = wks.Cells(nRow, 1).Value
        Loop
        'Check for /
        If FoundRow > 0 Then
            lCol = wks.Rows(FoundRow).Find(What:="*", After:=wks.Cells(FoundRow, 1), SearchDirection:=Excel.XlSearchDirection.xlNext, SearchOrder:=Excel.XlSearchOrder.xlByColumns).Column
            tx = wks.Cells(FoundRow, lCol).Value
            myPos = InStr(tx, "/")
            ' Keeps the text after the first slash; Mid clamps the oversized length. For example,
            ' "Rows/$5" gives "$5", then "5" once the dollar sign is removed, so the result is 5.
            tx = Mid(tx, myPos + 1, Len(tx) - myPos + 1)
            tx = Replace(tx, "$", "")
            ' Non-numeric text after the slash leaves the count at 0.
            If IsNumeric(tx) Then
                nFixedRows = CInt(tx)
            End If
        Else
            nFixedRows = 0
        End If

        Return nFixedRows

ErrorHandler:
        CreazioneScheda.WriteErrorLog(Err.Number, Err.Description, Erl(), "varExcelGetHowManyFixedRows")

    End Function

    '''<summary>
    ''' this function replace text (what to what)
    ''' </summary>
    ''' <param name="CurrentWorksheet">worksheet</param>
    ''' <param name="TextToFind">text(String) to find</param>
    ''' <param name="TextToReplacement">text to replace</param>
    ''' <param name="TextColor">Color to assign to the replaced text</param>
    ''' <param name="ValueIsNumber">TextToReplacement is a number</param>
    ''' <param name="EmptyToEnd">delete every characters in the page after TextToFind</param>
    ''' <param name="CarattereDiRicerca">what string check to understand if is the end of data</param>
    ''' <returns>Boolean</returns>
    Public Function varExcelReplaceTextOnWorksheet(CurrentWorksheet As Excel.Worksheet, TextToFind As String, _
            ByVal TextToReplacement As String, ByVal TextColor As Integer, ByVal ValueIsNumber As Boolean, ByVal EmptyToEnd As Boolean, _
            ByVal CarattereDiRicerca As String) As Boolean
        On Error GoTo ErrorHandler

        Dim rngFindCell As Excel.Range
        Dim ws As Excel.Range
        Dim s As String
        Dim bReplaced As Boolean
        Dim dotrim As Boolean
        Dim nr As Short
        Dim nc As Short

        bReplaced = False
        ws = CurrentWorksheet.UsedRange
        ' Every pass searches the used range from the start again, so the loop ends only once no
        ' cell still shows TextToFind. Each pass must therefore change the cell it found.
        rngFindCell = ws.Find(What:=TextToFind, LookIn:=Excel.XlFindLookIn.xlValues)

        Do While Not (rngFindCell Is Nothing)
            If ValueIsNumber = True And TextToReplacement <> "" Then
                'REPLACE number
                CurrentWorksheet.Cells(rngFindCell.Row, rngFindCell.Column) = Val(TextToReplacement)
                bReplaced = True
            Else
                'REPLACE string
                bReplaced = rngFindCell.Replace(what:=TextToFind, _
                    replacement:=TextToReplacement)
            End If

            If bReplaced = True And TextColor <> 0 Then
                rngFindCell.Characters.Font.Color = TextColor
            End If

            If bReplaced = True And EmptyToEnd = True Then 'Vuole il taglio sotto.
                dotrim = True
                ' Works through rows from the match down to the last used row. The match's own row
                ' is always cleared. A later row is cleared only when its cell in the match's
                ' column contains CarattereDiRicerca. Clearing starts at the match's column and
                ' runs to the last used column.
                For nr = rngFindCell.Row To CurrentWorksheet.UsedRange.Row + CurrentWorksheet.UsedRange.Rows.Count - 1
                    If nr <> rngFindCell.Row Then
                        s = CurrentWorksheet.Cells(nr, rngFindCell.Column).Value
                        If InStr(s, CarattereDiRicerca) > 0 Then
                            dotrim = True
                        Else
                            dotrim = False
                        End If
                    Else
                        dotrim = True
                    End If
                    If dotrim = True Then
                        'EMTPY TO THE END
                        For nc = rngFindCell.Column To CurrentWorksheet.UsedRange.Column + CurrentWorksheet.UsedRange.Columns.Count - 1
                            CurrentWorksheet.Cells(nr, nc) = ""
                        Next
                    End If
                Next
            End If

            rngFindCell = ws.Find(What:=TextToFind, LookIn:=Excel.XlFindLookIn.xlValues) 'Next cell
        Loop
        'end MAIN LOOP
        ws = Nothing

        ' Reports only the result of the last match handled, and False if nothing matched.
        Return bReplaced

ErrorHandler:
        CreazioneScheda.WriteErrorLog(Err.Number, Err.Description, Erl(), "varExcelReplaceTextOnWorksheet")
        ' After an error the function returns whatever value it had been given so far, which is
        ' False by default.
        Return varExcelReplaceTextOnWorksheet
    End Function
    Public Function varExcelReplaceTextOnWorksheetV3(ByRef CurrentWorksheet As Excel.Worksheet, ByVal TextToFind As String, _
             ByVal TextToReplacement As String, Optional ByVal isnum As Boolean = False, Optional ByVal TextColor As Integer = 0, Optional ByVal EmptyToEnd As Boolean = False, _
            Optional ByVal CarattereDiRicerca As String = "") As Boolean
        On Error GoTo ErrorHandler

        ' Maps the optional isnum to ValueIsNumber. It also moves TextColor ahead of it to fit the
        ' core function's order.
        Return varExcelReplaceTextOnWorksheet(CurrentWorksheet, TextToFind, TextToReplacement, TextColor, isnum, EmptyToEnd, CarattereDiRicerca)

ErrorHandler:
        CreazioneScheda.WriteErrorLog(Err.Number, Err.Description, Erl(), "varExcelReplaceTextOnWorksheetV3")

    End Function

    Public Function varColNumConvert(ByVal myCol As Short) As String
        On Error GoTo ErrorHandler

        Dim sCol As String
        Dim x As Short
        Dim y As Short

        sCol = ""
        ' Splits a 1-based column into a leading letter and a trailing letter. For 28, x=1 and
        ' y=2, giving "AB". For 26, x=0 and y=26, giving "Z". For 52, x=1 and y=26, giving "AZ".
        x = (myCol - 1) \ 26
        y = myCol - x * 26
        If x > 0 Then
            sCol = Chr(x + 64)
        End If
        If y > 0 Then
            Return sCol & Chr(y + 64)
        Else
            Return sCol
        End If

ErrorHandler:
        CreazioneScheda.WriteErrorLog(Err.Number, Err.Description, Erl(), "varColNumConvert")
        Return sCol
    End Function

    Public Function varExcelIsRowFormatted(ByRef ws As Object, ByVal nrow As Integer, ByVal onlybottom As Boolean) As Boolean
        On Error GoTo ErrorHandler

        Dim bFormatted As Boolean
        Dim c As Integer
        Dim col As String
        Dim MaxCol As Integer

        ' Searching backwards by columns from the start finds the last column holding any value.
        MaxCol = ws.Cells.Find(What:="*", SearchDirection:=Excel.XlSearchDirection.xlPrevious, SearchOrder:=Excel.XlSearchOrder.xlByColumns).Column
        ' Sheets with fewer than five used columns are checked across 50 columns instead.
        If MaxCol < 5 Then
            MaxCol = 50
        End If

        bFormatted = False

        For c = 1 To MaxCol
            col = varColNumConvert(c)
            ' When onlybottom is True the top edge is skipped. Diagonal, left, bottom and right
            ' borders still mark the row as formatted.
            If onlybottom = False Then
                If ws.Range(col & CStr(nrow)).Borders(Excel.XlBordersIndex.xlEdgeTop).LineStyle <> Excel.Constants.xlNone Then
                    bFormatted = True
                End If
            End If

            If ws.Range(col & CStr(nrow)).Borders(Excel.XlBordersIndex.xlDiagonalDown).LineStyle <> Excel.Constants.xlNone Then
                bFormatted = True
            End If
            If ws.Range(col & CStr(nrow)).Borders(Excel.XlBordersIndex.xlDiagonalUp).LineStyle <> Excel.Constants.xlNone Then
                bFormatted = True
            End If
            If ws.Range(col & CStr(nrow)).Borders(Excel.XlBordersIndex.xlEdgeLeft).LineStyle <> Excel.Constants.xlNone Then
                bFormatted = True
            End If
            If ws.Range(col & CStr(nrow)).Borders(Excel.XlBordersIndex.xlEdgeBottom).LineStyle <> Excel.Constants.xlNone Then
                bFormatted = True
            End If
            If ws.Range(col & CStr(nrow)).Borders(Excel.XlBordersIndex.xlEdgeRight).LineStyle <> Excel.Constants.xlNone Then
                bFormatted = True
            End If

            ' Stops at the first cell that has any border, so the result means "at least one cell
            ' is bordered".
            If bFormatted = True Then
                Exit For
            End If

        Next

        Return bFormatted

ErrorHandler:
        CreazioneScheda.WriteErrorLog(Err.Number, Err.Description, Erl(), "varExcelIsRowFormatted")

        Return varExcelIsRowFormatted
    End Function


End Module
