''' <summary>
''' One instance per dialog. ShowMessage sizes and places the label, icon and captioned buttons, then
''' shows the form.
''' </summary>
Friend Class frmMsgBox
    Inherits System.Windows.Forms.Form

    'Each button will be held in this array.

    Public cmdButton As System.Collections.ArrayList

    Private m_sButtonText() As String
    Private m_bButtonsUnload() As Boolean
    Private m_lSelectedButton As Integer
    Private m_lIcon As Integer

    Private Const MSG_GAP As Integer = 8
    Private Const MSG_GAP_ICON As Integer = 9
    Private Const LEFT_MARGIN As Integer = 4
    Private Const BUTTON_GAP As Integer = 7
    Private Const LABEL_GAP As Integer = 15
    Private Const LABEL_NORMAL_GAP As Integer = 9

    Private Const MIN_WIDTH As Integer = 300
    Private Const MAX_WIDTH As Integer = 700
    Private Const MAX_HEIGHT As Integer = 550

    Private Const RES_CRITICAL As String = "error.png"
    Private Const RES_QUESTION As String = "help.png"
    Private Const RES_EXCLAMATION As String = "warning.png"
    Private Const RES_INFORMATION As String = "about.png"

    Private Const SM_CYCAPTION As Int32 = 4
    Private Const SM_CXBORDER As Int32 = 5
    Private Const SM_CYBORDER As Int32 = 6
    Private Const SM_CXDLGFRAME As Int32 = 7

    Private Const SM_CYDLGFRAME As Int32 = 8
    Private Const SM_CXFULLSCREEN As Int32 = 16
    Private Const SM_CYFULLSCREEN As Int32 = 17

    Private Const SWP_NOMOVE As Int32 = &H2
    Private Const SWP_NOSIZE As Int32 = &H1
    ''' <summary>
    ''' With NOMOVE and NOSIZE set (value 3), SetWindowPos ignores x, y, cx and cy and only changes
    ''' Z-order.
    ''' </summary>
    Private Const FLAGS As Int32 = SWP_NOMOVE Or SWP_NOSIZE
    Private Const HWND_TOPMOST As Int32 = -1
    Private Const HWND_NOTOPMOST As Int32 = -2
    Public Declare Auto Function GetSystemMetrics Lib "user32" (ByVal nIndex As Int32) As Int32

    Public Declare Auto Function SetWindowPos Lib "user32" (ByVal hwnd As IntPtr, ByVal hWndInsertAfter As Int32, ByVal x As Int32, ByVal y As Int32, ByVal cx As Int32, ByVal cy As Int32, ByVal wFlags As Int32) As Int32

    Public Sub New()
        MyBase.New()
        InitializeComponent()

        ' The order of Add sets each button's index. It must match the digit in the button's name,
        ' which cmdButton_ClickEvent reads back.
        cmdButton = New System.Collections.ArrayList
        cmdButton.Add(cmd0)
        cmdButton.Add(cmd1)
        cmdButton.Add(cmd2)
        cmdButton.Add(cmd3)
    End Sub

#Region "Upgrade Support"
    Private Shared m_vb6FormDefInstance As frmMsgBox
    Private Shared m_InitializingDefInstance As Boolean
    Public Shared Property DefInstance() As frmMsgBox
        Get
            If m_vb6FormDefInstance Is Nothing OrElse m_vb6FormDefInstance.IsDisposed Then
                m_InitializingDefInstance = True
                m_vb6FormDefInstance = New frmMsgBox
                m_InitializingDefInstance = False
            End If
            DefInstance = m_vb6FormDefInstance
        End Get
        Set(ByVal Value As frmMsgBox)
            m_vb6FormDefInstance = Value
        End Set
    End Property
