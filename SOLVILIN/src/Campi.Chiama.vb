' Shows a modal form of input rows (text, number, password, date split into day, month and year
' boxes, or menu) and speaks each row's label and value through the SOLVILIN speech engine as
' focus moves. Focus handlers share per-row arrays indexed by the sender's position and a set of
' flags (mbEsc, mbAnnullato, mbTastoPremuto, mbNoFocusExit and others) that decide whether a focus
' change is spoken, ignored or closes the form. DataEstesa turns a row's three date boxes into a
' day/month/year value. Chiama opens the form; FormClosing collects every row's value and blocks
' closing while a mandatory row is empty. Chiama then returns the array, cleared when Esc was
' used.
Partial Public Class Campi
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Each Campi builds its own SOLVILIN, which supplies the language code, the speech engine and
    ''' colour conversion used throughout the form.
    ''' </summary>
    Public SOLVILIN As New SOLVILIN
    Private TGStringhe As New Stringhe

    ''' <summary>
    ''' Codes kept in msTipoValoriDiRitorno choose how each row is collected on close; Numerico and
    ''' assente reuse the values 1 and 2, so comparisons cannot tell them apart from Numero and
    ''' NumeroIntero.
    ''' </summary>
    Public Enum Tipo
        Testo = 0
        Numero = 1
        NumeroIntero = 2
        Data = 3
        Menu = 4
        Password = 5
        Numerico = 1
        assente = 2
    End Enum

    ' Each value equals the Tipo code of the rows whose input it filters.
    Public Enum enumTipoValoriCampo
        Numerico = 3
        EtaCampi = 2
        Decimale = 1
    End Enum

    Private mfAltezzaTextBox As Single
    Private mfPosizioneSinistra As Single
    Private mfLunghezzaTextBox As Single
    Private mbPrimoCampoAggiunto As Boolean

    Private Sub TextBoxMeseGotFocus(ByVal sender As Object, ByVal e As System.EventArgs)
        Me.Refresh()
        mbInizioCampo = True


        Dim liI As Integer
        ' A row's index is the sender's position in its box array, and the same index addresses
        ' msVoceCampo, msValoriDiRitorno and the other per-row arrays.
        liI = Array.IndexOf(moTxtCampoMese, sender)
        moTxtCampoMese(liI).SelectionStart = 0
        msMemCampo = moTxtCampoMese(liI).Text
        ' The first row takes focus once without being read, for example after the mandatory-field
        ' message sets mbNoFocusPrimoCampo; the flag is consumed here.
        If mbNoFocusPrimoCampo And liI = 0 Then
            mbNoFocusPrimoCampo = False
        Else
            If mbExit Then
                mbExit = False
            Else

                Dim lsVoce As String
                Dim lsParoleSpeciali As String


                lsVoce = msVoceCampo(liI) & " " & TGStringhe.Traduzioni("mese")

                ' msMemVoce holds the last label spoken, so refocusing the same month box does not
                ' repeat it; FormClosing clears it to force a new reading.
                If lsVoce = msMemVoce Then
                    Exit Sub
                End If
                ' The special-words argument is filled only for Italian and stays Nothing
                ' otherwise.
                If SOLVILIN.TGLingua = "IT" Then lsParoleSpeciali = TGStringhe.ParoleSpeciali(lsVoce)
                SOLVILIN.TGSintesiVocale.Leggi(lsVoce, lsParoleSpeciali, "", , , True)
                msMemVoce = lsVoce
                ' Blocks the UI thread, polling every 10 ms, until the label is finished so the
                ' value is not spoken over it.
                Do
                Loop Until SOLVILIN.TGSintesiVocale.WaitUntilDone(10)

                If Len(Trim(moTxtCampoMese(liI).Text)) > 0 Then


                    If SOLVILIN.TGLingua = "IT" Then
                        ' In Italian the stored month text goes through Traduzioni before being
                        ' read; other languages read it as typed.
                        SOLVILIN.TGSintesiVocale.Leggi(TGStringhe.Traduzioni(moTxtCampoMese(liI).Text),, "",,, True)
                    Else
                        SOLVILIN.TGSintesiVocale.Leggi(moTxtCampoMese(liI).Text,, "",,, True)
                    End If
                End If
            End If
        End If
    End Sub


    Private Sub TextBoxAnnoGotFocus(ByVal sender As Object, ByVal e As System.EventArgs)
        ' While a list box holds focus the year box does nothing, not even refresh.
        If mbListBoxFocus Then
            Exit Sub
        End If
        Me.Refresh()
        mbInizioCampo = True


        Dim liI As Integer

        liI = Array.IndexOf(moTxtCampoAnno, sender)

        msMemCampo = moTxtCampoAnno(liI).Text
        moTxtCampoAnno(liI).SelectionStart = 0

        mbTextBoxGotFocus = True
        If mbNoFocusPrimoCampo And liI = 0 Then
            mbNoFocusPrimoCampo = False
        Else
            If mbExit Then
                mbExit = False
            Else


                Dim lsVoce As String
                Dim lsParoleSpeciali As String


                lsVoce = msVoceCampo(liI) & " " & TGStringhe.Traduzioni("anno")
                If lsVoce = msMemVoce Then
                    Exit Sub
                End If
                If SOLVILIN.TGLingua = "IT" Then lsParoleSpeciali = TGStringhe.ParoleSpeciali(lsVoce)
                SOLVILIN.TGSintesiVocale.Leggi(lsVoce, lsParoleSpeciali, "", , , True)
                msMemVoce = lsVoce
                Do
                Loop Until SOLVILIN.TGSintesiVocale.WaitUntilDone(10)

                If Len(Trim(moTxtCampoAnno(liI).Text)) > 0 Then
                    SOLVILIN.TGSintesiVocale.Leggi(moTxtCampoAnno(liI).Text,, "",,, True)
                End If
            End If

        End If
    End Sub
    Private Sub TextBoxGiornoLostFocus(ByVal sender As Object, ByVal e As System.EventArgs)
        mbPrimoCarattere = False
        Dim liI As Integer = Array.IndexOf(moTxtCampoGiorno, sender)
        If mbEsc Then
            Exit Sub
        End If
        If mbAnnullato Then
            mbAnnullato = False
            Exit Sub
        End If

        ' DataEstesa may speak the invalid-date message and move focus back to the day box.
        If moTxtCampoMese(liI).Text <> "" And moTxtCampoAnno(liI).Text <> "" Then
            DataEstesa(liI)
        End If

        If mbTextBoxChanged And Not mbEsc And miIndiceCampo > 0 And
            Trim(moTxtCampoGiorno(liI).Text) <> "" And Not mbNoFocusExit Then
            SOLVILIN.TGSintesiVocale.Leggi(moTxtCampoGiorno(liI).Text,, "",,, True)

            Do
            Loop Until SOLVILIN.TGSintesiVocale.WaitUntilDone(10)
        End If

    End Sub
    Private Sub TextBoxMeseLostFocus(ByVal sender As Object, ByVal e As System.EventArgs)
        mbExit = False
        mbPrimoCarattere = False

        If mbEsc Then
            Exit Sub
        End If
        If mbAnnullato Then
            mbAnnullato = False
            Exit Sub
        End If

        Dim liI As Integer = Array.IndexOf(moTxtCampoMese, sender)

        If moTxtCampoGiorno(liI).Text <> "" And moTxtCampoAnno(liI).Text <> "" Then
            DataEstesa(liI)
        End If

        ' A month of "0" is rejected: the error is spoken, the box is emptied and refocused, so
        ' the "1" check below cannot match.
        If moTxtCampoMese(liI).Text = "0" Then
            SOLVILIN.TGSintesiVocale.Leggi(TGStringhe.Traduzioni("meseerratosolonumeri"),, "",,, True)
            moTxtCampoMese(liI).Text = ""
            moTxtCampoMese(liI).Focus()

        End If
        ' Only "1" is turned into a name here: it becomes the translated "gennaio", with accents
        ' removed in Italian, and that name is spoken.
        If moTxtCampoMese(liI).Text = "1" Then
            Dim lsMese As String
            lsMese = "gennaio"
            If SOLVILIN.TGLingua = "IT" Then
                moTxtCampoMese(liI).Text = TGStringhe.EliminaAccenti(TGStringhe.Traduzioni(lsMese))
            Else
                moTxtCampoMese(liI).Text = TGStringhe.Traduzioni(lsMese)
            End If

            SOLVILIN.TGSintesiVocale.Leggi(TGStringhe.Traduzioni(lsMese),, "",,, True)

            Do
            Loop Until SOLVILIN.TGSintesiVocale.WaitUntilDone(10)
        End If
    End Sub
    Private Sub TextBoxLostFocus(ByVal sender As Object, ByVal e As System.EventArgs)
        mbExit = False
        mbPrimoCarattere = False
        ' These flags are checked in order and each leaves before the row's value is stored;
        ' mbNoFocusExit and mbAnnullato are one-shot and reset here.
        If mbShiftPremuto Then
            Exit Sub
        End If
        If mbNoFocusExit Then
            mbNoFocusExit = False
            Exit Sub
        End If

        If mbAnnullato Then
            mbAnnullato = False
            Exit Sub
        End If
        ' As in the date boxes: after Esc the field neither closes the form nor is read. Under Mono the
        ' focused field is told it lost the focus while the closed dialog's window is destroyed, and
        ' a Close there disposed the form, which told the field again, until the stack overflowed.
        If mbEsc Then
            Exit Sub
        End If

        Dim liI As Integer = Array.IndexOf(moTxtCampo, sender)

        ' While mbNoValorediRitorno is set the typed text is not copied into the return array;
        ' FormClosing clears the flag after a mandatory-field failure.
        If Not mbNoValorediRitorno Then
            msValoriDiRitorno(liI) = moTxtCampo(liI).Text
        End If

        ' Leaving the row whose index equals miIndiceCampo, other than by Shift+Tab, closes the
        ' form and so runs the FormClosing checks; when miIndiceCampo is 0 leaving never closes.
        If liI = miIndiceCampo And Not mbTabShiftPremuto Then
            If miIndiceCampo > 0 Then
                Me.Close()
            End If

        Else
            If mbTextBoxChanged And Not mbEsc And miIndiceCampo > 0 And
                Trim(moTxtCampo(liI).Text) <> "" And mbTastoPremuto And Not mbNoFocusExit Then
                mbTextBoxChanged = False
                ' Password rows are never spoken, though the wait below still runs.
                If msTipoValoriDiRitorno(liI) <> CInt(Campi.Tipo.Password) Then

                    SOLVILIN.TGSintesiVocale.Leggi(moTxtCampo(liI).Text,, "",,, True)
                End If
                Do
                Loop Until SOLVILIN.TGSintesiVocale.WaitUntilDone(10)

            End If
        End If


    End Sub
    Private Sub TextBoxAnnoLostFocus(ByVal sender As Object, ByVal e As System.EventArgs)
        mbExit = False
        mbPrimoCarattere = False
        If mbEsc Then
            Exit Sub
        End If
        If mbShiftPremuto Then
            Exit Sub
        End If
        If mbAnnullato Then
            mbAnnullato = False
            Exit Sub
        End If

        Dim liI As Integer = Array.IndexOf(moTxtCampoAnno, sender)

        Dim lsDataCompleta As String

        ' DataEstesa runs even when boxes are empty; its result is the spoken "day month year"
        ' text, or empty when the date is invalid.
        lsDataCompleta = DataEstesa(liI)

        If mbTextBoxChanged And Not mbEsc And miIndiceCampo > 0 And
            Trim(lsDataCompleta) <> "" And liI <> miIndiceCampo And mbTastoPremuto And Not mbTabShiftPremuto Then
            mbTextBoxChanged = False

            SOLVILIN.TGSintesiVocale.Leggi(lsDataCompleta,, "",,, True)

            Do
            Loop Until SOLVILIN.TGSintesiVocale.WaitUntilDone(10)

        End If

        ' An invalid date sets mbCampoNonValido inside DataEstesa, which keeps the last row from
        ' closing the form.
        If liI = miIndiceCampo And Not mbCampoNonValido And Not mbNoFocusPrimoCampo And mbTastoPremuto And Not mbTabShiftPremuto Then
            Me.Close()
        End If
        ' Reset so the next exit from a year box can close the form.
        mbCampoNonValido = False
    End Sub
    ''' <summary>
    ''' The month Tag holds "text|number" and the number after the first "|" builds the date: a Tag
    ''' of "marzo|3" gives "day/3/year" for IsDate, which reads it with the current culture. A valid
    ''' date is stored in msValoriDiRitorno and the function returns the spoken form "day marzo
    ''' year". Any typed but invalid date returns Nothing, and after a key press it also speaks an
    ''' error and refocuses the day box. All boxes blank returns two spaces, which callers trim to
    ''' empty. A Tag without "|" clears the row's value and returns Nothing.
    ''' </summary>
    Private Function DataEstesa(piIndiceCampoCorrente As Integer) As String
        Dim lsData As String
        Dim lsDataCompleta As String
        Dim lsMese As String
        Dim lsMeseTag As String = moTxtCampoMese(piIndiceCampoCorrente).Tag

        ' A day with an empty month gives a Tag lacking "|" a month of 0, so the check below fails
        ' instead of clearing the value.
        If Trim(moTxtCampoGiorno(piIndiceCampoCorrente).Text) <> "" And Trim(moTxtCampoMese(piIndiceCampoCorrente).Text) = "" Then
            lsMeseTag = moTxtCampoMese(piIndiceCampoCorrente).Tag & "|0"
        End If

        If InStr(lsMeseTag, "|") > 0 Then
            Dim lsArray As String()
            lsArray = Split(lsMeseTag, "|")
            lsMese = lsArray(1)

            lsData = moTxtCampoGiorno(piIndiceCampoCorrente).Text & "/" &
                     lsMese & "/" & moTxtCampoAnno(piIndiceCampoCorrente).Text

            lsDataCompleta = moTxtCampoGiorno(piIndiceCampoCorrente).Text & " " &
                        moTxtCampoMese(piIndiceCampoCorrente).Text & " " & moTxtCampoAnno(piIndiceCampoCorrente).Text

            If IsDate(lsData) Then
                msValoriDiRitorno(piIndiceCampoCorrente) = lsData
            Else
                If Trim(moTxtCampoGiorno(piIndiceCampoCorrente).Text) <> "" Or
                   Trim(moTxtCampoMese(piIndiceCampoCorrente).Text) <> "" Or
                   Trim(moTxtCampoAnno(piIndiceCampoCorrente).Text) <> "" Then
                    If mbTastoPremuto Then
                        mbCampoNonValido = True

                        SOLVILIN.TGSintesiVocale.Leggi(TGStringhe.Traduzioni("datanonvalida"),, "",,, True)

                        Do
                        Loop Until SOLVILIN.TGSintesiVocale.WaitUntilDone(10)
                        moTxtCampoGiorno(piIndiceCampoCorrente).Focus()

                    End If
                    ' Leaving here keeps the return value Nothing, so callers trim it to empty and
                    ' speak nothing.
                    Exit Function
                End If
            End If
        Else
            msValoriDiRitorno(piIndiceCampoCorrente) = ""
        End If
        DataEstesa = lsDataCompleta


    End Function

    Private Sub TextBoxValidating(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs)

    End Sub
    Private Sub TextBoxGiornoValidating(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs)

    End Sub
    Private Sub TextBoxMeseValidating(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs)

    End Sub
    Private Sub TextBoxAnnoValidating(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs)

    End Sub
    ''' <summary>
    ''' ShowDialog blocks until the form closes, and FormClosing has filled msValoriDiRitorno by
    ''' then. After Esc, Array.Clear sets every element to Nothing over its full length (UBound +
    ''' 1). The caller gets the form's own array.
    ''' </summary>
    Public Function Chiama(Optional psTitolo As String = "") As Array
        msTitolo = psTitolo
        Me.ShowDialog()

        If mbEsc Then Array.Clear(msValoriDiRitorno, 0, UBound(msValoriDiRitorno) + 1)

        Chiama = msValoriDiRitorno

    End Function

    Public Sub New()

        ' Chiamata necessaria per la finestra di progettazione.
        SOLVILIN.TGSintesiVocale.mbCampi = True
        InitializeComponent()
        ' The speech engine's mbCampi flag is set before the controls are built.
        Me.BackColor = SOLVILIN.ConvertiColore("giallochiaro")

        ' Aggiungere le eventuali istruzioni di inizializzazione dopo la chiamata a InitializeComponent().

    End Sub
    ''' <summary>
    ''' Activated fires each time the window regains focus. mbTitoloLetto keeps the title from being
    ''' read more than once.
    ''' </summary>
    Private Sub Campi_Activated(sender As Object, e As EventArgs) Handles Me.Activated
        If Trim(msTitolo) <> "" Then
            Dim lsParoleSpeciali As String
            If SOLVILIN.TGLingua = "IT" Then lsParoleSpeciali = TGStringhe.ParoleSpeciali(msTitolo)

            If Not mbTitoloLetto Then SOLVILIN.TGSintesiVocale.Leggi(msTitolo, lsParoleSpeciali, "",,, True)

            mbTitoloLetto = True
        End If


        ' Unlike the focus handlers' empty loops, this wait calls DoEvents so the form keeps
        ' painting while the title is spoken.
        Do
            Application.DoEvents()
        Loop Until SOLVILIN.TGSintesiVocale.WaitUntilDone(10)
    End Sub

    Private Sub Campi_FormClosing(sender As Object, e As FormClosingEventArgs) Handles Me.FormClosing
        ' Esc closes at once with no collection or mandatory check.
        If mbEsc Then Exit Sub

        ' Before any key press the close is cancelled and the one-shot focus flags are reset.
        If Not mbTastoPremuto Then
            mbNoFocusPrimoCampo = False
            mbExit = False
            e.Cancel = True
            Exit Sub
        End If

        Dim liI As Integer

        For liI = 0 To UBound(msTipoValoriDiRitorno)

            Select Case msTipoValoriDiRitorno(liI)
                ' Dates are rebuilt as day/month/year from the month Tag. All three boxes blank,
                ' or a day, month and year that make no date (as DataEstesa checks), give an empty
                ' string. A Tag without "|" leaves the earlier value untouched.
                Case CInt(Tipo.Data)
                    Dim lsMeseTag As String = moTxtCampoMese(liI).Tag
                    'gestione della non esistenza del carattere | mese non valido
                    If InStr(lsMeseTag, "|") > 0 Then
                        Dim lsMese As String
                        Dim lsArray As String()
                        lsArray = Split(lsMeseTag, "|")
                        lsMese = lsArray(1)

                        If Trim(moTxtCampoGiorno(liI).Text) = "" And Trim(moTxtCampoMese(liI).Text) = "" And
                           Trim(moTxtCampoAnno(liI).Text) = "" Then
                            msValoriDiRitorno(liI) = ""
                        Else
                            msValoriDiRitorno(liI) = moTxtCampoGiorno(liI).Text &
                                                "/" & lsMese & "/" & moTxtCampoAnno(liI).Text
                            If Not IsDate(msValoriDiRitorno(liI)) Then msValoriDiRitorno(liI) = ""
                        End If
                    End If
                Case CInt(Tipo.Testo), CInt(Tipo.Numero), CInt(Tipo.NumeroIntero), CInt(Tipo.Password)
                    msValoriDiRitorno(liI) = moTxtCampo(liI).Text
                Case CInt(Tipo.Menu)
                    ' Menus return the 1-based selected position as text; with no selection
                    ' SelectedIndex is -1, giving "0".
                    msValoriDiRitorno(liI) = CStr(moLstMenu(liI).SelectedIndex + 1)
            End Select
        Next liI
        Dim lsTitolo As String
        ' Only the first empty mandatory row is reported: its message is shown, closing is
        ' cancelled and focus returns to that row.
        For liI = 0 To UBound(mbObbligatorio)
            If mbObbligatorio(liI) And Trim(msValoriDiRitorno(liI)) = "" Then
                Dim loMessageBox As New MessageBox

                If miIndiceCampo > 0 Then
                    mbNoFocusPrimoCampo = True
                End If
                ' Clearing the last spoken label makes the row's label be read again when focus
                ' comes back.
                msMemVoce = ""
                lsTitolo = TGStringhe.Traduzioni("ilcampo") & " " & Replace(msVoceCampo(liI), ":", "") & ". " & TGStringhe.Traduzioni("obbligatorio")
                SOLVILIN.TGSintesiVocale.Scrivi(lsTitolo,, "", 0, 0, True)
                loMessageBox.Chiama(lsTitolo, MessageBox.Bottoni.Ok, True, "")
                e.Cancel = True
                Select Case msTipoValoriDiRitorno(liI)
                    Case CInt(Tipo.Testo), CInt(Tipo.Numero), CInt(Tipo.NumeroIntero), CInt(Tipo.Password)
                        moTxtCampo(liI).Focus()
                    Case CInt(Tipo.Data)
                        moTxtCampoGiorno(liI).Focus()
                End Select
                mbNoValorediRitorno = False
                Exit Sub
            End If

        Next liI
        ' Makes the LostFocus raised while the form closes return at once; TextBoxLostFocus
        ' consumes the flag.
        mbNoFocusExit = True
        ' Dispose is queued with BeginInvoke so it runs after the closing event has finished.
        Me.BeginInvoke(New MethodInvoker(AddressOf Dispose))
    End Sub

    Private Sub Campi_HandleCreated(sender As Object,
                                        e As System.EventArgs) Handles Me.HandleCreated
        ' The mouse pointer is held inside this form's window while it exists and released when
        ' its handle is destroyed.
        BloccaPuntatore(Me)
    End Sub

    Private Sub Campi_HandleDestroyed(sender As Object,
                                        e As System.EventArgs) Handles Me.HandleDestroyed
        SbloccaPuntatore(Me)
    End Sub


    ''' <summary>
    ''' Returns the text before the first "|" of a month Tag, so "marzo|3" gives "marzo"; a Tag
    ''' without "|" comes back whole.
    ''' </summary>
    Public Function DettaglioMese(psTagMese As String) As String
        Dim liPosizione As Integer

        liPosizione = InStr(psTagMese, "|")

        If (liPosizione > 0) Then
            DettaglioMese = Mid(psTagMese, 1, liPosizione - 1)
        Else
            DettaglioMese = psTagMese
        End If

    End Function

    ''' <summary>
    ''' Set only in Campi_Activated and never reset, so the title is read once per form instance.
    ''' </summary>
    Dim mbTitoloLetto As Boolean

End Class
