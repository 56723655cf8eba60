''' <summary>
''' A small borderless window at the lower right of the screen's working area. Show slides it up
''' over msToShow, keeps it for msToStay, slides it down over msToHide and closes it. A click on
''' the title or the text, where clickable, or on the close button raises its event.
''' </summary>
<System.Runtime.InteropServices.ComVisible(False)> Public Class TaskBarNotifier
    Inherits Form

    Private Enum TaskbarStates
        Hidden
        Appearing
        Visible
        Disappearing
    End Enum

    ''' <summary>
    ''' The interval between ticks. Phases are measured by the stopwatch, so a late timer makes the
    ''' motion coarser but not longer.
    ''' </summary>
    Private Const TIMER_STEP As Integer = 10

    Private WithEvents m_Timer As New Timer
    Private WithEvents m_lblTitle As New Label
    Private WithEvents m_lblContent As New Label
    Private WithEvents m_lblClose As New Label
    ''' <summary>
    ''' A small state machine. The stopwatch is restarted at each phase change, so
    ''' ElapsedMilliseconds always counts from the start of the current phase.
    ''' </summary>
    Private m_State As TaskbarStates = TaskbarStates.Hidden
    Private m_swState As New Stopwatch
    Private m_nTimeToShow As Integer
    Private m_nTimeToStay As Integer
    Private m_nTimeToHide As Integer
    Private m_bTitleClickable As Boolean
    Private m_bTextClickable As Boolean

    ''' <summary>
    ''' Both are public fields that other code sets. Key is not read anywhere in this class.
    ''' </summary>
    Public OwnerForm As Form
    Public Key As String

    Public Event CloseButtonClick As EventHandler
    Public Event TitleClick As EventHandler
    Public Event TextClick As EventHandler

    Public Sub New()
        Me.FormBorderStyle = FormBorderStyle.None
        Me.StartPosition = FormStartPosition.Manual
        Me.ShowInTaskbar = False
        Me.TopMost = True
        Me.BackColor = Color.FromArgb(255, 251, 230)
        m_lblClose.Text = "X"
        m_lblClose.AutoSize = True
        m_lblClose.Font = New Font(Me.Font, FontStyle.Bold)
        m_lblTitle.Font = New Font(Me.Font, FontStyle.Bold)
        m_lblTitle.AutoEllipsis = True
        m_lblContent.AutoEllipsis = True
        Me.Controls.AddRange(New Control() {m_lblClose, m_lblTitle, m_lblContent})
        ' Sets the default 200 by 100 size and lays out the labels for it.
        SetSize(200, 100)
    End Sub

    ''' <summary>
    ''' Returning True lets the window appear without taking focus from the window the user is
    ''' working in.
    ''' </summary>
    Protected Overrides ReadOnly Property ShowWithoutActivation() As Boolean
        Get
            Return True
        End Get
    End Property

