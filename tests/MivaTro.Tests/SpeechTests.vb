Imports System.Threading

' The library's SintesiVocale speaking through the System.Speech stand-in (espeak-ng).
Public Class SpeechTests
    Implements IClassFixture(Of CartellaProgramma)

    Public Sub New(poCartella As CartellaProgramma)
    End Sub

    <Fact>
    Public Sub LaVoceDelMenuVieneDettaFinoAllaFine()
        Dim loSintesi As New SOLVILIN.SintesiVocale
        ' The menus wait on WaitUntilDone from the UI thread without pumping messages, so the state
        ' is watched from another thread while Leggi runs: Speaking first, then Ready.
        Dim lbParla = False, lbFinito = False
        Dim loOsservatore As New Thread(Sub()
                                            Dim loTempo = Stopwatch.StartNew()
                                            Do While loTempo.ElapsedMilliseconds < 10000
                                                If Not loSintesi.WaitUntilDone(0) Then
                                                    lbParla = True
                                                ElseIf lbParla Then
                                                    lbFinito = True
                                                    Exit Do
                                                End If
                                            Loop
                                        End Sub)
        loOsservatore.Start()
        loSintesi.Leggi("configurazione")
        loOsservatore.Join()
        Assert.True(lbParla)
        Assert.True(lbFinito)
        Assert.Equal("configurazione", Trim(loSintesi.ing.Visualizza))
        ' A character, or text shown without speech, needs no reading before it.
        loSintesi = New SOLVILIN.SintesiVocale
        loSintesi.LeggiCarattere("#"c)
        Assert.Equal("cancelletto", Trim(loSintesi.ing.Visualizza))
        loSintesi = New SOLVILIN.SintesiVocale
        loSintesi.Scrivi("volume")
        Assert.Equal("volume", Trim(loSintesi.ing.Visualizza))
    End Sub

    <Fact>
    Public Sub ImpostazioniFuoriScalaRestanoQuellePrecedenti()
        Dim loSintesi As New SOLVILIN.SintesiVocale
        loSintesi.setVelocita(-10)
        loSintesi.setVolume(100)
        Assert.Throws(Of ArgumentOutOfRangeException)(Sub() loSintesi.setVelocita(11))
        Assert.Throws(Of ArgumentOutOfRangeException)(Sub() loSintesi.setVolume(-1))
        Assert.Equal(-10, loSintesi.TGVelocitaSintesi)
        Assert.Equal(100, loSintesi.TGVolumeSintesi)
        ' The voice menu offers voices of other synthesizers too; only installed ones are taken.
        Assert.Throws(Of ArgumentException)(Sub() loSintesi.setVoce("Microsoft Anna"))
        loSintesi.setVoce("eSpeak-it+f2")
    End Sub
End Class
