Imports System.IO
Imports SOLVILIN

' The library's dialogs called as another program calls them, driven with keys through the X server.
Public Class DialoghiTests
    Implements IClassFixture(Of CartellaProgramma)

    Public Sub New(poCartella As CartellaProgramma)
    End Sub

    ''' <summary>
    ''' Chiama blocks in ShowDialog, so a thread starts first and, once the dialog is on screen, presses
    ''' the keys as Programma.Premi does ("Down", "=text"), each once the voice is silent; an Action among
    ''' them runs on the dialog's thread at that point (to look at the dialog while it is open). Chiama then runs here.
    ''' </summary>
    Private Function Durante(Of T)(poDialogo As System.Windows.Forms.Form, poChiama As Func(Of T), ParamArray paoTasti() As Object) As T
        Dim lbRimasto As Boolean
        Dim loTastiera As New Threading.Thread(Sub()
                                                   Dim loTempo = Stopwatch.StartNew()
                                                   Do Until poDialogo.Visible OrElse loTempo.ElapsedMilliseconds > 30000
                                                       Threading.Thread.Sleep(50)
                                                   Loop
                                                   Threading.Thread.Sleep(800)
                                                   For Each loTasto In paoTasti
                                                       Programma.AttendiSilenzio()
                                                       If TypeOf loTasto Is Action Then
                                                           If Not poDialogo.IsDisposed Then poDialogo.Invoke(loTasto)
                                                           Continue For
                                                       End If
                                                       Programma.PremiTasto(loTasto)
                                                       Threading.Thread.Sleep(400)
                                                   Next
                                                   lbRimasto = Programma.ChiudiDialogoRimasto(Function() poDialogo.Visible)
                                               End Sub)
        loTastiera.Start()
        Dim loRisultato = poChiama()
        loTastiera.Join()
        Assert.False(lbRimasto, "The dialog stayed open after the last key.")
        Return loRisultato
    End Function

    Private Shared Function Ingranditore(poSolvilin As SOLVILIN.SOLVILIN) As String
        Return Trim(poSolvilin.TGSintesiVocale.ing.Visualizza)
    End Function

    <Theory>
    <InlineData(MessageBox.Bottoni.Ok, "shift", MessageBox.Valori.Ok, "OK")>
    <InlineData(MessageBox.Bottoni.OkCancel, "Down", MessageBox.Valori.Cancel, "Annulla")>
    <InlineData(MessageBox.Bottoni.YesNo, "Down", MessageBox.Valori.No, "No")>
    <InlineData(MessageBox.Bottoni.YesNoCancel, "Up", MessageBox.Valori.Cancel, "Annulla")>
    Public Sub MessageBoxLeggeIlTestoERendeLaScelta(piBottoni As MessageBox.Bottoni, psTasto As String, piAtteso As MessageBox.Valori, psLetto As String)
        Dim loMsg As New MessageBox
        Dim lsTesto = "Il file esiste gia nella cartella scelta. Vuoi sostituirlo con quello nuovo oppure tenere quello che c'e?"
        Dim liRighe As Integer
        Dim lsVoce As String
        Dim liValore = Durante(loMsg, Function() loMsg.Chiama(lsTesto, piBottoni, False, "Domanda"),
                               New Action(Sub()
                                              Dim loTesto = loMsg.Controls.OfType(Of TextBox)().Single()
                                              liRighe = loTesto.Height \ loTesto.Font.Height
                                          End Sub), psTasto, New Action(Sub() lsVoce = Ingranditore(loMsg.SOLVILIN)), "Return")
        Assert.Equal(piAtteso, liValore)
        Assert.Equal("Domanda", Trim(loMsg.Text))
        ' The text box is as tall as the lines the text wraps into.
        Assert.InRange(liRighe, 2, 4)
        Assert.Equal(psLetto, lsVoce)
    End Sub

    <Fact>
    Public Sub CampiRendeIValoriNellOrdineAggiunto()
        Dim loCampi As New Campi
        Dim loColori As New ListBox
        loColori.Items.AddRange({"Rosso|il rosso", "Verde|il verde", "Blu|il blu"})
        loCampi.Aggiungi("Nome:", Campi.Tipo.Testo, 30)
        loCampi.Aggiungi("Importo:", Campi.Tipo.Numero, 10)
        loCampi.Aggiungi("Eta:", Campi.Tipo.NumeroIntero, 3)
        loCampi.Aggiungi("Nascita:", Campi.Tipo.Data)
        loCampi.Aggiungi("Colore:", Campi.Tipo.Menu, 0, "", "", "0", False, loColori)
        loCampi.Aggiungi("Password:", Campi.Tipo.Password, 20)
        Dim lsVoce, lsRilascio As String
        Dim loValori() As String = Durante(loCampi, Function() loCampi.Chiama("Dati"),
                                           "=Anna Maria", "Tab", "=12.5", "Return", "=42", "Tab",
                                           "=7", "Tab", "1", "2", "Tab", "=1990", "Return",
                                           "Down", "Return", "=segreto", New Action(Sub() lsVoce = Ingranditore(loCampi.SOLVILIN)),
                                           "shift", New Action(Sub() lsRilascio = Ingranditore(loCampi.SOLVILIN)), "Return")
        Assert.Equal({"Anna Maria", "12,5", "42", "7/12/1990", "2", "segreto"}, loValori)
        ' A password's characters are read and shown as "carattere", never as themselves, and releasing
        ' Shift reads it as asterisks.
        Assert.Equal("carattere", lsVoce)
        Assert.Equal("*******", lsRilascio)
    End Sub

    <Fact>
    Public Sub MenuDialogRendeLaVoceScelta()
        Dim loMenu As New MenuDialog
        Dim loIngranditore As New PictureBox
        Dim lsVoci, lsDescrizione As String
        Dim liScelta = Durante(loMenu, Function() loMenu.Chiama(loIngranditore, "domanda", {"si", "no", "annulla"}, Nothing, False, "ilcampo"),
                               New Action(Sub()
                                   lsVoci = String.Join(",", loMenu.Controls.OfType(Of ListBox)().Single().Items.Cast(Of String).Select(Function(s) Trim(s)))
                                   lsDescrizione = Trim(loMenu.Controls.OfType(Of TextBox)().Single().Text)
                               End Sub), "Down", "Down", "Return")
        Assert.Equal(2, liScelta)
        Assert.Equal("Sì,No,Annulla", lsVoci)
        Assert.Equal("Il campo", lsDescrizione)
        Assert.Equal("Annulla", Ingranditore(loMenu.SOLVILIN))
        ' Told not to translate, the items are shown as given.
        loMenu = New MenuDialog
        Assert.Equal(0, Durante(loMenu, Function() loMenu.Chiama(loIngranditore, "domanda", {"si", "no"}, Nothing, True), "Return"))
        Assert.Equal("si", Ingranditore(loMenu.SOLVILIN))
    End Sub

    <Fact>
    Public Sub GestioneFileSalvaInUnaCartellaNuovaEPoiTraLeRecenti()
        Dim lsDocumenti = Environment.GetFolderPath(Environment.SpecialFolder.MyDocuments)
        Dim lsNome = "Salvataggi" & Process.GetCurrentProcess().Id
        Dim lsCartella = Path.Combine(lsDocumenti, lsNome)
        Dim loIngranditore As New PictureBox
        Try
            ' Documenti, then "Crea una cartella", its name typed, then "Salva in" the new folder.
            Dim loFile As New GestioneFile
            Assert.Equal(Path.Combine(lsCartella, "brano.mp3"), Durante(loFile, Function() loFile.Chiama(loIngranditore, "brano.mp3"),
                                                                       "Down", "Down", "Return", "Down", "Down", "Down", "Return", "=" & lsNome, "Return", "Return"))
            Assert.True(Directory.Exists(lsCartella))
            Dim loDb As New DataBase
            loDb.ApriConnessione(loFile.SOLVILIN.PathPrincipale & "\DataBase\Impostazioni.mdb")
            Assert.Equal(lsCartella, loDb.Query("Select PATH From CARTELLERECENTI", "CartelleRecenti").Tables(0).Rows(0)(0))
            loDb.ChiudiConnessione()
            ' The recent folders come last in the first menu. They have no details: F1 reads nothing.
            loFile = New GestioneFile
            Dim lsVoce As String
            Assert.Equal(Path.Combine(lsCartella, "altro.mp3"), Durante(loFile, Function() loFile.Chiama(loIngranditore, "altro.mp3"), "Up", "Return", "F1",
                                                                       New Action(Sub() lsVoce = Ingranditore(loFile.SOLVILIN)), "Return"))
            Assert.EndsWith(lsNome, lsVoce)
            ' This machine's disk is "/".
            loFile = New GestioneFile
            Assert.Equal("/altro.mp3", Durante(loFile, Function() loFile.Chiama(loIngranditore, "altro.mp3"), "Return", "Return", "Return"))
            ' "Salva in Documenti" over a file there, overwriting refused, then the dialog left: no path.
            File.WriteAllText(Path.Combine(lsDocumenti, lsNome & ".mp3"), "")
            loFile = New GestioneFile
            Assert.Null(Durante(loFile, Function() loFile.Chiama(loIngranditore, lsNome & ".mp3"), "Down", "Down", "Return", "Return", "Down", "Return", "Escape", "Escape"))
        Finally
            If Directory.Exists(lsCartella) Then Directory.Delete(lsCartella)
            File.Delete(Path.Combine(lsDocumenti, lsNome & ".mp3"))
        End Try
    End Sub

    <Fact>
    Public Sub CampiRifiutaIlCampoObbligatorioVuotoEIncollaSoloNumeri()
        Dim loCampi As New Campi
        loCampi.Aggiungi("Nome:", Campi.Tipo.Testo, 30, "", "", "", True)
        loCampi.Aggiungi("Eta:", Campi.Tipo.NumeroIntero, 3)
        loCampi.Aggiungi("Data:", Campi.Tipo.Data)
        Dim loValori() As String = Durante(loCampi, Function() loCampi.Chiama(),
                                           "Tab", "Tab", "Tab", "Tab", "Tab", "=Bea", "ctrl+c", "Tab", "ctrl+v",
                                           "Tab", "=5", "Tab", "=05", "Tab", "=2001", "Tab")
        ' Leaving Nome empty is refused and it gets the focus back; "Bea" is no number for Eta.
        Assert.Equal({"Bea", "", "5/5/2001"}, loValori)
    End Sub

    ''' <summary>The text boxes of a Campi form, in the order they were added.</summary>
    Private Shared Function Caselle(poCampi As Campi) As List(Of TextBox)
        Return poCampi.Controls.OfType(Of Panel)().Single().Controls.OfType(Of TextBox)().ToList()
    End Function

    <Fact>
    Public Sub CampiLeggeLUltimaParolaEDopoGiuIlCampoNuovo()
        Dim loCampi As New Campi
        loCampi.Aggiungi("Nome:", Campi.Tipo.Testo, 4)
        loCampi.Aggiungi("Eta:", Campi.Tipo.NumeroIntero, 3)
        Dim lsParola, lsGiu As String
        Dim loValori() As String = Durante(loCampi, Function() loCampi.Chiama(),
                                           "=a bc", "Home", "ctrl+Right", "ctrl+Right", New Action(Sub() lsParola = Ingranditore(loCampi.SOLVILIN)),
                                           "Down", New Action(Sub() lsGiu = Ingranditore(loCampi.SOLVILIN)), "=7", "Return")
        Assert.Equal({"a bc", "7"}, loValori)
        ' The second Ctrl+Right reads the last word, "bc", in the field shown whole.
        Assert.Equal("a bc", lsParola)
        ' Down from a full field moves on and reads the next field, with no word of the full one's limit.
        Assert.Equal("Eta:", lsGiu)
    End Sub

    <Fact>
    Public Sub CampiCorreggeIlGiornoERifiutaMeseEDataImpossibili()
        Dim loCampi As New Campi
        loCampi.Aggiungi("Nome:", Campi.Tipo.Testo)
        loCampi.Aggiungi("Data:", Campi.Tipo.Data)
        Dim lsMese As String
        ' Delete on the day's only or last digit stays in the day. A pasted 13 is refused and the month
        ' stays empty, also while Ctrl is still held as the refusal is read.
        Dim loValori() As String = Durante(loCampi, Function() loCampi.Chiama(),
                                           "=13", "ctrl+c", "Tab", "=1", "Left", "Delete", "=15", "Left", "Delete", "=2", "Tab",
                                           "keydown ctrl key v sleep 3 keyup ctrl", New Action(Sub() lsMese = Caselle(loCampi)(2).Text),
                                           "3", "Tab", "=2001", "Tab")
        Assert.Equal({"13", "12/3/2001"}, loValori)
        Assert.Equal("", lsMese)
        ' A 31st of February is no date, even when the form closes from the later field (here as the
        ' date's warning takes the focus from it).
        loCampi = New Campi
        loCampi.Aggiungi("Data:", Campi.Tipo.Data)
        loCampi.Aggiungi("Nome:", Campi.Tipo.Testo)
        loValori = Durante(loCampi, Function() loCampi.Chiama(), "=31", "Tab", "2", "Tab", "=2001", "Tab")
        Assert.Equal("", loValori(0))
    End Sub

    <Fact>
    Public Sub CampiAllineaIlTestoAllaDataEAggiungeUnMenuOltreLAltezzaMassima()
        Dim loCampi As New Campi
        Dim loColori As New ListBox
        loColori.Items.AddRange({"Rosso|il rosso", "Verde|il verde"})
        loCampi.Aggiungi("Nome:", Campi.Tipo.Testo)
        loCampi.Aggiungi("Data di nascita:", Campi.Tipo.Data)
        For liRiga = 1 To 12
            loCampi.Aggiungi("Riga " & liRiga & ":", Campi.Tipo.Testo)
        Next
        loCampi.Aggiungi("Colore:", Campi.Tipo.Menu, 0, "", "", "1", False, loColori)
        Dim liNome, liAnno As Integer
        Dim lsColore As String
        Dim loValori() As String = Durante(loCampi, Function() loCampi.Chiama(),
                                           New Action(Sub()
                                                          Dim loCaselle = Caselle(loCampi)
                                                          liNome = loCaselle(0).Right
                                                          liAnno = loCaselle(3).Right
                                                          lsColore = loCaselle.Last().Text
                                                      End Sub), "Escape")
        Assert.Equal(15, loValori.Length)
        ' The name box, moved onto the date's column, still reaches past the date's year.
        Assert.True(liNome > liAnno, $"Nome ends at {liNome}, the year at {liAnno}.")
        Assert.Equal("Verde", Trim(lsColore))
    End Sub

    <Fact>
    Public Sub EscELeftAnnullano()
        Dim loCampi As New Campi
        loCampi.Aggiungi("Nome:", Campi.Tipo.Testo)
        loCampi.Aggiungi("Eta:", Campi.Tipo.NumeroIntero)
        Dim loValori() As String = Durante(loCampi, Function() loCampi.Chiama(), "=Ada", "Tab", "=3", "Escape")
        Assert.Equal(2, loValori.Length)
        Assert.All(loValori, Sub(v) Assert.Null(v))
        Dim loMsg As New MessageBox
        Assert.Equal(MessageBox.Valori.Cancel, Durante(loMsg, Function() loMsg.Chiama("Continuare?", MessageBox.Bottoni.YesNo), "Left"))
        ' Closed once read, with no choice, it answers Cancel too.
        loMsg = New MessageBox
        Assert.Equal(MessageBox.Valori.Cancel, Durante(loMsg, Function() loMsg.Chiama("Continuare?", MessageBox.Bottoni.YesNo, True)))
        Dim loIngranditore As New PictureBox
        For Each lsTasto In {"Escape", "Left"}
            Dim loMenu As New MenuDialog
            Assert.Equal(-1, Durante(loMenu, Function() loMenu.Chiama(loIngranditore, "domanda", {"si", "no"}), "Down", lsTasto))
        Next
    End Sub

    <Fact>
    Public Sub MenuTogliVoceECambiaDettaglioDopoUnSottomenu()
        Dim loMenu As New SOLVILIN.Menu
        loMenu.Show()
        Try
            loMenu.CreaMenu("prova", "Prova", "MenuPrincipale")
            loMenu.AggiungiVoceMenu("Uno", "uno", "Il primo")
            loMenu.AggiungiVoceMenu("Due", "due", "Il secondo")
            loMenu.AggiungiVoceMenu("Tre", "tre", "Il terzo")
            loMenu.ChiamaMenu("prova")
            ' The items after a removed one keep their own ids, readings and details.
            loMenu.EliminaVoceMenu(loMenu.TGMenu(0).Items(1))
            Programma.Premi("Down", "F1")
            Assert.Equal("Il terzo", Ingranditore(loMenu.SOLVILIN))
            Assert.Equal({"uno", "tre"}, loMenu.TGVociMenu.Take(2))
            ' A detail changed once a submenu is closed is the one F1 reads.
            loMenu.CreaMenu("provasotto", "Sotto", "MenuPrincipale")
            loMenu.AggiungiVoceMenu("Quattro", "quattro", "Il quarto")
            loMenu.ChiamaMenu("provasotto")
            loMenu.ChiudiMenu()
            loMenu.CancellaMenu()
            loMenu.ModificaVoceMenu("tre", "Tre", "Il terzo, cambiato", True)
            Programma.Premi("F1")
            Assert.Equal("Il terzo, cambiato", Ingranditore(loMenu.SOLVILIN))
        Finally
            loMenu.Dispose()
        End Try
    End Sub
End Class
