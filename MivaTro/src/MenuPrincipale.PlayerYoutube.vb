' Drives a YouTube player hosted in a WebBrowser page by writing values into elements of its HTML
' document, clicking its buttons, and polling its hidden fields from a timer. YoutubeStartBrano
' and YoutubeControl write the video id, start second and commands into the page and enable
' tmrYoutubeState. Each tick reads state, title and duration back into the shared fields
' mbtYoutubeState, msYoutubeTitle and miSecondiVideoYoutube, then acts on them. It retitles or
' rebuilds the topmost menu while playing, docks the player, and after enough Stopped ticks moves
' to the next multi-selected video, repeats, or hides the player. The Tag of the topmost menu of
' moForm(miIndiceFormCorrente) chooses these behaviours, and several paths pump messages until
' speech ends before reading the selected item aloud.
Imports SOLVILIN.Dichiarazioni
Imports System.Threading

Partial Public Class MenuPrincipale
    Inherits SOLVILIN.Form

    Private Sub tmrYoutubeState_Tick(sender As Object, e As System.EventArgs) Handles tmrYoutubeState.Tick
        moDocumentoHTML = moPlayerYoutube.Document

        ' Any failure in the tick jumps to Exit_Tick and ends it quietly, so the next tick tries
        ' again. Failures include a missing element, a value CByte or Double.Parse rejects, or an
        ' empty menu array.
        On Error GoTo Exit_Tick

        ' Static locals survive between ticks. siContatore counts Stopped ticks, liContatore
        ' counts Playing ticks toward the recents update, and ssTitoloVideoYoutube holds the last
        ' title seen while a matching menu was on top.
        Static lHtmlElement As HtmlElement
        Dim lsVoceLetta As String
        Static siContatore As Integer
        Static liContatore As Integer
        ' Every state-0 tick clears sbTitoloAggiornato. The next state-1 tick then rewrites the menu title
        ' once, even when the video title is unchanged.
        Static sbTitoloAggiornato As Boolean
        Dim liIndiceVoce As Integer
        Static ssTitoloVideoYoutube As String

        ' An empty or "-1" state means the page has nothing to report yet, so the tick ends before
        ' any shared field is overwritten.
        lHtmlElement = moDocumentoHTML.GetElementById("state")
        If Trim(lHtmlElement.GetAttribute("value")) = "" _
            Or Trim(lHtmlElement.GetAttribute("value")) = "-1" Then
            Exit Sub
        End If
        ' CByte accepts only a whole value from 0 to 255, and anything else goes to the error
        ' handler.
        mbtYoutubeState = CByte(lHtmlElement.GetAttribute("value"))
        lHtmlElement = moDocumentoHTML.GetElementById("titlevideo")
        msYoutubeTitle = lHtmlElement.GetAttribute("value").ToString
        lHtmlElement = moDocumentoHTML.GetElementById("duration")
        ' The page writes a fractional duration with a dot, read as the decimal separator whatever
        ' the culture. CInt then rounds half to even, so 212.5 becomes 212.
        miSecondiVideoYoutube = CInt(Double.Parse(lHtmlElement.GetAttribute("value"), Globalization.CultureInfo.InvariantCulture))

        Select Case mbtYoutubeState
            Case PlayerYoutube.StatoPlayerYoutube.Playing
                ' When the top menu is the listening menu, its caption becomes the translated
                ' "ascoltobrano" text plus the current title. Accents are stripped from the
                ' translation only for Italian.
                If moForm(miIndiceFormCorrente).TGMenu(UBound(moForm(miIndiceFormCorrente).TGMenu)).Tag = "ascoltoyoutube" Then
                    If ssTitoloVideoYoutube <> msYoutubeTitle Then
                        sbTitoloAggiornato = True
                        If Me.SOLVILIN.TGLingua = "IT" Then
                            moForm(miIndiceFormCorrente).TGNomeMenu(UBound(moForm(miIndiceFormCorrente).TGMenu)).Text _
                                = TGStringhe.EliminaAccenti(TGStringhe.Traduzioni("ascoltobrano")) & ": " & msYoutubeTitle
                        Else
                            moForm(miIndiceFormCorrente).TGNomeMenu(UBound(moForm(miIndiceFormCorrente).TGMenu)).Text _
                                = TGStringhe.Traduzioni("ascoltobrano") & ": " & msYoutubeTitle
                        End If
                        ResizeOggetti()
                    End If
                    ssTitoloVideoYoutube = msYoutubeTitle
                End If
                ' Runs after a Stopped tick has cleared the flag, so the caption is rewritten even
                ' when the title matches ssTitoloVideoYoutube.
                If Not sbTitoloAggiornato Then
                    If moForm(miIndiceFormCorrente).TGMenu(UBound(moForm(miIndiceFormCorrente).TGMenu)).Tag = "ascoltoyoutube" Then
                        sbTitoloAggiornato = True
                        If Me.SOLVILIN.TGLingua = "IT" Then
                            moForm(miIndiceFormCorrente).TGNomeMenu(UBound(moForm(miIndiceFormCorrente).TGMenu)).Text _
                                = TGStringhe.EliminaAccenti(TGStringhe.Traduzioni("ascoltobrano")) & ": " & msYoutubeTitle
                        Else
                            moForm(miIndiceFormCorrente).TGNomeMenu(UBound(moForm(miIndiceFormCorrente).TGMenu)).Text _
                                = TGStringhe.Traduzioni("ascoltobrano") & ": " & msYoutubeTitle
                        End If
                        ResizeOggetti()
                    End If
                End If
                ' On the "youtube" menu a new title rebuilds the whole menu through NuovoMenu and
                ' selects item 0, instead of changing a caption.
                If moForm(miIndiceFormCorrente).TGMenu(UBound(moForm(miIndiceFormCorrente).TGMenu)).Tag = "youtube" Then
                    If ssTitoloVideoYoutube <> msYoutubeTitle Then
                        sbTitoloAggiornato = True
                        NuovoMenu("youtube", False, True)
                        moForm(miIndiceFormCorrente).TGMenu(UBound(moForm(miIndiceFormCorrente).TGMenu)).SetSelected(0, True)
                    End If
                    ssTitoloVideoYoutube = msYoutubeTitle
                End If
                If Not sbTitoloAggiornato Then
                    If moForm(miIndiceFormCorrente).TGMenu(UBound(moForm(miIndiceFormCorrente).TGMenu)).Tag = "youtube" Then
                        sbTitoloAggiornato = True
                        NuovoMenu("youtube", False, True)
                        moForm(miIndiceFormCorrente).TGMenu(UBound(moForm(miIndiceFormCorrente).TGMenu)).SetSelected(0, True)
                    End If
                End If
                ' Recents are updated once per loaded video. After ten Playing ticks the flag is
                ' raised, and only CaricaVideoYoutubeMultiSelezione lowers it again. liContatore
                ' is not reset by other states, so a count of 7 before a pause resumes at 7.
                If Not mbNoAggiornaRecenti Then
                    liContatore += 1
                    If liContatore = 10 Then
                        YoutubeRecentiAggiorna()
                        liContatore = 0
                        mbNoAggiornaRecenti = True
                    End If
                End If
                YoutubePosizionaPlayer()
            ' Pausing raises mbNoAggiornaRecenti, so a video paused before its tenth Playing tick
            ' is not added to the recents by this tick.
            Case PlayerYoutube.StatoPlayerYoutube.Paused
                YoutubePosizionaPlayer()
                mbNoAggiornaRecenti = True
            ' Other states never reset siContatore, so the end-of-video handling runs on the tenth
            ' Stopped tick counted since the last reset, not necessarily ten in a row. The timer
            ' is turned off first, so the handling runs once.
            Case PlayerYoutube.StatoPlayerYoutube.Stopped
                sbTitoloAggiornato = False
                siContatore += 1
                If siContatore = 10 Then
                    tmrYoutubeState.Enabled = False
                    siContatore = 0
                    If moForm(miIndiceFormCorrente).TGMenu(UBound(moForm(miIndiceFormCorrente).TGMenu)).Tag = "youtube" Then
                        ' miVociMenuYoutubeSelezionate is the index of the multi-selection entry
                        ' last played. With three entries (UBound 2), indexes -1, 0 and 1 load the
                        ' next one, and at 2 the code falls through to the repeat or stop choice.
                        If UBound(moForm(miIndiceFormCorrente).TGVociMenuSelezionate) > -1 _
                            And UBound(moForm(miIndiceFormCorrente).TGVociMenuSelezionate) <> miVociMenuYoutubeSelezionate Then
                            CaricaVideoYoutubeMultiSelezione()
                        Else
                            If mbRipetizioneAttivazioneYoutube Then
                                If UBound(moForm(miIndiceFormCorrente).TGVociMenuSelezionate) > -1 Then
                                    ' Setting -1 makes the increment in
                                    ' CaricaVideoYoutubeMultiSelezione land on entry 0, which
                                    ' restarts the whole selection.
                                    miVociMenuYoutubeSelezionate = -1
                                    CaricaVideoYoutubeMultiSelezione()
                                Else
                                    YoutubeLanciaVideo()
                                End If
                            Else
                                ' With no repeat, the player is hidden and the menu rebuilt. The
                                ' item before the previous selection is chosen, so SelectedIndex 3
                                ' gives 2, and 0 gives -1, which is clamped to 0.
                                YoutubeNascondiPlayer()
                                MessaggeBoxMivaTro("ascoltoterminato", True, "", "")
                                Dim liIndice As Integer
                                liIndice = moForm(miIndiceFormCorrente).TGMenu(UBound(moForm(miIndiceFormCorrente).TGMenu)).SelectedIndex - 1
                                If liIndice = -1 Then liIndice = 0
                                NuovoMenu("youtube", False, True)
                                ' mbNonLeggere is raised only around SetSelected, then LeggiMenu
                                ' reads the menu explicitly.
                                moForm(miIndiceFormCorrente).mbNonLeggere = True
                                moForm(miIndiceFormCorrente).TGMenu(UBound(moForm(miIndiceFormCorrente).TGMenu)).SetSelected(liIndice, True)
                                moForm(miIndiceFormCorrente).mbNonLeggere = False
                                moForm(miIndiceFormCorrente).LeggiMenu()
                                ' Messages are pumped until the speech engine reports it is done,
                                ' so the selected item below is read only after the menu reading
                                ' ends.
                                Do
                                    Windows.Forms.Application.DoEvents()
                                Loop Until moForm(miIndiceFormCorrente).SOLVILIN.TGSintesiVocale.WaitUntilDone(10)
                                liIndiceVoce = moForm(miIndiceFormCorrente).TGMenu(UBound(moForm(miIndiceFormCorrente).TGMenu)).SelectedIndex
                                ' lsVoceLetta is assigned only for Italian, so other languages
                                ' pass Nothing as the second argument to Leggi.
                                If Me.SOLVILIN.TGLingua = "IT" Then
                                    lsVoceLetta = TGStringhe.ParoleSpeciali(moForm(miIndiceFormCorrente).TGVociMenuLettura(liIndiceVoce).ToString)
                                End If
                                moForm(miIndiceFormCorrente).SOLVILIN.TGSintesiVocale.Leggi(moForm(miIndiceFormCorrente).TGVociMenuLettura(liIndiceVoce).ToString _
                                                                                         , lsVoceLetta, "", 0, 0, True)
                            End If
                        End If
                    Else
                        ' For any other top menu the same next, repeat or stop choice is made, but
                        ' the menu is not rebuilt, and the message box gets False instead of True.
                        If UBound(moForm(miIndiceFormCorrente).TGVociMenuSelezionate) > -1 _
                            And UBound(moForm(miIndiceFormCorrente).TGVociMenuSelezionate) <> miVociMenuYoutubeSelezionate Then
                            CaricaVideoYoutubeMultiSelezione()
                        Else
                            If mbRipetizioneAttivazioneYoutube Then
                                If UBound(moForm(miIndiceFormCorrente).TGVociMenuSelezionate) > -1 Then
                                    miVociMenuYoutubeSelezionate = -1
                                    CaricaVideoYoutubeMultiSelezione()
                                Else
                                    YoutubeLanciaVideo()
                                End If
                            Else
                                YoutubeNascondiPlayer()
                                MessaggeBoxMivaTro("ascoltoterminato", False, "", "")
                            End If
                        End If
                    End If
                End If
            ' For any other state reported by the page, the player keeps its docked position.
            Case Else
                YoutubePosizionaPlayer()
        End Select

