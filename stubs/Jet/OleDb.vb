' Stand-in for the Jet OLE DB provider (System.Data.OleDb with Microsoft.Jet.OLEDB.4.0), which Mono lacks.
' The .mdb named by the connection string is an SQLite file, opened through Mono.Data.Sqlite; when it is
' missing and <same name>.sql lies beside it, the file is first built from that script. The Access SQL
' the code sends is turned into SQLite SQL before it runs: #M/D/YYYY H:N:S# dates, Access column types
' in Create Table, MSYSOBJECTS, and table-qualified columns read from a saved query (a view).
Imports System.Data
Imports System.Globalization
Imports System.IO
Imports System.Text.RegularExpressions
Imports Mono.Data.Sqlite

Namespace OleDb
    ''' <summary>
    ''' Text compares as in Jet: case and trailing spaces don't count.
    ''' </summary>
    <SqliteFunction(Name:="NOCASE", FuncType:=FunctionType.Collation)>
    Public Class ConfrontoJet
        Inherits SqliteFunction
        Public Overrides Function Compare(psPrimo As String, psSecondo As String) As Integer
            Return String.Compare(psPrimo.TrimEnd(" "c), psSecondo.TrimEnd(" "c), StringComparison.OrdinalIgnoreCase)
        End Function
    End Class

    Public Class OleDbConnection
        Private msConnectionString As String

        Shared Sub New()
            SqliteFunction.RegisterFunction(GetType(ConfrontoJet))
        End Sub
        Friend moSqlite As SqliteConnection
        Friend moViste As New List(Of String)

        Public Property ConnectionString As String
            Get
                Return msConnectionString
            End Get
            Set(value As String)
                ' As OLE DB: the string can't change while the connection is open.
                If moSqlite IsNot Nothing Then Throw New InvalidOperationException("Not allowed to change the 'ConnectionString' property. The connection's current state is open.")
                msConnectionString = value
            End Set
        End Property

        Public Sub Open()
            If moSqlite IsNot Nothing Then Throw New InvalidOperationException("The connection was not closed. The connection's current state is open.")
            Dim lsFile As String = Nothing
            For Each lsPart In Split(msConnectionString, ";")
                Dim liUguale = InStr(lsPart, "=")
                If liUguale > 0 AndAlso String.Equals(Trim(Left(lsPart, liUguale - 1)), "Data Source", StringComparison.OrdinalIgnoreCase) Then lsFile = Trim(Mid(lsPart, liUguale + 1)).Replace("\", "/")
            Next
            If String.IsNullOrEmpty(lsFile) Then Throw New InvalidOperationException("No Data Source in the connection string.")
            Dim lsScript = Path.ChangeExtension(lsFile, ".sql")
            If Not File.Exists(lsFile) AndAlso File.Exists(lsScript) Then CreaDaScript(lsFile, lsScript)
            If Not File.Exists(lsFile) Then Throw New FileNotFoundException("Could not find file '" & lsFile & "'.", lsFile)
            Dim loSqlite As New SqliteConnection("Data Source=" & lsFile)
            Try
                loSqlite.Open()
                ' Cascades are on per connection; MSYSOBJECTS lists the tables (TYPE 1) and views.
                Using loCmd As New SqliteCommand("PRAGMA foreign_keys=ON; CREATE TEMP VIEW MSYSOBJECTS AS SELECT name COLLATE NOCASE AS NAME, CASE type WHEN 'table' THEN 1 ELSE 5 END AS TYPE FROM main.sqlite_master WHERE type IN ('table','view')", loSqlite)
                    loCmd.ExecuteNonQuery()
                End Using
                moViste.Clear()
                Using loCmd As New SqliteCommand("SELECT name FROM main.sqlite_master WHERE type='view'", loSqlite)
                    Using loReader = loCmd.ExecuteReader()
                        While loReader.Read()
                            moViste.Add(loReader.GetString(0))
                        End While
                    End Using
                End Using
            Catch
                loSqlite.Dispose()
                Throw
            End Try
            moSqlite = loSqlite
        End Sub

        Public Sub Close()
            If moSqlite IsNot Nothing Then
                moSqlite.Dispose()
                moSqlite = Nothing
            End If
        End Sub

        ''' <summary>
        ''' Builds the database from its script in a file of its own, then moves it into place, so a
        ''' failed script leaves no half-made .mdb.
        ''' </summary>
        Private Shared Sub CreaDaScript(psFile As String, psScript As String)
            Dim lsTemp = psFile & "." & Guid.NewGuid().ToString("N") & ".tmp"
            Try
                Using loSqlite As New SqliteConnection("Data Source=" & lsTemp)
                    loSqlite.Open()
                    Using loTransazione = loSqlite.BeginTransaction()
                        Using loCmd As New SqliteCommand(File.ReadAllText(psScript), loSqlite, loTransazione)
                            loCmd.ExecuteNonQuery()
                        End Using
                        loTransazione.Commit()
                    End Using
                End Using
                File.Move(lsTemp, psFile)
            Catch ex As IOException When File.Exists(psFile)
                ' Another connection built it first.
            Finally
                If File.Exists(lsTemp) Then File.Delete(lsTemp)
            End Try
        End Sub

        Friend Function Comando(psSql As String) As SqliteCommand
            Return New SqliteCommand(AccessInSqlite(psSql), moSqlite)
        End Function

        ''' <summary>
        ''' Rewrites what SQLite reads otherwise than Jet, leaving string literals as they are.
        ''' </summary>
        Friend Function AccessInSqlite(psSql As String) As String
            Dim lsSql = Regex.Replace(psSql, "'(?:[^']|'')*'|#(\d{1,2})/(\d{1,2})/(\d{4})(?:\s+(\d{1,2}):(\d{1,2})(?::(\d{1,2}))?)?#",
                Function(m As Match)
                    If m.Value.StartsWith("'") Then Return m.Value
                    Dim ldData As New DateTime(CInt(m.Groups(3).Value), CInt(m.Groups(1).Value), CInt(m.Groups(2).Value), Val(m.Groups(4).Value), Val(m.Groups(5).Value), Val(m.Groups(6).Value))
                    Return ldData.ToString("\'yyyy-MM-dd HH:mm:ss\'", CultureInfo.InvariantCulture)
                End Function)
            If Regex.IsMatch(lsSql, "^\s*Create\s+Table\b", RegexOptions.IgnoreCase) Then
                ' Access column types; text compares case-insensitively as in Jet, and numbers keep
                ' Jet's range, so an overflowing value fails the statement.
                lsSql = Regex.Replace(lsSql, "\bautoincrement\s+primary\s+key\b", "INTEGER PRIMARY KEY AUTOINCREMENT", RegexOptions.IgnoreCase)
                lsSql = Regex.Replace(lsSql, "\bMemo\b", "TEXT COLLATE NOCASE", RegexOptions.IgnoreCase)
                lsSql = Regex.Replace(lsSql, "\bText\s*\(\s*(\d+)\s*\)", "VARCHAR($1) COLLATE NOCASE", RegexOptions.IgnoreCase)
                lsSql = Regex.Replace(lsSql, "(\w+)\s+Long\b", "$1 INT CHECK ($1 BETWEEN -2147483648 AND 2147483647)", RegexOptions.IgnoreCase)
                lsSql = Regex.Replace(lsSql, "(\w+)\s+Short\b", "$1 SMALLINT CHECK ($1 BETWEEN -32768 AND 32767)", RegexOptions.IgnoreCase)
            End If
            ' Reading from a saved query, Jet resolves Table.Column through the query's own columns.
            Dim loFrom = Regex.Match(Regex.Replace(lsSql, "'(?:[^']|'')*'", "''"), "\bFrom\s+\[?(\w+)\]?", RegexOptions.IgnoreCase)
            If loFrom.Success AndAlso moViste.Exists(Function(s) String.Equals(s, loFrom.Groups(1).Value, StringComparison.OrdinalIgnoreCase)) Then
                lsSql = Regex.Replace(lsSql, "'(?:[^']|'')*'|\b([A-Za-z_]\w*)\.(\w+)",
                    Function(m As Match)
                        If m.Value.StartsWith("'") OrElse String.Equals(m.Groups(1).Value, loFrom.Groups(1).Value, StringComparison.OrdinalIgnoreCase) Then Return m.Value
                        Return m.Groups(2).Value
                    End Function)
            End If
            Return lsSql
        End Function
    End Class

    Public Class OleDbDataAdapter
        Private msSelect As String
        Private moConnection As OleDbConnection

        Public Sub New(psSelect As String, poConnection As OleDbConnection)
            msSelect = psSelect
            moConnection = poConnection
        End Sub

        ''' <summary>
        ''' As OLE DB: a closed connection is opened for the fill and closed again after it.
        ''' </summary>
        Public Function Fill(poDataSet As DataSet, psTable As String) As Integer
            Dim lbApri = moConnection.moSqlite Is Nothing
            If lbApri Then moConnection.Open()
            Try
                Using loCmd = moConnection.Comando(msSelect)
                    Using loAdapter As New SqliteDataAdapter(loCmd)
                        Return loAdapter.Fill(poDataSet, psTable)
                    End Using
                End Using
            Finally
                If lbApri Then moConnection.Close()
            End Try
        End Function
    End Class

    Public Class OleDbCommand
        Private msInstruction As String
        Private moConnection As OleDbConnection

        Public Sub New(psInstruction As String, poConnection As OleDbConnection)
            msInstruction = psInstruction
            moConnection = poConnection
        End Sub

        Public Function ExecuteNonQuery() As Integer
            If moConnection.moSqlite Is Nothing Then Throw New InvalidOperationException("ExecuteNonQuery requires an open and available Connection. The connection's current state is Closed.")
            Using loCmd = moConnection.Comando(msInstruction)
                Return loCmd.ExecuteNonQuery()
            End Using
        End Function
    End Class
End Namespace
