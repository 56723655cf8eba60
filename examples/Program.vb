''' <summary>
''' Runs the example named by the first argument: colorbutton, valbevo, scheduler, albevex, tortebex, gardetix.
''' </summary>
Module Program

    ''' <summary>
    ''' Windows Forms, used by several examples, needs a single-threaded apartment.
    ''' </summary>
    <STAThread()> _
    Sub Main(ByVal args() As String)
        Application.EnableVisualStyles()
        ' Lowercasing makes the command case-insensitive; no argument gives an empty string, which
        ' reaches the usage line.
        Select Case If(args.Length > 0, args(0).ToLower, "")
            Case "colorbutton"
                ColorButtonExample.Run()
            Case "valbevo"
                ' Arguments after the command are passed on.
                ValbeVoExample.Run(args.Skip(1).ToArray)
            Case "scheduler"
                ' Without a second argument the port is 9095.
                ValbeVoExample.RunRemote(CInt(If(args.Length > 1, args(1), "9095")))
            Case "albevex"
                AlbeVexExample.Run(args.Skip(1).ToArray)
            Case "tortebex"
                TorteBexExample.Run()
            Case "gardetix"
                GardeTixExample.Run()
            Case Else
                Console.WriteLine("usage: examples.exe colorbutton | valbevo COMMAND | scheduler [PORT] | albevex [URL FILE] | tortebex | gardetix")
        End Select
    End Sub

End Module
