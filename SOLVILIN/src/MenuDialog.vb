''' <summary>
''' A modal menu dialog that fills a list box with translated entries, speaks them through the
''' speech engine, and returns the chosen index. Chiama keeps the passed PictureBox and description,
''' has CreaMenu fill, size and wire up the list, then blocks in ShowDialog until a key handler sets
''' miValoreDiRitorno and closes the form. On first activation a one-shot timer speaks the
''' description, then the title and entry count, then the selected entry, waiting for speech to
''' finish between each. The key and selection handlers share flags and msMemVoce to wrap the
''' selection around both ends and avoid repeating the same entry aloud.
''' </summary>
Public Class MenuDialog

	''' <summary>
	''' Each dialog makes its own SOLVILIN instance; the language, colours, font size, speech engine
	''' and sound path are all read from it.
	''' </summary>
	Public SOLVILIN As SOLVILIN = New SOLVILIN

	Private moPictureBoxIngranditore As PictureBox
	Private miContaMenu As Integer
	Private msDisco As String
	Private msCartelleSpeciali As String

	Public TGNomeMenu As Label = New Label
	Private TGNomeMenuASchermo As String

	Private TGStringhe As Stringhe = New Stringhe

	''' <summary>
	''' TGVociMenu and TGVociMenuLettura run parallel to the list items by index; TGVociMenuLettura
	''' is only sized when the language is IT, and only read under that condition.
	''' </summary>
	Private TGVociMenu() As String
	Public TGVociMenuLettura() As String
	''' <summary>
	''' Details are index-aligned with the list items; the array stays Nothing when the caller
	''' passes no details, which F1 treats as "no detail".
	''' </summary>
	Private TGDettagliMenu() As String

	Private TGArrayDettagliMenu() As Array

	Private mbMenuTornaIndietro As Boolean
	Private mbMenuVaiAvanti As Boolean
	Private mbSelezionaUltimoMenu As Boolean
	Private mbSelezionaPrimoMenu As Boolean

	Public mbNonLeggere As Boolean
	Private mbExitLeggiSi As Boolean
	Private mbExitLeggiNo As Boolean
	Public mbMostraCursore As Boolean

	Private mbNuovaCartella As Boolean
	Private mbPrecedenteCartelleSpeciali As Boolean

	Private mbNoKeyUp As Boolean
	Private msMemVoce As String

	''' <summary>
	''' -1 after Escape or Left, otherwise the selected index; if the form closes some other way,
	''' the last value assigned is returned.
	''' </summary>
	Private miValoreDiRitorno As Integer

	Private msDescrizione As String

	Private Const EM_GETLINECOUNT As Int32 = &HBA

	''' <summary>
	''' psVociMenu needs at least one element, because CreaMenu selects index 0 unconditionally.
	''' </summary>
	Public Function Chiama(ByRef poIngranditore As PictureBox, psNomeMenu As String, ByVal psVociMenu() As String, Optional ByVal psVociMenuDettagli() As String = Nothing, Optional pbNoTraduciVoci As Boolean = False, Optional psDescrizione As String = "") As Integer

		moPictureBoxIngranditore = poIngranditore

		msDescrizione = psDescrizione

		CreaMenu(psNomeMenu, psVociMenu, psVociMenuDettagli, pbNoTraduciVoci, psDescrizione)

		ShowDialog()

		Return (miValoreDiRitorno)

	End Function

	Private Sub CreaMenu(psNomeMenu As String, ByVal psVociMenu() As String, Optional ByVal psVociMenuDettagli() As String = Nothing, Optional pbNoTraduciVoci As Boolean = False, Optional psDescrizione As String = "")

		'VERIFICO SE NEL TITOLO C'Ë IL SIMBOLO RISERVATO PER EXTRA SULL'INFORMAZIONE DA INDICARE
		Dim lbExtra As Boolean = InStr(psNomeMenu, "|#extra#|") > 0

		'SE C'Ë LA SEPARO DAL RESTO DEL TITOLO
		Dim lsExtra As String
		Dim lsNomeMenu As String

		If lbExtra Then

			' Only the first two segments are used, and the extra part is never translated; for
			' example "Opzioni|#extra#|3" gives the title "Opzioni" and the suffix " 3".
			Dim laArray() As String = Split(psNomeMenu, "|#extra#|")

			lsNomeMenu = laArray(0)
			lsExtra = " " & laArray(1)

		Else
			lsNomeMenu = psNomeMenu
			lsExtra = ""
		End If

		'INPOSTO IL TITOLO DELLA FINESTRA

		If SOLVILIN.TGLingua = "IT" Then
			' Under IT the window caption is trimmed and has its accents stripped; other languages
			' show the raw translation.
			Me.Text = Trim(TGStringhe.EliminaAccenti(TGStringhe.Traduzioni(lsNomeMenu))) & lsExtra
		Else
			Me.Text = TGStringhe.Traduzioni(lsNomeMenu) & lsExtra
		End If

		'IMPOSTO LE CARATTERISTICHE DELLA LISTBOX
		TGMenu.Font = New Font("Microsoft Sans Serif", SOLVILIN.TGDimensioneCaratteriOrdinari, FontStyle.Regular, GraphicsUnit.Point, Byte.MinValue)
		TGMenu.ForeColor = SOLVILIN.ConvertiColore(SOLVILIN.TGColoreDelleLettereOrdinari)
		TGMenu.BackColor = SOLVILIN.ConvertiColore(SOLVILIN.TGColoreDelloSfondoOrdinari)

		TGNomeMenu.AutoSize = True
		TGNomeMenu.BackColor = SOLVILIN.ConvertiColore(SOLVILIN.TGColoreDelloSfondo)
		TGNomeMenu.ForeColor = Color.Black
		TGNomeMenu.Font = New Font("Microsoft Sans Serif", 16, FontStyle.Regular, GraphicsUnit.Point, Byte.MinValue)

		TGMenu.Items.Clear()

		' The hidden label keeps the accented translation, and LeggiMenu reads this text aloud.
		TGNomeMenu.Text = TGStringhe.Traduzioni(lsNomeMenu) & lsExtra

		ReDim TGVociMenu(UBound(psVociMenu))

		If SOLVILIN.TGLingua = "IT" Then

			ReDim TGVociMenuLettura(UBound(psVociMenu))

		End If

		If Not IsNothing(psVociMenuDettagli) Then
			ReDim TGDettagliMenu(0)
		End If

		' One list item is added per iteration, so list index i always matches the arrays' index
		' i.
		For i = 0 To UBound(psVociMenu)

			' With pbNoTraduciVoci the entries are shown as passed, and only the IT reading form
			' goes through ParoleSpeciali.
			If pbNoTraduciVoci Then

				TGMenu.Items.Add(psVociMenu(i))

				TGVociMenu(i) = psVociMenu(i)

				If SOLVILIN.TGLingua = "IT" Then

					TGVociMenuLettura(i) = TGStringhe.ParoleSpeciali(psVociMenu(i))

				End If

			Else

				'AGGIUNGO LA RIGA AL MENU
				If SOLVILIN.TGLingua = "IT" Then
					TGMenu.Items.Add(TGStringhe.EliminaAccenti(TGStringhe.Traduzioni(psVociMenu(i))))
				Else
					TGMenu.Items.Add(TGStringhe.Traduzioni(psVociMenu(i)))
				End If

				' The accents are stripped only from the displayed text; the stored translation
				' keeps them.
				TGVociMenu(i) = TGStringhe.Traduzioni(psVociMenu(i))

				If SOLVILIN.TGLingua = "IT" Then

					TGVociMenuLettura(i) = TGStringhe.ParoleSpeciali(TGStringhe.Traduzioni(psVociMenu(i)))

				End If

			End If
			'SE VENGONO SPECIFICATI I DETTAGLI DELLE VOCI
			If Not IsNothing(psVociMenuDettagli) Then

				'REDIMENSIONO L'ARRAY IN BASE AL NUMERO DI VOCI DEL MENU
				ReDim Preserve TGDettagliMenu(TGMenu.Items.Count - 1)
				TGDettagliMenu(TGMenu.Items.Count - 1) = psVociMenuDettagli(i)

			End If

		Next

		'UNA VOLTA INSERITE TUTTE LE VOCI DEL MENU ADATTO L'ALTEZZA DELLA LISTBOX
		SOLVILIN.HeightAutofitListBox(TGMenu)

		'CONIDERO LA DESCRIZIONE

		If Not Trim(psDescrizione) = "" Then

			txtDescrizione.Font = New Font("Microsoft Sans Serif", 15.75, FontStyle.Regular, GraphicsUnit.Point, Byte.MinValue)
			txtDescrizione.ForeColor = SOLVILIN.ConvertiColore(SOLVILIN.TGColoreDelleLettereOrdinari)
			txtDescrizione.BackColor = SOLVILIN.ConvertiColore(SOLVILIN.TGColoreDelloSfondo)

			If SOLVILIN.TGLingua = "IT" Then
				txtDescrizione.Text = TGStringhe.EliminaAccenti(TGStringhe.Traduzioni(psDescrizione))
			Else
				txtDescrizione.Text = TGStringhe.Traduzioni(psDescrizione)
			End If

			' This placement uses the description's design height; it is recomputed further down
			' once the form width is known.
			TGMenu.Top = 12 + txtDescrizione.Height + 12
			TGMenu.Left = 0

			txtDescrizione.Visible = True

		Else
			TGMenu.Top = 0
			TGMenu.Left = 0
		End If

		'SPOSTO IL TITOLO DEL MENU NELLA POSIZIONE RELATIVA
		TGNomeMenu.Top = 0
		TGNomeMenu.Left = 0

		'VERIFICO PRIMA SE SUPERA IL LIMITE E NEL QUAL CASO LO FORZO
		Dim lbScroll As Boolean

		' The list height is capped at 300; a capped list scrolls, so the form is widened by eight
		' 3D border widths, e.g. a list 250 wide with a border of 2 gives a form 266 wide.
		If TGMenu.Height > 300 Then
			lbScroll = True
			TGMenu.Height = 300
		End If

		'ADATTO LARGHEZZA PER IL LISTO
		SOLVILIN.WidthAutofitListBox(TGMenu)

		' The form width is the larger of the list width and the minimum that WidthAutofitForm
		' reports.
		If TGMenu.Width >= SOLVILIN.WidthAutofitForm(Me) Then

			If lbScroll Then
				Me.Width = TGMenu.Width + (SystemInformation.Border3DSize.Width * 8)
			Else
				Me.Width = TGMenu.Width
			End If

		Else
			'VERIFICO I LIMITI DI LARGHEZZA DEL FORM PER QUANTO RIGUARDA IL MINIMO
			Me.Width = SOLVILIN.WidthAutofitForm(Me)
		End If

		If Not Trim(msDescrizione) = "" Then

			' This leaves a 12-pixel margin on each side plus six 3D border widths.
			txtDescrizione.Width = Me.Width - 24 - (SystemInformation.Border3DSize.Width * 6)

			SOLVILIN.HeightAutofitObject(txtDescrizione)

			' The current height is multiplied by the line count the edit control reports, e.g. 24
			' pixels and 3 lines give 72.
			txtDescrizione.Height = SendMessage(txtDescrizione.Handle, EM_GETLINECOUNT, 0, 0) * txtDescrizione.Height

			' The list sits 12 pixels below the wrapped description, and the form height then adds
			' 1.8 caption heights minus one border so the whole list fits.
			TGMenu.Top = 12 + txtDescrizione.Height + 12

			'ADATTO L'ALTEZZA DEL FORM IN BASE AL MENU
			Me.Height = 12 + txtDescrizione.Height + 12 + TGMenu.Height + (SystemInformation.CaptionHeight * 1.8) - SystemInformation.Border3DSize.Height

		Else

			'ADATTO L'ALTEZZA DEL FORM IN BASE AL MENU
			Me.Height = TGMenu.Height + (SystemInformation.CaptionHeight * 1.8) - SystemInformation.Border3DSize.Height

		End If

		'SELEZIONO LA PRIMA VOCE DEL MENU
		TGMenu.SetSelected(0, True)

		'DO IL FOCUS
		TGMenu.Focus()

		'INSERISCO GLI EVENTI

		AddHandler TGMenu.KeyDown, AddressOf MenuKeyDown

		' KeyDown stops the speech and decides whether to close or wrap; KeyUp carries out the
		' wrap after the list box has done its own arrow handling.
		AddHandler TGMenu.KeyUp, AddressOf MenuKeyUp

		AddHandler TGMenu.Click, AddressOf MenuClick

		AddHandler TGMenu.LostFocus, AddressOf MenuLostFocus

		AddHandler TGMenu.SelectedIndexChanged, AddressOf MenuSelectedIndexChanged

		AddHandler TGMenu.DoubleClick, AddressOf MenuDoubleClick

		' The title label stays hidden until the list is clicked.
		TGNomeMenu.Visible = False

		SOLVILIN.CentraForm(Me)


	End Sub

	Private Sub MenuDoubleClick(sender As Object, e As EventArgs)

		' Enter reaches MenuKeyDown, which returns the selected index and closes.
		SendKeys.Send("{ENTER}")

	End Sub

	Private Sub MenuLostFocus(sender As Object, e As EventArgs)

		' Clearing the remembered entry makes the next selection be spoken even if it has the same
		' text.
		msMemVoce = ""

	End Sub

	''' <summary>
	''' The display text uses ". " after the title, while the spoken form turns periods in the
	''' prefix into commas; under IT that spoken form also passes through ParoleSpeciali.
	''' </summary>
	Public Sub LeggiMenu()

		On Error Resume Next

		Dim lsMenu As String

		Dim lsTesto As String

		Dim lsLettura As String

		'IMPOSTO LA PAROLA MENU
		If TGMenu.Tag <> "principale" Then

			lsMenu = TGStringhe.Traduzioni("menu") & ": "

		End If

		'CONTROLLO IL NUMERO DI VOCI PRESENTI
		Dim lsNumeroVoci As String

		' For example, one item gives the "unavoce" text, and four give "4 " plus the "voci"
		' translation.
		If TGMenu.Items.Count = 1 Then
			lsNumeroVoci = TGStringhe.Traduzioni("unavoce") & "."
		Else
			lsNumeroVoci = TGMenu.Items.Count & " " & TGStringhe.Traduzioni("voci") & "."
		End If

		'COMPONGO LA STRINGA DA LEGGERE
		If SOLVILIN.TGLingua = "IT" Then

			'SOSTITUISCO IL PUNTO CON LA VIRGOLA PER TAGLIARE GLI ACCENTI
			lsLettura = TGStringhe.ParoleSpeciali(Replace(lsMenu, ".", ",") & Me.TGNomeMenu.Text & ", " & lsNumeroVoci)
		Else
			lsLettura = Replace(lsMenu, ".", ",") & Me.TGNomeMenu.Text & ", " & lsNumeroVoci
		End If

		lsTesto = lsMenu & Me.TGNomeMenu.Text & ". " & lsNumeroVoci

		SOLVILIN.TGSintesiVocale.Leggi(lsTesto, lsLettura, "", 0, 0, True)
	End Sub

	''' <summary>
	''' Shift calls this to re-read the current entry; unlike the selection handler, it ignores
	''' mbNonLeggere and leaves mbMostraCursore set. On Error Resume Next lets it go on when the
	''' reading array cannot be indexed.
	''' </summary>
	Private Sub LeggiVoceMenu()

		'INIZIALIZZO
		Dim lsLettura As String = ""

		If SOLVILIN.TGLingua = "IT" Then

			'SE Ë ACCESO IL MOTORE
			On Error Resume Next

			lsLettura = TGStringhe.ParoleSpeciali(TGVociMenuLettura(Me.TGMenu.SelectedIndex))

		End If

		Dim lsTesto As String = Me.TGMenu.SelectedItem

		If Not msMemVoce = lsTesto Then

			If mbMostraCursore Then
				SOLVILIN.TGSintesiVocale.Leggi(lsTesto, lsLettura, lsTesto, 1, 1, True)
			Else
				SOLVILIN.TGSintesiVocale.Leggi(lsTesto, lsLettura, "", 0, 0, True)
			End If

		End If

		msMemVoce = lsTesto

	End Sub

	''' <summary>
	''' Enter and Right set mbMenuTornaIndietro before closing. The flag is cleared before
	''' SetSelected re-raises this event, so the selection steps back by only one, or stays at 0.
	''' </summary>
	Private Sub MenuSelectedIndexChanged(sender As Object, e As EventArgs)

		'SE SELEZIONE VA INDIETRO
		If mbMenuTornaIndietro Then

			mbMenuTornaIndietro = False

			If TGMenu.SelectedIndex = 0 Then

				TGMenu.SetSelected(0, True)

			Else

				TGMenu.SetSelected(TGMenu.SelectedIndex - 1, True)

			End If

		End If

		If mbMenuVaiAvanti Then

			mbMenuVaiAvanti = False

		End If

		'DALL'ARRAY SELEZIONO I DETTAGLI
		Dim lsLettura As String

		If SOLVILIN.TGLingua = "IT" Then

			lsLettura = TGStringhe.ParoleSpeciali(TGVociMenuLettura(Me.TGMenu.SelectedIndex))

		End If

		'SELEZIONO IL TESTO
		Dim lsTesto As String = Me.TGMenu.SelectedItem

		' Moving between two entries with identical text therefore speaks nothing.
		If lsTesto = msMemVoce Then

			Exit Sub

		End If

		If Not mbNonLeggere Then

			If mbMostraCursore Then
				' The cursor form of Leggi is used only once, then the flag is reset.
				mbMostraCursore = False
				SOLVILIN.TGSintesiVocale.Leggi(lsTesto, lsLettura, lsTesto, 1, 1, True)
			Else
				SOLVILIN.TGSintesiVocale.Leggi(lsTesto, lsLettura, "", 0, 0, True)
			End If

			msMemVoce = lsTesto

		End If
	End Sub

	''' <summary>
	''' Every key press first interrupts any reading in progress and clears both selection flags.
	''' </summary>
	Private Sub MenuKeyDown(sender As Object, e As KeyEventArgs)

		msCartelleSpeciali = ""

		'INTERROMPO LA LETTURA
		SOLVILIN.TGSintesiVocale.Interrompi()

		mbMenuTornaIndietro = False
		mbMenuVaiAvanti = False


		Select Case e.KeyCode

			'SE STA PER USCIRE
			Case Keys.Escape, Keys.Left

				mbMenuVaiAvanti = True
				' Suppressing reading keeps any selection change raised while closing from being
				' spoken.
				mbNonLeggere = True

				miValoreDiRitorno = -1

				' Closing ends ShowDialog, and Chiama then returns miValoreDiRitorno.
				Me.Close()

			Case Keys.Up

				' At index 0 the list box cannot move up, so only a flag is set here; MenuKeyUp
				' performs the wrap to the last entry.
				If TGMenu.SelectedIndex = 0 Then

					mbSelezionaUltimoMenu = True

				End If

			Case Keys.Down

				If TGMenu.SelectedIndex = TGMenu.Items.Count - 1 Then

					mbSelezionaPrimoMenu = True

				End If

			Case Keys.Enter, Keys.Right

				mbMenuTornaIndietro = True
				mbNonLeggere = True

				miValoreDiRitorno = TGMenu.SelectedIndex

				Me.Close()

		End Select

	End Sub

	''' <summary>
	''' For example, with 5 entries, Up at index 0 plays the wrap sound, selects index 4, and the
	''' resulting selection change speaks it.
	''' </summary>
	Public Sub MenuKeyUp(sender As Object, e As KeyEventArgs)

		If mbNoKeyUp Then

			Exit Sub

		End If

		mbMenuTornaIndietro = False
		mbMenuVaiAvanti = False

		Select Case e.KeyCode

			Case Keys.Up

				If mbSelezionaUltimoMenu Then

					' WaitToComplete blocks until the sound ends, so the new selection is spoken
					' after the sound.
					My.Computer.Audio.Play(SOLVILIN.PathPrincipale & "\Suoni\MenuCiclo.wav", AudioPlayMode.WaitToComplete)

					mbSelezionaUltimoMenu = False

					'SELEZIONO L'ULTIMA VOCE
					TGMenu.SetSelected(TGMenu.Items.Count - 1, True)

				Else
					'NON FA NULLA
				End If


			Case Keys.Down

				If mbSelezionaPrimoMenu Then

					My.Computer.Audio.Play(SOLVILIN.PathPrincipale & "\Suoni\MenuCiclo.wav", AudioPlayMode.WaitToComplete)

					mbSelezionaPrimoMenu = False

					TGMenu.SetSelected(0, True)

				Else
					'NON FA NULLA
				End If

				'.NONLEGGERE = FALSO PERMETTE DI LEGGERE LA VOCE O LA SELEZIONA SE SI FA UN GIRO DALL'ULTIMO NON LE SOLE FRECCE
			Case Keys.Right
				mbNonLeggere = False

			Case Keys.Left
				mbNonLeggere = False

				'MOSTRO DETTAGLI

			Case Keys.F1

				' F1 speaks the translated detail of the selected entry, or the "nessundettaglio"
				' text when there are no details or the detail is blank.
				If Not IsNothing(TGDettagliMenu) Then

					'SE ESISTE ANCHE UN SOLO ELEMENTO DELL'ARRAY DETTAGLI MENU CONTROLLO LE VOCI
					If Not Trim(TGDettagliMenu(TGMenu.SelectedIndex)) = "" Then
						SOLVILIN.TGSintesiVocale.Leggi(TGStringhe.Traduzioni(TGDettagliMenu(TGMenu.SelectedIndex)), TGStringhe.ParoleSpeciali(TGStringhe.Traduzioni(TGDettagliMenu(TGMenu.SelectedIndex))), "", 0, 0, True)

					Else
						SOLVILIN.TGSintesiVocale.Leggi(TGStringhe.Traduzioni("nessundettaglio"), "", "", 0, 0, True)
					End If

				Else
					SOLVILIN.TGSintesiVocale.Leggi(TGStringhe.Traduzioni("nessundettaglio"), "", "", 0, 0, True)
				End If

			Case Keys.ShiftKey
				' Clearing msMemVoce forces a re-read of the same entry; Ctrl does the same for
				' the title and count.
				msMemVoce = ""
				LeggiVoceMenu()

			Case Keys.ControlKey
				msMemVoce = ""
				LeggiMenu()

		End Select

	End Sub

	Private Sub MenuClick(sender As Object, e As EventArgs)

		TGNomeMenu.Visible = True

	End Sub

	Private Sub MenuDialog_Activated(sender As Object, e As EventArgs) Handles _
	Me.Activated

		' The static flag starts the timer only on the first activation, so regaining focus does
		' not repeat the introduction.
		Static sbGiaAttivato As Boolean

		If Not sbGiaAttivato Then
			sbGiaAttivato = True
			tmrMenuActivated.Enabled = True
		End If

	End Sub

	Private Sub Form_HandleCreated(sender As Object, e As EventArgs) Handles _
	Me.HandleCreated

		'COLORE INIZIALE DEL FORM
		Me.BackColor = SOLVILIN.ConvertiColore(SOLVILIN.TGColoreDelloSfondo)

		' BloccaPuntatore is called again after each move and resize end.
		BloccaPuntatore(Me)

	End Sub

	Private Sub MenuDialog_BindingContextChanged(sender As Object, e As EventArgs) Handles _
	Me.BindingContextChanged

	End Sub

	Private Sub tmrMenuActivated_Tick(sender As Object, e As EventArgs) Handles _
	tmrMenuActivated.Tick

		' Re-enables reading after the dialog opens; this tick runs once, because it disables its
		' own timer.
		mbNonLeggere = False

		tmrMenuActivated.Enabled = False

		' If the engine is still busy, the introduction is skipped for good, since the timer is
		' off and Activated will not start it again.
		If SOLVILIN.TGSintesiVocale.WaitUntilDone(10) = False Then

			Exit Sub

		End If

		Dim lsLettura As String

		If Not Trim(msDescrizione) = "" Then

			If SOLVILIN.TGLingua = "IT" Then

				lsLettura = TGStringhe.ParoleSpeciali(TGStringhe.Traduzioni(msDescrizione))

			End If

			SOLVILIN.TGSintesiVocale.Leggi(TGStringhe.Traduzioni(msDescrizione), lsLettura, "", 0, 0, True)

			' DoEvents keeps the form responsive while waiting, so a key press can interrupt the
			' speech; the title is not read until the description finishes.
			Do

				Application.DoEvents()

			Loop Until SOLVILIN.TGSintesiVocale.WaitUntilDone(10)

		End If

		'CHIAMO LA PROCEDURA DI LETTURA MENU
		LeggiMenu()

		Do

			Application.DoEvents()

		Loop Until SOLVILIN.TGSintesiVocale.WaitUntilDone(10)



		'SE DEVE USCIRE E NON STA LEGGENDO NULLA LEGGE LA VOCE ALLINTERNO DELLA LISTA
		If mbExitLeggiSi = False And mbExitLeggiNo = False Then

			' Last step of the introduction: the selected entry is read once the title and count
			' have finished.
			LeggiVoceMenu()

		Else

			mbExitLeggiSi = False
			mbExitLeggiNo = False

		End If

	End Sub

	Private Sub MenuDialog_ResizeEnd(sender As Object, e As EventArgs) Handles Me.ResizeEnd
		BloccaPuntatore(Me)
	End Sub

	Private Sub MenuDialog_Move(sender As Object, e As EventArgs) Handles Me.Move
		BloccaPuntatore(Me)
	End Sub

	Private Sub txtDescrizione_GotFocus(sender As Object, e As EventArgs) Handles txtDescrizione.GotFocus
		' Focus is sent straight back to the list so keys always reach the menu handlers.
		TGMenu.Focus()
	End Sub



End Class
