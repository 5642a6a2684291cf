' Handles the template-command and output stage of report generation, working on spreadsheet
' objects through late binding. Template sheets carry marker text in cells. templateOOFindCommands
' reads those markers into module-level flags and bitmap placement values, and
' reportOODeleteCommands removes the same markers from a named sheet. varOOGetFooterRows lists
' tagged rows in column A that come after the first tagged block, and reportOOSave writes the
' workbook as ODS or HTML, or prints a temporary ODS copy to the PDFCreator printer. Every routine
' logs failures through WriteErrorLog instead of raising them.
Partial Module ExcelOOReport_V3

    ''GET number of footerrows
    Public Function varOOGetFooterRows(ByRef wks As Object, ByVal Tag As String) As Object
        On Error GoTo Err_Handler

        Dim blnFound As Boolean
        Dim blnFooter As Boolean
        Dim strFooterRows As String
        ' Int16 limits the scan to 32767 rows; going past that raises an overflow, which
        ' Err_Handler logs.
        Dim row As Int16

        blnFound = False
        blnFooter = False
        strFooterRows = ""
        row = 1
        ' Scans column A downward from the second row (index 1) and stops at the first blank or
        ' whitespace-only cell, so tagged rows below such a gap are never reached.
        Do Until Trim(wks.getCellByPosition(0, row).getstring) = ""
            If Trim(wks.getCellByPosition(0, row).getstring) = Tag Then
                blnFound = True
                ' Tag rows are recorded only after a non-Tag row has followed the first Tag row,
                ' so the first contiguous run of Tag rows is skipped. Example: rows 1 to 5 holding
                ' Tag, Tag, X, Tag, Tag, then a blank cell, yield "4;5".
                If blnFooter Then
                    If Trim(strFooterRows) <> "" Then
                        ' The semicolon goes only between indices, never before the first one.
                        strFooterRows = strFooterRows + ";"
                    End If
                    strFooterRows = strFooterRows + CStr(row)
                End If
            Else
                If blnFound Then
                    blnFooter = True
                End If
            End If
            row = row + 1
        Loop
        ' Gives an empty string when Tag never reappears after a non-Tag row. The indices are
        ' zero-based positions, one less than the row numbers the spreadsheet shows.
        varOOGetFooterRows = strFooterRows

        Exit Function
