' The internet section behind the licence: the licence check, the login and the registration
' answered by the web stand-in, which refuses them.
Public Class LicenzaTests
    Implements IClassFixture(Of CartellaProgramma)

    Public Sub New(poCartella As CartellaProgramma)
        Web.ServerWeb.Registra()
    End Sub

    ' The texts of the message boxes shown while the keys are pressed, one per box, in order
    ' (a timer reads them: its ticks run in the dialogs' own message loops too).
    Private Function Messaggi(ParamArray pasTasti() As String) As List(Of String)
        Dim loVisti As New List(Of Form), loTesti As New List(Of String)
        Dim loTimer As New Timer With {.Interval = 100}
        AddHandler loTimer.Tick, Sub()
                                     For Each loForm In Application.OpenForms.OfType(Of SOLVILIN.MessageBox)().ToList()
                                         If Not loVisti.Contains(loForm) Then
                                             loVisti.Add(loForm)
                                             loTesti.Add(loForm.Controls.OfType(Of TextBox)().First().Text)
                                         End If
                                     Next
                                 End Sub
        loTimer.Start()
        Try
            Programma.Premi(pasTasti)
        Finally
            loTimer.Dispose()
        End Try
        Return loTesti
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
            ' internet, Yes (go on), Yes (I have an identifier), identifier and password: refused;
            ' asked again: Yes, an empty identifier (refused by the form), Esc: asked again; Cancel, No.
            Dim loTesti = Messaggi("Return", "sleep 2", "Return", "sleep 2", "Return", "sleep 3", "=mario", "Return", "=segreta", "Return",
                                   "sleep 12", "Return", "sleep 3", "Return", "Return", "sleep 8", "Escape", "sleep 3", "Escape", "sleep 2", "Escape")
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
End Class
