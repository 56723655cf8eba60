Imports System.IO
Imports System.Security.Cryptography
Imports System.Math
Imports System.Threading.Thread
Imports ColorButton


#Region " IRemoteInactivity "

Public Interface IRemoteInactivity
    Function LastKeyboardActivitySeconds() As Integer
    Function LastMouseActivitySeconds() As Integer
    Function LastActivitySeconds() As Integer
    Function LastKeyboardActivityTime() As DateTime
    Function LastMouseActivityTime() As DateTime
    Function LastActivityTime() As DateTime
End Interface

#End Region

#Region " IRemotePopup "

Public Interface IRemotePopup
    Function FormExists(ByVal szKey As String) As Boolean
    Function ShowMessage(ByVal szCaption As String, ByVal szAction As String, ByVal szCommand As String, ByVal szKey As String) As String
    Function ShowMessage(ByVal szCaption As String, ByVal szAction As String, ByVal szCommand As String, ByVal szKey As String, ByVal szMainCaption As String) As String
End Interface

#End Region

#Region " IRemoteScheduler "

Public Interface IRemoteScheduler
    Sub Start()
    Sub Shutdown()
    Sub ShowTools()
    Sub Refresh()
End Interface

#End Region

#Region " cTrayMessage "

''' <summary>
''' Singleton registry of the tray popups that are currently open. ShowMessage creates a cNotifier,
''' listens for its NotifyParent event and stores it, and the event handler removes the entry again,
''' so FormExists can tell whether a popup with a given key is still open.
''' </summary>
<System.Runtime.InteropServices.ComVisible(False)> Public Class cTrayMessages

    'Declare a new instance of this class
    Private Shared m_MsgRef As cTrayMessages

    'Declare a new collection of notifiers
    Private m_Notifiers As Collection

    ''' <summary>
    ''' Private so that instances can only be obtained through GetInstance.
    ''' </summary>
    Private Sub New()
    End Sub

    ''' <summary>
    ''' The first call creates the instance and its collection; later calls return that same object.
    ''' </summary>
    Public Shared Function GetInstance() As cTrayMessages
        If m_MsgRef Is Nothing Then
            m_MsgRef = New cTrayMessages
            m_MsgRef.m_Notifiers = New Collection
        End If
        Return m_MsgRef
    End Function

    ''' <summary>
    ''' Collection.Contains checks keys, so this is True only for a non-empty key stored by
    ''' ShowMessage; any exception is swallowed and reported as False.
    ''' </summary>
    Public Function FormExists(ByVal szKey As String) As Boolean
        Try
            If Not String.IsNullOrEmpty(szKey) AndAlso m_Notifiers.Contains(szKey) Then Return True
        Catch
        End Try
        Return False
    End Function

    ''' <summary>
    ''' Collection.Add throws on a duplicate key, so a repeated key is stored without one. For
    ''' example, with two popups keyed "x", the first is stored under "x" and the second unkeyed;
    ''' once the first closes, FormExists("x") returns False even though the second is still open.
    ''' </summary>
    Public Sub ShowMessage(ByVal szCaption As String, ByVal szAction As String, ByVal szCommand As String, ByVal szKey As String, ByVal szMainCaption As String)
        Dim CTrayMessage As cNotifier
        ' A new event in the non-signaled state, handed to Notify, which keeps it; nothing in this
        ' method waits on it.
        Dim oEvent As New System.Threading.ManualResetEvent(False)
#If DEBUG = False Then
        Try
#End If
        CTrayMessage = New cNotifier(szCaption, szAction, szCommand, szKey, szMainCaption)
        ' Subscribed before Notify shows the popup, so any close that follows reaches the handler
        ' that removes the entry.
        AddHandler CTrayMessage.NotifyParent, AddressOf cTrayMessage_NotifiyParent
        CTrayMessage.Notify(oEvent)
        If String.IsNullOrEmpty(szKey) OrElse m_Notifiers.Contains(szKey) Then
            m_Notifiers.Add(CTrayMessage)
        Else
            m_Notifiers.Add(CTrayMessage, szKey)
        End If
#If DEBUG = False Then
        Catch
            Trace.WriteLine("ShowMessage()")
        End Try
#End If
    End Sub

    ''' <summary>
    ''' Runs when a notifier closes: it unsubscribes from that notifier and drops its entry from the
    ''' collection.
    ''' </summary>
    Private Sub cTrayMessage_NotifiyParent(ByVal pszKey As String, ByVal cTray As cNotifier)
        Dim i As Integer
#If DEBUG = False Then
        Try
#End If
        ' the closed notifier's own entry goes, keyed or not
        RemoveHandler cTray.NotifyParent, AddressOf cTrayMessage_NotifiyParent
        ' Walks backwards because each removal shifts later indexes down; matching by reference
        ' also finds entries stored without a key.
        For i = m_Notifiers.Count To 1 Step -1
            If m_Notifiers(i) Is cTray Then m_Notifiers.Remove(i)
        Next
#If DEBUG = False Then
        Catch
            Trace.WriteLine("")
        End Try
#End If
    End Sub
End Class

