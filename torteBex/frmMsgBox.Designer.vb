<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
    Partial Class frmMsgBox
#Region "Windows Form Designer generated code "
    <System.Diagnostics.DebuggerStepThrough()> Protected Overloads Overrides Sub Dispose(ByVal Disposing As Boolean)
        If Disposing AndAlso components IsNot Nothing Then components.Dispose()
        MyBase.Dispose(Disposing)
    End Sub

    Private components As System.ComponentModel.IContainer
    Public ToolTip1 As System.Windows.Forms.ToolTip
    Public WithEvents picIcon As System.Windows.Forms.PictureBox
    Friend WithEvents cmd0 As ColorButton.ColorButton
    Friend WithEvents cmd1 As ColorButton.ColorButton
    Friend WithEvents cmd2 As ColorButton.ColorButton
    Friend WithEvents cmd3 As ColorButton.ColorButton
    Friend lblMessage As System.Windows.Forms.Label

    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmMsgBox))
        Me.ToolTip1 = New System.Windows.Forms.ToolTip(Me.components)
        Me.picIcon = New System.Windows.Forms.PictureBox()
        Me.cmd0 = New ColorButton.ColorButton()
        Me.cmd1 = New ColorButton.ColorButton()
        Me.cmd2 = New ColorButton.ColorButton()
        Me.cmd3 = New ColorButton.ColorButton()
        Me.lblMessage = New System.Windows.Forms.Label()
        Me.Text = "frmMsgBox"
        Me.ClientSize = New System.Drawing.Size(304, 128)
        Me.Location = New System.Drawing.Point(4, 24)
        Me.StartPosition = System.Windows.Forms.FormStartPosition.Manual
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.ControlBox = False
        Me.BackColor = System.Drawing.SystemColors.Control
        Me.MinimumSize = New System.Drawing.Size(200, 50)
        Me.MaximumSize = New System.Drawing.Size(1000, 800)
        Me.Enabled = True
        Me.KeyPreview = False
        Me.ShowInTaskbar = True
        Me.HelpButton = False
        Me.WindowState = System.Windows.Forms.FormWindowState.Normal
        Me.AcceptButton = Me.cmd0
        Me.Name = "frmMsgBox"
        Me.picIcon.ErrorImage = Nothing
        Me.picIcon.InitialImage = CType(resources.GetObject("picIcon.InitialImage"), System.Drawing.Image)
        Me.picIcon.SizeMode = System.Windows.Forms.PictureBoxSizeMode.AutoSize
        Me.picIcon.Size = New System.Drawing.Size(32, 32)
        Me.picIcon.Visible = True
        Me.picIcon.Enabled = True
        Me.picIcon.Dock = System.Windows.Forms.DockStyle.None
        Me.picIcon.Name = "picIcon"
        Me.cmd0.BackgroundImageLayout = System.Windows.Forms.ImageLayout.Tile
        Me.cmd0.Name = "cmd0"
        Me.cmd0.ForeColor = System.Drawing.Color.Black
        Me.cmd0.BackColor = System.Drawing.Color.FromARGB(224, 224, 224)
        Me.cmd0.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.cmd0.Cursor = System.Windows.Forms.Cursors.Default
        Me.cmd0.Size = New System.Drawing.Size(75, 25)
        Me.cmd0.Location = New System.Drawing.Point(80, 72)
        Me.cmd0.TabIndex = 0
        Me.cmd0.TabStop = True
        Me.cmd0.BackgroundImageLayout = System.Windows.Forms.ImageLayout.Stretch
        Me.cmd0.Enabled = True
        Me.cmd0.ButtonStyle = ColorButton.ColorButton.ButtonStyles.RoundedCorners
        Me.cmd0.BorderWidth = 10
        Me.cmd0.Visible = True
        Me.cmd0.Font = New System.Drawing.Font("Arial", 11.5!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.cmd0.Name = "cmd0"
        Me.cmd1.BackgroundImageLayout = System.Windows.Forms.ImageLayout.Tile
        Me.cmd1.Name = "cmd1"
        Me.cmd1.ForeColor = System.Drawing.Color.Black
        Me.cmd1.BackColor = System.Drawing.Color.FromARGB(224, 224, 224)
        Me.cmd1.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.cmd1.Cursor = System.Windows.Forms.Cursors.Default
        Me.cmd1.Size = New System.Drawing.Size(75, 25)
        Me.cmd1.Location = New System.Drawing.Point(160, 72)
        Me.cmd1.TabIndex = 1
        Me.cmd1.TabStop = True
        Me.cmd1.BackgroundImageLayout = System.Windows.Forms.ImageLayout.Stretch
        Me.cmd1.Enabled = True
        Me.cmd1.ButtonStyle = ColorButton.ColorButton.ButtonStyles.RoundedCorners
        Me.cmd1.BorderWidth = 10
        Me.cmd1.Visible = True
        Me.cmd1.Font = New System.Drawing.Font("Arial", 11.5!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.cmd1.Name = "cmd1"
        Me.cmd2.BackgroundImageLayout = System.Windows.Forms.ImageLayout.Tile
        Me.cmd2.Name = "cmd2"
        Me.cmd2.ForeColor = System.Drawing.Color.Black
        Me.cmd2.BackColor = System.Drawing.Color.FromARGB(224, 224, 224)
        Me.cmd2.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.cmd2.Cursor = System.Windows.Forms.Cursors.Default
        Me.cmd2.Size = New System.Drawing.Size(75, 25)
        Me.cmd2.Location = New System.Drawing.Point(240, 72)
        Me.cmd2.TabIndex = 2
        Me.cmd2.TabStop = True
        Me.cmd2.BackgroundImageLayout = System.Windows.Forms.ImageLayout.Stretch
        Me.cmd2.Enabled = True
        Me.cmd2.ButtonStyle = ColorButton.ColorButton.ButtonStyles.RoundedCorners
        Me.cmd2.BorderWidth = 10
        Me.cmd2.Visible = True
        Me.cmd2.Font = New System.Drawing.Font("Arial", 11.5!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.cmd2.Name = "cmd2"
        Me.cmd3.BackgroundImageLayout = System.Windows.Forms.ImageLayout.Tile
        Me.cmd3.Name = "cmd3"
        Me.cmd3.ForeColor = System.Drawing.Color.Black
        Me.cmd3.BackColor = System.Drawing.Color.FromARGB(224, 224, 224)
        Me.cmd3.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.cmd3.Cursor = System.Windows.Forms.Cursors.Default
        Me.cmd3.Size = New System.Drawing.Size(75, 25)
        Me.cmd3.Location = New System.Drawing.Point(320, 72)
        Me.cmd3.TabIndex = 3
        Me.cmd3.TabStop = True
        Me.cmd3.BackgroundImageLayout = System.Windows.Forms.ImageLayout.Stretch
        Me.cmd3.Enabled = True
        Me.cmd3.ButtonStyle = ColorButton.ColorButton.ButtonStyles.RoundedCorners
        Me.cmd3.BorderWidth = 10
        Me.cmd3.Visible = True
        Me.cmd3.Font = New System.Drawing.Font("Arial", 11.5!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.cmd3.Name = "cmd3"
        Me.lblMessage.Name = "lblMessage"
        Me.lblMessage.BackColor = System.Drawing.Color.Transparent
        Me.lblMessage.Text = "Message2"
        Me.lblMessage.ForeColor = System.Drawing.SystemColors.WindowText
        Me.lblMessage.Enabled = True
        Me.lblMessage.Cursor = System.Windows.Forms.Cursors.Default
        Me.lblMessage.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.lblMessage.UseMnemonic = True
        Me.lblMessage.Visible = True
        Me.lblMessage.AutoSize = True
        Me.lblMessage.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.lblMessage.TextAlign = System.Drawing.ContentAlignment.TopLeft
        Me.lblMessage.Location = New System.Drawing.Point(8, 8)
        Me.lblMessage.Size = New System.Drawing.Size(68, 14)
        Me.lblMessage.Font = New System.Drawing.Font("Arial", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Controls.Add(picIcon)
        Me.Controls.Add(lblMessage)
        Me.Controls.Add(cmd0)
        Me.Controls.Add(cmd1)
        Me.Controls.Add(cmd2)
        Me.Controls.Add(cmd3)
    End Sub
#End Region
End Class