#End Region

    Public Event ButtonClicked(ByVal lButton As Integer) ' Define the event.

    ''' <summary>
    ''' Values 1 to 4 pick an image. Above 4 the path stays Nothing, File.Exists returns False and
    ''' the icon is hidden.
    ''' </summary>
    Public WriteOnly Property MessageIcon() As Integer
        Set(ByVal lIcon As Integer)
            m_lIcon = lIcon
        End Set
    End Property

    Public WriteOnly Property MessageTitle() As String
        Set(ByVal sTitle As String)
            Me.Text = sTitle
        End Set
    End Property

    Public WriteOnly Property ButtonText() As String()
        Set(ByVal sButtonText() As String)
            m_sButtonText = sButtonText
        End Set
    End Property

    Public WriteOnly Property ButtonsUnload() As Boolean()
        Set(ByVal bButtonsUnload() As Boolean)
            m_bButtonsUnload = bButtonsUnload
        End Set
    End Property

    Public WriteOnly Property SetTopMost() As Boolean
        Set(ByVal bTopMost As Boolean)

            If bTopMost Then
                ' Reading Handle creates the window handle if the form has not been shown yet.
                SetWindowPos(Me.Handle, HWND_TOPMOST, -1, -1, -1, -1, FLAGS)
            Else
                SetWindowPos(Me.Handle, HWND_NOTOPMOST, 0, 0, 0, 0, FLAGS)
            End If

        End Set
    End Property

    Public WriteOnly Property ButtonDefault() As Integer
        Set(ByVal lData As Integer)

            ' Sets the default button.

            Dim lIndex As Integer

            Me.AcceptButton = Nothing
            For lIndex = 0 To Me.cmdButton.Count - 1
                ' Only the button whose index equals lData is flagged and takes the focus, so Enter
                ' presses it. A value outside 0 to 3 flags none.
                If lIndex = lData Then
                    Me.AcceptButton = CType(Me.cmdButton(lIndex), ColorButton.ColorButton)
                    Me.ActiveControl = Me.cmdButton(lIndex)
                End If
            Next

        End Set
    End Property

    ''' <summary>
    ''' The MsgBoxResult of the clicked button's caption.
    ''' </summary>
    Public ReadOnly Property SelectedButton() As Integer
        Get
            SelectedButton = m_lSelectedButton
        End Get
    End Property


    Public Sub ShowMessage(ByVal sMessage As String)

        Call Me.ShowMessage(sMessage, False)

    End Sub

    Public Sub ShowMessage(ByVal sMessage As String, ByVal nModal As Boolean)

        ' Shows a message.

        ' Variables.
        Dim lMargin As Integer
        Dim lHButtons As Integer
        Dim lIndex As Integer
        Dim lWidth As Integer
        Dim lTop As Integer
        Dim lHeight As Integer
        Dim sImage As String
        Dim lHresolution As Integer = Screen.PrimaryScreen.Bounds.Width
        Dim lVresolution As Integer = Screen.PrimaryScreen.Bounds.Height
        Dim EstimatedMsgHeight As Integer
        lMargin = Me.picIcon.Width
        ' All buttons are taken to be as wide as cmd0. At 75, the three-button minimum is 3*75 +
        ' 2*7 + 4 + 2*8 = 259, below MIN_WIDTH.
        lHButtons = CType(Me.cmdButton(0), ColorButton.ColorButton).Width
        'if message is more short then MIN_WIDTH (three buttons)
        Dim lHButtonsMIN As Integer = 3 * lHButtons + 2 * BUTTON_GAP + LEFT_MARGIN + 2 * MSG_GAP
        ' Make the label big enough to hold it.
        Me.lblMessage.Text = sMessage
        lHeight = Me.lblMessage.Top + Me.lblMessage.Height + MSG_GAP + LABEL_NORMAL_GAP
        lIndex = GetSystemMetrics(SM_CYCAPTION)
        ' This value, not lHeight, sets the window height. It is taken before wrapping; below,
        ' it grows to hold the row of buttons if that is lower.
        EstimatedMsgHeight = lIndex + MSG_GAP * 2 + lHeight + LABEL_GAP + CType(Me.cmdButton(0), ColorButton.ColorButton).Height


        ' A MaximumSize height of 0 leaves height unbounded, so the AutoSize label wraps at 700 -
        ' 2*8 = 684 pixels and grows downward.
        If Me.lblMessage.Width > MAX_WIDTH - 2 * MSG_GAP Then

            Me.lblMessage.MaximumSize = New Size(MAX_WIDTH - 2 * MSG_GAP, 0)
            Me.lblMessage.Width = MAX_WIDTH - 2 * MSG_GAP

            ' Size calculations.
            lHeight = Me.lblMessage.Top + Me.lblMessage.Height + MSG_GAP + LABEL_NORMAL_GAP

            If lHeight > MAX_HEIGHT - 2 * MSG_GAP Then
                Me.lblMessage.Height = MAX_HEIGHT - 2 * MSG_GAP - LABEL_NORMAL_GAP - Me.lblMessage.Top
            Else
                Me.lblMessage.Height = Me.lblMessage.Height + LABEL_NORMAL_GAP
            End If
        End If


        ' Find the width.
        lWidth = lMargin + Me.lblMessage.Width + 2 * MSG_GAP

        If lWidth < MIN_WIDTH Then lWidth = MIN_WIDTH

        ' With the designer sizes, 259 is below 300, so MIN_WIDTH decides. MAX_WIDTH is applied
        ' only in the Else branch.
        If lWidth < lHButtonsMIN Then
            lWidth = lHButtonsMIN
        Else
            If lWidth > MAX_WIDTH Then lWidth = MAX_WIDTH

        End If

        ' Picture.
        If m_lIcon > 0 Then

            ' Set the picture.

            Select Case m_lIcon
                Case 1 ' Critical
                    sImage = System.IO.Path.Combine(System.Environment.CurrentDirectory, "images\" & RES_CRITICAL)
                Case 2 ' Exclamation
                    sImage = System.IO.Path.Combine(System.Environment.CurrentDirectory, "images\" & RES_EXCLAMATION)
                Case 3 ' Information
                    sImage = System.IO.Path.Combine(System.Environment.CurrentDirectory, "images\" & RES_INFORMATION)
                Case 4 ' Question
                    sImage = System.IO.Path.Combine(System.Environment.CurrentDirectory, "images\" & RES_QUESTION)
            End Select

            ' Images are looked up under the current working directory. A missing file hides the
            ' icon and moves the label to the left gap.
            If (System.IO.File.Exists(sImage)) Then

                picIcon.ImageLocation = sImage
                ' The label starts right of the icon, as the width above allows for.
                lblMessage.Left = lMargin + MSG_GAP

            Else

                picIcon.Visible = False
                lMargin = MSG_GAP

                lblMessage.Left = lMargin
            End If

            'Set icon height
            Me.picIcon.Top = lIndex + MSG_GAP_ICON
            ' lIndex still holds the caption height from GetSystemMetrics.
            Me.lblMessage.Top = lIndex + MSG_GAP

        Else
            'No icon
            Me.picIcon.Visible = False
            lMargin = MSG_GAP

            Me.lblMessage.Left = lMargin
            Me.lblMessage.Top = lIndex + MSG_GAP
        End If

        ' Buttons, below the icon and below the label's last line.
        lTop = Math.Max(picIcon.Top + picIcon.Height, lblMessage.Top + lblMessage.Height) + 2 * MSG_GAP

        If lTop = 0 Then lTop = 2 * MSG_GAP + 2 * BUTTON_GAP

        ' Centres the buttons that have a caption. Three are 3*75 + 2*7 = 239 wide, so for lWidth
        ' 300 they start at (300 - 239) / 2 = 30.5, rounded to 30 on assignment. A negative start
        ' is replaced with lMargin.
        lIndex = (lWidth - (lHButtons * (m_sButtonText.Length) + BUTTON_GAP * (m_sButtonText.Length - 1))) / 2

        lIndex = IIf(lIndex < 0, lMargin, lIndex)

        For Each oButton As ColorButton.ColorButton In cmdButton

            ' Only the buttons cMsgBox gave a caption are shown. One flagged in ButtonsUnload is
            ' also the form's CancelButton, so Escape presses it.
            oButton.Visible = cmdButton.IndexOf(oButton) < m_sButtonText.Length
            If cmdButton.IndexOf(oButton) >= m_sButtonText.Length Then Continue For
            oButton.Text = m_sButtonText(cmdButton.IndexOf(oButton))
            If m_bButtonsUnload(cmdButton.IndexOf(oButton)) Then Me.CancelButton = oButton
            oButton.BorderWidth = 2
            oButton.Left = lIndex
            oButton.Top = IIf(lTop < 0, 20, lTop)
            oButton.BackColor = SystemColors.Control
            oButton.ForeColor = SystemColors.ControlText
            lIndex = lIndex + lHButtons + BUTTON_GAP
        Next
        ' lIndex now holds the right edge of the last button, so the caption height is read again.
        lHeight = GetSystemMetrics(SM_CYCAPTION) + MSG_GAP * 2 + lHeight + LABEL_GAP + cmd0.Height
        ' Now size.
        If lHeight > MAX_HEIGHT Then
            Me.lblMessage.Height = Me.lblMessage.Height - (lHeight - MAX_HEIGHT)
            lHeight = MAX_HEIGHT
        End If

        EstimatedMsgHeight = Math.Max(EstimatedMsgHeight, lTop + cmd0.Height + MSG_GAP + Me.Height - Me.ClientSize.Height)
        If EstimatedMsgHeight > MAX_HEIGHT Then
            EstimatedMsgHeight = MAX_HEIGHT
        End If
        ' Centres on the primary screen's full bounds. At 1920 wide and lWidth 300, the left edge
        ' is (1920 - 300) \ 2 = 810.
        Me.SetBounds((lHresolution - lWidth) \ 2, (lVresolution - EstimatedMsgHeight) \ 2, lWidth, EstimatedMsgHeight)

        If nModal Then
            Me.ShowDialog()
        Else
            Me.Show()
        End If

    End Sub

    Private Sub cmdButton_ClickEvent(ByVal eventSender As System.Object, _
         ByVal eventArgs As System.EventArgs) Handles cmd0.Click, cmd1.Click, cmd2.Click, cmd3.Click

        ' The caption names the MsgBoxResult ("OK" is Ok, so case is ignored).
        m_lSelectedButton = [Enum].Parse(GetType(MsgBoxResult), CType(eventSender, ColorButton.ColorButton).Text, True)

        ' Mid from the fourth character turns "cmd2" into 2, so renaming a button breaks its
        ' index.
        RaiseEvent ButtonClicked(CInt(Mid(CType(eventSender, ColorButton.ColorButton).Name, 4)))

        ' Raising the event first lets handlers use the still-open form. After ShowDialog, Close
        ' only hides the form, so SelectedButton stays readable.
        Me.Close()
    End Sub
End Class