Err_Handler:
        ' The result is assigned only on the success path, so after an error the function returns
        ' Nothing.
        WriteErrorLog(Err().Number, Err().Description, Erl(), "varOOGetFooterRows")
    End Function

    '''' FIND FOR TEMPLATE COMMANDS
    Public Sub templateOOFindCommands(ByRef curWorkbook As Object, ByVal shtTemplate As String)
        On Error GoTo Err_Handler

        Dim wks As Object

        ' GESTIONE DELLA TEMPLATE: controllo se esiste un layout condizionale impostato nel sottoreport
        wks = curWorkbook.getSheets().getByName(shtTemplate)

        ' Each flag is True when its marker text is found on the template sheet. The flags are
        ' module-level, so they keep whatever the last scanned template set.
        blnOOHeaderOnlyInFirstPage = varOOFindTextOnWorksheet(wks, "$1223$")
        blnOONewPageAfterSubTemplate = varOOFindTextOnWorksheet(wks, "$1224$")
        blnOOSingleFileReport = varOOFindTextOnWorksheet(wks, "$1225$")
        blnOOPrintHeaderOnlyFirstPage = varOOFindTextOnWorksheet(wks, "$1226$")
        ' The bitmap first-page flag copies the header first-page marker instead of reading a
        ' marker of its own.
        blnOOBitmapOnlyFirstPage = blnOOPrintHeaderOnlyFirstPage
        ' The result of this lookup is overwritten a few lines below.
        blnOOCopyPasteCreationMethod = varOOFindTextOnWorksheet(wks, "$1228$")
        blnOOBitmapInsertPoint = varOOFindTextOnWorksheet(wks, "$1229$")

        ' The same marker also supplies its own row and column, which give the bitmap insert
        ' position.
        rowOOBitmapInsertPoint = varOOFindTextRowOnWorksheet(wks, "$1229$")
        colOOBitmapInsertPoint = varOOFindTextColumnOnWorksheet(wks, "$1229$")
        ' Width and height come from text carrying the 1229W and 1229H markers, and that text is
        ' cleaned below.
        widthOOBitmapInsert = varOOFindTextValueOnWorksheet(wks, "1229W")
        heightOOBitmapInsert = varOOFindTextValueOnWorksheet(wks, "1229H")

        blnOOCopyPasteCreationMethod = True ' Temporary force to copy/paste method

        ' Removing every "$" and the marker token leaves the rest of the text, so "$1229W$120"
        ' would become "120".
        widthOOBitmapInsert = Replace(widthOOBitmapInsert, "$", "")
        widthOOBitmapInsert = Replace(widthOOBitmapInsert, "1229W", "")

        heightOOBitmapInsert = Replace(heightOOBitmapInsert, "$", "")
        heightOOBitmapInsert = Replace(heightOOBitmapInsert, "1229H", "")

        Exit Sub
Err_Handler:
        WriteErrorLog(Err().Number, Err().Description, Erl(), "templateOOFindCommands")

    End Sub

    ''' <summary>
    ''' Clears every template marker from the sheet named pname by replacing its text with an empty
    ''' string.
    ''' </summary>
    Public Sub reportOODeleteCommands(ByRef curWorkbook As Object, ByVal pname As String)
        On Error GoTo Err_Handler

        Dim wks As Object
        Dim blnReplaced As Boolean

        ' GESTIONE DELLA Schema: rimuovo ogni traccia della formattazione condizionale impostata per il PDF
        wks = curWorkbook.getSheets().getByName(pname)

        ' pdf template commands
        blnReplaced = varOOReplaceTextOnWorksheetV3(wks, "$1220$", "", 0, False, False, "")
        ' Markers $1220$ to $1222$ and $1227$ are cleared here although templateOOFindCommands
        ' does not read them.
        blnReplaced = varOOReplaceTextOnWorksheetV3(wks, "$1221$", "", 0, False, False, "")
        blnReplaced = varOOReplaceTextOnWorksheetV3(wks, "$1222$", "", 0, False, False, "")

        ' scheda template commands
        blnReplaced = varOOReplaceTextOnWorksheetV3(wks, "$1223$", "", 0, False, False, "") ' Force rows ONLY on first page
        blnReplaced = varOOReplaceTextOnWorksheetV3(wks, "$1224$", "", 0, False, False, "")  ' INSERT PAGE BREAK AFTER ANY SUB-TEMPLATE
        blnReplaced = varOOReplaceTextOnWorksheetV3(wks, "$1225$", "", 0, False, False, "")  ' Read configuration to handle printing layout to a single file

        blnReplaced = varOOReplaceTextOnWorksheetV3(wks, "$1226$", "", 0, False, False, "") ' Print header on first page only
        blnReplaced = varOOReplaceTextOnWorksheetV3(wks, "$1227$", "", 0, False, False, "")
        blnReplaced = varOOReplaceTextOnWorksheetV3(wks, "$1228$", "", 0, False, False, "")

        blnReplaced = varOOReplaceTextOnWorksheetV3(wks, "$1229$", "", 0, False, False, "") ' Enable/disable insert charts into report

        Exit Sub
Err_Handler:
        WriteErrorLog(Err().Number, Err().Description, Erl(), "reportOODeleteCommands")
    End Sub

    Public Function varOOPrinterExists(ByRef PrinterName As String) As Boolean
        On Error GoTo Err_Handler
        Dim ptr As Microsoft.VisualBasic.PowerPacks.Printing.Compatibility.VB6.Printer
        varOOPrinterExists = False
        ' Compares each installed printer's DeviceName with PrinterName. The result is False when
        ' no printer matches or when the enumeration fails.
        For Each ptr In Microsoft.VisualBasic.PowerPacks.Printing.Compatibility.VB6.Printers
            If ptr.DeviceName = PrinterName Then
                varOOPrinterExists = True
                Exit Function
            End If
        Next ptr
        Exit Function
Err_Handler:
        WriteErrorLog(Err().Number, Err().Description, Erl(), "varOOPrinterExists")
    End Function

    ''' <summary>
    ''' Saves curWorkbook in a way chosen by the module flags OutputReportHTML and OutputReportPDF:
    ''' native ODS when both are off, HTML export, PDF printing, or both of the last two when both
    ''' flags are on.
    ''' </summary>
    Public Sub reportOOSave(ByRef desktop As Object, _
                            ByRef MasterObjServiceManager As Object, _
                            ByRef curWorkbook As Object, _
                            ByVal NomeDellaScheda As String, _
                            ByVal NomeDellaPrimaScheda As String, _
                            ByVal currentfilenumber As Int16)

        On Error GoTo Err_Handler
        Dim obj2Doc As Object
        Dim property1(1) As Object
        Dim property2(0) As Object
        Dim property3(0) As Object
        Dim printOptions(3) As Object
        Dim tmpURL As String
        Dim n() As String
        Dim n2() As String

        NomeDellaScheda = Replace(NomeDellaScheda, "\", "/")
        NomeDellaScheda = Replace(NomeDellaScheda, ".xls", ".ods")
        globalUltimaSchedaSalvata = NomeDellaScheda ''' last report generated is saved into variable

        If OutputReportHTML = False And OutputReportPDF = False Then
            DestinationFileOO = NomeDellaScheda
            property1(0) = MasterObjServiceManager.Bridge_GetStruct("com.sun.star.beans.PropertyValue")
            property1(0).Name = "Asynchron"
            property1(0).Value = False
            ' storeAsURL also binds the workbook to this new file, and Asynchron False makes the
            ' call block until the file is written.
            curWorkbook.storeAsURL("file:///" + NomeDellaScheda, property1)
        End If

        If OutputReportHTML = True Then
            tmpURL = Replace(NomeDellaPrimaScheda, "\", "/")
            n = Split(tmpURL, "/")
            tmpURL = n(UBound(n))
            ' Only the file name is renumbered. With currentfilenumber 3, .../Report.HTML becomes
            ' .../Report2.HTML, while file 1 keeps the plain name. Replace matches the upper-case
            ' ".HTML" exactly.
            If currentfilenumber - 1 > 0 Then
                tmpURL = Replace(tmpURL, ".HTML", CStr(currentfilenumber - 1) + ".HTML")
            End If
            n(UBound(n)) = tmpURL
            tmpURL = Join(n, "/")

            DestinationFileOO = tmpURL

            property1(0) = MasterObjServiceManager.Bridge_GetStruct("com.sun.star.beans.PropertyValue")
            property1(1) = MasterObjServiceManager.Bridge_GetStruct("com.sun.star.beans.PropertyValue")
            property1(0).Name = "FilterName"
            ' The HTML (StarCalc) filter makes storeAsURL export HTML instead of saving ODS.
            property1(0).Value = "HTML (StarCalc)"
            property1(1).Name = "Asynchron"
            property1(1).Value = False
            curWorkbook.storeAsURL("file:///" + DestinationFileOO, property1)
        End If

        'checks whether the "PDFCreator" printer exists, then starts PDFCreator:

        If OutputReportPDF = True Then
            If PrinterExists("PDFCreator") Then

                ' Builds the path of an ODS copy in the application's tmp folder from
                ' NomeDellaScheda's file name, turning .pdf into .ods, so Rep.pdf becomes
                ' tmp/Rep.ods under the application directory.
                tmpURL = NomeDellaScheda
                tmpURL = Replace(tmpURL, "\", "/")
                n2 = Split(tmpURL, "/")
                tmpURL = My.Application.Info.DirectoryPath + "\tmp\" + n2(UBound(n2))
                tmpURL = Replace(tmpURL, "\", "/")
                tmpURL = Replace(tmpURL, ".pdf", ".ods")

                ' https://lists.freebsd.org/pipermail/freebsd-questions/2014-April/261554.html
                property1(0) = MasterObjServiceManager.Bridge_GetStruct("com.sun.star.beans.PropertyValue")
                property1(0).Name = "Asynchron"
                property1(0).Value = False
                curWorkbook.storeAsURL("file:///" + tmpURL, property1)

                property2(0) = MasterObjServiceManager.Bridge_GetStruct("com.sun.star.beans.PropertyValue")
                property2(0).Name = "Hidden"
                property2(0).Value = True ''' don't show window for calc
                ' The copy is reopened in a new hidden frame, so printing works on a separate
                ' document and not on curWorkbook.
                obj2Doc = desktop.Loadcomponentfromurl("file:///" + tmpURL, "_blank", 0, property2)

                ' The frame of this controller is the dispatch target for the print command. Both
                ' values are stored outside this sub and cleared at its end.
                obj2DocController = obj2Doc.getCurrentController()
                obj2DocFrame = obj2DocController.getFrame()
                Dim activeFrame As Object = desktop.ActiveFrame
                Dim activeWindow As Object = activeFrame.GetContainerWindow
                ' The desktop's active frame window is hidden as well.
                activeWindow.setvisible(False)

                property3(0) = MasterObjServiceManager.Bridge_GetStruct("com.sun.star.beans.PropertyValue")
                property3(0).Name = "Name"
                property3(0).Value = "PDFCreator"
                ' Setting Printer to a Name property selects PDFCreator for this document before
                ' printing.
                obj2Doc.Printer = Microsoft.VisualBasic.Compatibility.VB6.Support.CopyArray(property3)

                printOptions(0) = MasterObjServiceManager.Bridge_GetStruct("com.sun.star.beans.PropertyValue")
                printOptions(1) = MasterObjServiceManager.Bridge_GetStruct("com.sun.star.beans.PropertyValue")
                printOptions(2) = MasterObjServiceManager.Bridge_GetStruct("com.sun.star.beans.PropertyValue")
                printOptions(3) = MasterObjServiceManager.Bridge_GetStruct("com.sun.star.beans.PropertyValue")

                printOptions(0).Name = "Copies"
                printOptions(0).Value = 1
                printOptions(1).Name = "Collate"
                printOptions(1).Value = True
                printOptions(2).Name = "Wait"
                printOptions(2).Value = True
                printOptions(3).Name = "Asynchron"
                printOptions(3).Value = False

                ' Wait True and Asynchron False keep the print dispatch from returning early, so
                ' the copy is closed only after printing.
                dispatcher.executeDispatch(obj2DocFrame, ".uno:Print", "", 0, printOptions)
                obj2Doc.close(True)

            End If
        End If

        ' object destructing:
        property2(0) = Nothing
        ' The printed copy was closed above; only references are dropped here. The error path
        ' skips these lines.
        obj2Doc = Nothing
        obj2DocController = Nothing
        obj2DocFrame = Nothing

Exit_Sub:
        Exit Sub
Err_Handler:
        WriteErrorLog(Err().Number, Err().Description, Erl(), "reportOOSave")
        ' After logging, the sub returns at once, and any output steps still pending do not run.
        GoTo Exit_Sub
    End Sub

End Module
