' Copies the used part of the TEMPSUBXLS sheet in one workbook onto the SUBXLS sheet of another
' through the Excel clipboard, then carries row heights and column widths across. It also checks
' that a directory exists, builds a timestamp string and deletes files in the application's tmp
' folder. Each routine catches its own errors and passes them to WriteErrorLog instead of raising
' them, so callers get the function's default result when something fails.
Option Strict Off
Option Explicit On

Imports Microsoft.Office.Interop
Imports VB = Microsoft.VisualBasic
Partial Module ExcelReport_V3

    Public Sub varExcelCopyToFileTemp(ByRef eApp As Object, ByRef wb As Object, ByRef tempws As Object, ByRef sApp As Object, ByRef swb As Object, ByVal endrow As Short)
        On Error GoTo err_xl

        Dim varContinue, varEnd As Boolean
        Dim intCounter As Short
        Dim varCol As String
        Dim i, j, vcolmax, vcolmin, vrowmax, vrowmin As Short

        wb.Worksheets("TEMPSUBXLS").Select()
        ' The xlNext searches find the first row and column holding any value, and the xlPrevious
        ' searches find the last. On an empty sheet Find returns Nothing, so reading Row raises an
        ' error and control jumps to err_xl.
        vrowmin = wb.Worksheets("TEMPSUBXLS").Cells.Find(What:="*", SearchDirection:=Excel.XlSearchDirection.xlNext, SearchOrder:=Excel.XlSearchOrder.xlByRows).Row
        vcolmin = wb.Worksheets("TEMPSUBXLS").Cells.Find(What:="*", SearchDirection:=Excel.XlSearchDirection.xlNext, SearchOrder:=Excel.XlSearchOrder.xlByColumns).Column
        vrowmax = wb.Worksheets("TEMPSUBXLS").Cells.Find(What:="*", SearchDirection:=Excel.XlSearchDirection.xlPrevious, SearchOrder:=Excel.XlSearchOrder.xlByRows).Row
        vcolmax = wb.Worksheets("TEMPSUBXLS").Cells.Find(What:="*", SearchDirection:=Excel.XlSearchDirection.xlPrevious, SearchOrder:=Excel.XlSearchOrder.xlByColumns).Column
        varContinue = True
        varEnd = False
        ' Rows below the last value row can still belong to the table when they only carry
        ' borders, so the loop keeps stepping down while any cell in columns 1 to vcolmax of the
        ' next row has a diagonal or edge border.
        i = vrowmax
        While varContinue
            i = i + 1
            varContinue = False
            For intCounter = 1 To vcolmax
                varCol = varColNumConvert(intCounter)
                If wb.Worksheets("TEMPSUBXLS").Range(varCol & CStr(i)).Borders(Excel.XlBordersIndex.xlDiagonalDown).LineStyle <> Microsoft.Office.Interop.Excel.Constants.xlNone Then varContinue = True
                If wb.Worksheets("TEMPSUBXLS").Range(varCol & CStr(i)).Borders(Excel.XlBordersIndex.xlDiagonalUp).LineStyle <> Microsoft.Office.Interop.Excel.Constants.xlNone Then varContinue = True
                If wb.Worksheets("TEMPSUBXLS").Range(varCol & CStr(i)).Borders(Excel.XlBordersIndex.xlEdgeLeft).LineStyle <> Microsoft.Office.Interop.Excel.Constants.xlNone Then varContinue = True
                If wb.Worksheets("TEMPSUBXLS").Range(varCol & CStr(i)).Borders(Excel.XlBordersIndex.xlEdgeTop).LineStyle <> Microsoft.Office.Interop.Excel.Constants.xlNone Then varContinue = True
                If wb.Worksheets("TEMPSUBXLS").Range(varCol & CStr(i)).Borders(Excel.XlBordersIndex.xlEdgeBottom).LineStyle <> Microsoft.Office.Interop.Excel.Constants.xlNone Then varContinue = True
                If wb.Worksheets("TEMPSUBXLS").Range(varCol & CStr(i)).Borders(Excel.XlBordersIndex.xlEdgeRight).LineStyle <> Microsoft.Office.Interop.Excel.Constants.xlNone Then varContinue = True
                If varContinue Then Exit For
            Next intCounter
            If varContinue Then
                vrowmax = i
                varEnd = True
            End If
        End While
        ' If at least one bordered row was taken in, the last row found is reduced by one before
        ' copying.
        If varEnd Then
            vrowmax = vrowmax - 1
        End If

        ' The copied block always starts at A1, whatever the first used cell is, so blank leading
        ' rows and columns keep their positions on SUBXLS.
        wb.Worksheets("TEMPSUBXLS").Range(wb.Worksheets("TEMPSUBXLS").Cells(1, 1), wb.Worksheets("TEMPSUBXLS").Cells(vrowmax, vcolmax)).Select()
        ' Copy works on eApp's current selection, so the Select on the previous line must run
        ' first.
        eApp.Selection.Copy()

        swb.Worksheets("SUBXLS").Select()
        swb.Worksheets("SUBXLS").Cells(1, 1).Select()
        swb.Worksheets("SUBXLS").Paste()

        ' Row heights are copied only for rows 1 to endrow, a count that comes from the caller and
        ' not from vrowmax.
        For j = 1 To endrow
            swb.Worksheets("SUBXLS").Rows(CStr(j) & ":" & CStr(j)).RowHeight = wb.Worksheets("TEMPSUBXLS").Rows(CStr(j) & ":" & CStr(j)).RowHeight
        Next j
        ' Column widths are copied for the first 30 columns, however wide the copied block is.
        For intCounter = 1 To 30
            varCol = varColNumConvert(intCounter)
            swb.Worksheets("SUBXLS").Columns(varCol & ":" & varCol).ColumnWidth = wb.Worksheets("TEMPSUBXLS").Columns(varCol & ":" & varCol).ColumnWidth
        Next intCounter

        Exit Sub
