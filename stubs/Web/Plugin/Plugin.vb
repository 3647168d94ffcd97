' Stand-in for a plug-in the update server publishes (a separate program of the vendor): a window
' that shows the plug-in's name, the name of its file (the program names it with a Windows path).
Imports System.Windows.Forms

Module Plugin
    <STAThread>
    Sub Main()
        Dim lsNome As String = IO.Path.GetFileNameWithoutExtension(Application.ExecutablePath.Replace("\"c, IO.Path.DirectorySeparatorChar))
        Dim loFinestra As New Form With {.Text = lsNome, .Width = 400, .Height = 200}
        loFinestra.Controls.Add(New Label With {.Text = lsNome, .Dock = DockStyle.Fill, .TextAlign = Drawing.ContentAlignment.MiddleCenter})
        Application.Run(loFinestra)
    End Sub
End Module
