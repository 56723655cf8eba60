Imports System.Runtime.InteropServices
Imports valbeVo
Imports albeVex

Imports System.Threading

''' <summary>
''' Each member passes its arguments unchanged to m_popup, so the popup behaviour comes from cPopup.
''' </summary>
<ProgId("dorteNex.clsPopup"), _
    ComClass("75110011-9484-40FB-9C02-448C0C9132D1", "24F52D2F-246C-4CC2-9FC3-54B08BFE64AF", "F0096FCD-BDA5-4D6B-88DB-CCCCC519568D"), _
    ComVisible(True)> _
Public Class clsPopup

    Private m_popup As New cPopup

    ''' <summary>
    ''' Does the form exists?
    ''' </summary>
    Public Function FormExists(ByVal szKey As String) As Boolean
        Return m_popup.FormExists(szKey)
    End Function

    ''' <summary>
    ''' Show the form
    ''' </summary>
    Public Function ShowMessage(ByVal szCaption As String, _
        ByVal szAction As String, ByVal szCommand As String, _
        ByVal szKey As String, Optional ByVal szMainCaption As Object = Nothing) As String
        Return m_popup.ShowMessage(szCaption, szAction, szCommand, szKey, szMainCaption)
    End Function

    ''' <summary>
    ''' Show an alert box.
    ''' </summary>
    Public Sub show_alert(ByVal prompt As String, ByVal title As String)
        m_popup.show_alert(prompt, title)
    End Sub

    ''' <summary>
    ''' Acknowledge that the alert is showing
    ''' </summary>
    Public Sub acknowledge_alert(Optional ByVal unload_only As Boolean = False)
        m_popup.acknowledge_alert(unload_only)
    End Sub

    Public Sub ShowContract(ByVal lContract As Integer, ByVal szContractType As String, ByVal dExpiration As Date, ByVal szCustNo As String, ByVal szRedundancyFilePath As String)
        m_popup.ShowContract(lContract, szContractType, dExpiration, szCustNo, szRedundancyFilePath)
    End Sub
End Class

#Region "cPopup"

''' <summary>
''' Shows the popups, the alert and the contract on the popup UI thread, a thread of its own with a
''' message loop, so that a request from any thread shows its window and answers clicks.
''' </summary>
<ComVisible(False)> _
Friend NotInheritable Class cPopup
    Implements IRemotePopup

    Private Const WAIT_MS As Integer = 10000
    Private Shared m_UI As Control
    Private Shared m_frmAlert As Form

    Public Sub New()
        SyncLock GetType(cPopup)
            If m_UI Is Nothing Then
                Dim evtReady As New ManualResetEvent(False)
                Dim t As New Thread(Sub()
                                        m_UI = New Control
                                        m_UI.CreateControl()
                                        Dim h As IntPtr = m_UI.Handle
                                        evtReady.Set()
                                        Application.Run()
                                    End Sub)
                t.SetApartmentState(ApartmentState.STA)
                t.IsBackground = True
                t.Start()
                evtReady.WaitOne()
            End If
        End SyncLock
    End Sub

    ''' <summary>
    ''' Carries a request to the UI thread: the context's timer fires at once on a pool thread, which
    ''' hands the work to the UI thread; the caller waits on the context's event.
    ''' </summary>
    Private Sub Post(ByVal ctx As Context, ByVal work As Action(Of Context))
        If Not m_UI.InvokeRequired Then
            work(ctx)
            Return
        End If
        ctx.evt = New ManualResetEvent(False)
        ctx.timer = New System.Threading.Timer(Sub(state) m_UI.BeginInvoke(Sub()
                                                                              Try
                                                                                  work(ctx)
                                                                              Finally
                                                                                  ctx.evt.Set()
                                                                              End Try
                                                                          End Sub), Nothing, 0, Timeout.Infinite)
        ctx.evt.WaitOne(WAIT_MS)
        ctx.timer.Dispose()
    End Sub

    Public Function FormExists(ByVal szKey As String) As Boolean Implements IRemotePopup.FormExists
        Return cTrayMessages.GetInstance.FormExists(szKey)
    End Function

    Public Function ShowMessage(ByVal szCaption As String, ByVal szAction As String, ByVal szCommand As String, ByVal szKey As String) As String Implements IRemotePopup.ShowMessage
        Return ShowMessage(szCaption, szAction, szCommand, szKey, "")
    End Function

    ''' <summary>
    ''' Returns the key that the popup is shown under: szKey, or a new one where it is empty.
    ''' </summary>
    Public Function ShowMessage(ByVal szCaption As String, ByVal szAction As String, ByVal szCommand As String, ByVal szKey As String, ByVal szMainCaption As String) As String Implements IRemotePopup.ShowMessage
        If String.IsNullOrEmpty(szKey) Then szKey = Guid.NewGuid.ToString
        Post(New Context With {.Caption = szCaption, .Action = szAction, .Command = szCommand, .Key = szKey, .MainCaption = szMainCaption}, _
             Sub(c) cTrayMessages.GetInstance.ShowMessage(c.Caption, c.Action, c.Command, c.Key, c.MainCaption))
        Return szKey
    End Function

    ''' <summary>
    ''' Shows the prompt and title until acknowledge_alert closes it; a new alert replaces the old.
    ''' </summary>
    Public Sub show_alert(ByVal prompt As String, ByVal title As String)
        Post(New Context With {.Caption = title, .Action = prompt}, _
             Sub(c)
                 If m_frmAlert IsNot Nothing Then m_frmAlert.Close()
                 m_frmAlert = New Form With {.Text = c.Caption, .TopMost = True, .ClientSize = New Size(360, 90), .StartPosition = FormStartPosition.CenterScreen, .ControlBox = False}
                 m_frmAlert.Controls.Add(New Label With {.Text = c.Action, .Dock = DockStyle.Fill, .TextAlign = ContentAlignment.MiddleCenter})
                 m_frmAlert.Show()
             End Sub)
    End Sub

    Public Sub acknowledge_alert(ByVal unload_only As Boolean)
        Post(New Context, Sub(c)
                              If m_frmAlert IsNot Nothing Then m_frmAlert.Close()
                              m_frmAlert = Nothing
                          End Sub)
    End Sub

    Public Sub ShowContract(ByVal lContract As Integer, ByVal szContractType As String, ByVal dExpiration As Date, ByVal szCustNo As String, ByVal szRedundancyFilePath As String)
        Post(New Context With {.Caption = "Contract", .Action = "Contract: " & lContract & vbCrLf & "Type: " & szContractType & vbCrLf & _
                "Expires: " & dExpiration.ToShortDateString & vbCrLf & "Customer: " & szCustNo & vbCrLf & "Redundancy file: " & szRedundancyFilePath}, _
             Sub(c) torteBex.cMsgBox.Msg(c.Action, MsgBoxStyle.Information, c.Caption))
    End Sub

End Class

#End Region

#Region "Context Class for form"

''' <summary>
''' Not visible to COM. Bundles the ShowMessage fields with a timer and a ManualResetEvent in one
''' object.
''' </summary>
<ComVisible(False)> _
Friend NotInheritable Class Context

    Public Caption As String
    Public Action As String
    Public Command As String
    Public Key As String
    Public MainCaption As String
    ''' <summary>
    ''' A System.Threading.Timer fires on a thread-pool thread. Form work started from its callback
    ''' has to be marshalled to the UI thread.
    ''' </summary>
    Public timer As System.Threading.Timer

        'Complex Variables
    Public evt As ManualResetEvent


End Class

#End Region
