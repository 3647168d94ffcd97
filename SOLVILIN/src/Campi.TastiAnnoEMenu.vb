' Handles keyboard and focus events for a speech-driven data-entry form. Each field is a set of
' parallel control arrays indexed by field number: year, month and day boxes for dates, and a text
' box plus a list box for menus. The field number is found from the sender with Array.IndexOf.
' Arriving on a field plays a sound and speaks its name and value through TGSintesiVocale, and
' arrow keys speak the character or item they reach. A menu field shows a text box until focused,
' then swaps in its list box; ListBoxLostFocus swaps back and records the choice. The handlers
' coordinate through shared flags: mbNonLeggere and mbNonLeggereCampo mute speech,
' mbTabShiftPremuto marks backward movement, msMemVoce stops a name being repeated, and
' miMemIndexLstMenu keeps each list's selection across focus changes.
Imports System.ComponentModel
Imports System.Drawing
Imports System.Windows.Forms

Partial Public Class Campi
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Handles keys in the year box of a date field, speaking what the caret is about to pass so
    ''' the value can be followed by ear. KeyDown runs before the caret moves, which is why the Mid
    ''' positions read ahead of SelectionStart. The sender's index in moTxtCampoAnno also selects
    ''' the matching month box.
    ''' </summary>
    Private Sub TextBoxAnnoKeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs)

        mbTastoPremuto = True

        Dim lnIndexCampo As Integer = Array.IndexOf(moTxtCampoAnno, sender)


        Dim liResult As Integer
        Dim MyChar As Char
        Dim PrevChar As Char
        Dim lsTag As String


        If (e.Control AndAlso (e.KeyCode = Keys.Z)) Then
            CampoAnnullato(moTxtCampoAnno(lnIndexCampo))
            Return
        End If

        If (e.Control AndAlso (e.KeyCode = Keys.C)) Then
            CampoCopiato(moTxtCampoAnno(lnIndexCampo))
            Return
        End If

        ' If CampoIncollato returns False, the paste keystroke is suppressed. Otherwise it falls
        ' through to the Select, where V lies inside the letter range, so a paste made right after
        ' focus arrives first empties the box.
        If (e.Control AndAlso (e.KeyCode = Keys.V)) Then
            If Not CampoIncollato(moTxtCampoAnno(lnIndexCampo), lnIndexCampo) Then
                e.SuppressKeyPress = True
                Return
            End If
        End If

        If (e.Control AndAlso (e.KeyCode = Keys.Right)) Then
            mbNoCursore = True
            e.SuppressKeyPress = True
            CtrlRight(moTxtCampoAnno(lnIndexCampo))
            Return
        End If

        If (e.Control AndAlso (e.KeyCode = Keys.Left)) Then
            mbNoCursore = True
            e.SuppressKeyPress = True
            CtrlLeft(moTxtCampoAnno(lnIndexCampo))
            Return
        End If

        Select Case e.KeyCode
            Case Keys.Home
                mbPrimoCarattere = False
                SOLVILIN.TGSintesiVocale.Leggi(TGStringhe.Traduzioni("iniziocampo"), "", "", 0, 0, True)

            Case Keys.End
                SOLVILIN.TGSintesiVocale.Leggi(TGStringhe.Traduzioni("finecampo"), "", "", 0, 0, True)

            Case Keys.Right, Keys.Delete
                If e.KeyCode = Keys.Right Then mbNoCursore = True

                ' At the start of the box, the first Right only speaks the first character (Mid
                ' position 1) and suppresses the move; mbPrimoCarattere then lets the next Right
                ' move normally. With "2024", the first Right speaks "2" and the caret stays at 0;
                ' the second moves to 1 and speaks Mid position 2, "0". Delete at the start speaks
                ' Mid position 2, which becomes the first character once the first one is removed.
                If moTxtCampoAnno(lnIndexCampo).SelectionStart = 0 Then
                    If Not mbPrimoCarattere Then
                        If e.KeyCode = Keys.Right Then e.SuppressKeyPress = True
                        mbPrimoCarattere = True
                        If (e.KeyCode = Keys.Right) Then
                            liResult = moTxtCampoAnno(lnIndexCampo).SelectionStart + 1
                            MyChar = CChar(Mid(moTxtCampoAnno(lnIndexCampo).Text, liResult, 1))
                        Else
                            liResult = moTxtCampoAnno(lnIndexCampo).SelectionStart + 2
                            MyChar = CChar(Mid(moTxtCampoAnno(lnIndexCampo).Text, liResult, 1))
                        End If
                        SOLVILIN.TGSintesiVocale.LeggiCarattere(MyChar, moTxtCampoAnno(lnIndexCampo).Text, liResult - 1, 1, True)
                    Else
                        e.SuppressKeyPress = False
                        liResult = moTxtCampoAnno(lnIndexCampo).SelectionStart + 2
                        MyChar = CChar(Mid(moTxtCampoAnno(lnIndexCampo).Text, liResult, 1))
                        SOLVILIN.TGSintesiVocale.LeggiCarattere(MyChar, moTxtCampoAnno(lnIndexCampo).Text, liResult - 1, 1, True)
                    End If
                Else
                    ' A caret on the last character or past it speaks "finecampo" instead: with
                    ' "2024", a caret at 3 or 4 gives Len 4, equal to 3+1 or to 4.
                    If Len(moTxtCampoAnno(lnIndexCampo).Text) = moTxtCampoAnno(lnIndexCampo).SelectionStart + 1 Or
                       Len(moTxtCampoAnno(lnIndexCampo).Text) = moTxtCampoAnno(lnIndexCampo).SelectionStart Then
                        SOLVILIN.TGSintesiVocale.Leggi(TGStringhe.Traduzioni("finecampo"), "", "", 0, 0, True)
                    Else
                        ' Mid position SelectionStart+2 is the character just right of where the
                        ' caret will land: with the caret at 1 in "2024", it speaks "2" at index
                        ' 2.
                        liResult = moTxtCampoAnno(lnIndexCampo).SelectionStart + 2
                        MyChar = CChar(Mid(moTxtCampoAnno(lnIndexCampo).Text, liResult, 1))
                        SOLVILIN.TGSintesiVocale.LeggiCarattere(MyChar, moTxtCampoAnno(lnIndexCampo).Text, liResult - 1, 1, True)
                    End If

                End If

            Case Keys.Left
                mbNoCursore = True
                ' Mid position SelectionStart is the character the caret is about to step over. At
                ' the start of the box, Left leaves the year box for the month box of the same
                ' field.
                If moTxtCampoAnno(lnIndexCampo).SelectionStart > 0 Then
                    liResult = moTxtCampoAnno(lnIndexCampo).SelectionStart
                    PrevChar = CChar(Mid(moTxtCampoAnno(lnIndexCampo).Text, liResult, 1))
                    SOLVILIN.TGSintesiVocale.LeggiCarattere(PrevChar, moTxtCampoAnno(lnIndexCampo).Text, liResult - 1, 1, True)
                Else
                    moTxtCampoMese(lnIndexCampo).Focus()
                End If

            Case Keys.Down
                NextCampo(lnIndexCampo)
                Return

            Case Keys.Up
                PrevCampo(lnIndexCampo)
                Return

            Case Keys.Back
                ' Backspace speaks the character that will sit left of the caret after the
                ' deletion. With the caret at 3 in "2024", index 2 is removed and "0" at index 1
                ' is spoken. With the caret at 1 or 0 nothing is left before it, so "iniziocampo"
                ' is spoken, but only for text longer than one character, and mbPrimoCarattere is
                ' reset as Home does.
                If moTxtCampoAnno(lnIndexCampo).SelectionStart > 1 Then
                    liResult = moTxtCampoAnno(lnIndexCampo).SelectionStart - 1
                    PrevChar = CChar(Mid(moTxtCampoAnno(lnIndexCampo).Text, liResult, 1))
                    SOLVILIN.TGSintesiVocale.LeggiCarattere(PrevChar, moTxtCampoAnno(lnIndexCampo).Text, liResult - 1, 1, True)
                Else
                    If Len(moTxtCampoAnno(lnIndexCampo).Text) > 1 Then
                        mbPrimoCarattere = False
                        SOLVILIN.TGSintesiVocale.Leggi(TGStringhe.Traduzioni("iniziocampo"), "", "", 0, 0, True)
                    End If
                End If


            Case Keys.ShiftKey
                mbShiftPremuto = True

            ' Enter becomes a TAB, so it moves to the next control instead of being typed.
            Case Keys.Enter
                e.SuppressKeyPress = True
                System.Windows.Forms.SendKeys.Send("{TAB}")

            ' mbEsc also stops the focus sound in the GotFocus handlers while the form closes.
            Case Keys.Escape
                e.SuppressKeyPress = True
                mbEsc = True
                Me.Close()

            ' F1 speaks the box's trimmed Tag as help text.
            Case Keys.F1
                lsTag = Trim(CStr(moTxtCampoAnno(lnIndexCampo).Tag))
                If Not lsTag = "" Then
                    SOLVILIN.TGSintesiVocale.Leggi(lsTag, "", "", 0, 0, True)
                Else
                    SOLVILIN.TGSintesiVocale.Leggi(TGStringhe.Traduzioni("nessundettaglio"), "", "", 0, 0, True)
                End If


            ' mbTextBoxGotFocus is set by the GotFocus handlers. The first printable key after
            ' focus arrives empties the box, so typing replaces the old value rather than
            ' inserting into it.
            Case Keys.A To Keys.Z, Keys.D0 To Keys.D9, Keys.NumPad0 To Keys.NumPad9, Keys.Oem1 To Keys.OemBackslash,
                           Keys.Multiply To Keys.Divide, Keys.Space

                If mbTextBoxGotFocus Then
                    mbTextBoxGotFocus = False
                    moTxtCampoAnno(lnIndexCampo).Text = ""
                End If

        End Select

    End Sub

