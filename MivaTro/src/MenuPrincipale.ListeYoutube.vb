Imports SOLVILIN

Partial Public Class MenuPrincipale
    Inherits SOLVILIN.Form


    'Dice in forma parlata quale sia la sintesi vocale utilizzata
    Private Function SintesiVocaleASchermo(ByVal psIdSintesiVocale As String) As String

        Select Case psIdSintesiVocale
            Case "Vocalizer Expressive Federica Premium High 22kHz"
                Return "Expressive Federica"

            Case "Vocalizer Expressive Luca Premium High 22kHz"
                Return "Expressive Luca"

            Case "Microsoft Anna"
                Return "¶Microsoft Anna"

            Case "eSpeak-it"
                Return "ESpeak"

            Case "ScanSoft Silvia_Dri40_16kHz"
                Return "ScanSoft Silvia"

            ' Unknown synthesizer IDs are spoken exactly as given.
            Case Else
                Return psIdSintesiVocale

        End Select

    End Function


    Private Function CaricaParametriVideoYoutube(ByVal psIdMenu As String, Optional ByVal pbRitornaValore As Boolean = False) As String
        Dim sIdESecondi() As String
        Dim sPartiLink() As String

        ' psIdMenu is expected as "...|#link#|/watch?v=ID|#secondi#|N". For example,
        ' "x|#link#|/watch?v=abc|#secondi#|90" gives ID "abc" and 90 seconds.
        sPartiLink = Split(psIdMenu, "|#link#|")
        sPartiLink(1) = Replace(sPartiLink(1), "/watch?v=", "")
        sIdESecondi = Split(sPartiLink(1), "|#secondi#|")

        ' Without the return flag, the ID and duration are stored for InserisciVideoInUnaLista and
        ' Nothing is returned.
        If pbRitornaValore = False Then
            msIdVideoYoutube = sIdESecondi(0)
            miSecondiVideoYoutube = CLng(sIdESecondi(1))
        Else
            Return sIdESecondi(0)
        End If

        Return Nothing

    End Function

    ''' <summary>
    ''' Picks random source indexes until every slot is filled. A pick of an already-used index
    ''' copies Nothing, which leaves the slot free, so the loop simply tries again.
    ''' </summary>
    Private Sub RandomizeArray(ByRef psArray() As String)

        Dim bInserito As Boolean

        Dim lRnd As System.Random = New System.Random
        Dim iResult As Integer

        Dim sRandomedArray() As String

        ReDim sRandomedArray(UBound(psArray))

        For lCont As Integer = 0 To UBound(sRandomedArray)
            sRandomedArray(lCont) = Nothing
        Next

        bInserito = True

        Do While bInserito = True
            bInserito = False
            iResult = lRnd.Next(0, UBound(sRandomedArray) + 1)

            For lCont As Integer = 0 To UBound(sRandomedArray)
                If sRandomedArray(lCont) Is Nothing Then
                    bInserito = True
                    sRandomedArray(lCont) = psArray(iResult)
                    psArray(iResult) = Nothing
                    Exit For
                End If
            Next
        Loop

        ' ByRef lets the shuffled copy replace the caller's array. The original array is left with
        ' Nothing in each entry.
        psArray = sRandomedArray

    End Sub


    'Numero delle playlist salvate su DataBase
    Private Function ListeYoutubeSalvate() As Integer

        Dim oDataSet As New DataSet
        Dim sSQL As String

        TGDataBase.ApriConnessione(SOLVILIN.PathPrincipale & "\DataBase\Impostazioni.mdb")
        Dim iTotale As Integer

        ' COUNT(*) always returns exactly one row, so Rows(0) exists even with no playlists.
        sSQL = "Select COUNT(*) From YOUTUBELISTE"
        oDataSet = TGDataBase.Query(sSQL, "YoutubeListe")

        iTotale = CInt(oDataSet.Tables("YoutubeListe").Rows(0).Item(0))

        TGDataBase.ChiudiConnessione()

        Return iTotale

    End Function


    Private Function InserisciVideoInUnaLista(ByVal psNomeLista As String) As Boolean
        Dim sSQL As String
        Dim oDataSet As New DataSet

        Dim lIdLista As Long
        Dim lNumeroVideoNelDB As Long

        TGDataBase.ApriConnessione(SOLVILIN.PathPrincipale & "\DataBase\Impostazioni.mdb")

        'controllo se c'è già una lista che ha il nome passato come parametro
        sSQL = "Select Count(*) From YOUTUBELISTE Where NOMELISTA='" & Replace(psNomeLista, "'", "''") & "'"
        oDataSet = TGDataBase.Query(sSQL, "YoutubeListe")
        ' Creating the list first means the INDICE lookup below always finds a row.
        If oDataSet.Tables("YoutubeListe").Rows(0).Item(0) = 0 Then
            'Se la lista non c'è la creo
            sSQL = "Insert Into YOUTUBELISTE ( NOMELISTA) values ('" & Replace(psNomeLista, "'", "''") & "')"
            TGDataBase.Command(sSQL)
        End If

        'prendo l'Id della Lista che c'è o che ho creato.
        sSQL = "Select INDICE From YOUTUBELISTE Where NOMELISTA='" & Replace(psNomeLista, "'", "''") & "'"
        oDataSet = TGDataBase.Query(sSQL, "YoutubeListe")
        lIdLista = CLng(oDataSet.Tables("YoutubeListe").Rows(0).Item(0))

        'calcolo il numero totale di video della lista
        sSQL = "Select Count(*) From YOUTUBELISTEVIDEO Where IDLISTA=" & lIdLista
        oDataSet = TGDataBase.Query(sSQL, "YoutubeListeVideo")
        lNumeroVideoNelDB = CLng(oDataSet.Tables("YoutubeListeVideo").Rows(0).Item(0))

        'Se non è già presente nella stessa lista aggiungo
        sSQL = "Select Count(*) From YOUTUBELISTEVIDEO Where IDLISTA=" & lIdLista & " and IDVIDEO='" & Replace(msIdVideoYoutube, "'", "''") & "'"
        oDataSet = TGDataBase.Query(sSQL, "YoutubeListeVideo")
        If oDataSet.Tables("YoutubeListeVideo").Rows(0).Item(0) = 0 Then
            ' NRORDINE places the video last. A list already holding 3 videos gives the new one 4.
            sSQL = "Insert Into YOUTUBELISTEVIDEO ( IDLISTA, IDVIDEO, TITOLO, DURATA, NRORDINE) values (" & lIdLista & ",'" & Replace(msIdVideoYoutube, "'", "''") & "','" & Replace(msYoutubeTitle, "'", "''") & "'," & miSecondiVideoYoutube & "," & lNumeroVideoNelDB + 1 & ")"
            TGDataBase.Command(sSQL)
        Else
            ' A video already in the list is not added again, and the connection is closed before
            ' returning False.
            MessaggeBoxMivaTro("ilvideoeragiapresentenellalista", True, "", "")

            TGDataBase.ChiudiConnessione()

            Return False
        End If

        TGDataBase.ChiudiConnessione()

        Return True

    End Function

    Private Function YoutubeRinominaLista(ByVal psNuovoNome As String) As Boolean

        Dim oDataSet As New DataSet
        Dim sSQL As String

        Dim sSQLUpdate As String

        Dim bListaModificata As Boolean = False

        TGDataBase.ApriConnessione(SOLVILIN.PathPrincipale & "\DataBase\Impostazioni.mdb")

        'controllo se esiste una lista con quel nome
        sSQL = "Select Count(*) From YOUTUBELISTE Where NOMELISTA='" & Replace(psNuovoNome, "'", "''") & "'"
        oDataSet = TGDataBase.Query(sSQL, "YoutubeListe")
        If oDataSet.Tables("YoutubeListe").Rows(0).Item(0) > 0 Then
            MessaggeBoxMivaTro("nomedellalistagiaesistente", True, "", "")

            TGDataBase.ChiudiConnessione()
        Else
            'se la lista non esiste la rinomino
            sSQL = "Select INDICE From YOUTUBELISTE Where NOMELISTA='" & Replace(msTitoloExtra, "'", "''") & "'"
            oDataSet = TGDataBase.Query(sSQL, "YoutubeListe")
            sSQLUpdate = "Update YOUTUBELISTE set NOMELISTA='" & Replace(psNuovoNome, "'", "''") & "'" & " Where INDICE=" & oDataSet.Tables("YoutubeListe").Rows(0).Item(0)
            TGDataBase.Command(sSQLUpdate)

            TGDataBase.ChiudiConnessione()

            bListaModificata = True
        End If

        Return bListaModificata


    End Function

End Class
