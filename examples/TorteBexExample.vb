''' <summary>
''' A modal Yes/No question from cMsgBox whose answer is printed, then an error box from DisplayError.
''' </summary>
Module TorteBexExample

    Sub Run()
        Dim lAnswer As MsgBoxResult = torteBex.cMsgBox.Msg("Run the due tools now?" & vbCrLf & "Each tool runs once.", MsgBoxStyle.YesNo Or MsgBoxStyle.Question, "torteBex example", True)
        Console.WriteLine("Answer: " & lAnswer.ToString)
        torteBex.cMsgBox.DisplayError("The schedule file could not be read.", True)
    End Sub

End Module