err_xl:
        WriteErrorLog(Err.Number, Err.Description, Erl, "varExcelCopyToFileTemp")
    End Sub
    Public Function varDirExists(ByVal DirName As String) As Boolean
        On Error GoTo err_direx

        ' GetAttr raises an error for a path that does not exist; the handler logs it and the
        ' function then returns False, its default value.
        varDirExists = (GetAttr(DirName) And FileAttribute.Directory) <> 0

        Exit Function

err_direx:
        WriteErrorLog(Err.Number, Err.Description, Erl, "varDirExists")
    End Function

    Public Function varGetUniqueId() As String
        On Error GoTo err_guid

        Dim guid As String
        Dim str As String
        Dim dtNow As Date = VB.Now

        ' Builds year, month, day, hour, minute and second, each part padded to two digits, so
        ' month 3 becomes 03. Calls within the same second get the same value, and Now is read
        ' once for all parts.
        guid = CStr(Year(dtNow))

        str = CStr(Month(dtNow))
        If CShort(str) <= 9 Then str = "0" & str
        guid = guid & str

        str = CStr(Day(dtNow))
        If CShort(str) <= 9 Then str = "0" & str
        guid = guid & str

        str = CStr(Hour(dtNow))
        If CShort(str) <= 9 Then str = "0" & str
        guid = guid & str

        str = CStr(Minute(dtNow))
        If CShort(str) <= 9 Then str = "0" & str
        guid = guid & str

        str = CStr(Second(dtNow))
        If CShort(str) <= 9 Then str = "0" & str
        guid = guid & str

        ' If an error occurs before this point, the function returns Nothing.
        varGetUniqueId = guid

        Exit Function

err_guid:
        WriteErrorLog(Err.Number, Err.Description, Erl, "varGetUniqueId")
    End Function

    Sub varClearTempFiles()
        On Error GoTo err_clear

        Dim strCtrFile As String

        ' Dir with FileAttribute.Normal skips hidden files, system files and subfolders, so those
        ' are left in place.
        strCtrFile = VB.Dir(My.Application.Info.DirectoryPath & "/tmp/" & "*.*", FileAttribute.Normal)
        While strCtrFile <> ""
            Kill(My.Application.Info.DirectoryPath & "/tmp/" & strCtrFile)
            ' Dir called with no arguments continues the same pattern, and it returns an empty
            ' string once no files are left, which ends the loop.
            strCtrFile = VB.Dir()
        End While
        Exit Sub
err_clear:
        WriteErrorLog(Err.Number, Err.Description, Erl, "varClearTempFiles")
    End Sub
End Module
