Imports System.Reflection

' The video section behind the licence, driven with the keys. The licence check stays in force: each
' test opens the video menu as the program's licensed branch does, calling the program's own
' (Private) NuovoMenu("youtube"). Searches are answered by the web stand-in's catalogue.
Public Class VideoTests
    Implements IClassFixture(Of CartellaProgramma)

    Private ReadOnly msDataBase As String

    Public Sub New(poCartella As CartellaProgramma)
        Web.ServerWeb.Registra()
        msDataBase = poCartella.Cartella & "\DataBase\Impostazioni.mdb"
    End Sub

    ''' <summary>The program's NuovoMenu, called as the program calls it.</summary>
    Private Shared Sub NuovoMenu(poMenu As MivaTro.MenuPrincipale, psIdMenu As String)
        GetType(MivaTro.MenuPrincipale).GetMethod("NuovoMenu", BindingFlags.NonPublic Or BindingFlags.Instance).Invoke(poMenu, New Object() {psIdMenu, False, False})
        Programma.Attendi(500)
    End Sub

    Private Function ApriVideo() As MivaTro.MenuPrincipale
        Dim loMenu = Programma.Avvia()
        NuovoMenu(loMenu, "youtube")
        Return loMenu
    End Function

    ''' <summary>
    ''' The listening menu. Its entry appears in the video menu once the player page reports the video
    ''' playing; Mono renders no page here, so the test opens it as the program does when that entry is
    ''' chosen. The video is the one chosen with the keys; its title would come from the page.
    ''' </summary>
    Private Shared Sub ApriAscolto(poMenu As MivaTro.MenuPrincipale)
        NuovoMenu(poMenu, "ascoltoyoutube")
        Assert.Equal("ascoltoyoutube", Programma.MenuCorrente(poMenu).Tag)
    End Sub

    ''' <summary>Types words in the search form and returns to the results.</summary>
    Private Shared Sub Cerca(poMenu As MivaTro.MenuPrincipale, psParole As String)
        Programma.Premi("Return", "=" & psParole, "Return")
    End Sub

    Private Function Voci(poMenu As MivaTro.MenuPrincipale) As String()
        Dim loForm = poMenu.moForm(poMenu.miIndiceFormCorrente)
        Return loForm.TGVociMenu.Take(Programma.MenuCorrente(poMenu).Items.Count).ToArray()
    End Function

    Private Function Titoli(poMenu As MivaTro.MenuPrincipale) As String()
        Return Programma.MenuCorrente(poMenu).Items.Cast(Of Object).Select(Function(loVoce) Trim(loVoce.ToString)).ToArray()
    End Function

    ''' <summary>What the magnifier of the current menu window shows while the keys are pressed.</summary>
    Private Function Mostrato(poMenu As MivaTro.MenuPrincipale, ParamArray pasTasti() As String) As List(Of String)
        Dim loTesti As New List(Of String)
        Dim loIngranditore As Control = poMenu.moForm(poMenu.miIndiceFormCorrente).SOLVILIN.TGSintesiVocale.ing.Controls(0)
        Dim loGestore As EventHandler = Sub() loTesti.Add(Trim(loIngranditore.Text))
        AddHandler loIngranditore.TextChanged, loGestore
        Programma.Premi(pasTasti)
        RemoveHandler loIngranditore.TextChanged, loGestore
        Return loTesti
    End Function

    Private Function Dati(psSql As String) As String()
        Dim loDb As New SOLVILIN.DataBase
        loDb.ApriConnessione(msDataBase)
        Dim loRighe = loDb.Query(psSql, "Dati").Tables("Dati").Rows.Cast(Of DataRow).Select(Function(loRiga) String.Join("|", loRiga.ItemArray)).ToArray()
        loDb.ChiudiConnessione()
        Return loRighe
    End Function

    Private Sub Esegui(ParamArray pasSql() As String)
        Dim loDb As New SOLVILIN.DataBase
        loDb.ApriConnessione(msDataBase)
        For Each lsSql In pasSql
            Assert.True(loDb.Command(lsSql), lsSql)
        Next
        loDb.ChiudiConnessione()
    End Sub

    Private Shared Function Data(piMinuto As Integer) As String
        Return "#1/2/2024 10:" & piMinuto & ":0#"
    End Function

    ''' <summary>The player is the program's WebBrowser, added to the main window when a video starts.</summary>
    Private Shared Function Player(poMenu As MivaTro.MenuPrincipale) As WebBrowser
        Return poMenu.Controls.OfType(Of WebBrowser).SingleOrDefault()
    End Function

    ' Three videos as a list keeps them: id, title, duration.
    Private Shared ReadOnly masVideo As String() = {"'Rj5sM1tQa4N','Lezione di chitarra',487", "'Gv8kU2yDp6P','Documentario sul mare',1540",
                                                    "'Pz4dH9sKq1F','Le quattro stagioni',3723"}

    ''' <summary>A list with its videos in order, as the program stores one.</summary>
    Private Sub Lista(psNome As String, ParamArray pasVideo() As String)
        Esegui("Insert Into YOUTUBELISTE ( NOMELISTA) values ('" & psNome & "')")
        For liI = 0 To UBound(pasVideo)
            Esegui("Insert Into YOUTUBELISTEVIDEO ( IDLISTA, IDVIDEO, TITOLO, DURATA, NRORDINE) Select INDICE," & pasVideo(liI) & "," & (liI + 1) &
                   " From YOUTUBELISTE Where NOMELISTA='" & psNome & "'")
        Next
    End Sub

    ''' <summary>
    ''' From the video menu: Liste, the list at that place, and its management menu. Each menu opens on the
    ''' item it was left on: Home first.
    ''' </summary>
    Private Shared Function Gestione(piLista As Integer) As String()
        Return {"Home", "Down", "Down", "Down", "Down", "Down", "Return", "Home"}.Concat(Enumerable.Repeat("Down", piLista)).Concat(
               {"Return", "Home", "Down", "Down", "Return", "Home"}).ToArray()
    End Function

    <Fact>
    Public Sub RicercaElencaITitoliConLaDurataESiSalva()
        Esegui("Delete From YOUTUBERICERCHERECENTI")
        Dim loMenu = ApriVideo()
        Try
            ' An empty search is refused by the form; Esc leaves it, and nothing changes.
            Programma.Premi("Return", "Return", "Escape")
            Assert.Equal("youtube", Programma.MenuCorrente(loMenu).Tag)
            Assert.Empty(Dati("Select CHIAVERICERCA From YOUTUBERICERCHERECENTI"))

            Cerca(loMenu, "pianoforte")
            Assert.Equal("ricercarisultatiyoutube", Programma.MenuCorrente(loMenu).Tag)
            Assert.Equal({"Concerto per pianoforte in la minore - primo movimento", "Il gatto che suona il pianoforte", "Sonata per violino e pianoforte"}, Titoli(loMenu))
            Assert.Equal("linkvideoyoutube|#link#|/watch?v=Xb7pL0wNc5E|#secondi#|754", Voci(loMenu)(0))
            ' F1 reads the item's details: its duration in words.
            Assert.Contains("12 minuti, e 34 secondi", Mostrato(loMenu, "F1"))
            Assert.Equal({"pianoforte"}, Dati("Select CHIAVERICERCA From YOUTUBERICERCHERECENTI"))

            ' Choosing a video starts the player path: the player joins the main window.
            Assert.Null(Player(loMenu))
            Programma.Premi("Down", "Return")
            Assert.NotNull(Player(loMenu))
            Assert.Equal("ricercarisultatiyoutube", Programma.MenuCorrente(loMenu).Tag)
        Finally
            loMenu.Dispose()
        End Try
    End Sub

    <Fact>
    Public Sub RicercheRecentiDallaPiuVecchiaLaPiuVecchiaEsceERipetute()
        ' A full list: thirty searches, "vecchia" the oldest.
        Esegui("Delete From YOUTUBERICERCHERECENTI")
        Esegui(Enumerable.Range(1, 30).Select(Function(liI) "Insert Into YOUTUBERICERCHERECENTI ( CHIAVERICERCA, DATARICERCA) values ('" &
                                                  If(liI = 1, "vecchia", If(liI = 2, "gatto", "parola" & liI)) & "'," & Data(liI) & ")").ToArray())
        Dim loMenu = ApriVideo()
        Try
            Cerca(loMenu, "mare")
            Programma.Premi("Escape", "Down", "Down", "Down", "Down", "Return")
            Assert.Equal("ricercheinyoutuberecenti", Programma.MenuCorrente(loMenu).Tag)
            Dim lasAttese = {"gatto"}.Concat(Enumerable.Range(3, 28).Select(Function(liI) "parola" & liI)).Concat({"mare"}).ToArray()
            Assert.Equal(lasAttese, Titoli(loMenu))
            Assert.Equal(29, Programma.MenuCorrente(loMenu).SelectedIndex)

            ' From the newest, Down goes round to "gatto": chosen, it is searched again and becomes the newest.
            Programma.Premi("Down", "Return")
            Assert.Equal("ricercarisultatiyoutube", Programma.MenuCorrente(loMenu).Tag)
            Assert.Equal({"Il gatto che suona il pianoforte"}, Titoli(loMenu))
            Programma.Premi("Escape")
            Assert.Equal("ricercheinyoutuberecenti", Programma.MenuCorrente(loMenu).Tag)
            Assert.Equal(30, Dati("Select CHIAVERICERCA From YOUTUBERICERCHERECENTI").Length)
            Assert.DoesNotContain("gatto", Titoli(loMenu).Take(28))
        Finally
            loMenu.Dispose()
        End Try
    End Sub

    <Fact>
    Public Sub IndirizzoScrittoAvviaIlVideoEUnoSbagliatoAvvisa()
        Esegui("Delete From YOUTUBEPREFERITI")
        Dim loMenu = ApriVideo()
        Try
            Programma.Premi("Down", "Return", "=www.youtube.com/video", "Return sleep 4")
            Assert.Null(Player(loMenu))
            Assert.Equal("youtube", Programma.MenuCorrente(loMenu).Tag)

            ' The id is the eleven characters after "v=".
            Programma.Premi("Return", "=https://www.youtube.com/watch?v=kQ3vR8mZt2A", "Return")
            Assert.NotNull(Player(loMenu))
            Assert.Equal("youtube", Programma.MenuCorrente(loMenu).Tag)
            ApriAscolto(loMenu)
            Programma.Premi("Up", "Up", "Up", "Up", "Return sleep 3")
            Assert.Equal("kQ3vR8mZt2A", Dati("Select IDVIDEO From YOUTUBEPREFERITI").Single())
            ' Parameters after the id are no part of it. (The listening menu is left on its first item, where it opens next.)
            Programma.Premi("Home", "Escape", "Home", "Down", "Return", "=https://www.youtube.com/watch?v=Gv8kU2yDp6P&t=42s", "Return")
            ApriAscolto(loMenu)
            Programma.Premi("Up", "Up", "Up", "Up", "Return sleep 3")
            Assert.Equal({"Gv8kU2yDp6P", "kQ3vR8mZt2A"}, Dati("Select IDVIDEO From YOUTUBEPREFERITI Order By IDVIDEO"))
        Finally
            loMenu.Dispose()
        End Try
    End Sub

    <Fact>
    Public Sub PreferitiAggiuntiUnaVoltaEdElencati()
        Esegui("Delete From YOUTUBEPREFERITI")
        Dim loMenu = ApriVideo()
        Try
            Cerca(loMenu, "quattro stagioni")
            Programma.Premi("Return")
            ApriAscolto(loMenu)
            Programma.Premi("Up", "Up", "Up", "Up", "Return", "?", ".")
            ' The box has closed itself, and the menu has the keyboard again: Down goes to the next item.
            Assert.Contains("Inserisci in una lista", Mostrato(loMenu, "Down"))
            Programma.Premi("Up", "Return", "?", ".")
            Assert.Equal({"Pz4dH9sKq1F||3723"}, Dati("Select IDVIDEO, TITOLO, DURATA From YOUTUBEPREFERITI"))

            Programma.Premi("Escape", "Escape", "Down", "Down", "Return")
            Assert.Equal("videoyoutubepreferiti", Programma.MenuCorrente(loMenu).Tag)
            Assert.Equal({"videoyoutubepreferiti|#link#|Pz4dH9sKq1F|#secondi#|3723"}, Voci(loMenu))
        Finally
            loMenu.Dispose()
        End Try
    End Sub

    <Fact>
    Public Sub RecentiDalPiuVecchioAggiornatiELimitatiATrenta()
        Esegui("Delete From YOUTUBERECENTI")
        Esegui(Enumerable.Range(1, 30).Select(Function(liI) "Insert Into YOUTUBERECENTI ( IDVIDEO, TITOLO, DURATA, DATAASCOLTO) values ('video" & liI.ToString("000000") &
                                                  "','Video " & liI & "'," & (60 + liI) & "," & Data(liI) & ")").ToArray())
        Dim loMenu = ApriVideo()
        Try
            Programma.Premi("Down", "Down", "Down", "Return")
            Assert.Equal("videoyoutuberecenti", Programma.MenuCorrente(loMenu).Tag)
            Assert.Equal(Enumerable.Range(1, 30).Select(Function(liI) "Video " & liI), Titoli(loMenu))
            Assert.Equal(29, Programma.MenuCorrente(loMenu).SelectedIndex)

            ' Chosen again, a recent video starts and becomes the newest.
            Programma.Premi("Up", "Return")
            Assert.NotNull(Player(loMenu))
            Assert.Equal("Video 29", Titoli(loMenu).Last())
            Assert.Equal(30, Titoli(loMenu).Length)

            ' A new video listened to: the player page's tick records it (YoutubeRecentiAggiorna) once it
            ' plays; with no page here the test calls it as the tick does. The oldest goes.
            Programma.Premi("Escape")
            Cerca(loMenu, "balene")
            Programma.Premi("Return")
            GetType(MivaTro.MenuPrincipale).GetMethod("YoutubeRecentiAggiorna", BindingFlags.NonPublic Or BindingFlags.Instance).Invoke(loMenu, Nothing)
            Dim lasId = Dati("Select IDVIDEO From YOUTUBERECENTI")
            Assert.Equal(30, lasId.Length)
            Assert.Contains("Gv8kU2yDp6P", lasId)
            Assert.DoesNotContain("video000001", lasId)
        Finally
            loMenu.Dispose()
        End Try
    End Sub

    <Fact>
    Public Sub ListaAscoltataPoiEliminataConISuoiVideo()
        Dim loMenu = ApriVideo()
        Try
            Esegui("Delete From YOUTUBELISTE")
            Lista("Viaggio", masVideo.Take(2).ToArray())
            Lista("Vuota")
            Programma.Premi("Home", "Down", "Down", "Down", "Down", "Down", "Return")
            Assert.Equal({"Viaggio", "Vuota"}, Titoli(loMenu))
            Programma.Premi("Return", "Home", "Return")
            Assert.Equal("youtubelisteelenco", Programma.MenuCorrente(loMenu).Tag)
            ' The whole list is chosen in its order, and the first video starts.
            Assert.Equal({"videoyoutubelista|#link#|Rj5sM1tQa4N|#secondi#|487", "videoyoutubelista|#link#|Gv8kU2yDp6P|#secondi#|1540"},
                         loMenu.moForm(loMenu.miIndiceFormCorrente).TGVociMenuSelezionate)
            Assert.NotNull(Player(loMenu))

            Programma.Premi("Down", "Down", "Return", "End", "Return", "Return sleep 4")
            Assert.Equal({"Vuota"}, Dati("Select NOMELISTA From YOUTUBELISTE"))
            Assert.Empty(Dati("Select IDVIDEO From YOUTUBELISTEVIDEO"))

            ' The whole of the empty list left: a box says it is empty, and nothing of the list listened to before starts again.
            Assert.Equal({"Vuota"}, Titoli(loMenu))
            Assert.Single(Programma.Premi("Return", "Home", "Return", "?", "."))
            Assert.Equal("youtubelisteelenco", Programma.MenuCorrente(loMenu).Tag)
        Finally
            loMenu.Dispose()
        End Try
    End Sub

    <Fact>
    Public Sub ListaCreataDalVideoAscoltatoSenzaDoppioni()
        ' The program makes the list tables when it starts.
        Dim loMenu = ApriVideo()
        Try
            Esegui("Delete From YOUTUBELISTE", "Delete From YOUTUBELISTEVIDEO")
            Cerca(loMenu, "chitarra")
            Programma.Premi("Return")
            ApriAscolto(loMenu)
            ' With no list yet, a form asks the new list's name. The menu keeps its last item: Home first.
            Programma.Premi("Home", "Up", "Up", "Up", "Return sleep 4", "=Musica", "Return sleep 3")
            Assert.Equal({"Musica"}, Dati("Select NOMELISTA From YOUTUBELISTE"))
            Assert.Equal({"kQ3vR8mZt2A|252|1"}, Dati("Select IDVIDEO, DURATA, NRORDINE From YOUTUBELISTEVIDEO"))
            ' Again, into the existing list: the video already there is refused.
            Programma.Premi("Return sleep 2", "Return sleep 2", "Return sleep 4")
            Assert.Single(Dati("Select IDVIDEO From YOUTUBELISTEVIDEO"))
        Finally
            loMenu.Dispose()
        End Try
    End Sub

    <Fact>
    Public Sub ListaRiordinataESalvata()
        Dim loMenu = ApriVideo()
        Try
            Esegui("Delete From YOUTUBELISTE", "Delete From YOUTUBELISTEVIDEO")
            Lista("Viaggio", masVideo)
            ' Ordering: the first video "to the end", then the one now in the middle "to the start"; Esc, Yes: saved.
            Programma.Premi(Gestione(0).Concat({"Return", "?", "Return", "?", "Down", "Return", "?", "Down", "Return", "?", "Down", "Down", "Return", "?",
                                                "Escape", "?", "Return", "?", "."}).ToArray())
            Assert.Equal({"Pz4dH9sKq1F|0", "Gv8kU2yDp6P|1", "Rj5sM1tQa4N|2"}, Dati("Select IDVIDEO, NRORDINE From YOUTUBELISTEVIDEO Order By NRORDINE"))
            Assert.Equal("gestionelista", Programma.MenuCorrente(loMenu).Tag)
            ' The dialogs' magnifiers have gone: the window's own is the only one shown.
            Dim loIngranditore = loMenu.moForm(loMenu.miIndiceFormCorrente).SOLVILIN.TGSintesiVocale.ing
            Assert.Equal({loIngranditore}, loIngranditore.Parent.Controls.Cast(Of Control))
        Finally
            loMenu.Dispose()
        End Try
    End Sub

    <Fact>
    Public Sub ListaRinominataMaNonColNomeDiUnAltra()
        Dim loMenu = ApriVideo()
        Try
            Esegui("Delete From YOUTUBELISTE", "Delete From YOUTUBELISTEVIDEO")
            Lista("Musica", masVideo(0))
            Lista("Viaggio", masVideo(1))
            ' Viaggio, the second list: renamed Musica, refused and asked again; then Mare.
            Dim loDialoghi = Programma.Premi(Gestione(1).Concat({"Down", "Return", "?", "=Musica", "Return", "?", ".", "?", "=Mare", "Return"}).ToArray())
            Assert.Equal(3, loDialoghi.Count)
            Assert.Equal({"Mare", "Musica"}, Dati("Select NOMELISTA From YOUTUBELISTE Order By NOMELISTA"))
            Assert.Equal({"Musica|Rj5sM1tQa4N", "Mare|Gv8kU2yDp6P"}, Dati("Select NOMELISTA, IDVIDEO From YOUTUBELISTE, YOUTUBELISTEVIDEO Where YOUTUBELISTE.INDICE=IDLISTA Order By IDVIDEO Desc"))
        Finally
            loMenu.Dispose()
        End Try
    End Sub

    <Fact>
    Public Sub VideoSpuntatiTolti()
        Dim loMenu = ApriVideo()
        Try
            Esegui("Delete From YOUTUBELISTE", "Delete From YOUTUBELISTEVIDEO")
            Lista("Viaggio", masVideo)
            ' Removal: the first and the last checked with the space bar, Enter, Yes.
            Programma.Premi(Gestione(0).Concat({"Down", "Down", "Return", "Home", "space", "Down", "Down", "space", "Return", "?", "Return", "?", "."}).ToArray())
            Assert.Equal({"Gv8kU2yDp6P"}, Dati("Select IDVIDEO From YOUTUBELISTEVIDEO"))
            Assert.Equal({"Documentario sul mare"}, Titoli(loMenu))
        Finally
            loMenu.Dispose()
        End Try
    End Sub

    <Fact>
    Public Sub VideoSpuntatiAscoltatiInOrdineCasualeEConRipetizione()
        Dim loMenu = ApriVideo()
        Try
            Esegui("Delete From YOUTUBELISTE", "Delete From YOUTUBELISTEVIDEO")
            Lista("Viaggio", masVideo)
            Dim loStringhe As New SOLVILIN.Stringhe
            ' Shuffle on, repetition on: each says so, and its item now offers to turn it off.
            Programma.Premi("Home", "Down", "Down", "Down", "Down", "Down", "Down", "Down", "Return", "?", ".")
            Programma.Premi("Up", "Return", "?", ".")
            Assert.Equal({Trim(loStringhe.Traduzioni("ripetizionedisattivazione")), Trim(loStringhe.Traduzioni("casualitadisattivazione"))},
                         Titoli(loMenu).Skip(6).Select(Function(lsVoce) Trim(loStringhe.EliminaAccenti(lsVoce))))
            ' Listening to the checked videos: the first and the last, in an order of chance; the first starts.
            Programma.Premi("Up", "Return", "Home", "Return", "Home", "Down", "Return", "Home", "space", "Down", "Down", "space", "Return")
            Dim lasScelti = {"youtubelista|#link#|Rj5sM1tQa4N|#secondi#|487", "youtubelista|#link#|Pz4dH9sKq1F|#secondi#|3723"}
            Dim loForm = loMenu.moForm(loMenu.miIndiceFormCorrente)
            Assert.Equal(lasScelti.OrderBy(Function(lsVoce) lsVoce), loForm.TGVociMenuSelezionate.OrderBy(Function(lsVoce) lsVoce))
            Assert.NotNull(Player(loMenu))
            ' Shuffle off: the checked videos are back in the list's order.
            Programma.Premi("Escape", "Escape", "Escape")
            Assert.Equal("youtube", Programma.MenuCorrente(loMenu).Tag)
            Programma.Premi("End", "Return", "?", ".")
            Assert.Equal(lasScelti, loForm.TGVociMenuSelezionate)
        Finally
            loMenu.Dispose()
        End Try
    End Sub
End Class
