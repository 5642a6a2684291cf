' Reads an image file's header to find its type, pixel size and bit depth, and uses that to place
' pictures on Excel worksheets; it also has small worksheet, colour and printer helpers.
' varReadImageInfo stores its results in the module-level m_Width, m_Height, m_Depth and
' m_ImageType, so varExcelInsertBitmap and varExcelAddBitmapSUM_OOWriter_V1 call it first and read
' those fields right after. Each routine traps errors with On Error and passes the error number,
' description, Erl and its own name to CreazioneScheda.WriteErrorLog, so a failure leaves the
' return value at its default (False, 0 or Nothing).
Option Strict Off
Option Explicit On

Imports Microsoft.Office.Core
Imports Microsoft.Office.Interop
Imports Microsoft.Office.Interop.Excel
Imports Microsoft.VisualBasic.PowerPacks.Printing.Compatibility.VB6
Imports System.Reflection

Partial Module ExcelReport_V3
	
	''' <summary>
	''' Results are reset first so a failed or unrecognised read leaves 0 sizes and itUNKNOWN. Only
	''' the first BUFFERSIZE + 1 bytes are read, so for JPEG the frame header must lie inside that
	''' window or the sub exits with the type still unknown.
	''' </summary>
	Public Sub varReadImageInfo(ByVal sFileName As String)
		On Error GoTo ErrorHandler : Dim lngFileNum As Short
		Dim x As Integer
		Dim sNG(0 To BUFFERSIZE) As Byte
		
		m_Width = 0
		m_Height = 0
		m_Depth = 0
		m_ImageType = ExcelReport.eImageType.itUNKNOWN
		
		lngFileNum = FreeFile
		FileOpen(lngFileNum, sFileName, OpenMode.Binary, OpenAccess.Default, OpenShare.Default)
		
		Dim arrayData As System.Array = sNG
		FileGet(lngFileNum, arrayData, 1, False, False)
		sNG = arrayData
		FileClose(lngFileNum)
		
		'PNG
		If sNG(0) = 137 And sNG(1) = 80 And sNG(2) = 78 Then
			m_ImageType = ExcelReport.eImageType.itPNG
			
			' Byte 25 is the PNG colour type and byte 24 the bits per channel, so depth is bits
			' times channels, e.g. 8-bit RGB gives 8 * 3 = 24. An unlisted colour type reverts the
			' type to unknown, which also lets the JPEG scan below run.
			Select Case sNG(25)
				Case 0 'Grayscale
					m_Depth = sNG(24)
				Case 2 'RGB
					m_Depth = CByte(sNG(24) * 3)
				Case 3 'Pallet
					m_Depth = 8 'an 8 bit depth image postively references a 24 bit color table
				Case 4 'Greyscale and Matte
					m_Depth = CByte(sNG(24) * 2)
				Case 6 'RGB and Matte
					m_Depth = CByte(sNG(24) * 4)
				Case Else
					m_ImageType = ExcelReport.eImageType.itUNKNOWN
			End Select
			
			If m_ImageType <> ExcelReport.eImageType.itUNKNOWN Then
				' Width and height are big-endian in the PNG header, so the later byte is passed
				' as the low byte; only the two low bytes of each 32-bit value are read.
				m_Width = varMultV2(sNG(19), sNG(18))
				m_Height = varMultV2(sNG(23), sNG(22))
			End If
			
		End If
		'GIF
		If sNG(0) = 71 And sNG(1) = 73 And sNG(2) = 70 Then
			m_ImageType = ExcelReport.eImageType.itGIF
			' GIF stores the screen size little-endian at bytes 6-9, so the earlier byte is the
			' low byte; the low three bits of byte 10 hold depth minus one, e.g. 7 gives 8 bits.
			m_Width = varMultV2(sNG(6), sNG(7))
			m_Height = varMultV2(sNG(8), sNG(9))
			m_Depth = CByte((sNG(10) And 7) + 1)
			
		End If
		'BMP
		If sNG(0) = 66 And sNG(1) = 77 Then
			m_ImageType = ExcelReport.eImageType.itBMP
			' BMP stores width and height little-endian at bytes 18 and 22, and the bits per pixel
			' at byte 28.
			m_Width = varMultV2(sNG(18), sNG(19))
			m_Height = varMultV2(sNG(22), sNG(23))
			m_Depth = sNG(28)
			
		End If
		'JPEG
		If m_ImageType = ExcelReport.eImageType.itUNKNOWN Then
			
Find_FFD8: 
			' The BUFFERSIZE - 10 bound keeps every later read, up to x + 8, inside the array;
			' reaching it stops the search and the next check exits.
			If (sNG(x) = 255 And sNG(x + 1) = 216 And sNG(x + 2) = 255) Or x >= BUFFERSIZE - 10 Then
				GoTo Found_FFD8
			Else
				x = x + 1
				GoTo Find_FFD8
			End If
			
Found_FFD8: 
			' After skipping two bytes x points at the FF that opens the first marker after the
			' start marker.
			x = x + 2
			If x >= BUFFERSIZE - 10 Then Exit Sub
			
Find_FFC0: 
			If sNG(x) = 255 And sNG(x + 1) <> 255 Then
				x = x + 1
				Select Case sNG(x)
					' These are the start-of-frame marker codes; C4, C8 and CC are left out
					' because they share the FF Cx range without being frame headers.
					Case 192, 193, 194, 195, 197, 198, 199, 201, 202, 203, 205, 206, 207
						GoTo Found_FFC0
					Case Else
						' Any other marker is skipped by its big-endian segment length, which
						' counts the two length bytes, leaving x on the segment's last byte; the
						' next pass then steps one byte onto the following marker.
						x = x + varMultV2(sNG(x + 2), sNG(x + 1))
						If x >= BUFFERSIZE - 10 Then Exit Sub
				End Select
			Else
				x = x + 1
				If x >= BUFFERSIZE - 10 Then Exit Sub
			End If
			GoTo Find_FFC0
			
Found_FFC0: 
			m_ImageType = ExcelReport.eImageType.itJPEG
			' In a frame header the precision byte is at x + 3, then height and width big-endian,
			' then the component count, so 3 components give depth 24.
			m_Height = varMultV2(sNG(x + 5), sNG(x + 4))
			m_Width = varMultV2(sNG(x + 7), sNG(x + 6))
			m_Depth = sNG(x + 8) * 8
		End If
		
		Exit Sub
ErrorHandler: 
		CreazioneScheda.WriteErrorLog(Err.Number, Err.Description, Erl, "varReadImageInfo")
		
	End Sub
	
	''' <summary>
	''' Builds a 16-bit value from two bytes, e.g. lsb 32 and msb 1 give 32 + 256 = 288.
	''' </summary>
	Private Function varMultV2(ByVal lsb As Byte, ByVal msb As Byte) As Integer
		On Error GoTo ErrorHandler : varMultV2 = lsb + (msb * 256)
		Exit Function
