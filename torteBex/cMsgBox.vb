''' <summary>
''' Turns a MsgBoxStyle value into a frmMsgBox dialog by choosing an icon code, the button captions,
''' the button Escape presses and the default button index, then showing the form. The shared Msg
''' and DisplayError entry points each create a new cMsgBox, so each dialog has its own form field
''' and handler. Every pelrobexMsgBox overload ends in the six-argument one, which accepts Helpfile
''' and Context but never reads them. With nModal the form is shown with ShowDialog and the clicked
''' button's MsgBoxResult is returned. Otherwise the prompt's lines are rejoined with CR LF and the
''' form is shown modelessly, and the function returns its default value.
''' </summary>
Public Class cMsgBox

    Private WithEvents m_frmMessage As frmMsgBox
    Private WithEvents m_frmError As frmMsgBox
    Private m_sMessage As String

    Public Function pelrobexMsgBox(ByVal Prompt As String, ByRef Buttons As MsgBoxStyle, ByRef Title As String) As MsgBoxResult

        'Comment    : Displays a message in a dialog box, waits for the user to click 
        '             a button.

        Return Me.pelrobexMsgBox(Prompt, Buttons, Title, False)

    End Function

    Public Function pelrobexMsgBox(ByVal Prompt As String, ByRef Buttons As MsgBoxStyle, ByRef Title As String, ByRef nModal As Boolean) As MsgBoxResult

        'Comment    : Displays a message in a dialog box, waits for the user to 
        '             click a button.

        Return Me.pelrobexMsgBox(Prompt, Buttons, Title, "", 0, nModal)

    End Function

    Public Function pelrobexMsgBox(ByRef Prompt As String, ByRef Buttons As MsgBoxStyle, ByRef Title As String, ByRef Helpfile As String, ByRef Context As Integer, ByRef nModal As Boolean) As MsgBoxResult

        'Comment    : Displays a message in a dialog box, waits for the user to 
        '             click a button.

        Dim lIcon As Integer
        Dim sButtons() As String
        Dim bButtons() As Boolean
        Dim lDefault As Integer
        Dim colLines As New Collection
        Dim i As Integer

        ' Any error in decoding the style or setting up the form jumps straight to the line
        ' splitting and display below.
        On Error GoTo NextLine

        'Which icon to use?
        Select Case Buttons And 112
            ' Buttons And 112 keeps only the icon bits (16, 32, 48, 64); for example Question Or
            ' YesNo is 32 + 4 = 36, 36 And 112 = 32, so lIcon = 4.
            Case MsgBoxStyle.Critical
                lIcon = 1
            Case MsgBoxStyle.Exclamation
                lIcon = 2
            Case MsgBoxStyle.Information
                lIcon = 3
            Case MsgBoxStyle.Question
                lIcon = 4
            Case Else
                lIcon = -1 'no icon
        End Select

        'Which buttons to display or default button?
        Select Case Buttons And 7
            ' Buttons And 7 keeps the button-set value; 0 to 5 are named cases, while 6 and 7 fall
            ' to Case Else and get a single OK.
            Case MsgBoxStyle.OKOnly
                sButtons = Split("OK", ",")
                ' The flags say which button becomes the form's CancelButton, so Escape presses
                ' it.
                bButtons = New Boolean() {False}
                lDefault = 0
            Case MsgBoxStyle.OKCancel
                sButtons = Split("OK,Cancel", ",")
                bButtons = New Boolean() {False, True}
                ' DefaultButton2 is 256; any nonzero masked result makes IIf pick index 1,
                ' otherwise the first button is the default.
                lDefault = IIf((Buttons And MsgBoxStyle.DefaultButton2), 1, 0)
            Case MsgBoxStyle.AbortRetryIgnore
                sButtons = Split("Abort,Retry,Ignore", ",")
                bButtons = New Boolean() {False, False, False}
                ' Masking with 0 + 256 + 512 and dividing by 256 gives an index; for example
                ' DefaultButton3 (512) gives 512 / 256 = 2, the third caption.
                lDefault = (Buttons And (MsgBoxStyle.DefaultButton1 + MsgBoxStyle.DefaultButton2 + MsgBoxStyle.DefaultButton3)) / MsgBoxStyle.DefaultButton2
            Case MsgBoxStyle.YesNoCancel
                sButtons = Split("Yes,No,Cancel", ",")
                bButtons = New Boolean() {False, False, True}
                lDefault = (Buttons And (MsgBoxStyle.DefaultButton1 + MsgBoxStyle.DefaultButton2 + MsgBoxStyle.DefaultButton3)) / MsgBoxStyle.DefaultButton2
            Case MsgBoxStyle.YesNo
                sButtons = Split("Yes,No", ",")
                bButtons = New Boolean() {False, False}
                lDefault = IIf((Buttons And MsgBoxStyle.DefaultButton2), 1, 0)
            Case MsgBoxStyle.RetryCancel
                sButtons = Split("Retry,Cancel", ",")
                bButtons = New Boolean() {False, True}
                lDefault = IIf((Buttons And MsgBoxStyle.DefaultButton2), 1, 0)
            Case Else
                sButtons = Split("OK", ",")
                bButtons = New Boolean() {False}
                lDefault = 0
        End Select

        'Set defaults
        m_frmMessage = New frmMsgBox
        ' These setters only store values or set the title; the layout happens in ShowMessage, so
        ' they must be set before it is called.
        m_frmMessage.ButtonText = sButtons
        m_frmMessage.ButtonsUnload = bButtons
        m_frmMessage.ButtonDefault = lDefault
        ' A value of -1 loads no picture, because frmMsgBox loads an image only for codes above 0.
        m_frmMessage.MessageIcon = lIcon
        m_frmMessage.MessageTitle = Title
        'check overwrite default settings by the application
        If nModal Then
            ' ShowDialog blocks until the form closes, so SelectedButton then holds the
            ' MsgBoxResult parsed from the clicked caption; closing without a button leaves it 0.
            m_frmMessage.ShowMessage(Prompt, True)
            Return m_frmMessage.SelectedButton
        End If


        'Display line by line.
NextLine:
        ' Lines end at CR, and an LF right after it is dropped with the CR. So both CR LF and a
        ' bare CR split the prompt, while a bare LF stays inside a line.
        i = InStr(1, Prompt, Chr(13))

        If i = 0 Then
            'Single line,
            colLines.Add(Prompt)
        Else
            'Multiple line, split and add it.
            colLines.Add(Left$(Prompt, i - 1))

            ' Each pass cuts the taken line, its CR and an optional LF; for "a" CR LF "b", i = 2
            ' and Right$ keeps 4 - 2 - 1 = 1 character, "b".
            Do
                'Get next line
                Prompt = Right$(Prompt, Len(Prompt) - i - IIf(Mid$(Prompt, i + 1, 1) = vbLf, 1, 0))

                'Check if there is another line
                i = InStr(1, Prompt, Chr(13))

                If i = 0 Then
                    'Last line.
                    colLines.Add(Prompt)
                    Exit Do
                End If

                'Add it to the collection.
                colLines.Add(Left$(Prompt, i - 1))

            Loop

        End If

        'Pass it all to picture form.
        m_sMessage = String.Join(vbCrLf, colLines.Cast(Of String)())

        ' A modeless Show returns at once, so the function ends with no Return value.
        m_frmMessage.ShowMessage(m_sMessage)

    End Function


    ''' <summary>
    ''' Each call works on a new cMsgBox, so the form field and its event handler belong to that
    ''' dialog alone.
    ''' </summary>
    Public Shared Function Msg(ByVal Prompt As String, ByVal Buttons As MsgBoxStyle, ByVal Title As String) As MsgBoxResult

        Dim o As New cMsgBox
        Msg = o.pelrobexMsgBox(Prompt, Buttons, Title)

    End Function
    Public Shared Function Msg(ByVal Prompt As String, ByVal Buttons As MsgBoxStyle, ByVal Title As String, ByVal nModal As Boolean) As MsgBoxResult

        Dim o As New cMsgBox
        Msg = o.pelrobexMsgBox(Prompt, Buttons, Title, nModal)

    End Function

    Public Shared Function Msg(ByVal Prompt As String, ByVal Buttons As MsgBoxStyle, ByVal Title As String, ByVal Helpfile As String, ByVal Context As Integer, ByVal nModal As Boolean) As MsgBoxResult

        Dim o As New cMsgBox
        Msg = o.pelrobexMsgBox(Prompt, Buttons, Title, Helpfile, Context, nModal)

    End Function

    ''' <summary>
    ''' Without nModal the error dialog is shown modelessly.
    ''' </summary>
    Public Shared Sub DisplayError(ByRef Prompt As String)


        Dim o As New cMsgBox
        o.CustomError(Prompt)

    End Sub
    Public Shared Sub DisplayError(ByRef Prompt As String, ByVal nModal As Boolean)


        Dim o As New cMsgBox
        o.CustomError(Prompt, nModal)

    End Sub

    Private Sub CustomError(ByRef Prompt As String)

        Call Me.CustomError(Prompt, False)
    End Sub

    Private Sub CustomError(ByRef Prompt As String, ByVal nModal As Boolean)


        'Display line by line.
        m_frmError = New frmMsgBox

        'Set defaults.
        m_frmError.ButtonText = New String() {"OK"}
        ' The only button, OK, is also the CancelButton, so Escape presses it too.
        m_frmError.ButtonsUnload = New Boolean() {True}
        m_frmError.ButtonDefault = 0
        ' Icon code 1 makes frmMsgBox load the critical image.
        m_frmError.MessageIcon = 1
        m_frmError.MessageTitle = "Error"

        'check overwrite default settings by the application
        If nModal Then
            m_frmError.ShowMessage(Prompt, True)
            Exit Sub
        End If

        m_frmError.ShowMessage(Prompt)

    End Sub

    ''' <summary>
    ''' The form closes itself right after raising ButtonClicked, whether or not this handler does
    ''' anything.
    ''' </summary>
    Private Sub m_frmError_ButtonClicked(ByVal lButton As Integer) Handles m_frmError.ButtonClicked

        'don't close form.

    End Sub


    ''' <summary>
    ''' The form raises this event before closing itself, so the topmost flag is cleared while the
    ''' window still exists.
    ''' </summary>
    Private Sub m_frmMessage_ButtonClicked(ByVal lButton As Integer) Handles m_frmMessage.ButtonClicked

        'don't block event, just let it pass.
        m_frmMessage.SetTopMost = False

    End Sub


End Class
