' Stand-in for System.Speech (not in Mono): the members SintesiVocale calls, speaking through
' espeak-ng processes that read the text on standard input.
Imports System.Collections.ObjectModel
Imports System.Diagnostics
Imports System.IO
Imports System.Text

Namespace System.Speech.Synthesis
    Public Enum SynthesizerState
        Ready = 0
        Speaking = 1
        Paused = 2
    End Enum
    Public Class VoiceInfo
        Public ReadOnly Property Name As String
        Public ReadOnly Property Id As String
        Friend Sub New(psName As String, psId As String)
            Name = psName : Id = psId
        End Sub
    End Class
    Public Class InstalledVoice
        Public ReadOnly Property VoiceInfo As VoiceInfo
        Friend Sub New(poInfo As VoiceInfo)
            VoiceInfo = poInfo
        End Sub
    End Class
    ' What SpeakAsync returns, as in System.Speech; the callers discard it.
    Public Class Prompt
        Friend Sub New()
        End Sub
    End Class
    Public Class SpeechSynthesizer
        ' Each voice is the espeak-ng voice named after "eSpeak-"; the first is the default.
        Private Const PREFISSO As String = "eSpeak-"
        Private Shared ReadOnly moVoci As New ReadOnlyCollection(Of InstalledVoice)(
            Array.ConvertAll({"eSpeak-it", "eSpeak-en", "eSpeak-it+f2"}, Function(s) New InstalledVoice(New VoiceInfo(s, s))))

        Private ReadOnly moLock As New Object
        Private ReadOnly moCoda As New Queue(Of String)
        Private moProcesso As Process
        Private msVoce As String = moVoci(0).VoiceInfo.Name
        Private miRate As Integer
        Private miVolume As Integer = 100

        Public Function GetInstalledVoices() As ReadOnlyCollection(Of InstalledVoice)
            Return moVoci
        End Function

        Public Sub SelectVoice(name As String)
            For Each loVoce In moVoci
                If loVoce.VoiceInfo.Name = name Then
                    msVoce = name
                    Exit Sub
                End If
            Next
            Throw New ArgumentException("Cannot set voice. No matching voice is installed or the voice was disabled.", "name")
        End Sub

        ' -10..10 becomes espeak-ng's words per minute: 175 at 0, three times faster or slower at the ends.
        Public Property Rate As Integer
            Get
                Return miRate
            End Get
            Set(value As Integer)
                If value < -10 Or value > 10 Then Throw New ArgumentOutOfRangeException("value")
                miRate = value
            End Set
        End Property

        ' 0..100 becomes espeak-ng's amplitude, where 100 is its normal loudness.
        Public Property Volume As Integer
            Get
                Return miVolume
            End Get
            Set(value As Integer)
                If value < 0 Or value > 100 Then Throw New ArgumentOutOfRangeException("value")
                miVolume = value
            End Set
        End Property

        ' Speaking while an espeak-ng process runs or text waits behind it; read from the process
        ' itself, so no message loop is needed.
        Public ReadOnly Property State As SynthesizerState
            Get
                SyncLock moLock
                    Avanza()
                    If moProcesso IsNot Nothing Then Return SynthesizerState.Speaking
                    Return SynthesizerState.Ready
                End SyncLock
            End Get
        End Property

        Public Function SpeakAsync(textToSpeak As String) As Prompt
            If textToSpeak Is Nothing Then Throw New ArgumentNullException("textToSpeak")
            SyncLock moLock
                moCoda.Enqueue(textToSpeak)
                Avanza()
            End SyncLock
            Return New Prompt
        End Function

        Public Sub SpeakAsyncCancelAll()
            SyncLock moLock
                moCoda.Clear()
                If moProcesso IsNot Nothing Then
                    Try
                        moProcesso.Kill()
                    Catch ex As Exception When TypeOf ex Is InvalidOperationException Or TypeOf ex Is ComponentModel.Win32Exception
                        ' It had already ended.
                    End Try
                    moProcesso.Dispose()
                    moProcesso = Nothing
                End If
            End SyncLock
        End Sub

        ' Drops an ended process and starts the next queued text. Called under moLock.
        Private Sub Avanza()
            If moProcesso IsNot Nothing AndAlso moProcesso.HasExited Then
                moProcesso.Dispose()
                moProcesso = Nothing
            End If
            If moProcesso IsNot Nothing Or moCoda.Count = 0 Then Exit Sub
            Dim loInfo As New ProcessStartInfo("espeak-ng", String.Format("-b 1 -v {0} -s {1} -a {2}",
                msVoce.Substring(PREFISSO.Length), CInt(175 * 3 ^ (miRate / 10)), miVolume))
            loInfo.UseShellExecute = False
            loInfo.RedirectStandardInput = True
            Dim loProcesso As New Process With {.StartInfo = loInfo, .EnableRaisingEvents = True}
            AddHandler loProcesso.Exited, AddressOf Terminato
            loProcesso.Start()
            moProcesso = loProcesso
            Dim lbTesto = Encoding.UTF8.GetBytes(moCoda.Dequeue())
            Try
                loProcesso.StandardInput.BaseStream.Write(lbTesto, 0, lbTesto.Length)
                loProcesso.StandardInput.Close()
            Catch ex As IOException
                ' The process was stopped before it read the text.
            End Try
        End Sub

        ' An utterance ended: the queue moves on without waiting for State to be read. Process
        ' raises Exited under its own lock, so moLock is taken on another thread.
        Private Sub Terminato(sender As Object, e As EventArgs)
            Threading.ThreadPool.QueueUserWorkItem(Sub()
                                                       SyncLock moLock
                                                           If sender Is moProcesso Then Avanza()
                                                       End SyncLock
                                                   End Sub)
        End Sub
    End Class
End Namespace
