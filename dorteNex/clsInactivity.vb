' Gives COM clients the time since the last input, in seconds or as a time of day. It covers any
' input, keyboard only, or mouse only. Each function returns what the cInactivity member of the
' same name returns.
Imports System.Runtime.InteropServices
Imports valbeVo
Imports albeVex
Imports System.Windows.Forms

<ComClass("DCB1B9F2-F004-48bb-A734-0DD8A7499348", "07435EA7-4764-459b-BFC7-835463E57A9C", "F1ACA117-EA76-4127-9C58-1FCA9062CB06"), _
    ProgId("dorteNex.clsInactivity")> _
Public Class clsInactivity

	''' <summary>
	''' Created together with each clsInactivity, so every COM instance reads through a cInactivity
	''' of its own.
	''' </summary>
	Private m_Inactivity As New cInactivity

	Public Function LastActivitySeconds() As Integer
		Return m_Inactivity.LastActivitySeconds
	End Function

	Public Function LastActivityTime() As Date
		Return m_Inactivity.LastActivityTime
	End Function

	Public Function LastKeyboardActivitySeconds() As Integer
		Return m_Inactivity.LastKeyboardActivitySeconds
	End Function

	Public Function LastKeyboardActivityTime() As Date
		Return m_Inactivity.LastKeyboardActivityTime
	End Function

	Public Function LastMouseActivitySeconds() As Integer
		Return m_Inactivity.LastMouseActivitySeconds
	End Function

	Public Function LastMouseActivityTime() As Date
		Return m_Inactivity.LastMouseActivityTime
	End Function

End Class
