Imports System.Reflection

''' <summary>
''' cTrayMessages.ShowMessage shows a TaskBarNotifier; with the command None a click on its text
''' runs nothing and the popup closes by itself.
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
    Public Sub PopupWithCommandNoneRunsNothingAndClosesByItself()
        Dim oTray As valbeVo.cTrayMessages = valbeVo.cTrayMessages.GetInstance
        oTray.ShowMessage("Caption", "Nothing to run", "None", "k2", "Main")
        ClickLabel(FindNotifier(), "Nothing to run")
        Assert.True(oTray.FormExists("k2"))

        Assert.True(ProgramTests.WaitFor(Function() Not oTray.FormExists("k2"), 4500))
    End Sub

End Class
