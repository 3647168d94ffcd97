Imports SOLVILIN
Imports Microsoft.Win32
Partial Public Class MenuPrincipale
    Inherits Global.SOLVILIN.Form

    ''' <summary>
    ''' Handles key release in the menu system of the current form. Enter or Right acts on the code
    ''' of the item selected in the topmost menu: it plays a video, edits saved video lists or opens
    ''' a submenu. Escape or Left steps back a menu, a form or out of the program. Video codes carry
    ''' data after "|#link#|", which CaricaParametriVideoYoutube parses. List actions read and write
    ''' YOUTUBELISTE and YOUTUBELISTEVIDEO in Impostazioni.mdb, keyed by the list name in
    ''' msTitoloExtra. Each dialog's own magnifier is swapped into moPictureBoxIngranditore while it
    ''' runs and swapped out afterwards. mbNoKeyUp is raised during that restore.
    ''' </summary>
    Private Sub MenuKeyUp(sender As Object, e As System.Windows.Forms.KeyEventArgs)
        ' While mbNoKeyUp is True the handler does nothing. The dialog branches below raise it
        ' after a dialog returns and clear it at the end of their work, so a key released while
        ' the screen is being restored does not start a second action.
        If mbNoKeyUp = True Then Exit Sub

        ' stLastMenu is the code of the selected entry in the topmost menu of the current form;
        ' TGVociMenu holds codes, while TGVociMenuLettura at the same index holds the text read
        ' aloud. Every branch below is chosen by this code: by substring match for codes that
        ' carry data after a marker, or by exact match for the plain ones.
        Dim stLastMenu As String = moForm(miIndiceFormCorrente).TGVociMenu(moForm(miIndiceFormCorrente).TGMenu(UBound(moForm(miIndiceFormCorrente).TGMenu)).SelectedIndex).ToString

        ' Only Enter/Right and Escape/Left are handled; for any other key the Select does nothing
        ' and only the magnifier text update at the end of the handler runs.
        Select Case e.KeyCode
            Case Keys.Enter, Keys.Right
                ' Video entries carry the ID and duration after "|#link#|", for example
                ' "videoyoutuberecenti|#link#|abc|#secondi#|90". InStr returns 0 when a marker is
                ' absent, so an entry matching any one of the four prefixes goes to playback.
                If InStr(stLastMenu, "linkvideoyoutube|#link#|") > 0 Or InStr(stLastMenu, "videoyoutubepreferiti|#link#|") > 0 Or InStr(stLastMenu, "videoyoutuberecenti|#link#|") > 0 Or InStr(stLastMenu, "youtubelista|#link#|") > 0 Then
                    ' With False the parsed ID and seconds are stored in msIdVideoYoutube and
                    ' miSecondiVideoYoutube before the video is launched; for the example above
                    ' that is "abc" and 90.
                    CaricaParametriVideoYoutube(stLastMenu, False)
                    GestioneMultiplaYoutube(False)
                    ' The state timer is enabled only when YoutubeLanciaVideo returns True, so a
                    ' failed launch leaves the timer as it was.
                    If YoutubeLanciaVideo() = True Then tmrYoutubeState.Enabled = True
                    ' When the video came from the recent list, that list is updated and rebuilt,
                    ' and then the menu and its selected line are read aloud again.
                    If InStr(stLastMenu, "videoyoutuberecenti|#link#|") > 0 Then
                        YoutubeRecentiAggiorna()
                        YoutubeRecenti(True)

                        ' LeggiMenu starts reading the menu; the loop keeps the message pump
                        ' running with DoEvents until WaitUntilDone(10) reports the speech has
                        ' finished, so the Leggi of the selected line below does not start while
                        ' the menu is still being read.
                        moForm(miIndiceFormCorrente).LeggiMenu()
                        Do
                            ' DoEvents lets queued window messages run while waiting, which keeps
                            ' the interface responsive during speech.
                            Application.DoEvents()
                        Loop Until moForm(miIndiceFormCorrente).SOLVILIN.TGSintesiVocale.WaitUntilDone(10)

                        ' lRiga is the selected row of the topmost menu; its spoken text is taken
                        ' from TGVociMenuLettura at the same index, so the spoken-text array must
                        ' stay aligned with the list items.
                        Dim lRiga As Integer = moForm(miIndiceFormCorrente).TGMenu(UBound(moForm(miIndiceFormCorrente).TGMenu)).SelectedIndex
                        Dim stParola As String
                        ' Only for Italian is ParoleSpeciali applied to the spoken text; its
                        ' result goes to Leggi as the second argument.
                        If Me.SOLVILIN.TGLingua = "IT" Then
                            stParola = TGStringhe.ParoleSpeciali(moForm(miIndiceFormCorrente).TGVociMenuLettura(lRiga).ToString)
                        End If
                        moForm(miIndiceFormCorrente).SOLVILIN.TGSintesiVocale.Leggi(moForm(miIndiceFormCorrente).TGVociMenuLettura(lRiga).ToString, stParola, "", 0, 0, True)
                    End If
                    ' Exit Sub also skips the magnifier text update at the end of the handler.
                    Exit Sub
                ElseIf InStr(stLastMenu, "youtubelistacancellazione|#link#|") > 0 Then
                    Dim lRis As MessageBox.Valori
                    Dim stSql As String
                    Dim listaDataSet As DataSet = New DataSet
                    Dim stVideo As String = CaricaParametriVideoYoutube(stLastMenu, True)
                    GestioneMultiplaYoutube(False)
                    ' TGVociMenuSelezionate holds the marked entries. UBound of an empty array is
                    ' -1, so 0 or more means at least one entry is marked, and then every marked
                    ' entry is deleted together.
                    If UBound(moForm(miIndiceFormCorrente).TGVociMenuSelezionate) >= 0 Then
                        ' lNumero starts as the number of marked entries, used in the confirmation
                        ' text; after the deletion it is reused for the entries left in the menu.
                        Dim i As Integer, lNumero As Integer = UBound(moForm(miIndiceFormCorrente).TGVociMenuSelezionate) + 1

                        ' The question replaces ###NUM### with the translated word for one when a
                        ' single entry is marked, otherwise with the count (3 marked gives "3"),
                        ' and ###NOMELISTA### with the list name in double quotes.
                        Dim MessBox As New MessageBox, stMessaggio As String = Replace(Replace(TGStringhe.Traduzioni("confermicancellarevideodallalista"), "###NUM###", IIf(lNumero = 1, TGStringhe.Traduzioni("un"), lNumero)), "###NOMELISTA###", """" & msTitoloExtra & """")
                        ' gestione ingranditore "separato" del script della messageboxRicerca
                        MessBox.SOLVILIN.TGSintesiVocale.ing.Dock = Me.SOLVILIN.TGPosizioneIngranditore
                        ' The dialog's own magnifier is docked, sized and coloured from the same
                        ' settings as the main one, while the current form's magnifier is hidden,
                        ' so only one magnifier shows while the question is open.
                        MessBox.SOLVILIN.TGSintesiVocale.ing.Visible = Not Me.SOLVILIN.TGIngranditoreDisattivato
                        moForm(miIndiceFormCorrente).SOLVILIN.TGSintesiVocale.ing.Visible = False
                        MessBox.SOLVILIN.TGSintesiVocale.ing.Height = Me.SOLVILIN.TGHeightIngranditore
                        MessBox.SOLVILIN.TGSintesiVocale.ing.GrandezzaCaratteri(Me.SOLVILIN.TGDimensioneCaratteriIngranditore)
                        MessBox.SOLVILIN.TGSintesiVocale.ing.ColoreCaratteri(Me.SOLVILIN.ConvertiColore(Me.SOLVILIN.TGColoreDelleLettereIngranditore))
                        MessBox.SOLVILIN.TGSintesiVocale.ing.ColoreSfondo(Me.SOLVILIN.ConvertiColore(Me.SOLVILIN.TGColoreDelloSfondoIngranditore))
                        ' The dialog's magnifier is placed in the shared picture box and
                        ' ingranditore is pointed at it, so code working through ingranditore acts
                        ' on the dialog's magnifier until the current form's one is restored.
                        moPictureBoxIngranditore.Controls.Add(MessBox.SOLVILIN.TGSintesiVocale.ing)
                        ingranditore = MessBox.SOLVILIN.TGSintesiVocale.ing

                        ' Chiama shows the Yes/No question and returns the chosen value; nothing
                        ' below runs until it returns.
                        lRis = MessBox.Chiama(stMessaggio, MessageBox.Bottoni.YesNo, False, TGStringhe.Traduzioni("domanda"))

                        ' mbNoKeyUp is raised before the screen is restored so key releases
                        ' arriving meanwhile are ignored; it is cleared at the end of this branch.
                        mbNoKeyUp = True
                        AddHandler ingranditore.GotFocus, AddressOf IngranditoreGotFocus ' per non far leggere nuovamente il menu quando l'ingranditore riceve il focus
                        AddHandler ingranditore.Resize, AddressOf IngranditoreResize ' per ridimensionare le altezze dei menu
                        ' gestione ingranditore "separato" del script della messagebox Ricerca
                        moPictureBoxIngranditore.Controls.Remove(MessBox.SOLVILIN.TGSintesiVocale.ing)
                        ' With the dialog's magnifier taken out of the picture box, the current
                        ' form's magnifier is shown again unless the settings disable the
                        ' magnifier.
                        moForm(miIndiceFormCorrente).SOLVILIN.TGSintesiVocale.ing.Visible = Not Me.SOLVILIN.TGIngranditoreDisattivato
                        AddHandler ingranditore.GotFocus, AddressOf IngranditoreGotFocus ' per non far leggere nuovamente il menu quando l'ingranditore riceve il focus
                        AddHandler ingranditore.Resize, AddressOf IngranditoreResize ' per ridimensionare le altezze dei menu
                        ' gestione ingranditore "separato" del script della messagebox Ricerca
                        moPictureBoxIngranditore.Controls.Remove(MessBox.SOLVILIN.TGSintesiVocale.ing)
                        moForm(miIndiceFormCorrente).SOLVILIN.TGSintesiVocale.ing.Visible = Not Me.SOLVILIN.TGIngranditoreDisattivato

                        ' Only Yes deletes; any other answer returns to the list unchanged.
                        If lRis = MessageBox.Valori.Yes Then
                            ' The list's INDICE is looked up by the name in msTitoloExtra, with
                            ' single quotes doubled for the SQL literal, so a name like L'estate
                            ' is written as L''estate.
                            TGDataBase.ApriConnessione(Me.SOLVILIN.PathPrincipale & "\DataBase\Impostazioni.mdb")
                            stSql = "Select INDICE From YOUTUBELISTE Where NOMELISTA='" & Replace(msTitoloExtra, "'", "''") & "'"
                            listaDataSet = TGDataBase.Query(stSql, "YoutubeListe")

                            ' Each marked entry is parsed again with True to get its video ID, and
                            ' one DELETE per entry removes that video from this list; the INDICE
                            ' from the lookup is reused for every row.
                            For i = 0 To UBound(moForm(miIndiceFormCorrente).TGVociMenuSelezionate)
                                stVideo = CaricaParametriVideoYoutube(moForm(miIndiceFormCorrente).TGVociMenuSelezionate(i), True)
                                stSql = "Delete From YOUTUBELISTEVIDEO Where IDLISTA=" & listaDataSet.Tables("YoutubeListe").Rows(0).Item(0) & " and IDVIDEO='" & Replace(stVideo, "'", "''") & "'"
                                TGDataBase.Command(stSql)
                            Next
                            ' The connection is closed before the menus are rebuilt, since the
                            ' menu code below does not use it.
                            TGDataBase.ChiudiConnessione()
                            ' apro l'ultimo menu
                            lNumero = moForm(miIndiceFormCorrente).TGMenu(UBound(moForm(miIndiceFormCorrente).TGMenu)).Items.Count - (UBound(moForm(miIndiceFormCorrente).TGVociMenuSelezionate) + 1)
                            ' lNumero, just computed, is the number of entries left after the
                            ' deletion: with 5 items and 2 marked it is 3. The message key is
                            ' singular when one entry was marked (UBound 0) and plural otherwise.
                            Dim stCancellato As String
                            If UBound(moForm(miIndiceFormCorrente).TGVociMenuSelezionate) = 0 Then
                                stCancellato = "cancellato"
                            Else
                                stCancellato = "cancellati"
                            End If
                            ' When entries remain, the message is spoken before the menu is
                            ' closed; when none remain it is spoken after the menu is closed and
                            ' the screen resized.
                            If lNumero > 0 Then MessaggeBoxMivaTro(stCancellato, True, "", "")
                            moForm(miIndiceFormCorrente).ChiudiMenu()
                            ResizeOggetti()
                            moForm(miIndiceFormCorrente).TGNomeMenu(UBound(moForm(miIndiceFormCorrente).TGMenu)).Visible = True
                            If lNumero = 0 Then MessaggeBoxMivaTro(stCancellato, True, "", "")
                            ' NuovoMenu reopens the deletion menu once the old one has been
                            ' closed.
                            NuovoMenu("cancellazionevideo", False, False)
                        Else
                            ' On No the list stays: focus returns to the topmost menu, its name
                            ' label is shown and ChiamaMenu reloads that menu by its Tag.
                            moForm(miIndiceFormCorrente).TGMenu(UBound(moForm(miIndiceFormCorrente).TGMenu)).Focus()
                            moForm(miIndiceFormCorrente).TGNomeMenu(UBound(moForm(miIndiceFormCorrente).TGMenu)).Visible = True
                            moForm(miIndiceFormCorrente).ChiamaMenu(moForm(miIndiceFormCorrente).TGMenu(UBound(moForm(miIndiceFormCorrente).TGMenu)).Tag, True, 0)
                        End If
                        ResizeOggetti()
                        ' The dialog is over, so key releases are handled again.
                        mbNoKeyUp = False
                    Else
                        ' With no marked entries the question names a single video, and only the
                        ' current entry's ID, already parsed into stVideo, is deleted.
                        Dim MessBox As New MessageBox, stMessaggio As String = Replace(Replace(TGStringhe.Traduzioni("confermicancellarevideodallalista"), "###NUM###", TGStringhe.Traduzioni("un")), "###NOMELISTA###", """" & msTitoloExtra & """")
                        ' gestione ingranditore "separato" del script della messagebox
                        MessBox.SOLVILIN.TGSintesiVocale.ing.Dock = Me.SOLVILIN.TGPosizioneIngranditore
                        ' Same magnifier swap as in the marked-entries branch: the dialog's
                        ' magnifier is shown and the form's one hidden while the question is open.
                        MessBox.SOLVILIN.TGSintesiVocale.ing.Visible = Not Me.SOLVILIN.TGIngranditoreDisattivato
                        moForm(miIndiceFormCorrente).SOLVILIN.TGSintesiVocale.ing.Visible = False
                        MessBox.SOLVILIN.TGSintesiVocale.ing.Height = Me.SOLVILIN.TGHeightIngranditore
                        MessBox.SOLVILIN.TGSintesiVocale.ing.GrandezzaCaratteri(Me.SOLVILIN.TGDimensioneCaratteriIngranditore)
                        MessBox.SOLVILIN.TGSintesiVocale.ing.ColoreCaratteri(Me.SOLVILIN.ConvertiColore(Me.SOLVILIN.TGColoreDelleLettereIngranditore))
                        MessBox.SOLVILIN.TGSintesiVocale.ing.ColoreSfondo(Me.SOLVILIN.ConvertiColore(Me.SOLVILIN.TGColoreDelloSfondoIngranditore))
                        moPictureBoxIngranditore.Controls.Add(MessBox.SOLVILIN.TGSintesiVocale.ing)
                        ingranditore = MessBox.SOLVILIN.TGSintesiVocale.ing
                        ' The answer decides between deleting the single video and returning to
                        ' the list.
                        lRis = MessBox.Chiama(stMessaggio, MessageBox.Bottoni.YesNo, False, TGStringhe.Traduzioni("domanda"))

                        mbNoKeyUp = True
                        AddHandler ingranditore.GotFocus, AddressOf IngranditoreGotFocus ' per non far leggere nuovamente il menu quando l'ingranditore riceve il focus
                        AddHandler ingranditore.Resize, AddressOf IngranditoreResize ' per ridimensionare le altezze dei menu
                        ' gestione ingranditore "separato" del script della messagebox
                        moPictureBoxIngranditore.Controls.Remove(MessBox.SOLVILIN.TGSintesiVocale.ing)
                        ' gestione ingranditore "separato" del script della messagebox
                        moForm(miIndiceFormCorrente).SOLVILIN.TGSintesiVocale.ing.Visible = Not Me.SOLVILIN.TGIngranditoreDisattivato
                        AddHandler ingranditore.GotFocus, AddressOf IngranditoreGotFocus ' per non far leggere nuovamente il menu quando l'ingranditore riceve il focus
                        AddHandler ingranditore.Resize, AddressOf IngranditoreResize ' per ridimensionare le altezze dei menu
                        ' gestione ingranditore "separato" del script della messagebox
                        moPictureBoxIngranditore.Controls.Remove(MessBox.SOLVILIN.TGSintesiVocale.ing)
                        moForm(miIndiceFormCorrente).SOLVILIN.TGSintesiVocale.ing.Visible = Not Me.SOLVILIN.TGIngranditoreDisattivato
                        ' Yes deletes the single video from this list with one DELETE keyed by the
                        ' list INDICE and the quoted video ID.
                        If lRis = MessageBox.Valori.Yes Then
                            TGDataBase.ApriConnessione(Me.SOLVILIN.PathPrincipale & "\DataBase\Impostazioni.mdb")
                            stSql = "Select INDICE From YOUTUBELISTE Where NOMELISTA='" & Replace(msTitoloExtra, "'", "''") & "'"
                            listaDataSet = TGDataBase.Query(stSql, "YoutubeListe")
                            stSql = "Delete From YOUTUBELISTEVIDEO Where IDLISTA=" & listaDataSet.Tables("YoutubeListe").Rows(0).Item(0) & " and IDVIDEO='" & Replace(stVideo, "'", "''") & "'"
                            TGDataBase.Command(stSql)
                            TGDataBase.ChiudiConnessione()
                            ' apro l'ultimo menu
                            Dim lNumero As Integer = moForm(miIndiceFormCorrente).TGMenu(UBound(moForm(miIndiceFormCorrente).TGMenu)).Items.Count - 1
                            ' lNumero, computed just above, is the menu's item count minus the one
                            ' deleted entry; as in the marked-entries branch it decides whether
                            ' the message is spoken before or after the menu is closed.
                            If lNumero > 0 Then MessaggeBoxMivaTro("cancellato", True, "", "")
                            moForm(miIndiceFormCorrente).ChiudiMenu()
                            ResizeOggetti()
                            moForm(miIndiceFormCorrente).TGNomeMenu(UBound(moForm(miIndiceFormCorrente).TGMenu)).Visible = True
                            If lNumero = 0 Then MessaggeBoxMivaTro("cancellato", True, "", "")
                            NuovoMenu("cancellazionevideo", False, False)
                        Else
                            ' On No focus returns to the list, whose name label is shown and which
                            ' ChiamaMenu reloads by its Tag.
                            moForm(miIndiceFormCorrente).TGMenu(UBound(moForm(miIndiceFormCorrente).TGMenu)).Focus()
                            moForm(miIndiceFormCorrente).TGNomeMenu(UBound(moForm(miIndiceFormCorrente).TGMenu)).Visible = True
                            moForm(miIndiceFormCorrente).ChiamaMenu(moForm(miIndiceFormCorrente).TGMenu(UBound(moForm(miIndiceFormCorrente).TGMenu)).Tag, True, 0)
                        End If
                        ResizeOggetti()
                        mbNoKeyUp = False
                    End If
                    Exit Sub
                ElseIf InStr(stLastMenu, "grandezzadellelettereingranditore|") > 0 Or InStr(stLastMenu, "coloredellelettereingranditore|") > 0 Or InStr(stLastMenu, "coloredellosfondoingranditore|") > 0 Or InStr(stLastMenu, "coloredelcursoreingranditore|") > 0 Or InStr(stLastMenu, "grandezzaordinari|") > 0 Or InStr(stLastMenu, "coloredellelettereordinari|") > 0 Or InStr(stLastMenu, "coloredellosfondoordinari|") > 0 Or InStr(stLastMenu, "coloredellosfondo|") > 0 Or InStr(stLastMenu, "ricercheinyoutuberecenti|#chiave#|") > 0 Or InStr(stLastMenu, "youtubeliste|#lista#|") > 0 Then
                    If e.Shift Then CreaForm()
                    NuovoMenu(stLastMenu, False, False)
                    Exit Sub
                End If
                ' Exact codes for navigation, player commands, settings entries, voice names and
                ' the speed and volume steps 1 to 20 are all passed unchanged to NuovoMenu.
                Select Case stLastMenu
                    Case "internet", "youtube", "ascoltoyoutube", "ricominciabrano", "avantinelbrano", "indietronelbrano", "metadelbrano", "percentualedelbrano", "finedelbrano", "pausacontinua", "termineascolto", "aggiungeaipreferiti", "prelevainmp3", _
                                "volumepiualto", "volumepiubasso", "0percento", "10percento", "20percento", "30percento", "40percento", "50percento", "60percento", "70percento", "80percento", _
                                "90percento", "100percento", "ricerca", "scriviindirizzo", "youtubepreferiti", "youtuberecenti", "youtubericercherecenti", "ascoltoascelta", "gestionelista", "cancellazionevideo", "facebook", "configurazione", "sintetizzatoredivoce", "tipo", "velocita", "volume", "schermo", "caratteriingranditi", "disattivati", "attivati", "attivatiatuttoschermo", "dimensioni", "grandezzadellelettereingranditore", "altezzadellabarra", "diminuisci", "aumenta", "unquartodischermo", "metaschermo", "tuttoschermo", "zero", "posizioneingranditore", "basso", "alto", "coloriingranditi", "coloredellelettereingranditore", "coloredellosfondoingranditore", "coloredelcursoreingranditore", "caratteriordinari", "grandezzaordinari", "coloriordinari", "coloredellelettereordinari", "coloredellosfondoordinari", "coloredellosfondo", _
                            "Microsoft Anna", "eSpeak-it+f2", "eSpeak-en", "eSpeak-it", "ScanSoft Silvia_Dri40_16kHz", "Vocalizer Expressive Federica Premium High 22kHz", "Vocalizer Expressive Luca Premium High 22kHz", "ScanSoftSilvia_Dri40_16kHz", "MS-Anna-1033-20-DSK", "eSpeak_1", "eSpeak_2", "eSpeak", "Vocalizer for Automotive Alice-ml Premium 22kHz", _
                            "velocita|1", "velocita|2", "velocita|3", "velocita|4", "velocita|5", "velocita|6", "velocita|7", "velocita|8", "velocita|9", "velocita|10", "velocita|11", "velocita|12", "velocita|13", "velocita|14", "velocita|15", "velocita|16", "velocita|17", "velocita|18", "velocita|19", "velocita|20", "volume|1", "volume|2", "volume|3", "volume|4", "volume|5", "volume|6", "volume|7", "volume|8", "volume|9", "volume|10", "volume|11", "volume|12", "volume|13", "volume|14", "volume|15", "volume|16", "volume|17", "volume|18", "volume|19", "volume|20"
                        ' Shift calls CreaForm first, except for ricerca, the brano and percento
                        ' codes, pausacontinua, termineascolto, the volume up and down codes,
                        ' aggiungeaipreferiti, prelevainmp3 and scriviindirizzo, where Shift has
                        ' no extra effect.
                        If stLastMenu <> "ricerca" And stLastMenu <> "ricominciabrano" And stLastMenu <> "avantinelbrano" And stLastMenu <> "indietronelbrano" And stLastMenu <> "metadelbrano" And stLastMenu <> "0percento" And stLastMenu <> "10percento" And stLastMenu <> "20percento" And stLastMenu <> "30percento" And stLastMenu <> "40percento" And stLastMenu <> "50percento" And stLastMenu <> "60percento" And stLastMenu <> "70percento" And stLastMenu <> "80percento" And stLastMenu <> "90percento" And stLastMenu <> "100percento" And stLastMenu <> "finedelbrano" And stLastMenu <> "pausacontinua" And stLastMenu <> "termineascolto" And stLastMenu <> "volumepiualto" And stLastMenu <> "volumepiubasso" And stLastMenu <> "aggiungeaipreferiti" And stLastMenu <> "prelevainmp3" And stLastMenu <> "scriviindirizzo" Then
                            If e.Shift Then CreaForm()
                        End If
                        NuovoMenu(stLastMenu, False, False)
                    Case "ripetizioneattivazione"
                        ' The repeat flag is toggled; the item's text is switched to the other
                        ' translated label and a message names the new state.
                        mbRipetizioneAttivazioneYoutube = Not mbRipetizioneAttivazioneYoutube
                        If mbRipetizioneAttivazioneYoutube = False Then
                            ' "#NOCHANGE#" is passed as the third argument here and in the other
                            ' label changes below.
                            moForm(miIndiceFormCorrente).ModificaVoceMenu(stLastMenu, TGStringhe.Traduzioni("ripetizioneattivazione"), "#NOCHANGE#", True)
                            MessaggeBoxMivaTro("ripetizionedisattivata", False, "", "")
                        Else
                            moForm(miIndiceFormCorrente).ModificaVoceMenu(stLastMenu, TGStringhe.Traduzioni("ripetizionedisattivazione"), "#NOCHANGE#", True)
                            MessaggeBoxMivaTro("ripetizioneattivata", False, "", "")
                        End If

                    Case "casualitaattivazione"
                        ' The random-order flag is toggled. Turning it off copies the stored
                        ' playback order from msVociMenuSelezionate back into the marked entries,
                        ' index by index. Turning it on shuffles the marked entries through
                        ' RandomizeArray, which replaces the array reference;
                        ' msVociMenuSelezionate keeps the original order, so it can be restored
                        ' later.
                        mbCasualitaAttivazioneYoutube = Not mbCasualitaAttivazioneYoutube
                        If mbCasualitaAttivazioneYoutube = False Then
                            If UBound(moForm(miIndiceFormCorrente).TGVociMenuSelezionate) > -1 Then
                                For i As Integer = 0 To UBound(moForm(miIndiceFormCorrente).TGVociMenuSelezionate)
                                    moForm(miIndiceFormCorrente).TGVociMenuSelezionate(i) = msVociMenuSelezionate(i)
                                Next
                            End If
                            moForm(miIndiceFormCorrente).ModificaVoceMenu(stLastMenu, TGStringhe.Traduzioni("casualitaattivazione"), "#NOCHANGE#", True)
                            MessaggeBoxMivaTro("casualitadisattivata", False, "", "")
                        Else
                            ' The shuffle is skipped when nothing is marked (UBound -1).
                            If UBound(moForm(miIndiceFormCorrente).TGVociMenuSelezionate) > -1 Then RandomizeArray(moForm(miIndiceFormCorrente).TGVociMenuSelezionate)
                            moForm(miIndiceFormCorrente).ModificaVoceMenu(stLastMenu, TGStringhe.Traduzioni("casualitadisattivazione"), "#NOCHANGE#", True)
                            MessaggeBoxMivaTro("casualitaattivata", False, "", "")
                        End If

                    Case "liste"
                        ' The lists menu opens only when ListeYoutubeSalvate counts at least one
                        ' saved list; with none, a message is spoken instead.
                        If ListeYoutubeSalvate() = 0 Then
                            MessaggeBoxMivaTro("nonhaiancorapreparatonessunalistayoutube", False, "", "")
                        Else
                            If e.Shift Then CreaForm()
                            NuovoMenu(stLastMenu, False, False)
                        End If

                    ' Adds the current video to a list. nuovaLista becomes True only when
                    ' "creanuovalista" is picked in the choice menu, which lets a cancelled name
                    ' dialog return to that menu. When lists exist the flow starts at the choice
                    ' menu; with none it goes straight to naming a new list.
                    Case "inserimentoinunalista"
                        ' 11/02/2014 
                        Dim nuovaLista As Boolean
                        If ListeYoutubeSalvate() <> 0 Then GoTo SceltaListaPerVideo
salvaVideoInUnaLista2:
                        ' A Campi dialog with one text field for the list name; Chiama returns the
                        ' entered values, and element 0 is the name.
                        Dim inserimentoInUnaListaWinDialog As New Campi
                        inserimentoInUnaListaWinDialog.Aggiungi(TGStringhe.Traduzioni("nomelista") & ":", Campi.Tipo.Testo, 0, "nomelista", TGStringhe.Traduzioni("nomedituasceltalista"), "", True, Nothing)
                        ' gestione ingranditore "separato" nello script della windialog
                        inserimentoInUnaListaWinDialog.SOLVILIN.TGSintesiVocale.ing.Height = moForm(miIndiceFormCorrente).SOLVILIN.TGSintesiVocale.ing.Height
                        ' The current form's magnifier is removed from the picture box before the
                        ' dialog's one is added, and is put back after the dialog closes.
                        moPictureBoxIngranditore.Controls.Remove(moForm(miIndiceFormCorrente).SOLVILIN.TGSintesiVocale.ing)
                        inserimentoInUnaListaWinDialog.SOLVILIN.TGSintesiVocale.ing.Dock = Me.SOLVILIN.TGPosizioneIngranditore
                        inserimentoInUnaListaWinDialog.SOLVILIN.TGSintesiVocale.ing.Visible = Not Me.SOLVILIN.TGIngranditoreDisattivato
                        moForm(miIndiceFormCorrente).SOLVILIN.TGSintesiVocale.ing.Visible = Not Me.SOLVILIN.TGIngranditoreDisattivato
                        inserimentoInUnaListaWinDialog.SOLVILIN.TGSintesiVocale.ing.Height = Me.SOLVILIN.TGHeightIngranditore
                        inserimentoInUnaListaWinDialog.SOLVILIN.TGSintesiVocale.ing.GrandezzaCaratteri(Me.SOLVILIN.TGDimensioneCaratteriIngranditore)
                        inserimentoInUnaListaWinDialog.SOLVILIN.TGSintesiVocale.ing.ColoreCaratteri(Me.SOLVILIN.ConvertiColore(Me.SOLVILIN.TGColoreDelleLettereIngranditore))
                        inserimentoInUnaListaWinDialog.SOLVILIN.TGSintesiVocale.ing.ColoreSfondo(Me.SOLVILIN.ConvertiColore(Me.SOLVILIN.TGColoreDelloSfondoIngranditore))
                        moPictureBoxIngranditore.Controls.Add(inserimentoInUnaListaWinDialog.SOLVILIN.TGSintesiVocale.ing)
                        ingranditore = inserimentoInUnaListaWinDialog.SOLVILIN.TGSintesiVocale.ing
                        ' Chiama returns only when the dialog closes.
                        Dim stListaOutput() As String = inserimentoInUnaListaWinDialog.Chiama("")

                        mbNoKeyUp = True
                        AddHandler ingranditore.GotFocus, AddressOf IngranditoreGotFocus  ' per non far leggere nuovamente il menu quando l'ingranditore riceve il focus
                        AddHandler ingranditore.Resize, AddressOf IngranditoreResize ' per ridimensionare le altezze dei menu
                        ' gestione ingranditore "separato" nello script della windialog
                        moPictureBoxIngranditore.Controls.Remove(inserimentoInUnaListaWinDialog.SOLVILIN.TGSintesiVocale.ing)
                        ' The current form's magnifier goes back into the picture box it was
                        ' removed from before the dialog opened.
                        moPictureBoxIngranditore.Controls.Add(moForm(miIndiceFormCorrente).SOLVILIN.TGSintesiVocale.ing)
                        moForm(miIndiceFormCorrente).SOLVILIN.TGSintesiVocale.ing.Visible = Not Me.SOLVILIN.TGIngranditoreDisattivato
                        ResizeOggetti()
                        moForm(miIndiceFormCorrente).TGMenu(UBound(moForm(miIndiceFormCorrente).TGMenu)).Focus()
                        moForm(miIndiceFormCorrente).TGNomeMenu(UBound(moForm(miIndiceFormCorrente).TGMenu)).Visible = True
                        ' A non-empty name goes to InserisciVideoInUnaLista, which creates the
                        ' list if the name is new and appends the video; the confirmation is
                        ' spoken only on True, because a duplicate video has already produced its
                        ' own message and returned False.
                        If stListaOutput(0) <> "" Then
                            If InserisciVideoInUnaLista(stListaOutput(0)) = True Then
                                MessaggeBoxMivaTro("aggiuntoallalista", True, "###NOMELISTA###", """" & stListaOutput(0) & """")
                            End If
                        ElseIf IsNothing(stListaOutput(0)) = True And nuovaLista Then
                            ' The flag is cleared so that a later pass starts as a direct entry.
                            nuovaLista = False
                            GoTo SceltaListaPerVideo
                        End If

                        ' Same speech sequence as for recent videos: read the menu, wait until the
                        ' speech ends, then read the selected line.
                        moForm(miIndiceFormCorrente).LeggiMenu()
                        Do
                            Application.DoEvents()
                        Loop Until moForm(miIndiceFormCorrente).SOLVILIN.TGSintesiVocale.WaitUntilDone(10)
                        Dim lRiga As Integer = moForm(miIndiceFormCorrente).TGMenu(UBound(moForm(miIndiceFormCorrente).TGMenu)).SelectedIndex
                        Dim stParola As String
                        If Me.SOLVILIN.TGLingua = "IT" Then
                            stParola = TGStringhe.ParoleSpeciali(moForm(miIndiceFormCorrente).TGVociMenuLettura(lRiga).ToString)
                        End If
                        moForm(miIndiceFormCorrente).SOLVILIN.TGSintesiVocale.Leggi(moForm(miIndiceFormCorrente).TGVociMenuLettura(lRiga).ToString, stParola, "", 0, 0, True)
                        mbNoKeyUp = False
                        ' Exit Select keeps the labelled choice-menu code below from running after
                        ' a direct pass.
                        Exit Select

' Choice between adding to an existing list (result 0) and creating a new one (result 1), with -1
' for escape. Both the name dialog and the list picker jump back here.
SceltaListaPerVideo:
                        Dim obj As MenuDialog
                        obj = New MenuDialog
                        ' gestione ingranditore "separato" nello script della menudialog
                        obj.SOLVILIN.TGSintesiVocale.ing.Height = moForm(miIndiceFormCorrente).SOLVILIN.TGSintesiVocale.ing.Height
                        moPictureBoxIngranditore.Controls.Remove(moForm(miIndiceFormCorrente).SOLVILIN.TGSintesiVocale.ing)
                        obj.SOLVILIN.TGSintesiVocale.ing.Dock = Me.SOLVILIN.TGPosizioneIngranditore
                        obj.SOLVILIN.TGSintesiVocale.ing.Visible = Not Me.SOLVILIN.TGIngranditoreDisattivato
                        moForm(miIndiceFormCorrente).SOLVILIN.TGSintesiVocale.ing.Visible = Not Me.SOLVILIN.TGIngranditoreDisattivato
                        obj.SOLVILIN.TGSintesiVocale.ing.Height = Me.SOLVILIN.TGHeightIngranditore
                        obj.SOLVILIN.TGSintesiVocale.ing.GrandezzaCaratteri(Me.SOLVILIN.TGDimensioneCaratteriIngranditore)
                        obj.SOLVILIN.TGSintesiVocale.ing.ColoreCaratteri(Me.SOLVILIN.ConvertiColore(Me.SOLVILIN.TGColoreDelleLettereIngranditore))
                        obj.SOLVILIN.TGSintesiVocale.ing.ColoreSfondo(Me.SOLVILIN.ConvertiColore(Me.SOLVILIN.TGColoreDelloSfondoIngranditore))
                        moPictureBoxIngranditore.Controls.Add(obj.SOLVILIN.TGSintesiVocale.ing)
                        ingranditore = obj.SOLVILIN.TGSintesiVocale.ing
                        ' lista first holds the two option keys; for result 0 it is reused to hold
                        ' the list names.
                        Dim lista(1) As String
                        lista(0) = "aggiungialistaesistente"
                        lista(1) = "creanuovalista"
                        ' MenuDialog.Chiama returns the index of the chosen option, or -1 on
                        ' escape, as the Select below expects.
                        Dim lRisultato As Integer = obj.Chiama(moPictureBoxIngranditore, "salvataggiovideoyoutubeinlista", lista, Nothing, False, "")
                        mbNoKeyUp = True
                        AddHandler ingranditore.GotFocus, AddressOf IngranditoreGotFocus  ' per non far leggere nuovamente il menu quando l'ingranditore riceve il focus
                        AddHandler ingranditore.Resize, AddressOf IngranditoreResize ' per ridimensionare le altezze dei menu
                        ' gestione ingranditore "separato" nello script della menudialog
                        moPictureBoxIngranditore.Controls.Remove(obj.SOLVILIN.TGSintesiVocale.ing)
                        moPictureBoxIngranditore.Controls.Add(moForm(miIndiceFormCorrente).SOLVILIN.TGSintesiVocale.ing)
                        moForm(miIndiceFormCorrente).SOLVILIN.TGSintesiVocale.ing.Visible = Not Me.SOLVILIN.TGIngranditoreDisattivato
                        ResizeOggetti()
                        moForm(miIndiceFormCorrente).TGMenu(UBound(moForm(miIndiceFormCorrente).TGMenu)).Focus()
                        moForm(miIndiceFormCorrente).TGNomeMenu(UBound(moForm(miIndiceFormCorrente).TGMenu)).Visible = True
                        Select Case lRisultato
                            ' On escape the menu is read aloud again and nothing is saved.
                            Case -1
                                moForm(miIndiceFormCorrente).LeggiMenu()
                                Do
                                    Application.DoEvents()
                                Loop Until moForm(miIndiceFormCorrente).SOLVILIN.TGSintesiVocale.WaitUntilDone(10)
                            Case 0 ' lista esistente
                                obj = New MenuDialog
                                ' gestione ingranditore "separato" nello script della menudialog
                                obj.SOLVILIN.TGSintesiVocale.ing.Height = moForm(miIndiceFormCorrente).SOLVILIN.TGSintesiVocale.ing.Height
                                moPictureBoxIngranditore.Controls.Remove(moForm(miIndiceFormCorrente).SOLVILIN.TGSintesiVocale.ing)
                                obj.SOLVILIN.TGSintesiVocale.ing.Dock = Me.SOLVILIN.TGPosizioneIngranditore
                                obj.SOLVILIN.TGSintesiVocale.ing.Visible = Not Me.SOLVILIN.TGIngranditoreDisattivato
                                moForm(miIndiceFormCorrente).SOLVILIN.TGSintesiVocale.ing.Visible = Not Me.SOLVILIN.TGIngranditoreDisattivato
                                obj.SOLVILIN.TGSintesiVocale.ing.Height = Me.SOLVILIN.TGHeightIngranditore
                                obj.SOLVILIN.TGSintesiVocale.ing.GrandezzaCaratteri(Me.SOLVILIN.TGDimensioneCaratteriIngranditore)
                                obj.SOLVILIN.TGSintesiVocale.ing.ColoreCaratteri(Me.SOLVILIN.ConvertiColore(Me.SOLVILIN.TGColoreDelleLettereIngranditore))
                                obj.SOLVILIN.TGSintesiVocale.ing.ColoreSfondo(Me.SOLVILIN.ConvertiColore(Me.SOLVILIN.TGColoreDelloSfondoIngranditore))
                                moPictureBoxIngranditore.Controls.Add(obj.SOLVILIN.TGSintesiVocale.ing)
                                ingranditore = obj.SOLVILIN.TGSintesiVocale.ing
                                Dim listaDataSet As New DataSet
                                ' All list names are loaded in name order, so the index returned
                                ' by the picker maps directly into lista; lista is resized only
                                ' when rows exist.
                                TGDataBase.ApriConnessione(Me.SOLVILIN.PathPrincipale & "\DataBase\Impostazioni.mdb")
                                Dim stSQL As String = "Select NOMELISTA From YOUTUBELISTE Order By NOMELISTA"
                                listaDataSet = TGDataBase.Query(stSQL, "YoutubeListe")
                                If listaDataSet.Tables("YoutubeListe").Rows.Count > 0 Then
                                    ReDim lista(listaDataSet.Tables("YoutubeListe").Rows.Count - 1)
                                    Dim i As Integer
                                    For i = 0 To listaDataSet.Tables("YoutubeListe").Rows.Count - 1
                                        lista(i) = listaDataSet.Tables("YoutubeListe").Rows(i).Item(0).ToString
                                    Next
                                End If
                                TGDataBase.ChiudiConnessione()
                                ' The picker shows the list names; its result indexes lista, or is
                                ' -1 on escape.
                                lRisultato = obj.Chiama(moPictureBoxIngranditore, "youtubeliste", lista, Nothing, True, "")
                                mbNoKeyUp = True
                                AddHandler ingranditore.GotFocus, AddressOf IngranditoreGotFocus  ' per non far leggere nuovamente il menu quando l'ingranditore riceve il focus
                                AddHandler ingranditore.Resize, AddressOf IngranditoreResize ' per ridimensionare le altezze dei menu
                                ' gestione ingranditore "separato" nello script della menudialog
                                moPictureBoxIngranditore.Controls.Remove(obj.SOLVILIN.TGSintesiVocale.ing)
                                moPictureBoxIngranditore.Controls.Add(moForm(miIndiceFormCorrente).SOLVILIN.TGSintesiVocale.ing)
                                moForm(miIndiceFormCorrente).SOLVILIN.TGSintesiVocale.ing.Visible = Not Me.SOLVILIN.TGIngranditoreDisattivato
                                ResizeOggetti()
                                moForm(miIndiceFormCorrente).TGMenu(UBound(moForm(miIndiceFormCorrente).TGMenu)).Focus()
                                moForm(miIndiceFormCorrente).TGNomeMenu(UBound(moForm(miIndiceFormCorrente).TGMenu)).Visible = True
                                Select Case lRisultato
                                    Case -1
                                        ' come se avessi premuto ESC, di nuovo (inserimento in una lista)
                                        GoTo SceltaListaPerVideo
                                    Case Else
                                        ' The chosen name is an existing list, so
                                        ' InserisciVideoInUnaLista appends the video, or reports a
                                        ' duplicate and returns False.
                                        If InserisciVideoInUnaLista(lista(lRisultato)) = True Then
                                            MessaggeBoxMivaTro("aggiuntoallalista", True, "###NOMELISTA###", """" & lista(lRisultato) & """")
                                        End If
                                End Select
                                mbNoKeyUp = False
                            Case 1
                                ' Creating a new list: the flag is set so that cancelling the name
                                ' dialog comes back to the choice menu.
                                nuovaLista = True
                                GoTo salvaVideoInUnaLista2
                        End Select
                        ' After the choice flow the selected line of the topmost menu is read;
                        ' unlike the other branches, an empty second argument is passed to Leggi.
                        lRiga = moForm(miIndiceFormCorrente).TGMenu(UBound(moForm(miIndiceFormCorrente).TGMenu)).SelectedIndex
                        moForm(miIndiceFormCorrente).SOLVILIN.TGSintesiVocale.Leggi(moForm(miIndiceFormCorrente).TGVociMenuLettura(lRiga).ToString, "", "", 0, 0, True)
                        mbNoKeyUp = False

                    ' Plays a whole saved list. The list INDICE is found by name, then its videos
                    ' are read in NRORDINE order.
                    Case "ascoltointeralista"
                        Dim listeDataSet As New DataSet, lNumeroVideo As Integer, lIdLista As Long
                        Dim stSql As String
                        TGDataBase.ApriConnessione(Me.SOLVILIN.PathPrincipale & "\DataBase\Impostazioni.mdb")
                        stSql = "Select INDICE From YOUTUBELISTE Where NOMELISTA='" & Replace(msTitoloExtra, "'", "''") & "'"
                        listeDataSet = TGDataBase.Query(stSql, "YoutubeListe")
                        lIdLista = listeDataSet.Tables("YoutubeListe").Rows(0).Item(0)
                        ' Videos are read in NRORDINE order, so playback follows the order saved
                        ' by the reordering branch or by appends.
                        stSql = "Select IDVIDEO, DURATA From YOUTUBELISTEVIDEO Where IDLISTA=" & lIdLista & " Order By NRORDINE"
                        listeDataSet = TGDataBase.Query(stSql, "YoutubeListeVideo")
                        If listeDataSet.Tables("YoutubeListeVideo").Rows.Count > 0 Then
                            ReDim msVociMenuSelezionate(listeDataSet.Tables("YoutubeListeVideo").Rows.Count - 1)
                            For lNumeroVideo = 0 To UBound(msVociMenuSelezionate)
                                ' Each row becomes an entry code of the shape
                                ' CaricaParametriVideoYoutube parses: ID abc with DURATA 90 gives
                                ' "videoyoutubelista|#link#|abc|#secondi#|90".
                                msVociMenuSelezionate(lNumeroVideo) = "videoyoutubelista|#link#|" & listeDataSet.Tables("YoutubeListeVideo").Rows(lNumeroVideo).Item(0).ToString & "|#secondi#|" & listeDataSet.Tables("YoutubeListeVideo").Rows(lNumeroVideo).Item(1)
                            Next
                            ' The current form's marked-entries array gets a separate copy of the
                            ' same codes, so shuffling it leaves msVociMenuSelezionate in stored
                            ' order.
                            ReDim moForm(miIndiceFormCorrente).TGVociMenuSelezionate(UBound(msVociMenuSelezionate))
                            For lNumeroVideo = 0 To UBound(msVociMenuSelezionate)
                                moForm(miIndiceFormCorrente).TGVociMenuSelezionate(lNumeroVideo) = msVociMenuSelezionate(lNumeroVideo)
                            Next
                        End If
                        TGDataBase.ChiudiConnessione()
                        ' An empty list leaves both arrays as they were and only announces that
                        ' the list is empty.
                        If listeDataSet.Tables("YoutubeListeVideo").Rows.Count = 0 Then
                            MessaggeBoxMivaTro("lalistaevuota", False, "", "")
                            Exit Select
                        End If

                        ' miVociMenuYoutubeSelezionate is set to 0 because entry 0 is the one
                        ' launched here.
                        miVociMenuYoutubeSelezionate = 0
                        ' faccio partire il video
                        CaricaParametriVideoYoutube(msVociMenuSelezionate(0), False)
                        ' The first video's ID and seconds are stored by the parse with False,
                        ' then it is launched, and the timer starts on success as for single
                        ' videos.
                        If YoutubeLanciaVideo() = True Then tmrYoutubeState.Enabled = True

                    ' Renames the list held in msTitoloExtra. The prompt names the current list in
                    ' double quotes, and the RifaiRinominaLista label lets a rejected name open
                    ' the dialog again.
                    Case "rinominarelista"
                        Dim obj As Campi
RifaiRinominaLista:
                        obj = New Campi
                        obj.Aggiungi(TGStringhe.Traduzioni("nuovonomedellalista") & ":", Campi.Tipo.Testo, 0, "nuovonomedellalista", Replace(TGStringhe.Traduzioni("nomedaassegnareallalista"), "###NOMELISTA###", """" & msTitoloExtra & """"), "", True, Nothing)
                        ' gestione ingranditore "separato" nello script della windialog
                        obj.SOLVILIN.TGSintesiVocale.ing.Height = moForm(miIndiceFormCorrente).SOLVILIN.TGSintesiVocale.ing.Height
                        moPictureBoxIngranditore.Controls.Remove(moForm(miIndiceFormCorrente).SOLVILIN.TGSintesiVocale.ing)
                        obj.SOLVILIN.TGSintesiVocale.ing.Dock = Me.SOLVILIN.TGPosizioneIngranditore
                        obj.SOLVILIN.TGSintesiVocale.ing.Visible = Not Me.SOLVILIN.TGIngranditoreDisattivato
                        moForm(miIndiceFormCorrente).SOLVILIN.TGSintesiVocale.ing.Visible = Not Me.SOLVILIN.TGIngranditoreDisattivato
                        obj.SOLVILIN.TGSintesiVocale.ing.Height = Me.SOLVILIN.TGHeightIngranditore
                        obj.SOLVILIN.TGSintesiVocale.ing.GrandezzaCaratteri(Me.SOLVILIN.TGDimensioneCaratteriIngranditore)
                        obj.SOLVILIN.TGSintesiVocale.ing.ColoreCaratteri(Me.SOLVILIN.ConvertiColore(Me.SOLVILIN.TGColoreDelleLettereIngranditore))
                        obj.SOLVILIN.TGSintesiVocale.ing.ColoreSfondo(Me.SOLVILIN.ConvertiColore(Me.SOLVILIN.TGColoreDelloSfondoIngranditore))
                        moPictureBoxIngranditore.Controls.Add(obj.SOLVILIN.TGSintesiVocale.ing)
                        ingranditore = obj.SOLVILIN.TGSintesiVocale.ing
                        ' Chiama returns the entered values; element 0 is the new name.
                        Dim stRinomina() As String = obj.Chiama("")
                        mbNoKeyUp = True
                        AddHandler ingranditore.GotFocus, AddressOf IngranditoreGotFocus  ' per non far leggere nuovamente il menu quando l'ingranditore riceve il focus
                        AddHandler ingranditore.Resize, AddressOf IngranditoreResize ' per ridimensionare le altezze dei menu
                        ' gestione ingranditore "separato" nello script della windialog
                        moPictureBoxIngranditore.Controls.Remove(obj.SOLVILIN.TGSintesiVocale.ing)
                        moPictureBoxIngranditore.Controls.Add(moForm(miIndiceFormCorrente).SOLVILIN.TGSintesiVocale.ing)
                        moForm(miIndiceFormCorrente).SOLVILIN.TGSintesiVocale.ing.Visible = Not Me.SOLVILIN.TGIngranditoreDisattivato
                        ResizeOggetti()
                        moForm(miIndiceFormCorrente).TGMenu(UBound(moForm(miIndiceFormCorrente).TGMenu)).Focus()
                        moForm(miIndiceFormCorrente).TGNomeMenu(UBound(moForm(miIndiceFormCorrente).TGMenu)).Visible = True

                        ' An empty answer renames nothing. YoutubeRinominaLista speaks a message
                        ' and returns False when the new name already exists, and in that case the
                        ' dialog is shown again.
                        If stRinomina(0) <> "" Then
                            If YoutubeRinominaLista(stRinomina(0)) = True Then
                                ' Every menu level of every open form is updated. In name labels
                                ' and their Tags the old name in double quotes is replaced by the
                                ' new one, so titles that quote the list follow the rename.
                                Dim i, ii As Integer

                                ' 13/04/2014
                                For i = 0 To UBound(moForm)
                                    ' ii runs from 0 to UBound, so UBound - ii visits the menus
                                    ' from the topmost down to index 0.
                                    For ii = 0 To UBound(moForm(i).TGMenu)
                                        moForm(i).TGNomeMenu(UBound(moForm(i).TGMenu) - ii).Text = Replace(moForm(i).TGNomeMenu(UBound(moForm(i).TGMenu) - ii).Text, """" & msTitoloExtra & """", """" & stRinomina(0) & """")
                                        moForm(i).TGNomeMenu(UBound(moForm(i).TGMenu) - ii).Tag = Replace(moForm(i).TGNomeMenu(UBound(moForm(i).TGMenu) - ii).Tag, """" & msTitoloExtra & """", """" & stRinomina(0) & """")
                                        ' ReplaceDettaglioExtra receives the new quoted name once
                                        ' for each menu level visited.
                                        moForm(i).ReplaceDettaglioExtra("""" & stRinomina(0) & """")
                                        ' In a menu of lists the selected item is the renamed
                                        ' list, so its text is replaced; for Italian the name
                                        ' first goes through EliminaAccenti.
                                        If moForm(i).TGMenu(UBound(moForm(i).TGMenu) - ii).Tag = "youtubeliste" Then
                                            If Me.SOLVILIN.TGLingua = "IT" Then
                                                moForm(i).TGMenu(UBound(moForm(i).TGMenu) - ii).Items.Item(moForm(i).TGMenu(UBound(moForm(i).TGMenu) - ii).SelectedIndex) = TGStringhe.EliminaAccenti(stRinomina(0))
                                            Else
                                                moForm(i).TGMenu(UBound(moForm(i).TGMenu) - ii).Items.Item(moForm(i).TGMenu(UBound(moForm(i).TGMenu) - ii).SelectedIndex) = stRinomina(0)
                                            End If
                                            ' Setting Sorted to True makes the ListBox sort its
                                            ' items once, which puts the renamed entry in name
                                            ' order; setting it back to False stops later item
                                            ' changes from being sorted.
                                            moForm(i).TGMenu(UBound(moForm(i).TGMenu) - ii).Sorted = True
                                            moForm(i).TGMenu(UBound(moForm(i).TGMenu) - ii).Sorted = False
                                        End If
                                    Next ii
                                    ' FINE 13/04/2014
                                Next i

                                ' msTitoloExtra is updated only after the menus, because the
                                ' replacements above search for the old name held in it.
                                msTitoloExtra = stRinomina(0)
                                ResizeOggetti()
                            Else
                                GoTo RifaiRinominaLista
                            End If
                        End If
                        ' Whether or not a rename happened, the menu and its selected line are
                        ' read aloud again.
                        moForm(miIndiceFormCorrente).LeggiMenu()
                        Do
                            Application.DoEvents()
                        Loop Until moForm(miIndiceFormCorrente).SOLVILIN.TGSintesiVocale.WaitUntilDone(10)
                        Dim lRiga As Integer = moForm(miIndiceFormCorrente).TGMenu(UBound(moForm(miIndiceFormCorrente).TGMenu)).SelectedIndex
                        Dim stParola As String
                        If Me.SOLVILIN.TGLingua = "IT" Then
                            stParola = TGStringhe.ParoleSpeciali(moForm(miIndiceFormCorrente).TGVociMenuLettura(lRiga).ToString)
                        End If
                        moForm(miIndiceFormCorrente).SOLVILIN.TGSintesiVocale.Leggi(moForm(miIndiceFormCorrente).TGVociMenuLettura(lRiga).ToString, stParola, "", 0, 0, True)
                        mbNoKeyUp = False

                    ' Deletes the list named in msTitoloExtra after a Yes/No confirmation whose
                    ' text quotes that name.
                    Case "eliminazionelista"
                        Dim stSql As String
                        Dim MessBox As New MessageBox, lRis As Integer, stMessaggio As String = Replace(Replace(TGStringhe.Traduzioni("confermieliminarelalista"), "###NUM###", TGStringhe.Traduzioni("un")), "###NOMELISTA###", """" & msTitoloExtra & """")
                        ' gestione ingranditore "separato" nello script della messagebox
                        MessBox.SOLVILIN.TGSintesiVocale.ing.Dock = Me.SOLVILIN.TGPosizioneIngranditore
                        MessBox.SOLVILIN.TGSintesiVocale.ing.Visible = Not Me.SOLVILIN.TGIngranditoreDisattivato
                        moForm(miIndiceFormCorrente).SOLVILIN.TGSintesiVocale.ing.Visible = False
                        MessBox.SOLVILIN.TGSintesiVocale.ing.Height = Me.SOLVILIN.TGHeightIngranditore
                        MessBox.SOLVILIN.TGSintesiVocale.ing.GrandezzaCaratteri(Me.SOLVILIN.TGDimensioneCaratteriIngranditore)
                        MessBox.SOLVILIN.TGSintesiVocale.ing.ColoreCaratteri(Me.SOLVILIN.ConvertiColore(Me.SOLVILIN.TGColoreDelleLettereIngranditore))
                        MessBox.SOLVILIN.TGSintesiVocale.ing.ColoreSfondo(Me.SOLVILIN.ConvertiColore(Me.SOLVILIN.TGColoreDelloSfondoIngranditore))
                        moPictureBoxIngranditore.Controls.Add(MessBox.SOLVILIN.TGSintesiVocale.ing)
                        ingranditore = MessBox.SOLVILIN.TGSintesiVocale.ing
                        lRis = MessBox.Chiama(stMessaggio, MessageBox.Bottoni.YesNo, False, TGStringhe.Traduzioni("domanda"))

                        mbNoKeyUp = True
                        AddHandler ingranditore.GotFocus, AddressOf IngranditoreGotFocus ' per non far leggere nuovamente il menu quando l'ingranditore riceve il focus
                        AddHandler ingranditore.Resize, AddressOf IngranditoreResize ' per ridimensionare le altezze dei menu
                        ' gestione ingranditore "separato" nello script della messagebox
                        moPictureBoxIngranditore.Controls.Remove(MessBox.SOLVILIN.TGSintesiVocale.ing)
                        ' gestione ingranditore "separato" nello script della messagebox
                        moForm(miIndiceFormCorrente).SOLVILIN.TGSintesiVocale.ing.Visible = Not Me.SOLVILIN.TGIngranditoreDisattivato
                        AddHandler ingranditore.GotFocus, AddressOf IngranditoreGotFocus ' per non far leggere nuovamente il menu quando l'ingranditore riceve il focus
                        AddHandler ingranditore.Resize, AddressOf IngranditoreResize ' per ridimensionare le altezze dei menu
                        ' gestione ingranditore "separato" nello script della messagebox
                        moPictureBoxIngranditore.Controls.Remove(MessBox.SOLVILIN.TGSintesiVocale.ing)
                        moForm(miIndiceFormCorrente).SOLVILIN.TGSintesiVocale.ing.Visible = Not Me.SOLVILIN.TGIngranditoreDisattivato


                        If lRis = MessageBox.Valori.Yes Then
                            TGDataBase.ApriConnessione(Me.SOLVILIN.PathPrincipale & "\DataBase\Impostazioni.mdb")
                            ' The list row is deleted by its name.
                            stSql = "Delete From YOUTUBELISTE Where NOMELISTA='" & Replace(msTitoloExtra, "'", "''") & "'"
                            TGDataBase.Command(stSql)
                            TGDataBase.ChiudiConnessione()
                            ' apro l'ultimo menu
                            For lRis = 0 To 2
                                ' Three levels are stepped back, with lRis reused as the counter:
                                ' at each step a form holding a single menu is disposed, otherwise
                                ' its topmost menu is closed.
                                If UBound(moForm(miIndiceFormCorrente).TGMenu) = 0 Then
                                    moForm(miIndiceFormCorrente).Dispose()
                                Else
                                    moForm(miIndiceFormCorrente).ChiudiMenu()
                                End If
                            Next
                            ' After the deletion the lists menu is reopened only if a list
                            ' remains; with none left the no-lists message is spoken.
                            If ListeYoutubeSalvate() = 0 Then
                                MessaggeBoxMivaTro("nonhaiancorapreparatonessunalistayoutube", False, "", "")
                            Else
                                NuovoMenu("liste", False, False)
                            End If
                            ResizeOggetti()
                            moForm(miIndiceFormCorrente).TGMenu(UBound(moForm(miIndiceFormCorrente).TGMenu)).Focus()
                            moForm(miIndiceFormCorrente).TGNomeMenu(UBound(moForm(miIndiceFormCorrente).TGMenu)).Visible = True
                        Else
                            ' On No focus returns to the menu, which ChiamaMenu reloads by its
                            ' Tag.
                            moForm(miIndiceFormCorrente).TGMenu(UBound(moForm(miIndiceFormCorrente).TGMenu)).Focus()
                            moForm(miIndiceFormCorrente).TGNomeMenu(UBound(moForm(miIndiceFormCorrente).TGMenu)).Visible = True
                            moForm(miIndiceFormCorrente).ChiamaMenu(moForm(miIndiceFormCorrente).TGMenu(UBound(moForm(miIndiceFormCorrente).TGMenu)).Tag, True, 0)
                        End If
                        ResizeOggetti()
                        mbNoKeyUp = False

                    ' Reorders the videos of the current list in memory and asks about saving on
                    ' exit. stListeOrdiname holds the titles shown in the picker. stListe holds
                    ' the full rows as "ID|#|title|#|duration|#|order", at the same indexes, so
                    ' each move is applied to both. lbRiordinaListe True shows the in-memory order
                    ' instead of rereading the table, and lbSalvaModifiche records that a move was
                    ' made.
                    Case "ordinamentolista"
                        Dim obj As MenuDialog
                        Dim listeDataSet As New DataSet, lNumeroVideo As Integer
                        Dim stListeOrdiname() As String
                        Dim stListe() As String
                        Dim stSql As String, stSplitScambio As String
                        Dim lbRiordinaListe As Boolean, lbSalvaModifiche As Boolean
RifaiOrdinamento:
                        obj = New MenuDialog
                        ' gestione ingranditore "separato" nello script della menudialog
                        obj.SOLVILIN.TGSintesiVocale.ing.Height = moForm(miIndiceFormCorrente).SOLVILIN.TGSintesiVocale.ing.Height
                        moPictureBoxIngranditore.Controls.Remove(moForm(miIndiceFormCorrente).SOLVILIN.TGSintesiVocale.ing)
                        obj.SOLVILIN.TGSintesiVocale.ing.Dock = Me.SOLVILIN.TGPosizioneIngranditore
                        obj.SOLVILIN.TGSintesiVocale.ing.Visible = Not Me.SOLVILIN.TGIngranditoreDisattivato
                        moForm(miIndiceFormCorrente).SOLVILIN.TGSintesiVocale.ing.Visible = Not Me.SOLVILIN.TGIngranditoreDisattivato
                        obj.SOLVILIN.TGSintesiVocale.ing.Height = Me.SOLVILIN.TGHeightIngranditore
                        obj.SOLVILIN.TGSintesiVocale.ing.GrandezzaCaratteri(Me.SOLVILIN.TGDimensioneCaratteriIngranditore)
                        obj.SOLVILIN.TGSintesiVocale.ing.ColoreCaratteri(Me.SOLVILIN.ConvertiColore(Me.SOLVILIN.TGColoreDelleLettereIngranditore))
                        obj.SOLVILIN.TGSintesiVocale.ing.ColoreSfondo(Me.SOLVILIN.ConvertiColore(Me.SOLVILIN.TGColoreDelloSfondoIngranditore))
                        moPictureBoxIngranditore.Controls.Add(obj.SOLVILIN.TGSintesiVocale.ing)
                        ingranditore = obj.SOLVILIN.TGSintesiVocale.ing
                        ' 20/04/2014
                        If lbRiordinaListe = False Then
                            TGDataBase.ApriConnessione(Me.SOLVILIN.PathPrincipale & "\DataBase\Impostazioni.mdb")
                            stSql = "Select INDICE From YOUTUBELISTE Where NOMELISTA='" & Replace(msTitoloExtra, "'", "''") & "'"
                            listeDataSet = TGDataBase.Query(stSql, "YoutubeListe")

                            stSql = "Select IDVIDEO, TITOLO, DURATA, NRORDINE From YOUTUBELISTEVIDEO Where IDLISTA=" & listeDataSet.Tables("YoutubeListe").Rows(0).Item(0) & " Order By NRORDINE"
                            listeDataSet = TGDataBase.Query(stSql, "YoutubeListeVideo")
                            ' Both arrays are sized to the row count; an empty list gives UBound
                            ' -1.
                            ReDim stListeOrdiname(listeDataSet.Tables("YoutubeListeVideo").Rows.Count - 1)
                            ReDim stListe(listeDataSet.Tables("YoutubeListeVideo").Rows.Count - 1)
                            For lNumeroVideo = 0 To listeDataSet.Tables("YoutubeListeVideo").Rows.Count - 1
                                stListeOrdiname(lNumeroVideo) = listeDataSet.Tables("YoutubeListeVideo").Rows(lNumeroVideo).Item(1)
                                ' A row with ID abc, title Song, duration 90 and order 2 becomes
                                ' "abc|#|Song|#|90|#|2"; the fields are split back out on "|#|"
                                ' when saving.
                                stListe(lNumeroVideo) = listeDataSet.Tables("YoutubeListeVideo").Rows(lNumeroVideo).Item(0) & "|#|" & listeDataSet.Tables("YoutubeListeVideo").Rows(lNumeroVideo).Item(1) & "|#|" & listeDataSet.Tables("YoutubeListeVideo").Rows(lNumeroVideo).Item(2) & "|#|" & listeDataSet.Tables("YoutubeListeVideo").Rows(lNumeroVideo).Item(3)
                            Next
                            TGDataBase.ChiudiConnessione()
                        End If
                        ' The picker lists the titles; its result is the index of the video to
                        ' move, or -1 on escape.
                        Dim lVideo As Integer = obj.Chiama(moPictureBoxIngranditore, "ordinediascolto", stListeOrdiname, Nothing, True, "scegliunvideodaspostare")
                        ' FINE 20/04/2014
                        mbNoKeyUp = True
                        AddHandler ingranditore.GotFocus, AddressOf IngranditoreGotFocus  ' per non far leggere nuovamente il menu quando l'ingranditore riceve il focus
                        AddHandler ingranditore.Resize, AddressOf IngranditoreResize ' per ridimensionare le altezze dei menu
                        ' gestione ingranditore "separato" nello script della menudialog
                        moPictureBoxIngranditore.Controls.Remove(obj.SOLVILIN.TGSintesiVocale.ing)
                        moPictureBoxIngranditore.Controls.Add(moForm(miIndiceFormCorrente).SOLVILIN.TGSintesiVocale.ing)
                        moForm(miIndiceFormCorrente).SOLVILIN.TGSintesiVocale.ing.Visible = Not Me.SOLVILIN.TGIngranditoreDisattivato
                        ResizeOggetti()
                        moForm(miIndiceFormCorrente).TGMenu(UBound(moForm(miIndiceFormCorrente).TGMenu)).Focus()
                        moForm(miIndiceFormCorrente).TGNomeMenu(UBound(moForm(miIndiceFormCorrente).TGMenu)).Visible = True
                        Select Case lVideo
                            Case -1
                                ' On escape the save question is asked only when something was
                                ' moved; only Yes rewrites the table, and No or Cancel leave it as
                                ' it was.
                                If lbSalvaModifiche = True Then
                                    Dim MessBox As New MessageBox, stMessaggio = TGStringhe.Traduzioni("vuoisalvarequestoordinamento")
                                    ' gestione ingranditore "separato" nello script della messagebox salvaordinamentoplaylist
                                    MessBox.SOLVILIN.TGSintesiVocale.ing.Dock = Me.SOLVILIN.TGPosizioneIngranditore
                                    MessBox.SOLVILIN.TGSintesiVocale.ing.Visible = Not Me.SOLVILIN.TGIngranditoreDisattivato
                                    moForm(miIndiceFormCorrente).SOLVILIN.TGSintesiVocale.ing.Visible = False
                                    MessBox.SOLVILIN.TGSintesiVocale.ing.Height = Me.SOLVILIN.TGHeightIngranditore
                                    MessBox.SOLVILIN.TGSintesiVocale.ing.GrandezzaCaratteri(Me.SOLVILIN.TGDimensioneCaratteriIngranditore)
                                    MessBox.SOLVILIN.TGSintesiVocale.ing.ColoreCaratteri(Me.SOLVILIN.ConvertiColore(Me.SOLVILIN.TGColoreDelleLettereIngranditore))
                                    MessBox.SOLVILIN.TGSintesiVocale.ing.ColoreSfondo(Me.SOLVILIN.ConvertiColore(Me.SOLVILIN.TGColoreDelloSfondoIngranditore))
                                    moPictureBoxIngranditore.Controls.Add(MessBox.SOLVILIN.TGSintesiVocale.ing)
                                    ingranditore = MessBox.SOLVILIN.TGSintesiVocale.ing
                                    Dim lRisposta As MessageBox.Valori = MessBox.Chiama(stMessaggio, MessageBox.Bottoni.YesNoCancel, False, TGStringhe.Traduzioni("domanda"))

                                    If lRisposta = MessageBox.Valori.Yes Then
                                        ' salvo l'ordinamento
                                        Dim listaDataSet As New DataSet

                                        ' Saving deletes every row of the list and inserts the
                                        ' rows again in array order, with NRORDINE running from 0.
                                        ' A later append by InserisciVideoInUnaLista uses the row
                                        ' count plus 1, which is above every saved number, so new
                                        ' videos still go last.
                                        TGDataBase.ApriConnessione(Me.SOLVILIN.PathPrincipale & "\DataBase\Impostazioni.mdb")
                                        stSql = "Select INDICE From YOUTUBELISTE Where NOMELISTA='" & Replace(msTitoloExtra, "'", "''") & "'"
                                        listaDataSet = TGDataBase.Query(stSql, "YoutubeListe")

                                        stSql = "Delete From YOUTUBELISTEVIDEO Where IDLISTA=" & listaDataSet.Tables("YoutubeListe").Rows(0).Item(0)
                                        TGDataBase.Command(stSql)

                                        For lNumeroVideo = 0 To UBound(stListe)
                                            Dim stSplit() As String = Split(stListe(lNumeroVideo), "|#|")
                                            ' Each row is split on "|#|". ID and title are quoted
                                            ' with doubled single quotes and the duration is
                                            ' written unquoted; the old order at index 3 is
                                            ' replaced by the array position.
                                            stSql = "Insert Into YOUTUBELISTEVIDEO ( IDLISTA, IDVIDEO, TITOLO, DURATA, NRORDINE) values (" & listaDataSet.Tables("YoutubeListe").Rows(0).Item(0) & "," & "'" & Replace(stSplit(0), "'", "''") & "'," & "'" & Replace(stSplit(1), "'", "''") & "'," & stSplit(2) & "," & lNumeroVideo & ")"
                                            TGDataBase.Command(stSql)
                                        Next lNumeroVideo
                                        TGDataBase.ChiudiConnessione()
                                        MessaggeBoxMivaTro("lordinamentoestatosalvato", True, "", "")
                                    End If
                                    ' mbNoKeyUp is raised while the save dialog's magnifier is
                                    ' swapped out and the form's one shown again.
                                    mbNoKeyUp = True
                                    ' gestione ingranditore "separato" nello script della messagebox salvaordinamentoplaylist
                                    AddHandler ingranditore.GotFocus, AddressOf IngranditoreGotFocus ' per non far leggere nuovamente il menu quando l'ingranditore riceve il focus
                                    AddHandler ingranditore.Resize, AddressOf IngranditoreResize ' per ridimensionare le altezze dei menu
                                    moPictureBoxIngranditore.Controls.Remove(MessBox.SOLVILIN.TGSintesiVocale.ing)
                                    moForm(miIndiceFormCorrente).SOLVILIN.TGSintesiVocale.ing.Visible = Not Me.SOLVILIN.TGIngranditoreDisattivato
                                End If
                                ' After escape the menu is read aloud again.
                                moForm(miIndiceFormCorrente).LeggiMenu()
                                Do
                                    Application.DoEvents()
                                Loop Until moForm(miIndiceFormCorrente).SOLVILIN.TGSintesiVocale.WaitUntilDone(10)
                            Case Else
                                ' A chosen video goes to the move menu when the list has at least
                                ' two entries; with one entry the picker is shown again.
                                If UBound(stListe) > 0 Then
                                    GoTo SceltaOrdinamentoLista
                                Else
                                    ' non c'è nulla da ordinare
                                    GoTo RifaiOrdinamento
                                End If
                        End Select
                        Dim lRiga As Integer = moForm(miIndiceFormCorrente).TGMenu(UBound(moForm(miIndiceFormCorrente).TGMenu)).SelectedIndex
                        ' The selected line is read once the reordering ends.
                        moForm(miIndiceFormCorrente).SOLVILIN.TGSintesiVocale.Leggi(moForm(miIndiceFormCorrente).TGVociMenuLettura(lRiga).ToString, "", "", 0, 0, True)
                        mbNoKeyUp = False

                        ' Exit Select keeps the move-menu code below from running after escape.
                        Exit Select
' Move menu for the chosen video. The options depend on its position: the first video can go after
' the next one or to the end, the last before the previous one or to the start, and any other has
' all four options.
SceltaOrdinamentoLista:
                        Dim obj2 As New MenuDialog
                        ' gestione ingranditore "separato" nello script della menudialog
                        obj2.SOLVILIN.TGSintesiVocale.ing.Height = moForm(miIndiceFormCorrente).SOLVILIN.TGSintesiVocale.ing.Height
                        moPictureBoxIngranditore.Controls.Remove(moForm(miIndiceFormCorrente).SOLVILIN.TGSintesiVocale.ing)
                        obj2.SOLVILIN.TGSintesiVocale.ing.Dock = Me.SOLVILIN.TGPosizioneIngranditore
                        obj2.SOLVILIN.TGSintesiVocale.ing.Visible = Not Me.SOLVILIN.TGIngranditoreDisattivato
                        moForm(miIndiceFormCorrente).SOLVILIN.TGSintesiVocale.ing.Visible = Not Me.SOLVILIN.TGIngranditoreDisattivato
                        obj2.SOLVILIN.TGSintesiVocale.ing.Height = Me.SOLVILIN.TGHeightIngranditore
                        obj2.SOLVILIN.TGSintesiVocale.ing.GrandezzaCaratteri(Me.SOLVILIN.TGDimensioneCaratteriIngranditore)
                        obj2.SOLVILIN.TGSintesiVocale.ing.ColoreCaratteri(Me.SOLVILIN.ConvertiColore(Me.SOLVILIN.TGColoreDelleLettereIngranditore))
                        obj2.SOLVILIN.TGSintesiVocale.ing.ColoreSfondo(Me.SOLVILIN.ConvertiColore(Me.SOLVILIN.TGColoreDelloSfondoIngranditore))
                        moPictureBoxIngranditore.Controls.Add(obj2.SOLVILIN.TGSintesiVocale.ing)
                        ingranditore = obj2.SOLVILIN.TGSintesiVocale.ing
                        Dim stArraySposta() As String
                        Select Case lVideo
                            Case 0
                                ReDim stArraySposta(1)
                                stArraySposta(0) = "dopo"
                                stArraySposta(1) = "fine"
                            ' Case UBound(stListe) is tested after Case 0, so with two videos
                            ' index 0 gets the first-video options and index 1 the last-video
                            ' options.
                            Case UBound(stListe)
                                ReDim stArraySposta(1)
                                stArraySposta(0) = "prima"
                                stArraySposta(1) = "inizio"
                            Case Else
                                ReDim stArraySposta(3)
                                stArraySposta(0) = "prima"
                                stArraySposta(1) = "dopo"
                                stArraySposta(2) = "inizio"
                                stArraySposta(3) = "fine"
                        End Select
                        ' The menu title carries the chosen title after "|#extra#|"; the result is
                        ' the option index, or -1 on escape.
                        Dim lSposta As Integer = obj2.Chiama(moPictureBoxIngranditore, "spostamentodi|#extra#|" & stListeOrdiname(lVideo), stArraySposta, Nothing, False, "")

                        mbNoKeyUp = True
                        AddHandler ingranditore.GotFocus, AddressOf IngranditoreGotFocus  ' per non far leggere nuovamente il menu quando l'ingranditore riceve il focus
                        AddHandler ingranditore.Resize, AddressOf IngranditoreResize ' per ridimensionare le altezze dei menu
                        ' gestione ingranditore "separato" nello script della menudialog
                        moPictureBoxIngranditore.Controls.Remove(obj2.SOLVILIN.TGSintesiVocale.ing)
                        moPictureBoxIngranditore.Controls.Add(moForm(miIndiceFormCorrente).SOLVILIN.TGSintesiVocale.ing)
                        moForm(miIndiceFormCorrente).SOLVILIN.TGSintesiVocale.ing.Visible = Not Me.SOLVILIN.TGIngranditoreDisattivato
                        ResizeOggetti()

                        ' From here every pass returns to RifaiOrdinamento with lbRiordinaListe
                        ' True, so the picker shows the edited order.
                        lbRiordinaListe = True
                        ' If gives -1 on escape and the video index otherwise, so escape is caught
                        ' before the position cases; the video index itself cannot be -1 here,
                        ' since escape from the picker was handled earlier.
                        Select Case If(lSposta = -1, -1, lVideo)
                            Case -1 ' escape: the video stays where it was, and the order made so far stays
                                ' lbRiordinaListe follows lbSalvaModifiche: with no moves made the
                                ' table is read again, otherwise the edited arrays are kept.
                                lbRiordinaListe = lbSalvaModifiche
                            Case 0
                                ' For the first video, option 0 swaps it with the next one and
                                ' option 1 moves it to the end.
                                Select Case lSposta
                                    Case 0
                                        stSplitScambio = stListe(lVideo + 1)
                                        stListe(lVideo + 1) = stListe(lVideo)
                                        stListe(lVideo) = stSplitScambio
                                        stSplitScambio = stListeOrdiname(lVideo + 1)
                                        stListeOrdiname(lVideo + 1) = stListeOrdiname(lVideo)
                                        stListeOrdiname(lVideo) = stSplitScambio
                                    Case 1
                                        ' Moving to the end shifts the later entries down by one
                                        ' and puts the chosen one last: with A,B,C,D and A chosen,
                                        ' Array.Copy moves B,C,D to indexes 0 to 2 and A goes to
                                        ' 3. Array.Copy keeps the result correct when source and
                                        ' destination overlap in the same array.
                                        stSplitScambio = stListe(lVideo)
                                        Array.Copy(stListe, lVideo + 1, stListe, lVideo, UBound(stListe) - lVideo)
                                        stListe(UBound(stListe)) = stSplitScambio
                                        stSplitScambio = stListeOrdiname(lVideo)
                                        Array.Copy(stListeOrdiname, lVideo + 1, stListeOrdiname, lVideo, UBound(stListe) - lVideo)
                                        stListeOrdiname(UBound(stListe)) = stSplitScambio
                                End Select
                                ' The move is recorded so the save question appears on exit.
                                lbSalvaModifiche = True
                                GoTo RifaiOrdinamento
                            Case UBound(stListe)
                                ' For the last video, option 0 swaps it with the previous one and
                                ' option 1 moves it to the start.
                                Select Case lSposta
                                    Case 0 ' prima
                                        stSplitScambio = stListe(lVideo - 1)
                                        stListe(lVideo - 1) = stListe(lVideo)
                                        stListe(lVideo) = stSplitScambio
                                        stSplitScambio = stListeOrdiname(lVideo - 1)
                                        stListeOrdiname(lVideo - 1) = stListeOrdiname(lVideo)
                                        stListeOrdiname(lVideo) = stSplitScambio
                                    Case 1
                                        ' Moving to the start shifts the earlier entries up by
                                        ' one: with A,B,C,D and D chosen (index 3) the result is
                                        ' D,A,B,C.
                                        stSplitScambio = stListe(lVideo)
                                        Array.Copy(stListe, 0, stListe, 1, lVideo)
                                        stListe(0) = stSplitScambio
                                        stSplitScambio = stListeOrdiname(lVideo)
                                        Array.Copy(stListeOrdiname, 0, stListeOrdiname, 1, lVideo)
                                        stListeOrdiname(0) = stSplitScambio
                                End Select
                                lbSalvaModifiche = True
                                GoTo RifaiOrdinamento
                            Case Else
                                ' For a middle video the options are, in order, before, after,
                                ' start and end.
                                Select Case lSposta
                                    Case 0 ' prima
                                        stSplitScambio = stListe(lVideo - 1)
                                        stListe(lVideo - 1) = stListe(lVideo)
                                        stListe(lVideo) = stSplitScambio
                                        stSplitScambio = stListeOrdiname(lVideo - 1)
                                        stListeOrdiname(lVideo - 1) = stListeOrdiname(lVideo)
                                        stListeOrdiname(lVideo) = stSplitScambio
                                    Case 1
                                        stSplitScambio = stListe(lVideo + 1)
                                        stListe(lVideo + 1) = stListe(lVideo)
                                        stListe(lVideo) = stSplitScambio
                                        stSplitScambio = stListeOrdiname(lVideo + 1)
                                        stListeOrdiname(lVideo + 1) = stListeOrdiname(lVideo)
                                        stListeOrdiname(lVideo) = stSplitScambio
                                    Case 2
                                        ' To the start: the lVideo entries from index 0 shift up
                                        ' by one, so with A,B,C,D and C chosen (index 2) the
                                        ' result is C,A,B,D.
                                        stSplitScambio = stListe(lVideo)
                                        Array.Copy(stListe, 0, stListe, 1, lVideo)
                                        stListe(0) = stSplitScambio
                                        stSplitScambio = stListeOrdiname(lVideo)
                                        Array.Copy(stListeOrdiname, 0, stListeOrdiname, 1, lVideo)
                                        stListeOrdiname(0) = stSplitScambio
                                    Case 3
                                        ' To the end: with A,B,C,D and B chosen (index 1), UBound
                                        ' - lVideo = 2 entries (C and D) shift down and the result
                                        ' is A,C,D,B.
                                        stSplitScambio = stListe(lVideo)
                                        Array.Copy(stListe, lVideo + 1, stListe, lVideo, UBound(stListe) - lVideo)
                                        stListe(UBound(stListe)) = stSplitScambio
                                        stSplitScambio = stListeOrdiname(lVideo)
                                        Array.Copy(stListeOrdiname, lVideo + 1, stListeOrdiname, lVideo, UBound(stListe) - lVideo)
                                        stListeOrdiname(UBound(stListe)) = stSplitScambio
                                End Select
                                lbSalvaModifiche = True
                                GoTo RifaiOrdinamento
                        End Select
                        ' Escape from the move menu also returns to the picker.
                        GoTo RifaiOrdinamento

                    ' Codes not listed above are announced as not available.
                    Case Else
                        MessaggeBoxMivaTro("menualmomentonondisponibile", False, "", "")
                End Select
            ' Going back. Left with Shift cycles focus through the open forms; plain Escape or
            ' Left closes the topmost menu, a whole form, or the program.
            Case Keys.Escape, Keys.Left
                Dim nFormCorrenteReverseDuplica As Integer, lbAvviaReverseDuplica As Boolean, lbNoResizeDettaglio As Boolean
                moForm(miIndiceFormCorrente).mbMostraCursore = False

                ' nFormCorrenteReverseDuplica is a fresh local that starts at 0, so the first test
                ' reduces to whether form 0 is current. From form 0, focus is given to each form
                ' from the last one down to 0.
                If e.Shift And e.KeyCode = Keys.Left Then
                    If nFormCorrenteReverseDuplica = 0 And miIndiceFormCorrente = 0 Then
                        nFormCorrenteReverseDuplica = UBound(moForm)
                        moForm(nFormCorrenteReverseDuplica).Focus()
                        Do Until nFormCorrenteReverseDuplica = miIndiceFormCorrente
                            nFormCorrenteReverseDuplica -= 1
                            moForm(nFormCorrenteReverseDuplica).Focus()
                        Loop
                    Else
                        ' From another form the loop steps back from the current one, wrapping
                        ' from 0 to the last form, and focuses each until it reaches the current
                        ' one again: with forms 0 to 2 and form 1 current, focus goes to 0, then
                        ' 2, then 1.
                        Do Until nFormCorrenteReverseDuplica = miIndiceFormCorrente
                            If lbAvviaReverseDuplica = False Then
                                nFormCorrenteReverseDuplica = miIndiceFormCorrente
                                lbAvviaReverseDuplica = True
                            End If
                            If nFormCorrenteReverseDuplica = 0 Then
                                nFormCorrenteReverseDuplica = UBound(moForm)
                            Else
                                nFormCorrenteReverseDuplica -= 1
                            End If
                            moForm(nFormCorrenteReverseDuplica).Focus()
                        Loop
                    End If
                Else
                    ' Without Shift, every form and every menu level is repainted with the
                    ' ordinary font size and colours from the settings before anything is closed.
                    For i As Integer = 0 To UBound(moForm)
                        moForm(i).BackColor = Me.SOLVILIN.ConvertiColore(Me.SOLVILIN.TGColoreDelloSfondo)
                        For ii As Integer = 0 To UBound(moForm(i).TGMenu)
                            moForm(i).TGMenu(ii).Font = New System.Drawing.Font("Microsoft Sans Serif", Me.SOLVILIN.TGDimensioneCaratteriOrdinari, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
                            moForm(i).TGMenu(ii).ForeColor = Me.SOLVILIN.ConvertiColore(Me.SOLVILIN.TGColoreDelleLettereOrdinari)
                            moForm(i).TGMenu(ii).BackColor = Me.SOLVILIN.ConvertiColore(Me.SOLVILIN.TGColoreDelloSfondoOrdinari)
                            moForm(i).TGNomeMenu(ii).BackColor = Me.SOLVILIN.ConvertiColore(Me.SOLVILIN.TGColoreDelloSfondo)
                        Next
                    Next

                    ' When ChiudiMenu returns True the form itself is closed: on form 0 this ends
                    ' the program, and any other form is disposed. lbNoResizeDettaglio then skips
                    ' the resize and menu refresh below.
                    If moForm(miIndiceFormCorrente).ChiudiMenu() = True Then
                        ' 13/04/2014
                        lbNoResizeDettaglio = True

                        If miIndiceFormCorrente = 0 Then
                            ' On form 0 the executable dates are compared; when the remote one is
                            ' later the user can update (Yes), quit (No) or cancel and stay in the
                            ' main menu.
                            If mdtDataLocalExe < mdtDataRemoteExe Then
                                ' chiedi aggiornamento
                                Dim MessBox As New MessageBox, stMessaggio = TGStringhe.Traduzioni("edisponibileunaggiornamento")
                                ' gestione ingranditore "separato" nello script della messagebox Update
                                MessBox.SOLVILIN.TGSintesiVocale.ing.Dock = Me.SOLVILIN.TGPosizioneIngranditore
                                MessBox.SOLVILIN.TGSintesiVocale.ing.Visible = Not Me.SOLVILIN.TGIngranditoreDisattivato
                                moForm(miIndiceFormCorrente).SOLVILIN.TGSintesiVocale.ing.Visible = False
                                MessBox.SOLVILIN.TGSintesiVocale.ing.Height = Me.SOLVILIN.TGHeightIngranditore
                                MessBox.SOLVILIN.TGSintesiVocale.ing.GrandezzaCaratteri(Me.SOLVILIN.TGDimensioneCaratteriIngranditore)
                                MessBox.SOLVILIN.TGSintesiVocale.ing.ColoreCaratteri(Me.SOLVILIN.ConvertiColore(Me.SOLVILIN.TGColoreDelleLettereIngranditore))
                                MessBox.SOLVILIN.TGSintesiVocale.ing.ColoreSfondo(Me.SOLVILIN.ConvertiColore(Me.SOLVILIN.TGColoreDelloSfondoIngranditore))
                                moPictureBoxIngranditore.Controls.Add(MessBox.SOLVILIN.TGSintesiVocale.ing)
                                ingranditore = MessBox.SOLVILIN.TGSintesiVocale.ing
                                ' The answer has three outcomes, handled by the Select below.
                                Dim lRisposta As MessageBox.Valori = MessBox.Chiama(stMessaggio, MessageBox.Bottoni.YesNoCancel, False, TGStringhe.Traduzioni("domanda"))

                                Select Case lRisposta
                                    Case MessageBox.Valori.Yes ' vuole aggiornare MivaTro
                                        Dim ObjNet As Internet, stPagina As String, stElencoFile As String, stValori() As String
                                        ObjNet = New Internet

                                        ' The server page is read, and RitornaValore extracts a
                                        ' "|"-separated list of file names, each of which is
                                        ' downloaded into the start-up folder.
                                        stPagina = ObjNet.CodicePaginaHTML("http://www.aggiornamenti.example/TGFileUpdate.asp")
                                        stElencoFile = RitornaValore("", stPagina)
                                        stValori = Split(stElencoFile, "|")
                                        Dim i As Byte
                                        For i = 0 To UBound(stValori)
                                            ' The main executable is saved with a leading
                                            ' underscore, so the running file is not overwritten;
                                            ' every other file keeps its own name.
                                            If stValori(i) = "MivaTro.exe" Then
                                                ObjNet.DownloadFile("http://www.aggiornamenti.example/MivaTro/MivaTro.exe", Application.StartupPath & "\" & "_MivaTro.exe", moPictureBoxIngranditore, True, False)
                                            Else
                                                ObjNet.DownloadFile("http://www.aggiornamenti.example/MivaTro/" & stValori(i), Application.StartupPath & "\" & stValori(i), moPictureBoxIngranditore, True, False)
                                            End If
                                        Next i

                                        ' Four databases are downloaded and unpacked into the
                                        ' start-up folder.
                                        ObjNet.DownloadUnzipDB(Application.StartupPath, "MenuPrincipale")
                                        ObjNet.DownloadUnzipDB(Application.StartupPath, "Traduzioni")
                                        ObjNet.DownloadUnzipDB(Application.StartupPath, "ParoleSpeciali")
                                        ObjNet.DownloadUnzipDB(Application.StartupPath, "GestioneFile")

                                        ' The user is told the update was downloaded and asked
                                        ' about restarting; a second message box, with its own
                                        ' magnifier, then announces the outcome.
                                        stMessaggio = TGStringhe.Traduzioni("estatoscaricatolaggiornamento")
                                        Dim MessBox2 As New MessageBox
                                        ' gestione ingranditore "separato" nello script della messagebox Update
                                        MessBox2.SOLVILIN.TGSintesiVocale.ing.Dock = Me.SOLVILIN.TGPosizioneIngranditore
                                        MessBox2.SOLVILIN.TGSintesiVocale.ing.Visible = Not Me.SOLVILIN.TGIngranditoreDisattivato
                                        moForm(miIndiceFormCorrente).SOLVILIN.TGSintesiVocale.ing.Visible = False
                                        MessBox2.SOLVILIN.TGSintesiVocale.ing.Height = Me.SOLVILIN.TGHeightIngranditore
                                        MessBox2.SOLVILIN.TGSintesiVocale.ing.GrandezzaCaratteri(Me.SOLVILIN.TGDimensioneCaratteriIngranditore)
                                        MessBox2.SOLVILIN.TGSintesiVocale.ing.ColoreCaratteri(Me.SOLVILIN.ConvertiColore(Me.SOLVILIN.TGColoreDelleLettereIngranditore))
                                        MessBox2.SOLVILIN.TGSintesiVocale.ing.ColoreSfondo(Me.SOLVILIN.ConvertiColore(Me.SOLVILIN.TGColoreDelloSfondoIngranditore))
                                        moPictureBoxIngranditore.Controls.Add(MessBox2.SOLVILIN.TGSintesiVocale.ing)
                                        ingranditore = MessBox2.SOLVILIN.TGSintesiVocale.ing
                                        Dim lRisp As MessageBox.Valori = MessBox2.Chiama(stMessaggio, MessageBox.Bottoni.YesNo, False, TGStringhe.Traduzioni("domanda"))

                                        MessBox2 = New MessageBox
                                        ' gestione ingranditore "separato" nello script della messagebox Update
                                        MessBox2.SOLVILIN.TGSintesiVocale.ing.Dock = Me.SOLVILIN.TGPosizioneIngranditore
                                        MessBox2.SOLVILIN.TGSintesiVocale.ing.Visible = Not Me.SOLVILIN.TGIngranditoreDisattivato
                                        moForm(miIndiceFormCorrente).SOLVILIN.TGSintesiVocale.ing.Visible = False
                                        MessBox2.SOLVILIN.TGSintesiVocale.ing.Height = Me.SOLVILIN.TGHeightIngranditore
                                        MessBox2.SOLVILIN.TGSintesiVocale.ing.GrandezzaCaratteri(Me.SOLVILIN.TGDimensioneCaratteriIngranditore)
                                        MessBox2.SOLVILIN.TGSintesiVocale.ing.ColoreCaratteri(Me.SOLVILIN.ConvertiColore(Me.SOLVILIN.TGColoreDelleLettereIngranditore))
                                        MessBox2.SOLVILIN.TGSintesiVocale.ing.ColoreSfondo(Me.SOLVILIN.ConvertiColore(Me.SOLVILIN.TGColoreDelloSfondoIngranditore))
                                        moPictureBoxIngranditore.Controls.Add(MessBox2.SOLVILIN.TGSintesiVocale.ing)
                                        ingranditore = MessBox2.SOLVILIN.TGSintesiVocale.ing

                                        ' Yes sets mbRiavviaPerUpdate; with either answer a final
                                        ' message is shown and the main form is disposed.
                                        If lRisp = MessageBox.Valori.Yes Then
                                            mbRiavviaPerUpdate = True
                                            stMessaggio = TGStringhe.Traduzioni("ilprogrammastaperessereriavviato")
                                        Else
                                            stMessaggio = TGStringhe.Traduzioni("laggiornamentodiventeraoperativo")
                                        End If
                                        MessBox2.Chiama(stMessaggio, MessageBox.Bottoni.Ok, True, "")
                                        Me.Dispose()
                                        Exit Sub
                                    Case MessageBox.Valori.No ' non vuole aggiornare MivaTro
                                        ' Declining the update closes the program.
                                        Me.Dispose()
                                        Exit Sub
                                    Case Else ' ha annullato quindi torna al menu principale
                                        ' Cancel puts the form's magnifier back, shows the first
                                        ' menu's name label and calls the main menu by name, with
                                        ' mbNoKeyUp raised meanwhile.
                                        mbNoKeyUp = True
                                        ' gestione ingranditore "separato" nello script della messagebox Update
                                        AddHandler ingranditore.GotFocus, AddressOf IngranditoreGotFocus  ' per non far leggere nuovamente il menu quando l'ingranditore riceve il focus
                                        AddHandler ingranditore.Resize, AddressOf IngranditoreResize ' per ridimensionare le altezze dei menu
                                        moPictureBoxIngranditore.Controls.Remove(MessBox.SOLVILIN.TGSintesiVocale.ing)
                                        moForm(miIndiceFormCorrente).SOLVILIN.TGSintesiVocale.ing.Visible = Not Me.SOLVILIN.TGIngranditoreDisattivato
                                        moForm(miIndiceFormCorrente).TGNomeMenu(0).Visible = True
                                        ResizeOggetti()
                                        moForm(miIndiceFormCorrente).ChiamaMenu("principale", False, 0)
                                        mbNoKeyUp = False
                                        Exit Sub
                                End Select
                            Else
                                ' With no newer version, closing the last menu of form 0 closes
                                ' the program.
                                Me.Dispose()
                                Exit Sub
                            End If
                        Else
                            ' levo estiti ingranditore che verrano sostituiti dal menu precedente se dipende ad esempio da una lista
                            moForm(miIndiceFormCorrente).Top = -1000
                            ' The form has just been moved off screen, and Refresh repaints the
                            ' main window before the form is disposed and its magnifier removed.
                            Me.Refresh()
                            moForm(miIndiceFormCorrente).Dispose()
                            moPictureBoxIngranditore.Controls.Remove(moForm(miIndiceFormCorrente).SOLVILIN.TGSintesiVocale.ing)
                        End If
                    End If
                    ' 13/04/2014
                    If moForm(miIndiceFormCorrente).TGMenu(UBound(moForm(miIndiceFormCorrente).TGMenu)).Tag = "ricercheinyoutuberecenti" Then
                        ' Returning to the recent-searches menu rebuilds it through
                        ' YoutubeRicercheRecenti(True).
                        YoutubeRicercheRecenti(True)
                    End If
                    ' Returning to a menu of lists reloads the names, in name order, into the code
                    ' and spoken-text arrays at the same indexes, so a rename or deletion made
                    ' deeper shows up. Codes take the form "youtubeliste|#lista#|name", which the
                    ' substring test for opening a list matches.
                    If moForm(miIndiceFormCorrente).TGMenu(UBound(moForm(miIndiceFormCorrente).TGMenu)).Tag = "youtubeliste" Then
                        Dim listaDataSet As New DataSet
                        ' 13/04/2014
                        TGDataBase.ApriConnessione(Me.SOLVILIN.PathPrincipale & "\DataBase\Impostazioni.mdb")
                        Dim stSQL As String = "Select NOMELISTA From YOUTUBELISTE Order By NOMELISTA"
                        listaDataSet = TGDataBase.Query(stSQL, "YoutubeListe")
                        If listaDataSet.Tables("YoutubeListe").Rows.Count > 0 Then
                            Dim i As Integer
                            For i = 0 To listaDataSet.Tables("YoutubeListe").Rows.Count - 1
                                moForm(miIndiceFormCorrente).TGVociMenu(i) = "youtubeliste|#lista#|" & listaDataSet.Tables("YoutubeListe").Rows(i).Item(0).ToString
                                moForm(miIndiceFormCorrente).TGVociMenuLettura(i) = listaDataSet.Tables("YoutubeListe").Rows(i).Item(0).ToString
                            Next
                        End If
                        TGDataBase.ChiudiConnessione()

                    End If
                    ' FINE 13/04/2014
                    ' 19/03/2014
                    If lbNoResizeDettaglio = False Then
                        ' Runs only when a menu, not a form, was closed. Returning to the
                        ' ordinary-fonts settings menu sets mbHeightAutofit before ResizeOggetti.
                        Dim lMenu As Integer
                        If moForm(miIndiceFormCorrente).TGMenu(UBound(moForm(miIndiceFormCorrente).TGMenu)).Tag = "caratteriordinari" Then mbHeightAutofit = True
                        ' ResizeOggetti esegue tutti i rinfreschi necessari sui form
                        ResizeOggetti()
                        ' Back on the video menu, the selected index is remembered and the menu is
                        ' rebuilt by NuovoMenu.
                        If moForm(miIndiceFormCorrente).TGMenu(UBound(moForm(miIndiceFormCorrente).TGMenu)).Tag = "youtube" Then
                            lMenu = moForm(miIndiceFormCorrente).TGMenu(UBound(moForm(miIndiceFormCorrente).TGMenu)).SelectedIndex
                            NuovoMenu("youtube", False, True)
                        End If
                        If moForm(miIndiceFormCorrente).TGMenu(UBound(moForm(miIndiceFormCorrente).TGMenu)).Tag = "youtube" Then
                            ' mbNoSelectedIndexChanged is raised while the selection is set: the
                            ' first item when the player is Stopped, Paused or Playing, otherwise
                            ' the remembered index.
                            moForm(miIndiceFormCorrente).mbNoSelectedIndexChanged = True
                            If mbtYoutubeState = PlayerYoutube.StatoPlayerYoutube.Stopped Or mbtYoutubeState = PlayerYoutube.StatoPlayerYoutube.Paused Or mbtYoutubeState = PlayerYoutube.StatoPlayerYoutube.Playing Then
                                moForm(miIndiceFormCorrente).TGMenu(UBound(moForm(miIndiceFormCorrente).TGMenu)).SetSelected(0, True)
                            Else
                                moForm(miIndiceFormCorrente).TGMenu(UBound(moForm(miIndiceFormCorrente).TGMenu)).SetSelected(lMenu, True)
                            End If
                            moForm(miIndiceFormCorrente).mbNoSelectedIndexChanged = False
                        End If
                        moForm(miIndiceFormCorrente).CancellaMenu()
                        ' levo estiti ingranditore che verrano sostituiti dal menu precedente se dipende ad esempio da una lista
                        moPictureBoxIngranditore.Controls.Remove(moForm(miIndiceFormCorrente).SOLVILIN.TGSintesiVocale.ing)
                    End If
                End If
                ' The magnifiers of the current form and of the form at
                ' miIndiceFormIngranditoreRemove2 are removed, then the current one is added back,
                ' so the picture box ends with the current form's magnifier; removing a control
                ' that is not in the collection does nothing.
                moPictureBoxIngranditore.Controls.Remove(moForm(miIndiceFormCorrente).SOLVILIN.TGSintesiVocale.ing)
                moPictureBoxIngranditore.Controls.Remove(moForm(miIndiceFormIngranditoreRemove2).SOLVILIN.TGSintesiVocale.ing)
                moPictureBoxIngranditore.Controls.Add(moForm(miIndiceFormCorrente).SOLVILIN.TGSintesiVocale.ing)
                ingranditore = moForm(miIndiceFormCorrente).SOLVILIN.TGSintesiVocale.ing
                ' The restored magnifier takes its dock position, visibility, font size, colours,
                ' cursor colour and height from the settings, and the main window takes the
                ' magnifier background colour.
                moForm(miIndiceFormCorrente).SOLVILIN.TGSintesiVocale.ing.Dock = Me.SOLVILIN.TGPosizioneIngranditore
                ingranditore.Visible = Not Me.SOLVILIN.TGIngranditoreDisattivato
                moForm(miIndiceFormCorrente).SOLVILIN.TGSintesiVocale.ing.GrandezzaCaratteri(Me.SOLVILIN.TGDimensioneCaratteriIngranditore)
                moForm(miIndiceFormCorrente).SOLVILIN.TGSintesiVocale.ing.ColoreCaratteri(Me.SOLVILIN.ConvertiColore(Me.SOLVILIN.TGColoreDelleLettereIngranditore))
                moForm(miIndiceFormCorrente).SOLVILIN.TGSintesiVocale.ing.ColoreSfondo(Me.SOLVILIN.ConvertiColore(Me.SOLVILIN.TGColoreDelloSfondoIngranditore))
                Me.BackColor = Me.SOLVILIN.ConvertiColore(Me.SOLVILIN.TGColoreDelloSfondoIngranditore)
                splSeparatore.BackColor = System.Drawing.Color.LightGray
                moForm(miIndiceFormCorrente).SOLVILIN.TGSintesiVocale.ing.ColoreCursore(Me.SOLVILIN.ConvertiColore(Me.SOLVILIN.TGColoreDelCursoreIngranditore))
                ingranditore.Height = Me.SOLVILIN.TGHeightIngranditore

                ' mbDuplica is cleared on each Escape or Left that reaches this point.
                mbDuplica = False
        End Select
        ' For every path that did not exit early, the magnifier shows the selected item of the
        ' topmost menu.
        ingranditore.Text = moForm(miIndiceFormCorrente).TGMenu(UBound(moForm(miIndiceFormCorrente).TGMenu)).SelectedItem
    End Sub

End Class
