' Stand-in for the web servers the code calls (vendor and partner licence pages, update server,
' video search page), which can't be reached here. Registered with WebRequest.RegisterPrefix for
' their addresses, it answers WebRequest, WebClient and My.Computer.Network.DownloadFile in-process.
Imports System.Globalization
Imports System.IO
Imports System.Net
Imports System.Threading.Tasks

''' <summary>
''' Registra maps each address in masIndirizzi to one ServerWeb, so WebRequest.Create for those
''' addresses gives a RichiestaWeb. Its GetResponse, or the task that BeginGetResponse starts, calls
''' Rispondi. Rispondi picks the video search, a licence page, the update list or a published file
''' by host and path. It wraps the text or bytes in a RispostaWeb whose headers carry type, length
''' and date. An address with no answer throws a WebException carrying a 404 page. Registra must run
''' before the program's first request.
''' </summary>
Public Class ServerWeb
    Implements IWebRequestCreate

    Private Shared ReadOnly masIndirizzi() As String = {"http://www.vendor.example/", "http://www.partner.example/",
        "http://www.tgaggiornamenti.example/", "http://www.aggiornamenti.example/", "http://www.aids-updates.example/",
        "https://www.youtube.com/results"}

    ''' <summary>The program's folder: the stand-in is built beside it.</summary>
    Friend Shared ReadOnly Property CartellaProgramma As String = Path.GetDirectoryName(GetType(ServerWeb).Assembly.Location)

    ''' <summary>Folder of the files the update server publishes (its "MivaTro" subfolder mirrors the site).</summary>
    Public Shared ReadOnly Property CartellaPubblicata As String =
        Path.Combine(CartellaProgramma, "published")

    ''' <summary>Registers the stand-in for all the addresses; call it before the program's own start.</summary>
    Public Shared Sub Registra()
        Dim loServer As New ServerWeb
        For Each lsIndirizzo As String In masIndirizzi
            WebRequest.RegisterPrefix(lsIndirizzo, loServer)
        Next
    End Sub

    Public Function Create(poUri As Uri) As WebRequest Implements IWebRequestCreate.Create
        Return New RichiestaWeb(poUri)
    End Function

    ' Builds the answer to one request; an unknown address answers 404 as a web server would.
    Friend Shared Function Rispondi(poUri As Uri) As RispostaWeb
        Dim lsPagina As String = Uri.UnescapeDataString(poUri.AbsolutePath)
        Dim loRisposta As RispostaWeb = Nothing
        If poUri.Host = "www.youtube.com" Then
            If lsPagina = "/results" Then loRisposta = New RispostaWeb(poUri, RicercaVideo.Risultati(Parametro(poUri, "search_query")))
        ElseIf Pagine.PaginaLicenza(lsPagina) Then
            loRisposta = New RispostaWeb(poUri, Pagine.Rifiuto())
        ElseIf String.Equals(lsPagina, "/TGFileUpdate.asp", StringComparison.OrdinalIgnoreCase) Then
            loRisposta = New RispostaWeb(poUri, Pagine.ListaAggiornamento())
        Else
            loRisposta = Pagine.FilePubblicato(poUri, lsPagina)
        End If
        If loRisposta Is Nothing Then
            Throw New WebException("The remote server returned an error: (404) Not Found.", Nothing,
                                   WebExceptionStatus.ProtocolError, New RispostaWeb(poUri, "<html><body>404 Not Found</body></html>"))
        End If
        Return loRisposta
    End Function

    ' Value of a query parameter, decoded as a web server decodes it ("+" is a space).
    Private Shared Function Parametro(poUri As Uri, psNome As String) As String
        For Each lsCoppia As String In poUri.Query.TrimStart("?"c).Split("&"c)
            Dim lnUguale As Integer = lsCoppia.IndexOf("="c)
            If lnUguale > 0 AndAlso lsCoppia.Substring(0, lnUguale) = psNome Then
                Return Uri.UnescapeDataString(lsCoppia.Substring(lnUguale + 1).Replace("+", " "))
            End If
        Next
        Return ""
    End Function
End Class

Friend Class RichiestaWeb
    Inherits WebRequest

    Private ReadOnly moUri As Uri
    Private moIntestazioni As New WebHeaderCollection

    Friend Sub New(poUri As Uri)
        moUri = poUri
        Method = "GET"
        Timeout = 100000
    End Sub

    Public Overrides ReadOnly Property RequestUri As Uri
        Get
            Return moUri
        End Get
    End Property
    Public Overrides Property Method As String
    ''' <summary>
    ''' Timeout is stored but never applied, since the answer is built in-process at once.
    ''' </summary>
    Public Overrides Property Timeout As Integer
    Public Overrides Property Credentials As ICredentials
    Public Overrides Property UseDefaultCredentials As Boolean
    Public Overrides Property Proxy As IWebProxy
    Public Overrides Property PreAuthenticate As Boolean
    Public Overrides Property ContentType As String
    Public Overrides Property ContentLength As Long
    Public Overrides Property ConnectionGroupName As String
    Public Overrides Property Headers As WebHeaderCollection
        Get
            Return moIntestazioni
        End Get
        Set(value As WebHeaderCollection)
            moIntestazioni = value
        End Set
    End Property

    Public Overrides Function GetResponse() As WebResponse
        Return ServerWeb.Rispondi(moUri)
    End Function

    ' WebClient's asynchronous downloads come this way (GetResponseAsync -> Begin/End).
    Public Overrides Function BeginGetResponse(poCallback As AsyncCallback, poStato As Object) As IAsyncResult
        Dim loLavoro As New TaskCompletionSource(Of WebResponse)(poStato)
        Task.Run(Sub()
                     Try
                         loLavoro.SetResult(GetResponse())
                     Catch ex As Exception
                         loLavoro.SetException(ex)
                     End Try
                     If poCallback IsNot Nothing Then poCallback(loLavoro.Task)
                 End Sub)
        Return loLavoro.Task
    End Function

    Public Overrides Function EndGetResponse(poRisultato As IAsyncResult) As WebResponse
        Dim loLavoro As Task(Of WebResponse) = DirectCast(poRisultato, Task(Of WebResponse))
        If loLavoro.IsFaulted Then Runtime.ExceptionServices.ExceptionDispatchInfo.Capture(loLavoro.Exception.InnerException).Throw()
        Return loLavoro.Result
    End Function

    Public Overrides Sub Abort()
    End Sub
