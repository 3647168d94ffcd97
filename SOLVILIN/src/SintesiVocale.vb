' Speaks sentences and single characters through one System.Speech synthesizer, and shows the same
' text in a magnifier view held in the public field ing. LeggiCarattere turns each character into
' a word through the Stringhe lookups (Traduzioni, then ParoleSpeciali) and passes it to Leggi.
' Leggi cancels any pending speech, queues the new text asynchronously and then updates the
' magnifier, while Scrivi does only the magnifier update. Interrompi and WaitUntilDone share the
' mbStop flag: a caller polls WaitUntilDone until it returns True, and a stop request ends the
' wait once. The setters push volume and rate to the synthesizer and keep copies in public fields.
Imports System.Speech.Synthesis

''' <summary>
''' Classe per la sintesi vocale.
''' </summary>
Public Class SintesiVocale
    ''' <summary>
    ''' One synthesizer shared by every method, so the selected voice, volume, rate and the queue of
    ''' asynchronous speech carry over from one call to the next.
    ''' </summary>
    Private moVoice As New SpeechSynthesizer()
    ''' <summary>
    ''' Set by Interrompi, and cleared by Leggi, by Scrivi, and by WaitUntilDone after it has
    ''' reported the stop once.
    ''' </summary>
    Private mbStop As Boolean
    ''' <summary>
    ''' Leggi and Scrivi write its Visualizza text and colour the selection of its Ingranditore
    ''' control.
    ''' </summary>
    Public ing As New ingranditorevb
    ''' <summary>
    ''' Leggi replaces this with a new instance on every call, while LeggiCarattere and Scrivi
    ''' create one only when it is still Nothing.
    ''' </summary>
    Dim TGStringhe As Stringhe
    ''' <summary>
    ''' Holds the last value accepted by setVolume; TGVelocitaSintesi below does the same for
    ''' setVelocita.
    ''' </summary>
    Public TGVolumeSintesi As Integer
    Public TGVelocitaSintesi As Integer
    ''' <summary>
    ''' When True, the span about to be overwritten is first repainted with the control's background
    ''' colour, so an earlier highlight does not stay on the new text.
    ''' </summary>
    Public mbCampi As Boolean

    ''' <summary>
    ''' Questa funzione restituisce tutte le voci presenti nel PC
    ''' </summary>
    ''' <returns>Restituisce le voci separate da barra verticale.</returns>
    Public Function getVoci() As String
        ' Each voice adds "|" before its entry, so the result begins with a separator, e.g. two
        ' voices give "|A§idA|B§idB", and splitting on "|" yields an empty first item; with no
        ' voices the result is empty.
        Dim sVoci As String = ""
        For Each voce As InstalledVoice In moVoice.GetInstalledVoices()
            sVoci &= "|" & voce.VoiceInfo.Name & "§" & voce.VoiceInfo.Id
        Next
        Return sVoci
    End Function

    ''' <summary>
    ''' Interrompe la lettura.
    ''' </summary>
    Public Sub Interrompi()
        ' Only raises the flag for WaitUntilDone; speech already queued keeps playing until
        ' InterrompiLeggi or a new Leggi cancels it.
        mbStop = True
    End Sub

    Public Sub InterrompiLeggi()
        ' Cancels the synthesizer queue without touching mbStop, so a waiting caller still ends
        ' only when speaking stops.
        moVoice.SpeakAsyncCancelAll()
    End Sub

    ''' <summary>
    ''' Chiude la fase di lettura quando si finisce la frase.
    ''' </summary>
    ''' <param name="piTimeout">Variabile numerica che indica i secondi di attesa.</param>
    ''' <returns>Ritorna un booleano.</returns>
    Public Function WaitUntilDone(ByVal piTimeout As Integer) As Boolean
        ' A pending stop wins over the synthesizer state: True is returned even while speaking,
        ' and the flag is cleared so the next call looks at the state again.
        If (mbStop) Then
            WaitUntilDone = True
            mbStop = False
        ElseIf (moVoice.State = SynthesizerState.Speaking) Then
            ' False keeps the caller polling; any state other than Speaking, such as Ready or
            ' Paused, counts as done.
            WaitUntilDone = False
        Else
            WaitUntilDone = True
        End If
    End Function

    ''' <summary>
    ''' Legge una frase.
    ''' </summary>
    ''' <param name="psFrase">Frase da leggere.</param>
    ''' <param name="psParoleSpeciali">Parola speciale all'interno della frase.</param>
    ''' <param name="psVoce">Voce che si vuole leggere.</param>
    ''' <param name="piSelStart">Primo carattere selezionato.</param>
    ''' <param name="piSelLength">Lunghezza della selezione.</param>
    ''' <param name="pbIngranditore">Variabile che attiva l'ingranditore del testo.</param>
    Public Sub Leggi(psFrase As String, Optional psParoleSpeciali As String = "", Optional psVoce As String = "", Optional piSelStart As Integer = 0, Optional piSelLength As Integer = 0, Optional pbIngranditore As Boolean = True)
        TGStringhe = New Stringhe
        mbStop = False
        ' Cancelling before queueing makes a new sentence cut off the previous one instead of
        ' waiting behind it.
        moVoice.SpeakAsyncCancelAll()
        ' psParoleSpeciali replaces psFrase only for speech; the magnifier still shows psFrase or
        ' psVoce.
        If psParoleSpeciali <> "" Then
            moVoice.SpeakAsync(psParoleSpeciali)
        Else
            moVoice.SpeakAsync(psFrase)
        End If

        If pbIngranditore Then
            Dim oSOLVILIN As SOLVILIN
            ' With a non-blank psVoce the shown text is psVoce with a highlighted range; if that
            ' range is not valid (start below zero or length zero), the magnifier is left
            ' unchanged.
            If Trim(psVoce) <> "" Then
                If piSelStart >= 0 And piSelLength > 0 Then
                    oSOLVILIN = New SOLVILIN
                    ' The selection spans Len(psVoce) characters of the text still in the control,
                    ' so the colour reset clears the old highlight before the text is replaced.
                    ing.Ingranditore.SelectionStart = 0
                    ing.Ingranditore.SelectionLength = Len(psVoce)
                    If mbCampi Then ing.Ingranditore.SelectionBackColor = ing.Ingranditore.BackColor
                    ing.Visualizza = TGStringhe.EliminaAccenti(psVoce)
                    ' After the text is replaced, e.g. piSelStart 4 and piSelLength 1 colour the
                    ' fifth character with the cursor colour, read from a new SOLVILIN instance
                    ' and converted by its ConvertiColore.
                    ing.Ingranditore.SelectionStart = piSelStart
                    ing.Ingranditore.SelectionLength = piSelLength
                    ing.Ingranditore.SelectionBackColor = oSOLVILIN.ConvertiColore(oSOLVILIN.TGColoreDelCursoreIngranditore)
                End If
            Else
                ' Without psVoce the whole psFrase is shown, accents removed, with no highlight.
                ing.Ingranditore.SelectionStart = 0
                ing.Ingranditore.SelectionLength = Len(psFrase)
                If mbCampi Then ing.Ingranditore.SelectionBackColor = ing.Ingranditore.BackColor
                ing.Visualizza = TGStringhe.EliminaAccenti(psFrase)
            End If
        End If
    End Sub

    ''' <summary>
    ''' Legge un determinato carattere.
    ''' </summary>
    ''' <param name="pcCarattere">Il carattere da leggere.</param>
    ''' <param name="psVoce">Voce che si vuole leggere.</param>
    ''' <param name="piSelStart">Primo carattere selezionato.</param>
    ''' <param name="piSelLength">Lunghezza della selezione.</param>
    ''' <param name="pbIngranditore">Variabile che attiva l'ingranditore del testo.</param>
    Public Sub LeggiCarattere(pcCarattere As Char, Optional psVoce As String = "", Optional piSelStart As Integer = 0, Optional piSelLength As Integer = 0, Optional pbIngranditore As Boolean = True)
        If IsNothing(TGStringhe) Then TGStringhe = New Stringhe
        ' This branch calls Leggi with the phrase alone, so the defaults apply: the spoken word
        ' itself is shown in the magnifier and psVoce and the selection are ignored.
        If Asc(pcCarattere) = 147 Or Asc(pcCarattere) = 148 Then 'VIRGOLETTE ALTE
            Leggi(TGStringhe.ParoleSpeciali(TGStringhe.Traduzioni(pcCarattere)))
        Else
            ' Select Case takes the first matching Case, so "-", "*" and "^", listed both here and
            ' under MATEMATICA, are handled by the first list; both lists do the same lookup.
            Select Case pcCarattere
                Case "#"c, "*"c, "&"c, "@"c, "^"c, "-"c, "_"c, "§"c, "©"c, "®"c, """"c, "‘"c, "’"c, "•"c, "ç"c, "Š"c, "Ž"c, "—"c, "ß"c, "|"c, "\"c 'CASI PARTICOLARI DA TRADURRE
                    Leggi(TGStringhe.ParoleSpeciali(TGStringhe.Traduzioni(pcCarattere)), "", psVoce, piSelStart, piSelLength, pbIngranditore)
                ' The tilde is looked up by the key "tilde" rather than by the character, the same
                ' key used for ã, ñ and õ.
                Case "~"c
                    Leggi(TGStringhe.ParoleSpeciali(TGStringhe.Traduzioni("tilde")), "", psVoce, piSelStart, piSelLength, pbIngranditore)
                Case "."c, ","c, ":"c, ";"c, "!"c, "?"c, "…"c, "¿"c, "¡"c 'PAUSE
                    Leggi(TGStringhe.ParoleSpeciali(TGStringhe.Traduzioni(pcCarattere)), "", psVoce, piSelStart, piSelLength, pbIngranditore)
                Case "€"c, "£"c, "$"c, "¢"c, "("c, ")"c, "["c, "]"c, "{"c, "}"c 'MONETE E PARENTESI
                    Leggi(TGStringhe.ParoleSpeciali(TGStringhe.Traduzioni(pcCarattere)), "", psVoce, piSelStart, piSelLength, pbIngranditore)
                'ACCENTI
                Case "à"c : Leggi("a " + TGStringhe.ParoleSpeciali(TGStringhe.Traduzioni("accentograve")), "", psVoce, piSelStart, piSelLength, pbIngranditore)
                Case "è"c : Leggi("e " + TGStringhe.ParoleSpeciali(TGStringhe.Traduzioni("accentograve")), "", psVoce, piSelStart, piSelLength, pbIngranditore)
                Case "ì"c : Leggi("i " + TGStringhe.ParoleSpeciali(TGStringhe.Traduzioni("accentograve")), "", psVoce, piSelStart, piSelLength, pbIngranditore)
                Case "ò"c : Leggi("o " + TGStringhe.ParoleSpeciali(TGStringhe.Traduzioni("accentograve")), "", psVoce, piSelStart, piSelLength, pbIngranditore)
                Case "ù"c : Leggi("u " + TGStringhe.ParoleSpeciali(TGStringhe.Traduzioni("accentograve")), "", psVoce, piSelStart, piSelLength, pbIngranditore)
                Case "á"c : Leggi("a " + TGStringhe.ParoleSpeciali(TGStringhe.Traduzioni("accentoacuto")), "", psVoce, piSelStart, piSelLength, pbIngranditore)
                Case "é"c : Leggi("e " + TGStringhe.ParoleSpeciali(TGStringhe.Traduzioni("accentoacuto")), "", psVoce, piSelStart, piSelLength, pbIngranditore)
                Case "í"c : Leggi("i " + TGStringhe.ParoleSpeciali(TGStringhe.Traduzioni("accentoacuto")), "", psVoce, piSelStart, piSelLength, pbIngranditore)
                Case "ó"c : Leggi("o " + TGStringhe.ParoleSpeciali(TGStringhe.Traduzioni("accentoacuto")), "", psVoce, piSelStart, piSelLength, pbIngranditore)
                Case "ú"c : Leggi("u " + TGStringhe.ParoleSpeciali(TGStringhe.Traduzioni("accentoacuto")), "", psVoce, piSelStart, piSelLength, pbIngranditore)
                Case "ä"c : Leggi("a " + TGStringhe.ParoleSpeciali(TGStringhe.Traduzioni("dieresi")), "", psVoce, piSelStart, piSelLength, pbIngranditore)
                Case "ë"c : Leggi("e " + TGStringhe.ParoleSpeciali(TGStringhe.Traduzioni("dieresi")), "", psVoce, piSelStart, piSelLength, pbIngranditore)
                Case "ï"c : Leggi("i " + TGStringhe.ParoleSpeciali(TGStringhe.Traduzioni("dieresi")), "", psVoce, piSelStart, piSelLength, pbIngranditore)
                Case "ö"c : Leggi("o " + TGStringhe.ParoleSpeciali(TGStringhe.Traduzioni("dieresi")), "", psVoce, piSelStart, piSelLength, pbIngranditore)
                Case "ü"c : Leggi("u " + TGStringhe.ParoleSpeciali(TGStringhe.Traduzioni("dieresi")), "", psVoce, piSelStart, piSelLength, pbIngranditore)
                Case "ÿ"c : Leggi("y " + TGStringhe.ParoleSpeciali(TGStringhe.Traduzioni("dieresi")), "", psVoce, piSelStart, piSelLength, pbIngranditore)
                Case "â"c : Leggi("a " + TGStringhe.ParoleSpeciali(TGStringhe.Traduzioni("circonflessa")), "", psVoce, piSelStart, piSelLength, pbIngranditore)
                Case "ê"c : Leggi("e " + TGStringhe.ParoleSpeciali(TGStringhe.Traduzioni("circonflessa")), "", psVoce, piSelStart, piSelLength, pbIngranditore)
                Case "î"c : Leggi("i " + TGStringhe.ParoleSpeciali(TGStringhe.Traduzioni("circonflessa")), "", psVoce, piSelStart, piSelLength, pbIngranditore)
                Case "ô"c : Leggi("o " + TGStringhe.ParoleSpeciali(TGStringhe.Traduzioni("circonflessa")), "", psVoce, piSelStart, piSelLength, pbIngranditore)
                Case "û"c : Leggi("u " + TGStringhe.ParoleSpeciali(TGStringhe.Traduzioni("circonflessa")), "", psVoce, piSelStart, piSelLength, pbIngranditore)
                Case "ã"c : Leggi("a " + TGStringhe.ParoleSpeciali(TGStringhe.Traduzioni("tilde")), "", psVoce, piSelStart, piSelLength, pbIngranditore)
                Case "ñ"c : Leggi("n " + TGStringhe.ParoleSpeciali(TGStringhe.Traduzioni("tilde")), "", psVoce, piSelStart, piSelLength, pbIngranditore)
                Case "õ"c : Leggi("o " + TGStringhe.ParoleSpeciali(TGStringhe.Traduzioni("tilde")), "", psVoce, piSelStart, piSelLength, pbIngranditore)
                Case "="c, ">"c, "<"c 'MATEMATICA
                    Leggi(TGStringhe.ParoleSpeciali(TGStringhe.Traduzioni(pcCarattere)), "", psVoce, piSelStart, piSelLength, pbIngranditore)
                Case "+"c, "-"c, "*"c, "/"c, "^"c, "%"c, "‰"c, "±"c, "¼"c, "½"c, "¾"c, "²"c, "³"c
                    Leggi(TGStringhe.ParoleSpeciali(TGStringhe.Traduzioni(pcCarattere)), "", psVoce, piSelStart, piSelLength, pbIngranditore)
                ' The space is spoken with the Traduzioni result directly, with no ParoleSpeciali
                ' step.
                Case " "c
                    Leggi(TGStringhe.Traduzioni("spazio"), "", psVoce, piSelStart, piSelLength, pbIngranditore)
                ' Any other character is spoken as a one-character string, unchanged.
                Case Else
                    Leggi(pcCarattere, "", psVoce, piSelStart, piSelLength, pbIngranditore)
            End Select
        End If
    End Sub

    ''' <summary>
    ''' Visualizza il testo se l'utente non vede
    ''' </summary>
    ''' <param name="psFrase">Frase da scrivere.</param>
    ''' <param name="psParoleSpeciali">Parola speciale all'interno della frase.</param>
    ''' <param name="psVoce">Voce che si vuole scrivere.</param>
    ''' <param name="piSelStart">Primo carattere selezionato.</param>
    ''' <param name="piSelLength">Lunghezza della selezione.</param>
    ''' <param name="pbIngranditore">Variabile che attiva l'ingranditore del testo</param>
    Public Sub Scrivi(psFrase As String, Optional psParoleSpeciali As String = "", Optional psVoce As String = "", Optional piSelStart As Integer = 0, Optional piSelLength As Integer = 0, Optional pbIngranditore As Boolean = True)
        ' Resets the stop flag even though nothing is spoken, so a WaitUntilDone that follows
        ' depends only on the synthesizer state.
        mbStop = False
        If IsNothing(TGStringhe) Then TGStringhe = New Stringhe

        ' Same magnifier update as in Leggi, without the speech and without creating a new
        ' Stringhe.
        If pbIngranditore Then
            Dim oSOLVILIN As SOLVILIN
            If Trim(psVoce) <> "" Then
                If piSelStart >= 0 And piSelLength > 0 Then
                    oSOLVILIN = New SOLVILIN
                    ing.Ingranditore.SelectionStart = 0
                    ing.Ingranditore.SelectionLength = Len(psVoce)
                    If mbCampi Then ing.Ingranditore.SelectionBackColor = ing.Ingranditore.BackColor
                    ing.Visualizza = TGStringhe.EliminaAccenti(psVoce)
                    ' Writes the shown text to the debug output; Debug calls are left out of
                    ' builds without the DEBUG symbol.
                    Debug.Print(TGStringhe.EliminaAccenti(psVoce))
                    ing.Ingranditore.SelectionStart = piSelStart
                    ing.Ingranditore.SelectionLength = piSelLength
                    ing.Ingranditore.SelectionBackColor = oSOLVILIN.ConvertiColore(oSOLVILIN.TGColoreDelCursoreIngranditore)
                End If
            Else
                ing.Ingranditore.SelectionStart = 0
                ing.Ingranditore.SelectionLength = Len(psFrase)
                If mbCampi Then ing.Ingranditore.SelectionBackColor = ing.Ingranditore.BackColor
                ing.Visualizza = TGStringhe.EliminaAccenti(psFrase)
            End If
        End If
    End Sub

    ''' <summary>
    ''' Questa funzione restituisce l'indice della voce
    ''' </summary>
    Public Function getItem(ByVal psIdVoce As String) As Integer
        ' Returns the zero-based position of the first installed voice whose trimmed Id contains
        ' psIdVoce; with no match the function keeps its default 0, the same result as a match on
        ' the first voice.
        Dim liCount As Integer
        liCount = 0
        For Each voce As InstalledVoice In moVoice.GetInstalledVoices()
            ' InStr matches a substring, and an empty psIdVoce matches any Id, so it also returns
            ' 0.
            If InStr(Trim(voce.VoiceInfo.Id), psIdVoce) > 0 Then
                getItem = liCount
                Exit For
            End If
            liCount += 1
        Next
    End Function

    ''' <summary>
    ''' Imposta la voce da usare.
    ''' </summary>
    ''' <param name="psName">Parametro del nome della voce.</param>
    Public Sub setVoce(psName As String)
        ' SelectVoice throws an ArgumentException when no enabled installed voice has this name.
        moVoice.SelectVoice(psName)
    End Sub

    ''' <summary>
    ''' Imposta il volume della voce.
    ''' </summary>
    ''' <param name="piVolume">Variabile che indica il volume.</param>
    Public Sub setVolume(piVolume As Integer)
        ' The synthesizer accepts volumes from 0 to 100 and throws on other values before the
        ' field copy below is updated.
        moVoice.Volume = piVolume
        TGVolumeSintesi = piVolume
    End Sub

    ''' <summary>
    ''' Imposta la velocità della voce.
    ''' </summary>
    ''' <param name="piVelocita">Variabile che indica la velocità.</param>
    Public Sub setVelocita(piVelocita As Integer)
        ' The synthesizer accepts rates from -10 to 10; an out-of-range value throws before
        ' TGVelocitaSintesi changes.
        moVoice.Rate = piVelocita
        TGVelocitaSintesi = piVelocita
    End Sub
End Class
