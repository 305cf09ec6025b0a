''' <summary>
''' Entry point: Main runs on a single-threaded apartment thread and hands all the work to
''' ProcessArgumentsAndRun.
''' </summary>
Module Program

    <STAThread>
    Sub Main()
        ProcessArgumentsAndRun()
    End Sub

End Module
