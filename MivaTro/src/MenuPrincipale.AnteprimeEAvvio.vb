Partial Public Class MenuPrincipale
    Inherits SOLVILIN.Form

#Region " Gestione Menu "


    ''' <summary>
    ''' Reads the selection of the last list of the current window, the menu being browsed. While
    ''' mbMenuConfigurazioneSchermoEnter is false, the call applies nothing and only sets the flag.
    ''' So the first selection change after the flag is cleared is skipped, and later changes take
    ''' effect.
    ''' </summary>
    Private Sub MenuSelectedIndexChangedGrandezzaDelleLettereIngranditore()

        Dim lasLinee() As String

        If mbMenuConfigurazioneSchermoEnter Then

            ' The selected item's value is split on "|" and only its second field is used. For
            ' example, a value "x|18" passes "18" as the magnifier text size.
            lasLinee = Split(moForm(miIndiceFormCorrente).TGVociMenu(moForm(miIndiceFormCorrente).TGMenu(UBound(moForm(miIndiceFormCorrente).TGMenu)).SelectedIndex).ToString, "|")
            moForm(miIndiceFormCorrente).SOLVILIN.TGSintesiVocale.ing.GrandezzaCaratteri(lasLinee(1))
            ' After the size is applied, the translated confirmation is spoken through the current
            ' window's speech object.
            moForm(miIndiceFormCorrente).SOLVILIN.TGSintesiVocale.Scrivi(TGStringhe.Traduzioni("dimensionedeltestoselezionato"), "", "", 0, 0, True)

        Else
            mbMenuConfigurazioneSchermoEnter = True
        End If

    End Sub

    ''' <summary>
    ''' Applies the chosen point size to every list in every window, then resizes the layout and
    ''' speaks the chosen size.
    ''' </summary>
    Private Sub MenuSelectedIndexChangedGrandezzaOrdinari()

        ' A Static local keeps its value between calls. It stops ResizeOggetti from starting again
        ' inside itself, for example when its SetSelected calls raise this handler once more.
        Static lbResizeInCorso As Boolean
        Dim x As Integer
        Dim i As Integer
        Dim lasLinee() As String

        ' MenuKeyDownGrandezzaOrdinari sets this flag on Left or Right, so moving between columns
        ' does not change the font size.
        If mbNoSelectChangeGrandezzaOrdinari Then Exit Sub

        If mbMenuConfigurazioneSchermoEnter Then

            ' Autofitting changes the list widths, so the columns must be placed side by side
            ' again once in ResizeOggetti.
            mbAggiornaLeftMenu = True

            lasLinee = Split(moForm(miIndiceFormCorrente).TGVociMenu(moForm(miIndiceFormCorrente).TGMenu(UBound(moForm(miIndiceFormCorrente).TGMenu)).SelectedIndex).ToString, "|")

            ' This makes ResizeOggetti refit each list to its new font and set the current
            ' selections again, and then it clears the flag.
            mbHeightAutofit = True
            For x = 0 To UBound(moForm)
                For i = 0 To UBound(moForm(x).TGMenu)
                    ' A new Font is built for each list. The second field of the selected value is
                    ' read as the size in points, for example "12" gives 12pt.
                    moForm(x).TGMenu(i).Font = New Font("Microsoft Sans Serif", CSng(lasLinee(1)), FontStyle.Regular, GraphicsUnit.Point, CType(0, Byte))
                Next
            Next

            If Not lbResizeInCorso Then
                lbResizeInCorso = True
                ResizeOggetti()
            End If
            lbResizeInCorso = False

            ' The size text itself is spoken, for example "12".
            moForm(miIndiceFormCorrente).SOLVILIN.TGSintesiVocale.Scrivi(lasLinee(1), "", "", 0, 0, True)


        Else
            mbMenuConfigurazioneSchermoEnter = True
        End If

    End Sub

    Private Sub MenuKeyDownGrandezzaOrdinari(ByVal sender As System.Object, ByVal e As System.Windows.Forms.KeyEventArgs)
        ' The flag is true only for Left or Right and false for any other key. It holds until the
        ' next key down.
        mbNoSelectChangeGrandezzaOrdinari = (e.KeyCode = Keys.Left Or e.KeyCode = Keys.Right)
    End Sub

    Private Sub MenuSelectedIndexChangedVolume()
        Dim lbtVolume As Byte

        ' The index is shifted to start at 1 and scaled by 5. So index 0 gives volume 5 and index
        ' 19 gives 100. With no selection, index -1 gives 0.
        lbtVolume = CType(moForm(miIndiceFormCorrente).TGMenu(UBound(moForm(miIndiceFormCorrente).TGMenu)).SelectedIndex + 1, Byte)
        moForm(miIndiceFormCorrente).SOLVILIN.TGSintesiVocale.setVolume(lbtVolume * 5)
    End Sub


    Private Sub MenuSelectedIndexChangedVelocita()
        Dim lbtVelocita As Byte

        ' The index is shifted to start at 1 and then moved down by 11, so the range is centred on
        ' zero. For example, index 0 gives -10, index 10 gives 0 and index 20 gives 10.
        lbtVelocita = CType(moForm(miIndiceFormCorrente).TGMenu(UBound(moForm(miIndiceFormCorrente).TGMenu)).SelectedIndex + 1, Byte)

        moForm(miIndiceFormCorrente).SOLVILIN.TGSintesiVocale.setVelocita(lbtVelocita - 11)
    End Sub


    Private Sub MenuSelectedIndexChangedColoreDelleLettereIngranditore()

        Dim lasLinee() As String

        If mbMenuConfigurazioneSchermoEnter Then

            lasLinee = Split(moForm(miIndiceFormCorrente).TGVociMenu(moForm(miIndiceFormCorrente).TGMenu(UBound(moForm(miIndiceFormCorrente).TGMenu)).SelectedIndex).ToString, "|")
            ' The second field of the item value is turned into a colour by ConvertiColore and
            ' applied to the magnifier text.
            moForm(miIndiceFormCorrente).SOLVILIN.TGSintesiVocale.ing.ColoreCaratteri(SOLVILIN.ConvertiColore(lasLinee(1)))

        Else
            mbMenuConfigurazioneSchermoEnter = True
        End If

    End Sub


    Private Sub MenuSelectedIndexChangedColoreDelleLettereOrdinari()

        Dim x As Integer
        Dim i As Integer
        Dim lasLinee() As String

        If mbMenuConfigurazioneSchermoEnter Then

            lasLinee = Split(moForm(miIndiceFormCorrente).TGVociMenu(moForm(miIndiceFormCorrente).TGMenu(UBound(moForm(miIndiceFormCorrente).TGMenu)).SelectedIndex).ToString, "|")



            ' The text colour goes to every list of every open window, not only the current one,
            ' so all windows stay alike.
            For x = 0 To UBound(moForm)
                For i = 0 To UBound(moForm(x).TGMenu)
                    moForm(x).TGMenu(i).ForeColor = SOLVILIN.ConvertiColore(lasLinee(1))
                Next
            Next

        Else
            mbMenuConfigurazioneSchermoEnter = True
        End If

    End Sub

    Private Sub MenuSelectedIndexChangedColoreDelloSfondoIngranditore()
        Dim lasLinee() As String

        If mbMenuConfigurazioneSchermoEnter Then

            lasLinee = Split(moForm(miIndiceFormCorrente).TGVociMenu(moForm(miIndiceFormCorrente).TGMenu(UBound(moForm(miIndiceFormCorrente).TGMenu)).SelectedIndex).ToString, "|")
            ' Same pattern as the text colour, but it sets the magnifier background.
            moForm(miIndiceFormCorrente).SOLVILIN.TGSintesiVocale.ing.ColoreSfondo(SOLVILIN.ConvertiColore(lasLinee(1)))

        Else
            mbMenuConfigurazioneSchermoEnter = True
        End If
    End Sub

    Private Sub MenuSelectedIndexChangedColoreDelloSfondoOrdinari()

        Dim x As Integer
        Dim i As Integer
        Dim lasLinee() As String

        If mbMenuConfigurazioneSchermoEnter Then

            lasLinee = Split(moForm(miIndiceFormCorrente).TGVociMenu(moForm(miIndiceFormCorrente).TGMenu(UBound(moForm(miIndiceFormCorrente).TGMenu)).SelectedIndex).ToString, "|")


            ' This sets the background of every list in every window. The window backgrounds are
            ' handled by MenuSelectedIndexChangedColoreDelloSfondo.
            For x = 0 To UBound(moForm)
                For i = 0 To UBound(moForm(x).TGMenu)
                    moForm(x).TGMenu(i).BackColor = SOLVILIN.ConvertiColore(lasLinee(1))
                Next
            Next

        Else
            mbMenuConfigurazioneSchermoEnter = True
        End If

    End Sub


    Private Sub MenuSelectedIndexChangedColoreDelloSfondo()

        Dim i As Integer
        Dim x As Integer
        Dim lasLinee() As String

        If mbMenuConfigurazioneSchermoEnter Then

            lasLinee = Split(moForm(miIndiceFormCorrente).TGVociMenu(moForm(miIndiceFormCorrente).TGMenu(UBound(moForm(miIndiceFormCorrente).TGMenu)).SelectedIndex).ToString, "|")

            ' This colours each window and each menu name label in every window. The lists keep
            ' their own background.
            For i = 0 To UBound(moForm)

                moForm(i).BackColor = SOLVILIN.ConvertiColore(lasLinee(1))

                For x = 0 To UBound(moForm(i).TGNomeMenu)
                    moForm(i).TGNomeMenu(x).BackColor = SOLVILIN.ConvertiColore(lasLinee(1))
                Next

            Next


        Else
            mbMenuConfigurazioneSchermoEnter = True
        End If

    End Sub

    Private Sub MenuSelectedIndexChangedColoreDelCursoreIngranditore()

        Dim lasLinee() As String

        If mbMenuConfigurazioneSchermoEnter Then

            lasLinee = Split(moForm(miIndiceFormCorrente).TGVociMenu(moForm(miIndiceFormCorrente).TGMenu(UBound(moForm(miIndiceFormCorrente).TGMenu)).SelectedIndex).ToString, "|")
            ' The current window is marked to show its cursor, so the new cursor colour can be
            ' seen.
            moForm(miIndiceFormCorrente).mbMostraCursore = True
            moForm(miIndiceFormCorrente).SOLVILIN.TGSintesiVocale.ing.ColoreCursore(SOLVILIN.ConvertiColore(lasLinee(1)))

        Else
            mbMenuConfigurazioneSchermoEnter = True
        End If

    End Sub

