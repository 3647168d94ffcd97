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

''' <summary>
''' Drives the program as a user does: its main form shown as its start shows it, and keys sent to the
''' focused window.
''' </summary>
Public Module Programma
    Public Function Avvia() As MivaTro.MenuPrincipale
        Dim loMenu As New MivaTro.MenuPrincipale
        loMenu.Show()
        Attendi(1000)
        Return loMenu
    End Function

    ''' <summary>
    ''' Presses keys as a user does, through the X server (xdotool): each item is a key name ("Down",
    ''' "Return", "shift+Tab") or, after "=", text to type. A thread presses them while this thread handles
    ''' the program's messages, so keys also reach a modal dialog that an earlier key opened.
    ''' </summary>
    Public Sub Premi(ParamArray pasTasti() As String)
        Dim lbFatto As Boolean
        Dim loTastiera As New Threading.Thread(Sub()
                                                   For Each lsTasto In pasTasti
                                                       Dim lsArgomenti = If(lsTasto.StartsWith("="), "type --delay 40 """ & lsTasto.Substring(1) & """", "key " & lsTasto)
                                                       Process.Start("xdotool", lsArgomenti).WaitForExit()
                                                       Threading.Thread.Sleep(400)
                                                   Next
                                                   lbFatto = True
                                               End Sub)
        loTastiera.Start()
        Do Until lbFatto
            Attendi(20)
        Loop
        Attendi(300)
    End Sub

    Public Sub Attendi(piMillisecondi As Integer)
        Dim loTempo = Stopwatch.StartNew()
        Do While loTempo.ElapsedMilliseconds < piMillisecondi
            Application.DoEvents()
            Threading.Thread.Sleep(10)
        Loop
    End Sub

    ''' <summary>The deepest menu of the current menu window.</summary>
    Public Function MenuCorrente(poMenu As MivaTro.MenuPrincipale) As ListBox
        Dim loForm = poMenu.moForm(poMenu.miIndiceFormCorrente)
        Return loForm.TGMenu(UBound(loForm.TGMenu))
    End Function
End Module
