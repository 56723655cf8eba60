''' <summary>
''' A form with a ColorButton whose clicks are printed.
''' </summary>
Module ColorButtonExample

    Sub Run()
        Dim frm As New Form With {.Text = "ColorButton example", .ClientSize = New Size(260, 100)}
        Dim btn As New ColorButton.ColorButton With {.Text = "&Press me", .Location = New Point(30, 30)}
        Dim nClicks As Integer = 0
        ' The lambda captures nClicks, so every click raises the same counter and prints 1, 2, 3
        ' in turn.
        AddHandler btn.Click, Sub()
                                  nClicks += 1
                                  Console.WriteLine("Click " & nClicks)
                              End Sub
        frm.Controls.Add(btn)
        ' As AcceptButton, the button is also clicked by pressing Enter, which counts too.
        frm.AcceptButton = btn
        Application.Run(frm)
    End Sub

End Module
