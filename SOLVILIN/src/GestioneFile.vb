' Runs a modal menu dialog, driven by speech and the keyboard, in which the user picks a drive, a
' folder, a recent folder or a typed name, and gets back a full file or folder path. Chiama builds
' the first menu and shows the form. CreaMenu fills the list for each menu id and pushes that id
' on a stack. MenuKeyDown runs the action id of the selected item: it opens deeper menus, asks for
' names through Campi and MessageBox, or disposes the form so that Chiama returns msPathFile. The
' current location is kept in msDisco. The arrays TGVociMenu, TGVociMenuLettura and TGDettagliMenu
' use the same indexes as the list items, and flags such as mbNonLeggere and msMemVoce decide when
' a selection is read through SOLVILIN.TGSintesiVocale.
Imports System.IO
Public Class GestioneFile
    ''' <summary>
    ''' Holds the settings, colour conversion and speech object this form uses. The Campi and
    ''' MessageBox dialogs opened here each carry their own SOLVILIN, and their magnifier control is
    ''' swapped into the host picture box while they are shown.
    ''' </summary>
    Public SOLVILIN As SOLVILIN = New SOLVILIN
    'VARIABILI PER IL CORRETTO FUNZIONAMENTO DEL MENU
    Dim moPictureBoxIngranditore As PictureBox
    ''' <summary>
    ''' Index of the top of the menu stack. CreaMenu adds one to it. Going back subtracts two and
    ''' then lets CreaMenu add one, so the net step is one level. It reaches -2 only when Esc is
    ''' pressed on the first menu, and that closes the form.
    ''' </summary>
    Dim miContaMenu As Integer
    ''' <summary>
    ''' Stack of menu ids, one per open level. CreaMenu resizes it with ReDim Preserve to
    ''' miContaMenu + 1 entries, so entries above the current level are dropped.
    ''' </summary>
    Dim msStackMenu(0) As String
    ''' <summary>
    ''' Menu titles, with the same index as msStackMenu, passed back to CreaMenu when a level is
    ''' rebuilt.
    ''' </summary>
    Dim msStackNomeMenu(0) As String
    ''' <summary>
    ''' Current location: either a drive such as C: (two characters or fewer is treated as a drive
    ''' root) or a full folder path. Titles, item labels, the actions and the returned path are all
    ''' derived from it.
    ''' </summary>
    Dim msDisco As String
    ''' <summary>
    ''' Key of a special folder (documenti, desktop or masterizzatore), used to pick translated
    ''' titles. MenuKeyDown clears it on every key, so it lasts only while the key that set it is
    ''' being handled.
    ''' </summary>
    Dim msCartelleSpeciali As String
    ''' <summary>
    ''' Title label drawn above the list. Its text is the menu name that LeggiMenu speaks.
    ''' </summary>
    Public TGNomeMenu As Label = New Label
    Dim TGNomeMenuASchermo As String
    Private TGStringhe As Stringhe = New Stringhe
    ''' <summary>
    ''' Action id for each list item, with the same index as TGMenu.Items. It is either a plain id
    ''' such as conferma or an id and a value joined by a bar, such as sceltadeldisco|C:.
    ''' </summary>
    Dim TGVociMenu() As String
    ''' <summary>
    ''' Text spoken for each item. It is filled when TGLingua is IT, and also for recent folders,
    ''' and is read through TGStringhe.ParoleSpeciali.
    ''' </summary>
    Public TGVociMenuLettura() As String
    ''' <summary>
    ''' F1 help text for each item, with the same index as the list. An empty entry makes F1 say
    ''' nothing.
    ''' </summary>
    Dim TGDettagliMenu() As String
    Dim TGArrayDettagliMenu() As Array
    ''' <summary>
    ''' True from the Enter/Right key-down until the key-up. If the selection changes while it is
    ''' set, MenuSelectedIndexChanged moves the selection back by one.
    ''' </summary>
    Dim mbMenuTornaIndietro As Boolean
    Dim mbMenuVaiAvanti As Boolean
    ''' <summary>
    ''' Set in MenuKeyDown when Up is pressed on the first item. MenuKeyUp then moves the selection
    ''' to the last item.
    ''' </summary>
    Dim mbSelezionaUltimoMenu As Boolean
    ''' <summary>
    ''' Set in MenuKeyDown when Down is pressed on the last item. MenuKeyUp then moves the selection
    ''' to the first item.
    ''' </summary>
    Dim mbSelezionaPrimoMenu As Boolean
    ''' <summary>
    ''' When True, selection changes are not spoken. It is set while menus are rebuilt, so the
    ''' SetSelected call in CreaMenu does not trigger reading.
    ''' </summary>
    Public mbNonLeggere As Boolean
    ''' <summary>
    ''' Marks that an overwrite prompt was answered yes or no. While either mark is set, the
    ''' automatic reading of the selected item is skipped. The timer tick clears both.
    ''' </summary>
    Dim mbExitLeggiSi As Boolean
    Dim mbExitLeggiNo As Boolean
    ''' <summary>
    ''' When set, the item text and 1, 1 are passed to Leggi in place of an empty string and 0, 0.
    ''' MenuSelectedIndexChanged clears it after one use; LeggiVoceMenu does not clear it.
    ''' </summary>
    Public mbMostraCursore As Boolean
    ''' <summary>
    ''' Result that Chiama returns once ShowDialog ends. The confirming actions set it, and it is
    ''' reset to Nothing when the user refuses to overwrite a file.
    ''' </summary>
    Dim msPathFile As String
    ''' <summary>
    ''' File name given to Chiama. It is combined with msDisco for the result and offered as the
    ''' default in the name prompts.
    ''' </summary>
    Dim msFile As String
    ''' <summary>
    ''' Set after the menu of a newly created folder is opened, so the next Esc cuts the last path
    ''' segment from msDisco before rebuilding the previous menu. CreaMenu clears it at its start.
    ''' </summary>
    Dim mbNuovaCartella As Boolean
    ''' <summary>
    ''' Once cartellaprecedente sets it inside a special folder, both cartellaprecedente and
    ''' cartellaradice keep rebuilding a three-level stack. It is cleared when Esc returns to the
    ''' drive list.
    ''' </summary>
    Dim mbPrecedenteCartelleSpeciali As Boolean
    ''' <summary>
    ''' When True, MenuKeyUp returns at once.
    ''' </summary>
    Dim mbNoKeyUp As Boolean
    ''' <summary>
    ''' Entry point. It stores the host picture box for the magnifier and the file name, builds the
    ''' first menu, and then blocks in ShowDialog. The finishing actions call Me.Dispose, which ends
    ''' ShowDialog. The value returned is whatever msPathFile holds at that moment, for example
    ''' still unset when the user leaves the first menu with Esc.
    ''' </summary>
    Public Function Chiama(ByRef poIngranditore As PictureBox, Optional ByVal psFile As String = "") As String
        moPictureBoxIngranditore = poIngranditore
        msFile = psFile
        CreaMenu("sceltadiunfile", TGStringhe.Traduzioni("sceltadiunfile"))
        Me.ShowDialog()
        Return msPathFile
    End Function
    ''' <summary>
    ''' Text of the item spoken last. A selection whose text equals it is not read again. It is
    ''' cleared on lost focus, on Shift, on Ctrl and after menus are rebuilt, so that the item is
    ''' read again.
    ''' </summary>
    Dim msMemVoce As String
    ''' <summary>
    ''' Builds one menu level. It pushes psIdMenu and psNomeMenu on the stack, fills TGMenu and the
    ''' parallel arrays for that id, and sets the title. It then sizes the form, selects the first
    ''' item and centres the form. Drive lists, recent folders and folder listings are built in
    ''' code; every other id is read from GestioneFile.mdb.
    ''' </summary>
    Public Sub CreaMenu(ByVal psIdMenu As String, ByVal psNomeMenu As String)
        Dim DataBase As DataBase = New DataBase
        Dim DataSet As DataSet = New DataSet
        ' Computed only when building sceltadiunfile. For every other menu it stays False, so a
        ' cartellerecenti row in such a menu ends the item loop below.
        Dim mbCartelleRecenti As Boolean
        ' Cleared on every build. The creazionecartella action sets it again after its own build.
        mbNuovaCartella = False
        ' For the first menu, counts the saved recent folders, so the recent-folders entry can be
        ' left out when there are none.
        If psIdMenu = "sceltadiunfile" Then
            Me.Controls.Add(TGNomeMenu)
            DataBase.ApriConnessione(SOLVILIN.PathPrincipale + "\DataBase\Impostazioni.mdb")
            Dim msQuery As String = "Select Count(*) From CARTELLERECENTI"
            DataSet = DataBase.Query(msQuery, "CartelleRecenti")
            If DataSet.Tables("CartelleRecenti").Rows(0)(0) > 0 Then
                mbCartelleRecenti = True
            End If
            DataBase.ChiudiConnessione()
        End If
        Dim mbScroll As Boolean
        ' Fonts and colours are read from the SOLVILIN settings on every build, so a change
        ' applies to the next menu shown.
        TGMenu.Font = New Font("Microsoft Sans Serif", SOLVILIN.TGDimensioneCaratteriOrdinari, FontStyle.Regular, _
                               GraphicsUnit.Point, CType(0, Byte))
        TGMenu.ForeColor = SOLVILIN.ConvertiColore(SOLVILIN.TGColoreDelleLettereOrdinari)
        TGMenu.BackColor = SOLVILIN.ConvertiColore(SOLVILIN.TGColoreDelloSfondoOrdinari)
        TGNomeMenu.AutoSize = True
        TGNomeMenu.BackColor = SOLVILIN.ConvertiColore("bluchiaro")
        TGNomeMenu.ForeColor = Color.Black
        TGNomeMenu.Font = New Font("Microsoft Sans Serif", 16, FontStyle.Regular, GraphicsUnit.Point, CType(0, Byte))
        TGMenu.Items.Clear()
        ' Before the handlers are attached, which happens on the very first build, a counter of 0
        ' becomes -1, so the increment below puts the first menu at index 0. Later builds just add
        ' one. For example, the first menu is at 0, the drive list at 1 and a drive's menu at 2.
        If Not mbAttivazioneHandles Then
            If miContaMenu = 0 Then
                miContaMenu = -1
            End If
        End If
        miContaMenu = miContaMenu + 1
        ' Both stacks are resized to exactly miContaMenu + 1 entries. When going back, the levels
        ' above are discarded before this level is written.
        ReDim Preserve msStackMenu(miContaMenu)
        ReDim Preserve msStackNomeMenu(miContaMenu)

        msStackMenu(miContaMenu) = psIdMenu
        msStackNomeMenu(miContaMenu) = psNomeMenu
        Select Case psIdMenu
            ' Lists each drive from DriveInfo.GetDrives without its trailing backslash. For
            ' example, C:\ is shown as C: and gets the action sceltadeldisco|C:.
            Case "sceltaguidata"
                Dim DTDriveInfo As IO.DriveInfo()
                DTDriveInfo = IO.DriveInfo.GetDrives()
                If SOLVILIN.TGLingua = "IT" Then
                    TGNomeMenu.Text = Trim(TGStringhe.EliminaAccenti(psNomeMenu))
                Else
                    TGNomeMenu.Text = psNomeMenu
                End If
                ReDim TGVociMenu(DTDriveInfo.Count - 1)
                If SOLVILIN.TGLingua = "IT" Then
                    ReDim TGVociMenuLettura(DTDriveInfo.Count - 1)
                End If
                ' Details start with one slot and grow with each drive. Each slot receives
                ' DR.DriveType converted to its numeric text, which MenuKeyUp maps for F1 when it
                ' is 3 or 5.
                ReDim TGDettagliMenu(0)
                Dim x As Integer
                For Each DR As DriveInfo In DTDriveInfo
                    TGMenu.Items.Add(Replace(DR.Name, "\", ""))
                    TGVociMenu(x) = "sceltadeldisco|" + Replace(DR.Name, "\", "")
                    If SOLVILIN.TGLingua = "IT" Then TGVociMenuLettura(x) = Replace(DR.Name, "\", "")
                    x = x + 1
                    ReDim Preserve TGDettagliMenu(TGMenu.Items.Count - 1)
                    TGDettagliMenu(TGMenu.Items.Count - 1) = DR.DriveType
                Next DR
            ' Lists recent folders newest first by DATA. The shown text replaces the known special
            ' folder paths with translated names, while TGVociMenu keeps the real path after
            ' confermacartellarecente|.
            Case "cartellerecenti"
                If SOLVILIN.TGLingua = "IT" Then
                    TGNomeMenu.Text = Trim(TGStringhe.EliminaAccenti(psNomeMenu))
                Else
                    TGNomeMenu.Text = psNomeMenu
                End If
                DataBase.ApriConnessione(SOLVILIN.PathPrincipale + "\DataBase\Impostazioni.mdb")
                Dim msCartellaRecente As String
                Dim msQuery As String = "Select PATH From CARTELLERECENTI Order By DATA Desc"
                DataSet = DataBase.Query(msQuery, "CartelleRecenti")
                ' Four slots, in line with the conferma action, which deletes the oldest rows once
                ' the table holds more than four.
                ReDim TGVociMenu(3)
                ReDim TGVociMenuLettura(3)
                ' Recent folders have no F1 details.
                ReDim TGDettagliMenu(3)
                For i = 0 To DataSet.Tables("CartelleRecenti").Rows.Count - 1
                    msCartellaRecente = DataSet.Tables("CartelleRecenti").Rows(i)(0).ToString
                    ' A stored path two characters long is a drive root. For example, C: is shown
                    ' as C followed by the translated word for root.
                    If Len(msCartellaRecente) = 2 Then
                        msCartellaRecente = Mid(msCartellaRecente, 1, 1) + ", " + TGStringhe.EliminaAccenti(TGStringhe.Traduzioni("radice"))
                    End If
                    ' These replacements affect only the shown and spoken text. The action built
                    ' below uses the unchanged stored path.
                    msCartellaRecente = Replace(msCartellaRecente, Environment.GetFolderPath(Environment.SpecialFolder.MyDocuments), Trim(TGStringhe.EliminaAccenti(TGStringhe.Traduzioni("documenti"))))
                    msCartellaRecente = Replace(msCartellaRecente, Environment.GetFolderPath(Environment.SpecialFolder.Desktop), Trim(TGStringhe.EliminaAccenti(TGStringhe.Traduzioni("desktop"))))
                    msCartellaRecente = Replace(msCartellaRecente, Environment.GetFolderPath(Environment.SpecialFolder.CDBurning), Trim(TGStringhe.EliminaAccenti(TGStringhe.Traduzioni("masterizzatore"))))
                    TGMenu.Items.Add(msCartellaRecente)
                    TGVociMenu(i) = "confermacartellarecente|" + DataSet.Tables("CartelleRecenti").Rows(i)(0).ToString
                    TGVociMenuLettura(i) = msCartellaRecente
                Next
                DataBase.ChiudiConnessione()
            Case Else
                ' Ids of the form name|value. A non-empty value replaces msDisco, while an empty
                ' one, as in cartelle|, keeps the current location. Only the name cartelle is
                ' handled here, and it lists the subfolders of msDisco.
                If InStr(psIdMenu, "|") > 0 Then
                    Dim psParametro() As String
                    psParametro = Split(psIdMenu, "|")
                    If Not Trim(psParametro(1)) = "" Then
                        msDisco = psParametro(1)
                    End If
                    Dim conta As Integer
                    Select Case psParametro(0)
                        Case "cartelle"
                            ' Title choice. A special folder key set by the current keystroke is
                            ' used first. Otherwise the first of My Documents, Desktop and CD
                            ' burning found inside the path is replaced by its translated name. If
                            ' none is found, the caller's name is used.
                            If Not msCartelleSpeciali = "" Then
                                If SOLVILIN.TGLingua = "IT" Then
                                    TGNomeMenu.Text = Trim(TGStringhe.EliminaAccenti(TGStringhe.Traduzioni("cartella") + ": " + TGStringhe.Traduzioni(msCartelleSpeciali) + ", " + TGStringhe.Traduzioni("cartelle")))
                                Else
                                    TGNomeMenu.Text = TGStringhe.Traduzioni("cartella") + ": " + TGStringhe.Traduzioni(msCartelleSpeciali) + ", " + TGStringhe.Traduzioni("cartelle")
                                End If
                            Else
                                If InStr(psParametro(1), Environment.GetFolderPath(Environment.SpecialFolder.MyDocuments)) > 0 Then
                                    If SOLVILIN.TGLingua = "IT" Then
                                        TGNomeMenu.Text = Trim(TGStringhe.EliminaAccenti(TGStringhe.Traduzioni("cartella") + ": " + Replace(psParametro(1), Environment.GetFolderPath(Environment.SpecialFolder.MyDocuments), TGStringhe.Traduzioni("documenti")) + ", " + TGStringhe.Traduzioni("cartelle")))
                                    Else
                                        TGNomeMenu.Text = TGStringhe.Traduzioni("cartella") + ": " + Replace(psParametro(1), Environment.GetFolderPath(Environment.SpecialFolder.MyDocuments), TGStringhe.Traduzioni("documenti")) + ", " + TGStringhe.Traduzioni("cartelle")
                                    End If
                                Else
                                    If InStr(psParametro(1), Environment.GetFolderPath(Environment.SpecialFolder.Desktop)) > 0 Then
                                        If SOLVILIN.TGLingua = "IT" Then
                                            TGNomeMenu.Text = Trim(TGStringhe.EliminaAccenti(TGStringhe.Traduzioni("cartella") + ": " + Replace(psParametro(1), Environment.GetFolderPath(Environment.SpecialFolder.Desktop), TGStringhe.Traduzioni("desktop")) + ", " + TGStringhe.Traduzioni("cartelle")))
                                        Else
                                            TGNomeMenu.Text = TGStringhe.Traduzioni("cartella") + ": " + Replace(psParametro(1), Environment.GetFolderPath(Environment.SpecialFolder.Desktop), TGStringhe.Traduzioni("desktop")) + ", " + TGStringhe.Traduzioni("cartelle")
                                        End If
                                    Else
                                        If InStr(psParametro(1), Environment.GetFolderPath(Environment.SpecialFolder.CDBurning)) > 0 Then
                                            If SOLVILIN.TGLingua = "IT" Then
                                                TGNomeMenu.Text = Trim(TGStringhe.EliminaAccenti(TGStringhe.Traduzioni("cartella") + ": " + Replace(psParametro(1), Environment.GetFolderPath(Environment.SpecialFolder.CDBurning), TGStringhe.Traduzioni("masterizzatore")) + ", " + TGStringhe.Traduzioni("cartelle")))
                                            Else
                                                TGNomeMenu.Text = TGStringhe.Traduzioni("cartella") + ": " + Replace(psParametro(1), Environment.GetFolderPath(Environment.SpecialFolder.CDBurning), TGStringhe.Traduzioni("masterizzatore")) + ", " + TGStringhe.Traduzioni("cartelle")
                                            End If
                                        Else
                                            If SOLVILIN.TGLingua = "IT" Then
                                                TGNomeMenu.Text = Trim(TGStringhe.EliminaAccenti(psNomeMenu))
                                            Else
                                                TGNomeMenu.Text = psNomeMenu
                                            End If
                                        End If
                                    End If
                                End If
                            End If
                            ' Appending a backslash makes a bare drive such as C: list the drive
                            ' root rather than the drive's current directory. The array is sized
                            ' to the number of subfolders.
                            ReDim TGVociMenu(Directory.GetDirectories(msDisco.TrimEnd("/"c) + "\").Count - 1)
                            ' Folders have no F1 details.
                            ReDim TGDettagliMenu(UBound(TGVociMenu))
                            If SOLVILIN.TGLingua = "IT" Then
                                ReDim TGVociMenuLettura(Directory.GetDirectories(msDisco.TrimEnd("/"c) + "\").Count - 1)
                            End If
                            For Each Cartella As String In Directory.GetDirectories(msDisco.TrimEnd("/"c) + "\")
                                ' Each subfolder is shown by its last segment and gets the action
                                ' sceltadeldisco| followed by msDisco combined with that name.
                                TGMenu.Items.Add(IO.Path.GetFileName(Cartella))
                                TGVociMenu(conta) = "sceltadeldisco|" + IO.Path.Combine(msDisco, IO.Path.GetFileName(Cartella))
                                If SOLVILIN.TGLingua = "IT" Then TGVociMenuLettura(conta) = IO.Path.GetFileName(Cartella)
                                conta = conta + 1
                            Next Cartella
                    End Select
                Else
                    ' Any other id. Items come from the QUERY view of GestioneFile.mdb in NRORDINE
                    ' order. The columns are the menu description, the item id, the item text and
                    ' the F1 details, each chosen by the TGLingua suffix. Quotes in the id are
                    ' doubled for the SQL literal.
                    Dim mbDiscoSelezionato As Boolean
                    Dim msCartella As String
                    DataBase.ApriConnessione(SOLVILIN.PathPrincipale + "\DataBase\GestioneFile.mdb")
                    Dim msQuery As String = "Select MENU.DESCRIZIONE" + SOLVILIN.TGLingua + ", VOCI.IDVOCE, VOCI.VOCE" + SOLVILIN.TGLingua + ", DETTAGLI" + SOLVILIN.TGLingua + " From QUERY Where VOCI.IDMENU='" + Replace(psIdMenu, "'", "''") + "' Order By VOCI.NRORDINE ASC"
                    DataSet = DataBase.Query(msQuery, "Query")
                    Select Case psIdMenu
                        Case "sceltadiunfile"
                            If SOLVILIN.TGLingua = "IT" Then
                                TGNomeMenu.Text = Trim(TGStringhe.EliminaAccenti(DataSet.Tables("Query").Rows(0)(0).ToString))
                            Else
                                TGNomeMenu.Text = DataSet.Tables("Query").Rows(0)(0).ToString
                            End If
                        Case "sceltadeldisco"
                            ' A location of two characters or fewer is a drive root.
                            ' mbDiscoSelezionato records this so that the item loop stops at the
                            ' rename row.
                            If Len(msDisco) <= 2 Then
                                mbDiscoSelezionato = True
                                If SOLVILIN.TGLingua = "IT" Then
                                    TGNomeMenu.Text = Trim(TGStringhe.EliminaAccenti(Replace(msDisco, ":", "") + ", " + TGStringhe.Traduzioni("radice")))
                                Else
                                    TGNomeMenu.Text = Replace(msDisco, ":", "") + ", " + TGStringhe.Traduzioni("radice")
                                End If
                            Else
                                If Not msCartelleSpeciali = "" Then
                                    ' The special folder key gives the title directly, as its
                                    ' translated name.
                                    msCartella = TGStringhe.Traduzioni(msCartelleSpeciali)
                                    If SOLVILIN.TGLingua = "IT" Then
                                        TGNomeMenu.Text = Trim(TGStringhe.EliminaAccenti(TGStringhe.Traduzioni("cartella") + ": " + msCartella))
                                    Else
                                        TGNomeMenu.Text = TGStringhe.Traduzioni("cartella") + ": " + msCartella
                                    End If
                                Else
                                    ' Drops the path root, for example C:\A\B becomes A\B.
                                    ' Mid(..., root length + 1, ...) below drops the same root from
                                    ' the special folder paths so they can be matched against
                                    ' msCartella.
                                    msCartella = Mid(msDisco, Len(IO.Path.GetPathRoot(msDisco)) + 1)
                                    ' If any special folder path occurs in the relative part, each
                                    ' one found is replaced by its translated name before the
                                    ' title is built.
                                    If InStr(msCartella, Mid(Environment.GetFolderPath(Environment.SpecialFolder.MyDocuments), Len(IO.Path.GetPathRoot(msDisco)) + 1, Len(msDisco))) > 0 Or InStr(msCartella, Mid(Environment.GetFolderPath(Environment.SpecialFolder.Desktop), Len(IO.Path.GetPathRoot(msDisco)) + 1, Len(msDisco))) > 0 Or InStr(msCartella, Mid(Environment.GetFolderPath(Environment.SpecialFolder.CDBurning), Len(IO.Path.GetPathRoot(msDisco)) + 1, Len(msDisco))) > 0 Then
                                        msCartella = Replace(msCartella, Mid(Environment.GetFolderPath(Environment.SpecialFolder.MyDocuments), Len(IO.Path.GetPathRoot(msDisco)) + 1, Len(msCartella)), Trim(TGStringhe.EliminaAccenti(TGStringhe.Traduzioni("documenti"))))
                                        msCartella = Replace(msCartella, Mid(Environment.GetFolderPath(Environment.SpecialFolder.Desktop), Len(IO.Path.GetPathRoot(msDisco)) + 1, Len(msCartella)), Trim(TGStringhe.EliminaAccenti(TGStringhe.Traduzioni("desktop"))))
                                        msCartella = Replace(msCartella, Mid(Environment.GetFolderPath(Environment.SpecialFolder.CDBurning), Len(IO.Path.GetPathRoot(msDisco)) + 1, Len(msCartella)), Trim(TGStringhe.EliminaAccenti(TGStringhe.Traduzioni("masterizzatore"))))
                                        If SOLVILIN.TGLingua = "IT" Then
                                            TGNomeMenu.Text = Trim(TGStringhe.EliminaAccenti(TGStringhe.Traduzioni("cartella") + ": " + msCartella))
                                        Else
                                            TGNomeMenu.Text = TGStringhe.Traduzioni("cartella") + ": " + msCartella
                                        End If
                                    Else
                                        ' When no special folder occurs, the title names the drive
                                        ' letter and the relative folder. For example, C:\A\B
                                        ' gives the translated disk label, C, the folder label and
                                        ' A\B.
                                        If SOLVILIN.TGLingua = "IT" Then
                                            TGNomeMenu.Text = Trim(TGStringhe.EliminaAccenti(TGStringhe.Traduzioni("disco") + ": " + Mid(msDisco, 1, 1) + ", " + TGStringhe.Traduzioni("cartella") + ": " + msCartella))
                                        Else
                                            TGNomeMenu.Text = TGStringhe.Traduzioni("disco") + ": " + Mid(msDisco, 1, 1) + ", " + TGStringhe.Traduzioni("cartella") + ": " + msCartella
                                        End If
                                    End If
                                End If
                            End If
                    End Select
                    ' Arrays are sized for every row, but conta advances only for rows that are
                    ' shown. TGVociMenu therefore matches the list indexes, and slots at the end
                    ' can stay Nothing.
                    ReDim TGVociMenu(DataSet.Tables("Query").Rows.Count - 1)
                    If SOLVILIN.TGLingua = "IT" Then
                        ReDim TGVociMenuLettura(DataSet.Tables("Query").Rows.Count - 1)
                    End If
                    ReDim TGDettagliMenu(0)
                    Dim conta As Integer
                    For i = 0 To DataSet.Tables("Query").Rows.Count - 1
                        Dim mbContinua As Boolean = False
                        ' A cartelle| row is kept only when msDisco has at least one subfolder.
                        ' The inner loop only raises the flag.
                        If DataSet.Tables("Query").Rows(i)(1).ToString = "cartelle|" Then
                            For Each Cartella As String In Directory.GetDirectories(msDisco.TrimEnd("/"c) + "\")
                                mbContinua = True
                            Next Cartella
                        Else
                            mbContinua = True
                        End If
                        Dim msVoceMenu As String
                        If mbContinua Then
                            ' The detail is written at the index the next item will get. If the
                            ' row is then skipped, the next row overwrites the same slot, so
                            ' details stay aligned with the list indexes.
                            ReDim Preserve TGDettagliMenu(TGMenu.Items.Count)
                            TGDettagliMenu(TGMenu.Items.Count) = DataSet.Tables("Query").Rows(i)(3).ToString
                            ' Label used for ###disco###. A drive root gives its letter plus the
                            ' root word, a special folder gives msCartella, and any other location
                            ' gives the full path. The known special folder paths in the label are
                            ' then replaced by translated names.
                            If Len(msDisco) <= 2 Then
                                msVoceMenu = Replace(msDisco, ":", "") + ", " + TGStringhe.Traduzioni("radice")
                            Else
                                If Not msCartelleSpeciali = "" Then
                                    msVoceMenu = msCartella
                                Else
                                    msVoceMenu = msDisco
                                End If
                            End If
                            msVoceMenu = Replace(msVoceMenu, Environment.GetFolderPath(Environment.SpecialFolder.MyDocuments), Trim(TGStringhe.EliminaAccenti(TGStringhe.Traduzioni("documenti"))))
                            msVoceMenu = Replace(msVoceMenu, Environment.GetFolderPath(Environment.SpecialFolder.Desktop), Trim(TGStringhe.EliminaAccenti(TGStringhe.Traduzioni("desktop"))))
                            msVoceMenu = Replace(msVoceMenu, Environment.GetFolderPath(Environment.SpecialFolder.CDBurning), Trim(TGStringhe.EliminaAccenti(TGStringhe.Traduzioni("masterizzatore"))))
                            ' Exit For ends the whole loop. When no recent folders exist, every
                            ' row ordered after the recent-folders row is dropped as well. The
                            ' same holds for the rename row at a drive root.
                            If DataSet.Tables("Query").Rows(i)(1).ToString = "cartellerecenti" And mbCartelleRecenti = False Then
                                Exit For
                            End If
                            If mbDiscoSelezionato And psIdMenu = "sceltadeldisco" And DataSet.Tables("Query").Rows(i)(1).ToString = "rinominarecartella" Then
                                Exit For
                            End If
                            ' The rename row is hidden when msDisco is exactly one of the three
                            ' special folders. The row adds no list entry, and conta does not
                            ' advance.
                            If Not ((Environment.GetFolderPath(Environment.SpecialFolder.MyDocuments) = msDisco And DataSet.Tables("Query").Rows(i)(1).ToString = "rinominarecartella") Or (Environment.GetFolderPath(Environment.SpecialFolder.Desktop) = msDisco And DataSet.Tables("Query").Rows(i)(1).ToString = "rinominarecartella") Or (Environment.GetFolderPath(Environment.SpecialFolder.CDBurning) = msDisco And DataSet.Tables("Query").Rows(i)(1).ToString = "rinominarecartella")) Then
                                If SOLVILIN.TGLingua = "IT" Then
                                    msVoceMenu = TGStringhe.EliminaAccenti(msVoceMenu)
                                    TGMenu.Items.Add(Replace(TGStringhe.EliminaAccenti(DataSet.Tables("Query").Rows(i)(2).ToString), "###disco###", msVoceMenu))
                                Else
                                    TGMenu.Items.Add(Replace(DataSet.Tables("Query").Rows(i)(2).ToString, "###disco###", msVoceMenu))
                                End If
                                TGVociMenu(conta) = Replace(DataSet.Tables("Query").Rows(i)(1).ToString, "###disco###", msVoceMenu)
                                ' The spoken IT text goes through ParoleSpeciali before the
                                ' placeholder is filled.
                                If SOLVILIN.TGLingua = "IT" Then TGVociMenuLettura(conta) = Replace(TGStringhe.ParoleSpeciali(DataSet.Tables("Query").Rows(i)(2).ToString), "###disco###", msVoceMenu)
                                conta = conta + 1
                            End If
                        End If
                    Next i
                    DataBase.ChiudiConnessione()
                End If
        End Select
        ' The list is fitted to its items and capped at 300 pixels high. When capped, mbScroll is
        ' set so that extra width is left for the scroll bar.
        SOLVILIN.HeightAutofitListBox(TGMenu)
        TGNomeMenu.Top = 0
        TGNomeMenu.Left = 0
        TGMenu.Top = TGNomeMenu.Top + TGNomeMenu.Height
        TGMenu.Left = 0
        If TGMenu.Height > 300 Then
            mbScroll = True
            TGMenu.Height = 300
        End If
        SOLVILIN.WidthAutofitListBox(TGMenu)
        ' The height adds 1.8 caption heights and subtracts one 3D border. The width follows
        ' whichever is wider, the list or the title, with extra border room when the list scrolls.
        Me.Height = TGNomeMenu.Height + TGMenu.Height + SystemInformation.CaptionHeight * 1.8 - SystemInformation.Border3DSize.Height
        If TGMenu.Width >= TGNomeMenu.Width Then
            If mbScroll Then
                Me.Width = TGMenu.Width + SystemInformation.Border3DSize.Width * 8
            Else
                Me.Width = TGMenu.Width
            End If
        Else
            Me.Width = (TGNomeMenu.Width + SystemInformation.Border3DSize.Width * 4)
        End If
        ' The list must hold at least one item, since index 0 is selected. On the first build the
        ' handlers are attached only after this call, so this selection is not spoken. On later
        ' builds the callers set mbNonLeggere to keep it silent.
        TGMenu.SetSelected(0, True)
        TGMenu.Focus()
        ' Handlers are attached once. The same flag tells the stack code at the top of this method
        ' that the first menu has already been built.
        If Not mbAttivazioneHandles Then
            mbAttivazioneHandles = True
            AddHandler TGMenu.KeyDown, AddressOf MenuKeyDown
            AddHandler TGMenu.KeyUp, AddressOf MenuKeyUp
            AddHandler TGMenu.Click, AddressOf MenuClick
            AddHandler TGMenu.LostFocus, AddressOf MenuLostFocus
            AddHandler TGMenu.SelectedIndexChanged, AddressOf MenuSelectedIndexChanged
            AddHandler TGMenu.DoubleClick, AddressOf MenuDoubleClick
        End If
        SOLVILIN.CentraForm(Me)
    End Sub
    ''' <summary>
    ''' Turns a double click into an Enter key, so it follows the Enter path in MenuKeyDown.
    ''' </summary>
    Private Sub MenuDoubleClick(ByVal sender As Object, ByVal e As System.EventArgs)
        SendKeys.Send("{ENTER}")
    End Sub
    ''' <summary>
    ''' Forgets the last spoken item, so the selection is read again when focus returns.
    ''' </summary>
    Private Sub MenuLostFocus(ByVal sender As Object, ByVal e As System.EventArgs)
        msMemVoce = ""
    End Sub
    ''' <summary>
    ''' Speaks the menu title and the item count. psTesto is the shown form. psTestoControllare is
    ''' the form passed through ParoleSpeciali for IT, with the full stops of the menu prefix turned
    ''' into commas. For example, a list of 5 items gives the title, then 5, the translated word for
    ''' items and a full stop; a single item uses the singular string. On Error Resume Next lets a
    ''' failing step be skipped without raising.
    ''' </summary>
    Public Sub LeggiMenu()
        On Error Resume Next
        Dim msMenu As String
        Dim psTestoControllare As String
        ' The menu: prefix is left out when the list's Tag is principale.
        If Not TGMenu.Tag = "principale" Then
            msMenu = TGStringhe.Traduzioni("menu") + ": "
        End If
        Dim msNumeroVoci As String
        ' A single item uses its own phrase; any other count is written as the number followed by
        ' the plural word.
        If TGMenu.Items.Count = 1 Then
            msNumeroVoci = TGStringhe.Traduzioni("unavoce") + "."
        Else
            msNumeroVoci = TGMenu.Items.Count.ToString + " " + TGStringhe.Traduzioni("voci") + "."
        End If
        If SOLVILIN.TGLingua = "IT" Then
            psTestoControllare = TGStringhe.ParoleSpeciali(Replace(msMenu, ".", ",") + TGNomeMenu.Text + ", " + msNumeroVoci)
        Else
            psTestoControllare = Replace(msMenu, ".", ",") + TGNomeMenu.Text + ", " + msNumeroVoci
        End If
        Dim psTesto As String = msMenu + TGNomeMenu.Text + ". " + msNumeroVoci
        SOLVILIN.TGSintesiVocale.Leggi(psTesto, psTestoControllare, "", 0, 0, True)
    End Sub
    ''' <summary>
    ''' Speaks the selected item unless its text equals the one spoken last. Once On Error Resume
    ''' Next is reached, it stays in effect for the rest of the procedure, so an index missing from
    ''' TGVociMenuLettura does not raise.
    ''' </summary>
    Private Sub LeggiVoceMenu()
        Dim psTestoControllare As String = ""
        If SOLVILIN.TGLingua = "IT" Then
            On Error Resume Next
            psTestoControllare = TGStringhe.ParoleSpeciali(TGVociMenuLettura(TGMenu.SelectedIndex))
        End If
        Dim psTesto As String = TGMenu.SelectedItem
        ' msMemVoce is updated even when nothing is spoken, so the next call with the same text
        ' stays silent.
        If Not (msMemVoce = psTesto) Then
            If mbMostraCursore Then
                SOLVILIN.TGSintesiVocale.Leggi(psTesto, psTestoControllare, psTesto, 1, 1, True)
            Else
                SOLVILIN.TGSintesiVocale.Leggi(psTesto, psTestoControllare, "", 0, 0, True)
            End If
        End If
        msMemVoce = psTesto
    End Sub
    ''' <summary>
    ''' Speaks a new selection. When mbMenuTornaIndietro is set, the selection is first moved back
    ''' by one, or stays at 0 at the top. The flag is cleared before SetSelected because SetSelected
    ''' raises this event again. That nested call speaks the corrected item and records it, so this
    ''' outer call then finds the same text and exits.
    ''' </summary>
    Private Sub MenuSelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs)
        If mbMenuTornaIndietro Then
            mbMenuTornaIndietro = False
            If TGMenu.SelectedIndex = 0 Then
                TGMenu.SetSelected(0, True)
            Else
                TGMenu.SetSelected(TGMenu.SelectedIndex - 1, True)
            End If
        End If
        If mbMenuVaiAvanti Then
            mbMenuVaiAvanti = False
        End If
        Dim psTestoControllare As String
        If SOLVILIN.TGLingua = "IT" Then
            psTestoControllare = TGStringhe.ParoleSpeciali(TGVociMenuLettura(TGMenu.SelectedIndex))
        End If
        Dim psTesto As String = TGMenu.SelectedItem
        ' Nothing is spoken when the text equals msMemVoce or while mbNonLeggere is set.
        If psTesto = msMemVoce Then
            Exit Sub
        End If
        If Not mbNonLeggere Then
            If mbMostraCursore Then
                mbMostraCursore = False
                SOLVILIN.TGSintesiVocale.Leggi(psTesto, psTestoControllare, psTesto, 1, 1, True)
            Else
                SOLVILIN.TGSintesiVocale.Leggi(psTesto, psTestoControllare, "", 0, 0, True)
            End If
            msMemVoce = psTesto
        End If
    End Sub
    ''' <summary>
    ''' Handles navigation keys. Esc and Left go back one level, Up and Down prepare wrap-around for
    ''' MenuKeyUp, and Enter and Right run the action id of the selected item. Speech is interrupted
    ''' first, so each key starts with silence.
    ''' </summary>
    Private Sub MenuKeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs)
        msCartelleSpeciali = ""
        SOLVILIN.TGSintesiVocale.Interrompi()
        mbMenuTornaIndietro = False
        mbMenuVaiAvanti = False
        Select Case e.KeyCode
            ' Back one level. The counter drops by two and stack entry miContaMenu + 1 is rebuilt;
            ' CreaMenu then adds one, so the net move is one level. For example, at a drive's menu
            ' (index 2) the counter becomes 0, stack(1) is rebuilt and the counter ends at 1. From
            ' the first menu the counter reaches -2 and the form is disposed.
            Case Keys.Escape, Keys.Left
                mbMenuVaiAvanti = True
                mbNonLeggere = True
                miContaMenu = miContaMenu - 2
                If miContaMenu = -2 Then
                    Me.Dispose()
                Else
                    mbNonLeggere = True
                    ' After a folder was created, msDisco points inside it. The last segment is
                    ' cut so that the rebuilt menu works on the parent, for example C:\A\B becomes
                    ' C:\A.
                    If mbNuovaCartella Then
                        Dim y As Integer
                        Dim z As Integer = 1
                        ' Finds the position of the last separator in msDisco. The search starts
                        ' at z + 1, so position 1 is never tested. Example: C:\A\B gives 3, then
                        ' 5, then 0, leaving y = 5.
                        While Not z = 0
                            z = InStr(z + 1, msDisco, IO.Path.DirectorySeparatorChar)
                            If Not z = 0 Then
                                y = z
                            End If
                        End While
                        msDisco = Mid(msDisco, 1, y - 1)
                    End If
                    ' Returning to the drive list ends the special-folder mode set by
                    ' cartellaprecedente.
                    If msStackMenu(miContaMenu + 1) = "sceltaguidata" Then
                        mbPrecedenteCartelleSpeciali = False
                    End If
                    CreaMenu(msStackMenu(miContaMenu + 1), msStackNomeMenu(miContaMenu + 1))
                    ' Reading is turned back on only after the rebuild. The title is spoken, and
                    ' the message loop is pumped until speech reports done. Then the selected item
                    ' is read, with msMemVoce cleared so that it is not skipped.
                    mbNonLeggere = False
                    LeggiMenu()
                    msMemVoce = ""
                    Do
                        Application.DoEvents()
                    Loop While Not SOLVILIN.TGSintesiVocale.WaitUntilDone(10)
                    LeggiVoceMenu()
                End If
                mbMenuVaiAvanti = True
                mbNonLeggere = False
            ' Up on the first item only sets a flag; the wrap itself happens in MenuKeyUp.
            Case Keys.Up
                If TGMenu.SelectedIndex = 0 Then
                    mbSelezionaUltimoMenu = True
                End If
            ' Down on the last item only sets a flag; MenuKeyUp then selects the first item.
            Case Keys.Down
                If TGMenu.SelectedIndex = TGMenu.Items.Count - 1 Then
                    mbSelezionaPrimoMenu = True
                End If
            ' Enter and Right. mbMenuTornaIndietro is raised for the whole action and raised again
            ' at the end. mbNonLeggere keeps rebuilt menus silent until they are read explicitly.
            Case Keys.Enter, Keys.Right
                mbMenuTornaIndietro = True
                mbNonLeggere = True
                ' Action id of the selected index. Plain ids are handled by name, and ids
                ' containing a bar fall through to Case Else.
                Dim msIdMenu As String = TGVociMenu(TGMenu.SelectedIndex)
                Select Case msIdMenu
                    Case "sceltaguidata"
                        mbNonLeggere = True
                        CreaMenu("sceltaguidata", TGStringhe.Traduzioni("sceltadeldisco"))
                        mbNonLeggere = False
                        LeggiMenu()
                        Do
                            Application.DoEvents()
                        Loop While Not SOLVILIN.TGSintesiVocale.WaitUntilDone(10)
                        If Not mbExitLeggiSi And Not mbExitLeggiNo Then
                            LeggiVoceMenu()
                        End If
                    ' Typed path. The default offered is msFile inside msDisco. When no location
                    ' has been chosen, it is msFile on the drive of WINDIR, taken from its first
                    ' two characters (for example C:) plus a backslash. It is empty when no file
                    ' name was given.
                    Case "sceltadiretta"
                        Dim TGCampi As Campi = New Campi
                        If Not Trim(msFile) = "" Then
                            If Not Trim(msDisco) = "" Then
                                msPathFile = IO.Path.Combine(msDisco, msFile)
                            Else
                                msPathFile = Mid(Environment.GetEnvironmentVariable("WINDIR"), 1, 2) + "\" + msFile
                            End If
                        Else
                            msPathFile = ""
                        End If
                        Dim TGCampi2 As Campi = New Campi
                        TGCampi2.Aggiungi(TGStringhe.Traduzioni("file"), Campi.Tipo.Testo, 0, "file", TGStringhe.Traduzioni("percorsonomefile"), msPathFile, False, Nothing)
                        ' The automatic re-read timer is stopped while the field dialog is open.
                        ' This form's magnifier control is taken out of the host picture box, and
                        ' the field dialog's own control, with the same dock, height, font and
                        ' colours, is put in. The swap is undone after the dialog returns.
                        tmrMenuActivated.Enabled = False
                        TGCampi2.SOLVILIN.TGSintesiVocale.ing.Height = SOLVILIN.TGSintesiVocale.ing.Height
                        moPictureBoxIngranditore.Controls.Remove(SOLVILIN.TGSintesiVocale.ing)
                        TGCampi2.SOLVILIN.TGSintesiVocale.ing.Dock = SOLVILIN.TGPosizioneIngranditore
                        TGCampi2.SOLVILIN.TGSintesiVocale.ing.Visible = Not SOLVILIN.TGIngranditoreDisattivato
                        SOLVILIN.TGSintesiVocale.ing.Visible = Not SOLVILIN.TGIngranditoreDisattivato
                        TGCampi2.SOLVILIN.TGSintesiVocale.ing.Height = SOLVILIN.TGHeightIngranditore
                        TGCampi2.SOLVILIN.TGSintesiVocale.ing.GrandezzaCaratteri(SOLVILIN.TGDimensioneCaratteriIngranditore)
                        TGCampi2.SOLVILIN.TGSintesiVocale.ing.ColoreCaratteri(SOLVILIN.ConvertiColore(SOLVILIN.TGColoreDelleLettereIngranditore))
                        TGCampi2.SOLVILIN.TGSintesiVocale.ing.ColoreSfondo(SOLVILIN.ConvertiColore(SOLVILIN.TGColoreDelloSfondoIngranditore))
                        moPictureBoxIngranditore.Controls.Add(TGCampi2.SOLVILIN.TGSintesiVocale.ing)
                        TGCampi2.mbNoKeyUp = True
                        ' Chiama shows the field dialog. Element 0 is the text entered, and it is
                        ' empty when nothing was entered.
                        Dim z() As String = TGCampi2.Chiama("")
                        msPathFile = z(0)
                        If Not Trim(msPathFile) = "" Then
                            ' An existing file brings up a yes/no overwrite prompt, with the path
                            ' put in place of ###NOMEFILE###. The prompt's magnifier is swapped in
                            ' the same way.
                            If File.Exists(msPathFile) Then
                                Dim TGMessageBox As New MessageBox
                                TGMessageBox.SOLVILIN.TGSintesiVocale.ing.Dock = SOLVILIN.TGPosizioneIngranditore
                                TGMessageBox.SOLVILIN.TGSintesiVocale.ing.Visible = Not SOLVILIN.TGIngranditoreDisattivato
                                SOLVILIN.TGSintesiVocale.ing.Visible = False
                                TGMessageBox.SOLVILIN.TGSintesiVocale.ing.Height = SOLVILIN.TGHeightIngranditore
                                TGMessageBox.SOLVILIN.TGSintesiVocale.ing.GrandezzaCaratteri(SOLVILIN.TGDimensioneCaratteriIngranditore)
                                TGMessageBox.SOLVILIN.TGSintesiVocale.ing.ColoreCaratteri(SOLVILIN.ConvertiColore(SOLVILIN.TGColoreDelleLettereIngranditore))
                                TGMessageBox.SOLVILIN.TGSintesiVocale.ing.ColoreSfondo(SOLVILIN.ConvertiColore(SOLVILIN.TGColoreDelloSfondoIngranditore))
                                moPictureBoxIngranditore.Controls.Add(TGMessageBox.SOLVILIN.TGSintesiVocale.ing)
                                tmrMenuActivated.Enabled = False
                                Dim msMessaggio As String = Replace(TGStringhe.Traduzioni("ilfileegiaesistentesovrascriverlo"), "###NOMEFILE###", msPathFile)
                                Dim loRisposta As MessageBox.Valori = TGMessageBox.Chiama(msMessaggio, MessageBox.Bottoni.YesNo, False, "")
                                ' Yes: disposing the form ends ShowDialog, and Chiama returns
                                ' msPathFile. No: the menu stays open, speech is held, and the
                                ' timer is restarted so its tick re-reads the title and clears the
                                ' exit flags.
                                If loRisposta = MessageBox.Valori.Yes Then
                                    mbExitLeggiSi = True
                                    Me.Dispose()
                                Else
                                    ' The refused path is not returned if the dialog is then closed.
                                    msPathFile = Nothing
                                    mbNonLeggere = True
                                    mbExitLeggiNo = True
                                    tmrMenuActivated.Enabled = True
                                End If
                                moPictureBoxIngranditore.Controls.Remove(TGCampi2.SOLVILIN.TGSintesiVocale.ing)
                                moPictureBoxIngranditore.Controls.Remove(TGMessageBox.SOLVILIN.TGSintesiVocale.ing)
                                moPictureBoxIngranditore.Controls.Add(SOLVILIN.TGSintesiVocale.ing)
                                SOLVILIN.TGSintesiVocale.ing.Visible = Not SOLVILIN.TGIngranditoreDisattivato
                                ' Exit Sub skips the restore below, which this branch has already
                                ' done.
                                Exit Sub
                            End If
                        End If
                        moPictureBoxIngranditore.Controls.Remove(TGCampi2.SOLVILIN.TGSintesiVocale.ing)
                        moPictureBoxIngranditore.Controls.Add(SOLVILIN.TGSintesiVocale.ing)
                        SOLVILIN.TGSintesiVocale.ing.Visible = Not SOLVILIN.TGIngranditoreDisattivato
                        TGCampi2.mbNoKeyUp = False
                        ' A non-empty entry that is not an existing file is returned as typed, and
                        ' the form closes. An empty entry keeps the menu open and reads it again.
                        If Not z(0) = "" Then
                            Me.Dispose()
                        Else
                            LeggiMenu()
                            Do
                                Application.DoEvents()
                            Loop While Not SOLVILIN.TGSintesiVocale.WaitUntilDone(10)
                            LeggiVoceMenu()
                        End If
                    ' Special folders. msDisco is set to the folder's system path and
                    ' msCartelleSpeciali to its key; the title code in CreaMenu reads the key
                    ' during this same keystroke. The menu built is the sceltadeldisco menu for
                    ' that folder.
                    Case "documenti", "desktop", "masterizzatore"
                        Select Case msIdMenu
                            Case "documenti"
                                msCartelleSpeciali = "documenti"
                                msDisco = Environment.GetFolderPath(Environment.SpecialFolder.MyDocuments)
                            Case "desktop"
                                msCartelleSpeciali = "desktop"
                                msDisco = Environment.GetFolderPath(Environment.SpecialFolder.Desktop)
                            Case "masterizzatore"
                                msCartelleSpeciali = "masterizzatore"
                                msDisco = Environment.GetFolderPath(Environment.SpecialFolder.CDBurning)
                        End Select
                        mbNonLeggere = True
                        CreaMenu("sceltadeldisco", TGStringhe.Traduzioni("cartella") + ": " + TGVociMenu(TGMenu.SelectedIndex))
                        mbNonLeggere = False
                        LeggiMenu()
                        Do
                            Application.DoEvents()
                        Loop While Not SOLVILIN.TGSintesiVocale.WaitUntilDone(10)
                        If Not mbExitLeggiSi And Not mbExitLeggiNo Then
                            LeggiVoceMenu()
                        End If
                    Case "cartellerecenti"
                        mbNonLeggere = True
                        CreaMenu("cartellerecenti", TGStringhe.Traduzioni("cartellerecenti"))
                        mbNonLeggere = False
                        LeggiMenu()
                        Do
                            Application.DoEvents()
                        Loop While Not SOLVILIN.TGSintesiVocale.WaitUntilDone(10)
                        LeggiVoceMenu()
                    ' Confirms the current folder. It records the folder as a recent folder with
                    ' the current time, then returns msFile inside msDisco. If that file already
                    ' exists, the user is asked first.
                    Case "conferma"
                        Dim DataBase As DataBase = New DataBase
                        Dim DataSet As DataSet = New DataSet
                        DataBase.ApriConnessione(SOLVILIN.PathPrincipale + "\DataBase\Impostazioni.mdb")
                        Dim msQuery As String = "Select Count(*) From CARTELLERECENTI Where PATH='" + Replace(msDisco, "'", "''") + "'"
                        DataSet = DataBase.Query(msQuery, "CartelleRecenti")
                        ' An existing row gets a new DATA; otherwise a new row is inserted. The
                        ' time is written as an Access date literal between # signs, in
                        ' month/day/year order followed by hour:minute:second.
                        If DataSet.Tables("CartelleRecenti").Rows(0)(0) > 0 Then
                            msQuery = "Update CARTELLERECENTI set " + _
                                      "DATA=#" + DateAndTime.Month(Now).ToString + "/" + DateAndTime.Day(Now).ToString + "/" + DateAndTime.Year(Now).ToString + " " + DateAndTime.Hour(Now).ToString + ":" + DateAndTime.Minute(Now).ToString + ":" + DateAndTime.Second(Now).ToString + "# " + _
                                      "WHERE PATH='" + Replace(msDisco, "'", "''") + "'"
                        Else
                            msQuery = "Insert Into CARTELLERECENTI ( " + _
                                      "PATH, " + _
                                      "DATA) " + _
                                      "values ('" + Replace(msDisco, "'", "''") + "',#" + DateAndTime.Month(Now).ToString + "/" + DateAndTime.Day(Now).ToString + "/" + DateAndTime.Year(Now).ToString + " " + DateAndTime.Hour(Now).ToString + ":" + DateAndTime.Minute(Now).ToString + ":" + DateAndTime.Second(Now).ToString + "#)"
                        End If
                        DataBase.Command(msQuery)
                        msQuery = "Select Count(*) From CARTELLERECENTI"
                        DataSet = DataBase.Query(msQuery, "CartelleRecenti")
                        ' When more than four rows remain, every row whose DATA is not later than
                        ' the oldest is deleted, so several rows tied at the oldest time are all
                        ' removed.
                        If DataSet.Tables("CartelleRecenti").Rows(0)(0) > 4 Then
                            msQuery = "Delete From CARTELLERECENTI Where DATA<=(Select Min(DATA) From CARTELLERECENTI)"
                            DataBase.Command(msQuery)
                        End If
                        DataBase.ChiudiConnessione()
                        msPathFile = IO.Path.Combine(msDisco, msFile)
                        ' Same overwrite prompt as for a typed path. A yes, or a file that does
                        ' not exist, closes the form with msPathFile.
                        If File.Exists(msPathFile) Then
                            Dim TGMessageBox As New MessageBox
                            TGMessageBox.SOLVILIN.TGSintesiVocale.ing.Dock = SOLVILIN.TGPosizioneIngranditore
                            TGMessageBox.SOLVILIN.TGSintesiVocale.ing.Visible = Not SOLVILIN.TGIngranditoreDisattivato
                            SOLVILIN.TGSintesiVocale.ing.Visible = False
                            TGMessageBox.SOLVILIN.TGSintesiVocale.ing.Height = SOLVILIN.TGHeightIngranditore
                            TGMessageBox.SOLVILIN.TGSintesiVocale.ing.GrandezzaCaratteri(SOLVILIN.TGDimensioneCaratteriIngranditore)
                            TGMessageBox.SOLVILIN.TGSintesiVocale.ing.ColoreCaratteri(SOLVILIN.ConvertiColore(SOLVILIN.TGColoreDelleLettereIngranditore))
                            TGMessageBox.SOLVILIN.TGSintesiVocale.ing.ColoreSfondo(SOLVILIN.ConvertiColore(SOLVILIN.TGColoreDelloSfondoIngranditore))
                            moPictureBoxIngranditore.Controls.Add(TGMessageBox.SOLVILIN.TGSintesiVocale.ing)
                            tmrMenuActivated.Enabled = False
                            Dim msMessaggio As String = Replace(TGStringhe.Traduzioni("ilfileegiaesistentesovrascriverlo"), "###NOMEFILE###", msPathFile)
                            Dim loRisposta As MessageBox.Valori = TGMessageBox.Chiama(msMessaggio, MessageBox.Bottoni.YesNo, False, "")
                            If loRisposta = MessageBox.Valori.Yes Then
                                mbExitLeggiSi = True
                                Me.Dispose()
                            Else
                                msPathFile = Nothing
                                mbNonLeggere = True
                                mbExitLeggiNo = True
                                tmrMenuActivated.Enabled = True
                            End If
                            moPictureBoxIngranditore.Controls.Remove(TGMessageBox.SOLVILIN.TGSintesiVocale.ing)
                            moPictureBoxIngranditore.Controls.Add(SOLVILIN.TGSintesiVocale.ing)
                            SOLVILIN.TGSintesiVocale.ing.Visible = Not SOLVILIN.TGIngranditoreDisattivato
                        Else
                            Me.Dispose()
                        End If
                    ' New file name. msFile is offered as the default, and the entry is combined
                    ' with msDisco.
                    Case "creazionefile"
                        Dim TGCampi As Campi = New Campi
                        TGCampi = New Campi
                        TGCampi.Aggiungi(TGStringhe.Traduzioni("file"), Campi.Tipo.Testo, 0, "file", TGStringhe.Traduzioni("percorsonomefile"), msFile, False, Nothing)
                        tmrMenuActivated.Enabled = False
                        TGCampi.SOLVILIN.TGSintesiVocale.ing.Height = SOLVILIN.TGSintesiVocale.ing.Height
                        moPictureBoxIngranditore.Controls.Remove(SOLVILIN.TGSintesiVocale.ing)
                        TGCampi.SOLVILIN.TGSintesiVocale.ing.Dock = SOLVILIN.TGPosizioneIngranditore
                        TGCampi.SOLVILIN.TGSintesiVocale.ing.Visible = Not SOLVILIN.TGIngranditoreDisattivato
                        SOLVILIN.TGSintesiVocale.ing.Visible = Not SOLVILIN.TGIngranditoreDisattivato
                        TGCampi.SOLVILIN.TGSintesiVocale.ing.Height = SOLVILIN.TGHeightIngranditore
                        TGCampi.SOLVILIN.TGSintesiVocale.ing.GrandezzaCaratteri(SOLVILIN.TGDimensioneCaratteriIngranditore)
                        TGCampi.SOLVILIN.TGSintesiVocale.ing.ColoreCaratteri(SOLVILIN.ConvertiColore(SOLVILIN.TGColoreDelleLettereIngranditore))
                        TGCampi.SOLVILIN.TGSintesiVocale.ing.ColoreSfondo(SOLVILIN.ConvertiColore(SOLVILIN.TGColoreDelloSfondoIngranditore))
                        moPictureBoxIngranditore.Controls.Add(TGCampi.SOLVILIN.TGSintesiVocale.ing)
                        TGCampi.mbNoKeyUp = True
                        Dim z() As String = TGCampi.Chiama("")
                        msPathFile = z(0)
                        If Not Trim(msPathFile) = "" Then
                            ' Path.Combine returns the entry unchanged when the entry is itself a
                            ' rooted path, so a full path typed here ignores the current folder.
                            msPathFile = IO.Path.Combine(msDisco, msPathFile)
                            If File.Exists(msPathFile) Then
                                Dim TGMessageBox As New MessageBox
                                TGMessageBox.SOLVILIN.TGSintesiVocale.ing.Dock = SOLVILIN.TGPosizioneIngranditore
                                TGMessageBox.SOLVILIN.TGSintesiVocale.ing.Visible = Not SOLVILIN.TGIngranditoreDisattivato
                                SOLVILIN.TGSintesiVocale.ing.Visible = False
                                TGMessageBox.SOLVILIN.TGSintesiVocale.ing.Height = SOLVILIN.TGHeightIngranditore
                                TGMessageBox.SOLVILIN.TGSintesiVocale.ing.GrandezzaCaratteri(SOLVILIN.TGDimensioneCaratteriIngranditore)
                                TGMessageBox.SOLVILIN.TGSintesiVocale.ing.ColoreCaratteri(SOLVILIN.ConvertiColore(SOLVILIN.TGColoreDelleLettereIngranditore))
                                TGMessageBox.SOLVILIN.TGSintesiVocale.ing.ColoreSfondo(SOLVILIN.ConvertiColore(SOLVILIN.TGColoreDelloSfondoIngranditore))
                                moPictureBoxIngranditore.Controls.Add(TGMessageBox.SOLVILIN.TGSintesiVocale.ing)
                                tmrMenuActivated.Enabled = False
                                Dim msMessaggio As String = Replace(TGStringhe.Traduzioni("ilfileegiaesistentesovrascriverlo"), "###NOMEFILE###", msPathFile)
                                Dim loRisposta As MessageBox.Valori = TGMessageBox.Chiama(msMessaggio, MessageBox.Bottoni.YesNo, False, "")
                                If loRisposta = MessageBox.Valori.Yes Then
                                    mbExitLeggiSi = True
                                    Me.Dispose()
                                Else
                                    ' The refused path is not returned if the dialog is then closed.
                                    msPathFile = Nothing
                                    mbNonLeggere = True
                                    mbExitLeggiNo = True
                                    tmrMenuActivated.Enabled = True
                                End If
                                moPictureBoxIngranditore.Controls.Remove(TGCampi.SOLVILIN.TGSintesiVocale.ing)
                                moPictureBoxIngranditore.Controls.Remove(TGMessageBox.SOLVILIN.TGSintesiVocale.ing)
                                moPictureBoxIngranditore.Controls.Add(SOLVILIN.TGSintesiVocale.ing)
                                SOLVILIN.TGSintesiVocale.ing.Visible = Not SOLVILIN.TGIngranditoreDisattivato
                                Exit Sub
                            End If
                        End If
                        moPictureBoxIngranditore.Controls.Remove(TGCampi.SOLVILIN.TGSintesiVocale.ing)
                        moPictureBoxIngranditore.Controls.Add(SOLVILIN.TGSintesiVocale.ing)
                        SOLVILIN.TGSintesiVocale.ing.Visible = Not SOLVILIN.TGIngranditoreDisattivato
                        TGCampi.mbNoKeyUp = False
                        ' A non-empty entry that is not an existing file closes the form with the
                        ' combined path. An empty entry keeps the menu open and reads it again.
                        If Not z(0) = "" Then
                            mbExitLeggiSi = True
                            Me.Dispose()
                        Else
                            LeggiMenu()
                            Do
                                Application.DoEvents()
                            Loop While Not SOLVILIN.TGSintesiVocale.WaitUntilDone(10)
                            LeggiVoceMenu()
                        End If
                    ' New folder. msDisco moves into the named folder whether or not it already
                    ' existed. An existing folder is only reported with an OK message, and a
                    ' missing one is created. The sceltadeldisco menu is then opened for it.
                    Case "creazionecartella"
                        Dim TGCampi As Campi = New Campi
                        TGCampi = New Campi
                        TGCampi.Aggiungi(TGStringhe.Traduzioni("nuovacartella"), Campi.Tipo.Testo, 0, "cartella", "", "", False, Nothing)
                        tmrMenuActivated.Enabled = False
                        TGCampi.SOLVILIN.TGSintesiVocale.ing.Height = SOLVILIN.TGSintesiVocale.ing.Height
                        moPictureBoxIngranditore.Controls.Remove(SOLVILIN.TGSintesiVocale.ing)
                        TGCampi.SOLVILIN.TGSintesiVocale.ing.Dock = SOLVILIN.TGPosizioneIngranditore
                        TGCampi.SOLVILIN.TGSintesiVocale.ing.Visible = Not SOLVILIN.TGIngranditoreDisattivato
                        SOLVILIN.TGSintesiVocale.ing.Visible = Not SOLVILIN.TGIngranditoreDisattivato
                        TGCampi.SOLVILIN.TGSintesiVocale.ing.Height = SOLVILIN.TGHeightIngranditore
                        TGCampi.SOLVILIN.TGSintesiVocale.ing.GrandezzaCaratteri(SOLVILIN.TGDimensioneCaratteriIngranditore)
                        TGCampi.SOLVILIN.TGSintesiVocale.ing.ColoreCaratteri(SOLVILIN.ConvertiColore(SOLVILIN.TGColoreDelleLettereIngranditore))
                        TGCampi.SOLVILIN.TGSintesiVocale.ing.ColoreSfondo(SOLVILIN.ConvertiColore(SOLVILIN.TGColoreDelloSfondoIngranditore))
                        moPictureBoxIngranditore.Controls.Add(TGCampi.SOLVILIN.TGSintesiVocale.ing)
                        TGCampi.mbNoKeyUp = True
                        Dim z() As String = TGCampi.Chiama("")
                        If Not Trim(z(0)) = "" Then
                            ' An empty entry changes nothing and opens no new menu.
                            msDisco = IO.Path.Combine(msDisco, z(0))
                            If System.IO.Directory.Exists(msDisco) Then
                                Dim TGMessageBox As New MessageBox
                                TGMessageBox.SOLVILIN.TGSintesiVocale.ing.Dock = SOLVILIN.TGPosizioneIngranditore
                                TGMessageBox.SOLVILIN.TGSintesiVocale.ing.Visible = Not SOLVILIN.TGIngranditoreDisattivato
                                SOLVILIN.TGSintesiVocale.ing.Visible = False
                                TGMessageBox.SOLVILIN.TGSintesiVocale.ing.Height = SOLVILIN.TGHeightIngranditore
                                TGMessageBox.SOLVILIN.TGSintesiVocale.ing.GrandezzaCaratteri(SOLVILIN.TGDimensioneCaratteriIngranditore)
                                TGMessageBox.SOLVILIN.TGSintesiVocale.ing.ColoreCaratteri(SOLVILIN.ConvertiColore(SOLVILIN.TGColoreDelleLettereIngranditore))
                                TGMessageBox.SOLVILIN.TGSintesiVocale.ing.ColoreSfondo(SOLVILIN.ConvertiColore(SOLVILIN.TGColoreDelloSfondoIngranditore))
                                moPictureBoxIngranditore.Controls.Add(TGMessageBox.SOLVILIN.TGSintesiVocale.ing)
                                tmrMenuActivated.Enabled = False
                                Dim msMessaggio As String = Replace(TGStringhe.Traduzioni("lacartellaeragiaesistente"), "###NOMECARTELLA###", msDisco)
                                TGMessageBox.Chiama(msMessaggio, MessageBox.Bottoni.Ok, True, "")
                                moPictureBoxIngranditore.Controls.Remove(TGCampi.SOLVILIN.TGSintesiVocale.ing)
                                moPictureBoxIngranditore.Controls.Remove(TGMessageBox.SOLVILIN.TGSintesiVocale.ing)
                                moPictureBoxIngranditore.Controls.Add(SOLVILIN.TGSintesiVocale.ing)
                                SOLVILIN.TGSintesiVocale.ing.Visible = Not SOLVILIN.TGIngranditoreDisattivato
                            Else
                                My.Computer.FileSystem.CreateDirectory(msDisco)
                            End If
                            If Not Trim(z(0)) = "" Then
                                mbNonLeggere = True
                                CreaMenu("sceltadeldisco", msDisco + "," + TGStringhe.Traduzioni("radice"))
                                ' Set after CreaMenu, because CreaMenu clears it at its start, so
                                ' the next Esc cuts msDisco back to the parent.
                                mbNuovaCartella = True
                                mbNonLeggere = False
                                LeggiMenu()
                                Do
                                    Application.DoEvents()
                                Loop While Not SOLVILIN.TGSintesiVocale.WaitUntilDone(10)
                                If Not mbExitLeggiSi And Not mbExitLeggiNo Then
                                    LeggiVoceMenu()
                                End If
                            End If
                        End If
                    ' Rename. The last backslash in msDisco splits off the current folder name.
                    ' For example, C:\A\B gives y = 5 and the name B. The search starts at
                    ' position 2.
                    Case "rinominarecartella"
                        Dim TGCampi As Campi = New Campi
                        Dim msPathFileCorrente As String
                        Dim y As Integer
                        Dim w As Integer = 1
                        While Not w = 0
                            w = InStr(w + 1, msDisco, "\")
                            If Not w = 0 Then
                                y = w
                            End If
                        End While
                        msPathFileCorrente = Mid(msDisco, y + 1, Len(msDisco))
                        TGCampi = New Campi
                        TGCampi.Aggiungi(TGStringhe.Traduzioni("nuovonome"), Campi.Tipo.Testo, 0, "nomecartella", Replace(TGStringhe.Traduzioni("nomechesraassegnatoallacartella"), "###NOMECARTELLA###", msPathFileCorrente), msPathFileCorrente, False, Nothing)

                        tmrMenuActivated.Enabled = False
                        TGCampi.SOLVILIN.TGSintesiVocale.ing.Height = SOLVILIN.TGSintesiVocale.ing.Height
                        moPictureBoxIngranditore.Controls.Remove(SOLVILIN.TGSintesiVocale.ing)
                        TGCampi.SOLVILIN.TGSintesiVocale.ing.Dock = SOLVILIN.TGPosizioneIngranditore
                        TGCampi.SOLVILIN.TGSintesiVocale.ing.Visible = Not SOLVILIN.TGIngranditoreDisattivato
                        SOLVILIN.TGSintesiVocale.ing.Visible = Not SOLVILIN.TGIngranditoreDisattivato
                        TGCampi.SOLVILIN.TGSintesiVocale.ing.Height = SOLVILIN.TGHeightIngranditore
                        TGCampi.SOLVILIN.TGSintesiVocale.ing.GrandezzaCaratteri(SOLVILIN.TGDimensioneCaratteriIngranditore)
                        TGCampi.SOLVILIN.TGSintesiVocale.ing.ColoreCaratteri(SOLVILIN.ConvertiColore(SOLVILIN.TGColoreDelleLettereIngranditore))
                        TGCampi.SOLVILIN.TGSintesiVocale.ing.ColoreSfondo(SOLVILIN.ConvertiColore(SOLVILIN.TGColoreDelloSfondoIngranditore))
                        moPictureBoxIngranditore.Controls.Add(TGCampi.SOLVILIN.TGSintesiVocale.ing)
                        TGCampi.mbNoKeyUp = True
                        Dim z() As String = TGCampi.Chiama("")
                        If Not Trim(z(0)) = "" Then

                            ' RenameDirectory takes only the new name, so the folder stays in the
                            ' same parent.
                            My.Computer.FileSystem.RenameDirectory(msDisco, z(0))
                        End If
                        moPictureBoxIngranditore.Controls.Remove(TGCampi.SOLVILIN.TGSintesiVocale.ing)
                        moPictureBoxIngranditore.Controls.Add(SOLVILIN.TGSintesiVocale.ing)
                        SOLVILIN.TGSintesiVocale.ing.Visible = Not SOLVILIN.TGIngranditoreDisattivato
                        TGCampi.mbNoKeyUp = False
                        If Not Trim(z(0)) = "" Then
                            ' The renamed path is returned and the form closes; for example, C:\A\
                            ' plus the new name. An empty entry leaves the menu as it is.
                            msPathFile = Mid(msDisco, 1, y) + z(0)
                            mbExitLeggiSi = True
                            Me.Dispose()
                        End If
                    ' Back to the drive root. Inside a special folder, or in special-folder mode,
                    ' the stack is rebuilt as three levels and the counter is set to 3. The queued
                    ' Esc then runs the back branch, which lowers the counter to 1 and rebuilds
                    ' stack(2), the sceltadeldisco menu, for the drive in msDisco. The counter
                    ' ends at 2.
                    Case "cartellaradice"
                        If InStr(msDisco, Environment.GetFolderPath(Environment.SpecialFolder.MyDocuments)) > 0 Or InStr(msDisco, Environment.GetFolderPath(Environment.SpecialFolder.Desktop)) > 0 Or InStr(msDisco, Environment.GetFolderPath(Environment.SpecialFolder.CDBurning)) > 0 Or mbPrecedenteCartelleSpeciali Then
                            ReDim msStackMenu(2)
                            ReDim msStackNomeMenu(2)
                            msStackMenu(2) = "sceltadeldisco"
                            msStackMenu(1) = "sceltaguidata"
                            msStackMenu(0) = "sceltadiunfile"
                            msStackNomeMenu(2) = Mid(msDisco, 1, 2) + "," + TGStringhe.Traduzioni("radice")
                            msStackNomeMenu(1) = TGStringhe.Traduzioni("sceltadeldisco")
                            msStackNomeMenu(0) = TGStringhe.Traduzioni("sceltadiunfile")
                            miContaMenu = 3
                            ' Keeps only the drive part; for example, C:\A\B becomes C:.
                            msDisco = Mid(msDisco, 1, 2)
                            SendKeys.Send("{ESC}")
                        Else
                            ' Otherwise the counter is set from the number of backslashes y. When
                            ' the location was reached by choosing folders, each folder level adds
                            ' a folder list and a folder menu to the stack. For example, C:\A has
                            ' y = 1, so the counter is 3, and the Esc branch rebuilds stack(2),
                            ' the drive's menu.
                            Dim y As Integer
                            Dim z As Integer = 1
                            While Not z = 0
                                z = InStr(z + 1, msDisco, "\")
                                If Not z = 0 Then
                                    y = y + 1
                                End If
                            End While
                            miContaMenu = y * 2 + 1
                            msDisco = Mid(msDisco, 1, 2)
                            SendKeys.Send("{ESC}")
                        End If
                    ' Parent folder. y is the position of the last backslash, and msDisco is cut
                    ' just before it, so C:\A\B becomes C:\A. In special-folder mode the stack is
                    ' rebuilt with three levels, as for cartellaradice.
                    Case "cartellaprecedente"
                        Dim y As Integer
                        Dim z As Integer = 1
                        While Not z = 0
                            z = InStr(z + 1, msDisco, "\")
                            If Not z = 0 Then
                                y = z
                            End If
                        End While
                        If InStr(msDisco, Environment.GetFolderPath(Environment.SpecialFolder.MyDocuments)) > 0 Or InStr(msDisco, Environment.GetFolderPath(Environment.SpecialFolder.Desktop)) > 0 Or InStr(msDisco, Environment.GetFolderPath(Environment.SpecialFolder.CDBurning)) > 0 Or mbPrecedenteCartelleSpeciali Then
                            ReDim msStackMenu(2)
                            ReDim msStackNomeMenu(2)
                            ' Turns on special-folder mode, so that later parent and root actions
                            ' keep using this branch until the drive list is reached again.
                            mbPrecedenteCartelleSpeciali = True
                            msStackMenu(2) = "sceltadeldisco"
                            msStackMenu(1) = "sceltaguidata"
                            msStackMenu(0) = "sceltadiunfile"
                            ' Name for stack(2) is built from the path before trimming. A
                            ' two-character path is a root; any other path gives drive, folder and
                            ' folders labels, so C:\A gives C: and \A.
                            If Len(msDisco) = 2 Then
                                msStackNomeMenu(2) = Mid(msDisco, 1, 2) + "," + TGStringhe.Traduzioni("radice")
                            Else
                                msStackNomeMenu(2) = TGStringhe.Traduzioni("disco") + ": " + Mid(msDisco, 1, 2) + ", " + TGStringhe.Traduzioni("cartella") + ": " + Mid(msDisco, 3, Len(msDisco)) + ", " + TGStringhe.Traduzioni("cartelle")
                            End If
                            msStackNomeMenu(1) = TGStringhe.Traduzioni("sceltadeldisco")
                            msStackNomeMenu(0) = TGStringhe.Traduzioni("sceltadiunfile")
                            msDisco = Mid(msDisco, 1, y - 1)
                            miContaMenu = 3
                            SendKeys.Send("{ESC}")
                        Else
                            ' The counter drops by one, and the queued Esc drops it by two more
                            ' before CreaMenu adds one, so two levels are removed: the folder menu
                            ' and the folder list that led to it. For example, at index 4 for C:\A
                            ' the counter goes to 3, then to 1, and stack(2) is rebuilt for C:.
                            miContaMenu = miContaMenu - 1
                            msDisco = Mid(msDisco, 1, y - 1)
                            SendKeys.Send("{ESC}")
                        End If
                    ' Ids containing a bar. A non-empty value after the bar becomes msDisco before
                    ' the named action runs.
                    Case Else
                        If InStr(TGVociMenu(TGMenu.SelectedIndex), "|") > 0 Then
                            Dim msValore() As String = Split(TGVociMenu(TGMenu.SelectedIndex), "|")
                            If Not Trim(msValore(1)) = "" Then
                                msDisco = msValore(1)
                            End If
                            Select Case msValore(0)
                                ' Opens the menu for the chosen drive or folder, then reads its
                                ' title and selected item.
                                Case "sceltadeldisco"
                                    mbNonLeggere = True
                                    CreaMenu(msValore(0), msDisco + "," + TGStringhe.Traduzioni("radice"))
                                    mbNonLeggere = False
                                    LeggiMenu()
                                    Do
                                        Application.DoEvents()
                                    Loop While Not SOLVILIN.TGSintesiVocale.WaitUntilDone(10)
                                    If Not mbExitLeggiSi And Not mbExitLeggiNo Then
                                        LeggiVoceMenu()
                                    End If
                                ' Folder list for msDisco. If msDisco is exactly a special folder,
                                ' its key is set for the title.
                                Case "cartelle"
                                    mbNonLeggere = True
                                    If msDisco = System.Environment.GetFolderPath(Environment.SpecialFolder.MyDocuments) Then
                                        msCartelleSpeciali = "documenti"
                                    End If
                                    If msDisco = System.Environment.GetFolderPath(Environment.SpecialFolder.Desktop) Then
                                        msCartelleSpeciali = "desktop"
                                    End If
                                    If msDisco = System.Environment.GetFolderPath(Environment.SpecialFolder.CDBurning) Then
                                        msCartelleSpeciali = "masterizzatore"
                                    End If
                                    If Len(msDisco) <= 2 Then
                                        CreaMenu("cartelle|" + msDisco, Replace(msDisco, ":", "") + ", " + TGStringhe.Traduzioni("radice") + ", " + TGStringhe.Traduzioni("cartelle"))
                                    Else
                                        ' Replace strips the drive prefix; for example, C:\A\B
                                        ' leaves A\B for the title.
                                        Dim msCartella As String = Replace(msDisco, Mid(msDisco, 1, 1) + ":\", "")
                                        CreaMenu("cartelle|" + msDisco, TGStringhe.Traduzioni("disco") + ": " + Mid(msDisco, 1, 1) + ", " + TGStringhe.Traduzioni("cartella") + ": " + msCartella + ", " + TGStringhe.Traduzioni("cartelle"))
                                    End If
                                    mbNonLeggere = False
                                    LeggiMenu()
                                    msMemVoce = ""
                                    Do
                                        Application.DoEvents()
                                    Loop While Not SOLVILIN.TGSintesiVocale.WaitUntilDone(10)
                                    If Not mbExitLeggiSi And Not mbExitLeggiNo Then
                                        LeggiVoceMenu()
                                    End If
                                ' A recent folder was chosen. The stored path combined with msFile
                                ' is returned at once, with no recent-folder update and no
                                ' overwrite check.
                                Case "confermacartellarecente"
                                    msPathFile = IO.Path.Combine(msValore(1), msFile)
                                    Me.Dispose()
                            End Select
                        End If
                End Select
                ' Both flags are set again after the action, so a selection change that arrives
                ' before the key-up is still moved back.
                mbMenuTornaIndietro = True
                mbNonLeggere = False
        End Select
    End Sub
    ''' <summary>
    ''' Handles key releases. It completes wrap-around, turns speech back on after Left and Right,
    ''' speaks F1 help, and repeats the item (Shift) or the menu (Ctrl).
    ''' </summary>
    Public Sub MenuKeyUp(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs)
        If mbNoKeyUp Then Exit Sub
        mbMenuTornaIndietro = False
        mbMenuVaiAvanti = False
        Select Case e.KeyCode
            Case Keys.Up
                ' The list's own Up handling does not move past the first item, so the wrap to the
                ' last item is done here on release.
                If mbSelezionaUltimoMenu Then
                    mbSelezionaUltimoMenu = False
                    TGMenu.SetSelected(TGMenu.Items.Count - 1, True)
                End If
            Case Keys.Down
                If mbSelezionaPrimoMenu Then
                    mbSelezionaPrimoMenu = False
                    TGMenu.SetSelected(0, True)
                End If
            ' Releasing Right or Left turns back on the speech that the key-down handling held.
            Case Keys.Right
                mbNonLeggere = False
            Case Keys.Left
                mbNonLeggere = False
            ' F1 help. The detail text for the item is spoken. Drive type values 3 and 5
            ' (DriveType Fixed and CDRom) are turned into translated texts first, and the
            ' placeholders are filled from msFile and msDisco.
            Case Keys.F1
                If Not Trim(TGDettagliMenu(TGMenu.SelectedIndex)) = "" Then
                    Dim msTesto As String = TGDettagliMenu(TGMenu.SelectedIndex)
                    Select Case msTesto
                        Case "3"
                            msTesto = TGStringhe.Traduzioni("discofisso")
                        Case "5"
                            msTesto = TGStringhe.Traduzioni("unitacdrom")
                    End Select
                    msTesto = Replace(msTesto, "###nomefile###", msFile)
                    ' Example: msDisco C:\A\B puts the full path in ###disco###, C:\A in
                    ' ###cartellaprecedente### (y = 5), and C plus the root word in
                    ' ###discoradice###. For C:\A the previous folder is C:, which is spoken as C
                    ' and root. A two-character msDisco fills only ###disco###.
                    If Len(msDisco) = 2 Then
                        Dim msDiscoRadice As String = Replace(msDisco, ":", "")
                        msTesto = Replace(msTesto, "###disco###", msDiscoRadice + ", " + TGStringhe.Traduzioni("radice"))
                    Else
                        msTesto = Replace(msTesto, "###disco###", msDisco)
                        Dim y As Integer
                        Dim z As Integer = 1
                        While Not z = 0
                            z = InStr(z + 1, msDisco, "\")
                            If Not z = 0 Then
                                y = z
                            End If
                        End While
                        ' y stays 0 when no backslash is found after position 1, and
                        ' ###cartellaprecedente### is then left in place.
                        If y > 0 Then
                            Dim msCartellaPrecedente As String = Mid(msDisco, 1, y - 1)
                            If Len(msCartellaPrecedente) = 2 Then
                                msCartellaPrecedente = Replace(msCartellaPrecedente, ":", "")
                                msTesto = Replace(msTesto, "###cartellaprecedente###", msCartellaPrecedente + ", " + TGStringhe.Traduzioni("radice"))
                            Else
                                msTesto = Replace(msTesto, "###cartellaprecedente###", msCartellaPrecedente)
                            End If
                        End If
                        Dim msDiscoRadice As String = Mid(msDisco, 1, 1)
                        msTesto = Replace(msTesto, "###discoradice###", msDiscoRadice + ", " + TGStringhe.Traduzioni("radice"))
                    End If
                    SOLVILIN.TGSintesiVocale.Leggi(msTesto, TGStringhe.ParoleSpeciali(msTesto), "", 0, 0, True)
                End If
            ' Shift repeats the current item, even when it was just spoken.
            Case Keys.ShiftKey
                msMemVoce = ""
                LeggiVoceMenu()
            ' Ctrl repeats the menu title and item count.
            Case Keys.ControlKey
                msMemVoce = ""
                LeggiMenu()
        End Select
    End Sub
    ''' <summary>
    ''' Clicking the list makes the title label visible.
    ''' </summary>
    Private Sub MenuClick(ByVal sender As Object, ByVal e As System.EventArgs)
        TGNomeMenu.Visible = True
    End Sub
    Private mbAttivazioneHandles As Boolean
    Private mbAttivazioneFormActivated As Boolean
    ''' <summary>
    ''' Each activation, for example when a prompt closes, restarts the timer whose tick reads the
    ''' menu aloud. The timer is not started while mbAttivazioneFormActivated is set.
    ''' </summary>
    Private Sub GestioneFile_Activated(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Activated
        If mbAttivazioneFormActivated Then Exit Sub
        tmrMenuActivated.Enabled = True
    End Sub
    ''' <summary>
    ''' Sets the form's background colour and calls BloccaPuntatore on it. Move and Resize call
    ''' BloccaPuntatore again.
    ''' </summary>
    Private Sub Form_HandleCreated(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.HandleCreated
        Me.BackColor = SOLVILIN.ConvertiColore("bluchiaro")
        BloccaPuntatore(Me)
    End Sub
    Private Sub GestioneFile_BindingContextChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.BindingContextChanged
    End Sub
    ''' <summary>
    ''' One-shot re-read. The timer disables itself and gives up if speech is still running.
    ''' Otherwise it speaks the title, waits for speech to finish, and then reads the selected item.
    ''' If an overwrite prompt was just answered, the item is skipped and those two flags are
    ''' cleared instead.
    ''' </summary>
    Private Sub tmrMenuActivated_Tick(ByVal sender As Object, ByVal e As System.EventArgs) Handles tmrMenuActivated.Tick
        mbNonLeggere = False
        tmrMenuActivated.Enabled = False
        If Not SOLVILIN.TGSintesiVocale.WaitUntilDone(10) Then
            Exit Sub
        End If
        LeggiMenu()
        Do
            Application.DoEvents()
        Loop While Not SOLVILIN.TGSintesiVocale.WaitUntilDone(10)
        If Not mbExitLeggiSi And Not mbExitLeggiNo Then
            LeggiVoceMenu()
        Else
            mbExitLeggiSi = False
            mbExitLeggiNo = False
        End If
    End Sub
    ''' <summary>
    ''' Calls BloccaPuntatore after each move, as on handle creation.
    ''' </summary>
    Private Sub GestioneFile_Move(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Move
        BloccaPuntatore(Me)
    End Sub

    ''' <summary>
    ''' Calls BloccaPuntatore after each resize, which also happens when CreaMenu sets the form's
    ''' height and width.
    ''' </summary>
    Private Sub GestioneFile_Resize(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Resize
        BloccaPuntatore(Me)
    End Sub
End Class
