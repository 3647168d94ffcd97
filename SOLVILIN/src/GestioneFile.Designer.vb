<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()>
Partial Class GestioneFile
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
    'Non modificarla specificamente nell'editor del codice.
    <System.Diagnostics.DebuggerStepThrough()>
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Me.TGMenu = New System.Windows.Forms.ListBox()
        Me.tmrMenuActivated = New System.Windows.Forms.Timer(Me.components)
        Me.SuspendLayout()
        '
        'TGMenu
        '
        Me.TGMenu.FormattingEnabled = True
        Me.TGMenu.Location = New System.Drawing.Point(0, 0)
        Me.TGMenu.Name = "TGMenu"
        Me.TGMenu.Size = New System.Drawing.Size(120, 95)
        Me.TGMenu.TabIndex = 0
        '
        'tmrMenuActivated
        '
        Me.tmrMenuActivated.Interval = 1
        '
        'GestioneFile
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(120, 95)
        Me.ControlBox = False
        Me.Controls.Add(Me.TGMenu)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedSingle
        Me.Name = "GestioneFile"
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = " "
        Me.TopMost = True
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents TGMenu As System.Windows.Forms.ListBox
    Friend WithEvents tmrMenuActivated As System.Windows.Forms.Timer
End Class
