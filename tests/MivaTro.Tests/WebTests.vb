Imports System.IO

' The web stand-in registered as the start command registers it, read by the program's own code.
Public Class WebTests
    Implements IClassFixture(Of CartellaProgramma)

    Public Sub New(poCartella As CartellaProgramma)
        Web.ServerWeb.Registra()
    End Sub

    <Fact>
    Public Sub LicenzaEIscrizioneSonoRifiutate()
        Dim loMenu As New MivaTro.MenuPrincipale
        Dim loInternet As New SOLVILIN.Internet
        For Each lsUrl As String In {"http://www.vendor.example/TGUtenteVerificatoMivaTro.asp?u=mario&p=segreta&v=50",
                                     "http://www.partner.example/TGUtenteVerificatoPartner.asp?u=mario&p=segreta&v=50",
                                     "http://www.vendor.example/TGImportUtente.asp?User=mario&MotherboardSerialNumber=1&SoloLicenze=True",
                                     "http://www.partner.example/tgsocioesistente.asp?u=mario",
                                     "http://www.vendor.example/tgutenteesistente.asp?u=mario"}
            Assert.False(CBool(loMenu.RitornaValore("", loInternet.CodicePaginaHTML(lsUrl))), lsUrl)
        Next
    End Sub

    <Fact>
    Public Sub RicercaVideoSecondoLeParole()
        Dim loMenu As New MivaTro.MenuPrincipale
        loMenu.Show()
        Application.DoEvents()
        Try
            Assert.Equal({"linkvideoyoutube|#link#|/watch?v=Xb7pL0wNc5E|#secondi#|754",
                          "linkvideoyoutube|#link#|/watch?v=Hc9wE3nFx7K|#secondi#|45",
                          "linkvideoyoutube|#link#|/watch?v=Ao4rN9gWe1Z|#secondi#|362"}, Risultati(loMenu, "pianoforte"))
            Assert.Equal({"linkvideoyoutube|#link#|/watch?v=Pz4dH9sKq1F|#secondi#|3723"}, Risultati(loMenu, "quattro stagioni"))
            ' The page is read 128 bytes at a time: on this page a read ends inside the "è" of the title.
            Assert.Equal({"linkvideoyoutube|#link#|/watch?v=Cz5tV3eMh8Q|#secondi#|435"}, Risultati(loMenu, "un caffè"))
            Assert.Equal("Un caffè in città", loMenu.moForm(loMenu.miIndiceFormCorrente).TGVociMenuLettura(0))
        Finally
            loMenu.Dispose()
        End Try
    End Sub

    ' The values of the results menu the program's parser builds for the words.
    Private Function Risultati(poMenu As MivaTro.MenuPrincipale, psParole As String) As String()
        poMenu.CaricaMenuRisultatiRicercaYoutube("youtuberisultati", psParole)
        Dim loForm As SOLVILIN.Menu = poMenu.moForm(poMenu.miIndiceFormCorrente)
        Return loForm.TGVociMenu.Take(loForm.TGMenu(UBound(loForm.TGMenu)).Items.Count).ToArray()
    End Function

    <Fact>
    Public Sub AggiornamentoElencaIFileEDataIPlugin()
        Dim loMenu As New MivaTro.MenuPrincipale
        Dim loInternet As New SOLVILIN.Internet
        Dim lasFile() As String = Split(loMenu.RitornaValore("", loInternet.CodicePaginaHTML("http://www.aggiornamenti.example/TGFileUpdate.asp")), "|")
        Assert.Equal({"MivaTro.exe", "Suoni/SelezionaVoce.wav"}, lasFile)

        ' AggiornaPlugin compares the plug-in beside the program with the server's Last-Modified.
        Dim lsPlugin As String = Path.Combine(Application.StartupPath, "TGFacebook.exe")
        Dim ldServer As Date = File.GetLastWriteTime(Path.Combine(Web.ServerWeb.CartellaPubblicata, "MivaTro", "Plugins", "TGFacebook.exe"))
        File.WriteAllText(lsPlugin, "")
        Try
            File.SetLastWriteTime(lsPlugin, ldServer.AddDays(-1))
            Assert.True(loInternet.AggiornaPlugin("TGFacebook"))
            File.SetLastWriteTime(lsPlugin, ldServer.AddSeconds(1))
            Assert.False(loInternet.AggiornaPlugin("TGFacebook"))
        Finally
            File.Delete(lsPlugin)
        End Try
        ' A file the server does not have is not received: no empty file takes its place.
        Dim lsNuovo As String = Path.Combine(Application.StartupPath, "_MivaTro.exe")
        loInternet.DownloadFile("http://www.aggiornamenti.example/MivaTro/Manca.exe", lsNuovo, New PictureBox, True, True)
        Assert.False(File.Exists(lsNuovo))
    End Sub
End Class
