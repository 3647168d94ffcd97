<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()>
Partial Class Form
    Inherits System.Windows.Forms.Form

    'Form esegue l'override del metodo Dispose per pulire l'elenco dei componenti.
    <System.Diagnostics.DebuggerNonUserCode()>
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        Try
            If disposing AndAlso components IsNot Nothing Then
                components.Dispose()
            End If
        Finally
            MyBase.Dispose(disposing)
        End Try
    End Sub

    'Richiesto da Progettazione Windows Form
    Private components As System.ComponentModel.IContainer

    'NOTA: la procedura che segue è richiesta da Progettazione Windows Form
    'Può essere modificata in Progettazione Windows Form.  
    'Non modificarla mediante l'editor del codice.
    <System.Diagnostics.DebuggerStepThrough()>
    Private Sub InitializeComponent()
        Me.splSeparatore = New System.Windows.Forms.Splitter()
        Me.SuspendLayout()
        '
        'splSeparatore
        '
        Me.splSeparatore.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.splSeparatore.Location = New System.Drawing.Point(0, 257)
        Me.splSeparatore.Margin = New System.Windows.Forms.Padding(0)
        Me.splSeparatore.Name = "splSeparatore"
        Me.splSeparatore.Size = New System.Drawing.Size(284, 5)
        Me.splSeparatore.TabIndex = 6
        Me.splSeparatore.TabStop = False
        '
        'Form
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(284, 262)
        Me.ControlBox = False
        Me.Controls.Add(Me.splSeparatore)
        Me.IsMdiContainer = True
        Me.Name = "Form"
        Me.ShowInTaskbar = False
        Me.Text = "WinGuido"
        Me.WindowState = System.Windows.Forms.FormWindowState.Maximized
        Me.ResumeLayout(False)

    End Sub

    Public WithEvents splSeparatore As Splitter
    Public WithEvents ingranditore As ingranditorevb
End Class
