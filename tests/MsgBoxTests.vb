''' <summary>
''' cMsgBox shows the captions, icon and default button of a MsgBoxStyle, and a modal call
''' returns the MsgBoxResult of the button clicked.
''' </summary>
Public Class MsgBoxTests

    Private Shared Function FindBox(ByVal szTitle As String) As Form
        ' Last picks the newest open form with the title; Last throws if none matches, failing the
        ' test.
        Return Application.OpenForms.Cast(Of Form)().Last(Function(f) f.Text = szTitle)
    End Function

    <Fact>
    Public Sub EachStyleGroupShowsItsIconButtonsAndDefault()
        ' The icon checks run with the test assembly's folder as current directory.
        Environment.CurrentDirectory = IO.Path.GetDirectoryName(GetType(MsgBoxTests).Assembly.Location)
        ' Each case gives the style, the visible captions in order, the expected accept button,
        ' and the icon file ending or "" for no icon.
        Dim aCases = {
            Tuple.Create(MsgBoxStyle.OkOnly Or MsgBoxStyle.Critical, "OK", "cmd0", "error.png"),
            Tuple.Create(MsgBoxStyle.OkCancel Or MsgBoxStyle.Exclamation Or MsgBoxStyle.DefaultButton2, "OK,Cancel", "cmd1", "warning.png"),
            Tuple.Create(MsgBoxStyle.AbortRetryIgnore Or MsgBoxStyle.Information Or MsgBoxStyle.DefaultButton3, "Abort,Retry,Ignore", "cmd2", "about.png"),
            Tuple.Create(MsgBoxStyle.YesNoCancel Or MsgBoxStyle.Question Or MsgBoxStyle.DefaultButton2, "Yes,No,Cancel", "cmd1", "help.png"),
            Tuple.Create(MsgBoxStyle.YesNo Or MsgBoxStyle.DefaultButton2, "Yes,No", "cmd1", ""),
            Tuple.Create(MsgBoxStyle.RetryCancel, "Retry,Cancel", "cmd0", "")}
        For Each oCase In aCases
            ' Without the fourth argument the call returns at once and leaves the form open for
            ' inspection.
            torteBex.cMsgBox.Msg("Prompt", oCase.Item1, "Style " & oCase.Item2)
            Dim frm As Form = FindBox("Style " & oCase.Item2)
            ' Reads cmd0 to cmd3 in order and keeps only visible captions.
            Dim szShown As String = String.Join(",", From i In Enumerable.Range(0, 4)
                                                     Select c = frm.Controls("cmd" & i) Where c.Visible Select c.Text)
            Assert.Equal(oCase.Item2, szShown)
            ' DefaultButtonN makes cmd(N-1) the AcceptButton; without a default flag cmd0 is
            ' chosen.
            Assert.Equal(oCase.Item3, CType(frm.AcceptButton, Control).Name)
            Dim pic As PictureBox = frm.Controls("picIcon")
            ' The icon picture is hidden when the style has no icon flag.
            Assert.Equal(oCase.Item4 <> "", pic.Visible)
            If oCase.Item4 <> "" Then Assert.EndsWith(oCase.Item4, pic.ImageLocation)
            frm.Close()
        Next
    End Sub

    <Fact>
    Public Sub ModalCallReturnsTheResultOfTheClickedButton()
        ' The timer ticks on the message loop the modal box runs, and clicks cmd1, which is No in
        ' YesNoCancel.
        Dim tmr As New Timer With {.Interval = 300}
        AddHandler tmr.Tick, Sub()
                                 tmr.Stop()
                                 CType(FindBox("Modal").Controls("cmd1"), IButtonControl).PerformClick()
                             End Sub
        tmr.Start()
        ' True as fourth argument makes the call wait and return the clicked button's result.
        Dim lResult As MsgBoxResult = torteBex.cMsgBox.Msg("Save?", MsgBoxStyle.YesNoCancel, "Modal", True)
        Assert.Equal(MsgBoxResult.No, lResult)
    End Sub

    <Fact>
    Public Sub PromptOfSeveralLinesShowsEachLineAboveTheButtons()
        torteBex.cMsgBox.Msg("First line" & vbCrLf & "Second line" & vbCrLf & "Third line", MsgBoxStyle.OkOnly, "Lines")
        Dim frm As Form = FindBox("Lines")
        Dim lbl As Control = frm.Controls("lblMessage")
        Assert.Equal({"First line", "Second line", "Third line"}, lbl.Text.Split({vbCrLf}, StringSplitOptions.None))
        ' The button sits below the last prompt line, and the form is tall enough to show it.
        Assert.True(frm.Controls("cmd0").Top >= lbl.Bottom)
        Assert.True(frm.ClientSize.Height >= frm.Controls("cmd0").Bottom)
        frm.Close()
    End Sub

End Class
