' Turns key-up and key-press events in the form's input boxes into spoken feedback through
' SOLVILIN.TGSintesiVocale, and filters what numeric, integer, date-day and password fields
' accept. Four key-up handlers, for plain fields and for the day, month and year boxes of a date,
' follow one pattern. Each polls Tab and Shift with GetAsyncKeyState into form-wide flags, stops
' early when mbNoKeyUp is set and re-speaks the field around the caret. It then announces lock
' keys, a cleared field, the field text on Shift release, or the field label on Ctrl release. For
' each character WinForms raises KeyPress before KeyUp; when key-press speaks something while
' Shift is held, it sets mbNonLeggereCampo, and the following Shift key-up uses up that flag
' instead of reading the whole field again. Each handler finds its field by the sender's position
' in its text box array and uses that same position in msVoceCampo and, where types matter,
' msTipoValoriDiRitorno.
Imports SOLVILIN.Stringhe
Partial Public Class Campi
    Inherits System.Windows.Forms.Form

    'indice del campo selezionato
    'vettore in cui memorizzare le voci dei campi
    'vettore in cui memorizzare le textbox che rappresentano i campi
    'vettore in cui memorizzare le textbox che rappresentano i giorni
    'vettore in cui memorizzare le textbox che rappresentano i mesi
    'vettore in cui memorizzare le textbox che rappresentano gli anni
    'vettore in cui memorizzare le proprietà dei campi
    'segnala se è stato premuto il tasto shift, se mbNoKeyUp è falsea e serve
    'per non rileggere il campo nel keyup se lo è già stato nel keydown
    'una volta che si lascia il campo indica che c'è stato almeno un carattere scritto
    'in quel campo, e consente di leggere i campi anche senza cambiamento
    'Indica se il testo è cambiato, consente di non leggere i caratteri digitati nel keydown
    'ma solo nel keyup

    'serve per evitare problemi coi tab e gli shift+tab nel keydown e nel keyup
    'serve a non leggere i tasti digitati nel keydown
    'utilizzata per impedire di rilasciare nel keyup

    Private Const msCaratteri As String = "@, §, #, *, &, ^, -, _, ©, ®, """", ‘, ’, •, ç, Š, Ž, —, ß, \, |, ~, ., ,, :, ;, !, ?, …, ¿, ¡, €, £, $, ¢, (, ), [, ], {, }, =, >, <, +, -, *, /, ^, %, ‰, ±, ¼, ½, ¾, ², ³,  "

    ''' <summary>
    ''' Releasing Shift+Tab in a month box raises mbSaltaCampoAnno, and in a year box raises
    ''' mbSaltaCampoGiorno; this file only raises them and never reads or clears them, and it does
    ''' not touch mbSaltaCampoMese at all.
    ''' </summary>
    Private mbSaltaCampoAnno As Boolean
    Private mbSaltaCampoGiorno As Boolean
    Private mbSaltaCampoMese As Boolean


    ''' <summary>
    ''' Any text change raises mbTextBoxChanged; nothing in this file lowers it.
    ''' </summary>
    Private Sub TextBoxChanged(sender As Object, e As EventArgs)
        mbTextBoxChanged = True
    End Sub

    ''' <summary>
    ''' Key-up handler for the plain field boxes in moTxtCampo. The sender must be one of those
    ''' boxes, because Index comes from Array.IndexOf and is used directly as an array subscript.
    ''' </summary>
    Private Sub TextBoxKeyUp(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs)
        Dim lsMessaggio As String
        Dim lsCar As String

        ' Keyboard state is polled with GetAsyncKeyState instead of being taken from e, and any
        ' nonzero result counts as pressed. The three checks run in order: Tab alone raises
        ' mbTabPremuto, Tab with Shift overrides that into mbTabShiftPremuto, and the last check
        ' raises mbTastoPremuto again for Tab or Return, so after Shift+Tab it ends True here even
        ' though the second check cleared it.
        If GetAsyncKeyState(Keys.Tab) Then
            mbTabPremuto = True
            mbTastoPremuto = True
        End If
        If GetAsyncKeyState(Keys.Tab) AndAlso GetAsyncKeyState(Keys.ShiftKey) Then
            mbTabShiftPremuto = True
            mbTastoPremuto = False
            mbTabPremuto = False
        End If
        If GetAsyncKeyState(Keys.Tab) Or GetAsyncKeyState(Keys.Return) Then
            mbTastoPremuto = True
        End If
        ' The polling above still runs when mbNoKeyUp is set, so the Tab flags stay current even
        ' while the rest of the key-up is suppressed.
        If mbNoKeyUp Then
            Exit Sub
        End If
        Dim Index As Integer = Array.IndexOf(moTxtCampo, sender)
        'se è cambiata la selezione
        If Not mbNoCursore And Not mbTabShiftPremuto And Not mbTabPremuto Then
            ' After any key that is not part of a Tab or Shift+Tab move, and unless mbNoCursore is
            ' set, the whole text goes to Scrivi with the caret position; an empty field sends
            ' nothing.
            If moTxtCampo(Index).Text <> "" Then

                'se il tipo valore di ritorno non è <password>, legge il testo del campo
                If CDbl(msTipoValoriDiRitorno(Index)) <> Tipo.Password Then

                    Me.SOLVILIN.TGSintesiVocale.Scrivi(moTxtCampo(Index).Text, "", moTxtCampo(Index).Text & " ", moTxtCampo(Index).SelectionStart, 1, True)

                Else
                    'altrimenti legge gli asterischi
                    For Index2 As Integer = 0 To Len(moTxtCampo(Index).Text) - 1
                        ' One asterisk per character of the password; lsCar starts as Nothing,
                        ' which the & operator treats as empty, so a 3-character password yields
                        ' "***".
                        lsCar = lsCar & "*"
                    Next
                    Me.SOLVILIN.TGSintesiVocale.Scrivi(lsCar, "", lsCar & " ", moTxtCampo(Index).SelectionStart, 1, True)
                End If
            End If
        End If
        ' While mbCtrlPremuto is set, only the release of Ctrl itself is acted on, and it clears
        ' the flag; every other key skips the announcements below and also skips the final
        ' mbTastoPremuto reset.
        If mbCtrlPremuto Then
            If (e.KeyCode = Keys.ControlKey) Then
                mbCtrlPremuto = False
            End If
        Else

            Select Case e.KeyCode

                Case System.Windows.Forms.Keys.CapsLock
                    If My.Computer.Keyboard.CapsLock Then
                        Me.SOLVILIN.TGSintesiVocale.Leggi(TGStringhe.Traduzioni("maiuscolesi"), "", "", 0, 0, True)
                    Else
                        Me.SOLVILIN.TGSintesiVocale.Leggi(TGStringhe.Traduzioni("maiuscoleno"), "", "", 0, 0, True)
                    End If

                Case System.Windows.Forms.Keys.NumLock
                    If My.Computer.Keyboard.NumLock Then
                        Me.SOLVILIN.TGSintesiVocale.Leggi(TGStringhe.Traduzioni("numerisi"), "", "", 0, 0, True)
                    Else
                        Me.SOLVILIN.TGSintesiVocale.Leggi(TGStringhe.Traduzioni("numerino"), "", "", 0, 0, True)
                    End If

                ' Delete and Backspace speak the cleared-field message only when the text left is
                ' blank after Trim, such as after deleting the last character of "a"; a partial
                ' delete says nothing here.
                Case System.Windows.Forms.Keys.Delete, System.Windows.Forms.Keys.Back
                    If Trim(moTxtCampo(Index).Text) = "" Then
                        Me.SOLVILIN.TGSintesiVocale.Leggi(TGStringhe.Traduzioni("campocancellato"), "", "", 0, 0, True)
                    End If

                Case System.Windows.Forms.Keys.Tab, System.Windows.Forms.Keys.Return
                    ' Tab or Return closes the form only when miIndiceCampo is 0; mbTastoPremuto
                    ' is forced True just for the Close call and False right after it, whatever
                    ' the polling set.
                    If miIndiceCampo = 0 Then
                        mbTastoPremuto = True
                        Me.Close()
                        mbTastoPremuto = False
                    End If
                Case System.Windows.Forms.Keys.ShiftKey
                    ' Releasing Shift reads the whole field unless it was part of Shift+Tab or
                    ' key-press already spoke while Shift was held; in that second case
                    ' mbNonLeggereCampo is used up here, so the next Shift release reads normally.
                    If Not mbTabShiftPremuto Then
                        If Not mbNonLeggereCampo Then
                            If Trim(moTxtCampo(Index).Text) <> "" Then
                                ' A password is read as asterisks, as above.
                                If CDbl(msTipoValoriDiRitorno(Index)) <> Tipo.Password Then
                                    Me.SOLVILIN.TGSintesiVocale.Leggi(moTxtCampo(Index).Text, "", "", 0, 0, True)
                                Else
                                    Me.SOLVILIN.TGSintesiVocale.Leggi(StrDup(Len(moTxtCampo(Index).Text), "*"), "", "", 0, 0, True)
                                End If
                            Else
                                Me.SOLVILIN.TGSintesiVocale.Leggi(TGStringhe.Traduzioni("campovuoto"), "", "", 0, 0, True)
                            End If
                        Else
                            mbNonLeggereCampo = False
                        End If
                    End If
                    ' mbShiftPremuto is lowered on every Shift release, whichever branch ran, so
                    ' later key-presses no longer raise mbNonLeggereCampo.
                    mbShiftPremuto = False
                Case System.Windows.Forms.Keys.ControlKey
                    ' Only for Italian is a second text, built by ParoleSpeciali, passed to Leggi;
                    ' for other languages lsMessaggio stays Nothing.
                    If Me.SOLVILIN.TGLingua = "IT" Then
                        lsMessaggio = TGStringhe.ParoleSpeciali(TGStringhe.Traduzioni("campo") & " " & msVoceCampo(Index))
                    End If
                    Me.SOLVILIN.TGSintesiVocale.Leggi(TGStringhe.Traduzioni("campo") & " " & msVoceCampo(Index), lsMessaggio, "", 0, 0, True)
            End Select
            ' mbTastoPremuto survives the key-up only when Tab was polled as pressed; any other
            ' key lowers it.
            If Not mbTabPremuto Then
                mbTastoPremuto = False
            End If
        End If

    End Sub

    ''' <summary>
    ''' Same flow as TextBoxKeyUp for the day box of a date field, but without password masking,
    ''' without the Tab/Return close and without the final Tab-or-Return poll, so after Shift+Tab
    ''' mbTastoPremuto stays False here.
    ''' </summary>
    Private Sub TextBoxGiornoKeyUp(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs)
        If GetAsyncKeyState(Keys.Tab) Then
            mbTabPremuto = True
            mbTastoPremuto = True
        End If
        If GetAsyncKeyState(Keys.Tab) AndAlso GetAsyncKeyState(Keys.ShiftKey) Then
            mbTabShiftPremuto = True
            mbTastoPremuto = False
            mbTabPremuto = False
        End If

        If mbNoKeyUp Then
            Exit Sub
        End If
        ' Index is a position in moTxtCampoGiorno but is also used in msVoceCampo below, so day
        ' box i must belong to field i.
        Dim Index As Integer = Array.IndexOf(moTxtCampoGiorno, sender)
        'se è cambiata la selezione
        If Not mbNoCursore And Not mbTabShiftPremuto And Not mbTabPremuto Then
            If moTxtCampoGiorno(Index).Text <> "" Then
                Me.SOLVILIN.TGSintesiVocale.Scrivi(moTxtCampoGiorno(Index).Text, "", moTxtCampoGiorno(Index).Text & " ", moTxtCampoGiorno(Index).SelectionStart, 1, True)
            End If
        End If
        If mbCtrlPremuto Then
            If (e.KeyCode = Keys.ControlKey) Then
                mbCtrlPremuto = False
            End If
        Else
            Select Case e.KeyCode

                Case System.Windows.Forms.Keys.CapsLock
                    If My.Computer.Keyboard.CapsLock Then
                        Me.SOLVILIN.TGSintesiVocale.Leggi(TGStringhe.Traduzioni("maiuscolesi"), "", "", 0, 0, True)
                    Else
                        Me.SOLVILIN.TGSintesiVocale.Leggi(TGStringhe.Traduzioni("maiuscoleno"), "", "", 0, 0, True)
                    End If
                Case System.Windows.Forms.Keys.NumLock
                    If My.Computer.Keyboard.NumLock Then
                        Me.SOLVILIN.TGSintesiVocale.Leggi(TGStringhe.Traduzioni("numerisi"), "", "", 0, 0, True)
                    Else
                        Me.SOLVILIN.TGSintesiVocale.Leggi(TGStringhe.Traduzioni("numerino"), "", "", 0, 0, True)
                    End If
                Case System.Windows.Forms.Keys.Delete, System.Windows.Forms.Keys.Back
                    If Trim(moTxtCampoGiorno(Index).Text) = "" Then
                        Me.SOLVILIN.TGSintesiVocale.Leggi(TGStringhe.Traduzioni("campocancellato"), "", "", 0, 0, True)
                    End If
                Case System.Windows.Forms.Keys.ShiftKey
                    If Not mbTabShiftPremuto Then
                        If Not mbNonLeggereCampo Then
                            If Trim(moTxtCampoGiorno(Index).Text) <> "" Then
                                Me.SOLVILIN.TGSintesiVocale.Leggi(moTxtCampoGiorno(Index).Text, "", "", 0, 0, True)
                            Else
                                Me.SOLVILIN.TGSintesiVocale.Leggi(TGStringhe.Traduzioni("campovuoto"), "", "", 0, 0, True)
                            End If
                        Else
                            mbNonLeggereCampo = False
                        End If
                    End If
                    mbShiftPremuto = False
                Case System.Windows.Forms.Keys.ControlKey
                    ' The label spoken is the translated word for field, the field name, the
                    ' translated word for day and a colon.
                    Me.SOLVILIN.TGSintesiVocale.Leggi(TGStringhe.Traduzioni("campo") & " " & msVoceCampo(Index) & " " & TGStringhe.Traduzioni("giorno") & ":", "", "", 0, 0, True)
            End Select
            If Not mbTabPremuto Then
                mbTastoPremuto = False
            End If
        End If
    End Sub

    ''' <summary>
    ''' Month-box version of the same key-up flow; it has no Delete/Backspace announcement and no
    ''' Tab/Return close.
    ''' </summary>
    Private Sub TextBoxMeseKeyUp(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs)
        If GetAsyncKeyState(Keys.Tab) Then
            mbTabPremuto = True
            mbTastoPremuto = True
        End If
        If GetAsyncKeyState(Keys.Tab) AndAlso GetAsyncKeyState(Keys.ShiftKey) Then
            mbTabShiftPremuto = True
            mbTastoPremuto = False
            mbTabPremuto = False
        End If

        If mbNoKeyUp Then
            Exit Sub
        End If
        Dim Index As Integer = Array.IndexOf(moTxtCampoMese, sender)
        'se è cambiata la selezione
        If Not mbNoCursore And Not mbTabShiftPremuto And Not mbTabPremuto Then
            If moTxtCampoMese(Index).Text <> "" Then
                Me.SOLVILIN.TGSintesiVocale.Scrivi(moTxtCampoMese(Index).Text, "", moTxtCampoMese(Index).Text & " ", moTxtCampoMese(Index).SelectionStart, 1, True)
            End If
        End If
        ' Uses the event's own Shift and KeyCode, not the polled state: releasing Tab while Shift
        ' is still down in a month box raises mbSaltaCampoAnno.
        If e.Shift AndAlso e.KeyCode = System.Windows.Forms.Keys.Tab Then
            mbSaltaCampoAnno = True
        End If
        If mbCtrlPremuto Then
            If (e.KeyCode = Keys.ControlKey) Then
                mbCtrlPremuto = False
            End If
        Else
            Select Case e.KeyCode

                Case System.Windows.Forms.Keys.CapsLock
                    If My.Computer.Keyboard.CapsLock Then
                        Me.SOLVILIN.TGSintesiVocale.Leggi(TGStringhe.Traduzioni("maiuscolesi"), "", "", 0, 0, True)
                    Else
                        Me.SOLVILIN.TGSintesiVocale.Leggi(TGStringhe.Traduzioni("maiuscoleno"), "", "", 0, 0, True)
                    End If
                Case System.Windows.Forms.Keys.NumLock
                    If My.Computer.Keyboard.NumLock Then
                        Me.SOLVILIN.TGSintesiVocale.Leggi(TGStringhe.Traduzioni("numerisi"), "", "", 0, 0, True)
                    Else
                        Me.SOLVILIN.TGSintesiVocale.Leggi(TGStringhe.Traduzioni("numerino"), "", "", 0, 0, True)
                    End If
                Case System.Windows.Forms.Keys.ShiftKey
                    If Not mbTabShiftPremuto Then
                        If Not mbNonLeggereCampo Then
                            If Trim(moTxtCampoMese(Index).Text) <> "" Then
                                Me.SOLVILIN.TGSintesiVocale.Leggi(moTxtCampoMese(Index).Text, "", "", 0, 0, True)
                            Else
                                Me.SOLVILIN.TGSintesiVocale.Leggi(TGStringhe.Traduzioni("campovuoto"), "", "", 0, 0, True)
                            End If
                        Else
                            mbNonLeggereCampo = False
                        End If
                    End If
                    mbShiftPremuto = False
                Case System.Windows.Forms.Keys.ControlKey
                    Me.SOLVILIN.TGSintesiVocale.Leggi(TGStringhe.Traduzioni("campo") & " " & msVoceCampo(Index) & " " & TGStringhe.Traduzioni("mese") & ":", "", "", 0, 0, True)
            End Select
            If Not mbTabPremuto Then
                mbTastoPremuto = False
            End If
        End If
    End Sub

    ''' <summary>
    ''' Year-box version; like TextBoxKeyUp it repeats the Tab-or-Return poll, and on Shift release
    ''' it reads the field without checking mbNonLeggereCampo.
    ''' </summary>
    Private Sub TextBoxAnnoKeyUp(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs)
        If GetAsyncKeyState(Keys.Tab) Then
            mbTabPremuto = True
            mbTastoPremuto = True
        End If
        If GetAsyncKeyState(Keys.Tab) AndAlso GetAsyncKeyState(Keys.ShiftKey) Then
            mbTabShiftPremuto = True
            mbTastoPremuto = False
            mbTabPremuto = False
        End If
        If GetAsyncKeyState(Keys.Tab) Or GetAsyncKeyState(Keys.Return) Then
            mbTastoPremuto = True
        End If

        If mbNoKeyUp Then
            Exit Sub
        End If
        Dim Index As Integer = Array.IndexOf(moTxtCampoAnno, sender)
        'se è cambiata la selezione
        If Not mbNoCursore And Not mbTabShiftPremuto And Not mbTabPremuto Then
            If moTxtCampoAnno(Index).Text <> "" Then
                Me.SOLVILIN.TGSintesiVocale.Scrivi(moTxtCampoAnno(Index).Text, "", moTxtCampoAnno(Index).Text & " ", moTxtCampoAnno(Index).SelectionStart, 1, True)
            End If
        End If
        ' Releasing Tab with Shift held in a year box raises mbSaltaCampoGiorno.
        If e.Shift AndAlso e.KeyCode = System.Windows.Forms.Keys.Tab Then
            mbSaltaCampoGiorno = True
        End If
        If mbCtrlPremuto Then
            If (e.KeyCode = Keys.ControlKey) Then
                mbCtrlPremuto = False
            End If
        Else
            Select Case e.KeyCode

                Case System.Windows.Forms.Keys.CapsLock
                    If My.Computer.Keyboard.CapsLock Then
                        Me.SOLVILIN.TGSintesiVocale.Leggi(TGStringhe.Traduzioni("maiuscolesi"), "", "", 0, 0, True)
                    Else
                        Me.SOLVILIN.TGSintesiVocale.Leggi(TGStringhe.Traduzioni("maiuscoleno"), "", "", 0, 0, True)
                    End If
                Case System.Windows.Forms.Keys.NumLock
                    If My.Computer.Keyboard.NumLock Then
                        Me.SOLVILIN.TGSintesiVocale.Leggi(TGStringhe.Traduzioni("numerisi"), "", "", 0, 0, True)
                    Else
                        Me.SOLVILIN.TGSintesiVocale.Leggi(TGStringhe.Traduzioni("numerino"), "", "", 0, 0, True)
                    End If
                Case System.Windows.Forms.Keys.Delete, System.Windows.Forms.Keys.Back
                    If Trim(moTxtCampoAnno(Index).Text) = "" Then
                        Me.SOLVILIN.TGSintesiVocale.Leggi(TGStringhe.Traduzioni("campocancellato"), "", "", 0, 0, True)
                    End If
                Case System.Windows.Forms.Keys.ShiftKey
                    If Not mbTabShiftPremuto Then
                        If Trim(moTxtCampoAnno(Index).Text) <> "" Then
                            Me.SOLVILIN.TGSintesiVocale.Leggi(moTxtCampoAnno(Index).Text, "", "", 0, 0, True)
                        Else
                            Me.SOLVILIN.TGSintesiVocale.Leggi(TGStringhe.Traduzioni("campovuoto"), "", "", 0, 0, True)
                        End If
                    End If
                    mbShiftPremuto = False
                Case System.Windows.Forms.Keys.ControlKey
                    Me.SOLVILIN.TGSintesiVocale.Leggi(TGStringhe.Traduzioni("campo") & " " & msVoceCampo(Index) & " " & TGStringhe.Traduzioni("anno") & ":", "", "", 0, 0, True)

            End Select
            If Not mbTabPremuto Then
                mbTastoPremuto = False
            End If
        End If
    End Sub

    ''' <summary>
    ''' Key-press filter and echo for plain fields. It runs before the character reaches the box, so
    ''' Text and SelectionStart still describe the field without the new key; setting e.Handled
    ''' drops the key.
    ''' </summary>
    Private Sub TextBoxKeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs)
        Dim Index As Integer = Array.IndexOf(moTxtCampo, sender)
        If mbCtrlPremuto Then
            Exit Sub
        End If
        ' msTipoValoriDiRitorno must hold numeric text (a Tipo value), since CDbl throws on anything
        ' else.
        If CDbl(msTipoValoriDiRitorno(Index)) = Tipo.Numero Then
            ' A Numero field allows one decimal mark: once the text holds a comma, a further comma
            ' or dot is refused with its own message.
            If InStr(moTxtCampo(Index).Text, ",") > 0 Then
                If e.KeyChar = "," Or e.KeyChar = "." Then
                    Me.SOLVILIN.TGSintesiVocale.Leggi(TGStringhe.Traduzioni("tastononvalidovirgola"), "", "", 0, 0, True)
                    e.Handled = True
                    Exit Sub
                End If
            End If
            ' Digits, comma, dot, Backspace and Enter pass; anything else is refused, and if Shift
            ' is held mbNonLeggereCampo keeps the Shift key-up from reading the field as well.
            If e.KeyChar >= "0" And e.KeyChar <= "9" _
                   Or e.KeyChar = "," Or e.KeyChar = "." Or e.KeyChar = Convert.ToChar(Keys.Back) Or e.KeyChar = Convert.ToChar(Keys.Enter) Then
                e.Handled = False
            Else
                Me.SOLVILIN.TGSintesiVocale.Leggi(TGStringhe.Traduzioni("tastononvalido"), "", "", 0, 0, True)
                e.Handled = True
                If mbShiftPremuto Then
                    mbNonLeggereCampo = True
                End If
                Exit Sub
            End If
            ' A dot is stored as a comma, so the field only ever holds commas and the single-mark
            ' check above catches both: typing 3.5 gives "3,5", after which another "." is
            ' refused.
            If e.KeyChar = "." Then
                e.KeyChar = ","
            End If
        End If
        ' Integer fields accept only digits and Backspace; Enter is outside this set and gets the
        ' invalid-key message.
        If CDbl(msTipoValoriDiRitorno(Index)) = Tipo.NumeroIntero Then
            If e.KeyChar >= "0" And e.KeyChar <= "9" Or e.KeyChar = Convert.ToChar(Keys.Back) Then
                e.Handled = False
            Else
                Me.SOLVILIN.TGSintesiVocale.Leggi(TGStringhe.Traduzioni("tastononvalido"), "", "", 0, 0, True)
                e.Handled = True
                If mbShiftPremuto Then
                    mbNonLeggereCampo = True
                End If
                Exit Sub
            End If
        End If
        Dim arString() As String, NextPos As Integer, PrevPos As Integer, bTrovato As Boolean
        ' Splitting on comma-space gives one separator per item, including the comma itself from
        ' ",, " and a single space as the last item.
        arString = Split(msCaratteri, ", ")

        ' This search decides whether the typed key is a separator. Its test looks only at
        ' e.KeyChar, never at the text, so it ends on the first pass with sA = 0 and leaves
        ' NextPos equal to SelectionStart; PrevPos is computed but not used in this loop.
        For sA As Integer = 0 To Len(moTxtCampo(Index).Text)
            For i As Integer = 0 To UBound(arString)
                PrevPos = Me.moTxtCampo(Index).SelectionStart - sA
                If PrevPos <= 0 Then PrevPos = 1
                If arString(i) = e.KeyChar Then
                    NextPos = Me.moTxtCampo(Index).SelectionStart - sA
                    bTrovato = True
                    Exit For
                End If
            Next
            If bTrovato Then Exit For
        Next
        ' Decimal fields never read words, because "," and "." are separators and would read the
        ' number at every decimal mark. A password's words are never read either.
        If CDbl(msTipoValoriDiRitorno(Index)) = Tipo.Numero Or CDbl(msTipoValoriDiRitorno(Index)) = Tipo.Password Then bTrovato = False
        ' Word echo: walk back from the caret until a separator is found, then speak the text
        ' between it and the caret. Mid is 1-based, so Mid(Text, SelectionStart - sA, 1) is the
        ' character sA places before the caret. Example: "ciao mondo" with the caret at 10 and "."
        ' typed; at sA = 5 the space at position 5 matches, NextPos = 5 and the message is
        ' Mid(text, 6, 5) = "mondo". With no separator, NextPos stays 0 and everything before the
        ' caret is read.
        If Me.SOLVILIN.TGLeggiParole = True And bTrovato Then
            bTrovato = False
            NextPos = 0
            For sA As Integer = 0 To Len(moTxtCampo(Index).Text)
                For i As Integer = 0 To UBound(arString)
                    PrevPos = Me.moTxtCampo(Index).SelectionStart - sA
                    If PrevPos <= 0 Then PrevPos = 1
                    If arString(i) = Mid(moTxtCampo(Index).Text, PrevPos, 1) Then
                        NextPos = Me.moTxtCampo(Index).SelectionStart - sA
                        bTrovato = True
                        Exit For
                    End If
                Next
                If bTrovato Then Exit For
            Next
            Dim message As String = Mid(moTxtCampo(Index).Text, NextPos + 1, Me.moTxtCampo(Index).SelectionStart - (NextPos))
            ' A blank word, as when a separator directly follows another, is not spoken and leaves
            ' mbNonLeggereCampo unchanged.
            If Trim(message) <> "" Then
                Me.SOLVILIN.TGSintesiVocale.Leggi(message, "", "", 0, 0, False)
                If mbShiftPremuto Then
                    mbNonLeggereCampo = True
                End If
            End If
            ' Blocks the key handler, polling WaitUntilDone(10), until speech is done, so the word
            ' finishes before the character echo below starts; it waits even when nothing was
            ' spoken.
            Do While Not Me.SOLVILIN.TGSintesiVocale.WaitUntilDone(10)

            Loop
        End If
        ' Backspace is never spoken as a character.
        If Me.SOLVILIN.TGLeggiCaratteri And (Not Asc(e.KeyChar) = Keys.Back) Then
            ' For a password only the word for "character" is spoken, never the key itself.
            If CDbl(msTipoValoriDiRitorno(Index)) <> Tipo.Password Then
                ' LeggiCarattere receives the key itself, so a separator that just set off a word
                ' echo is also spoken after the word.
                Me.SOLVILIN.TGSintesiVocale.LeggiCarattere(e.KeyChar, "", 0, 0, False)
            Else
                Dim lsMessaggio As String
                ' As with the Ctrl label, only Italian gets a ParoleSpeciali form of the message;
                ' for other languages lsMessaggio is Nothing.
                If Me.SOLVILIN.TGLingua = "IT" Then
                    lsMessaggio = TGStringhe.ParoleSpeciali(TGStringhe.Traduzioni("carattere"))
                End If
                Me.SOLVILIN.TGSintesiVocale.Leggi(TGStringhe.Traduzioni("carattere"), lsMessaggio, "", 0, 0, True)
            End If
            ' Any echo spoken while Shift is held marks the field as already voiced for the coming
            ' Shift key-up.
            If mbShiftPremuto Then
                mbNonLeggereCampo = True
            End If
        End If
    End Sub

    ''' <summary>
    ''' Key-press for day boxes: filtering applies only when the field's type is Data, accepting
    ''' digits and Backspace and echoing accepted digits when character echo is on; for any other
    ''' type every key passes silently.
    ''' </summary>
    Private Sub TextBoxGiornoKeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs)
        Dim Index As Integer = Array.IndexOf(moTxtCampoGiorno, sender)
        If mbCtrlPremuto Then
            Exit Sub
        End If
        If CDbl(msTipoValoriDiRitorno(Index)) = Tipo.Data Then
            If e.KeyChar >= "0" And e.KeyChar <= "9" Or e.KeyChar = Convert.ToChar(Keys.Back) Then
                e.Handled = False
                If Me.SOLVILIN.TGLeggiCaratteri And (Not Asc(e.KeyChar) = Keys.Back) Then
                    Me.SOLVILIN.TGSintesiVocale.LeggiCarattere(e.KeyChar, "", 0, 0, False)
                End If
            Else
                Me.SOLVILIN.TGSintesiVocale.Leggi(TGStringhe.Traduzioni("tastononvalido"), "", "", 0, 0, True)
                e.Handled = True
            End If
        End If
        ' Unlike the plain-field handler, this raises mbNonLeggereCampo whenever Shift is held,
        ' even if nothing was spoken, so the next Shift release in a day box stays silent and only
        ' clears the flag.
        If mbShiftPremuto Then
            mbNonLeggereCampo = True
        End If
    End Sub
End Class
