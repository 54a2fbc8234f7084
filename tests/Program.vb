' The test program's start: xunit's console runner, as its generated start would run it. The runner
' queues a watcher for threads left running as it returns; Mono aborts with a crash when the
' process ends while that watcher is still starting, so the start waits a moment first.
Class Program
    Shared Function Main(args As String()) As Integer
        Dim result = Xunit.Runner.InProc.SystemConsole.ConsoleRunner.Run(args).GetAwaiter().GetResult()
        Thread.Sleep(500)
        Return result
    End Function
End Class