#Region "Properties"

    Public Property TitleClickable() As Boolean
        Get
            Return m_bTitleClickable
        End Get
        Set(ByVal Value As Boolean)
            m_bTitleClickable = Value
            m_lblTitle.Cursor = If(Value, Cursors.Hand, Cursors.Default)
        End Set
    End Property

    Public Property TextClickable() As Boolean
        Get
            Return m_bTextClickable
        End Get
        Set(ByVal Value As Boolean)
            m_bTextClickable = Value
            m_lblContent.Cursor = If(Value, Cursors.Hand, Cursors.Default)
            ' A new font is built from the current one with only the style swapped: Underline when
            ' clickable, Regular otherwise.
            m_lblContent.Font = New Font(m_lblContent.Font, If(Value, FontStyle.Underline, FontStyle.Regular))
        End Set
    End Property

    ''' <summary>
    ''' Used only by OnPaint for the border.
    ''' </summary>
    Public Property BorderColor() As Color = Color.Gray

    Public Property TitleForeColor() As Color
        Get
            Return m_lblTitle.ForeColor
        End Get
        Set(ByVal Value As Color)
            m_lblTitle.ForeColor = Value
        End Set
    End Property

    Public Property ContentForeColor() As Color
        Get
            Return m_lblContent.ForeColor
        End Get
        Set(ByVal Value As Color)
            m_lblContent.ForeColor = Value
        End Set
    End Property

    Public Property CloseButtonColor() As Color
        Get
            Return m_lblClose.ForeColor
        End Get
        Set(ByVal Value As Color)
            m_lblClose.ForeColor = Value
        End Set
    End Property

    Public Property CloseButtonVisible() As Boolean
        Get
            Return m_lblClose.Visible
        End Get
        Set(ByVal Value As Boolean)
            m_lblClose.Visible = Value
        End Set
    End Property

#End Region

#Region "Methods"

    Public Sub SetSize(ByVal nWidth As Integer, ByVal nHeight As Integer)
        Me.Size = New Size(nWidth, nHeight)
        ' Worked example at width 200 and height 100: the X sits at x=180, the title spans x 10 to
        ' 170, and the content is 180 by 58 starting at y=32.
        m_lblClose.Location = New Point(nWidth - 20, 6)
        m_lblTitle.SetBounds(10, 6, nWidth - 40, 20)
        m_lblContent.SetBounds(10, 32, nWidth - 20, nHeight - 42)
    End Sub

    ''' <summary>
    ''' Shows the window: it appears over nTimeToShow ms, stays nTimeToStay ms and hides over
    ''' nTimeToHide ms, then closes itself.
    ''' </summary>
    Public Overloads Sub Show(ByVal szTitle As String, ByVal szContent As String, ByVal nTimeToShow As Integer, ByVal nTimeToStay As Integer, ByVal nTimeToHide As Integer)
        Dim rcWork As Rectangle = Screen.PrimaryScreen.WorkingArea

        m_lblTitle.Text = szTitle
        m_lblContent.Text = szContent
        ' Clamped to at least 1 because the tick divides by these times. The stay time is only
        ' compared, so it is not clamped.
        m_nTimeToShow = Math.Max(1, nTimeToShow)
        m_nTimeToStay = nTimeToStay
        m_nTimeToHide = Math.Max(1, nTimeToHide)
        ' Restarted before the timer starts, so the Appearing phase counts from this call.
        m_swState.Restart()
        ' The window starts just below the working area, one pixel in from its right edge. It is
        ' out of sight until the first tick moves it.
        Me.Location = New Point(rcWork.Right - Me.Width - 1, rcWork.Bottom)
        m_State = TaskbarStates.Appearing
        m_Timer.Interval = TIMER_STEP
        m_Timer.Start()
        ' Plain Form.Show runs after the state and timer are set.
        MyBase.Show()
    End Sub

#End Region

#Region "Events"

    ''' <summary>
    ''' Each phase is timed by the clock, not by the count of ticks.
    ''' </summary>
    Private Sub m_Timer_Tick(ByVal sender As Object, ByVal e As EventArgs) Handles m_Timer.Tick
        ' The bottom edge is read on every tick, so the window follows a working area that changes
        ' while it is shown.
        Dim nBottom As Integer = Screen.PrimaryScreen.WorkingArea.Bottom
        Dim nElapsed As Long = m_swState.ElapsedMilliseconds

        Select Case m_State
            Case TaskbarStates.Appearing
                ' Worked example with height 100 and 500 ms to show: at 250 ms the rise is
                ' CInt(0.5 × 101) = 50 (half rounds to even), and from 500 ms on it is capped at
                ' 101. The window's top then rests one pixel above its full height.
                Me.Top = nBottom - CInt(Math.Min(1, nElapsed / m_nTimeToShow) * (Me.Height + 1))
                ' Moving to Visible restarts the stopwatch, so the stay is measured from the
                ' moment the window is fully up.
                If nElapsed >= m_nTimeToShow Then NextState(TaskbarStates.Visible)
            Case TaskbarStates.Visible
                If nElapsed >= m_nTimeToStay Then NextState(TaskbarStates.Disappearing)
            Case TaskbarStates.Disappearing
                ' The mirror of Appearing: it starts at the risen position and ends at the bottom
                ' edge, fully out of view.
                Me.Top = nBottom - Me.Height - 1 + CInt(Math.Min(1, nElapsed / m_nTimeToHide) * (Me.Height + 1))
                If nElapsed >= m_nTimeToHide Then
                    ' closed by itself: the owner learns it as a close
                    m_Timer.Stop()
                    m_State = TaskbarStates.Hidden
                    MyBase.Hide()
                    RaiseEvent CloseButtonClick(Me, EventArgs.Empty)
                End If
        End Select
    End Sub

    Private Sub NextState(ByVal State As TaskbarStates)
        m_State = State
        m_swState.Restart()
    End Sub

    Private Sub m_lblClose_Click(ByVal sender As Object, ByVal e As EventArgs) Handles m_lblClose.Click
        ' The timer is stopped first so a tick cannot move the window or raise the close event a
        ' second time.
        m_Timer.Stop()
        m_State = TaskbarStates.Hidden
        MyBase.Hide()
        RaiseEvent CloseButtonClick(Me, e)
    End Sub

    Private Sub m_lblTitle_Click(ByVal sender As Object, ByVal e As EventArgs) Handles m_lblTitle.Click
        If m_bTitleClickable Then RaiseEvent TitleClick(Me, e)
    End Sub

    ''' <summary>
    ''' OwnerForm, if set, is shown in the window's place while the click's handlers run.
    ''' </summary>
    Private Sub m_lblContent_Click(ByVal sender As Object, ByVal e As EventArgs) Handles m_lblContent.Click
        If Not m_bTextClickable Then Return
        ' The timer is not restarted here. After a text click the window stays where it is, with
        ' no further sliding or timed close from this class.
        m_Timer.Stop()
        If OwnerForm IsNot Nothing Then
            ' The owner takes the window's place. Refresh paints it at once, before handlers that
            ' block the UI thread run.
            OwnerForm.Location = Me.Location
            OwnerForm.Show()
            OwnerForm.Refresh()
        End If
        RaiseEvent TextClick(Me, e)
        ' The owner is closed only after every TextClick handler has returned.
        If OwnerForm IsNot Nothing Then OwnerForm.Close()
    End Sub

    Protected Overrides Sub OnPaint(ByVal e As PaintEventArgs)
        MyBase.OnPaint(e)
        Using pen As New Pen(BorderColor, 2)
            ' A 2-pixel pen on a rectangle inset by one pixel keeps the whole stroke inside the
            ' window.
            e.Graphics.DrawRectangle(pen, 1, 1, Me.Width - 2, Me.Height - 2)
        End Using
    End Sub

    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        ' The timer belongs to this form and is disposed with it.
        If disposing Then m_Timer.Dispose()
        MyBase.Dispose(disposing)
    End Sub

#End Region

End Class
