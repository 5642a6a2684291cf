' Works with a Calc spreadsheet through late-bound UNO objects: it removes drawing shapes whose
' horizontal position lies between two cells, looks up a colour in a packed key/RGB string, and
' tests whether a sheet contains some text. Each routine starts from a default result, and on
' error it logs through WriteErrorLog and returns that default (0 or False). Shape deletion first
' makes the sheet active through the shared objDocController.
Imports VB = Microsoft.VisualBasic


Partial Module ExcelOOReport_V3

    ' ''' <summary>
    ' ''' Remove object in range if present
    ' ''' </summary>
    ' ''' <remarks>ELABORATA PER APACHE (OK)</remarks>
    Public Sub varOODeleteShapesInRange(ByRef cw As Object, ByVal ws As Object, ByVal startrow As Short, ByVal endrow As Short)
        On Error GoTo ErrorHandler

        Dim minX, maxX As Integer
        Dim oSelectedSheet, drawPage, oShape As Object
        Dim i, nShapes As Short
        Dim bDelete As Boolean

        ' The UNO getCellByPosition takes (column, row), so startrow and endrow act as column
        ' indexes here; each bound is the X offset of that column's first cell, and a value of 0
        ' leaves the bound at 0.
        minX = 0
        If startrow > 0 Then
            minX = ws.getCellByPosition(startrow, 0).Position.x
        End If
        maxX = 0
        If endrow > 0 Then
            maxX = ws.getCellByPosition(endrow, 0).Position.x
        End If

        oSelectedSheet = ws
        'Make sheet active.
        objDocController.setActiveSheet(oSelectedSheet)

        i = 0
        drawPage = oSelectedSheet.getDrawpage()
        nShapes = drawPage.getCount()
        Do While i <= nShapes - 1
            bDelete = False
            oShape = drawPage.getByIndex(i)
            ' Both bounds are inclusive, and only the X coordinate is tested, so a shape of any
            ' height inside the span is removed.
            If oShape.Position.x >= minX AndAlso oShape.Position.x <= maxX Then
                bDelete = True
            End If

            If bDelete = True Then
                oShape.dispose()
                ' Disposing a shape shifts the indexes of the later ones, so the scan restarts at
                ' 0 and the count is read again below.
                i = 0
            Else
                i = i + 1
            End If
            nShapes = drawPage.getCount()
        Loop

        Exit Sub

ErrorHandler:
        WriteErrorLog(Err.Number, Err.Description, Erl, "varOODeleteShapesInRange")

    End Sub

    Public Function varOOFindRealRowColor(ByVal strCell As String, ByVal strvalues As String) As Integer
        On Error GoTo ErrorHandler

        Dim arr1, temp, tempColor As Object
        Dim arr2, strRicerca, strInfo, strcodereal As String
        Dim nPos As Integer
        Dim n As Short

        varOOFindRealRowColor = 0

        ' Example: strCell "$1155$/AB$" gives code "1155". The "/" is at 7, so strInfo is the 2
        ' characters "AB" and the last character is dropped. The search key becomes "$1157$/AB$".
        strcodereal = Mid(strCell, 2, 4)

        nPos = InStr(strCell, "/")
        strInfo = Mid(strCell, nPos + 1, Len(strCell) - nPos - 1)
        ' Only codes 1154 and 1155 are mapped to a search code.
        If strcodereal = "1154" Then
            strRicerca = "1156"
        End If
        If strcodereal = "1155" Then
            strRicerca = "1157"
        End If

        strRicerca = "$" & strRicerca & "$/" & strInfo & "$"

        ' strvalues holds "#"-separated entries shaped like "key;RGB(r,g,b)". Keys are matched
        ' trimmed and case-insensitively, and the first match wins.
        temp = Split(strvalues, "#")
        For n = 0 To UBound(temp)
            arr1 = Split(temp(n), ";")
            If Trim(UCase(arr1(0))) = Trim(UCase(strRicerca)) Then
                arr2 = Replace(Replace(arr1(1), ")", ""), "RGB(", "")

                tempColor = Split(arr2, ",")

                ' The parts are passed in reverse, so "RGB(10,20,30)" yields RGB(30,20,10).
                varOOFindRealRowColor = RGB(tempColor(2), tempColor(1), tempColor(0))

                Exit For
            End If
        Next

        Exit Function

ErrorHandler:
        WriteErrorLog(Err.Number, Err.Description, Erl, "varOOFindRealRowColor")
    End Function

    Public Function varOOFindTextOnWorksheet(ByRef CurrentWorksheet As Object, ByVal TextToFind As String) As Boolean
        On Error GoTo ErrorHandler

        Dim oSearchDescriptor, found As Object

        varOOFindTextOnWorksheet = False

        ' Find cell.
        oSearchDescriptor = CurrentWorksheet.createSearchDescriptor()
        oSearchDescriptor.SearchString = TextToFind
        ' findFirst returns Nothing when the text is absent, which leaves the result False.
        found = CurrentWorksheet.findFirst(oSearchDescriptor)
        If Not (found Is Nothing) Then
            varOOFindTextOnWorksheet = True
        End If

        Exit Function

ErrorHandler:
        WriteErrorLog(Err.Number, Err.Description, Erl, "varOOFindTextOnWorksheet")

    End Function


End Module
