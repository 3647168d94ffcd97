Imports System.Security
Imports System.Windows.Forms

<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Public Class Campi
    Inherits System.Windows.Forms.Form

    'Form overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        Try
            ' Managed objects are only touched when disposing is True. When called from the
            ' finalizer it is False. components stays Nothing unless the designer adds a component
            ' to the form.
            If disposing AndAlso components IsNot Nothing Then
                components.Dispose()
            End If
        Finally
            ' This sits in Finally so the form's own handles are released even if disposing the
            ' components throws.
            MyBase.Dispose(disposing)
        End Try
    End Sub

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.SuspendLayout()
        '
        'Campi
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.BackColor = System.Drawing.SystemColors.Control
        Me.ClientSize = New System.Drawing.Size(726, 88)
        Me.ControlBox = False
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedSingle
        Me.Name = "Campi"
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = " "
        Me.TopMost = True
        Me.ResumeLayout(False)

    End Sub

    Private miIndiceCampo As Integer

    'I COMMENTI CHE INIZIANO CON 3 APICI ''' VENGONO LETTI DA UNO STRUMENTO DI UTILTY CHE CREA
    'IL FILE XML PER IL SUPPORTO AL CLIENT
    'DI TALE FILE ESISTE SOLO LA PARTE ITALIANA.

    ' ciclo322
    'Inserito Public Shadows SOLVILIN As SOLVILIN
    ' ciclo322
    'Inserita Private TGStringhe As Stringhe

    '202.net
    Private moLblTitolo() As Label

    ''' <summary>
    ''' These arrays start as Nothing and must be sized with ReDim before any element is read or
    ''' written.
    ''' </summary>
    Private msVoceCampo() As String
    Private moTxtCampo() As TextBox
    Private moTxtCampoBoxMenu() As TextBox
    Private moTxtCampoMenu() As TextBox

    '202.net 330
    Private moTxtCampoGiorno() As TextBox
    Private moTxtCampoMese() As TextBox
    Private moTxtCampoAnno() As TextBox
    '202.net 330 fine

    Private msDettagliMenu() As String
    Private moPannello As Panel
    Private msTipoValoriDiRitorno() As String
    Private msValoriDiRitorno() As String
    Private mbObbligatorio() As Boolean
    Private moLstMenu() As ListBox
    Private miMemIndexLstMenu() As Integer
    Private mbEsc As Boolean
    Private msMemVoce As String
    Private mbExit As Boolean

    'gestione update
    Private mbShiftPremuto As Boolean
    Private mbCampoNonValido As Boolean
    Private mbNoFocusPrimoCampo As Boolean
    Private mbPrimoCarattere As Boolean

    'gestione anteprima
    Private mbTastoPremuto As Boolean
    Private mbTextBoxChanged As Boolean
    Private mbNoFocusExit As Boolean
    Private mbTabShiftPremuto As Boolean
    Private mbTabPremuto As Boolean
    Private mbTextBoxGotFocus As Boolean
    Private mbCtrlPremuto As Boolean

    '302
    Private msMemCampo As String
    Private mbAnnullato As Boolean

    'ciclo300DBM 
    Private mbEntrato As Boolean

    'ciclo300 11/01/2017 gestione inizio e fine
    Private mbInizioCampo As Boolean
    Private mbFineCampo As Boolean

    Private mbNonLeggereCampo As Boolean
    Private mbNoCursore As Boolean
    Public mbNoKeyUp As Boolean

    'ciclo300 22/05/2017 variabili per tornare indeitro anche nel menu
    Private mbMenuTornaIndietro As Boolean
    Private mbMenuVaiAvanti As Boolean

    'ciclo300 22/05/2017 variabili per tornare selezionare l'ultimo valore menu
    Private mbSelezionaUltimoMenu As Boolean
    Private mbSelezionaPrimoMenu As Boolean

    'ciclo300 12/10/2017 per gestire la non lettura dei campi
    Private mbNonLeggere As Boolean

    'ciclo300 02/03/2018 titolo del menu
    Private msTitolo As String

    Private mbNoValorediRitorno As Boolean

    'ciclo300 27/06/2018
    Private mbListBoxFocus As Boolean
    'ciclo300
    Private Const MI_MAX_ALTEZZA_FORM As Integer = 500
    Private Const MBT_MARGINE_SINISTRO_LABEL As Byte = 12
    'ciclo300 27/06/2018

End Class
