Imports System.IO

' The databases made from their scripts, through the library's DataBase on the Jet stand-in, with the
' statements the code sends.
Public Class DataBaseTests
    Implements IClassFixture(Of CartellaProgramma)

    ''' <summary>
    ''' Program folder taken from the shared fixture; every database path below is built under its
    ''' DataBase subfolder.
    ''' </summary>
    Private ReadOnly msCartella As String

    Public Sub New(poCartella As CartellaProgramma)
        msCartella = poCartella.Cartella
    End Sub

    ''' <summary>
    ''' Opens the named .mdb and asserts the open succeeded, so a bad path fails here and not at a
    ''' later query; the caller closes the connection.
    ''' </summary>
    Private Function Apri(psNome As String) As SOLVILIN.DataBase
        Dim loDataBase As New SOLVILIN.DataBase
        Assert.True(loDataBase.ApriConnessione(msCartella & "\DataBase\" & psNome & ".mdb"))
        Return loDataBase
    End Function

    <Fact>
    Public Sub RecentiConDateAccess()
        Dim loDb = Apri("Impostazioni")
        ' Jet date literals are month/day/year, and single-digit minutes and seconds such as 9:5:3
        ' are accepted.
        Assert.True(loDb.Command("Insert Into YOUTUBERECENTI ( IDVIDEO, TITOLO, DURATA, DATAASCOLTO) values ('a1','Primo',60,#12/25/2023 9:5:3#)"))
        Assert.True(loDb.Command("Insert Into YOUTUBERECENTI ( IDVIDEO, TITOLO, DURATA, DATAASCOLTO) values ('b2','Secondo',90,#1/2/2024 10:0:0#)"))
        ' The filter 'A1' matches the row stored as 'a1' because text comparison ignores case; a1
        ' moves to 2024-03-07, becoming the newest row.
        Assert.True(loDb.Command("Update YOUTUBERECENTI set DATAASCOLTO=#3/7/2024 23:59:58# Where IDVIDEO='A1'"))
        Dim loRighe = loDb.Query("Select IDVIDEO, TITOLO, DURATA, DATAASCOLTO From YOUTUBERECENTI Order By DATAASCOLTO", "YoutubeRecenti").Tables("YoutubeRecenti").Rows
        ' Ordered by date: b2 (2024-01-02) comes before a1 (2024-03-07), the reverse of insertion
        ' order.
        Assert.Equal({"b2", "a1"}, {loRighe(0)(0), loRighe(1)(0)})
        ' The date comes back as a DateTime with its seconds kept, so it compares equal to the
        ' constructed value.
        Assert.Equal(New DateTime(2024, 3, 7, 23, 59, 58), loRighe(1)(3))
        ' The prune at thirty rows drops the oldest listening.
        Assert.True(loDb.Command("Delete From YOUTUBERECENTI Where DATAASCOLTO=(Select Min(DATAASCOLTO) From YOUTUBERECENTI)"))
        ' Only b2 held the minimum date, so a1 must be the single row left; Single fails on zero
        ' or several rows.
        Assert.Equal("a1", loDb.Query("Select IDVIDEO From YOUTUBERECENTI", "YoutubeRecenti").Tables(0).Rows.Cast(Of DataRow).Single()(0))
        loDb.ChiudiConnessione()
    End Sub

    <Fact>
    Public Sub ListeCreateDalProgrammaCancellanoIVideo()
        Dim loDb = Apri("Impostazioni")
        ' TYPE=1 rows in the system table are local tables, so this count is 0 before the creation
        ' and 1 after it.
        Dim lsEsiste = "Select COUNT(*) From MSYSOBJECTS Where TYPE=1 And NAME='YoutubeListe'"
        Assert.Equal(0, CInt(loDb.Query(lsEsiste, "MSysObjects").Tables(0).Rows(0)(0)))
        ' The tables as MenuPrincipale.AnteprimeEAvvio.vb creates them.
        Assert.True(loDb.Command("Create Table YoutubeListe(Indice autoincrement primary Key,NomeLista Memo Not Null)"))
        Assert.True(loDb.Command("Create Table YoutubeListeVideo(Indice autoincrement primary Key,IDLista Long Not Null,IdVideo Text(15) Not Null,Titolo Text(255) Not Null,Durata Short Not Null,NrOrdine Long Not Null,CONSTRAINT fk_liste FOREIGN KEY (IDLista) REFERENCES YoutubeListe (Indice) ON DELETE CASCADE)"))
        Assert.Equal(1, CInt(loDb.Query(lsEsiste, "MSysObjects").Tables(0).Rows(0)(0)))
        Assert.True(loDb.Command("Insert Into YOUTUBELISTE ( NOMELISTA) values ('Musica')"))
        ' The lowercase 'musica' finds 'Musica' because comparison ignores case; the returned
        ' autoincrement key is then concatenated into the video insert.
        Dim liLista = loDb.Query("Select INDICE From YOUTUBELISTE Where NOMELISTA='musica'", "YoutubeListe").Tables(0).Rows(0)(0)
        Assert.True(loDb.Command("Insert Into YOUTUBELISTEVIDEO ( IDLISTA, IDVIDEO, TITOLO, DURATA, NRORDINE) values (" & liLista & ",'a1','Primo',60,1)"))
        ' A duration beyond Short's range fails, as in Jet.
        Assert.False(loDb.Command("Insert Into YOUTUBELISTEVIDEO ( IDLISTA, IDVIDEO, TITOLO, DURATA, NRORDINE) values (" & liLista & ",'b2','Lungo',40000,2)"))
        ' Deleting the list removes its video through the ON DELETE CASCADE of fk_liste, so the
        ' count that follows is 0.
        Assert.True(loDb.Command("Delete From YOUTUBELISTE Where NOMELISTA='MUSICA'"))
        Assert.Equal(0, CInt(loDb.Query("Select Count(*) From YOUTUBELISTEVIDEO", "YoutubeListeVideo").Tables(0).Rows(0)(0)))
        loDb.ChiudiConnessione()
    End Sub

    <Fact>
    Public Sub MenuDelSalvataggioDaQuery()
        Dim loDb = Apri("GestioneFile")
        ' Reads one menu's items from the saved QUERY object, ordered by NRORDINE; column 0 is the
        ' menu description and column 1 the item id.
        Dim loVoci = Function(psIdMenu As String) loDb.Query("Select MENU.DESCRIZIONEIT, VOCI.IDVOCE, VOCI.VOCEIT, DETTAGLIIT From QUERY Where VOCI.IDMENU='" + psIdMenu + "' Order By VOCI.NRORDINE ASC", "Query").Tables("Query").Rows.Cast(Of DataRow).ToList()
        Dim loFile = loVoci("sceltadiunfile")
        Assert.False(String.IsNullOrEmpty(loFile(0)(0).ToString))
        ' With no recent folders the list ends at cartellerecenti, so it comes last.
        Assert.Equal("cartellerecenti", loFile.Last()(1))
        ' A drive root drops rinominarecartella and every item after it.
        Assert.Equal({"conferma", "cartelle|", "creazionefile", "creazionecartella", "rinominarecartella", "cartellaprecedente", "cartellaradice"}, loVoci("sceltadeldisco").Select(Function(r) r(1).ToString))
        loDb.ChiudiConnessione()
    End Sub

    <Fact>
    Public Sub TraduzioniEParoleSpeciali()
        Dim loStringhe As New SOLVILIN.Stringhe
        ' A translation exists for "ok", lookup ignores the key's case, and an unknown key gives
        ' Nothing.
        Assert.False(String.IsNullOrEmpty(loStringhe.Traduzioni("ok")))
        Assert.Equal(loStringhe.Traduzioni("ok"), loStringhe.Traduzioni("OK"))
        Assert.Null(loStringhe.Traduzioni("chiavechenonce"))
        ' The voice label of the tipo menu.
        Assert.Equal("Maicrosoft Anna ", loStringhe.ParoleSpeciali("¶Microsoft Anna"))
    End Sub

    <Fact>
    Public Sub ImpostazioniPredefiniteScritteERilette()
        Dim loDb = Apri("Impostazioni")
        ' Both settings tables are emptied so that constructing SOLVILIN below finds no stored
        ' settings.
        Assert.True(loDb.Command("Delete From SINTETIZZATOREDIVOCE"))
        Assert.True(loDb.Command("Delete From SCHERMO"))
        ' The first instance finds the tables empty and writes its defaults; the second then loads
        ' those rows, so its properties are what was read back.
        Dim loPrimo As New SOLVILIN.SOLVILIN
        Dim loSecondo As New SOLVILIN.SOLVILIN
        ' One row each: the second instance read them instead of writing again.
        Assert.Equal(1, CInt(loDb.Query("Select Count(*) From SCHERMO", "Schermo").Tables(0).Rows(0)(0)))
        Dim loVoce = loDb.Query("Select SINTESI, VOLUMESINTESI, VELOCITASINTESI From SINTETIZZATOREDIVOCE", "SintetizzatoreDiVoce").Tables(0).Rows
        Assert.Equal(1, loVoce.Count)
        ' Each column is compared as a string, so the test does not depend on the columns' types.
        Assert.Equal({"eSpeak-it", "70", "-1"}, {loVoce(0)(0).ToString, loVoce(0)(1).ToString, loVoce(0)(2).ToString})
        Assert.Equal({70, -1}, {loSecondo.TGVolumeSintesi, loSecondo.TGVelocitaSintesi})
        Assert.Equal({False, False}, {loSecondo.TGIngranditoreDisattivato, loSecondo.TGATuttoSchermo})
        ' The position is converted with CInt so that every element of the array is an Integer.
        Assert.Equal({200, 40, 16, 2}, {loSecondo.TGHeightIngranditore, loSecondo.TGDimensioneCaratteriIngranditore, loSecondo.TGDimensioneCaratteriOrdinari, CInt(loSecondo.TGPosizioneIngranditore)})
        Assert.Equal({"nero", "grigiochiaro", "rossoacceso", "nero", "bianco", "verdechiaro"},
                     {loSecondo.TGColoreDelleLettereIngranditore, loSecondo.TGColoreDelloSfondoIngranditore, loSecondo.TGColoreDelCursoreIngranditore,
                      loSecondo.TGColoreDelleLettereOrdinari, loSecondo.TGColoreDelloSfondoOrdinari, loSecondo.TGColoreDelloSfondo})
        loDb.ChiudiConnessione()
    End Sub
End Class
