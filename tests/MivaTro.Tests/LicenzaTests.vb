' The internet section behind the licence: the licence check, the login and the registration
' answered by the web stand-in, which refuses them.
Public Class LicenzaTests
    Implements IClassFixture(Of CartellaProgramma)

    Private ReadOnly msCartella As String

    Public Sub New(poCartella As CartellaProgramma)
        Web.ServerWeb.Registra()
        msCartella = poCartella.Cartella
    End Sub

    ' The texts of the message boxes shown while the keys are pressed, one per box, in order.
    Private Function Messaggi(ParamArray pasTasti() As String) As List(Of String)
        Return Programma.Premi(pasTasti).OfType(Of SOLVILIN.MessageBox).Select(Function(loBox) loBox.Controls.OfType(Of TextBox)().First().Text).ToList()
    End Function

    Private Function Testo(psVoce As String) As String
        Dim loStringhe As New SOLVILIN.Stringhe
        Return loStringhe.EliminaAccenti(loStringhe.Traduzioni(psVoce))
    End Function

    <Fact>
    Public Sub AccessoRifiutatoEIdentificativoVuotoRichiesto()
        Dim loMenu = Programma.Avvia()
        Try
            Assert.False(loMenu.UtenteAbilitato())
            ' internet, Yes (go on), Yes (I have an identifier), identifier and password: refused (the
            ' box closes itself); asked again: Yes, an empty identifier (refused by the form, whose box
            ' closes itself), Tab to the password, Esc: asked again; Cancel, No. "?" waits for each box or form.
            Dim loTesti = Messaggi("Return", "?", "Return", "?", "Return", "?", "=mario", "Return", "=segreta", "Return", "?",
                                   "?", "Return", "?", "Tab", "Tab", "?", ".", "Tab", "Escape", "?", "Escape", "?", "Escape")
            Assert.Equal({Testo("operazionenonconsentita"), Testo("seigiainpossessodiunidentificativo"), Testo("utentenonvalidonomivatro"),
                          Testo("seigiainpossessodiunidentificativo")}, loTesti.Take(4))
            Assert.StartsWith(Trim(Testo("ilcampo")) & " " & Trim(Testo("identificativo")) & ".", loTesti(4))
            Assert.Equal({Testo("seigiainpossessodiunidentificativo"), Testo("operazionenonconsentita")}, loTesti.Skip(5))
            Assert.Equal("principale", Programma.MenuCorrente(loMenu).Tag)
            Assert.False(loMenu.UtenteAbilitato())
        Finally
            loMenu.Dispose()
        End Try
    End Sub

    <Fact>
    Public Sub RegistrazioneRifiutataEPasswordVuotaRichiesta()
        Dim loMenu = Programma.Avvia()
        Try
            ' internet, Yes, No (no identifier yet): the form, filled but for the password, which it asks
            ' for; then the password again, and the refused registration.
            Dim loTesti = Messaggi("Return", "?", "Return", "?", "Down", "Return", "?", "Tab", "=Rossi", "Tab", "=Mario", "Tab",
                                   "=RSSMRA80A01H501U", "Tab", "=1", "Tab", "=01", "Tab", "=1980", "Tab", "=Roma", "Tab", "=Italia", "Tab",
                                   "=Roma", "Tab", "=RM", "Tab", "=00100", "Tab", "=Via Roma 1", "Tab", "=mario@example.org", "Tab",
                                   "Tab", "Tab", "Tab", "=mrossi", "Tab", "Tab", "?", ".", "=segreta", "Tab", "?", "=segreta", "Return", "?", ".")
            Assert.Equal({Testo("operazionenonconsentita"), Testo("seigiainpossessodiunidentificativo")}, loTesti.Take(2))
            Assert.StartsWith(Trim(Testo("ilcampo")) & " " & Trim(Testo("password")) & ".", loTesti(2))
            Assert.Equal(Testo("trasmissioneschedanonriuscita"), loTesti.Last())
            Assert.Equal("principale", Programma.MenuCorrente(loMenu).Tag)
            Assert.False(loMenu.UtenteAbilitato())
            Dim loDb As New SOLVILIN.DataBase
            loDb.ApriConnessione(msCartella & "\DataBase\Impostazioni.mdb")
            Assert.Equal(0, loDb.Query("Select VERIFICATO From ABILITAZIONE", "Abilitazione").Tables("Abilitazione").Rows.Count)
            loDb.ChiudiConnessione()
        Finally
            loMenu.Dispose()
        End Try
    End Sub
End Class