#Region "GESTIONE BOX DEL MENU"

#Region "BOX DEL MENU - EVENTI DI TEXTBOX"

    ''' <summary>
    ''' Opens a menu field. The list box is sized to its items, placed 12 pixels right of the box
    ''' text box and top-aligned with it, then shown in place of moTxtCampoMenu and focused. It does
    ''' nothing while MenuTextBoxGotFocus holds mbListBoxFocus.
    ''' </summary>
    Private Sub BoxMenuTextBoxGotFocus(ByVal sender As Object, ByVal e As System.EventArgs)
        If mbListBoxFocus = True Then Exit Sub
        Dim lnIndexCampo As Integer = Array.IndexOf(moTxtCampoBoxMenu, sender)
        SOLVILIN.HeightAutofitListBox(moLstMenu(lnIndexCampo))
        SOLVILIN.WidthAutofitListBox(moLstMenu(lnIndexCampo))

        moLstMenu(lnIndexCampo).Left = moTxtCampoBoxMenu(lnIndexCampo).Left + moTxtCampoBoxMenu(lnIndexCampo).Width + 12
        moLstMenu(lnIndexCampo).Top = moTxtCampoBoxMenu(lnIndexCampo).Top
        moLstMenu(lnIndexCampo).Visible = True
        moTxtCampoMenu(lnIndexCampo).Visible = False
        moLstMenu(lnIndexCampo).Focus()

    End Sub

#End Region

#End Region

#Region "GESTIONE TEXTBOX DEL MENU"

#Region "TEXTBOX DEL MENU - EVENTI DI TEXTBOX"

    Private Sub MenuTextBoxTextChanged(ByVal sender As Object, ByVal e As System.EventArgs)
        ' Clears mbNoValorediRitorno, which ListBoxLostFocus sets after storing the return value.
        mbNoValorediRitorno = False
    End Sub

    ''' <summary>
    ''' Redirects focus from the shown text of a menu field to its list box, as
    ''' BoxMenuTextBoxGotFocus does, but aligned with the menu text box's top.
    ''' </summary>
    Private Sub MenuTextBoxGotFocus(ByVal sender As Object, ByVal e As System.EventArgs)
        If Not mbEsc Then

            Me.Refresh()
            My.Computer.Audio.Play(SOLVILIN.PathPrincipale & "\Suoni\Campo.wav", AudioPlayMode.WaitToComplete)
        End If
        ' While mbListBoxFocus is set, TextBoxGotFocus, TextBoxGiornoGotFocus and
        ' BoxMenuTextBoxGotFocus return at once, so hiding this text box does not start another
        ' field's announcement. It is cleared before the list takes focus.
        mbListBoxFocus = True

        Dim lnIndexCampo As Integer = Array.IndexOf(moTxtCampoMenu, sender)
        moTxtCampoMenu(lnIndexCampo).Visible = False
        SOLVILIN.HeightAutofitListBox(moLstMenu(lnIndexCampo))
        SOLVILIN.WidthAutofitListBox(moLstMenu(lnIndexCampo))

        moLstMenu(lnIndexCampo).Left = moTxtCampoBoxMenu(lnIndexCampo).Left + moTxtCampoBoxMenu(lnIndexCampo).Width + 12
        moLstMenu(lnIndexCampo).Top = moTxtCampoMenu(lnIndexCampo).Top
        moLstMenu(lnIndexCampo).Visible = True
        mbListBoxFocus = False
        moLstMenu(lnIndexCampo).Focus()
    End Sub

#End Region

#End Region


#Region "GESTIONE LISTBOX DEL MENU"
#Region "LISTBOX DEL MENU - EVENTI DI LISTBOX"

    ''' <summary>
    ''' Handles navigation keys in a menu list box. It runs before the list changes its selection,
    ''' so Up and Down speak the item about to be selected and hand wrap-around flags to
    ''' ListBoxKeyUp.
    ''' </summary>
    Private Sub ListBoxKeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs)

        '        up 38
        'goleft 37
        'goright 39
        'Godown 40
        Dim lnIndexCampo As Integer = Array.IndexOf(moLstMenu, sender)

        Dim liResult As Integer

        mbMenuTornaIndietro = False
        mbMenuVaiAvanti = False
        mbTastoPremuto = True

        Select Case e.KeyCode
            Case Keys.Escape
                e.SuppressKeyPress = True
                mbEsc = True
                Me.Close()

            ' Left moves back a field. The current selection is saved for the focus handlers to
            ' restore, mbTabShiftPremuto marks the backward move, and focus goes to the previous
            ' field's first box by type; on the first field the index stays 0.
            Case Keys.Left
                mbMenuVaiAvanti = True

                mbNonLeggere = True
                mbTabShiftPremuto = True
                miMemIndexLstMenu(lnIndexCampo) = moLstMenu(lnIndexCampo).SelectedIndex

                If lnIndexCampo > 0 Then

                    lnIndexCampo -= 1

                End If

                Select Case msTipoValoriDiRitorno(lnIndexCampo)
                    Case CInt(Tipo.Testo), CInt(Tipo.Numero), CInt(Tipo.NumeroIntero), CInt(Tipo.Password)
                        moTxtCampo(lnIndexCampo).Focus()

                    Case CInt(Tipo.Data)
                        moTxtCampoGiorno(lnIndexCampo).Focus()

                    Case CInt(Tipo.Menu)
                        moTxtCampoBoxMenu(lnIndexCampo).Focus()
                End Select

                mbMenuVaiAvanti = True
                mbNonLeggere = False

            Case Keys.Up
                ' The list box does not wrap, so at the first item mbSelezionaUltimoMenu tells
                ' ListBoxKeyUp to select the last one. The spoken item wraps the same way: with 3
                ' items at index 0, liResult becomes -1 and then 2.
                If moLstMenu(lnIndexCampo).SelectedIndex = 0 Then mbSelezionaUltimoMenu = True
                ' Nothing is spoken during a backward Tab move. mbNonLeggereCampo silences a
                ' single keystroke and is then cleared.
                If Not mbTabShiftPremuto Then
                    If Not mbNonLeggereCampo Then
                        If Not Trim(moLstMenu(lnIndexCampo).Text) = "" Then
                            liResult = moLstMenu(lnIndexCampo).SelectedIndex - 1
                            If liResult = -1 Then liResult = moLstMenu(lnIndexCampo).Items.Count - 1
                            SOLVILIN.TGSintesiVocale.Leggi(CType(moLstMenu(lnIndexCampo).Items(liResult), String), "", "", 0, 0, True)
                        Else
                            SOLVILIN.TGSintesiVocale.Leggi(TGStringhe.Traduzioni("campovuoto"), "", "", 0, 0, True)
                        End If

                    Else
                        mbNonLeggereCampo = False
                    End If
                End If


            Case Keys.Down
                ' Mirrors Up: at the last item, ListBoxKeyUp selects item 0, and the spoken index
                ' wraps from Count back to 0.
                If moLstMenu(lnIndexCampo).SelectedIndex = moLstMenu(lnIndexCampo).Items.Count - 1 Then mbSelezionaPrimoMenu = True
                If Not mbTabShiftPremuto Then
                    If Not mbNonLeggereCampo Then
                        If Not Trim(moLstMenu(lnIndexCampo).Text) = "" Then
                            liResult = moLstMenu(lnIndexCampo).SelectedIndex + 1
                            If liResult = moLstMenu(lnIndexCampo).Items.Count Then liResult = 0
                            SOLVILIN.TGSintesiVocale.Leggi(CType(moLstMenu(lnIndexCampo).Items(liResult), String), "", "", 0, 0, True)
                        Else
                            SOLVILIN.TGSintesiVocale.Leggi(TGStringhe.Traduzioni("campovuoto"), "", "", 0, 0, True)
                        End If
                    Else
                        mbNonLeggereCampo = False
                    End If
                End If

            ' Enter and Right accept the choice: the selection is saved, and a TAB moves to the
            ' next control, where ListBoxLostFocus writes the value.
            Case Keys.Enter, Keys.Right
                mbMenuTornaIndietro = True
                mbNonLeggere = True
                miMemIndexLstMenu(lnIndexCampo) = moLstMenu(lnIndexCampo).SelectedIndex
                System.Windows.Forms.SendKeys.Send("{TAB}")
                mbMenuTornaIndietro = True
                mbNonLeggere = False

        End Select

    End Sub

    ''' <summary>
    ''' Completes what ListBoxKeyDown began and catches Tab, which is sampled at key release with
    ''' GetAsyncKeyState. Tab alone sets mbTabPremuto. Tab with Shift sets mbTabShiftPremuto and
    ''' clears the other two flags.
    ''' </summary>
    Public Sub ListBoxKeyUp(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs)
        Dim lnIndexCampo As Integer
        Dim lsDettagli() As String
        Dim lsPronuncia As String

        If GetAsyncKeyState(Keys.Tab) <> 0 Then
            mbTabPremuto = True
            mbTastoPremuto = True
        End If

        If GetAsyncKeyState(Keys.Tab) <> 0 AndAlso GetAsyncKeyState(Keys.ShiftKey) <> 0 Then
            mbTabShiftPremuto = True
            mbTastoPremuto = False
            mbTabPremuto = False
        End If

        lnIndexCampo = Array.IndexOf(moLstMenu, sender)

        ' mbNoKeyUp stops everything below, but the Tab flags above are still recorded.
        If mbNoKeyUp Then Exit Sub

        mbMenuTornaIndietro = False
        mbMenuVaiAvanti = False

        Select Case e.KeyCode
            Case Keys.Up
                If mbSelezionaUltimoMenu Then
                    mbSelezionaUltimoMenu = False
                    moLstMenu(lnIndexCampo).SetSelected(moLstMenu(lnIndexCampo).Items.Count - 1, True)
                End If

            Case Keys.Down
                If mbSelezionaPrimoMenu Then
                    mbSelezionaPrimoMenu = False
                    moLstMenu(lnIndexCampo).SetSelected(0, True)
                End If

            Case Keys.Right
                mbNonLeggere = False

            Case Keys.Left
                mbNonLeggere = False

            Case Keys.F1
                ' msDettagliMenu holds one help text per item, separated by "|", and is picked by
                ' selected index. With "a||c" and the second item selected, the part is empty, so
                ' "nessundettaglio" is spoken.
                lsDettagli = Split(msDettagliMenu(lnIndexCampo), "|")
                If Not lsDettagli(moLstMenu(lnIndexCampo).SelectedIndex) = "" Then
                    SOLVILIN.TGSintesiVocale.Leggi(lsDettagli(moLstMenu(lnIndexCampo).SelectedIndex), "", "", 0, 0, True)
                Else
                    SOLVILIN.TGSintesiVocale.Leggi(TGStringhe.Traduzioni("nessundettaglio"), "", "", 0, 0, True)
                End If
                Exit Sub

            Case Keys.ShiftKey
                ' Clearing msMemVoce lets the next GotFocus announce the field name again.
                ' Releasing Shift speaks the current item under the same muting rules as Up and
                ' Down.
                msMemVoce = ""
                If Not mbTabShiftPremuto Then
                    If Not mbNonLeggereCampo Then
                        If Not Trim(moLstMenu(lnIndexCampo).Text) = "" Then
                            SOLVILIN.TGSintesiVocale.Leggi(moLstMenu(lnIndexCampo).Text, "", "", 0, 0, True)
                        Else
                            SOLVILIN.TGSintesiVocale.Leggi(TGStringhe.Traduzioni("campovuoto"), "", "", 0, 0, True)
                        End If
                    Else
                        mbNonLeggereCampo = False
                    End If
                End If
                mbShiftPremuto = False

            Case Keys.ControlKey
                ' Ctrl speaks "campo" followed by the field name. A ParoleSpeciali pronunciation
                ' is passed only when TGLingua is "IT"; otherwise lsPronuncia stays Nothing.
                msMemVoce = ""
                If SOLVILIN.TGLingua = "IT" Then lsPronuncia = TGStringhe.ParoleSpeciali(TGStringhe.Traduzioni("campo") & " " & msVoceCampo(lnIndexCampo))
                SOLVILIN.TGSintesiVocale.Leggi(TGStringhe.Traduzioni("campo") & " " & msVoceCampo(lnIndexCampo), lsPronuncia, "", 0, 0, True)

        End Select

    End Sub

    ''' <summary>
    ''' Commits a menu field when the list loses focus. It restores the saved selection and stores
    ''' the 1-based index as the field's return value: the third item gives "3", and no selection
    ''' gives "0". It then swaps the list back for the menu text box showing the item.
    ''' </summary>
    Private Sub ListBoxLostFocus(ByVal sender As Object, ByVal e As System.EventArgs)
        Dim lnIndexCampo As Integer = Array.IndexOf(moLstMenu, sender)

        If miMemIndexLstMenu(lnIndexCampo) > -1 Then moLstMenu(lnIndexCampo).SetSelected(miMemIndexLstMenu(lnIndexCampo), True)

        msValoriDiRitorno(lnIndexCampo) = CStr(moLstMenu(lnIndexCampo).SelectedIndex + 1)
        mbNoValorediRitorno = True

        moLstMenu(lnIndexCampo).Visible = False
        moTxtCampoMenu(lnIndexCampo).Text = Trim(CStr(moLstMenu(lnIndexCampo).SelectedItem))
        moTxtCampoMenu(lnIndexCampo).Visible = True

        ' Leaving the field at index miIndiceCampo forward closes the form. A backward move
        ' focuses the previous field by type, wrapping from field 0 to miIndiceCampo.
        If lnIndexCampo = miIndiceCampo And Not mbTabShiftPremuto Then
            Me.Close()
        ElseIf mbTabShiftPremuto Then
            If lnIndexCampo = 0 Then
                lnIndexCampo = miIndiceCampo
            Else
                lnIndexCampo -= 1
            End If

            Select Case msTipoValoriDiRitorno(lnIndexCampo)
                Case CInt(Tipo.Testo), CInt(Tipo.Numero), CInt(Tipo.NumeroIntero), CInt(Tipo.Password)
                    moTxtCampo(lnIndexCampo).Focus()

                Case CInt(Tipo.Data)
                    moTxtCampoGiorno(lnIndexCampo).Focus()

                Case CInt(Tipo.Menu)
                    moTxtCampoBoxMenu(lnIndexCampo).Focus()
            End Select
        End If

    End Sub

    Private Sub ListBoxValidating(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs)
    End Sub

    Private Sub ListBoxChanged(ByVal sender As Object, ByVal e As System.EventArgs)
        mbTextBoxChanged = True
    End Sub

    ''' <summary>
    ''' Speaks the new item unless mbNonLeggere is set; the key and focus handlers set it to avoid
    ''' speaking an item twice.
    ''' </summary>
    Private Sub ListBoxSelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs)
        Dim lnIndexCampo As Integer = Array.IndexOf(moLstMenu, sender)
        If Not mbNonLeggere Then SOLVILIN.TGSintesiVocale.Leggi(CStr(moLstMenu(lnIndexCampo).SelectedItem), "", "", 0, 0, True)
    End Sub

    ''' <summary>
    ''' Announces a menu field on arrival. It plays the field sound unless the form is closing,
    ''' restores the saved selection, then speaks the field name followed by the selected item.
    ''' </summary>
    Private Sub ListBoxGotFocus(ByVal sender As Object, ByVal e As System.EventArgs)
        Dim lnIndexCampo As Integer
        Dim lsPronuncia As String
        Dim lsVoce As String

        If Not mbEsc Then
            Me.Refresh()
            My.Computer.Audio.Play(SOLVILIN.PathPrincipale & "\Suoni\Campo.wav", AudioPlayMode.WaitToComplete)
        End If
        Me.Refresh()

        mbInizioCampo = True
        lnIndexCampo = Array.IndexOf(moLstMenu, sender)
        ' The focus can come back to the list after ListBoxLostFocus hid it, when the window was
        ' deactivated and activated again: the list takes the menu text box's place again.
        moLstMenu(lnIndexCampo).Visible = True
        moTxtCampoMenu(lnIndexCampo).Visible = False
        ' msMemCampo keeps the value on entry, and mbTextBoxGotFocus marks a fresh arrival.
        msMemCampo = moLstMenu(lnIndexCampo).Text
        If miMemIndexLstMenu(lnIndexCampo) > -1 Then moLstMenu(lnIndexCampo).SetSelected(miMemIndexLstMenu(lnIndexCampo), True)
        mbTextBoxGotFocus = True

        ' mbNoFocusExit skips the announcement. mbNoFocusPrimoCampo silences the first field once
        ' and mbExit silences one arrival; each is cleared when used.
        If mbNoFocusExit Then Exit Sub

        If mbNoFocusPrimoCampo And lnIndexCampo = 0 Then
            mbNoFocusPrimoCampo = False
        ElseIf mbExit Then
            mbExit = False
        Else
            lsVoce = msVoceCampo(lnIndexCampo)
            ' Arriving again on the field whose name was last spoken says nothing.
            If lsVoce = msMemVoce Then Exit Sub
            If SOLVILIN.TGLingua = "IT" Then lsPronuncia = TGStringhe.ParoleSpeciali(lsVoce)
            SOLVILIN.TGSintesiVocale.Leggi(lsVoce, lsPronuncia, "", 0, 0, True)
            msMemVoce = lsVoce
            ' Polls WaitUntilDone until the name finishes, so the item is not spoken over it; the
            ' UI thread waits meanwhile.
            Do
            Loop While Not SOLVILIN.TGSintesiVocale.WaitUntilDone(10)
            SOLVILIN.TGSintesiVocale.Leggi(CStr(moLstMenu(lnIndexCampo).SelectedItem), "", "", 0, 0, True)
            ' mbNonLeggere stays set, so selection changes are silent and the Up and Down code in
            ' ListBoxKeyDown does the speaking, until a Left or Right key-up clears it.
            mbNonLeggere = True
        End If

    End Sub

