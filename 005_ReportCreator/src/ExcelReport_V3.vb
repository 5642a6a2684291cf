Imports System.Math
Imports Microsoft.Office
Imports Microsoft.Office.Interop
Imports Microsoft.Office.Interop.Word
Imports Microsoft.VisualBasic.ControlChars
Imports System.Drawing
Imports System.Drawing.Imaging
Imports System.Runtime.InteropServices


Partial Module ExcelReport_V3

    Private Const msoFalse As Short = 0
    Private Const xlHTML As Short = 44
    Private Const BUFFERSIZE As Integer = 65535
    Public DestinationFileExcel As String

    Private m_Width As Integer ' The width of the bitmap to capture
    Private m_Height As Integer ' The height of the bitmap to capture
    Private m_Depth As Byte            ' Depth of capture
    Private m_ImageType As ExcelReport.eImageType    ' Clipboard format

    Public StartCodeRow, StartCodeColumn As Integer 'riga dove c'e la xxStart
    Public SubXlsLeftStart As Integer 'colonna dove c'e la xxLeftStart
    Public LastEndCodeRow As Integer 'se presente indica la riga della xxEnd relativa al template sub-x
    Public EndCodeRow As Integer 'riga dove c'e la xxEnd
    Public realendrow As Integer 'per ogni oggetto ripoto il valore della fine riga dell'oggetto originale, prima di qualsiasi copia
    Public StartCodeRowGlobal As Integer 'riga dove c'e la xxStart
    Public EndCodeRowGlobal As Integer 'riga dove c'e la xxEnd
    Public EndCodeExists As Boolean, StartCodeExists As Boolean
    Public LastEndCodeExists As Boolean
    Public blnXLSHeaderOnlyInFirstPage As Boolean 'se true stampa l'header del sub template solo nella prima pagina
    Public blnXLSNewPageAfterSubTemplate As Boolean 'se true forza una nuova pagina dopo il sub-template
    Public blnXLSSingleFileReport As Boolean 'se true stampa il report in un unico file...devo rendere frames e scroll 2X
    Public bInXLSPrintHeaderInAllPage As Boolean ' Se true stampa l'header in ogni pagina del report
    Public bInXLSBitmapInAllPage As Boolean ' Se true inserisce bitmap in ogni singola pagina di stampa

    Public blnXLSCopyPasteCreationMethod As Boolean ' Se TRUE  disegna oggetti usando il metodo copy/paste
    Public blnXLSBitmapInsertPoint As Boolean 'se true indica che alla dimensione del punto di inserimento del bitmap e' stata fissata una dimensione standard
    Public rowXLSBitmapInsertPoint, colXLSBitmapInsertPoint, widthXLSBitmapInsert, heightXLSBitmapInsert As Integer 'dimensione se fisso il punto di inserimento
    Public objEndRowsHeight, objStartRowsHeight As Integer ' usate quando stampo su due pagine o con la presenza di linee
    Public objPrevEndRowsHeight As Integer 'salvo la fine dell'oggetto precedente (in caso di multipagina, usaa per secondo oggetto in basso)
    Public isSubXLSBottomValued As Boolean

    '--------------------------------------------------------------------------------------
    '   Function Excel/ 9
    '   Date: 3/8/09
    '
    '   Flexi-Sign report functions
    '--------------------------------------------------------------------------------------
    '
    '--------------------------------------------------------------------------------------
    '***************************************************************************************

    Public Function varExcelFindTextOnWorksheet(ByRef CurrentWorksheet As Excel.Worksheet, ByVal TextToFind As String) As Boolean
        ' On any error the handler logs it and the function returns False, the default for
        ' Boolean.
        On Error GoTo PROC_ERR

        Dim CurrentRange As Excel.Range
        'trova se il testo e' presente in un certo worksheet
        CurrentRange = CurrentWorksheet.UsedRange
        ' LookAt and SearchOrder are not passed, so Excel reuses whatever the previous Find on
        ' this workbook's application used; after the row and column finders below that is a part
        ' match.
        If Not (CurrentRange.Find(What:=TextToFind, _
                          LookIn:=Excel.XlFindLookIn.xlValues, _
                          SearchDirection:=Excel.XlSearchDirection.xlNext) Is Nothing) Then
            varExcelFindTextOnWorksheet = True
        Else
            varExcelFindTextOnWorksheet = False
        End If
        CurrentRange = Nothing
        Exit Function

