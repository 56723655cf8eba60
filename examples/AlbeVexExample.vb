''' <summary>
''' Gets the URL given on the command line with cWinInet.GetURLAsFile, saves it to the file given
''' after it and prints the HTTP status (or WinInet error code) and the file's size.
''' </summary>
Module AlbeVexExample

    Public Sub Run(ByVal args() As String)
        If args.Length < 2 Then
            Console.WriteLine("usage: examples.exe albevex URL FILE")
            Return
        End If
        Dim lStatus As Integer = New albeVex.cWinInet().GetURLAsFile(args(0), args(1))
        Console.WriteLine("GET " & args(0) & ": status " & lStatus)
        If IO.File.Exists(args(1)) Then Console.WriteLine(args(1) & ": " & New IO.FileInfo(args(1)).Length & " bytes")
    End Sub

End Module
