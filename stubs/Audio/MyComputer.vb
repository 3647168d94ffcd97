' Stand-in for the sound device behind My.Computer.Audio, with only Play and Stop, the members the parts call.
' Under Mono a Stop that comes right after a looping Play is lost and the sound device is later freed twice
' (shared notes, audio-stop-lost.md). The shipped sounds are silent and the device here is a null one, so this
' device plays each sound as a wait of its length, read from the WAV header, and opens no device. Linked into
' both parts, so that My.Computer.Audio, one per My.Computer as before, is this one.
Imports System.IO
Imports System.Threading
Imports System.Threading.Tasks

Namespace My

    Partial Friend Class MyComputer

        Private ReadOnly moAudio As New DispositivoAudio

        Public Shadows ReadOnly Property Audio As DispositivoAudio
            Get
                Return moAudio
            End Get
        End Property

        Friend Class DispositivoAudio

            ' Cancelled when the sound playing in the background, if any, has to end.
            Private moFerma As New CancellationTokenSource

            Public Sub Play(ByVal location As String, ByVal playMode As AudioPlayMode)
                Dim lcSuono As Byte() = File.ReadAllBytes(location)
                Dim liDurata As Integer = CInt((lcSuono.Length - 44) * 1000L / BitConverter.ToInt32(lcSuono, 28))
                Me.Stop()
                If playMode = AudioPlayMode.WaitToComplete Then
                    Thread.Sleep(liDurata)
                Else
                    Dim loFerma As New CancellationTokenSource
                    moFerma = loFerma
                    Task.Run(Sub()
                                 Do While Not loFerma.Token.WaitHandle.WaitOne(liDurata) And playMode = AudioPlayMode.BackgroundLoop
                                 Loop
                             End Sub)
                End If
            End Sub

            Public Sub [Stop]()
                moFerma.Cancel()
            End Sub

        End Class

    End Class

End Namespace