ErrorHandler: 
		CreazioneScheda.WriteErrorLog(Err.Number, Err.Description, Erl, "varMultV2")
	End Function
	
	''' <summary>
	''' Returns True once the picture is placed; on any error it returns False. typeIns is fixed at
	''' 2, so only the AddPicture branch runs.
	''' </summary>
	Public Function varExcelInsertBitmap(ByRef CurrentWorkbook As Object, ByRef ws As Worksheet, ByVal rowBitmap As Integer, ByVal colBitmap As Integer, ByVal iwidth As Integer, ByVal iheight As Integer, ByVal NameFile As String) As Boolean
		On Error GoTo ErrorHandler
		
		Dim retVal As Boolean
		Dim image As Object
		Dim ImmagineHeight As Integer
		Dim ImmagineWidth As Integer
		
		retVal = False
		
		Dim typeIns As Short = 2
		
		varReadImageInfo(NameFile)

		ImmagineWidth = m_Width
		ImmagineHeight = m_Height
		
		' A positive iwidth or iheight overrides the size read from the file header; zero or
		' negative keeps the header value.
		If iwidth > 0 Then ImmagineWidth = iwidth
		If iheight > 0 Then ImmagineHeight = iheight
		ws.Activate()
		ws.Cells(rowBitmap, colBitmap).Select()
		If typeIns = 2 Then
			' The picture is embedded in the workbook rather than linked, created at 0,0 and then
			' moved so its top-left corner matches the target cell.
			image = ws.Shapes.AddPicture(NameFile, MsoTriState.msoFalse, MsoTriState.msoTrue, 0, 0, ImmagineWidth, ImmagineHeight)
		Else
			image = ws.Shapes.AddOLEObject(ClassType:=System.Reflection.Missing.Value, Filename:=NameFile, Link:=False, DisplayAsIcon:=False)
		End If
		image.Left = ws.Cells(rowBitmap, colBitmap).Left
		image.Top = ws.Cells(rowBitmap, colBitmap).Top
		retVal = True
		
		varExcelInsertBitmap = retVal
		Exit Function
