Friend Class CreazioneSchedaForm
	Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Called only from AddPicture_RTF, with the same file as source and destination, so the
    ''' picture file is rewritten using the two values read from the template marker; the Boolean
    ''' result is not checked.
    ''' </summary>
    Private Declare Function Stretch_FileBitmap Lib "StretchB" Alias "_Stretch_FileBitmap@24" (ByVal filenameSrc As String, ByVal filenameDest As String, ByVal dx As Double, ByVal dy As Double) As Boolean

    Private Declare Function FindExecutable Lib "shell32.dll" Alias "FindExecutableA" (ByVal lpFile As String, ByVal lpDirectory As String, ByVal lpResult As String) As Integer

    ''' <summary>
    ''' 770 is the Win32 WM_PASTE message; sent to rtfData, it pastes the clipboard at the caret,
    ''' which the picture routines leave where a marker was deleted.
    ''' </summary>
    Private Const WM_PASTE As Integer = 770
    Private Declare Function SendMessage Lib "user32" Alias "SendMessageA"(ByVal hWnd As Integer, ByVal wMsg As Integer, ByVal wParam As Integer, ByRef lParam As Object) As Integer
	''' <summary>
	''' Errors in opening, reading or loading are logged rather than raised, and the Boolean from
	''' CaricaFileEdAggiorna_RTF is discarded, so a failed fill still opens whatever sheet name it
	''' passed back.
	''' </summary>
	Public Sub CaricaScheda_RTF(ByVal NomeDelFileDaCaricare As String, ByVal PathWordPad As String, ByVal loadResult As Boolean)
		Dim NomeDelPrototipo, NomeDellaScheda As String
		
		On Error GoTo errore
		
		' The script's first two lines name the template and the output; CaricaFileEdAggiorna_RTF
		' reads on from the third (the picture) and the code/value pairs.
		FileOpen(1, NomeDelFileDaCaricare, OpenMode.Input)
		NomeDelPrototipo = LineInput(1)
		NomeDellaScheda = LineInput(1)
		rtfData.LoadFile(NomeDelPrototipo)
		Call CaricaFileEdAggiorna_RTF(1, NomeDelPrototipo, NomeDellaScheda)
		FileClose(1)
		
		' NomeDellaScheda now names the last file written, which is shown in WordPad.
		If loadResult Then
			' Both paths are quoted so spaces in either do not split the command line.
			Shell("""" & PathWordPad & """ """ & NomeDellaScheda & """", AppWinStyle.NormalFocus)
		End If
		Exit Sub
		
errore: 
		' Closing file number 1 here frees it for the next script even when the failure came
		' mid-read.
		FileClose(1)
		WriteErrorLog(CStr(Err.Number), Err.Description, CStr(Erl), "CreazioneSchedaForm.CaricaScheda_RTF")
	End Sub
	''' <summary>
	''' Single-sheet variant: after the picture line it reads plain old/new pairs to end of file,
	''' with no numbered rows or note and picture codes, and saves once.
	''' </summary>
	Public Sub CaricaFileEdAggiorna_RTF_OLD(ByVal IndiceDelFileDaCaricare As Short, ByVal NomeDellaScheda As String)
		Dim nomefile, testoold, testonew As String
		
		nomefile = LineInput(IndiceDelFileDaCaricare)
		Call AddPicture_RTF(nomefile)
		Do While EOF(IndiceDelFileDaCaricare) = False
			testoold = LineInput(IndiceDelFileDaCaricare)
			testonew = LineInput(IndiceDelFileDaCaricare)
			Call TextReplace_RTF(testoold, testonew)
		Loop 
		
		rtfData.SaveFile(NomeDellaScheda)
	End Sub
	''' <summary>
	''' Reads the rest of the open script into the template already loaded in rtfData;
	''' NomeDellaPrimaScheda is the output name going in and the last sheet written coming out, and
	''' the result is False only when the error handler ran.
	''' </summary>
	Public Function CaricaFileEdAggiorna_RTF(ByVal IndiceDelFileDaCaricare As Short, ByVal NomeDelPrototipo As String, ByRef NomeDellaPrimaScheda As String) As Boolean
        Dim NomeDellaScheda, bitmap, CampoMemo, testoold, NomeCampo As String
        Dim linea As String = String.Empty
		Dim nomearray(1000), codicearray(1000), AppoArray(1000), memoarray(1000), valorearray(1000), testonew As String
		Dim i, k As Short
		Dim origine, EndOccur, NumOccur, temp2, N_Codici As Short
		Dim bNuovaScheda, bTrovato, DoPaginaAttiva As Boolean
		Dim N_Pagina, N_Occorrenza, PrimoDoppioni As Short
		Dim temp, temp1 As Short
		Dim g_PaginaAttiva, PaginaCercata, NomeDelFileDaCaricare As String
		
		NomeDellaScheda = NomeDellaPrimaScheda
		
        On Error GoTo errore
		
        bitmap = LineInput(IndiceDelFileDaCaricare)
		Call AddPicture_RTF(bitmap)
		NumOccur = 0
		N_Codici = 0
		For i = 1 To 1000
			nomearray(i) = ""
			memoarray(i) = ""
			AppoArray(i) = False
			codicearray(i) = ""
			valorearray(i) = ""
		Next 
		rtfData.SelectionStart = 0
		N_Occorrenza = 1
		PrimoDoppioni = 1
		bTrovato = True
		' Counts the rows the template offers: starting at /2@, each consecutive /n@ found adds
		' one, so a template with /2@ and /3@ but no /4@ gives PrimoDoppioni = 3.
		Do While bTrovato = True
			N_Occorrenza = N_Occorrenza + 1
			PaginaCercata = "/" & Trim(Str(N_Occorrenza)) & "@"
			k = rtfData.Find(PaginaCercata, 0, RichTextBoxFinds.None)
			If k <> -1 Then
				bTrovato = True
			Else
				bTrovato = False
			End If
			If bTrovato = True Then
				PrimoDoppioni = PrimoDoppioni + 1
			End If
		Loop 
		' leggere caratteristiche della scheda
		N_Pagina = 0
		EndOccur = 0
		DoPaginaAttiva = False
		bNuovaScheda = True
		
		rtfData.SelectionStart = 0
		Do While bNuovaScheda = True
			bNuovaScheda = False
			N_Pagina = N_Pagina + 1
			temp = 1
			temp1 = 1
			' DoPaginaAttiva makes the first pass on a new sheet reuse linea and CampoMemo from
			' the pair that overflowed the previous sheet instead of reading a new one.
			Do While (EOF(IndiceDelFileDaCaricare) = False Or DoPaginaAttiva) And bNuovaScheda = False
				If N_Pagina > 1 And DoPaginaAttiva Then
					DoPaginaAttiva = False
				Else
					
					linea = LineInput(IndiceDelFileDaCaricare)
					CampoMemo = LineInput(IndiceDelFileDaCaricare)
				End If
				
				testoold = linea
				' analizza il campo
				origine = InStr(testoold, "/")
				If origine > 0 Then
					NomeCampo = Strings.Left(testoold, origine - 1)
					temp2 = NumOccur
					' EndOccur holds the rows placed on earlier sheets, so with 3 rows per sheet
					' an input X/4@ becomes row 1 of sheet 2 and is rewritten as X/1@.
					NumOccur = Val(Mid(testoold, origine + 1)) - EndOccur
					If N_Pagina > 1 Then
						testoold = NomeCampo & "/" & Trim(Str(NumOccur)) & "@"
					End If
					' se numoccur = 1 allora memorizzo il nome del campo
					
					If NumOccur = 1 Then
						' Row 1 fixes the column order: each field name takes the next temp slot
						' and is marked in AppoArray only if the template contains its code.
						nomearray(temp) = NomeCampo
						memoarray(temp) = CampoMemo
						k = rtfData.Find(testoold, 0, RichTextBoxFinds.None)
						If k <> -1 Then
							AppoArray(temp) = True : Call TextReplace_RTF(testoold, CampoMemo)
						End If
						temp = temp + 1
					ElseIf NumOccur > 1 Then 
						' A rise in NumOccur means a new row has begun; beyond PrimoDoppioni the
						' sheet is full, so the pair is held for the next sheet and NumOccur steps
						' back to the last row placed, otherwise the column counter temp1 restarts
						' at 1.
						If NumOccur > temp2 Then
							If NumOccur > PrimoDoppioni Then
								bNuovaScheda = True
								NumOccur = NumOccur - 1
							Else
								temp1 = 1
							End If
						End If
						' Later rows fill a column only when that column's row 1 code was found,
						' matched by position through temp1.
						If bNuovaScheda = False And AppoArray(temp1) Then
							Call TextReplace_RTF(testoold, CampoMemo)
						End If
						If bNuovaScheda = False Then temp1 = temp1 + 1
					Else
						' A number of 0 or less, as when the text after the slash is not numeric,
						' is replaced literally.
						Call TextReplace_RTF(testoold, CampoMemo)
					End If
				Else
					' memorizzare codice nota e nome file della bitmap
					N_Codici = N_Codici + 1
					' Codes without a slash are kept so they can be replayed on every following
					' sheet.
					codicearray(N_Codici) = testoold
					valorearray(N_Codici) = CampoMemo
					' Codes 1200 and 1203 insert a file's rich text and 1204 a picture; with an
					' empty value they fall through to plain replacement, which removes the code.
					If testoold = "@1200@" And CampoMemo <> "" Then
						Call NoteReplace_RTF(testoold, CampoMemo)
					ElseIf testoold = "@1203@" And CampoMemo <> "" Then 
						Call NoteReplace_RTF(testoold, CampoMemo)
					ElseIf testoold = "@1204@" And CampoMemo <> "" Then 
						Call BitmapReplace_RTF(testoold, CampoMemo)
					Else
						Call TextReplace_RTF(testoold, CampoMemo)
					End If
				End If
			Loop 
			rtfData.SelectionStart = 0
			N_Occorrenza = 1
			bTrovato = True
			' Blanks unused rows: with NumOccur = 2 and /3@ present, every marked field's name/3@
			' code is replaced by nothing, continuing until a row number is missing from the
			' template.
			Do While bTrovato = True
				g_PaginaAttiva = "/" & Trim(Str(NumOccur + N_Occorrenza)) & "@"
				N_Occorrenza = N_Occorrenza + 1
				k = rtfData.Find(g_PaginaAttiva, 0, RichTextBoxFinds.None)
				If k <> -1 Then
					bTrovato = True
				Else
					bTrovato = False
				End If
				If bTrovato = True Then
					For i = 1 To temp
						If AppoArray(i) Then
							testonew = nomearray(i) & g_PaginaAttiva
							Call TextReplace_RTF(testonew, "")
						End If
					Next 
				End If
			Loop ' per tutte le pagine
			
			rtfData.SelectionStart = 0
			k = rtfData.Find("@", 0, RichTextBoxFinds.None)
			If k <> -1 Then
				bTrovato = True
			Else
				bTrovato = False
			End If
			' If any @ remains, bare field names are replaced by their row 1 values.
			If bTrovato = True Then
				For i = 1 To temp
					Call TextReplace_RTF(nomearray(i), memoarray(i))
				Next 
			End If
			
            'nuova scheda
			If bNuovaScheda = True Then
				' Sheet names are the first name without its extension plus the sheet number:
				' scheda.doc gives scheda1.doc, then scheda2.doc next; a one-sheet run keeps the
				' original name.
				origine = InStrRev(NomeDellaPrimaScheda, ".")
				NomeDelFileDaCaricare = Strings.Left(NomeDellaPrimaScheda, origine - 1)
				NomeDellaScheda = NomeDelFileDaCaricare & Trim(Str(N_Pagina)) & ".doc"
				rtfData.SaveFile(NomeDellaScheda, System.Windows.Forms.RichTextBoxStreamType.RichText)
                NomeDellaScheda = NomeDelFileDaCaricare & Trim(Str(N_Pagina + 1)) & ".doc"
				rtfData.LoadFile(NomeDelPrototipo)
				Call AddPicture_RTF(bitmap)
				For i = 1 To N_Codici
					If (codicearray(i) = "@1200@" Or codicearray(i) = "@1203@") And valorearray(i) <> "" Then
						Call NoteReplace_RTF(codicearray(i), valorearray(i))
					ElseIf codicearray(i) = "@1204@" And valorearray(i) <> "" Then 
						Call BitmapReplace_RTF(codicearray(i), valorearray(i))
					Else
						Call TextReplace_RTF(codicearray(i), valorearray(i))
					End If
				Next i
				' EndOccur grows by the rows per sheet so the next sheet's numbering starts again
				' at 1.
				EndOccur = EndOccur + PrimoDoppioni
				DoPaginaAttiva = True
			Else
				rtfData.SaveFile(NomeDellaScheda, System.Windows.Forms.RichTextBoxStreamType.RichText)
			End If
		Loop 
		
        NomeDellaPrimaScheda = NomeDellaScheda
        Return True
errore: 
        CaricaFileEdAggiorna_RTF = False
        On Error GoTo 0
		
        ' Passes back the name of the last sheet, on success above as well.
        NomeDellaPrimaScheda = NomeDellaScheda
	End Function
	''' <summary>
	''' Overwrites the first whole-word match so the text keeps its length where it can: a shorter
	''' value is padded with spaces, and a longer one also overwrites the characters after the code
	''' up to the next line break. Replacing X/1@ by AB gives AB plus two spaces; by ABCDEF it takes
	''' the code and the next two characters.
	''' </summary>
	Public Sub TextReplace_RTF(ByVal textOld As String, ByVal textNew As String)
		Dim temp, i As Short
		
		' An empty code (the unused slot after the last field) replaces nothing.
		If textOld = "" Then Exit Sub
		rtfData.SelectionStart = 0
		i = rtfData.Find(textOld, 0, RichTextBoxFinds.WholeWord)

		If i <> - 1 Then
			' Find selects the match on Windows but not under Mono, so the match is selected here.
			rtfData.Select(i, Len(textOld))
			temp = rtfData.SelectionLength
			Dim picchi As Short
			Dim pcr As Short
			If temp < Len(textNew) Then   'replace will fail if this happens
				rtfData.SelectionLength = Len(textNew)
				pcr = InStr(rtfData.SelectedText, Chr(13))
				picchi = pcr

				pcr = InStr(rtfData.SelectedText, Chr(10))
				If pcr > 0 And (picchi = 0 Or pcr < picchi) Then picchi = pcr

				If picchi > 0 Then rtfData.SelectionLength = picchi - 1
			ElseIf temp <> Len(textNew) Then 
				textNew = textNew & Space(temp - Len(textNew))
			End If
			rtfData.SelectedText = textNew
		End If
	End Sub
	
	''' <summary>
	''' Replaces the code with the full rich text of the named file, loaded through the hidden
	''' rtfDataTemp; an error before the insert leaves the code in place and is not reported.
	''' </summary>
	Public Sub NoteReplace_RTF(ByVal textOld As String, ByVal filename As String)
		Dim i As Short
		
        On Error GoTo NonRiesco
		
		If filename <> "" Then
			rtfDataTemp.Visible = False
			rtfDataTemp.LoadFile(filename)
			rtfDataTemp.SelectionStart = 0
			rtfData.SelectionStart = 0
			i = rtfData.Find(textOld, 0, RichTextBoxFinds.WholeWord)
			If i <> - 1 Then
				rtfData.Select(i, Len(textOld))
				rtfData.SelectedRtf = rtfDataTemp.Rtf
			End If
		Else
			Call TextReplace_RTF(textOld, "")
		End If
		
NonRiesco: 
        On Error GoTo 0
	End Sub
	
	Public Sub AddPicture_RTF(ByVal filename As String)
		Dim pStart, pEnd, pPosiz, padd As Short
		Dim dx, dy As Double
		Dim ris As Boolean
		Dim pDimensione As String
		
        On Error GoTo A

        rtfData.SelectionStart = 0

        pStart = rtfData.Find("@BITMAP,", 0, RichTextBoxFinds.None)

        If pStart < 0 Then
            Exit Sub
        End If
        pPosiz = pStart
        ' 8 is the length of @BITMAP, so parsing starts at the first number.
        pStart = pStart + 8
        pEnd = rtfData.Find(",", pStart, RichTextBoxFinds.None)

        If pEnd < 0 Then
            Exit Sub
        End If
        rtfData.SelectionStart = pStart
        rtfData.SelectionLength = pEnd - pStart

        pDimensione = rtfData.SelectedText

        dx = Val(pDimensione)

        pStart = pEnd + 1
        pEnd = rtfData.Find("@", pStart, RichTextBoxFinds.None)

        If pEnd < 0 Then
            Exit Sub
        End If
        rtfData.SelectionStart = pStart
        rtfData.SelectionLength = pEnd - pStart

        pDimensione = rtfData.SelectedText

        dy = Val(pDimensione)
        padd = pEnd

        'non copio nulla per errore di Word
        rtfData.SelectionStart = pPosiz
        rtfData.SelectionLength = (padd - pPosiz) + 1
        rtfData.SelectedText = ""

        ' The file is rescaled in place and then pasted through the clipboard, replacing the
        ' clipboard's previous contents.
        ris = Stretch_FileBitmap(filename, filename, dx, dy)
        My.Computer.Clipboard.Clear()
        My.Computer.Clipboard.SetImage(Image.FromFile(filename))

        SendMessage(rtfData.Handle.ToInt32, WM_PASTE, 0, 0)

A:
    End Sub
	
	''' <summary>
	''' Only a match after position 0 is replaced: the code is deleted and the picture pasted at the
	''' caret left there. With no handler here, errors go to the caller's On Error handler.
	''' </summary>
	Public Sub BitmapReplace_RTF(ByVal codice As String, ByVal filename As String)
		Dim i As Short
		
		rtfData.SelectionStart = 0
		i = rtfData.Find(codice, 0, RichTextBoxFinds.None)
		If i > 0 Then
			rtfData.Select(i, Len(codice))
			rtfData.SelectedText = ""
			My.Computer.Clipboard.Clear()
            My.Computer.Clipboard.SetImage(Image.FromFile(filename))
            SendMessage(rtfData.Handle.ToInt32, WM_PASTE, 0, 0)
		End If
	End Sub
End Class