PROC_ERR:
        WriteErrorLog(Err().Number, Err().Description, Erl(), "varExcelFindTextOnWorksheet")
    End Function

    '***************************************************************************************
    Public Function varExcelCheckV3(ByRef objexcel As Object, ByVal curWorkbook As Object) As Boolean
        On Error GoTo PROC_ERR

        Dim NameFirstSheet As String
        Dim ws As Excel.Worksheet

        Const textToSearch As String = "$1220$"
        NameFirstSheet = ""
        ' Sheets whose name begins with "$" are skipped, following the same rule as
        ' varExcelGetFirstSheet.
        For Each ws In curWorkbook.Worksheets
            If Left(ws.Name, 1) <> "$" Then
                If NameFirstSheet = "" Then
                    NameFirstSheet = ws.Name
                    Exit For
                End If
            End If
        Next

        ' If every sheet name starts with "$", NameFirstSheet stays "" and Worksheets("") raises
        ' an error, so the result is False.
        varExcelCheckV3 = varExcelFindTextOnWorksheet(curWorkbook.Worksheets(NameFirstSheet), textToSearch)
        Exit Function

PROC_ERR:
        WriteErrorLog(Err().Number, Err().Description, Erl(), "varExcelCheckV3")
    End Function

    '***************************************************************************************
    Public Function varExcelFindTextRowOnWorksheet(ByRef CurrentWorksheet As Excel.Worksheet, ByVal TextToFind As String) As Short
        On Error GoTo PROC_ERR

        Dim CurrentRange As Excel.Range, c As Integer
        'trova la riga del testo presente in un certo worksheet
        c = 0
        ' A part match that ignores case, so any cell merely containing TextToFind counts. With no
        ' After cell, Excel starts after the top-left cell, so a match in A1 is returned only when
        ' no other cell matches.
        CurrentRange = CurrentWorksheet.Cells.Find(What:=TextToFind, LookIn:=Excel.XlFindLookIn.xlValues, LookAt:=Excel.XlLookAt.xlPart, SearchOrder:=Excel.XlSearchOrder.xlByRows, SearchDirection:=Excel.XlSearchDirection.xlNext, MatchCase:=False, SearchFormat:=False)
        If Not (CurrentRange Is Nothing) Then
            c = CurrentRange.Row
        End If
        CurrentRange = Nothing
        ' 0 means not found. A row above 32767 overflows the Short result; the handler then logs
        ' it and 0 is returned.
        varExcelFindTextRowOnWorksheet = c

        Exit Function

PROC_ERR:
        WriteErrorLog(Err().Number, Err().Description, Erl(), "varExcelFindTextRowOnWorksheet")
    End Function

    '***************************************************************************************
    Public Function varExcelFindTextColumnOnWorksheet(ByRef CurrentWorksheet As Excel.Worksheet, ByVal TextToFind As String) As Short
        On Error GoTo PROC_ERR

        Dim CurrentRange As Excel.Range, c As Integer
        'trova la colonna del testo presente in un certo worksheet
        c = 0
        ' Rows are searched first, so this is the column of the topmost match, not the leftmost
        ' one.
        CurrentRange = CurrentWorksheet.Cells.Find(What:=TextToFind, LookIn:=Excel.XlFindLookIn.xlValues, LookAt:=Excel.XlLookAt.xlPart, SearchOrder:=Excel.XlSearchOrder.xlByRows, SearchDirection:=Excel.XlSearchDirection.xlNext, MatchCase:=False, SearchFormat:=False)
        If Not (CurrentRange Is Nothing) Then
            c = CurrentRange.Column
        End If
        CurrentRange = Nothing
        ' 0 means not found, as in varExcelFindTextRowOnWorksheet.
        varExcelFindTextColumnOnWorksheet = c

        Exit Function

