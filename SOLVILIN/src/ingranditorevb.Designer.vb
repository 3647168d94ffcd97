<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class ingranditorevb
    Inherits System.Windows.Forms.UserControl

    'Control esegue l'override del metodo Dispose per pulire l'elenco dei componenti.
    <System.Diagnostics.DebuggerNonUserCode()> _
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
    'Può essere modificata tramite Progettazione Windows Form.  
    'Non modificarla nell'editor del codice.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.Ingranditore = New System.Windows.Forms.RichTextBox()
        Me.SuspendLayout()
        '
        'Ingranditore
        '
        Me.Ingranditore.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.Ingranditore.Font = New System.Drawing.Font("Arial Narrow", 48.0!, System.Drawing.FontStyle.Bold)
        Me.Ingranditore.Location = New System.Drawing.Point(0, 0)
        Me.Ingranditore.Name = "Ingranditore"
        Me.Ingranditore.ReadOnly = True
        Me.Ingranditore.ShortcutsEnabled = False
        Me.Ingranditore.Size = New System.Drawing.Size(491, 150)
        Me.Ingranditore.TabIndex = 6
        Me.Ingranditore.TabStop = False
        Me.Ingranditore.Text = ""
        '
        'ingranditorevb
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.AutoSizeMode = System.Windows.Forms.AutoSizeMode.GrowAndShrink
        Me.BackColor = System.Drawing.SystemColors.Control
        Me.Controls.Add(Me.Ingranditore)
        Me.Name = "ingranditorevb"
        Me.Size = New System.Drawing.Size(491, 150)
        Me.ResumeLayout(False)

    End Sub
    Public WithEvents Ingranditore As System.Windows.Forms.RichTextBox

End Class
