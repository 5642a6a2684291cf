' Helpers for a UNO spreadsheet document in which sheets named with a leading "$" serve as
' templates and sheets named "Page N" hold the output. The first-sheet lookup skips "$" sheets,
' clearing keeps only "Page " sheets, and copy-paste moves a template row onto a "Page N" sheet.
' Picture deletion works on the draw page of a named sheet and activates that sheet through the
' shared objDocController. Every routine logs errors with WriteErrorLog and returns without
' rethrowing, so a failure leaves a default result such as an empty string or a partly finished
' change.
Partial Module ExcelOOReport_V3

    Function varOOGetFirstSheet(ByRef wb) As String
        On Error GoTo Err_Handler
        Dim i As Short
        Dim wks As Object
        Dim sheets As Object

        sheets = wb.getSheets
        For i = 0 To sheets.Count - 1
            wks = sheets.getByIndex(i)
            ' The empty-result test keeps the first match. For example, sheets "$tpl$", "Data",
            ' "Page 1" return "Data". If every sheet starts with "$", the result stays empty.
            If Left(wks.Name, 1) <> "$" And varOOGetFirstSheet = "" Then
                varOOGetFirstSheet = wks.Name
            End If
        Next i

Exit_Function:
        Exit Function

Err_Handler:
        Call WriteErrorLog(Err.Number, Err.Description, Erl(), "varOOGetFirstSheet")
        GoTo Exit_Function
    End Function

    Sub varOOClearSheets(ByRef wb)
        On Error GoTo Err_Handler
        Dim i As Short
        Dim wks As Object
        Dim sheets As Object
        Dim wkn As String
        Dim okToRemove As Boolean

        sheets = wb.getSheets
        ' The loop walks backwards so that removing a sheet does not shift the indexes of sheets
        ' not yet visited.
        For i = sheets.Count - 1 To 0 Step -1
            wks = wb.getSheets.getByIndex(i)
            wkn = wks.Name
            okToRemove = True
            ' The prefix includes the trailing space, so a sheet named "Page1" is removed.
            If Left(wkn, 5) = "Page " Then okToRemove = False
            If okToRemove = True Then
                sheets.removeByName(wkn)
            End If
        Next i

Exit_Function:
        Exit Sub

Err_Handler:
        Call WriteErrorLog(Err.Number, Err.Description, Erl(), "varOOClearSheets")
        GoTo Exit_Function
    End Sub


    Sub varOODeletePicture(ByRef wb As Object, ByVal pname As String)
        On Error GoTo Err_Handler
        Dim ind As Short = -1
        Dim i As Short
        Dim indh As Integer = 0
        Dim shape
        Dim sheet
        Dim drawPage

        sheet = wb.getSheets.getByName(pname)
        objDocController.setActiveSheet(sheet)
        drawPage = sheet.getDrawpage
        ' This finds the tallest shape. The strict comparison means that on a tie the earlier
        ' shape is kept.
        For i = 0 To drawPage.getCount - 1 'Shape
            shape = drawPage.getByIndex(i)
            If ind = -1 Then
                indh = shape.Size.Height
                ind = i
            ElseIf indh < drawPage.getByIndex(i).Size.Height Then
                indh = drawPage.getByIndex(i).Size.Height
                ind = i
            End If
        Next i
        ' If the draw page has no shapes, ind stays -1 and nothing is disposed.
        If ind > -1 Then

            shape = drawPage.getByIndex(ind)
            shape.dispose()
        End If


Exit_Function:
        Exit Sub

