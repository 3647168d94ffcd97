Partial Public Class Campi
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' True when the last separator found by Ctrl+Right was a space.
    ''' </summary>
    Dim mbSpazioTrovato As Boolean
    Dim mbFlagRiservato As Boolean


    ''' <summary>
    ''' msTipoValoriDiRitorno is indexed by the position in moTxtCampoMese, so the two arrays must
    ''' correspond entry by entry.
    ''' </summary>
    Private Sub TextBoxMeseKeyPress(sender As Object, e As KeyPressEventArgs)

        Dim liIndex As Integer

        'Ricavo qual'è il campo da GESTIRE
        liIndex = Array.IndexOf(moTxtCampoMese, sender)

        'Se premo il tasto CTRL non faccio nulla e non emetto alcun suono
        If mbCtrlPremuto = True Then Exit Sub

        'Controllo il tipo di valori di ritorno del campo selezionato, se è NUMERICO posso immettere solo numeri
        If msTipoValoriDiRitorno(liIndex) = enumTipoValoriCampo.Numerico Then

            ' And binds tighter than Or, so this is (digit) Or Backspace. Backspace must pass or
            ' the field could not be corrected.
            If e.KeyChar >= "0" And e.KeyChar <= "9" Or e.KeyChar = Convert.ToChar(Keys.Back) Then  'Se ho immesso un NUMERO
                e.Handled = False

                ' Backspace passes the filter but is not spoken here.
                If SOLVILIN.TGLeggiCaratteri = True And Asc(e.KeyChar) <> Keys.Back Then
                    SOLVILIN.TGSintesiVocale.LeggiCarattere(e.KeyChar, "", 0, 0, False)
                End If

            Else 'se non ho immesso un NUMERO leggo il messaggio di errore
                SOLVILIN.TGSintesiVocale.Leggi(TGStringhe.Traduzioni("meseerratosolonumeri"), "", "", 0, 0, True)
                e.Handled = True 'e non attivo la funzione del tasto
            End If

        End If


        ' Reached only without Ctrl, since Ctrl exits above.
        If mbShiftPremuto = True Then
            mbNonLeggereCampo = True
        End If
    End Sub


    ''' <summary>
    ''' Same rules as the month handler, with its index taken from moTxtCampoAnno. Only the error
    ''' message differs.
    ''' </summary>
    Private Sub TextBoxAnnoKeyPress(sender As Object, e As KeyPressEventArgs)


        Dim liIndex As Integer

        'Ricavo qual'è il campo da GESTIRE
        liIndex = Array.IndexOf(moTxtCampoAnno, sender)

        'Se premo il tasto CTRL non faccio nulla e non emetto alcun suono
        If mbCtrlPremuto = True Then Exit Sub

        'Controllo il tipo di valori di ritorno del campo selezionato, se è NUMERICO posso immettere solo numeri
        If msTipoValoriDiRitorno(liIndex) = enumTipoValoriCampo.Numerico Then

            If e.KeyChar >= "0" And e.KeyChar <= "9" Or e.KeyChar = Convert.ToChar(Keys.Back) Then  'Se ho immesso un NUMERO
                e.Handled = False

                If SOLVILIN.TGLeggiCaratteri = True And Asc(e.KeyChar) <> Keys.Back Then

                    SOLVILIN.TGSintesiVocale.LeggiCarattere(e.KeyChar, "", 0, 0, False)

                End If

            Else 'se non ho immesso un NUMERO leggo il messaggio di errore
                SOLVILIN.TGSintesiVocale.Leggi(TGStringhe.Traduzioni("tastononvalido"), "", "", 0, 0, True)
                e.Handled = True 'e non attivo la funzione del tasto
            End If

        End If

        If mbShiftPremuto = True Then
            mbNonLeggereCampo = True
        End If

    End Sub

    ''' <summary>
    ''' Whitespace-only text counts as empty. Otherwise the text is copied with its spaces. The Ctrl
    ''' flag set at the end keeps the month and year KeyPress handlers silent.
    ''' </summary>
    Private Sub CampoCopiato(ByVal poTextBox As TextBox)

        'Memorizzo il campo sulla Clipboard
        If Trim(poTextBox.Text) <> "" Then
            Clipboard.SetText(poTextBox.Text)
            SOLVILIN.TGSintesiVocale.Leggi(TGStringhe.Traduzioni("copiato"), "", "", 0, 0, True)
        Else
            SOLVILIN.TGSintesiVocale.Leggi(TGStringhe.Traduzioni("noncopiato"), "", "", 0, 0, True)
        End If

        'Imposto il flag su TRUE, in questo modo non emette suoni per i caratteri presenti nel campo
        mbCtrlPremuto = True

    End Sub

    ''' <summary>
    ''' Checks the clipboard against the field's value type before the text box's own paste.
    ''' Numerico and EtaCampi take integers only. Decimale takes one decimal separator, with dots
    ''' turned into commas. Returns False to cancel the paste.
    ''' </summary>
    Private Function CampoIncollato(ByVal poTextBox As TextBox, ByVal piIndiceCampoCorrente As Integer) As Boolean

        Dim lbTroncato As Boolean
        Dim lsMsg As String
        Dim liCarattere As Integer
        Dim lsCampo As String

        'Imposto il flag su TRUE, in questo modo non emette suoni per i caratteri presenti nel campo
        mbCtrlPremuto = True

        'Controllo se in memoria c'è qualcosa
        If Trim(Clipboard.GetText) <> "" Then

            'CConterllo il tipo  di campo su cui incollo il contenuto della memoria

            'Se i tipi campi sono NUMERICO e NUMERICO ETÀ
            Select Case msTipoValoriDiRitorno(piIndiceCampoCorrente)
                Case enumTipoValoriCampo.Numerico, enumTipoValoriCampo.EtaCampi

                    'Se ho incollato un carattere che non è un numero, l'incollamento non legge nulla
                    lsMsg = Clipboard.GetText

                    ' IsNumeric follows the current culture, so which separators and signs pass
                    ' depends on the machine's regional settings.
                    If IsNumeric(Clipboard.GetText) = False Then
                        SOLVILIN.TGSintesiVocale.Leggi(TGStringhe.Traduzioni("incollasolonumeriinteri"), "", "", 0, 0, True)
                        ' Return Nothing in a Boolean function yields False, so TextBoxKeyDown
                        ' suppresses the Ctrl+V and nothing is pasted.
                        Return Nothing
                    End If

                    'Se  è presente il punto lo converto in virgola, serve per la lettura del tasto successivo
                    If InStr(Clipboard.GetText, ".", vbBinaryCompare) > 0 Then
                        ' Every dot becomes a comma and the clipboard is rewritten. "1.000" turns
                        ' into "1,000" and is then refused by the comma check below, so integer
                        ' fields accept only digit strings with no separator.
                        lsMsg = Replace(lsMsg, ".", ",", 1, -1, vbBinaryCompare)
                        Clipboard.SetText(lsMsg)
                    End If

                    'Se sono incollati caratteri che non sono numeri, avvsio che verranno incollati solo i numeri interi
                    If InStr(Clipboard.GetText, ",", vbBinaryCompare) > 0 Then
                        SOLVILIN.TGSintesiVocale.Leggi(TGStringhe.Traduzioni("incollasolonumeriinteri"), "", "", 0, 0, True)
                        Return Nothing
                    End If

                Case enumTipoValoriCampo.Decimale
                    'Campi con numeri decimali, posso incollare solo caratteri numerici e la funzione sostituisce il punto ( se copiato) con la virgola
                    If IsNumeric(Clipboard.GetText) = False Then
                        SOLVILIN.TGSintesiVocale.Leggi(TGStringhe.Traduzioni("incollasolonumeri"), "", "", 0, 0, True)
                        Return Nothing
                    Else
                        'Se numeric posso incollare solo caratteri numerici e se sono presenti i punti li sostituisco con le virgole
                        lsCampo = Clipboard.GetText
                        liCarattere = InStr(Clipboard.GetText, ".", vbBinaryCompare)
                        If liCarattere > 0 Then
                            lsCampo = Replace(lsCampo, ".", ",", 1, -1, vbBinaryCompare)
                            ' The search starts one past the first dot, so only a separator after
                            ' it causes refusal. "3.14" becomes "3,14" and is pasted. Text with
                            ' commas but no dot skips this block and is pasted unchanged.
                            If InStr(liCarattere + 1, lsCampo, ",", vbBinaryCompare) > 0 Then
                                SOLVILIN.TGSintesiVocale.Leggi(TGStringhe.Traduzioni("incollasolonumeri"), "", "", 0, 0, True)
                                Return Nothing
                            Else
                                Clipboard.SetText(lsCampo)
                            End If
                        End If
                    End If
            End Select
            'Se sono nel primo campo cancello quello che c'è
            If mbTextBoxGotFocus = True Then
                ' While the entry flag is set, a paste replaces the whole content instead of
                ' inserting, just as typing does.
                mbTextBoxGotFocus = False
                poTextBox.Text = ""

            End If

            'Se la lunghezza del campo è maggiore del campo imposto il troncamento a TRUE
            If Len(poTextBox.Text) + Len(Clipboard.GetText) > poTextBox.MaxLength Then lbTroncato = True

            ' The announced text is the clipboard after any dot-to-comma change, which is what the
            ' text box will paste. The check above counts the whole current text plus the
            ' clipboard. With MaxLength 5, "123" and a clipboard of "456" give 6, so the
            ' truncation notice follows.
            SOLVILIN.TGSintesiVocale.Leggi(TGStringhe.Traduzioni("incollato") & " " & Clipboard.GetText, "", "", 0, 0, True)

            ' Polls the speech engine every 10 ms until it reports done, so the next message
            ' starts after this one. The form does not respond meanwhile.
            Do While SOLVILIN.TGSintesiVocale.WaitUntilDone(10) = False
            Loop

            'Emetto il troncamento
            If lbTroncato = True Then
                SOLVILIN.TGSintesiVocale.Leggi(TGStringhe.Traduzioni("troncamento"), "", "", 0, 0, True)
                ' Truncation still returns True, so the paste goes ahead and the text box keeps
                ' only what fits MaxLength.
                Return True
            End If

        Else
            'Se non ho nulla in memoria
            SOLVILIN.TGSintesiVocale.Leggi(TGStringhe.Traduzioni("noncopiato"), "", "", 0, 0, True)
        End If
        ' Also reached with an empty clipboard, so Ctrl+V is not suppressed then.
        Return True

    End Function


    ''' <summary>
    ''' One-level undo that restores msMemCampo. Setting the entry flag means the next typed
    ''' character or paste replaces the restored value rather than extending it.
    ''' </summary>
    Private Sub CampoAnnullato(ByVal poTextBox As TextBox)


        'Imposto il flag ANNULLA a TRUE in modo da gestire l'annullamento del campo
        mbAnnullato = True

        'Gestione di CTRL perchè, essendo l'ultima azione, deve essere gestita in modo diretto
        mbCtrlPremuto = True

        'Gestisco il flag per l'entrata del TEXTBOX campo in modo  che la procedura di GOTFOCUS possa gestire l'annullamento
        mbTextBoxGotFocus = True

        'Ridefinisco il valore del campo con il valore antecedente alla commessa della CTRL Z
        poTextBox.Text = msMemCampo

        'Emetto il suono di CTRL Z
        SOLVILIN.TGSintesiVocale.Leggi(TGStringhe.Traduzioni("annullato"), "", "", 0, 0, True)

        Do While SOLVILIN.TGSintesiVocale.WaitUntilDone(10) = False
        Loop

        ' A blank saved value is not spoken, only the "annullato" notice.
        If Trim(msMemCampo) <> "" Then
            SOLVILIN.TGSintesiVocale.Leggi(msMemCampo, "", "", 0, 0, True)
        End If

    End Sub


    ''' <summary>
    ''' Ctrl+Right reads the next word, where words end at any entry of msCaratteri. The first press
    ''' after entering (mbPrimoCarattere False) reads from the start without moving the caret. Later
    ''' presses move the caret and read from there. mbSpazioTrovato records whether the nearest
    ''' separator found was a space, which sets the next start offset.
    ''' </summary>
    Private Sub CtrlRight(ByVal poTextBox As TextBox)

        Dim lsArrayCaratteri() As String
        Dim lsBuffer As String
        Dim lsCarattere As String
        Dim liCarattereCorrente As Integer
        Dim liPosizione As Integer
        Dim liPosizioneIniziale As Integer
        Dim liPosizioneUltima As Integer
        Dim liNumCarattere As Integer
        Dim lbTrovato As Boolean
        Dim liIndex As Integer

        'Imposto il flag su TRUE
        mbCtrlPremuto = True
        mbInizioCampo = False

        'Se il campo è vuoto
        If Trim(poTextBox.Text) = "" Then
            SOLVILIN.TGSintesiVocale.Leggi(TGStringhe.Traduzioni("campovuoto"), "", "", 0, 0, True)
            Exit Sub
        End If

        'Carico l'array con la lista dei caratteri speciali
        lsArrayCaratteri = Split(msCaratteri, ", ")

        'Controllo se sono entrato nel campo
        If mbPrimoCarattere = False Then
            'Se non sono entrtao nel campo
            mbPrimoCarattere = True
            lbTrovato = False
            'Assegno 0 alla posizione iniziale
            liPosizioneIniziale = 0

            'Ricerco qual'è la prima occorrenza dell'array lsArrayCaratteri  nel campo corrente
            liCarattereCorrente = Len(poTextBox.Text)
            ' Splitting on ", " yields single characters, including "," itself and, from the
            ' trailing entry, a single space. A match in the last character of the text is
            ' ignored, because only positions below the current nearest, starting from Len, are
            ' kept.
            For liIndex = 0 To UBound(lsArrayCaratteri)
                liPosizione = InStr(liPosizioneIniziale + 1, poTextBox.Text, lsArrayCaratteri(liIndex), vbBinaryCompare)
                If liPosizione > 0 Then
                    If liPosizione < liCarattereCorrente Then
                        If lsArrayCaratteri(liIndex) = " " Then
                            mbSpazioTrovato = True
                        Else
                            mbSpazioTrovato = False
                        End If
                        liCarattereCorrente = liPosizione
                        lbTrovato = True
                    End If
                End If
            Next

            If lbTrovato = True Then
                'Leggo il carattere precedente al carattere speciale trovato
                liNumCarattere = liCarattereCorrente - liPosizioneIniziale - 1
                If liNumCarattere = 0 Then liNumCarattere = 1
            Else
                'Non ho trovato caratteri speciali
                liNumCarattere = liCarattereCorrente - liPosizioneIniziale + 1
                ' With no separator the count is Len + 1 and the start drops to -1, which is reset
                ' to 0 below, so Mid reads the whole text.
                liPosizioneIniziale = liPosizioneIniziale - 1
            End If
            If liPosizioneIniziale = -1 Then liPosizioneIniziale = 0
            lsBuffer = Mid(poTextBox.Text, liPosizioneIniziale + 1, liNumCarattere)


            'Controllo la lunghezza della parola da leggere, se uguale a 1 emetto il singolo carattere senza leggere
            If Len(lsBuffer) = 1 Then
                SOLVILIN.TGSintesiVocale.LeggiCarattere(lsBuffer, poTextBox.Text, liPosizioneIniziale, liNumCarattere, True)
            Else
                SOLVILIN.TGSintesiVocale.Leggi(lsBuffer, "", poTextBox.Text, liPosizioneIniziale, liNumCarattere, True)
            End If

            mbCtrlPremuto = True
        Else
            'Se sono già entrato nel campo

            liCarattereCorrente = Len(poTextBox.Text)
            liPosizioneUltima = liCarattereCorrente
            For liIndex = 0 To UBound(lsArrayCaratteri)
                'Se il carattere corrente è da saltare di default il sitema salete al carattere successivo altrimenti salta 2 caratteri
                If mbSpazioTrovato = True Then
                    liPosizioneIniziale = poTextBox.SelectionStart + 1
                Else
                    liPosizioneIniziale = poTextBox.SelectionStart + 2
                End If

                liPosizioneUltima = InStr(liPosizioneIniziale, poTextBox.Text, lsArrayCaratteri(liIndex), vbBinaryCompare)
                If liPosizioneUltima > 0 Then
                    If liPosizioneUltima < liCarattereCorrente Then
                        If lsArrayCaratteri(liIndex) = " " Then
                            mbSpazioTrovato = True
                        Else
                            mbSpazioTrovato = False
                        End If
                        liCarattereCorrente = liPosizioneUltima
                        lbTrovato = True
                    End If
                End If
            Next

            If mbSpazioTrovato = True Then
                ' After a space the caret goes to its 1-based position, just past it. In "abc def"
                ' the caret lands at 4, before "d".
                liPosizioneIniziale = liCarattereCorrente
                poTextBox.SelectionStart = liPosizioneIniziale
            Else

                'Se non ho trovato caratteri speciali significa che sono in ultima posizione (caso in cui il controllo i sta posizionando su uno spazio)
                If lbTrovato = False Then
                    ' End of field takes two presses. The first press with nothing ahead only arms
                    ' mbFineCampo and moves the caret one step right. The next press puts the
                    ' caret at the end and says "finecampo".
                    If mbFineCampo = True Then

                        'Prima di emettere il messaggio di FINE calcolo e poi assegno la LUNGHEZZA del campo alla proprietà SelectionStart
                        poTextBox.SelectionStart = Len(poTextBox.Text)

                        SOLVILIN.TGSintesiVocale.Leggi(TGStringhe.Traduzioni("finecampo"), "", "", 0, 0, True)
                        Exit Sub
                    Else
                        mbFineCampo = True
                        poTextBox.SelectionStart = liPosizioneIniziale - 1
                    End If
                Else
                    mbFineCampo = False

                    'Ritorno al carattere precedente
                    liPosizioneIniziale = liCarattereCorrente - 1
                    poTextBox.SelectionStart = liPosizioneIniziale
                End If
            End If


            lbTrovato = False
            'Leggo il campo dalla nuova posizione fino al prossimo campo speciale
            liCarattereCorrente = Len(poTextBox.Text)
            For liIndex = 0 To UBound(lsArrayCaratteri)
                liPosizione = InStr(liPosizioneIniziale + 1, poTextBox.Text, lsArrayCaratteri(liIndex), vbBinaryCompare)
                If liPosizione > 0 Then
                    If liPosizione < liCarattereCorrente Then
                        If lsArrayCaratteri(liIndex) = " " Then
                            mbSpazioTrovato = True
                        Else
                            mbSpazioTrovato = False
                        End If
                        liCarattereCorrente = liPosizione
                        lbTrovato = True
                    End If
                End If
            Next

            If lbTrovato = True Then
                'Leggo il carattere precedente al carattere speciale trovato
                liNumCarattere = liCarattereCorrente - liPosizioneIniziale - 1
                If liNumCarattere = 0 Then liNumCarattere = 1
            Else
                'Non ho trovato caratteri speciali
                liNumCarattere = liCarattereCorrente - liPosizioneIniziale + 1
                liPosizioneIniziale = liPosizioneIniziale - 1
            End If

            'Se sono in CODA (cioè il carattere corrente è l'ultimo carattere del campo)
            ' A start of 1 is the end only after a step that was not past a space: after a space the
            ' start is the space itself, and 1 is the space before a last word at offset 2, as in "a bc".
            If liPosizioneIniziale = 1 And Not mbSpazioTrovato Then
                'Prima di emettere il messaggio di FINE calcolo e poi assegno la LUNGHEZZA del campo alla proprietà SelectionStart
                liPosizioneIniziale = Len(poTextBox.Text)
                poTextBox.SelectionStart = liPosizioneIniziale

                SOLVILIN.TGSintesiVocale.Leggi(TGStringhe.Traduzioni("finecampo"), "", "", 0, 0, True)
            Else

                ' Adds 1 because the start is a 0-based caret offset and Mid is 1-based.
                lsCarattere = Mid(poTextBox.Text, liPosizioneIniziale + 1, liNumCarattere)
                If Len(lsCarattere) = 1 Then
                    SOLVILIN.TGSintesiVocale.LeggiCarattere(lsCarattere, poTextBox.Text, liPosizioneIniziale, liNumCarattere, True)
                Else
                    SOLVILIN.TGSintesiVocale.Leggi(lsCarattere, "", poTextBox.Text, liPosizioneIniziale, liNumCarattere, True)
                End If
            End If

            'Girato il flag per la ricerca del primocarattere nel campo perchè sono entrato nel campo
            mbCtrlPremuto = True

        End If

    End Sub

    ''' <summary>
    ''' Ctrl+Left scans back from the caret for the nearest separator and reads the text between it
    ''' and the caret. liNumSegniSpeciali holds the separator's 1-based position, or 0 when none is
    ''' found.
    ''' </summary>
    Private Sub CtrlLeft(ByVal poTextBox As TextBox)

        'Variable de dichiarare
        Dim lbTrovato As Boolean
        Dim liPosizione As Integer
        Dim liPosizione1 As Integer
        Dim lsArrayCaratteri() As String
        Dim liNumCar As Integer
        Dim liNumSegniSpeciali As Integer
        Dim lsBuffer As String
        Dim liNumCarattere As Integer

        'Imposto il flag su TRUE
        mbCtrlPremuto = True
        mbFineCampo = False

        'Se il campo è vuoto
        If Trim(poTextBox.Text) = "" Then
            SOLVILIN.TGSintesiVocale.Leggi(TGStringhe.Traduzioni("campovuoto"), "", "", 0, 0, True)
            Exit Sub
        End If

        'Carico l'array con la lista dei caratteri speciali
        lsArrayCaratteri = Split(msCaratteri, ", ")

        'Posiziono il cursore sul primo carattere del campo
        For liPosizione = 0 To Len(poTextBox.Text)


            For liPosizione1 = 0 To UBound(lsArrayCaratteri)
                ' Offsets at or below zero are clamped to 1, so the first character is also
                ' tested.
                liNumCar = poTextBox.SelectionStart - liPosizione

                'Se sono il primo carattere del campo
                If liNumCar <= 0 Then liNumCar = 1

                If lsArrayCaratteri(liPosizione1) = Mid(poTextBox.Text, liNumCar, 1) Then
                    liNumSegniSpeciali = poTextBox.SelectionStart - liPosizione
                    lbTrovato = True
                    Exit For
                End If
            Next

            If lbTrovato = True Then Exit For


        Next

        ' With no separator before the caret, the first press arms mbInizioCampo and reads from
        ' the start. The second press says "iniziocampo", puts the caret at 0 and clears
        ' mbPrimoCarattere so the next Ctrl+Right starts from the first word.
        If liNumSegniSpeciali = 0 Then
            If mbInizioCampo = True Then
                mbPrimoCarattere = False
                SOLVILIN.TGSintesiVocale.Leggi(TGStringhe.Traduzioni("iniziocampo"), "", "", 0, 0, True)
                poTextBox.SelectionStart = 0
                Exit Sub
            Else
                mbInizioCampo = True
            End If
        Else
            mbInizioCampo = False
        End If

        'Lettura del campo
        liNumCarattere = poTextBox.SelectionStart - liNumSegniSpeciali


        ' A value of 0 means the caret sits right after the separator. A space is skipped by
        ' moving before it and scanning again, and each recursive call starts further left.
        ' Example: "ab cd" with the caret at 3 steps to 2, finds nothing and reads "ab" with the
        ' caret at 0.
        If liNumCarattere = 0 Then

            liNumCarattere = 1
            lsBuffer = Mid(poTextBox.Text, liNumSegniSpeciali, liNumCarattere)
            If lsBuffer = " " Then
                mbNoCursore = True
                poTextBox.SelectionStart = liNumSegniSpeciali - 1
                CtrlLeft(poTextBox)
                Exit Sub
            End If

            If Len(lsBuffer) = 1 Then
                SOLVILIN.TGSintesiVocale.LeggiCarattere(lsBuffer, poTextBox.Text, liNumSegniSpeciali - 1, liNumCarattere, True)
            Else
                SOLVILIN.TGSintesiVocale.Leggi(lsBuffer, "", poTextBox.Text, liNumSegniSpeciali - 1, liNumCarattere, True)
            End If

            poTextBox.SelectionStart = liNumSegniSpeciali - 1

        ElseIf liNumCarattere = 1 Then
            lsBuffer = Mid(poTextBox.Text, liNumSegniSpeciali + 1, liNumCarattere)
            SOLVILIN.TGSintesiVocale.LeggiCarattere(lsBuffer, poTextBox.Text, liNumSegniSpeciali, liNumCarattere, True)
            poTextBox.SelectionStart = liNumSegniSpeciali
        Else
            lsBuffer = Mid(poTextBox.Text, liNumSegniSpeciali + 1, liNumCarattere)
            SOLVILIN.TGSintesiVocale.Leggi(lsBuffer, "", poTextBox.Text, liNumSegniSpeciali, liNumCarattere, True)
            poTextBox.SelectionStart = liNumSegniSpeciali
        End If

        'Girato il flag per la ricerca del primocarattere nel campo perchè sono entrato nel campo
        mbCtrlPremuto = True

    End Sub


    ''' <summary>
    ''' Gestisce la pressione dei tasti quando il campo ha il focus
    ''' </summary>
    Private Sub TextBoxKeyDown(ByVal sender As Object, ByVal e As KeyEventArgs)

        ' KeyDown handler for the main field boxes. liIndex is the sender's position in
        ' moTxtCampo, and msTipoValoriDiRitorno is indexed by the same position.
        Dim liCarattere As Integer
        Dim lcCarattere As Char
        Dim lcCar As Char
        Dim liIndex As Integer
        Dim lsMsgToSay As String
        Dim lsMsg As String

        'Disabilito il flag che impedisce di leggere il CURSORE
        mbNoCursore = False

        'Abilito il flag per testare quando premo il tasto
        mbTastoPremuto = True

        'Ricavo qual'è il campo da GESTIRE
        liIndex = Array.IndexOf(moTxtCampo, sender)

        'Se premo CTRL + Z
        If e.Control = True AndAlso e.KeyCode = Keys.Z Then
            CampoAnnullato(moTxtCampo(liIndex))

            'Se premo contemporaneamente i tasti CTRL + C
        ElseIf e.Control = True AndAlso e.KeyCode = Keys.C Then
            CampoCopiato(moTxtCampo(liIndex))
            e.SuppressKeyPress = True

        Else

            'Se premo contemporaneamente i tasti CTRL + V
            If e.Control = True AndAlso e.KeyCode = Keys.V Then

                'Gestione dell'incollamento
                If CampoIncollato(moTxtCampo(liIndex), liIndex) = False Then
                    ' Only a False result stops the key. On True the text box does its own paste
                    ' from the clipboard that CampoIncollato may have just rewritten. Execution
                    ' then falls through below: V is in the letter range, but the entry flag is
                    ' already cleared, and the length warning is skipped because Control is held.
                    e.SuppressKeyPress = True
                    Exit Sub
                End If

            End If

            'Se premo contemporaneamente i tasti CTRL + Freccia a dx
            If e.Control = True AndAlso e.KeyCode = Keys.Right Then
                mbNoCursore = True

                'Sopprimo il tasto premuto
                e.SuppressKeyPress = True
                ' Setting SuppressKeyPress also marks the key as handled, so the text box does not
                ' make its own word jump and the caret moves only where CtrlRight puts it.
                CtrlRight(moTxtCampo(liIndex))
                'Se premo contemporaneamente i tasti CTRL + Freccia a sx
            ElseIf e.Control = True AndAlso e.KeyCode = Keys.Left Then
                mbNoCursore = True

                'Se premo CTRL + Freccia sx
                e.SuppressKeyPress = True
                CtrlLeft(moTxtCampo(liIndex))
                'altrimenti
            Else

                'Controllo il tasto premuto
                Select Case e.KeyCode

                    ' Home and End are not suppressed, so the text box still moves the caret. The
                    ' flags make the next Ctrl+Right start from the first word after Home, or
                    ' continue from the caret after End.
                    Case Keys.Home
                        mbPrimoCarattere = False
                        mbEntrato = False
                        SOLVILIN.TGSintesiVocale.Leggi(TGStringhe.Traduzioni("iniziocampo"), "", "", 0, 0, True)
                        Exit Sub

                    Case Keys.End
                        mbEntrato = False
                        mbPrimoCarattere = True
                        SOLVILIN.TGSintesiVocale.Leggi(TGStringhe.Traduzioni("finecampo"), "", "", 0, 0, True)
                        Exit Sub

                    Case Keys.Right, Keys.Delete

                        If e.KeyCode = Keys.Right Then mbNoCursore = True

                        'Disabilito il flag che indica che il TEXTBOX del CAMPO ha il focus così non emette più la stringa all'entrata nel campo
                        If e.KeyCode = Keys.Delete Then mbTextBoxGotFocus = False

                        'Controllo se sono nella posizione 0 (primo carattere)
                        If moTxtCampo(liIndex).SelectionStart = 0 Then
                            ' The first Right at offset 0 is suppressed and only speaks the
                            ' character under the caret. Delete is never suppressed here and
                            ' speaks the character at offset 1, which moves under the caret once
                            ' the first is removed.
                            If mbPrimoCarattere = False Then

                                'Disabilito il flag sul tasto premuto e blocco la funzione del tasto FRECCIA A DESTRA
                                If e.KeyCode = Keys.Right Then
                                    e.SuppressKeyPress = True
                                End If

                                'Gestione della lettura del primo carattere
                                mbPrimoCarattere = True
                                If e.KeyCode = Keys.Right Then
                                    liCarattere = moTxtCampo(liIndex).SelectionStart + 1
                                    lcCar = Mid(moTxtCampo(liIndex).Text, liCarattere, 1)
                                Else
                                    liCarattere = moTxtCampo(liIndex).SelectionStart + 2
                                    lcCar = Mid(moTxtCampo(liIndex).Text, liCarattere, 1)
                                End If
                                'Visualizzo il nuovo valore della testo
                                SOLVILIN.TGSintesiVocale.LeggiCarattere(lcCar, moTxtCampo(liIndex).Text, liCarattere - 1, 1, True)

                            Else
                                'Lascio attiva la funzione del tasto premuto
                                e.SuppressKeyPress = False
                                ' Right speaks the character the caret lands before. In "abc" from
                                ' 0 it says "b".
                                liCarattere = moTxtCampo(liIndex).SelectionStart + 2
                                lcCar = Mid(moTxtCampo(liIndex).Text, liCarattere, 1)
                                SOLVILIN.TGSintesiVocale.LeggiCarattere(lcCar, moTxtCampo(liIndex).Text, liCarattere - 1, 1, True)
                            End If
                        Else

                            ' On the last character the end notice replaces the character, and the
                            ' key still moves the caret to the end.
                            If Len(moTxtCampo(liIndex).Text) = moTxtCampo(liIndex).SelectionStart + 1 Then
                                SOLVILIN.TGSintesiVocale.Leggi(TGStringhe.Traduzioni("finecampo"), "", "", 0, 0, True)
                            Else
                                liCarattere = moTxtCampo(liIndex).SelectionStart + 2
                                lcCar = Mid(moTxtCampo(liIndex).Text, liCarattere, 1)
                                SOLVILIN.TGSintesiVocale.LeggiCarattere(lcCar, moTxtCampo(liIndex).Text, liCarattere - 1, 1, True)
                            End If
                        End If
                        Exit Sub


                    Case Keys.Left
                        mbNoCursore = True
                        'Controllo se sono in FINE campo (quindi la posizione corrente è diversa da 0 e posso andare indietro), partendo cosi dal'ultimo carattere ed andando indietro
                        'la variabile MBFINECAMPO è gestita nella procedura di lettura del campo che stabacisce se devo emettere il messaggio FINE CAMPO
                        If moTxtCampo(liIndex).SelectionStart > 0 Then
                            'Leggo il carattere precedente al cursore
                            liCarattere = moTxtCampo(liIndex).SelectionStart
                            ' Mid at the 1-based caret offset is the character just left of the
                            ' caret, the one Left passes over.
                            lcCar = Mid(moTxtCampo(liIndex).Text, liCarattere, 1)
                            SOLVILIN.TGSintesiVocale.LeggiCarattere(lcCar, moTxtCampo(liIndex).Text, liCarattere - 1, 1, True)
                        Else
                            'Disabilito il flag per poter emettere il messaggio di fine campo in CTRL Freccia Sinistra
                            mbPrimoCarattere = False

                            'Gestione del messaggio PRIMO CARATTERE
                            SOLVILIN.TGSintesiVocale.Leggi(TGStringhe.Traduzioni("iniziocampo"), "", "", 0, 0, True)
                        End If
                        Exit Sub

                    Case Keys.Down
                        'Condizione: semtpre aggiuntativa (se ho le riserve non posso avetre solo un campo)
                        If UBound(moTxtCampo) > 0 Or Not IsNothing(moTxtCampoGiorno) Then
                            NextCampo(liIndex)
                        Else
                            e.SuppressKeyPress = True
                        End If
                        Exit Sub

                    Case Keys.Up
                        'Condizione: semtpre aggiuntativa (se ho le riserve non posso avetre solo un campo)
                        If UBound(moTxtCampo) > 0 Or Not IsNothing(moTxtCampoGiorno) Then
                            PrevCampo(liIndex)
                        Else
                            e.SuppressKeyPress = True
                        End If
                        Exit Sub

                    Case Keys.Back
                        mbTextBoxGotFocus = False
                        ' The character spoken is the one left of the deleted one, so "abc" with
                        ' the caret at 3 says "b". At offsets 0 and 1 it announces the start only
                        ' when the text is longer than one character.
                        If moTxtCampo(liIndex).SelectionStart > 1 Then
                            liCarattere = moTxtCampo(liIndex).SelectionStart - 1
                            lcCarattere = Mid(moTxtCampo(liIndex).Text, liCarattere, 1)
                            SOLVILIN.TGSintesiVocale.LeggiCarattere(lcCarattere, moTxtCampo(liIndex).Text, liCarattere - 1, 1, True)
                        Else
                            If Len(moTxtCampo(liIndex).Text) > 1 Then
                                mbPrimoCarattere = False
                                SOLVILIN.TGSintesiVocale.Leggi(TGStringhe.Traduzioni("iniziocampo"), "", "", 0, 0, True)
                            End If
                        End If
                        Exit Sub

                    Case Keys.ShiftKey
                        ' Only set here. The month and year KeyPress handlers turn it into
                        ' mbNonLeggereCampo.
                        mbShiftPremuto = True
                        Exit Sub

                    Case Keys.Return
                        'Sopprimo il tasto premuto
                        e.SuppressKeyPress = True
                        ' Enter closes the form only while miIndiceCampo is 0. Otherwise it is
                        ' sent on as Tab to move the focus.
                        If miIndiceCampo = 0 Then
                            Close()
                        Else
                            SendKeys.Send("{TAB}")
                        End If
                        Exit Sub

                    Case Keys.Escape

                        'Sopprimo il tasto premuto
                        e.SuppressKeyPress = True

                        'Setto la variabile EC impostanola a TRUE
                        mbEsc = True
                        ' mbEsc is set before Close() so it is already true while the form closes.
                        Close()
                        Exit Sub

                    Case Keys.F1
                        'Testo se nel campo c'è il dettaglio campo
                        lsMsg = Trim(moTxtCampo(liIndex).Tag)
                        If lsMsg <> "" Then
                            SOLVILIN.TGSintesiVocale.Leggi(lsMsg, "", "", 0, 0, True)
                        Else
                            SOLVILIN.TGSintesiVocale.Leggi(TGStringhe.Traduzioni("nessundettaglio"), "", "", 0, 0, True)
                        End If
                        Exit Sub

                    'Se premo un tasto solo di testo azzero il campo e aggiorno il suo valore
                    Case Keys.A To Keys.Z, Keys.NumPad0 To Keys.NumPad9, Keys.D0 To Keys.D9, Keys.Oem1 To Keys.OemBackslash, Keys.Multiply To Keys.Divide, Keys.Space
                        'Gestisco la pulizia del campo solo se sono nel primo campo
                        If mbTextBoxGotFocus = True Then
                            ' Clearing in KeyDown happens before KeyPress inserts the character,
                            ' so the first typed key after entering replaces the old value. 106 to
                            ' 111 are the numeric keypad operator keys and 186 to 226 the OEM
                            ' punctuation keys.
                            mbTextBoxGotFocus = False
                            moTxtCampo(liIndex).Text = ""
                        End If

                    Case Else
                        Exit Sub
                End Select

                'Segnalo che ho raggiunto la LUNGHEZZA MASSIMA del campo
                If moTxtCampo(liIndex).MaxLength = Len(moTxtCampo(liIndex).Text) And Not mbEsc = True _
                    And e.Control = False Then
                    'Costruisco la stringa da visualizzare
                    lsMsgToSay = Replace(TGStringhe.Traduzioni("limitecampo"), "#num#", moTxtCampo(liIndex).MaxLength)

                    ' This is checked before the key's character is added, so it fires once the
                    ' field is already full. With MaxLength 4 and "2024", another digit is refused
                    ' and the message says 4 in place of #num#. Only the keys that type a character
                    ' reach this: every other key has left above.
                    SOLVILIN.TGSintesiVocale.Leggi(lsMsgToSay, "", "", 0, 0, True)

                    'Sopprimo il tasto premuto
                    e.SuppressKeyPress = True
                End If
            End If
        End If
    End Sub


End Class
