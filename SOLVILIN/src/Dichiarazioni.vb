Public Module Dichiarazioni

    Public Class PlayerYoutube
        ''' <summary>
        ''' State of the video player page, as its "state" element reports it.
        ''' </summary>
        Public Enum StatoPlayerYoutube As Byte
            Stopped = 0
            Playing = 1
            Paused = 2
        End Enum
    End Class

End Module
