''' <summary>
''' A small program using the library as another program does: a window with the magnifier below, a
''' question in a MessageBox, a form of fields in Campi and a choice in a MenuDialog, each printed
''' on the console as it returns.
''' </summary>
Module Esempio
    Private moFinestra As Form
    Private moIngranditore As PictureBox

    Sub Main()
        moFinestra = New Form With {.Text = "Esempio", .Width = 900, .Height = 300}
        moIngranditore = New PictureBox With {.Dock = DockStyle.Fill}
        moFinestra.Controls.Add(moIngranditore)
        AddHandler moFinestra.Shown, AddressOf Dialoghi
        Application.Run(moFinestra)
    End Sub

    ' Each dialog's magnifier is shown in the program's window while the dialog is open.
    Private Sub Mostra(poSolvilin As SOLVILIN.SOLVILIN)
        moIngranditore.Controls.Clear()
        poSolvilin.TGSintesiVocale.ing.Dock = DockStyle.Fill
        moIngranditore.Controls.Add(poSolvilin.TGSintesiVocale.ing)
    End Sub

    Private Sub Dialoghi(sender As Object, e As EventArgs)
        Dim loMessaggio As New SOLVILIN.MessageBox
        Mostra(loMessaggio.SOLVILIN)
        Console.WriteLine("MessageBox: " & loMessaggio.Chiama("Vuoi compilare la scheda?", SOLVILIN.MessageBox.Bottoni.YesNo, False, "Domanda").ToString)

        Dim loCampi As New SOLVILIN.Campi
        loCampi.Aggiungi("Nome:", SOLVILIN.Campi.Tipo.Testo, 30, "nome", "Il tuo nome", "", True)
        loCampi.Aggiungi("Eta:", SOLVILIN.Campi.Tipo.NumeroIntero, 3, "eta", "Gli anni compiuti")
        loCampi.Aggiungi("Nascita:", SOLVILIN.Campi.Tipo.Data, 0, "nascita", "Giorno, mese e anno")
        Mostra(loCampi.SOLVILIN)
        Dim laValori() As String = loCampi.Chiama("Scheda")
        Console.WriteLine("Campi: " & String.Join(" | ", laValori))

        Dim loMenu As New SOLVILIN.MenuDialog
        Mostra(loMenu.SOLVILIN)
        Console.WriteLine("MenuDialog: " & loMenu.Chiama(moIngranditore, "domanda", {"si", "no", "annulla"}))

        moFinestra.Close()
    End Sub
End Module
