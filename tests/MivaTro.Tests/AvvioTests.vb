' The program's start: the main menu loaded from the data, moved, opened and closed with the keys.
Public Class AvvioTests
    Implements IClassFixture(Of CartellaProgramma)

    Public Sub New(poCartella As CartellaProgramma)
    End Sub

    <Fact>
    Public Sub IlMenuPrincipaleSiApreESiPercorre()
        Dim loMenu = Programma.Avvia()
        Try
            ' The list on top when the program starts is the main menu, tagged "principale".
            Dim loLista = Programma.MenuCorrente(loMenu)
            Assert.Equal("principale", loLista.Tag)
            ' Only as many names as the list shows are compared, so TGVociMenu may hold more than
            ' the main menu's items.
            Assert.Equal({"internet", "configurazione"}, loMenu.moForm(0).TGVociMenu.Take(loLista.Items.Count))
            Programma.Premi("Down")
            ' Down moves the selection from the first item to the second, configurazione.
            Assert.Equal(1, loLista.SelectedIndex)
            Programma.Premi("Return")
            ' Enter opens the selected item's submenu, which becomes the current list; Escape then
            ' brings the main menu back on top.
            Assert.Equal("configurazione", Programma.MenuCorrente(loMenu).Tag)
            Programma.Premi("Escape")
            Assert.Equal("principale", Programma.MenuCorrente(loMenu).Tag)
        Finally
            loMenu.Dispose()
        End Try
    End Sub
End Class
