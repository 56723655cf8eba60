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

    Private m_popup As cPopup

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