#End Region
#End Region

    ''' <summary>
    ''' Runs the same arrival sequence as ListBoxGotFocus for text, number and password boxes: field
    ''' sound, caret to the start, field name, then the content. It returns at once while
    ''' MenuTextBoxGotFocus holds mbListBoxFocus.
    ''' </summary>
    Private Sub TextBoxGotFocus(ByVal sender As Object, ByVal e As System.EventArgs)
        Dim lnIndexCampo As Integer
        Dim lsPronuncia As String
        Dim lsVoce As String

        If mbListBoxFocus Then Exit Sub

        If Not mbEsc Then
            Me.Refresh()
            My.Computer.Audio.Play(SOLVILIN.PathPrincipale & "\Suoni\Campo.wav", AudioPlayMode.WaitToComplete)
        End If
        Me.Refresh()

        mbInizioCampo = True
        lnIndexCampo = Array.IndexOf(moTxtCampo, sender)
        msMemCampo = moTxtCampo(lnIndexCampo).Text
        ' Putting the caret at 0 makes character reading start from the first character, matching
        ' mbPrimoCarattere in the key handlers.
        moTxtCampo(lnIndexCampo).SelectionStart = 0
        mbTextBoxGotFocus = True

        If mbNoFocusExit Then Exit Sub

        If mbNoFocusPrimoCampo And lnIndexCampo = 0 Then
            mbNoFocusPrimoCampo = False
        ElseIf mbExit Then
            mbExit = False
        Else
            lsVoce = msVoceCampo(lnIndexCampo)
            If lsVoce = msMemVoce Then Exit Sub
            If SOLVILIN.TGLingua = "IT" Then lsPronuncia = TGStringhe.ParoleSpeciali(lsVoce)
            SOLVILIN.TGSintesiVocale.Leggi(lsVoce, lsPronuncia, "", 0, 0, True)
            msMemVoce = lsVoce
            Do
            Loop While Not SOLVILIN.TGSintesiVocale.WaitUntilDone(10)

            ' A password field never speaks its text; it speaks "caratterinascosti" even when empty. Other
            ' types speak only non-blank text.
            If Len(Trim(moTxtCampo(lnIndexCampo).Text)) > 0 Or msTipoValoriDiRitorno(lnIndexCampo) = CInt(Tipo.Password) Then
                If Not msTipoValoriDiRitorno(lnIndexCampo) = CInt(Tipo.Password) Then
                    SOLVILIN.TGSintesiVocale.Leggi(moTxtCampo(lnIndexCampo).Text, "", "", 0, 0, True)
                Else
                    lsVoce = TGStringhe.Traduzioni("caratterinascosti")
                    If SOLVILIN.TGLingua = "IT" Then lsPronuncia = TGStringhe.ParoleSpeciali(lsVoce)
                    SOLVILIN.TGSintesiVocale.Leggi(lsVoce, lsPronuncia, "", 0, 0, True)
                End If
            End If
        End If

    End Sub

    ''' <summary>
    ''' Runs the arrival sequence for the day box of a date field. The announced name is the field
    ''' name plus the translated "giorno", so moving between this box and a plain box of the same
    ''' field still speaks.
    ''' </summary>
    Private Sub TextBoxGiornoGotFocus(ByVal sender As Object, ByVal e As System.EventArgs)
        Dim lnIndexCampo As Integer
        Dim lsPronuncia As String
        Dim lsVoce As String

        If mbListBoxFocus Then Exit Sub

        If Not mbEsc Then
            Me.Refresh()
            My.Computer.Audio.Play(SOLVILIN.PathPrincipale & "\Suoni\Campo.wav", AudioPlayMode.WaitToComplete)
        End If
        Me.Refresh()

        mbInizioCampo = True
        lnIndexCampo = Array.IndexOf(moTxtCampoGiorno, sender)
        msMemCampo = moTxtCampoGiorno(lnIndexCampo).Text
        moTxtCampoGiorno(lnIndexCampo).SelectionStart = 0
        mbTextBoxGotFocus = True

        If mbNoFocusExit Then Exit Sub

        If mbNoFocusPrimoCampo And lnIndexCampo = 0 Then
            mbNoFocusPrimoCampo = False
        ElseIf mbExit Then
            mbExit = False
        Else
            lsVoce = msVoceCampo(lnIndexCampo) & " " & TGStringhe.Traduzioni("giorno")
            If lsVoce = msMemVoce Then Exit Sub
            If SOLVILIN.TGLingua = "IT" Then lsPronuncia = TGStringhe.ParoleSpeciali(lsVoce)
            SOLVILIN.TGSintesiVocale.Leggi(lsVoce, lsPronuncia, "", 0, 0, True)
            msMemVoce = lsVoce
            Do
            Loop While Not SOLVILIN.TGSintesiVocale.WaitUntilDone(10)

            ' Only non-blank content is spoken.
            If Len(Trim(moTxtCampoGiorno(lnIndexCampo).Text)) > 0 Then SOLVILIN.TGSintesiVocale.Leggi(moTxtCampoGiorno(lnIndexCampo).Text, "", "", 0, 0, True)
        End If

    End Sub

End Class
