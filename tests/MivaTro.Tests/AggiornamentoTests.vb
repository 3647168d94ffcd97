Imports System.IO
Imports System.Reflection

' The update offered at exit and the Facebook plug-in, on the update stand-in (the files of
' "published", with their dates). Each test puts back the output folder as it found it.
Public Class AggiornamentoTests
    Implements IClassFixture(Of CartellaProgramma)

    Private ReadOnly msCartella As String
    Private ReadOnly msPubblicato As String = Path.Combine(Web.ServerWeb.CartellaPubblicata, "MivaTro", "MivaTro.exe")

    Public Sub New(poCartella As CartellaProgramma)
        Web.ServerWeb.Registra()
        msCartella = poCartella.Cartella
    End Sub

    ' A newer build of the program published on the server (the program's own file, dated later).
    Private Sub PubblicaNuovaVersione()
        File.Copy(Path.Combine(msCartella, "MivaTro.exe"), msPubblicato, True)
        File.SetLastWriteTime(msPubblicato, File.GetLastWriteTime(Path.Combine(msCartella, "MivaTro.exe")).AddMinutes(1))
    End Sub

    <Fact>
    Public Sub SenzaAggiornamentoEsceSubito()
        Dim loMenu = Programma.Avvia()
        Try
            Programma.Premi("Escape", "sleep 2")
            Assert.True(loMenu.IsDisposed)
            Assert.False(File.Exists(Path.Combine(msCartella, "_MivaTro.exe")))
        Finally
            loMenu.Dispose()
        End Try
    End Sub

    <Fact>
    Public Sub AnnullaTornaAlMenuPrincipale()
        PubblicaNuovaVersione()
        Dim loMenu = Programma.Avvia()
        Try
            Programma.Premi("Escape", "sleep 3", "Escape", "sleep 2")
            Assert.False(loMenu.IsDisposed)
            Assert.Equal("principale", Programma.MenuCorrente(loMenu).Tag)
        Finally
            File.Delete(msPubblicato)
            loMenu.Dispose()
        End Try
    End Sub

    <Fact>
    Public Sub AggiornamentoScaricatoAllUscita()
        Dim lsSuono = Path.Combine(msCartella, "Suoni", "SelezionaVoce.wav")
        Dim labSuono = File.ReadAllBytes(lsSuono)
        PubblicaNuovaVersione()
        Dim loMenu = Programma.Avvia()
        Dim ldInizio = Date.Now.AddSeconds(-2)
        Try
            ' Yes: the listed files and the databases are downloaded; No: restart later. The
            ' updater, started on closing, waits for this process to end.
            Programma.Premi("Escape", "sleep 3", "Return", "sleep 15", "Down", "Return", "sleep 8")
            Assert.True(loMenu.IsDisposed)
            Assert.Equal(File.ReadAllBytes(msPubblicato), File.ReadAllBytes(Path.Combine(msCartella, "_MivaTro.exe")))
            Assert.Equal(File.ReadAllBytes(Path.Combine(Web.ServerWeb.CartellaPubblicata, "MivaTro", "Suoni", "SelezionaVoce.wav")), File.ReadAllBytes(lsSuono))
            For Each lsDataBase In {"MenuPrincipale", "Traduzioni", "ParoleSpeciali", "GestioneFile"}
                Assert.True(File.GetLastWriteTime(Path.Combine(msCartella, "DataBase", lsDataBase & ".mdb")) >= ldInizio, lsDataBase)
                Assert.False(File.Exists(Path.Combine(msCartella, "DataBase", lsDataBase & ".zip")), lsDataBase)
            Next
        Finally
            ' Without _MivaTro.exe the waiting updater leaves the program as it is.
            File.Delete(Path.Combine(msCartella, "_MivaTro.exe"))
            File.WriteAllBytes(lsSuono, labSuono)
            File.Delete(msPubblicato)
            loMenu.Dispose()
        End Try
    End Sub

    ' The plug-in's processes started since pdDopo, other than poNoti (Mono runs it: its command line names it).
    Private Function Plugin(pdDopo As Date, poNoti As List(Of Process)) As Process()
        Dim loTempo = Stopwatch.StartNew()
        Do
            Programma.Attendi(200)
            Dim loProcessi = Process.GetProcesses().Where(Function(p) File.Exists("/proc/" & p.Id & "/cmdline") AndAlso
                File.ReadAllText("/proc/" & p.Id & "/cmdline").Contains("TGFacebook.exe") AndAlso p.StartTime >= pdDopo AndAlso
                Not poNoti.Any(Function(n) n.Id = p.Id)).ToArray()
            If loProcessi.Length > 0 OrElse loTempo.ElapsedMilliseconds > 15000 Then Return loProcessi
        Loop
    End Function

    <Fact>
    Public Sub FacebookScaricatoEAvviato()
        Dim lsPlugin = Path.Combine(msCartella, "TGFacebook.exe")
        Dim lsDataBase = Path.Combine(msCartella, "DataBase", "Facebook.mdb")
        Dim lsServer = Path.Combine(Web.ServerWeb.CartellaPubblicata, "MivaTro", "Plugins", "TGFacebook.exe")
        Dim loFacebook = GetType(MivaTro.MenuPrincipale).GetMethod("NuovoMenu", BindingFlags.NonPublic Or BindingFlags.Instance)
        Dim loMenu = Programma.Avvia()
        Dim loAvviati As New List(Of Process)
        Try
            ' The first time: the plug-in and its database are downloaded and the plug-in started.
            Dim ldOra = Date.Now.AddSeconds(-1)
            loFacebook.Invoke(loMenu, New Object() {"facebook", False, False})
            loAvviati.AddRange(Plugin(ldOra, loAvviati))
            Assert.Single(loAvviati)
            Assert.Equal(File.ReadAllBytes(lsServer), File.ReadAllBytes(lsPlugin))
            Assert.True(File.Exists(lsDataBase))

            ' Later, with an older plug-in than the server's, it is downloaded again and started.
            File.SetLastWriteTime(lsPlugin, File.GetLastWriteTime(lsServer).AddDays(-1))
            ldOra = Date.Now.AddSeconds(-1)
            loFacebook.Invoke(loMenu, New Object() {"facebook", False, False})
            loAvviati.AddRange(Plugin(ldOra, loAvviati))
            Assert.Equal(2, loAvviati.Count)
            Assert.True(File.GetLastWriteTime(lsPlugin) >= ldOra)
        Finally
            For Each loProcesso In loAvviati
                If Not loProcesso.HasExited Then loProcesso.Kill()
            Next
            File.Delete(lsPlugin)
            File.Delete(lsDataBase)
            loMenu.Dispose()
        End Try
    End Sub
End Class
