Imports SOLVILIN

Partial Public Class MenuPrincipale
    Inherits SOLVILIN.Form

    ''' <summary>
    ''' Carries out the action behind one chosen menu id. psIdMenu can name a menu whose entries are
    ''' stored in MenuPrincipale.mdb, a settings action such as "basso" or "metaschermo", a value
    ''' picked from a generated menu such as "velocita|5" or "coloredellosfondo|nero", or a compound
    ''' id that carries a list name or a search key. Speed and volume values have their own Cases.
    ''' Font-size, colour and recent-search values match no Case, fall through the Select and are
    ''' handled by the three If blocks after it. pbSovrascrivi is read only in the database-menu
    ''' branch, where True refills the open menu in place instead of stacking a new one.
    ''' </summary>
    Private Sub NuovoMenu(psIdMenu As String, Optional pbRemoveIngranditore As Boolean = False, Optional pbSovrascrivi As Boolean = False)
        ' Both DataSets are overwritten by TGDataBase.Query before any table is read from them.
        ' loDataSetVoci is also used by the two YouTube list branches; one of them queries it
        ' twice in a row, first for the list index and then for that list's videos.
        Dim loDataSetVoci As New DataSet
        Dim loDataSetMenu As New DataSet
        Dim lsSql As String

        ' Filled from TGStringhe.ParoleSpeciali only when TGLingua is "IT", and in the voice-list
        ' branch from SintesiVocaleASchermo. In any other language it keeps its last value,
        ' Nothing on a first pass, when it is handed to Leggi as the second argument.
        Dim lsVoceLetta As String
        Dim lsVoce As String
        ' Index of the selected entry in the topmost menu list, taken just before that entry is
        ' spoken. The address branch also saves it before the YouTube menu is refilled and selects
        ' it again afterwards.
        Dim lnPosizioneMenu As Integer

        Dim lsMessaggio As String

        Dim lnI As Integer
        Dim lnI2 As Integer

        Dim lsValoreRitorno As String

        Dim loCampi As Campi
        ' Answers of the login form, in the order its two fields were added: index 0 the
        ' identifier, index 1 the password. Both are rewritten by ReplaceASPCaratteriSpeciali
        ' inside the verification loop. Index 0 is then used again as the User parameter of the
        ' licence-only request.
        Dim laValori() As String

        Dim lsPagina As String
        ' Holds the position InStr returns in the voice-list branch. Because it is a String, the
        ' comparison with 0 and the addition inside Mid convert it back to a number.
        Dim lsTmp As String
        ' Set at NonValido and cleared before a successful verification reaches MostraEsito. After
        ' the result box closes it chooses the way out: True goes back to the Identificativo
        ' question, False loads the menu.
        Dim lbUtenteNonValido As Boolean
        Dim loInternet As Internet
        ' Acts both as the address prefix and as the state of the two-address loops. Each loop
        ' compares it with its second address, so that it stops after both requests have been
        ' made.
        Dim lsUrl As String

        ' The fields from lsTipoUtente to lsNomeResponsabile receive the profile that the second
        ' verification page returns. Each one is read with RitornaValore, passed through
        ' HtmlDecode and then through ReplaceASPCaratteriSpeciali, and then concatenated into the
        ' import request.
        Dim lsTipoUtente As String
        Dim lsCognome As String
        Dim lsNome As String
        Dim lsCodiceFiscale As String
        Dim lsDataNascita As String
        Dim lsLuogoNascita As String
        Dim lsNazione As String
        Dim lsComune As String
        Dim lsProvincia As String
        Dim lsCap As String
        Dim lsIndirizzo As String
        Dim lsEmail As String
        Dim lsSkype As String
        Dim lsTelefono1 As String
        Dim lsTelefono2 As String
        Dim lsCancellato As String
        Dim lsServizi As String
        Dim lsUsername As String
        Dim lsPassword As String
        Dim lsCollaboratoreVedente As String
        Dim lsGenitore As String
        Dim lsCertificato As String
        Dim lsGasAbilitato As String
        Dim lsWGLivello As String
        Dim lsBloccato As String
        Dim lsDeceduto As String
        Dim lsDataDecesso As String
        Dim lsCognomeResponsabile As String
        Dim lsNomeResponsabile As String

        ' The ...Scheda values are declared outside the registration loop. When the form is
        ' rejected (short identifier or password, identifier already in use, no contact, passwords
        ' that differ) it therefore reopens with the user's earlier answers as initial values.
        ' They also survive a return to the Identificativo question within the same call.
        Dim lsTipoUtenteScheda As String
        Dim lsCognomeScheda As String
        Dim lsNomeScheda As String
        Dim lsCodiceFiscaleScheda As String
        Dim lsDataNascitaScheda As String
        Dim lsLuogoNascitaScheda As String
        Dim lsNazioneScheda As String
        Dim lsComuneScheda As String
        Dim lsProvinciaScheda As String
        Dim lsCapScheda As String
        Dim lsIndirizzoScheda As String
        Dim lsEmailScheda As String
        Dim lsSkypeScheda As String
        Dim lsTelefono1Scheda As String
        Dim lsTelefono2Scheda As String
        Dim lsUsernameScheda As String
        Dim lsPasswordScheda As String

        Dim loLista As System.Windows.Forms.ListBox
        ' Answers of the registration form. Later it is replaced by the one answer of the
        ' password-confirmation form.
        Dim laValoriScheda() As String

        ' Ends True only when every field from index 1 up to the next-to-last one of the
        ' registration answers is blank. That case sends the user back to the Identificativo
        ' question instead of checking the answers.
        Dim lnRetePresente As Boolean
        Dim loInternetScheda As Internet
        Dim lsPaginaScheda As String
        Dim lsIdentificativo As String

        Dim laVoci() As String
        Dim laVoceLetta() As String
        Dim laSelezione() As String
        ' loMessaggio is shared by the whole registration flow. The result box at MostraEsito
        ' shows whichever MessageBox loMessaggio holds when control arrives, so each path that
        ' jumps to NonValido or MostraEsito must leave one in it. The speed and volume branches
        ' use their own boxes, declared next.
        Dim loMessaggio As MessageBox
        Dim loValoriMessaggio As MessageBox.Valori
        Dim loMessaggio9 As MessageBox
        Dim loValoriMessaggioVelocita As MessageBox.Valori
        Dim loMessaggio13 As MessageBox
        Dim loValoriMessaggioVolume As MessageBox.Valori
        ' Highest size offered by the font-size menus. It is 300 for the magnifier letters and 130
        ' for ordinary letters, and both menus start at 6.
        Dim lnNumeroMenu As Integer
        ' Holds a DockStyle value (Top or Bottom) as a Byte. The same number is written to
        ' SCHERMO.POSIZIONEINGRANDITORE and assigned back to the Dock properties of the splitter
        ' and the picture box.
        Dim lnPosizione As Byte
        ' Created from the first menu list only to measure the height of one line of text in that
        ' list's font. Both branches that create it dispose of it before the menu is read aloud.
        Dim loGraphics As System.Drawing.Graphics
        ' Turns a stored duration in seconds into an hours:minutes:seconds value for the
        ' descriptions of the list-video entries.
        Dim loTimeSpan As TimeSpan
        ' The window whose item was chosen: the current one, or the one left when Shift+Enter has just
        ' opened a window, still without menus, for the item's menu.
        Dim liFormVoce As Integer = If(IsNothing(moForm(miIndiceFormCorrente).TGMenu), miIndiceFormIngranditoreRemove, miIndiceFormCorrente)

        ' A list entry arrives as "youtubeliste|#lista#|<name>". For a list named Rock, Split
        ' gives {"youtubeliste", "Rock"}. psIdMenu becomes "youtubelisteelenco", which matches the
        ' database-menu Case, and msTitoloExtra keeps "Rock" for the title and for the later list
        ' queries. Only the first piece after the separator is kept.
        If InStr(psIdMenu, "youtubeliste|#lista#|") > 0 Then laVoci = Split(psIdMenu, "|#lista#|") : psIdMenu = laVoci(0) & "elenco" : msTitoloExtra = laVoci(1)

        ' Each Case handles one family of ids. Ids not listed here do nothing in this Select and
        ' reach the If blocks that follow it.
        Select Case psIdMenu
            ' Registration and verification flow. When UtenteAbilitato returns True the questions
            ' are skipped and the "internet" menu is loaded at CaricaMenu. Otherwise the user is
            ' asked until a verification or registration succeeds, a licence limit or a send
            ' failure stops it, or the user declines.
            Case "internet"
                If UtenteAbilitato() = False Then
                    ' Outer loop of the flow. Each iteration starts with the "operation not
                    ' allowed" question. Continue Do after Cancel and every GoTo Identificativo
                    ' keep the user inside the loop. Each Exit Do ends at the re-read of the
                    ' current menu after Loop, and successes leave through GoTo CaricaMenu.
                    Do
                        ' Every dialog in this method follows one pattern. The new box's own
                        ' magnifier control takes the main form's dock, visibility, height, font
                        ' size and colours, is added to moPictureBoxIngranditore and becomes the
                        ' current ingranditore, while the window's magnifier is hidden. After
                        ' Chiama returns, GotFocus and Resize are attached to that control, it is
                        ' removed from the picture box and the window's magnifier is shown again.
                        loMessaggio = New MessageBox
                        lsMessaggio = TGStringhe.Traduzioni("operazionenonconsentita")
                        loMessaggio.SOLVILIN.TGSintesiVocale.ing.Dock = Me.SOLVILIN.TGPosizioneIngranditore
                        loMessaggio.SOLVILIN.TGSintesiVocale.ing.Visible = Not Me.SOLVILIN.TGIngranditoreDisattivato
                        moForm(miIndiceFormCorrente).SOLVILIN.TGSintesiVocale.ing.Visible = False
                        loMessaggio.SOLVILIN.TGSintesiVocale.ing.Height = Me.SOLVILIN.TGHeightIngranditore
                        loMessaggio.SOLVILIN.TGSintesiVocale.ing.GrandezzaCaratteri(Me.SOLVILIN.TGDimensioneCaratteriIngranditore)
                        loMessaggio.SOLVILIN.TGSintesiVocale.ing.ColoreCaratteri(Me.SOLVILIN.ConvertiColore(Me.SOLVILIN.TGColoreDelleLettereIngranditore))
                        loMessaggio.SOLVILIN.TGSintesiVocale.ing.ColoreSfondo(Me.SOLVILIN.ConvertiColore(Me.SOLVILIN.TGColoreDelloSfondoIngranditore))
                        moPictureBoxIngranditore.Controls.Add(loMessaggio.SOLVILIN.TGSintesiVocale.ing)
                        ' From here until the next assignment, ingranditore refers to the box's
                        ' control, including after the box has closed and its control has left the
                        ' picture box.
                        ingranditore = loMessaggio.SOLVILIN.TGSintesiVocale.ing
                        ' YesNo question titled with the "domanda" text. Any answer other than Yes
                        ' leaves the loop at the Exit Do below, so only the menu is read again.
                        loValoriMessaggio = loMessaggio.Chiama(lsMessaggio, MessageBox.Bottoni.YesNo, False, TGStringhe.Traduzioni("domanda"))
                        mbNoKeyUp = True
                        AddHandler ingranditore.GotFocus, AddressOf IngranditoreGotFocus
                        AddHandler ingranditore.Resize, AddressOf IngranditoreResize
                        moPictureBoxIngranditore.Controls.Remove(loMessaggio.SOLVILIN.TGSintesiVocale.ing)
                        moForm(miIndiceFormCorrente).SOLVILIN.TGSintesiVocale.ing.Visible = Not Me.SOLVILIN.TGIngranditoreDisattivato
                        If loValoriMessaggio <> MessageBox.Valori.Yes Then Exit Do
' Re-entry point of the flow. Empty credentials, a missing connection during verification, an
' invalid user and a blank registration form all jump back here rather than to the first question.
Identificativo:
                        loMessaggio = New MessageBox
                        lsMessaggio = TGStringhe.Traduzioni("seigiainpossessodiunidentificativo")
                        loMessaggio.SOLVILIN.TGSintesiVocale.ing.Dock = Me.SOLVILIN.TGPosizioneIngranditore
                        loMessaggio.SOLVILIN.TGSintesiVocale.ing.Visible = Not Me.SOLVILIN.TGIngranditoreDisattivato
                        moForm(miIndiceFormCorrente).SOLVILIN.TGSintesiVocale.ing.Visible = False
                        loMessaggio.SOLVILIN.TGSintesiVocale.ing.Height = Me.SOLVILIN.TGHeightIngranditore
                        loMessaggio.SOLVILIN.TGSintesiVocale.ing.GrandezzaCaratteri(Me.SOLVILIN.TGDimensioneCaratteriIngranditore)
                        loMessaggio.SOLVILIN.TGSintesiVocale.ing.ColoreCaratteri(Me.SOLVILIN.ConvertiColore(Me.SOLVILIN.TGColoreDelleLettereIngranditore))
                        loMessaggio.SOLVILIN.TGSintesiVocale.ing.ColoreSfondo(Me.SOLVILIN.ConvertiColore(Me.SOLVILIN.TGColoreDelloSfondoIngranditore))
                        moPictureBoxIngranditore.Controls.Add(loMessaggio.SOLVILIN.TGSintesiVocale.ing)
                        ingranditore = loMessaggio.SOLVILIN.TGSintesiVocale.ing
                        ' YesNoCancel question. Yes opens the login form and No the registration
                        ' form. Cancel goes back to the first question, and any other value leaves
                        ' the loop through Case Else.
                        loValoriMessaggio = loMessaggio.Chiama(lsMessaggio, MessageBox.Bottoni.YesNoCancel, False, TGStringhe.Traduzioni("domanda"))
                        mbNoKeyUp = True
                        AddHandler ingranditore.GotFocus, AddressOf IngranditoreGotFocus
                        AddHandler ingranditore.Resize, AddressOf IngranditoreResize
                        moPictureBoxIngranditore.Controls.Remove(loMessaggio.SOLVILIN.TGSintesiVocale.ing)
                        moForm(miIndiceFormCorrente).SOLVILIN.TGSintesiVocale.ing.Visible = Not Me.SOLVILIN.TGIngranditoreDisattivato

                        Select Case loValoriMessaggio
                            Case MessageBox.Valori.Cancel
                                Continue Do

                            Case MessageBox.Valori.Yes

                                loCampi = New Campi
                                loCampi.Aggiungi(TGStringhe.Traduzioni("identificativo") & ":", Campi.Tipo.Testo, 30, "identificativo", TGStringhe.Traduzioni("identificativochetiestatoassegnato"), "", True, Nothing)
                                loCampi.Aggiungi(TGStringhe.Traduzioni("password") & ":", Campi.Tipo.Password, 50, "password", TGStringhe.Traduzioni("passwordchehaisceltoprecedentemente"), "", True, Nothing)
                                ' Forms differ from message boxes here. The window's own magnifier
                                ' is taken out of the picture box before the form's magnifier goes
                                ' in, and it is put back once Chiama returns. The height copied
                                ' first is then replaced with TGHeightIngranditore, so the stored
                                ' setting is what the form shows.
                                loCampi.SOLVILIN.TGSintesiVocale.ing.Height = moForm(miIndiceFormCorrente).SOLVILIN.TGSintesiVocale.ing.Height
                                moPictureBoxIngranditore.Controls.Remove(moForm(miIndiceFormCorrente).SOLVILIN.TGSintesiVocale.ing)
                                loCampi.SOLVILIN.TGSintesiVocale.ing.Dock = Me.SOLVILIN.TGPosizioneIngranditore
                                loCampi.SOLVILIN.TGSintesiVocale.ing.Visible = Not Me.SOLVILIN.TGIngranditoreDisattivato
                                moForm(miIndiceFormCorrente).SOLVILIN.TGSintesiVocale.ing.Visible = Not Me.SOLVILIN.TGIngranditoreDisattivato
                                loCampi.SOLVILIN.TGSintesiVocale.ing.Height = Me.SOLVILIN.TGHeightIngranditore
                                loCampi.SOLVILIN.TGSintesiVocale.ing.GrandezzaCaratteri(Me.SOLVILIN.TGDimensioneCaratteriIngranditore)
                                loCampi.SOLVILIN.TGSintesiVocale.ing.ColoreCaratteri(Me.SOLVILIN.ConvertiColore(Me.SOLVILIN.TGColoreDelleLettereIngranditore))
                                loCampi.SOLVILIN.TGSintesiVocale.ing.ColoreSfondo(Me.SOLVILIN.ConvertiColore(Me.SOLVILIN.TGColoreDelloSfondoIngranditore))
                                moPictureBoxIngranditore.Controls.Add(loCampi.SOLVILIN.TGSintesiVocale.ing)
                                ingranditore = loCampi.SOLVILIN.TGSintesiVocale.ing
                                laValori = loCampi.Chiama(TGStringhe.Traduzioni("immettiituoidati"))
                                mbNoKeyUp = True
                                AddHandler ingranditore.GotFocus, AddressOf IngranditoreGotFocus
                                AddHandler ingranditore.Resize, AddressOf IngranditoreResize
                                moPictureBoxIngranditore.Controls.Remove(loCampi.SOLVILIN.TGSintesiVocale.ing)
                                moPictureBoxIngranditore.Controls.Add(moForm(miIndiceFormCorrente).SOLVILIN.TGSintesiVocale.ing)
                                moForm(miIndiceFormCorrente).SOLVILIN.TGSintesiVocale.ing.Visible = Not Me.SOLVILIN.TGIngranditoreDisattivato
                                mbNoKeyUp = False
                                ' Only both fields blank counts as no answer and repeats the
                                ' identifier question. A single blank field is still sent to the
                                ' verification pages.
                                If Trim(laValori(0)) = "" And Trim(laValori(1)) = "" Then GoTo Identificativo
                                loInternet = New Internet
                                ' First of two verification addresses, tried in turn. The
                                ' identifier and password are appended as the u and p parameters,
                                ' followed by v=50.
                                lsUrl = "http://www.vendor.example/TGUtenteVerificatoMivaTro.asp?u="
                                ' Two-pass loop. Pass one asks the first page, and if its result
                                ' converts to True the surname and name are taken from it and the
                                ' flow jumps to Verifica. Otherwise lsUrl switches to the second
                                ' page and the loop runs once more. It then exits with that page's
                                ' text in lsPagina and its result in lsValoreRitorno, whatever the
                                ' result is.
                                Do
                                    laValori(0) = loInternet.ReplaceASPCaratteriSpeciali(laValori(0))
                                    laValori(1) = loInternet.ReplaceASPCaratteriSpeciali(laValori(1))
                                    lsPagina = loInternet.CodicePaginaHTML(lsUrl & laValori(0) & "&p=" & laValori(1) & "&v=50")
                                    ' "NoLineaInternet" is the text that CodicePaginaHTML's result
                                    ' is compared with to detect a missing connection. Here the
                                    ' user is told and sent back to the identifier question rather
                                    ' than to NonValido.
                                    If lsPagina = "NoLineaInternet" Then
                                        loMessaggio = New MessageBox
                                        lsMessaggio = TGStringhe.Traduzioni("nonestatatrovataconnessioneinternet")
                                        loMessaggio.SOLVILIN.TGSintesiVocale.ing.Dock = Me.SOLVILIN.TGPosizioneIngranditore
                                        loMessaggio.SOLVILIN.TGSintesiVocale.ing.Visible = Not Me.SOLVILIN.TGIngranditoreDisattivato
                                        moForm(miIndiceFormCorrente).SOLVILIN.TGSintesiVocale.ing.Visible = False
                                        loMessaggio.SOLVILIN.TGSintesiVocale.ing.Height = Me.SOLVILIN.TGHeightIngranditore
                                        loMessaggio.SOLVILIN.TGSintesiVocale.ing.GrandezzaCaratteri(Me.SOLVILIN.TGDimensioneCaratteriIngranditore)
                                        loMessaggio.SOLVILIN.TGSintesiVocale.ing.ColoreCaratteri(Me.SOLVILIN.ConvertiColore(Me.SOLVILIN.TGColoreDelleLettereIngranditore))
                                        loMessaggio.SOLVILIN.TGSintesiVocale.ing.ColoreSfondo(Me.SOLVILIN.ConvertiColore(Me.SOLVILIN.TGColoreDelloSfondoIngranditore))
                                        moPictureBoxIngranditore.Controls.Add(loMessaggio.SOLVILIN.TGSintesiVocale.ing)
                                        ingranditore = loMessaggio.SOLVILIN.TGSintesiVocale.ing
                                        loMessaggio.Chiama(lsMessaggio, MessageBox.Bottoni.Ok, True, "")
                                        mbNoKeyUp = True
                                        AddHandler ingranditore.GotFocus, AddressOf IngranditoreGotFocus
                                        AddHandler ingranditore.Resize, AddressOf IngranditoreResize
                                        moPictureBoxIngranditore.Controls.Remove(loMessaggio.SOLVILIN.TGSintesiVocale.ing)
                                        moForm(miIndiceFormCorrente).SOLVILIN.TGSintesiVocale.ing.Visible = Not Me.SOLVILIN.TGIngranditoreDisattivato
                                        mbNoKeyUp = False
                                        GoTo Identificativo
                                    End If
                                    ' RitornaValore with an empty key gives the page's main
                                    ' result. CBool accepts True or False text and numeric text.
                                    ' Any other text raises an InvalidCastException, and this
                                    ' method has no handler around it.
                                    lsValoreRitorno = RitornaValore("", lsPagina)
                                    ' The address check limits this shortcut to the first page. A
                                    ' True answer from the second page instead goes through the
                                    ' import below, which copies its profile across before
                                    ' verification.
                                    If CBool(lsValoreRitorno) And lsUrl = "http://www.vendor.example/TGUtenteVerificatoMivaTro.asp?u=" Then
                                        lsCognome = RitornaValore("Cognome", lsPagina)
                                        lsCognome = System.Net.WebUtility.HtmlDecode(lsCognome)
                                        lsNome = RitornaValore("Nome", lsPagina)
                                        lsNome = System.Net.WebUtility.HtmlDecode(lsNome)
                                        GoTo Verifica
                                    End If
                                    ' After the second page the loop ends whatever the answer.
                                    ' After the first page it switches address and runs again.
                                    If lsUrl = "http://www.partner.example/TGUtenteVerificatoPartner.asp?u=" Then
                                        Exit Do
                                    Else
                                        lsUrl = "http://www.partner.example/TGUtenteVerificatoPartner.asp?u="
                                    End If
                                Loop

                                ' Reached only with the second page's answer. If it converts to
                                ' True, the profile from that page is copied to the first site by
                                ' the TGImportUtente request. If it converts to False,
                                ' lsValoreRitorno is left as it is, and Verifica sends the user to
                                ' NonValido.
                                If CBool(lsValoreRitorno) Then

                                    ' Each profile field is read the same way: RitornaValore by
                                    ' key, then HtmlDecode for entities in the page, then
                                    ' ReplaceASPCaratteriSpeciali before the value goes into the
                                    ' import request's query string.
                                    lsTipoUtente = RitornaValore("TipoUtente", lsPagina)
                                    lsTipoUtente = System.Net.WebUtility.HtmlDecode(lsTipoUtente)
                                    lsTipoUtente = loInternet.ReplaceASPCaratteriSpeciali(lsTipoUtente)

                                    lsCognome = RitornaValore("Cognome", lsPagina)
                                    lsCognome = System.Net.WebUtility.HtmlDecode(lsCognome)
                                    lsCognome = loInternet.ReplaceASPCaratteriSpeciali(lsCognome)

                                    lsNome = RitornaValore("Nome", lsPagina)
                                    lsNome = System.Net.WebUtility.HtmlDecode(lsNome)
                                    lsNome = loInternet.ReplaceASPCaratteriSpeciali(lsNome)

                                    ' Dates get one extra step before decoding. Both slash kinds
                                    ' become "|", so a value shaped dd/mm/yyyy or dd\mm\yyyy is
                                    ' sent as dd|mm|yyyy. This is the same form in which the
                                    ' registration branch stores its date answer.
                                    lsDataNascita = RitornaValore("DataNascita", lsPagina)
                                    If lsDataNascita <> "" Then
                                        lsDataNascita = Replace(lsDataNascita, "/", "|")
                                        lsDataNascita = Replace(lsDataNascita, "\", "|")
                                    End If
                                    lsDataNascita = System.Net.WebUtility.HtmlDecode(lsDataNascita)
                                    lsDataNascita = loInternet.ReplaceASPCaratteriSpeciali(lsDataNascita)

                                    lsLuogoNascita = RitornaValore("LuogoNascita", lsPagina)
                                    lsLuogoNascita = System.Net.WebUtility.HtmlDecode(lsLuogoNascita)
                                    lsLuogoNascita = loInternet.ReplaceASPCaratteriSpeciali(lsLuogoNascita)

                                    lsNazione = RitornaValore("Nazione", lsPagina)
                                    lsNazione = System.Net.WebUtility.HtmlDecode(lsNazione)
                                    lsNazione = loInternet.ReplaceASPCaratteriSpeciali(lsNazione)

                                    lsComune = RitornaValore("Comune", lsPagina)
                                    lsComune = System.Net.WebUtility.HtmlDecode(lsComune)
                                    lsComune = loInternet.ReplaceASPCaratteriSpeciali(lsComune)

                                    lsProvincia = RitornaValore("Provincia", lsPagina)
                                    lsProvincia = System.Net.WebUtility.HtmlDecode(lsProvincia)
                                    lsProvincia = loInternet.ReplaceASPCaratteriSpeciali(lsProvincia)

                                    lsCap = RitornaValore("CAP", lsPagina)
                                    lsCap = System.Net.WebUtility.HtmlDecode(lsCap)
                                    lsCap = loInternet.ReplaceASPCaratteriSpeciali(lsCap)

                                    lsIndirizzo = RitornaValore("Indirizzo", lsPagina)
                                    lsIndirizzo = System.Net.WebUtility.HtmlDecode(lsIndirizzo)
                                    lsIndirizzo = loInternet.ReplaceASPCaratteriSpeciali(lsIndirizzo)

                                    lsEmail = RitornaValore("EMail", lsPagina)
                                    lsEmail = System.Net.WebUtility.HtmlDecode(lsEmail)
                                    lsEmail = loInternet.ReplaceASPCaratteriSpeciali(lsEmail)

                                    lsSkype = RitornaValore("Skype", lsPagina)
                                    lsSkype = System.Net.WebUtility.HtmlDecode(lsSkype)
                                    lsSkype = loInternet.ReplaceASPCaratteriSpeciali(lsSkype)

                                    lsTelefono1 = RitornaValore("Telefono1", lsPagina)
                                    lsTelefono1 = System.Net.WebUtility.HtmlDecode(lsTelefono1)
                                    lsTelefono1 = loInternet.ReplaceASPCaratteriSpeciali(lsTelefono1)

                                    lsTelefono2 = RitornaValore("Telefono2", lsPagina)
                                    lsTelefono2 = System.Net.WebUtility.HtmlDecode(lsTelefono2)
                                    lsTelefono2 = loInternet.ReplaceASPCaratteriSpeciali(lsTelefono2)

                                    lsCancellato = RitornaValore("Cancellato", lsPagina)
                                    lsCancellato = System.Net.WebUtility.HtmlDecode(lsCancellato)
                                    lsCancellato = loInternet.ReplaceASPCaratteriSpeciali(lsCancellato)

                                    lsServizi = RitornaValore("Servizi", lsPagina)
                                    lsServizi = System.Net.WebUtility.HtmlDecode(lsServizi)
                                    lsServizi = loInternet.ReplaceASPCaratteriSpeciali(lsServizi)

                                    lsUsername = RitornaValore("User", lsPagina)
                                    lsUsername = System.Net.WebUtility.HtmlDecode(lsUsername)
                                    lsUsername = loInternet.ReplaceASPCaratteriSpeciali(lsUsername)

                                    lsPassword = RitornaValore("Password", lsPagina)
                                    lsPassword = System.Net.WebUtility.HtmlDecode(lsPassword)
                                    lsPassword = loInternet.ReplaceASPCaratteriSpeciali(lsPassword)

                                    lsCollaboratoreVedente = RitornaValore("CollaboratoreVedente", lsPagina)
                                    lsCollaboratoreVedente = System.Net.WebUtility.HtmlDecode(lsCollaboratoreVedente)
                                    lsCollaboratoreVedente = loInternet.ReplaceASPCaratteriSpeciali(lsCollaboratoreVedente)

                                    lsGenitore = RitornaValore("Genitore", lsPagina)
                                    lsGenitore = System.Net.WebUtility.HtmlDecode(lsGenitore)
                                    lsGenitore = loInternet.ReplaceASPCaratteriSpeciali(lsGenitore)

                                    lsCertificato = RitornaValore("Certificato", lsPagina)
                                    lsCertificato = System.Net.WebUtility.HtmlDecode(lsCertificato)
                                    lsCertificato = loInternet.ReplaceASPCaratteriSpeciali(lsCertificato)

                                    lsGasAbilitato = RitornaValore("GASAbilitato", lsPagina)
                                    lsGasAbilitato = System.Net.WebUtility.HtmlDecode(lsGasAbilitato)
                                    lsGasAbilitato = loInternet.ReplaceASPCaratteriSpeciali(lsGasAbilitato)

                                    lsWGLivello = RitornaValore("WGLivello", lsPagina)
                                    lsWGLivello = System.Net.WebUtility.HtmlDecode(lsWGLivello)
                                    lsWGLivello = loInternet.ReplaceASPCaratteriSpeciali(lsWGLivello)

                                    lsBloccato = RitornaValore("Bloccato", lsPagina)
                                    lsBloccato = System.Net.WebUtility.HtmlDecode(lsBloccato)
                                    lsBloccato = loInternet.ReplaceASPCaratteriSpeciali(lsBloccato)

                                    lsDeceduto = RitornaValore("Deceduto", lsPagina)
                                    lsDeceduto = System.Net.WebUtility.HtmlDecode(lsDeceduto)
                                    lsDeceduto = loInternet.ReplaceASPCaratteriSpeciali(lsDeceduto)

                                    lsDataDecesso = RitornaValore("DataDecesso", lsPagina)
                                    If lsDataDecesso <> "" Then
                                        lsDataDecesso = Replace(lsDataDecesso, "/", "|")
                                        lsDataDecesso = Replace(lsDataDecesso, "\", "|")
                                    End If
                                    lsDataDecesso = System.Net.WebUtility.HtmlDecode(lsDataDecesso)
                                    lsDataDecesso = loInternet.ReplaceASPCaratteriSpeciali(lsDataDecesso)

                                    lsCognomeResponsabile = RitornaValore("CognomeResponsabile", lsPagina)
                                    lsCognomeResponsabile = System.Net.WebUtility.HtmlDecode(lsCognomeResponsabile)
                                    lsCognomeResponsabile = loInternet.ReplaceASPCaratteriSpeciali(lsCognomeResponsabile)

                                    lsNomeResponsabile = RitornaValore("NomeResponsabile", lsPagina)
                                    lsNomeResponsabile = System.Net.WebUtility.HtmlDecode(lsNomeResponsabile)
                                    lsNomeResponsabile = loInternet.ReplaceASPCaratteriSpeciali(lsNomeResponsabile)

                                    lsCodiceFiscale = RitornaValore("CodiceFiscale", lsPagina)
                                    lsCodiceFiscale = System.Net.WebUtility.HtmlDecode(lsCodiceFiscale)
                                    lsCodiceFiscale = loInternet.ReplaceASPCaratteriSpeciali(lsCodiceFiscale)

                                    ' Import request. It sends the decoded and re-encoded profile,
                                    ' together with SystemSerialNumber(), to the first site's
                                    ' TGImportUtente page. The answer replaces lsPagina, so the
                                    ' profile page text is no longer available after this call.
                                    lsPagina = loInternet.CodicePaginaHTML("http://www.vendor.example/TGImportUtente.asp?" _
                                                                           & "TipoUtente=" & lsTipoUtente _
                                                                           & "&Cognome=" & lsCognome _
                                                                           & "&Nome=" & lsNome _
                                                                           & "&DataNascita=" & lsDataNascita _
                                                                           & "&LuogoNascita=" & lsLuogoNascita _
                                                                           & "&Nazione=" & lsNazione _
                                                                           & "&Comune=" & lsComune _
                                                                           & "&Provincia=" & lsProvincia _
                                                                           & "&CAP=" & lsCap _
                                                                           & "&Indirizzo=" & lsIndirizzo _
                                                                           & "&EMail=" & lsEmail _
                                                                           & "&Skype=" & lsSkype _
                                                                           & "&Telefono1=" & lsTelefono1 _
                                                                           & "&Telefono2=" & lsTelefono2 _
                                                                           & "&Cancellato=" & lsCancellato _
                                                                           & "&Servizi=" & lsServizi _
                                                                           & "&User=" & lsUsername _
                                                                           & "&Password=" & lsPassword _
                                                                           & "&Genitore=" & lsGenitore _
                                                                           & "&Certificato=" & lsCertificato _
                                                                           & "&GASAbilitato=" & lsGasAbilitato _
                                                                           & "&Bloccato=" & lsBloccato _
                                                                           & "&Deceduto=" & lsDeceduto _
                                                                           & "&DataDecesso=" & lsDataDecesso _
                                                                           & "&CognomeResponsabile=" & lsCognomeResponsabile _
                                                                           & "&NomeResponsabile=" & lsNomeResponsabile _
                                                                           & "&CodiceFiscale=" & lsCodiceFiscale _
                                                                           & "&MotherboardSerialNumber=" & SystemSerialNumber())

                                    ' Unlike inside the verification loop, a missing connection
                                    ' here ends at NonValido. After this notice the invalid-user
                                    ' text is shown as well, in the same MessageBox still held by
                                    ' loMessaggio, and then the identifier question follows.
                                    If lsPagina = "NoLineaInternet" Then
                                        loMessaggio = New MessageBox
                                        lsMessaggio = TGStringhe.Traduzioni("nonestatatrovataconnessioneinternet")
                                        loMessaggio.SOLVILIN.TGSintesiVocale.ing.Dock = Me.SOLVILIN.TGPosizioneIngranditore
                                        loMessaggio.SOLVILIN.TGSintesiVocale.ing.Visible = Not Me.SOLVILIN.TGIngranditoreDisattivato
                                        moForm(miIndiceFormCorrente).SOLVILIN.TGSintesiVocale.ing.Visible = False
                                        loMessaggio.SOLVILIN.TGSintesiVocale.ing.Height = Me.SOLVILIN.TGHeightIngranditore
                                        loMessaggio.SOLVILIN.TGSintesiVocale.ing.GrandezzaCaratteri(Me.SOLVILIN.TGDimensioneCaratteriIngranditore)
                                        loMessaggio.SOLVILIN.TGSintesiVocale.ing.ColoreCaratteri(Me.SOLVILIN.ConvertiColore(Me.SOLVILIN.TGColoreDelleLettereIngranditore))
                                        loMessaggio.SOLVILIN.TGSintesiVocale.ing.ColoreSfondo(Me.SOLVILIN.ConvertiColore(Me.SOLVILIN.TGColoreDelloSfondoIngranditore))
                                        moPictureBoxIngranditore.Controls.Add(loMessaggio.SOLVILIN.TGSintesiVocale.ing)
                                        ingranditore = loMessaggio.SOLVILIN.TGSintesiVocale.ing
                                        loMessaggio.Chiama(lsMessaggio, MessageBox.Bottoni.Ok, True, "")
                                        mbNoKeyUp = True
                                        AddHandler ingranditore.GotFocus, AddressOf IngranditoreGotFocus
                                        AddHandler ingranditore.Resize, AddressOf IngranditoreResize
                                        moPictureBoxIngranditore.Controls.Remove(loMessaggio.SOLVILIN.TGSintesiVocale.ing)
                                        moForm(miIndiceFormCorrente).SOLVILIN.TGSintesiVocale.ing.Visible = Not Me.SOLVILIN.TGIngranditoreDisattivato
                                        mbNoKeyUp = False
                                        GoTo NonValido
                                    End If

                                    ' From here on lsValoreRitorno holds the import's answer.
                                    ' Verifica compares that answer with "LicenzeMaxUser" and
                                    ' "True" as exact strings.
                                    lsValoreRitorno = RitornaValore("", lsPagina)
                                End If

' Verifica is reached in three ways: from the first page's shortcut, from the import above, or
' with a False answer from the second page. The comparisons below are exact text matches. So a
' shortcut answer that CBool accepted as True but that reads, for example, "1" is not "True" and
' goes to NonValido.
Verifica:
                                ' A fresh box is created here so that the Else branch's jump to
                                ' NonValido has one to show.
                                loMessaggio = New MessageBox

                                ' "LicenzeMaxUser" does nothing in this branch and falls to the
                                ' checks below. Those checks read lsPagina, which still holds the
                                ' import's answer, so they show the maximum-users notice and leave
                                ' the loop.
                                If lsValoreRitorno = "LicenzeMaxUser" Then

                                ElseIf lsValoreRitorno = "True" Then

                                    ' Licence-only request with the identifier from the login form
                                    ' and the machine serial. Its answer in lsPagina is what the
                                    ' two licence checks below read.
                                    lsPagina = loInternet.CodicePaginaHTML("http://www.vendor.example/TGImportUtente.asp?User=" & laValori(0) & "&MotherboardSerialNumber=" & SystemSerialNumber() & "&SoloLicenze=True")
                                    If lsPagina = "NoLineaInternet" Then
                                        loMessaggio = New MessageBox
                                        lsMessaggio = TGStringhe.Traduzioni("nonestatatrovataconnessioneinternet")
                                        loMessaggio.SOLVILIN.TGSintesiVocale.ing.Dock = Me.SOLVILIN.TGPosizioneIngranditore
                                        loMessaggio.SOLVILIN.TGSintesiVocale.ing.Visible = Not Me.SOLVILIN.TGIngranditoreDisattivato
                                        moForm(miIndiceFormCorrente).SOLVILIN.TGSintesiVocale.ing.Visible = False
                                        loMessaggio.SOLVILIN.TGSintesiVocale.ing.Height = Me.SOLVILIN.TGHeightIngranditore
                                        loMessaggio.SOLVILIN.TGSintesiVocale.ing.GrandezzaCaratteri(Me.SOLVILIN.TGDimensioneCaratteriIngranditore)
                                        loMessaggio.SOLVILIN.TGSintesiVocale.ing.ColoreCaratteri(Me.SOLVILIN.ConvertiColore(Me.SOLVILIN.TGColoreDelleLettereIngranditore))
                                        loMessaggio.SOLVILIN.TGSintesiVocale.ing.ColoreSfondo(Me.SOLVILIN.ConvertiColore(Me.SOLVILIN.TGColoreDelloSfondoIngranditore))
                                        moPictureBoxIngranditore.Controls.Add(loMessaggio.SOLVILIN.TGSintesiVocale.ing)
                                        ingranditore = loMessaggio.SOLVILIN.TGSintesiVocale.ing
                                        loMessaggio.Chiama(lsMessaggio, MessageBox.Bottoni.Ok, True, "")
                                        mbNoKeyUp = True
                                        AddHandler ingranditore.GotFocus, AddressOf IngranditoreGotFocus
                                        AddHandler ingranditore.Resize, AddressOf IngranditoreResize
                                        moPictureBoxIngranditore.Controls.Remove(loMessaggio.SOLVILIN.TGSintesiVocale.ing)
                                        moForm(miIndiceFormCorrente).SOLVILIN.TGSintesiVocale.ing.Visible = Not Me.SOLVILIN.TGIngranditoreDisattivato
                                        mbNoKeyUp = False
                                        GoTo NonValido
                                    End If

                                Else
                                    GoTo NonValido
                                End If

                                ' Either licence limit shows its notice through MessaggeBoxMivaTro
                                ' and leaves the loop without writing anything to ABILITAZIONE.
                                If RitornaValore("", lsPagina) = "LicenzeMaxInstall" Then
                                    MessaggeBoxMivaTro("attenzionenumeromassimoinstallazioni", False, "", "")
                                    Exit Do
                                End If
                                If RitornaValore("", lsPagina) = "LicenzeMaxUser" Then
                                    MessaggeBoxMivaTro("attenzionenumeromassimoutilizzatori", False, "", "")
                                    Exit Do
                                End If

                                ' Cleared so that MostraEsito loads the menu instead of returning
                                ' to the identifier question.
                                lbUtenteNonValido = False
                                Call TGDataBase.ApriConnessione(Me.SOLVILIN.PathPrincipale & "\DataBase\Impostazioni.mdb")
                                ' Records this machine's serial with VERIFICATO True in
                                ' Impostazioni.mdb. The registration branch writes the same row
                                ' when it succeeds.
                                lsSql = "Insert Into ABILITAZIONE ( MOTHERBOARDSERIALNUMBER, VERIFICATO) values ('" & SystemSerialNumber() & "',True)"
                                Call TGDataBase.Command(lsSql)
                                Call TGDataBase.ChiudiConnessione()

                                ' The success text contains the placeholders ###COGNOME### and
                                ' ###NOME###. RemoveASPCaratteriSpeciali is applied to each name
                                ' before it is put in place of its placeholder.
                                lsMessaggio = TGStringhe.Traduzioni("latuaiscrizioneestatacompletata")
                                lsMessaggio = Replace(lsMessaggio, "###COGNOME###", loInternet.RemoveASPCaratteriSpeciali(lsCognome))
                                ' With a blank name the placeholder is removed together with the
                                ' space in front of it. A template ending in "###COGNOME###
                                ' ###NOME###" therefore ends with the surname and no trailing
                                ' space.
                                If Trim(lsNome) = "" Then
                                    lsMessaggio = Replace(lsMessaggio, " ###NOME###", "")
                                Else
                                    lsMessaggio = Replace(lsMessaggio, "###NOME###", loInternet.RemoveASPCaratteriSpeciali(lsNome))
                                End If
                                ' The success text is shown by the shared code at MostraEsito.
                                ' Because lbUtenteNonValido is False there, the menu is loaded
                                ' afterwards.
                                GoTo MostraEsito

                            ' Registration is a form loop. It ends through Exit Do only after
                            ' matching passwords. Each failed check shows a notice and reopens the
                            ' form, a blank form goes back to the identifier question, and a
                            ' missing connection goes to NonValido.
                            Case MessageBox.Valori.No

                                Do
                                    loCampi = New Campi
                                    ' Turns the stored answer of the type field into the index to
                                    ' preselect. Empty or "0" gives "0"; otherwise one is
                                    ' subtracted, so a stored "1" preselects index 0. The Integer
                                    ' result is stored back as text.
                                    If Trim(lsTipoUtenteScheda) = "" Or lsTipoUtenteScheda = "0" Then
                                        lsTipoUtenteScheda = "0"
                                    Else
                                        lsTipoUtenteScheda = CInt(lsTipoUtenteScheda) - 1
                                    End If
                                    ' The type field's only option, written as label|description
                                    ' and passed to Aggiungi as its list.
                                    loLista = New System.Windows.Forms.ListBox
                                    loLista.Items.Add(TGStringhe.Traduzioni("persona") & "|" & TGStringhe.Traduzioni("personafisicacheusailprogramma"))
                                    loCampi.Aggiungi(TGStringhe.Traduzioni("tipodiutente") & ":", Campi.Tipo.Menu, 0, "tipodiutente", "", lsTipoUtenteScheda, False, loLista)
                                    loCampi.Aggiungi(TGStringhe.Traduzioni("cognome") & ":", Campi.Tipo.Testo, 50, "cognome", TGStringhe.Traduzioni("scriviiltuocognome"), lsCognomeScheda, True, Nothing)
                                    loCampi.Aggiungi(TGStringhe.Traduzioni("nome") & ":", Campi.Tipo.Testo, 30, "nome", TGStringhe.Traduzioni("scriviiltuonome"), lsNomeScheda, True, Nothing)
                                    loCampi.Aggiungi(TGStringhe.Traduzioni("codicefiscale") & ":", Campi.Tipo.Testo, 16, "codicefiscale", TGStringhe.Traduzioni("scriviiltuocodicefiscale"), lsCodiceFiscaleScheda, True, Nothing)
                                    ' Dates are kept with "|" and shown with "/". The answer is
                                    ' converted back to "|" when it is stored below.
                                    loCampi.Aggiungi(TGStringhe.Traduzioni("datadinascita") & ":", Campi.Tipo.Data, 0, "datadinascita", TGStringhe.Traduzioni("latuadatadinascita"), Replace(lsDataNascitaScheda, "|", "/"), True, Nothing)
                                    loCampi.Aggiungi(TGStringhe.Traduzioni("luogodinascita") & ":", Campi.Tipo.Testo, 50, "luogodinascita", TGStringhe.Traduzioni("localitaincuiseinato"), lsLuogoNascitaScheda, True, Nothing)
                                    loCampi.Aggiungi(TGStringhe.Traduzioni("nazione") & ":", Campi.Tipo.Testo, 30, "nazione", TGStringhe.Traduzioni("nazioneincuivivi"), lsNazioneScheda, True, Nothing)
                                    loCampi.Aggiungi(TGStringhe.Traduzioni("comune") & ":", Campi.Tipo.Testo, 30, "comune", TGStringhe.Traduzioni("comuneincuivivi"), lsComuneScheda, True, Nothing)
                                    loCampi.Aggiungi(TGStringhe.Traduzioni("provincia") & ":", Campi.Tipo.Testo, 30, "provincia", TGStringhe.Traduzioni("provinciaincuivivi"), lsProvinciaScheda, True, Nothing)
                                    loCampi.Aggiungi(TGStringhe.Traduzioni("cap") & ":", Campi.Tipo.Testo, 5, "cap", TGStringhe.Traduzioni("codicediavviamento"), lsCapScheda, True, Nothing)
                                    loCampi.Aggiungi(TGStringhe.Traduzioni("indirizzo") & ":", Campi.Tipo.Testo, 100, "indirizzo", TGStringhe.Traduzioni("viaenumerocivico"), lsIndirizzoScheda, True, Nothing)
                                    loCampi.Aggiungi(TGStringhe.Traduzioni("email") & ":", Campi.Tipo.Testo, 50, "email", TGStringhe.Traduzioni("iltuoindirizzodiposta"), lsEmailScheda, False, Nothing)
                                    loCampi.Aggiungi(TGStringhe.Traduzioni("contattoskype") & ":", Campi.Tipo.Testo, 50, "contattoskype", TGStringhe.Traduzioni("identificativoskype"), lsSkypeScheda, False, Nothing)
                                    loCampi.Aggiungi(TGStringhe.Traduzioni("telefono") & ":", Campi.Tipo.Testo, 30, "telefono", TGStringhe.Traduzioni("untuonomeroditelefono"), lsTelefono1Scheda, False, Nothing)
                                    loCampi.Aggiungi(TGStringhe.Traduzioni("cellulare") & ":", Campi.Tipo.Testo, 30, "cellulare", TGStringhe.Traduzioni("untuonomerodicellulare"), lsTelefono2Scheda, False, Nothing)
                                    loCampi.Aggiungi(TGStringhe.Traduzioni("identificativo") & ":", Campi.Tipo.Testo, 30, "identificativo", TGStringhe.Traduzioni("scegliunnomeutente"), lsUsernameScheda, True, Nothing)
                                    ' The password field starts empty on every pass. After a
                                    ' rejection the user types the password again, while the other
                                    ' fields keep their earlier answers.
                                    loCampi.Aggiungi(TGStringhe.Traduzioni("password") & ":", Campi.Tipo.Password, 50, "password", TGStringhe.Traduzioni("scegliunapassword"), "", True, Nothing)
                                    loCampi.SOLVILIN.TGSintesiVocale.ing.Height = moForm(miIndiceFormCorrente).SOLVILIN.TGSintesiVocale.ing.Height
                                    moPictureBoxIngranditore.Controls.Remove(moForm(miIndiceFormCorrente).SOLVILIN.TGSintesiVocale.ing)
                                    loCampi.SOLVILIN.TGSintesiVocale.ing.Dock = Me.SOLVILIN.TGPosizioneIngranditore
                                    loCampi.SOLVILIN.TGSintesiVocale.ing.Visible = Not Me.SOLVILIN.TGIngranditoreDisattivato
                                    moForm(miIndiceFormCorrente).SOLVILIN.TGSintesiVocale.ing.Visible = Not Me.SOLVILIN.TGIngranditoreDisattivato
                                    loCampi.SOLVILIN.TGSintesiVocale.ing.Height = Me.SOLVILIN.TGHeightIngranditore
                                    loCampi.SOLVILIN.TGSintesiVocale.ing.GrandezzaCaratteri(Me.SOLVILIN.TGDimensioneCaratteriIngranditore)
                                    loCampi.SOLVILIN.TGSintesiVocale.ing.ColoreCaratteri(Me.SOLVILIN.ConvertiColore(Me.SOLVILIN.TGColoreDelleLettereIngranditore))
                                    loCampi.SOLVILIN.TGSintesiVocale.ing.ColoreSfondo(Me.SOLVILIN.ConvertiColore(Me.SOLVILIN.TGColoreDelloSfondoIngranditore))
                                    moPictureBoxIngranditore.Controls.Add(loCampi.SOLVILIN.TGSintesiVocale.ing)
                                    ingranditore = loCampi.SOLVILIN.TGSintesiVocale.ing

                                    ' The answers come back in the order of the Aggiungi calls,
                                    ' indices 0 to 16. This is also the order of the assignments
                                    ' to the ...Scheda variables below: index 4 is the date, 15
                                    ' the identifier and 16 the password.
                                    laValoriScheda = loCampi.Chiama(TGStringhe.Traduzioni("creaunanuovascheda"))
                                    mbNoKeyUp = True
                                    AddHandler ingranditore.GotFocus, AddressOf IngranditoreGotFocus
                                    AddHandler ingranditore.Resize, AddressOf IngranditoreResize
                                    moPictureBoxIngranditore.Controls.Remove(loCampi.SOLVILIN.TGSintesiVocale.ing)
                                    moPictureBoxIngranditore.Controls.Add(moForm(miIndiceFormCorrente).SOLVILIN.TGSintesiVocale.ing)
                                    moForm(miIndiceFormCorrente).SOLVILIN.TGSintesiVocale.ing.Visible = Not Me.SOLVILIN.TGIngranditoreDisattivato
                                    mbNoKeyUp = False

                                    ' The blank-form check covers indices 1 to UBound-1, which
                                    ' with 17 answers means 1 to 15. The type at index 0 and the
                                    ' password at the last index are left out. A form with only a
                                    ' password typed therefore still counts as blank and returns
                                    ' to the identifier question.
                                    lnRetePresente = True
                                    For lnI = 1 To UBound(laValoriScheda) - 1
                                        If Trim(laValoriScheda(lnI)) <> "" Then
                                            lnRetePresente = False
                                            Exit For
                                        End If
                                    Next

                                    If lnRetePresente = True Then GoTo Identificativo

                                    loInternetScheda = New Internet

                                    ' Stores the answers, so that a rejected form reopens with
                                    ' them. The date is converted back to the "|" form here.
                                    lsTipoUtenteScheda = laValoriScheda(0)
                                    lsCognomeScheda = laValoriScheda(1)
                                    lsNomeScheda = laValoriScheda(2)
                                    lsCodiceFiscaleScheda = laValoriScheda(3)
                                    lsDataNascitaScheda = Replace(laValoriScheda(4), "/", "|")
                                    lsLuogoNascitaScheda = laValoriScheda(5)
                                    lsNazioneScheda = laValoriScheda(6)
                                    lsComuneScheda = laValoriScheda(7)
                                    lsProvinciaScheda = laValoriScheda(8)
                                    lsCapScheda = laValoriScheda(9)
                                    lsIndirizzoScheda = laValoriScheda(10)
                                    lsEmailScheda = laValoriScheda(11)
                                    lsSkypeScheda = laValoriScheda(12)
                                    lsTelefono1Scheda = laValoriScheda(13)
                                    lsTelefono2Scheda = laValoriScheda(14)
                                    lsUsernameScheda = laValoriScheda(15)
                                    lsPasswordScheda = laValoriScheda(16)

                                    ' Identifier and password need at least 3 characters each.
                                    ' When both are too short, only the identifier notice is
                                    ' shown. Either way the loop reopens the form with the stored
                                    ' answers.
                                    If Len(lsUsernameScheda) < 3 Or Len(lsPasswordScheda) < 3 Then
                                        loMessaggio = New MessageBox

                                        If Len(lsUsernameScheda) < 3 Then
                                            lsMessaggio = TGStringhe.Traduzioni("attenzioneidentificativo3caratteri")
                                        Else
                                            lsMessaggio = TGStringhe.Traduzioni("attenzionepassword3caratteri")
                                        End If
                                        loMessaggio.SOLVILIN.TGSintesiVocale.ing.Dock = Me.SOLVILIN.TGPosizioneIngranditore
                                        loMessaggio.SOLVILIN.TGSintesiVocale.ing.Visible = Not Me.SOLVILIN.TGIngranditoreDisattivato
                                        moForm(miIndiceFormCorrente).SOLVILIN.TGSintesiVocale.ing.Visible = False
                                        loMessaggio.SOLVILIN.TGSintesiVocale.ing.Height = Me.SOLVILIN.TGHeightIngranditore
                                        loMessaggio.SOLVILIN.TGSintesiVocale.ing.GrandezzaCaratteri(Me.SOLVILIN.TGDimensioneCaratteriIngranditore)
                                        loMessaggio.SOLVILIN.TGSintesiVocale.ing.ColoreCaratteri(Me.SOLVILIN.ConvertiColore(Me.SOLVILIN.TGColoreDelleLettereIngranditore))
                                        loMessaggio.SOLVILIN.TGSintesiVocale.ing.ColoreSfondo(Me.SOLVILIN.ConvertiColore(Me.SOLVILIN.TGColoreDelloSfondoIngranditore))
                                        moPictureBoxIngranditore.Controls.Add(loMessaggio.SOLVILIN.TGSintesiVocale.ing)
                                        ingranditore = loMessaggio.SOLVILIN.TGSintesiVocale.ing
                                        loMessaggio.Chiama(lsMessaggio, MessageBox.Bottoni.Ok, True, "")
                                        mbNoKeyUp = True
                                        AddHandler ingranditore.GotFocus, AddressOf IngranditoreGotFocus
                                        AddHandler ingranditore.Resize, AddressOf IngranditoreResize
                                        moPictureBoxIngranditore.Controls.Remove(loMessaggio.SOLVILIN.TGSintesiVocale.ing)
                                        moForm(miIndiceFormCorrente).SOLVILIN.TGSintesiVocale.ing.Visible = Not Me.SOLVILIN.TGIngranditoreDisattivato
                                        mbNoKeyUp = False
                                    Else
                                        ' Existence check in two passes: first the page on the
                                        ' second verification site, then the one on the first
                                        ' site. Each pass overwrites lsPaginaScheda, so the answer
                                        ' evaluated afterwards comes from the last page asked. A
                                        ' missing connection on either pass ends at NonValido.
                                        lsUrl = "http://www.partner.example/tgsocioesistente.asp?u="
                                        Do
                                            lsPaginaScheda = loInternetScheda.CodicePaginaHTML(lsUrl & lsUsernameScheda)
                                            If lsPaginaScheda = "NoLineaInternet" Then
                                                loMessaggio = New MessageBox
                                                lsMessaggio = TGStringhe.Traduzioni("nonestatatrovataconnessioneinternet")
                                                loMessaggio.SOLVILIN.TGSintesiVocale.ing.Dock = Me.SOLVILIN.TGPosizioneIngranditore
                                                loMessaggio.SOLVILIN.TGSintesiVocale.ing.Visible = Not Me.SOLVILIN.TGIngranditoreDisattivato
                                                moForm(miIndiceFormCorrente).SOLVILIN.TGSintesiVocale.ing.Visible = False
                                                loMessaggio.SOLVILIN.TGSintesiVocale.ing.Height = Me.SOLVILIN.TGHeightIngranditore
                                                loMessaggio.SOLVILIN.TGSintesiVocale.ing.GrandezzaCaratteri(Me.SOLVILIN.TGDimensioneCaratteriIngranditore)
                                                loMessaggio.SOLVILIN.TGSintesiVocale.ing.ColoreCaratteri(Me.SOLVILIN.ConvertiColore(Me.SOLVILIN.TGColoreDelleLettereIngranditore))
                                                loMessaggio.SOLVILIN.TGSintesiVocale.ing.ColoreSfondo(Me.SOLVILIN.ConvertiColore(Me.SOLVILIN.TGColoreDelloSfondoIngranditore))
                                                moPictureBoxIngranditore.Controls.Add(loMessaggio.SOLVILIN.TGSintesiVocale.ing)
                                                ingranditore = loMessaggio.SOLVILIN.TGSintesiVocale.ing
                                                loMessaggio.Chiama(lsMessaggio, MessageBox.Bottoni.Ok, True, "")
                                                mbNoKeyUp = True
                                                AddHandler ingranditore.GotFocus, AddressOf IngranditoreGotFocus
                                                AddHandler ingranditore.Resize, AddressOf IngranditoreResize
                                                moPictureBoxIngranditore.Controls.Remove(loMessaggio.SOLVILIN.TGSintesiVocale.ing)
                                                moForm(miIndiceFormCorrente).SOLVILIN.TGSintesiVocale.ing.Visible = Not Me.SOLVILIN.TGIngranditoreDisattivato
                                                mbNoKeyUp = False
                                                ' Fresh box for NonValido to show its text in,
                                                ' because the notice above has already used
                                                ' loMessaggio.
                                                loMessaggio = New MessageBox
                                                GoTo NonValido
                                            End If
                                            If lsUrl = "http://www.vendor.example/tgutenteesistente.asp?u=" Then
                                                Exit Do
                                            Else
                                                lsUrl = "http://www.vendor.example/tgutenteesistente.asp?u="
                                            End If
                                        Loop

                                        ' Main result of the existence page. When it converts to
                                        ' True the identifier is treated as already used. Text
                                        ' that is neither Boolean nor numeric makes CBool raise an
                                        ' InvalidCastException.
                                        lsIdentificativo = RitornaValore("", lsPaginaScheda)

                                        If CBool(lsIdentificativo) Then
                                            loMessaggio = New MessageBox
                                            lsMessaggio = TGStringhe.Traduzioni("identificativogiautilizzato")
                                            loMessaggio.SOLVILIN.TGSintesiVocale.ing.Dock = Me.SOLVILIN.TGPosizioneIngranditore
                                            loMessaggio.SOLVILIN.TGSintesiVocale.ing.Visible = Not Me.SOLVILIN.TGIngranditoreDisattivato
                                            moForm(miIndiceFormCorrente).SOLVILIN.TGSintesiVocale.ing.Visible = False
                                            loMessaggio.SOLVILIN.TGSintesiVocale.ing.Height = Me.SOLVILIN.TGHeightIngranditore
                                            loMessaggio.SOLVILIN.TGSintesiVocale.ing.GrandezzaCaratteri(Me.SOLVILIN.TGDimensioneCaratteriIngranditore)
                                            loMessaggio.SOLVILIN.TGSintesiVocale.ing.ColoreCaratteri(Me.SOLVILIN.ConvertiColore(Me.SOLVILIN.TGColoreDelleLettereIngranditore))
                                            loMessaggio.SOLVILIN.TGSintesiVocale.ing.ColoreSfondo(Me.SOLVILIN.ConvertiColore(Me.SOLVILIN.TGColoreDelloSfondoIngranditore))
                                            moPictureBoxIngranditore.Controls.Add(loMessaggio.SOLVILIN.TGSintesiVocale.ing)
                                            ingranditore = loMessaggio.SOLVILIN.TGSintesiVocale.ing
                                            loMessaggio.Chiama(lsMessaggio, MessageBox.Bottoni.Ok, True, "")
                                            mbNoKeyUp = True
                                            AddHandler ingranditore.GotFocus, AddressOf IngranditoreGotFocus
                                            AddHandler ingranditore.Resize, AddressOf IngranditoreResize
                                            moPictureBoxIngranditore.Controls.Remove(loMessaggio.SOLVILIN.TGSintesiVocale.ing)
                                            moForm(miIndiceFormCorrente).SOLVILIN.TGSintesiVocale.ing.Visible = Not Me.SOLVILIN.TGIngranditoreDisattivato
                                            mbNoKeyUp = False

                                        Else

                                            ' At least one way to reach the user is required:
                                            ' email, phone or mobile. If all three are blank, the
                                            ' form reopens after the notice.
                                            If Trim(lsEmailScheda) = "" And Trim(lsTelefono1Scheda) = "" And Trim(lsTelefono2Scheda) = "" Then
                                                loMessaggio = New MessageBox
                                                lsMessaggio = TGStringhe.Traduzioni("nonhaiscrittoemailotelefono")
                                                loMessaggio.SOLVILIN.TGSintesiVocale.ing.Dock = Me.SOLVILIN.TGPosizioneIngranditore
                                                loMessaggio.SOLVILIN.TGSintesiVocale.ing.Visible = Not Me.SOLVILIN.TGIngranditoreDisattivato
                                                moForm(miIndiceFormCorrente).SOLVILIN.TGSintesiVocale.ing.Visible = False
                                                loMessaggio.SOLVILIN.TGSintesiVocale.ing.Height = Me.SOLVILIN.TGHeightIngranditore
                                                loMessaggio.SOLVILIN.TGSintesiVocale.ing.GrandezzaCaratteri(Me.SOLVILIN.TGDimensioneCaratteriIngranditore)
                                                loMessaggio.SOLVILIN.TGSintesiVocale.ing.ColoreCaratteri(Me.SOLVILIN.ConvertiColore(Me.SOLVILIN.TGColoreDelleLettereIngranditore))
                                                loMessaggio.SOLVILIN.TGSintesiVocale.ing.ColoreSfondo(Me.SOLVILIN.ConvertiColore(Me.SOLVILIN.TGColoreDelloSfondoIngranditore))
                                                moPictureBoxIngranditore.Controls.Add(loMessaggio.SOLVILIN.TGSintesiVocale.ing)
                                                ingranditore = loMessaggio.SOLVILIN.TGSintesiVocale.ing
                                                loMessaggio.Chiama(lsMessaggio, MessageBox.Bottoni.Ok, True, "")
                                                mbNoKeyUp = True
                                                AddHandler ingranditore.GotFocus, AddressOf IngranditoreGotFocus
                                                AddHandler ingranditore.Resize, AddressOf IngranditoreResize
                                                moPictureBoxIngranditore.Controls.Remove(loMessaggio.SOLVILIN.TGSintesiVocale.ing)
                                                moForm(miIndiceFormCorrente).SOLVILIN.TGSintesiVocale.ing.Visible = Not Me.SOLVILIN.TGIngranditoreDisattivato
                                                mbNoKeyUp = False

                                            Else

                                                ' Second, one-field form that asks for the password
                                                ' again. Its only answer, at index 0, replaces
                                                ' laValoriScheda, which is no longer needed because
                                                ' the answers are already stored.
                                                loCampi = New Campi
                                                loCampi.Aggiungi(TGStringhe.Traduzioni("riscrivilaparolachiave") & ":", Campi.Tipo.Password, 50, "password", TGStringhe.Traduzioni("deviscriverenuovamentelastessapassword"), "", True, Nothing)
                                                loCampi.SOLVILIN.TGSintesiVocale.ing.Height = moForm(miIndiceFormCorrente).SOLVILIN.TGSintesiVocale.ing.Height
                                                moPictureBoxIngranditore.Controls.Remove(moForm(miIndiceFormCorrente).SOLVILIN.TGSintesiVocale.ing)
                                                loCampi.SOLVILIN.TGSintesiVocale.ing.Dock = Me.SOLVILIN.TGPosizioneIngranditore
                                                loCampi.SOLVILIN.TGSintesiVocale.ing.Visible = Not Me.SOLVILIN.TGIngranditoreDisattivato
                                                moForm(miIndiceFormCorrente).SOLVILIN.TGSintesiVocale.ing.Visible = Not Me.SOLVILIN.TGIngranditoreDisattivato
                                                loCampi.SOLVILIN.TGSintesiVocale.ing.Height = Me.SOLVILIN.TGHeightIngranditore
                                                loCampi.SOLVILIN.TGSintesiVocale.ing.GrandezzaCaratteri(Me.SOLVILIN.TGDimensioneCaratteriIngranditore)
                                                loCampi.SOLVILIN.TGSintesiVocale.ing.ColoreCaratteri(Me.SOLVILIN.ConvertiColore(Me.SOLVILIN.TGColoreDelleLettereIngranditore))
                                                loCampi.SOLVILIN.TGSintesiVocale.ing.ColoreSfondo(Me.SOLVILIN.ConvertiColore(Me.SOLVILIN.TGColoreDelloSfondoIngranditore))
                                                moPictureBoxIngranditore.Controls.Add(loCampi.SOLVILIN.TGSintesiVocale.ing)
                                                ingranditore = loCampi.SOLVILIN.TGSintesiVocale.ing
                                                laValoriScheda = loCampi.Chiama("")
                                                mbNoKeyUp = True
                                                AddHandler ingranditore.GotFocus, AddressOf IngranditoreGotFocus
                                                AddHandler ingranditore.Resize, AddressOf IngranditoreResize
                                                moPictureBoxIngranditore.Controls.Remove(loCampi.SOLVILIN.TGSintesiVocale.ing)
                                                moPictureBoxIngranditore.Controls.Add(moForm(miIndiceFormCorrente).SOLVILIN.TGSintesiVocale.ing)
                                                moForm(miIndiceFormCorrente).SOLVILIN.TGSintesiVocale.ing.Visible = Not Me.SOLVILIN.TGIngranditoreDisattivato
                                                mbNoKeyUp = False

                                                ' Compared with the password typed in the main form.
                                                ' A mismatch reopens the full form with the password
                                                ' field empty again, and a match leaves the loop to
                                                ' send the registration.
                                                If lsPasswordScheda <> laValoriScheda(0) Then
                                                    loMessaggio = New MessageBox
                                                    lsMessaggio = TGStringhe.Traduzioni("attenzionepasswordnoncoincidono")
                                                    loMessaggio.SOLVILIN.TGSintesiVocale.ing.Dock = Me.SOLVILIN.TGPosizioneIngranditore
                                                    loMessaggio.SOLVILIN.TGSintesiVocale.ing.Visible = Not Me.SOLVILIN.TGIngranditoreDisattivato
                                                    moForm(miIndiceFormCorrente).SOLVILIN.TGSintesiVocale.ing.Visible = False
                                                    loMessaggio.SOLVILIN.TGSintesiVocale.ing.Height = Me.SOLVILIN.TGHeightIngranditore
                                                    loMessaggio.SOLVILIN.TGSintesiVocale.ing.GrandezzaCaratteri(Me.SOLVILIN.TGDimensioneCaratteriIngranditore)
                                                    loMessaggio.SOLVILIN.TGSintesiVocale.ing.ColoreCaratteri(Me.SOLVILIN.ConvertiColore(Me.SOLVILIN.TGColoreDelleLettereIngranditore))
                                                    loMessaggio.SOLVILIN.TGSintesiVocale.ing.ColoreSfondo(Me.SOLVILIN.ConvertiColore(Me.SOLVILIN.TGColoreDelloSfondoIngranditore))
                                                    moPictureBoxIngranditore.Controls.Add(loMessaggio.SOLVILIN.TGSintesiVocale.ing)
                                                    ingranditore = loMessaggio.SOLVILIN.TGSintesiVocale.ing
                                                    loMessaggio.Chiama(lsMessaggio, MessageBox.Bottoni.Ok, True, "")
                                                    mbNoKeyUp = True
                                                    AddHandler ingranditore.GotFocus, AddressOf IngranditoreGotFocus
                                                    AddHandler ingranditore.Resize, AddressOf IngranditoreResize
                                                    moPictureBoxIngranditore.Controls.Remove(loMessaggio.SOLVILIN.TGSintesiVocale.ing)
                                                    moForm(miIndiceFormCorrente).SOLVILIN.TGSintesiVocale.ing.Visible = Not Me.SOLVILIN.TGIngranditoreDisattivato
                                                    mbNoKeyUp = False
                                                Else
                                                    Exit Do
                                                End If

                                            End If
                                        End If
                                    End If
                                Loop

                                ' Every answer goes through ReplaceASPCaratteriSpeciali before it
                                ' is concatenated into the import request. The stored ...Scheda
                                ' values are overwritten with the processed text.
                                lsTipoUtenteScheda = loInternetScheda.ReplaceASPCaratteriSpeciali(lsTipoUtenteScheda)
                                lsCognomeScheda = loInternetScheda.ReplaceASPCaratteriSpeciali(lsCognomeScheda)
                                lsNomeScheda = loInternetScheda.ReplaceASPCaratteriSpeciali(lsNomeScheda)
                                lsCodiceFiscaleScheda = loInternetScheda.ReplaceASPCaratteriSpeciali(lsCodiceFiscaleScheda)
                                lsDataNascitaScheda = loInternetScheda.ReplaceASPCaratteriSpeciali(lsDataNascitaScheda)
                                lsLuogoNascitaScheda = loInternetScheda.ReplaceASPCaratteriSpeciali(lsLuogoNascitaScheda)
                                lsNazioneScheda = loInternetScheda.ReplaceASPCaratteriSpeciali(lsNazioneScheda)
                                lsComuneScheda = loInternetScheda.ReplaceASPCaratteriSpeciali(lsComuneScheda)
                                lsProvinciaScheda = loInternetScheda.ReplaceASPCaratteriSpeciali(lsProvinciaScheda)
                                lsCapScheda = loInternetScheda.ReplaceASPCaratteriSpeciali(lsCapScheda)
                                lsIndirizzoScheda = loInternetScheda.ReplaceASPCaratteriSpeciali(lsIndirizzoScheda)
                                lsEmailScheda = loInternetScheda.ReplaceASPCaratteriSpeciali(lsEmailScheda)
                                lsSkypeScheda = loInternetScheda.ReplaceASPCaratteriSpeciali(lsSkypeScheda)
                                lsTelefono1Scheda = loInternetScheda.ReplaceASPCaratteriSpeciali(lsTelefono1Scheda)
                                lsTelefono2Scheda = loInternetScheda.ReplaceASPCaratteriSpeciali(lsTelefono2Scheda)
                                lsUsernameScheda = loInternetScheda.ReplaceASPCaratteriSpeciali(lsUsernameScheda)
                                lsPasswordScheda = loInternetScheda.ReplaceASPCaratteriSpeciali(lsPasswordScheda)

                                ' Registration request. It sends the form data and
                                ' SystemSerialNumber() to the first site's TGImportUtente page,
                                ' the same page the verification branch uses to copy a profile
                                ' across.
                                lsPaginaScheda = loInternetScheda.CodicePaginaHTML("http://www.vendor.example/TGImportUtente.asp?" _
                                                                                   & "TipoUtente=" & lsTipoUtenteScheda _
                                                                                   & "&Cognome=" & lsCognomeScheda _
                                                                                   & "&Nome=" & lsNomeScheda _
                                                                                   & "&CodiceFiscale=" & lsCodiceFiscaleScheda _
                                                                                   & "&DataNascita=" & lsDataNascitaScheda _
                                                                                   & "&LuogoNascita=" & lsLuogoNascitaScheda _
                                                                                   & "&Nazione=" & lsNazioneScheda _
                                                                                   & "&Comune=" & lsComuneScheda _
                                                                                   & "&Provincia=" & lsProvinciaScheda _
                                                                                   & "&CAP=" & lsCapScheda _
                                                                                   & "&Indirizzo=" & lsIndirizzoScheda _
                                                                                   & "&EMail=" & lsEmailScheda _
                                                                                   & "&Skype=" & lsSkypeScheda _
                                                                                   & "&Telefono1=" & lsTelefono1Scheda _
                                                                                   & "&Telefono2=" & lsTelefono2Scheda _
                                                                                   & "&User=" & lsUsernameScheda _
                                                                                   & "&Password=" & lsPasswordScheda _
                                                                                   & "&MotherboardSerialNumber=" & SystemSerialNumber())

                                ' A missing connection after a complete form shows two notices:
                                ' this one, then NonValido's invalid-user text in the fresh box
                                ' created below. The identifier question follows.
                                If lsPaginaScheda = "NoLineaInternet" Then
                                    loMessaggio = New MessageBox
                                    lsMessaggio = TGStringhe.Traduzioni("nonestatatrovataconnessioneinternet")
                                    loMessaggio.SOLVILIN.TGSintesiVocale.ing.Dock = Me.SOLVILIN.TGPosizioneIngranditore
                                    loMessaggio.SOLVILIN.TGSintesiVocale.ing.Visible = Not Me.SOLVILIN.TGIngranditoreDisattivato
                                    moForm(miIndiceFormCorrente).SOLVILIN.TGSintesiVocale.ing.Visible = False
                                    loMessaggio.SOLVILIN.TGSintesiVocale.ing.Height = Me.SOLVILIN.TGHeightIngranditore
                                    loMessaggio.SOLVILIN.TGSintesiVocale.ing.GrandezzaCaratteri(Me.SOLVILIN.TGDimensioneCaratteriIngranditore)
                                    loMessaggio.SOLVILIN.TGSintesiVocale.ing.ColoreCaratteri(Me.SOLVILIN.ConvertiColore(Me.SOLVILIN.TGColoreDelleLettereIngranditore))
                                    loMessaggio.SOLVILIN.TGSintesiVocale.ing.ColoreSfondo(Me.SOLVILIN.ConvertiColore(Me.SOLVILIN.TGColoreDelloSfondoIngranditore))
                                    moPictureBoxIngranditore.Controls.Add(loMessaggio.SOLVILIN.TGSintesiVocale.ing)
                                    ingranditore = loMessaggio.SOLVILIN.TGSintesiVocale.ing
                                    loMessaggio.Chiama(lsMessaggio, MessageBox.Bottoni.Ok, True, "")
                                    mbNoKeyUp = True
                                    AddHandler ingranditore.GotFocus, AddressOf IngranditoreGotFocus
                                    AddHandler ingranditore.Resize, AddressOf IngranditoreResize
                                    moPictureBoxIngranditore.Controls.Remove(loMessaggio.SOLVILIN.TGSintesiVocale.ing)
                                    moForm(miIndiceFormCorrente).SOLVILIN.TGSintesiVocale.ing.Visible = Not Me.SOLVILIN.TGIngranditoreDisattivato
                                    mbNoKeyUp = False

                                    loMessaggio = New MessageBox
                                    GoTo NonValido
                                End If

                                ' The import's main result. When it converts to True the machine
                                ' is recorded as enabled and the menu is loaded; otherwise the
                                ' failure notice ends the loop.
                                lsValoreRitorno = RitornaValore("", lsPaginaScheda)

                                loMessaggio = New MessageBox

                                If CBool(lsValoreRitorno) Then

                                    Call TGDataBase.ApriConnessione(Me.SOLVILIN.PathPrincipale & "\DataBase\Impostazioni.mdb")
                                    lsSql = "Insert Into ABILITAZIONE ( MOTHERBOARDSERIALNUMBER, VERIFICATO) values ('" & SystemSerialNumber() & "',True)"
                                    Call TGDataBase.Command(lsSql)
                                    Call TGDataBase.ChiudiConnessione()

                                    ' This success path shows its own box instead of going through
                                    ' MostraEsito. It then clears mbNoKeyUp and jumps to
                                    ' CaricaMenu with psIdMenu still "internet".
                                    loMessaggio = New MessageBox

                                    lsMessaggio = TGStringhe.Traduzioni("latuaiscrizioneestatacompletata")
                                    lsMessaggio = Replace(lsMessaggio, "###COGNOME###", loInternetScheda.RemoveASPCaratteriSpeciali(lsCognomeScheda))
                                    If Trim(lsNomeScheda) = "" Then
                                        lsMessaggio = Replace(lsMessaggio, " ###NOME###", "")
                                    Else
                                        lsMessaggio = Replace(lsMessaggio, "###NOME###", loInternetScheda.RemoveASPCaratteriSpeciali(lsNomeScheda))
                                    End If

                                    loMessaggio.SOLVILIN.TGSintesiVocale.ing.Dock = Me.SOLVILIN.TGPosizioneIngranditore
                                    loMessaggio.SOLVILIN.TGSintesiVocale.ing.Visible = Not Me.SOLVILIN.TGIngranditoreDisattivato
                                    moForm(miIndiceFormCorrente).SOLVILIN.TGSintesiVocale.ing.Visible = False
                                    loMessaggio.SOLVILIN.TGSintesiVocale.ing.Height = Me.SOLVILIN.TGHeightIngranditore
                                    loMessaggio.SOLVILIN.TGSintesiVocale.ing.GrandezzaCaratteri(Me.SOLVILIN.TGDimensioneCaratteriIngranditore)
                                    loMessaggio.SOLVILIN.TGSintesiVocale.ing.ColoreCaratteri(Me.SOLVILIN.ConvertiColore(Me.SOLVILIN.TGColoreDelleLettereIngranditore))
                                    loMessaggio.SOLVILIN.TGSintesiVocale.ing.ColoreSfondo(Me.SOLVILIN.ConvertiColore(Me.SOLVILIN.TGColoreDelloSfondoIngranditore))
                                    moPictureBoxIngranditore.Controls.Add(loMessaggio.SOLVILIN.TGSintesiVocale.ing)
                                    ingranditore = loMessaggio.SOLVILIN.TGSintesiVocale.ing
                                    loMessaggio.Chiama(lsMessaggio, MessageBox.Bottoni.Ok, True, "")
                                    mbNoKeyUp = True
                                    AddHandler ingranditore.GotFocus, AddressOf IngranditoreGotFocus
                                    AddHandler ingranditore.Resize, AddressOf IngranditoreResize
                                    moPictureBoxIngranditore.Controls.Remove(loMessaggio.SOLVILIN.TGSintesiVocale.ing)
                                    moForm(miIndiceFormCorrente).SOLVILIN.TGSintesiVocale.ing.Visible = Not Me.SOLVILIN.TGIngranditoreDisattivato
                                    mbNoKeyUp = False
                                    GoTo CaricaMenu
                                End If

                                ' Sending the form did not succeed. The notice is shown and the
                                ' loop ends at the re-read of the current menu.
                                MessaggeBoxMivaTro("trasmissioneschedanonriuscita", False, "", "")
                                Exit Do

                            ' Any answer other than Yes, No or Cancel to the identifier question
                            ' ends the flow.
                            Case Else
                                Exit Do
                        End Select

' Shared failure exit. It sets the flag and the invalid-user text, then falls into MostraEsito,
' which shows them in whatever MessageBox loMessaggio holds at that moment.
NonValido:
                        lbUtenteNonValido = True
                        lsMessaggio = TGStringhe.Traduzioni("utentenonvalidonomivatro")
' MostraEsito shows lsMessaggio, success or failure, with the standard dialog pattern.
' lbUtenteNonValido then chooses between returning to the identifier question and loading the
' menu.
MostraEsito:
                        loMessaggio.SOLVILIN.TGSintesiVocale.ing.Dock = Me.SOLVILIN.TGPosizioneIngranditore
                        loMessaggio.SOLVILIN.TGSintesiVocale.ing.Visible = Not Me.SOLVILIN.TGIngranditoreDisattivato
                        moForm(miIndiceFormCorrente).SOLVILIN.TGSintesiVocale.ing.Visible = False
                        loMessaggio.SOLVILIN.TGSintesiVocale.ing.Height = Me.SOLVILIN.TGHeightIngranditore
                        loMessaggio.SOLVILIN.TGSintesiVocale.ing.GrandezzaCaratteri(Me.SOLVILIN.TGDimensioneCaratteriIngranditore)
                        loMessaggio.SOLVILIN.TGSintesiVocale.ing.ColoreCaratteri(Me.SOLVILIN.ConvertiColore(Me.SOLVILIN.TGColoreDelleLettereIngranditore))
                        loMessaggio.SOLVILIN.TGSintesiVocale.ing.ColoreSfondo(Me.SOLVILIN.ConvertiColore(Me.SOLVILIN.TGColoreDelloSfondoIngranditore))
                        moPictureBoxIngranditore.Controls.Add(loMessaggio.SOLVILIN.TGSintesiVocale.ing)
                        ingranditore = loMessaggio.SOLVILIN.TGSintesiVocale.ing
                        loMessaggio.Chiama(lsMessaggio, MessageBox.Bottoni.Ok, True, "")
                        mbNoKeyUp = True
                        AddHandler ingranditore.GotFocus, AddressOf IngranditoreGotFocus
                        AddHandler ingranditore.Resize, AddressOf IngranditoreResize
                        moPictureBoxIngranditore.Controls.Remove(loMessaggio.SOLVILIN.TGSintesiVocale.ing)
                        moForm(miIndiceFormCorrente).SOLVILIN.TGSintesiVocale.ing.Visible = Not Me.SOLVILIN.TGIngranditoreDisattivato
                        ' For an invalid user, the flow goes back to the identifier question with
                        ' mbNoKeyUp still raised from the dialog just closed. Each dialog there
                        ' raises the flag again anyway.
                        If lbUtenteNonValido Then GoTo Identificativo
                        mbNoKeyUp = False
                        ' For a verified user, the menu named by psIdMenu is loaded; psIdMenu is
                        ' still "internet" at this point.
                        GoTo CaricaMenu
                    Loop

                    ' Reached after each Exit Do. The current menu is read aloud again, and
                    ' Application.DoEvents runs between checks until the voice's WaitUntilDone(10)
                    ' returns True. Only then is the selected entry spoken, so it follows the menu
                    ' reading.
                    moForm(miIndiceFormCorrente).LeggiMenu()
                    Do
                        Application.DoEvents()
                    Loop Until moForm(miIndiceFormCorrente).SOLVILIN.TGSintesiVocale.WaitUntilDone(10)

                    ' Speaking the selection takes four steps. First, the index of the selected
                    ' entry in the topmost list (UBound of TGMenu). Second, its reading text from
                    ' TGVociMenuLettura. Third, for Italian, a second text from ParoleSpeciali.
                    ' Fourth, Leggi with both texts. The same steps close many branches below.
                    lnPosizioneMenu = moForm(miIndiceFormCorrente).TGMenu(UBound(moForm(miIndiceFormCorrente).TGMenu)).SelectedIndex
                    If Me.SOLVILIN.TGLingua = "IT" Then lsVoceLetta = TGStringhe.ParoleSpeciali(moForm(miIndiceFormCorrente).TGVociMenuLettura(lnPosizioneMenu).ToString)
                    lsMessaggio = moForm(miIndiceFormCorrente).TGVociMenuLettura(lnPosizioneMenu).ToString
                    moForm(miIndiceFormCorrente).SOLVILIN.TGSintesiVocale.Leggi(lsMessaggio, lsVoceLetta, "", 0, 0, True)
                    mbNoKeyUp = False
                Else
                    ' The user is already enabled, so no questions are asked and the "internet"
                    ' menu is loaded directly.
                    mbNoKeyUp = False
                    GoTo CaricaMenu
                End If

            ' Menus whose entries are stored in MenuPrincipale.mdb. "internet" also ends here
            ' through GoTo CaricaMenu, and so do the two successful registration paths.
            Case "youtube", "ascoltoyoutube", "percentualedelbrano", "youtubelisteelenco", "gestionelista", "configurazione", "sintetizzatoredivoce", "schermo", "caratteriingranditi" _
                , "dimensioni", "altezzadellabarra", "coloriingranditi", "caratteriordinari", "coloriordinari", "posizioneingranditore"
CaricaMenu:
                Call TGDataBase.ApriConnessione(Me.SOLVILIN.PathPrincipale & "\DataBase\MenuPrincipale.mdb")
                ' Column names are built from the language code: with TGLingua "IT" this selects
                ' VOCEIT and, below, DESCRIZIONEIT. Each row gives IDVOCE (column 0), the entry
                ' text (column 1) and IDMENU (column 2), in NRORDINE order.
                lsSql = "Select VOCI.IDVOCE, VOCI.VOCE" & Me.SOLVILIN.TGLingua & ", VOCI.IDMENU From VOCI Where IDMENU='" & psIdMenu & "' Order By VOCI.NRORDINE Asc"
                loDataSetVoci = TGDataBase.Query(lsSql, "Voci")
                lsSql = "Select DESCRIZIONE" & Me.SOLVILIN.TGLingua & " From MENU Where IDMENU='" & psIdMenu & "'"
                loDataSetMenu = TGDataBase.Query(lsSql, "Menu")

                ' The window title is set only when a new menu is stacked. A refill keeps the
                ' current title.
                If Not pbSovrascrivi Then
                    If Me.SOLVILIN.TGLingua = "IT" Then
                        moForm(miIndiceFormCorrente).Text = TGStringhe.EliminaAccenti(TGStringhe.Traduzioni("menu"))
                    Else
                        moForm(miIndiceFormCorrente).Text = TGStringhe.Traduzioni("menu")
                    End If
                End If

                ' CreaMenu reads Rows(0) of both tables, so the id needs at least one VOCI row and
                ' one MENU row; with none, indexing the empty row collection raises an exception.
                ' Column 2 of the first entry is IDMENU, which equals psIdMenu.
                If Not pbSovrascrivi Then
                    Select Case psIdMenu
                        Case "ascoltoyoutube"
                            ' The listening menu's title gets the current video title after its
                            ' description.
                            moForm(miIndiceFormCorrente).CreaMenu(loDataSetVoci.Tables("Voci").Rows(0)(2).ToString, loDataSetMenu.Tables("Menu").Rows(0)(0).ToString & ": " & msYoutubeTitle, "MenuPrincipale", False, "")
                        Case "youtubelisteelenco", "gestionelista"
                            ' For list menus, ###NOMELISTA### becomes the list name in double
                            ' quotes. With msTitoloExtra set to Rock the title reads "Rock" in
                            ' quotes, and the quoted name is also passed to CreaMenu as its last
                            ' argument.
                            moForm(miIndiceFormCorrente).CreaMenu(loDataSetVoci.Tables("Voci").Rows(0)(2).ToString, Replace(loDataSetMenu.Tables("Menu").Rows(0)(0).ToString, "###NOMELISTA###", """" & msTitoloExtra & """"), "MenuPrincipale", False, """" & msTitoloExtra & """")
                        Case Else
                            moForm(miIndiceFormCorrente).CreaMenu(loDataSetVoci.Tables("Voci").Rows(0)(2).ToString, loDataSetMenu.Tables("Menu").Rows(0)(0).ToString, "MenuPrincipale", False, "")
                    End Select
                End If

                ' Refill: the existing entries are cleared, so the same list receives the new rows
                ' without a new menu level.
                If pbSovrascrivi Then
                    moForm(miIndiceFormCorrente).CancellaVociMenu()
                End If

                ' While a video is Playing or Paused, or in the raw states 3 or 4, the YouTube
                ' menu gets an extra first entry that names the current title. That shifts every
                ' stored entry down by one. This is why the selection below and the address branch
                ' check whether the first entry is "ricerca".
                If psIdMenu = "youtube" And (mbtYoutubeState = PlayerYoutube.StatoPlayerYoutube.Playing _
                    Or mbtYoutubeState = PlayerYoutube.StatoPlayerYoutube.Paused _
                    Or mbtYoutubeState = 3 _
                    Or mbtYoutubeState = 4) Then
                    moForm(miIndiceFormCorrente).AggiungiVoceMenu(TGStringhe.Traduzioni("ascolto") & ": " & msYoutubeTitle, "ascoltoyoutube", "", Nothing, False)
                End If

                ' Three toggle entries are built from the player state instead of the stored text.
                ' pausacontinua shows the "continua" text while paused and the "pausa" text
                ' otherwise. The repeat and shuffle entries are added with their activation text
                ' and relabelled with the deactivation text when their flag is set. All other rows
                ' use column 1 as the text and column 0 as the id.
                For lnI = 0 To loDataSetVoci.Tables("Voci").Rows.Count - 1
                    lsVoce = loDataSetVoci.Tables("Voci").Rows(lnI)(0).ToString
                    If lsVoce = "pausacontinua" Then
                        If mbtYoutubeState = PlayerYoutube.StatoPlayerYoutube.Paused Then
                            moForm(miIndiceFormCorrente).AggiungiVoceMenu(TGStringhe.Traduzioni("continua"), loDataSetVoci.Tables("Voci").Rows(lnI)(0).ToString, TGStringhe.Traduzioni("ripresadellascolto"), Nothing, False)
                        Else
                            moForm(miIndiceFormCorrente).AggiungiVoceMenu(TGStringhe.Traduzioni("pausa"), loDataSetVoci.Tables("Voci").Rows(lnI)(0).ToString, TGStringhe.Traduzioni("sosponsionetemporaneadellascolto"), Nothing, False)
                        End If
                    ElseIf lsVoce = "ripetizioneattivazione" Then
                        moForm(miIndiceFormCorrente).AggiungiVoceMenu(TGStringhe.Traduzioni("ripetizioneattivazione"), loDataSetVoci.Tables("Voci").Rows(lnI)(0).ToString, "", Nothing, False)
                        If mbRipetizioneAttivazioneYoutube Then
                            moForm(miIndiceFormCorrente).ModificaVoceMenu("ripetizioneattivazione", TGStringhe.Traduzioni("ripetizionedisattivazione"), loDataSetVoci.Tables("Voci").Rows(lnI)(0).ToString, False)
                        End If
                    ElseIf lsVoce = "casualitaattivazione" Then
                        moForm(miIndiceFormCorrente).AggiungiVoceMenu(TGStringhe.Traduzioni("casualitaattivazione"), loDataSetVoci.Tables("Voci").Rows(lnI)(0).ToString, "", Nothing, False)
                        If mbCasualitaAttivazioneYoutube Then
                            moForm(miIndiceFormCorrente).ModificaVoceMenu("casualitaattivazione", TGStringhe.Traduzioni("casualitadisattivazione"), loDataSetVoci.Tables("Voci").Rows(lnI)(0).ToString, False)
                        End If
                    Else
                        moForm(miIndiceFormCorrente).AggiungiVoceMenu(loDataSetVoci.Tables("Voci").Rows(lnI)(1).ToString, loDataSetVoci.Tables("Voci").Rows(lnI)(0).ToString, "", Nothing, False)
                    End If
                Next
                ' The rows are already in the DataSets, so the connection is closed only after the
                ' loop.
                Call TGDataBase.ChiudiConnessione()

                ' Handlers are attached only to a newly stacked list, because a refill reuses the
                ' list that already has them. Activated and LostFocus are removed before being
                ' added, so the window keeps a single subscription however many menus it builds.
                If Not pbSovrascrivi Then
                    AddHandler moForm(miIndiceFormCorrente).TGMenu(UBound(moForm(miIndiceFormCorrente).TGMenu)).KeyUp, AddressOf MenuKeyUp
                    RemoveHandler moForm(miIndiceFormCorrente).Activated, AddressOf FormActivated
                    RemoveHandler moForm(miIndiceFormCorrente).LostFocus, AddressOf FormLostFocus
                    AddHandler moForm(miIndiceFormCorrente).Activated, AddressOf FormActivated
                    AddHandler moForm(miIndiceFormCorrente).LostFocus, AddressOf FormLostFocus
                    AddHandler moForm(miIndiceFormCorrente).TGMenu(UBound(moForm(miIndiceFormCorrente).TGMenu)).Click, AddressOf MenuClick
                    AddHandler moForm(miIndiceFormCorrente).TGMenu(UBound(moForm(miIndiceFormCorrente).TGMenu)).DoubleClick, AddressOf MenuDoubleClick
                End If
                ResizeOggetti()
                If Not pbSovrascrivi Then
                    ' Magnifier swap. The control of the window at miIndiceFormIngranditoreRemove
                    ' and the current window's own control are both removed before the current one
                    ' is added. It therefore sits in the picture box once and becomes the
                    ' ingranditore that receives the handlers.
                    moForm(miIndiceFormCorrente).SOLVILIN.TGSintesiVocale.ing.Dock = Me.SOLVILIN.TGPosizioneIngranditore
                    moForm(miIndiceFormCorrente).SOLVILIN.TGSintesiVocale.ing.Visible = Not Me.SOLVILIN.TGIngranditoreDisattivato
                    moPictureBoxIngranditore.Controls.Remove(moForm(miIndiceFormIngranditoreRemove).SOLVILIN.TGSintesiVocale.ing)
                    moPictureBoxIngranditore.Controls.Remove(moForm(miIndiceFormCorrente).SOLVILIN.TGSintesiVocale.ing)
                    moPictureBoxIngranditore.Controls.Add(moForm(miIndiceFormCorrente).SOLVILIN.TGSintesiVocale.ing)
                    ingranditore = moForm(miIndiceFormCorrente).SOLVILIN.TGSintesiVocale.ing
                    AddHandler ingranditore.GotFocus, AddressOf IngranditoreGotFocus
                    AddHandler ingranditore.Resize, AddressOf IngranditoreResize
                    ' With the extra now-playing entry at index 0, the first stored entry sits at
                    ' index 1, so ChiamaMenu receives 1 instead of 0.
                    If psIdMenu = "youtube" And moForm(miIndiceFormCorrente).TGVociMenu(0).ToString <> "ricerca" Then
                        moForm(miIndiceFormCorrente).ChiamaMenu(psIdMenu, False, 1)
                    Else
                        moForm(miIndiceFormCorrente).ChiamaMenu(psIdMenu, False, 0)
                    End If

                    ' mbDuplica is raised after each newly stacked menu in this branch, the
                    ' voice-list branch and the list-video branch.
                    mbDuplica = True
                End If

            ' Plugin launch. If TGFacebook.exe is missing from the startup folder and a network is
            ' available, the database and the executable are downloaded, and the program is
            ' started if the file now exists; offline nothing happens. If the file exists,
            ' AggiornaPlugin decides whether both are downloaded again, then mbPluginAperto is set
            ' and the program is started.
            Case "facebook"
                loInternet = New Internet
                If Not System.IO.File.Exists(Application.StartupPath & "\TGFacebook.exe") Then
                    If My.Computer.Network.IsAvailable Then
                        loInternet.DownloadUnzipDB(Application.StartupPath, "Facebook")
                        loInternet.DownloadFile("http://www.vendor.example/MivaTro/Plugins/TGFacebook.exe", Application.StartupPath & "\TGFacebook.exe", moPictureBoxIngranditore, True, False)
                        Application.DoEvents()
                        If System.IO.File.Exists(Application.StartupPath & "\TGFacebook.exe") Then System.Diagnostics.Process.Start(Me.SOLVILIN.PathPrincipale & "\TGFacebook.exe")
                    End If
                Else

                    If loInternet.AggiornaPlugin("TGFacebook") Then
                        loInternet.DownloadUnzipDB(Application.StartupPath, "Facebook")
                        loInternet.DownloadFile("http://www.vendor.example/MivaTro/Plugins/TGFacebook.exe", Application.StartupPath & "\TGFacebook.exe", moPictureBoxIngranditore, True, False)
                    End If
                    moForm(miIndiceFormCorrente).mbPluginAperto = True
                    System.Diagnostics.Process.Start(Me.SOLVILIN.PathPrincipale & "\TGFacebook.exe")
                End If
            ' Menu of installed voices. Its title is the VOCI row whose IDVOCE is "tipo", and its
            ' entries come from the voice engine, not from the database.
            Case "tipo"
                Call TGDataBase.ApriConnessione(Me.SOLVILIN.PathPrincipale & "\DataBase\MenuPrincipale.mdb")
                lsSql = "Select VOCE" & Me.SOLVILIN.TGLingua & " From VOCI Where IDVOCE='" & psIdMenu & "'"
                loDataSetMenu = TGDataBase.Query(lsSql, "Voci")
                If Me.SOLVILIN.TGLingua = "IT" Then
                    moForm(miIndiceFormCorrente).Text = TGStringhe.EliminaAccenti(TGStringhe.Traduzioni("menu"))
                Else
                    moForm(miIndiceFormCorrente).Text = TGStringhe.Traduzioni("menu")
                End If
                moForm(miIndiceFormCorrente).CreaMenu(psIdMenu, loDataSetMenu.Tables("Voci").Rows(0)(0).ToString, "MenuPrincipale", False, "")
                ' getVoci gives "|"-separated entries, each a display name and a token path joined
                ' by "§". The loop starts at 1, so element 0 of the split is skipped.
                laVoci = Split(moForm(miIndiceFormCorrente).SOLVILIN.TGSintesiVocale.getVoci, "|")
                For lnI = 1 To UBound(laVoci)
                    laVoceLetta = Split(laVoci(lnI), "§")
                    ' The entry id is cut from the token path. For the name "Abc" and the path
                    ' "X\Tokens\Abc", InStr gives 3, Mid starts at 3+7=10 and takes Len("Abc")=3
                    ' characters, which gives "Abc". When the path has no "Tokens\", the display
                    ' name itself is the id.
                    lsTmp = InStr(laVoceLetta(1), "Tokens\")
                    If lsTmp > 0 Then
                        lsVoce = Mid(laVoceLetta(1), lsTmp + 7, Len(laVoceLetta(0)))
                    Else
                        lsVoce = laVoceLetta(0)
                    End If
                    ' The shown text is the screen form of the name from SintesiVocaleASchermo,
                    ' while the id keeps the raw value.
                    lsVoceLetta = SintesiVocaleASchermo(laVoceLetta(0))
                    moForm(miIndiceFormCorrente).AggiungiVoceMenu(lsVoceLetta, lsVoce, "", Nothing, False)
                Next
                TGDataBase.ChiudiConnessione()

                AddHandler moForm(miIndiceFormCorrente).TGMenu(UBound(moForm(miIndiceFormCorrente).TGMenu)).KeyUp, AddressOf MenuKeyUp
                RemoveHandler moForm(miIndiceFormCorrente).Activated, AddressOf FormActivated
                RemoveHandler moForm(miIndiceFormCorrente).LostFocus, AddressOf FormLostFocus
                AddHandler moForm(miIndiceFormCorrente).Activated, AddressOf FormActivated
                AddHandler moForm(miIndiceFormCorrente).LostFocus, AddressOf FormLostFocus
                AddHandler moForm(miIndiceFormCorrente).TGMenu(UBound(moForm(miIndiceFormCorrente).TGMenu)).Click, AddressOf MenuClick
                AddHandler moForm(miIndiceFormCorrente).TGMenu(UBound(moForm(miIndiceFormCorrente).TGMenu)).DoubleClick, AddressOf MenuDoubleClick
                ResizeOggetti()
                moForm(miIndiceFormCorrente).SOLVILIN.TGSintesiVocale.ing.Dock = Me.SOLVILIN.TGPosizioneIngranditore
                moForm(miIndiceFormCorrente).SOLVILIN.TGSintesiVocale.ing.Visible = Not Me.SOLVILIN.TGIngranditoreDisattivato
                moPictureBoxIngranditore.Controls.Remove(moForm(miIndiceFormIngranditoreRemove).SOLVILIN.TGSintesiVocale.ing)
                moPictureBoxIngranditore.Controls.Remove(moForm(miIndiceFormCorrente).SOLVILIN.TGSintesiVocale.ing)
                moPictureBoxIngranditore.Controls.Add(moForm(miIndiceFormCorrente).SOLVILIN.TGSintesiVocale.ing)
                ingranditore = moForm(miIndiceFormCorrente).SOLVILIN.TGSintesiVocale.ing
                AddHandler ingranditore.GotFocus, AddressOf IngranditoreGotFocus
                AddHandler ingranditore.Resize, AddressOf IngranditoreResize
                moForm(miIndiceFormCorrente).ChiamaMenu(psIdMenu, False, 0)
                mbDuplica = True
            ' Choosing a voice. Every window's engine gets it and SINTETIZZATOREDIVOCE.SINTESI
            ' stores it. The confirmation box is given the same voice, so the confirmation is
            ' spoken with the new choice.
            Case "Microsoft Anna", "eSpeak-it+f2", "eSpeak-en", "eSpeak-it", "ScanSoft Silvia_Dri40_16kHz", "Vocalizer Expressive Federica Premium High 22kHz", "Vocalizer Expressive Luca Premium High 22kHz"
                For lnI = 0 To UBound(moForm)
                    moForm(lnI).SOLVILIN.TGSintesiVocale.setVoce(psIdMenu)
                Next
                Call TGDataBase.ApriConnessione(Me.SOLVILIN.PathPrincipale & "\DataBase\Impostazioni.mdb")
                lsSql = "Update SINTETIZZATOREDIVOCE set SINTESI='" & psIdMenu & "'"
                Call TGDataBase.Command(lsSql)
                Call TGDataBase.ChiudiConnessione()
                loMessaggio = New MessageBox
                loMessaggio.SOLVILIN.TGSintesiVocale.setVoce(psIdMenu)

                ' The confirmation names the selected entry of the topmost menu in its screen
                ' form, after the "attivata" text.
                lsMessaggio = TGStringhe.Traduzioni("attivata") & " " & SintesiVocaleASchermo(moForm(miIndiceFormCorrente).TGVociMenu(moForm(miIndiceFormCorrente).TGMenu(UBound(moForm(miIndiceFormCorrente).TGMenu)).SelectedIndex).ToString)
                loMessaggio.SOLVILIN.TGSintesiVocale.ing.Dock = Me.SOLVILIN.TGPosizioneIngranditore
                loMessaggio.SOLVILIN.TGSintesiVocale.ing.Visible = Not Me.SOLVILIN.TGIngranditoreDisattivato
                moForm(miIndiceFormCorrente).SOLVILIN.TGSintesiVocale.ing.Visible = False
                loMessaggio.SOLVILIN.TGSintesiVocale.ing.Height = Me.SOLVILIN.TGHeightIngranditore
                loMessaggio.SOLVILIN.TGSintesiVocale.ing.GrandezzaCaratteri(Me.SOLVILIN.TGDimensioneCaratteriIngranditore)
                loMessaggio.SOLVILIN.TGSintesiVocale.ing.ColoreCaratteri(Me.SOLVILIN.ConvertiColore(Me.SOLVILIN.TGColoreDelleLettereIngranditore))
                loMessaggio.SOLVILIN.TGSintesiVocale.ing.ColoreSfondo(Me.SOLVILIN.ConvertiColore(Me.SOLVILIN.TGColoreDelloSfondoIngranditore))
                moPictureBoxIngranditore.Controls.Add(loMessaggio.SOLVILIN.TGSintesiVocale.ing)
                ingranditore = loMessaggio.SOLVILIN.TGSintesiVocale.ing
                loMessaggio.Chiama(lsMessaggio, MessageBox.Bottoni.Ok, True, "")
                mbNoKeyUp = True
                AddHandler ingranditore.GotFocus, AddressOf IngranditoreGotFocus
                AddHandler ingranditore.Resize, AddressOf IngranditoreResize
                moPictureBoxIngranditore.Controls.Remove(loMessaggio.SOLVILIN.TGSintesiVocale.ing)
                moForm(miIndiceFormCorrente).SOLVILIN.TGSintesiVocale.ing.Visible = Not Me.SOLVILIN.TGIngranditoreDisattivato
                ' Closes three levels. While more than one list is open, the top menu is closed;
                ' when only one remains, the window is disposed instead. Afterwards the first
                ' menu's title is shown and the main menu is called.
                For lnI = 0 To 2
                    If UBound(moForm(miIndiceFormCorrente).TGMenu) = 0 Then
                        moForm(miIndiceFormCorrente).Dispose()
                    Else
                        moForm(miIndiceFormCorrente).ChiudiMenu()
                    End If
                Next
                moForm(miIndiceFormCorrente).TGNomeMenu(0).Visible = True
                ResizeOggetti()
                moForm(miIndiceFormCorrente).ChiamaMenu("principale", False, 0)
                mbNoKeyUp = False
            ' Numeric menus for speech speed and volume. They have twenty entries, 1 to 20, with
            ' ids such as "velocita|7" that come back to this method and match the Cases below.
            ' The title is the reading text of the entry selected in the window at liFormVoce.
            Case "velocita", "volume"
                If Me.SOLVILIN.TGLingua = "IT" Then
                    moForm(miIndiceFormCorrente).Text = TGStringhe.EliminaAccenti(TGStringhe.Traduzioni("menu"))
                Else
                    moForm(miIndiceFormCorrente).Text = TGStringhe.Traduzioni("menu")
                End If
                moForm(miIndiceFormCorrente).CreaMenu(psIdMenu, moForm(liFormVoce).TGVociMenuLettura(moForm(liFormVoce).TGMenu(UBound(moForm(liFormVoce).TGMenu)).SelectedIndex).ToString, "MenuPrincipale", False, "")
                For lnI = 1 To 20
                    moForm(miIndiceFormCorrente).AggiungiVoceMenu(lnI, psIdMenu & "|" & lnI, "", Nothing, False)
                Next
                ' Only these two menus get a SelectedIndexChanged handler, one for volume and one
                ' for speed. ChiamaMenu runs before KeyUp, Click and DoubleClick are attached.
                If psIdMenu = "volume" Then
                    AddHandler moForm(miIndiceFormCorrente).TGMenu(UBound(moForm(miIndiceFormCorrente).TGMenu)).SelectedIndexChanged, AddressOf MenuSelectedIndexChangedVolume
                Else
                    AddHandler moForm(miIndiceFormCorrente).TGMenu(UBound(moForm(miIndiceFormCorrente).TGMenu)).SelectedIndexChanged, AddressOf MenuSelectedIndexChangedVelocita
                End If
                ResizeOggetti()
                moForm(miIndiceFormCorrente).ChiamaMenu(psIdMenu, False, 0)
                AddHandler moForm(miIndiceFormCorrente).TGMenu(UBound(moForm(miIndiceFormCorrente).TGMenu)).KeyUp, AddressOf MenuKeyUp
                AddHandler moForm(miIndiceFormCorrente).TGMenu(UBound(moForm(miIndiceFormCorrente).TGMenu)).Click, AddressOf MenuClick
                AddHandler moForm(miIndiceFormCorrente).TGMenu(UBound(moForm(miIndiceFormCorrente).TGMenu)).DoubleClick, AddressOf MenuDoubleClick
            ' Speed value. Entry n is stored as n-11, so 1 gives -10, 11 gives 0 and 20 gives 9.
            ' The subtraction converts the text piece to a number. The same value goes to the
            ' database, to every window's engine and setting, and to the main form.
            Case "velocita|1", "velocita|2", "velocita|3", "velocita|4", "velocita|5", "velocita|6", "velocita|7", "velocita|8", "velocita|9", "velocita|10", "velocita|11", "velocita|12", "velocita|13", "velocita|14", "velocita|15", "velocita|16", "velocita|17", "velocita|18", "velocita|19", "velocita|20"
                laVoci = Split(psIdMenu, "|")
                Call TGDataBase.ApriConnessione(Me.SOLVILIN.PathPrincipale & "\DataBase\Impostazioni.mdb")
                lsSql = "Update SINTETIZZATOREDIVOCE set VELOCITASINTESI=" & laVoci(1) - 11
                Call TGDataBase.Command(lsSql)
                Call TGDataBase.ChiudiConnessione()
                For lnI = 0 To UBound(moForm)
                    moForm(lnI).SOLVILIN.TGSintesiVocale.setVelocita(laVoci(1) - 11)
                    moForm(lnI).SOLVILIN.TGVelocitaSintesi = laVoci(1) - 11
                Next
                Me.SOLVILIN.TGVelocitaSintesi = laVoci(1) - 11
                ' Asks whether to change the value again. WaitUntilDone(10) on the box's voice
                ' then picks one of two ways back. When it returns False, Yes calls the speed menu
                ' again, and No closes it and calls sintetizzatoredivoce. When it returns True,
                ' Yes closes one level, No two and any other answer none, and the topmost
                ' remaining menu is called by its Tag.
                loMessaggio9 = New MessageBox
                lsMessaggio = TGStringhe.Traduzioni("vuoicambiareancora")
                loMessaggio9.SOLVILIN.TGSintesiVocale.ing.Dock = Me.SOLVILIN.TGPosizioneIngranditore
                loMessaggio9.SOLVILIN.TGSintesiVocale.ing.Visible = Not Me.SOLVILIN.TGIngranditoreDisattivato
                moForm(miIndiceFormCorrente).SOLVILIN.TGSintesiVocale.ing.Visible = False
                loMessaggio9.SOLVILIN.TGSintesiVocale.ing.Height = Me.SOLVILIN.TGHeightIngranditore
                loMessaggio9.SOLVILIN.TGSintesiVocale.ing.GrandezzaCaratteri(Me.SOLVILIN.TGDimensioneCaratteriIngranditore)
                loMessaggio9.SOLVILIN.TGSintesiVocale.ing.ColoreCaratteri(Me.SOLVILIN.ConvertiColore(Me.SOLVILIN.TGColoreDelleLettereIngranditore))
                loMessaggio9.SOLVILIN.TGSintesiVocale.ing.ColoreSfondo(Me.SOLVILIN.ConvertiColore(Me.SOLVILIN.TGColoreDelloSfondoIngranditore))
                moPictureBoxIngranditore.Controls.Add(loMessaggio9.SOLVILIN.TGSintesiVocale.ing)
                ingranditore = loMessaggio9.SOLVILIN.TGSintesiVocale.ing
                loValoriMessaggioVelocita = loMessaggio9.Chiama(lsMessaggio, MessageBox.Bottoni.YesNo, False, TGStringhe.Traduzioni("domanda"))
                mbNoKeyUp = True
                If Not loMessaggio9.SOLVILIN.TGSintesiVocale.WaitUntilDone(10) Then
                    If loValoriMessaggioVelocita = MessageBox.Valori.Yes Then
                        AddHandler ingranditore.GotFocus, AddressOf IngranditoreGotFocus
                        AddHandler ingranditore.Resize, AddressOf IngranditoreResize
                        moPictureBoxIngranditore.Controls.Remove(loMessaggio9.SOLVILIN.TGSintesiVocale.ing)
                        moForm(miIndiceFormCorrente).SOLVILIN.TGSintesiVocale.ing.Visible = Not Me.SOLVILIN.TGIngranditoreDisattivato
                        moForm(miIndiceFormCorrente).TGMenu(UBound(moForm(miIndiceFormCorrente).TGMenu)).Focus()
                        moForm(miIndiceFormCorrente).ChiamaMenu("velocita", True, 0)
                    Else
                        AddHandler ingranditore.GotFocus, AddressOf IngranditoreGotFocus
                        AddHandler ingranditore.Resize, AddressOf IngranditoreResize
                        moPictureBoxIngranditore.Controls.Remove(loMessaggio9.SOLVILIN.TGSintesiVocale.ing)
                        moForm(miIndiceFormCorrente).SOLVILIN.TGSintesiVocale.ing.Visible = Not Me.SOLVILIN.TGIngranditoreDisattivato
                        moForm(miIndiceFormCorrente).ChiudiMenu()
                        moForm(miIndiceFormCorrente).TGMenu(UBound(moForm(miIndiceFormCorrente).TGMenu)).Focus()
                        moForm(miIndiceFormCorrente).TGNomeMenu(UBound(moForm(miIndiceFormCorrente).TGMenu)).Visible = True
                        moForm(miIndiceFormCorrente).ChiamaMenu("sintetizzatoredivoce", True, 0)
                    End If
                Else
                    If loValoriMessaggioVelocita = MessageBox.Valori.Yes Then
                        AddHandler ingranditore.GotFocus, AddressOf IngranditoreGotFocus
                        AddHandler ingranditore.Resize, AddressOf IngranditoreResize
                        moPictureBoxIngranditore.Controls.Remove(loMessaggio9.SOLVILIN.TGSintesiVocale.ing)
                        moForm(miIndiceFormCorrente).SOLVILIN.TGSintesiVocale.ing.Visible = Not Me.SOLVILIN.TGIngranditoreDisattivato
                        moForm(miIndiceFormCorrente).ChiudiMenu()
                    ElseIf loValoriMessaggioVelocita = MessageBox.Valori.No Then
                        AddHandler ingranditore.GotFocus, AddressOf IngranditoreGotFocus
                        AddHandler ingranditore.Resize, AddressOf IngranditoreResize
                        moPictureBoxIngranditore.Controls.Remove(loMessaggio9.SOLVILIN.TGSintesiVocale.ing)
                        moForm(miIndiceFormCorrente).SOLVILIN.TGSintesiVocale.ing.Visible = Not Me.SOLVILIN.TGIngranditoreDisattivato
                        For lnI = 0 To 1
                            moForm(miIndiceFormCorrente).ChiudiMenu()
                        Next
                    Else
                        AddHandler ingranditore.GotFocus, AddressOf IngranditoreGotFocus
                        AddHandler ingranditore.Resize, AddressOf IngranditoreResize
                        moPictureBoxIngranditore.Controls.Remove(loMessaggio9.SOLVILIN.TGSintesiVocale.ing)
                        moForm(miIndiceFormCorrente).SOLVILIN.TGSintesiVocale.ing.Visible = Not Me.SOLVILIN.TGIngranditoreDisattivato
                    End If
                    moForm(miIndiceFormCorrente).TGMenu(UBound(moForm(miIndiceFormCorrente).TGMenu)).Focus()
                    moForm(miIndiceFormCorrente).TGNomeMenu(UBound(moForm(miIndiceFormCorrente).TGMenu)).Visible = True
                    moForm(miIndiceFormCorrente).ChiamaMenu(moForm(miIndiceFormCorrente).TGMenu(UBound(moForm(miIndiceFormCorrente).TGMenu)).Tag, True, 0)
                End If
                mbNoKeyUp = False
            ' Volume value. Entry n is stored as n*5, so 1 gives 5, 10 gives 50 and 20 gives 100.
            ' The rest mirrors the speed Case, including its two ways back after the question.
            Case "volume|1", "volume|2", "volume|3", "volume|4", "volume|5", "volume|6", "volume|7", "volume|8", "volume|9", "volume|10", "volume|11", "volume|12", "volume|13", "volume|14", "volume|15", "volume|16", "volume|17", "volume|18", "volume|19", "volume|20"
                laVoci = Split(psIdMenu, "|")
                Call TGDataBase.ApriConnessione(Me.SOLVILIN.PathPrincipale & "\DataBase\Impostazioni.mdb")
                lsSql = "Update SINTETIZZATOREDIVOCE set VOLUMESINTESI=" & laVoci(1) * 5
                Call TGDataBase.Command(lsSql)
                Call TGDataBase.ChiudiConnessione()
                For lnI = 0 To UBound(moForm)
                    moForm(lnI).SOLVILIN.TGSintesiVocale.setVolume(laVoci(1) * 5)
                    moForm(lnI).SOLVILIN.TGVolumeSintesi = laVoci(1) * 5
                Next
                Me.SOLVILIN.TGVolumeSintesi = laVoci(1) * 5
                loMessaggio13 = New MessageBox
                lsMessaggio = TGStringhe.Traduzioni("vuoicambiareancora")
                loMessaggio13.SOLVILIN.TGSintesiVocale.ing.Dock = Me.SOLVILIN.TGPosizioneIngranditore
                loMessaggio13.SOLVILIN.TGSintesiVocale.ing.Visible = Not Me.SOLVILIN.TGIngranditoreDisattivato
                moForm(miIndiceFormCorrente).SOLVILIN.TGSintesiVocale.ing.Visible = False
                loMessaggio13.SOLVILIN.TGSintesiVocale.ing.Height = Me.SOLVILIN.TGHeightIngranditore
                loMessaggio13.SOLVILIN.TGSintesiVocale.ing.GrandezzaCaratteri(Me.SOLVILIN.TGDimensioneCaratteriIngranditore)
                loMessaggio13.SOLVILIN.TGSintesiVocale.ing.ColoreCaratteri(Me.SOLVILIN.ConvertiColore(Me.SOLVILIN.TGColoreDelleLettereIngranditore))
                loMessaggio13.SOLVILIN.TGSintesiVocale.ing.ColoreSfondo(Me.SOLVILIN.ConvertiColore(Me.SOLVILIN.TGColoreDelloSfondoIngranditore))
                moPictureBoxIngranditore.Controls.Add(loMessaggio13.SOLVILIN.TGSintesiVocale.ing)
                ingranditore = loMessaggio13.SOLVILIN.TGSintesiVocale.ing
                loValoriMessaggioVolume = loMessaggio13.Chiama(lsMessaggio, MessageBox.Bottoni.YesNo, False, TGStringhe.Traduzioni("domanda"))
                mbNoKeyUp = True
                If Not loMessaggio13.SOLVILIN.TGSintesiVocale.WaitUntilDone(10) Then
                    If loValoriMessaggioVolume = MessageBox.Valori.Yes Then
                        AddHandler ingranditore.GotFocus, AddressOf IngranditoreGotFocus
                        AddHandler ingranditore.Resize, AddressOf IngranditoreResize
                        moPictureBoxIngranditore.Controls.Remove(loMessaggio13.SOLVILIN.TGSintesiVocale.ing)
                        moForm(miIndiceFormCorrente).SOLVILIN.TGSintesiVocale.ing.Visible = Not Me.SOLVILIN.TGIngranditoreDisattivato
                        moForm(miIndiceFormCorrente).TGMenu(UBound(moForm(miIndiceFormCorrente).TGMenu)).Focus()
                        moForm(miIndiceFormCorrente).ChiamaMenu("volume", True, 0)
                    Else
                        AddHandler ingranditore.GotFocus, AddressOf IngranditoreGotFocus
                        AddHandler ingranditore.Resize, AddressOf IngranditoreResize
                        moPictureBoxIngranditore.Controls.Remove(loMessaggio13.SOLVILIN.TGSintesiVocale.ing)
                        moForm(miIndiceFormCorrente).SOLVILIN.TGSintesiVocale.ing.Visible = Not Me.SOLVILIN.TGIngranditoreDisattivato
                        moForm(miIndiceFormCorrente).ChiudiMenu()
                        moForm(miIndiceFormCorrente).TGMenu(UBound(moForm(miIndiceFormCorrente).TGMenu)).Focus()
                        moForm(miIndiceFormCorrente).TGNomeMenu(UBound(moForm(miIndiceFormCorrente).TGMenu)).Visible = True
                        moForm(miIndiceFormCorrente).ChiamaMenu("sintetizzatoredivoce", True, 0)
                    End If
                Else
                    If loValoriMessaggioVolume = MessageBox.Valori.Yes Then
                        AddHandler ingranditore.GotFocus, AddressOf IngranditoreGotFocus
                        AddHandler ingranditore.Resize, AddressOf IngranditoreResize
                        moPictureBoxIngranditore.Controls.Remove(loMessaggio13.SOLVILIN.TGSintesiVocale.ing)
                        moForm(miIndiceFormCorrente).SOLVILIN.TGSintesiVocale.ing.Visible = Not Me.SOLVILIN.TGIngranditoreDisattivato
                        moForm(miIndiceFormCorrente).ChiudiMenu()
                    ElseIf loValoriMessaggioVolume = MessageBox.Valori.No Then
                        AddHandler ingranditore.GotFocus, AddressOf IngranditoreGotFocus
                        AddHandler ingranditore.Resize, AddressOf IngranditoreResize
                        moPictureBoxIngranditore.Controls.Remove(loMessaggio13.SOLVILIN.TGSintesiVocale.ing)
                        moForm(miIndiceFormCorrente).SOLVILIN.TGSintesiVocale.ing.Visible = Not Me.SOLVILIN.TGIngranditoreDisattivato
                        For lnI = 0 To 1
                            moForm(miIndiceFormCorrente).ChiudiMenu()
                        Next
                    Else
                        AddHandler ingranditore.GotFocus, AddressOf IngranditoreGotFocus
                        AddHandler ingranditore.Resize, AddressOf IngranditoreResize
                        moPictureBoxIngranditore.Controls.Remove(loMessaggio13.SOLVILIN.TGSintesiVocale.ing)
                        moForm(miIndiceFormCorrente).SOLVILIN.TGSintesiVocale.ing.Visible = Not Me.SOLVILIN.TGIngranditoreDisattivato
                    End If
                    moForm(miIndiceFormCorrente).TGMenu(UBound(moForm(miIndiceFormCorrente).TGMenu)).Focus()
                    moForm(miIndiceFormCorrente).TGNomeMenu(UBound(moForm(miIndiceFormCorrente).TGMenu)).Visible = True
                    moForm(miIndiceFormCorrente).ChiamaMenu(moForm(miIndiceFormCorrente).TGMenu(UBound(moForm(miIndiceFormCorrente).TGMenu)).Tag, True, 0)
                End If
                mbNoKeyUp = False
            ' Turns the magnifier off. CARATTERIINGRANDITI is written True here and False by the
            ' Cases that turn it back on. The flag and the visibility are set on every window, and
            ' the picture box height drops to 0 before the layout is redone.
            Case "disattivati"
                Call TGDataBase.ApriConnessione(Me.SOLVILIN.PathPrincipale & "\DataBase\Impostazioni.mdb")
                lsSql = "Update SCHERMO set CARATTERIINGRANDITI=True"
                Call TGDataBase.Command(lsSql)
                Call TGDataBase.ChiudiConnessione()

                Me.SOLVILIN.TGIngranditoreDisattivato = True

                For lnI = 0 To UBound(moForm)
                    moForm(lnI).SOLVILIN.TGIngranditoreDisattivato = True
                    moForm(lnI).SOLVILIN.TGSintesiVocale.ing.Visible = False
                Next

                moPictureBoxIngranditore.Height = 0
                ResizeOggetti()

                ' Reads the current menu again under the new layout and speaks the selected entry
                ' once the reading is done, as after the registration flow.
                moForm(miIndiceFormCorrente).LeggiMenu()
                Do
                    Application.DoEvents()
                Loop Until moForm(miIndiceFormCorrente).SOLVILIN.TGSintesiVocale.WaitUntilDone(10)

                lnPosizioneMenu = moForm(miIndiceFormCorrente).TGMenu(UBound(moForm(miIndiceFormCorrente).TGMenu)).SelectedIndex
                If Me.SOLVILIN.TGLingua = "IT" Then lsVoceLetta = TGStringhe.ParoleSpeciali(moForm(miIndiceFormCorrente).TGVociMenuLettura(lnPosizioneMenu).ToString)
                lsMessaggio = moForm(miIndiceFormCorrente).TGVociMenuLettura(lnPosizioneMenu).ToString
                moForm(miIndiceFormCorrente).SOLVILIN.TGSintesiVocale.Leggi(lsMessaggio, lsVoceLetta, "", 0, 0, True)
            ' Turns the magnifier on again. The visible-line count saved in miMemVociMenuVisibili
            ' is restored, full screen is cleared and all magnifiers are shown. The picture box
            ' gets back TGHeightIngranditore, and the layout runs before both settings are
            ' written.
            Case "attivati"

                miVociMenuVisibili = miMemVociMenuVisibili
                mbHeightAutofit = True

                Me.SOLVILIN.TGIngranditoreDisattivato = False
                Me.SOLVILIN.TGATuttoSchermo = False

                For lnI = 0 To UBound(moForm)
                    moForm(lnI).SOLVILIN.TGIngranditoreDisattivato = False
                    moForm(lnI).SOLVILIN.TGSintesiVocale.ing.Visible = True
                    moForm(lnI).SOLVILIN.TGATuttoSchermo = False
                Next
                moPictureBoxIngranditore.Height = Me.SOLVILIN.TGHeightIngranditore

                ResizeOggetti()

                Call TGDataBase.ApriConnessione(Me.SOLVILIN.PathPrincipale & "\DataBase\Impostazioni.mdb")
                lsSql = "Update SCHERMO set CARATTERIINGRANDITI=False, ATUTTOSCHERMO=False"
                Call TGDataBase.Command(lsSql)
                Call TGDataBase.ChiudiConnessione()

                moForm(miIndiceFormCorrente).LeggiMenu()
                Do
                    Application.DoEvents()
                Loop Until moForm(miIndiceFormCorrente).SOLVILIN.TGSintesiVocale.WaitUntilDone(10)

                lnPosizioneMenu = moForm(miIndiceFormCorrente).TGMenu(UBound(moForm(miIndiceFormCorrente).TGMenu)).SelectedIndex
                If Me.SOLVILIN.TGLingua = "IT" Then lsVoceLetta = TGStringhe.ParoleSpeciali(moForm(miIndiceFormCorrente).TGVociMenuLettura(lnPosizioneMenu).ToString)
                lsMessaggio = moForm(miIndiceFormCorrente).TGVociMenuLettura(lnPosizioneMenu).ToString
                moForm(miIndiceFormCorrente).SOLVILIN.TGSintesiVocale.Leggi(lsMessaggio, lsVoceLetta, "", 0, 0, True)
            ' Full-screen magnifier. The current visible-line count is saved in
            ' miMemVociMenuVisibili, and "attivati" restores it later. ResizeOggetti runs first,
            ' and then the picture box takes the height that the layout gave the window's
            ' magnifier.
            Case "attivatiatuttoschermo", "tuttoschermo"
                miMemVociMenuVisibili = miVociMenuVisibili
                mbHeightAutofit = True

                Call TGDataBase.ApriConnessione(Me.SOLVILIN.PathPrincipale & "\DataBase\Impostazioni.mdb")
                lsSql = "Update SCHERMO set ATUTTOSCHERMO=True"
                Call TGDataBase.Command(lsSql)
                Call TGDataBase.ChiudiConnessione()

                Me.SOLVILIN.TGATuttoSchermo = True
                For lnI = 0 To UBound(moForm)
                    moForm(lnI).SOLVILIN.TGATuttoSchermo = True
                Next

                ResizeOggetti()
                moPictureBoxIngranditore.Height = moForm(miIndiceFormCorrente).SOLVILIN.TGSintesiVocale.ing.Height

                moForm(miIndiceFormCorrente).LeggiMenu()
                Do
                    Application.DoEvents()
                Loop Until moForm(miIndiceFormCorrente).SOLVILIN.TGSintesiVocale.WaitUntilDone(10)

                lnPosizioneMenu = moForm(miIndiceFormCorrente).TGMenu(UBound(moForm(miIndiceFormCorrente).TGMenu)).SelectedIndex

                If Me.SOLVILIN.TGLingua = "IT" Then lsVoceLetta = TGStringhe.ParoleSpeciali(moForm(miIndiceFormCorrente).TGVociMenuLettura(lnPosizioneMenu).ToString)

                lsMessaggio = moForm(miIndiceFormCorrente).TGVociMenuLettura(lnPosizioneMenu).ToString
                moForm(miIndiceFormCorrente).SOLVILIN.TGSintesiVocale.Leggi(lsMessaggio, lsVoceLetta, "", 0, 0, True)

            ' Font-size menus. Entries run from 6 to lnNumeroMenu, so an entry's index is its size
            ' minus 6.
            Case "grandezzadellelettereingranditore", "grandezzaordinari"
                Select Case psIdMenu
                    Case "grandezzadellelettereingranditore"
                        lnNumeroMenu = 300
                    Case "grandezzaordinari"
                        lnNumeroMenu = 130
                End Select

                If Me.SOLVILIN.TGLingua = "IT" Then
                    moForm(miIndiceFormCorrente).Text = TGStringhe.EliminaAccenti(TGStringhe.Traduzioni("menu"))
                Else
                    moForm(miIndiceFormCorrente).Text = TGStringhe.Traduzioni("menu")
                End If
                moForm(miIndiceFormCorrente).CreaMenu(psIdMenu, moForm(liFormVoce).TGVociMenuLettura(moForm(liFormVoce).TGMenu(UBound(moForm(liFormVoce).TGMenu)).SelectedIndex).ToString, "MenuPrincipale", False, "")
                ' Each entry's id is "<menu>|<size>", for example "grandezzaordinari|14". The If
                ' block after the Select handles these ids.
                For lnI = 6 To lnNumeroMenu
                    moForm(miIndiceFormCorrente).AggiungiVoceMenu(lnI, psIdMenu & "|" & lnI, "", Nothing, False)
                Next

                Select Case psIdMenu
                    Case "grandezzadellelettereingranditore"
                        AddHandler moForm(miIndiceFormCorrente).TGMenu(UBound(moForm(miIndiceFormCorrente).TGMenu)).SelectedIndexChanged, AddressOf MenuSelectedIndexChangedGrandezzaDelleLettereIngranditore
                    Case "grandezzaordinari"
                        AddHandler moForm(miIndiceFormCorrente).TGMenu(UBound(moForm(miIndiceFormCorrente).TGMenu)).SelectedIndexChanged, AddressOf MenuSelectedIndexChangedGrandezzaOrdinari
                        AddHandler moForm(miIndiceFormCorrente).TGMenu(UBound(moForm(miIndiceFormCorrente).TGMenu)).KeyDown, AddressOf MenuKeyDownGrandezzaOrdinari
                End Select

                ResizeOggetti()
                ' mbNonLeggere is raised while the stored size is preselected; a size of 20
                ' selects index 14. For ordinary letters, mbNotAggiornaLeftMenu is also raised
                ' around that assignment. Both flags are lowered before ChiamaMenu.
                moForm(miIndiceFormCorrente).mbNonLeggere = True
                Select Case psIdMenu
                    Case "grandezzadellelettereingranditore"
                        moForm(miIndiceFormCorrente).TGMenu(UBound(moForm(miIndiceFormCorrente).TGMenu)).SelectedIndex = Me.SOLVILIN.TGDimensioneCaratteriIngranditore - 6
                    Case "grandezzaordinari"
                        mbNotAggiornaLeftMenu = True
                        moForm(miIndiceFormCorrente).TGMenu(UBound(moForm(miIndiceFormCorrente).TGMenu)).SelectedIndex = Me.SOLVILIN.TGDimensioneCaratteriOrdinari - 6
                        mbNotAggiornaLeftMenu = False
                End Select
                moForm(miIndiceFormCorrente).mbNonLeggere = False

                moForm(miIndiceFormCorrente).ChiamaMenu(psIdMenu, False, 0)
                AddHandler moForm(miIndiceFormCorrente).TGMenu(UBound(moForm(miIndiceFormCorrente).TGMenu)).KeyUp, AddressOf MenuKeyUp
                AddHandler moForm(miIndiceFormCorrente).TGMenu(UBound(moForm(miIndiceFormCorrente).TGMenu)).Click, AddressOf MenuClick
                AddHandler moForm(miIndiceFormCorrente).TGMenu(UBound(moForm(miIndiceFormCorrente).TGMenu)).DoubleClick, AddressOf MenuDoubleClick
            ' Visible menu lines. "diminuisci" adds one line, and "aumenta" removes one down to a
            ' minimum of 2. ResizeOggetti then lays out the window, and the magnifier height it
            ' produced is stored. When the magnifier height is 0 or less, "diminuisci" changes
            ' nothing and only reads the menu.
            Case "diminuisci", "aumenta"
                loGraphics = moForm(miIndiceFormCorrente).TGMenu(0).CreateGraphics()
                ' -1 means the count is not yet known. It is then derived from the first list's
                ' height divided by the height of "0" in its font, which Convert.ToInt32 rounds.
                ' For example, 300 pixels with a 20-pixel line give 15.
                If miVociMenuVisibili = -1 Then miVociMenuVisibili = moForm(0).TGMenu(0).Height / Convert.ToInt32(loGraphics.MeasureString("0", moForm(miIndiceFormCorrente).TGMenu(0).Font).Height)

                If psIdMenu = "diminuisci" Then
                    If moForm(miIndiceFormCorrente).SOLVILIN.TGSintesiVocale.ing.Height <= 0 Then
                        GoTo LeggiMenuDimensioni
                    Else
                        miVociMenuVisibili += 1
                    End If
                Else
                    If miVociMenuVisibili = 2 Then
                        GoTo LeggiMenuDimensioni
                    End If

                    miVociMenuVisibili -= 1
                End If

                ' Every list of every window is checked, but only lists with more entries than the
                ' count are resized, to line height times count: 20 pixels and 14 lines give 280.
                ' Shorter lists keep their height.
                For lnI = 0 To UBound(moForm)
                    For lnI2 = 0 To UBound(moForm(lnI).TGMenu)
                        If moForm(lnI).TGMenu(lnI2).Items.Count > miVociMenuVisibili Then moForm(lnI).TGMenu(lnI2).Height = Convert.ToInt32(loGraphics.MeasureString("0", moForm(lnI).TGMenu(lnI2).Font).Height) * miVociMenuVisibili
                    Next
                Next
                mbSetSelected = True
                ResizeOggetti()
                ' ingranditore refers to the magnifier control last assigned, and its new height
                ' becomes the picture box height.
                moPictureBoxIngranditore.Height = ingranditore.Height

                ' HEIGHTINGRANDITORE and TGHeightIngranditore both take the current window's
                ' magnifier height as it is after the layout.
                Call TGDataBase.ApriConnessione(Me.SOLVILIN.PathPrincipale & "\DataBase\Impostazioni.mdb")
                lsSql = "Update SCHERMO set HEIGHTINGRANDITORE=" & moForm(miIndiceFormCorrente).SOLVILIN.TGSintesiVocale.ing.Height
                Call TGDataBase.Command(lsSql)
                Call TGDataBase.ChiudiConnessione()

                Me.SOLVILIN.TGHeightIngranditore = moForm(miIndiceFormCorrente).SOLVILIN.TGSintesiVocale.ing.Height

' Both paths arrive here, so loGraphics is disposed once whichever way was taken.
LeggiMenuDimensioni:
                loGraphics.Dispose()
                moForm(miIndiceFormCorrente).LeggiMenu()
                Do
                    Application.DoEvents()
                Loop Until moForm(miIndiceFormCorrente).SOLVILIN.TGSintesiVocale.WaitUntilDone(10)

                lnPosizioneMenu = moForm(miIndiceFormCorrente).TGMenu(UBound(moForm(miIndiceFormCorrente).TGMenu)).SelectedIndex
                If Me.SOLVILIN.TGLingua = "IT" Then lsVoceLetta = TGStringhe.ParoleSpeciali(moForm(miIndiceFormCorrente).TGVociMenuLettura(lnPosizioneMenu).ToString)
                lsMessaggio = moForm(miIndiceFormCorrente).TGVociMenuLettura(lnPosizioneMenu).ToString
                moForm(miIndiceFormCorrente).SOLVILIN.TGSintesiVocale.Leggi(lsMessaggio, lsVoceLetta, "", 0, 0, True)
            ' Preset splits of the window. The usable height is Me.Height less the first title
            ' strip, two caption heights and ten 3D border heights, divided by the line height.
            ' With 800 usable pixels and 20-pixel lines, "zero" gives 40 lines, "metaschermo" 20,
            ' and "unquartodischermo" 800/4/20 = 10, which is then tripled to 30.
            Case "unquartodischermo", "metaschermo", "zero"
                loGraphics = moForm(miIndiceFormCorrente).TGMenu(0).CreateGraphics()

                Select Case psIdMenu
                    Case "unquartodischermo"
                        miVociMenuVisibili = (Me.Height - moForm(miIndiceFormCorrente).TGNomeMenu(0).Height - System.Windows.Forms.SystemInformation.CaptionHeight * 2 - System.Windows.Forms.SystemInformation.Border3DSize.Height * 10) / 4 / Convert.ToInt32(loGraphics.MeasureString("0", moForm(miIndiceFormCorrente).TGMenu(0).Font).Height)
                        miVociMenuVisibili *= 3
                    Case "metaschermo"
                        miVociMenuVisibili = (Me.Height - moForm(miIndiceFormCorrente).TGNomeMenu(0).Height - System.Windows.Forms.SystemInformation.CaptionHeight * 2 - System.Windows.Forms.SystemInformation.Border3DSize.Height * 10) / 2 / Convert.ToInt32(loGraphics.MeasureString("0", moForm(miIndiceFormCorrente).TGMenu(0).Font).Height)
                    Case "zero"
                        miVociMenuVisibili = (Me.Height - moForm(miIndiceFormCorrente).TGNomeMenu(0).Height - System.Windows.Forms.SystemInformation.CaptionHeight * 2 - System.Windows.Forms.SystemInformation.Border3DSize.Height * 10) / Convert.ToInt32(loGraphics.MeasureString("0", moForm(miIndiceFormCorrente).TGMenu(0).Font).Height)
                End Select
                loGraphics.Dispose()

                ' The result also becomes the remembered count that "attivati" restores. The
                ' magnifier is turned on and taken out of full screen on every window.
                miMemVociMenuVisibili = miVociMenuVisibili
                mbHeightAutofit = True

                Me.SOLVILIN.TGIngranditoreDisattivato = False
                Me.SOLVILIN.TGATuttoSchermo = False

                For lnI = 0 To UBound(moForm)
                    moForm(lnI).SOLVILIN.TGIngranditoreDisattivato = False
                    moForm(lnI).SOLVILIN.TGSintesiVocale.ing.Visible = True
                    moForm(lnI).SOLVILIN.TGATuttoSchermo = False
                Next

                ResizeOggetti()
                moPictureBoxIngranditore.Height = ingranditore.Height

                Call TGDataBase.ApriConnessione(Me.SOLVILIN.PathPrincipale & "\DataBase\Impostazioni.mdb")
                ' Writes the magnifier state, the full-screen state and the height produced by the
                ' layout in one statement.
                lsSql = "Update SCHERMO set CARATTERIINGRANDITI=False, ATUTTOSCHERMO=False, HEIGHTINGRANDITORE=" & moForm(miIndiceFormCorrente).SOLVILIN.TGSintesiVocale.ing.Height
                Call TGDataBase.Command(lsSql)
                Call TGDataBase.ChiudiConnessione()

                moForm(miIndiceFormCorrente).LeggiMenu()
                Do
                    Application.DoEvents()
                Loop Until moForm(miIndiceFormCorrente).SOLVILIN.TGSintesiVocale.WaitUntilDone(10)

                lnPosizioneMenu = moForm(miIndiceFormCorrente).TGMenu(UBound(moForm(miIndiceFormCorrente).TGMenu)).SelectedIndex
                If Me.SOLVILIN.TGLingua = "IT" Then lsVoceLetta = TGStringhe.ParoleSpeciali(moForm(miIndiceFormCorrente).TGVociMenuLettura(lnPosizioneMenu).ToString)
                lsMessaggio = moForm(miIndiceFormCorrente).TGVociMenuLettura(lnPosizioneMenu).ToString
                moForm(miIndiceFormCorrente).SOLVILIN.TGSintesiVocale.Leggi(lsMessaggio, lsVoceLetta, "", 0, 0, True)
            ' Colour menus. There are 27 named colours, each with the id "<menu>|<colour>", for
            ' example "coloredellosfondo|nero", and the If block after the Select handles them.
            ' The cursor-colour menu first raises mbMostraCursore on the window.
            Case "coloredellelettereingranditore", "coloredellosfondoingranditore", "coloredelcursoreingranditore", "coloredellelettereordinari", "coloredellosfondoordinari", "coloredellosfondo"
                If psIdMenu = "coloredelcursoreingranditore" Then moForm(miIndiceFormCorrente).mbMostraCursore = True
                If Me.SOLVILIN.TGLingua = "IT" Then
                    moForm(miIndiceFormCorrente).Text = TGStringhe.EliminaAccenti(TGStringhe.Traduzioni("menu"))
                Else
                    moForm(miIndiceFormCorrente).Text = TGStringhe.Traduzioni("menu")
                End If
                moForm(miIndiceFormCorrente).CreaMenu(psIdMenu, moForm(liFormVoce).TGVociMenuLettura(moForm(liFormVoce).TGMenu(UBound(moForm(liFormVoce).TGMenu)).SelectedIndex).ToString, "MenuPrincipale", False, "")
                moForm(miIndiceFormCorrente).AggiungiVoceMenu(TGStringhe.Traduzioni("bianco"), psIdMenu & "|" & "bianco", "", Nothing, False)
                moForm(miIndiceFormCorrente).AggiungiVoceMenu(TGStringhe.Traduzioni("grigiochiaro"), psIdMenu & "|" & "grigiochiaro", "", Nothing, False)
                moForm(miIndiceFormCorrente).AggiungiVoceMenu(TGStringhe.Traduzioni("grigio"), psIdMenu & "|" & "grigio", "", Nothing, False)
                moForm(miIndiceFormCorrente).AggiungiVoceMenu(TGStringhe.Traduzioni("grigioscuro"), psIdMenu & "|" & "grigioscuro", "", Nothing, False)
                moForm(miIndiceFormCorrente).AggiungiVoceMenu(TGStringhe.Traduzioni("nero"), psIdMenu & "|" & "nero", "", Nothing, False)
                moForm(miIndiceFormCorrente).AggiungiVoceMenu(TGStringhe.Traduzioni("rosa"), psIdMenu & "|" & "rosa", "", Nothing, False)
                moForm(miIndiceFormCorrente).AggiungiVoceMenu(TGStringhe.Traduzioni("rossochiaro"), psIdMenu & "|" & "rossochiaro", "", Nothing, False)
                moForm(miIndiceFormCorrente).AggiungiVoceMenu(TGStringhe.Traduzioni("rossoacceso"), psIdMenu & "|" & "rossoacceso", "", Nothing, False)
                moForm(miIndiceFormCorrente).AggiungiVoceMenu(TGStringhe.Traduzioni("rossoscuro"), psIdMenu & "|" & "rossoscuro", "", Nothing, False)
                moForm(miIndiceFormCorrente).AggiungiVoceMenu(TGStringhe.Traduzioni("arancionechiaro"), psIdMenu & "|" & "arancionechiaro", "", Nothing, False)
                moForm(miIndiceFormCorrente).AggiungiVoceMenu(TGStringhe.Traduzioni("arancioneacceso"), psIdMenu & "|" & "arancioneacceso", "", Nothing, False)
                moForm(miIndiceFormCorrente).AggiungiVoceMenu(TGStringhe.Traduzioni("marrone"), psIdMenu & "|" & "marrone", "", Nothing, False)
                moForm(miIndiceFormCorrente).AggiungiVoceMenu(TGStringhe.Traduzioni("giallochiaro"), psIdMenu & "|" & "giallochiaro", "", Nothing, False)
                moForm(miIndiceFormCorrente).AggiungiVoceMenu(TGStringhe.Traduzioni("gialloacceso"), psIdMenu & "|" & "gialloacceso", "", Nothing, False)
                moForm(miIndiceFormCorrente).AggiungiVoceMenu(TGStringhe.Traduzioni("gialloscuro"), psIdMenu & "|" & "gialloscuro", "", Nothing, False)
                moForm(miIndiceFormCorrente).AggiungiVoceMenu(TGStringhe.Traduzioni("verdechiaro"), psIdMenu & "|" & "verdechiaro", "", Nothing, False)
                moForm(miIndiceFormCorrente).AggiungiVoceMenu(TGStringhe.Traduzioni("verdeacceso"), psIdMenu & "|" & "verdeacceso", "", Nothing, False)
                moForm(miIndiceFormCorrente).AggiungiVoceMenu(TGStringhe.Traduzioni("verdescuro"), psIdMenu & "|" & "verdescuro", "", Nothing, False)
                moForm(miIndiceFormCorrente).AggiungiVoceMenu(TGStringhe.Traduzioni("azzurrochiaro"), psIdMenu & "|" & "azzurrochiaro", "", Nothing, False)
                moForm(miIndiceFormCorrente).AggiungiVoceMenu(TGStringhe.Traduzioni("azzurroacceso"), psIdMenu & "|" & "azzurroacceso", "", Nothing, False)
                moForm(miIndiceFormCorrente).AggiungiVoceMenu(TGStringhe.Traduzioni("azzurroscuro"), psIdMenu & "|" & "azzurroscuro", "", Nothing, False)
                moForm(miIndiceFormCorrente).AggiungiVoceMenu(TGStringhe.Traduzioni("bluchiaro"), psIdMenu & "|" & "bluchiaro", "", Nothing, False)
                moForm(miIndiceFormCorrente).AggiungiVoceMenu(TGStringhe.Traduzioni("bluacceso"), psIdMenu & "|" & "bluacceso", "", Nothing, False)
                moForm(miIndiceFormCorrente).AggiungiVoceMenu(TGStringhe.Traduzioni("bluscuro"), psIdMenu & "|" & "bluscuro", "", Nothing, False)
                moForm(miIndiceFormCorrente).AggiungiVoceMenu(TGStringhe.Traduzioni("violachiaro"), psIdMenu & "|" & "violachiaro", "", Nothing, False)
                moForm(miIndiceFormCorrente).AggiungiVoceMenu(TGStringhe.Traduzioni("violaacceso"), psIdMenu & "|" & "violaacceso", "", Nothing, False)
                moForm(miIndiceFormCorrente).AggiungiVoceMenu(TGStringhe.Traduzioni("violascuro"), psIdMenu & "|" & "violascuro", "", Nothing, False)
                ' Each colour menu gets its own SelectedIndexChanged handler, chosen by psIdMenu.
                Select Case psIdMenu
                    Case "coloredellelettereingranditore"
                        AddHandler moForm(miIndiceFormCorrente).TGMenu(UBound(moForm(miIndiceFormCorrente).TGMenu)).SelectedIndexChanged, AddressOf MenuSelectedIndexChangedColoreDelleLettereIngranditore
                    Case "coloredellosfondoingranditore"
                        AddHandler moForm(miIndiceFormCorrente).TGMenu(UBound(moForm(miIndiceFormCorrente).TGMenu)).SelectedIndexChanged, AddressOf MenuSelectedIndexChangedColoreDelloSfondoIngranditore
                    Case "coloredelcursoreingranditore"
                        AddHandler moForm(miIndiceFormCorrente).TGMenu(UBound(moForm(miIndiceFormCorrente).TGMenu)).SelectedIndexChanged, AddressOf MenuSelectedIndexChangedColoreDelCursoreIngranditore
                    Case "coloredellelettereordinari"
                        AddHandler moForm(miIndiceFormCorrente).TGMenu(UBound(moForm(miIndiceFormCorrente).TGMenu)).SelectedIndexChanged, AddressOf MenuSelectedIndexChangedColoreDelleLettereOrdinari
                    Case "coloredellosfondoordinari"
                        AddHandler moForm(miIndiceFormCorrente).TGMenu(UBound(moForm(miIndiceFormCorrente).TGMenu)).SelectedIndexChanged, AddressOf MenuSelectedIndexChangedColoreDelloSfondoOrdinari
                    Case "coloredellosfondo"
                        AddHandler moForm(miIndiceFormCorrente).TGMenu(UBound(moForm(miIndiceFormCorrente).TGMenu)).SelectedIndexChanged, AddressOf MenuSelectedIndexChangedColoreDelloSfondo
                End Select

                ResizeOggetti()
                moForm(miIndiceFormCorrente).mbNonLeggere = True
                ' Preselects the stored colour by comparing each entry id with "<menu>|" followed
                ' by the setting. If the stored name is not in the list, the selection stays
                ' unchanged. mbNonLeggere is raised while this loop runs.
                For lnI = 0 To UBound(moForm(miIndiceFormCorrente).TGVociMenu)
                    Select Case psIdMenu
                        Case "coloredellelettereingranditore"
                            If moForm(miIndiceFormCorrente).TGVociMenu(lnI) = psIdMenu & "|" & Me.SOLVILIN.TGColoreDelleLettereIngranditore Then
                                moForm(miIndiceFormCorrente).TGMenu(UBound(moForm(miIndiceFormCorrente).TGMenu)).SelectedIndex = lnI
                                Exit For
                            End If
                        Case "coloredellosfondoingranditore"
                            If moForm(miIndiceFormCorrente).TGVociMenu(lnI) = psIdMenu & "|" & Me.SOLVILIN.TGColoreDelloSfondoIngranditore Then
                                moForm(miIndiceFormCorrente).TGMenu(UBound(moForm(miIndiceFormCorrente).TGMenu)).SelectedIndex = lnI
                                Exit For
                            End If
                        Case "coloredelcursoreingranditore"
                            If moForm(miIndiceFormCorrente).TGVociMenu(lnI) = psIdMenu & "|" & Me.SOLVILIN.TGColoreDelCursoreIngranditore Then
                                moForm(miIndiceFormCorrente).TGMenu(UBound(moForm(miIndiceFormCorrente).TGMenu)).SelectedIndex = lnI
                                Exit For
                            End If
                        Case "coloredellelettereordinari"
                            If moForm(miIndiceFormCorrente).TGVociMenu(lnI) = psIdMenu & "|" & Me.SOLVILIN.TGColoreDelleLettereOrdinari Then
                                moForm(miIndiceFormCorrente).TGMenu(UBound(moForm(miIndiceFormCorrente).TGMenu)).SelectedIndex = lnI
                                Exit For
                            End If
                        Case "coloredellosfondoordinari"
                            If moForm(miIndiceFormCorrente).TGVociMenu(lnI) = psIdMenu & "|" & Me.SOLVILIN.TGColoreDelloSfondoOrdinari Then
                                moForm(miIndiceFormCorrente).TGMenu(UBound(moForm(miIndiceFormCorrente).TGMenu)).SelectedIndex = lnI
                                Exit For
                            End If
                        Case "coloredellosfondo"
                            If moForm(miIndiceFormCorrente).TGVociMenu(lnI) = psIdMenu & "|" & Me.SOLVILIN.TGColoreDelloSfondo Then
                                moForm(miIndiceFormCorrente).TGMenu(UBound(moForm(miIndiceFormCorrente).TGMenu)).SelectedIndex = lnI
                                Exit For
                            End If
                    End Select
                Next
                moForm(miIndiceFormCorrente).mbNonLeggere = False
                moForm(miIndiceFormCorrente).ChiamaMenu(psIdMenu, False, 0)
                AddHandler moForm(miIndiceFormCorrente).TGMenu(UBound(moForm(miIndiceFormCorrente).TGMenu)).KeyUp, AddressOf MenuKeyUp
                AddHandler moForm(miIndiceFormCorrente).TGMenu(UBound(moForm(miIndiceFormCorrente).TGMenu)).Click, AddressOf MenuClick
                AddHandler moForm(miIndiceFormCorrente).TGMenu(UBound(moForm(miIndiceFormCorrente).TGMenu)).DoubleClick, AddressOf MenuDoubleClick
            ' Magnifier position. Bottom or Top goes to the setting, the splitter, the picture box
            ' and, as a number, to SCHERMO.POSIZIONEINGRANDITORE. The top menu is then closed, and
            ' the menu below it is read.
            Case "basso", "alto"
                If psIdMenu = "basso" Then
                    lnPosizione = DockStyle.Bottom
                Else
                    lnPosizione = DockStyle.Top
                End If
                Me.SOLVILIN.TGPosizioneIngranditore = lnPosizione
                splSeparatore.Dock = lnPosizione
                ' Under Mono a new Dock starts from the bounds last set in code (Top 0 here), and a
                ' layout that ends there moves nothing on screen: they are set to where the strip is.
                moPictureBoxIngranditore.Top = moPictureBoxIngranditore.Top
                moPictureBoxIngranditore.Dock = lnPosizione
                Call TGDataBase.ApriConnessione(Me.SOLVILIN.PathPrincipale & "\DataBase\Impostazioni.mdb")
                lsSql = "Update SCHERMO set POSIZIONEINGRANDITORE=" & lnPosizione
                Call TGDataBase.Command(lsSql)
                Call TGDataBase.ChiudiConnessione()
                moForm(miIndiceFormCorrente).ChiudiMenu()
                mbNoKeyUp = True
                ResizeOggetti()
                moForm(miIndiceFormCorrente).TGMenu(UBound(moForm(miIndiceFormCorrente).TGMenu)).Focus()
                moForm(miIndiceFormCorrente).TGNomeMenu(UBound(moForm(miIndiceFormCorrente).TGMenu)).Visible = True

                moForm(miIndiceFormCorrente).LeggiMenu()
                Do
                    Application.DoEvents()
                Loop Until moForm(miIndiceFormCorrente).SOLVILIN.TGSintesiVocale.WaitUntilDone(10)

                lnPosizioneMenu = moForm(miIndiceFormCorrente).TGMenu(UBound(moForm(miIndiceFormCorrente).TGMenu)).SelectedIndex
                If Me.SOLVILIN.TGLingua = "IT" Then lsVoceLetta = TGStringhe.ParoleSpeciali(moForm(miIndiceFormCorrente).TGVociMenuLettura(lnPosizioneMenu).ToString)
                lsMessaggio = moForm(miIndiceFormCorrente).TGVociMenuLettura(lnPosizioneMenu).ToString
                moForm(miIndiceFormCorrente).SOLVILIN.TGSintesiVocale.Leggi(lsMessaggio, lsVoceLetta, "", 0, 0, True)
                mbNoKeyUp = False
            ' Player commands. The commands that re-read the current entry first empty msMemVoce,
            ' so LeggiVoceMenu starts without the text it held.
            Case "ricominciabrano"

                YoutubeStartBrano(0, False)
                moForm(miIndiceFormCorrente).msMemVoce = ""
                moForm(miIndiceFormCorrente).LeggiVoceMenu()

            Case "avantinelbrano"

                YoutubeControl("Avanti")
                moForm(miIndiceFormCorrente).msMemVoce = ""
                moForm(miIndiceFormCorrente).LeggiVoceMenu()

            Case "indietronelbrano"

                YoutubeControl("Indietro")
                moForm(miIndiceFormCorrente).msMemVoce = ""
                moForm(miIndiceFormCorrente).LeggiVoceMenu()

            Case "metadelbrano"

                YoutubeStartBrano(50, False)
                moForm(miIndiceFormCorrente).msMemVoce = ""
                moForm(miIndiceFormCorrente).LeggiVoceMenu()

            ' Percentage entries pass True as the second argument of YoutubeStartBrano. The start,
            ' middle and end entries pass False and re-read the menu afterwards.
            Case "0percento"
                YoutubeStartBrano(0, True)
            Case "10percento"
                YoutubeStartBrano(10, True)
            Case "20percento"
                YoutubeStartBrano(20, True)
            Case "30percento"
                YoutubeStartBrano(30, True)
            Case "40percento"
                YoutubeStartBrano(40, True)
            Case "50percento"
                YoutubeStartBrano(50, True)
            Case "60percento"
                YoutubeStartBrano(60, True)
            Case "70percento"
                YoutubeStartBrano(70, True)
            Case "80percento"
                YoutubeStartBrano(80, True)
            Case "90percento"
                YoutubeStartBrano(90, True)
            Case "100percento"
                YoutubeStartBrano(100, True)

            Case "finedelbrano"

                YoutubeStartBrano(100, False)
                moForm(miIndiceFormCorrente).msMemVoce = ""
                moForm(miIndiceFormCorrente).LeggiVoceMenu()

            ' Pause, stop, favourites and MP3 download hand over to their routines without reading
            ' the menu here.
            Case "pausacontinua"

                YoutubePausaContinua(False)

            Case "termineascolto"

                YoutubeControl("Stop")

            Case "aggiungeaipreferiti"

                YoutubeAggiungeAiPreferiti()

            Case "prelevainmp3"

                YoutubePrelevaMP3()

            Case "volumepiualto"

                YoutubeControl("VolumePlus")
                moForm(miIndiceFormCorrente).msMemVoce = ""
                moForm(miIndiceFormCorrente).LeggiVoceMenu()

            Case "volumepiubasso"

                YoutubeControl("VolumeMinus")
                moForm(miIndiceFormCorrente).msMemVoce = ""
                moForm(miIndiceFormCorrente).LeggiVoceMenu()

            ' Search. A one-field form asks for the text to look for. An empty answer just reads
            ' the menu again. Otherwise the results menu is built and the text is passed to
            ' YoutubeRicercheRecentiAggiorna. In both cases the selected entry is spoken
            ' afterwards.
            Case "ricerca"

                loCampi = New Campi
                loCampi.Aggiungi(TGStringhe.Traduzioni("dacercareinyoutube") & ":", Campi.Tipo.Testo, 255, "dacercareinyoutube", "", "", True, Nothing)
                loCampi.SOLVILIN.TGSintesiVocale.ing.Height = moForm(miIndiceFormCorrente).SOLVILIN.TGSintesiVocale.ing.Height
                moPictureBoxIngranditore.Controls.Remove(moForm(miIndiceFormCorrente).SOLVILIN.TGSintesiVocale.ing)
                loCampi.SOLVILIN.TGSintesiVocale.ing.Dock = Me.SOLVILIN.TGPosizioneIngranditore
                loCampi.SOLVILIN.TGSintesiVocale.ing.Visible = Not Me.SOLVILIN.TGIngranditoreDisattivato
                moForm(miIndiceFormCorrente).SOLVILIN.TGSintesiVocale.ing.Visible = Not Me.SOLVILIN.TGIngranditoreDisattivato
                loCampi.SOLVILIN.TGSintesiVocale.ing.Height = Me.SOLVILIN.TGHeightIngranditore
                loCampi.SOLVILIN.TGSintesiVocale.ing.GrandezzaCaratteri(Me.SOLVILIN.TGDimensioneCaratteriIngranditore)
                loCampi.SOLVILIN.TGSintesiVocale.ing.ColoreCaratteri(Me.SOLVILIN.ConvertiColore(Me.SOLVILIN.TGColoreDelleLettereIngranditore))
                loCampi.SOLVILIN.TGSintesiVocale.ing.ColoreSfondo(Me.SOLVILIN.ConvertiColore(Me.SOLVILIN.TGColoreDelloSfondoIngranditore))
                moPictureBoxIngranditore.Controls.Add(loCampi.SOLVILIN.TGSintesiVocale.ing)
                ingranditore = loCampi.SOLVILIN.TGSintesiVocale.ing
                laSelezione = loCampi.Chiama("")
                mbNoKeyUp = True
                AddHandler ingranditore.GotFocus, AddressOf IngranditoreGotFocus
                AddHandler ingranditore.Resize, AddressOf IngranditoreResize
                moPictureBoxIngranditore.Controls.Remove(loCampi.SOLVILIN.TGSintesiVocale.ing)
                moPictureBoxIngranditore.Controls.Add(moForm(miIndiceFormCorrente).SOLVILIN.TGSintesiVocale.ing)
                moForm(miIndiceFormCorrente).SOLVILIN.TGSintesiVocale.ing.Visible = Not Me.SOLVILIN.TGIngranditoreDisattivato
                ResizeOggetti()
                moForm(miIndiceFormCorrente).TGMenu(UBound(moForm(miIndiceFormCorrente).TGMenu)).Focus()
                moForm(miIndiceFormCorrente).TGNomeMenu(UBound(moForm(miIndiceFormCorrente).TGMenu)).Visible = True

                If laSelezione(0) = "" Then
                    moForm(miIndiceFormCorrente).LeggiMenu()
                    Do
                        Application.DoEvents()
                    Loop Until moForm(miIndiceFormCorrente).SOLVILIN.TGSintesiVocale.WaitUntilDone(10)
                Else
                    CaricaMenuRisultatiRicercaYoutube("ricercarisultatiyoutube", laSelezione(0))
                    YoutubeRicercheRecentiAggiorna(laSelezione(0))
                End If

                lnPosizioneMenu = moForm(miIndiceFormCorrente).TGMenu(UBound(moForm(miIndiceFormCorrente).TGMenu)).SelectedIndex
                If Me.SOLVILIN.TGLingua = "IT" Then lsVoceLetta = TGStringhe.ParoleSpeciali(moForm(miIndiceFormCorrente).TGVociMenuLettura(lnPosizioneMenu).ToString)
                lsMessaggio = moForm(miIndiceFormCorrente).TGVociMenuLettura(lnPosizioneMenu).ToString
                moForm(miIndiceFormCorrente).SOLVILIN.TGSintesiVocale.Leggi(lsMessaggio, lsVoceLetta, "", 0, 0, True)
                mbNoKeyUp = False

            ' Video address. It is accepted when the trimmed text contains "v=" and is at least 13
            ' characters long, two for "v=" plus an 11-character id.
            Case "scriviindirizzo"
                loCampi = New Campi
                loCampi.Aggiungi(TGStringhe.Traduzioni("indirizzodiunvideoyoutube") & ":", Campi.Tipo.Testo, 0, "indirizzodiunvideoyoutube", "", "", True, Nothing)
                loCampi.SOLVILIN.TGSintesiVocale.ing.Height = moForm(miIndiceFormCorrente).SOLVILIN.TGSintesiVocale.ing.Height
                moPictureBoxIngranditore.Controls.Remove(moForm(miIndiceFormCorrente).SOLVILIN.TGSintesiVocale.ing)
                loCampi.SOLVILIN.TGSintesiVocale.ing.Dock = Me.SOLVILIN.TGPosizioneIngranditore
                loCampi.SOLVILIN.TGSintesiVocale.ing.Visible = Not Me.SOLVILIN.TGIngranditoreDisattivato
                moForm(miIndiceFormCorrente).SOLVILIN.TGSintesiVocale.ing.Visible = Not Me.SOLVILIN.TGIngranditoreDisattivato
                loCampi.SOLVILIN.TGSintesiVocale.ing.Height = Me.SOLVILIN.TGHeightIngranditore
                loCampi.SOLVILIN.TGSintesiVocale.ing.GrandezzaCaratteri(Me.SOLVILIN.TGDimensioneCaratteriIngranditore)
                loCampi.SOLVILIN.TGSintesiVocale.ing.ColoreCaratteri(Me.SOLVILIN.ConvertiColore(Me.SOLVILIN.TGColoreDelleLettereIngranditore))
                loCampi.SOLVILIN.TGSintesiVocale.ing.ColoreSfondo(Me.SOLVILIN.ConvertiColore(Me.SOLVILIN.TGColoreDelloSfondoIngranditore))
                moPictureBoxIngranditore.Controls.Add(loCampi.SOLVILIN.TGSintesiVocale.ing)
                ingranditore = loCampi.SOLVILIN.TGSintesiVocale.ing
                laSelezione = loCampi.Chiama("")
                mbNoKeyUp = True
                AddHandler ingranditore.GotFocus, AddressOf IngranditoreGotFocus
                AddHandler ingranditore.Resize, AddressOf IngranditoreResize
                moPictureBoxIngranditore.Controls.Remove(loCampi.SOLVILIN.TGSintesiVocale.ing)
                moPictureBoxIngranditore.Controls.Add(moForm(miIndiceFormCorrente).SOLVILIN.TGSintesiVocale.ing)
                moForm(miIndiceFormCorrente).SOLVILIN.TGSintesiVocale.ing.Visible = Not Me.SOLVILIN.TGIngranditoreDisattivato
                ResizeOggetti()
                moForm(miIndiceFormCorrente).TGMenu(UBound(moForm(miIndiceFormCorrente).TGMenu)).Focus()
                moForm(miIndiceFormCorrente).TGNomeMenu(UBound(moForm(miIndiceFormCorrente).TGMenu)).Visible = True

                If laSelezione(0) <> "" Then
                    If InStr(Trim(laSelezione(0)), "v=") > 0 And Len(Trim(laSelezione(0))) >= 13 Then
                        lnPosizioneMenu = moForm(miIndiceFormCorrente).TGMenu(UBound(moForm(miIndiceFormCorrente).TGMenu)).SelectedIndex
                        ' The id is the 11 characters after "v=". In "p?v=abcdefghijk", InStr
                        ' finds "v=" at 3, and Mid takes 11 characters from position 5.
                        msIdVideoYoutube = Mid(Trim(laSelezione(0)), InStr(Trim(laSelezione(0)), "v=") + 2, 11)
                        ' State 9 is set before YoutubeLanciaVideo. The state timer starts only
                        ' when the launch returns True.
                        mbtYoutubeState = 9
                        If YoutubeLanciaVideo() Then tmrYoutubeState.Enabled = True
                        ' The saved position is lowered by one when the current menu starts with
                        ' the now-playing entry. The YouTube menu is then refilled in place by a
                        ' recursive call with pbSovrascrivi True, and the position is selected
                        ' again while reading is suppressed.
                        If moForm(miIndiceFormCorrente).TGVociMenu(0).ToString <> "ricerca" Then lnPosizioneMenu -= 1
                        NuovoMenu("youtube", False, True)
                        moForm(miIndiceFormCorrente).mbNonLeggere = True
                        moForm(miIndiceFormCorrente).TGMenu(UBound(moForm(miIndiceFormCorrente).TGMenu)).SetSelected(lnPosizioneMenu, True)
                        moForm(miIndiceFormCorrente).mbNonLeggere = False
                    Else
                        ' An address that fails the check only gets a notice. The menu is then
                        ' read again as in the other cases.
                        loMessaggio = New MessageBox
                        lsMessaggio = TGStringhe.Traduzioni("indirizzoyoutubenonvalido")
                        loMessaggio.SOLVILIN.TGSintesiVocale.ing.Dock = Me.SOLVILIN.TGPosizioneIngranditore
                        loMessaggio.SOLVILIN.TGSintesiVocale.ing.Visible = Not Me.SOLVILIN.TGIngranditoreDisattivato
                        moForm(miIndiceFormCorrente).SOLVILIN.TGSintesiVocale.ing.Visible = False
                        loMessaggio.SOLVILIN.TGSintesiVocale.ing.Height = Me.SOLVILIN.TGHeightIngranditore
                        loMessaggio.SOLVILIN.TGSintesiVocale.ing.GrandezzaCaratteri(Me.SOLVILIN.TGDimensioneCaratteriIngranditore)
                        loMessaggio.SOLVILIN.TGSintesiVocale.ing.ColoreCaratteri(Me.SOLVILIN.ConvertiColore(Me.SOLVILIN.TGColoreDelleLettereIngranditore))
                        loMessaggio.SOLVILIN.TGSintesiVocale.ing.ColoreSfondo(Me.SOLVILIN.ConvertiColore(Me.SOLVILIN.TGColoreDelloSfondoIngranditore))
                        moPictureBoxIngranditore.Controls.Add(loMessaggio.SOLVILIN.TGSintesiVocale.ing)
                        ingranditore = loMessaggio.SOLVILIN.TGSintesiVocale.ing
                        loMessaggio.Chiama(lsMessaggio, MessageBox.Bottoni.Ok, True, "")
                        mbNoKeyUp = True
                        AddHandler ingranditore.GotFocus, AddressOf IngranditoreGotFocus
                        AddHandler ingranditore.Resize, AddressOf IngranditoreResize
                        moPictureBoxIngranditore.Controls.Remove(loMessaggio.SOLVILIN.TGSintesiVocale.ing)
                        moForm(miIndiceFormCorrente).SOLVILIN.TGSintesiVocale.ing.Visible = Not Me.SOLVILIN.TGIngranditoreDisattivato
                    End If
                End If

                moForm(miIndiceFormCorrente).LeggiMenu()
                Do
                    Application.DoEvents()
                Loop Until moForm(miIndiceFormCorrente).SOLVILIN.TGSintesiVocale.WaitUntilDone(10)

                lnPosizioneMenu = moForm(miIndiceFormCorrente).TGMenu(UBound(moForm(miIndiceFormCorrente).TGMenu)).SelectedIndex
                If Me.SOLVILIN.TGLingua = "IT" Then lsVoceLetta = TGStringhe.ParoleSpeciali(moForm(miIndiceFormCorrente).TGVociMenuLettura(lnPosizioneMenu).ToString)
                lsMessaggio = moForm(miIndiceFormCorrente).TGVociMenuLettura(lnPosizioneMenu).ToString
                moForm(miIndiceFormCorrente).SOLVILIN.TGSintesiVocale.Leggi(lsMessaggio, lsVoceLetta, "", 0, 0, True)
                mbNoKeyUp = False

            ' These three entries hand over entirely to their routines.
            Case "youtubepreferiti"
                YoutubePreferiti()
            Case "youtuberecenti"
                YoutubeRecenti(False)
            Case "youtubericercherecenti"
                YoutubeRicercheRecenti(False)
            ' Stored lists. When YOUTUBELISTE has rows, a menu of list names is built, each entry
            ' with the id "youtubeliste|#lista#|<name>". The split at the top of this method turns
            ' such an id into the list's own menu. With no rows nothing is shown, and the
            ' connection is closed.
            Case "liste"

                Call TGDataBase.ApriConnessione(Me.SOLVILIN.PathPrincipale & "\DataBase\Impostazioni.mdb")
                lsSql = "Select NOMELISTA From YOUTUBELISTE Order By NOMELISTA"
                loDataSetVoci = TGDataBase.Query(lsSql, "YoutubeListe")

                If loDataSetVoci.Tables("YoutubeListe").Rows.Count > 0 Then
                    If Me.SOLVILIN.TGLingua = "IT" Then
                        moForm(miIndiceFormCorrente).Text = TGStringhe.EliminaAccenti(TGStringhe.Traduzioni("menu"))
                    Else
                        moForm(miIndiceFormCorrente).Text = TGStringhe.Traduzioni("menu")
                    End If
                    moForm(miIndiceFormCorrente).CreaMenu("youtubeliste", TGStringhe.Traduzioni("youtubeliste"), "MenuPrincipale", False, "")
                    For lnI = 0 To loDataSetVoci.Tables("YoutubeListe").Rows.Count - 1
                        moForm(miIndiceFormCorrente).AggiungiVoceMenu(loDataSetVoci.Tables("YoutubeListe").Rows(lnI)(0).ToString, "youtubeliste" & "|#lista#|" & loDataSetVoci.Tables("YoutubeListe").Rows(lnI)(0).ToString, "", Nothing, False)
                    Next
                    AddHandler moForm(miIndiceFormCorrente).TGMenu(UBound(moForm(miIndiceFormCorrente).TGMenu)).KeyUp, AddressOf MenuKeyUp
                    RemoveHandler moForm(miIndiceFormCorrente).Activated, AddressOf FormActivated
                    RemoveHandler moForm(miIndiceFormCorrente).LostFocus, AddressOf FormLostFocus
                    AddHandler moForm(miIndiceFormCorrente).Activated, AddressOf FormActivated
                    AddHandler moForm(miIndiceFormCorrente).LostFocus, AddressOf FormLostFocus
                    AddHandler moForm(miIndiceFormCorrente).TGMenu(UBound(moForm(miIndiceFormCorrente).TGMenu)).Click, AddressOf MenuClick
                    AddHandler moForm(miIndiceFormCorrente).TGMenu(UBound(moForm(miIndiceFormCorrente).TGMenu)).DoubleClick, AddressOf MenuDoubleClick
                    ResizeOggetti()
                    moForm(miIndiceFormCorrente).SOLVILIN.TGSintesiVocale.ing.Visible = Not Me.SOLVILIN.TGIngranditoreDisattivato
                    moPictureBoxIngranditore.Controls.Add(moForm(miIndiceFormCorrente).SOLVILIN.TGSintesiVocale.ing)
                    ingranditore = moForm(miIndiceFormCorrente).SOLVILIN.TGSintesiVocale.ing
                    AddHandler ingranditore.GotFocus, AddressOf IngranditoreGotFocus
                    AddHandler ingranditore.Resize, AddressOf IngranditoreResize
                    moForm(miIndiceFormCorrente).ChiamaMenu("youtubeliste", False, 0)
                End If
                TGDataBase.ChiudiConnessione()

            ' Videos of the list named in msTitoloExtra, for playing or for deleting. The menu id
            ' chosen here becomes the prefix of every entry id.
            Case "ascoltoascelta", "cancellazionevideo"
                lsMessaggio = ""
                Select Case psIdMenu
                    Case "ascoltoascelta"
                        lsMessaggio = "youtubelista"
                    Case "cancellazionevideo"
                        lsMessaggio = "youtubelistacancellazione"
                End Select
                If Me.SOLVILIN.TGLingua = "IT" Then
                    moForm(miIndiceFormCorrente).Text = TGStringhe.EliminaAccenti(TGStringhe.Traduzioni("menu"))
                Else
                    moForm(miIndiceFormCorrente).Text = TGStringhe.Traduzioni("menu")
                End If
                Call TGDataBase.ApriConnessione(Me.SOLVILIN.PathPrincipale & "\DataBase\Impostazioni.mdb")
                ' Single quotes in the name are doubled for the SQL literal, so L'alba becomes
                ' L''alba. Rows(0) of this query is read next, so the list must exist.
                lsSql = "Select INDICE From YOUTUBELISTE Where NOMELISTA='" & Replace(msTitoloExtra, "'", "''") & "'"
                loDataSetVoci = TGDataBase.Query(lsSql, "YoutubeListe")

                lsSql = "Select IDVIDEO, TITOLO, DURATA From YOUTUBELISTEVIDEO Where IDLISTA=" & loDataSetVoci.Tables("YoutubeListe").Rows(0)(0) & " Order By NRORDINE"
                loDataSetVoci = TGDataBase.Query(lsSql, "YoutubeListeVideo")
                If loDataSetVoci.Tables("YoutubeListeVideo").Rows.Count > 0 Then

                    moForm(miIndiceFormCorrente).CreaMenu(lsMessaggio, Replace(TGStringhe.Traduzioni("youtubelista"), "###NOMELISTA###", """" & msTitoloExtra & """"), "MenuPrincipale", True, "")
                    For lnI = 0 To loDataSetVoci.Tables("YoutubeListeVideo").Rows.Count - 1
                        ' DURATA holds seconds. For example, 125 becomes a TimeSpan printed as
                        ' 00:02:05, which ConvertiTempoInStringa turns into the entry description.
                        ' Each id has the form "<menu>|#link#|<IDVIDEO>|#secondi#|<DURATA>".
                        loTimeSpan = New TimeSpan(0, 0, CInt(loDataSetVoci.Tables("YoutubeListeVideo").Rows(lnI)(2).ToString))
                        moForm(miIndiceFormCorrente).AggiungiVoceMenu(loDataSetVoci.Tables("YoutubeListeVideo").Rows(lnI)(1), lsMessaggio & "|#link#|" & loDataSetVoci.Tables("YoutubeListeVideo").Rows(lnI)(0).ToString _
                                                & "|#secondi#|" & loDataSetVoci.Tables("YoutubeListeVideo").Rows(lnI)(2), TGStringhe.ConvertiTempoInStringa(loTimeSpan.ToString), Nothing, False)
                    Next
                    AddHandler moForm(miIndiceFormCorrente).TGMenu(UBound(moForm(miIndiceFormCorrente).TGMenu)).KeyUp, AddressOf MenuKeyUp
                    RemoveHandler moForm(miIndiceFormCorrente).Activated, AddressOf FormActivated
                    RemoveHandler moForm(miIndiceFormCorrente).LostFocus, AddressOf FormLostFocus
                    AddHandler moForm(miIndiceFormCorrente).Activated, AddressOf FormActivated
                    AddHandler moForm(miIndiceFormCorrente).LostFocus, AddressOf FormLostFocus
                    AddHandler moForm(miIndiceFormCorrente).TGMenu(UBound(moForm(miIndiceFormCorrente).TGMenu)).Click, AddressOf MenuClick
                    AddHandler moForm(miIndiceFormCorrente).TGMenu(UBound(moForm(miIndiceFormCorrente).TGMenu)).DoubleClick, AddressOf MenuDoubleClick
                    ResizeOggetti()
                    moForm(miIndiceFormCorrente).SOLVILIN.TGSintesiVocale.ing.Dock = Me.SOLVILIN.TGPosizioneIngranditore
                    moForm(miIndiceFormCorrente).SOLVILIN.TGSintesiVocale.ing.Visible = Not Me.SOLVILIN.TGIngranditoreDisattivato
                    moPictureBoxIngranditore.Controls.Remove(moForm(miIndiceFormIngranditoreRemove).SOLVILIN.TGSintesiVocale.ing)
                    moPictureBoxIngranditore.Controls.Remove(moForm(miIndiceFormCorrente).SOLVILIN.TGSintesiVocale.ing)
                    moPictureBoxIngranditore.Controls.Add(moForm(miIndiceFormCorrente).SOLVILIN.TGSintesiVocale.ing)
                    ingranditore = moForm(miIndiceFormCorrente).SOLVILIN.TGSintesiVocale.ing
                    AddHandler ingranditore.GotFocus, AddressOf IngranditoreGotFocus
                    AddHandler ingranditore.Resize, AddressOf IngranditoreResize
                    mbDuplica = True

                    moForm(miIndiceFormCorrente).ChiamaMenu(lsMessaggio, False, 0)
                Else
                    ' An empty list only shows the notice, and no menu is stacked.
                    MessaggeBoxMivaTro("lalistaevuota", False, "", "")
                End If
                TGDataBase.ChiudiConnessione()
        End Select

        ' Size values from the font-size menus. "grandezzaordinari|14" writes
        ' DIMENSIONECARATTERIORDINARI=14 and sets TGDimensioneCaratteriOrdinari to 14; the
        ' magnifier prefix sets its own column the same way. The size menu is then closed, and the
        ' menu below it is read.
        If InStr(psIdMenu, "grandezzadellelettereingranditore|") > 0 _
            Or InStr(psIdMenu, "grandezzaordinari|") > 0 Then
            laVoci = Split(psIdMenu, "|")

            Call TGDataBase.ApriConnessione(Me.SOLVILIN.PathPrincipale & "\DataBase\Impostazioni.mdb")
            lsSql = "Update SCHERMO set"
            If InStr(psIdMenu, "grandezzadellelettereingranditore|") > 0 Then lsSql &= " DIMENSIONECARATTERIINGRANDITORE=" & laVoci(1)
            If InStr(psIdMenu, "grandezzaordinari|") > 0 Then lsSql &= " DIMENSIONECARATTERIORDINARI=" & laVoci(1)
            Call TGDataBase.Command(lsSql)
            Call TGDataBase.ChiudiConnessione()

            If InStr(psIdMenu, "grandezzadellelettereingranditore|") > 0 Then Me.SOLVILIN.TGDimensioneCaratteriIngranditore = laVoci(1)
            If InStr(psIdMenu, "grandezzaordinari|") > 0 Then Me.SOLVILIN.TGDimensioneCaratteriOrdinari = laVoci(1)

            moForm(miIndiceFormCorrente).ChiudiMenu()
            mbNoKeyUp = True
            ResizeOggetti()
            moForm(miIndiceFormCorrente).TGMenu(UBound(moForm(miIndiceFormCorrente).TGMenu)).Focus()
            moForm(miIndiceFormCorrente).TGNomeMenu(UBound(moForm(miIndiceFormCorrente).TGMenu)).Visible = True

            moForm(miIndiceFormCorrente).LeggiMenu()
            Do
                Application.DoEvents()
            Loop Until moForm(miIndiceFormCorrente).SOLVILIN.TGSintesiVocale.WaitUntilDone(10)

            lnPosizioneMenu = moForm(miIndiceFormCorrente).TGMenu(UBound(moForm(miIndiceFormCorrente).TGMenu)).SelectedIndex
            If Me.SOLVILIN.TGLingua = "IT" Then lsVoceLetta = TGStringhe.ParoleSpeciali(moForm(miIndiceFormCorrente).TGVociMenuLettura(lnPosizioneMenu).ToString)
            lsMessaggio = moForm(miIndiceFormCorrente).TGVociMenuLettura(lnPosizioneMenu).ToString
            moForm(miIndiceFormCorrente).SOLVILIN.TGSintesiVocale.Leggi(lsMessaggio, lsVoceLetta, "", 0, 0, True)
            mbNoKeyUp = False
        End If

        ' Colour values. The prefix picks the SCHERMO column and the setting, so
        ' "coloredellosfondo|nero" becomes Update SCHERMO set COLOREDELLOSFONDO='nero'. Each
        ' prefix ends with "|", so "coloredellosfondo|" does not match the ...ordinari| or
        ' ...ingranditore| ids, and only one column is chosen.
        If InStr(psIdMenu, "coloredellelettereingranditore|") > 0 Or InStr(psIdMenu, "coloredellosfondoingranditore|") > 0 _
            Or InStr(psIdMenu, "coloredelcursoreingranditore|") > 0 _
            Or InStr(psIdMenu, "coloredellelettereordinari|") > 0 Or InStr(psIdMenu, "coloredellosfondoordinari|") > 0 Or InStr(psIdMenu, "coloredellosfondo|") > 0 Then
            laVoci = Split(psIdMenu, "|")

            Call TGDataBase.ApriConnessione(Me.SOLVILIN.PathPrincipale & "\DataBase\Impostazioni.mdb")
            lsSql = ""

            If InStr(psIdMenu, "coloredellelettereingranditore|") <> 0 Then
                lsSql = "COLOREDELLELETTEREINGRANDITORE"
            End If
            If InStr(psIdMenu, "coloredellosfondoingranditore|") <> 0 Then
                lsSql = "COLOREDELLOSFONDOINGRANDITORE"
            End If
            If InStr(psIdMenu, "coloredelcursoreingranditore|") <> 0 Then
                lsSql = "COLOREDELCURSOREINGRANDITORE"
            End If
            If InStr(psIdMenu, "coloredellelettereordinari|") <> 0 Then
                lsSql = "COLOREDELLELETTEREORDINARI"
            End If
            If InStr(psIdMenu, "coloredellosfondoordinari|") <> 0 Then
                lsSql = "COLOREDELLOSFONDOORDINARI"
            End If
            If InStr(psIdMenu, "coloredellosfondo|") <> 0 Then
                lsSql = "COLOREDELLOSFONDO"
            End If

            lsSql = "Update SCHERMO set " & lsSql & "='" & laVoci(1) & "'"

            Call TGDataBase.Command(lsSql)
            Call TGDataBase.ChiudiConnessione()

            If InStr(psIdMenu, "coloredellelettereingranditore|") <> 0 Then
                Me.SOLVILIN.TGColoreDelleLettereIngranditore = laVoci(1)
            End If
            If InStr(psIdMenu, "coloredellosfondoingranditore|") <> 0 Then
                Me.SOLVILIN.TGColoreDelloSfondoIngranditore = laVoci(1)
            End If
            If InStr(psIdMenu, "coloredelcursoreingranditore|") <> 0 Then
                Me.SOLVILIN.TGColoreDelCursoreIngranditore = laVoci(1)
            End If
            If InStr(psIdMenu, "coloredellelettereordinari|") <> 0 Then
                Me.SOLVILIN.TGColoreDelleLettereOrdinari = laVoci(1)
            End If
            If InStr(psIdMenu, "coloredellosfondoordinari|") <> 0 Then
                Me.SOLVILIN.TGColoreDelloSfondoOrdinari = laVoci(1)
            End If
            If InStr(psIdMenu, "coloredellosfondo|") <> 0 Then
                Me.SOLVILIN.TGColoreDelloSfondo = laVoci(1)
            End If

            ' As with sizes, the colour menu is closed, and the menu below it is read and its
            ' selected entry spoken.
            moForm(miIndiceFormCorrente).ChiudiMenu()
            mbNoKeyUp = True
            ResizeOggetti()
            moForm(miIndiceFormCorrente).TGMenu(UBound(moForm(miIndiceFormCorrente).TGMenu)).Focus()
            moForm(miIndiceFormCorrente).TGNomeMenu(UBound(moForm(miIndiceFormCorrente).TGMenu)).Visible = True

            moForm(miIndiceFormCorrente).LeggiMenu()
            Do
                Application.DoEvents()
            Loop Until moForm(miIndiceFormCorrente).SOLVILIN.TGSintesiVocale.WaitUntilDone(10)

            lnPosizioneMenu = moForm(miIndiceFormCorrente).TGMenu(UBound(moForm(miIndiceFormCorrente).TGMenu)).SelectedIndex
            If Me.SOLVILIN.TGLingua = "IT" Then lsVoceLetta = TGStringhe.ParoleSpeciali(moForm(miIndiceFormCorrente).TGVociMenuLettura(lnPosizioneMenu).ToString)
            lsMessaggio = moForm(miIndiceFormCorrente).TGVociMenuLettura(lnPosizioneMenu).ToString
            moForm(miIndiceFormCorrente).SOLVILIN.TGSintesiVocale.Leggi(lsMessaggio, lsVoceLetta, "", 0, 0, True)
            mbNoKeyUp = False
        End If

        ' Recent-search entries carry their text after "|#chiave#|". The text is passed to
        ' YoutubeRicercheRecentiAggiorna, the recent-searches menu is rebuilt with True, and the
        ' results for that text are loaded.
        If InStr(psIdMenu, "ricercheinyoutuberecenti|#chiave#|") > 0 Then
            laVoci = Split(psIdMenu, "|#chiave#|")
            YoutubeRicercheRecentiAggiorna(laVoci(1))
            YoutubeRicercheRecenti(True)
            CaricaMenuRisultatiRicercaYoutube("ricercarisultatiyoutube", laVoci(1))
        End If

    End Sub

End Class
