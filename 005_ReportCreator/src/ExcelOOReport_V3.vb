' Provides helpers for driving a spreadsheet through late-bound UNO calls (createSearchDescriptor,
' findFirst, getCellByPosition, createInstance). The functions turn Windows paths into file URLs
' and search cells for marker text. They also read tags in column A to build row lists and
' template descriptors, replace placeholder text or numbers, and turn column numbers into letters.
' Each function traps errors with On Error, logs them through CreazioneScheda.WriteErrorLog with
' its own name, and returns whatever result was assigned before the failure.
Imports ReportCreator.ExcelReport
Partial Module ExcelOOReport_V3

#Region " --- DECLARATIONS --- "

    Private Const msoFalse As Short = 0
    Private Const BUFFERSIZE As Integer = 65535

    Public DestinationFileOO As String

    Dim m_Width As Integer
    Dim m_Height As Integer
    Dim m_Depth As Byte

    Dim m_ImageType As eImageType

    Public blnOOHeaderOnlyInFirstPage As Boolean
    Public blnOOSingleFileReport As Boolean
    Public blnOOPrintHeaderOnlyFirstPage As Boolean
    Public blnOOBitmapOnlyFirstPage As Boolean
    Public blnOOCopyPasteCreationMethod As Boolean
    Public blnOOBitmapInsertPoint As Boolean
    Public rowOOBitmapInsertPoint As Integer
    Public colOOBitmapInsertPoint As Short
    Public widthOOBitmapInsert As String
    Public heightOOBitmapInsert As String

    Public StartCodeRow As Integer
    Public StartCodeColumn As Integer
    Public SubXlsLeftStart As Integer
    Public LastEndCodeRow As Integer
    Public EndCodeRow As Integer
    Public realendrow As Integer
    Public StartCodeRowGlobal As Integer
    Public EndCodeRowGlobal As Integer
    Public EndCodeExists As Boolean
    Public StartCodeExists As Boolean
    Public LastEndCodeExists As Boolean

    ''' <summary>
    ''' Declared as Object, so every call on these fields is late-bound and resolved at run time
    ''' against the UNO object they hold.
    ''' </summary>
    Dim objDocController As Object
    Dim objDocFrame As Object
    Dim obj2DocController As Object
    Dim obj2DocFrame As Object
    Dim objCoreReflection As Object
    Dim oResult As Object
    Dim desktop As Object
    Dim dispatcher As Object
    Dim document As Object
    Dim oframe As Object
    Dim owindow As Object
    Dim objsAppDocController As Object
    Dim objsAppDocFrame As Object

#End Region

#Region " --- Function --- "

