Partial Module ExcelReport_V3

#Region "Excel Variables"

    ' Variable declaration for HeaderFooter info
    ' If the header/footer must be inserted only in first page
    ' If a new page must start after a Subtemplate
    ' If the report must be a single file
    ' If the header must be printed in every page
    ' If the bitmap must be inserted in every page
    ' If data must be added using copy/paste method instead of using normal appending code
    ' If a bitmap must be inserted
    ' Positions where the bitmap must be placed
    ' Dimensions of the bitmap to be placed
    ' Height of the rows placed after the table
    ' Height of the rows placed before the table

#End Region

#Region "Excel common section"

    ''' <summary>
    ''' Returns the row numbers of the first contiguous block of rows tagged with Tag in column A,
    ''' joined by ";", for example "3;4;5". Scanning stops at the first blank cell in column A, so
    ''' rows below it are never seen.
    ''' </summary>
    Function varExcelGetHeaderRows(ByRef wb As Object, ByRef wks As Object, ByVal Tag As String) As String
        On Error GoTo ErrorHandler
        Dim blnFound, blnFinished, blnEmpty As Boolean
        Dim intRow As Integer
        Dim strRows As String
        ' init
        blnFound = False
        blnFinished = False
        blnEmpty = False
        strRows = ""
        intRow = 1
        ' Rows are read until the first empty cell in the first column
        Do While Trim(wks.Cells(intRow, 1).Value) <> ""
            If Trim(wks.Cells(intRow, 1).Value) = Tag Then
                ' Only the first run of tagged rows is returned; a later tagged row appears once
                ' any untagged row has ended that run.
                If blnFinished = False Then
                    blnFound = True
                    If Trim(strRows) <> "" Then strRows = strRows & ";"
                    strRows = strRows & intRow
                    ' objStartRowsHeight keeps adding heights only until the first non-empty
                    ' tagged row. It is never reset here, so repeated calls keep adding to it.
                    If blnEmpty = False Then
                        ' First empty row found: all row with this tag are inserted
                        ' before the first row defined in the template
                        If varExcelIsRowEmpty(wks, intRow) = True Then
                            objStartRowsHeight = objStartRowsHeight + wks.Rows(intRow & ":" & intRow).RowHeight
                        Else
                            blnEmpty = True
                        End If
                    End If
                ElseIf varExcelIsRowEmpty(wks, intRow) = True AndAlso Not varExcelIsRowFormatted(wks, intRow, True) Then
                    ' A tagged row after the first block only counts toward objEndRowsHeight when
                    ' it is empty and unformatted. Like the start height, this total keeps growing
                    ' across calls.
                    objEndRowsHeight = objEndRowsHeight + wks.Rows(intRow & ":" & intRow).RowHeight
                End If
            Else
                ' A non-tag row ends the block only after the tag has been seen, so leading
                ' untagged rows are skipped.
                If blnFound = True Then blnFinished = True
            End If
            intRow = intRow + 1
        Loop
        Return strRows
ErrorHandler:
        WriteErrorLog(Err.Number, Err.Description, Erl, "varExcelGetHeaderRows")
    End Function

    ''' <summary>
    ''' This is the mirror of the header scan. The first tagged block is skipped, and only tagged
    ''' rows after it are returned, ";"-joined.
    ''' </summary>
    Function varExcelGetFooterRows(ByRef wb As Object, ByRef wks As Object, ByVal Tag As String) As String
        On Error GoTo ErrorHandler
        Dim blnFound, blnFinished As Boolean
        Dim intRow As Integer
        Dim strRows As String
        ' init
        blnFound = False
        blnFinished = False
        strRows = ""
        intRow = 1
        ' Rows are read until the first empty cell in the first column
        Do While Trim(wks.Cells(intRow, 1).Value) <> ""
            If Trim(wks.Cells(intRow, 1).Value) = Tag Then
                blnFound = True
                If blnFinished = True Then
                    If Trim(strRows) <> "" Then strRows = strRows & ";"
                    strRows = strRows & intRow
                End If
            Else
                If blnFound = True Then blnFinished = True
            End If
            intRow = intRow + 1
        Loop
        Return strRows
ErrorHandler:
        WriteErrorLog(Err.Number, Err.Description, Erl, "varExcelGetFooterRows")
    End Function
'-----------------------------------------------
' Commands found in the template
'-----------------------------------------------
    Sub templateExcelFindCommands(ByRef curWorkbook As Object, ByVal shtTemplate As String)
        On Error GoTo ErrorHandler
        ' Each flag is True when its command code appears anywhere on the template sheet.
        blnXLSHeaderOnlyInFirstPage = varExcelFindTextOnWorksheet(curWorkbook.Worksheets(shtTemplate), "$1223$")
        blnXLSNewPageAfterSubTemplate = varExcelFindTextOnWorksheet(curWorkbook.Worksheets(shtTemplate), "$1224$")
        blnXLSSingleFileReport = varExcelFindTextOnWorksheet(curWorkbook.Worksheets(shtTemplate), "$1225$")
        bInXLSPrintHeaderInAllPage = varExcelFindTextOnWorksheet(curWorkbook.Worksheets(shtTemplate), "$1226$")
        ' There is no separate code for this flag; it always follows the print-header-in-all-pages
        ' setting.
        bInXLSBitmapInAllPage = bInXLSPrintHeaderInAllPage
        blnXLSCopyPasteCreationMethod = varExcelFindTextOnWorksheet(curWorkbook.Worksheets(shtTemplate), "$1228$")
        blnXLSBitmapInsertPoint = varExcelFindTextOnWorksheet(curWorkbook.Worksheets(shtTemplate), "$1229$")
        ' The picture goes at the cell that holds the $1229$ code itself.
        rowXLSBitmapInsertPoint = varExcelFindTextRowOnWorksheet(curWorkbook.Worksheets(shtTemplate), "$1229$")
        colXLSBitmapInsertPoint = varExcelFindTextColumnOnWorksheet(curWorkbook.Worksheets(shtTemplate), "$1229$")
        ' Width and height are read from cells tagged 1229W and 1229H, and the marker text is then
        ' stripped away.
        widthXLSBitmapInsert = CShort(Replace(Replace(CStr(varExcelFindTextValueOnWorksheet(curWorkbook.Worksheets(shtTemplate), "1229W")), "$", ""), "1229W", ""))
        heightXLSBitmapInsert = CShort(Replace(Replace(CStr(varExcelFindTextValueOnWorksheet(curWorkbook.Worksheets(shtTemplate), "1229H")), "$", ""), "1229H", ""))
        widthXLSBitmapInsert = Replace(widthXLSBitmapInsert, "$", "")
        widthXLSBitmapInsert = Replace(widthXLSBitmapInsert, "1229W", "")
        heightXLSBitmapInsert = CShort(Replace(heightXLSBitmapInsert, "$", ""))
        heightXLSBitmapInsert = CShort(Replace(heightXLSBitmapInsert, "1229H", ""))
        Exit Sub
ErrorHandler:
        WriteErrorLog(Err.Number, Err.Description, Erl, "templateExcelFindCommands")
    End Sub

#End Region

End Module
