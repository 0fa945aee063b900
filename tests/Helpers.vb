' Helpers for the tests that reach the device through the coredll stand-in or show message boxes.
<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

Module Helpers
    ''' <summary>Runs action with the stand-in's lines going to a fresh file, and gives those lines.</summary>
    Function DeviceLines(ByVal action As Action) As String()
        Dim log As String = Path.GetTempFileName()
        Environment.SetEnvironmentVariable("COREDLL_LOG", log)
        Try
            action()
        Finally
            Environment.SetEnvironmentVariable("COREDLL_LOG", Nothing)
        End Try
        Return File.ReadAllLines(log)
    End Function

    ''' <summary>Runs action while pressing Return, as a user would, on each message box it shows.</summary>
    Sub PressingReturn(ByVal action As Action)
        Dim done As Boolean = False
        Dim presser As New Thread(Sub()
                                      While Not done
                                          Thread.Sleep(300)
                                          Process.Start("xdotool", "key Return").WaitForExit()
                                      End While
                                  End Sub)
        presser.Start()
        Try
            action()
        Finally
            done = True
            presser.Join()
        End Try
    End Sub
End Module