Exit_Tick:
    End Sub

    ''' <summary>
    ''' Advances to the next multi-selected entry, loads its parameters and starts it from second 0.
    ''' Callers must keep miVociMenuYoutubeSelezionate below the last index, or set it to -1 first.
    ''' mbNoAggiornaRecenti is lowered so the new video can reach the recents after ten Playing
    ''' ticks.
    ''' </summary>
    Private Sub CaricaVideoYoutubeMultiSelezione()
        miVociMenuYoutubeSelezionate += 1
        CaricaParametriVideoYoutube(moForm(miIndiceFormCorrente).TGVociMenuSelezionate(miVociMenuYoutubeSelezionate), False)
        mbNoAggiornaRecenti = False
        YoutubeStartBrano(0, False)
        ' The view on top is refreshed for the new video. The recents list is reloaded, or the
        ' "youtube" menu is rebuilt while keeping the current SelectedIndex, with mbNonLeggere
        ' raised around SetSelected.
        Select Case moForm(miIndiceFormCorrente).TGMenu(UBound(moForm(miIndiceFormCorrente).TGMenu)).Tag
            Case "videoyoutuberecenti"
                YoutubeRecentiAggiorna()
                YoutubeRecenti(True)
            Case "youtube"
                Dim liIndice As Integer

                liIndice = moForm(miIndiceFormCorrente).TGMenu(UBound(moForm(miIndiceFormCorrente).TGMenu)).SelectedIndex
                NuovoMenu("youtube", False, True)
                moForm(miIndiceFormCorrente).mbNonLeggere = True
                moForm(miIndiceFormCorrente).TGMenu(UBound(moForm(miIndiceFormCorrente).TGMenu)).SetSelected(liIndice, True)
                moForm(miIndiceFormCorrente).mbNonLeggere = False
        End Select
    End Sub

    ''' <summary>
    ''' Docks the player in the right half of the form. With Width 1000 and a border width of 2,
    ''' both Left and Width become 500 - 8 = 492. A fractional result such as 492.5 is rounded half
    ''' to even when stored.
    ''' </summary>
    Private Sub YoutubePosizionaPlayer()
        moPlayerYoutube.Top = 0
        moPlayerYoutube.Left = Me.Width / 2 - SystemInformation.Border3DSize.Width * 4
        moPlayerYoutube.Width = Me.Width / 2 - SystemInformation.Border3DSize.Width * 4
        moPlayerYoutube.Height = moForm(0).Height + SystemInformation.Border3DSize.Width
        ' ResizeOggetti runs only on the first call after mbPlayerVisible was cleared, so repeated
        ' ticks do not redo the layout.
        If Not mbPlayerVisible Then
            mbPlayerVisible = True
            ResizeOggetti()
        End If
    End Sub

    ''' <summary>
    ''' Loads msIdVideoYoutube into the page and starts it. The timer is enabled first so polling
    ''' begins even if no document is present yet.
    ''' </summary>
    Private Sub YoutubeStartBrano(Optional pbtPercentuale As Byte = 0, Optional pbChiudiMenu As Boolean = False)
        Dim lHtmlElement As HtmlElement
        Dim liSecondi As Integer

        tmrYoutubeState.Enabled = True
        moDocumentoHTML = moPlayerYoutube.Document
        ' With no page rendered (a WebBrowser without an engine) there is no player to load.
        If moDocumentoHTML Is Nothing Then Exit Sub
        lHtmlElement = moDocumentoHTML.GetElementById("search")
        lHtmlElement.SetAttribute("value", msIdVideoYoutube)
        lHtmlElement = moDocumentoHTML.GetElementById("seconds")
        ' 100 means ten seconds before the end, clamped at 0, and other values are proportional.
        ' With 300 seconds, 50 gives 150 and 100 gives 290, and a 5-second video at 100 gives 0.
        ' miSecondiVideoYoutube is whatever duration the last tick read.
        If pbtPercentuale = 100 Then
            liSecondi = miSecondiVideoYoutube - 10
            If liSecondi < 0 Then liSecondi = 0
        Else
            liSecondi = miSecondiVideoYoutube * pbtPercentuale / 100
        End If
        lHtmlElement.SetAttribute("value", CStr(liSecondi))
        ' The UI thread sleeps half a second between filling the fields and clicking "Carica",
        ' which reads them in the page.
        System.Threading.Thread.Sleep(500)
        lHtmlElement = moDocumentoHTML.GetElementById("Carica")
        lHtmlElement.InvokeMember("click")
        ' With pbChiudiMenu the current menu is closed and the underlying one is focused and read.
        ' mbNoKeyUp stays raised until the selected item has been passed to speech.
        If pbChiudiMenu Then
            moForm(miIndiceFormCorrente).ChiudiMenu()
            mbNoKeyUp = True
            ResizeOggetti()
            moForm(miIndiceFormCorrente).TGMenu(UBound(moForm(miIndiceFormCorrente).TGMenu)).Focus()
            moForm(miIndiceFormCorrente).TGNomeMenu(UBound(moForm(miIndiceFormCorrente).TGMenu)).Visible = True
            moForm(miIndiceFormCorrente).LeggiMenu()
            ' The timer is stopped while the loop pumps messages, so the tick can't rebuild the menu read
            ' below, and then runs again as it did.
            Dim lbTimer As Boolean = tmrYoutubeState.Enabled
            tmrYoutubeState.Enabled = False
            Do
                Windows.Forms.Application.DoEvents()
            Loop Until moForm(miIndiceFormCorrente).SOLVILIN.TGSintesiVocale.WaitUntilDone(10)
            tmrYoutubeState.Enabled = lbTimer
            Dim liIndice As Integer
            Dim lsVoceLetta As String
            liIndice = moForm(miIndiceFormCorrente).TGMenu(UBound(moForm(miIndiceFormCorrente).TGMenu)).SelectedIndex
            If Me.SOLVILIN.TGLingua = "IT" Then
                lsVoceLetta = TGStringhe.ParoleSpeciali(moForm(miIndiceFormCorrente).TGVociMenuLettura(liIndice).ToString)
            End If
            moForm(miIndiceFormCorrente).SOLVILIN.TGSintesiVocale.Leggi(moForm(miIndiceFormCorrente).TGVociMenuLettura(liIndice).ToString _
                        , lsVoceLetta, "", 0, 0, True)
            mbNoKeyUp = False
        End If
    End Sub

    ''' <summary>
    ''' Clicks the page element whose id equals psOperazione, so the argument must match an element
    ''' id in the page. It then updates the menu or speech for that command.
    ''' </summary>
    Private Sub YoutubeControl(psOperazione As String)
        Dim liIndice As Integer
        Dim lsVoceLetta As String
        Dim lHtmlElement As HtmlElement

        tmrYoutubeState.Enabled = True
        moDocumentoHTML = moPlayerYoutube.Document
        lHtmlElement = moDocumentoHTML.GetElementById(psOperazione)
        lHtmlElement.InvokeMember("Click")
        Select Case psOperazione
            ' Stop turns polling off and sets mbtYoutubeState directly, because no tick will read
            ' the page's new state. With a single menu level the form is disposed, otherwise only
            ' the current menu is closed.
            Case "Stop"
                tmrYoutubeState.Enabled = False
                mbtYoutubeState = PlayerYoutube.StatoPlayerYoutube.Stopped
                YoutubeNascondiPlayer()
                If UBound(moForm(miIndiceFormCorrente).TGMenu) = 0 Then
                    moForm(miIndiceFormCorrente).Dispose()
                Else
                    moForm(miIndiceFormCorrente).ChiudiMenu()
                End If
                NuovoMenu("youtube", False, True)
                mbNoKeyUp = True
                ' mbNoSelectedIndexChanged is raised only around SetSelected(0), then the menu is
                ' read explicitly and the selected item spoken once speech is idle.
                moForm(miIndiceFormCorrente).mbNoSelectedIndexChanged = True
                moForm(miIndiceFormCorrente).TGMenu(UBound(moForm(miIndiceFormCorrente).TGMenu)).SetSelected(0, True)
                moForm(miIndiceFormCorrente).mbNoSelectedIndexChanged = False
                ResizeOggetti()
                moForm(miIndiceFormCorrente).TGMenu(UBound(moForm(miIndiceFormCorrente).TGMenu)).Focus()
                moForm(miIndiceFormCorrente).TGNomeMenu(UBound(moForm(miIndiceFormCorrente).TGMenu)).Visible = True
                moForm(miIndiceFormCorrente).LeggiMenu()
                Do
                    Windows.Forms.Application.DoEvents()
                Loop Until moForm(miIndiceFormCorrente).SOLVILIN.TGSintesiVocale.WaitUntilDone(10)
                liIndice = moForm(miIndiceFormCorrente).TGMenu(UBound(moForm(miIndiceFormCorrente).TGMenu)).SelectedIndex
                If Me.SOLVILIN.TGLingua = "IT" Then
                    lsVoceLetta = TGStringhe.ParoleSpeciali(moForm(miIndiceFormCorrente).TGVociMenuLettura(liIndice).ToString)
                End If
                moForm(miIndiceFormCorrente).SOLVILIN.TGSintesiVocale.Leggi(moForm(miIndiceFormCorrente).TGVociMenuLettura(liIndice).ToString _
                                                                             , lsVoceLetta, "", 0, 0, True)
                mbNoKeyUp = False
            ' The volume is read right after the click. Only the limits 0 and 100 are announced,
            ' and intermediate values stay silent.
            Case "VolumePlus", "VolumeMinus"
                lHtmlElement = moDocumentoHTML.GetElementById("volume")
                If CInt(lHtmlElement.GetAttribute("value")) = 0 Then
                    moForm(miIndiceFormCorrente).SOLVILIN.TGSintesiVocale.Leggi(TGStringhe.Traduzioni("volumeminimo"), "", "", 0, 0, True)
                End If
                If CInt(lHtmlElement.GetAttribute("value")) = 100 Then
                    moForm(miIndiceFormCorrente).SOLVILIN.TGSintesiVocale.Leggi(TGStringhe.Traduzioni("volumemassimo"), "", "", 0, 0, True)
                End If
                Do
                    Windows.Forms.Application.DoEvents()
                Loop Until moForm(miIndiceFormCorrente).SOLVILIN.TGSintesiVocale.WaitUntilDone(10)
            ' Other commands, such as Pause and Play, only relabel the menu item. mbtYoutubeState
            ' still holds the state polled before the click, so a playing video gets the
            ' "continua" label.
            Case Else
                YoutubePausaContinua(True)
        End Select
    End Sub

    ''' <summary>
    ''' Toggles playback based on the last polled state and sets the "pausacontinua" item's label
    ''' and description to the opposite action. YoutubeControl calls back here with pbNoControl
    ''' True, which stops the two from calling each other endlessly. With pbNoControl False the
    ''' label is therefore written twice with the same text, because the state is not re-polled in
    ''' between.
    ''' </summary>
    Private Sub YoutubePausaContinua(Optional pbNoControl As Boolean = False)
        If mbtYoutubeState = PlayerYoutube.StatoPlayerYoutube.Playing Then
            If Not pbNoControl Then YoutubeControl("Pause")
            moForm(miIndiceFormCorrente).ModificaVoceMenu("pausacontinua", TGStringhe.Traduzioni("continua") _
                                                          , TGStringhe.Traduzioni("ripresadellascolto"), False)
        Else
            If Not pbNoControl Then YoutubeControl("Play")
            moForm(miIndiceFormCorrente).ModificaVoceMenu("pausacontinua", TGStringhe.Traduzioni("pausa") _
                                                         , TGStringhe.Traduzioni("sosponsionetemporaneadellascolto"), False)
        End If
    End Sub

End Class
