Imports word = Microsoft.Office.Interop.Word

''' <summary>
''' The script file read here starts with the template path, then the output path, then a picture
''' path, followed by code/value line pairs. CaricaScheda reads the header and dispatches the work.
''' The Word path fills the template group by group in CaricaFileEdAggiorna.
''' </summary>
Module CreazioneScheda

#Region "SCHEDARIA DEGLI STRUMENTI UTILI PER L'AUTOMAZIONE (CREAZIONE SCHEDA)"
#Region "PRIMO GRUPPO - SCHEDARIA DEGLI STRUMENTI PER L'APERTURA / MODIFICA / STAMPA / CONVERSIONE DI UNA SCHEDA TIPO MICROSOFT WORD O WORDPAD"

    ' Utilizzata nell'ambito di Microsoft WORD al fine di individuare il programma WORDPAD.
    Public Declare Function GetPrivateProfileInt Lib "kernel32" _
    Alias "GetPrivateProfileIntA" (ByVal lpApplicationName As String, _
      ByVal lpKeyName As String, ByVal nDefault As Integer, _
      ByVal lpFileName As String) As Integer

    ' Utilizzata nell'ambito di Microsoft WORD al fine di individuare il programma WORDPAD.

    Public Declare Function GetPrivateProfileString Lib "kernel32" _
    Alias "GetPrivateProfileStringA" (ByVal lpApplicationName As String, _
      ByVal lpKeyName As Object, ByVal lpDefault As String, _
      ByVal lpReturnedString As String, ByVal nSize As Integer, _
      ByVal lpFileName As String) As Integer

#Region "PRINT UTILITY"
    ' Utilizzata per stabilire se nella generazione del report è inviata la conversione del formato .doc a .html .
    Public OutputReportHTML As Boolean
    ' Utilizzata per stabilire se nella generazione del report è inviata la conversione del formato .doc a .pdf .
    Public OutputReportPDF As Boolean
    ' Utilizzata per stabilire se nella generazione dei grafici ci serviamo del cad3dinspect oppure del sketchup.
    Public Versione3DInspect As Boolean

    ' Utilizzata al fine del controllo della directory temporanea.
    Public Const DIRECTORY_REG_KEY_PDFCREATOR As String = "Software\PDFCreator\Program"
    ' Utilizzata al fine del controllo della directory temporanea.
    Public Const DIRECTORY_VALUE_NAME_PDFCREATOR As String = "AutosaveDirectory"
    ' Utilizzata al fine del controllo della directory temporanea.
    Public Const AUTO_START_PROGRAM_PDFCREATOR As String = "AutosaveStartStandardProgram"

#End Region

#End Region
#Region "SCHEDARIA DEGLI STRUMENTI PER IL CONTROLLO DI ERRORE"
    ''' <summary>
    '''  Considerate le peculiarita’ di implementazione delel procedure che costituiscono la parte piu’ importante dei vari modelli di report,
    ''' e’ risultato opportuno predisporre un tool per il tracciamento degli errori eventualmente intervenuti in fase di implementazione dei vari
    ''' report. A tal proposito e’ stata predisposta una procedura per la scrittura di un log relativo a dati utili per il debugging dell’errore occorso.
    ''' Le indicazioni di errore sono scritte nel file log_reports.txt nella cartella del programma.
    ''' </summary>
    ''' <param name="vcode"></param>
    ''' <param name="vdescription"></param>
    ''' <param name="LineNumber"></param>
    ''' <param name="SubName"></param>
    ''' <remarks></remarks>
    Public Sub WriteErrorLog(ByVal vcode As String, ByVal vdescription As String, ByVal LineNumber As String, ByVal SubName As String)

        ' Any failure while writing the log is dropped, so logging never raises into callers.
        On Error GoTo Err_Message

        Dim intFilenumberErr_Message As Short
        Dim stringa As String
        ' Each line reads "time: [SubName] - Line n - code - description".
        stringa = CStr(Now) & ": [" & SubName & "] - Line " & LineNumber & " - " & vcode & " - " & vdescription

        intFilenumberErr_Message = FreeFile()
        ' Append creates log_reports.txt in the program folder if it is missing. FreeFile avoids
        ' clashing with the fixed number 1 used for the script.
        FileOpen(intFilenumberErr_Message, My.Application.Info.DirectoryPath & "\log_reports.txt", OpenMode.Append)
        PrintLine(intFilenumberErr_Message, stringa)
        FileClose(intFilenumberErr_Message)

Err_Message:
        Exit Sub
    End Sub

    ''' <summary>
    ''' datato un numero definito di pixel il disegno ha almeno una dimesione in esso contenuta
    ''' Orientamento dei disegni non necessariamente delle immagini in quanto spesso dipende anche dalla risoluzione del monitor ed altro
    ''' </summary>
    ''' <param name="NameFile"></param>
    ''' <param name="WidthBmp"></param>
    ''' <param name="HeightBmp"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function BitmapDaRuotare(ByVal NameFile As String, ByVal WidthBmp As Single, ByVal HeightBmp As Single) As Boolean

        On Error GoTo Err_Message

        Dim WidthImage As Integer
        Dim HeightImage As Integer

        ' Returns True when the picture's orientation differs from the box: a wide box with a tall
        ' picture, or the reverse. A 200 x 100 box with a 300 x 600 picture gives True. A square
        ' box counts as tall, so only a wide picture gives True, and a square picture never does.
        ' On error the result stays False.
        BitmapDaRuotare = False

        ' Inseriamo l'immagine nella clipboard
        ' (read from the file's bytes, which MONO_IOMAP maps for a backslash path, as GDI+ does not)
        Dim picture As System.Drawing.Image = System.Drawing.Image.FromStream(New IO.MemoryStream(IO.File.ReadAllBytes(NameFile)))
        My.Computer.Clipboard.SetImage(picture)

        ' Il codice function non viene eseguire allo stesso modo in quanto la Function non viene utilizzata solamente dallo sketchup
        ' ma anche da cad3dinspect solo che in quest'ultimo caso dipendendo dalla risoluzione l'immagine potrebbe avere anche le dimesini
        ' verticali per cui possiamo introdurre lo swap delle dimensioni e vedere se la geometria simbolica della figura allocata all'interno
        ' della tabella si puo' o meno orientare internamente alla tabella stessa.

        ' The size is read from the picture itself: under Mono the clipboard gives no picture back.
        HeightImage = picture.Height
        WidthImage = picture.Width

        ' The clipboard is left empty, so anything the caller placed there before is lost; callers
        ' must fill it after this call.
        My.Computer.Clipboard.Clear()

        If WidthBmp > HeightBmp Then
            If WidthImage < HeightImage Then
                BitmapDaRuotare = True
            End If
        Else
            If WidthImage > HeightImage Then
                BitmapDaRuotare = True
            End If
        End If

        Exit Function

Err_Message:
        WriteErrorLog(CStr(Err.Number), Err.Description, CStr(Erl), "BitmapDaRuotare")
        On Error GoTo 0

    End Function

    ''' <summary>
    ''' Redamazione del programma in uscita per N (=2) secondi. Sarebbe opportuno istruire questa parte di codice in un
    ''' opportuna regione del codice.
    ''' </summary>
    ''' <remarks></remarks>
    Public Sub temporizzatore()

        Dim Finish As Double
        ' Imposta Finish all'istante in cui sono decorsi i due secondi di attesa.
        Finish = DateAndTime.Timer + 2
        ' DoEvents keeps the form responding during the two-second wait.
        Do While DateAndTime.Timer < Finish
            System.Windows.Forms.Application.DoEvents()     ' Cede il controllo al sistema operativo in attesa.
        Loop

    End Sub

#End Region

