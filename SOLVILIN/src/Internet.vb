Imports System.Net
Imports System.IO
Imports System.Text
Imports System.Threading
Imports System.IO.Compression
Imports System.Windows.Forms

Public Class Internet
    ''' <summary>
    ''' Each instance gets its own SOLVILIN object, which supplies the program path for the wait
    ''' sound and the plugin file, and the magnifier settings copied onto the message box.
    ''' </summary>
    Private SOLVILIN As New SOLVILIN
    Private TGStringhe As New Stringhe
    Private moTimer As New System.Windows.Forms.Timer
    ''' <summary>
    ''' Counts ticks of moTimer. With the 1000 ms interval set in StartTimer, each tick is one
    ''' second, and EndTimer sets the count back to zero.
    ''' </summary>
    Private miSecondiTrascorsi As Integer = 0
    Private moPictureBoxIngranditore As PictureBox
    Private msPathFile As String
    Private mbDownloadCompletato As Boolean
    ''' <summary>
    ''' Keeps StartTimer from attaching TimerTick a second time, which would make each tick count
    ''' twice.
    ''' </summary>
    Private mbTimerCollegato As Boolean

    Private Sub TimerTick()
        miSecondiTrascorsi += 1
    End Sub

    ''' <summary>
    ''' Starts the counter, or keeps it running, and returns the seconds counted so far, so repeated
    ''' calls read the elapsed time; after EndTimer the next call returns 0.
    ''' </summary>
    Public Function StartTimer() As Integer
        moTimer.Enabled = True
        moTimer.Interval = 1000
        If Not mbTimerCollegato Then
            AddHandler moTimer.Tick, AddressOf TimerTick
            mbTimerCollegato = True
        End If
        Return miSecondiTrascorsi
    End Function

    Public Sub EndTimer()
        miSecondiTrascorsi = 0
        moTimer.Enabled = False
    End Sub

    ''' <summary>
    ''' Downloads psLinkFile to psPathFile while a wait sound loops, and returns only once a
    ''' completion handler sets mbDownloadCompletato. Application.DoEvents keeps this thread's
    ''' messages moving, so the WebClient completion event raised on this thread can run.
    ''' </summary>
    Sub DownloadFile(ByVal psLinkFile As String, ByVal psPathFile As String, ByRef poIngranditore As PictureBox, Optional ByVal pbNoMessageBox As Boolean = False, Optional ByVal pbNoSuono As Boolean = False)
        moPictureBoxIngranditore = poIngranditore
        msPathFile = psPathFile
        ' msPathFile is only the text shown to the user: the Documents, Desktop and CD burning
        ' folder paths are replaced by translated, accent-free names, so a Documents path ending
        ' in \a.zip shows as that translated name plus \a.zip. The download itself still writes to
        ' psPathFile.
        msPathFile = Replace(msPathFile, Environment.GetFolderPath(Environment.SpecialFolder.MyDocuments), Trim(TGStringhe.EliminaAccenti(TGStringhe.Traduzioni("documenti"))))
        msPathFile = Replace(msPathFile, Environment.GetFolderPath(Environment.SpecialFolder.Desktop), Trim(TGStringhe.EliminaAccenti(TGStringhe.Traduzioni("desktop"))))
        msPathFile = Replace(msPathFile, Environment.GetFolderPath(Environment.SpecialFolder.CDBurning), Trim(TGStringhe.EliminaAccenti(TGStringhe.Traduzioni("masterizzatore"))))

        If pbNoSuono = False Then
            My.Computer.Audio.Play(SOLVILIN.PathPrincipale() & "\Suoni\Attesa.wav", AudioPlayMode.BackgroundLoop)
        End If

        Dim loWebClient As New WebClient
        ' pbNoMessageBox picks the handler: DownloadCompletatoMessage also shows the result in a
        ' message box, while DownloadCompletato only stops the sound and removes a failed file.
        If pbNoMessageBox = False Then
            AddHandler loWebClient.DownloadFileCompleted, AddressOf DownloadCompletatoMessage
        Else
            AddHandler loWebClient.DownloadFileCompleted, AddressOf DownloadCompletato
        End If

        ' The path goes with the download, so that a failed one leaves no file behind.
        loWebClient.DownloadFileAsync(New Uri(psLinkFile), psPathFile, psPathFile)

        ' Both handlers set this to True; until then the loop below pumps messages so that they
        ' get the chance to run.
        mbDownloadCompletato = False
        Do While mbDownloadCompletato = False
            Application.DoEvents()
        Loop
    End Sub

    ''' <summary>
    ''' Stops the wait sound, deletes the target file on error, and builds the success or failure
    ''' text followed by the displayed path.
    ''' </summary>
    Private Sub DownloadCompletatoMessage(sender As Object, e As System.ComponentModel.AsyncCompletedEventArgs)
        Dim loMessageBox As New MessageBox
        My.Computer.Audio.Stop()
        If Not IsNothing(e.Error) Then File.Delete(e.UserState)
        Dim lsMessaggio As String = TGStringhe.Traduzioni(If(IsNothing(e.Error), "estatacompletatalaricezionedelfile", "nonestatacompletatalaricezionedelfile")) & " " & msPathFile
        ' The message box's own magnifier is given the same dock, visibility, height, font size
        ' and colours as the main one before it is shown.
        loMessageBox.SOLVILIN.TGSintesiVocale.ing.Dock = SOLVILIN.TGPosizioneIngranditore
        loMessageBox.SOLVILIN.TGSintesiVocale.ing.Visible = Not (SOLVILIN.TGIngranditoreDisattivato)
        loMessageBox.SOLVILIN.TGSintesiVocale.ing.Height = SOLVILIN.TGHeightIngranditore
        loMessageBox.SOLVILIN.TGSintesiVocale.ing.GrandezzaCaratteri(SOLVILIN.TGDimensioneCaratteriIngranditore)
        loMessageBox.SOLVILIN.TGSintesiVocale.ing.ColoreCaratteri(SOLVILIN.ConvertiColore(SOLVILIN.TGColoreDelleLettereIngranditore))
        loMessageBox.SOLVILIN.TGSintesiVocale.ing.ColoreSfondo(SOLVILIN.ConvertiColore(SOLVILIN.TGColoreDelloSfondoIngranditore))

        ' The magnifier is hosted in the caller's PictureBox only while Chiama runs, then taken
        ' out again.
        moPictureBoxIngranditore.Controls.Add(loMessageBox.SOLVILIN.TGSintesiVocale.ing)
        loMessageBox.Chiama(lsMessaggio, MessageBox.Bottoni.Ok, True, "")
        moPictureBoxIngranditore.Controls.Remove(loMessageBox.SOLVILIN.TGSintesiVocale.ing)

        ' Set last, so DownloadFile returns only after Chiama has returned.
        mbDownloadCompletato = True
    End Sub

    Private Sub DownloadCompletato(sender As Object, e As System.ComponentModel.AsyncCompletedEventArgs)
        My.Computer.Audio.Stop()
        ' A failed download leaves an empty or partial file, which must not pass for the one asked for.
        If Not IsNothing(e.Error) Then File.Delete(e.UserState)
        mbDownloadCompletato = True
    End Sub

    ''' <summary>
    ''' Replaces a local database. It downloads name.zip into the DataBase folder under
    ''' psStartupPath, with no UI, a 60 s timeout and overwrite. It deletes the old name.mdb first,
    ''' because ExtractToDirectory fails on an existing file, then extracts and deletes the zip.
    ''' </summary>
    Sub DownloadUnzipDB(ByVal psStartupPath As String, ByVal psNomeDB As String)
        My.Computer.Network.DownloadFile("http://www.aids-updates.example/MivaTro/DataBase/" & psNomeDB & ".zip", psStartupPath & "\DataBase\" & psNomeDB & ".zip", "", "", False, 60000, True)
        File.Delete(psStartupPath & "\DataBase\" & psNomeDB & ".mdb")
        ZipFile.ExtractToDirectory(psStartupPath & "\DataBase\" & psNomeDB & ".zip", psStartupPath & "\DataBase")
        File.Delete(psStartupPath & "\DataBase\" & psNomeDB & ".zip")
    End Sub

    ''' <summary>
    ''' Returns the page at psLink decoded as UTF-8, or the marker text "NoLineaInternet" when no
    ''' network is available, so callers must test for that value.
    ''' </summary>
    Function CodicePaginaHTML(ByVal psLink As String) As String

        If My.Computer.Network.IsAvailable = False Then

            Return "NoLineaInternet"
        Else

            My.Computer.Audio.Play(SOLVILIN.PathPrincipale() & "\Suoni\Attesa.wav", AudioPlayMode.BackgroundLoop)

            Dim loRequest As WebRequest = WebRequest.Create(psLink)
            Dim loResponse As WebResponse = loRequest.GetResponse()
            Dim liByteRicevuti As Integer = 0
            ' VB array bounds give 129 elements, but each read fills at most 128 bytes.
            Dim lcByte(128) As Byte
            ' One decoder for the whole page keeps a character whose bytes two reads split.
            Dim loDecoder As Decoder = Encoding.UTF8.GetDecoder()
            Dim lcCaratteri(128) As Char
            Dim loStream As Stream = loResponse.GetResponseStream()
            liByteRicevuti = loStream.Read(lcByte, 0, 128)
            Dim loContenuto As New StringBuilder("")

            ' Read returns 0 only at the end of the stream, which ends the loop.
            Do While liByteRicevuti <> 0
                loContenuto.Append(lcCaratteri, 0, loDecoder.GetChars(lcByte, 0, liByteRicevuti, lcCaratteri, 0))
                liByteRicevuti = loStream.Read(lcByte, 0, 128)
            Loop
            loResponse.Close()

            My.Computer.Audio.Stop()
            Return loContenuto.ToString()
        End If
    End Function

    ''' <summary>
    ''' Escapes &amp; and # as markers, for example "A&amp;B#1" becomes "A§ecom§B§canc§1".
    ''' RemoveASPCaratteriSpeciali reverses this, and empty input comes back unchanged from both.
    ''' </summary>
    Function ReplaceASPCaratteriSpeciali(ByVal psTesto As String) As String
        If psTesto <> "" Then
            psTesto = Replace(psTesto, "&", "§ecom§")
            psTesto = Replace(psTesto, "#", "§canc§")
        End If
        Return psTesto
    End Function

    Function RemoveASPCaratteriSpeciali(ByVal psTesto As String) As String
        If psTesto <> "" Then
            psTesto = Replace(psTesto, "§ecom§", "&")
            psTesto = Replace(psTesto, "§canc§", "#")
        End If
        Return psTesto
    End Function

    ''' <summary>
    ''' Returns True when the server's Last-Modified date for the plugin exe is later than the local
    ''' file's last write time. If no Last-Modified header is read, ldLastModServer keeps
    ''' DateTime.MinValue, so no update is reported.
    ''' </summary>
    Function AggiornaPlugin(ByVal psNomePlugin As String) As Boolean
        Dim loRequest As WebRequest = WebRequest.Create("http://www.aids-updates.example/MivaTro/Plugins/" & psNomePlugin & ".exe")
        Dim lbAggiorna As Boolean = False

        On Error Resume Next
        Dim loResponse As WebResponse = loRequest.GetResponse()
        Dim ldLastModServer As DateTime = Nothing
        Dim liContaHeaders As Integer

        For liContaHeaders = 0 To loResponse.Headers.Count - 1
            If loResponse.Headers.Keys(liContaHeaders) = "Last-Modified" Then
                ' The header text becomes a DateTime through VB's implicit conversion.
                ldLastModServer = loResponse.Headers.Item(liContaHeaders)
                Exit For
            End If
        Next
        loResponse.Close()

        Dim ldLastModificata As DateTime
        ldLastModificata = File.GetLastWriteTime(SOLVILIN.PathPrincipale() & "\" & psNomePlugin & ".exe")
        If DateTime.Compare(ldLastModificata, ldLastModServer) < 0 Then
            lbAggiorna = True
        End If

        Return lbAggiorna
    End Function


End Class
