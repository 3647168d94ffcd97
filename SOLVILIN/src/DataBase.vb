' Holds two independent helpers. Puntatore keeps the mouse pointer inside a form's window through
' the Win32 calls GetWindowRect and ClipCursor, and gives it the whole desktop again afterwards.
' DataBase wraps one OLE DB connection to a Jet database file. That connection is opened with
' ApriConnessione and then used by Query, which fills a DataSet, and Command, which runs a
' statement that returns no rows.
Imports OleDb
Module Puntatore

    Public Sub BloccaPuntatore(poForm As System.Windows.Forms.Form)
        Dim lResult As Long
        Dim lwRect As Rectangle

        ' GetWindowRect writes the window's screen rectangle into lwRect, and ClipCursor limits
        ' the pointer to it; both results are ignored.
        lResult = GetWindowRect(poForm.Handle, lwRect)
        lResult = ClipCursor(lwRect)
    End Sub
    Public Sub SbloccaPuntatore(poForm As System.Windows.Forms.Form)
        Dim lResult As Long
        Dim lwRect As Rectangle

        ' Clipping to the desktop window's rectangle lets the pointer move over the whole screen
        ' again.
        lResult = GetWindowRect(GetDesktopWindow(), lwRect)
        lResult = ClipCursor(lwRect)
    End Sub
End Module

Public Class DataBase

    ''' <summary>
    ''' One connection object is shared by every method of the instance.
    ''' </summary>
    Dim conDataBase As New OleDb.OleDbConnection

    ''' <summary>
    ''' Any failure while opening returns False instead of raising.
    ''' </summary>
    Public Function ApriConnessione(psPath As String) As Boolean

        Try
            conDataBase.ConnectionString = "Provider=Microsoft.Jet.OLEDB.4.0;Data Source=" & psPath & ";Jet OLEDB:Database Password=YOUR_DB_PASSWORD;"
            conDataBase.Open()
            ApriConnessione = True
        Catch ex As Exception
            ApriConnessione = False
            Exit Function
        End Try

    End Function

    Public Sub ChiudiConnessione()
        conDataBase.Close()
    End Sub

    Public Function Query(psSelect As String, psTabella As String) As DataSet
        Dim dsData As New DataSet
        Dim data As OleDbDataAdapter = New OleDbDataAdapter(psSelect, conDataBase)
        ' Fill opens the connection itself when it is closed; errors are not caught and reach the
        ' caller.
        data.Fill(dsData, psTabella)
        Query = dsData
    End Function

    ''' <summary>
    ''' Needs an open connection; a failed statement or a closed connection returns False.
    ''' </summary>
    Public Function Command(psInstruction As String) As Boolean
        Try
            Dim loCommand As OleDbCommand = New OleDbCommand(psInstruction, conDataBase)
            loCommand.ExecuteNonQuery()
            Command = True
        Catch ex As Exception
            Command = False
            Exit Function
        End Try

    End Function

End Class
