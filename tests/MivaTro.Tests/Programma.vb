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

    Public ReadOnly Cartella As String = Path.GetDirectoryName(GetType(CartellaProgramma).Assembly.Location)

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
    Private ReadOnly moContesti As New List(Of WindowsFormsSynchronizationContext)

    Public Function Avvia() As MivaTro.MenuPrincipale
        ' The program's start (Application.Run) gives its thread the WinForms synchronization context, so
        ' WebClient's completion events come back to that thread; under xunit's own context they would run
        ' on a pool thread and call the X server from there.
        ' Each is kept: a context left to the finalizer would destroy its window from the finalizer's thread.
        Dim loContesto As New WindowsFormsSynchronizationContext
        moContesti.Add(loContesto)
        Threading.SynchronizationContext.SetSynchronizationContext(loContesto)
        ' Application.Run also gives its thread an ApplicationContext (Mono keeps it in MWFThread), and
        ' ShowDialog makes the active form a dialog's owner only there: the owner is activated again when
        ' the dialog closes. A context without a main form, so that no later loop is told to end.
        Dim loThread = GetType(Application).GetNestedType("MWFThread", Reflection.BindingFlags.NonPublic).GetProperty("Current").GetValue(Nothing)
        loThread.GetType().GetProperty("Context").SetValue(loThread, New ApplicationContext())
        Dim loMenu As New MivaTro.MenuPrincipale
        loMenu.Show()
        Attendi(1000)
        Return loMenu
    End Function

    ''' <summary>
    ''' Presses keys as a user does, through the X server (xdotool): each item is a key name ("Down",
    ''' "Return", "shift+Tab") or, after "=", text to type; "?" waits until the next dialog (a form shown
    ''' modally) is up and read out, "." until it has closed. A thread presses them while this thread
    ''' handles the program's messages, so keys also reach a modal dialog that an earlier key opened.
    ''' Returns the dialogs shown meanwhile, in order.
    ''' </summary>
    Public Function Premi(ParamArray pasTasti() As String) As List(Of Form)
        Dim lbFatto, lbUscito, lbRimasto As Boolean
        Dim loDialoghi As New Dialoghi
        Application.AddMessageFilter(loDialoghi)
        Dim loTastiera As New Threading.Thread(Sub()
                                                   Dim liAttesi, liLivello As Integer
                                                   For Each lsTasto In pasTasti
                                                       Dim loTempo = Stopwatch.StartNew()
                                                       If lsTasto = "?" Then
                                                           liAttesi += 1
                                                           Do Until loDialoghi.Livelli.Count >= liAttesi OrElse loTempo.ElapsedMilliseconds > 30000
                                                               Threading.Thread.Sleep(50)
                                                           Loop
                                                           If loDialoghi.Livelli.Count >= liAttesi Then liLivello = loDialoghi.Livelli.ElementAt(liAttesi - 1)
                                                           ' Then until it has been read out.
                                                           AttendiSilenzio()
                                                       ElseIf lsTasto = "." Then
                                                           Do Until Threading.Volatile.Read(loDialoghi.Aperti) < liLivello OrElse loTempo.ElapsedMilliseconds > 30000
                                                               Threading.Thread.Sleep(50)
                                                           Loop
                                                       Else
                                                           PremiTasto(lsTasto)
                                                       End If
                                                       Threading.Thread.Sleep(400)
                                                   Next
                                                   lbFatto = True
                                                   ' A dialog still open keeps this thread's loop from returning.
                                                   lbRimasto = ChiudiDialogoRimasto(Function() Not lbUscito)
                                               End Sub)
        loTastiera.Start()
        Do Until lbFatto
            Attendi(20)
        Loop
        lbUscito = True
        loTastiera.Join()
        Attendi(300)
        Application.RemoveMessageFilter(loDialoghi)
        Assert.False(lbRimasto, "A dialog stayed open after the last key.")
        Return loDialoghi.Visti
    End Function

    ''' <summary>One key item as Premi takes it ("Down", or "=text" to type), pressed through xdotool.</summary>
    Public Sub PremiTasto(psTasto As String)
        Dim lsArgomenti = If(psTasto.StartsWith("="), "type --delay 40 """ & psTasto.Substring(1) & """", "key " & psTasto)
        Using loXdotool = Process.Start("xdotool", lsArgomenti)
            loXdotool.WaitForExit()
        End Using
    End Sub

    ''' <summary>
    ''' Sees each message the program's loops handle, the dialogs' own loops too: a dialog is noted at its
    ''' first message, even one that closes itself at once, with how many dialogs were then open.
    ''' </summary>
    Private Class Dialoghi
        Implements IMessageFilter
        Public ReadOnly Visti As New List(Of Form)
        Public ReadOnly Livelli As New Concurrent.ConcurrentQueue(Of Integer)
        Public Aperti As Integer
        Private ReadOnly moGiaAperti As New HashSet(Of Form)(Application.OpenForms.Cast(Of Form))

        Public Function PreFilterMessage(ByRef m As Message) As Boolean Implements IMessageFilter.PreFilterMessage
            Dim liAperti = Application.OpenForms.Cast(Of Form).Count(Function(loAperto) loAperto.Modal AndAlso loAperto.Visible)
            Threading.Volatile.Write(Aperti, liAperti)
            Dim loForm = Control.FromHandle(m.HWnd)?.FindForm()
            If loForm IsNot Nothing AndAlso loForm.Modal AndAlso Not moGiaAperti.Contains(loForm) AndAlso Not Visti.Contains(loForm) Then
                Visti.Add(loForm)
                Livelli.Enqueue(Application.OpenForms.Cast(Of Form).Count(Function(loAltro) loAltro IsNot loForm AndAlso loAltro.Modal AndAlso loAltro.Visible) + 1)
            End If
            Return False
        End Function
    End Class

    ''' <summary>
    ''' Waits while pbAperto holds (a dialog is still open after the last key). Every 30 s it presses what
    ''' closes a dialog, Esc and then Return (the Ok box ignores Esc), and returns whether it had to, so the
    ''' test fails. A dialog that still stays open ends the test host, so the run fails instead of hanging.
    ''' </summary>
    Public Function ChiudiDialogoRimasto(pbAperto As Func(Of Boolean)) As Boolean
        Dim loAttesa = Stopwatch.StartNew()
        Dim liTasti As Integer
        Do While pbAperto()
            Threading.Thread.Sleep(100)
            If loAttesa.ElapsedMilliseconds > 30000 Then
                If liTasti = 4 Then Environment.FailFast("A dialog stays open after the last key.")
                PremiTasto(If(liTasti Mod 2 = 0, "Escape", "Return"))
                liTasti += 1
                loAttesa.Restart()
            End If
        Loop
        Return liTasti > 0
    End Function

    ''' <summary>Waits, as a user does before the next key, until the voice has been silent for half a second (at most 30 s).</summary>
    Public Sub AttendiSilenzio()
        Dim loTempo = Stopwatch.StartNew()
        Dim loSilenzio = Stopwatch.StartNew()
        Do Until loSilenzio.ElapsedMilliseconds > 500 OrElse loTempo.ElapsedMilliseconds > 30000
            If Voce() Then loSilenzio.Restart()
            Threading.Thread.Sleep(50)
        Loop
    End Sub

    ''' <summary>Whether an espeak-ng process (the speech stand-in's voice) runs, read from /proc.</summary>
    Private Function Voce() As Boolean
        For Each lsCartella In Directory.GetDirectories("/proc")
            Try
                If File.ReadAllText(Path.Combine(lsCartella, "comm")).Trim() = "espeak-ng" Then Return True
            Catch ex As IOException
                ' The process has just ended.
            Catch ex As UnauthorizedAccessException
            End Try
        Next
        Return False
    End Function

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
