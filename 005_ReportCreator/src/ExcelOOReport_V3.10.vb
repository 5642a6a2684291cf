Imports Microsoft.Office.Interop
Imports System.Reflection
Imports System.Runtime.InteropServices
Imports System.IO

Partial Module ExcelOOReport_V3
    ''' <summary>
    ''' Fills the template workbook from the open data file, group by group. It starts a new page,
    ''' or a new file, when a group does not fit. curWorkbook is ByRef because a new file replaces
    ''' it. It returns the last workbook, or Nothing after an error.
    ''' </summary>
    Function OOCalc_CaricaFileEdAggiorna_V3(ByRef MasterObjServiceManager As Object, ByRef desktop As Object, ByRef oframe As Object, ByRef owindow As Object, ByRef curWorkbook As Object, ByVal IndiceDelFileDaCaricare As Short, ByVal NomeDelPrototipo As String, ByVal NomeDellaPrimaScheda As String) As Object
        ' Any failure jumps to the handler. The workbook is then left unsaved, and the function
        ' returns Nothing.
        On Error GoTo ErrorHandler

        Dim rngAddress As Object
        Dim arguments(0) As Object
        Dim sRowForeachList As Object
        Dim sSubPageListCielingI() As String
        Dim mergedcolumns() As Object
        Dim alltagFullList() As Object
        Dim alltagFullColList() As Object
        Dim subFor3RowName As Object
        Dim alltagSubList() As Object

        Dim templateRowList As Object
        Dim sSubNodeTag As Object
        Dim subFor3RowNumber As Object
        Dim readedLine As String
        Dim pagestart As Boolean
        Dim OkMerge As Object
        Dim needNewFile As Boolean
        Dim r As Short
        Dim BackColorCod As Short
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
        Dim Flag4 As Boolean
        Dim Flag2 As Boolean
        Dim Flag3 As Boolean
        Dim Flag1 As Boolean
        Dim OOreportcursubpageaddpage As Boolean
        Dim FirstOfGroupPagePrinted As Boolean
        Dim CurrentRepeatableTitleKey As String
        Dim righe As Integer
        Dim rowStartOffset As Integer
        Dim CheckDisp As Integer
        Dim mergedIndex As Short
        Dim MaxSubIndex As Integer
        Dim subGroupIndex As Integer
        Dim OOreportcurrentSub As Short
        Dim subColumnCounter As Integer
        Dim CurrentPageSheetName_OO As String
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
        Dim subForeachChar As Object
        Dim stringaTagXLS As String
        Dim strSubPageListCielingI As String
        Dim sSubNodeColumn As Short
        Dim lunghezza As Integer
        Dim RowBasicColor As Short
        Dim RowColor As Short
        Dim subFor3Counter As Integer
        Dim colorOk As Boolean
        Dim bs As Short
        Dim BackColorCodTemp As Short
        Dim substring As String
        Dim stringaTemplateSheet As String
        Dim firstRowToRemove As Integer
        Dim startRowCheck As Integer
        Dim rowname As String
        Dim stringaRangeDati As String
        Dim alltagFull As String
        Dim stringaFindRowsList As String
        Dim valore As String
        Dim alltag As String
        Dim blankcol As Short
        Dim dateTemp As String
        Dim SheetNamePage_OO As String
        Dim objControllerTemp As Object
        Dim templateRowIndex As Integer
        Dim controllotipo As Boolean
        Dim sRowForeach As String
        Dim sSubNodeColumnCanc As String
        Dim cm As Short

        objDocController = curWorkbook.getCurrentController()
        objDocFrame = objDocController.getFrame()
        dispatcher = MasterObjServiceManager.createInstance("com.sun.star.frame.DispatchHelper")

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

        lunghezza = InStrRev(workChar, ".")

        'Prendo una pagina del template
        stringaTemplateSheet = varOOGetFirstSheet(curWorkbook)

        templateOOFindCommands(curWorkbook, stringaTemplateSheet)

        If lunghezza > 1 And blnOOSingleFileReport = False Then
            ' A page number goes in front of the extension. Example: "Report.ods" with SubIndex 1
            ' becomes "Report1.ods". A name with no dot, or a dot in first position, is used as
            ' is.
            CurrentPageSheetName_OO = Left(workChar, lunghezza - 1) & Trim(Str(SubIndex)) & Mid(workChar, lunghezza)
        Else
            CurrentPageSheetName_OO = workChar
        End If

        '###Finding the start column
        ExcelOOReport_V1.templateSheet = curWorkbook.getSheets().getByName(stringaTemplateSheet)

        StartCodeColumn = 1
        StartCodeExists = varOOFindTextOnWorksheet(ExcelOOReport_V1.templateSheet, "$1221$")
        EndCodeExists = varOOFindTextOnWorksheet(ExcelOOReport_V1.templateSheet, "$1222$")

        StartCodeRow = 0
        blankcol = 0

        If StartCodeExists Then

            StartCodeRow = varOOFindTextRowOnWorksheet(ExcelOOReport_V1.templateSheet, "$1221$")
            ' Filling starts one row below and one column right of the "$1221$" marker. Without
            ' the marker, the row is 0 and the column is 1.
            StartCodeRow = StartCodeRow + 1

            StartCodeColumn = varOOFindTextColumnOnWorksheet(ExcelOOReport_V1.templateSheet, "$1221$")
            StartCodeColumn = StartCodeColumn + 1

            SubXlsLeftStart = ExcelOOReport_V1.templateSheet.getCellByPosition(StartCodeColumn, 1).Position.x

        End If

        GroupStartRow = StartCodeRow

        'Trovo la fine del rettangolo in cui effettuare il repeat nella prima pagina
        EndCodeRow = 65000
        ' 65000 stands for "no end marker", so writing is bounded only by the template rows.
        If EndCodeExists = True Then
            EndCodeRow = varOOFindTextRowOnWorksheet(ExcelOOReport_V1.templateSheet, "$1222$")
        End If

        LastEndCodeRow = 65000
        If LastEndCodeExists Then
            LastEndCodeRow = varOOFindTextRowOnWorksheet(ExcelOOReport_V1.templateSheet, "$1227$")
        End If

        StartCodeRowGlobal = StartCodeRow
        EndCodeRowGlobal = EndCodeRow

        realendrow = varOOFindTextRowOnWorksheet(ExcelOOReport_V1.templateSheet, "$1227$")

        ' If "$1227$" is absent (row 0), realendrow falls back to EndCodeRow. If it is present and
        ' "$1222$" was not found, "$1227$" becomes the end row.
        If realendrow = 0 Then
            realendrow = EndCodeRow
        Else
            If EndCodeRow = 65000 Then
                EndCodeRow = realendrow
            End If
        End If

        ' The first data line names the bitmap. It is used again whenever a page re-adds its
        ' picture.
        readedLine = LineInput(IndiceDelFileDaCaricare)
        ExcelReport.globalBitmapName = readedLine


        'Prendo le colonne
        alltagFull = ""
        OOreportcurrentSub = 0

        ' Records come as line pairs: tag, then value. A tag on the last line gets an empty value.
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

            ' "@" and "$" tag delimiters are treated alike from here on.
            rowname = Replace(rowname, "@", "$")

            OOreportcursubpageaddpage = False

            ' A "1121" record opens a detail row, and its value names the sub-template sheet,
            ' looked up later as "$name$". The next record is expected to be "1120", the
            ' definition. A new group starts only when that definition differs from the current
            ' one. An equal definition keeps the group and raises OOreportcurrentSub, so its
            ' records become sub-column 2, 3, and so on.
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


                ' When the definition repeats, this 1120 record is not consumed here. It falls
                ' through and is stored as an ordinary tag of the current group.
                If Left(Replace(rowname, "$", ""), 4) = "1120" Then
                    If Trim(valore) <> Trim(alltagFull) Then
                        OOreportcursubpageaddpage = True
                        alltagFull = valore
                        OOreportcurrentSub = 1
                        RowBasicColor = 0
                    End If
                End If
            End If

            If OOreportcursubpageaddpage = True Then
                '---Clean of alltagfull--'
                If alltag <> "" Then
                    ' The previous group's collected tags are stored before the index moves on to
                    ' the new group.
                    If MaxSubIndex > -1 Then
                        alltagSubList(MaxSubIndex) = alltag
                    End If
                End If

                canaddsub = True

                MaxSubIndex = MaxSubIndex + 1
                subGroupIndex = subGroupIndex + 1
                subColumnCounter = -1


                ' The three arrays grow together, and one index refers to one group in all of
                ' them: sub-template name, definition and "#"-joined tags.
                ReDim Preserve alltagFullList(MaxSubIndex)
                ReDim Preserve alltagFullColList(MaxSubIndex)
                ReDim Preserve alltagSubList(MaxSubIndex)

                alltagFullList(MaxSubIndex) = stringaRangeDati

                alltagFullColList(MaxSubIndex) = alltagFull

                alltag = ""
                alltagSubList(MaxSubIndex) = alltag

            End If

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
                ' with these digits gets flag 0. Flag 0 is later passed as OkMerge = False.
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
                    ' mergedIndex is raised before use, so slot 0 is never filled. The InStr(";")
                    ' test in the loops below skips it.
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
                        alltag = alltag & "#"
                    End If

                    ' The tag is cut to its first four characters after "$" is removed, then
                    ' rebuilt with the sub-column. Example: "$1154$" with value "x" in sub-column
                    ' 2 becomes "$1154$/2$;x;1". Values must not contain ";" or "#", or the later
                    ' Split calls shift the fields.
                    rowname = Replace(rowname, "$", "")
                    rowname = Left(rowname, 4)

                    If OOreportcurrentSub = 2 Then
                        substring = ""
                    End If

                    If controllotipo = True Then
                        alltag = alltag & "$" & rowname & "$/" & OOreportcurrentSub & "$;" & valore & ";1"
                    Else
                        alltag = alltag & "$" & rowname & "$/" & OOreportcurrentSub & "$;" & valore & ";0"
                    End If

                End If
            End If

        Loop


        ' The last group has no following group to trigger the store, so its tags are saved here.
        If alltag <> "" Then
            If MaxSubIndex > -1 Then
                alltagSubList(MaxSubIndex) = alltag
            End If
        End If


        ExcelOOReport_V1.templateSheet = curWorkbook.getSheets().getByName(stringaTemplateSheet)

        varOOAddBitmapSUM(MasterObjServiceManager, curWorkbook, readedLine)

        ' The untouched template is kept as "TEMPLATE" before the original sheet is renamed and
        ' filled. Single-file paging copies later pages from it.
        curWorkbook.getSheets().copyByName(stringaTemplateSheet, "TEMPLATE", 1)

        ExcelOOReport_V1.templateSheet.Name = "Page " & SubIndex

        stringaFindRowsList = ""


        If MaxSubIndex > -1 And Not IsNothing(alltagFullList) Then
            canaddsub = False

            GroupStartRow = StartCodeRow
            righe = UBound(alltagFullList, 1) - LBound(alltagFullList, 1)


            For MaxSubIndex = 0 To righe
                ' Sub-template metrics are read again only when the template name differs from the
                ' previous group's. Consecutive groups sharing a template reuse the values already
                ' read.
                If Trim(alltagFullList(MaxSubIndex)) <> Trim(stringaFindRowsList) Then
                    ExcelOOReport_V1.tempSubtemplateSheet = curWorkbook.getSheets().getByName("$" & alltagFullList(MaxSubIndex) & "$")

                    fixedRows1232 = varOOGetHowManyFixedRows(ExcelOOReport_V1.tempSubtemplateSheet, "$1232$")
                    fixedRows1233 = varOOGetHowManyFixedRows(ExcelOOReport_V1.tempSubtemplateSheet, "$1233$")

                    insertrowonheader = varOOGetHeaderRows(ExcelOOReport_V1.tempSubtemplateSheet, "$1231$")
                    insertrowonfooter = varOOGetFooterRows(ExcelOOReport_V1.tempSubtemplateSheet, "$1231$")

                    rowIndex = varOOGetRangeRows(ExcelOOReport_V1.tempSubtemplateSheet, "$1232$")

                    rangeRows1233 = varOOGetRangeRows(ExcelOOReport_V1.tempSubtemplateSheet, "$1233$")
                    SheetNamePage_OO = varOOGetTemplateRows(ExcelOOReport_V1.tempSubtemplateSheet)
                End If

                subFor3RowName = Split(alltagSubList(MaxSubIndex), "#")
                rowStartOffset = 0

                ' rowStartOffset ends as the number after "/" in the last tag of the group.
                ' Example: "$1154$/1$;a;1#$1155$/2$;b;0" gives 2.
                For Each subForeachChar In subFor3RowName
                    If subForeachChar <> "" Then
                        sSubNodeTag = Split(subForeachChar, ";")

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

                ' This is the number of rows left for the group. Example: EndCodeRow 40 and
                ' GroupStartRow 12 leave 28.
                CheckDisp = EndCodeRow - GroupStartRow

                ' canaddsub is False only before the very first group, so that group is placed on
                ' Page 1 without a fit check. Every later group is tested against the rows left on
                ' the page.
                If canaddsub = True Then
                    If reportOONeedNewFile(curWorkbook, CurrentRepeatableTitleKey, alltagFullList, MaxSubIndex, rowStartOffset, CheckDisp, stringaFindRowsList, insertrowonheader, rowIndex, fixedRows1233, insertrowonfooter) = True Then

                        newpage = True
                        pagestart = False
                        CurrentABTitleKey = Nothing
                        canaddsub = False
                        GroupStartRow = 0

                        strSubPageListCielingI = "Page " & SubIndex

                        ' Before the page is closed, the page-level tags (records read before the
                        ' first group) are written into it with colour 0. Each finished page gets
                        ' them, and the final page gets them again after the loop.
                        For Each sRowForeach In mergedcolumns
                            If InStr(sRowForeach, ";") > 0 Then

                                'prendo il primo valore e lo spezzo sul ;
                                sSubNodeTag = Split(sRowForeach, ";")

                                OkMerge = True

                                If sSubNodeTag(2) = "0" Then
                                    OkMerge = False
                                End If

                                '###Write Excel RAN Values into each SubPage/Sheet
                                colorOk = varOOReplaceTextOnWorksheetV3(curWorkbook.getSheets().getByName(strSubPageListCielingI), sSubNodeTag(0), sSubNodeTag(1), 0, OkMerge)
                            End If
                        Next

                        reportOODeleteCommands(curWorkbook, strSubPageListCielingI)

                        If blnOOSingleFileReport = False Then
                            stringaTagXLS = ""

                            varOOClearSheets(curWorkbook)
                            varOOReplaceBlankCodesOnAllWorksheets(curWorkbook)

                            curWorkbook.getCurrentController().Select(curWorkbook.getSheets().getByIndex(0))
                            curWorkbook.CurrentController.Select(curWorkbook.getSheets().getByIndex(0).getCellByPosition(1, 0))

                            reportOOSave(desktop, MasterObjServiceManager, curWorkbook, CurrentPageSheetName_OO, NomeDellaPrimaScheda, SubIndex)

                            ' curWorkbook is ByRef, so from here on the caller's reference points
                            ' to the newly loaded prototype.
                            curWorkbook.Close(True)
                            curWorkbook = Nothing

                            arguments(0) = MasterObjServiceManager.Bridge_GetStruct("com.sun.star.beans.PropertyValue")
                            arguments(0).Name = "Hidden"
                            arguments(0).Value = False

                            curWorkbook = desktop.Loadcomponentfromurl("file:///" & NomeDelPrototipo, "_blank", 0, arguments)

                            oframe = desktop.ActiveFrame
                            owindow = oframe.GetContainerWindow()
                            owindow.setvisible(False)

                            objDocController = curWorkbook.getCurrentController()
                            objDocFrame = objDocController.getFrame()

                            pagestart = False
                            SubIndex = SubIndex + 1

                            lunghezza = InStrRev(workChar, ".")

                            If lunghezza > 1 Then
                                CurrentPageSheetName_OO = Left(workChar, lunghezza - 1) & Trim(Str(SubIndex)) & Mid(workChar, lunghezza)
                            Else
                                CurrentPageSheetName_OO = workChar
                            End If


                            stringaTemplateSheet = varOOGetFirstSheet(curWorkbook)
                            ' The prototype's first sheet is copied as the new "Page n" at
                            ' position 1. This is the sheet the next groups fill.
                            curWorkbook.getSheets().copyByName(stringaTemplateSheet, "Page " & SubIndex, 1)

                        End If

                        If blnOOSingleFileReport = True Then
                            mysheet = curWorkbook.getSheets().getByName("TEMPLATE")

                            objDocController.setActiveSheet(mysheet)

                            SubIndex = SubIndex + 1

                            strSubPageListCielingI = "Page " & SubIndex
                            curWorkbook.getSheets().copyByName("TEMPLATE", strSubPageListCielingI, 1)

                            'Legata allo spostamento
                            firstRowToRemove = StartCodeRow
                            '###End of Destination Page Sheet Preparation###'

                            oCursor = mysheet.createCursor()
                            oCursor.gotoStartOfUsedArea(False)
                            oCursor.gotoEndOfUsedArea(True)

                            rngAddress = oCursor.getRangeAddress()

                            lastUsedRow = rngAddress.endrow

                            mysheet = curWorkbook.getSheets().getByName(strSubPageListCielingI)

                            ' Rows are removed from the bottom up so each removal does not shift
                            ' the rows still to be removed. Only the rows above StartCodeRow
                            ' survive on the new page.
                            For subFor5Counter = lastUsedRow To firstRowToRemove Step -1
                                mysheet.getRows().removeByIndex(subFor5Counter, 1)
                            Next

                            StartCodeRow = 0
                        End If

                        strSubPageListCielingI = "Page " & SubIndex

                        mysheet = curWorkbook.getSheets().getByName(strSubPageListCielingI)

                        If blnOOPrintHeaderOnlyFirstPage = False Then
                            If pagestart = False Then
                                If StartCodeRow >= 0 Then
                                    varOODeleteShapesInRange(curWorkbook, mysheet, 0, StartCodeRowGlobal)

                                    ' Devo Eliminare dalla riga 0 tutte le righe fino a StartCodeRowGlobal
                                    If StartCodeRowGlobal >= 0 Then
                                        ' With StartCodeRowGlobal rows removed from the top, the
                                        ' new page's groups start at row 0.
                                        mysheet.Rows.removeByIndex(0, StartCodeRowGlobal)
                                    End If

                                    If StartCodeRow = 0 Then
                                        StartCodeRow = 1
                                    End If

                                    GroupStartRow = 0
                                    pagestart = True
                                End If
                            End If
                        End If

                        strSubPageListCielingI = "Page " & SubIndex

                        ' Unless pictures stay on the first page only, they are removed from each
                        ' new page. Otherwise the bitmap is placed again, either at the insert
                        ' point or through varOOAddBitmapSUM.
                        If blnOOBitmapOnlyFirstPage = False Then
                            varOODeletePicture(curWorkbook, strSubPageListCielingI)
                        Else
                            If blnOOBitmapInsertPoint = True Then
                                varOOInsertBitmap(curWorkbook, curWorkbook.Sheets(strSubPageListCielingI), bs, r, cm, ae, readedLine)
                            Else
                                varOOAddBitmapSUM(MasterObjServiceManager, curWorkbook, readedLine)
                            End If
                        End If

                        ' Clearing the key makes the first group on the new page write its header
                        ' again.
                        CurrentRepeatableTitleKey = ""

                        startrowglobal = GroupStartRow
                        canaddsub = False
                    End If
                End If


                If canaddsub = False Then
                    startrowglobal = GroupStartRow
                    CurrentRow = -1
                    subFor3Counter = 1

                    canaddsub = True
                End If

                templateRowIndex = -1
                subFor3Counter = 1

                templateRowList = Split(SheetNamePage_OO, "#")

                sSubNodeTag = Split(alltagSubList(MaxSubIndex), "#")

                startRowCheck = startrowglobal

                If startRowCheck <= 0 Then
                    startRowCheck = 1
                End If

                Flag1 = False
                Flag2 = False

                needNewFile = reportOONeedNewFile(curWorkbook, CurrentRepeatableTitleKey, alltagFullList, MaxSubIndex, rowStartOffset, CheckDisp, stringaFindRowsList, insertrowonheader, rowIndex, fixedRows1233, insertrowonfooter)

                ' Rows past EndCodeRow are not written. The loop also ends when the template row
                ' list is used up.
                While startrowglobal <= EndCodeRow
                    'Always Increase columns
                    CurrentRow = CurrentRow + 1
                    templateRowIndex = templateRowIndex + 1

                    If templateRowIndex > UBound(templateRowList, 1) Then
                        Exit While
                    End If

                    sRowForeachList = Split(templateRowList(templateRowIndex), ";")

                    CanAdd = True

                    ' A 1231 row met before any other row is a header row (Flag3). Once a non-1231
                    ' row has followed a header, every later 1231 row is a footer row (Flag4).
                    ' Flag1 and Flag2 are reset for each group, so this split is made again per
                    ' group.
                    If sRowForeachList(1) <> "1231" Then
                        If Flag1 = True Then
                            Flag2 = True
                        End If
                    End If
                    ' Flag 2 è quello per aggiungere le celle vuote'

                    If sRowForeachList(1) = "1231" Then
                        Flag3 = True
                        Flag4 = False

                        If Flag2 = True Then
                            Flag3 = False
                            Flag4 = True
                        End If

                        CanAdd = False

                        ' Flag 3 e Flag 4 il 4 è cella zebrata del dettaglio Ao'

                        If Flag3 = True Then
                            Flag1 = True

                            ' The header is repeated on a new page, or when this group's template
                            ' differs from the one whose header was written last.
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

                        ' The footer is written when the next group uses another template, when
                        ' this is the last group, or when the remaining rows (EndCodeRow -
                        ' startrowglobal) call for a new page.
                        If Flag4 = True Then
                            If MaxSubIndex < UBound(alltagFullList, 1) Then
                                ' sub header group function
                                If alltagFullList(MaxSubIndex) <> alltagFullList(MaxSubIndex + 1) Then
                                    CanAdd = True
                                End If
                            Else
                                CanAdd = True
                            End If

                            needNewFile = reportOONeedNewFile(curWorkbook, CurrentRepeatableTitleKey, alltagFullList, MaxSubIndex, rowStartOffset, EndCodeRow - startrowglobal, stringaFindRowsList, insertrowonheader, rowIndex, fixedRows1233, insertrowonfooter)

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

                        If blnOOCopyPasteCreationMethod Then
                            varOOCopyPaste(curWorkbook, alltagFullList, MaxSubIndex, sRowForeachList, SubIndex, strSubPageListCielingI, StartCodeColumn, startrowglobal)
                        Else
                            varOOCreateTempSubTemplate(MasterObjServiceManager, curWorkbook, objControllerTemp, alltagFullList, MaxSubIndex, sRowForeachList, SubIndex, strSubPageListCielingI, StartCodeColumn, subFor3Counter)
                        End If

                        subFor3Counter = subFor3Counter + 1
                        startrowglobal = startrowglobal + 1
                    End If

                    ' limite della riga seguente
                    lastRowWritten = startrowglobal - 1

                    '--------------------------------------------------
                End While

                ' After the first group on a page, headers repeat only when the template changes.
                newpage = False

                BackColorCod = RGB(0, 0, 0)
                colorForCellThisYear = RGB(0, 0, 0)
                colorForSUBThisYear = RGB(0, 0, 0)


                'Now Replace all Codes of any Sheet for a specific Page/Sheetname
                sSubNodeTag = Split(alltagSubList(MaxSubIndex), "#")

                ' Each group needs at least one tag. An empty entry has no field 2, so it raises
                ' an error and ends in the handler.
                For Each sRowForeach In sSubNodeTag

                    subFor3RowNumber = Split(sRowForeach, ";")

                    ' Tag "$1128$/1$" gives "1128" here. Its value must read "RGB(r,g,b)", and the
                    ' three parts are split on ",". The colour applies only to tags after it in
                    ' the same group, because it is reset to black for each group.
                    If Mid(subFor3RowNumber(0), 2, 4) = "1128" Then
                        dateTemp = Replace(Replace(subFor3RowNumber(1), ")", ""), "RGB(", "")
                        sSubPageListCielingI = Split(dateTemp, ",")

                        BackColorCod = RGB(sSubPageListCielingI(0), sSubPageListCielingI(1), sSubPageListCielingI(2))
                    End If

                    'modifica: duplicate colour'
                    RowColor = BackColorCod

                    If Mid(subFor3RowNumber(0), 2, 4) = "1154" Then
                        RowColor = varOOFindRealRowColor(subFor3RowNumber(0), alltagSubList(MaxSubIndex))
                    End If

                    If Mid(subFor3RowNumber(0), 2, 4) = "1155" Then
                        RowColor = varOOFindRealRowColor(subFor3RowNumber(0), alltagSubList(MaxSubIndex))
                    End If

                    OkMerge = True
                    If subFor3RowNumber(2) = "0" Then
                        OkMerge = False
                    End If

                    strSubPageListCielingI = "Page " & SubIndex

                    ' The call repeats until it returns False. A call that kept returning True for
                    ' the same tag would never end this loop.
                    Do
                        If blnOOCopyPasteCreationMethod Then
                            colorOk = varOOReplaceTextOnWorksheetV3(curWorkbook.getSheets().getByName(strSubPageListCielingI), subFor3RowNumber(0), subFor3RowNumber(1), RowColor, OkMerge)
                        Else
                            colorOk = varOOReplaceTextOnWorksheetV3(curWorkbook.getSheets().getByName("TEMPSUBOO"), subFor3RowNumber(0), subFor3RowNumber(1), RowColor, OkMerge)
                        End If
                    Loop While colorOk
                Next

                ' The next group starts on the row after the last one written.
                GroupStartRow = startrowglobal
                canaddsub = True

                CurrentRepeatableTitleKey = alltagFullList(MaxSubIndex)
                stringaTagXLS = stringaTagXLS & "!" & alltagFullList(MaxSubIndex) & "!"

                stringaFindRowsList = Trim(alltagFullList(MaxSubIndex))
            Next
        End If

        strSubPageListCielingI = "Page " & SubIndex

        'Now Replace all Codes of any Sheet for a specific Page/Sheetname
        For Each sRowForeach In mergedcolumns
            If InStr(sRowForeach, ";") > 0 Then
                'prendo il primo valore e lo spezzo sul ;
                sSubNodeTag = Split(sRowForeach, ";")

                OkMerge = True

                If sSubNodeTag(2) = "0" Then
                    OkMerge = False
                End If

                '###Write Excel RAN Values into each SubPage/Sheet
                colorOk = varOOReplaceTextOnWorksheetV3(curWorkbook.getSheets().getByName(strSubPageListCielingI), sSubNodeTag(0), sSubNodeTag(1), 0, OkMerge)
            End If
        Next

        reportOODeleteCommands(curWorkbook, strSubPageListCielingI)

        varOOClearSheets(curWorkbook)

        If ExcelReport_V3.blnXLSCopyPasteCreationMethod Then
            varOOReplaceBlankCodesOnAllWorksheets(curWorkbook)
        Else
            If ExcelReport_V3.blnXLSHeaderOnlyInFirstPage = False Then
                varOOReplaceBlankCodesOnWorksheet(curWorkbook, curWorkbook.getSheets().getByIndex(0))
            Else
                varOOReplaceBlankCodesOnAllWorksheets(curWorkbook)
            End If
        End If

        ' Sheets are sorted before the first one is selected, so index 0 is the first page after
        ' sorting.
        varOOSortSheets(curWorkbook)

        ' The file is saved with the first sheet active and cell B1 (column 1, row 0) selected.
        curWorkbook.getCurrentController().Select(curWorkbook.getSheets().getByIndex(0))
        curWorkbook.CurrentController.Select(curWorkbook.getSheets().getByIndex(0).getCellByPosition(1, 0))

        reportOOSave(desktop, MasterObjServiceManager, curWorkbook, CurrentPageSheetName_OO, NomeDellaPrimaScheda, SubIndex)

        Return curWorkbook

ErrorHandler:

        CreazioneScheda.WriteErrorLog(CStr(Err.Number), Err.Description, CStr(Erl), "OOCalc_CaricaFileEdAggiorna_V3")
        Exit Function

    End Function


End Module
