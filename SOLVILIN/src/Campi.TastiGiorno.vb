' Moves keyboard focus between the form's input fields and handles the keys pressed in the day box
' of a date field, with spoken feedback from the speech synthesizer. NextCampo and PrevCampo
' choose the control to focus from the field's type string in msTipoValoriDiRitorno: the day box
' for dates, and the moTxtCampo box for text, number, integer and password fields. The key handler
' finds its field by searching moTxtCampoGiorno for the sender, and that index also addresses the
' matching month box and the other per-field arrays. Cursor-reading state is kept in class fields
' such as mbPrimoCarattere, mbNoCursore and mbTextBoxGotFocus. The Down and Up keys feed into
' NextCampo and PrevCampo.
Partial Public Class Campi
  Inherits System.Windows.Forms.Form

#Region "Variabili Private della classe"

  '
  '

#End Region

#Region "Funzioni Pubbliche della Classe"

  ''' <summary>
  ''' When the current index equals miIndiceCampo, the form closes instead of moving. Otherwise
  ''' focus goes to index + 1: with miIndiceCampo = 3, index 2 moves to field 3, and index 3 closes
  ''' the window. A field whose type matches none of the listed cases gets no focus change.
  ''' </summary>
  Public Sub NextCampo(ByVal piIndiceCampoCorrente As Integer)

    Dim iIndiceCampoSuccessivo As Integer
    Dim sTipoValoriDiRitorno As String

    If piIndiceCampoCorrente = miIndiceCampo Then

      ' ultimo campo della finestra
      Me.Close()

      Exit Sub

    End If

    '
    iIndiceCampoSuccessivo = piIndiceCampoCorrente + 1
    '
    sTipoValoriDiRitorno = msTipoValoriDiRitorno(iIndiceCampoSuccessivo)
    '
    If sTipoValoriDiRitorno = CStr(Tipo.Data) Then

      ' A date field takes focus through its day box, and the method stops there.
      moTxtCampoGiorno(iIndiceCampoSuccessivo).Focus()
      Exit Sub
    End If
    '
    Select Case sTipoValoriDiRitorno
      Case CStr(Tipo.Testo), CStr(Tipo.Numero), CStr(Tipo.NumeroIntero), CStr(Tipo.Password)

        moTxtCampo(iIndiceCampoSuccessivo).Focus()

    End Select


  End Sub

  ''' <summary>
  ''' At index 0 the first-field message is spoken, and iIndiceCampoPrecedente keeps its default of
  ''' 0, so focus is set on the first field again. Otherwise focus moves to index - 1. mbNoFocusExit
  ''' is set to True before focusing in both cases.
  ''' </summary>
  Public Sub PrevCampo(ByVal piIndiceCampoCorrente As Integer)

    Dim iIndiceCampoPrecedente As Integer
    Dim sTipoValoriDiRitorno As String

    If piIndiceCampoCorrente = 0 Then

      ' primo campo della finestra
      Me.SOLVILIN.TGSintesiVocale.Leggi(TGStringhe.Traduzioni("primocampo"), "", "", 0, 0, True)

    Else

      iIndiceCampoPrecedente = piIndiceCampoCorrente - 1

    End If

    '
    mbNoFocusExit = True
    '
    sTipoValoriDiRitorno = msTipoValoriDiRitorno(iIndiceCampoPrecedente)
    '
    If sTipoValoriDiRitorno = CStr(Tipo.Data) Then

      moTxtCampoGiorno(iIndiceCampoPrecedente).Focus()
      Exit Sub
    End If
    '
    Select Case sTipoValoriDiRitorno
      Case CStr(Tipo.Testo), CStr(Tipo.Numero), CStr(Tipo.NumeroIntero), CStr(Tipo.Password)

        moTxtCampo(iIndiceCampoPrecedente).Focus()

    End Select


  End Sub
#End Region

