Partial Class frmProgressBar
    Inherits System.Windows.Forms.Form

    'Form overrides dispose to clean up the component list.
    Protected Overloads Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing Then
            If Not (components Is Nothing) Then
                components.Dispose()
            End If
        End If
        MyBase.Dispose(disposing)
    End Sub
    Public WithEvents OsProgressBar1 As OSProgressBar
    Friend WithEvents PanelBar As System.Windows.Forms.Panel
    Friend WithEvents PictureBoxLeft As System.Windows.Forms.PictureBox
    Friend WithEvents textBoxBottom As System.Windows.Forms.TextBox
    Friend WithEvents textBoxTop As System.Windows.Forms.TextBox
    Friend WithEvents PanelLeft As System.Windows.Forms.Panel
    Friend WithEvents PanelRight As System.Windows.Forms.Panel
    Friend WithEvents PanelBottom As System.Windows.Forms.Panel
    Friend WithEvents PanelMain As System.Windows.Forms.Panel
    Friend WithEvents PanelTopMessage As System.Windows.Forms.Panel
    Friend WithEvents PanelBottomMessage As System.Windows.Forms.Panel
    Friend WithEvents PictureBoxRight As System.Windows.Forms.PictureBox
    Friend WithEvents ImageList1 As System.Windows.Forms.ImageList

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer
    ''' <summary>
    ''' Required method for Designer support - do not modify
    ''' the contents of this method with the code editor.
    ''' </summary>
    <System.Diagnostics.DebuggerStepThrough()>
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Dim resources As System.Resources.ResourceManager = New System.Resources.ResourceManager(GetType(frmProgressBar))
        Me.PanelBar = New System.Windows.Forms.Panel()
        Me.OsProgressBar1 = New OSProgressBar()
        Me.textBoxBottom = New System.Windows.Forms.TextBox()
        Me.textBoxTop = New System.Windows.Forms.TextBox()
        Me.PictureBoxLeft = New System.Windows.Forms.PictureBox()
        Me.PictureBoxRight = New System.Windows.Forms.PictureBox()
        Me.PanelLeft = New System.Windows.Forms.Panel()
        Me.PanelRight = New System.Windows.Forms.Panel()
        Me.PanelBottom = New System.Windows.Forms.Panel()
        Me._button1 = New System.Windows.Forms.Button()
        Me.PanelMain = New System.Windows.Forms.Panel()
        Me.PanelBottomMessage = New System.Windows.Forms.Panel()
        Me.PanelTopMessage = New System.Windows.Forms.Panel()
        Me.ImageList1 = New System.Windows.Forms.ImageList(Me.components)
        Me.PanelBar.SuspendLayout()
        Me.PanelLeft.SuspendLayout()
        Me.PanelRight.SuspendLayout()
        Me.PanelBottom.SuspendLayout()
        Me.PanelMain.SuspendLayout()
        Me.PanelBottomMessage.SuspendLayout()
        Me.PanelTopMessage.SuspendLayout()
        Me.SuspendLayout()
        '
        'PanelBar
        '
        Me.PanelBar.Controls.Add(Me.OsProgressBar1)
        Me.PanelBar.Dock = System.Windows.Forms.DockStyle.Top
        Me.PanelBar.Location = New System.Drawing.Point(5, 64)
        Me.PanelBar.Name = "PanelBar"
        Me.PanelBar.Size = New System.Drawing.Size(320, 20)
        Me.PanelBar.TabIndex = 0
        '
        'OsProgressBar1
        '
        Me.OsProgressBar1.Location = New System.Drawing.Point(0, 0)
        Me.OsProgressBar1.Name = "OsProgressBar1"
        Me.OsProgressBar1.opt_AutoProgress = True
        Me.OsProgressBar1.opt_AutoProgressSpeed = 200
        Me.OsProgressBar1.opt_ChartNumPoints = 8
        Me.OsProgressBar1.opt_ChartPulseTailLength = 2
        Me.OsProgressBar1.opt_ChartType = OSProgressBar.OSChartTypeConstants.osWAVE
        Me.OsProgressBar1.opt_ChartWaveLine1Cnt = 6
        Me.OsProgressBar1.opt_ChartWaveLine2Cnt = 6
        Me.OsProgressBar1.opt_Indicator2Color = System.Drawing.Color.Blue
        Me.OsProgressBar1.opt_IndicatorColor = System.Drawing.Color.MediumSpringGreen
        Me.OsProgressBar1.opt_Line1Color = System.Drawing.Color.Red
        Me.OsProgressBar1.opt_Line2Color = System.Drawing.Color.Blue
        Me.OsProgressBar1.opt_Line2ISShowing = True
        Me.OsProgressBar1.opt_NormalImage = CType(resources.GetObject("OsProgressBar1.opt_NormalImage"), System.Drawing.Image)
        Me.OsProgressBar1.opt_PointImage = CType(resources.GetObject("OsProgressBar1.opt_PointImage"), System.Drawing.Image)
        Me.OsProgressBar1.opt_Position = 35
        Me.OsProgressBar1.opt_ProgressBoxStyle = OSProgressBar.OSProgressBoxStyleConstants.osSOLIDSAMESIZE
        Me.OsProgressBar1.opt_ProgressStyle = OSProgressBar.OSProgressStyleConstants.osLEFTANDRIGHT
        Me.OsProgressBar1.opt_ProgressType = OSProgressBar.OSProgressTypeConstants.osLINE
        Me.OsProgressBar1.opt_ShowBorder = False
        Me.OsProgressBar1.Size = New System.Drawing.Size(320, 20)
        Me.OsProgressBar1.TabIndex = 0
        '
        'textBoxBottom
        '
        Me.textBoxBottom.BackColor = System.Drawing.SystemColors.ControlLightLight
        Me.textBoxBottom.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.textBoxBottom.Cursor = System.Windows.Forms.Cursors.Default
        Me.textBoxBottom.Dock = System.Windows.Forms.DockStyle.Fill
        Me.textBoxBottom.Font = New System.Drawing.Font("Arial Unicode MS", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.textBoxBottom.Location = New System.Drawing.Point(0, 5)
        Me.textBoxBottom.Multiline = True
        Me.textBoxBottom.Name = "textBoxBottom"
        Me.textBoxBottom.ReadOnly = True
        Me.textBoxBottom.Size = New System.Drawing.Size(320, 46)
        Me.textBoxBottom.TabIndex = 2
        Me.textBoxBottom.Text = "Line 1" & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & "Line 2" & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & "Line 3"
        Me.textBoxBottom.TextAlign = System.Windows.Forms.HorizontalAlignment.Center
        '
        'textBoxTop
        '
        Me.textBoxTop.BackColor = System.Drawing.SystemColors.ControlLightLight
        Me.textBoxTop.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.textBoxTop.Cursor = System.Windows.Forms.Cursors.Default
        Me.textBoxTop.Dock = System.Windows.Forms.DockStyle.Fill
        Me.textBoxTop.Font = New System.Drawing.Font("Arial Unicode MS", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.textBoxTop.Location = New System.Drawing.Point(0, 0)
        Me.textBoxTop.Multiline = True
        Me.textBoxTop.Name = "textBoxTop"
        Me.textBoxTop.ReadOnly = True
        Me.textBoxTop.Size = New System.Drawing.Size(320, 54)
        Me.textBoxTop.TabIndex = 3
        Me.textBoxTop.Text = "Line 1" & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & "Line 2" & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & "Line 3"
        Me.textBoxTop.TextAlign = System.Windows.Forms.HorizontalAlignment.Center
        '
        'PictureBoxLeft
        '
        Me.PictureBoxLeft.Dock = System.Windows.Forms.DockStyle.Fill
        Me.PictureBoxLeft.Location = New System.Drawing.Point(0, 0)
        Me.PictureBoxLeft.Name = "PictureBoxLeft"
        Me.PictureBoxLeft.Size = New System.Drawing.Size(136, 140)
        Me.PictureBoxLeft.SizeMode = System.Windows.Forms.PictureBoxSizeMode.CenterImage
        Me.PictureBoxLeft.TabIndex = 4
        Me.PictureBoxLeft.TabStop = False
        '
        'PictureBoxRight
        '
        Me.PictureBoxRight.Dock = System.Windows.Forms.DockStyle.Fill
        Me.PictureBoxRight.Location = New System.Drawing.Point(5, 0)
        Me.PictureBoxRight.Name = "PictureBoxRight"
        Me.PictureBoxRight.Size = New System.Drawing.Size(135, 140)
        Me.PictureBoxRight.TabIndex = 5
        Me.PictureBoxRight.TabStop = False
        '
        'PanelLeft
        '
        Me.PanelLeft.Controls.Add(Me.PictureBoxLeft)
        Me.PanelLeft.Dock = System.Windows.Forms.DockStyle.Left
        Me.PanelLeft.DockPadding.Right = 4
        Me.PanelLeft.Location = New System.Drawing.Point(0, 0)
        Me.PanelLeft.Name = "PanelLeft"
        Me.PanelLeft.Size = New System.Drawing.Size(140, 140)
        Me.PanelLeft.TabIndex = 6
        '
        'PanelRight
        '
        Me.PanelRight.Controls.Add(Me.PictureBoxRight)
        Me.PanelRight.Dock = System.Windows.Forms.DockStyle.Right
        Me.PanelRight.DockPadding.Left = 5
        Me.PanelRight.Location = New System.Drawing.Point(470, 0)
        Me.PanelRight.Name = "PanelRight"
        Me.PanelRight.Size = New System.Drawing.Size(140, 140)
        Me.PanelRight.TabIndex = 7
        '
        'PanelBottom
        '
        Me.PanelBottom.Controls.Add(Me._button1)
        Me.PanelBottom.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.PanelBottom.Location = New System.Drawing.Point(0, 140)
        Me.PanelBottom.Name = "PanelBottom"
        Me.PanelBottom.Size = New System.Drawing.Size(610, 40)
        Me.PanelBottom.TabIndex = 8
        '
        '_button1
        '
        Me._button1.Anchor = System.Windows.Forms.AnchorStyles.None
        Me._button1.BackColor = System.Drawing.SystemColors.Control
        Me._button1.Enabled = False
        Me._button1.Location = New System.Drawing.Point(224, 8)
        Me._button1.Name = "_button1"
        Me._button1.Size = New System.Drawing.Size(168, 24)
        Me._button1.TabIndex = 0
        '
        'PanelMain
        '
        Me.PanelMain.Controls.Add(Me.PanelBottomMessage)
        Me.PanelMain.Controls.Add(Me.PanelBar)
        Me.PanelMain.Controls.Add(Me.PanelTopMessage)
        Me.PanelMain.Dock = System.Windows.Forms.DockStyle.Fill
        Me.PanelMain.DockPadding.All = 5
        Me.PanelMain.Location = New System.Drawing.Point(140, 0)
        Me.PanelMain.Name = "PanelMain"
        Me.PanelMain.Size = New System.Drawing.Size(330, 140)
        Me.PanelMain.TabIndex = 9
        '
        'PanelBottomMessage
        '
        Me.PanelBottomMessage.Controls.Add(Me.textBoxBottom)
        Me.PanelBottomMessage.Dock = System.Windows.Forms.DockStyle.Fill
        Me.PanelBottomMessage.DockPadding.Top = 5
        Me.PanelBottomMessage.Location = New System.Drawing.Point(5, 84)
        Me.PanelBottomMessage.Name = "PanelBottomMessage"
        Me.PanelBottomMessage.Size = New System.Drawing.Size(320, 51)
        Me.PanelBottomMessage.TabIndex = 5
        '
        'PanelTopMessage
        '
        Me.PanelTopMessage.Controls.Add(Me.textBoxTop)
        Me.PanelTopMessage.Dock = System.Windows.Forms.DockStyle.Top
        Me.PanelTopMessage.DockPadding.Bottom = 5
        Me.PanelTopMessage.Location = New System.Drawing.Point(5, 5)
        Me.PanelTopMessage.Name = "PanelTopMessage"
        Me.PanelTopMessage.Size = New System.Drawing.Size(320, 59)
        Me.PanelTopMessage.TabIndex = 4
        '
        'ImageList1
        '
        Me.ImageList1.ColorDepth = System.Windows.Forms.ColorDepth.Depth32Bit
        Me.ImageList1.ImageSize = New System.Drawing.Size(140, 140)
        Me.ImageList1.ImageStream = CType(resources.GetObject("ImageList1.ImageStream"), System.Windows.Forms.ImageListStreamer)
        Me.ImageList1.TransparentColor = System.Drawing.Color.Transparent
        '
        'frmProgressBar
        '
        Me.AutoScaleBaseSize = New System.Drawing.Size(5, 13)
        Me.BackColor = System.Drawing.SystemColors.ControlLightLight
        Me.ClientSize = New System.Drawing.Size(610, 180)
        Me.ControlBox = False
        Me.Controls.Add(Me.PanelMain)
        Me.Controls.Add(Me.PanelRight)
        Me.Controls.Add(Me.PanelLeft)
        Me.Controls.Add(Me.PanelBottom)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "frmProgressBar"
        Me.ShowInTaskbar = False
        Me.SizeGripStyle = System.Windows.Forms.SizeGripStyle.Hide
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.PanelBar.ResumeLayout(False)
        Me.PanelLeft.ResumeLayout(False)
        Me.PanelRight.ResumeLayout(False)
        Me.PanelBottom.ResumeLayout(False)
        Me.PanelMain.ResumeLayout(False)
        Me.PanelBottomMessage.ResumeLayout(False)
        Me.PanelTopMessage.ResumeLayout(False)
        Me.ResumeLayout(False)

    End Sub
End Class
