Imports System.IO
Imports System.Runtime.InteropServices

' Forms, the display and the program's folder are shared by every test: one test at a time.
<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

''' <summary>
''' Under dotnet test the process is the SDK's test host, and Mono takes Application.StartupPath (so
''' PathPrincipale) from argv[0]: the SDK's own folder. This points argv[0] at the program in the test
''' output folder, which holds DataBase\*.sql as the program's output does, and removes the databases
''' made there before, so a class starts from the scripts.
''' </summary>
Public Class CartellaProgramma
    <DllImport("__Internal")>
    Private Shared Function mono_runtime_set_main_args(argc As Integer, argv As String()) As Integer
    End Function

    Public ReadOnly Cartella As String = AppDomain.CurrentDomain.BaseDirectory.TrimEnd("/"c)

    Public Sub New()
        Dim lasArgs = Environment.GetCommandLineArgs()
        lasArgs(0) = Path.Combine(Cartella, "MivaTro.exe")
        mono_runtime_set_main_args(lasArgs.Length, lasArgs)
        For Each lsFile In Directory.GetFiles(Path.Combine(Cartella, "DataBase"), "*.mdb")
            File.Delete(lsFile)
        Next
    End Sub
End Class