#Region "SCHEDARIA DEGLI STRUMENTI PER IL CARICAMENTO DEL SOTTOPROGRAMMA"

    ''' <summary>
    ''' Caricamento di un sottoprogramma la cui modalita’ di caricamento è funzione del contenuto della prima riga.
    ''' </summary>
    ''' <param name="nomeDelFileDaCaricare"></param>
    ''' <remarks></remarks>
    Public Sub CaricaScheda(ByVal nomeDelFileDaCaricare As String)

        On Error GoTo Err_Message

        Dim intFilenumberCarica As Short
        Dim nomeRTF As String
        Dim nomeDelPrototipo As String
        Dim PathWordPad As String
        Dim sgn As Short
        ' Al fine di individuare l'estensione di nome del file di lavoro
        Dim ExcelOption As Boolean = False
        ' Al fine di individuare l'estensione di nome del file di lavoro
        Dim OOWriterOption As Boolean = False
        ' Controllo se le scheda sono salvate
        Dim SchedaSalvataOnLine As Boolean = False
        ' Visualizzazione del risultato a fine elaborazione
        Dim caricaRisultato As Boolean
        ' Stampa del risultato a fine elaborazione
        Dim stampaRisultato As Boolean
        ' These flags are reset on every call, because CaricaFileEdAggiorna reads the public ones.
        SchedaSalvataOnLine = False
        ' E' generato il report in formato html?
        OutputReportHTML = False
        ' E' generato il report in formato pdf?
        OutputReportPDF = False
        caricaRisultato = True
        stampaRisultato = False
        ' Dichiarazione della variabile per selezionare la versione dello sketchup
        Versione3DInspect = False

        ' Apertura della scheda
        intFilenumberCarica = 1
        ' File number 1 is fixed. It is closed before each reopen and before dispatch, because
        ' CaricaScheda_WORD opens the same number. A script with fewer than two lines fails at
        ' LineInput and is only logged.
        FileOpen(intFilenumberCarica, nomeDelFileDaCaricare, OpenMode.Input)

        ' Lettura della prima riga --> Individuazione del tipo di applicativo da utilizzare per l'elaborazione di
        ' caricamento.
        nomeDelPrototipo = LineInput(intFilenumberCarica)
        nomeRTF = LineInput(intFilenumberCarica)

        FileClose(intFilenumberCarica)

        ' Individuazione della schede master, excel
        sgn = InStr(nomeDelPrototipo, ".xls")
        ' The first line names the template. .xls, .odt and .ods select the spreadsheet path for
        ' now; the checks below can still change this.
        If sgn > 0 Then
            ExcelOption = True
        End If

        ' Individuazione della schede master .odt (gestita come scheda master excel)
        sgn = InStr(nomeDelPrototipo, ".odt")
        If sgn > 0 Then
            ExcelOption = True
        End If

        ' Individuazione della schede master .ods (gestita come scheda master excel)
        sgn = InStr(nomeDelPrototipo, ".ods")
        If sgn > 0 Then
            ExcelOption = True
        End If

        ' controlliamo se bisogna creare degli output in formato html
        sgn = InStr(nomeRTF, ".htm")
        ' The second line names the output, and ".htm" also matches ".html". HTML output keeps the
        ' result hidden in Word. If PDF is also requested, it also turns PDFCreator's start option
        ' off below.
        If sgn > 0 Then
            ' Ci accertiamo che il sistema di reporting ha cominciato la generazione degli output in formato HTML
            OutputReportHTML = True
            caricaRisultato = False
        End If

        ' controlliamo se bisogna creare degli output in formato pdf
        sgn = InStr(nomeRTF, ".pdf")
        If sgn > 0 Then
            ' Ci accertiamo che il sistema di reporting ha cominciato la generazione degli output in formato PDF
            OutputReportPDF = True
        End If

        'Selezione del arichamento dell'applicativo che in carica delle impostazioni delle pagine
        If ExcelOption Then
            ' Apertura della scheda --> lettura della prima riga.
            intFilenumberCarica = 1
            FileOpen(intFilenumberCarica, nomeDelFileDaCaricare, OpenMode.Input)
            nomeDelPrototipo = LineInput(intFilenumberCarica)
            ' Chiusura della scheda.
            FileClose(intFilenumberCarica)

            sgn = InStr(nomeDelPrototipo, ".doc")
            ' A first line that also contains ".doc" goes to Word instead.
            If sgn > 0 Then
                ' Ci accertiamo che in realta’ non si sta tentando il riempimento di schede WORD con indicazione di
                ' scheda master EXCEL.
                ExcelOption = False
            End If

        End If

        ' Apertura della scheda
        intFilenumberCarica = 1
        FileOpen(intFilenumberCarica, nomeDelFileDaCaricare, OpenMode.Input)

        ' Lettura della prima riga --> Individuazione del tipo di applicativo da utilizzare per l'elaborazione di
        ' caricamento.
        nomeDelPrototipo = LineInput(intFilenumberCarica)
        nomeRTF = LineInput(intFilenumberCarica)

        FileClose(intFilenumberCarica)

        ' Individuazione della schede master OOWriterOption
        sgn = InStr(nomeDelPrototipo, ".odt")
        ' .odt is checked last, so it ends on the OOWriter path even though it was flagged as
        ' Excel above.
        If sgn > 0 Then
            OOWriterOption = True
            ExcelOption = False
        End If

        ' Directory temporanea del programma.
        Dim directoryPath As String = My.Application.Info.DirectoryPath & "\tmp\"

        ' Aggiornamento --> del segmento della directory corrente.
        Dim anObject As Object = CreateObject("Scripting.FileSystemObject", "")
        ' Controllo che la directory esista e cancellazione dei file piu' vecchi di sei ore.
        If anObject.FolderExists(directoryPath) Then
            Dim aFolder As Object = anObject.GetFolder(directoryPath)
            Dim aFile As Object
            For Each aFile In aFolder.FILES
                ' Only files directly in tmp are checked. DateDiff counts hour boundaries crossed,
                ' so a file last changed at 10:59 is deleted at 17:00 (7 boundaries).
                If DateDiff(DateInterval.Hour, CDate(aFile.DateLastModified), Now) > 6 Then
                    aFile.delete()
                End If
            Next aFile

        End If

        ' tmp is created after the clean-up, so on the first run there is nothing to delete.
        If Not ExcelReport_V3.varDirExists(My.Application.Info.DirectoryPath & "/tmp/") Then
            MkDir(My.Application.Info.DirectoryPath & "/tmp/")
        End If

        ' Caso in cui c'è necessita' di generazione di un documento in formato pdf
        Dim index As Short
        Dim nuovoPath As String
        Dim PrintPdfYES As String
        Dim rvalue As Integer
        Dim hKeyPDF As Integer
        If OutputReportPDF Then
            ' Creo la directory nella quale stipo le infomazioni relative alla generazione del progetto in formato Word.
            index = InStrRev(nomeRTF, "\")
            ' Without a backslash in the output name, the PDFCreator settings are left unchanged.
            If index > 0 Then
                nuovoPath = Microsoft.VisualBasic.Left(nomeRTF, index - 1)
                ' Configurazione del driver della stampante PDF creator e del path nel quale depositare il file pdf
                rvalue = Program.RegOpenKeyEx(HKEY_CURRENT_USER, DIRECTORY_REG_KEY_PDFCREATOR, 0, -1, hKeyPDF)

                ' Values are written only when the key opens. The folder is stored without a
                ' trailing backslash.
                If rvalue = ERROR_SUCCESS And hKeyPDF <> 0 Then
                    rvalue = Program.RegSetValueEx(hKeyPDF, DIRECTORY_VALUE_NAME_PDFCREATOR, 0, REG_SZ, nuovoPath, Len(nuovoPath))

                    ' -- Solo il secondo lavoro ristabilisce il parametro di lancio di PDFCreator
                    ' Serve per passare informazioni all'utente il prmo lavoro e' per personalizzare nome e path, invece il
                    ' secondo lavoro viene lanciato senza pannello
                    If caricaRisultato Then
                        ' caricaRisultato is False only when HTML output was requested, so PDF
                        ' alone keeps the start option at "1".
                        PrintPdfYES = "1"
                    Else
                        PrintPdfYES = "0" ' off
                    End If
                    rvalue = Program.RegSetValueEx(hKeyPDF, AUTO_START_PROGRAM_PDFCREATOR, 0, REG_SZ, PrintPdfYES, Len(PrintPdfYES))
                    ' Chiude la chiave
                    rvalue = Program.RegCloseKey(hKeyPDF)
                End If
            End If
        End If

        If ExcelOption Then
            ' Caso in cui si genera un report in formato EXCEL
            ExcelReport.CaricaScheda_EXCEL(nomeDelFileDaCaricare, caricaRisultato, stampaRisultato, SchedaSalvataOnLine)

        ElseIf OOWriterOption Then
            ' Caso in cui si genera un report in formato OOWriter
            OOWriterReport_V1.CaricaScheda_OOWriter(nomeDelFileDaCaricare, caricaRisultato, stampaRisultato)

        Else
            ' Caso in cui si genera un report in formato WORDPAD o WORD
            PathWordPad = "C:\Program Files\Windows NT\Accessories\wordpad.exe"

            ' Se la generazione con WORD non va a buon fine carichiamo la scheda con WORDPAD
            If Not CaricaScheda_WORD(nomeDelFileDaCaricare, caricaRisultato, stampaRisultato, SchedaSalvataOnLine) Then

                ' After a Word failure, HTML mode still shows the result in the RTF viewer.
                If OutputReportHTML Then
                    ' In caso di output HTML il risultato viene comunque visualizzato
                    caricaRisultato = True
                End If

                CaricaScheda_RTF(nomeDelFileDaCaricare, PathWordPad, caricaRisultato)

            End If

        End If

        Exit Sub

Err_Message:
        ' Segnalazione di un errore
        WriteErrorLog(CStr(Err.Number), Err.Description, CStr(Erl), "CaricaScheda")

    End Sub

#End Region

#Region "SCHEDARIA DEGLI STRUMENTI PER L'APERTURA / MODIFICA / STAMPA / CONVERSIONE DI UNA SCHEDA TIPO MICROSOFT WORD"
    ''' <summary>
    ''' Caricamento del sottoprogramma e sua manipolazione in tipo WORD
    ''' </summary>
    ''' <param name="nomeDelFileDaCaricare"></param>
    ''' <param name="loadResult"></param>
    ''' <param name="printResult"></param>
    ''' <param name="converHTML"></param>
    ''' <returns>True se l'elaborazione con WORD e' andata a buon fine.</returns>
    ''' <remarks>
    ''' SCHEDARIA DEGLI STRUMENTI PER L’APERTURA / MODIFICA / STAMPA / CONVERSIONE DI UNA SCHEDA 
    ''' TIPO MICROSOFT WORD/OPENOFFICE WRITER
    ''' Il primo elemento di questa schedaria riguarda l’apertura di un file con visualizzazione
    ''' o meno. La visualizzazione è funzione del parametro loadResult.
    ''' </remarks>
    Public Function CaricaScheda_WORD(ByVal nomeDelFileDaCaricare As String, ByVal loadResult As Boolean, _
                                      ByVal printResult As Boolean, ByVal converHTML As Boolean) As Boolean

        Dim wordOpened As Boolean = False
        Dim scriptOpened As Boolean
        scriptOpened = False

        Dim anObject, wordDocument As Object

        Dim nomeRTF, nomeDelPrototipo As String

        Dim intFilenumberCarica As Short

        ' Returns True unless an error reaches the handler below; on False, CaricaScheda falls
        ' back to the RTF viewer.
        CaricaScheda_WORD = True
        On Error GoTo Err_Message

        intFilenumberCarica = 1
        ' The script stays open on file number 1, so CaricaFileEdAggiorna reads on from the third
        ' line. File number 1 must be free when this is called.
        FileOpen(intFilenumberCarica, nomeDelFileDaCaricare, OpenMode.Input)
        nomeDelPrototipo = LineInput(intFilenumberCarica)
        nomeRTF = LineInput(intFilenumberCarica)
        scriptOpened = True

        anObject = CreateObject("Word.Application", "")
        anObject.Visible = False
        wordOpened = True
        ' The prototype opens read-only, so results are written only through SaveAs under new
        ' names.
        wordDocument = anObject.Documents.Open(nomeDelPrototipo, True, True)
        ' The output format comes from OutputReportHTML and OutputReportPDF, set by CaricaScheda.
        CaricaFileEdAggiorna(wordDocument, intFilenumberCarica, anObject, nomeDelPrototipo, nomeRTF, converHTML)

        FileClose(intFilenumberCarica)
        scriptOpened = False

        ' ActiveDocument is the last group's document, which may be a reopened copy of the
        ' prototype.
        If printResult Then
            anObject.ActiveDocument.PrintOut()
        End If

        ' Chiusure del documento di word e apertura del file regolando le proprieta' -->
        ' Parto dalle proprieta' dell'applicativo in modo tale che non mi appaiano delle windows di inizio e conferma di file
        ' esistente.
        anObject.Application.DisplayAlerts = False

        If loadResult Then
            If Not OutputReportPDF Then
                ' Only in this case is Word left running and visible for the user.
                anObject.Visible = True
            Else
                ' Caso in cui si procede alla generazione in formato pdf
                anObject.Visible = False
                anObject.Quit(False)
            End If
        Else
            anObject.Visible = False
            ' Quit(False) discards unsaved changes; files already saved by SaveAs stay.
            anObject.Quit(False)
        End If

        GoTo Uscita

Err_Message:

        FileClose(intFilenumberCarica)
        WriteErrorLog(CStr(Err.Number), Err.Description, CStr(Erl), "CaricaScheda_WORD")
        CaricaScheda_WORD = False

        If wordOpened = True Then
            anObject.Quit(False)
        End If

        If scriptOpened = True Then
            FileClose(intFilenumberCarica)
        End If

        On Error GoTo 0

Uscita:
        anObject = Nothing

    End Function
#End Region

#Region "SCHEDARIA DEGLI STRUMENTI UTILI PER L'AUTOMAZIONE DELLA SCHEDA"

    ''' <summary>
    ''' Replaces shape Index (1-based, as in Word's collections) with the picture NameFile, keeping
    ''' its place and box. isInlineShape selects InlineShapes or Shapes.
    ''' </summary>
    Public Sub SubstititeShape(ByVal CurrentDocument As Object, ByVal Index As Short, ByVal isInlineShape As Boolean, _
                                ByVal NameFile As String)

        On Error GoTo Err_Message

        ' Caso Shape
        Dim shapeOriginal As word.Shape
        Dim shapeNew As word.Shape
        Dim ratioHeight, ratioWidth, ratio As Double
        Dim HeightShapeOriginal, WidthShapeOriginal As Single
        Dim ccursor As word.InlineShape
        Dim anchorOriginal As word.Range

        ' Caso InlineShape
        Dim LeftShapeOriginal, topShapeOriginal As Single
        Dim ccursorInLineShape As word.InlineShape ' rappresenta il documento in formato inline
        Dim shapeNewInline As word.Shape ' rappresenta lo shape che gestisce l'oggetto che si desidera sostituire
        Dim DaRuotare As Boolean

        If isInlineShape Then
            ' Identificazione delle proporzioni dell'oggetto originale da sostituire.
            HeightShapeOriginal = CurrentDocument.InlineShapes(Index).Height
            WidthShapeOriginal = CurrentDocument.InlineShapes(Index).Width
            ccursorInLineShape = CurrentDocument.InlineShapes(Index)

            ' Identificazione dell'ultima posizione del cursore deve essere inserito il nuovo elemento --> Indicazione  di
            ' inserimento di un nuovo elemento di tipo inline shape.
            DaRuotare = BitmapDaRuotare(NameFile, WidthShapeOriginal, HeightShapeOriginal)

            ' The inline path is used unless the picture needs rotating and Versione3DInspect is
            ' set.
            If Not DaRuotare Or Not Versione3DInspect Then
                ' Generazione:
                ' - del file nel caso in cui l'immagine non necessita di essere ruotata in quanto di altezza maggiore della
                '   larghezza
                ' - del file con l'esportazione in formato dxf dell'immagine a cadosso sia da computer portatile che da
                '                        computer da tavolo
                LeftShapeOriginal = 0
                topShapeOriginal = 0
                anchorOriginal = CurrentDocument.InlineShapes(Index).Range()

                ' Aggiunta di un elemento tipo bitmap all'oggetto ccorrente (word).
                ccursor = CurrentDocument.InlineShapes.AddPicture(NameFile, False, True, anchorOriginal)

                ' Adattement dell'immagine
                ratioHeight = ccursor.Height / HeightShapeOriginal
                ratioWidth = ccursor.Width / WidthShapeOriginal
                ' The picture is scaled uniformly by the larger ratio, so it fits the original box
                ' and keeps its aspect. A 400 x 100 picture in a 200 x 100 box gives ratios 2 and
                ' 1 and ends at 200 x 50. A smaller picture is enlarged the same way.
                If ratioHeight > ratioWidth Then
                    ratio = ratioHeight
                Else
                    ratio = ratioWidth
                End If

                ccursor.Height = ccursor.Height / ratio
                ccursor.Width = ccursor.Width / ratio

                ' Distruzione dello shape originale
                ccursorInLineShape.Delete()

            Else ' Generazione del file nel caso in cui l'immagine deve essere ruotata e quindi deve essere modificata
                ' Here the converted shape and the new picture are placed at (1, 1), not at the
                ' inline position.
                LeftShapeOriginal = 1
                topShapeOriginal = 1
                ' Converting to a floating shape gives an anchor for the new picture; the
                ' converted shape is deleted at the end.
                shapeNewInline = ccursorInLineShape.ConvertToShape()

                shapeNewInline.Left = LeftShapeOriginal
                shapeNewInline.Top = topShapeOriginal

                If Not DaRuotare Then ' Caso in cui non è necessaria la rotazione dell'immagine
                    shapeNew = CurrentDocument.Shapes.AddPicture(NameFile, False, True,
                                                                 LeftShapeOriginal, topShapeOriginal,
                                                                 WidthShapeOriginal, HeightShapeOriginal,
                                                                 shapeNewInline.Anchor)
                Else ' Caso in cui è necessaria la ratazione dell'immagine
                    ' Width and height are swapped, then the shape is shifted so that, after Word
                    ' rotates it about its centre, it covers the original box. For a box 100 wide
                    ' and 200 tall at (L, T), the picture is 200 x 100 at (L - 50, T + 50) with
                    ' centre (L + 50, T + 100). After -90 degrees it spans 100 x 200 from (L, T).
                    shapeNew = CurrentDocument.Shapes.AddPicture(NameFile, False, True, LeftShapeOriginal,
                                                                 topShapeOriginal, HeightShapeOriginal,
                                                                 WidthShapeOriginal, shapeNewInline.Anchor)
                    shapeNew.Left = LeftShapeOriginal
                    shapeNew.Top = topShapeOriginal
                    shapeNew.Left = LeftShapeOriginal - (HeightShapeOriginal - WidthShapeOriginal) / 2
                    shapeNew.Top = topShapeOriginal - (WidthShapeOriginal - HeightShapeOriginal) / 2
                    shapeNew.IncrementRotation(-90)
                End If

                ' Distruzione dello shape originale
                shapeNewInline.Delete()

            End If

        Else
            ' Caso ShapePicture
            ' Identificazione delle proporzioni dell'oggetto originale da sostituire.
            HeightShapeOriginal = CurrentDocument.Shapes(Index).Height
            WidthShapeOriginal = CurrentDocument.Shapes(Index).Width
            LeftShapeOriginal = CurrentDocument.Shapes(Index).Left
            topShapeOriginal = CurrentDocument.Shapes(Index).Top
            ' The original is kept by reference and deleted through it, not by Index after the
            ' picture was added.
            shapeOriginal = CurrentDocument.Shapes(Index)

            ' Identificazione dell'ultima posizione del cursore deve essere inserito il nuovo elemento --> Indicazione
            '  di inserimento di un nuovo elemento di tipo shape.
            DaRuotare = BitmapDaRuotare(NameFile, WidthShapeOriginal, HeightShapeOriginal)

            If Not DaRuotare Then
                ' Generazione del file nel caso in cui l'immagine non necessita di essere ruotata
                ' Aggiunta di un elemento tipo bitmap all'oggetto ccorrente (word).
                shapeNew = CurrentDocument.Shapes.AddPicture(NameFile, False, True, LeftShapeOriginal, _
                                                             topShapeOriginal, WidthShapeOriginal, _
                                                             HeightShapeOriginal, CurrentDocument.Shapes(Index).Anchor)
            Else ' Caso in cui è necessaria la ratazione dell'immagine
                ' Same rotation fit as in the inline branch.
                shapeNew = CurrentDocument.Shapes.AddPicture(NameFile, False, True, LeftShapeOriginal, _
                                                             topShapeOriginal, HeightShapeOriginal, _
                                                             WidthShapeOriginal, CurrentDocument.Shapes(Index).Anchor)
                shapeNew.Left = LeftShapeOriginal
                shapeNew.Top = topShapeOriginal
                shapeNew.Left = LeftShapeOriginal - (HeightShapeOriginal - WidthShapeOriginal) / 2
                shapeNew.Top = topShapeOriginal - (WidthShapeOriginal - HeightShapeOriginal) / 2
                shapeNew.IncrementRotation(-90)
            End If

            ' Distruzione dello shape originale
            shapeOriginal.Delete()

        End If

        Exit Sub

Err_Message:
        WriteErrorLog(CStr(Err.Number), Err.Description, CStr(Erl), "SubstititeShape")
        On Error GoTo 0

    End Sub

    ''' <summary>
    ''' Puts the picture NameFile in place of the tallest shape in the document, inline or floating.
    ''' With no shapes at all, nothing happens.
    ''' </summary>
    Public Sub AddBitmapSUM_OOWriter_V1(ByVal CurrentDocument As Object, ByVal NameFile As String)

        On Error GoTo Err_Message
        ' La Sub-Function ha la finalità di sostituire l'elemento con lo sketchup. Di default e' previsto lo
        ' sketchup di strutture metalliche.

        '
        ' Blocco che calcola l'immagine maggiore  se e' presente piu' di una immagine
        '
        Dim j As Short
        Dim maxIndexInline As Short = 0
        Dim HeightInshape As Double = -1
        Dim HeightShape As Double
        Dim maxIndex As Short
        Dim MaxArray As Short
        Dim NrShapes As Short

        ' Calcolo del numero di eventuali inline shape
        MaxArray = CurrentDocument.InlineShapes.Count
        ' Calcolo della più grande inline shape della pagina

        If MaxArray > 0 Then
            ' Ciclo che cerca l'inline shape piu' grande
            For j = 1 To MaxArray
                If j = 1 Then
                    HeightInshape = CurrentDocument.InlineShapes(j).Height
                    ' The strict "<" below keeps the first one on ties.
                    maxIndexInline = 1
                Else
                    If HeightInshape < CurrentDocument.InlineShapes(j).Height Then
                        HeightInshape = CurrentDocument.InlineShapes(j).Height
                        maxIndexInline = j
                    End If
                End If
            Next

        End If

        ' Calcolo del valore massimo di eventuali shape
        maxIndex = 0
        HeightShape = -1

        NrShapes = CurrentDocument.Shapes.Count
        If NrShapes > 0 Then

            For j = 1 To NrShapes
                If j = 1 Then
                    HeightShape = CurrentDocument.Shapes(j).Height
                    maxIndex = 1
                Else
                    If HeightShape < CurrentDocument.Shapes(j).Height Then
                        HeightShape = CurrentDocument.Shapes(j).Height
                        maxIndex = j
                    End If
                End If
            Next

        End If
        '
        ' Parte di programma che individua lo Shape maggiore della pagina
        '

        If NrShapes > 0 Or MaxArray > 0 Then
            ' -1 marks an empty collection, so the other kind wins. On equal heights the inline
            ' shape is replaced.
            If HeightShape > HeightInshape Then
                ' Se lo shape più grande è di tipo shape
                j = maxIndex
                SubstititeShape(CurrentDocument, j, False, NameFile)

            Else
                j = maxIndexInline
                SubstititeShape(CurrentDocument, j, True, NameFile)
            End If

        End If

        Exit Sub

Err_Message:
        WriteErrorLog(CStr(Err.Number), Err.Description, CStr(Erl), "AddBitmapSUM_OOWriter_V1")
        On Error GoTo 0

    End Sub
#End Region

#Region "SCHEDARIA DELLE FUNZIONALITA’ DI UTILITA’ SWITCH SHEDET TO REPORT"
#Region "WORSHEET"
#Region "WORD"
    ''' <summary>
    ''' Al fine di ridurre il tempo di ricerca/verifica ho effettuato la sostituzione del testo con un testo contenuto in una
    ''' il metodo Find di word con istruizoni di sostituzione all’interno di un ciclo while fin quando la ricerca
    ''' restituisce un valore False, indicando la condizione per cui l’istruzione Find non è andata a buon fine
    ''' </summary>
    ''' <param name="CurrentDocument"></param>
    ''' <param name="textOld">
    ''' Dato che il documento caricato su WORD e inmodo particolare i file .RTF rispondono amodo quando sono maneggiati
    ''' con espressioni meta booleane questo che e’ solo un esempio particolare,  osserveremo cosa accade sostituendo una
    ''' infornia identificabile tramite una stringa di codice univoca in tutto il documento.
    ''' Questo porta noi a poter fare il seguente procedimento di sostituzione anche al fine di avere i risultati
    ''' con un ottimo tempo di risposta. Infatti in ogni scheda si potrebbe pensare di adottare un programma di
    ''' sostituzione di testo come il metodo Find di WORD con tutte le varianti di configurazione degli oggetti
    ''' range da prendere in esame.
    ''' </param>
    ''' <param name="textNew"></param>
    ''' <param name="ColorToDeflection"></param>
    ''' <remarks>
    ''' Se ColorToDeflection e' diverso da zero il testo trovato viene colorato con quel colore.
    ''' </remarks>
    Public Sub TextReplace(ByVal CurrentDocument As Object, ByVal textOld As String, ByVal textNew As String, _
                           ByVal ColorToDeflection As Integer)
        On Error GoTo Err_Message

        Dim rng As Object
        Dim CondRequest As Boolean
        '
        Do
            rng = CurrentDocument.Range(0, 0)
            ' The search always restarts from the document start, case-sensitive and also inside
            ' words. The loop runs until textOld is gone, so textNew must not contain textOld.
            CondRequest = rng.Find.Execute(FindText:=textOld, MatchCase:=True, MatchWholeWord:=False)
            If CondRequest Then
                ' Colour 0 means "unchanged", so black (0) cannot be forced here. The found range
                ' is coloured before the replace.
                If Not (ColorToDeflection = 0) Then
                    rng.Font.Color = ColorToDeflection
                End If
                CurrentDocument.Content.Find.Execute(FindText:=textOld, ReplaceWith:=textNew)
            Else
                Exit Do
            End If

        Loop
        Exit Sub

Err_Message:
        ' Correction of error
        WriteErrorLog(CStr(Err.Number), Err.Description, CStr(Erl), "TextReplace")
        ' Resume Next goes on after the failing statement, so an error inside the loop is logged
        ' and the loop continues.
        Resume Next

    End Sub

    ''' <summary>
    ''' Sostituzione del testo NOTE con quello presente nel file contenuto al percorso filename
    ''' Ho sfruttato la circostanza prima enunciata e ragionanto un po'. Osserviamo quindi che ogni elemento identificabile in una
    ''' stringa di testo può essere sostituito utilizzando un opportuna espressione regolare facendo tentiamoci se filename è
    ''' descritto correttamente. Se la filename è descritta o meno correttamente equivale alla condizione per cui non occorre sostituire
    ''' nulla in quanto il paragrafo individuato dall’istruzione Find è semplicemente cancellato. Il grosso problema viene fuori quando
    ''' abbiamo la descrizione corretta del file (quindi una stringa diversa da “”). Osserviamo che per fare questo abbiamo bisogno di
    ''' sostituire un elemento con un altro, ma l'elemento da sostituire potrebbe essere di dimensioni maggiore rispetto a quello nuovo.
    ''' Le sostituzioni di testo hanno il problema per cui non posso catturare il valore contenuto all'interno di uno specifico range in
    ''' quanto la sostituzione mi trasforma le stringhe di testo che voglio trasferire in dei particolari caratteri. Per venire in aiuto
    ''' al problema ho utilizzato l'opzione RTF della figura. Quindi non ho fatto altro che inserire dentro il segnaposto note un elemento
    ''' di testo, nuovo blocco di istruzione della figura, copiarlo e poi usare lo strumento Find di WORD per sostituire il nuovo incollando
    ''' il precedentemente caricato.
    ''' Per incollare ho utilizzato le istruzioni windows propriamente non lanciando il comando ctrl-v, ma copiando in modo appropriato
    ''' nella clipboard e successivamente eseguendo il comando paste.
    ''' </summary>
    ''' <param name="CurrentDocument"></param>
    ''' <param name="textOld"></param>
    ''' <param name="filename"></param>
    ''' <remarks>
    ''' Sub-Function ReplaceNote ha la finalità di sostituire pagine .file di testo aventi estensione .rtf. Il file RTF da scrivere è
    ''' individuabile dal nome completo contenuto nella variabile filename. La pagina da importare viene caricata sulla pagina
    ''' rich text box che è non visibile all'utente. La sostituzione viene effettuata
    ''' in due passi: - Caricamento del file sulla pagina hidden
    '''                      - Caricamento dell’intero blocco sulla clipboard e successivamente richiamo da word della funzione
    '''                        sostituisci con incollatura dello stesso. A questo punto il blocco di testo è chiaramente inserito
    '''                        nell’ambito del documento word.
    ''' </remarks>
    Public Sub NoteReplace(ByVal CurrentDocument As Object, ByVal textOld As String, ByVal filename As String)

        Dim CurrentRange As word.Range
        Dim findObject As word.Find

        On Error GoTo Err_Message

        ' A non-empty filename must name an RTF file. Every whole-word, case-sensitive match of
        ' textOld is replaced by its formatted content through the clipboard ("^c"). An empty
        ' filename just deletes the code.
        If filename <> "" Then
            ' Azione solo a seguito dell'individuazione del file che tipicamente è il risultato del
            ' file --> rtf importato.
            CreazioneSchedaForm.rtfData.Visible = False
            CreazioneSchedaForm.rtfData.LoadFile(filename)
            CreazioneSchedaForm.rtfData.SelectionStart = 0

            ' copia dell'elemento della document windows nella clipboard.
            My.Computer.Clipboard.Clear()
            ' The clipboard is overwritten, and the caller loses what was there.
            My.Computer.Clipboard.SetText(CreazioneSchedaForm.rtfData.Rtf, TextDataFormat.Rtf)

            ' Definizione del range
            CurrentRange = CurrentDocument.Range(0, 0)
            ' Proprieta' dell'istruzione find di WORD (o OOWriter)
            findObject = CurrentRange.Find
            findObject.ClearFormatting()
            findObject.Text = textOld

            With findObject
                'Istruzioni di inserimento degli elementi contenuti nella clipboard all'interno
                ' della scheda di lavoro aperta in WORD (o OOWriter)
                .Execute(MatchCase:=True, MatchWholeWord:=True, Format:=True, ReplaceWith:="^c", _
                         Replace:=word.WdReplace.wdReplaceAll)
            End With
        Else
            ' Utilizzando qui l'opzione "TextReplace" e non delle procedure analoghe riapria le note mentre con
            ' questa soluzione le note rimangono chiuse fino all'apertura manuale da parte del manutentore del
            ' report
            TextReplace(CurrentDocument, textOld, "", 0)
        End If

        Exit Sub

Err_Message:
        WriteErrorLog(CStr(Err.Number), Err.Description, CStr(Erl), "NoteReplace")
        On Error GoTo 0

    End Sub

    ''' <summary>
    ''' Sub-Function - Utilizzata nella versione di aggiornamento di Excel TextFind ha la finalità di verificare che 
    ''' all’interno della pagina corrente, definita dal sotto progetto aperto, 
    ''' è collocato quanto contenuto nella variabile di caricamento changeThis*.
    ''' </summary>
    ''' <param name="TextToFind"></param>
    ''' <returns></returns>
    ''' <remarks>
    '''     Avremo quindi che una istanza di un oggetto documento risponderà a tutta una serie di funzionalità di ricerca
    ''' sfruttando il metodo Find della classe Range. Ne consegue che la ricerca di un testo all'interno di un documento
    ''' utilizzando il metodo Find prevede una preventiva istanza dell’oggetto range che come riportato dalla documentazione
    ''' tipicamente parte con le indicazioni del punto di start e di quello di stop.
    ''' </remarks>
    Public Function TextFind(ByVal CurrentDocument As Object, ByVal TextToFind As String) As Boolean

        Dim CurrentRange As Object
        Dim CondRequest As Boolean = False

        ' Returns False when there is no match or on error. Matching works as in TextReplace.
        TextFind = False

        On Error GoTo Err_Message

        CurrentRange = CurrentDocument.Range(0, 0)
        CondRequest = CurrentRange.Find.Execute(FindText:=TextToFind, MatchCase:=True, MatchWholeWord:=False)
        TextFind = CondRequest

        Exit Function

