''' <summary>
''' A small form that asks the user to wait while a command starts.
''' </summary>
<System.Runtime.InteropServices.ComVisible(False)> Public Class frmPleaseWait
    Inherits Form

    Private m_lblMessage As New Label

    Public Sub New(ByVal szCommand As String, ByVal nHeight As Integer)
        Me.FormBorderStyle = FormBorderStyle.FixedToolWindow
        Me.StartPosition = FormStartPosition.Manual
        Me.ShowInTaskbar = False
        Me.TopMost = True
        Me.Text = "Please wait"
        Me.ClientSize = New Size(500, nHeight)
        m_lblMessage.Dock = DockStyle.Fill
        m_lblMessage.TextAlign = ContentAlignment.MiddleCenter
        m_lblMessage.Text = "Please wait while " & szCommand & " starts..."
        Me.Controls.Add(m_lblMessage)
    End Sub

End Class