''' <summary>
''' Wraps one TaskBarNotifier popup. Notify builds and shows it, and each click handler detaches all
''' three handlers, raises NotifyParent so the registry can forget this object, then disposes the
''' popup.
''' </summary>
<System.Runtime.InteropServices.ComVisible(False)> Public Class cNotifier

    Private WithEvents taskbarNotifier1 As TaskBarNotifier
    Private m_szCaption As String
    Private m_szAction As String
    Private m_szCommand As String
    Private m_szKey As String
    Private m_szMainCaption As String

    ''' <summary>
    ''' Event supplied by the caller of Notify; release builds Reset it when Notify finishes and Set
    ''' it when the text-click handler finishes.
    ''' </summary>
    Private _sos As System.Threading.ManualResetEvent
    Public Event NotifyParent(ByVal pszKey As String, ByVal oNotifier As cNotifier)

    Public Sub New(ByVal szCaption As String, ByVal szAction As String, ByVal szCommand As String, ByVal szKey As String, ByVal szMainCaption As String)
        m_szCaption = szCaption
        m_szAction = szAction
        m_szCommand = szCommand
        m_szKey = szKey
        m_szMainCaption = szMainCaption
    End Sub

    ''' <summary>
    ''' Only the command "None" makes the text non-clickable. The ByRef event is just stored, and
    ''' frmPleaseWait is made the popup's owner form.
    ''' </summary>
    Public Sub Notify(ByRef _e As System.Threading.ManualResetEvent)
        Dim frmWait As New frmPleaseWait(m_szCommand, 114)
#If DEBUG = False Then
        Try
#End If
        taskbarNotifier1 = New TaskBarNotifier
        _sos = _e
        taskbarNotifier1.SetSize(500, 114)
        taskbarNotifier1.TitleClickable = False
        If m_szCommand = "None" Then
            taskbarNotifier1.TextClickable = False
        Else
            taskbarNotifier1.TextClickable = True
        End If
        taskbarNotifier1.BorderColor = Color.FromArgb(255, 246, 195)
        taskbarNotifier1.TitleForeColor = Color.FromArgb(138, 36, 23)
        taskbarNotifier1.ContentForeColor = Color.FromArgb(138, 36, 23)
        taskbarNotifier1.CloseButtonColor = Color.FromArgb(138, 36, 23)

        taskbarNotifier1.CloseButtonVisible = True
        taskbarNotifier1.OwnerForm = frmWait
        taskbarNotifier1.Key = m_szKey
        AddHandler taskbarNotifier1.CloseButtonClick, AddressOf Notifier_CloseButtonClick
        AddHandler taskbarNotifier1.TitleClick, AddressOf Notifier_TitleClick
        AddHandler taskbarNotifier1.TextClick, AddressOf Notifier_TextClick
        taskbarNotifier1.Show(m_szCaption, m_szAction, 500, 2000, 500)
#If DEBUG = False Then
        Catch
            Trace.WriteLine("Notify()")
        Finally
            If _sos IsNot Nothing Then
                _sos.Reset()
            End If
        End Try
#End If
    End Sub

    ''' <summary>
    ''' Handlers are removed first so later clicks cannot run this again, and NotifyParent is raised
    ''' before Dispose so the registry drops this entry while the popup still exists.
    ''' </summary>
    Private Sub Notifier_CloseButtonClick(ByVal sender As Object, ByVal e As System.EventArgs)
#If DEBUG = False Then
        Try
#End If
        RemoveHandler taskbarNotifier1.CloseButtonClick, AddressOf Notifier_CloseButtonClick
        RemoveHandler taskbarNotifier1.TitleClick, AddressOf Notifier_TitleClick
        RemoveHandler taskbarNotifier1.TextClick, AddressOf Notifier_TextClick
        RaiseEvent NotifyParent(m_szKey, Me)
        taskbarNotifier1.Dispose()
#If DEBUG = False Then
        Catch
            Trace.WriteLine("Notifier_CloseButtonClick()")
        End Try
#End If
    End Sub

    ''' <summary>
    ''' Same teardown as the close button.
    ''' </summary>
    Private Sub Notifier_TitleClick(ByVal sender As Object, ByVal e As System.EventArgs)
#If DEBUG = False Then
        Try
#End If
        RemoveHandler taskbarNotifier1.TitleClick, AddressOf Notifier_TitleClick
        RemoveHandler taskbarNotifier1.CloseButtonClick, AddressOf Notifier_CloseButtonClick
        RemoveHandler taskbarNotifier1.TextClick, AddressOf Notifier_TextClick
        RaiseEvent NotifyParent(m_szKey, Me)
        taskbarNotifier1.Dispose()
#If DEBUG = False Then
        Catch
            Trace.WriteLine("Notifier_TitleClick()")
        End Try
#End If
    End Sub

    ''' <summary>
    ''' The command "logs" becomes a logs folder beside the startup folder, e.g. startup C:\App\bin
    ''' gives C:\App\logs. Process.Start then opens it, and the close handler runs the shared
    ''' teardown.
    ''' </summary>
    Private Sub Notifier_TextClick(ByVal sender As Object, ByVal e As System.EventArgs)
        Dim szCommand As String = ""
        Dim szParentDir As String = ""
#If DEBUG = False Then
        Try
#End If
        RemoveHandler taskbarNotifier1.TitleClick, AddressOf Notifier_TitleClick
        RemoveHandler taskbarNotifier1.CloseButtonClick, AddressOf Notifier_CloseButtonClick
        RemoveHandler taskbarNotifier1.TextClick, AddressOf Notifier_TextClick
        szCommand = m_szCommand
        If szCommand = "logs" Then
            szParentDir = System.IO.Directory.GetParent(Application.StartupPath).FullName
            szCommand = IO.Path.Combine(szParentDir, szCommand)
        End If
        ' Tests the stored command, not the resolved path, so "logs" still reaches Process.Start.
        If m_szCommand <> "none" Then
            Process.Start(szCommand)
        End If
        ' The handlers were already removed above; VB's RemoveHandler on a handler that is not
        ' attached does nothing, so the repeated removal there is harmless.
        Notifier_CloseButtonClick(sender, e)
#If DEBUG = False Then
        Catch
            Trace.WriteLine("Notifier_TextClick()")
        Finally
            If _sos IsNot Nothing Then
                _sos.Set()
            End If
        End Try
#End If
    End Sub

End Class

#End Region
