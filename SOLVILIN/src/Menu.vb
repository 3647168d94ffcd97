' Runs a speech-driven menu form that keeps a stack of nested list menus, each with a title label
' above it, and reads titles and items aloud through SOLVILIN.TGSintesiVocale. CreaMenu pushes a
' level, AggiungiVoceMenu fills it, ChiamaMenu restores the stored selection from the plugin's
' database and shows and speaks the menu, and ChiudiMenu saves the selection and pops the level.
' Every handler acts on the top level, miIndiceListBox, whose item positions also index the
' parallel arrays of ids, details and Italian readings. Form_HandleCreated must reset
' miIndiceListBox to -1 before the first CreaMenu, so that the first menu lands at index 0.
Imports System.Data.OleDb
Imports System.Speech.Synthesis
Public Class Menu

    ''' <summary>
    ''' One list per open menu level. Only the element at miIndiceListBox, the top level, receives
    ''' keys and is read.
    ''' </summary>
    Public TGMenu() As ListBox

    Private msNomePlugin As String

    ''' <summary>
    ''' Item ids of the top menu, by item position. Callers grow it to Items.Count + 1, so the slots
    ''' past the last item hold leftover values.
    ''' </summary>
    Public TGVociMenu() As String
    ''' <summary>
    ''' Filled by CaricaMenuChecked with the ids of the checked items. It starts empty, not Nothing.
    ''' </summary>
    Public TGVociMenuSelezionate() As String = {}
    ''' <summary>
    ''' Detail text per item of the top menu, by position. The same array object is stored in
    ''' TGArrayDettagliMenu for that level, so writes through either name are seen by F1.
    ''' </summary>
    Private TGDettagliMenu() As String
    ''' <summary>
    ''' One detail array per level. ChiudiMenu takes the array of the level below back from here,
    ''' and F1 reads from here.
    ''' </summary>
    Private TGArrayDettagliMenu() As Array
    ''' <summary>
    ''' Italian only: the original item texts, with accents, passed through ParoleSpeciali for
    ''' speech. The list itself shows the texts with accents removed.
    ''' </summary>
    Public TGVociMenuLettura() As String
    ''' <summary>
    ''' Title label per level. Tag keeps the name as given and Text shows it with accents removed
    ''' when the language is Italian.
    ''' </summary>
    Public TGNomeMenu() As Label
    Private TGNomeMenuASchermo() As String
    Public SOLVILIN As New SOLVILIN
    Private TGStringhe As New Stringhe
    ''' <summary>
    ''' Text of the last item spoken. An item equal to it is not read again, and clearing it forces
    ''' the next read.
    ''' </summary>
    Public msMemVoce As String

    ''' <summary>
    ''' When set, the next time a menu gets focus the menu and its item are read again and the flag
    ''' is cleared.
    ''' </summary>
    Public mbPluginAperto As Boolean
    ''' <summary>
    ''' Index of the top menu level, or -1 before any menu exists.
    ''' </summary>
    Private miIndiceListBox As Integer
    Private miIndiceForm As Integer

    ''' <summary>
    ''' Set on Right and Left key-down and consumed once by MenuSelectedIndexChanged.
    ''' </summary>
    Private mbMenuTornaIndietro As Boolean
    Private mbMenuVaiAvanti As Boolean
    ''' <summary>
    ''' Set on key-down when Up is at the first item or Down is at the last. The wrap itself happens
    ''' on key-up.
    ''' </summary>
    Private mbSelezionaUltimoMenu As Boolean
    Private mbSelezionaPrimoMenu As Boolean

    ''' <summary>
    ''' While true, MenuSelectedIndexChanged changes nothing aloud. It is set around selections the
    ''' code makes itself and while Right or Left is held.
    ''' </summary>
    Public mbNonLeggere As Boolean
    ''' <summary>
    ''' When true, the next item read passes its text and 1, 1 as extra arguments to Leggi.
    ''' MenuSelectedIndexChanged clears it after one use.
    ''' </summary>
    Public mbMostraCursore As Boolean
    ''' <summary>
    ''' While true, MenuSelectedIndexChanged returns at once. ModificaVoceMenu sets it while it
    ''' rewrites an item.
    ''' </summary>
    Public mbNoSelectedIndexChanged As Boolean

    ''' <summary>
    ''' Silences the check sound in MenuItemCheck while AggiungiVoceMenu adds an item that starts
    ''' checked.
    ''' </summary>
    Private mbNoSuono As Boolean
    ''' <summary>
    ''' Replaces the ###EXTRADETTAGLIO### marker in details read from the database on F1.
    ''' </summary>
    Private msExtraDettaglio As String

    Private Const MBT_MARGINE_SUPERIORE_LISTBOX As Byte = 0
    Private Const MBT_MARGINE_SINISTRO_LISTBOX As Byte = 0
    Private Const MBT_MARGINE_DESTRO_LISTBOX As Byte = 16

    ''' <summary>
    ''' Lays out the levels from right to left. The top level is placed so that the wider of its
    ''' list and its label ends the right margin before piWidthForm. Each lower level goes just left
    ''' of the level above it, and each label is lined up with its list. Example: width 800, top
    ''' list 200, label 150 gives left 800 - 200 - 16 = 584. A level below of width 180 then gets
    ''' left 404. A width of 0 or less changes nothing.
    ''' </summary>
    Public Sub RiposizionaMenu(Optional piWidthForm As Integer = 0)

        Dim miLeft As Integer
        If piWidthForm > 0 Then
            Dim miWidthLabelMenu As Integer
            For i = 0 To miIndiceListBox

                If i = 0 Then

                    If TGMenu(miIndiceListBox - i).Width > TGNomeMenu(miIndiceListBox - i).Width Then
                        miWidthLabelMenu = TGMenu(miIndiceListBox - i).Width
                    Else
                        miWidthLabelMenu = TGNomeMenu(miIndiceListBox - i).Width
                    End If

                    TGMenu(miIndiceListBox - i).Left = piWidthForm - miWidthLabelMenu - MBT_MARGINE_DESTRO_LISTBOX
                    miLeft = TGMenu(miIndiceListBox - i).Left

                Else
                    TGMenu(miIndiceListBox - i).Left = miLeft - TGMenu(miIndiceListBox - i).Width
                    miLeft = TGMenu(miIndiceListBox - i).Left

                End If

                TGNomeMenu(miIndiceListBox - i).Left = TGMenu(miIndiceListBox - i).Left

            Next

        End If

    End Sub

    ''' <summary>
    ''' Pushes a new, still hidden menu level with its title label. psIdMenu goes into the list's
    ''' Tag, which is the IDMENU used in every query and the value compared with "principale". A
    ''' blank psExtraDettaglio keeps the previous extra detail. Items are added afterwards with
    ''' AggiungiVoceMenu, and ChiamaMenu shows the menu.
    ''' </summary>
    Public Sub CreaMenu(psIdMenu As String, psNomeMenu As String, psNomePlugin As String, Optional pbCheckedListBox As Boolean = False, Optional psExtraDettaglio As String = "")

        Dim moMenu As CheckedListBox

        If Trim(psExtraDettaglio) <> "" Then
            msExtraDettaglio = psExtraDettaglio
        End If

        msNomePlugin = psNomePlugin

        'miIndiceListBox viene reimpostato a -1 in Form_HandleCreated
        miIndiceListBox = miIndiceListBox + 1

        ' The arrays of each level grow together, so that index miIndiceListBox is valid in all of
        ' them.
        ReDim Preserve TGMenu(miIndiceListBox)
        ReDim Preserve TGNomeMenu(miIndiceListBox)

        ReDim Preserve TGArrayDettagliMenu(miIndiceListBox)

        If SOLVILIN.TGLingua = "IT" Then
            ReDim Preserve TGNomeMenuASchermo(miIndiceListBox)
        End If

        ' A checked list also announces each check change through MenuItemCheck.
        If pbCheckedListBox = True Then
            TGMenu(miIndiceListBox) = New CheckedListBox
            moMenu = TGMenu(miIndiceListBox)
            AddHandler moMenu.ItemCheck, AddressOf MenuItemCheck
        Else
            TGMenu(miIndiceListBox) = New ListBox
        End If

        TGNomeMenu(miIndiceListBox) = New Label

        Me.Controls.Add(TGMenu(miIndiceListBox))
        Me.Controls.Add(TGNomeMenu(miIndiceListBox))

        TGMenu(miIndiceListBox).Visible = False
        TGMenu(miIndiceListBox).Font = New Font("Microsoft Sans Serif", SOLVILIN.TGDimensioneCaratteriOrdinari, FontStyle.Regular, GraphicsUnit.Point, CType(0, Byte))
        TGMenu(miIndiceListBox).ForeColor = SOLVILIN.ConvertiColore(SOLVILIN.TGColoreDelleLettereOrdinari)
        TGMenu(miIndiceListBox).BackColor = SOLVILIN.ConvertiColore(SOLVILIN.TGColoreDelloSfondoOrdinari)

        TGMenu(miIndiceListBox).Tag = psIdMenu

        ' Only the top level's title stays visible.
        If miIndiceListBox > 0 Then
            TGNomeMenu(miIndiceListBox - 1).Visible = False
        End If

        TGNomeMenu(miIndiceListBox).Visible = True
        TGNomeMenu(miIndiceListBox).AutoSize = True

        TGNomeMenu(miIndiceListBox).BackColor = Me.BackColor
        TGNomeMenu(miIndiceListBox).ForeColor = Color.Black
        TGNomeMenu(miIndiceListBox).Font = New Font("Microsoft Sans Serif", 16, FontStyle.Regular, GraphicsUnit.Point, CType(0, Byte))

        If SOLVILIN.TGLingua = "IT" Then
            TGNomeMenu(miIndiceListBox).Text = Trim(TGStringhe.EliminaAccenti(psNomeMenu))
        Else
            TGNomeMenu(miIndiceListBox).Text = Trim(psNomeMenu)
        End If

        TGNomeMenu(miIndiceListBox).Tag = psNomeMenu

        If SOLVILIN.TGLingua = "IT" Then
            TGNomeMenuASchermo(miIndiceListBox) = TGStringhe.EliminaAccenti(psNomeMenu)
        End If

        TGMenu(miIndiceListBox).Focus()

        AddHandler TGMenu(miIndiceListBox).KeyDown, AddressOf MenuKeyDown
        AddHandler TGMenu(miIndiceListBox).KeyUp, AddressOf MenuKeyUp
        AddHandler TGMenu(miIndiceListBox).Click, AddressOf MenuClick
        AddHandler TGMenu(miIndiceListBox).LostFocus, AddressOf MenuLostFocus
        AddHandler TGMenu(miIndiceListBox).GotFocus, AddressOf MenuGotFocus

        AddHandler TGMenu(miIndiceListBox).SelectedIndexChanged, AddressOf MenuSelectedIndexChanged

    End Sub

    ''' <summary>
    ''' Runs only once after mbPluginAperto is set. It reads the menu title and count, waits until
    ''' speech finishes while still pumping messages, then reads the selected item.
    ''' </summary>
    Private Sub MenuGotFocus(sender As Object, e As EventArgs)

        If mbPluginAperto Then
            mbPluginAperto = False
            LeggiMenu()

            Do
                Application.DoEvents()
            Loop Until SOLVILIN.TGSintesiVocale.WaitUntilDone(10)

            LeggiVoceMenu()

        End If

    End Sub

    ''' <summary>
    ''' Clearing the remembered item makes the next LeggiVoceMenu read the current item even if it
    ''' is unchanged.
    ''' </summary>
    Private Sub MenuLostFocus(sender As Object, e As EventArgs)

        Me.Refresh()
        msMemVoce = ""

    End Sub

    ''' <summary>
    ''' Clicking a lower level closes every level above it. The loop bounds are taken once, so it
    ''' runs top - clicked times, and each ChiudiMenu pops the current top. Example: levels 0 to 3
    ''' and a click on level 1 run i = 1 and 2, popping levels 3 and 2. Level 1's title is then
    ''' shown again.
    ''' </summary>
    Private Sub MenuClick(sender As Object, e As EventArgs)
        For i = System.Array.IndexOf(TGMenu, sender) To miIndiceListBox - 1
            ChiudiMenu()
        Next
        TGNomeMenu(System.Array.IndexOf(TGMenu, sender)).Visible = True
    End Sub


    ''' <summary>
    ''' Shows and reads the top menu. Unless pbLeggiSolo is set, it first stores the current
    ''' selection and restores the remembered one for psNomeMenu.
    ''' </summary>
    Public Sub ChiamaMenu(psNomeMenu As String, Optional pbLeggiSolo As Boolean = False, Optional pbtAddIndexSelected As Byte = 0)

        Dim moDataSet As New DataSet
        Dim msLeggi As String
        Dim msLeggiMenu As String
        Dim msTestoALettura As String
        Dim msSelect As String
        Dim moDataBase As New DataBase
        Dim msInsert As String
        Dim msNumeroVoci As String

        If pbLeggiSolo = False Then

            moDataBase.ApriConnessione(SOLVILIN.PathPrincipale() & "\DataBase\" & msNomePlugin & ".mdb")

            ' A menu just created has no selection, so this step only runs when the selection of
            ' an existing top level is being saved. All items of that menu are cleared, then the
            ' selected id is marked.
            If TGMenu(miIndiceListBox).SelectedIndex >= 0 Then

                msInsert = "Update VOCI set SELEZIONATO=False Where IDMENU='" & Replace(CStr(TGMenu(miIndiceListBox).Tag), "'", "''") & "'"
                moDataBase.Command(msInsert)

                msInsert = "Update VOCI set SELEZIONATO=TRUE Where IDMENU='" & Replace(CStr(TGMenu(miIndiceListBox).Tag), "'", "''") & "'" & " and IDVOCE='" & Replace(TGVociMenu(TGMenu(miIndiceListBox).SelectedIndex).ToString, "'", "''") & "'"
                moDataBase.Command(msInsert)

            End If

            ' NRORDINE of the remembered item is used directly as its list position, plus
            ' pbtAddIndexSelected. mbNonLeggere keeps the selection change silent.
            msSelect = "Select NRORDINE From VOCI Where IDMENU='" & Replace(psNomeMenu, "'", "''") & "' and SELEZIONATO=True"
            moDataSet = moDataBase.Query(msSelect, "Voci")
            If moDataSet.Tables("Voci").Rows.Count > 0 Then
                mbNonLeggere = True
                TGMenu(miIndiceListBox).SetSelected(CInt(moDataSet.Tables("Voci").Rows(0)(0).ToString) + pbtAddIndexSelected, True)
                mbNonLeggere = False
            End If

            moDataBase.ChiudiConnessione()

            ' The label goes at the top margin and the list right under it, with the same left and
            ' width.
            TGNomeMenu(miIndiceListBox).Top = MBT_MARGINE_SUPERIORE_LISTBOX
            TGMenu(miIndiceListBox).Top = TGNomeMenu(miIndiceListBox).Height + TGNomeMenu(miIndiceListBox).Top
            TGNomeMenu(miIndiceListBox).Left = TGMenu(miIndiceListBox).Left
            TGNomeMenu(miIndiceListBox).Width = TGMenu(miIndiceListBox).Width

            ' With no remembered item, "volume" and "velocita" start on the item matching the
            ' current synthesis setting. Volume 50 gives index 50 / 5 - 1 = 9, and speed 0 gives
            ' index 10. Any other menu starts on its first item.
            If TGMenu(miIndiceListBox).SelectedIndex = -1 Then
                mbNonLeggere = True

                Select Case psNomeMenu
                    Case "volume"
                        TGMenu(miIndiceListBox).SetSelected(CInt((SOLVILIN.TGSintesiVocale.TGVolumeSintesi / 5) - 1), True)

                    Case "velocita"

                        TGMenu(miIndiceListBox).SetSelected(SOLVILIN.TGSintesiVocale.TGVelocitaSintesi + 10, True)

                    Case Else
                        TGMenu(miIndiceListBox).SetSelected(0, True)

                End Select
                mbNonLeggere = False
            End If

            TGMenu(miIndiceListBox).Visible = True
            TGMenu(miIndiceListBox).Focus()
        End If

        ' Every menu but "principale" is introduced with the translated word for menu.
        If TGMenu(miIndiceListBox).Tag <> "principale" Then
            msLeggiMenu = TGStringhe.Traduzioni("menu") & ": "
        End If

        ' The count is spoken as a single item for 1, otherwise as the number followed by the
        ' plural word.
        If TGMenu(miIndiceListBox).Items.Count = 1 Then
            msNumeroVoci = TGStringhe.Traduzioni("unavoce") & "."
        Else
            msNumeroVoci = TGMenu(miIndiceListBox).Items.Count & " " & TGStringhe.Traduzioni("voci") & "."
        End If

        ' The spoken text swaps periods for commas. In Italian it uses the Tag, the name with
        ' accents, through ParoleSpeciali, while the displayed text keeps the accent-free label.
        If SOLVILIN.TGLingua = "IT" Then
            msTestoALettura = TGStringhe.ParoleSpeciali(Replace(msLeggiMenu, ".", ",") & TGNomeMenu(miIndiceListBox).Tag & ", " & msNumeroVoci)
        Else
            msTestoALettura = Replace(msLeggiMenu, ".", ",") & TGNomeMenu(miIndiceListBox).Text & ", " & msNumeroVoci
        End If


        msLeggi = msLeggiMenu & TGNomeMenu(miIndiceListBox).Text & ". " & msNumeroVoci

        SOLVILIN.TGSintesiVocale.Leggi(msLeggi, msTestoALettura, "", 0, 0, True)

        If SOLVILIN.TGLingua = "IT" Then
            msLeggi = TGNomeMenuASchermo(miIndiceListBox)
        Else
            msLeggi = TGNomeMenu(miIndiceListBox).Text
        End If

        ' DoEvents keeps the form responsive until the title has been spoken, so the item read
        ' does not cut it off.
        Do
            Application.DoEvents()
        Loop Until SOLVILIN.TGSintesiVocale.WaitUntilDone(10)

        LeggiVoceMenu()

    End Sub

    ''' <summary>
    ''' Saves the top menu's selection, then pops that level and returns False. At level 0 nothing
    ''' is removed and True is returned. The top menu must have a selection, because its index looks
    ''' up the id. Volume and speed are first set back to the stored SOLVILIN values.
    ''' </summary>
    Public Function ChiudiMenu() As Boolean
        Dim mbUscitaForm As Boolean

        Dim moDataSet As DataSet
        Dim moDataBase As New DataBase

        Dim msUpdate As String
        Dim msSelect As String

        SOLVILIN.TGSintesiVocale.setVolume(SOLVILIN.TGVolumeSintesi)
        SOLVILIN.TGSintesiVocale.setVelocita(SOLVILIN.TGVelocitaSintesi)

        Dim i As Integer

        moDataBase.ApriConnessione(SOLVILIN.PathPrincipale() & "\DataBase\" & msNomePlugin & ".mdb")

        msUpdate = "Update VOCI set SELEZIONATO=False Where IDMENU='" & Replace(CStr(TGMenu(miIndiceListBox).Tag), "'", "''") & "'"
        moDataBase.Command(msUpdate)

        msUpdate = "Update VOCI set SELEZIONATO=TRUE Where IDMENU='" & Replace(CStr(TGMenu(miIndiceListBox).Tag), "'", "''") & "'" & " and IDVOCE='" & Replace(TGVociMenu(TGMenu(miIndiceListBox).SelectedIndex).ToString, "'", "''") & "'"
        moDataBase.Command(msUpdate)

        moDataBase.ChiudiConnessione()

        mbUscitaForm = False
        If miIndiceListBox = 0 Then
            mbUscitaForm = True

        Else

            ' The top index is reset to the array's upper bound before the top list and label are
            ' disposed.
            miIndiceListBox = UBound(TGMenu)

            Me.TGMenu(miIndiceListBox).Dispose()
            Me.TGNomeMenu(miIndiceListBox).Dispose()
            miIndiceListBox = miIndiceListBox - 1

            ' Shrinking TGMenu keeps UBound(TGMenu) equal to the new top, which LeggiMenu and
            ' CancellaMenu rely on.
            ReDim Preserve Me.TGMenu(miIndiceListBox)
            ' The details written and read from now on are those of the menu now on top.
            TGDettagliMenu = TGArrayDettagliMenu(miIndiceListBox)

            ' The ids and Italian readings of the level below are rebuilt from the VOCI table,
            ' which sorts by NRORDINE so positions match the list. The details are not rebuilt
            ' here; they come from TGArrayDettagliMenu.
            ReDim Preserve Me.TGVociMenu(TGMenu(miIndiceListBox).Items.Count + 1)

            If SOLVILIN.TGLingua = "IT" Then
                ReDim Preserve Me.TGVociMenuLettura(TGMenu(miIndiceListBox).Items.Count + 1)
            End If

            moDataSet = New DataSet

            moDataBase.ApriConnessione(SOLVILIN.PathPrincipale() & "\DataBase\" & msNomePlugin & ".mdb")

            msSelect = "Select IDVOCE, VOCE" & SOLVILIN.TGLingua & " From VOCI" & " Where IDMENU='" & Replace(CStr(TGMenu(miIndiceListBox).Tag), "'", "''") & "'" & " Order By NRORDINE ASC"

            moDataSet = moDataBase.Query(msSelect, "Voci")

            For i = 0 To moDataSet.Tables("Voci").Rows.Count - 1

                Me.TGVociMenu(i) = moDataSet.Tables("Voci").Rows(i)(0).ToString

                If SOLVILIN.TGLingua = "IT" Then
                    Me.TGVociMenuLettura(i) = TGStringhe.ParoleSpeciali(moDataSet.Tables("Voci").Rows(i)(1).ToString)
                End If

            Next

            moDataBase.ChiudiConnessione()

        End If

        Return mbUscitaForm

    End Function

    ''' <summary>
    ''' Re-shows and re-reads the now top level, typically after ChiudiMenu, then reads its selected
    ''' item once speech is done.
    ''' </summary>
    Public Sub CancellaMenu()

        Me.TGNomeMenu(miIndiceListBox).Visible = True
        Me.TGMenu(miIndiceListBox).Focus()
        LeggiMenu()

        Dim msLettura As String
        If SOLVILIN.TGLingua = "IT" Then
            msLettura = TGNomeMenuASchermo(UBound(Me.TGMenu))
        Else
            msLettura = Me.TGNomeMenu(UBound(Me.TGMenu)).Text
        End If

        Do
            Application.DoEvents()
        Loop Until SOLVILIN.TGSintesiVocale.WaitUntilDone(10)

        LeggiVoceMenu()

    End Sub

    ''' <summary>
    ''' Adds one item to the top menu and records its id, detail and Italian reading at the same
    ''' position. When poMenu is given it is treated as a CheckedListBox so the item can start
    ''' checked. mbNoSuono is set around that add so the check makes no sound.
    ''' </summary>
    Public Sub AggiungiVoceMenu(psVoce As String, psId As String, Optional psDettagli As String = "", Optional poMenu As ListBox = Nothing, Optional pbChecked As Boolean = False)

        Dim moCheckedMenu() As CheckedListBox

        If Not IsNothing(poMenu) Then

            ReDim moCheckedMenu(miIndiceListBox)

            moCheckedMenu(miIndiceListBox) = poMenu

            If pbChecked Then
                mbNoSuono = True
            End If

            If SOLVILIN.TGLingua = "IT" Then
                moCheckedMenu(miIndiceListBox).Items.Add(TGStringhe.EliminaAccenti(psVoce), pbChecked)
            Else
                moCheckedMenu(miIndiceListBox).Items.Add(psVoce, pbChecked)
            End If

            If pbChecked Then
                mbNoSuono = False
            End If

        Else

            If SOLVILIN.TGLingua = "IT" Then
                TGMenu(miIndiceListBox).Items.Add(TGStringhe.EliminaAccenti(psVoce))
            Else
                TGMenu(miIndiceListBox).Items.Add(psVoce)
            End If

        End If

        ' Arrays grow to Items.Count + 1 and the new item is stored at Items.Count - 1. Example:
        ' for a third item they reach upper bound 4 and the values go to index 2.
        ReDim Preserve Me.TGVociMenu(TGMenu(miIndiceListBox).Items.Count + 1)

        'Ridimensiona array
        ReDim Preserve TGDettagliMenu(TGMenu(miIndiceListBox).Items.Count + 1)

        If SOLVILIN.TGLingua = "IT" Then
            ReDim Preserve Me.TGVociMenuLettura(TGMenu(miIndiceListBox).Items.Count + 1)
        End If

        Me.TGVociMenu(TGMenu(miIndiceListBox).Items.Count - 1) = psId

        TGDettagliMenu(TGMenu(miIndiceListBox).Items.Count - 1) = psDettagli

        ' Storing the grown array keeps this level's entry pointing at the current details.
        TGArrayDettagliMenu(miIndiceListBox) = TGDettagliMenu

        If SOLVILIN.TGLingua = "IT" Then
            TGVociMenuLettura(TGMenu(miIndiceListBox).Items.Count - 1) = psVoce
        End If

        ' The list is resized to its items after each add.
        SOLVILIN.HeightAutofitListBox(TGMenu(miIndiceListBox))

        SOLVILIN.WidthAutofitListBox(TGMenu(miIndiceListBox))

    End Sub

    ''' <summary>
    ''' e.CurrentValue is the state before the change. Checked therefore announces "escluso" and
    ''' Unchecked announces "selezionato". Sound or speech errors are skipped.
    ''' </summary>
    Private Sub MenuItemCheck(sender As Object, e As ItemCheckEventArgs)
        On Error Resume Next

        If Not mbNoSuono Then
            My.Computer.Audio.Play(SOLVILIN.PathPrincipale() & "\Suoni\SelezionaVoce.wav", Microsoft.VisualBasic.AudioPlayMode.WaitToComplete)
        End If

        If e.CurrentValue = CheckState.Checked Then

            SOLVILIN.TGSintesiVocale.Leggi(TGStringhe.Traduzioni("escluso"), "", "", 0, 0, True)
        End If

        If e.CurrentValue = CheckState.Unchecked Then

            SOLVILIN.TGSintesiVocale.Leggi(TGStringhe.Traduzioni("selezionato"), "", "", 0, 0, True)
        End If

    End Sub


    ''' <summary>
    ''' Every key first stops any speech in progress. Up at the first item or Down at the last item
    ''' only marks a wrap here, and Right and Left mark a selection adjustment and silence reading
    ''' until key-up.
    ''' </summary>
    Private Sub MenuKeyDown(sender As Object, e As System.Windows.Forms.KeyEventArgs)

        SOLVILIN.TGSintesiVocale.Interrompi()
        mbMenuTornaIndietro = False
        mbMenuVaiAvanti = False

        Select Case e.KeyCode
            Case Keys.Up

                If TGMenu(miIndiceListBox).SelectedIndex = 0 Then
                    mbSelezionaUltimoMenu = True
                End If

            Case Keys.Down
                If TGMenu(miIndiceListBox).SelectedIndex = TGMenu(miIndiceListBox).Items.Count - 1 Then
                    mbSelezionaPrimoMenu = True
                End If

            Case Keys.Right

                mbMenuTornaIndietro = True
                mbNonLeggere = True


            Case Keys.Left
                mbMenuVaiAvanti = True
                mbNonLeggere = True

        End Select

    End Sub

    ''' <summary>
    ''' Completes key actions on release. A marked wrap plays the cycle sound and jumps to the last
    ''' or first item. Right and Left turn reading back on, F1 speaks the item's details, Shift
    ''' re-reads the item and Ctrl re-reads the menu.
    ''' </summary>
    Public Sub MenuKeyUp(sender As Object, e As System.Windows.Forms.KeyEventArgs)

        mbMenuTornaIndietro = False
        mbMenuVaiAvanti = False

        Select Case e.KeyCode

            Case Keys.Up

                If mbSelezionaUltimoMenu Then

                    My.Computer.Audio.Play(SOLVILIN.PathPrincipale() & "\Suoni\MenuCiclo.wav", Microsoft.VisualBasic.AudioPlayMode.WaitToComplete)


                    mbSelezionaUltimoMenu = False
                    TGMenu(miIndiceListBox).SetSelected(TGMenu(miIndiceListBox).Items.Count - 1, True)

                End If

            Case Keys.Down

                If mbSelezionaPrimoMenu Then

                    My.Computer.Audio.Play(SOLVILIN.PathPrincipale() & "\Suoni\MenuCiclo.wav", Microsoft.VisualBasic.AudioPlayMode.WaitToComplete)


                    mbSelezionaPrimoMenu = False
                    TGMenu(miIndiceListBox).SetSelected(0, True)

                End If

            Case Keys.Right

                mbNonLeggere = False

            Case Keys.Left

                mbNonLeggere = False

            Case Keys.F4

                Exit Sub

            Case Keys.F1


                ' Details stored at add time win. If the entry is blank, DETTAGLI plus the
                ' language code is read from VOCI by item id, with the marker replaced by
                ' msExtraDettaglio. A missing or blank row speaks the "nessundettaglio" text.
                Dim maDett() As String

                maDett = TGArrayDettagliMenu(miIndiceListBox)

                If Trim(maDett(TGMenu(miIndiceListBox).SelectedIndex)) <> "" Then

                    SOLVILIN.TGSintesiVocale.Leggi(maDett(TGMenu(miIndiceListBox).SelectedIndex), TGStringhe.ParoleSpeciali(maDett(TGMenu(miIndiceListBox).SelectedIndex)), "", 0, 0, True)

                Else

                    Dim moDataSet As New DataSet
                    Dim moDataBase As New DataBase
                    Dim msSelect As String
                    moDataBase.ApriConnessione(SOLVILIN.PathPrincipale() & "\DataBase\" & msNomePlugin & ".mdb")
                    msSelect = "Select DETTAGLI" & SOLVILIN.TGLingua & " From VOCI" & " Where IDVOCE='" & Replace(TGVociMenu(TGMenu(miIndiceListBox).SelectedIndex).ToString, "'", "''") & "'"
                    moDataSet = moDataBase.Query(msSelect, "Voci")

                    If moDataSet.Tables("Voci").Rows.Count > 0 Then
                        If Trim(TGStringhe.ParoleSpeciali(moDataSet.Tables("Voci").Rows(0)(0).ToString)) <> "" Then
                            SOLVILIN.TGSintesiVocale.Leggi(Replace(moDataSet.Tables("Voci").Rows(0)(0).ToString, "###EXTRADETTAGLIO###", msExtraDettaglio), TGStringhe.ParoleSpeciali(Replace(moDataSet.Tables("Voci").Rows(0)(0).ToString, "###EXTRADETTAGLIO###", msExtraDettaglio)), "", 0, 0, True)
                        Else
                            SOLVILIN.TGSintesiVocale.Leggi(TGStringhe.Traduzioni("nessundettaglio"), "", "", 0, 0, True)
                        End If
                    Else
                        SOLVILIN.TGSintesiVocale.Leggi(TGStringhe.Traduzioni("nessundettaglio"), "", "", 0, 0, True)
                    End If
                    moDataBase.ChiudiConnessione()

                End If

            Case Keys.ShiftKey

                msMemVoce = ""
                LeggiVoceMenu()

            Case Keys.ControlKey

                msMemVoce = ""
                LeggiMenu()


        End Select

    End Sub

    ''' <summary>
    ''' Reads the newly selected item, after first applying the adjustment marked by Right or Left.
    ''' </summary>
    Private Sub MenuSelectedIndexChanged(sender As Object, e As EventArgs)

        Dim msLeggiVoce As String
        Dim msOggetto As String
        Dim moCheckedMenu As CheckedListBox

        If mbNoSelectedIndexChanged Then

            Exit Sub
        End If


        ' Right moves the selection back one place, staying at 0, and Left moves it forward one.
        ' The nested SelectedIndexChanged this raises finds the flag already cleared and stays
        ' silent, since mbNonLeggere is still set.
        If mbMenuTornaIndietro Then
            mbMenuTornaIndietro = False

            If TGMenu(miIndiceListBox).SelectedIndex = 0 Then
                Me.TGMenu(miIndiceListBox).SetSelected(0, True)
            Else

                Me.TGMenu(miIndiceListBox).SetSelected(TGMenu(miIndiceListBox).SelectedIndex - 1, True)
            End If

        End If

        If mbMenuVaiAvanti Then
            mbMenuVaiAvanti = False

            Me.TGMenu(miIndiceListBox).SetSelected(TGMenu(miIndiceListBox).SelectedIndex + 1, True)

        End If

        ' A checked list is recognised by its type name. If the item is checked, the check sound
        ' and "selezionato" come first and the code waits for them to finish.
        If InStr(TGMenu(miIndiceListBox).GetType.ToString, "Checked") Then

            moCheckedMenu = TGMenu(miIndiceListBox)

            If moCheckedMenu.GetItemCheckState(TGMenu(miIndiceListBox).SelectedIndex) = CheckState.Checked Then

                My.Computer.Audio.Play(SOLVILIN.PathPrincipale() & "\Suoni\SelezionaVoce.wav", Microsoft.VisualBasic.AudioPlayMode.WaitToComplete)


                SOLVILIN.TGSintesiVocale.Leggi(TGStringhe.Traduzioni("selezionato"), "", "", 0, 0, True)

                Do
                    Application.DoEvents()

                Loop Until SOLVILIN.TGSintesiVocale.WaitUntilDone(10)

            End If

        End If

        If SOLVILIN.TGLingua = "IT" Then
            msLeggiVoce = TGStringhe.ParoleSpeciali(TGVociMenuLettura(TGMenu(miIndiceListBox).SelectedIndex))
        End If

        msOggetto = TGMenu(miIndiceListBox).SelectedItem

        ' With more than one item, an item equal to the last one spoken is skipped. In a one-item
        ' menu it is read again.
        If msOggetto = msMemVoce And TGMenu(miIndiceListBox).Items.Count > 1 Then
            Exit Sub

        End If
        If Not mbNonLeggere Then
            If mbMostraCursore Then
                mbMostraCursore = False
                SOLVILIN.TGSintesiVocale.Leggi(msOggetto, msLeggiVoce, msOggetto, 1, 1, True)
            Else
                SOLVILIN.TGSintesiVocale.Leggi(msOggetto, msLeggiVoce, "", 0, 0, True)
            End If
            msMemVoce = msOggetto
        End If

    End Sub

    ''' <summary>
    ''' Finds the first item whose id is psIdVoce and rewrites its text, its Italian reading and,
    ''' unless "#NOCHANGE#" is passed, its detail. An unknown id changes nothing. Selection events
    ''' are suppressed during the rewrite. LeggiVoceMenu afterwards only speaks if the shown text
    ''' differs from the last one read.
    ''' </summary>
    Public Sub ModificaVoceMenu(psIdVoce As String, psNuovaVoce As String, Optional psNuovoDettaglio As String = "", Optional pbNoLeggi As Boolean = False)

        For ll_i = 0 To TGMenu(miIndiceListBox).Items.Count - 1
            If TGVociMenu(ll_i) = psIdVoce Then

                mbNoSelectedIndexChanged = True

                If SOLVILIN.TGLingua = "IT" Then
                    TGMenu(miIndiceListBox).Items(ll_i) = TGStringhe.EliminaAccenti(psNuovaVoce)
                Else
                    TGMenu(miIndiceListBox).Items(ll_i) = psNuovaVoce
                End If

                If SOLVILIN.TGLingua = "IT" Then
                    TGVociMenuLettura(ll_i) = psNuovaVoce
                End If

                If psNuovoDettaglio <> "#NOCHANGE#" Then
                    TGDettagliMenu(ll_i) = psNuovoDettaglio
                End If

                mbNoSelectedIndexChanged = False
                Exit For
            End If
        Next

        SOLVILIN.HeightAutofitListBox(TGMenu(miIndiceListBox))
        SOLVILIN.WidthAutofitListBox(TGMenu(miIndiceListBox))

        If Not pbNoLeggi Then
            LeggiVoceMenu()
        End If
    End Sub

    Public Sub EliminaVoceMenu(psVoce As String)

        ' Removes the first item whose displayed text equals psVoce. In Italian that text has its
        ' accents stripped. The ids, readings and details of the items after it move up one place,
        ' so they stay in line with the items.
        Dim liVoce As Integer = TGMenu(miIndiceListBox).Items.IndexOf(psVoce)
        If liVoce >= 0 Then
            TGMenu(miIndiceListBox).Items.RemoveAt(liVoce)
            ' The copy length is UBound - liVoce, which shifts every later slot down by one and
            ' leaves the last slot unchanged. Example: upper bound 5 and removal at 2 copy slots
            ' 3, 4 and 5 into 2, 3 and 4.
            Array.Copy(TGVociMenu, liVoce + 1, TGVociMenu, liVoce, UBound(TGVociMenu) - liVoce)
            Array.Copy(TGDettagliMenu, liVoce + 1, TGDettagliMenu, liVoce, UBound(TGDettagliMenu) - liVoce)
            If SOLVILIN.TGLingua = "IT" Then
                Array.Copy(TGVociMenuLettura, liVoce + 1, TGVociMenuLettura, liVoce, UBound(TGVociMenuLettura) - liVoce)
            End If
        End If

        SOLVILIN.HeightAutofitListBox(TGMenu(miIndiceListBox))
        SOLVILIN.WidthAutofitListBox(TGMenu(miIndiceListBox))

    End Sub

    ''' <summary>
    ''' Only the items are cleared. The parallel arrays keep their values until AggiungiVoceMenu
    ''' overwrites them by position.
    ''' </summary>
    Public Sub CancellaVociMenu()

        TGMenu(miIndiceListBox).Items.Clear()

        SOLVILIN.HeightAutofitListBox(TGMenu(miIndiceListBox))
        SOLVILIN.WidthAutofitListBox(TGMenu(miIndiceListBox))

    End Sub


    ''' <summary>
    ''' Reading on activation is left to the timer tick, not done inside the event.
    ''' </summary>
    Private Sub Menu_Activated(sender As Object, e As EventArgs) Handles Me.Activated

        Me.tmrMenuActivated.Enabled = True

    End Sub


    Private Sub Menu_BindingContextChanged(sender As Object, e As EventArgs) Handles Me.BindingContextChanged

        LeggiMenu()

        Do
            Application.DoEvents()
        Loop Until SOLVILIN.TGSintesiVocale.WaitUntilDone(10)

        LeggiVoceMenu()


    End Sub

    ''' <summary>
    ''' Resets the level index so the first CreaMenu creates level 0.
    ''' </summary>
    Private Sub Form_HandleCreated(sender As Object, e As EventArgs) Handles Me.HandleCreated
        miIndiceListBox = -1
        Me.BackColor = SOLVILIN.ConvertiColore(SOLVILIN.TGColoreDelloSfondo)

    End Sub

    ''' <summary>
    ''' Two specific message and parameter pairs are returned without calling the base handler, so
    ''' the form never processes them. All other messages pass through.
    ''' </summary>
    Protected Overrides Sub WndProc(ByRef m As Message)
        If (m.Msg = &H112 AndAlso m.WParam.ToInt32() = &HF060) Then
            Return
        End If
        If (m.Msg = &HA1 AndAlso m.WParam.ToInt32() = 2) Then
            Return
        End If
        MyBase.WndProc(m)
    End Sub



    Private Sub Menu_Load(sender As Object, e As EventArgs) Handles MyBase.Load

        ' The form starts above the visible screen area.
        Me.Top = -1000

    End Sub

    ''' <summary>
    ''' Speaks the top menu's title and item count with the same wording as ChiamaMenu, without
    ''' touching the selection. It uses UBound(TGMenu) for the top level. Errors, such as having no
    ''' menu yet, are skipped.
    ''' </summary>
    Public Sub LeggiMenu()
        On Error Resume Next
        Dim msLeggiMenu As String
        Dim msLeggi As String
        Dim msNumeroVoci As String
        Dim msTestoALettura As String

        If TGMenu(miIndiceListBox).Tag <> "principale" Then
            msLeggiMenu = TGStringhe.Traduzioni("menu") & ": "
        End If

        If TGMenu(UBound(TGMenu)).Items.Count = 1 Then
            msNumeroVoci = TGStringhe.Traduzioni("unavoce") & "."
        Else
            msNumeroVoci = TGMenu(UBound(TGMenu)).Items.Count & " " & TGStringhe.Traduzioni("voci") & "."
        End If


        If SOLVILIN.TGLingua = "IT" Then
            msTestoALettura = TGStringhe.ParoleSpeciali(Replace(msLeggiMenu, ".", ",") & TGNomeMenu(UBound(TGMenu)).Tag & ", " & msNumeroVoci)
        Else
            msTestoALettura = Replace(msLeggiMenu, ".", ",") & TGNomeMenu(UBound(TGMenu)).Text & ", " & msNumeroVoci
        End If

        msLeggi = msLeggiMenu & TGNomeMenu(UBound(TGMenu)).Text & ". " & msNumeroVoci

        SOLVILIN.TGSintesiVocale.Leggi(msLeggi, msTestoALettura, "", 0, 0, True)

    End Sub

    ''' <summary>
    ''' Speaks the selected item only when its text differs from msMemVoce, and always records it.
    ''' In Italian the spoken form comes from TGVociMenuLettura through ParoleSpeciali. On Error
    ''' Resume Next also covers a missing selection.
    ''' </summary>
    Public Sub LeggiVoceMenu()
        Dim msLeggi As String
        Dim msSelected As String

        msLeggi = ""
        If SOLVILIN.TGLingua = "IT" Then
            On Error Resume Next

            msLeggi = TGStringhe.ParoleSpeciali(TGVociMenuLettura(TGMenu(miIndiceListBox).SelectedIndex))

        End If

        msSelected = TGMenu(miIndiceListBox).SelectedItem

        If msMemVoce <> msSelected Then
            If mbMostraCursore Then
                SOLVILIN.TGSintesiVocale.Leggi(msSelected, msLeggi, msSelected, 1, 1, True)
            Else
                SOLVILIN.TGSintesiVocale.Leggi(msSelected, msLeggi, "", 0, 0, True)
            End If

        End If

        msMemVoce = msSelected

    End Sub

    ''' <summary>
    ''' One-shot. If speech is still busy after 10 ms the tick gives up, otherwise it reads the
    ''' menu, waits, then reads the item.
    ''' </summary>
    Private Sub tmrMenuActivated_Tick(sender As Object, e As EventArgs) Handles tmrMenuActivated.Tick

        Me.tmrMenuActivated.Enabled = False

        If Not SOLVILIN.TGSintesiVocale.WaitUntilDone(10) Then

            Exit Sub

        End If

        LeggiMenu()

        Do
            Application.DoEvents()
        Loop Until SOLVILIN.TGSintesiVocale.WaitUntilDone(10)

        LeggiVoceMenu()

    End Sub

    ''' <summary>
    ''' Collects the ids of the checked items, in the order of CheckedIndices. With none checked,
    ''' ReDim to -1 leaves an empty array.
    ''' </summary>
    Public Sub CaricaMenuChecked(poMenu As ListBox)

        Dim moMenuChecked As CheckedListBox
        Dim i As Integer

        moMenuChecked = poMenu
        ReDim TGVociMenuSelezionate(moMenuChecked.CheckedItems.Count - 1)
        For i = 0 To moMenuChecked.CheckedItems.Count - 1
            TGVociMenuSelezionate(i) = TGVociMenu(moMenuChecked.CheckedIndices(i)).ToString
        Next

    End Sub

    ''' <summary>
    ''' Unlike CreaMenu, this also accepts a blank value.
    ''' </summary>
    Public Sub ReplaceDettaglioExtra(psExtraDettaglio As String)
        msExtraDettaglio = psExtraDettaglio
    End Sub

End Class
