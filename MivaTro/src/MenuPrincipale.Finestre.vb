' Manages a growing array of child menu forms inside this main window and lays them out on screen.
' The array is moForm, and miIndiceFormCorrente is the index that nearly every method here reads.
' CreaForm appends a new form and makes it current, and FormActivated moves the current index when
' a form gains activation. ResizeOggetti then sizes the menus, the ing control and every form from
' the settings. CaricaMenuRisultatiRicercaYoutube downloads a search results page, scrapes entries
' into a new menu, wires its event handlers and calls ResizeOggetti. UtenteAbilitato checks a
' stored enable record against this machine's first network interface address.
Imports SOLVILIN
Imports System.Security.Cryptography
Imports System.Net
Imports System.Drawing
Imports System.Drawing.Drawing2D
Imports System.Drawing.Printing
Imports System.Data.SqlClient

Partial Public Class MenuPrincipale
    Inherits Global.SOLVILIN.Form


    ''' <summary>
    ''' Appends a new child menu form and makes it current. It needs moForm to already hold at least
    ''' one slot, because the new index comes from UBound.
    ''' </summary>
    Private Sub CreaForm()
        ' Keeps the previous current index so CaricaMenuRisultatiRicercaYoutube can later remove
        ' that form's ing control from moPictureBoxIngranditore.
        miIndiceFormIngranditoreRemove = miIndiceFormCorrente
        miIndiceFormCorrente = UBound(moForm) + 1
        ReDim Preserve moForm(miIndiceFormCorrente)
        moForm(miIndiceFormCorrente) = New Global.SOLVILIN.Menu
        moForm(miIndiceFormCorrente).MdiParent = Me
        moForm(miIndiceFormCorrente).Show()
        moForm(miIndiceFormCorrente).SOLVILIN.TGSintesiVocale.ing.Visible = Not Me.SOLVILIN.TGIngranditoreDisattivato
        ' The shared ingranditore field always points to the ing control of the newest form.
        ingranditore = moForm(miIndiceFormCorrente).SOLVILIN.TGSintesiVocale.ing
        moForm(miIndiceFormCorrente).SOLVILIN.TGSintesiVocale.ing.Dock = CType(Me.SOLVILIN.TGPosizioneIngranditore, DockStyle)
        moForm(miIndiceFormCorrente).Show()
    End Sub

    Private Sub FormActivated(ByVal sender As Object, ByVal e As EventArgs)
        ' The form is found by reference. If sender is not in the array, IndexOf returns -1.
        miIndiceFormCorrente = Array.IndexOf(moForm, sender)
    End Sub

    ''' <summary>
    ''' Lays out the current form and then every form. It first works out the menu width, then the
    ''' ing height, and then each form's height and list heights. The flags mbHeightAutofit and
    ''' mbSetSelected make some steps run once per request.
    ''' </summary>
    Private Sub ResizeOggetti()
        Dim i, j As Integer
        moForm(miIndiceFormCorrente).Top = 0
        moForm(miIndiceFormCorrente).Left = 0
        With moForm(miIndiceFormCorrente)


            Dim G As Graphics

            Dim liPrenoteHeight, liPrenoteHeightF As Integer
            Dim liTotWidthMenu As Integer
            ' Adds up the widths of the list boxes. For the last menu only, its title is used when
            ' the title is wider. For example, lists of 100 and 120 and a last list of 80 under a
            ' 150 wide title give 370.
            For i = 0 To UBound(.TGMenu)
                If .TGNomeMenu(i).Width > .TGMenu(i).Width And i = UBound(.TGMenu) Then
                    liTotWidthMenu = liTotWidthMenu + .TGNomeMenu(i).Width
                Else
                    liTotWidthMenu = liTotWidthMenu + .TGMenu(i).Width
                End If
            Next
            liTotWidthMenu = liTotWidthMenu + SystemInformation.Border3DSize.Width * 8
            ' Caps the menu width so that ten 3D border widths of margin remain. With Me.Width 800
            ' and a border of 2, the cap is 780.
            If liTotWidthMenu + SystemInformation.Border3DSize.Width * 10 > Me.Width Then
                liTotWidthMenu = Me.Width - SystemInformation.Border3DSize.Width * 10
            End If
            If mbPlayerVisible And liTotWidthMenu > Me.Width / 2 Then
                ' The two half-width terms cancel, so the width becomes the player's width less
                ' three border widths. The result is rounded into an Integer.
                liTotWidthMenu = Me.Width / 2 + (moPlayerYoutube.Width - Me.Width / 2) - SystemInformation.BorderSize.Width * 3
                moForm(miIndiceFormCorrente).Width = liTotWidthMenu
                moForm(miIndiceFormCorrente).RiposizionaMenu(liTotWidthMenu)
            Else
                moForm(miIndiceFormCorrente).RiposizionaMenu(liTotWidthMenu)
            End If
            moForm(miIndiceFormCorrente).Width = liTotWidthMenu
            ' Applies font size and colours from the settings to the current form's ing control.
            ' The main window background is set to match.
            moForm(miIndiceFormCorrente).SOLVILIN.TGSintesiVocale.ing.GrandezzaCaratteri(Me.SOLVILIN.TGDimensioneCaratteriIngranditore)
            moForm(miIndiceFormCorrente).SOLVILIN.TGSintesiVocale.ing.ColoreCaratteri(Me.SOLVILIN.ConvertiColore(Me.SOLVILIN.TGColoreDelleLettereIngranditore))
            moForm(miIndiceFormCorrente).SOLVILIN.TGSintesiVocale.ing.ColoreSfondo(Me.SOLVILIN.ConvertiColore(Me.SOLVILIN.TGColoreDelloSfondoIngranditore))
            Me.BackColor = Me.SOLVILIN.ConvertiColore(Me.SOLVILIN.TGColoreDelloSfondoIngranditore)
            splSeparatore.BackColor = Color.LightGray
            moForm(miIndiceFormCorrente).SOLVILIN.TGSintesiVocale.ing.ColoreCursore(Me.SOLVILIN.ConvertiColore(Me.SOLVILIN.TGColoreDelCursoreIngranditore))
            Dim sizef As SizeF
            ' In full-screen mode, two menu entries are reserved. For example, with Height 800,
            ' caption 20, title 20, line height 15 and 3D border 2: 800-40-20=740, then
            ' 740-30=710, then 710-40=670.
            If moForm(miIndiceFormCorrente).SOLVILIN.TGATuttoSchermo Then
                miVociMenuVisibili = 2
                G = moForm(miIndiceFormCorrente).TGMenu(0).CreateGraphics
                liPrenoteHeight = Me.Height - SystemInformation.CaptionHeight * 2 - moForm(miIndiceFormCorrente).TGNomeMenu(0).Height
                sizef = G.MeasureString("0", moForm(miIndiceFormCorrente).TGMenu(0).Font)
                G.Dispose()
                liPrenoteHeightF = liPrenoteHeight - Convert.ToInt32(sizef.Height) * miVociMenuVisibili
                liPrenoteHeight = liPrenoteHeightF - SystemInformation.Border3DSize.Height * 20
                .SOLVILIN.TGSintesiVocale.ing.Height = liPrenoteHeight
            Else
                ' A value of -1 means the ing height comes straight from the stored setting.
                ' Otherwise the full-screen formula is used with miVociMenuVisibili entries.
                If miVociMenuVisibili = -1 Then
                    .SOLVILIN.TGSintesiVocale.ing.Height = Me.SOLVILIN.TGHeightIngranditore
                Else
                    ' Once this line runs, On Error Resume Next stays in effect for the rest of
                    ' this method, so later errors here are skipped too.
                    On Error Resume Next
                    G = moForm(miIndiceFormCorrente).TGMenu(0).CreateGraphics
                    liPrenoteHeight = Me.Height - SystemInformation.CaptionHeight * 2 - moForm(miIndiceFormCorrente).TGNomeMenu(0).Height
                    sizef = G.MeasureString("0", moForm(miIndiceFormCorrente).TGMenu(0).Font)
                    G.Dispose()
                    liPrenoteHeightF = liPrenoteHeight - Convert.ToInt32(sizef.Height) * miVociMenuVisibili
                    liPrenoteHeight = liPrenoteHeightF - SystemInformation.Border3DSize.Height * 20
                    .SOLVILIN.TGSintesiVocale.ing.Height = liPrenoteHeight
                End If
            End If
        End With

        ' Refresh runs before each list is measured so that the autofit helpers see the current
        ' drawing state.
        If mbHeightAutofit Then
            With moForm(miIndiceFormCorrente)

                For i = 0 To UBound(.TGMenu)
                    Refresh()
                    .SOLVILIN.HeightAutofitListBox(.TGMenu(i))
                    .SOLVILIN.WidthAutofitListBox(.TGMenu(i))
                Next

                ' This is a one-shot flag. It places the lists side by side from the left edge and
                ' aligns each title with its list.
                If mbAggiornaLeftMenu Then
                    mbAggiornaLeftMenu = False
                    For i = 1 To UBound(.TGMenu)
                        .TGMenu(i).Left = .TGMenu(i - 1).Left + .TGMenu(i - 1).Width
                        .TGNomeMenu(i).Left = .TGMenu(i).Left
                    Next
                End If

            End With
        End If


        With moForm(miIndiceFormCorrente)
            ' When the last menu or its title is wider than the form, both are moved to the left
            ' edge.
            If .TGMenu(UBound(.TGMenu)).Width > moForm(miIndiceFormCorrente).Width Or .TGNomeMenu(UBound(.TGMenu)).Width > moForm(miIndiceFormCorrente).Width Then
                .TGNomeMenu(UBound(.TGMenu)).Left = 0
                .TGMenu(UBound(.TGMenu)).Left = 0
            End If
        End With

        ' Every form gets the main window height minus two caption heights and minus 3. The
        ' current form's ing height is also subtracted unless the ing control is disabled.
        For i = 0 To UBound(moForm)
            With moForm(i)
                If Me.SOLVILIN.TGIngranditoreDisattivato Then
                    .Height = Me.Height - SystemInformation.CaptionHeight * 2
                Else
                    .Height = Me.Height - moForm(miIndiceFormCorrente).SOLVILIN.TGSintesiVocale.ing.Height - SystemInformation.CaptionHeight * 2
                End If
                .Height = .Height - 3
                For j = 0 To UBound(.TGMenu)
                    On Error Resume Next
                    Dim G As Graphics
                    G = .TGMenu(j).CreateGraphics
                    Dim liPrenoteHeight As Integer
                    Dim sizef As SizeF
                    liPrenoteHeight = .TGMenu(j).Height + .TGNomeMenu(j).Height + SystemInformation.CaptionHeight * 2
                    sizef = G.MeasureString("0", moForm(miIndiceFormCorrente).TGMenu(0).Font)
                    G.Dispose()
                    ' A list is stretched only when the list, its title, two captions and one more
                    ' text line fit in the form. It then fills the form less its title, two
                    ' splitter heights and ten 3D border heights.
                    If liPrenoteHeight + Convert.ToInt32(sizef.Height) < .Height Then
                        .TGMenu(j).Height = .Height - .TGNomeMenu(j).Height - splSeparatore.Height * 2 - SystemInformation.Border3DSize.Height * 10
                        ' Only the first list of the first form is shortened by 24, and only when
                        ' it is taller than 550.
                        If i = 0 And j = 0 And .TGMenu(j).Height > 550 Then .TGMenu(j).Height = .TGMenu(j).Height - 24
                    End If
                    ' A height of 4 is treated as collapsed and reset to one text line plus a
                    ' border.
                    If .TGMenu(j).Height = 4 Then
                        .TGMenu(j).Height = Convert.ToInt32(sizef.Height) + SystemInformation.Border3DSize.Height
                    End If
                Next
            End With
        Next
        ' Each list's current selection is set again after the layout changes. Then both flags are
        ' cleared so this runs once per request.
        If mbHeightAutofit Or mbSetSelected Then
            Dim liSelected As Integer
            For i = 0 To UBound(moForm)
                For j = 0 To UBound(moForm(i).TGMenu)
                    liSelected = moForm(i).TGMenu(j).SelectedIndex
                    If liSelected > -1 Then
                        moForm(i).TGMenu(j).SetSelected(liSelected, True)
                    End If
                Next
            Next
            mbHeightAutofit = False
            mbSetSelected = False
        End If

    End Sub
    ''' <summary>
    ''' Returns True only when the table's first row is marked VERIFICATO and its serial equals
    ''' SystemSerialNumber. An empty table gives False, and rows after the first are never read.
    ''' </summary>
    Public Function UtenteAbilitato() As Boolean
        Dim lrDataSet As New DataSet
        TGDataBase.ApriConnessione(Me.SOLVILIN.PathPrincipale() & "\DataBase\Impostazioni.mdb")
        Dim lsSQL As String = "Select MOTHERBOARDSERIALNUMBER, VERIFICATO From ABILITAZIONE"
        lrDataSet = TGDataBase.Query(lsSQL, "Abilitazione")
        Dim lbAbilitato As Boolean = False
        If lrDataSet.Tables("Abilitazione").Rows.Count > 0 Then
            If CBool(lrDataSet.Tables("Abilitazione").Rows(0).Item(1)) Then
                If lrDataSet.Tables("Abilitazione").Rows(0).Item(0).ToString = SystemSerialNumber() Then
                    lbAbilitato = True
                End If
            End If
        End If
        TGDataBase.ChiudiConnessione()
        Return lbAbilitato
    End Function
    ''' <summary>
    ''' Returns the physical address of the first interface listed by GetAllNetworkInterfaces, as
    ''' hex digits with no separators. The operating system decides which interface comes first.
    ''' </summary>
    Private Function SystemSerialNumber() As String

        ' Get the network interfaces
        Dim arrNetwork As Net.NetworkInformation.NetworkInterface() = Net.NetworkInformation.NetworkInterface.GetAllNetworkInterfaces

        ' Return the MAC address
        Return arrNetwork(0).GetPhysicalAddress.ToString

    End Function

    ''' <summary>
    ''' Returns the text between a start marker and an end marker built from the field name. An
    ''' empty name gives the markers "&lt;!-- #start# --&gt;" and "&lt;!-- #end# --&gt;".
    ''' </summary>
    Public Function RitornaValore(ByVal psNomeCampo As String, ByVal psFindString As String) As String
        Dim lnStart, lnEnd As Integer
        If psNomeCampo <> "" Then
            psNomeCampo = "-" & psNomeCampo
        End If
        lnStart = InStr(psFindString, "<!-- #start" & psNomeCampo & "# -->")
        lnEnd = InStr(psFindString, "<!-- #end" & psNomeCampo & "# -->")
        ' The start marker is 16 characters when the name is empty. For "<!-- #start# -->abc<!--
        ' #end# -->", lnStart is 1 and lnEnd is 20, so Mid(s, 17, 20-16-1) gives "abc".
        Return Mid(psFindString, lnStart + Len("<!-- #start" & psNomeCampo & "# -->"), lnEnd - Len("<!-- #start" & psNomeCampo & "# -->") - lnStart)
    End Function

    ''' <summary>
    ''' Builds a menu from the first page of search results for the keyword. Each entry holds a
    ''' title, a link and a duration, and the new menu is shown on the current form.
    ''' </summary>
    Public Sub CaricaMenuRisultatiRicercaYoutube(ByVal psIdMenu As String, ByVal psParolaChiave As String)
        Dim lsCodicePagina As String
        Dim lsTitolo As String, lsMinuti As String
        Dim lsSecondi As String

        Dim lnEndPosition As Integer
        Dim lnCurrentPosition As Integer

        Dim lsOre As String

        Dim lsLinkvideo As String
        Dim lsTempoVideo As String

        Dim lsPaginaHttp As String

        Dim loInternet As New Global.SOLVILIN.Internet

        lsPaginaHttp = "https://www.youtube.com/results?search_query=" & WebUtility.UrlEncode(psParolaChiave) & "&page=" & 1

        lsCodicePagina = loInternet.CodicePaginaHTML(lsPaginaHttp)
        ' CodicePaginaHTML returns this value when there is no connection. In that case only a
        ' translated message is shown and no menu is created.
        If lsCodicePagina = "NoLineaInternet" Then
            MessaggeBoxMivaTro("questocomputernonestatoconfiguratoperinternet", False, "", "")
        Else
            Dim lsTitoloMenu As String = Replace(TGStringhe.Traduzioni("youtuberisultati"), "###PAROLACHIAVE###", psParolaChiave)
            moForm(miIndiceFormCorrente).CreaMenu(psIdMenu, lsTitoloMenu, "MenuPrincipale", True, "")
            lnCurrentPosition = 1

            ' Each pass finds the next result heading. The loop ends when no heading is left or
            ' when an end delimiter is missing.
            Do While lnCurrentPosition > 0

                ' Get the title name
                lnCurrentPosition = InStr(lnCurrentPosition, lsCodicePagina, "<h3 class=""yt-lockup-title """ & ">" & "<a href=""")

                If lnCurrentPosition > 0 Then

                    lnEndPosition = InStr(lnCurrentPosition, lsCodicePagina, """" & " class=""")
                    If lnEndPosition = 0 Then
                        Exit Do
                    End If
                    lsLinkvideo = Mid(lsCodicePagina, lnCurrentPosition + Len("<h3 class=""yt-lockup-title "">" & "<a href="""), lnEndPosition - lnCurrentPosition - Len("<h3 class=""yt-lockup-title "">" & "<a href="""))
                    lsLinkvideo = WebUtility.HtmlDecode(lsLinkvideo)
                    ' Links containing "list" or "user" are skipped, so they add no entry.
                    If InStr(lsLinkvideo, "list") = 0 And InStr(lsLinkvideo, "user") = 0 Then
                        lnCurrentPosition = InStr(lnEndPosition, lsCodicePagina, "dir=""ltr""" & ">")
                        If lnCurrentPosition > 0 Then
                            lnEndPosition = InStr(lnCurrentPosition, lsCodicePagina, "<" & "/a>" & "<" & "span")
                            If lnEndPosition = 0 Then
                                Exit Do
                            End If
                            lsTitolo = Mid(lsCodicePagina, lnCurrentPosition + Len("dir=""ltr"">"), lnEndPosition - lnCurrentPosition - Len("dir=""ltr"">"))
                            lsTitolo = WebUtility.HtmlDecode(lsTitolo)
                            lnCurrentPosition = InStr(lnEndPosition, lsCodicePagina, """" & ">" & " - ")
                            If lnCurrentPosition > 0 Then
                                lnEndPosition = InStr(lnCurrentPosition, lsCodicePagina, "." & "<" & "/span" & ">")
                                If lnEndPosition = 0 Then
                                    Exit Do
                                End If
                                lsTempoVideo = Mid(lsCodicePagina, lnCurrentPosition + Len("""" & ">" & " - "), lnEndPosition - lnCurrentPosition - Len("""" & ">" & " - "))
                                lsTempoVideo = WebUtility.HtmlDecode(lsTempoVideo)
                                lnCurrentPosition = InStr(lnEndPosition, lsCodicePagina, "ellipsis-2"" dir=""ltr""" & ">")
                                ' Keeps the text after ": ", and Trim removes the leading space.
                                ' Without ": ", InStr gives 0 and the whole string is kept.
                                lsTempoVideo = Trim(Mid(lsTempoVideo, InStr(lsTempoVideo, ": ") + 1, Len(lsTempoVideo)))
                                ' Pads the text to h:mm:ss form. For example, "5" becomes
                                ' 00:00:05, "45" becomes 00:00:45, "3:25" becomes 00:03:25,
                                ' "12:34" becomes 00:12:34 and "1:02:03" becomes 01:02:03. Other
                                ' lengths are left unchanged.
                                Select Case Len(lsTempoVideo) - 1
                                    Case 0
                                        lsTempoVideo = "00:00:0" & lsTempoVideo
                                    Case 1
                                        lsTempoVideo = "00:00:" & lsTempoVideo
                                    Case 3
                                        lsTempoVideo = "00:0" & lsTempoVideo
                                    Case 4
                                        lsTempoVideo = "00:" & lsTempoVideo
                                    Case 6
                                        lsTempoVideo = "0" & lsTempoVideo
                                End Select
                                ' Hour, Minute and Second parse the padded string as a time. Their
                                ' results are stored as strings and converted back to numbers in
                                ' the sum below, so 01:02:03 gives 3723.
                                lsOre = Hour(lsTempoVideo)
                                lsMinuti = Minute(lsTempoVideo)
                                lsSecondi = Second(lsTempoVideo)

                                Dim lsTempoVideoInSeconds As String
                                lsTempoVideoInSeconds = lsOre * 3600 + lsMinuti * 60 + lsSecondi
                                lsTempoVideo = TGStringhe.ConvertiTempoInStringa(lsTempoVideo)

                                ' The item value packs the link and the length in seconds behind
                                ' the |#link#| and |#secondi#| separators. The formatted duration
                                ' is what the menu displays.
                                moForm(miIndiceFormCorrente).AggiungiVoceMenu(lsTitolo, "linkvideoyoutube" & "|#link#|" & lsLinkvideo & "|#secondi#|" & lsTempoVideoInSeconds, lsTempoVideo, Nothing, False)
                            End If
                        End If
                    End If
                    ' The next search resumes from the last end position reached, whichever step
                    ' set it.
                    lnCurrentPosition = lnEndPosition
                End If
            Loop

            ' The handlers attach to the newest list, which is the last entry in TGMenu. Activated
            ' and LostFocus are removed before being added so the current form never holds them
            ' twice.
            AddHandler moForm(miIndiceFormCorrente).TGMenu(UBound(moForm(miIndiceFormCorrente).TGMenu)).KeyUp, AddressOf MenuKeyUp
            RemoveHandler moForm(miIndiceFormCorrente).Activated, AddressOf FormActivated
            RemoveHandler moForm(miIndiceFormCorrente).LostFocus, AddressOf FormLostFocus
            AddHandler moForm(miIndiceFormCorrente).Activated, AddressOf FormActivated
            AddHandler moForm(miIndiceFormCorrente).LostFocus, AddressOf FormLostFocus
            AddHandler moForm(miIndiceFormCorrente).TGMenu(UBound(moForm(miIndiceFormCorrente).TGMenu)).Click, AddressOf MenuClick
            AddHandler moForm(miIndiceFormCorrente).TGMenu(UBound(moForm(miIndiceFormCorrente).TGMenu)).DoubleClick, AddressOf MenuDoubleClick

            ResizeOggetti()
            moForm(miIndiceFormCorrente).SOLVILIN.TGSintesiVocale.ing.Dock = CType(Me.SOLVILIN.TGPosizioneIngranditore, DockStyle)
            moForm(miIndiceFormCorrente).SOLVILIN.TGSintesiVocale.ing.Visible = Not Me.SOLVILIN.TGIngranditoreDisattivato
            ' Removes both the previous form's ing control and the current one before adding the
            ' current one. This leaves the picture box holding the current ing control once.
            moPictureBoxIngranditore.Controls.Remove(moForm(miIndiceFormIngranditoreRemove).SOLVILIN.TGSintesiVocale.ing)
            moPictureBoxIngranditore.Controls.Remove(moForm(miIndiceFormCorrente).SOLVILIN.TGSintesiVocale.ing)
            moPictureBoxIngranditore.Controls.Add(moForm(miIndiceFormCorrente).SOLVILIN.TGSintesiVocale.ing)
            ingranditore = moForm(miIndiceFormCorrente).SOLVILIN.TGSintesiVocale.ing
            AddHandler ingranditore.GotFocus, AddressOf IngranditoreGotFocus
            AddHandler ingranditore.Resize, AddressOf IngranditoreResize
            ' Shows the new menu on the current form, then sets mbDuplica.
            moForm(miIndiceFormCorrente).ChiamaMenu(psIdMenu, False, 0)
            mbDuplica = True
        End If

    End Sub
    ' Aggiunta player Youtube dentro il form cosi non va sopra le voci di menu 

    Private Sub PlayerYoutubeGotFocus()
        ' Sends focus back to the current menu form when the player gains focus.
        moForm(miIndiceFormCorrente).Focus()
    End Sub

End Class