PROC_ERR:
        WriteErrorLog(Err().Number, Err().Description, Erl(), "varExcelFindTextColumnOnWorksheet")
    End Function

    '***************************************************************************************
    Public Function varExcelGetRangeRows(ByRef wb As Object, ByRef wks As Object, ByVal Tag As String) As String
        On Error GoTo PROC_ERR

        Dim i As Integer, c As Short
        Dim ReturnRows As String

        ReturnRows = ""
        i = 1

        ' Column A is scanned from row 1 down to the first blank cell. Tagged rows below a blank
        ' cell are never reached.
        Do While Trim(wks.Cells(i, 1).Value) <> ""
            c = wks.Rows(i).Find(What:="*", After:=wks.Cells(i, 1), SearchDirection:=Excel.XlSearchDirection.xlNext, SearchOrder:=Excel.XlSearchOrder.xlByColumns).Column
            ' The whole trimmed cell value must equal Tag. For example, Tag in rows 2 and 5 gives
            ' "2;5", and no match gives "".
            If Trim(wks.Cells(i, 1).Value) = Tag Then
                If Trim(ReturnRows) <> "" Then
                    ReturnRows = ReturnRows & ";"
                End If
                ReturnRows = ReturnRows & i
            End If
            i = i + 1
        Loop

        ' After an error the partial list is dropped and the function returns Nothing rather than
        ' "".
        varExcelGetRangeRows = ReturnRows
        Exit Function

PROC_ERR:
        WriteErrorLog(Err().Number, Err().Description, Erl(), "varExcelGetRangeRows")
    End Function

    '***************************************************************************************
    Public Function varExcelGetFirstSheet(ByRef wb As Object) As String
        On Error GoTo PROC_ERR

        Dim RetName As String, sht As Object

        RetName = ""
        For Each sht In wb.Worksheets
            'aggiunto controllo altrimenti prendeva in considerazione anche le pagine matrice (02/03/2011)
            If Left(sht.Name, 1) <> "$" Then
                If RetName = "" Then
                    RetName = sht.Name
                    Exit For
                End If
            End If
        Next

        ' Returns "" when the workbook has no sheet whose name lacks the "$" prefix.
        varExcelGetFirstSheet = RetName
        Exit Function

PROC_ERR:
        WriteErrorLog(Err().Number, Err().Description, Erl(), "varExcelGetFirstSheet")
    End Function

    '***************************************************************************************
    Public Sub varExcelClearSheets(ByRef eApp As Object, ByRef wb As Object)
        On Error GoTo PROC_ERR

        Dim sht As Excel.Worksheet, chk As Boolean

        For Each sht In wb.Worksheets
            'se trova questo nome allora il cliente ha creato dei worksheet per le pagine
            'nel caso non debba eliminare il worksheet (../Templates/prova1.xls)
            'lascia perdere (25/02/2011)
            chk = True
            ' Only sheets whose name begins with "Page " (with the space) are kept. Every other
            ' sheet is deleted, including the ones starting with "$".
            If Left(sht.Name, 5) = "Page " Then
                chk = False
            End If
            If chk Then
                ' Excel will not delete a workbook's last visible sheet. The error handler then
                ' ends the loop, so the remaining sheets are left in place.
                wb.Worksheets(sht.Name).delete()
            End If
        Next

        Exit Sub

PROC_ERR:
        WriteErrorLog(Err().Number, Err().Description, Erl(), "varExcelClearSheets")
    End Sub

    '***************************************************************************************
    Public Sub varExcelDeletePicture(ByRef wb As Object, ByVal pname As String)
        On Error GoTo PROC_ERR

        'utilizzata per cancellare i picture inseriti nei singoli worksheet che sono stati
        'creati da flexi e che devono essere eliminati dopo la copia
        Dim j As Short, pos As Integer, ix As Short

        j = -1
        pos = 0

        'controlla l'altezza massima
        For ix = 1 To wb.Sheets(pname).Shapes.Count
            wb.Sheets(pname).Shapes(ix).Select()
            ' The test is strict, so among equally tall shapes the first one wins, and shapes of
            ' height 0 are never picked. pos holds the height rounded to an Integer.
            If pos < wb.Sheets(pname).Shapes(ix).Height Then
                pos = wb.Sheets(pname).Shapes(ix).Height
                j = ix
            End If
        Next

        ' j stays -1 when the sheet has no shapes, so nothing is deleted.
        If j > -1 Then
            wb.Sheets(pname).Shapes(j).delete()
        End If
        Exit Sub

PROC_ERR:
        WriteErrorLog(Err().Number, Err().Description, Erl(), "varExcelDeletePicture")
    End Sub

    '***************************************************************************************
End Module
