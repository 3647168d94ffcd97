' Builds and maintains three history menus stored in the Impostazioni.mdb database under the
' program's main path: favourite videos, recently played videos and recent searches. The display
' methods open a connection and query one table. On first display they create a new menu on the
' current form, add one entry per row, attach the menu and form event handlers, move the current
' form's magnifier control into moPictureBoxIngranditore and show the menu. With pbSovrascrivi
' they only refill the menu already shown. The update methods keep one row per video or search
' key, refreshing its timestamp or inserting a new row after trimming the table at 30 rows.
' MessaggeBoxMivaTro shows translated messages and, by default, reads the current menu selection
' aloud afterwards.
Imports System.IO.Ports
Imports System.Web
Imports System.Runtime.InteropServices
Imports System.Media

Partial Public Class MenuPrincipale
    Inherits SOLVILIN.Form


    ''' <summary>
    ''' Shows favourites sorted by title as a new menu. Each entry's value packs the video id and
    ''' its length in seconds behind the "|#link#|" and "|#secondi#|" markers, for example
    ''' "videoyoutubepreferiti|#link#|&lt;id&gt;|#secondi#|245". Its side text is the duration
    ''' formatted from a TimeSpan. With no rows, it closes the connection and shows a translated
    ''' message instead of a menu.
    ''' </summary>
    Private Sub YoutubePreferiti()

        Dim loDs As New DataSet
        Dim lsSql As String
        Dim liCt As Integer

        ' The connection opened here is closed on both branches below, after the rows have been
        ' read and before any handler wiring or message box.
        TGDataBase.ApriConnessione(Me.SOLVILIN.PathPrincipale() & "\DataBase\Impostazioni.mdb")

        lsSql = "Select IDVIDEO, TITOLO, DURATA From YOUTUBEPREFERITI Order By TITOLO"
        loDs = TGDataBase.Query(lsSql, "YoutubePreferiti")

        'Creo il menu vuoto per poi aggiungere le voci una ad una
        If loDs.Tables("YoutubePreferiti").Rows.Count > 0 Then

            ' For Italian, accents are stripped from the translated form title. Other languages
            ' use the translation unchanged.
            If Me.SOLVILIN.TGLingua = "IT" Then
                Me.moForm(Me.miIndiceFormCorrente).Text = Me.TGStringhe.EliminaAccenti(Me.TGStringhe.Traduzioni("menu"))
            Else
                Me.moForm(Me.miIndiceFormCorrente).Text = Me.TGStringhe.Traduzioni("menu")
            End If

            ' The new menu becomes the last element of TGMenu, which is why the following steps
            ' address it through UBound(TGMenu).
            moForm(miIndiceFormCorrente).CreaMenu("videoyoutubepreferiti", Me.TGStringhe.Traduzioni("videoyoutubepreferiti"), "MenuPrincipale", False, "")

            Dim ltTimeSpan As TimeSpan

            For liCt = 0 To loDs.Tables("YoutubePreferiti").Rows.Count - 1
                ' DURATA holds seconds and its text is converted to the Integer seconds argument.
                ' For example, 245 gives a TimeSpan whose ToString is "00:04:05", which
                ' ConvertiTempoInStringa then formats for display.
                ltTimeSpan = New TimeSpan(0, 0, loDs.Tables("YoutubePreferiti").Rows(liCt).Item(2).ToString)

                moForm(miIndiceFormCorrente).AggiungiVoceMenu(loDs.Tables("YoutubePreferiti").Rows(liCt).Item(1).ToString, "videoyoutubepreferiti|#link#|" & loDs.Tables("YoutubePreferiti").Rows(liCt).Item(0).ToString & "|#secondi#|" & loDs.Tables("YoutubePreferiti").Rows(liCt).Item(2).ToString, Me.TGStringhe.ConvertiTempoInStringa(ltTimeSpan.ToString), Nothing, False)
            Next

            TGDataBase.ChiudiConnessione()

            ' Key, click and double-click handlers go on the newest menu list. Activated and
            ' LostFocus are removed before being added, so a form that hosts several menus keeps a
            ' single subscription to each; removing a handler that is not attached does nothing.
            AddHandler moForm(miIndiceFormCorrente).TGMenu(UBound(moForm(miIndiceFormCorrente).TGMenu)).KeyUp, AddressOf MenuKeyUp
            RemoveHandler moForm(miIndiceFormCorrente).Activated, AddressOf FormActivated
            RemoveHandler moForm(miIndiceFormCorrente).LostFocus, AddressOf FormLostFocus
            AddHandler moForm(miIndiceFormCorrente).Activated, AddressOf FormActivated
            AddHandler moForm(miIndiceFormCorrente).LostFocus, AddressOf FormLostFocus
            AddHandler moForm(miIndiceFormCorrente).TGMenu(UBound(moForm(miIndiceFormCorrente).TGMenu)).Click, AddressOf MenuClick
            AddHandler moForm(miIndiceFormCorrente).TGMenu(UBound(moForm(miIndiceFormCorrente).TGMenu)).DoubleClick, AddressOf MenuDoubleClick


            ' Layout is recalculated after the entries exist and before the magnifier is placed.
            Me.ResizeOggetti()
            moForm(miIndiceFormCorrente).SOLVILIN.TGSintesiVocale.ing.Dock = Me.SOLVILIN.TGPosizioneIngranditore
            moForm(miIndiceFormCorrente).SOLVILIN.TGSintesiVocale.ing.Visible = Not Me.SOLVILIN.TGIngranditoreDisattivato
            ' The magnifier of the form at miIndiceFormIngranditoreRemove and that of the current
            ' form are both taken out first. This leaves exactly one copy of the current form's
            ' magnifier in the picture box after the Add. ingranditore then refers to it for the
            ' GotFocus and Resize handlers.
            moPictureBoxIngranditore.Controls.Remove(moForm(miIndiceFormIngranditoreRemove).SOLVILIN.TGSintesiVocale.ing)
            moPictureBoxIngranditore.Controls.Remove(moForm(miIndiceFormCorrente).SOLVILIN.TGSintesiVocale.ing)

            moPictureBoxIngranditore.Controls.Add(moForm(miIndiceFormCorrente).SOLVILIN.TGSintesiVocale.ing)
            ingranditore = moForm(miIndiceFormCorrente).SOLVILIN.TGSintesiVocale.ing
            AddHandler ingranditore.GotFocus, AddressOf IngranditoreGotFocus
            AddHandler ingranditore.Resize, AddressOf IngranditoreResize

            ' The menu is shown only after all entries, handlers and the magnifier are in place,
            ' and mbDuplica is raised afterwards.
            moForm(miIndiceFormCorrente).ChiamaMenu("videoyoutubepreferiti", False, 0)
            mbDuplica = True

        Else
            TGDataBase.ChiudiConnessione()
            MessaggeBoxMivaTro("noncisonovideoyoutubepreferiti")
        End If
    End Sub

    ''' <summary>
    ''' Lists recently played videos ordered by DATAASCOLTO ascending, so the oldest comes first and
    ''' the newest last. With pbSovrascrivi True it refills the menu already on screen. Title,
    ''' CreaMenu, handler wiring, magnifier placement and ChiamaMenu are skipped, so that mode
    ''' expects an earlier call without it to have built the menu.
    ''' </summary>
    Private Sub YoutubeRecenti(Optional pbSovrascrivi As Boolean = False)


        Dim loDs As New DataSet
        Dim lsSql As String
        Dim liCt As Integer

        TGDataBase.ApriConnessione(Me.SOLVILIN.PathPrincipale() & "\DataBase\Impostazioni.mdb")

        lsSql = "Select IDVIDEO, TITOLO, DURATA From YOUTUBERECENTI Order By DATAASCOLTO"
        loDs = TGDataBase.Query(lsSql, "YoutubeRecenti")

        If loDs.Tables("YoutubeRecenti").Rows.Count > 0 Then

            If Not pbSovrascrivi Then
                If Me.SOLVILIN.TGLingua = "IT" Then
                    Me.moForm(Me.miIndiceFormCorrente).Text = Me.TGStringhe.EliminaAccenti(Me.TGStringhe.Traduzioni("menu"))
                Else
                    Me.moForm(Me.miIndiceFormCorrente).Text = Me.TGStringhe.Traduzioni("menu")
                End If
            End If

            If Not pbSovrascrivi Then moForm(miIndiceFormCorrente).CreaMenu("videoyoutuberecenti", Me.TGStringhe.Traduzioni("videoyoutuberecenti"), "MenuPrincipale", True, "")

            Dim lbPresente As Boolean
            Dim lbSelezionato As Boolean
            Dim ltTimeSpan As TimeSpan

            ' Before the entries are cleared, it notes whether any entries are marked in
            ' TGVociMenuSelezionate. If so, each reloaded row is checked against them, so those
            ' marks carry over to the refilled list.
            If pbSovrascrivi Then

                If UBound(Me.moForm(Me.miIndiceFormCorrente).TGVociMenuSelezionate) > -1 Then
                    lbPresente = True
                End If
                moForm(miIndiceFormCorrente).CancellaVociMenu()
            End If

            For liCt = 0 To loDs.Tables("YoutubeRecenti").Rows.Count - 1

                ltTimeSpan = New TimeSpan(0, 0, loDs.Tables("YoutubeRecenti").Rows(liCt).Item(2).ToString)

                If lbPresente Then
                    lbSelezionato = False
                    For liCt2 As Integer = 0 To UBound(Me.moForm(Me.miIndiceFormCorrente).TGVociMenuSelezionate)

                        ' Mid is 1-based and the prefix "videoyoutuberecenti|#link#|" is 27
                        ' characters long. Reading 11 characters from position 28 therefore
                        ' extracts the id of a stored entry value and compares it with the row's
                        ' IDVIDEO.
                        If loDs.Tables("YoutubeRecenti").Rows(liCt).Item(0).ToString = Mid(Me.moForm(Me.miIndiceFormCorrente).TGVociMenuSelezionate(liCt2), 28, 11) Then
                            lbSelezionato = True
                        End If

                    Next
                End If

                ' Unlike favourites, each entry is passed the current menu list as its owner and
                ' the carried-over selection flag.
                moForm(miIndiceFormCorrente).AggiungiVoceMenu(loDs.Tables("YoutubeRecenti").Rows(liCt).Item(1).ToString, "videoyoutuberecenti|#link#|" & loDs.Tables("YoutubeRecenti").Rows(liCt).Item(0).ToString & "|#secondi#|" & loDs.Tables("YoutubeRecenti").Rows(liCt).Item(2).ToString _
                                                       , Me.TGStringhe.ConvertiTempoInStringa(ltTimeSpan.ToString), moForm(miIndiceFormCorrente).TGMenu(UBound(moForm(miIndiceFormCorrente).TGMenu)), lbSelezionato)
            Next

            TGDataBase.ChiudiConnessione()

            If Not pbSovrascrivi Then
                AddHandler moForm(miIndiceFormCorrente).TGMenu(UBound(moForm(miIndiceFormCorrente).TGMenu)).KeyUp, AddressOf MenuKeyUp
                RemoveHandler moForm(miIndiceFormCorrente).Activated, AddressOf FormActivated
                RemoveHandler moForm(miIndiceFormCorrente).LostFocus, AddressOf FormLostFocus
                AddHandler moForm(miIndiceFormCorrente).Activated, AddressOf FormActivated
                AddHandler moForm(miIndiceFormCorrente).LostFocus, AddressOf FormLostFocus
                AddHandler moForm(miIndiceFormCorrente).TGMenu(UBound(moForm(miIndiceFormCorrente).TGMenu)).Click, AddressOf MenuClick
                AddHandler moForm(miIndiceFormCorrente).TGMenu(UBound(moForm(miIndiceFormCorrente).TGMenu)).DoubleClick, AddressOf MenuDoubleClick
            End If

            Me.ResizeOggetti()

            ' Selects the last row, which in ascending date order is the most recent item.
            ' mbNoSelectedIndexChanged is raised only for the duration of this programmatic
            ' selection.
            moForm(miIndiceFormCorrente).mbNoSelectedIndexChanged = True
            moForm(miIndiceFormCorrente).TGMenu(UBound(moForm(miIndiceFormCorrente).TGMenu)).SetSelected(loDs.Tables("YoutubeRecenti").Rows.Count - 1, True)
            moForm(miIndiceFormCorrente).mbNoSelectedIndexChanged = False

            If Not pbSovrascrivi Then
                moForm(miIndiceFormCorrente).SOLVILIN.TGSintesiVocale.ing.Dock = Me.SOLVILIN.TGPosizioneIngranditore
                moForm(miIndiceFormCorrente).SOLVILIN.TGSintesiVocale.ing.Visible = Not Me.SOLVILIN.TGIngranditoreDisattivato
                moPictureBoxIngranditore.Controls.Remove(moForm(miIndiceFormIngranditoreRemove).SOLVILIN.TGSintesiVocale.ing)
                moPictureBoxIngranditore.Controls.Remove(moForm(miIndiceFormCorrente).SOLVILIN.TGSintesiVocale.ing)
                moPictureBoxIngranditore.Controls.Add(moForm(miIndiceFormCorrente).SOLVILIN.TGSintesiVocale.ing)
                ingranditore = moForm(miIndiceFormCorrente).SOLVILIN.TGSintesiVocale.ing
                AddHandler ingranditore.GotFocus, AddressOf IngranditoreGotFocus
                AddHandler ingranditore.Resize, AddressOf IngranditoreResize

                moForm(miIndiceFormCorrente).ChiamaMenu("videoyoutuberecenti", False, 0)
                mbDuplica = True
            End If

        Else
            TGDataBase.ChiudiConnessione()
            MessaggeBoxMivaTro("noncisonovideoyoutuberecenti")
        End If

    End Sub

    ''' <summary>
    ''' Same flow as the recent videos, for search keys ordered by DATARICERCA. Entries have no side
    ''' text, and their value is "ricercheinyoutuberecenti|#chiave#|" followed by the key. A refill
    ''' simply clears and reloads, without carrying over any selection.
    ''' </summary>
    Private Sub YoutubeRicercheRecenti(Optional pbSovrascrivi As Boolean = False)

        Dim loDs As New DataSet
        Dim lsSql As String
        Dim liCt As Integer

        TGDataBase.ApriConnessione(Me.SOLVILIN.PathPrincipale() & "\DataBase\Impostazioni.mdb")

        lsSql = "Select CHIAVERICERCA From YOUTUBERICERCHERECENTI Order By DATARICERCA"
        loDs = TGDataBase.Query(lsSql, "YoutubeRicercheRecenti")

        'Creo il menu vuoto per poi aggiungere le voci una ad una
        If loDs.Tables("YoutubeRicercheRecenti").Rows.Count > 0 Then

            If Not pbSovrascrivi Then
                If Me.SOLVILIN.TGLingua = "IT" Then
                    Me.moForm(Me.miIndiceFormCorrente).Text = Me.TGStringhe.EliminaAccenti(Me.TGStringhe.Traduzioni("menu"))
                Else
                    Me.moForm(Me.miIndiceFormCorrente).Text = Me.TGStringhe.Traduzioni("menu")
                End If
            End If

            ' The menu is created only on first display; a refill reuses the menu already shown.
            If Not pbSovrascrivi Then moForm(miIndiceFormCorrente).CreaMenu("ricercheinyoutuberecenti", Me.TGStringhe.Traduzioni("ricercheinyoutuberecenti"), "MenuPrincipale", False, "")

            If pbSovrascrivi Then moForm(miIndiceFormCorrente).CancellaVociMenu()

            For liCt = 0 To loDs.Tables("YoutubeRicercheRecenti").Rows.Count - 1
                moForm(miIndiceFormCorrente).AggiungiVoceMenu(loDs.Tables("YoutubeRicercheRecenti").Rows(liCt).Item(0).ToString, "ricercheinyoutuberecenti|#chiave#|" & loDs.Tables("YoutubeRicercheRecenti").Rows(liCt).Item(0).ToString, "", Nothing, False)
            Next

            TGDataBase.ChiudiConnessione()

            If Not pbSovrascrivi Then
                AddHandler moForm(miIndiceFormCorrente).TGMenu(UBound(moForm(miIndiceFormCorrente).TGMenu)).KeyUp, AddressOf MenuKeyUp
                RemoveHandler moForm(miIndiceFormCorrente).Activated, AddressOf FormActivated
                RemoveHandler moForm(miIndiceFormCorrente).LostFocus, AddressOf FormLostFocus
                AddHandler moForm(miIndiceFormCorrente).Activated, AddressOf FormActivated
                AddHandler moForm(miIndiceFormCorrente).LostFocus, AddressOf FormLostFocus
                AddHandler moForm(miIndiceFormCorrente).TGMenu(UBound(moForm(miIndiceFormCorrente).TGMenu)).Click, AddressOf MenuClick
                AddHandler moForm(miIndiceFormCorrente).TGMenu(UBound(moForm(miIndiceFormCorrente).TGMenu)).DoubleClick, AddressOf MenuDoubleClick
            End If

            Me.ResizeOggetti()

            moForm(miIndiceFormCorrente).mbNoSelectedIndexChanged = True
            ' Again the newest search, being the last row, ends up selected, with the same flag
            ' raised around the call.
            moForm(miIndiceFormCorrente).TGMenu(UBound(moForm(miIndiceFormCorrente).TGMenu)).SetSelected(loDs.Tables("YoutubeRicercheRecenti").Rows.Count - 1, True)
            moForm(miIndiceFormCorrente).mbNoSelectedIndexChanged = False

            If Not pbSovrascrivi Then
                moForm(miIndiceFormCorrente).SOLVILIN.TGSintesiVocale.ing.Dock = Me.SOLVILIN.TGPosizioneIngranditore
                moForm(miIndiceFormCorrente).SOLVILIN.TGSintesiVocale.ing.Visible = Not Me.SOLVILIN.TGIngranditoreDisattivato
                moPictureBoxIngranditore.Controls.Remove(moForm(miIndiceFormIngranditoreRemove).SOLVILIN.TGSintesiVocale.ing)
                moPictureBoxIngranditore.Controls.Remove(moForm(miIndiceFormCorrente).SOLVILIN.TGSintesiVocale.ing)
                moPictureBoxIngranditore.Controls.Add(moForm(miIndiceFormCorrente).SOLVILIN.TGSintesiVocale.ing)
                ingranditore = moForm(miIndiceFormCorrente).SOLVILIN.TGSintesiVocale.ing
                AddHandler ingranditore.GotFocus, AddressOf IngranditoreGotFocus
                AddHandler ingranditore.Resize, AddressOf IngranditoreResize

                moForm(miIndiceFormCorrente).ChiamaMenu("ricercheinyoutuberecenti", False, 0)
                mbDuplica = True
            End If

        Else
            TGDataBase.ChiudiConnessione()
            MessaggeBoxMivaTro("noncisonoricercheyoutuberecenti")
        End If

    End Sub

    ''' <summary>
    ''' Records the video held in msIdVideoYoutube, msYoutubeTitle and miSecondiVideoYoutube. If the
    ''' id is already stored, only its DATAASCOLTO is set to now. Otherwise, the oldest entry is
    ''' dropped when the table holds exactly 30 rows, and then a new row is inserted.
    ''' </summary>
    Private Sub YoutubeRecentiAggiorna()

        Dim loDs As New DataSet
        Dim lsSql As String

        TGDataBase.ApriConnessione(Me.SOLVILIN.PathPrincipale() & "\DataBase\Impostazioni.mdb")

        ' Single quotes in the id are doubled so the value fits inside the quoted SQL literal. The
        ' title and search keys below get the same treatment.
        lsSql = "Select Count(*) From YOUTUBERECENTI Where IDVIDEO='" & Replace(msIdVideoYoutube, "'", "''") & "'"
        loDs = TGDataBase.Query(lsSql, "YoutubeRecenti")

        If loDs.Tables("YoutubeRecenti").Rows(0).Item(0) = 0 Then

            lsSql = "Select Count(*) From YOUTUBERECENTI"
            loDs = TGDataBase.Query(lsSql, "YoutubeRecenti")

            ' The delete removes every row whose DATAASCOLTO equals the minimum, so rows sharing
            ' the oldest timestamp all go at once.
            If loDs.Tables("YoutubeRecenti").Rows(0).Item(0) = 30 Then
                'Cancella record
                lsSql = "Delete From YOUTUBERECENTI Where DATAASCOLTO=(Select Min(DATAASCOLTO) From YOUTUBERECENTI)"
                TGDataBase.Command(lsSql)
            End If

            ' The timestamp is written as a #-delimited literal, month first, then day, year and
            ' time. Parts are not zero-padded, so 14 h 5 min 7 s appears as "14:5:7".
            lsSql = "Insert Into YOUTUBERECENTI ( IDVIDEO, TITOLO, DURATA, DATAASCOLTO) values ('" & Replace(msIdVideoYoutube, "'", "''") _
                & "','" & Replace(msYoutubeTitle, "'", "''") & "'," & miSecondiVideoYoutube & ",#" & Month(Now()) & "/" & DateAndTime.Day(Now()) & "/" & Year(Now()) & " " & Hour(Now()) & ":" & Minute(Now()) & ":" & Second(Now()) & "#)"

        Else

            lsSql = "Update YOUTUBERECENTI set DATAASCOLTO=#" & Month(Now()) & "/" & DateAndTime.Day(Now()) & "/" & Year(Now()) & " " & Hour(Now()) & ":" & Minute(Now()) & ":" & Second(Now()) & "# Where IDVIDEO='" & Replace(msIdVideoYoutube, "'", "''") & "'"

        End If

        ' A single Command runs whichever insert or update was built above. The trimming delete
        ' has already been executed separately.
        TGDataBase.Command(lsSql)

        TGDataBase.ChiudiConnessione()

    End Sub

    ''' <summary>
    ''' Same upsert as for videos, keyed on the search text. An existing key only gets DATARICERCA
    ''' refreshed; a new key is inserted after removing the oldest search when exactly 30 are
    ''' stored.
    ''' </summary>
    Private Sub YoutubeRicercheRecentiAggiorna(psChiaveRicerca As String)

        Dim loDs As New DataSet
        Dim lsSql As String

        TGDataBase.ApriConnessione(Me.SOLVILIN.PathPrincipale() & "\DataBase\Impostazioni.mdb")

        lsSql = "Select Count(*) From YOUTUBERICERCHERECENTI Where CHIAVERICERCA='" & Replace(psChiaveRicerca, "'", "''") & "'"
        loDs = TGDataBase.Query(lsSql, "YoutubeRicercheRecenti")

        ' Count(*) comes back as a single row with a single column, read here as the number of
        ' rows matching the key.
        If loDs.Tables("YoutubeRicercheRecenti").Rows(0).Item(0) = 0 Then

            lsSql = "Select Count(*) From YOUTUBERICERCHERECENTI"
            loDs = TGDataBase.Query(lsSql, "YoutubeRicercheRecenti")

            If loDs.Tables("YoutubeRicercheRecenti").Rows(0).Item(0) = 30 Then
                'Cancella record
                lsSql = "Delete From YOUTUBERICERCHERECENTI Where DATARICERCA=(Select Min(DATARICERCA) From YOUTUBERICERCHERECENTI)"
                TGDataBase.Command(lsSql)
            End If

            lsSql = "Insert Into YOUTUBERICERCHERECENTI ( CHIAVERICERCA, DATARICERCA) values ('" & Replace(psChiaveRicerca, "'", "''") _
                & "',#" & Month(Now()) & "/" & DateAndTime.Day(Now()) & "/" & Year(Now()) & " " & Hour(Now()) & ":" & Minute(Now()) & ":" & Second(Now()) & "#)"
        Else

            lsSql = "Update YOUTUBERICERCHERECENTI set DATARICERCA=#" & Month(Now()) & "/" & DateAndTime.Day(Now()) & "/" & Year(Now()) & " " & Hour(Now()) & ":" & Minute(Now()) & ":" & Second(Now()) & "# Where CHIAVERICERCA='" & Replace(psChiaveRicerca, "'", "''") & "'"

        End If

        TGDataBase.Command(lsSql)

        TGDataBase.ChiudiConnessione()

    End Sub

    ''' <summary>
    ''' Shows a message box with the translation of psVoce, optionally replacing psReplaceFind with
    ''' psReplaceReplacement. Replacement happens only when both are non-blank after trimming. While
    ''' the box is open, its own magnifier takes the place of the current form's.
    ''' </summary>
    Private Sub MessaggeBoxMivaTro(psVoce As String, Optional pbNoLeggiMenu As Boolean = False, Optional psReplaceFind As String = "", Optional psReplaceReplacement As String = "")

        Dim loMessageBox As SOLVILIN.MessageBox
        Dim liIndice As Integer

        loMessageBox = New SOLVILIN.MessageBox
        psVoce = Me.TGStringhe.Traduzioni(psVoce)

        If Not Trim(psReplaceFind) = "" And Not Trim(psReplaceReplacement) = "" Then
            psVoce = Replace(psVoce, psReplaceFind, psReplaceReplacement)
        End If

        ' The box's magnifier is docked, sized, coloured and shown according to the same settings
        ' as the form's. The form's magnifier is hidden so only the box's is visible.
        loMessageBox.SOLVILIN.TGSintesiVocale.ing.Dock = Me.SOLVILIN.TGPosizioneIngranditore
        loMessageBox.SOLVILIN.TGSintesiVocale.ing.Visible = Not Me.SOLVILIN.TGIngranditoreDisattivato
        moForm(miIndiceFormCorrente).SOLVILIN.TGSintesiVocale.ing.Visible = False
        loMessageBox.SOLVILIN.TGSintesiVocale.ing.Height = Me.SOLVILIN.TGHeightIngranditore
        loMessageBox.SOLVILIN.TGSintesiVocale.ing.GrandezzaCaratteri(Me.SOLVILIN.TGDimensioneCaratteriIngranditore)
        loMessageBox.SOLVILIN.TGSintesiVocale.ing.ColoreCaratteri(Me.SOLVILIN.ConvertiColore(Me.SOLVILIN.TGColoreDelleLettereIngranditore))
        loMessageBox.SOLVILIN.TGSintesiVocale.ing.ColoreSfondo(Me.SOLVILIN.ConvertiColore(Me.SOLVILIN.TGColoreDelloSfondoIngranditore))
        moPictureBoxIngranditore.Controls.Add(loMessageBox.SOLVILIN.TGSintesiVocale.ing)

        'Setto il messagebox come ingranditore corrente
        ingranditore = loMessageBox.SOLVILIN.TGSintesiVocale.ing
        ' ingranditore is pointed at the box's magnifier before Chiama is called. Chiama is given
        ' the Ok button only.
        loMessageBox.Chiama(psVoce, Global.SOLVILIN.MessageBox.Bottoni.Ok, True, "")
        mbNoKeyUp = True
        AddHandler ingranditore.GotFocus, AddressOf IngranditoreGotFocus
        AddHandler ingranditore.Resize, AddressOf IngranditoreResize

        ' Afterwards, the box's magnifier leaves the picture box and the current form's visibility
        ' follows the setting again.
        moPictureBoxIngranditore.Controls.Remove(loMessageBox.SOLVILIN.TGSintesiVocale.ing)
        moForm(miIndiceFormCorrente).SOLVILIN.TGSintesiVocale.ing.Visible = Not Me.SOLVILIN.TGIngranditoreDisattivato

        ' Unless pbNoLeggiMenu is set, the menu is read again. Events are pumped until
        ' WaitUntilDone(10) reports the speech has finished, and then the selected entry's reading
        ' text is spoken. For Italian, that text first passes through ParoleSpeciali.
        If Not pbNoLeggiMenu Then
            'Cerco il nome della voce che nome selezionato
            moForm(miIndiceFormCorrente).LeggiMenu()
            Do
                Application.DoEvents()
            Loop Until moForm(miIndiceFormCorrente).SOLVILIN.TGSintesiVocale.WaitUntilDone(10)
            liIndice = moForm(miIndiceFormCorrente).TGMenu(UBound(moForm(miIndiceFormCorrente).TGMenu)).SelectedIndex
            If Me.SOLVILIN.TGLingua = "IT" Then
                psVoce = Me.TGStringhe.ParoleSpeciali(moForm(miIndiceFormCorrente).TGVociMenuLettura(liIndice).ToString)
            Else
                psVoce = moForm(miIndiceFormCorrente).TGVociMenuLettura(liIndice).ToString
            End If

            moForm(miIndiceFormCorrente).SOLVILIN.TGSintesiVocale.Leggi(psVoce, "", "", 0, 0, True)
        End If

        ' mbNoKeyUp stays True from the moment the box returns until the menu has been read again,
        ' and is cleared only here.
        mbNoKeyUp = False

    End Sub

End Class
