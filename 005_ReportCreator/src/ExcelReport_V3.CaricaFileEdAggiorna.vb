' Fills an Excel report from a tag/value text file and a prototype workbook. The open text file is
' read as pairs of lines, a tag and then a value. Pairs seen before the first group (a "1121" tag
' followed by a "1120" tag with a new value) become document-wide commands in myCMD. Later pairs
' are packed into one "#"-joined string per group in n2030Val, with the group's tag in myTAG. Each
' group is then laid out row by row from the prototype sheet named "$tag$", either pasted straight
' onto the current page or built on a scratch sheet, saved to a temporary .xls and embedded as an
' OLE object stacked under the previous one; reportExcelNeedNewFile decides when a group forces a
' new page, and at the end the commands are applied to the last page and the workbook is cleaned
' and saved through reportExcelSave.
Imports Excel = Microsoft.Office.Interop.Excel

Partial Module ExcelReport_V3

    'Subroutine Name:
    '   Excel_CaricaFileEdAggiorna_V3

    'Purpose:
    '   Create report

    Public Sub Excel_CaricaFileEdAggiorna_V3(ByRef ExcelApp As Object, ByRef cw As Excel.Workbook, ByVal IndiceDelFileDaCaricare As Short, ByVal NomeDelPrototipo As String, ByVal NomeDellaPrimaScheda As String, ByVal converHTML As Boolean)

        ' --- Dichiarazione delle variabili

        Dim dummy As Object
        Dim colorParts() As String
        ' Document-wide commands, each "tag;value;flag" with flag "1" or "0". nCommand starts at 0
        ' and is incremented before each store, so slot 0 stays Nothing; the InStr test in the
        ' command loops gives 0 for it, so it is skipped.
        Dim myCMD(0) As Object
        ' Tag of each group, indexed by nWorksheet from 0. It names the prototype sheet "$tag$"
        ' that supplies the group's layout, and consecutive equal tags share that layout.
        Dim myTAG() As Object
        Dim tagSections As Object
        ' Entries of each group joined by "#", each shaped like "$2001$/2$;abc;0": the four-digit
        ' code with its section number, then the value, then the flag.
        Dim n2030Val() As Object
        Dim NumeroDellaRiga As Integer
        Dim IsNewPage As Boolean
        ' Last page row written by the current group; it is handed to varExcelCopyToFileTemp when
        ' the scratch sheet is copied out.
        Dim LastRow As Short
        Dim CodeRange, FooterRows, HeaderRows, CodeLastEnd, PrevPageTag As String
        Dim nCommand As Short
        Dim newPageName, CodeTemplate As String
        Dim TempSubSheet As Object
        Dim templateRows, myFields, myTagVal As Object
        Dim Riga As String
        Dim IsNewTag, IsHeaderRemoved, bFound, IsNewPageRow As Boolean
        Dim PageNumber, vc As Short
        Dim FilePrototipo As Object
        Dim CodeRangeEnd As String
        Dim NumeroDiRighe, ClearEndRow, nDataStartRow As Integer
        Dim IsFirstPage As Boolean
        Dim CodeStart As String
        Dim StartBody, IsFooterRow, IsBodySeen, IsHeaderRow, IsHeaderSeen, OK1121, bHeaderOnly As Boolean
        Dim nPages, nSectionIdx As Integer
        Dim shOleObjName As String
        Dim AvailableRows, nWorksheet As Integer
        Dim nSection As Short
        Dim NomeDellaScheda As String
        Dim IsSamePageCode As Boolean
        ' PrevOleObj is the object embedded for the previous group on the same page. Its top and
        ' height place the next one, and it is cleared on every new page.
        Dim OleObj, PrevOleObj As Object
        Dim ShapeHeight As Integer
        Dim ShapeTop As Integer
        Dim FilePrototipoNomeBase As String
        Dim tmpVAL As Object
        Dim nSlash As Short
        Dim cch, xlRow As Integer
        Dim TextColor, SubRowIndex As Integer
        Dim bContinue As Boolean
        Dim sheetname As String
        Dim ClearStartRow, PasteRow As Integer
        Dim RigaT1, RigaT2, RigaT3, Riga2, PrevTag, RigaS As String
        Dim oAppXL As Object
        Dim SubXLSPath As String
        Dim ShapeLeft As Short
        Dim ioSubXLSBook As Excel.Workbook
        Dim SubXLSOkSheet, ioSubXLSSheet As Object
        Dim tmpTAG As String
        Dim nTemplateRow As Integer
        Dim IsAddPage As Boolean
        Dim oItem As Object
        Dim sectionNum As String

        ' Any runtime error jumps to ErrorLog, which logs it and returns without saving the
        ' report; a CInt failure on a malformed RGB value is one such error.
        ' IndiceDelFileDaCaricare must already be open for sequential input.
        On Error GoTo ErrorLog

        ' The tmp folder under the application directory receives tmpsubxls0.xls, which is
        ' rewritten for each group in scratch-sheet mode.
        If Not varDirExists(My.Application.Info.DirectoryPath & "/tmp/") Then MkDir(My.Application.Info.DirectoryPath & "/tmp/")

        Call varClearTempFiles()

        ' Both colors start black. BackgroundColor changes only through a "1128" entry, and
        ' TextColor is recomputed for each entry later.
        Dim BackgroundColor As Integer = RGB(0, 0, 0)
        TextColor = RGB(0, 0, 0)

        IsHeaderRemoved = False
        PageNumber = 1
        IsSamePageCode = False
        ' nWorksheet -1 means no group has been read yet; the first accepted group makes it 0, and
        ' later tests use "> -1" to ask whether any group exists.
        nWorksheet = -1
        IsFirstPage = True
        PrevOleObj = Nothing
        ShapeHeight = 0
        ShapeTop = 0
        ' vc is the overlap subtracted when stacking an OLE object under the previous one. -1
        ' means nothing has been embedded yet, so the first embedding chooses the value.
        vc = -1
        bHeaderOnly = False

        FilePrototipoNomeBase = NomeDellaPrimaScheda
        ' The output name gets the page number inserted before the extension, so "Report.xls"
        ' becomes "Report1.xls". Str gives a leading space for positive numbers, hence the Trim.
        ' With no dot, or a dot only in the first character, the name is used unchanged.
        cch = InStrRev(FilePrototipoNomeBase, ".", , vbBinaryCompare)
        If cch > 1 Then
            NomeDellaScheda = Left(FilePrototipoNomeBase, cch - 1) & Trim(Str(PageNumber)) & Mid(FilePrototipoNomeBase, cch)
        Else
            NomeDellaScheda = FilePrototipoNomeBase
        End If

        ' objPrevEndRowsHeight is module state that adds the previous tag's end-row height to the
        ' next embedded object's top when the tag changes. It must start at 0 for each report.
        objPrevEndRowsHeight = 0

        'apertura prototipo
        FilePrototipo = ExcelApp.Workbooks.Open(NomeDelPrototipo, , True)

        ' All marker searches below run on the first sheet of the prototype, after
        ' templateExcelFindCommands has been called on it.
        sheetname = varExcelGetFirstSheet(FilePrototipo)
        Call templateExcelFindCommands(FilePrototipo, sheetname)

        ' Column 1 is used when the sheet has no $1221$ marker.
        StartCodeColumn = 1

        ' The row and column of the $1221$ marker set where data rows start. The left edge of that
        ' column in row 1 becomes ShapeLeft, the x position given to every stacked OLE object
        ' after the first on a page.
        StartCodeExists = varExcelFindTextOnWorksheet(FilePrototipo.Worksheets(sheetname), "$1221$")
        EndCodeExists = varExcelFindTextOnWorksheet(FilePrototipo.Worksheets(sheetname), "$1222$")

        ' With no $1221$ marker StartCodeRow stays 0, and the paste positions below are clamped to
        ' row 1.
        StartCodeRow = 0
        ShapeLeft = 0
        If StartCodeExists Then
            StartCodeRow = varExcelFindTextRowOnWorksheet(FilePrototipo.Worksheets(sheetname), "$1221$")
            StartCodeColumn = varExcelFindTextColumnOnWorksheet(FilePrototipo.Worksheets(sheetname), "$1221$")
            ShapeLeft = FilePrototipo.Worksheets(sheetname).Cells(1, StartCodeColumn).Left
        End If

        ' nDataStartRow is the page row where the next group starts writing. It begins at the
        ' marker row and moves down after each group.
        nDataStartRow = StartCodeRow
        ' Without a $1222$ marker the row limit is 65000, unless $1227$ supplies one below.
        NumeroDiRighe = 65000
        If EndCodeExists Then NumeroDiRighe = varExcelFindTextRowOnWorksheet(FilePrototipo.Worksheets(sheetname), "$1222$")

        ' LastEndCodeExists is not set in this routine; LastEndCodeRow keeps 65000 when it is
        ' False.
        LastEndCodeRow = 65000
        If LastEndCodeExists Then LastEndCodeRow = varExcelFindTextRowOnWorksheet(FilePrototipo.Worksheets(sheetname), "$1227$")

        ' These are global copies of the marker rows. StartCodeRowGlobal bounds the shape deletion
        ' when the header is stripped from later pages, because StartCodeRow itself may be reset
        ' to 1 there.
        StartCodeRowGlobal = StartCodeRow
        EndCodeRowGlobal = NumeroDiRighe

        ' The $1227$ row only changes the limit when $1222$ is missing. For example, with no
        ' $1222$ and $1227$ at row 80, NumeroDiRighe drops from 65000 to 80.
        xlRow = varExcelFindTextRowOnWorksheet(FilePrototipo.Worksheets(sheetname), "$1227$")

        If xlRow = 0 Then
            xlRow = NumeroDiRighe
        ElseIf NumeroDiRighe = 65000 Then
            NumeroDiRighe = xlRow
        End If

        'Lettura file di testo
        Riga = LineInput(IndiceDelFileDaCaricare)
        ' Riga2 holds the last accepted "1120" value, so a repeated "1121"/"1120" pair with the
        ' same value does not open a new group.
        Riga2 = ""

        nSection = 0

        ' Each pass consumes two lines, or four when the tag is "1121". A missing line at end of
        ' file leaves the tag or value empty instead of raising an error.
        While Not EOF(IndiceDelFileDaCaricare)

            'riga: tag
            RigaT1 = ""
            If Not EOF(IndiceDelFileDaCaricare) Then
                RigaT1 = LineInput(IndiceDelFileDaCaricare)
            End If

            'riga: valore
            RigaT2 = ""
            If Not EOF(IndiceDelFileDaCaricare) Then
                RigaT2 = LineInput(IndiceDelFileDaCaricare)
            End If

            RigaT3 = ""
            ' Tags are normalised from "@" to "$" delimiters before any of the tests below.
            RigaT1 = Replace(RigaT1, "@", "$")
            OK1121 = False
            ' A "1121" tag opens a candidate group: its value is kept as the group tag in RigaT3,
            ' and the next pair is read at once. A new group starts only if that pair is a "1120"
            ' tag whose trimmed value differs from the last accepted one; the section counter is
            ' then reset to 1. Otherwise the counter just advances and the second pair falls
            ' through to normal processing. Example: "$1121$"/"A" then "$1120$"/"X" opens group
            ' "A"; the same four lines again only raise nSection to 2 and store "$1120$/2$;X;1" as
            ' an entry.
            If Left(Replace(RigaT1, "$", ""), 4) = "1121" Then

                nSection = nSection + 1

                RigaT3 = RigaT2

                RigaT1 = ""
                If Not EOF(IndiceDelFileDaCaricare) Then
                    RigaT1 = LineInput(IndiceDelFileDaCaricare)
                End If

                RigaT2 = ""
                If Not EOF(IndiceDelFileDaCaricare) Then
                    RigaT2 = LineInput(IndiceDelFileDaCaricare)
                End If
                RigaT1 = Replace(RigaT1, "@", "$")
                If Left(Replace(RigaT1, "$", ""), 4) = "1120" AndAlso Trim(RigaT2) <> Trim(Riga2) Then
                    OK1121 = True
                    Riga2 = RigaT2
                    nSection = 1
                End If
            End If

            ' Before the new group starts, the entries gathered for the previous one are stored.
            ' IsSamePageCode stays True from here to the end of the read loop, so every later pair
            ' becomes a group entry rather than a command.
            If OK1121 Then
                If RigaS <> "" And nWorksheet > -1 Then n2030Val(nWorksheet) = RigaS

                IsSamePageCode = True
                nWorksheet = nWorksheet + 1

                'Ridimensionamento array
                ReDim Preserve myTAG(nWorksheet)
                ReDim Preserve n2030Val(nWorksheet)

                ' The stored group tag is the "1121" value, and the group's entry string starts
                ' empty until entries are appended.
                myTAG(nWorksheet) = RigaT3
                RigaS = ""
                n2030Val(nWorksheet) = RigaS
            End If

            If Not OK1121 Then
                'Analisi setting di pagine
                Select Case RigaT1
                    Case "@319@" 'pagine fisse
                        IsAddPage = False
                    Case "$319$" 'pagine fisse
                        IsAddPage = False
                    Case "@1006@", "@1007@", "@1200@", "@1203@", "@1204@", "@1205@", "@99@", "@1100@",
                         "@1149@", "@1150@", "@1020@", "@1021@"
                        IsAddPage = False 'pagine fisse
                    Case "$1006$", "$1007$", "$1200$", "$1203$", "$1204$", "$1205$", "$99$", "$1100$",
                         "$1149$", "$1150$", "$1020$", "$1021$"
                        IsAddPage = False 'pagine fisse
                    Case "@1306@", "@1307@", "@1310@", "@1313@"
                        IsAddPage = False 'pagine fisse
                    Case "$1306$", "$1307$", "$1310$", "$1313$"
                        IsAddPage = False 'pagine fisse

                        'gestione prefissi 2013 in poi
                    Case "@2001@", "@2002@", "@2003@", "@2004@", "@2005@", "@2006@",
                         "@2007@", "@2008@", "@2009@", "@2010@"
                        IsAddPage = False 'pagine fisse
                    Case "@2011@", "@2012@", "@2013@", "@2014@", "@2015@", "@2016@",
                         "@2017@", "@2018@", "@2019@", "@2020@"
                        IsAddPage = False 'pagine fisse
                    Case "@2021@", "@2022@", "@2023@", "@2024@", "@2025@", "@2026@",
                         "@2027@", "@2028@", "@2029@", "@2030@"
                        IsAddPage = False 'pagine fisse
                    Case "@2031@", "@2032@", "@2033@", "@2034@", "@2035@", "@2036@",
                         "@2037@", "@2038@", "@2039@", "@2040@"
                        IsAddPage = False 'pagine fisse
                    Case "@2041@", "@2042@", "@2043@", "@2044@", "@2045@", "@2046@",
                         "@2047@", "@2048@", "@2049@", "@2050@"
                        IsAddPage = False 'pagine fisse
                    Case "@2051@", "@2052@", "@2053@", "@2054@", "@2055@", "@2056@",
                         "@2057@", "@2058@", "@2059@", "@2060@"
                        IsAddPage = False 'pagine fisse
                    Case "@2061@", "@2062@", "@2063@", "@2064@", "@2065@", "@2066@",
                         "@2067@", "@2068@", "@2069@", "@2070@"
                        IsAddPage = False 'pagine fisse
                    Case "@2071@", "@2072@", "@2073@", "@2074@", "@2075@", "@2076@",
                         "@2077@", "@2078@", "@2079@", "@2080@"
                        IsAddPage = False 'pagine fisse
                    Case "@2081@", "@2082@", "@2083@", "@2084@", "@2085@", "@2086@",
                         "@2087@", "@2088@", "@2089@", "@2090@"
                        IsAddPage = False 'pagine fisse
                    Case "@2091@", "@2092@", "@2093@", "@2094@", "@2095@", "@2096@",
                         "@2097@", "@2098@", "@2099@", "@2100@"
                        IsAddPage = False 'pagine fisse

                    Case "$2001$", "$2002$", "$2003$", "$2004$", "$2005$", "$2006$", "$2007$", "$2008$", "$2009$", "$2010$"
                        IsAddPage = False 'pagine fisse
                    Case "$2011$", "$2012$", "$2013$", "$2014$", "$2015$", "$2016$", "$2017$", "$2018$", "$2019$", "$2020$"
                        IsAddPage = False 'pagine fisse
                    Case "$2021$", "$2022$", "$2023$", "$2024$", "$2025$", "$2026$", "$2027$", "$2028$", "$2029$", "$2030$"
                        IsAddPage = False 'pagine fisse
                    Case "$2031$", "$2032$", "$2033$", "$2034$", "$2035$", "$2036$", "$2037$", "$2038$", "$2039$", "$2040$"
                        IsAddPage = False 'pagine fisse
                    Case "$2041$", "$2042$", "$2043$", "$2044$", "$2045$", "$2046$", "$2047$", "$2048$", "$2049$", "$2050$"
                        IsAddPage = False 'pagine fisse
                    Case "$2051$", "$2052$", "$2053$", "$2054$", "$2055$", "$2056$", "$2057$", "$2058$", "$2059$", "$2060$"
                        IsAddPage = False 'pagine fisse
                    Case "$2061$", "$2062$", "$2063$", "$2064$", "$2065$", "$2066$", "$2067$", "$2068$", "$2069$", "$2070$"
                        IsAddPage = False 'pagine fisse
                    Case "$2071$", "$2072$", "$2073$", "$2074$", "$2075$", "$2076$", "$2077$", "$2078$", "$2079$", "$2080$"
                        IsAddPage = False 'pagine fisse
                    Case "$2081$", "$2082$", "$2083$", "$2084$", "$2085$", "$2086$", "$2087$", "$2088$", "$2089$", "$2090$"
                        IsAddPage = False 'pagine fisse
                    Case "$2091$", "$2092$", "$2093$", "$2094$", "$2095$", "$2096$", "$2097$", "$2098$", "$2099$", "$2100$"
                        IsAddPage = False 'pagine fisse

                    Case Else 'pagine lette
                        IsAddPage = True
                End Select

                ' The prefix tests override the Select. After the delimiter is stripped, any tag
                ' whose first four characters match gets flag "0", including longer codes such as
                ' "$11285$".
                If Left(Replace(RigaT1, "@", ""), 4) = "1128" Then IsAddPage = False
                If Left(Replace(RigaT1, "$", ""), 4) = "1128" Then IsAddPage = False

                If Left(Replace(RigaT1, "@", ""), 4) = "1124" Then IsAddPage = False

                If Left(Replace(RigaT1, "@", ""), 4) = "1102" Then IsAddPage = False

                If Left(Replace(RigaT1, "@", ""), 4) = "1162" Then IsAddPage = False
                If Left(Replace(RigaT1, "@", ""), 4) = "1163" Then IsAddPage = False

                If Left(Replace(RigaT1, "@", ""), 4) = "1211" Then IsAddPage = False
                If Left(Replace(RigaT1, "@", ""), 4) = "1212" Then IsAddPage = False

                If Left(Replace(RigaT1, "@", ""), 4) = "1301" Then IsAddPage = False
                If Left(Replace(RigaT1, "@", ""), 4) = "1304" Then IsAddPage = False

                If Left(Replace(RigaT1, "@", ""), 4) = "1308" Then IsAddPage = False

                If Left(Replace(RigaT1, "@", ""), 4) = "1200" Then IsAddPage = False
                If Left(Replace(RigaT1, "@", ""), 4) = "1203" Then IsAddPage = False
                If Left(Replace(RigaT1, "@", ""), 4) = "1204" Then IsAddPage = False
                If Left(Replace(RigaT1, "@", ""), 4) = "1205" Then IsAddPage = False


                If Left(Replace(RigaT1, "$", ""), 4) = "1124" Then IsAddPage = False

                If Left(Replace(RigaT1, "$", ""), 4) = "1102" Then IsAddPage = False

                If Left(Replace(RigaT1, "$", ""), 4) = "1162" Then IsAddPage = False
                If Left(Replace(RigaT1, "$", ""), 4) = "1163" Then IsAddPage = False

                If Left(Replace(RigaT1, "$", ""), 4) = "1211" Then IsAddPage = False
                If Left(Replace(RigaT1, "$", ""), 4) = "1212" Then IsAddPage = False

                If Left(Replace(RigaT1, "$", ""), 4) = "1301" Then IsAddPage = False
                If Left(Replace(RigaT1, "$", ""), 4) = "1304" Then IsAddPage = False

                If Left(Replace(RigaT1, "$", ""), 4) = "1308" Then IsAddPage = False

                If Left(Replace(RigaT1, "$", ""), 4) = "1200" Then IsAddPage = False
                If Left(Replace(RigaT1, "$", ""), 4) = "1203" Then IsAddPage = False
                If Left(Replace(RigaT1, "$", ""), 4) = "1204" Then IsAddPage = False
                If Left(Replace(RigaT1, "$", ""), 4) = "1205" Then IsAddPage = False

                ' Pairs before the first group become commands in the form "tag;value;flag". Pairs
                ' inside a group become entries: the tag is cut to its four digits and the current
                ' section is appended. Example: tag "$2001$", value "abc" and section 2 give
                ' "$2001$/2$;abc;0", which is joined to the earlier entries with "#".
                If Not IsSamePageCode Then
                    nCommand = nCommand + 1
                    ReDim Preserve myCMD(nCommand)
                    If IsAddPage Then
                        myCMD(nCommand) = RigaT1 & ";" & RigaT2 & ";1"
                    Else
                        myCMD(nCommand) = RigaT1 & ";" & RigaT2 & ";0"
                    End If
                Else
                    If RigaS <> "" Then RigaS = RigaS & "#"
                    RigaT1 = Replace(RigaT1, "$", "")
                    RigaT1 = Left(RigaT1, 4)
                    If IsAddPage Then
                        RigaS = RigaS & "$" & RigaT1 & "$/" & CStr(nSection) & "$;" & RigaT2 & ";1"
                    Else
                        RigaS = RigaS & "$" & RigaT1 & "$/" & CStr(nSection) & "$;" & RigaT2 & ";0"
                    End If
                End If
            End If

        End While

        ' The last group's entries are saved only here, since no later "1121" tag triggers the
        ' save inside the loop.
        If RigaS <> "" And nWorksheet > -1 Then n2030Val(nWorksheet) = RigaS

        'Inserimento bitmap globale fisso oppure modificabile per tipo di vista
        If blnXLSBitmapInsertPoint Then
            Call varExcelInsertBitmap(FilePrototipo, FilePrototipo.Sheets(sheetname), rowXLSBitmapInsertPoint, colXLSBitmapInsertPoint, widthXLSBitmapInsert, heightXLSBitmapInsert, Riga)
        Else
            Call varExcelAddBitmapSUM_OOWriter_V1(FilePrototipo, Riga)
        End If

        ' Copy(Before:=) activates the new copy, so ActiveSheet is the unfilled duplicate, renamed
        ' TEMPLATE. The original first sheet becomes "Page 1" and receives the data.
        FilePrototipo.Sheets(sheetname).Copy(Before:=FilePrototipo.Sheets(sheetname))

        FilePrototipo.ActiveSheet.Name = "TEMPLATE"

        FilePrototipo.Sheets(sheetname).Select()
        FilePrototipo.ActiveSheet.Name = "Page " & CStr(PageNumber)
        sheetname = "Page " & CStr(PageNumber)

        ' PrevTag is compared with each group's tag to decide when the layout data must be
        ' reloaded.
        PrevTag = ""

        ' Groups are processed only when at least one was read. Otherwise only the commands are
        ' applied to the first page before saving.
        If nWorksheet > -1 And Not IsNothing(myTAG) Then
            ' IsSamePageCode False marks the start of a page. The first group therefore skips the
            ' page-split test and resets the row counter and the scratch sheet.
            IsSamePageCode = False

            nDataStartRow = StartCodeRow

            ' A second, hidden Excel instance builds the temporary workbooks apart from the report
            ' workbook in ExcelApp. It is quit after the loop or in ErrorLog.
            oAppXL = CreateObject("Excel.Application")
            oAppXL.Visible = False
            oAppXL.DisplayAlerts = False

            ' With LBound 0, nPages is the last index, so the loop visits every group once; for
            ' three groups nPages is 2.
            nPages = UBound(myTAG) - LBound(myTAG)
            For nWorksheet = 0 To nPages

                IsNewTag = False

                ' Layout data is reloaded only when the tag changes, so consecutive groups with
                ' the same tag reuse it. CodeTemplate is a "#"-joined list of template rows, each
                ' split on ";" further down. The two row heights used to stack embedded objects
                ' are reset for the new tag.
                If Trim(myTAG(nWorksheet)) <> Trim(PrevTag) Then
                    objStartRowsHeight = 0
                    objEndRowsHeight = 0

                    IsNewTag = True

                    CodeStart = varExcelGetHowManyFixedRows(FilePrototipo, FilePrototipo.Worksheets("$" & myTAG(nWorksheet) & "$"), "$1232$")
                    CodeLastEnd = varExcelGetHowManyFixedRows(FilePrototipo, FilePrototipo.Worksheets("$" & myTAG(nWorksheet) & "$"), "$1233$")
                    HeaderRows = varExcelGetHeaderRows(FilePrototipo, FilePrototipo.Worksheets("$" & myTAG(nWorksheet) & "$"), "$1231$")
                    FooterRows = varExcelGetFooterRows(FilePrototipo, FilePrototipo.Worksheets("$" & myTAG(nWorksheet) & "$"), "$1231$")
                    CodeRange = varExcelGetRangeRows(FilePrototipo, FilePrototipo.Worksheets("$" & myTAG(nWorksheet) & "$"), "$1232$")
                    CodeRangeEnd = varExcelGetRangeRows(FilePrototipo, FilePrototipo.Worksheets("$" & myTAG(nWorksheet) & "$"), "$1233$")
                    CodeTemplate = varExcelGetTemplateRows(FilePrototipo, FilePrototipo.Worksheets("$" & myTAG(nWorksheet) & "$"))
                End If

                ' Finds the section number passed to the page-split test: the text after "/" in
                ' each entry's first field, minus "$". For "$2001$/2$" the slash is at position 7,
                ' Mid returns "2$" and sectionNum becomes "2". The last entry with a numeric
                ' section wins, and nSectionIdx stays 0 if none has one.
                tagSections = Split(n2030Val(nWorksheet), "#")
                nSectionIdx = 0
                For Each tmpVAL In tagSections
                    If tmpVAL <> "" Then
                        myFields = Split(tmpVAL, ";")

                        If InStr(myFields(0), "/") > 0 Then
                            nSlash = InStr(myFields(0), "/")

                            sectionNum = Mid(myFields(0), nSlash + 1, Len(myFields(0)) - nSlash + 1)
                            sectionNum = Replace(sectionNum, "$", "")

                            If IsNumeric(sectionNum) Then
                                nSectionIdx = CInt(sectionNum)
                            End If
                        End If
                    End If
                Next

                ' Rows left on the page: with a row limit of 60 and data starting at row 45 this
                ' is 15.
                AvailableRows = NumeroDiRighe - nDataStartRow

                ' The split test runs only when this group continues a page that already holds a
                ' group, so it never runs for the report's first group.
                If IsSamePageCode Then

                    'codify the page splitting condition
                    IsNewPage = reportExcelNeedNewFile(FilePrototipo, PrevPageTag, myTAG, nWorksheet, nSectionIdx, AvailableRows, PrevTag, HeaderRows, CodeRange, CodeLastEnd, FooterRows)

                    ' To close the current page, all document-wide commands are applied to it and
                    ' the command cells are removed. This happens before the page is saved or left
                    ' behind.
                    If IsNewPage Then
                        IsFirstPage = True
                        IsHeaderRemoved = False
                        PrevOleObj = Nothing

                        newPageName = "Page " & CStr(PageNumber)

                        For Each oItem In myCMD
                            If InStr(oItem, ";") > 0 Then
                                myFields = Split(oItem, ";")

                                bFound = True
                                If myFields(2) = "0" Then bFound = False

                                ' Flag "0" in a command passes bFound False to the replacement.
                                bContinue = varExcelReplaceTextOnWorksheetV3(FilePrototipo.Worksheets(newPageName), myFields(0), myFields(1), bFound, 0, False, "")
                            End If
                        Next
                        Call reportExcelDeleteCommands(FilePrototipo, newPageName)

                        ' In multi-file mode the finished page is cleaned and saved under the
                        ' current numbered name. Excel is then quit and replaced by a new hidden
                        ' instance, in which the prototype is reopened and split into TEMPLATE and
                        ' the next "Page N". Marker rows found on the first opening are reused.
                        ' Because ExcelApp is ByRef, the caller ends up holding the new instance.
                        If Not blnXLSSingleFileReport Then
                            Call varExcelClearSheets(ExcelApp, FilePrototipo)

                            Call varExcelReplaceBlankCodesOnAllWorksheets(FilePrototipo)
                            FilePrototipo.ActiveSheet.Range("A1").Select()
                            Call reportExcelSave(FilePrototipo, NomeDellaScheda, NomeDellaPrimaScheda, PageNumber)

                            FilePrototipo.Close()

                            ExcelApp.Quit()
                            FilePrototipo = Nothing
                            ExcelApp = Nothing
                            ExcelApp = CreateObject("Excel.Application")

                            ExcelApp.DisplayAlerts = False
                            ExcelApp.Visible = False

                            IsHeaderRemoved = False

                            ' The page number and the output name advance together, so
                            ' "Report1.xls" is followed by "Report2.xls".
                            PageNumber = PageNumber + 1

                            cch = InStrRev(FilePrototipoNomeBase, ".", , vbBinaryCompare)
                            If cch > 1 Then
                                NomeDellaScheda = Left(FilePrototipoNomeBase, cch - 1) & Trim(Str(PageNumber)) & Mid(FilePrototipoNomeBase, cch)
                            Else
                                NomeDellaScheda = FilePrototipoNomeBase
                            End If

                            'apertura prototipo
                            FilePrototipo = ExcelApp.Workbooks.Open(NomeDelPrototipo, , True)

                            sheetname = varExcelGetFirstSheet(FilePrototipo)
                            FilePrototipo.Sheets(sheetname).Copy(Before:=FilePrototipo.Sheets(sheetname))

                            FilePrototipo.ActiveSheet.Name = "TEMPLATE"

                            FilePrototipo.Sheets(sheetname).Select()
                            FilePrototipo.ActiveSheet.Name = "Page " & CStr(PageNumber)
                            sheetname = "Page " & CStr(PageNumber)
                        End If

                        ' In single-file mode, a copy of the first sheet placed after the current
                        ' page becomes the next page. Its data rows lose contents, borders, fill
                        ' and font styling; they run from StartCodeRow to the row limit, or to
                        ' 65000 without $1222$.
                        If blnXLSSingleFileReport Then
                            FilePrototipo.ActiveSheet.Range("A1").Select()
                            FilePrototipo.Sheets(sheetname).Select()

                            newPageName = "Page " & CStr(PageNumber)

                            sheetname = varExcelGetFirstSheet(FilePrototipo)

                            FilePrototipo.Sheets(sheetname).Copy(After:=FilePrototipo.Sheets(newPageName))

                            PageNumber = PageNumber + 1

                            newPageName = "Page " & CStr(PageNumber)

                            ' The copy is the active sheet after Copy, so renaming ActiveSheet
                            ' names the new page.
                            FilePrototipo.ActiveSheet.Name = newPageName
                            ClearStartRow = StartCodeRow
                            ClearEndRow = 65000
                            If EndCodeExists Then ClearEndRow = NumeroDiRighe
                            FilePrototipo.ActiveSheet.Rows(CStr(ClearStartRow) & ":" & CStr(ClearEndRow)).Select()
                            ExcelApp.Selection.ClearContents()
                            ExcelApp.Selection.Borders(Excel.XlBordersIndex.xlDiagonalDown).LineStyle = Excel.Constants.xlNone
                            ExcelApp.Selection.Borders(Excel.XlBordersIndex.xlDiagonalUp).LineStyle = Excel.Constants.xlNone
                            ExcelApp.Selection.Borders(Excel.XlBordersIndex.xlEdgeLeft).LineStyle = Excel.Constants.xlNone
                            ExcelApp.Selection.Borders(Excel.XlBordersIndex.xlEdgeTop).LineStyle = Excel.Constants.xlNone
                            ExcelApp.Selection.Borders(Excel.XlBordersIndex.xlEdgeBottom).LineStyle = Excel.Constants.xlNone
                            ExcelApp.Selection.Borders(Excel.XlBordersIndex.xlEdgeRight).LineStyle = Excel.Constants.xlNone
                            ExcelApp.Selection.Borders(Excel.XlBordersIndex.xlInsideVertical).LineStyle = Excel.Constants.xlNone
                            ExcelApp.Selection.Borders(Excel.XlBordersIndex.xlInsideHorizontal).LineStyle = Excel.Constants.xlNone

                            ExcelApp.Selection.Interior.ColorIndex = Excel.Constants.xlNone
                            ExcelApp.Selection.Font.ColorIndex = 0
                            ExcelApp.Selection.Font.Bold = False
                            ExcelApp.Selection.Font.Italic = False
                            ExcelApp.Selection.Font.Underline = Excel.XlUnderlineStyle.xlUnderlineStyleNone

                            FilePrototipo.ActiveSheet.Range("A1").Select()
                        End If

                        'Copia intestazione in tutte le pagine
                        If Not bInXLSPrintHeaderInAllPage AndAlso Not IsHeaderRemoved AndAlso StartCodeRow >= 0 Then
                            Call varExcelDeleteShapesInRange(ExcelApp, FilePrototipo, FilePrototipo.ActiveSheet, 0, StartCodeRowGlobal)

                            If StartCodeRowGlobal >= 0 Then
                                FilePrototipo.ActiveSheet.Rows("1:65000").Select()
                                FilePrototipo.ActiveSheet.Rows("1:65000").Delete(Shift:=Excel.XlDirection.xlUp)

                                'scrivo prima cella
                                FilePrototipo.ActiveSheet.Range("A1").Select()
                                StartCodeRow = 1
                            End If

                            If StartCodeRow = 0 Then StartCodeRow = 1
                            nDataStartRow = StartCodeRow

                            IsHeaderRemoved = True
                        End If

                        ' Each new page either loses the copied picture or receives a fresh one,
                        ' depending on bInXLSBitmapInAllPage.
                        newPageName = "Page " & CStr(PageNumber)

                        If Not bInXLSBitmapInAllPage Then
                            Call varExcelDeletePicture(FilePrototipo, newPageName)
                        ElseIf blnXLSBitmapInsertPoint Then
                            Call varExcelInsertBitmap(FilePrototipo, FilePrototipo.Sheets(newPageName), rowXLSBitmapInsertPoint, colXLSBitmapInsertPoint, widthXLSBitmapInsert, heightXLSBitmapInsert, Riga)
                        Else
                            Call varExcelAddBitmapSUM_OOWriter_V1(FilePrototipo, Riga)
                        End If

                        'prepara nuovo prototipo per continuare l'inserimento
                        PrevPageTag = ""
                        nDataStartRow = StartCodeRow
                        NumeroDellaRiga = nDataStartRow

                        IsSamePageCode = False
                    End If
                End If

                ' At the start of a page the write row resets to the data start. In scratch-sheet
                ' mode a TEMPSUBXLS sheet is added when the workbook has none.
                If Not IsSamePageCode Then
                    NumeroDellaRiga = nDataStartRow
                    SubRowIndex = 1
                    If Not blnXLSCopyPasteCreationMethod Then
                        If Not varExcelWorksheetExists(FilePrototipo, "TEMPSUBXLS") Then
                            TempSubSheet = FilePrototipo.Worksheets.Add()
                        End If

                        TempSubSheet.Name = "TEMPSUBXLS"

                        PasteRow = NumeroDellaRiga
                        If PasteRow = 0 Then PasteRow = 1
                    End If
                End If

                ' Each group starts from the first template row and, in scratch-sheet mode, from
                ' an emptied TEMPSUBXLS, so the temporary workbook holds only this group's rows.
                nTemplateRow = -1
                SubRowIndex = 1
                templateRows = Split(CodeTemplate, "#")
                myFields = Split(n2030Val(nWorksheet), "#")

                If Not blnXLSCopyPasteCreationMethod Then
                    FilePrototipo.Worksheets("TEMPSUBXLS").Activate()
                    FilePrototipo.Worksheets("TEMPSUBXLS").Select()
                    TempSubSheet = Nothing
                    TempSubSheet = FilePrototipo.Worksheets("TEMPSUBXLS")
                    TempSubSheet.Cells.Delete()
                End If

                ' PasteRow is the page row selected when this group's object is embedded; row 0,
                ' which happens when there is no $1221$ marker, becomes row 1.
                PasteRow = NumeroDellaRiga
                If PasteRow <= 0 Then PasteRow = 1

                'ricerca intestazione
                IsHeaderSeen = False
                IsBodySeen = False
                IsNewPageRow = reportExcelNeedNewFile(FilePrototipo, PrevPageTag, myTAG, nWorksheet, nSectionIdx, AvailableRows, PrevTag, HeaderRows, CodeRange, CodeLastEnd, FooterRows)

                ' Template rows are consumed until the list ends or the write row passes
                ' NumeroDiRighe, and rows that do not fit are dropped. Only printed rows advance
                ' NumeroDellaRiga and SubRowIndex.
                While NumeroDellaRiga <= NumeroDiRighe
                    nTemplateRow = nTemplateRow + 1

                    If nTemplateRow > UBound(templateRows) Then
                        Exit While
                    End If

                    ' Each template row splits into fields. Field 1 is its code, and field 2 is
                    ' the section checked for "1233" rows.
                    dummy = Split(templateRows(nTemplateRow), ";")

                    'megagestione di inserimento
                    StartBody = True

                    If dummy(1) <> "1231" Then
                        If IsHeaderSeen Then
                            IsBodySeen = True
                        End If
                    End If

                    If dummy(1) = "1231" Then
                        IsHeaderRow = True
                        IsFooterRow = False

                        If IsBodySeen Then
                            IsHeaderRow = False
                            IsFooterRow = True
                        End If

                        StartBody = False
                        If IsHeaderRow Then
                            IsHeaderSeen = True
                            ' A header row prints only when blnXLSHeaderOnlyInFirstPage is off and
                            ' this is either the page's first group or its tag differs from the
                            ' previous group on the page. A skipped row does not use up a page
                            ' row.
                            If Not blnXLSHeaderOnlyInFirstPage Then
                                If IsFirstPage Then
                                    StartBody = True
                                ElseIf PrevPageTag <> myTAG(nWorksheet) Then
                                    StartBody = True
                                End If
                            End If
                        End If

                        ' A footer row prints when the next group has a different tag or this is
                        ' the last group. It also prints when reportExcelNeedNewFile, given the
                        ' rows left below the current write row, reports that a new page is
                        ' needed.
                        If IsFooterRow Then
                            If nWorksheet < UBound(myTAG) Then
                                If myTAG(nWorksheet) <> myTAG(nWorksheet + 1) Then StartBody = True
                            Else
                                StartBody = True
                            End If

                            IsNewPageRow = reportExcelNeedNewFile(FilePrototipo, PrevPageTag, myTAG, nWorksheet, nSectionIdx, NumeroDiRighe - NumeroDellaRiga, PrevTag, HeaderRows, CodeRange, CodeLastEnd, FooterRows)
                            If IsNewPageRow Then
                                StartBody = True
                            End If
                        End If
                    End If

                    'eventuale stampa del footer
                    If dummy(1) = "1233" Then
                        StartBody = False
                        If InStr(n2030Val(nWorksheet), "/" & dummy(2) & "$") > 0 Then StartBody = True
                    End If

                    ' Copy/paste mode writes the template row straight onto the page at
                    ' NumeroDellaRiga. The other mode writes it into TEMPSUBXLS at SubRowIndex,
                    ' and the rows are later embedded as one object.
                    If StartBody Then
                        If blnXLSCopyPasteCreationMethod Then
                            Call varExcelCopyPaste(ExcelApp, FilePrototipo, myTAG, nWorksheet, dummy, PageNumber, newPageName, StartCodeColumn, NumeroDellaRiga)
                        Else
                            Call varExcelCreateTempSubTemplate(ExcelApp, FilePrototipo, TempSubSheet, myTAG, nWorksheet, dummy, PageNumber, newPageName, StartCodeColumn, SubRowIndex)
                        End If

                        SubRowIndex = SubRowIndex + 1
                        NumeroDellaRiga = NumeroDellaRiga + 1
                    End If

                    LastRow = NumeroDellaRiga - 1
                End While

                ' Header printing uses IsFirstPage only for a page's first group. It is set back
                ' to True on each new page.
                IsFirstPage = False

                ' The entry values are written into the page or the scratch sheet. A "1128" entry
                ' sets BackgroundColor from text like "RGB(10,20,30)", which becomes "10,20,30"
                ' and then RGB(10,20,30), and that color holds for the rest of this group. Each
                ' entry's text color defaults to the background color, except "1154" and "1155"
                ' entries, whose color comes from varExcelFindRealRowColor.
                BackgroundColor = RGB(0, 0, 0)

                myFields = Split(n2030Val(nWorksheet), "#")
                For Each oItem In myFields
                    If CStr(oItem) = "" Then Continue For
                    myTagVal = Split(oItem, ";")

                    'colore pagina
                    If Mid(myTagVal(0), 2, 4) = "1128" Then
                        tmpTAG = Replace(Replace(myTagVal(1), ")", ""), "RGB(", "")
                        colorParts = Split(tmpTAG, ",")

                        BackgroundColor = RGB(CInt(colorParts(0)), CInt(colorParts(1)), CInt(colorParts(2)))
                    End If

                    'colore testo
                    TextColor = BackgroundColor
                    If Mid(myTagVal(0), 2, 4) = "1154" Then
                        TextColor = varExcelFindRealRowColor(myTagVal(0), n2030Val(nWorksheet))
                    End If

                    If Mid(myTagVal(0), 2, 4) = "1155" Then
                        TextColor = varExcelFindRealRowColor(myTagVal(0), n2030Val(nWorksheet))
                    End If

                    ' Flag "0" turns into bFound False for the replacement call.
                    bFound = True
                    If myTagVal(2) = "0" Then bFound = False

                    newPageName = "Page " & CStr(PageNumber)

                    If blnXLSCopyPasteCreationMethod Then
                        bContinue = varExcelReplaceTextOnWorksheetV3(FilePrototipo.Worksheets(newPageName), myTagVal(0), myTagVal(1), bFound, TextColor, False, "")
                    Else
                        bContinue = varExcelReplaceTextOnWorksheetV3(FilePrototipo.Worksheets("TEMPSUBXLS"), myTagVal(0), myTagVal(1), bFound, TextColor, False, "")
                    End If
                Next

                ' The next group continues on the row after this group's last printed row.
                ' IsSamePageCode True sends it through the page-split test.
                nDataStartRow = NumeroDellaRiga
                IsSamePageCode = True

                ' Header rows of the next group on this page are compared against PrevPageTag.
                PrevPageTag = myTAG(nWorksheet)

                'new method to complete the SUBXLS workbook
                If Not blnXLSCopyPasteCreationMethod Then
                    SubXLSPath = My.Application.Info.DirectoryPath & "\tmp\tmpsubxls0.xls"
                    If Dir(SubXLSPath) <> "" Then Kill(SubXLSPath)

                    ioSubXLSBook = oAppXL.Workbooks.Add()
                    ioSubXLSSheet = ioSubXLSBook.Worksheets.Add()
                    ioSubXLSSheet.Name = "SUBXLS"

                    Call varExcelCopyToFileTemp(ExcelApp, FilePrototipo, TempSubSheet, oAppXL, ioSubXLSBook, LastRow)

                    ioSubXLSBook.Worksheets("SUBXLS").Range("A1").Select()

                    SubXLSOkSheet = ioSubXLSBook.Worksheets.Add()
                    SubXLSOkSheet.Name = "SUBXLSOK"

                    Call varExcelPasteSUBXLSUsedRange(oAppXL, ioSubXLSBook, ioSubXLSSheet, SubXLSOkSheet)

                    ioSubXLSBook.SaveAs(SubXLSPath, AccessMode:=Excel.XlSaveAsAccessMode.xlNoChange)
                    ioSubXLSBook.Close()
                    ioSubXLSSheet = Nothing
                    SubXLSOkSheet = Nothing
                    ioSubXLSBook = Nothing

                    newPageName = "Page " & CStr(PageNumber)
                    FilePrototipo.Worksheets(newPageName).Select()

                    ExcelApp.Range(varColNumConvert(StartCodeColumn) & CStr(PasteRow)).Select()
                    ' The saved file is also opened in ExcelApp with its window hidden, and it is
                    ' closed again after embedding.
                    ioSubXLSBook = ExcelApp.Workbooks.Open(filename:=SubXLSPath)
                    ExcelApp.ActiveWindow.Visible = False

                    ' Later groups on a page are stacked: top = previous top + previous height -
                    ' vc. When the tag changed, the new tag's start-row height and the previous
                    ' tag's end-row height are added. Example: previous top 100, height 50 and vc
                    ' 1 with no tag change give 149. Otherwise the object keeps the position Excel
                    ' gives it, and vc is set if this is the report's first embedding.
                    If Not PrevOleObj Is Nothing Then
                        ShapeHeight = PrevOleObj.Height
                        ShapeTop = PrevOleObj.Top

                        ShapeTop = ShapeTop + ShapeHeight - vc

                        If IsNewTag Then
                            ShapeTop = ShapeTop + objStartRowsHeight
                            ShapeTop = ShapeTop + objPrevEndRowsHeight
                        End If

                        If IsNewPage Then
                            ShapeTop = 0
                            vc = 0
                        End If

                        OleObj = ExcelApp.ActiveSheet.OLEObjects.Add(filename:=SubXLSPath, Link:=False, DisplayAsIcon:=False)

                        ' The object just added is taken to be the last shape on the sheet, and
                        ' that shape's name is used to set its top and left.
                        shOleObjName = ExcelApp.ActiveSheet.Shapes(ExcelApp.ActiveSheet.Shapes.Count).Name

                        ' Set the object's position
                        ExcelApp.ActiveSheet.OLEObjects(shOleObjName).Top = ShapeTop
                        ExcelApp.ActiveSheet.OLEObjects(shOleObjName).Left = ShapeLeft

                        If Not bHeaderOnly Then vc = 1 Else vc = 2
                    Else
                        OleObj = ExcelApp.ActiveSheet.OLEObjects.Add(filename:=SubXLSPath, Link:=False, DisplayAsIcon:=False)

                        If vc = -1 Then
                            If Not bHeaderOnly Then vc = 1 Else vc = 2
                        End If
                    End If

                    ' The current tag's end-row height is kept for the next stacked object.
                    objPrevEndRowsHeight = objEndRowsHeight

                    ' Hides the border line of the embedded object.
                    OleObj.ShapeRange.Line.Visible = 0S

                    PrevOleObj = OleObj
                    ioSubXLSBook.Close()
                    ioSubXLSBook = Nothing
                End If

                ' DoEvents lets the UI process messages between groups.
                PrevTag = Trim(myTAG(nWorksheet))
                System.Windows.Forms.Application.DoEvents()
            Next

            oAppXL.Quit()
            oAppXL = Nothing
        End If

        ' The commands are applied to the last page reached; earlier pages received them when they
        ' were closed.
        newPageName = "Page " & CStr(PageNumber)

        For Each oItem In myCMD
            If InStr(oItem, ";") > 0 Then
                myFields = Split(oItem, ";")

                bFound = True
                If myFields(2) = "0" Then bFound = False

                bContinue = varExcelReplaceTextOnWorksheetV3(FilePrototipo.Worksheets(newPageName), myFields(0), myFields(1), bFound, 0, False, "")
            End If
        Next
        Call reportExcelDeleteCommands(FilePrototipo, newPageName)

        ' Final cleanup starts with varExcelClearSheets. Blank codes are then replaced on all
        ' worksheets, except in scratch-sheet mode without blnXLSHeaderOnlyInFirstPage, where only
        ' "Page 1" is processed.
        Call varExcelClearSheets(ExcelApp, FilePrototipo)
        If blnXLSCopyPasteCreationMethod Then
            Call varExcelReplaceBlankCodesOnAllWorksheets(FilePrototipo)
        ElseIf Not blnXLSHeaderOnlyInFirstPage Then
            Call varExcelReplaceBlankCodesOnWorksheet(FilePrototipo, "Page 1")
        Else
            Call varExcelReplaceBlankCodesOnAllWorksheets(FilePrototipo)
        End If
        ' The last page is activated with A1 selected before saving.
        FilePrototipo.Sheets("Page " & CStr(PageNumber)).Select()

        FilePrototipo.ActiveSheet.Range("A1").Select()

        ' Saves under the current numbered name, and PageNumber is the last page reached.
        Call reportExcelSave(FilePrototipo, NomeDellaScheda, NomeDellaPrimaScheda, PageNumber)

        Exit Sub

' Releases the helper workbook and Excel instance, then logs the error number, description and Erl
' with this routine's name. ExcelApp and the prototype workbook are not closed here.
ErrorLog:
        If Not ioSubXLSBook Is Nothing Then
            ioSubXLSBook.Close()
        End If

        If Not oAppXL Is Nothing Then
            oAppXL.Quit()
        End If

        ioSubXLSSheet = Nothing
        SubXLSOkSheet = Nothing
        ioSubXLSBook = Nothing
        oAppXL = Nothing

        Call CreazioneScheda.WriteErrorLog(CStr(Err.Number), Err.Description, CStr(Erl()), "Excel_CaricaFileEdAggiorna_V3")
    End Sub

End Module
