Imports albeVex.albeVexVariables

Friend Class pelrobexTrayAbout


    Private Sub pelrobexTrayAbout_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
    End Sub

    Private Sub ColorButton1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ColorButton1.Click
        ' Shows the wait cursor while OpenHelpFile starts the help page, and restores the default
        ' cursor once that call returns.
        Me.Cursor = Cursors.WaitCursor
        ' Opens help\26.htm under the application path, through xdg-open on Unix.
        OpenHelpFile(26)
        Me.Cursor = Cursors.Default
    End Sub
End Class
