' Handles key presses in the month boxes of a form whose rows each hold a day, a month and a year
' box, turning typed or pasted digits into spoken month names. The sender's position in
' moTxtCampoMese gives a row index, and the same index picks the row's moTxtCampoGiorno and
' moTxtCampoAnno boxes: arrow keys at either end of the text move focus sideways within the row,
' while Up and Down go to PrevCampo and NextCampo. A chosen month is written into the box as
' translated text and into its Tag as a number after a '|', and each change or move is announced
' through TGSintesiVocale. The flags mbTastoPremuto, mbPrimoCarattere, mbNoCursore, mbShiftPremuto
' and mbEsc are shared form state; this handler sets them and reads back only mbPrimoCarattere.
' Pasted text is turned into the key code a typed digit would give, so pasting and typing share
' one path.
Partial Public Class Campi
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Sender must be one of the boxes in moTxtCampoMese, because Array.IndexOf gives -1 for any
    ''' other control and the indexing below needs a real position. Ctrl+Z and Ctrl+C go to
    ''' CampoAnnullato and CampoCopiato and end there; every other key, including a pasted value, is
    ''' dispatched through lKeyCode.
    ''' </summary>
    Private Sub TextBoxMeseKeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs)

        ' lKeyCode starts as the real key, but the paste branch may overwrite it with a digit key.
        ' That is why the Select below tests lKeyCode, while the Ctrl+arrow tests still read
        ' e.KeyCode.
        Dim lKeyCode As Integer = e.KeyCode
        ' Set on every key, before any branch can exit.
        mbTastoPremuto = True

        Dim lTextBoxIndex As Integer = Array.IndexOf(moTxtCampoMese, sender)

        Dim lPos As Integer
        ' The text from before this key is kept so that the paste error path can put it back after
        ' the box has been changed.
        Dim lText As String = moTxtCampoMese(lTextBoxIndex).Text

        If e.Control = True And e.KeyCode = Keys.Z Then
            CampoAnnullato(moTxtCampoMese(lTextBoxIndex))
        ElseIf e.Control = True And e.KeyCode = Keys.C Then
            CampoCopiato(moTxtCampoMese(lTextBoxIndex))
        Else
            If e.Control = True And e.KeyCode = Keys.V Then
                ' When CampoIncollato returns False, the paste is dropped and nothing else runs.
                ' When it returns True, the clipboard text is read again, trimmed, and mapped to a
                ' month.
                If Not CampoIncollato(moTxtCampoMese(lTextBoxIndex), lTextBoxIndex) Then
                    e.SuppressKeyPress = True
                    Exit Sub
                Else
                    ' A single digit becomes the matching digit key and runs through the
                    ' typed-digit cases below: '7' gives Keys.D7, so the D7 case sets luglio with
                    ' Tag suffix '|7'. Those cases test the box's current text, so a pasted digit
                    ' combines with a '1' or '0' already in the box just as a typed one would.
                    Dim lText1 As String = Trim(Clipboard.GetText())
                    Dim lNumeroMese As String
                    If lText1 = "1" Then
                        lKeyCode = Keys.D1
                    ElseIf lText1 = "2" Then
                        lKeyCode = Keys.D2
                    ElseIf lText1 = "3" Then
                        lKeyCode = Keys.D3
                    ElseIf lText1 = "4" Then
                        lKeyCode = Keys.D4
                    ElseIf lText1 = "5" Then
                        lKeyCode = Keys.D5
                    ElseIf lText1 = "6" Then
                        lKeyCode = Keys.D6
                    ElseIf lText1 = "7" Then
                        lKeyCode = Keys.D7
                    ElseIf lText1 = "8" Then
                        lKeyCode = Keys.D8
                    ElseIf lText1 = "9" Then
                        lKeyCode = Keys.D9
                    ElseIf lText1 = "10" Then
                        ' Two-digit months are split. The box is set to '1' and the second digit
                        ' becomes the key, so '10' reaches the D0 case with text '1' and yields
                        ' ottobre, '11' gives novembre through D1, and '12' gives dicembre through
                        ' D2.
                        moTxtCampoMese(lTextBoxIndex).Text = "1"
                        lKeyCode = Keys.D0
                    ElseIf lText1 = "11" Then
                        moTxtCampoMese(lTextBoxIndex).Text = "1"
                        lKeyCode = Keys.D1
                    ElseIf lText1 = "12" Then
                        moTxtCampoMese(lTextBoxIndex).Text = "1"
                        lKeyCode = Keys.D2
                    ElseIf lText1 <> "" Then
                        Me.SOLVILIN.TGSintesiVocale.Leggi(TGStringhe.Traduzioni("meseerrato"), "", "", 0, 0, True)
                        ' Any other number is no month. The old text goes back and the paste is
                        ' suppressed, then the error is spoken and the previous month is announced again.
                        e.SuppressKeyPress = True
                        moTxtCampoMese(lTextBoxIndex).Text = lText
                        mbTextBoxGotFocus = True
                        ' Polls the speech engine with short waits until the error message has
                        ' ended, so the month announcement starts only after it.
                        Do While Not Me.SOLVILIN.TGSintesiVocale.WaitUntilDone(10)
                        Loop
                        ' The Tag holds 'description|number'. The token after the first '|' is the
                        ' last month chosen; a Tag without any '|' is read whole, trimmed, as the
                        ' number.
                        If InStr(moTxtCampoMese(lTextBoxIndex).Tag, "|") > 0 Then
                            Dim lTokenTag As String() = Split(moTxtCampoMese(lTextBoxIndex).Tag, "|")
                            lNumeroMese = lTokenTag(1)
                        Else
                            lNumeroMese = Trim(moTxtCampoMese(lTextBoxIndex).Tag)
                        End If
                        Dim lSelectedMese As String
                        ' Only the numbers 1 to 12 match. The matched month's Tag is rebuilt in
                        ' the same DettaglioMese-plus-'|number' form that the digit cases use.
                        Select Case lNumeroMese
                            Case "1"
                                lSelectedMese = "gennaio"
                                moTxtCampoMese(lTextBoxIndex).Tag = DettaglioMese(moTxtCampoMese(lTextBoxIndex).Tag) & "|1"
                            Case "2"
                                lSelectedMese = "febbraio"
                                moTxtCampoMese(lTextBoxIndex).Tag = DettaglioMese(moTxtCampoMese(lTextBoxIndex).Tag) & "|2"
                            Case "3"
                                lSelectedMese = "marzo"
                                moTxtCampoMese(lTextBoxIndex).Tag = DettaglioMese(moTxtCampoMese(lTextBoxIndex).Tag) & "|3"
                            Case "4"
                                lSelectedMese = "aprile"
                                moTxtCampoMese(lTextBoxIndex).Tag = DettaglioMese(moTxtCampoMese(lTextBoxIndex).Tag) & "|4"
                            Case "5"
                                lSelectedMese = "maggio"
                                moTxtCampoMese(lTextBoxIndex).Tag = DettaglioMese(moTxtCampoMese(lTextBoxIndex).Tag) & "|5"
                            Case "6"
                                lSelectedMese = "giugno"
                                moTxtCampoMese(lTextBoxIndex).Tag = DettaglioMese(moTxtCampoMese(lTextBoxIndex).Tag) & "|6"
                            Case "7"
                                lSelectedMese = "luglio"
                                moTxtCampoMese(lTextBoxIndex).Tag = DettaglioMese(moTxtCampoMese(lTextBoxIndex).Tag) & "|7"
                            Case "8"
                                lSelectedMese = "agosto"
                                moTxtCampoMese(lTextBoxIndex).Tag = DettaglioMese(moTxtCampoMese(lTextBoxIndex).Tag) & "|8"
                            Case "9"
                                lSelectedMese = "settembre"
                                moTxtCampoMese(lTextBoxIndex).Tag = DettaglioMese(moTxtCampoMese(lTextBoxIndex).Tag) & "|9"
                            Case "10"
                                lSelectedMese = "ottobre"
                                moTxtCampoMese(lTextBoxIndex).Tag = DettaglioMese(moTxtCampoMese(lTextBoxIndex).Tag) & "|10"
                            Case "11"
                                lSelectedMese = "novembre"
                                moTxtCampoMese(lTextBoxIndex).Tag = DettaglioMese(moTxtCampoMese(lTextBoxIndex).Tag) & "|11"
                            Case "12"
                                lSelectedMese = "dicembre"
                                moTxtCampoMese(lTextBoxIndex).Tag = DettaglioMese(moTxtCampoMese(lTextBoxIndex).Tag) & "|12"
                        End Select

                        ' An empty box had no month to announce again.
                        If lSelectedMese <> "" Then Me.SOLVILIN.TGSintesiVocale.Leggi(TGStringhe.Traduzioni(lSelectedMese), "", "", 0, 0, True)
                        ' Leaves at once, so the restored text stays and no digit case runs for
                        ' the rejected paste.
                        Exit Sub
                    End If
                End If
            End If

            ' Ctrl with an arrow goes to CtrlRight or CtrlLeft and never reaches the plain-arrow
            ' cases, which speak single characters.
            If e.Control = True And e.KeyCode = Keys.Right Then
                mbNoCursore = True
                e.SuppressKeyPress = True
                CtrlRight(moTxtCampoMese(lTextBoxIndex))


            ElseIf e.Control = True And e.KeyCode = Keys.Left Then
                mbNoCursore = True
                e.SuppressKeyPress = True
                CtrlLeft(moTxtCampoMese(lTextBoxIndex))

            Else
                Select Case lKeyCode
                    Case Keys.Home   '36
                        ' Clearing mbPrimoCarattere makes the next Right at position 0 speak the
                        ' first character again, rather than look one ahead.
                        mbPrimoCarattere = False
                        Me.SOLVILIN.TGSintesiVocale.Leggi(TGStringhe.Traduzioni("iniziocampo"), "", "", 0, 0, True)

                    Case Keys.End  '35
                        Me.SOLVILIN.TGSintesiVocale.Leggi(TGStringhe.Traduzioni("finecampo"), "", "", 0, 0, True)

                    Case Keys.Right  '39
                        ' e.KeyCode is always Right when this case runs, since the paste path only
                        ' sets digit keys.
                        If e.KeyCode = Keys.Right Then
                            mbNoCursore = True
                        End If
                        ' At position 0, Right is handled in two steps tracked by
                        ' mbPrimoCarattere. The first press is suppressed and speaks the first
                        ' character without moving the caret; the next press lets the caret move
                        ' and speaks the character it then sits before.
                        If moTxtCampoMese(lTextBoxIndex).SelectionStart = 0 Then
                            If Not mbPrimoCarattere Then
                                e.SuppressKeyPress = True
                                mbPrimoCarattere = True
                                ' Mid is 1-based, so SelectionStart + 1 is the character to the
                                ' right of the caret, and LeggiCarattere gets lPos - 1 as the
                                ' 0-based index. With the text 'marzo' this speaks 'm' at index 0.
                                lPos = moTxtCampoMese(lTextBoxIndex).SelectionStart + 1
                                Dim lCar As Char = CChar(Mid(moTxtCampoMese(lTextBoxIndex).Text, lPos, 1))
                                ' On an empty box Mid returns an empty string, and CChar turns
                                ' that into character code 0. An empty month box therefore sends
                                ' focus straight on to the year box of the row.
                                If Asc(lCar) = 0 Then
                                    moTxtCampoAnno(lTextBoxIndex).Focus()
                                Else
                                    Me.SOLVILIN.TGSintesiVocale.LeggiCarattere(lCar, moTxtCampoMese(lTextBoxIndex).Text, lPos - 1, 1, True)
                                End If
                            Else
                                e.SuppressKeyPress = False
                                ' Plus 2 reads one ahead: in 'marzo' the caret goes from 0 to 1,
                                ' and 'a' at index 1 is spoken.
                                lPos = moTxtCampoMese(lTextBoxIndex).SelectionStart + 2
                                Dim lCar As Char = CChar(Mid(moTxtCampoMese(lTextBoxIndex).Text, lPos, 1))
                                If Asc(lCar) = 0 Then
                                    moTxtCampoAnno(lTextBoxIndex).Focus()
                                Else
                                    Me.SOLVILIN.TGSintesiVocale.LeggiCarattere(lCar, moTxtCampoMese(lTextBoxIndex).Text, lPos - 1, 1, True)
                                End If
                            End If
                        Else
                            ' A caret before the last character or at the end means Right would
                            ' leave the text, so focus passes to the year box instead. With
                            ' 'marzo' (length 5) this happens at SelectionStart 4 or 5.
                            If Len(moTxtCampoMese(lTextBoxIndex).Text) = moTxtCampoMese(lTextBoxIndex).SelectionStart + 1 Or Len(moTxtCampoMese(lTextBoxIndex).Text) = moTxtCampoMese(lTextBoxIndex).SelectionStart Then
                                moTxtCampoAnno(lTextBoxIndex).Focus()
                            Else
                                ' Same look-ahead as above: with the caret at 2 in 'marzo', lPos
                                ' is 4 and 'z' at index 3 is spoken, the character to the right of
                                ' the caret once it has moved.
                                lPos = moTxtCampoMese(lTextBoxIndex).SelectionStart + 2
                                Dim lCar As Char = CChar(Mid(moTxtCampoMese(lTextBoxIndex).Text, lPos, 1))
                                Me.SOLVILIN.TGSintesiVocale.LeggiCarattere(lCar, moTxtCampoMese(lTextBoxIndex).Text, lPos - 1, 1, True)
                            End If
                        End If

                    Case Keys.Left '37
                        mbNoCursore = True
                        ' Left speaks the character the caret moves over: with the caret at 3 in
                        ' 'marzo', Mid at 3 reads 'r', spoken as index 2.
                        If moTxtCampoMese(lTextBoxIndex).SelectionStart > 0 Then
                            lPos = moTxtCampoMese(lTextBoxIndex).SelectionStart
                            Dim lCar As Char = CChar(Mid(moTxtCampoMese(lTextBoxIndex).Text, lPos, 1))
                            Me.SOLVILIN.TGSintesiVocale.LeggiCarattere(lCar, moTxtCampoMese(lTextBoxIndex).Text, lPos - 1, 1, True)
                        Else
                            ' At position 0, focus goes back to the day box of the same row.
                            moTxtCampoGiorno(lTextBoxIndex).Focus()
                        End If

                    Case Keys.Down '40
                        NextCampo(lTextBoxIndex)

                    Case Keys.Up '38
                        PrevCampo(lTextBoxIndex)

                    Case Keys.Cancel, Keys.Back, Keys.Delete
                        ' Only the text is cleared. The Tag keeps its last '|number', which the
                        ' paste error path still reads.
                        moTxtCampoMese(lTextBoxIndex).Text = ""
                        Me.SOLVILIN.TGSintesiVocale.Leggi(TGStringhe.Traduzioni("campocancellato"), "", "", 0, 0, True)

                    ' A '1' typed into a box holding anything other than '1' or '0' is not yet a
                    ' month. The box is emptied and the key press is let through, so the '1'
                    ' becomes the whole text and waits for a second digit. Typing '1' then '1'
                    ' gives novembre; '0' then '1' gives gennaio.
                    Case Keys.D1, Keys.NumPad1 '49,  97
                        Dim lSelectedMese As String
                        mbPrimoCarattere = False
                        If moTxtCampoMese(lTextBoxIndex).Text = "1" Then
                            e.SuppressKeyPress = True
                            lSelectedMese = "novembre"
                            moTxtCampoMese(lTextBoxIndex).Tag = DettaglioMese(moTxtCampoMese(lTextBoxIndex).Tag) & "|11"
                            ' Under Italian the displayed name has its accents removed by
                            ' EliminaAccenti, while the speech below always uses the translated
                            ' name as it is.
                            If Me.SOLVILIN.TGLingua = "IT" Then
                                moTxtCampoMese(lTextBoxIndex).Text = TGStringhe.EliminaAccenti(TGStringhe.Traduzioni(lSelectedMese))
                            Else
                                moTxtCampoMese(lTextBoxIndex).Text = TGStringhe.Traduzioni(lSelectedMese)
                            End If
                            Me.SOLVILIN.TGSintesiVocale.Leggi(TGStringhe.Traduzioni(lSelectedMese), "", "", 0, 0, True)
                        ElseIf moTxtCampoMese(lTextBoxIndex).Text = "0" Then
                            e.SuppressKeyPress = True
                            lSelectedMese = "gennaio"
                            moTxtCampoMese(lTextBoxIndex).Tag = DettaglioMese(moTxtCampoMese(lTextBoxIndex).Tag) & "|1"
                            If Me.SOLVILIN.TGLingua = "IT" Then
                                moTxtCampoMese(lTextBoxIndex).Text = TGStringhe.EliminaAccenti(TGStringhe.Traduzioni(lSelectedMese))
                            Else
                                moTxtCampoMese(lTextBoxIndex).Text = TGStringhe.Traduzioni(lSelectedMese)
                            End If
                            Me.SOLVILIN.TGSintesiVocale.Leggi(TGStringhe.Traduzioni(lSelectedMese), "", "", 0, 0, True)
                        Else
                            moTxtCampoMese(lTextBoxIndex).Text = ""
                        End If

                    ' A '2' after '1' completes dicembre; in any other case, including after a
                    ' leading '0', it gives febbraio at once.
                    Case Keys.D2, Keys.NumPad2 '50,  98
                        Dim lSelectedMese As String
                        mbPrimoCarattere = False
                        If moTxtCampoMese(lTextBoxIndex).Text = "1" Then
                            e.SuppressKeyPress = True
                            lSelectedMese = "dicembre"
                            moTxtCampoMese(lTextBoxIndex).Tag = DettaglioMese(moTxtCampoMese(lTextBoxIndex).Tag) & "|12"
                            If Me.SOLVILIN.TGLingua = "IT" Then
                                moTxtCampoMese(lTextBoxIndex).Text = TGStringhe.EliminaAccenti(TGStringhe.Traduzioni(lSelectedMese))
                            Else
                                moTxtCampoMese(lTextBoxIndex).Text = TGStringhe.Traduzioni(lSelectedMese)
                            End If
                            Me.SOLVILIN.TGSintesiVocale.Leggi(TGStringhe.Traduzioni(lSelectedMese), "", "", 0, 0, True)
                        Else
                            e.SuppressKeyPress = True
                            lSelectedMese = "febbraio"
                            moTxtCampoMese(lTextBoxIndex).Tag = DettaglioMese(moTxtCampoMese(lTextBoxIndex).Tag) & "|2"
                            If Me.SOLVILIN.TGLingua = "IT" Then
                                moTxtCampoMese(lTextBoxIndex).Text = TGStringhe.EliminaAccenti(TGStringhe.Traduzioni(lSelectedMese))
                            Else
                                moTxtCampoMese(lTextBoxIndex).Text = TGStringhe.Traduzioni(lSelectedMese)
                            End If
                            Me.SOLVILIN.TGSintesiVocale.Leggi(TGStringhe.Traduzioni(lSelectedMese), "", "", 0, 0, True)
                        End If

                    ' Digits 3 to 9 can only be single-digit months. Each one sets its month at
                    ' once, whatever the box held, suppresses the key and speaks the name.
                    Case Keys.D3, Keys.NumPad3 '51,  99
                        Dim lSelectedMese As String = "marzo"
                        mbPrimoCarattere = False
                        e.SuppressKeyPress = True
                        ' The Tag is rebuilt as DettaglioMese of the old Tag, then '|', then the
                        ' month number. F1 reads the part before the '|', and the paste error path
                        ' reads the part after it.
                        moTxtCampoMese(lTextBoxIndex).Tag = DettaglioMese(moTxtCampoMese(lTextBoxIndex).Tag) & "|3"
                        If Me.SOLVILIN.TGLingua = "IT" Then
                            moTxtCampoMese(lTextBoxIndex).Text = TGStringhe.EliminaAccenti(TGStringhe.Traduzioni(lSelectedMese))
                        Else
                            moTxtCampoMese(lTextBoxIndex).Text = TGStringhe.Traduzioni(lSelectedMese)
                        End If
                        Me.SOLVILIN.TGSintesiVocale.Leggi(TGStringhe.Traduzioni(lSelectedMese), "", "", 0, 0, True)

                    Case Keys.D4, Keys.NumPad4 '52,  100
                        Dim lSelectedMese As String = "aprile"
                        mbPrimoCarattere = False
                        e.SuppressKeyPress = True
                        moTxtCampoMese(lTextBoxIndex).Tag = DettaglioMese(moTxtCampoMese(lTextBoxIndex).Tag) & "|4"
                        If Me.SOLVILIN.TGLingua = "IT" Then
                            moTxtCampoMese(lTextBoxIndex).Text = TGStringhe.EliminaAccenti(TGStringhe.Traduzioni(lSelectedMese))
                        Else
                            moTxtCampoMese(lTextBoxIndex).Text = TGStringhe.Traduzioni(lSelectedMese)
                        End If
                        Me.SOLVILIN.TGSintesiVocale.Leggi(TGStringhe.Traduzioni(lSelectedMese), "", "", 0, 0, True)

                    Case Keys.D5, Keys.NumPad5 '53,  101
                        Dim lSelectedMese As String = "maggio"
                        mbPrimoCarattere = False
                        e.SuppressKeyPress = True
                        moTxtCampoMese(lTextBoxIndex).Tag = DettaglioMese(moTxtCampoMese(lTextBoxIndex).Tag) & "|5"
                        If Me.SOLVILIN.TGLingua = "IT" Then
                            moTxtCampoMese(lTextBoxIndex).Text = TGStringhe.EliminaAccenti(TGStringhe.Traduzioni(lSelectedMese))
                        Else
                            moTxtCampoMese(lTextBoxIndex).Text = TGStringhe.Traduzioni(lSelectedMese)
                        End If
                        Me.SOLVILIN.TGSintesiVocale.Leggi(TGStringhe.Traduzioni(lSelectedMese), "", "", 0, 0, True)

                    Case Keys.D6, Keys.NumPad6 '54,  102
                        Dim lSelectedMese As String = "giugno"
                        mbPrimoCarattere = False
                        e.SuppressKeyPress = True
                        moTxtCampoMese(lTextBoxIndex).Tag = DettaglioMese(moTxtCampoMese(lTextBoxIndex).Tag) & "|6"
                        If Me.SOLVILIN.TGLingua = "IT" Then
                            moTxtCampoMese(lTextBoxIndex).Text = TGStringhe.EliminaAccenti(TGStringhe.Traduzioni(lSelectedMese))
                        Else
                            moTxtCampoMese(lTextBoxIndex).Text = TGStringhe.Traduzioni(lSelectedMese)
                        End If
                        Me.SOLVILIN.TGSintesiVocale.Leggi(TGStringhe.Traduzioni(lSelectedMese), "", "", 0, 0, True)

                    Case Keys.D7, Keys.NumPad7 '55,  103
                        Dim lSelectedMese As String = "luglio"
                        mbPrimoCarattere = False
                        e.SuppressKeyPress = True
                        moTxtCampoMese(lTextBoxIndex).Tag = DettaglioMese(moTxtCampoMese(lTextBoxIndex).Tag) & "|7"
                        If Me.SOLVILIN.TGLingua = "IT" Then
                            moTxtCampoMese(lTextBoxIndex).Text = TGStringhe.EliminaAccenti(TGStringhe.Traduzioni(lSelectedMese))
                        Else
                            moTxtCampoMese(lTextBoxIndex).Text = TGStringhe.Traduzioni(lSelectedMese)
                        End If
                        Me.SOLVILIN.TGSintesiVocale.Leggi(TGStringhe.Traduzioni(lSelectedMese), "", "", 0, 0, True)

                    Case Keys.D8, Keys.NumPad8 '56,  104
                        Dim lSelectedMese As String = "agosto"
                        mbPrimoCarattere = False
                        e.SuppressKeyPress = True
                        moTxtCampoMese(lTextBoxIndex).Tag = DettaglioMese(moTxtCampoMese(lTextBoxIndex).Tag) & "|8"
                        If Me.SOLVILIN.TGLingua = "IT" Then
                            moTxtCampoMese(lTextBoxIndex).Text = TGStringhe.EliminaAccenti(TGStringhe.Traduzioni(lSelectedMese))
                        Else
                            moTxtCampoMese(lTextBoxIndex).Text = TGStringhe.Traduzioni(lSelectedMese)
                        End If
                        Me.SOLVILIN.TGSintesiVocale.Leggi(TGStringhe.Traduzioni(lSelectedMese), "", "", 0, 0, True)

                    Case Keys.D9, Keys.NumPad9 '57,  105
                        Dim lSelectedMese As String = "settembre"
                        mbPrimoCarattere = False
                        e.SuppressKeyPress = True
                        moTxtCampoMese(lTextBoxIndex).Tag = DettaglioMese(moTxtCampoMese(lTextBoxIndex).Tag) & "|9"
                        If Me.SOLVILIN.TGLingua = "IT" Then
                            moTxtCampoMese(lTextBoxIndex).Text = TGStringhe.EliminaAccenti(TGStringhe.Traduzioni(lSelectedMese))
                        Else
                            moTxtCampoMese(lTextBoxIndex).Text = TGStringhe.Traduzioni(lSelectedMese)
                        End If
                        Me.SOLVILIN.TGSintesiVocale.Leggi(TGStringhe.Traduzioni(lSelectedMese), "", "", 0, 0, True)

                    ' A '0' completes ottobre only after a '1'. Otherwise the box is emptied and
                    ' the unsuppressed '0' stays as its text, so a following '1' or '2' gives
                    ' gennaio or febbraio.
                    Case Keys.D0, Keys.NumPad0 '48,  96
                        Dim lSelectedMese As String
                        mbPrimoCarattere = False
                        If moTxtCampoMese(lTextBoxIndex).Text = "1" Then
                            e.SuppressKeyPress = True
                            lSelectedMese = "ottobre"
                            moTxtCampoMese(lTextBoxIndex).Tag = DettaglioMese(moTxtCampoMese(lTextBoxIndex).Tag) & "|10"
                            If Me.SOLVILIN.TGLingua = "IT" Then
                                moTxtCampoMese(lTextBoxIndex).Text = TGStringhe.EliminaAccenti(TGStringhe.Traduzioni(lSelectedMese))
                            Else
                                moTxtCampoMese(lTextBoxIndex).Text = TGStringhe.Traduzioni(lSelectedMese)
                            End If
                            Me.SOLVILIN.TGSintesiVocale.Leggi(TGStringhe.Traduzioni(lSelectedMese), "", "", 0, 0, True)
                        Else : moTxtCampoMese(lTextBoxIndex).Text = ""
                        End If

                    Case Keys.ShiftKey
                        ' Only records Shift in the shared flag; nothing else happens for this
                        ' key.
                        mbShiftPremuto = True

                    Case Keys.Enter
                        e.SuppressKeyPress = True
                        ' Enter is swallowed and replaced by a Tab, so focus follows the form's
                        ' tab order.
                        SendKeys.Send("{TAB}")

                    Case Keys.Escape
                        e.SuppressKeyPress = True
                        ' The flag is set first, so it is already True by the time Close runs.
                        mbEsc = True
                        Me.Close()

                    Case Keys.F1 '112
                        Dim lDescrizione As String
                        ' F1 speaks the description: the part of the Tag before the first '|', or
                        ' the whole trimmed Tag when there is no '|'. An empty description makes
                        ' it speak 'nessundettaglio' instead.
                        If InStr(moTxtCampoMese(lTextBoxIndex).Tag, "|") > 0 Then
                            Dim lTokenTag As String() = Split(moTxtCampoMese(lTextBoxIndex).Tag, "|")
                            lDescrizione = lTokenTag(0)
                        Else
                            lDescrizione = Trim(moTxtCampoMese(lTextBoxIndex).Tag)
                        End If
                        If lDescrizione <> "" Then
                            Me.SOLVILIN.TGSintesiVocale.Leggi(lDescrizione, "", "", 0, 0, True)
                        Else
                            Me.SOLVILIN.TGSintesiVocale.Leggi(TGStringhe.Traduzioni("nessundettaglio"), "", "", 0, 0, True)
                        End If
                End Select
            End If
        End If
    End Sub

End Class