#Region "Gestione degli eventi Key Down dell'oggetto TextBox agente per il campo Giorno di una Data"

  Private Sub TextBoxGiornoKeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs)

    Dim iIndiceCampo As Integer

    Dim iPosizioneCursore As Integer
    Dim cCarattereDaLeggere As Char
    Dim cCarattere1 As Char
    Dim cCarattere2 As Char

    Dim sDettaglioCampo As String

    ' l'utente ha premuto almeno un tasto
    mbTastoPremuto = True

    ' IndexOf gives -1 when the sender is not in moTxtCampoGiorno. The same index is used for
    ' moTxtCampoMese of the same date.
    iIndiceCampo = Array.IndexOf(Me.moTxtCampoGiorno, sender)

    If e.Control AndAlso e.KeyCode = Keys.Z Then

      Me.CampoAnnullato(Me.moTxtCampoGiorno(iIndiceCampo))

    ElseIf e.Control AndAlso e.KeyCode = Keys.C Then

      Me.CampoCopiato(Me.moTxtCampoGiorno(iIndiceCampo))

    Else

      If e.Control AndAlso e.KeyCode = Keys.V Then

        ' A False result from CampoIncollato cancels the paste keystroke and ends all further
        ' handling of the key.
        If Not Me.CampoIncollato(Me.moTxtCampoGiorno(iIndiceCampo), iIndiceCampo) Then

          e.SuppressKeyPress = True
          Exit Sub

        End If

      End If

      ' Ctrl+Right and Ctrl+Left are suppressed and handed to CtrlRight and CtrlLeft, with
      ' mbNoCursore set as for the plain arrow keys.
      If e.Control AndAlso e.KeyCode = Keys.Right Then

        mbNoCursore = True
        e.SuppressKeyPress = True

        Me.CtrlRight(Me.moTxtCampoGiorno(iIndiceCampo))

      ElseIf e.Control AndAlso e.KeyCode = Keys.Left Then

        mbNoCursore = True
        e.SuppressKeyPress = True

        Me.CtrlLeft(Me.moTxtCampoGiorno(iIndiceCampo))

      Else

        Select Case e.KeyCode

          Case Keys.Home

            ' la lettura via software non indica la presenza della punteggiatura
            mbPrimoCarattere = False
            Me.SOLVILIN.TGSintesiVocale.Leggi(TGStringhe.Traduzioni("iniziocampo"), "", "", 0, 0, True)

          Case Keys.End

            Me.SOLVILIN.TGSintesiVocale.Leggi(TGStringhe.Traduzioni("finecampo"), "", "", 0, 0, True)

          Case Keys.Right, Keys.Delete

            If e.KeyCode = Keys.Right Then

              ' per il funzionamento di tasto destro
              mbNoCursore = True

            End If

            ' Mid is 1-based. From caret 0, the first Right press (mbPrimoCarattere False) is
            ' suppressed, so the caret stays in place and position 1, the first character, is
            ' read. Delete reads position 2, the character that will slide under the caret. Later
            ' presses let the key through and read position 2, the character after the new caret:
            ' in "12", the first Right reads '1' and the second reads '2'.
            If Me.moTxtCampoGiorno(iIndiceCampo).SelectionStart = 0 Then

              If Not mbPrimoCarattere Then

                If e.KeyCode = Keys.Right Then

                  e.SuppressKeyPress = True

                End If

                mbPrimoCarattere = True

                If e.KeyCode = Keys.Right Then

                  iPosizioneCursore = Me.moTxtCampoGiorno(iIndiceCampo).SelectionStart + 1

                  cCarattereDaLeggere = CChar(Mid(Me.moTxtCampoGiorno(iIndiceCampo).Text, iPosizioneCursore, 1))

                Else

                  iPosizioneCursore = Me.moTxtCampoGiorno(iIndiceCampo).SelectionStart + 2

                  cCarattereDaLeggere = CChar(Mid(Me.moTxtCampoGiorno(iIndiceCampo).Text, iPosizioneCursore, 1))

                End If

                ' Mid past the end gives an empty string, which CChar turns into Chr(0), so 0
                ' means there is no character there; Delete then stays in this box.
                If Asc(cCarattereDaLeggere) = 0 Then

                  If e.KeyCode = Keys.Right Then

                    'leggi il periodo successivo se c'è
                    Me.moTxtCampoMese(iIndiceCampo).Focus()

                  End If

                Else

                  ' LeggiCarattere takes a zero-based index, hence iPosizioneCursore - 1.
                  Me.SOLVILIN.TGSintesiVocale.LeggiCarattere(cCarattereDaLeggere, Me.moTxtCampoGiorno(iIndiceCampo).Text, iPosizioneCursore - 1, 1, True)

                End If

              Else

                ' Here the keystroke is not suppressed, so the caret really moves or the character
                ' is really deleted.
                e.SuppressKeyPress = False

                iPosizioneCursore = Me.moTxtCampoGiorno(iIndiceCampo).SelectionStart + 2

                cCarattereDaLeggere = CChar(Mid(Me.moTxtCampoGiorno(iIndiceCampo).Text, iPosizioneCursore, 1))

                If Asc(cCarattereDaLeggere) = 0 Then

                  If e.KeyCode = Keys.Right Then

                    'leggi il periodo successivo se c'è
                    Me.moTxtCampoMese(iIndiceCampo).Focus()

                  End If

                Else

                  Me.SOLVILIN.TGSintesiVocale.LeggiCarattere(cCarattereDaLeggere, Me.moTxtCampoGiorno(iIndiceCampo).Text, iPosizioneCursore - 1, 1, True)

                End If

              End If

            Else

              ' With "12" and the cursor at 1 or 2, Right has nothing more to read in this box; Delete
              ' stays in it.
              If Len(Me.moTxtCampoGiorno(iIndiceCampo).Text) = Me.moTxtCampoGiorno(iIndiceCampo).SelectionStart + 1 Or Len(Me.moTxtCampoGiorno(iIndiceCampo).Text) = Me.moTxtCampoGiorno(iIndiceCampo).SelectionStart Then

                If e.KeyCode = Keys.Right Then

                  'leggi il periodo successivo se c'è
                  Me.moTxtCampoMese(iIndiceCampo).Focus()

                End If

              Else

                ' This reads the character just right of where the caret lands. With "123" and
                ' caret 1, Len 3 matches neither test, so Mid position 3, '3', is read.
                iPosizioneCursore = Me.moTxtCampoGiorno(iIndiceCampo).SelectionStart + 2

                cCarattereDaLeggere = CChar(Mid(Me.moTxtCampoGiorno(iIndiceCampo).Text, iPosizioneCursore, 1))

                Me.SOLVILIN.TGSintesiVocale.LeggiCarattere(cCarattereDaLeggere, Me.moTxtCampoGiorno(iIndiceCampo).Text, iPosizioneCursore - 1, 1, True)

              End If

            End If

          Case Keys.Left

            ' per il funzionamento di tasto destro
            mbNoCursore = True

            ' Left reads Mid position SelectionStart, the character the caret is about to pass
            ' over: caret 2 in "12" reads '2'. At the start of the box, the start of field is
            ' announced instead and the first-character read is re-armed.
            If Me.moTxtCampoGiorno(iIndiceCampo).SelectionStart > 0 Then

              iPosizioneCursore = Me.moTxtCampoGiorno(iIndiceCampo).SelectionStart
              cCarattere1 = CChar(Mid(Me.moTxtCampoGiorno(iIndiceCampo).Text, iPosizioneCursore, 1))

              Me.SOLVILIN.TGSintesiVocale.LeggiCarattere(cCarattere1, Me.moTxtCampoGiorno(iIndiceCampo).Text, iPosizioneCursore - 1, 1, True)

            Else

              ' la lettura via software non indica la presenza della punteggiatura
              mbPrimoCarattere = False

              Me.SOLVILIN.TGSintesiVocale.Leggi(TGStringhe.Traduzioni("iniziocampo"), "", "", 0, 0, True)

            End If


          Case Keys.Down

            Me.NextCampo(iIndiceCampo)

          Case Keys.Up

            Me.PrevCampo(iIndiceCampo)

          Case Keys.Back

            ' Backspace reads the character left of the caret after the deletion: caret 2 in "12"
            ' reads Mid position 1, '1'. With the caret at 0 or 1 and at least two characters, the
            ' start of field is announced instead. A box with one character or none says nothing.
            If Me.moTxtCampoGiorno(iIndiceCampo).SelectionStart > 1 Then

              iPosizioneCursore = Me.moTxtCampoGiorno(iIndiceCampo).SelectionStart - 1
              cCarattere2 = CChar(Mid(Me.moTxtCampoGiorno(iIndiceCampo).Text, iPosizioneCursore, 1))

              Me.SOLVILIN.TGSintesiVocale.LeggiCarattere(cCarattere2, Me.moTxtCampoGiorno(iIndiceCampo).Text, iPosizioneCursore - 1, 1, True)

            ElseIf Len(Me.moTxtCampoGiorno(iIndiceCampo).Text) > 1 Then

              ' la lettura via software non indica la presenza della punteggiatura
              mbPrimoCarattere = False

              Me.SOLVILIN.TGSintesiVocale.Leggi(TGStringhe.Traduzioni("iniziocampo"), "", "", 0, 0, True)
            End If

          ' Shift alone only records mbShiftPremuto and skips the rest of the handling.
          Case Keys.ShiftKey

            mbShiftPremuto = True

            Exit Sub

          Case Keys.Enter

            ' non si può simulare un return in quanto
            ' smonterebbe le maschere e non conviene
            e.SuppressKeyPress = True
            ' ...quindi manda un TAB

            Windows.Forms.SendKeys.Send("{TAB}")

          Case Keys.Escape

            e.SuppressKeyPress = True

            ' mbEsc is raised before Close, so it is already set while the form is closing.
            mbEsc = True

            Me.Close()

          Case Keys.F1

            ' F1 speaks the trimmed Tag text of the day box as field help, or the no-detail
            ' message when that text is empty.
            sDettaglioCampo = Trim(CStr(Me.moTxtCampoGiorno(iIndiceCampo).Tag))

            If sDettaglioCampo <> "" Then

              Me.SOLVILIN.TGSintesiVocale.Leggi(sDettaglioCampo, "", "", 0, 0, True)

            Else

              Me.SOLVILIN.TGSintesiVocale.Leggi(TGStringhe.Traduzioni("nessundettaglio"), "", "", 0, 0, True)

            End If

          ' For printable keys, the first keystroke after mbTextBoxGotFocus is set clears the box,
          ' so typing replaces the old day. The flag is then reset so later keys append. The key
          ' itself is not suppressed and is inserted after the clearing.
          Case Keys.A To Keys.Z, Keys.NumPad0 To Keys.NumPad9, Keys.D0 To Keys.D9, Keys.Oem1 To Keys.OemBackslash, Keys.Multiply To Keys.Divide, Keys.Space

            If mbTextBoxGotFocus Then

              mbTextBoxGotFocus = False

              Me.moTxtCampoGiorno(iIndiceCampo).Text = ""

            End If

        End Select

      End If

    End If

  End Sub

#End Region


End Class
