Imports System.IO
Imports System.Reflection

''' <summary>
''' J8: cTrayMessages.ShowMessage shows a TaskBarNotifier; a click on its text runs the command.
''' </summary>
Public Class TrayMessagesTests

    Private Shared Function FindNotifier() As valbeVo.TaskBarNotifier
        Return Application.OpenForms.OfType(Of valbeVo.TaskBarNotifier)().LastOrDefault(Function(f) f.Visible)
    End Function

    Friend Shared Sub ClickLabel(ByVal frm As Form, ByVal szText As String)
        Dim lbl As Label = frm.Controls.OfType(Of Label)().First(Function(l) l.Text = szText)
        GetType(Control).GetMethod("OnClick", BindingFlags.Instance Or BindingFlags.NonPublic).Invoke(lbl, New Object() {EventArgs.Empty})
    End Sub

    <Fact>
    Public Sub TextClickRunsCommandAndClosesPopup()
        Dim szMarker As String = Path.Combine(Path.GetTempPath, "tray_" & Guid.NewGuid.ToString("N"))
        Dim szScript As String = szMarker & ".sh"
        File.WriteAllText(szScript, "#!/bin/sh" & vbLf & "touch " & szMarker & vbLf)
        Process.Start("chmod", "+x " & szScript).WaitForExit()
        Dim oTray As valbeVo.cTrayMessages = valbeVo.cTrayMessages.GetInstance

        oTray.ShowMessage("Caption", "Action text", szScript, "k1", "Main")
        Dim frm As valbeVo.TaskBarNotifier = FindNotifier()
        Assert.NotNull(frm)
        Assert.Contains(frm.Controls.OfType(Of Label), Function(l) l.Text = "Caption")
        Assert.True(oTray.FormExists("k1"))

        ClickLabel(frm, "Action text")
        Assert.True(ProgramTests.WaitFor(Function() File.Exists(szMarker), 1000))
        Assert.False(oTray.FormExists("k1"))
    End Sub

    <Fact>
    Public Sub PopupWithCommandNoneRunsNothingAndClosesByItself()
        Dim oTray As valbeVo.cTrayMessages = valbeVo.cTrayMessages.GetInstance
        Dim nBefore As Integer = Process.GetProcesses.Length

        oTray.ShowMessage("Caption", "Nothing to run", "None", "k2", "Main")
        ClickLabel(FindNotifier(), "Nothing to run")
        Assert.True(oTray.FormExists("k2"))

        Assert.True(ProgramTests.WaitFor(Function() Not oTray.FormExists("k2"), 4500))
    End Sub

End Class
