Imports Microsoft.Office.Interop
Imports System.Reflection
Imports System.Runtime.InteropServices
Imports System.IO

Partial Module ExcelOOReport_V3
    ''' <summary>
    ''' Returns the workbook that was open when the last save was made. curWorkbook is ByRef because
    ''' in multi-file mode the workbook is closed and reloaded from NomeDelPrototipo, so the
    ''' caller's variable ends up on the last loaded document. NomeDellaPrimaScheda is the base
    ''' output name; a page counter is inserted into it before the extension.
    ''' </summary>
    Function OOCalc_CaricaFileEdAggiorna_V3(ByRef MasterObjServiceManager As Object, ByRef desktop As Object, ByRef oframe As Object, ByRef owindow As Object, ByRef curWorkbook As Object, ByVal IndiceDelFileDaCaricare As Short, ByVal NomeDelPrototipo As String, ByVal NomeDellaPrimaScheda As String) As Object
        ' Any runtime error in the body jumps to ErrorHandler, which logs the error and leaves
        ' without a return value, so the caller gets Nothing.
        On Error GoTo ErrorHandler

        Dim rngAddress As Object
        ' One-element UNO property array, filled with the "Hidden" PropertyValue when the
        ' prototype document is reloaded for the next file.
        Dim arguments(0) As Object
        Dim sRowForeachList As Object
        Dim colorParts() As String
        ' Page-level tags, each stored as "tag;value;flag". The flag is "1" when the value should
        ' be loaded and "0" otherwise. mergedIndex is incremented before every store, so slot 0 is
        ' never filled; later loops skip it because it contains no ";".
        Dim mergedcolumns(0) As Object
        ' The three group lists share one index: the data-range name that is also the sub-template
        ' sheet name, the "1120" definition value, and the group's tags joined with "#".
        Dim alltagFullList() As Object
        Dim alltagFullColList() As Object
        Dim tagSections As Object
        Dim alltagSubList() As Object

        ' Holds the sub-template's row descriptors, one per "#"-separated entry. Field 1 of an
        ' entry is its row code, such as 1231 or 1233.
        Dim templateRowList As Object
        Dim sSubNodeTag As Object
        Dim myTagVal As Object
        Dim readedLine As String
        Dim pagestart As Boolean
        Dim bFound As Object
        Dim needNewFile As Boolean
        Dim r As Short
        Dim BackColorCod As Integer
        Dim colorForCellThisYear As Short
        Dim colorForSUBThisYear As Short
        Dim SubIndex As Short
        Dim SubTitleIndex As Short
        Dim rangeRows1233 As String
        Dim lastRowWritten As Integer
        Dim lastUsedRow As Integer
        Dim GroupStartRow As Integer
        Dim newpage As Boolean
        Dim rowIndex As String
        Dim insertrowonfooter As String
        Dim insertrowonheader As String
        Dim ae As Short
        Dim fixedRows1233 As String
        Dim fixedRows1232 As String
        Dim CanAdd As Boolean
        Dim IsFooterRow As Boolean
        Dim IsBodySeen As Boolean
        Dim IsHeaderRow As Boolean
        Dim IsHeaderSeen As Boolean
        Dim OOreportcursubpageaddpage As Boolean
        Dim FirstOfGroupPagePrinted As Boolean
        Dim CurrentRepeatableTitleKey As String
        Dim righe As Integer
        Dim rowStartOffset As Integer
        Dim AvailableRows As Integer
        Dim mergedIndex As Short
        Dim MaxSubIndex As Integer
        Dim subGroupIndex As Integer
        Dim OOreportcurrentSub As Short
        Dim subColumnCounter As Integer
        Dim NomeDellaScheda As String
        Dim stringaTitoloFile As String
        Dim subFor5Counter As Integer
        Dim startrowglobal As Integer
        Dim CurrentRow As Integer
        Dim canaddsub As Boolean
        Dim mysheet As Object
        Dim CurrentABTitleKey As Object
        Dim pagenumbervalue As Short
        Dim pagenumbervalueCieling As Short
        Dim oCursor As Object
        Dim workChar As String
        Dim tmpVAL As Object
        Dim stringaTagXLS As String
        Dim newPageName As String
        Dim sSubNodeColumn As Short
        Dim lunghezza As Integer
        Dim RowBasicColor As Short
        Dim RowColor As Integer
        Dim SubRowIndex As Integer
        Dim bContinue As Boolean
        Dim bs As Short
        Dim BackColorCodTemp As Short
        Dim substring As String
        Dim stringaTemplateSheet As String
        Dim firstRowToRemove As Integer
        Dim startRowCheck As Integer
        Dim rowname As String
        Dim stringaRangeDati As String
        Dim alltagFull As String
        Dim PrevTag As String
        Dim valore As String
        Dim alltag As String
        Dim blankcol As Short
        Dim tmpTAG As String
        Dim CodeTemplate As String
        Dim objControllerTemp As Object
        Dim templateRowIndex As Integer
        Dim controllotipo As Boolean
        Dim sRowForeach As String
        Dim sSubNodeColumnCanc As String
        Dim cm As Short

        ' The controller and frame are kept in module-level fields that the helpers read. They are
        ' refreshed after every prototype reload, because they must belong to the document
        ' currently open.
        objDocController = curWorkbook.getCurrentController()
        objDocFrame = objDocController.getFrame()
        dispatcher = MasterObjServiceManager.createInstance("com.sun.star.frame.DispatchHelper")

        ' Creates the tmp folder under the application directory before varOOClearTempFiles runs,
        ' so that the cleanup always has a folder to work on.
        If ExcelReport_V3.varDirExists(My.Application.Info.DirectoryPath & "/tmp/") = False Then
            MkDir(My.Application.Info.DirectoryPath & "/tmp/")
        End If

        varOOClearTempFiles()

        stringaTitoloFile = NomeDellaPrimaScheda

        'background
        BackColorCod = RGB(0, 0, 0)
        RowColor = RGB(0, 0, 0)
        colorForCellThisYear = RGB(0, 0, 0)
        colorForSUBThisYear = RGB(0, 0, 0)

        pagestart = False
        SubIndex = 1
        canaddsub = False

        ' A value of -1 means no group has been seen yet. While the file is read, it is the index
        ' of the last group; later it is reused as the loop counter over the groups.
        MaxSubIndex = -1
        subGroupIndex = -1
        subColumnCounter = -1

        RowBasicColor = 0

        newpage = True

        CurrentABTitleKey = Nothing
        pagenumbervalue = 0
        pagenumbervalueCieling = 0
        SubTitleIndex = -1
        FirstOfGroupPagePrinted = False

        workChar = NomeDellaPrimaScheda

        ' InStrRev finds the last dot. For "Report.ods" it gives 7, and for a name with no dot it
        ' gives 0.
        lunghezza = InStrRev(workChar, ".")

        'Prendo una pagina del template
        stringaTemplateSheet = varOOGetFirstSheet(curWorkbook)

        templateOOFindCommands(curWorkbook, stringaTemplateSheet)

        ' Inserts the page counter before the extension. Str(1) returns " 1", so Trim is needed:
        ' "Report.ods" with SubIndex 1 becomes "Report1.ods". A name with no dot, or one that
        ' starts with a dot, is used unchanged.
        If lunghezza > 1 And blnOOSingleFileReport = False Then
            NomeDellaScheda = Left(workChar, lunghezza - 1) & Trim(Str(SubIndex)) & Mid(workChar, lunghezza)
        Else
            NomeDellaScheda = workChar
        End If

        '###Finding the start column
        ExcelOOReport_V1.templateSheet = curWorkbook.getSheets().getByName(stringaTemplateSheet)

        StartCodeColumn = 1
        ' "$1221$" marks the top-left corner of the repeat area, and "$1222$" marks its last row
        ' on the first page.
        StartCodeExists = varOOFindTextOnWorksheet(ExcelOOReport_V1.templateSheet, "$1221$")
        EndCodeExists = varOOFindTextOnWorksheet(ExcelOOReport_V1.templateSheet, "$1222$")

        StartCodeRow = 0
        blankcol = 0

        If StartCodeExists Then

            ' The repeat area starts one row below and one column to the right of the "$1221$"
            ' cell, as the helpers report its position.
            StartCodeRow = varOOFindTextRowOnWorksheet(ExcelOOReport_V1.templateSheet, "$1221$")
            StartCodeRow = StartCodeRow + 1

            StartCodeColumn = varOOFindTextColumnOnWorksheet(ExcelOOReport_V1.templateSheet, "$1221$")
            StartCodeColumn = StartCodeColumn + 1

            ' Records the horizontal offset, in UNO units, of the first data column. Sub-template
            ' rows are placed from this offset.
            SubXlsLeftStart = ExcelOOReport_V1.templateSheet.getCellByPosition(StartCodeColumn, 1).Position.x

        End If

        ' GroupStartRow is the row where the next group's rows begin. It moves down after each
        ' group and is reset to 0 on a new page.
        GroupStartRow = StartCodeRow

        'Trovo la fine del rettangolo in cui effettuare il repeat nella prima pagina
        EndCodeRow = 65000
        ' 65000 acts as a sentinel meaning that no end marker was found. The realendrow step below
        ' may replace it.
        If EndCodeExists = True Then
            EndCodeRow = varOOFindTextRowOnWorksheet(ExcelOOReport_V1.templateSheet, "$1222$")
        End If

        LastEndCodeRow = 65000
        ' LastEndCodeExists is not assigned here; its value comes from module-level state.
        If LastEndCodeExists Then
            LastEndCodeRow = varOOFindTextRowOnWorksheet(ExcelOOReport_V1.templateSheet, "$1227$")
        End If

        ' Saves the first page's bounds before StartCodeRow is changed by a page break. The
        ' header-row removal on later pages relies on the saved start row.
        StartCodeRowGlobal = StartCodeRow
        EndCodeRowGlobal = EndCodeRow

        ' "$1227$" can also supply the end row. If it is absent (row 0), realendrow falls back to
        ' EndCodeRow. If it is at row 40 and "$1222$" is absent, EndCodeRow becomes 40 instead of
        ' 65000.
        realendrow = varOOFindTextRowOnWorksheet(ExcelOOReport_V1.templateSheet, "$1227$")

        If realendrow = 0 Then
            realendrow = EndCodeRow
        Else
            If EndCodeRow = 65000 Then
                EndCodeRow = realendrow
            End If
        End If

        ' The data file's first line is always the bitmap name. It is kept globally and passed to
        ' the bitmap helpers below.
        readedLine = LineInput(IndiceDelFileDaCaricare)
        ExcelReport.globalBitmapName = readedLine


        'Prendo le colonne
        alltagFull = ""
        OOreportcurrentSub = 0

        ' Each pass consumes one name/value pair. Every read is guarded by EOF, so a file ending
        ' after a name leaves the value empty.
        Do Until EOF(IndiceDelFileDaCaricare)

            rowname = ""
            If Not EOF(IndiceDelFileDaCaricare) Then
                rowname = LineInput(IndiceDelFileDaCaricare)
            End If

            valore = ""
            If Not EOF(IndiceDelFileDaCaricare) Then
                valore = LineInput(IndiceDelFileDaCaricare)
            End If

            '------------------------------
            '1121 Riga dettaglio
            '1120 Riga definizione
            '------------------------------
            stringaRangeDati = ""

            ' "@" is normalised to "$" so that the tag tests below see names such as "$1128$".
            rowname = Replace(rowname, "@", "$")

            OOreportcursubpageaddpage = False

            ' A "1121" line carries the data-range name and must be followed by a "1120"
            ' definition line. Every 1121 raises the sub counter. A new group starts only when the
            ' trimmed 1120 value differs from the current one.
            If Left(Replace(rowname, "$", ""), 4) = "1121" Then
                'Trovo la riga definizione
                OOreportcurrentSub = OOreportcurrentSub + 1
                stringaRangeDati = valore

                rowname = ""

                If Not EOF(IndiceDelFileDaCaricare) Then
                    rowname = LineInput(IndiceDelFileDaCaricare)
                End If

                valore = ""
                If Not EOF(IndiceDelFileDaCaricare) Then
                    valore = LineInput(IndiceDelFileDaCaricare)
                End If
                rowname = Replace(rowname, "@", "$")


                ' If the 1120 value matches the current definition, or the line after 1121 is not
                ' an 1120 line, no group starts. That second pair is then handled below as an
                ' ordinary tag, tagged with the raised sub number, and the 1121 value itself is
                ' not stored.
                If Left(Replace(rowname, "$", ""), 4) = "1120" Then
                    If Trim(valore) <> Trim(alltagFull) Then
                        OOreportcursubpageaddpage = True
                        alltagFull = valore
                        OOreportcurrentSub = 1
                        RowBasicColor = 0
                    End If
                End If
            End If

            ' This runs once per new group. It stores the previous group's accumulated tags, then
            ' appends a slot for the new group to all three lists.
            If OOreportcursubpageaddpage = True Then
                '---Clean of alltagfull--'
                If alltag <> "" Then
                    ' The tags collected so far belong to the group at MaxSubIndex, so they are
                    ' saved there before the index moves on.
                    If MaxSubIndex > -1 Then
                        alltagSubList(MaxSubIndex) = alltag
                    End If
                End If

                ' From the first group onward, canaddsub stays True, so every later tag goes into
                ' a group string instead of mergedcolumns.
                canaddsub = True

                MaxSubIndex = MaxSubIndex + 1
                subGroupIndex = subGroupIndex + 1
                subColumnCounter = -1


                ' All three arrays are grown together so that one index addresses the range name,
                ' the definition value and the tags of the same group.
                ReDim Preserve alltagFullList(MaxSubIndex)
                ReDim Preserve alltagFullColList(MaxSubIndex)
                ReDim Preserve alltagSubList(MaxSubIndex)

                alltagFullList(MaxSubIndex) = stringaRangeDati

                alltagFullColList(MaxSubIndex) = alltagFull

                alltag = ""
                alltagSubList(MaxSubIndex) = alltag

            End If

            ' Both the definition pair that opened a group and the pair that set
            ' OOreportcursubpageaddpage are kept out of the tag lists.
            If Not OOreportcursubpageaddpage Then

                'Aggiungo le colonne nel tagfull

                'check add column
                Select Case rowname

                    Case "@319@" '$319$ Costi standard o manuali modo bill of materials
                        controllotipo = False
                    Case "$319$" 'Costi standard o manuali modo bill of materials
                        controllotipo = False
                    Case "@1006@", "@1007@", "@1200@", "@1203@", "@1204@", "@1205@", "@99@", "@1100@", "@1149@", "@1150@", "@1020@", "@1021@" 'Compositione
                        controllotipo = False
                    Case "$1006$", "$1007$", "$1200$", "$1203$", "$1204$", "$1205$", "$99$", "$1100$", "$1149$", "$1150$", "$1020$", "$1021$"
                        controllotipo = False

                    Case "@1306@", "@1307@", "@1310@", "@1313@"
                        controllotipo = False
                    Case "$1306$", "$1307$", "$1310$", "$1313$"
                        controllotipo = False

                    'Details cage --> Non lo carico
                    Case "@2001@", "@2002@", "@2003@", "@2004@", "@2005@", "@2006@", "@2007@", "@2008@", "@2009@", "@2010@"
                        controllotipo = False
                    Case "@2011@", "@2012@", "@2013@", "@2014@", "@2015@", "@2016@", "@2017@", "@2018@", "@2019@", "@2020@"
                        controllotipo = False
                    Case "@2021@", "@2022@", "@2023@", "@2024@", "@2025@", "@2026@", "@2027@", "@2028@", "@2029@", "@2030@"
                        controllotipo = False
                    Case "@2031@", "@2032@", "@2033@", "@2034@", "@2035@", "@2036@", "@2037@", "@2038@", "@2039@", "@2040@"
                        controllotipo = False
                    Case "@2041@", "@2042@", "@2043@", "@2044@", "@2045@", "@2046@", "@2047@", "@2048@", "@2049@", "@2050@"
                        controllotipo = False
                    Case "@2051@", "@2052@", "@2053@", "@2054@", "@2055@", "@2056@", "@2057@", "@2058@", "@2059@", "@2060@"
                        controllotipo = False
                    Case "@2061@", "@2062@", "@2063@", "@2064@", "@2065@", "@2066@", "@2067@", "@2068@", "@2069@", "@2070@"
                        controllotipo = False
                    Case "@2071@", "@2072@", "@2073@", "@2074@", "@2075@", "@2076@", "@2077@", "@2078@", "@2079@", "@2080@"
                        controllotipo = False
                    Case "@2081@", "@2082@", "@2083@", "@2084@", "@2085@", "@2086@", "@2087@", "@2088@", "@2089@", "@2090@"
                        controllotipo = False
                    Case "@2091@", "@2092@", "@2093@", "@2094@", "@2095@", "@2096@", "@2097@", "@2098@", "@2099@", "@2100@"
                        controllotipo = False

                    'Details cage --> Non lo carico
                    Case "$2001$", "$2002$", "$2003$", "$2004$", "$2005$", "$2006$", "$2007$", "$2008$", "$2009$", "$2010$"
                        controllotipo = False
                    Case "$2011$", "$2012$", "$2013$", "$2014$", "$2015$", "$2016$", "$2017$", "$2018$", "$2019$", "$2020$"
                        controllotipo = False
                    Case "$2021$", "$2022$", "$2023$", "$2024$", "$2025$", "$2026$", "$2027$", "$2028$", "$2029$", "$2030$"
                        controllotipo = False
                    Case "$2031$", "$2032$", "$2033$", "$2034$", "$2035$", "$2036$", "$2037$", "$2038$", "$2039$", "$2040$"
                        controllotipo = False
                    Case "$2041$", "$2042$", "$2043$", "$2044$", "$2045$", "$2046$", "$2047$", "$2048$", "$2049$", "$2050$"
                        controllotipo = False
                    Case "$2051$", "$2052$", "$2053$", "$2054$", "$2055$", "$2056$", "$2057$", "$2058$", "$2059$", "$2060$"
                        controllotipo = False
                    Case "$2061$", "$2062$", "$2063$", "$2064$", "$2065$", "$2066$", "$2067$", "$2068$", "$2069$", "$2070$"
                        controllotipo = False
                    Case "$2071$", "$2072$", "$2073$", "$2074$", "$2075$", "$2076$", "$2077$", "$2078$", "$2079$", "$2080$"
                        controllotipo = False
                    Case "$2081$", "$2082$", "$2083$", "$2084$", "$2085$", "$2086$", "$2087$", "$2088$", "$2089$", "$2090$"
                        controllotipo = False
                    Case "$2091$", "$2092$", "$2093$", "$2094$", "$2095$", "$2096$", "$2097$", "$2098$", "$2099$", "$2100$"
                        controllotipo = False

                    Case Else
                        controllotipo = True
                End Select


                If Left(Replace(rowname, "@", ""), 4) = "1128" Then
                    controllotipo = False
                End If
                ' The match is on the first four digits after "$" is removed, so any tag starting
                ' with these digits gets flag 0. Flag 0 is later passed as bFound = False.
                If Left(Replace(rowname, "$", ""), 4) = "1128" Then
                    controllotipo = False
                End If
                If Left(Replace(rowname, "@", ""), 4) = "1124" Then
                    controllotipo = False
                End If
                If Left(Replace(rowname, "@", ""), 4) = "1102" Then
                    controllotipo = False
                End If
                'Immagine Ole Left
                If Left(Replace(rowname, "@", ""), 4) = "1162" Then
                    controllotipo = False
                End If
                'Immagine Ole Right
                If Left(Replace(rowname, "@", ""), 4) = "1163" Then
                    controllotipo = False
                End If
                If Left(Replace(rowname, "@", ""), 4) = "1211" Then
                    controllotipo = False
                End If
                If Left(Replace(rowname, "@", ""), 4) = "1212" Then
                    controllotipo = False
                End If
                If Left(Replace(rowname, "@", ""), 4) = "1301" Then
                    controllotipo = False
                End If

                'Immagine Top
                If Left(Replace(rowname, "@", ""), 4) = "1304" Then
                    controllotipo = False
                End If

                'Immagine Bottom
                If Left(Replace(rowname, "@", ""), 4) = "1308" Then
                    controllotipo = False
                End If

                If Left(Replace(rowname, "@", ""), 4) = "1200" Then
                    controllotipo = False
                End If
                If Left(Replace(rowname, "@", ""), 4) = "1203" Then
                    controllotipo = False
                End If
                If Left(Replace(rowname, "@", ""), 4) = "1204" Then
                    controllotipo = False
                End If
                If Left(Replace(rowname, "@", ""), 4) = "1205" Then
                    controllotipo = False
                End If


                ' These prefix tests work like the 1128 test above for 1124, 1102, 1162, 1163,
                ' 1211, 1212, 1301, 1304, 1308 and 1200 to 1205. Because only four characters are
                ' compared, a longer name such as "$12049$" also gets flag 0.
                If Left(Replace(rowname, "$", ""), 4) = "1124" Then
                    controllotipo = False
                End If
                If Left(Replace(rowname, "$", ""), 4) = "1102" Then
                    controllotipo = False
                End If
                If Left(Replace(rowname, "$", ""), 4) = "1162" Then
                    controllotipo = False
                End If
                If Left(Replace(rowname, "$", ""), 4) = "1163" Then
                    controllotipo = False
                End If
                If Left(Replace(rowname, "$", ""), 4) = "1211" Then
                    controllotipo = False
                End If
                If Left(Replace(rowname, "$", ""), 4) = "1212" Then
                    controllotipo = False
                End If
                If Left(Replace(rowname, "$", ""), 4) = "1301" Then
                    controllotipo = False
                End If
                If Left(Replace(rowname, "$", ""), 4) = "1304" Then
                    controllotipo = False
                End If
                If Left(Replace(rowname, "$", ""), 4) = "1308" Then
                    controllotipo = False
                End If
                If Left(Replace(rowname, "$", ""), 4) = "1200" Then
                    controllotipo = False
                End If
                If Left(Replace(rowname, "$", ""), 4) = "1203" Then
                    controllotipo = False
                End If
                If Left(Replace(rowname, "$", ""), 4) = "1204" Then
                    controllotipo = False
                End If
                If Left(Replace(rowname, "$", ""), 4) = "1205" Then
                    controllotipo = False
                End If


                'gestione dell'aggiunta della colonna nella lista'
                If canaddsub = False Then
                    'sottocodice': versione standard'
                    mergedIndex += 1
                    ' Before any group exists, tags are page-level. The first one stored goes into
                    ' mergedcolumns(1), for example "$1010$;ABC;1".
                    ReDim Preserve mergedcolumns(mergedIndex)
                    'Se la tipologia va caricata aggiungo la colonna
                    If controllotipo = True Then
                        mergedcolumns(mergedIndex) = rowname & ";" & valore & ";1"
                    Else
                        mergedcolumns(mergedIndex) = rowname & ";" & valore & ";0"
                    End If

                Else
                    'sottocodice a più colonne'
                    If alltag <> "" Then
                        ' Group tags are separated by "#". This is why later code splits
                        ' alltagSubList entries on "#" first and then on ";".
                        alltag = alltag & "#"
                    End If

                    ' The name is cut to its first four digits, so "$12345$" is stored under
                    ' "1234".
                    rowname = Replace(rowname, "$", "")
                    rowname = Left(rowname, 4)

                    If OOreportcurrentSub = 2 Then
                        substring = ""
                    End If

                    If controllotipo = True Then
                        ' The entry records the sub number in effect. "$1154$" with sub 2, value
                        ' "X" and flag 1 becomes "$1154$/2$;X;1". The "/2$" suffix is what the
                        ' 1233 row test and rowStartOffset read later.
                        alltag = alltag & "$" & rowname & "$/" & OOreportcurrentSub & "$;" & valore & ";1"
                    Else
                        alltag = alltag & "$" & rowname & "$/" & OOreportcurrentSub & "$;" & valore & ";0"
                    End If

                End If
            End If

        Loop


        ' The last group is never followed by another group start, so its tags are saved here.
        If alltag <> "" Then
            If MaxSubIndex > -1 Then
                alltagSubList(MaxSubIndex) = alltag
            End If
        End If


        ExcelOOReport_V1.templateSheet = curWorkbook.getSheets().getByName(stringaTemplateSheet)

        ' Places the bitmap on the first page before any copying, so the TEMPLATE copy made next
        ' already includes it.
        varOOAddBitmapSUM(MasterObjServiceManager, curWorkbook, readedLine)

        ' The untouched first sheet is copied as "TEMPLATE" before the original is renamed. In
        ' single-file mode, each later page is created from this copy.
        curWorkbook.getSheets().copyByName(stringaTemplateSheet, "TEMPLATE", 1)

        ' SubIndex is still 1 here, so the first sheet becomes "Page 1".
        ExcelOOReport_V1.templateSheet.Name = "Page " & SubIndex

        PrevTag = ""


        ' Second phase: writes every group in file order onto the current page and starts a new
        ' page or file when one is needed.
        If MaxSubIndex > -1 And Not IsNothing(alltagFullList) Then
            canaddsub = False

            GroupStartRow = StartCodeRow
            ' The lower bound is 0, so righe is the index of the last group.
            righe = UBound(alltagFullList, 1) - LBound(alltagFullList, 1)


            For MaxSubIndex = 0 To righe
                ' The sub-template's metadata is reloaded only when the range name changes, so
                ' consecutive groups with the same range reuse the values already read.
                If Trim(alltagFullList(MaxSubIndex)) <> Trim(PrevTag) Then
                    ' Each data range has its own template sheet, named with the range name
                    ' wrapped in "$".
                    ExcelOOReport_V1.tempSubtemplateSheet = curWorkbook.getSheets().getByName("$" & alltagFullList(MaxSubIndex) & "$")

                    fixedRows1232 = varOOGetHowManyFixedRows(ExcelOOReport_V1.tempSubtemplateSheet, "$1232$")
                    fixedRows1233 = varOOGetHowManyFixedRows(ExcelOOReport_V1.tempSubtemplateSheet, "$1233$")

                    insertrowonheader = varOOGetHeaderRows(ExcelOOReport_V1.tempSubtemplateSheet, "$1231$")
                    insertrowonfooter = varOOGetFooterRows(ExcelOOReport_V1.tempSubtemplateSheet, "$1231$")

                    rowIndex = varOOGetRangeRows(ExcelOOReport_V1.tempSubtemplateSheet, "$1232$")

                    rangeRows1233 = varOOGetRangeRows(ExcelOOReport_V1.tempSubtemplateSheet, "$1233$")
                    CodeTemplate = varOOGetTemplateRows(ExcelOOReport_V1.tempSubtemplateSheet)
                End If

                ' rowStartOffset ends up as the sub number of the group's last tag. For
                ' "$1154$/1$;A;1#$1155$/3$;B;1", the text after "/" is "3$", which becomes 3.
                ' Entries without "/" or with a non-numeric suffix leave it unchanged.
                tagSections = Split(alltagSubList(MaxSubIndex), "#")
                rowStartOffset = 0

                For Each tmpVAL In tagSections
                    If tmpVAL <> "" Then
                        sSubNodeTag = Split(tmpVAL, ";")

                        If InStr(sSubNodeTag(0), "/") > 0 Then
                            'Prendo il valore a destra della barra'
                            sSubNodeColumn = InStr(sSubNodeTag(0), "/")
                            sSubNodeColumnCanc = Mid(sSubNodeTag(0), sSubNodeColumn + 1, Len(sSubNodeTag(0)) - sSubNodeColumn + 1)
                            sSubNodeColumnCanc = Replace(sSubNodeColumnCanc, "$", "")

                            If IsNumeric(sSubNodeColumnCanc) Then
                                rowStartOffset = sSubNodeColumnCanc
                            End If
                        End If
                    End If
                Next

                ' The rows left before the end marker, measured from where this group would start.
                ' reportOONeedNewFile receives this value.
                AvailableRows = EndCodeRow - GroupStartRow

                ' canaddsub is False for the first group on a page, so a page is never closed
                ' before at least one group has been written on it.
                If canaddsub = True Then
                    If reportOONeedNewFile(curWorkbook, CurrentRepeatableTitleKey, alltagFullList, MaxSubIndex, rowStartOffset, AvailableRows, PrevTag, insertrowonheader, rowIndex, fixedRows1233, insertrowonfooter) = True Then

                        ' Resets the page state. The newpage flag makes header rows print again,
                        ' and GroupStartRow 0 makes the next group start at the top.
                        newpage = True
                        pagestart = False
                        CurrentABTitleKey = Nothing
                        canaddsub = False
                        GroupStartRow = 0

                        newPageName = "Page " & SubIndex

                        ' Page-level tags are written with colour 0 before the page is saved or
                        ' left, so each page gets its own copy of them.
                        For Each sRowForeach In mergedcolumns
                            If InStr(sRowForeach, ";") > 0 Then

                                'prendo il primo valore e lo spezzo sul ;
                                sSubNodeTag = Split(sRowForeach, ";")

                                bFound = True

                                If sSubNodeTag(2) = "0" Then
                                    bFound = False
                                End If

                                '###Write Excel RAN Values into each SubPage/Sheet
                                bContinue = varOOReplaceTextOnWorksheetV3(curWorkbook.getSheets().getByName(newPageName), sSubNodeTag(0), sSubNodeTag(1), 0, bFound)
                            End If
                        Next

                        reportOODeleteCommands(curWorkbook, newPageName)

                        ' Multi-file mode: the finished workbook is cleaned, saved under
                        ' NomeDellaScheda and closed. The prototype is then reopened as the next
                        ' file.
                        If blnOOSingleFileReport = False Then
                            stringaTagXLS = ""

                            varOOClearSheets(curWorkbook)
                            varOOReplaceBlankCodesOnAllWorksheets(curWorkbook)

                            ' The first sheet and cell (1,0) are selected before saving, so the
                            ' file is stored with that selection.
                            curWorkbook.getCurrentController().Select(curWorkbook.getSheets().getByIndex(0))
                            curWorkbook.CurrentController.Select(curWorkbook.getSheets().getByIndex(0).getCellByPosition(1, 0))

                            reportOOSave(desktop, MasterObjServiceManager, curWorkbook, NomeDellaScheda, NomeDellaPrimaScheda, SubIndex)

                            ' After Close, curWorkbook is set to Nothing and then reassigned by
                            ' Loadcomponentfromurl. Because the argument is ByRef, the caller sees
                            ' each new document.
                            curWorkbook.Close(True)
                            curWorkbook = Nothing

                            ' Bridge_GetStruct creates an empty com.sun.star.beans.PropertyValue,
                            ' which is passed to the loader as the "Hidden" option.
                            arguments(0) = MasterObjServiceManager.Bridge_GetStruct("com.sun.star.beans.PropertyValue")
                            arguments(0).Name = "Hidden"
                            arguments(0).Value = False

                            curWorkbook = desktop.Loadcomponentfromurl("file:///" & NomeDelPrototipo, "_blank", 0, arguments)

                            ' The new document's container window is hidden right after loading.
                            oframe = desktop.ActiveFrame
                            owindow = oframe.GetContainerWindow()
                            owindow.setvisible(False)

                            objDocController = curWorkbook.getCurrentController()
                            objDocFrame = objDocController.getFrame()

                            pagestart = False
                            ' Here SubIndex numbers both the file and its page sheet. This call
                            ' does not check blnOOSingleFileReport, unlike the first name
                            ' computation.
                            SubIndex = SubIndex + 1

                            lunghezza = InStrRev(workChar, ".")

                            If lunghezza > 1 Then
                                NomeDellaScheda = Left(workChar, lunghezza - 1) & Trim(Str(SubIndex)) & Mid(workChar, lunghezza)
                            Else
                                NomeDellaScheda = workChar
                            End If


                            ' The reloaded prototype's first sheet is copied as "Page N" at
                            ' position 1, and the groups that follow are written there.
                            stringaTemplateSheet = varOOGetFirstSheet(curWorkbook)
                            curWorkbook.getSheets().copyByName(stringaTemplateSheet, "Page " & SubIndex, 1)

                        End If

                        ' Single-file mode: a new "Page N" sheet is copied from TEMPLATE inside
                        ' the same workbook.
                        If blnOOSingleFileReport = True Then
                            mysheet = curWorkbook.getSheets().getByName("TEMPLATE")

                            objDocController.setActiveSheet(mysheet)

                            SubIndex = SubIndex + 1

                            newPageName = "Page " & SubIndex
                            curWorkbook.getSheets().copyByName("TEMPLATE", newPageName, 1)

                            'Legata allo spostamento
                            firstRowToRemove = StartCodeRow
                            '###End of Destination Page Sheet Preparation###'

                            oCursor = mysheet.createCursor()
                            ' The cursor spans TEMPLATE's used area, which gives the last used row
                            ' to clear on the new page.
                            oCursor.gotoStartOfUsedArea(False)
                            oCursor.gotoEndOfUsedArea(True)

                            rngAddress = oCursor.getRangeAddress()

                            lastUsedRow = rngAddress.endrow

                            mysheet = curWorkbook.getSheets().getByName(newPageName)

                            ' Rows are removed from the bottom up, so each removal leaves the
                            ' indexes of the rows still to be removed unchanged. This empties the
                            ' page from StartCodeRow downward.
                            For subFor5Counter = lastUsedRow To firstRowToRemove Step -1
                                mysheet.getRows().removeByIndex(subFor5Counter, 1)
                            Next

                            ' Later pages in single-file mode have no fixed header block of their
                            ' own.
                            StartCodeRow = 0
                        End If

                        newPageName = "Page " & SubIndex

                        mysheet = curWorkbook.getSheets().getByName(newPageName)

                        ' Unless the header is limited to the first page, the new page loses its
                        ' top StartCodeRowGlobal rows and the shapes in them. The page then starts
                        ' at row 0.
                        If blnOOPrintHeaderOnlyFirstPage = False Then
                            If pagestart = False Then
                                If StartCodeRow >= 0 Then
                                    varOODeleteShapesInRange(curWorkbook, mysheet, 0, StartCodeRowGlobal)

                                    ' Devo Eliminare dalla riga 0 tutte le righe fino a StartCodeRowGlobal
                                    If StartCodeRowGlobal > 0 Then
                                        mysheet.Rows.removeByIndex(0, StartCodeRowGlobal)
                                    End If

                                    ' StartCodeRow is raised from 0 to 1. It is also the first row
                                    ' removed at the next single-file page break.
                                    If StartCodeRow = 0 Then
                                        StartCodeRow = 1
                                    End If

                                    GroupStartRow = 0
                                    pagestart = True
                                End If
                            End If
                        End If

                        newPageName = "Page " & SubIndex

                        ' When blnOOBitmapOnlyFirstPage is False, the pictures on the new page are
                        ' deleted. Otherwise the bitmap is placed either at the configured
                        ' insertion point and size, or with varOOAddBitmapSUM.
                        If blnOOBitmapOnlyFirstPage = False Then
                            varOODeletePicture(curWorkbook, newPageName)
                        Else
                            If blnOOBitmapInsertPoint = True Then
                                varOOInsertBitmap(curWorkbook, curWorkbook.Sheets(newPageName), rowOOBitmapInsertPoint, colOOBitmapInsertPoint, widthOOBitmapInsert, heightOOBitmapInsert, readedLine)
                            Else
                                varOOAddBitmapSUM(MasterObjServiceManager, curWorkbook, readedLine)
                            End If
                        End If

                        ' Clearing the repeat key makes the next group print its header rows on
                        ' the new page, even if its range name has not changed.
                        CurrentRepeatableTitleKey = ""

                        startrowglobal = GroupStartRow
                        canaddsub = False
                    End If
                End If


                ' On the first group of a page, the write position starts at GroupStartRow.
                If canaddsub = False Then
                    startrowglobal = GroupStartRow
                    CurrentRow = -1
                    SubRowIndex = 1

                    canaddsub = True
                End If

                templateRowIndex = -1
                SubRowIndex = 1

                ' Each group walks the template rows from the start and writes only the rows that
                ' the rules below allow.
                templateRowList = Split(CodeTemplate, "#")

                sSubNodeTag = Split(alltagSubList(MaxSubIndex), "#")

                startRowCheck = startrowglobal

                If startRowCheck <= 0 Then
                    startRowCheck = 1
                End If

                IsHeaderSeen = False
                IsBodySeen = False

                ' This is the overflow check for the whole group. Footer rows repeat the check
                ' with the space actually left.
                needNewFile = reportOONeedNewFile(curWorkbook, CurrentRepeatableTitleKey, alltagFullList, MaxSubIndex, rowStartOffset, AvailableRows, PrevTag, insertrowonheader, rowIndex, fixedRows1233, insertrowonfooter)

                ' The loop ends when the write position passes EndCodeRow or when every template
                ' row has been considered.
                While startrowglobal <= EndCodeRow
                    'Always Increase columns
                    CurrentRow = CurrentRow + 1
                    templateRowIndex = templateRowIndex + 1

                    If templateRowIndex > UBound(templateRowList, 1) Then
                        Exit While
                    End If

                    ' Field 1 is the row code. For a 1233 row, field 2 is the sub number it needs.
                    sRowForeachList = Split(templateRowList(templateRowIndex), ";")

                    ' Rows with any other code are always written. Only 1231 and 1233 rows are
                    ' filtered.
                    CanAdd = True

                    ' A 1231 row met before any other row is a header row (IsHeaderRow). Once a
                    ' non-1231 row has followed a header, every later 1231 row is a footer row
                    ' (IsFooterRow). IsHeaderSeen and IsBodySeen are reset for each group, so this
                    ' split is made again per group.
                    If sRowForeachList(1) <> "1231" Then
                        If IsHeaderSeen = True Then
                            IsBodySeen = True
                        End If
                    End If
                    ' IsBodySeen è quello per aggiungere le celle vuote'

                    If sRowForeachList(1) = "1231" Then
                        IsHeaderRow = True
                        IsFooterRow = False

                        If IsBodySeen = True Then
                            IsHeaderRow = False
                            IsFooterRow = True
                        End If

                        CanAdd = False

                        ' IsHeaderRow e IsFooterRow, IsFooterRow è cella zebrata del dettaglio Ao'

                        If IsHeaderRow = True Then
                            IsHeaderSeen = True

                            ' Header rows are written at the top of a new page, or when the range
                            ' name differs from the previous group on the same page.
                            If blnOOHeaderOnlyInFirstPage = False Then
                                If newpage = True Then
                                    CanAdd = True
                                Else
                                    If CurrentRepeatableTitleKey <> alltagFullList(MaxSubIndex) Then
                                        CanAdd = True
                                    End If
                                End If
                            End If
                        End If

                        If IsFooterRow = True Then
                            ' A footer closes a run of groups. It is written when the next group
                            ' has a different range name, after the last group, or when the page
                            ' is about to overflow.
                            If MaxSubIndex < UBound(alltagFullList, 1) Then
                                ' sub header group function
                                If alltagFullList(MaxSubIndex) <> alltagFullList(MaxSubIndex + 1) Then
                                    CanAdd = True
                                End If
                            Else
                                CanAdd = True
                            End If

                            ' Uses the rows that are really left (EndCodeRow - startrowglobal)
                            ' rather than the group's starting estimate.
                            needNewFile = reportOONeedNewFile(curWorkbook, CurrentRepeatableTitleKey, alltagFullList, MaxSubIndex, rowStartOffset, EndCodeRow - startrowglobal, PrevTag, insertrowonheader, rowIndex, fixedRows1233, insertrowonfooter)

                            If needNewFile = True Then
                                CanAdd = True
                            End If

                        End If
                    End If

                    ' Sub pagina dalla colonna n°'
                    If sRowForeachList(1) = "1233" Then
                        CanAdd = False
                        ' Agguingo una forzatura'
                        If InStr(alltagSubList(MaxSubIndex), "/" & sRowForeachList(2) & "$") > 0 Then
                            CanAdd = True
                        End If
                    End If

                    If CanAdd Then

                        ' The row is either copied straight onto the page sheet, or built in a
                        ' temporary sub-template. The tag replacement below targets "TEMPSUBOO" in
                        ' that second case.
                        If blnOOCopyPasteCreationMethod Then
                            varOOCopyPaste(curWorkbook, alltagFullList, MaxSubIndex, sRowForeachList, SubIndex, newPageName, StartCodeColumn, startrowglobal)
                        Else
                            varOOCreateTempSubTemplate(MasterObjServiceManager, curWorkbook, objControllerTemp, alltagFullList, MaxSubIndex, sRowForeachList, SubIndex, newPageName, StartCodeColumn, SubRowIndex)
                        End If

                        ' Both counters move only when a row is actually written, so the rows that
                        ' are skipped leave no gaps.
                        SubRowIndex = SubRowIndex + 1
                        startrowglobal = startrowglobal + 1
                    End If

                    ' limite della riga seguente
                    lastRowWritten = startrowglobal - 1

                    '--------------------------------------------------
                End While

                ' Only the first group after a page break counts as being on a new page.
                newpage = False

                ' Colours reset to black (0) for each group, so a 1128 colour never carries over
                ' into the next group.
                BackColorCod = RGB(0, 0, 0)
                colorForCellThisYear = RGB(0, 0, 0)
                colorForSUBThisYear = RGB(0, 0, 0)


                'Now Replace all Codes of any Sheet for a specific Page/Sheetname
                sSubNodeTag = Split(alltagSubList(MaxSubIndex), "#")

                ' A group with no tags leaves an empty entry, which is skipped.
                For Each sRowForeach In sSubNodeTag
                    If CStr(sRowForeach) = "" Then Continue For

                    ' Each entry has three fields: tag, value and flag. The tag still carries its
                    ' sub suffix, for example "$1154$/2$".
                    myTagVal = Split(sRowForeach, ";")

                    ' Tag "$1128$/1$" gives "1128" here. Its value must read "RGB(r,g,b)", and the
                    ' three parts are split on ",". The colour applies only to tags after it in
                    ' the same group, because it is reset to black for each group. The parts go in
                    ' reverse order, as in varOOFindRealRowColor, since UNO reads a colour as 0xRRGGBB.
                    If Mid(myTagVal(0), 2, 4) = "1128" Then
                        ' A value of "RGB(10,20,30)" becomes "10,20,30" and is then split into
                        ' three parts.
                        tmpTAG = Replace(Replace(myTagVal(1), ")", ""), "RGB(", "")
                        colorParts = Split(tmpTAG, ",")

                        BackColorCod = RGB(colorParts(2), colorParts(1), colorParts(0))
                    End If

                    'modifica: duplicate colour'
                    RowColor = BackColorCod

                    ' For 1154 and 1155 tags, the colour comes from varOOFindRealRowColor, which
                    ' reads the group's whole tag string, and not from the current 1128 colour.
                    If Mid(myTagVal(0), 2, 4) = "1154" Then
                        RowColor = varOOFindRealRowColor(myTagVal(0), alltagSubList(MaxSubIndex))
                    End If

                    If Mid(myTagVal(0), 2, 4) = "1155" Then
                        RowColor = varOOFindRealRowColor(myTagVal(0), alltagSubList(MaxSubIndex))
                    End If

                    ' Flag "0" from the reading phase becomes bFound = False.
                    bFound = True
                    If myTagVal(2) = "0" Then
                        bFound = False
                    End If

                    newPageName = "Page " & SubIndex

                    ' Replacement repeats while the helper returns True, so every occurrence of
                    ' the tag on the target sheet is handled.
                    Do
                        If blnOOCopyPasteCreationMethod Then
                            bContinue = varOOReplaceTextOnWorksheetV3(curWorkbook.getSheets().getByName(newPageName), myTagVal(0), myTagVal(1), RowColor, bFound)
                        Else
                            bContinue = varOOReplaceTextOnWorksheetV3(curWorkbook.getSheets().getByName("TEMPSUBOO"), myTagVal(0), myTagVal(1), RowColor, bFound)
                        End If
                    Loop While bContinue
                Next

                ' The next group starts directly below the rows this group wrote.
                GroupStartRow = startrowglobal
                canaddsub = True

                ' Recording the range name stops the next group with the same name from repeating
                ' the header on this page.
                CurrentRepeatableTitleKey = alltagFullList(MaxSubIndex)
                stringaTagXLS = stringaTagXLS & "!" & alltagFullList(MaxSubIndex) & "!"

                ' Kept trimmed so that the next group's comparison ignores surrounding spaces.
                PrevTag = Trim(alltagFullList(MaxSubIndex))
            Next
        End If

        ' After the last group, SubIndex still names the final page, which now receives the
        ' page-level tags.
        newPageName = "Page " & SubIndex

        'Now Replace all Codes of any Sheet for a specific Page/Sheetname
        For Each sRowForeach In mergedcolumns
            ' Same pass as at a page break: each "tag;value;flag" entry is written with colour 0,
            ' and slot 0 is skipped because it has no ";".
            If InStr(sRowForeach, ";") > 0 Then
                'prendo il primo valore e lo spezzo sul ;
                sSubNodeTag = Split(sRowForeach, ";")

                bFound = True

                If sSubNodeTag(2) = "0" Then
                    bFound = False
                End If

                '###Write Excel RAN Values into each SubPage/Sheet
                bContinue = varOOReplaceTextOnWorksheetV3(curWorkbook.getSheets().getByName(newPageName), sSubNodeTag(0), sSubNodeTag(1), 0, bFound)
            End If
        Next

        ' Once its tags are filled, the final page goes through the same cleanup as a page closed
        ' at a break.
        reportOODeleteCommands(curWorkbook, newPageName)

        varOOClearSheets(curWorkbook)

        ' Which blank-code pass runs depends on the ExcelReport_V3 flags, not the OO ones. Only
        ' one case limits the pass to the first sheet.
        If ExcelReport_V3.blnXLSCopyPasteCreationMethod Then
            varOOReplaceBlankCodesOnAllWorksheets(curWorkbook)
        Else
            If ExcelReport_V3.blnXLSHeaderOnlyInFirstPage = False Then
                varOOReplaceBlankCodesOnWorksheet(curWorkbook, curWorkbook.getSheets().getByIndex(0))
            Else
                varOOReplaceBlankCodesOnAllWorksheets(curWorkbook)
            End If
        End If

        ' Sheets are sorted before saving, after all the "Page N" sheets have been created.
        varOOSortSheets(curWorkbook)

        ' Selects sheet 0 and its cell (1,0) so that the saved file opens there.
        curWorkbook.getCurrentController().Select(curWorkbook.getSheets().getByIndex(0))
        curWorkbook.CurrentController.Select(curWorkbook.getSheets().getByIndex(0).getCellByPosition(1, 0))

        ' The last file is saved with the final SubIndex. In multi-file mode, its name was already
        ' computed at the last page break.
        reportOOSave(desktop, MasterObjServiceManager, curWorkbook, NomeDellaScheda, NomeDellaPrimaScheda, SubIndex)

        ' Returns the document that was just saved, which is the same object the caller's ByRef
        ' variable now points to.
        Return curWorkbook

ErrorHandler:

        ' Logs the error number, description, line and function name. No cleanup runs, so any
        ' workbook opened here stays open.
        CreazioneScheda.WriteErrorLog(CStr(Err.Number), Err.Description, CStr(Erl), "OOCalc_CaricaFileEdAggiorna_V3")
        ' Leaves without assigning a result, so the function returns Nothing.
        Exit Function

    End Function


End Module
