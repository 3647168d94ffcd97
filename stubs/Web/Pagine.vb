' Stand-in for the vendor's pages: the licence and registration pages (they always refuse) and the
' update server (it publishes the files of the "published" folder, with their real dates).
Imports System.IO
Imports System.IO.Compression

Friend Module Pagine

    Private ReadOnly masLicenza() As String = {"/TGUtenteVerificatoMivaTro.asp", "/TGUtenteVerificatoPartner.asp",
        "/tgutenteesistente.asp", "/tgsocioesistente.asp", "/TGImportUtente.asp"}

    Friend Function PaginaLicenza(psPagina As String) As Boolean
        For Each lsPagina As String In masLicenza
            If String.Equals(psPagina, lsPagina, StringComparison.OrdinalIgnoreCase) Then Return True
        Next
        Return False
    End Function

    ' The answer is read between "<!-- #start# -->" and "<!-- #end# -->". "False" refuses a login, a
    ' licence and a registration; on the "esistente" pages it says the identifier is not taken (the
    ' stand-in's register of users is empty).
    Friend Function Rifiuto() As String
        Return "<html><body><!-- #start# -->False<!-- #end# --></body></html>"
    End Function

    ' The files of an update, "|"-separated: the program first, then the other published files
    ' (databases and plug-ins have their own addresses and are not listed).
    Friend Function ListaAggiornamento() As String
        Dim loNomi As New List(Of String) From {"MivaTro.exe"}
        Dim lsRadice As String = Path.Combine(ServerWeb.CartellaPubblicata, "MivaTro")
        If Directory.Exists(lsRadice) Then
            For Each lsFile As String In Directory.GetFiles(lsRadice, "*", SearchOption.AllDirectories)
                Dim lsNome As String = lsFile.Substring(lsRadice.Length + 1).Replace(Path.DirectorySeparatorChar, "/"c)
                If Not lsNome.StartsWith("DataBase/") AndAlso Not lsNome.StartsWith("Plugins/") AndAlso lsNome <> "MivaTro.exe" Then
                    loNomi.Add(lsNome)
                End If
            Next
        End If
        Return "<html><body><!-- #start# -->" & String.Join("|", loNomi) & "<!-- #end# --></body></html>"
    End Function

    ' The published file behind an address, or Nothing. "MivaTro/MivaTro.exe" is the program
    ' itself unless a newer build has been published; "MivaTro/DataBase/<name>.zip" is the database
    ' zipped from its script.
    Friend Function FilePubblicato(poUri As Uri, psPagina As String) As RispostaWeb
        Dim lasParti() As String = psPagina.TrimStart("/"c).Split("/"c)
        If lasParti.Length < 2 OrElse lasParti(0) <> "MivaTro" OrElse Array.IndexOf(lasParti, "..") >= 0 OrElse Array.IndexOf(lasParti, "") >= 0 Then Return Nothing
        Dim lsFile As String = Path.Combine(ServerWeb.CartellaPubblicata, String.Join(Path.DirectorySeparatorChar, lasParti))
        If Not File.Exists(lsFile) AndAlso lasParti.Length = 2 AndAlso lasParti(1) = "MivaTro.exe" Then
            lsFile = Path.Combine(ServerWeb.CartellaProgramma, "MivaTro.exe")
        End If
        If File.Exists(lsFile) Then Return New RispostaWeb(poUri, File.ReadAllBytes(lsFile), File.GetLastWriteTime(lsFile))
        If lasParti.Length = 3 AndAlso lasParti(1) = "DataBase" AndAlso lasParti(2).EndsWith(".zip") Then
            Return DataBaseZip(poUri, Path.GetFileNameWithoutExtension(lasParti(2)))
        End If
        Return Nothing
    End Function

    ' "<name>.mdb" zipped, made through the Jet stand-in from the script "<name>.sql" (published,
    ' or beside the program), and dated as its script.
    Private Function DataBaseZip(poUri As Uri, psNome As String) As RispostaWeb
        Dim lsScript As String = Path.Combine(ServerWeb.CartellaPubblicata, "MivaTro", "DataBase", psNome & ".sql")
        If Not File.Exists(lsScript) Then lsScript = Path.Combine(ServerWeb.CartellaProgramma, "DataBase", psNome & ".sql")
        If Not File.Exists(lsScript) Then Return Nothing
        Dim lsLavoro As String = Path.Combine(Path.GetTempPath(), "ServerWeb-" & Guid.NewGuid().ToString("N"))
        Dim lsDataBase As String = Path.Combine(lsLavoro, "DataBase")
        Try
            Directory.CreateDirectory(lsDataBase)
            File.Copy(lsScript, Path.Combine(lsDataBase, psNome & ".sql"))
            Dim loConnessione As New Global.OleDb.OleDbConnection
            loConnessione.ConnectionString = "Provider=Microsoft.Jet.OLEDB.4.0;Data Source=" & Path.Combine(lsDataBase, psNome & ".mdb") & ";"
            loConnessione.Open()
            loConnessione.Close()
            Dim loZip As New MemoryStream
            Using loArchivio As New ZipArchive(loZip, ZipArchiveMode.Create, True)
                loArchivio.CreateEntryFromFile(Path.Combine(lsDataBase, psNome & ".mdb"), psNome & ".mdb")
            End Using
            Return New RispostaWeb(poUri, loZip.ToArray(), File.GetLastWriteTime(lsScript))
        Finally
            Directory.Delete(lsLavoro, True)
        End Try
    End Function
End Module