Err_Message:
        ' Correction of error
        WriteErrorLog(CStr(Err.Number), Err.Description, CStr(Erl), "TextFind")
        On Error GoTo 0

    End Function

    Private Function Word_FormatNumericalString(ByRef TextToReplacement As String, ByVal stringaDelSeparatoreDeiDecimali As String) As Object
        'e da "." in stringaDelSeparatoreDeiDecimali
        'Visual basic opera sempre con il "."


        Dim startingPosition As Short

        '   cambia nella stringa il posto di "."
        startingPosition = InStr(TextToReplacement, ".")
        ' Only the first "." changes, in place through ByRef; the return value is always Nothing.
        ' With ",", "1.234.5" becomes "1,234.5".
        If startingPosition > 0 Then
            Mid(TextToReplacement, startingPosition, 1) = stringaDelSeparatoreDeiDecimali
        End If

        Return Nothing
    End Function

    ''' <summary>
    ''' Utility area - Il primo elemento di questa schedaria riguarda il caricamento della media area del progetto e’ la funzione
    ''' di sostituzione o cambio:
    ''' - Utilizzata nella versione di aggiornamento di Excel TextFind ha la finalità di verificare che 
    ''' all’interno della pagina corrente, definita dal sotto progetto aperto, 
    ''' è collocato quanto contenuto nella variabile di caricamento changeThis*.
    ''' - La procedura è analoga a quella di Excel, l’unica differenza è l’ambiente in cui opera che è word e non excel.
    '''  In merito ad una scheda master di tipo .rtf
    ''' </summary>
    ''' <param name="CurrentDocument"></param>
    ''' <remarks>
    ''' Avremo quindi che una istanza di un oggetto documento risponderà a tutta una serie di funzionalità di ricerca
    ''' sfruttando il metodo Find della classe Range. Ne consegue che la ricerca di un testo all'interno di un documento
    ''' utilizzando il metodo Find prevede una preventiva istanza dell’oggetto range che, come riportato dalla documentazione,
    ''' tipicamente parte con le indicazioni del punto di start e di quello di stop.
    ''' 
    ''' Sostituzione / cambio. Una volta stabilita la posizione all'interno dela area che deve essere oggetto di aggiornamento
    ''' occorre aggiornarla, sostituendo le informazioni contenute nel codice inserito a mano nel sottoprogramma prototipiale
    ''' con quelle che sono le informazioni desunte dalla scheda fisica. Lo schema di funzionamento àè sempre quello del metodo 
    ''' find della classe range dell'oggetto documento facendo degli opportuni adattamenti.
    ''' </remarks>
    Public Sub CaricaFileEdAggiorna(ByVal CurrentDocument As Object, ByVal IndiceDelFileDaCaricare As Short, ByVal objWD As Object, _
                                    ByVal NomeDelPrototipo As String, ByVal NomeDellaPrimaScheda As String, _
                                    ByVal converHTML As Boolean)

        Dim RigaDaCaricare As String = ""

        On Error GoTo Err_Message

        Dim riga2, coloreRigaDaCaricare As String

        Dim pos As Short
        Dim index As Short
        Dim i1 As Short
        Dim NomeBase, SeparatoreDecimali, PrefissoDelSuffisso As String
        ' Colore con cui scrivere il testo sostituito
        Dim ColoreLetto As Integer
        Dim j As Short
        Dim m As Short
        Dim nfoglioPrec, nfoglio As Short
        Dim NamePlot As String
        ' File da stampare in formato pdf
        Dim fPath As Object
        ' Nome della stampante corrente
        Dim oldPrinter As String
        ' Indica l'oggeto che rappresenta il documento wopen a seguito di apertura e successiva chiusura
        Dim WDOpen As Object
        ' Istanza di word utilizzata per la stampa in formato pdf
        Dim wordPDF As Object

        NamePlot = NomeDellaPrimaScheda
        Dim OLDRiga As String

        ' The third script line is the picture for the tallest shape in the template, placed
        ' before any code is replaced. Code/value line pairs follow from here.
        OLDRiga = LineInput(IndiceDelFileDaCaricare)
        ' Inserimento nell'ambito del report delle immagini (caso che ha precedenza rispetto allo sketchup della struttura metallica).
        AddBitmapSUM_OOWriter_V1(CurrentDocument, OLDRiga)

        Dim trovato As Boolean
        Dim flagRunning As Boolean

        Dim rigaGiaLetta As Boolean

        Dim vectNoteA() As String
        Dim vectdescNoteA() As String
        Dim AbilitazioneCar() As Boolean
        Dim vectCodiceEseguitaA(), vectdescCodiceEseguitaA() As String

        Dim countPage, DiffMax, gruppoDatiNew2 As Short

        Dim codice, cod1124 As String
        Dim cod1200, cod1203, cod1204 As String
        Dim StrSearch, StrPagina, StrVar As String

        ' Individuazione dell'array con il nome delle note e delle stringhe che vengono fuori nella definizione dell array che
        ' rappresenta le note caricate all'interno del file.
        Const lenghtVariable As Short = 300

        nfoglio = 0
        ' Index 0 of these arrays is never used; the counters start at 1.
        ReDim vectNoteA(lenghtVariable)
        ReDim vectdescNoteA(lenghtVariable)
        ReDim AbilitazioneCar(lenghtVariable)
        ReDim vectCodiceEseguitaA(lenghtVariable)
        ReDim vectdescCodiceEseguitaA(lenghtVariable)
        countPage = 0
        For i1 = 1 To lenghtVariable
            vectNoteA(i1) = ""
            vectdescNoteA(i1) = ""
            AbilitazioneCar(i1) = False
            ' Inizializzazione delle variabili note.
            vectCodiceEseguitaA(i1) = ""
            vectdescCodiceEseguitaA(i1) = ""
            ' Inizializzazione delle variabili codice.
        Next

        ' Identificazione del carattere  di identificazione dei caratteri speciali collocati nel sottoprogramma VB6
        codice = "@"
        ' Ricerca della stringa di idenificazione del simbolo di segnalazione dei caratteri $
        If TextFind(CurrentDocument, "/1$") Then
            ' estabilisco dunque che il carattere di identificazione non è @ ma $
            codice = "$"
        End If

        ' Individuazione specifica di tre/quattro parametri da individuare all'interno del foglio di lavoro.
        cod1124 = codice & "1124" & codice
        cod1200 = codice & "1200" & codice
        cod1203 = codice & "1203" & codice
        cod1204 = codice & "1204" & codice

        ' Separatore dei decimali del sistema
        SeparatoreDecimali = Mid(CStr(1.5), InStr(CStr(1.5), "1") + 1, 1)

        ' Ciclo che individua il numero di pagine presenti nel documento.
        gruppoDatiNew2 = 1
        ' DiffMax ends at the highest page number reachable in unbroken sequence from 1. If the
        ' template holds "/2@" and "/3@" but not "/4@", DiffMax is 3, and a "/5@" after the gap is
        ' not counted.
        DiffMax = 1
        trovato = True
        Do While trovato

            gruppoDatiNew2 = gruppoDatiNew2 + 1

            StrSearch = "/" & Trim(Str(gruppoDatiNew2)) & codice
            ' Valutazioni sul contenuto della pagina che è presente nella document windows perchè il blocco possa continuare.
            trovato = TextFind(CurrentDocument, StrSearch)
            If trovato Then
                ' Incrementazione del counter del numero di pagina trovato
                DiffMax = DiffMax + 1
            End If
        Loop

        Dim nfoglioBase, PosChiocciola As Short
        Dim ForGruppi As Short = 0

        nfoglioBase = 0
        rigaGiaLetta = False
        flagRunning = True

        Do While flagRunning
            flagRunning = False
            ForGruppi = ForGruppi + 1
            j = 1
            m = 1

            Do While (Not EOF(IndiceDelFileDaCaricare) Or rigaGiaLetta) And Not flagRunning
                ' rigaGiaLetta is True only right after a new group was opened. The code/value pair
                ' read last, the one that overflowed the previous group, is reused here instead of
                ' reading two more lines.
                If ForGruppi > 1 And rigaGiaLetta Then
                    rigaGiaLetta = False
                Else
                    ' Lettura delle righe su cui viene eseguita la Function di aggiornamento del sottoprogramma.
                    RigaDaCaricare = LineInput(IndiceDelFileDaCaricare)
                    coloreRigaDaCaricare = LineInput(IndiceDelFileDaCaricare)
                End If

                ' Trasformazione di eventuali caratteri speciali
                If Not codice = "@" Then
                    ' Script codes are written with "@". When the template uses "$", every "@" of
                    ' the code line is changed so the code matches the template.
                    Do
                        PosChiocciola = InStr(RigaDaCaricare, "@")
                        If PosChiocciola > 0 Then
                            Mid(RigaDaCaricare, PosChiocciola, 1) = codice
                        End If
                    Loop Until Not PosChiocciola > 0
                End If

                ' condizione decimali
                If Not SeparatoreDecimali = "." Then
                    ' The codes listed here are compared in their "@" form. For any other code
                    ' only the first "." of the value becomes SeparatoreDecimali, the separator CStr
                    ' gives for 1.5 in the current culture: with "," the value "12.5" becomes "12,5".
                    If RigaDaCaricare <> "@99@" And RigaDaCaricare <> "@1200@" And RigaDaCaricare <> "@1203@" And RigaDaCaricare <> "@1204@" And RigaDaCaricare <> "@1205@" Then
                        Word_FormatNumericalString(coloreRigaDaCaricare, SeparatoreDecimali)
                    End If
                End If

                riga2 = RigaDaCaricare
                ' Individuazione delle pagine rispetto ai caratteri speciali
                pos = InStr(riga2, "/")

                If pos > 0 Then
                    ' Blocco che si esegue se c'è il simbolo di inizio pagina "/"
                    PrefissoDelSuffisso = Microsoft.VisualBasic.Left(riga2, pos - 1)
                    ' A paged code whose prefix is cod1124 sets the colour for this and every
                    ' later paged replacement until the next such line. Before any such line the
                    ' colour is 0, which leaves the text colour unchanged. A non-numeric value
                    ' makes CInt fail and ends the run through the handler.
                    If PrefissoDelSuffisso = cod1124 Then
                        ' Colore del testo da inserire
                        ColoreLetto = CInt(coloreRigaDaCaricare)
                    End If
                    Dim coloreDaInserire As Integer = ColoreLetto
                    ' inizializzo la vaiabile pagina
                    nfoglioPrec = nfoglio
                    ' Page numbers are made local to the current group by subtracting the pages
                    ' already used by earlier groups. With DiffMax = 3, for example, nfoglioBase is
                    ' 3 in the second group, so the line "@5@/5@" gives page 2 and is rebuilt below
                    ' as "@5@/2@". Val reads only the leading digits after "/".
                    nfoglio = CShort(Val(Mid(riga2, pos + 1)) - nfoglioBase)
                    If ForGruppi > 1 Then
                        riga2 = PrefissoDelSuffisso & "/" & Trim(Str(nfoglio)) & codice
                    End If

                    ' Page-1 codes are recorded with their values, and AbilitazioneCar marks those
                    ' present in the template. Later pages and the clean-up below rely on this
                    ' index j.
                    If nfoglio = 1 Then
                        ' Aggiornamento del vettore delle note con il testo da inserire
                        vectNoteA(j) = PrefissoDelSuffisso
                        vectdescNoteA(j) = coloreRigaDaCaricare

                        ' Individuazione della posizione da modiicare
                        If TextFind(CurrentDocument, riga2) Then
                            AbilitazioneCar(j) = True
                            TextReplace(CurrentDocument, riga2, coloreRigaDaCaricare, coloreDaInserire)
                        End If
                        j = j + 1

                    ElseIf nfoglio > 1 Then ' caso pagine superiore ad uno
                        If nfoglio > nfoglioPrec Then
                            ' A page number beyond the last page the template holds (DiffMax) means
                            ' this group is full. Reading stops, the line is kept for the next
                            ' group through rigaGiaLetta, and nfoglio drops back to the
                            ' last page that was really filled.
                            If nfoglio > DiffMax Then
                                flagRunning = True
                                ' Caso nessuna pagina surperiore
                                nfoglio = nfoglio - 1
                            Else
                                ' Entering a new page restarts the position counter that pairs its
                                ' codes with those of page 1.
                                m = 1
                            End If
                        End If

                        ' The m-th code on a later page is replaced only if the m-th page-1 code
                        ' was found in the template. Every page must therefore list its codes in
                        ' the same order as page 1.
                        If Not flagRunning And AbilitazioneCar(m) Then
                            TextReplace(CurrentDocument, riga2, coloreRigaDaCaricare, coloreDaInserire)
                        End If
                        ' Caso in cui una pagina sia stata caricata
                        If Not flagRunning Then
                            m = m + 1
                        End If

                    Else
                        ' A page number of 0 or below is replaced directly, without paging. A
                        ' suffix that Val reads as 0 ends up here.
                        TextReplace(CurrentDocument, riga2, coloreRigaDaCaricare, coloreDaInserire)
                    End If
                Else
                    ' Caso quanto l'elemento da aggiornare non fa parte dell'interassatura
                    countPage = countPage + 1
                    ' Page-less codes are stored so they can be applied again to every following
                    ' group. More than 300 of them, or of page-1 codes, overruns the arrays and
                    ' ends the run through the handler.
                    vectCodiceEseguitaA(countPage) = riga2
                    vectdescCodiceEseguitaA(countPage) = coloreRigaDaCaricare

                    ' Codes 1200 and 1203 take an RTF file path and 1204 takes a picture path.
                    ' With an empty value these codes fall through to TextReplace, which removes
                    ' the code.
                    If riga2 = cod1200 And Not coloreRigaDaCaricare = "" Then
                        NoteReplace(CurrentDocument, riga2, coloreRigaDaCaricare)
                        ' Se è presente l'opzione della descrizione dell'attributo
                    ElseIf riga2 = cod1203 And Not coloreRigaDaCaricare = "" Then
                        NoteReplace(CurrentDocument, riga2, coloreRigaDaCaricare)
                    ElseIf riga2 = cod1204 And Not coloreRigaDaCaricare = "" Then
                        BitmapReplace_WORD(CurrentDocument, riga2, coloreRigaDaCaricare)
                    Else
                        TextReplace(CurrentDocument, riga2, coloreRigaDaCaricare, 0)
                    End If
                End If

            Loop

            gruppoDatiNew2 = 1
            trovato = True

            Do While trovato

                ' Pages after the last one filled are emptied. For each page-1 code found in the
                ' template, its copy with the unused page suffix is removed: with last page 2 and
                ' template pages up to 4, "@5@/3@" and "@5@/4@" disappear.
                StrPagina = "/" & Trim(Str(nfoglio + gruppoDatiNew2)) & codice
                gruppoDatiNew2 = gruppoDatiNew2 + 1
                ' Eliminazione del testo delle pagine successive non utilizzate
                trovato = TextFind(CurrentDocument, StrPagina)
                If trovato Then
                    For i1 = 1 To j
                        If AbilitazioneCar(i1) Then
                            StrVar = vectNoteA(i1) & StrPagina
                            TextReplace(CurrentDocument, StrVar, "", 0)
                        End If
                    Next i1
                End If

            Loop

            ' If any marker character is still in the document, each page-1 prefix left standing
            ' alone gets the page-1 value.
            trovato = TextFind(CurrentDocument, codice)

            ' Pulizia delle informazioni che si riferiscono alle informazioni della tabella in quanto inutili dopo che sono
            ' memorizzate nella tabella.
            If trovato Then
                For i1 = 1 To j
                    TextReplace(CurrentDocument, vectNoteA(i1), vectdescNoteA(i1), 0)
                Next i1
            End If

            ' NomeDellaPrimaScheda must contain "."; otherwise index is 0, Left gets -1 and the
            ' handler ends the run. For example, "C:\out\rep.doc" gives "C:\out\rep.html" for
            ' group 1 and "C:\out\rep2.html" for group 2.
            index = InStrRev(NomeDellaPrimaScheda, ".")
            NomeBase = Microsoft.VisualBasic.Left(NomeDellaPrimaScheda, index - 1)

            If ForGruppi = 1 Then
                ' HTML takes precedence over PDF when both were requested.
                If OutputReportHTML Then
                    NamePlot = NomeBase + ".html"
                ElseIf OutputReportPDF Then
                    NamePlot = NomeBase + ".pdf"
                Else
                    NamePlot = NomeBase + ".doc"
                End If
            Else
                If OutputReportHTML Then
                    NamePlot = NomeBase + Trim(Str(ForGruppi)) + ".html"
                ElseIf OutputReportPDF Then
                    NamePlot = NomeBase + Trim(Str(ForGruppi)) + ".pdf"
                Else
                    NamePlot = NomeBase + Trim(Str(ForGruppi)) + ".doc"
                End If
            End If

            ' Controllo della stampante pdf installata e creazione del file doc di riscrittura.
            Dim nameInTemp, PrinterName, valueSearch As String

            If flagRunning Then

                If OutputReportHTML Then
                    CurrentDocument.SaveAs(NamePlot, FileFormat:=word.WdSaveFormat.wdFormatHTML)
                ElseIf OutputReportPDF Then

                    ' Controllo che esiste la stampante pdfCreator. Se non la trova non viene creato il file PDF
                    PrinterName = "PDFCreator"

                    ' Without an installed PDFCreator printer no PDF is produced and nothing is
                    ' logged. PDFCreator saves into the AutosaveDirectory written by CaricaScheda.
                    If ExcelReport.PrinterExists(PrinterName) Then
                        valueSearch = NamePlot

                        ' Creazione di un Unico file da riscrivere
                        valueSearch = Replace(valueSearch, "\", "/")
                        fPath = Split(valueSearch, "/")
                        ' The Word copy to print goes into the program's tmp folder, under the
                        ' output file name with ".pdf" changed to ".doc". For example,
                        ' "C:\out\rep2.pdf" gives "tmp/rep2.doc" in the program folder.
                        ' CaricaScheda deletes such files once they are older than six hours.
                        nameInTemp = My.Application.Info.DirectoryPath & "\tmp\" & fPath(UBound(fPath))
                        nameInTemp = Replace(nameInTemp, "\", "/")
                        nameInTemp = Replace(nameInTemp, ".pdf", ".doc")
                        CurrentDocument.SaveAs(nameInTemp)
                        System.Windows.Forms.Application.DoEvents()

                        wordPDF = CreateObject("Word.Application", "")
                        wordPDF.Visible = False
                        WDOpen = wordPDF.Documents.Open(nameInTemp, True, True)
                        wordPDF.Visible = False

                        ' Pausa per la conversione e la stampa in formato pdf
                        System.Windows.Forms.Application.DoEvents()

                        ' The active printer is switched to PDFCreator only around PrintOut and
                        ' restored afterwards. The copy printed is the one opened in the second
                        ' Word instance, whose printer is switched.
                        oldPrinter = wordPDF.ActivePrinter
                        wordPDF.ActivePrinter = "PDFCreator"
                        WDOpen.PrintOut()
                        wordPDF.ActivePrinter = oldPrinter
                        WDOpen.Close()

                        ' Chiusura della finestra word
                        wordPDF.Quit(False)

                    End If

                Else
                    CurrentDocument.SaveAs(NamePlot)
                End If

                If OutputReportHTML Then
                    NamePlot = NomeBase + Trim(Str(ForGruppi + 1)) + ".html"
                ElseIf OutputReportPDF Then
                    NamePlot = NomeBase + Trim(Str(ForGruppi)) + ".pdf"
                Else
                    NamePlot = NomeBase + Trim(Str(ForGruppi + 1)) + ".doc"
                End If
                ' The filled group is closed and the prototype is reopened read-only. The picture
                ' and every page-less code are then applied again, so each group file carries the
                ' same values as the first. The pending script line is processed in the next pass
                ' because rigaGiaLetta is set.
                CurrentDocument.Close()

                ' Caso di generazione della pagina successiva
                CurrentDocument = objWD.Documents.Open(NomeDelPrototipo, System.Reflection.Missing.Value, True)

                AddBitmapSUM_OOWriter_V1(CurrentDocument, OLDRiga)
                ' A note or picture code is put in from its file again, as on the first group.
                For i1 = 1 To countPage
                    If (vectCodiceEseguitaA(i1) = cod1200 Or vectCodiceEseguitaA(i1) = cod1203) And Not vectdescCodiceEseguitaA(i1) = "" Then
                        NoteReplace(CurrentDocument, vectCodiceEseguitaA(i1), vectdescCodiceEseguitaA(i1))
                    ElseIf vectCodiceEseguitaA(i1) = cod1204 And Not vectdescCodiceEseguitaA(i1) = "" Then
                        BitmapReplace_WORD(CurrentDocument, vectCodiceEseguitaA(i1), vectdescCodiceEseguitaA(i1))
                    Else
                        TextReplace(CurrentDocument, vectCodiceEseguitaA(i1), vectdescCodiceEseguitaA(i1), 0)
                    End If
                Next

                ' Incrmentazione della lunghezza della pagina.
                nfoglioBase = nfoglioBase + DiffMax
                ' La riga gia' letta va elaborata nel gruppo successivo
                rigaGiaLetta = True

            ElseIf OutputReportHTML Then
                CurrentDocument.SaveAs(NamePlot, FileFormat:=word.WdSaveFormat.wdFormatHTML)

            ElseIf OutputReportPDF Then

                ' Controllo che esiste la stampante pdfCreator. Se non la trova non viene creato il file PDF
                PrinterName = "PDFCreator"

                ' Same PDF output as above, for the last group.
                If ExcelReport.PrinterExists(PrinterName) Then
                    valueSearch = NamePlot

                    ' Creazione di un Unico file da riscrivere
                    valueSearch = Replace(valueSearch, "\", "/")
                    fPath = Split(valueSearch, "/")
                    nameInTemp = My.Application.Info.DirectoryPath & "\tmp\" & fPath(UBound(fPath))
                    nameInTemp = Replace(nameInTemp, "\", "/")
                    nameInTemp = Replace(nameInTemp, ".pdf", ".doc")
                    CurrentDocument.SaveAs(nameInTemp)
                    System.Windows.Forms.Application.DoEvents()

                    wordPDF = CreateObject("Word.Application", "")
                    wordPDF.Visible = False
                    WDOpen = wordPDF.Documents.Open(nameInTemp, True, True)
                    wordPDF.Visible = False

                    ' Pausa per la conversione e la stampa in formato pdf
                    System.Windows.Forms.Application.DoEvents()

                    oldPrinter = wordPDF.ActivePrinter
                    wordPDF.ActivePrinter = "PDFCreator"
                    WDOpen.PrintOut()
                    wordPDF.ActivePrinter = oldPrinter
                    WDOpen.Close()

                    ' Chiusura della finestra word
                    wordPDF.Quit(False)

                End If

            Else
                CurrentDocument.SaveAs(NamePlot)
            End If
        Loop

        Exit Sub

Err_Message:
        ' Errors end the whole group loop and are only logged. CaricaScheda_WORD still returns
        ' True, so no RTF fallback follows.
        WriteErrorLog(CStr(Err.Number), Err.Description, CStr(Erl), "CaricaFileEdAggiorna")

    End Sub
#End Region
#End Region
#End Region
#End Region
    Public Sub BitmapReplace_WORD(ByVal CurrentDocument As Object, ByVal codice As String, ByVal NameFile As String)

        Dim CurrentRange As word.Range
        Dim findObject As word.Find

        On Error GoTo Err_Message

        CurrentRange = CurrentDocument.Range(0, 0)

        My.Computer.Clipboard.Clear()

        ' The picture replaces every whole-word, case-sensitive match of codice through the
        ' clipboard. A missing file stops here, is logged, and leaves the code in the document.
        ' The picture goes with its file list, which is what Mono's clipboard hands on.
        Dim picture As New System.Windows.Forms.DataObject(System.Windows.Forms.DataFormats.Bitmap, System.Drawing.Image.FromStream(New IO.MemoryStream(IO.File.ReadAllBytes(NameFile))))
        picture.SetFileDropList(New System.Collections.Specialized.StringCollection From {NameFile})
        My.Computer.Clipboard.SetDataObject(picture)

        findObject = CurrentRange.Find
        findObject.ClearFormatting()
        findObject.Text = codice
        With findObject
            .Execute(MatchCase:=True, MatchWholeWord:=True, Format:=True, ReplaceWith:="^c", _
                     Replace:=word.WdReplace.wdReplaceAll)
        End With

        Exit Sub

Err_Message:
        WriteErrorLog(CStr(Err.Number), Err.Description, CStr(Erl), "BitmapReplace_WORD")

    End Sub
    ''' <summary>
    ''' Caricamento del Report su WordPad. Per Il caricamento viene utilizzato un oggetto con un richTextBox
    ''' </summary>
    ''' <param name="nomeDelFileDaCaricare"></param>
    ''' <param name="PathWordPad"></param>
    ''' <param name="loadResult"></param>
    ''' <remarks></remarks>
    Public Sub CaricaScheda_RTF(ByVal nomeDelFileDaCaricare As String, ByVal PathWordPad As String, ByVal loadResult As Boolean)

        On Error GoTo Err_Message

        ' Utilizziamo la form CreazioneScheda per gestire questa seconda figura
        CreazioneSchedaForm.CaricaScheda_RTF(nomeDelFileDaCaricare, PathWordPad, loadResult)

        Exit Sub

Err_Message:
        'segnalazione di errore
        WriteErrorLog(CStr(Err.Number), Err.Description, CStr(Erl), "CaricaScheda_RTF")
        On Error GoTo 0

    End Sub
End Module
