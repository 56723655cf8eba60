''' <summary>
''' Shows a popup through cTrayMessages; a click on its text runs the command given on the command
''' line. The example ends when the popup closes.
''' </summary>
Module ValbeVoExample

    Sub Run(ByVal args() As String)
        Dim szCommand As String = If(args.Length > 0, args(0), "None")
        Dim oTray As valbeVo.cTrayMessages = valbeVo.cTrayMessages.GetInstance
        Dim tmr As New Timer With {.Interval = 250}

        oTray.ShowMessage("Scheduler", "Click here to run " & szCommand, szCommand, "example", "valbeVo example")
        AddHandler tmr.Tick, Sub()
                                 If Not oTray.FormExists("example") Then Application.ExitThread()
                             End Sub
        tmr.Start()
        Application.Run()
        Console.WriteLine("popup closed")
    End Sub

    ''' <summary>
    ''' The remote client: refreshes and shuts down the scheduler running on the port given.
    ''' </summary>
    Sub RunRemote(ByVal iPort As Integer)
        Dim oScheduler As New valbeVo.cScheduler(iPort)
        oScheduler.Refresh()
        Console.WriteLine("scheduler on port " & iPort & " refreshed")
        oScheduler.Shutdown()
        Console.WriteLine("scheduler on port " & iPort & " shut down")
    End Sub

End Module