ErrorHandler: 
		CreazioneScheda.WriteErrorLog(Err.Number, Err.Description, Erl, "varExcelInsertBitmap")
	End Function
	
	
	''' <summary>
	''' Returns the value of the first used cell whose value matches TextToFind, or "0" when nothing
	''' matches, since the integer 0 is converted to a string. LookAt is not passed, so whole or
	''' partial matching follows Excel's last Find settings.
	''' </summary>
	Public Function varExcelFindTextValueOnWorksheet(ByVal CurrentWorksheet As Worksheet, ByVal TextToFind As String) As String
		On Error GoTo ErrorHandler : Dim rng As Range
		Dim sRetVal As String
		
		Dim tmp As Range
		tmp = CurrentWorksheet.UsedRange
		rng = tmp.Find(What:=TextToFind, LookIn:=XlFindLookIn.xlValues)
		
		If Not rng Is Nothing Then
			sRetVal = rng.Value
		Else
			sRetVal = 0
		End If
		tmp = Nothing
		varExcelFindTextValueOnWorksheet = sRetVal
		Exit Function
ErrorHandler: 
		CreazioneScheda.WriteErrorLog(Err.Number, Err.Description, Erl, "varExcelFindTextValueOnWorksheet")
	End Function
	
	''' <summary>
	''' Deletes every shape whose top edge lies between the top of startrow and the top of endrow,
	''' both inclusive. A row of 0 stands for position 0, so endrow 0 leaves only shapes at the very
	''' top eligible.
	''' </summary>
	Public Sub varExcelDeleteShapesInRange(ByRef ExcelApp As Object, ByRef cw As Workbook, ByRef ws As Worksheet, ByVal startrow As Short, ByVal endrow As Short)
		On Error GoTo ErrorHandler : 
		Dim startYRange As Integer
		Dim endYRange As Integer
		Dim i As Short
		Dim maxR As Short
		Dim CanDelete As Boolean
		
		startYRange = 0
		If startrow > 0 Then
			startYRange = ws.Cells(startrow, "A").Top
		End If
		endYRange = 0
		If endrow > 0 Then
			endYRange = ws.Cells(endrow, "A").Top
		End If
		
		ws.Activate()
		i = 1
		maxR = ws.Shapes.Count
		Do While i <= maxR
			CanDelete = False
			If ws.Shapes.Item(i).Top >= startYRange Then
				If ws.Shapes.Item(i).Top <= endYRange Then
					CanDelete = True
				End If
			End If
			' Deleting renumbers the Shapes collection, so the scan restarts at 1 and the count is
			' read again on every pass.
			If CanDelete Then
				ws.Shapes.Item(i).Delete()
				i = 1
			Else
				i = i + 1
			End If
			maxR = ws.Shapes.Count
		Loop 
		
		Exit Sub
