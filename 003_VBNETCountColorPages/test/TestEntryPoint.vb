' The test program's entry point, in place of the one xunit.v3 generates. As its run ends, the runner
' starts a watchdog on the thread pool; Mono aborts with a fatal error when the process ends while that
' watchdog is still starting its timer, so the process waits a moment before it ends.
Friend Module TestEntryPoint
    Function Main(args As String()) As Integer
        Dim result = Xunit.Runner.InProc.SystemConsole.ConsoleRunner.Run(args).GetAwaiter().GetResult()
        Threading.Thread.Sleep(500)
        Return result
    End Function
End Module
