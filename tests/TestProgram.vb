Friend Class TestProgram
    Public Shared Function Main(ByVal args As String()) As Integer
        Dim Result As Integer = Xunit.Runner.InProc.SystemConsole.ConsoleRunner.Run(args).GetAwaiter().GetResult()
        Environment.Exit(Result)
        Return Result
    End Function
End Class