ErrorHandler: 
		CreazioneScheda.WriteErrorLog(Err.Number, Err.Description, Erl, "varExcelDeleteShapesInRange")
	End Sub
	
	
	
	''' <summary>
	''' strCell is expected to look like "$1154$/AB$": characters 2-5 give "1154", and the text
	''' between "/" and the last character gives "AB", so the key becomes "$1156$/AB$". 1154 maps to
	''' 1156 and 1155 to 1157.
	''' </summary>
	Function varExcelFindRealRowColor(ByVal strCell As String, ByVal strvalues As String) As Integer
		On Error GoTo ErrorHandler : 
		Dim strTmp As Object
		Dim varrv As Object
		Dim i As Short
		Dim strTofind As String
		Dim strRf As String
		Dim strInfo As String
		Dim nPos As Integer
		Dim NewColor As Integer
		
		NewColor = 0
		strRf = Mid(strCell, 2, 4)
		nPos = InStr(strCell, "/")
		strInfo = Mid(strCell, nPos + 1, Len(strCell) - nPos - 1)
		
		If strRf = "1154" Then strTofind = "1156"
		If strRf = "1155" Then strTofind = "1157"
		strTofind = "$" & strTofind & "$/" & strInfo & "$"
		' strvalues holds "#"-separated records of the form key;RGB(r,g,b); keys are matched
		' trimmed and case-insensitively, and the first match is parsed into an RGB colour, e.g.
		' RGB(255,0,0) gives 255. No match returns 0.
		strTmp = Split(strvalues, "#")
		For i = 0 To UBound(strTmp)
			varrv = Split(strTmp(i), ";")
			If Trim(UCase(varrv(0))) = Trim(UCase(strTofind)) Then
				Dim strtmp1 As String
				Dim strVal As Object
				strtmp1 = Replace(Replace(varrv(1), ")", ""), "RGB(", "")
				strVal = Split(strtmp1, ",")
				NewColor = RGB(CInt(strVal(0)), CInt(strVal(1)), CInt(strVal(2)))
				Exit For
			End If
		Next 
		
		varExcelFindRealRowColor = NewColor
		
		Exit Function
ErrorHandler: 
		CreazioneScheda.WriteErrorLog(Err.Number, Err.Description, Erl, "varExcelFindRealRowColor")
	End Function
	
	
	
	''' <summary>
	''' Compares PrinterName with each installed printer's DeviceName and returns True on the first
	''' exact match.
	''' </summary>
	Public Function varPrinterExists(ByRef PrinterName As String) As Boolean
		On Error GoTo ErrorHandler : Dim ptr As Printer
		
		varPrinterExists = False
		For	Each ptr In GlobalModule.Printers
			If ptr.DeviceName = PrinterName Then
				varPrinterExists = True
				Exit Function
			End If
		Next ptr
		
		Exit Function
		
ErrorHandler: 
		CreazioneScheda.WriteErrorLog(Err.Number, Err.Description, Erl, "varPrinterExists")
	End Function
	
	''' <summary>
	''' Replaces the tallest shape in the workbook with the picture from NameFile, scaled to fit
	''' inside that shape's box and rotated a quarter turn when the shape and the image differ in
	''' orientation. Returns False when the workbook has no shapes.
	''' </summary>
	Public Function varExcelAddBitmapSUM_OOWriter_V1(ByRef CurrentWorkbook As Object, ByVal NameFile As String) As Boolean
		On Error GoTo ErrorHandler : Dim image As Object
		
		Dim wks As Worksheet
		Dim FaktorH As Double
		Dim FaktorW As Double
		Dim Faktor As Double
		Dim currheight As Double
		Dim currwidth As Double
		Dim tmpheight As Integer
		Dim tmpwidth As Integer
		Dim tmpleft As Integer
		Dim tmptop As Integer
		Dim redefined As Boolean
		
		Dim typeIns As Short
		
		Dim ImmagineHeight As Integer
		Dim ImmagineWidth As Integer
		Dim shpMaxHeight As Short
		Dim sheetCounterClosest As Short
		Dim shpCounterClosest As Short
		Dim i As Short
		Dim indxwrk As Short
		
		
		varExcelAddBitmapSUM_OOWriter_V1 = False
		shpMaxHeight = 0
		sheetCounterClosest = 0
		shpCounterClosest = 0
		indxwrk = 0
		For i = 1 To CurrentWorkbook.Worksheets.Count
			wks = CurrentWorkbook.Worksheets(i)
			indxwrk = 1
			' The sheet is activated before its shapes are selected, because Excel selects shapes
			' only on the active sheet. A later shape replaces the current one only when strictly
			' taller, so ties keep the first found.
			wks.Activate()
			For j As Short = 1 To wks.Shapes.Count
				wks.Shapes.Item(j).Select()
				If shpCounterClosest = 0 Then
					shpMaxHeight = CShort(wks.Shapes.Item(j).Height)
					sheetCounterClosest = i
					shpCounterClosest = j
				Else
					If shpMaxHeight < wks.Shapes.Item(j).Height Then
						shpMaxHeight = CShort(wks.Shapes.Item(j).Height)
						sheetCounterClosest = i
						shpCounterClosest = j
					End If
				End If
			Next 
		Next 
		
		If sheetCounterClosest > 0 And shpCounterClosest > 0 Then
			
			wks = CurrentWorkbook.Worksheets(sheetCounterClosest)
			tmpheight = CInt(wks.Shapes.Item(shpCounterClosest).Height)
			tmpwidth = CInt(wks.Shapes.Item(shpCounterClosest).Width)
			tmpleft = CInt(wks.Shapes.Item(shpCounterClosest).Left)
			tmptop = CInt(wks.Shapes.Item(shpCounterClosest).Top)
			varReadImageInfo(NameFile)

			ImmagineWidth = m_Width
			ImmagineHeight = m_Height
			' A size of -1 makes AddPicture keep the picture's own size, which is then read back
			' from the shape for the orientation test.
			If ImmagineWidth = 0 Or ImmagineHeight = 0 Then
				ImmagineWidth = -1
				ImmagineHeight = -1
			End If

			typeIns = 2
			
			If typeIns = 2 Then
				image = wks.Shapes.AddPicture(NameFile, MsoTriState.msoFalse, MsoTriState.msoTrue, tmpleft, tmptop, ImmagineWidth, ImmagineHeight)
			Else
				image = wks.Shapes.AddOLEObject(ClassType:=System.Reflection.Missing.Value, Filename:=NameFile, Link:=False, DisplayAsIcon:=False)
			End If
			If ImmagineWidth < 0 Then
				ImmagineWidth = image.Width
				ImmagineHeight = image.Height
			End If
			wks.Shapes.Item(shpCounterClosest).Delete()
			' Dividing by the larger ratio makes the picture fit inside the box with its aspect
			' kept, e.g. box 200x100 and picture 400x100 give ratios 1 and 2, so the picture
			' becomes 200x50.
			FaktorH = image.Height / tmpheight
			FaktorW = image.Width / tmpwidth
			
			If FaktorH > FaktorW Then
				Faktor = FaktorH
			Else
				Faktor = FaktorW
			End If
			
			image.Left = tmpleft
			image.Top = tmptop
			
			currheight = image.Height
			currwidth = image.Width
			
			currheight = currheight / Faktor
			currwidth = currwidth / Faktor
			
			image.Height = currheight
			image.Width = currwidth
			
			If tmpwidth > tmpheight Then
				If ImmagineWidth < ImmagineHeight Then
					redefined = True
				End If
			Else
				If ImmagineWidth > ImmagineHeight Then
					redefined = True
				End If
			End If
			' A landscape box holding a portrait image, or the reverse, gets a -90 degree
			' rotation, and Left and Top are shifted so the turned picture sits centred on the old
			' box.
			If redefined Then
				image.Left = tmpleft - ((tmpheight - tmpwidth) / 2) + ((tmpwidth - currwidth) / 2)
				image.Top = tmptop - ((tmpwidth - tmpheight) / 2) + ((tmpheight - currheight) / 2)
				image.IncrementRotation(-90)
			End If
			varExcelAddBitmapSUM_OOWriter_V1 = True
			
		End If
		' indxwrk is set to 1 whenever the workbook has any worksheet, so the first sheet is
		' active again on return.
		If indxwrk > 0 Then
			CurrentWorkbook.Worksheets(indxwrk).Activate()
		End If
		Exit Function