Err_Handler:
        Call WriteErrorLog(Err.Number, Err.Description, Erl(), "varOODeletePicture")
        GoTo Exit_Function
    End Sub

    Sub varOOCopyPaste(ByVal wb As Object, _
                       ByVal arobj As Object, _
                       ByVal nobj As Short, _
                       ByVal arars As Object, _
                       ByVal currentfilenumber As Short, _
                       ByVal pname As String, _
                       ByVal StartCodeColumn As Short, _
                       ByVal arow As Short)

        On Error GoTo Err_Handler

        Dim sheets As Object
        Dim objCF As Object
        Dim objpast As Object

        Dim objorgRange As Object
        Dim cellRangeAddress1
        Dim cellRangeAddress2

        sheets = wb.getSheets

        ' The template sheet name is arobj(nobj) wrapped in "$" on both sides.
        objpast = sheets.getByName("$" & arobj(nobj) & "$")
        ' The incoming pname is ignored and rebuilt from currentfilenumber.
        pname = "Page " & currentfilenumber
        objCF = wb.getSheets.getByName(pname)
        ' Here arars(0) is a zero-based row, and adding 1 gives the A1 row. For example, 4 gives
        ' "B5:AA5".
        objorgRange = objpast.getCellRangeByName("B" & CShort(arars(0)) + 1 & ":AA" & CShort(arars(0)) + 1)
        cellRangeAddress1 = objorgRange.getRangeAddress()

        ' StartCodeColumn is converted from 1-based to the zero-based column. arow is used as a
        ' zero-based row.
        cellRangeAddress2 = objCF.getCellByPosition(StartCodeColumn - 1, arow).getCellAddress()

        ' The target address carries the "Page N" sheet, so the copy lands there even though it is
        ' called on the template sheet.
        objpast.copyRange(cellRangeAddress2, cellRangeAddress1)

Exit_Function:
        Exit Sub

Err_Handler:
        Call WriteErrorLog(Err.Number, Err.Description, Erl(), "varOOCopyPaste")
        GoTo Exit_Function
    End Sub

    ''' <summary>
    ''' Reads column A downward from row 0 until the first blank cell. Within that block it finds
    ''' the last row whose column A equals Tag and that has a "/" somewhere in the used columns. It
    ''' then parses the number after "/" from that row.
    ''' </summary>
    Function varOOGetHowManyFixedRows(ByRef wks As Object, ByVal Tag As String)

        On Error GoTo Err_Handler

        Dim excelRange, rangeAddress, EndColumn, startColumn, col As Object
        Dim text, text2, check, testoRiga, txt As String
        Dim myPos As Short

        Dim tx As String
        Dim nFixedRows, nRow As Integer

        Dim FoundRow As Integer
        nFixedRows = 0
        FoundRow = -1

        nRow = 0

        text = wks.getCellByPosition(0, nRow).getstring()

        While Trim(text) <> ""
            excelRange = wks.createCursor()
            excelRange.gotoStartOfUsedArea(False)
            excelRange.gotoEndOfUsedArea(True)
            rangeAddress = excelRange.getRangeAddress()
            EndColumn = rangeAddress.EndColumn ' last column
            startColumn = rangeAddress.startColumn 'first column


            col = startColumn
            While col <= EndColumn
                check = wks.getCellByPosition(col, nRow).getstring()
                If Trim(text) = Tag Then
                    If InStr(check, "/") > 0 Then
                        FoundRow = nRow
                        ' This leaves only the column loop. Later rows that match overwrite
                        ' FoundRow.
                        Exit While
                    End If
                End If
                col = col + 1
            End While
            nRow = nRow + 1
            text = wks.getCellByPosition(0, nRow).getstring()
            text2 = wks.getCellByPosition(1, nRow).getstring()
        End While


        If FoundRow >= 0 Then
            testoRiga = ""
            ' The first non-blank cell after the first used column is taken, and it may differ
            ' from the cell that held "/".
            col = startColumn + 1
            While col <= EndColumn
                txt = wks.getCellByPosition(col, FoundRow).getstring()
                If Trim(txt) <> "" Then
                    testoRiga = txt
                    Exit While
                End If
                col = col + 1
            End While
            myPos = InStr(testoRiga, "/")
            ' For "1/$3", myPos is 2, which gives "$3" and then 3. Without "/", myPos is 0 and the
            ' whole text is kept. Text that is not numeric gives 0.
            tx = Mid(testoRiga, myPos + 1, Len(testoRiga) - myPos + 1)
            tx = Replace(tx, "$", "")
            If IsNumeric(tx) Then nFixedRows = CInt(tx)


        Else
            nFixedRows = 0
        End If

        varOOGetHowManyFixedRows = nFixedRows


Exit_Function:
        Exit Function

Err_Handler:
        Call WriteErrorLog(Err.Number, Err.Description, Erl(), "varOOGetHowManyFixedRows")
        GoTo Exit_Function

    End Function



End Module
