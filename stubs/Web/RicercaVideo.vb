' Stand-in for the video site's search results page: searches its own small catalogue (Catalogo.txt:
' id, duration, title) by the words of the query and answers in the results page's HTML shape:
' UTF-8, with only the characters that HTML reserves escaped.
Imports System.Globalization
Imports System.IO
Imports System.Text

Friend Module RicercaVideo

    ' Titles holding more of the query's words come first; a title word matches a query word when it
    ' begins with it, ignoring case and accents. No word found, no result.
    Friend Function Risultati(psRicerca As String) As String
        Dim lasParole() As String = Parole(psRicerca)
        Dim loTrovati As New List(Of KeyValuePair(Of Integer, String()))
        For Each lasVideo As String() In Catalogo()
            Dim lasTitolo() As String = Parole(lasVideo(2))
            Dim lnPunti As Integer = lasParole.Distinct().Count(Function(lsParola) lasTitolo.Any(Function(lsT) lsT.StartsWith(lsParola)))
            If lnPunti > 0 Then loTrovati.Add(New KeyValuePair(Of Integer, String())(lnPunti, lasVideo))
        Next
        Dim loPagina As New StringBuilder("<!DOCTYPE html><html lang=""it""><head><meta charset=""utf-8""><title>" &
                                          System.Security.SecurityElement.Escape(psRicerca) & " - YouTube</title></head><body><ol class=""item-section"">" & vbLf)
        For Each loVideo In loTrovati.OrderByDescending(Function(loT) loT.Key)
            Dim lsTitolo As String = System.Security.SecurityElement.Escape(loVideo.Value(2))
            loPagina.Append("<li><div class=""yt-lockup yt-lockup-tile yt-lockup-video""><div class=""yt-lockup-content"">" &
                            "<h3 class=""yt-lockup-title ""><a href=""/watch?v=" & loVideo.Value(0) & """ class=""yt-uix-tile-link yt-ui-ellipsis yt-ui-ellipsis-2"" title=""" &
                            lsTitolo & """ dir=""ltr"">" & lsTitolo & "</a><span class=""accessible-description""> - Durata: " & loVideo.Value(1) &
                            ".</span></h3></div></div></li>" & vbLf)
        Next
        Return loPagina.Append("</ol></body></html>").ToString()
    End Function

    Private Function Parole(psTesto As String) As String()
        Dim loTesto As New StringBuilder
        For Each lcCarattere As Char In psTesto.ToLowerInvariant().Normalize(NormalizationForm.FormD)
            If Char.IsLetterOrDigit(lcCarattere) Then
                loTesto.Append(lcCarattere)
            ElseIf CharUnicodeInfo.GetUnicodeCategory(lcCarattere) <> UnicodeCategory.NonSpacingMark Then
                loTesto.Append(" "c)
            End If
        Next
        Return loTesto.ToString().Split(New Char() {" "c}, StringSplitOptions.RemoveEmptyEntries)
    End Function

    Private Function Catalogo() As List(Of String())
        Dim loVideo As New List(Of String())
        Using loLettore As New StreamReader(GetType(RicercaVideo).Assembly.GetManifestResourceStream("Catalogo.txt"), Encoding.UTF8)
            Do While loLettore.Peek() >= 0
                Dim lsRiga As String = loLettore.ReadLine()
                If lsRiga.Trim() <> "" AndAlso Not lsRiga.StartsWith("'") Then loVideo.Add(lsRiga.Split(New Char() {"|"c}, 3))
            Loop
        End Using
        Return loVideo
    End Function
End Module
