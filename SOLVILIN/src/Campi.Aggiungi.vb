' Adds one labelled input row to the form each time it is called, building on rows added before. A
' text, password or number field gets one TextBox; a date field gets day, month and year boxes; a
' menu field gets a small grey box, a hidden ListBox of choices and a TextBox showing the chosen
' item. Rows are kept in parallel arrays indexed by field number, and all of them live in one
' auto-scrolling panel created on the first call. After each addition, rows are stacked vertically
' and their inputs aligned to a shared left column. The form then grows to fit, up to a maximum
' height.
Partial Public Class Campi
    Inherits System.Windows.Forms.Form

    Public Sub Aggiungi(ByVal psTitolo As String _
                        , Optional ByVal piTipo As Tipo = Tipo.Testo _
                        , Optional ByVal piDimensione As Integer = 0 _
                        , Optional ByVal psId As String = "" _
                        , Optional ByVal psDettaglio As String = "" _
                        , Optional ByVal psValore As String = "" _
                        , Optional ByVal pbObbligatorio As Boolean = False _
                        , Optional ByVal poMenu As ListBox = Nothing) ' menù posso passare anche le risposte ammissibili. Se glie le passo è tipo figl

        ' psDettaglio: valore che verraà ritornata nella funzione RispostaCampo() e RispostaCampi() anzichè il valore di ritorno psRisposta.
        ' Simile a psId, ma è il campo contenuto che verrà ritornato per la risposta dell'utente.
        ' Nel caso di campo data il valore di ritorno sarà anno|mese|giorno
        Dim ldData As Date
        ' i walks the menu items and j walks every row added so far in the three layout passes
        ' below.
        Dim i, j As Integer
        ' A Graphics is created from each date row's day box to measure sample strings, and it is
        ' disposed once that row is laid out.
        Dim lgGraphics As Drawing.Graphics
        Dim lsMenu() As String
        Dim liTopPosizionamento As Integer
        ' On the first call the index is set to -1, so the increment below makes the first field
        ' index 0.
        If Not mbPrimoCampoAggiunto Then
            mbPrimoCampoAggiunto = True
            miIndiceCampo = -1
        End If

        miIndiceCampo = miIndiceCampo + 1
        ' The panel is created only for field 0, and every later control is added to it.
        ' AutoScroll lets rows beyond the capped form height be reached by scrolling.
        If miIndiceCampo = 0 Then
            moPannello = New Panel
            Me.Controls.Add(moPannello)
            moPannello.BackColor = Me.BackColor
            moPannello.AutoScroll = True
            moPannello.Top = 0
            moPannello.Left = 0
        End If


        ' Each parallel array grows by one slot while keeping earlier rows. Arrays for one input
        ' type, such as moTxtCampo or moTxtCampoGiorno, are grown only when that type is added.
        ' Slots for rows of other types therefore stay Nothing, and such an array may be shorter
        ' than the field count.
        ReDim Preserve moLblTitolo(miIndiceCampo)
        ReDim Preserve msVoceCampo(miIndiceCampo)
        ReDim Preserve msTipoValoriDiRitorno(miIndiceCampo)
        ReDim Preserve msValoriDiRitorno(miIndiceCampo)
        ReDim Preserve mbObbligatorio(miIndiceCampo)
        ReDim Preserve moLstMenu(miIndiceCampo)

        moLblTitolo(miIndiceCampo) = New Label
        moPannello.Controls.Add(moLblTitolo(miIndiceCampo))
        moLblTitolo(miIndiceCampo).AutoSize = True
        moLblTitolo(miIndiceCampo).Font = New Drawing.Font("Microsoft Sans Serif", SOLVILIN.TGDimensioneCaratteriOrdinari, FontStyle.Regular, GraphicsUnit.Point, CType(0, Byte))
        ' The label shows the title after EliminaAccenti, while msVoceCampo keeps the title
        ' exactly as passed.
        moLblTitolo(miIndiceCampo).Text = TGStringhe.EliminaAccenti(psTitolo)
        msVoceCampo(miIndiceCampo) = psTitolo
        ' The label Tag carries psId, so each row's id travels with its label.
        moLblTitolo(miIndiceCampo).Tag = psId
        moLblTitolo(miIndiceCampo).ForeColor = Color.Black
        mbObbligatorio(miIndiceCampo) = pbObbligatorio
        moLstMenu(miIndiceCampo) = poMenu
        ' The type stored per row is what the alignment pass further down uses to pick which
        ' controls of row j to move.
        msTipoValoriDiRitorno(miIndiceCampo) = piTipo ' Necessario generico per index

        Select Case piTipo
            Case Campi.Tipo.Testo, Campi.Tipo.Password, Campi.Tipo.Numero, Campi.Tipo.NumeroIntero
                ReDim Preserve moTxtCampo(miIndiceCampo)
                moTxtCampo(miIndiceCampo) = New TextBox
                moPannello.Controls.Add(moTxtCampo(miIndiceCampo))
                ' Password fields differ from plain text only by the PasswordChar set here. Number
                ' types get the same controls and differ only in the handlers.
                If piTipo = Campi.Tipo.Password Then
                    moTxtCampo(miIndiceCampo).PasswordChar = " "c
                End If
                ' Handlers are attached before Text is set, so the assignment below already raises
                ' TextChanged into TextBoxChanged.
                AddHandler moTxtCampo(miIndiceCampo).GotFocus, AddressOf TextBoxGotFocus
                AddHandler moTxtCampo(miIndiceCampo).LostFocus, AddressOf TextBoxLostFocus
                AddHandler moTxtCampo(miIndiceCampo).KeyDown, AddressOf TextBoxKeyDown
                AddHandler moTxtCampo(miIndiceCampo).KeyUp, AddressOf TextBoxKeyUp
                AddHandler moTxtCampo(miIndiceCampo).KeyPress, AddressOf TextBoxKeyPress
                AddHandler moTxtCampo(miIndiceCampo).Validating, AddressOf TextBoxValidating
                AddHandler moTxtCampo(miIndiceCampo).TextChanged, AddressOf TextBoxChanged
                moTxtCampo(miIndiceCampo).Text = psValore
                ' Clearing the flag after the programmatic assignment leaves the new field in the
                ' not-changed state despite the TextChanged just raised.
                mbTextBoxChanged = False
                ' The Tag holds psDettaglio, the value meant to be returned for this field in
                ' place of the typed text.
                moTxtCampo(miIndiceCampo).Tag = psDettaglio
                moTxtCampo(miIndiceCampo).Font = New Drawing.Font("Microsoft Sans Serif", SOLVILIN.TGDimensioneCaratteriOrdinari, FontStyle.Regular, GraphicsUnit.Point, CType(0, Byte))
                ' A dimension of 0 leaves the TextBox default length limit in place.
                If piDimensione <> 0 Then
                    moTxtCampo(miIndiceCampo).MaxLength = piDimensione
                End If
            Case Campi.Tipo.Data
                ReDim Preserve moTxtCampoGiorno(miIndiceCampo)
                ReDim Preserve moTxtCampoMese(miIndiceCampo)
                ReDim Preserve moTxtCampoAnno(miIndiceCampo)
                moTxtCampoGiorno(miIndiceCampo) = New TextBox
                moTxtCampoMese(miIndiceCampo) = New TextBox
                moTxtCampoAnno(miIndiceCampo) = New TextBox
                ' The day box is capped at 2 characters and the year at 4. The month box has no
                ' cap because it holds a month name, not a number.
                moTxtCampoGiorno(miIndiceCampo).MaxLength = 2
                moTxtCampoAnno(miIndiceCampo).MaxLength = 4
                moPannello.Controls.Add(moTxtCampoGiorno(miIndiceCampo))
                moPannello.Controls.Add(moTxtCampoMese(miIndiceCampo))
                moPannello.Controls.Add(moTxtCampoAnno(miIndiceCampo))
                AddHandler moTxtCampoGiorno(miIndiceCampo).GotFocus, AddressOf TextBoxGiornoGotFocus
                AddHandler moTxtCampoGiorno(miIndiceCampo).LostFocus, AddressOf TextBoxGiornoLostFocus
                AddHandler moTxtCampoGiorno(miIndiceCampo).KeyDown, AddressOf TextBoxGiornoKeyDown
                AddHandler moTxtCampoGiorno(miIndiceCampo).KeyUp, AddressOf TextBoxGiornoKeyUp
                AddHandler moTxtCampoGiorno(miIndiceCampo).KeyPress, AddressOf TextBoxGiornoKeyPress
                AddHandler moTxtCampoGiorno(miIndiceCampo).TextChanged, AddressOf TextBoxChanged
                AddHandler moTxtCampoGiorno(miIndiceCampo).Validating, AddressOf TextBoxGiornoValidating
                AddHandler moTxtCampoMese(miIndiceCampo).GotFocus, AddressOf TextBoxMeseGotFocus
                AddHandler moTxtCampoMese(miIndiceCampo).LostFocus, AddressOf TextBoxMeseLostFocus
                AddHandler moTxtCampoMese(miIndiceCampo).KeyDown, AddressOf TextBoxMeseKeyDown
                AddHandler moTxtCampoMese(miIndiceCampo).KeyUp, AddressOf TextBoxMeseKeyUp
                AddHandler moTxtCampoMese(miIndiceCampo).KeyPress, AddressOf TextBoxMeseKeyPress
                AddHandler moTxtCampoMese(miIndiceCampo).TextChanged, AddressOf TextBoxChanged
                AddHandler moTxtCampoMese(miIndiceCampo).Validating, AddressOf TextBoxMeseValidating
                AddHandler moTxtCampoAnno(miIndiceCampo).GotFocus, AddressOf TextBoxAnnoGotFocus
                AddHandler moTxtCampoAnno(miIndiceCampo).LostFocus, AddressOf TextBoxAnnoLostFocus
                AddHandler moTxtCampoAnno(miIndiceCampo).KeyDown, AddressOf TextBoxAnnoKeyDown
                AddHandler moTxtCampoAnno(miIndiceCampo).KeyUp, AddressOf TextBoxAnnoKeyUp
                AddHandler moTxtCampoAnno(miIndiceCampo).KeyPress, AddressOf TextBoxAnnoKeyPress
                AddHandler moTxtCampoAnno(miIndiceCampo).TextChanged, AddressOf TextBoxChanged
                AddHandler moTxtCampoAnno(miIndiceCampo).Validating, AddressOf TextBoxAnnoValidating
                ' A blank or all-space psValore leaves all three boxes empty. Any other value must
                ' be parseable by CDate, which uses the current culture.
                If Not Trim(psValore) = "" Then
                    ldData = CDate(psValore)
                    ' Each assignment raises TextChanged, so mbTextBoxChanged is cleared after
                    ' each of the three boxes is filled.
                    moTxtCampoGiorno(miIndiceCampo).Text = DateAndTime.Day(ldData)
                    mbTextBoxChanged = False
                    ' The month number picks a translation key. When TGLingua is "IT" the
                    ' translated name is also passed through EliminaAccenti, the same rule used
                    ' for labels and menu items.
                    Select Case DateAndTime.Month(ldData)
                        Case 1 ' gennaio
                            If SOLVILIN.TGLingua = "IT" Then
                                moTxtCampoMese(miIndiceCampo).Text = TGStringhe.EliminaAccenti(TGStringhe.Traduzioni("gennaio"))
                            Else
                                moTxtCampoMese(miIndiceCampo).Text = TGStringhe.Traduzioni("gennaio")
                            End If
                            mbTextBoxChanged = False
                        Case 2 ' febbraio
                            If SOLVILIN.TGLingua = "IT" Then
                                moTxtCampoMese(miIndiceCampo).Text = TGStringhe.EliminaAccenti(TGStringhe.Traduzioni("febbraio"))
                            Else
                                moTxtCampoMese(miIndiceCampo).Text = TGStringhe.Traduzioni("febbraio")
                            End If
                            mbTextBoxChanged = False
                        Case 3 ' marzo
                            If SOLVILIN.TGLingua = "IT" Then
                                moTxtCampoMese(miIndiceCampo).Text = TGStringhe.EliminaAccenti(TGStringhe.Traduzioni("marzo"))
                            Else
                                moTxtCampoMese(miIndiceCampo).Text = TGStringhe.Traduzioni("marzo")
                            End If
                            mbTextBoxChanged = False
                        Case 4 ' aprile
                            If SOLVILIN.TGLingua = "IT" Then
                                moTxtCampoMese(miIndiceCampo).Text = TGStringhe.EliminaAccenti(TGStringhe.Traduzioni("aprile"))
                            Else
                                moTxtCampoMese(miIndiceCampo).Text = TGStringhe.Traduzioni("aprile")
                            End If
                            mbTextBoxChanged = False
                        Case 5  'maggio
                            If SOLVILIN.TGLingua = "IT" Then
                                moTxtCampoMese(miIndiceCampo).Text = TGStringhe.EliminaAccenti(TGStringhe.Traduzioni("maggio"))
                            Else
                                moTxtCampoMese(miIndiceCampo).Text = TGStringhe.Traduzioni("maggio")
                            End If
                            mbTextBoxChanged = False
                        Case 6  'giugno
                            If SOLVILIN.TGLingua = "IT" Then
                                moTxtCampoMese(miIndiceCampo).Text = TGStringhe.EliminaAccenti(TGStringhe.Traduzioni("giugno"))
                            Else
                                moTxtCampoMese(miIndiceCampo).Text = TGStringhe.Traduzioni("giugno")
                            End If
                            mbTextBoxChanged = False
                        Case 7  'luglio
                            If SOLVILIN.TGLingua = "IT" Then
                                moTxtCampoMese(miIndiceCampo).Text = TGStringhe.EliminaAccenti(TGStringhe.Traduzioni("luglio"))
                            Else
                                moTxtCampoMese(miIndiceCampo).Text = TGStringhe.Traduzioni("luglio")
                            End If
                            mbTextBoxChanged = False
                        Case 8  'agosto
                            If SOLVILIN.TGLingua = "IT" Then
                                moTxtCampoMese(miIndiceCampo).Text = TGStringhe.EliminaAccenti(TGStringhe.Traduzioni("agosto"))
                            Else
                                moTxtCampoMese(miIndiceCampo).Text = TGStringhe.Traduzioni("agosto")
                            End If
                            mbTextBoxChanged = False
                        Case 9  'settembre
                            If SOLVILIN.TGLingua = "IT" Then
                                moTxtCampoMese(miIndiceCampo).Text = TGStringhe.EliminaAccenti(TGStringhe.Traduzioni("settembre"))
                            Else
                                moTxtCampoMese(miIndiceCampo).Text = TGStringhe.Traduzioni("settembre")
                            End If
                            mbTextBoxChanged = False
                        Case 10 ' ottobre
                            If SOLVILIN.TGLingua = "IT" Then
                                moTxtCampoMese(miIndiceCampo).Text = TGStringhe.EliminaAccenti(TGStringhe.Traduzioni("ottobre"))
                            Else
                                moTxtCampoMese(miIndiceCampo).Text = TGStringhe.Traduzioni("ottobre")
                            End If
                            mbTextBoxChanged = False
                        Case 11 ' novembre
                            If SOLVILIN.TGLingua = "IT" Then
                                moTxtCampoMese(miIndiceCampo).Text = TGStringhe.EliminaAccenti(TGStringhe.Traduzioni("novembre"))
                            Else
                                moTxtCampoMese(miIndiceCampo).Text = TGStringhe.Traduzioni("novembre")
                            End If
                            mbTextBoxChanged = False
                        Case 12  'dicembre
                            If SOLVILIN.TGLingua = "IT" Then
                                moTxtCampoMese(miIndiceCampo).Text = TGStringhe.EliminaAccenti(TGStringhe.Traduzioni("dicembre"))
                            Else
                                moTxtCampoMese(miIndiceCampo).Text = TGStringhe.Traduzioni("dicembre")
                            End If
                            mbTextBoxChanged = False
                    End Select
                    ' The year is an Integer and is converted to text by the assignment.
                    moTxtCampoAnno(miIndiceCampo).Text = Year(ldData)
                    mbTextBoxChanged = False
                End If
                ' The day and year Tags hold psDettaglio alone. The month Tag also carries the
                ' month number after a "|", for example psDettaglio "D" with March gives "D|3".
                ' The number is appended only when a date was given.
                moTxtCampoGiorno(miIndiceCampo).Tag = psDettaglio
                moTxtCampoGiorno(miIndiceCampo).Font = New Drawing.Font("Microsoft Sans Serif", SOLVILIN.TGDimensioneCaratteriOrdinari, FontStyle.Regular, GraphicsUnit.Point, CType(0, Byte))
                If Not Trim(psValore) = "" Then
                    moTxtCampoMese(miIndiceCampo).Tag = psDettaglio & "|" & Month(ldData)
                Else
                    moTxtCampoMese(miIndiceCampo).Tag = psDettaglio
                End If
                moTxtCampoMese(miIndiceCampo).Font = New Drawing.Font("Microsoft Sans Serif", SOLVILIN.TGDimensioneCaratteriOrdinari, FontStyle.Regular, GraphicsUnit.Point, CType(0, Byte))
                moTxtCampoAnno(miIndiceCampo).Tag = psDettaglio
                moTxtCampoAnno(miIndiceCampo).Font = New Drawing.Font("Microsoft Sans Serif", SOLVILIN.TGDimensioneCaratteriOrdinari, FontStyle.Regular, GraphicsUnit.Point, CType(0, Byte))

            Case Campi.Tipo.Menu
                ' The flag stays True across the SelectedIndex and Text assignments below, which
                ' raise ListBox and TextBox events, and is cleared only after the menu row is
                ' built.
                mbNonLeggere = True ' memorizza le risposte dell'utente fatte senza farle leggere subito da aggiungieditriga. Poi verranno lette

                ReDim Preserve moTxtCampoBoxMenu(miIndiceCampo)
                moTxtCampoBoxMenu(miIndiceCampo) = New TextBox
                moPannello.Controls.Add(moTxtCampoBoxMenu(miIndiceCampo))
                AddHandler moTxtCampoBoxMenu(miIndiceCampo).GotFocus, AddressOf BoxMenuTextBoxGotFocus
                ' The grey box is a focus target and gets only a GotFocus handler. Later it is
                ' sized as a square beside the label.
                moTxtCampoBoxMenu(miIndiceCampo).BackColor = Color.Silver
                moTxtCampoBoxMenu(miIndiceCampo).Font = New Drawing.Font("Microsoft Sans Serif", SOLVILIN.TGDimensioneCaratteriOrdinari, FontStyle.Regular, GraphicsUnit.Point, CType(0, Byte))

                ' Costruisco il Listbox con le risposte ammissibili
                ReDim Preserve moLstMenu(miIndiceCampo)
                ' Starting at -1, the stored index for this row means no remembered selection yet.
                ReDim Preserve miMemIndexLstMenu(miIndiceCampo)
                miMemIndexLstMenu(miIndiceCampo) = -1
                ' This replaces the poMenu reference stored in moLstMenu above with a new ListBox
                ' built from it. For non-menu rows moLstMenu keeps whatever poMenu was passed.
                moLstMenu(miIndiceCampo) = New ListBox
                moPannello.Controls.Add(moLstMenu(miIndiceCampo))
                AddHandler moLstMenu(miIndiceCampo).GotFocus, AddressOf ListBoxGotFocus
                AddHandler moLstMenu(miIndiceCampo).LostFocus, AddressOf ListBoxLostFocus
                AddHandler moLstMenu(miIndiceCampo).KeyDown, AddressOf ListBoxKeyDown
                AddHandler moLstMenu(miIndiceCampo).KeyUp, AddressOf ListBoxKeyUp
                AddHandler moLstMenu(miIndiceCampo).Validating, AddressOf ListBoxValidating
                AddHandler moLstMenu(miIndiceCampo).TextChanged, AddressOf ListBoxChanged
                AddHandler moLstMenu(miIndiceCampo).SelectedIndexChanged, AddressOf ListBoxSelectedIndexChanged
                ReDim Preserve msDettagliMenu(miIndiceCampo)
                ' A menu field needs poMenu set, and each item must contain a "|". The part before
                ' it is shown and the part after it is collected as the detail. For example, items
                ' "Si|S" and "No|N" list "Si" and "No" and collect "S|N|".
                For i = 0 To poMenu.Items.Count - 1
                    lsMenu = Split(poMenu.Items(i), "|")
                    msDettagliMenu(miIndiceCampo) = msDettagliMenu(miIndiceCampo) & lsMenu(1) & "|"
                    If SOLVILIN.TGLingua = "IT" Then
                        moLstMenu(miIndiceCampo).Items.Add(TGStringhe.EliminaAccenti(lsMenu(0)))
                    Else
                        moLstMenu(miIndiceCampo).Items.Add(lsMenu(0))
                    End If
                Next i
                ' Dropping the last character removes the trailing separator, turning "S|N|" into
                ' "S|N". This step expects at least one menu item.
                msDettagliMenu(miIndiceCampo) = Mid(msDettagliMenu(miIndiceCampo), 1, Len(msDettagliMenu(miIndiceCampo)) - 1)

                ' For menu fields psValore must hold a valid item index, which preselects that
                ' item. The same index then fills the visible TextBox with that item's shown text.
                moLstMenu(miIndiceCampo).SelectedIndex = CInt(psValore)
                ReDim Preserve moTxtCampoMenu(miIndiceCampo)
                moTxtCampoMenu(miIndiceCampo) = New TextBox
                moPannello.Controls.Add(moTxtCampoMenu(miIndiceCampo))
                AddHandler moTxtCampoMenu(miIndiceCampo).GotFocus, AddressOf MenuTextBoxGotFocus
                AddHandler moTxtCampoMenu(miIndiceCampo).TextChanged, AddressOf MenuTextBoxTextChanged
                moTxtCampoMenu(miIndiceCampo).Font = New Drawing.Font("Microsoft Sans Serif", SOLVILIN.TGDimensioneCaratteriOrdinari, FontStyle.Regular, GraphicsUnit.Point, CType(0, Byte))
                moTxtCampoMenu(miIndiceCampo).Text = moLstMenu(miIndiceCampo).Items(CInt(psValore))
                mbTextBoxChanged = False

                ' Il Listbox rimane invisibile
                moLstMenu(miIndiceCampo).Font = New Drawing.Font("Microsoft Sans Serif", SOLVILIN.TGDimensioneCaratteriOrdinari, FontStyle.Regular, GraphicsUnit.Point, CType(0, Byte))
                ' The choices stay in the hidden ListBox, and only the text box shows the current
                ' choice.
                moLstMenu(miIndiceCampo).Visible = False
                mbNonLeggere = False
        End Select

        ' Incremento le variabili statiche mf_*****
        ' Aumenta la larghezza massima della TextBox
        For j = 0 To miIndiceCampo

            ' The row height is taken from the array of the type being added, which is the only
            ' array just grown to cover every index up to miIndiceCampo. Rows of other types leave
            ' mfAltezzaTextBox at its previous value.
            If piTipo = Campi.Tipo.Data Then
                If Not IsNothing(moTxtCampoGiorno(j)) Then
                    mfAltezzaTextBox = moTxtCampoGiorno(j).Height
                End If
            ElseIf piTipo = Campi.Tipo.Menu Then
                If Not IsNothing(moTxtCampoBoxMenu(j)) Then
                    mfAltezzaTextBox = moTxtCampoBoxMenu(j).Height
                End If
            Else
                If Not IsNothing(moTxtCampo(j)) Then
                    mfAltezzaTextBox = moTxtCampo(j).Height
                End If
            End If
            ' Every label top is recomputed as 12 + j times (height + 12). With a height of 20,
            ' rows 0, 1 and 2 start at 12, 44 and 76. Inputs are moved only for rows of the newly
            ' added type, and other rows keep their earlier positions.
            moLblTitolo(j).Top = 12 + j * mfAltezzaTextBox + 12 * j
            moLblTitolo(j).Left = 6
            If piTipo = Campi.Tipo.Data Then
                If Not IsNothing(moTxtCampoGiorno(j)) Then
                    lgGraphics = moTxtCampoGiorno(j).CreateGraphics
                    moTxtCampoGiorno(j).Top = moLblTitolo(j).Top
                    ' Each input starts 12 pixels right of its own label, so rows with longer
                    ' titles start further right until the alignment pass evens them.
                    moTxtCampoGiorno(j).Left = moLblTitolo(j).Left + moLblTitolo(j).Width + 12
                    ' The day box fits "00", the month box fits "settembre", and the year box fits
                    ' "0000". The boxes are laid out left to right with 2-pixel gaps.
                    moTxtCampoGiorno(j).Width = Convert.ToInt32(lgGraphics.MeasureString("00", moTxtCampoGiorno(j).Font).Width)

                    moTxtCampoMese(j).Top = moLblTitolo(j).Top
                    moTxtCampoMese(j).Left = moLblTitolo(j).Left + moLblTitolo(j).Width + 12 + moTxtCampoGiorno(j).Width + 2
                    'aumento la dimensione del TextBox Mese per accogliere solo il mese più lungo e aggiungo spazio per riempire la parola
                    moTxtCampoMese(j).Width = Convert.ToInt32(lgGraphics.MeasureString("settembre", moTxtCampoMese(j).Font).Width)

                    moTxtCampoAnno(j).Top = moLblTitolo(j).Top
                    moTxtCampoAnno(j).Left = moLblTitolo(j).Left + moLblTitolo(j).Width + 12 + moTxtCampoGiorno(j).Width + 2 + moTxtCampoMese(j).Width + 2
                    'aumento la dimensione del TextBox Anno per riempire la parola
                    moTxtCampoAnno(j).Width = Convert.ToInt32(lgGraphics.MeasureString("0000", moTxtCampoMese(j).Font).Width)
                    lgGraphics.Dispose()
                End If
            Else
                If piTipo = Campi.Tipo.Menu Then
                    If Not IsNothing(moTxtCampoBoxMenu(j)) Then
                        moTxtCampoBoxMenu(j).Top = moLblTitolo(j).Top
                        moTxtCampoBoxMenu(j).Left = moLblTitolo(j).Left + moLblTitolo(j).Width + 12
                        ' The grey box is made square by using its own height as its width.
                        moTxtCampoBoxMenu(j).Width = moTxtCampoBoxMenu(j).Height
                        moTxtCampoMenu(j).Top = moTxtCampoBoxMenu(j).Top
                        moTxtCampoMenu(j).Left = moTxtCampoBoxMenu(j).Left + moTxtCampoBoxMenu(j).Width + 12
                        ' The menu text takes what is left of the form width after the label, the
                        ' square box and five 12-pixel margins.
                        moTxtCampoMenu(j).Width = Me.Width - 12 - 12 - moLblTitolo(j).Width - 12 - 12 - 12 - moTxtCampoBoxMenu(j).Width
                    End If
                Else
                    If Not IsNothing(moTxtCampo(j)) Then
                        moTxtCampo(j).Top = moLblTitolo(j).Top
                        moTxtCampo(j).Left = moLblTitolo(j).Left + moLblTitolo(j).Width + 12
                        ' The text box fills the form width minus the label and four 12-pixel
                        ' margins. For example, a form 400 wide with a 100-wide label gives a box
                        ' 252 wide.
                        moTxtCampo(j).Width = Me.Width - 12 - 12 - moLblTitolo(j).Width - 12 - 12
                    End If
                End If

            End If
        Next j
        ' Imposto l'altezza della Form in base all'ultima posizione della Textbox
        If piTipo = Campi.Tipo.Data Then
            ' The bottom of the new row plus 30 starts the form height. Another 18 is added below,
            ' so a row at top 76 and height 20 gives a form height of 144.
            liTopPosizionamento = moTxtCampoGiorno(miIndiceCampo).Top + moTxtCampoGiorno(miIndiceCampo).Height + 30
        Else
            If piTipo = Campi.Tipo.Menu Then
                liTopPosizionamento = moTxtCampoBoxMenu(miIndiceCampo).Top + moTxtCampoBoxMenu(miIndiceCampo).Height + 30
            Else
                liTopPosizionamento = moTxtCampo(miIndiceCampo).Top + moTxtCampo(miIndiceCampo).Height + 30
            End If
        End If


        ' Serve per impostare la Width dell'ultima TextBox inserita, deve prendere la posizione più a sinistra.
        For j = 0 To miIndiceCampo
            If piTipo = Campi.Tipo.Data Then
                If Not IsNothing(moTxtCampoGiorno(j)) Then
                    ' This finds the rightmost input start among rows of the new field's type.
                    ' mfPosizioneSinistra = 0 means not yet set. The value is a member and is
                    ' never lowered here, so the column only moves right across calls. The width
                    ' taken is the one a text box has on the row that set it, as for text and menu
                    ' rows: the day box's own would leave the rows moved onto the column two digits
                    ' wide.
                    If moTxtCampoGiorno(j).Left > mfPosizioneSinistra Or mfPosizioneSinistra = 0 Then
                        ' mfLunghezzaTextBox is the width given to shorter rows when they are
                        ' moved onto the shared column.
                        mfPosizioneSinistra = moTxtCampoGiorno(j).Left
                        mfLunghezzaTextBox = Me.Width - 12 - 12 - moLblTitolo(j).Width - 12 - 12
                    End If
                End If
            Else
                If piTipo = Campi.Tipo.Menu Then
                    If Not IsNothing(moTxtCampoBoxMenu(j)) Then
                        If moTxtCampoBoxMenu(j).Left > mfPosizioneSinistra Or mfPosizioneSinistra = 0 Then
                            mfPosizioneSinistra = moTxtCampoBoxMenu(j).Left
                            ' For menus the stored length spans the text box, the 12-pixel gap and
                            ' the square box, so the alignment pass can rebuild the text width
                            ' from it.
                            mfLunghezzaTextBox = moTxtCampoMenu(j).Width + 12 + moTxtCampoBoxMenu(j).Width
                        End If
                    End If
                Else
                    If Not IsNothing(moTxtCampo(j)) Then
                        If moTxtCampo(j).Left > mfPosizioneSinistra Or mfPosizioneSinistra = 0 Then
                            mfPosizioneSinistra = moTxtCampo(j).Left
                            mfLunghezzaTextBox = moTxtCampo(j).Width
                        End If
                    End If
                End If

            End If
        Next j

        For j = 0 To miIndiceCampo
            ' Here each row's own stored type picks its controls. The array for that type was
            ' grown at least up to j when the row was added, so indexing it is in range.
            If msTipoValoriDiRitorno(j) = Campi.Tipo.Data Then
                If Not IsNothing(moTxtCampoGiorno(j)) Then
                    ' Only rows starting left of the shared column are moved right. Rows already
                    ' at or past it are not touched.
                    If moTxtCampoGiorno(j).Left < mfPosizioneSinistra Then
                        moTxtCampoGiorno(j).Left = mfPosizioneSinistra
                        ' Once moved, the month and year follow the day box with gaps of twice the
                        ' system border width, instead of the 2 pixels used in the first layout.
                        moTxtCampoMese(j).Left = mfPosizioneSinistra + moTxtCampoGiorno(j).Width + System.Windows.Forms.SystemInformation.BorderSize.Width * 2
                        moTxtCampoAnno(j).Left = mfPosizioneSinistra + moTxtCampoGiorno(j).Width + System.Windows.Forms.SystemInformation.BorderSize.Width * 2 + moTxtCampoMese(j).Width + System.Windows.Forms.SystemInformation.BorderSize.Width * 2
                    End If
                End If
            Else
                If msTipoValoriDiRitorno(j) = Campi.Tipo.Menu Then
                    If Not IsNothing(moTxtCampoBoxMenu(j)) Then
                        If moTxtCampoBoxMenu(j).Left < mfPosizioneSinistra Then
                            moTxtCampoBoxMenu(j).Left = mfPosizioneSinistra
                            moTxtCampoMenu(j).Left = moTxtCampoBoxMenu(j).Left + moTxtCampoBoxMenu(j).Width + 12
                            ' The menu text is narrowed from the stored length by two margins, the
                            ' box width and three border widths, so the row ends near where the
                            ' widest row ends.
                            moTxtCampoMenu(j).Width = mfLunghezzaTextBox - 12 - 12 - moTxtCampoBoxMenu(j).Width - System.Windows.Forms.SystemInformation.BorderSize.Width * 3
                        End If
                    End If
                Else
                    If Not IsNothing(moTxtCampo(j)) Then
                        ' A moved text row takes the stored width, so all moved text rows share
                        ' one width.
                        If moTxtCampo(j).Left < mfPosizioneSinistra Then
                            moTxtCampo(j).Left = mfPosizioneSinistra
                            moTxtCampo(j).Width = mfLunghezzaTextBox
                        End If
                    End If
                End If
            End If
        Next j

        liTopPosizionamento = liTopPosizionamento + 12 + 6
        ' The form height is set from the new last row alone, and the panel is resized to fill the
        ' form.
        Me.Height = liTopPosizionamento ' Espansione verso il BASSO
        moPannello.Width = Me.Width
        moPannello.Height = Me.Height

        ' Above MI_MAX_ALTEZZA_FORM the form is capped. The panel is made 38 pixels shorter and 16
        ' narrower than the form, and its AutoScroll lets the hidden rows be reached.
        If Me.Height > MI_MAX_ALTEZZA_FORM Then
            Me.Height = MI_MAX_ALTEZZA_FORM
            moPannello.Height = Me.Height - 38
            moPannello.Width = Me.Width - 16
            ' Only plain text rows are narrowed here, and only when a text field is added, as then
            ' they have just been laid out again; after a date or menu field they keep the width
            ' narrowed before. Date and menu rows keep their width.
            For j = 0 To miIndiceCampo
                If piTipo <> Campi.Tipo.Data And piTipo <> Campi.Tipo.Menu Then
                    If Not IsNothing(moTxtCampo(j)) Then
                        moTxtCampo(j).Width = moTxtCampo(j).Width - 16 ' tolgo 16 pixel per l'eventuale comparsa della barra di scorrimento verticale
                    End If
                End If
            Next j
        End If
    End Sub


End Class
