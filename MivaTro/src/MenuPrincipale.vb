' Drives a menu window that keeps an array of menu forms, where moForm(miIndiceFormCorrente) is
' the one every handler works on. Within that form the code treats the last element of TGMenu as
' the active list menu. The click and double-click handlers lay the menus out again with
' ResizeOggetti and copy the active menu's selected item into ingranditore's text. A double-click
' first trims the menus deeper than the clicked one, then opens the chosen entry.
Imports System.Threading
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Public Class MenuPrincipale
    Inherits SOLVILIN.Form

    'Richiesto da Progettazione Windows Form
    Private components As System.ComponentModel.IContainer
    ''' <summary>
    ''' Ticks every 10 ms once enabled, because InitializeComponent sets its interval but leaves it
    ''' stopped.
    ''' </summary>
    Friend WithEvents tmrYoutubeState As System.Windows.Forms.Timer

    Private mdtDataLocalExe As Date
    Private mdtDataRemoteExe As Date
    'END MIVATRO UPDATE
    Private moPictureBoxIngranditore As New PictureBox()
    ''' <summary>
    ''' The handlers index this array with miIndiceFormCorrente, so that index must stay within its
    ''' bounds.
    ''' </summary>
    Public moForm() As SOLVILIN.Menu
    Dim miIndiceForm As Integer
    Public miIndiceFormCorrente As Integer
    Dim TGDataBase As New SOLVILIN.DataBase
    Dim SOLVILIN As New SOLVILIN.SOLVILIN
    Dim TGStringhe As New SOLVILIN.Stringhe
    Dim mbDuplica As Boolean
    Dim msIdMenuNuovaForm As String
    Dim miIndiceFormIngranditoreRemove As Integer
    Dim miIndiceFormIngranditoreRemove2 As Integer
    Dim mbNoKeyUp As Boolean
    Dim mbHeightAutofit As Boolean
    'MivaTro AGGIUNTA NAVIGAZIONE VELOCE
    Dim mbMenuConfigurazioneSchermoEnter As Boolean
    Dim miVociMenuVisibili As Integer = -1
    Dim miMemVociMenuVisibili As Integer = -1
    Dim mbSetSelected As Boolean
    Dim mbAggiornaLeftMenu As Boolean
    Dim mbNotAggiornaLeftMenu As Boolean
    Dim mbNoSelectChangeGrandezzaOrdinari As Boolean
    Dim mbRiavviaPerUpdate As Boolean
    'FINE AGGIUNTA MIVATRO
    Dim mbYoutubePlayer As Boolean
    Dim moPlayerYoutube As WebBrowser
    Dim moDocumentoHTML As HtmlDocument
    Dim mbPlayerVisible As Boolean
    Dim msTitoloExtra As String
    Dim mbtYoutubeState As Byte
    Dim msYoutubeTitle As String
    Dim msIdVideoYoutube As String
    Dim miSecondiVideoYoutube As Long
    Dim mbNoAggiornaRecenti As Boolean
    Dim miVociMenuYoutubeSelezionate As Integer
    Dim mbRipetizioneAttivazioneYoutube As Boolean
    Dim mbCasualitaAttivazioneYoutube As Boolean
    Dim msVociMenuSelezionate() As String

    Public Sub New()
        InitializeComponent()
    End Sub

    'Form esegue l'override del metodo Dispose per pulire l'elenco dei componenti.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        Try
            ' The components are released only on an explicit Dispose, not from finalization, and
            ' only if the designer created the container.
            If disposing AndAlso components IsNot Nothing Then
                components.Dispose()
            End If
        Finally
            ' Finally runs the base disposal even if releasing the components throws.
            MyBase.Dispose(disposing)
        End Try
    End Sub

    'NOTA: la procedura che segue è richiesta da Progettazione Windows Form
    'Può essere modificata in Progettazione Windows Form.  
    'Non modificarla nell'editor del codice.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Me.tmrYoutubeState = New System.Windows.Forms.Timer(Me.components)
        Me.SuspendLayout()
        '
        'tmrYoutubeState
        '
        Me.tmrYoutubeState.Interval = 10
        '
        'MenuPrincipale
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(284, 262)
        Me.Name = "MenuPrincipale"
        Me.Text = "MivaTro"
        Me.TopMost = True
        Me.ResumeLayout(False)

    End Sub

    Private Sub IngranditoreGotFocus()
        ' If moForm, the current index or TGMenu is unusable, the error is swallowed and focus
        ' simply stays where it was.
        On Error Resume Next
        moForm(miIndiceFormCorrente).TGMenu(UBound(moForm(miIndiceFormCorrente).TGMenu)).Focus()
    End Sub

    ''' <summary>
    ''' A magnifier changed size: the menus are laid out again. ResizeOggetti resizes the magnifier
    ''' itself, so a nested call is skipped.
    ''' </summary>
    Private Sub IngranditoreResize()
        Static lbResizeInCorso As Boolean
        If lbResizeInCorso Then Exit Sub
        lbResizeInCorso = True
        ' Finally clears the flag even when ResizeOggetti throws; otherwise every later resize
        ' would be skipped.
        Try
            ResizeOggetti()
        Finally
            lbResizeInCorso = False
        End Try
    End Sub

    Private Sub MenuClick(sender As Object, e As EventArgs)
        ResizeOggetti()
        ingranditore.Text = moForm(miIndiceFormCorrente).TGMenu(UBound(moForm(miIndiceFormCorrente).TGMenu)).SelectedItem
    End Sub
    Private Sub MenuDoubleClick(sender As Object, e As EventArgs)
        Dim iCiclo As Integer
        ' Nothing needs trimming when the clicked menu is already the last one.
        If UBound(moForm(miIndiceFormCorrente).TGMenu) <> System.Array.IndexOf(moForm(miIndiceFormCorrente).TGMenu, sender) Then
            ' This runs ChiudiMenu once per menu after the sender. For example, with four menus
            ' (UBound 3) and the sender at index 1, the loop goes 0 to 1, giving two calls.
            For iCiclo = 0 To UBound(moForm(miIndiceFormCorrente).TGMenu) - System.Array.IndexOf(moForm(miIndiceFormCorrente).TGMenu, sender) - 1
                moForm(miIndiceFormCorrente).ChiudiMenu()
            Next
            ResizeOggetti()
        End If
        ' The active menu's SelectedIndex picks the matching entry of TGVociMenu, which is then
        ' opened as a new menu.
        NuovoMenu(moForm(miIndiceFormCorrente).TGVociMenu(moForm(miIndiceFormCorrente).TGMenu(UBound(moForm(miIndiceFormCorrente).TGMenu)).SelectedIndex), False, False)

        ' The layout is refreshed again because NuovoMenu has changed the menu set.
        ResizeOggetti()
        ingranditore.Text = moForm(miIndiceFormCorrente).TGMenu(UBound(moForm(miIndiceFormCorrente).TGMenu)).SelectedItem
    End Sub
    Private Sub FormLostFocus(sender As Object, e As EventArgs)
        ' Stores the form index that was current when focus left.
        miIndiceFormIngranditoreRemove2 = miIndiceFormCorrente
    End Sub


End Class
