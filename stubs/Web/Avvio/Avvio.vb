' Stand-in start for this machine: registers the web stand-in, then runs the program's own start
' (MivaTro.exe's entry point) in the same process. Avvio.exe lies beside MivaTro.exe, and on Mono
' Application.StartupPath is the folder of the exe started, so it stays the program's folder.
Imports System.Reflection
Imports System.Runtime.ExceptionServices

Module Avvio
    <STAThread>
    Sub Main(ByVal pasArgomenti() As String)
        Web.ServerWeb.Registra()
        Dim loInizio As MethodInfo = Assembly.LoadFrom(IO.Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "MivaTro.exe")).EntryPoint
        Try
            If loInizio.GetParameters().Length = 0 Then
                loInizio.Invoke(Nothing, Nothing)
            Else
                loInizio.Invoke(Nothing, New Object() {pasArgomenti})
            End If
        Catch ex As TargetInvocationException
            ExceptionDispatchInfo.Capture(ex.InnerException).Throw()
        End Try
    End Sub
End Module
