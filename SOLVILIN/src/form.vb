Public Class Form
    Private SOLVILIN As New SOLVILIN
    Private Sub Form_HandleCreated(sender As Object, e As EventArgs) Handles MyBase.HandleCreated
        Width = Screen.PrimaryScreen.Bounds.Width
        Height = Screen.PrimaryScreen.Bounds.Height
        Top = 0
        Left = 0
        ' Must equal the whole argument string.
        If Command() = "debug" Then
            TopMost = False
        Else
            TopMost = True
        End If
    End Sub

    Protected Overrides Sub WndProc(ByRef m As Message)
        ' WM_SYSCOMMAND with SC_MOVE; dropping it blocks moving from the system menu.
        If m.Msg = &H112 AndAlso m.WParam.ToInt32() = &HF010 Then 'Messaggio Sistema
            Return
        End If
        ' WM_NCLBUTTONDOWN on the caption; dropping it blocks title-bar dragging.
        If m.Msg = &HA1 AndAlso m.WParam.ToInt32() = 2 Then 'Sposta
            Return
        End If
        MyBase.WndProc(m)
    End Sub
End Class
