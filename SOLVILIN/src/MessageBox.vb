' Shows a modal, spoken message box and returns the user's choice. Chiama fills the text and
' builds either a single Ok button or a list box of choices. The labels come from the VOCI table
' in Traduzioni.mdb. Chiama then sizes the form and blocks in ShowDialog, and the Shown handler
' plays a sound and reads the title and text aloud through SOLVILIN.TGSintesiVocale. Key handlers
' on the list move, wrap and pick the selection, store the result in miValore and close the form.
' Shared flags pass intent from KeyDown to SelectedIndexChanged and KeyUp, and mbLetto holds back
' the button's reading until Shown has read the message.
Imports System.Runtime.InteropServices

Public Class MessageBox

    ''' <summary>
    ''' Win32 message that makes a multiline edit control return its number of lines; Chiama uses it
    ''' to grow txtDescrizione to fit the wrapped text.
    ''' </summary>
    Private Const EM_GETLINECOUNT As Integer = &HBA

    Public SOLVILIN As New SOLVILIN
    Dim TGStringhe As New Stringhe

    Private mbChiudiForm As Boolean
    Private msDescrizione As String
    Private msTitolo As String
    Private moBtnOk As Button
    Private moLstButton As ListBox
    ''' <summary>
    ''' Holds the Bottoni layout passed to Chiama until a choice is made, then the Valori result.
    ''' Both enums start at 0, so an Ok layout left unchanged already reads as Valori.Ok.
    ''' </summary>
    Private miValore As Integer
    ''' <summary>
    ''' Set by KeyDown for Enter/Right (back) and Escape/Left (forward) so that the next
    ''' SelectedIndexChanged moves the selection one place; cleared at the start of each KeyDown and
    ''' KeyUp.
    ''' </summary>
    Private mbMenuTornaIndietro As Boolean
    Private mbMenuVaiAvanti As Boolean
    ''' <summary>
    ''' Set on KeyDown for Up on the first item (mbSelezionaPrimoMenu: Down on the last); KeyUp then
    ''' wraps the selection to the other end and clears it.
    ''' </summary>
    Private mbSelezionaUltimoMenu As Boolean
    Private mbSelezionaPrimoMenu As Boolean
    ''' <summary>
    ''' While True, SelectedIndexChanged works out the label but does not speak it; set when a
    ''' choice is confirmed or cancelled, cleared on KeyUp of Right or Left.
    ''' </summary>
    Private mbNonLeggere As Boolean
    ''' <summary>
    ''' True only when a key handler set the result; Chiama reads it after ShowDialog to tell a real
    ''' choice from a plain close.
    ''' </summary>
    Private mbScelto As Boolean
    ''' <summary>
    ''' Set by Shown once the message has been read; until then ButtonGotFocus returns without
    ''' speaking.
    ''' </summary>
    Private mbLetto As Boolean

    Enum Bottoni
        Ok = 0
        OkCancel = 1
        YesNo = 2
        YesNoCancel = 3
    End Enum
    Enum Valori
        Ok = 0
        Cancel = 1
        Yes = 2
        No = 3
    End Enum

    ''' <summary>
    ''' Returns the user's choice as Valori. With language IT, the description and a non-blank title
    ''' have accents stripped; a blank title leaves the form's caption unchanged.
    ''' </summary>
    Function Chiama(ByVal psDescrizione As String, ByVal piBottoni As Bottoni, Optional ByVal pbChiudiForm As Boolean = False, Optional ByVal psTitolo As String = "") As Valori
        Dim dsTabella As New DataSet
        Dim sSql As String
        Dim DB As New DataBase

        msDescrizione = psDescrizione
        msTitolo = psTitolo

        If Trim(psTitolo) <> "" Then
            If SOLVILIN.TGLingua = "IT" Then
                Me.Text = TGStringhe.EliminaAccenti(psTitolo)
            Else
                Me.Text = psTitolo
            End If
        End If

        txtDescrizione.Font = New System.Drawing.Font("Microsoft Sans Serif", 15.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        If SOLVILIN.TGLingua = "IT" Then
            txtDescrizione.Text = TGStringhe.EliminaAccenti(psDescrizione)
        Else
            txtDescrizione.Text = psDescrizione
        End If
        SOLVILIN.HeightAutofitObject(txtDescrizione)
        ' Treats the autofit height as one line's height and multiplies it by the line count the
        ' edit control reports: a 25-pixel line wrapped over 3 lines gives 75.
        txtDescrizione.Height = SendMessage(txtDescrizione.Handle, EM_GETLINECOUNT, 0, 0) * txtDescrizione.Height

        miValore = piBottoni
        mbChiudiForm = pbChiudiForm

        ' The Ok layout gets a single button, and every other layout gets a list box. The list
        ' order (Ok, Annulla or Si, No, Annulla) is the order the key handlers map to results, so
        ' a label missing from VOCI shifts that mapping.
        Select Case piBottoni
            Case Bottoni.Ok
                moBtnOk = New Button
                Me.Controls.Add(moBtnOk)
                DB.ApriConnessione(SOLVILIN.PathPrincipale & "\DataBase\Traduzioni.mdb")
                ' The column name is built from the language code, so TGLingua "IT" selects
                ' DESCRIZIONEIT; a missing row leaves the button with its default text.
                sSql = "Select DESCRIZIONE" & SOLVILIN.TGLingua & " From VOCI Where ID='ok'"
                dsTabella = DB.Query(sSql, "Voci")
                If dsTabella.Tables("Voci").Rows.Count > 0 Then
                    moBtnOk.Text = TGStringhe.EliminaAccenti(dsTabella.Tables("Voci").Rows(0).Item(0).ToString)
                End If
                DB.ChiudiConnessione()
                moBtnOk.Top = 12 + txtDescrizione.Height + 12
                ' Centres the button: a 400-pixel form and a 75-pixel button give 200 - 37.5 =
                ' 162.5, which the Integer property rounds to 162.
                moBtnOk.Left = Me.Width / 2 - moBtnOk.Width / 2
                AddHandler moBtnOk.Click, AddressOf ButtonClick
                AddHandler moBtnOk.GotFocus, AddressOf ButtonGotFocus
            Case Bottoni.OkCancel
                moLstButton = New ListBox
                Me.Controls.Add(moLstButton)
                moLstButton.Font = New System.Drawing.Font("Microsoft Sans Serif", 15.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
                DB.ApriConnessione(SOLVILIN.PathPrincipale & "\DataBase\Traduzioni.mdb")
                sSql = "Select DESCRIZIONE" & SOLVILIN.TGLingua & " From VOCI Where ID='ok'"
                dsTabella = DB.Query(sSql, "Voci")
                If dsTabella.Tables("Voci").Rows.Count > 0 Then
                    moLstButton.Items.Add(TGStringhe.EliminaAccenti(TGStringhe.EliminaAccenti(dsTabella.Tables("Voci").Rows(0).Item(0).ToString)))
                End If
                sSql = "Select DESCRIZIONE" & SOLVILIN.TGLingua & " From VOCI Where ID='annulla'"
                dsTabella = DB.Query(sSql, "Voci")
                If dsTabella.Tables("Voci").Rows.Count > 0 Then
                    moLstButton.Items.Add(TGStringhe.EliminaAccenti(TGStringhe.EliminaAccenti(dsTabella.Tables("Voci").Rows(0).Item(0).ToString)))
                End If
                DB.ChiudiConnessione()
                ' Selecting the first item before the handlers are attached keeps this initial
                ' selection from being spoken.
                moLstButton.SelectedIndex = 0
                SOLVILIN.HeightAutofitListBox(moLstButton)
                moLstButton.Top = 12 + txtDescrizione.Height + 12
                moLstButton.Left = 12
                AddHandler moLstButton.SelectedIndexChanged, AddressOf LstButtonSelectedIndexChanged
                AddHandler moLstButton.GotFocus, AddressOf LstButtonGotFocus
                AddHandler moLstButton.KeyDown, AddressOf LstButtonKeyDown
                AddHandler moLstButton.KeyUp, AddressOf LstButtonKeyUp
            Case Bottoni.YesNo
                moLstButton = New ListBox
                Me.Controls.Add(moLstButton)
                moLstButton.Font = New System.Drawing.Font("Microsoft Sans Serif", 15.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
                DB.ApriConnessione(SOLVILIN.PathPrincipale & "\DataBase\Traduzioni.mdb")
                sSql = "Select DESCRIZIONE" & SOLVILIN.TGLingua & " From VOCI Where ID='si'"
                dsTabella = DB.Query(sSql, "Voci")
                If dsTabella.Tables("Voci").Rows.Count > 0 Then
                    moLstButton.Items.Add(TGStringhe.EliminaAccenti(TGStringhe.EliminaAccenti(dsTabella.Tables("Voci").Rows(0).Item(0).ToString)))
                End If
                sSql = "Select DESCRIZIONE" & SOLVILIN.TGLingua & " From VOCI Where ID='no'"
                dsTabella = DB.Query(sSql, "Voci")
                If dsTabella.Tables("Voci").Rows.Count > 0 Then
                    moLstButton.Items.Add(TGStringhe.EliminaAccenti(TGStringhe.EliminaAccenti(dsTabella.Tables("Voci").Rows(0).Item(0).ToString)))
                End If
                DB.ChiudiConnessione()
                moLstButton.SelectedIndex = 0
                SOLVILIN.HeightAutofitListBox(moLstButton)
                moLstButton.Top = 12 + txtDescrizione.Height + 12
                moLstButton.Left = 12
                AddHandler moLstButton.SelectedIndexChanged, AddressOf LstButtonSelectedIndexChanged
                AddHandler moLstButton.GotFocus, AddressOf LstButtonGotFocus
                AddHandler moLstButton.KeyDown, AddressOf LstButtonKeyDown
                AddHandler moLstButton.KeyUp, AddressOf LstButtonKeyUp
            Case Bottoni.YesNoCancel
                moLstButton = New ListBox
                Me.Controls.Add(moLstButton)
                moLstButton.Font = New System.Drawing.Font("Microsoft Sans Serif", 15.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
                DB.ApriConnessione(SOLVILIN.PathPrincipale & "\DataBase\Traduzioni.mdb")
                sSql = "Select DESCRIZIONE" & SOLVILIN.TGLingua & " From VOCI Where ID='si'"
                dsTabella = DB.Query(sSql, "Voci")
                If dsTabella.Tables("Voci").Rows.Count > 0 Then
                    moLstButton.Items.Add(TGStringhe.EliminaAccenti(TGStringhe.EliminaAccenti(dsTabella.Tables("Voci").Rows(0).Item(0).ToString)))
                End If
                sSql = "Select DESCRIZIONE" & SOLVILIN.TGLingua & " From VOCI Where ID='no'"
                dsTabella = DB.Query(sSql, "Voci")
                If dsTabella.Tables("Voci").Rows.Count > 0 Then
                    moLstButton.Items.Add(TGStringhe.EliminaAccenti(TGStringhe.EliminaAccenti(dsTabella.Tables("Voci").Rows(0).Item(0).ToString)))
                End If
                sSql = "Select DESCRIZIONE" & SOLVILIN.TGLingua & " From VOCI Where ID='annulla'"
                dsTabella = DB.Query(sSql, "Voci")
                If dsTabella.Tables("Voci").Rows.Count > 0 Then
                    moLstButton.Items.Add(TGStringhe.EliminaAccenti(TGStringhe.EliminaAccenti(dsTabella.Tables("Voci").Rows(0).Item(0).ToString)))
                End If
                DB.ChiudiConnessione()
                moLstButton.SelectedIndex = 0
                SOLVILIN.HeightAutofitListBox(moLstButton)
                moLstButton.Top = 12 + txtDescrizione.Height + 12
                moLstButton.Left = 12
                AddHandler moLstButton.SelectedIndexChanged, AddressOf LstButtonSelectedIndexChanged
                AddHandler moLstButton.GotFocus, AddressOf LstButtonGotFocus
                AddHandler moLstButton.KeyDown, AddressOf LstButtonKeyDown
                AddHandler moLstButton.KeyUp, AddressOf LstButtonKeyUp
        End Select

        ' Stacks 12-pixel margins around the text and the control, plus a fixed 38: a 75-pixel
        ' text and a 60-pixel list give 12+75+12+60+12+38 = 209.
        If piBottoni = Bottoni.Ok Then
            Me.Height = 12 + txtDescrizione.Height + 12 + moBtnOk.Height + 12 + 38
        Else
            Me.Height = 12 + txtDescrizione.Height + 12 + moLstButton.Height + 12 + 38
        End If

        ' Blocks until the form is closed, then returns the stored result. Closed with no choice, by
        ' the window's close command or once read with pbChiudiForm, a list box answers Cancel, as
        ' Escape does; an Ok box answers Ok.
        Me.ShowDialog()
        If Not mbScelto And piBottoni <> Bottoni.Ok Then miValore = Valori.Cancel
        Return miValore
    End Function

    ''' <summary>
    ''' Handles the Ok button's Click, so a click or Enter on the focused button ends here; the Ok
    ''' layout has no key handlers.
    ''' </summary>
    Sub ButtonClick(sender As Object, e As EventArgs)
        miValore = Valori.Ok
        Me.Close()
    End Sub

    ''' <summary>
    ''' Polls WaitUntilDone with DoEvents so the form keeps handling messages while earlier speech
    ''' ends. When Chiama was asked to close after reading, it then closes the form; otherwise it
    ''' speaks the translated "ok" label.
    ''' </summary>
    Sub ButtonGotFocus(sender As Object, e As EventArgs)
        Dim sParoleSpeciali As String
        Dim sTemp As String

        ' A button focused before Shown has started the reading waits for it: Shown calls this again.
        If Not mbLetto Then Exit Sub
        Do
            Application.DoEvents()
        Loop Until SOLVILIN.TGSintesiVocale.WaitUntilDone(10) = True

        If mbChiudiForm = True Then
            Me.Close()
        Else
            sTemp = TGStringhe.Traduzioni("ok")

            ' Special words are worked out only for IT; other languages pass Nothing to Leggi.
            If SOLVILIN.TGLingua = "IT" Then
                sParoleSpeciali = TGStringhe.ParoleSpeciali(sTemp)
            End If
            SOLVILIN.TGSintesiVocale.Leggi(sTemp, sParoleSpeciali)
        End If
    End Sub

    ''' <summary>
    ''' Any key first stops speech. Up on the first item or Down on the last only raises a flag
    ''' here; the wrap itself happens in KeyUp, after the list box has handled the key.
    ''' </summary>
    Private Sub LstButtonKeyDown(sender As Object, e As System.Windows.Forms.KeyEventArgs)
        SOLVILIN.TGSintesiVocale.Interrompi()
        mbMenuTornaIndietro = False
        mbMenuVaiAvanti = False
        Select Case e.KeyCode
            Case Keys.Up
                If moLstButton.SelectedIndex = 0 Then
                    mbSelezionaUltimoMenu = True
                End If
            Case Keys.Down
                If moLstButton.SelectedIndex = moLstButton.Items.Count - 1 Then
                    mbSelezionaPrimoMenu = True
                End If
            ' Enter or Right confirms the selected item and closes; mbNonLeggere keeps any
            ' selection change during closing silent.
            Case Keys.Enter, Keys.Right
                mbMenuTornaIndietro = True
                mbNonLeggere = True
                ' miValore still holds the layout here; the chosen item replaces it with the result.
                Select Case miValore
                    Case Bottoni.OkCancel
                        ' OkCancel maps index 0 to Ok and 1 to Cancel.
                        Select Case moLstButton.SelectedIndex
                            Case 0
                                miValore = Valori.Ok
                            Case 1
                                miValore = Valori.Cancel
                        End Select
                    Case Bottoni.YesNo, Bottoni.YesNoCancel
                        ' Yes/No layouts map 0 to Yes and 1 to No; index 2, present only with
                        ' YesNoCancel, maps to Cancel.
                        Select Case moLstButton.SelectedIndex
                            Case 0
                                miValore = Valori.Yes
                            Case 1
                                miValore = Valori.No
                            Case 2
                                miValore = Valori.Cancel
                        End Select
                End Select
                mbScelto = True
                Me.Close()
            ' Escape or Left cancels, whatever item is selected.
            Case Keys.Escape, Keys.Left
                mbMenuVaiAvanti = True
                mbNonLeggere = True
                miValore = Valori.Cancel
                mbScelto = True
                Me.Close()
        End Select
    End Sub

    ''' <summary>
    ''' Finishes what KeyDown started and re-enables speech after Right or Left. Releasing Shift
    ''' reads the description and Ctrl reads the title and description; both then read the current
    ''' item.
    ''' </summary>
    Private Sub LstButtonKeyUp(ByVal sender As System.Object, ByVal e As System.Windows.Forms.KeyEventArgs)
        mbMenuTornaIndietro = False
        mbMenuVaiAvanti = False
        Select Case e.KeyCode
            Case Keys.Up
                If mbSelezionaUltimoMenu = True Then
                    mbSelezionaUltimoMenu = False
                    moLstButton.SetSelected(moLstButton.Items.Count - 1, True)
                End If
            Case Keys.Down
                If mbSelezionaPrimoMenu = True Then
                    mbSelezionaPrimoMenu = False
                    moLstButton.SetSelected(0, True)
                End If
            Case Keys.Right
                mbNonLeggere = False
            Case Keys.Left
                mbNonLeggere = False
            Case Keys.ShiftKey
                SOLVILIN.TGSintesiVocale.Leggi(msDescrizione)
                LeggiVoceMenu()
            Case Keys.ControlKey
                LeggiMessageBox()
                LeggiVoceMenu()
        End Select
    End Sub

    ''' <summary>
    ''' Goes through LeggiVoceMenu, which waits for the message reading to end before speaking the
    ''' selected item or closing the form.
    ''' </summary>
    Private Sub LstButtonGotFocus(ByVal sender As System.Object, ByVal e As System.EventArgs)
        LeggiVoceMenu()
    End Sub

    ''' <summary>
    ''' Speaks the title, if any, waits until it is done, then speaks the description; both use the
    ''' text as passed to Chiama, not the accent-stripped copy on screen.
    ''' </summary>
    Private Sub LeggiMessageBox()
        Dim sParoleSpeciali As String

        If Trim(msTitolo) <> "" Then
            If SOLVILIN.TGLingua = "IT" Then
                sParoleSpeciali = TGStringhe.ParoleSpeciali(msTitolo)
            End If
            SOLVILIN.TGSintesiVocale.Leggi(msTitolo, sParoleSpeciali)
        End If

        Do
            Application.DoEvents()
        Loop Until SOLVILIN.TGSintesiVocale.WaitUntilDone(10) = True

        If SOLVILIN.TGLingua = "IT" Then
            sParoleSpeciali = TGStringhe.ParoleSpeciali(msDescrizione)
        End If
        SOLVILIN.TGSintesiVocale.Leggi(msDescrizione, sParoleSpeciali)
    End Sub

    ''' <summary>
    ''' Same wait-then-read pattern as ButtonGotFocus, for the selected list item. SelectedItem is
    ''' the displayed, accent-stripped label and is passed to Traduzioni as such. With mbChiudiForm
    ''' set, the form closes as soon as the reading ends instead.
    ''' </summary>
    Private Sub LeggiVoceMenu()
        Dim sParoleSpeciali As String
        Dim sTemp As String

        Do
            Application.DoEvents()
        Loop Until SOLVILIN.TGSintesiVocale.WaitUntilDone(10) = True

        If mbChiudiForm = True Then
            Me.Close()
        Else
            sTemp = TGStringhe.Traduzioni(moLstButton.SelectedItem)

            If SOLVILIN.TGLingua = "IT" Then
                sParoleSpeciali = TGStringhe.ParoleSpeciali(sTemp)
            End If
            SOLVILIN.TGSintesiVocale.Leggi(sTemp, sParoleSpeciali)
        End If
    End Sub

    Private Sub LstButtonSelectedIndexChanged(sender As Object, e As EventArgs)
        Dim sTemp As String
        Dim sParoleSpeciali As String

        'Se stavo andando indietro
        If mbMenuTornaIndietro = True Then
            ' The flag is cleared before SetSelected because that call raises this event again,
            ' and the nested call must not step a second time.
            mbMenuTornaIndietro = False
            ' Index 0 has nothing before it, so stepping back reselects 0.
            If moLstButton.SelectedIndex = 0 Then
                moLstButton.SetSelected(0, True)
            Else
                moLstButton.SetSelected(moLstButton.SelectedIndex - 1, True)
            End If
        End If

        'Se stavo andando avanti
        If mbMenuVaiAvanti = True Then
            mbMenuVaiAvanti = False
            moLstButton.SetSelected(moLstButton.SelectedIndex + 1, True)
        End If

        ' Picks the label from the index by the same layout mapping as KeyDown; sTemp stays
        ' Nothing for an index outside it.
        Select Case miValore
            Case Bottoni.OkCancel
                Select Case moLstButton.SelectedIndex
                    Case 0
                        sTemp = TGStringhe.Traduzioni("ok")
                    Case 1
                        sTemp = TGStringhe.Traduzioni("annulla")
                End Select
            Case Bottoni.YesNo, Bottoni.YesNoCancel
                Select Case moLstButton.SelectedIndex
                    Case 0
                        sTemp = TGStringhe.Traduzioni("si")
                    Case 1
                        sTemp = TGStringhe.Traduzioni("no")
                    Case 2
                        sTemp = TGStringhe.Traduzioni("annulla")
                End Select
        End Select
        If SOLVILIN.TGLingua = "IT" Then
            sParoleSpeciali = TGStringhe.ParoleSpeciali(sTemp)
        End If

        ' Speech is skipped while a choice is being confirmed or cancelled.
        If mbNonLeggere = False Then
            SOLVILIN.TGSintesiVocale.Leggi(sTemp, sParoleSpeciali)
        End If
    End Sub

    ''' <summary>
    ''' BloccaPuntatore here and SbloccaPuntatore in HandleDestroyed are paired on the window
    ''' handle's lifetime.
    ''' </summary>
    Private Sub MessageBox_HandleCreated(sender As Object, e As EventArgs) Handles Me.HandleCreated
        BloccaPuntatore(Me)
    End Sub

    ''' <summary>
    ''' The text box never keeps focus: it passes focus straight to the button or list, which starts
    ''' that control's reading.
    ''' </summary>
    Private Sub txtDescrizione_GotFocus(ByVal sender As Object, e As EventArgs) Handles txtDescrizione.GotFocus
        Select Case miValore
            Case Bottoni.Ok
                moBtnOk.Focus()
            Case Bottoni.OkCancel, Bottoni.YesNo, Bottoni.YesNoCancel
                moLstButton.Focus()
        End Select
    End Sub

    Private Sub MessageBox_HandleDestroyed(sender As Object, e As EventArgs) Handles Me.HandleDestroyed
        SbloccaPuntatore(Me)
    End Sub

    Private Sub MessageBox_Shown(sender As Object, e As EventArgs) Handles Me.Shown
        ' Repaints first because the sound below plays synchronously and blocks the UI thread
        ' until it ends.
        Me.Refresh()
        My.Computer.Audio.Play(SOLVILIN.PathPrincipale & "\Suoni\MessageBox.wav", Microsoft.VisualBasic.AudioPlayMode.WaitToComplete)
        LeggiMessageBox()
        ' The button may have got the focus already, while the title was read (or, as Windows
        ' gives it, before Shown): it waits for the text now.
        mbLetto = True
        If moBtnOk IsNot Nothing AndAlso moBtnOk.Focused Then ButtonGotFocus(moBtnOk, e)
        ' Mono raises Shown and focuses the button before it activates the form. Active, the form can
        ' close itself, and its owner gets the keyboard back.
        Me.Activate()
    End Sub
End Class
