''' <summary>
''' Provides text helpers whose settings come from the SOLVILIN instance created in the constructor.
''' When its TGLingua is "IT", EliminaAccenti and ParoleSpeciali rework text word by word; otherwise
''' they return the input unchanged. ParoleSpeciali and Traduzioni read Access files under
''' PathPrincipale\DataBase, opening and closing a DataBase connection around each lookup.
''' ParoleSpeciali uses EliminaApostrofi and EliminaPunteggiatura to reduce a word to its lookup
''' key. ConvertiTempoInStringa builds a spoken duration from Traduzioni entries, and the other
''' functions are standalone character filters.
''' </summary>
Public Class Stringhe

    Private SOLVILIN As SOLVILIN

    Public Sub New()
        Me.SOLVILIN = New SOLVILIN
    End Sub

    ''' <summary>
    ''' Removes everything from a "&lt;" up to the nearest following "&gt;", so an unclosed "&lt;"
    ''' stays in the text.
    ''' </summary>
    Public Function EliminaTagHTML(ByVal psStringa As String) As String
        EliminaTagHTML = System.Text.RegularExpressions.Regex.Replace(psStringa, "<[^>]*>", "")
    End Function

    Public Function EliminaAccenti(ByVal psStringa As String) As String

        Dim i As Integer
        Dim lsParola As String
        Dim lsStringa As String
        Dim lbInizioFine As Boolean
        Dim lasParole As String()

        If Me.SOLVILIN.TGLingua = "IT" Then

            ' Carriage returns become word breaks, but line feeds stay inside words.
            lasParole = Split(Replace(psStringa, vbCr, " "), " ")

            For i = 0 To UBound(lasParole)
                lasParole(i) = Replace(lasParole(i), "¶", "")
                ' Empty entries left by consecutive spaces skip the rewrite but still get a space
                ' when the words are joined below.
                If Not IsNothing(lasParole(i)) And Len(lasParole(i)) > 0 Then
                    ' A word containing any of these marks has its last two characters set aside,
                    ' and any other word has only its last character set aside. The set-aside
                    ' characters are reattached unchanged after the replacements, so any accents
                    ' in them stay.
                    If InStr(lasParole(i), ",") > 0 Or InStr(lasParole(i), ".") > 0 Or _
                            InStr(lasParole(i), ":") > 0 Or InStr(lasParole(i), ";") > 0 Or _
                            InStr(lasParole(i), "!") > 0 Or InStr(lasParole(i), "?") > 0 Or _
                            InStr(lasParole(i), "'") > 0 Or InStr(lasParole(i), "(") > 0 Or _
                            InStr(lasParole(i), ")") > 0 Or InStr(lasParole(i), """") > 0 Or _
                            InStr(lasParole(i), "<") > 0 Or InStr(lasParole(i), ">") > 0 Or _
                            InStr(lasParole(i), "=") > 0 Or InStr(lasParole(i), "«") > 0 Or _
                            InStr(lasParole(i), "»") > 0 Then

                        lbInizioFine = True

                        ' A lone mark is all kept by the Right below.
                        If Len(lasParole(i)) = 1 Then
                            lsParola = ""
                        Else
                            ' For example, "càpita," keeps "càpit", which becomes "capit", and
                            ' gets "a," back, giving "capita,". A two-character word leaves
                            ' nothing to replace.
                            lsParola = Mid(lasParole(i), 1, Len(lasParole(i)) - 2)
                        End If
                    Else
                        lbInizioFine = False
                        lsParola = Mid(lasParole(i), 1, Len(lasParole(i)) - 1)

                    End If

                    lsParola = Replace(lsParola, "à", "a")
                    lsParola = Replace(lsParola, "á", "a")
                    lsParola = Replace(lsParola, "é", "e")
                    lsParola = Replace(lsParola, "è", "e")
                    lsParola = Replace(lsParola, "ì", "i")
                    lsParola = Replace(lsParola, "í", "i")
                    lsParola = Replace(lsParola, "ò", "o")
                    lsParola = Replace(lsParola, "ó", "o")
                    lsParola = Replace(lsParola, "ù", "u")
                    lsParola = Replace(lsParola, "ú", "u")

                    ' Uppercase accented vowels map to lowercase plain vowels, so "È" becomes "e".
                    lsParola = Replace(lsParola, "À", "a")
                    lsParola = Replace(lsParola, "Á", "a")
                    lsParola = Replace(lsParola, "É", "e")
                    lsParola = Replace(lsParola, "È", "e")
                    lsParola = Replace(lsParola, "Í", "i")
                    lsParola = Replace(lsParola, "Ì", "i")
                    lsParola = Replace(lsParola, "Ò", "o")
                    lsParola = Replace(lsParola, "Ó", "o")
                    lsParola = Replace(lsParola, "Ú", "u")
                    lsParola = Replace(lsParola, "Ù", "u")


                    If lbInizioFine Then
                        lasParole(i) = lsParola & Right(lasParole(i), 2)
                    Else
                        lasParole(i) = lsParola & Right(lasParole(i), 1)
                    End If
                End If
            Next

            lsStringa = ""

            For i = 0 To UBound(lasParole)
                ' Each word is trimmed and followed by one space, so the result always ends with a
                ' space, and an empty input yields " ".
                lsStringa = lsStringa & Trim(lasParole(i)) & " "
            Next

            Return lsStringa
        Else
            Return psStringa
        End If

    End Function

    ''' <summary>
    ''' Replaces words marked with "¶" by the first column (GENERICO) of their row in
    ''' ParoleSpeciali.mdb. Unmarked words pass through, and the result is rejoined with a trailing
    ''' space.
    ''' </summary>
    Public Function ParoleSpeciali(ByVal psStringa As String) As String

        Dim i As Integer
        Dim lsStringa As String
        Dim lsQuery As String
        Dim lasParole As String()
        Dim lsParola As String
        Dim loDataSet As DataSet
        Dim loDataBase As DataBase

        If Me.SOLVILIN.TGLingua = "IT" Then

            loDataSet = New DataSet
            loDataBase = New DataBase

            ' Unlike EliminaAccenti, only spaces split words here, and the words are rejoined
            ' untrimmed.
            lasParole = Split(psStringa, " ")

            For i = 0 To UBound(lasParole)
                If InStr(lasParole(i), "¶") > 0 Then
                    ' A connection is opened and closed for each marked word, not once per call.
                    loDataBase.ApriConnessione(Me.SOLVILIN.PathPrincipale & "\DataBase\ParoleSpeciali.mdb")

                    ' A key whose second character is a dot after elisions are dropped, as in
                    ' "dell'O.N.U.", keeps its dots, giving "O.N.U.". Other keys also lose . : , ;
                    ' ! and ?.
                    If Mid(EliminaApostrofi(lasParole(i)), 2, 1) = "." Then
                        lsParola = EliminaApostrofi(lasParole(i))
                    Else
                        lsParola = EliminaPunteggiatura(EliminaApostrofi(lasParole(i)))
                    End If

                    ' Single quotes in the key are doubled so the value stays inside the SQL
                    ' string literal.
                    lsQuery = "Select GENERICO, REALSPEAK, ELOQUENCE From VOCI Where ID='" & Replace(lsParola, "'", "''") & "'"

                    loDataSet = loDataBase.Query(lsQuery, "Voci")

                    If loDataSet.Tables("Voci").Rows.Count > 0 Then
                        If InStr(Me.SOLVILIN.TGSintesi, "ScanSoftSilvia_Dri40_16kHz") > 0 Then
                            Stop
                        ElseIf InStr(Me.SOLVILIN.TGSintesi, "Eloquence") > 0 Then
                        Else
                            ' When TGSintesi mentions Eloquence, the word is left as it is.
                            ' Otherwise only the key text inside the original word is replaced, so
                            ' a leading elision or trailing punctuation survives.
                            lasParole(i) = Replace(lasParole(i), lsParola, loDataSet.Tables("Voci").Rows(0).Item(0).ToString)
                        End If
                    End If

                    loDataBase.ChiudiConnessione()
                End If
            Next

            lsStringa = ""

            For i = 0 To UBound(lasParole)
                lsStringa = lsStringa & lasParole(i) & " "
            Next

            Return lsStringa
        Else
            Return psStringa
        End If

    End Function

    ''' <summary>
    ''' Removes only sentence punctuation; apostrophes, quotes and brackets are kept.
    ''' </summary>
    Public Function EliminaPunteggiatura(ByVal psStringa As String) As String

        EliminaPunteggiatura = psStringa

        EliminaPunteggiatura = Replace(EliminaPunteggiatura, ".", "")
        EliminaPunteggiatura = Replace(EliminaPunteggiatura, ":", "")
        EliminaPunteggiatura = Replace(EliminaPunteggiatura, ",", "")
        EliminaPunteggiatura = Replace(EliminaPunteggiatura, ";", "")
        EliminaPunteggiatura = Replace(EliminaPunteggiatura, "!", "")
        EliminaPunteggiatura = Replace(EliminaPunteggiatura, "?", "")

    End Function

    Public Function EliminaApostrofi(ByVal psStringa As String) As String

        EliminaApostrofi = psStringa

        ' Longer elisions must come before "l'" and "d'", since each contains one of them. If "l'"
        ' ran first, "dall'acqua" would become "dalacqua" instead of "acqua". Matching is
        ' case-sensitive, so "L'" is kept.
        EliminaApostrofi = Replace(EliminaApostrofi, "quell'", "")
        EliminaApostrofi = Replace(EliminaApostrofi, "dall'", "")
        EliminaApostrofi = Replace(EliminaApostrofi, "nell'", "")
        EliminaApostrofi = Replace(EliminaApostrofi, "sull'", "")
        EliminaApostrofi = Replace(EliminaApostrofi, "all'", "")
        EliminaApostrofi = Replace(EliminaApostrofi, "dell'", "")
        EliminaApostrofi = Replace(EliminaApostrofi, "un'", "")
        EliminaApostrofi = Replace(EliminaApostrofi, "l'", "")
        EliminaApostrofi = Replace(EliminaApostrofi, "d'", "")

    End Function

    ''' <summary>
    ''' Strips the characters Windows forbids in file names; all other characters pass through.
    ''' </summary>
    Public Function EliminaCaratteriFile(ByVal psNomeFile As String) As String

        EliminaCaratteriFile = psNomeFile

        EliminaCaratteriFile = Replace(EliminaCaratteriFile, "/", "")
        EliminaCaratteriFile = Replace(EliminaCaratteriFile, "\", "")
        EliminaCaratteriFile = Replace(EliminaCaratteriFile, ":", "")
        EliminaCaratteriFile = Replace(EliminaCaratteriFile, "*", "")
        EliminaCaratteriFile = Replace(EliminaCaratteriFile, "?", "")
        EliminaCaratteriFile = Replace(EliminaCaratteriFile, """", "")
        EliminaCaratteriFile = Replace(EliminaCaratteriFile, "<", "")
        EliminaCaratteriFile = Replace(EliminaCaratteriFile, ">", "")
        EliminaCaratteriFile = Replace(EliminaCaratteriFile, "|", "")

    End Function

    Public Function Traduzioni(ByVal psVoce As String) As String

        Dim loDataBase As DataBase
        Dim loDataSet As DataSet
        Dim lsQuery As String

        loDataSet = New DataSet
        loDataBase = New DataBase

        loDataBase.ApriConnessione(Me.SOLVILIN.PathPrincipale & "\DataBase\Traduzioni.mdb")

        ' The column is chosen by language, so TGLingua "IT" reads DESCRIZIONEIT. Quotes in the
        ' key are doubled for the SQL literal.
        lsQuery = "Select DESCRIZIONE" & Me.SOLVILIN.TGLingua & " From VOCI Where ID='" & Replace(psVoce, "'", "''") & "'"

        loDataSet = loDataBase.Query(lsQuery, "Voci")

        ' With no matching row, the function returns Nothing, the default of its unassigned
        ' result.
        If loDataSet.Tables("Voci").Rows.Count > 0 Then
            Traduzioni = loDataSet.Tables("Voci").Rows(0).Item(0).ToString
        End If

        loDataBase.ChiudiConnessione()

    End Function

    Public Function ConvertiTempoInStringa(ByVal psTempo As String) As String

        Dim lnOre As Byte
        Dim lnMinuti As Byte
        Dim lnSecondi As Byte

        ' psTempo must parse with CDate. The date part is ignored, so hours range from 0 to 23,
        ' and "00:00:00" yields an empty string.
        lnOre = Hour(CDate(psTempo))
        lnMinuti = Minute(CDate(psTempo))
        lnSecondi = Second(CDate(psTempo))

        psTempo = ""

        If lnOre > 0 Then
            ' One hour uses the single "unora" entry instead of a number followed by "ore".
            If lnOre = 1 Then
                psTempo = Traduzioni("unora")
            Else
                psTempo = lnOre & " " & Traduzioni("ore")
            End If
        End If

        If lnMinuti > 0 Then
            If Not Trim(psTempo) = "" Then
                ' When seconds follow, minutes get a bare comma, and the "e" word moves before the
                ' seconds. So "01:02:03" reads as unora, 2 minuti, e 3 secondi, while "01:02:00"
                ' reads as unora, e 2 minuti, each word coming from Traduzioni.
                If lnSecondi > 0 Then
                    psTempo = psTempo & ", "
                Else
                    psTempo = psTempo & ", " & Traduzioni("e") & " "
                End If
            End If
            If lnMinuti = 1 Then
                psTempo = psTempo & Traduzioni("unminuto")
            Else
                psTempo = psTempo & lnMinuti & " " & Traduzioni("minuti")
            End If
        End If

        If lnSecondi > 0 Then
            If Not Trim(psTempo) = "" Then
                psTempo = psTempo & ", " & Traduzioni("e") & " "
            End If

            If lnSecondi = 1 Then
                psTempo = psTempo & Traduzioni("unsecondo")
            Else
                psTempo = psTempo & lnSecondi & " " & Traduzioni("secondi")
            End If
        End If

        Return psTempo


    End Function

End Class