ErrorHandler: 
		CreazioneScheda.WriteErrorLog(Err.Number, Err.Description, Erl, "varExcelAddBitmapSUM_OOWriter_V1")
	End Function
	
	''' <summary>
	''' Searching for the "*" wildcard matches any cell with a value, so the row counts as empty
	''' only when columns B to DD all have no value; column A and columns past DD are not checked.
	''' </summary>
	Function varExcelIsRowEmpty(ByRef wks As Object, ByVal rownumber As Object) As Object
		On Error GoTo ErrorHandler : Dim cella As Object
		Dim retVal As Boolean
		
		retVal = True
		
		cella = wks.Range("B" & rownumber & ":DD" & rownumber)
		If cella.Find(What:="*", LookIn:=XlFindLookIn.xlValues, LookAt:=XlLookAt.xlPart, SearchDirection:=XlSearchDirection.xlPrevious, SearchOrder:=XlSearchOrder.xlByColumns, MatchCase:=False, SearchFormat:=False) Is Nothing Then
			retVal = True
		Else
			retVal = False
		End If
		
		cella = Nothing
		
		varExcelIsRowEmpty = retVal
		Exit Function
ErrorHandler: 
		CreazioneScheda.WriteErrorLog(Err.Number, Err.Description, Erl, "varExcelIsRowEmpty")
	End Function
	
End Module