#Region " -------> common <----------- "

    Public Function varOOConvertToUrl(ByVal strFile As String) As String
        On Error GoTo errorHandler
        strFile = Replace(strFile, "\", "/")
        strFile = Replace(strFile, " ", "%20")
        strFile = "file:///" & strFile
        varOOConvertToUrl = strFile
        Exit Function
errorHandler:
        CreazioneScheda.WriteErrorLog(Err.Number, Err.Description, Erl(), "varOOConvertToUrl")
    End Function

    ''' <summary>
    ''' Uses the first sheet, in index order, whose name does not start with "$" and returns the
    ''' result of varOOFindTextOnWorksheet for the marker "$1220$" on it.
    ''' </summary>
    Public Function varOOCheckV3(ByRef curWorkbook As Object) As Boolean
        Dim mySheet As Object
        Dim i As Short
        Dim myShName As String
        On Error GoTo errorHandler
        ' --- ricerca foglio template attivo --- '
        Dim wbshts As Object = curWorkbook.getSheets()
        myShName = ""
        For i = 0 To wbshts.Count - 1
            mySheet = wbshts.getByIndex(i)
            If Left(mySheet.Name, 1) <> "$" Then
                If myShName = "" Then
                    myShName = mySheet.Name
                    Exit For
                End If
            End If
        Next
        ' If every sheet name starts with "$", the loop never exits early and mySheet is still the
        ' last sheet visited.
        varOOCheckV3 = varOOFindTextOnWorksheet(mySheet, "$1220$")
        Exit Function
errorHandler:
        CreazioneScheda.WriteErrorLog(Err.Number, Err.Description, Erl(), "varOOCheckV3")
        Exit Function
    End Function

    ''' <summary>
    ''' The UNO cell address is zero-based, so a result of 0 comes both from a match in the first
    ''' row and from no match at all.
    ''' </summary>
    Private Function varOOFindTextRowOnWorksheet(ByRef CurrentWorksheet As Object, ByVal TextToFind As String) As Short
        '********************************************************************************
        'Description:   Looks for a string into a range an returns the row index
        'Parameters:    CurrentWorksheet, TextToFind
        'Returns:       varOOFindTextRowOnWorksheet
        '********************************************************************************
        Dim rngFound As Object
        Dim xSearchDescriptor As Object
        Dim ResultRow As Integer = 0

        On Error GoTo errorHandler
        xSearchDescriptor = CurrentWorksheet.createSearchDescriptor
        xSearchDescriptor.SearchString = TextToFind
        rngFound = CurrentWorksheet.findFirst(xSearchDescriptor)

        If rngFound Is Nothing = False Then
            ResultRow = rngFound.CellAddress.Row()
        End If
        varOOFindTextRowOnWorksheet = ResultRow

        Exit Function
errorHandler:
        CreazioneScheda.WriteErrorLog(Err.Number, Err.Description, Erl(), "varOOFindTextRowOnWorksheet")
        Exit Function
    End Function

    ''' <summary>
    ''' Scans column A from the top and stops at the first blank or whitespace-only cell, so tags
    ''' below a gap are never seen.
    ''' </summary>
    Public Function varOOGetRangeRows(ByRef wks As Object, ByVal Tag As String) As String
        Dim dContent As String
        Dim rngRows As String
        Dim nRow As Short
        On Error GoTo errorHandler
        rngRows = ""
        nRow = 0
        dContent = wks.getCellByPosition(0, nRow).getstring
        Do While Not Trim(CStr(dContent)) = ""
            ' Only the cell text is trimmed, so Tag must be passed without padding. Matching
            ' zero-based rows are joined with ";", for example tags "$H", "$D", "$D" with Tag "$D"
            ' give "1;2", and no match gives "".
            If Trim(CStr(dContent)) = Tag Then
                If Not Trim(rngRows) = "" Then
                    rngRows = rngRows & ";"
                End If
                rngRows = rngRows & nRow
            End If
            nRow = nRow + 1
            dContent = wks.getCellByPosition(0, nRow).getstring
        Loop
        varOOGetRangeRows = rngRows
        Exit Function
errorHandler:
        CreazioneScheda.WriteErrorLog(Err.Number, Err.Description, Erl(), "varOOGetRangeRows")
        Exit Function
    End Function

    ''' <summary>
    ''' Builds one descriptor "row;tag;limit" per row until column A is blank and joins them with
    ''' "#". For example, A1 "$H$" and D1 "$x/5$" give "0;H;5".
    ''' </summary>
    Public Function varOOGetTemplateRows(ByRef wks As Object) As String
        Dim LimRow As String
        Dim nCol As Short
        Dim nRow As Integer
        Dim IdxRow As Integer
        Dim CellContent As String
        Dim Tag As Object
        Dim AdaptToContent As Object
        Dim LowerLimit As Object
        On Error GoTo errorHandler
        varOOGetTemplateRows = ""
        nRow = 0
        CellContent = wks.getCellByPosition(0, nRow).getstring
        Do While Not Trim(CStr(CellContent)) = ""
            ' Column 1 (B) is used when none of columns 1 to 50 holds text starting with "$".
            LowerLimit = 1
            For nCol = 1 To 50
                AdaptToContent = wks.getCellByPosition(nCol, nRow).getstring()
                If Left(CStr(AdaptToContent), 1) = "$" Then
                    LowerLimit = nCol
                    Exit For
                End If
            Next
            LimRow = ""
            CellContent = wks.getCellByPosition(LowerLimit, nRow).getstring()
            ' With no "/" InStr returns 0, so Mid starts at the first character and the whole cell
            ' is tested. "$12$" therefore still yields a limit of 12. A non-numeric remainder
            ' leaves the limit empty, giving "0;H;".
            IdxRow = InStr(CellContent, "/", CompareMethod.Binary)
            AdaptToContent = Mid(CellContent, IdxRow + 1, Len(CellContent) - IdxRow + 1)
            AdaptToContent = Replace(AdaptToContent, "$", "")
            If IsNumeric(AdaptToContent) Then
                LimRow = AdaptToContent
            End If
            Tag = wks.getCellByPosition(0, nRow).getstring()
            If Not Trim(varOOGetTemplateRows) = "" Then
                varOOGetTemplateRows = varOOGetTemplateRows & "#"
            End If
            varOOGetTemplateRows = varOOGetTemplateRows & nRow & ";" & Replace(Tag, "$", "") & ";" & LimRow
            nRow = nRow + 1
            CellContent = wks.getCellByPosition(0, nRow).getstring()

        Loop
        Exit Function
errorHandler:
        CreazioneScheda.WriteErrorLog(Err.Number, Err.Description, Erl(), "varOOGetTemplateRows")
        Exit Function
    End Function

    ''' <summary>
    ''' Returns True when at least one cell was matched. The search is case-insensitive, and each
    ''' matched cell is recoloured to TextColor after it is rewritten.
    ''' </summary>
    Public Function varOOReplaceTextOnWorksheetV3( _
        ByRef sh As Object, _
        ByVal TextToFind As String, _
        ByVal TextToReplacement As String, _
        ByVal TextColor As Integer, _
        ByVal ValueIsNumber As Boolean, _
        Optional ByVal EmptyToEnd As Boolean = False, _
        Optional ByVal CarattereDiRicerca As String = "" _
    ) As Boolean
        Dim rngFound As Object
        Dim xSearchDescriptor As Object
        Dim ReplaceOccured As Boolean
        Dim CurrentContent As String
        Dim CurrentContentReplaced As String
        Dim i As Integer
        On Error GoTo errorHandler
        ReplaceOccured = False

        ' Val keeps only the leading number, so "12abc" becomes "12". The result is assigned back
        ' into the string parameter before it is written as a cell value.
        If ValueIsNumber = True And TextToReplacement <> "" Then
            TextToReplacement = Val(TextToReplacement)
        End If

        xSearchDescriptor = sh.createSearchDescriptor

        With xSearchDescriptor
            .SearchString = TextToFind
            .SearchCaseSensitive = False
        End With

        rngFound = sh.findFirst(xSearchDescriptor)

        ' findFirst is repeated from the top after each rewrite, so the loop ends only once no
        ' cell still matches. A replacement that itself contains TextToFind would keep matching.
        Do While IsDBNull(rngFound) = False And (Not rngFound Is Nothing)
            ReplaceOccured = True
            ' In numeric mode the whole cell is overwritten, and any text around the placeholder
            ' is lost. An empty replacement clears the cell as a string instead of writing a
            ' value.
            If ValueIsNumber = True Then
                If Trim(TextToReplacement) = "" Then
                    rngFound.setstring(TextToReplacement)
                Else
                    rngFound.SetValue(TextToReplacement)
                End If
            Else
                CurrentContent = rngFound.getstring
                If String.Compare(CurrentContent, TextToFind, True) = 0 Then
                    rngFound.setstring(TextToReplacement)
                Else
                    ' Only the first occurrence in the cell is replaced per pass, and later ones
                    ' are picked up by the next findFirst. For example, "Code $N$ end" with "$n$"
                    ' matches at i = 5 and keeps Left(5) "Code " and Mid from position 9, " end".
                    For i = 0 To CurrentContent.Length - TextToFind.Length
                        If String.Compare(CurrentContent.Substring(i, TextToFind.Length), TextToFind, True) = 0 Then
                            If i = 0 Then
                                CurrentContentReplaced = TextToReplacement & Mid(CurrentContent, i + 1 + TextToFind.Length)
                            Else
                                CurrentContentReplaced = Left(CurrentContent, i) & TextToReplacement & Mid(CurrentContent, i + 1 + TextToFind.Length)
                            End If
                            Exit For
                        End If
                    Next
                    rngFound.setstring(CurrentContentReplaced)
                End If
            End If
            rngFound.CharColor = TextColor

            rngFound = sh.findFirst(xSearchDescriptor)
        Loop

        varOOReplaceTextOnWorksheetV3 = ReplaceOccured

        Exit Function
errorHandler:
        CreazioneScheda.WriteErrorLog(Err.Number, Err.Description, Erl(), "varOOReplaceTextOnWorksheetV3")
        Exit Function
    End Function

    ''' <summary>
    ''' Converts a 1-based column number to letters for the range 1 to 702. For example, 28 gives
    ''' quotient Int(27/26) = 1 and remainder 2, so "AB". 26 gives quotient 0 and remainder 26, so
    ''' "Z". 702 gives 26 and 26, so "ZZ".
    ''' </summary>
    Public Function varOOColNumConvert(ByVal myCol As String) As String
        Dim Quoziente As Object
        Dim Resto As Object
        Dim ReturnedValue As String
        On Error GoTo errorHandler
        ReturnedValue = ""
        ' Subtracting 1 before dividing keeps multiples of 26 in the lower letter group, so 52
        ' yields quotient 1 and remainder 26, giving "AZ" rather than "B" followed by an empty
        ' remainder.
        Quoziente = Int((CDbl(myCol) - 1) / 26)
        Resto = CDbl(myCol) - (Quoziente * 26)
        If Quoziente > 0 Then
            ReturnedValue = Chr(Quoziente + 64)
        End If
        If Resto > 0 Then
            varOOColNumConvert = ReturnedValue & Chr(Resto + 64)
        Else
            varOOColNumConvert = ReturnedValue
        End If
        Exit Function
errorHandler:
        CreazioneScheda.WriteErrorLog(Err.Number, Err.Description, Erl(), "varOOColNumConvert")
        Exit Function
    End Function

    ''' <summary>
    ''' Asks the given service manager to instantiate the named service. If that call raises an
    ''' error, the error is logged and Nothing is returned.
    ''' </summary>
    Public Function CreateUnoService(ByRef oServiceManager As Object, ByVal strServiceName As Object) As Object
        On Error GoTo errorHandler
        CreateUnoService = oServiceManager.createInstance(strServiceName)
        Exit Function
errorHandler:
        CreazioneScheda.WriteErrorLog(Err.Number, Err.Description, Erl(), "CreateUnoService")
        Exit Function
    End Function

    ''' <summary>
    ''' The UNO cell address is zero-based, so column A gives 0, the same value returned when
    ''' nothing is found.
    ''' </summary>
    Private Function varOOFindTextColumnOnWorksheet(ByRef CurrentWorksheet As Object, ByVal TextToFind As String) As Short
        '********************************************************************************
        'Description:   Looks for a string into a range an returns the column index
        '               column index: 16 = column("P")
        'Parameters:    CurrentWorksheet, TextToFind
        'Returns:       varOOFindTextColumnOnWorksheet
        '********************************************************************************
        Dim rngFound As Object
        Dim xSearchDescriptor As Object
        Dim ResultColumn As Integer = 0

        On Error GoTo errorHandler
        xSearchDescriptor = CurrentWorksheet.createSearchDescriptor
        xSearchDescriptor.SearchString = TextToFind
        rngFound = CurrentWorksheet.findFirst(xSearchDescriptor)

        If rngFound Is Nothing = False Then
            ResultColumn = rngFound.CellAddress.Column()
        End If
        varOOFindTextColumnOnWorksheet = ResultColumn
        Exit Function
errorHandler:
        CreazioneScheda.WriteErrorLog(Err.Number, Err.Description, Erl(), "varOOFindTextColumnOnWorksheet")
        Exit Function
    End Function
#End Region

#End Region

End Module
