' Stand-in for the vendor's updater TGUpdate.exe, a separate program that the program starts beside
' itself on closing when an update has been downloaded: it waits for the program to end, puts
' _MivaTro.exe in place of MivaTro.exe and, given "yes", starts the program again.
Imports System.IO

Module Aggiornamento
    Sub Main(ByVal pasArgomenti() As String)
        ' The program names the updater with a Windows path ("<folder>\TGUpdate.exe"): its folder
        ' is read with either separator.
        Dim lsCartella As String = Path.GetDirectoryName(Reflection.Assembly.GetEntryAssembly().Location.Replace("\"c, Path.DirectorySeparatorChar))
        Dim lsNuovo As String = Path.Combine(lsCartella, "_MivaTro.exe")
        Dim lsProgramma As String = Path.Combine(lsCartella, "MivaTro.exe")

        ' The program that started the updater is its parent process: once it has ended the
        ' updater is given another parent.
        Dim liProgramma As Integer = Genitore()
        Do While Genitore() = liProgramma
            Threading.Thread.Sleep(200)
        Loop

        ' Nothing downloaded (or already put in place): nothing to update.
        If Not File.Exists(lsNuovo) Then Exit Sub
        File.Delete(lsProgramma)
        File.Move(lsNuovo, lsProgramma)

        If pasArgomenti.Length > 0 AndAlso pasArgomenti(0) = "yes" Then
            ' Here the program starts through its launcher when it lies beside it (it registers
            ' the stand-ins of the program's web addresses).
            Dim lsAvvio As String = Path.Combine(lsCartella, "Avvio.exe")
            Dim loInizio As New ProcessStartInfo(If(File.Exists(lsAvvio), lsAvvio, lsProgramma)) With {.WorkingDirectory = lsCartella, .UseShellExecute = False}
            Process.Start(loInizio)
        End If
    End Sub

    ' The parent's process id, from /proc/self/stat: "pid (name) state ppid ...".
    Private Function Genitore() As Integer
        Dim lsStato As String = File.ReadAllText("/proc/self/stat")
        Return CInt(lsStato.Substring(lsStato.LastIndexOf(")"c) + 2).Split(" "c)(1))
    End Function
End Module
