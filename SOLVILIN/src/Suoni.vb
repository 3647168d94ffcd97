''' <summary>
''' Plays Attesa.wav from the program's Suoni folder in a background loop until Ferma stops all
''' playing audio.
''' </summary>
Public Class Suoni

    Private SOLVILIN As SOLVILIN

    Public Sub New()
        Me.SOLVILIN = New SOLVILIN
    End Sub

    Public Sub Attesa()
        My.Computer.Audio.Play(Me.SOLVILIN.PathPrincipale & "\Suoni\Attesa.wav", AudioPlayMode.BackgroundLoop)
    End Sub

    Public Sub Ferma()
        My.Computer.Audio.Stop()
    End Sub

End Class
