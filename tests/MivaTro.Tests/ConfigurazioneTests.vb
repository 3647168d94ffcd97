' The configurazione branch of the main menu: each setting chosen with the keys from the main menu,
' applied at once, saved in Impostazioni and found again at the next start.
Public Class ConfigurazioneTests
    Implements IClassFixture(Of CartellaProgramma)

    ''' <summary>
    ''' Folder of the program under test, from the shared fixture; the settings database is read
    ''' from its DataBase subfolder.
    ''' </summary>
    Private ReadOnly msCartella As String

    Public Sub New(poCartella As CartellaProgramma)
        msCartella = poCartella.Cartella
    End Sub

    ''' <summary>Value of a column of the settings row, as the program saved it.</summary>
    Private Function Riga(psTabella As String, psColonna As String) As Object
        Dim loDb As New SOLVILIN.DataBase
        loDb.ApriConnessione(msCartella & "\DataBase\Impostazioni.mdb")
        ' The query is built from the names passed, with no quoting, and only the first column of
        ' the first row is returned; a table with no rows makes Rows(0) throw.
        Dim loValore = loDb.Query("Select " & psColonna & " From " & psTabella, "Riga").Tables(0).Rows(0)(0)
        ' Each call opens and closes its own connection, so nothing is held between reads.
        loDb.ChiudiConnessione()
        Return loValore
    End Function

    ''' <summary>From the current menu, moves to each item with Up/Down and opens it with Enter.</summary>
    Private Sub Apri(poMenu As MivaTro.MenuPrincipale, ParamArray pasVoci() As String)
        For Each lsVoce In pasVoci
            ' The item's position in the current window's TGVociMenu is taken to be its position
            ' in the list shown, and that is where Sposta moves the selection.
            Sposta(poMenu, Array.IndexOf(poMenu.moForm(poMenu.miIndiceFormCorrente).TGVociMenu, lsVoce))
            ' Enter opens the item; the next name is looked up in whatever menu that leaves on
            ' top.
            Programma.Premi("Return")
        Next
    End Sub

    Private Sub Sposta(poMenu As MivaTro.MenuPrincipale, piVoce As Integer)
        ' Steps from the current selection to the target: selected 10 and target 14 give 4 Down
        ' presses, 12 to 9 gives 3 Up presses, and an equal index presses nothing.
        Dim liPassi = piVoce - Programma.MenuCorrente(poMenu).SelectedIndex
        If liPassi <> 0 Then Programma.Premi(Enumerable.Repeat(If(liPassi > 0, "Down", "Up"), Math.Abs(liPassi)).ToArray())
    End Sub

    ''' <summary>
    ''' Enter on the current item, which opens the question "vuoi cambiare ancora?": the answer keys
    ''' are pressed from a thread once the question is on screen, while Enter's handler waits in it.
    ''' </summary>
    Private Sub InvioERispondi(ParamArray pasRisposta() As String)
        Dim loRisposta As New Threading.Thread(Sub()
                                                   Dim loTempo = Stopwatch.StartNew()
                                                   ' Polls every 50 ms; after 30 seconds the keys are
                                                   ' pressed anyway, so a question that never shows
                                                   ' cannot hold the test forever.
                                                   Do Until Application.OpenForms.OfType(Of SOLVILIN.MessageBox).Any(Function(f) f.Visible) OrElse loTempo.ElapsedMilliseconds > 30000
                                                       Threading.Thread.Sleep(50)
                                                   Loop
                                                   ' A pause once the box is visible, before the first
                                                   ' answer key; each later key follows 400 ms after
                                                   ' the one before.
                                                   Threading.Thread.Sleep(800)
                                                   For Each lsTasto In pasRisposta
                                                       Programma.PremiTasto(lsTasto)
                                                       Threading.Thread.Sleep(400)
                                                   Next
                                               End Sub)
        ' Started before Enter, so it is already watching when Enter's handler opens the question.
        loRisposta.Start()
        Programma.Premi("Return")
        ' The test goes on to its asserts only after the last answer key has been pressed.
        loRisposta.Join()
    End Sub

    Private Function Ingranditore(poMenu As MivaTro.MenuPrincipale) As SOLVILIN.ingranditorevb
        ' The magnifier is reached through the current window's speech object; its Parent is the
        ' bar and its Ingranditore member is the text shown in the bar.
        Return poMenu.moForm(poMenu.miIndiceFormCorrente).SOLVILIN.TGSintesiVocale.ing
    End Function

    ''' <summary>After the answer the menu left on top has the focus, its title shown, and is read.</summary>
    Private Sub MenuRiletto(poMenu As MivaTro.MenuPrincipale, psMenu As String)
        Dim loLista = Programma.MenuCorrente(poMenu)
        Assert.Equal(psMenu, loLista.Tag)
        Assert.True(loLista.Focused)
        ' The title of the menu on top is the TGNomeMenu at the last index of TGMenu.
        Assert.True(poMenu.moForm(poMenu.miIndiceFormCorrente).TGNomeMenu(UBound(poMenu.moForm(poMenu.miIndiceFormCorrente).TGMenu)).Visible)
        ' The magnifier shows the selected item's text; both are compared with outer spaces
        ' trimmed.
        Assert.Equal(CStr(loLista.SelectedItem).Trim, Ingranditore(poMenu).Visualizza.Trim)
    End Sub

    <Fact>
    Public Sub VelocitaCambiaSubitoEResta()
        ' Each test starts the program through Programma.Avvia and disposes the menu in Finally,
        ' so a failing assert still closes it.
        Dim loMenu = Programma.Avvia()
        Try
            Apri(loMenu, "configurazione", "sintetizzatoredivoce", "velocita")
            Dim loLista = Programma.MenuCorrente(loMenu)
            ' The list opens on the saved step: rate -1 is step 10.
            Assert.Equal(CInt(Riga("SINTETIZZATOREDIVOCE", "VELOCITASINTESI")) + 10, loLista.SelectedIndex)
            ' Index 14 is rate 14 − 10 = 4, and moving the selection alone already sets the rate
            ' on the speech object.
            Sposta(loMenu, 14)
            Assert.Equal(4, loMenu.moForm(0).SOLVILIN.TGSintesiVocale.TGVelocitaSintesi)
            ' Yes: back to the voice menu to change something else.
            InvioERispondi("Return")
            Assert.Equal(4, CInt(Riga("SINTETIZZATOREDIVOCE", "VELOCITASINTESI")))
            MenuRiletto(loMenu, "sintetizzatoredivoce")
        Finally
            loMenu.Dispose()
        End Try
        ' A second start reads the settings again from the database: the rate must come back as 4
        ' with no key pressed, and the list must open on index 14.
        loMenu = Programma.Avvia()
        Try
            Assert.Equal(4, loMenu.moForm(0).SOLVILIN.TGSintesiVocale.TGVelocitaSintesi)
            Apri(loMenu, "configurazione", "sintetizzatoredivoce", "velocita")
            Assert.Equal(14, Programma.MenuCorrente(loMenu).SelectedIndex)
            ' No: back to the configuration menu.
            InvioERispondi("Down", "Return")
            MenuRiletto(loMenu, "configurazione")
        Finally
            loMenu.Dispose()
        End Try
    End Sub

    <Fact>
    Public Sub VolumeCambiaSubitoEResta()
        Dim loMenu = Programma.Avvia()
        Try
            Apri(loMenu, "configurazione", "sintetizzatoredivoce", "volume")
            ' The volume list opens at index VOLUMESINTESI / 5 − 1, so a saved 50 gives index 9
            ' and a saved 5 gives index 0.
            Assert.Equal(CInt(Riga("SINTETIZZATOREDIVOCE", "VOLUMESINTESI")) / 5 - 1, Programma.MenuCorrente(loMenu).SelectedIndex)
            ' Index 9 is volume (9 + 1) × 5 = 50, applied as soon as it is selected.
            Sposta(loMenu, 9)
            Assert.Equal(50, loMenu.moForm(0).SOLVILIN.TGSintesiVocale.TGVolumeSintesi)
            ' Cancel: the list stays, read again.
            InvioERispondi("Escape")
            Assert.Equal(50, CInt(Riga("SINTETIZZATOREDIVOCE", "VOLUMESINTESI")))
            ' Escape on the question leaves the volume list itself on top, while the volume chosen
            ' stays saved.
            MenuRiletto(loMenu, "volume")
        Finally
            loMenu.Dispose()
        End Try
        loMenu = Programma.Avvia()
        Try
            Assert.Equal(50, loMenu.moForm(0).SOLVILIN.TGSintesiVocale.TGVolumeSintesi)
        Finally
            loMenu.Dispose()
        End Try
    End Sub

    <Fact>
    Public Sub VoceSceltaESalvata()
        Dim loMenu = Programma.Avvia()
        Try
            ' Opening the eSpeak-en item chooses that voice and brings the main menu back, as the
            ' asserts below check.
            Apri(loMenu, "configurazione", "sintetizzatoredivoce", "tipo", "eSpeak-en")
            ' A one-second wait before reading the database, so the chosen voice can be saved.
            Programma.Attendi(1000)
            Assert.Equal("eSpeak-en", Riga("SINTETIZZATOREDIVOCE", "SINTESI"))
            Assert.Equal("principale", Programma.MenuCorrente(loMenu).Tag)
        Finally
            loMenu.Dispose()
        End Try
    End Sub

    <Fact>
    Public Sub IngranditoreDisattivatoAttivatoATuttoSchermo()
        Dim loMenu = Programma.Avvia()
        Try
            Apri(loMenu, "configurazione", "schermo", "caratteriingranditi", "disattivati")
            ' CARATTERIINGRANDITI is saved as True when the magnifier is turned off; choosing
            ' attivati later sets both columns to False.
            Assert.True(CBool(Riga("SCHERMO", "CARATTERIINGRANDITI")))
            Assert.False(Ingranditore(loMenu).Visible)
            ' Apri with one name looks in the menu still on top after the previous choice, so
            ' these items sit beside disattivati.
            Apri(loMenu, "attivatiatuttoschermo")
            Assert.True(CBool(Riga("SCHERMO", "ATUTTOSCHERMO")))
            Assert.True(loMenu.moForm(0).SOLVILIN.TGATuttoSchermo)
            Apri(loMenu, "attivati")
            Assert.False(CBool(Riga("SCHERMO", "CARATTERIINGRANDITI")) Or CBool(Riga("SCHERMO", "ATUTTOSCHERMO")))
            Assert.True(Ingranditore(loMenu).Visible)
        Finally
            loMenu.Dispose()
        End Try
    End Sub

    <Fact>
    Public Sub AltezzaDellaBarra()
        Dim loMenu = Programma.Avvia()
        Try
            Apri(loMenu, "configurazione", "schermo", "caratteriingranditi", "dimensioni", "altezzadellabarra", "zero")
            ' The zero item gives a bar 0 pixels high, saved as 0.
            Assert.Equal(0, Ingranditore(loMenu).Height)
            Assert.Equal(0, CInt(Riga("SCHERMO", "HEIGHTINGRANDITORE")))
            Apri(loMenu, "unquartodischermo")
            ' The quarter-screen height depends on the screen, so it is read from the bar and then
            ' checked against the saved value.
            Dim liAltezza = Ingranditore(loMenu).Height
            Assert.True(liAltezza > 0)
            Assert.Equal(liAltezza, CInt(Riga("SCHERMO", "HEIGHTINGRANDITORE")))
            Apri(loMenu, "aumenta")
            ' aumenta makes the bar taller than a quarter of the screen, and the new height is
            ' saved.
            Assert.True(Ingranditore(loMenu).Height > liAltezza)
            Assert.Equal(Ingranditore(loMenu).Height, CInt(Riga("SCHERMO", "HEIGHTINGRANDITORE")))
            Apri(loMenu, "tuttoschermo")
            ' tuttoschermo sets ATUTTOSCHERMO, and metaschermo below clears it again.
            Assert.True(CBool(Riga("SCHERMO", "ATUTTOSCHERMO")))
            Apri(loMenu, "metaschermo")
            Assert.False(CBool(Riga("SCHERMO", "ATUTTOSCHERMO")))
        Finally
            loMenu.Dispose()
        End Try
    End Sub

    <Fact>
    Public Sub GrandezzaDelleLettereIngranditeConAnteprima()
        Dim loMenu = Programma.Avvia()
        Try
            Apri(loMenu, "configurazione", "schermo", "caratteriingranditi", "dimensioni", "grandezzadellelettereingranditore")
            ' The sizes list starts at 6, so its index is size − 6: index 54 is size 60.
            Assert.Equal(CInt(Riga("SCHERMO", "DIMENSIONECARATTERIINGRANDITORE")) - 6, Programma.MenuCorrente(loMenu).SelectedIndex)
            Sposta(loMenu, 54)
            Assert.Equal(60, Ingranditore(loMenu).Ingranditore.Font.Size)
            ' Moving the selection only previews the size on the magnifier; the asserts below
            ' check that Enter has saved it.
            Programma.Premi("Return")
            Assert.Equal(60, CInt(Riga("SCHERMO", "DIMENSIONECARATTERIINGRANDITORE")))
        Finally
            loMenu.Dispose()
        End Try
        loMenu = Programma.Avvia()
        Try
            Assert.Equal(60, Ingranditore(loMenu).Ingranditore.Font.Size)
        Finally
            loMenu.Dispose()
        End Try
    End Sub

    ''' <summary>Right chooses the size; the preview still works when the menu is opened again.</summary>
    <Fact>
    Public Sub GrandezzaDeiMenuConAnteprimaAncheDopoDestra()
        Dim loMenu = Programma.Avvia()
        Try
            Apri(loMenu, "configurazione", "schermo", "caratteriordinari", "grandezzaordinari")
            ' This list has the same offset: index 14 is size 20 and index 12 is size 18.
            Sposta(loMenu, 14)
            Assert.Equal(20, Programma.MenuCorrente(loMenu).Font.Size)
            ' Right chooses and saves the size. grandezzaordinari is then opened again from the
            ' menu left on top, to check that the preview still follows the selection.
            Programma.Premi("Right")
            Assert.Equal(20, CInt(Riga("SCHERMO", "DIMENSIONECARATTERIORDINARI")))
            Apri(loMenu, "grandezzaordinari")
            Sposta(loMenu, 12)
            Assert.Equal(18, Programma.MenuCorrente(loMenu).Font.Size)
            Programma.Premi("Return")
            Assert.Equal(18, CInt(Riga("SCHERMO", "DIMENSIONECARATTERIORDINARI")))
        Finally
            loMenu.Dispose()
        End Try
        loMenu = Programma.Avvia()
        Try
            Assert.Equal(18, Programma.MenuCorrente(loMenu).Font.Size)
        Finally
            loMenu.Dispose()
        End Try
    End Sub

    ''' <summary>Each colour menu opens on the saved colour, shows the next one at once and saves it.</summary>
    <Fact>
    Public Sub SeiMenuDeiColori()
        ' A separate SOLVILIN object, used only by ConvertiColore to turn a colour name from the
        ' list into a Color.
        Dim loSolvilin As New SOLVILIN.SOLVILIN
        Dim loMenu = Programma.Avvia()
        Try
            ' Each tuple holds the submenu under schermo, its colour submenu, the colour item, the
            ' SCHERMO column that saves it, and a function reading the colour now shown.
            Dim laColori = {
                ("caratteriingranditi", "coloriingranditi", "coloredellelettereingranditore", "COLOREDELLELETTEREINGRANDITORE", Function() Ingranditore(loMenu).Ingranditore.ForeColor),
                ("caratteriingranditi", "coloriingranditi", "coloredellosfondoingranditore", "COLOREDELLOSFONDOINGRANDITORE", Function() Ingranditore(loMenu).BackColor),
                ("caratteriingranditi", "coloriingranditi", "coloredelcursoreingranditore", "COLOREDELCURSOREINGRANDITORE", Function() Ingranditore(loMenu).Ingranditore.SelectionBackColor),
                ("caratteriordinari", "coloriordinari", "coloredellelettereordinari", "COLOREDELLELETTEREORDINARI", Function() Programma.MenuCorrente(loMenu).ForeColor),
                ("caratteriordinari", "coloriordinari", "coloredellosfondoordinari", "COLOREDELLOSFONDOORDINARI", Function() Programma.MenuCorrente(loMenu).BackColor),
                ("caratteriordinari", "coloriordinari", "coloredellosfondo", "COLOREDELLOSFONDO", Function() loMenu.moForm(0).BackColor)}
            Apri(loMenu, "configurazione", "schermo")
            For Each loColore In laColori
                Apri(loMenu, loColore.Item1, loColore.Item2, loColore.Item3)
                Dim laVoci = loMenu.moForm(0).TGVociMenu
                ' Each colour entry in TGVociMenu reads "<item>|<colour>", so the saved colour's
                ' entry is found by joining the item name and the column's value; the list must
                ' open there.
                Dim liSalvato = Array.IndexOf(laVoci, loColore.Item3 & "|" & CStr(Riga("SCHERMO", loColore.Item4)))
                Assert.Equal(liSalvato, Programma.MenuCorrente(loMenu).SelectedIndex)
                ' The colour three places on, wrapping within 27 entries: from index 25, (25 + 3)
                ' Mod 27 = 1.
                Dim lsNuovo = Split(laVoci((liSalvato + 3) Mod 27), "|")(1)
                Sposta(loMenu, (liSalvato + 3) Mod 27)
                ' Colours are compared as ARGB values, so a named and an unnamed Color with the
                ' same value match.
                Assert.Equal(loSolvilin.ConvertiColore(lsNuovo).ToArgb, loColore.Item5().ToArgb)
                ' Enter saves the colour. The two Escapes must leave schermo's menu on top again,
                ' because the next tuple's Apri starts from it.
                Programma.Premi("Return", "Escape", "Escape")
                Assert.Equal(lsNuovo, Riga("SCHERMO", loColore.Item4))
            Next
        Finally
            loMenu.Dispose()
        End Try
    End Sub

    ''' <summary>With a second menu window open, the menus' size and colours are shown at once in both windows.</summary>
    <Fact>
    Public Sub AnteprimaDeiMenuInOgniFinestra()
        Dim loMenu = Programma.Avvia()
        Try
            ' Shift held down while Enter is pressed on Schermo opens it in a new window.
            Apri(loMenu, "configurazione")
            Sposta(loMenu, Array.IndexOf(loMenu.moForm(0).TGVociMenu, "schermo"))
            ' Shift is held for half a second on each side of Enter, so the program reads it as
            ' down while it handles Enter.
            Programma.Premi("keydown shift sleep 0.5 key Return sleep 0.5 keyup shift")
            ' The new window is a second entry of moForm.
            Assert.Equal(2, loMenu.moForm.Length)
            ' A function rather than an array, so each call collects the lists of every window as
            ' they are then, including windows opened later.
            Dim loListe = Function() loMenu.moForm.SelectMany(Function(loForm) loForm.TGMenu).ToArray()
            Apri(loMenu, "caratteriordinari", "grandezzaordinari")
            ' Three above the saved size, selected at index size − 6; a saved 12 gives size 15 at
            ' index 9.
            Dim liGrandezza = CInt(Riga("SCHERMO", "DIMENSIONECARATTERIORDINARI")) + 3
            Sposta(loMenu, liGrandezza - 6)
            ' Every list of both windows, not only the one whose menu is open, must show the
            ' previewed size.
            Assert.All(loListe(), Sub(loLista) Assert.Equal(liGrandezza, loLista.Font.Size))
            ' Escape returns to caratteriordinari, where the colour loop starts.
            Programma.Premi("Escape")
            For Each lsColore In {"coloredellelettereordinari", "coloredellosfondoordinari"}
                Apri(loMenu, "coloriordinari", lsColore)
                Dim laVoci = loMenu.moForm(loMenu.miIndiceFormCorrente).TGVociMenu
                ' The colour three entries on from the one selected, wrapping within 27.
                Dim liNuovo = (Programma.MenuCorrente(loMenu).SelectedIndex + 3) Mod 27
                Sposta(loMenu, liNuovo)
                Dim liArgb = New SOLVILIN.SOLVILIN().ConvertiColore(Split(laVoci(liNuovo), "|")(1)).ToArgb
                Assert.All(loListe(), Sub(loLista) Assert.Equal(liArgb, If(lsColore = "coloredellosfondoordinari", loLista.BackColor, loLista.ForeColor).ToArgb))
                ' Two Escapes bring caratteriordinari back on top for the next colour.
                Programma.Premi("Escape", "Escape")
            Next
            ' Shift+Enter on a colour opens its menu in a window of its own, named after the item.
            Apri(loMenu, "coloriordinari")
            Sposta(loMenu, Array.IndexOf(loMenu.moForm(loMenu.miIndiceFormCorrente).TGVociMenu, "coloredellosfondoordinari"))
            Programma.Premi("keydown shift sleep 0.5 key Return sleep 0.5 keyup shift")
            Assert.Equal(3, loMenu.moForm.Length)
            ' The third window's first title carries the item's caption in its Tag.
            Assert.Equal("Colore dello sfondo dei menu", loMenu.moForm(2).TGNomeMenu(0).Tag)
        Finally
            loMenu.Dispose()
        End Try
    End Sub

    Private Declare Function XOpenDisplay Lib "libX11" (ByVal psNome As IntPtr) As IntPtr
    Private Declare Function XCloseDisplay Lib "libX11" (ByVal poDisplay As IntPtr) As Integer
    Private Declare Function XDefaultRootWindow Lib "libX11" (ByVal poDisplay As IntPtr) As IntPtr
    ''' <summary>
    ''' Converts a point from one X window to another. Here the control's Handle is passed as the
    ''' source window and the root as the target, so the result is in screen pixels.
    ''' </summary>
    Private Declare Function XTranslateCoordinates Lib "libX11" (ByVal poDisplay As IntPtr, ByVal poDa As IntPtr, ByVal poA As IntPtr, ByVal piX As Integer, ByVal piY As Integer,
                                                                 ByRef piXA As Integer, ByRef piYA As Integer, ByRef poFiglio As IntPtr) As Boolean

    ''' <summary>Top and bottom of a control's client area on the screen, as the X server has it.</summary>
    Private Function SulloSchermo(poControllo As Control) As Integer()
        ' A display connection of its own, closed in Finally even if the translation throws.
        Dim loDisplay = XOpenDisplay(IntPtr.Zero)
        Dim liX, liY As Integer
        Try
            ' Point (0, 0) of the control, translated to the root window, gives its top-left
            ' corner on screen; the child-window result is discarded.
            XTranslateCoordinates(loDisplay, poControllo.Handle, XDefaultRootWindow(loDisplay), 0, 0, liX, liY, IntPtr.Zero)
        Finally
            XCloseDisplay(loDisplay)
        End Try
        ' Only the vertical span is returned: a top of 600 and a client height of 168 give {600,
        ' 768}.
        Return {liY, liY + poControllo.ClientSize.Height}
    End Function

    ''' <summary>
    ''' The strip on screen at the top of the window's client area, or at its bottom, and its text inside it.
    ''' </summary>
    Private Sub BarraSulloSchermo(poMenu As MivaTro.MenuPrincipale, pbInAlto As Boolean)
        Dim liFinestra = SulloSchermo(poMenu)
        ' The bar is the magnifier's parent and the text is the control inside it; each is
        ' measured as {top, bottom}.
        Dim liBarra = SulloSchermo(Ingranditore(poMenu).Parent)
        Dim liTesto = SulloSchermo(Ingranditore(poMenu).Ingranditore)
        ' The bar's top edge must meet the window's top, or its bottom edge the window's bottom.
        Assert.Equal(If(pbInAlto, liFinestra(0), liFinestra(1)), If(pbInAlto, liBarra(0), liBarra(1)))
        ' Both edges of the text must lie within the bar.
        Assert.InRange(liTesto(0), liBarra(0), liBarra(1))
        Assert.InRange(liTesto(1), liBarra(0), liBarra(1))
    End Sub

    <Fact>
    Public Sub PosizioneInAltoEInBasso()
        Dim loMenu = Programma.Avvia()
        Try
            ' At the first start the bar is expected at the bottom; alto saves 1 and moves the bar
            ' up at once.
            BarraSulloSchermo(loMenu, False)
            Apri(loMenu, "configurazione", "schermo", "caratteriingranditi", "posizioneingranditore", "alto")
            Assert.Equal(1, CInt(Riga("SCHERMO", "POSIZIONEINGRANDITORE")))
            BarraSulloSchermo(loMenu, True)
        Finally
            loMenu.Dispose()
        End Try
        ' The next start reads 1 and places the bar at the top; basso saves 2 and moves it down,
        ' so the test ends with the bar at the bottom, as it was at its first start.
        loMenu = Programma.Avvia()
        Try
            BarraSulloSchermo(loMenu, True)
            Apri(loMenu, "configurazione", "schermo", "caratteriingranditi", "posizioneingranditore", "basso")
            Assert.Equal(2, CInt(Riga("SCHERMO", "POSIZIONEINGRANDITORE")))
            BarraSulloSchermo(loMenu, False)
        Finally
            loMenu.Dispose()
        End Try
    End Sub
End Class
