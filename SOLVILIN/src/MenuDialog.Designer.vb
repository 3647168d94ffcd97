<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class MenuDialog
	Inherits System.Windows.Forms.Form

	'Form esegue l'override del metodo Dispose per pulire l'elenco dei componenti.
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
	'Può essere modificata in Progettazione Windows Form.  
	'Non modificarla mediante l'editor del codice.
	<System.Diagnostics.DebuggerStepThrough()> _
	Private Sub InitializeComponent()
		components = New System.ComponentModel.Container()
		TGMenu = New System.Windows.Forms.ListBox()
		tmrMenuActivated = New System.Windows.Forms.Timer(components)
		txtDescrizione = New System.Windows.Forms.TextBox()
		Me.SuspendLayout()
		'
		'TGMenu
		'
		TGMenu.FormattingEnabled = True
		TGMenu.Location = New System.Drawing.Point(0, 0)
		TGMenu.Name = "TGMenu"
		TGMenu.Size = New System.Drawing.Size(120, 95)
		TGMenu.TabIndex = 0
		'
		'tmrMenuActivated
		'
		tmrMenuActivated.Interval = 1
		'
		'txtDescrizione
		'
		txtDescrizione.BackColor = System.Drawing.SystemColors.Control
		txtDescrizione.BorderStyle = System.Windows.Forms.BorderStyle.None
		txtDescrizione.Location = New System.Drawing.Point(12, 12)
		txtDescrizione.Multiline = True
		txtDescrizione.Name = "txtDescrizione"
		txtDescrizione.ReadOnly = True
		txtDescrizione.Size = New System.Drawing.Size(544, 20)
		txtDescrizione.TabIndex = 3
		txtDescrizione.TabStop = False
		txtDescrizione.Text = "Descrizione"
		txtDescrizione.Visible = False
		'
		'MenuDialog
		'
		Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
		Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
		Me.ClientSize = New System.Drawing.Size(120, 95)
		Me.ControlBox = False
		Me.Controls.Add(txtDescrizione)
		Me.Controls.Add(TGMenu)
		Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedSingle
		Me.Name = "MenuDialog"
		Me.ShowInTaskbar = False
		Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
		Me.Text = " "
		Me.TopMost = True
		Me.ResumeLayout(False)
		Me.PerformLayout()

	End Sub
	Friend WithEvents TGMenu As System.Windows.Forms.ListBox
	Friend WithEvents tmrMenuActivated As System.Windows.Forms.Timer
	Friend WithEvents txtDescrizione As System.Windows.Forms.TextBox
End Class
