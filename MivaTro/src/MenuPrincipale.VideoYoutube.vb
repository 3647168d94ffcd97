' Handles a YouTube video picked from the current menu: it plays the video in an embedded
' WebBrowser player, hides that player, saves the video to a favourites table, and fetches an MP3
' by filling in a converter web page in a hidden WebBrowser and downloading the link that page
' returns. Each long step blocks the caller while pumping messages with Application.DoEvents, so
' speech, dialogs and page loads finish on the UI thread before the next step starts. Each dialog
' takes over the magnifier slot: its magnifier control is styled from the global settings, placed
' in moPictureBoxIngranditore and set as ingranditore, then removed so the current form's
' magnifier returns and the menu is read aloud again. The methods share msIdVideoYoutube,
' msYoutubeTitle, miSecondiVideoYoutube and the form at miIndiceFormCorrente, which must already
' hold the chosen video when they run.
Partial Public Class MenuPrincipale
    Inherits SOLVILIN.Form
    Private miValoreInterno As Integer
    Private moElementoHTML As HtmlElement
    ''' <summary>
    ''' Converts the current video to MP3. It loads the converter page, submits the watch URL and
    ''' polls until the page shows a download link, an error text, or the timer runs out. Every
    ''' failure path shows a message, restores the magnifier, rereads the menu and returns. On
    ''' success it asks for a save path and hands the link to SOLVILIN.Internet.DownloadFile.
    ''' </summary>
    Private Sub YoutubePrelevaMP3()
        Dim sVoceLetta As String
        Dim sURL As String
        Dim sOutPut As String
        Dim sMessage As String
        Dim oBrowser As New WebBrowser
        Dim oDocument As HtmlDocument
        Dim oElements As HtmlElementCollection
        Dim oElement As HtmlElement
        Dim sPercorsoFile As String
        Dim iIndiceVoce As Integer
        Dim oGestioneFile As SOLVILIN.GestioneFile
        ' The wait message is spoken first, and the loop pumps messages until speech ends, so the
        ' spoken text is not cut off by the blocking page load below.
        moForm(miIndiceFormCorrente).SOLVILIN.TGSintesiVocale.Leggi(TGStringhe.Traduzioni("attendere"), "", "", 0, 0, True)
        Do
            Application.DoEvents()
        Loop While moForm(miIndiceFormCorrente).SOLVILIN.TGSintesiVocale.WaitUntilDone(10) = False
        oBrowser.Navigate("http://www.youtube-mp3.org")
        oBrowser.ScriptErrorsSuppressed = True
        ' Polls once a second, with DoEvents so the browser can make progress. The UI stays frozen
        ' during each one-second sleep.
        While oBrowser.ReadyState <> WebBrowserReadyState.Complete
            Application.DoEvents()
            System.Threading.Thread.Sleep(1000)
        End While
        ' The host is checked because a redirect or blocked request leaves the browser on another
        ' site. In that case nothing is submitted and the refusal message is spoken instead.
        If InStr(oBrowser.Document.Url.Host, "www.youtube-mp3.org") = 0 Then
            oBrowser.Dispose()
            ' Same dialog sequence as the other failure paths: the message box's magnifier is
            ' styled and shown in place of the form's magnifier while Chiama runs. It is then
            ' removed, and the form's magnifier is made visible again.
            Dim oMessageBox As New SOLVILIN.MessageBox
            sMessage = TGStringhe.Traduzioni("ilprelievononeconsentito")
            oMessageBox.SOLVILIN.TGSintesiVocale.ing.Dock = SOLVILIN.TGPosizioneIngranditore
            oMessageBox.SOLVILIN.TGSintesiVocale.ing.Visible = Not SOLVILIN.TGIngranditoreDisattivato
            moForm(miIndiceFormCorrente).SOLVILIN.TGSintesiVocale.ing.Visible = False
            oMessageBox.SOLVILIN.TGSintesiVocale.ing.Height = SOLVILIN.TGHeightIngranditore
            oMessageBox.SOLVILIN.TGSintesiVocale.ing.GrandezzaCaratteri(SOLVILIN.TGDimensioneCaratteriIngranditore)
            oMessageBox.SOLVILIN.TGSintesiVocale.ing.ColoreCaratteri(SOLVILIN.ConvertiColore(SOLVILIN.TGColoreDelleLettereIngranditore))
            oMessageBox.SOLVILIN.TGSintesiVocale.ing.ColoreSfondo(SOLVILIN.ConvertiColore(SOLVILIN.TGColoreDelloSfondoIngranditore))
            moPictureBoxIngranditore.Controls.Add(oMessageBox.SOLVILIN.TGSintesiVocale.ing)
            ingranditore = oMessageBox.SOLVILIN.TGSintesiVocale.ing
            oMessageBox.Chiama(sMessage, Global.SOLVILIN.MessageBox.Bottoni.Ok, True, "")
            ' mbNoKeyUp stays True while the menu is reread after the dialog, and it is cleared
            ' only once the selected item has been spoken.
            mbNoKeyUp = True
            AddHandler ingranditore.GotFocus, AddressOf IngranditoreGotFocus
            AddHandler ingranditore.Resize, AddressOf IngranditoreResize
            moPictureBoxIngranditore.Controls.Remove(oMessageBox.SOLVILIN.TGSintesiVocale.ing)

            moForm(miIndiceFormCorrente).SOLVILIN.TGSintesiVocale.ing.Visible = Not SOLVILIN.TGIngranditoreDisattivato
            moForm(miIndiceFormCorrente).LeggiMenu()
            Do
                Application.DoEvents()
            Loop While moForm(miIndiceFormCorrente).SOLVILIN.TGSintesiVocale.WaitUntilDone(10) = False

            ' The selected item of the last menu in TGMenu is spoken again. For Italian,
            ' ParoleSpeciali gives the spoken form passed as Leggi's second argument. For other
            ' languages that argument stays Nothing.
            iIndiceVoce = moForm(miIndiceFormCorrente).TGMenu(UBound(moForm(miIndiceFormCorrente).TGMenu)).SelectedIndex
            If SOLVILIN.TGLingua = "IT" Then
                sOutPut = TGStringhe.ParoleSpeciali(moForm(miIndiceFormCorrente).TGVociMenuLettura(iIndiceVoce).ToString)
            End If
            sMessage = moForm(miIndiceFormCorrente).TGVociMenuLettura(iIndiceVoce).ToString
            moForm(miIndiceFormCorrente).SOLVILIN.TGSintesiVocale.Leggi(sMessage, sOutPut, "", 0, 0, True)
            mbNoKeyUp = False
        Else
            oDocument = oBrowser.Document
            ' Fills the converter's input field with a watch URL built from msIdVideoYoutube and
            ' clicks its submit button, as a user would.
            oElement = oDocument.GetElementById("youtube-url")
            oElement.SetAttribute("value", "http://www.youtube.com/watch?v=" & msIdVideoYoutube)
            oDocument.GetElementById("submit").InvokeMember("click")
            While oBrowser.ReadyState <> WebBrowserReadyState.Complete
                Application.DoEvents()
                System.Threading.Thread.Sleep(1000)
            End While
            ' oDocument is reread after each wait so that the polling below inspects the page the
            ' browser now shows, not the one captured before the submit.
            oDocument = oBrowser.Document
            While oBrowser.ReadyState <> WebBrowserReadyState.Complete
                Application.DoEvents()
                System.Threading.Thread.Sleep(1000)
            End While
            oDocument = oBrowser.Document
            ' oInternet is used here only for its timer. StartTimer's value bounds the polling
            ' loop, and EndTimer is called on every exit from it.
            Dim oInternet As SOLVILIN.Internet = New SOLVILIN.Internet
            ' Each pass first checks for a non-blank error_text element, then for the timeout. The
            ' loop ends only when the dl_link element has at least one child element.
            Do
                If Not oDocument.GetElementById("error_text") Is Nothing Then
                    ' Len returns an Integer, so any non-blank error text counts as True and takes
                    ' the failure path.
                    If Len(Trim(oDocument.GetElementById("error_text").InnerText)) Then
                        oBrowser.Dispose()
                        Dim oMessageBox As New SOLVILIN.MessageBox
                        sMessage = TGStringhe.Traduzioni("ilprelievononepossibile")
                        oMessageBox.SOLVILIN.TGSintesiVocale.ing.Dock = SOLVILIN.TGPosizioneIngranditore
                        oMessageBox.SOLVILIN.TGSintesiVocale.ing.Visible = Not SOLVILIN.TGIngranditoreDisattivato
                        moForm(miIndiceFormCorrente).SOLVILIN.TGSintesiVocale.ing.Visible = False
                        oMessageBox.SOLVILIN.TGSintesiVocale.ing.Height = SOLVILIN.TGHeightIngranditore
                        oMessageBox.SOLVILIN.TGSintesiVocale.ing.GrandezzaCaratteri(SOLVILIN.TGDimensioneCaratteriIngranditore)
                        oMessageBox.SOLVILIN.TGSintesiVocale.ing.ColoreCaratteri(SOLVILIN.ConvertiColore(SOLVILIN.TGColoreDelleLettereIngranditore))
                        oMessageBox.SOLVILIN.TGSintesiVocale.ing.ColoreSfondo(SOLVILIN.ConvertiColore(SOLVILIN.TGColoreDelloSfondoIngranditore))
                        moPictureBoxIngranditore.Controls.Add(oMessageBox.SOLVILIN.TGSintesiVocale.ing)
                        ingranditore = oMessageBox.SOLVILIN.TGSintesiVocale.ing
                        oMessageBox.Chiama(sMessage, Global.SOLVILIN.MessageBox.Bottoni.Ok, True, "")
                        mbNoKeyUp = True
                        AddHandler ingranditore.GotFocus, AddressOf IngranditoreGotFocus
                        AddHandler ingranditore.Resize, AddressOf IngranditoreResize
                        moPictureBoxIngranditore.Controls.Remove(oMessageBox.SOLVILIN.TGSintesiVocale.ing)

                        moForm(miIndiceFormCorrente).SOLVILIN.TGSintesiVocale.ing.Visible = Not SOLVILIN.TGIngranditoreDisattivato
                        moForm(miIndiceFormCorrente).LeggiMenu()
                        Do
                            Application.DoEvents()
                        Loop While moForm(miIndiceFormCorrente).SOLVILIN.TGSintesiVocale.WaitUntilDone(10) = False

                        iIndiceVoce = moForm(miIndiceFormCorrente).TGMenu(UBound(moForm(miIndiceFormCorrente).TGMenu)).SelectedIndex
                        If SOLVILIN.TGLingua = "IT" Then
                            ' sVoceLetta holds the spoken form of the menu item. The timeout
                            ' branch below reuses sURL for the same purpose.
                            sVoceLetta = TGStringhe.ParoleSpeciali(moForm(miIndiceFormCorrente).TGVociMenuLettura(iIndiceVoce).ToString)
                        End If
                        sMessage = moForm(miIndiceFormCorrente).TGVociMenuLettura(iIndiceVoce).ToString
                        moForm(miIndiceFormCorrente).SOLVILIN.TGSintesiVocale.Leggi(sMessage, sVoceLetta, "", 0, 0, True)
                        mbNoKeyUp = False
                        oInternet.EndTimer()
                        Exit Sub
                    End If
                End If
                ' Once StartTimer returns more than 60, the loop gives up with the "not succeeded"
                ' message. This stops it from waiting forever for a link that never appears.
                If oInternet.StartTimer > 60 Then
                    oBrowser.Dispose()
                    Dim oMessageBox As New SOLVILIN.MessageBox
                    sMessage = TGStringhe.Traduzioni("ilprelievononeriuscito")
                    oMessageBox.SOLVILIN.TGSintesiVocale.ing.Dock = SOLVILIN.TGPosizioneIngranditore
                    oMessageBox.SOLVILIN.TGSintesiVocale.ing.Visible = Not SOLVILIN.TGIngranditoreDisattivato
                    moForm(miIndiceFormCorrente).SOLVILIN.TGSintesiVocale.ing.Visible = False
                    oMessageBox.SOLVILIN.TGSintesiVocale.ing.Height = SOLVILIN.TGHeightIngranditore
                    oMessageBox.SOLVILIN.TGSintesiVocale.ing.GrandezzaCaratteri(SOLVILIN.TGDimensioneCaratteriIngranditore)
                    oMessageBox.SOLVILIN.TGSintesiVocale.ing.ColoreCaratteri(SOLVILIN.ConvertiColore(SOLVILIN.TGColoreDelleLettereIngranditore))
                    oMessageBox.SOLVILIN.TGSintesiVocale.ing.ColoreSfondo(SOLVILIN.ConvertiColore(SOLVILIN.TGColoreDelloSfondoIngranditore))
                    moPictureBoxIngranditore.Controls.Add(oMessageBox.SOLVILIN.TGSintesiVocale.ing)
                    ingranditore = oMessageBox.SOLVILIN.TGSintesiVocale.ing
                    oMessageBox.Chiama(sMessage, Global.SOLVILIN.MessageBox.Bottoni.Ok, True, "")
                    mbNoKeyUp = True
                    AddHandler ingranditore.GotFocus, AddressOf IngranditoreGotFocus
                    AddHandler ingranditore.Resize, AddressOf IngranditoreResize
                    moPictureBoxIngranditore.Controls.Remove(oMessageBox.SOLVILIN.TGSintesiVocale.ing)

                    moForm(miIndiceFormCorrente).SOLVILIN.TGSintesiVocale.ing.Visible = Not SOLVILIN.TGIngranditoreDisattivato
                    moForm(miIndiceFormCorrente).LeggiMenu()
                    Do
                        Application.DoEvents()
                    Loop While moForm(miIndiceFormCorrente).SOLVILIN.TGSintesiVocale.WaitUntilDone(10) = False

                    iIndiceVoce = moForm(miIndiceFormCorrente).TGMenu(UBound(moForm(miIndiceFormCorrente).TGMenu)).SelectedIndex
                    If SOLVILIN.TGLingua = "IT" Then
                        sURL = TGStringhe.ParoleSpeciali(moForm(miIndiceFormCorrente).TGVociMenuLettura(iIndiceVoce).ToString)
                    End If
                    sMessage = moForm(miIndiceFormCorrente).TGVociMenuLettura(iIndiceVoce).ToString
                    moForm(miIndiceFormCorrente).SOLVILIN.TGSintesiVocale.Leggi(sMessage, sURL, "", 0, 0, True)
                    mbNoKeyUp = False
                    oInternet.EndTimer()
                    Exit Sub
                End If
                Application.DoEvents()
            Loop While oDocument.GetElementById("dl_link").All.Count = 0
            oInternet.EndTimer()
            ' Takes the first anchor inside dl_link whose markup lacks "h=-1", and reads its URL
            ' straight out of the raw HTML.
            oElement = oDocument.GetElementById("dl_link")
            oElements = oElement.GetElementsByTagName("a")
            sURL = ""
            For Each oElement In oElements
                If oElement.OuterHtml.Contains("h=-1") = False Then
                    ' The offset 6 skips `href="`, and IndexOf(">") - 1 drops the closing quote.
                    ' For `<a href="abc">x</a>`, the first step leaves `abc">x</a>`; ">" is at 4,
                    ' so Substring(0, 3) gives "abc".
                    sURL = oElement.OuterHtml.Substring(oElement.OuterHtml.IndexOf("href=") + 6)
                    sURL = sURL.Substring(0, sURL.IndexOf(">") - 1)
                    Exit For
                End If
            Next
            ' The browser is disposed before the save dialog. If no usable anchor was found, sURL
            ' stays empty and the method ends without any message.
            oBrowser.Dispose()
            If sURL <> "" Then
                moForm(miIndiceFormCorrente).SOLVILIN.TGSintesiVocale.Leggi(TGStringhe.Traduzioni("sceglidovesalvare"), "", "", 0, 0, True)
                Do
                    Application.DoEvents()
                Loop While moForm(miIndiceFormCorrente).SOLVILIN.TGSintesiVocale.WaitUntilDone(10) = False
                ' The file dialog gets the form's magnifier height. The form's own magnifier is
                ' taken out of the picture box so the dialog's magnifier can use the slot, and it
                ' is put back after Chiama returns.
                oGestioneFile = New SOLVILIN.GestioneFile()
                oGestioneFile.SOLVILIN.TGSintesiVocale.ing.Height = moForm(miIndiceFormCorrente).SOLVILIN.TGSintesiVocale.ing.Height
                moPictureBoxIngranditore.Controls.Remove(moForm(miIndiceFormCorrente).SOLVILIN.TGSintesiVocale.ing)
                oGestioneFile.SOLVILIN.TGSintesiVocale.ing.Dock = SOLVILIN.TGPosizioneIngranditore
                oGestioneFile.SOLVILIN.TGSintesiVocale.ing.Visible = Not SOLVILIN.TGIngranditoreDisattivato
                moForm(miIndiceFormCorrente).SOLVILIN.TGSintesiVocale.ing.Visible = Not SOLVILIN.TGIngranditoreDisattivato
                oGestioneFile.SOLVILIN.TGSintesiVocale.ing.Height = SOLVILIN.TGHeightIngranditore
                oGestioneFile.SOLVILIN.TGSintesiVocale.ing.GrandezzaCaratteri(SOLVILIN.TGDimensioneCaratteriIngranditore)
                oGestioneFile.SOLVILIN.TGSintesiVocale.ing.ColoreCaratteri(SOLVILIN.ConvertiColore(SOLVILIN.TGColoreDelleLettereIngranditore))
                oGestioneFile.SOLVILIN.TGSintesiVocale.ing.ColoreSfondo(SOLVILIN.ConvertiColore(SOLVILIN.TGColoreDelloSfondoIngranditore))
                moPictureBoxIngranditore.Controls.Add(oGestioneFile.SOLVILIN.TGSintesiVocale.ing)
                ingranditore = oGestioneFile.SOLVILIN.TGSintesiVocale.ing
                ' The suggested file name is the video title passed through EliminaCaratteriFile,
                ' plus ".mp3". Chiama returns the chosen path, and the download below is skipped
                ' if that path is empty.
                sPercorsoFile = oGestioneFile.Chiama(moPictureBoxIngranditore, TGStringhe.EliminaCaratteriFile(msYoutubeTitle) & ".mp3")
                mbNoKeyUp = True
                AddHandler ingranditore.GotFocus, AddressOf IngranditoreGotFocus
                AddHandler ingranditore.Resize, AddressOf IngranditoreResize
                moPictureBoxIngranditore.Controls.Remove(oGestioneFile.SOLVILIN.TGSintesiVocale.ing)
                moPictureBoxIngranditore.Controls.Add(moForm(miIndiceFormCorrente).SOLVILIN.TGSintesiVocale.ing)
                moForm(miIndiceFormCorrente).SOLVILIN.TGSintesiVocale.ing.Visible = Not SOLVILIN.TGIngranditoreDisattivato

                ' Focus and the menu caption are restored before the menu is reread, so the item
                ' read aloud is the one the user returns to.
                moForm(miIndiceFormCorrente).TGMenu(UBound(moForm(miIndiceFormCorrente).TGMenu)).Focus()
                moForm(miIndiceFormCorrente).TGNomeMenu(UBound(moForm(miIndiceFormCorrente).TGMenu)).Visible = True
                moForm(miIndiceFormCorrente).LeggiMenu()
                Do
                    Application.DoEvents()
                Loop While moForm(miIndiceFormCorrente).SOLVILIN.TGSintesiVocale.WaitUntilDone(10) = False

                iIndiceVoce = moForm(miIndiceFormCorrente).TGMenu(UBound(moForm(miIndiceFormCorrente).TGMenu)).SelectedIndex
                If SOLVILIN.TGLingua = "IT" Then
                    sOutPut = TGStringhe.ParoleSpeciali(moForm(miIndiceFormCorrente).TGVociMenuLettura(iIndiceVoce).ToString)
                End If
                sMessage = moForm(miIndiceFormCorrente).TGVociMenuLettura(iIndiceVoce).ToString
                moForm(miIndiceFormCorrente).SOLVILIN.TGSintesiVocale.Leggi(sMessage, sOutPut, "", 0, 0, True)

                If sPercorsoFile <> "" Then
                    ' The download starts only after the menu has been spoken again, using the
                    ' link scraped above and the path returned by the dialog.
                    oInternet.DownloadFile(sURL, sPercorsoFile, moPictureBoxIngranditore, False, True)
                End If
                mbNoKeyUp = False
            End If
        End If
    End Sub
    ''' <summary>
    ''' Returns False only when no network is available; otherwise it returns True. The first call
    ''' creates the player browser and loads the player page. Later calls reuse that browser and
    ''' restart playback from the first entry.
    ''' </summary>
    Private Function YoutubeLanciaVideo() As Boolean
        YoutubeLanciaVideo = False
        If My.Computer.Network.IsAvailable = False Then
            MessaggeBoxMivaTro("questocomputernonestatoconfiguratoperinternet", False, "", "")
            Exit Function
        End If
        If mbYoutubePlayer = False Then
            moPlayerYoutube = New WebBrowser()
            moPlayerYoutube.Top = 0
            ' Left and Width are both half the form width less four 3D borders. With a form 1000
            ' wide and a border width of 2, both are 492, so the player covers x 492 to 984.
            moPlayerYoutube.Left = Me.Width / 2 - SystemInformation.Border3DSize.Width * 4
            moPlayerYoutube.Width = Me.Width / 2 - SystemInformation.Border3DSize.Width * 4
            moPlayerYoutube.Height = moForm(0).Height + SystemInformation.Border3DSize.Width
            moPlayerYoutube.ScrollBarsEnabled = False
            ' The player is disabled so it takes no keyboard or mouse input (through Control: Mono's
            ' WebBrowser hides Enabled with a setter that throws).
            CType(moPlayerYoutube, Control).Enabled = False
            Me.Controls.Add(moPlayerYoutube)
            AddHandler moPlayerYoutube.GotFocus, AddressOf PlayerYoutubeGotFocus
            ' Called before Navigate so that, for a checked menu, the parameters of the first
            ' selected entry are loaded before the player page is requested.
            GestioneMultiplaYoutube(False)
            ' The player page gets the video id and the player's current size in pixels as query
            ' values. Resizing the browser later does not change the size sent here.
            moPlayerYoutube.Navigate("http://www.player-host.example/TGYoutube.asp?id=" & msIdVideoYoutube & _
                                 "&w=" & moPlayerYoutube.Width & "&h=" & moPlayerYoutube.Height)
            ' The document is captured right after Navigate, without waiting for the load, so
            ' moDocumentoHTML is whatever document the browser holds at that moment.
            moDocumentoHTML = moPlayerYoutube.Document
            mbYoutubePlayer = True
        Else
            ' For an existing player, mbNoAggiornaRecenti is cleared, the selection is rebuilt and
            ' YoutubeStartBrano starts at entry 0.
            mbNoAggiornaRecenti = False
            GestioneMultiplaYoutube(False)
            YoutubeStartBrano(0, False)
        End If
        ' ResizeOggetti runs only when visibility actually changes, so repeated launches do not
        ' relayout the form.
        If mbPlayerVisible = False Then
            mbPlayerVisible = True
            ResizeOggetti()
        End If
        YoutubeLanciaVideo = True
    End Function
    ''' <summary>
    ''' Rebuilds the list of selected entries when the last menu is a checked menu (its type name
    ''' contains "Checked"); for any other menu it does nothing. The first entry's parameters are
    ''' loaded unless pbNoCaricaParametri is True.
    ''' </summary>
    Private Sub GestioneMultiplaYoutube(Optional ByVal pbNoCaricaParametri As Boolean = False)
        Dim iIndice As Integer
        If InStr(moForm(miIndiceFormCorrente).TGMenu(UBound(moForm(miIndiceFormCorrente).TGMenu)).GetType().ToString(), "Checked") Then
            moForm(miIndiceFormCorrente).CaricaMenuChecked(moForm(miIndiceFormCorrente).TGMenu(UBound(moForm(miIndiceFormCorrente).TGMenu)))
            ' The copy in msVociMenuSelezionate is taken before RandomizeArray is applied, so it
            ' keeps the order in which CaricaMenuChecked returned the entries.
            ReDim msVociMenuSelezionate(UBound(moForm(miIndiceFormCorrente).TGVociMenuSelezionate))
            For iIndice = 0 To UBound(msVociMenuSelezionate)
                msVociMenuSelezionate(iIndice) = moForm(miIndiceFormCorrente).TGVociMenuSelezionate(iIndice)
            Next
            If mbCasualitaAttivazioneYoutube Then
                RandomizeArray(moForm(miIndiceFormCorrente).TGVociMenuSelezionate)
            End If
            ' With no entries checked, UBound is -1, so miVociMenuYoutubeSelezionate keeps its
            ' previous value and no parameters are loaded.
            If UBound(moForm(miIndiceFormCorrente).TGVociMenuSelezionate) > -1 Then
                miVociMenuYoutubeSelezionate = 0
                If pbNoCaricaParametri = False Then
                    CaricaParametriVideoYoutube(moForm(miIndiceFormCorrente).TGVociMenuSelezionate(miVociMenuYoutubeSelezionate), False)
                End If
            End If
        End If
    End Sub
    ''' <summary>
    ''' The player is moved off-screen rather than removed or disposed, and mbYoutubePlayer stays
    ''' True. A later YoutubeLanciaVideo therefore reuses the same browser.
    ''' </summary>
    Private Sub YoutubeNascondiPlayer()
        moPlayerYoutube.Left = -9999
        If mbPlayerVisible = True Then
            mbPlayerVisible = False
            ResizeOggetti()
        End If
    End Sub
    ''' <summary>
    ''' Adds the current video to YOUTUBEPREFERITI in the settings database unless its id is already
    ''' there. The same confirmation is spoken either way.
    ''' </summary>
    Private Sub YoutubeAggiungeAiPreferiti()
        Dim sSqlCmd As String
        Dim oDataSet As New DataSet
        Dim sMessage As String
        TGDataBase.ApriConnessione(SOLVILIN.PathPrincipale & "\DataBase\Impostazioni.mdb")
        ' Single quotes are doubled so they stay inside the SQL literal: a title like L'amore
        ' becomes 'L''amore'.
        sSqlCmd = "Select COUNT(*) From YOUTUBEPREFERITI Where IDVIDEO='" & Replace(msIdVideoYoutube, "'", "''") & "'"
        oDataSet = TGDataBase.Query(sSqlCmd, "YoutubePreferiti")
        ' The insert runs only when the count is 0, so calling this twice for one video leaves a
        ' single row.
        If oDataSet.Tables("YoutubePreferiti").Rows(0).Item(0) = 0 Then
            sSqlCmd = "Insert Into YOUTUBEPREFERITI ( IDVIDEO, TITOLO, DURATA) values ('" & Replace(msIdVideoYoutube, "'", "''") & _
                                "','" & Replace(msYoutubeTitle, "'", "''") & "'," & miSecondiVideoYoutube & ")"
            TGDataBase.Command(sSqlCmd)
        End If
        ' The connection is closed before the dialog opens, so it is not held while the user reads
        ' the confirmation.
        TGDataBase.ChiudiConnessione()
        Dim oMessageBox As New SOLVILIN.MessageBox
        sMessage = TGStringhe.Traduzioni("aggiuntoaipreferiti")
        oMessageBox.SOLVILIN.TGSintesiVocale.ing.Dock = SOLVILIN.TGPosizioneIngranditore
        oMessageBox.SOLVILIN.TGSintesiVocale.ing.Visible = Not SOLVILIN.TGIngranditoreDisattivato
        moForm(miIndiceFormCorrente).SOLVILIN.TGSintesiVocale.ing.Visible = False
        oMessageBox.SOLVILIN.TGSintesiVocale.ing.Height = SOLVILIN.TGHeightIngranditore
        oMessageBox.SOLVILIN.TGSintesiVocale.ing.GrandezzaCaratteri(SOLVILIN.TGDimensioneCaratteriIngranditore)
        oMessageBox.SOLVILIN.TGSintesiVocale.ing.ColoreCaratteri(SOLVILIN.ConvertiColore(SOLVILIN.TGColoreDelleLettereIngranditore))
        oMessageBox.SOLVILIN.TGSintesiVocale.ing.ColoreSfondo(SOLVILIN.ConvertiColore(SOLVILIN.TGColoreDelloSfondoIngranditore))
        moPictureBoxIngranditore.Controls.Add(oMessageBox.SOLVILIN.TGSintesiVocale.ing)
        ingranditore = oMessageBox.SOLVILIN.TGSintesiVocale.ing
        oMessageBox.Chiama(sMessage, Global.SOLVILIN.MessageBox.Bottoni.Ok, True, "")
        mbNoKeyUp = True
        AddHandler ingranditore.GotFocus, AddressOf IngranditoreGotFocus
        AddHandler ingranditore.Resize, AddressOf IngranditoreResize
        moPictureBoxIngranditore.Controls.Remove(oMessageBox.SOLVILIN.TGSintesiVocale.ing)

        moForm(miIndiceFormCorrente).SOLVILIN.TGSintesiVocale.ing.Visible = Not SOLVILIN.TGIngranditoreDisattivato
        ' Same restore sequence as in YoutubePrelevaMP3: the menu is reread and the selected item
        ' is spoken again, in its ParoleSpeciali form when the language is Italian.
        moForm(miIndiceFormCorrente).LeggiMenu()
        Do
            Application.DoEvents()
        Loop While moForm(miIndiceFormCorrente).SOLVILIN.TGSintesiVocale.WaitUntilDone(10) = False


        Dim iIndiceVoce As Integer
        iIndiceVoce = moForm(miIndiceFormCorrente).TGMenu(UBound(moForm(miIndiceFormCorrente).TGMenu)).SelectedIndex
        Dim sOutPut As String
        If SOLVILIN.TGLingua = "IT" Then
            sOutPut = TGStringhe.ParoleSpeciali(moForm(miIndiceFormCorrente).TGVociMenuLettura(iIndiceVoce).ToString)
        End If
        sMessage = moForm(miIndiceFormCorrente).TGVociMenuLettura(iIndiceVoce).ToString
        moForm(miIndiceFormCorrente).SOLVILIN.TGSintesiVocale.Leggi(sMessage, sOutPut, "", 0, 0, True)
        mbNoKeyUp = False
    End Sub


End Class