#End Region

    Private Sub MenuPrincipale_Disposed(sender As Object, e As EventArgs) Handles Me.Disposed
        ' The window is repainted first. The exit sound then plays with WaitToComplete, so
        ' disposal waits until the sound ends.
        Me.Refresh()
        My.Computer.Audio.Play(Me.SOLVILIN.PathPrincipale + "\Suoni\TGEsce.wav", AudioPlayMode.WaitToComplete)
    End Sub

    ''' <summary>
    ''' Sets up the update check and the magnifier area when the window handle is created.
    ''' </summary>
    Private Sub MenuPrincipale_HandleCreated(sender As Object, e As EventArgs) Handles Me.HandleCreated
        Dim lrRequest As System.Net.WebRequest
        Dim lrResponse As System.Net.WebResponse
        Dim i As Integer

        lrRequest = System.Net.WebRequest.Create("http://www.tgaggiornamenti.example/MivaTro/MivaTro.exe")

#Region " Cancella file update "

        ' A pending _TGUpdate.exe replaces the current TGUpdate.exe. The old file is deleted and
        ' the new one is renamed to its name.
        If IO.File.Exists(Application.StartupPath & "\_TGUpdate.exe") Then
            IO.File.Delete(Application.StartupPath & "\TGUpdate.exe")
            My.Computer.FileSystem.RenameFile(Application.StartupPath & "\_TGUpdate.exe", "TGUpdate.exe")
        End If

#End Region

        ' PER LE DATE NEL WEBSERVER<->SO

        On Error Resume Next
        ' From here on, run-time errors in this procedure are skipped. So with no connection the
        ' remote date stays unset and startup goes on.
        lrResponse = lrRequest.GetResponse

        ' The headers are scanned by index for Last-Modified. Its text is kept as the remote
        ' executable's date, to be compared with the local file's last write time.
        For i = 0 To lrResponse.Headers.Count - 1
            If lrResponse.Headers.Keys(i) = "Last-Modified" Then
                mdtDataRemoteExe = lrResponse.Headers(i)
                Exit For
            End If
        Next
        lrResponse.Close()

        mdtDataLocalExe = System.IO.File.GetLastWriteTime(Me.SOLVILIN.PathPrincipale + "\MivaTro.exe")

        ' The splitter and the magnifier picture box are docked to the same configured side, so
        ' the magnifier sits beside the menu windows.
        splSeparatore.Dock = Me.SOLVILIN.TGPosizioneIngranditore
        moPictureBoxIngranditore.BackColor = Me.SOLVILIN.ConvertiColore(Me.SOLVILIN.TGColoreDelloSfondoIngranditore)
        moPictureBoxIngranditore.Dock = Me.SOLVILIN.TGPosizioneIngranditore
        Me.Controls.Add(moPictureBoxIngranditore)

        If Me.SOLVILIN.TGIngranditoreDisattivato Then
            ' A height of 0 hides the magnifier area but keeps the control in the form.
            moPictureBoxIngranditore.Height = 0
        Else
            moPictureBoxIngranditore.Height = Me.SOLVILIN.TGHeightIngranditore
        End If

        ' The magnifier spans the full screen width, and so does the speech magnifier control of
        ' the current window.
        moPictureBoxIngranditore.Width = My.Computer.Screen.Bounds.Size.Width

        On Error Resume Next
        moForm(miIndiceFormCorrente).SOLVILIN.TGSintesiVocale.ing.Width = My.Computer.Screen.Bounds.Size.Width

    End Sub

    Private Sub MenuPrincipale_HandleDestroyed(sender As Object, e As EventArgs) Handles Me.HandleDestroyed
        Dim lsComando As String

        ' eseguiamo l'Update se richiesto
        If IO.File.Exists(Application.StartupPath & "\_MivaTro.exe") Then

            lsComando = ""
            If mbRiavviaPerUpdate Then lsComando = "yes"

            System.Diagnostics.Process.Start(Application.StartupPath & "\TGUpdate.exe", lsComando)

        End If
    End Sub

    ''' <summary>
    ''' Brings an older database up to date by creating missing tables. Only "Impostazioni" has
    ''' steps; any other name just opens and closes the connection.
    ''' </summary>
    Private Sub ControllaUpdateDataBase(ByVal psDataBase As String)

        Dim ldsRS As New DataSet
        Dim lsSQL As String
        Dim lsCreateTable As String

        TGDataBase.ApriConnessione(Me.SOLVILIN.PathPrincipale + "\DataBase\" & psDataBase & ".mdb")

        Select Case psDataBase

            Case "Impostazioni"

                ' The count of MSysObjects rows with TYPE=1 and this name is 0 when the table does
                ' not exist yet. So each table is created at most once, and running this again
                ' changes nothing.
                lsSQL = "Select COUNT(*) From MSYSOBJECTS Where TYPE=1 And NAME='YoutubeListe'"
                ldsRS = TGDataBase.Query(lsSQL, "MSysObjects")
                If ldsRS.Tables("MSysObjects").Rows(0)(0) = 0 Then
                    lsCreateTable = "Create Table YoutubeListe(Indice autoincrement primary Key,NomeLista Memo Not Null)"
                    TGDataBase.Command(lsCreateTable)
                End If

                ' YoutubeListeVideo is checked after YoutubeListe because its foreign key refers
                ' to YoutubeListe. With ON DELETE CASCADE, deleting a list also deletes its
                ' videos.
                lsSQL = "Select COUNT(*) From MSYSOBJECTS Where TYPE=1 And NAME='YoutubeListeVideo'"
                ldsRS = TGDataBase.Query(lsSQL, "MSysObjects")
                If ldsRS.Tables("MSysObjects").Rows(0)(0) = 0 Then
                    lsCreateTable = "Create Table YoutubeListeVideo(Indice autoincrement primary Key,IDLista Long Not Null,IdVideo Text(15) Not Null,Titolo Text(255) Not Null,Durata Short Not Null,NrOrdine Long Not Null,CONSTRAINT fk_liste FOREIGN KEY (IDLista) REFERENCES YoutubeListe (Indice) ON DELETE CASCADE)"
                    TGDataBase.Command(lsCreateTable)
                End If

        End Select

        TGDataBase.ChiudiConnessione()

    End Sub


    ''' <summary>
    ''' Plays the entry sound and blocks until it ends. It then makes sure the selection sound and
    ''' the database tables exist, opens the first menu window and wires its events and magnifier.
    ''' </summary>
    Private Sub MenuPrincipale_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        Me.Refresh()
        My.Computer.Audio.Play(Me.SOLVILIN.PathPrincipale & "\Suoni\TGEntra.wav", AudioPlayMode.WaitToComplete)
        Dim ldsRS As DataSet
        Dim i As Integer
        Dim lsQuery As String
        Dim lsIdMenu As String

        ' The selection sound is downloaded only when the network is up and the file is missing.
        ' Progress is shown in the magnifier picture box.
        If My.Computer.Network.IsAvailable Then
            Dim loInternet As New SOLVILIN.Internet

            If Not System.IO.File.Exists(Application.StartupPath + "\Suoni\SelezionaVoce.wav") Then
                loInternet.DownloadFile("http://www.tgaggiornamenti.example/MivaTro/Suoni/SelezionaVoce.wav", Application.StartupPath + "\Suoni\SelezionaVoce.wav", moPictureBoxIngranditore, True, False)
            End If
        End If

        ControllaUpdateDataBase("Impostazioni")

        ldsRS = New DataSet

        Me.BackColor = Me.SOLVILIN.ConvertiColore(Me.SOLVILIN.TGColoreDelloSfondoIngranditore)
        splSeparatore.BackColor = Color.LightGray
        AddHandler Me.GotFocus, AddressOf IngranditoreGotFocus

        ' The first window goes at index miIndiceForm. ReDim Preserve grows moForm to that size
        ' and keeps any existing entries.
        miIndiceFormCorrente = miIndiceForm

        ReDim Preserve moForm(miIndiceFormCorrente)
        moForm(miIndiceFormCorrente) = New SOLVILIN.Menu
        moForm(miIndiceFormCorrente).MdiParent = Me
        moForm(miIndiceFormCorrente).Show()

        TGDataBase.ApriConnessione(Me.SOLVILIN.PathPrincipale + "\DataBase\MenuPrincipale.mdb")

        ' The description column is picked by the language suffix; for example, TGLingua "IT"
        ' reads DESCRIZIONEIT. At least one MENU row with NRORDINE=1 must exist, because row 0 is
        ' read directly.
        lsQuery = "Select IDMENU, DESCRIZIONE" & SOLVILIN.TGLingua & " From MENU Where NRORDINE=1"
        ldsRS = TGDataBase.Query(lsQuery, "Menu")

        lsIdMenu = ldsRS.Tables("Menu").Rows(0)(0).ToString
        If SOLVILIN.TGLingua = "IT" Then
            ' For Italian, accents are removed from the window title.
            moForm(miIndiceFormCorrente).Text = TGStringhe.EliminaAccenti(TGStringhe.Traduzioni("menu"))
        Else
            moForm(miIndiceFormCorrente).Text = TGStringhe.Traduzioni("menu")
        End If


        moForm(miIndiceFormCorrente).CreaMenu(lsIdMenu, ldsRS.Tables("Menu").Rows(0)(1).ToString, "MenuPrincipale", False, "")

        ' Single quotes in the menu id are doubled for the SQL literal. The items come in NrOrdine
        ' order, with VOCE as the text and IDVOCE as the value.
        lsQuery = "Select IDVOCE, VOCE" & SOLVILIN.TGLingua & " From VOCI Where IDMENU='" & Replace(ldsRS.Tables("Menu").Rows(0)(0).ToString, "'", "''") & "' Order By NrOrdine Asc"

        ldsRS = TGDataBase.Query(lsQuery, "Voci")

        For i = 0 To ldsRS.Tables("Voci").Rows.Count - 1
            moForm(miIndiceFormCorrente).AggiungiVoceMenu(ldsRS.Tables("Voci").Rows(i)(1).ToString, ldsRS.Tables("Voci").Rows(i)(0).ToString, "", Nothing, False)
        Next

        TGDataBase.ChiudiConnessione()

        ' CreaMenu has just added the menu as the last list, so the key and mouse handlers go on
        ' that list.
        AddHandler moForm(miIndiceFormCorrente).TGMenu(UBound(moForm(miIndiceFormCorrente).TGMenu)).KeyUp, AddressOf MenuKeyUp
        AddHandler moForm(miIndiceFormCorrente).Activated, AddressOf FormActivated
        AddHandler moForm(miIndiceFormCorrente).LostFocus, AddressOf FormLostFocus
        AddHandler moForm(miIndiceFormCorrente).TGMenu(UBound(moForm(miIndiceFormCorrente).TGMenu)).Click, AddressOf MenuClick
        AddHandler moForm(miIndiceFormCorrente).TGMenu(UBound(moForm(miIndiceFormCorrente).TGMenu)).DoubleClick, AddressOf MenuDoubleClick

        ' Sizes are computed before the magnifier is added to the picture box.
        ResizeOggetti()

        moForm(miIndiceFormCorrente).SOLVILIN.TGSintesiVocale.ing.Visible = Not Me.SOLVILIN.TGIngranditoreDisattivato

        ' The picture box holds the current window's magnifier. The ingranditore field keeps the
        ' same control, so its focus and resize events reach this form.
        moPictureBoxIngranditore.Controls.Add(moForm(miIndiceFormCorrente).SOLVILIN.TGSintesiVocale.ing)
        ingranditore = moForm(miIndiceFormCorrente).SOLVILIN.TGSintesiVocale.ing
        AddHandler ingranditore.GotFocus, AddressOf IngranditoreGotFocus
        AddHandler ingranditore.Resize, AddressOf IngranditoreResize

        ' The menu is opened last, once its items, handlers and magnifier are ready. mbDuplica is
        ' then set.
        moForm(miIndiceFormCorrente).ChiamaMenu(lsIdMenu, False, False)
        mbDuplica = True
    End Sub

End Class
