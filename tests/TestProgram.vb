''' <summary>
''' Runs the tests, then exits at once: Mono can abort when work that the runner leaves queued
''' starts while the runtime shuts down.
''' </summary>
Friend Class TestProgram
    Public Shared Function Main(ByVal args As String()) As Integer
        Dim Result As Integer = Xunit.Runner.InProc.SystemConsole.ConsoleRunner.Run(args).GetAwaiter().GetResult()
        Environment.Exit(Result)
        Return Result
    End Function
End Class
