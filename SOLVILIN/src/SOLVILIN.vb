''' <summary>
''' Loads the text-to-speech and screen display settings from Impostazioni.mdb into public fields,
''' writing a row of defaults when a table is empty, and offers helpers for sizing, centering and
''' coloring Windows Forms controls. The constructor finds the database through PathPrincipale,
''' reads SINTETIZZATOREDIVOCE and SCHERMO over one open connection, and passes voice, speed and
''' volume to the SintesiVocale instance. Screen colors are kept as Italian color names that
''' ConvertiColore maps to Color values. Each measuring helper creates a Graphics from the target,
''' measures text in its font, disposes it, and adds a border allowance.
''' </summary>
Public Class SOLVILIN
    ''' <summary>
    ''' Field initializers run before the constructor body, so this instance already exists when the
    ''' constructor calls getVoci on it.
    ''' </summary>
    Public TGSintesiVocale As New SintesiVocale


    Public TGLingua As String = "IT"
    Public TGSintesi As String
    Public TGLeggiCaratteri As Boolean = True
    Public TGLeggiParole As Boolean = True

    ''' <summary>
    ''' These hold what was last read from or written to the database, and the constructor applies
    ''' them to TGSintesiVocale. Loading from the table goes through string-to-Integer conversion,
    ''' so a non-numeric or null column throws.
    ''' </summary>
    Public TGVolumeSintesi As Integer
    Public TGVelocitaSintesi As Integer

    ' Colori Generali
    Public TGIngranditoreDisattivato As Boolean

    Public TGATuttoSchermo As Boolean

    ' Colori Ingranditore

    Public TGHeightIngranditore As Integer
    Public TGDimensioneCaratteriIngranditore As Integer
    Public TGColoreDelleLettereIngranditore As String
    Public TGColoreDelloSfondoIngranditore As String
    Public TGColoreDelCursoreIngranditore As String

    ' Colori ordinari

    Public TGDimensioneCaratteriOrdinari As Integer
    Public TGColoreDelleLettereOrdinari As String
    Public TGColoreDelloSfondoOrdinari As String
    Public TGColoreDelloSfondo As String
    ''' <summary>
    ''' A value read from the database outside 0 to 255 fails the conversion to Byte with an
    ''' overflow.
    ''' </summary>
    Public TGPosizioneIngranditore As Byte

    ''' <summary>
    ''' Reads the first row of each settings table and ignores any further rows. A missing row is
    ''' inserted with defaults, so the next construction takes the read branch. The connection stays
    ''' open until both tables are handled.
    ''' </summary>
    Public Sub New()
        Dim lsSQL As String
        Dim lsTemp As String
        Dim lsSintesi As String
        Dim loDS As New DataSet
        Dim loDataBase As New DataBase

        ' PathPrincipale is an ordinary instance method, so calling it here before any field is
        ' loaded is fine; the database sits in a DataBase folder under whatever folder it returns.
        loDataBase.ApriConnessione(Me.PathPrincipale & "\DataBase\Impostazioni.mdb")

        'Sintesi TTS
        lsSQL = "Select SINTESI, VOLUMESINTESI, VELOCITASINTESI From SINTETIZZATOREDIVOCE"
        loDS = loDataBase.Query(lsSQL, "SintetizzatoreDiVoce")

        If loDS.Tables("SintetizzatoreDiVoce").Rows.Count > 0 Then
            lsSintesi = loDS.Tables("SintetizzatoreDiVoce").Rows(0).Item(0).ToString
            Me.TGVolumeSintesi = loDS.Tables("SintetizzatoreDiVoce").Rows(0).Item(1).ToString()
            Me.TGVelocitaSintesi = loDS.Tables("SintetizzatoreDiVoce").Rows(0).Item(2).ToString

        Else
            ' The voice list is split on "|" and the second entry is taken, then that entry is
            ' split on "§" and its first part is used as the voice name. The list must contain at
            ' least one "|" or the index 1 lookup throws.
            Dim lasVoci = Split(Me.TGSintesiVocale.getVoci, "|")
            Dim lasVoce = Split(lasVoci(1), "§")
            lsSintesi = lasVoce(0)
            ' Setto le impostazioni iniziali come di default della sintesi vocale
            Me.TGVolumeSintesi = 70
            ' With no stored row, the speech defaults are volume 70 and speed -1, both written to
            ' the table below and applied to the synthesizer.
            Me.TGVelocitaSintesi = -1

            lsTemp = "Insert Into SINTETIZZATOREDIVOCE ( SINTESI, VOLUMESINTESI,"
            lsTemp += " VELOCITASINTESI) Values ('"
            ' Doubling single quotes keeps a voice name containing an apostrophe from ending the
            ' SQL string literal early.
            lsTemp += Replace(lsSintesi, "'", "''") & "',"
            lsTemp += Me.TGVolumeSintesi & ","
            lsTemp += Me.TGVelocitaSintesi & ")"
            loDataBase.Command(lsTemp)

        End If

        ' Voice, speed and volume are applied on both branches, whether they came from the table
        ' or from the defaults.
        Me.TGSintesiVocale.setVoce(lsSintesi)
        Me.TGSintesiVocale.setVelocita(Me.TGVelocitaSintesi)
        Me.TGSintesiVocale.setVolume(Me.TGVolumeSintesi)


        'Schermo
        lsSQL = "Select CARATTERIINGRANDITI, ATUTTOSCHERMO, HEIGHTINGRANDITORE,"
        lsSQL += "       DIMENSIONECARATTERIINGRANDITORE, COLOREDELLELETTEREINGRANDITORE, COLOREDELLOSFONDOINGRANDITORE, COLOREDELCURSOREINGRANDITORE,"
        lsSQL += "       DIMENSIONECARATTERIORDINARI, COLOREDELLELETTEREORDINARI, COLOREDELLOSFONDOORDINARI,"
        lsSQL += "       COLOREDELLOSFONDO, POSIZIONEINGRANDITORE From SCHERMO"

        loDS = loDataBase.Query(lsSQL, "Schermo")

        If loDS.Tables("Schermo").Rows.Count > 0 Then
            ' Colori Generali
            Me.TGIngranditoreDisattivato = loDS.Tables("Schermo").Rows(0).Item(0).ToString
            Me.TGATuttoSchermo = loDS.Tables("Schermo").Rows(0).Item(1).ToString

            ' Colori Ingranditore

            Me.TGHeightIngranditore = loDS.Tables("Schermo").Rows(0).Item(2).ToString
            Me.TGDimensioneCaratteriIngranditore = loDS.Tables("Schermo").Rows(0).Item(3).ToString
            Me.TGColoreDelleLettereIngranditore = loDS.Tables("Schermo").Rows(0).Item(4).ToString
            Me.TGColoreDelloSfondoIngranditore = loDS.Tables("Schermo").Rows(0).Item(5).ToString
            Me.TGColoreDelCursoreIngranditore = loDS.Tables("Schermo").Rows(0).Item(6).ToString

            ' Colori ordinari

            Me.TGDimensioneCaratteriOrdinari = loDS.Tables("Schermo").Rows(0).Item(7).ToString
            Me.TGColoreDelleLettereOrdinari = loDS.Tables("Schermo").Rows(0).Item(8).ToString
            Me.TGColoreDelloSfondoOrdinari = loDS.Tables("Schermo").Rows(0).Item(9).ToString
            Me.TGColoreDelloSfondo = loDS.Tables("Schermo").Rows(0).Item(10).ToString
            Me.TGPosizioneIngranditore = loDS.Tables("Schermo").Rows(0).Item(11).ToString
        Else
            lsTemp = "Insert Into SCHERMO ( CARATTERIINGRANDITI,"
            lsTemp += " ATUTTOSCHERMO,"
            lsTemp += " HEIGHTINGRANDITORE,"
            lsTemp += " DIMENSIONECARATTERIINGRANDITORE,"
            lsTemp += " COLOREDELLELETTEREINGRANDITORE,"
            lsTemp += " COLOREDELLOSFONDOINGRANDITORE,"
            lsTemp += " COLOREDELCURSOREINGRANDITORE,"
            lsTemp += " DIMENSIONECARATTERIORDINARI,"
            lsTemp += " COLOREDELLELETTEREORDINARI,"
            lsTemp += " COLOREDELLOSFONDOORDINARI,"
            lsTemp += " COLOREDELLOSFONDO,"
            lsTemp += " POSIZIONEINGRANDITORE"
            lsTemp += ") Values ( "
            ' The values here must stay in step with the assignments after the insert, because
            ' this instance uses those fields rather than reading the row back. Each color name
            ' must be one that ConvertiColore recognizes.
            lsTemp += "False,"
            lsTemp += " False,"

            lsTemp += " 200,"
            lsTemp += " 40,"
            lsTemp += " 'nero',"
            lsTemp += " 'grigiochiaro',"
            lsTemp += " 'rossoacceso',"
            lsTemp += " 16,"
            lsTemp += " 'nero',"
            lsTemp += " 'bianco',"
            lsTemp += " 'verdechiaro',"
            lsTemp += " 2)"

            loDataBase.Command(lsTemp)

            ' This instance takes the defaults just written.
            Me.TGIngranditoreDisattivato = False

            Me.TGATuttoSchermo = False
            Me.TGHeightIngranditore = 200
            Me.TGDimensioneCaratteriIngranditore = 40
            Me.TGColoreDelleLettereIngranditore = "nero"
            Me.TGColoreDelloSfondoIngranditore = "grigiochiaro"
            Me.TGColoreDelCursoreIngranditore = "rossoacceso"
            Me.TGDimensioneCaratteriOrdinari = 16
            Me.TGColoreDelleLettereOrdinari = "nero"
            Me.TGColoreDelloSfondoOrdinari = "bianco"
            Me.TGColoreDelloSfondo = "verdechiaro"
            Me.TGPosizioneIngranditore = 2

        End If

        ' Closed only at the end, after both the read and insert paths of both tables have run.
        loDataBase.ChiudiConnessione()

    End Sub


    ''' <summary>
    ''' The argument is late-bound, so any object passed at runtime must expose CreateGraphics,
    ''' Height and Font. The new height fits one line: for a "0" measuring 18.4 pixels and a 3D
    ''' border of height 2, Convert.ToInt32 gives 18 and the result is 18 + 4 = 22.
    ''' </summary>
    Public Sub HeightAutofitObject(ByVal poObject As Object)

        Dim loGraphics As Graphics

        loGraphics = poObject.CreateGraphics

        poObject.Height = Convert.ToInt32(loGraphics.MeasureString("0", poObject.Font).Height) + (Windows.Forms.SystemInformation.Border3DSize.Height * 2)
        ' Each Graphics of a window is disposed on this thread: left to the finalizer, its cairo surface
        ' would be unlinked on the finalizer's thread from a list that cairo does not lock, and the heap
        ' is corrupted when this thread links or unlinks another surface at the same time.
        loGraphics.Dispose()

    End Sub

    ''' <summary>
    ''' An empty list leaves the height unchanged. Otherwise each item is given the height of one
    ''' "0" line, plus four border heights: with a 15-pixel line, three items and a border of 2, the
    ''' height is 45 + 8 = 53.
    ''' </summary>
    Public Sub HeightAutofitListBox(ByVal poListBox As ListBox)

        Dim loGraphics As Graphics

        If poListBox.Items.Count = 0 Then
            Exit Sub
        End If

        loGraphics = poListBox.CreateGraphics

        poListBox.Height = Convert.ToInt32(loGraphics.MeasureString("0", poListBox.Font).Height) * poListBox.Items.Count + (Windows.Forms.SystemInformation.Border3DSize.Height * 4)
        loGraphics.Dispose()

    End Sub

    ''' <summary>
    ''' Sizes the list to its widest item as drawn in the list's font, plus 24 pixels. An empty list
    ''' keeps its current width.
    ''' </summary>
    Public Sub WidthAutofitListBox(ByVal poListBox As ListBox)
        Dim liWidth As Integer
        Dim liMaxWidth As Integer
        Dim loGraphics As Graphics
        Dim liCounter As Integer
        If poListBox.Items.Count = 0 Then
            Exit Sub
        End If
        ' Shrinking first makes the starting maximum the control's small width, not its previous
        ' one, so the list can also get narrower.
        poListBox.Width = 10
        liMaxWidth = poListBox.Width
        loGraphics = poListBox.CreateGraphics
        For liCounter = 0 To poListBox.Items.Count - 1
            ' Each item is measured by its string form. Widths 50.3 and 80.6 round to 50 and 81,
            ' the maximum becomes 81, and the final width is 105.
            liWidth = Convert.ToInt32(loGraphics.MeasureString(Convert.ToString(poListBox.Items(liCounter)), poListBox.Font).Width)
            liMaxWidth = Math.Max(liMaxWidth, liWidth)
        Next
        loGraphics.Dispose()
        poListBox.Width = liMaxWidth + 24
    End Sub


    ''' <summary>
    ''' Returns a width without setting it, so the caller applies it. The caption is measured in the
    ''' system menu font, and ten frame-border widths are added: a 120-pixel caption with a border
    ''' width of 3 gives 150.
    ''' </summary>
    Public Function WidthAutofitForm(ByVal poForm As Windows.Forms.Form) As Integer

        Dim loGraphics As Graphics

        loGraphics = poForm.CreateGraphics

        Dim w As Integer = Convert.ToInt32(loGraphics.MeasureString(poForm.Text, Windows.Forms.SystemInformation.MenuFont).Width)
        loGraphics.Dispose()
        Return w + (Windows.Forms.SystemInformation.FixedFrameBorderSize.Width * 10)

    End Function

    ''' <summary>
    ''' Maps a color name to a Color by building an OLE color with RGB and converting it. A name
    ''' matching no case leaves the return value unassigned, so the result is the default Color.
    ''' </summary>
    Public Function ConvertiColore(ByVal psIdColore As String) As System.Drawing.Color

        Select Case psIdColore

            Case "bianco"
                ConvertiColore = ColorTranslator.FromOle(RGB(255, 255, 255))
            Case "grigiochiaro"
                ConvertiColore = ColorTranslator.FromOle(RGB(192, 192, 192))
            Case "grigio"
                ConvertiColore = ColorTranslator.FromOle(RGB(128, 128, 128))
            Case "grigioscuro"
                ConvertiColore = ColorTranslator.FromOle(RGB(64, 64, 64))
            Case "nero"
                ConvertiColore = ColorTranslator.FromOle(RGB(0, 0, 0))
            Case "rosa"
                ConvertiColore = ColorTranslator.FromOle(RGB(255, 192, 192))
            Case "rossochiaro"
                ConvertiColore = ColorTranslator.FromOle(RGB(255, 128, 128))
            Case "rossoacceso"
                ConvertiColore = ColorTranslator.FromOle(RGB(255, 0, 0))
            Case "rossoscuro"
                ConvertiColore = ColorTranslator.FromOle(RGB(192, 0, 0))
            Case "arancionechiaro"
                ConvertiColore = ColorTranslator.FromOle(RGB(255, 192, 128))
            Case "arancioneacceso"
                ConvertiColore = ColorTranslator.FromOle(RGB(255, 128, 0))
            Case "marrone"
                ConvertiColore = ColorTranslator.FromOle(RGB(128, 64, 0))
            Case "giallochiaro"
                ConvertiColore = ColorTranslator.FromOle(RGB(255, 255, 192))
            Case "gialloacceso"
                ConvertiColore = ColorTranslator.FromOle(RGB(255, 255, 0))
            Case "gialloscuro"
                ConvertiColore = ColorTranslator.FromOle(RGB(128, 128, 0))
            Case "verdechiaro"
                ConvertiColore = ColorTranslator.FromOle(RGB(192, 255, 192))
            Case "verdeacceso"
                ConvertiColore = ColorTranslator.FromOle(RGB(0, 255, 0))
            Case "verdescuro"
                ConvertiColore = ColorTranslator.FromOle(RGB(0, 128, 0))
            Case "azzurrochiaro"
                ConvertiColore = ColorTranslator.FromOle(RGB(192, 255, 255))
            Case "azzurroacceso"
                ConvertiColore = ColorTranslator.FromOle(RGB(0, 255, 255))
            Case "azzurroscuro"
                ConvertiColore = ColorTranslator.FromOle(RGB(0, 128, 128))
            Case "bluchiaro"
                ConvertiColore = ColorTranslator.FromOle(RGB(192, 192, 255))
            Case "bluacceso"
                ConvertiColore = ColorTranslator.FromOle(RGB(0, 0, 255))
            Case "bluscuro"
                ConvertiColore = ColorTranslator.FromOle(RGB(0, 0, 128))
            Case "violachiaro"
                ConvertiColore = ColorTranslator.FromOle(RGB(255, 128, 255))
            Case "violaacceso"
                ConvertiColore = ColorTranslator.FromOle(RGB(255, 0, 255))
            Case "violascuro"
                ConvertiColore = ColorTranslator.FromOle(RGB(192, 0, 192))

        End Select

    End Function

    ''' <summary>
    ''' Centers on the whole primary screen, not on the screen holding the form. The divisions give
    ''' Doubles, rounded on assignment: a 1080-pixel screen with a 301-pixel form gives 540 - 150.5
    ''' = 389.5, which rounds to 390.
    ''' </summary>
    Public Sub CentraForm(ByRef poForm As Windows.Forms.Form)
        poForm.Top = (Screen.PrimaryScreen.Bounds.Height / 2) - (poForm.Height / 2)
        poForm.Left = (Screen.PrimaryScreen.Bounds.Width / 2) - (poForm.Width / 2)
    End Sub

    ''' <summary>
    ''' Returns the folder the application runs from, unless that path contains "Plugins", where the
    ''' result is redirected to a MivaTro folder.
    ''' </summary>
    Public Function PathPrincipale() As String

        Dim lsTmp As String
        Dim liIdx As Integer
        Dim liPosizione As Integer
        Dim lsPath As String

        lsTmp = Application.StartupPath

        liIdx = 1

        ' Walks InStr from position 2 onward, remembering each backslash found, so when the search
        ' fails liPosizione holds the last one. For "C:\App\Bin" it ends at 7; with no backslash
        ' it stays 0.
        While (liIdx <> 0)

            liIdx = InStr(liIdx + 1, lsTmp, "\")

            If liIdx <> 0 Then

                liPosizione = liIdx

            End If

        End While

        ' Keeps only the last folder name, "Bin" in the example above, or the whole path when no
        ' backslash was found.
        lsTmp = Mid(lsTmp, liPosizione + 1, Len(lsTmp))
        liIdx = InStr(Application.StartupPath, "Plugins")
        If liIdx > 0 Then
            ' When the last folder is exactly "MivaTro", the result is simply the first ten
            ' characters of the startup path.
            If lsTmp = "MivaTro" Then
                lsPath = Mid(Application.StartupPath, 1, 10)
            Else
                ' For "C:\Src\Plugins\Foo", "Plugins" is found at position 8, so the result is
                ' "C:\Src\MivaTro\bin\Debug".
                lsPath = Mid(Application.StartupPath, 1, liIdx - 1) & "MivaTro\bin\Debug"
            End If
        Else
            ' Outside a Plugins path the startup folder is used unchanged, so the database is
            ' looked up beside the executable.
            lsPath = Application.StartupPath
        End If


        Return lsPath

    End Function

End Class
