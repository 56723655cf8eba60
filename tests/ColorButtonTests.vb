''' <summary>
''' The ColorButton raises Click on PerformClick and on Space, and not while disabled.
''' </summary>
Public Class ColorButtonTests

    ''' <summary>
    ''' Gives the test the key press that the form would send to the focused button.
    ''' </summary>
    Private Class KeyedButton
        Inherits ColorButton.ColorButton
        Public Sub Press(ByVal c As Char)
            OnKeyPress(New KeyPressEventArgs(c))
        End Sub
    End Class

    <Fact>
    Public Sub ClickRaisedOnPerformClickAndSpaceButNotWhileDisabled()
        Using frm As New Form
            Dim btn As New KeyedButton With {.Text = "&Go"}
            Dim nClicks As Integer = 0
            AddHandler btn.Click, Sub() nClicks += 1
            frm.Controls.Add(btn)
            frm.Show()

            btn.PerformClick()
            Assert.Equal(1, nClicks)
            btn.Press(" "c)
            Assert.Equal(2, nClicks)

            btn.Enabled = False
            btn.PerformClick()
            btn.Press(" "c)
            Assert.Equal(2, nClicks)
        End Using
    End Sub

End Class