End Class

Friend Class RispostaWeb
    Inherits WebResponse

    Private ReadOnly moUri As Uri
    Private ReadOnly moIntestazioni As New WebHeaderCollection
    Private ReadOnly mabContenuto() As Byte

    ' A page made now: dated now, as a dynamic page is.
    Friend Sub New(poUri As Uri, psPagina As String)
        Me.New(poUri, Text.Encoding.UTF8.GetBytes(psPagina), Date.Now, "text/html; charset=utf-8")
    End Sub

    ' A published file, with its real date.
    Friend Sub New(poUri As Uri, pabContenuto() As Byte, pdData As Date, Optional psTipo As String = "application/octet-stream")
        moUri = poUri
        mabContenuto = pabContenuto
        moIntestazioni.Add("Content-Type", psTipo)
        moIntestazioni.Add("Content-Length", mabContenuto.Length.ToString(CultureInfo.InvariantCulture))
        moIntestazioni.Add("Last-Modified", pdData.ToUniversalTime().ToString("r", CultureInfo.InvariantCulture))
    End Sub

    Public Overrides ReadOnly Property Headers As WebHeaderCollection
        Get
            Return moIntestazioni
        End Get
    End Property
    ''' <summary>
    ''' Values set on ContentLength or ContentType are dropped; both always come from the headers
    ''' made in the constructor.
    ''' </summary>
    Public Overrides Property ContentLength As Long
        Get
            Return CLng(moIntestazioni("Content-Length"))
        End Get
        Set(value As Long)
        End Set
    End Property
    Public Overrides Property ContentType As String
        Get
            Return moIntestazioni("Content-Type")
        End Get
        Set(value As String)
        End Set
    End Property
    Public Overrides ReadOnly Property ResponseUri As Uri
        Get
            Return moUri
        End Get
    End Property

    Public Overrides Function GetResponseStream() As Stream
        Return New MemoryStream(mabContenuto, False)
    End Function

    Public Overrides Sub Close()
    End Sub
End Class
