<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()>
Partial Class WaterfallChart
    Inherits System.Windows.Forms.UserControl

    'UserControl overrides Dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()>
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        Try
            If disposing AndAlso components IsNot Nothing Then
                components.Dispose()
            End If
        Finally
            MyBase.Dispose(disposing)
        End Try
    End Sub

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()>
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Dim ChartArea1 As System.Windows.Forms.DataVisualization.Charting.ChartArea = New System.Windows.Forms.DataVisualization.Charting.ChartArea()
        Dim Legend1 As System.Windows.Forms.DataVisualization.Charting.Legend = New System.Windows.Forms.DataVisualization.Charting.Legend()
        Dim Series1 As System.Windows.Forms.DataVisualization.Charting.Series = New System.Windows.Forms.DataVisualization.Charting.Series()
        Dim DataPoint1 As System.Windows.Forms.DataVisualization.Charting.DataPoint = New System.Windows.Forms.DataVisualization.Charting.DataPoint(1.0R, 2.0R)
        Dim DataPoint2 As System.Windows.Forms.DataVisualization.Charting.DataPoint = New System.Windows.Forms.DataVisualization.Charting.DataPoint(2.0R, 4.0R)
        Dim DataPoint3 As System.Windows.Forms.DataVisualization.Charting.DataPoint = New System.Windows.Forms.DataVisualization.Charting.DataPoint(3.0R, 4.0R)
        Dim DataPoint4 As System.Windows.Forms.DataVisualization.Charting.DataPoint = New System.Windows.Forms.DataVisualization.Charting.DataPoint(4.0R, 5.0R)
        Dim DataPoint5 As System.Windows.Forms.DataVisualization.Charting.DataPoint = New System.Windows.Forms.DataVisualization.Charting.DataPoint(5.0R, 6.0R)
        Dim Series2 As System.Windows.Forms.DataVisualization.Charting.Series = New System.Windows.Forms.DataVisualization.Charting.Series()
        Dim Series3 As System.Windows.Forms.DataVisualization.Charting.Series = New System.Windows.Forms.DataVisualization.Charting.Series()
        Dim Series4 As System.Windows.Forms.DataVisualization.Charting.Series = New System.Windows.Forms.DataVisualization.Charting.Series()
        Dim Series5 As System.Windows.Forms.DataVisualization.Charting.Series = New System.Windows.Forms.DataVisualization.Charting.Series()
        Dim Series6 As System.Windows.Forms.DataVisualization.Charting.Series = New System.Windows.Forms.DataVisualization.Charting.Series()
        Me.SaveImageFileDialog = New System.Windows.Forms.SaveFileDialog()
        Me.RotationControlsToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.HideLegendToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripSeparator1 = New System.Windows.Forms.ToolStripSeparator()
        Me.SaveImageContextMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.ThreeDChartToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.RightClickContextMenu = New System.Windows.Forms.ContextMenuStrip(Me.components)
        Me.AxisSizeControlsToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.GraphOnlyToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.horizontalScroll = New System.Windows.Forms.HScrollBar()
        Me.Label2 = New System.Windows.Forms.Label()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.verticalScroll = New System.Windows.Forms.VScrollBar()
        Me.XRotationSlider = New System.Windows.Forms.TrackBar()
        Me.RotationControls = New System.Windows.Forms.GroupBox()
        Me.YRotationSlider = New System.Windows.Forms.TrackBar()
        Me.Label3 = New System.Windows.Forms.Label()
        Me.Label4 = New System.Windows.Forms.Label()
        Me.trackbarXAdjustment = New System.Windows.Forms.TrackBar()
        Me.trackbarYAdjustment = New System.Windows.Forms.TrackBar()
        Me.ResetChartButton = New System.Windows.Forms.Button()
        Me.AxisSizeControls = New System.Windows.Forms.GroupBox()
        Me.Chart1 = New System.Windows.Forms.DataVisualization.Charting.Chart()
        Me.btn2dToggle = New System.Windows.Forms.Button()
        Me.RightClickContextMenu.SuspendLayout()
        CType(Me.XRotationSlider, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.RotationControls.SuspendLayout()
        CType(Me.YRotationSlider, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.trackbarXAdjustment, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.trackbarYAdjustment, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.AxisSizeControls.SuspendLayout()
        CType(Me.Chart1, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'SaveImageFileDialog
        '
        Me.SaveImageFileDialog.Filter = "PNG Files|*.png|All Files|*.*"
        Me.SaveImageFileDialog.Title = "Save Chart Image"
        '
        'RotationControlsToolStripMenuItem
        '
        Me.RotationControlsToolStripMenuItem.Name = "RotationControlsToolStripMenuItem"
        Me.RotationControlsToolStripMenuItem.Size = New System.Drawing.Size(167, 22)
        Me.RotationControlsToolStripMenuItem.Text = "Rotation Controls"
        '
        'HideLegendToolStripMenuItem
        '
        Me.HideLegendToolStripMenuItem.Checked = True
        Me.HideLegendToolStripMenuItem.CheckState = System.Windows.Forms.CheckState.Checked
        Me.HideLegendToolStripMenuItem.Name = "HideLegendToolStripMenuItem"
        Me.HideLegendToolStripMenuItem.Size = New System.Drawing.Size(167, 22)
        Me.HideLegendToolStripMenuItem.Text = " Legend"
        '
        'ToolStripSeparator1
        '
        Me.ToolStripSeparator1.Name = "ToolStripSeparator1"
        Me.ToolStripSeparator1.Size = New System.Drawing.Size(164, 6)
        '
        'SaveImageContextMenuItem
        '
        Me.SaveImageContextMenuItem.Name = "SaveImageContextMenuItem"
        Me.SaveImageContextMenuItem.Size = New System.Drawing.Size(167, 22)
        Me.SaveImageContextMenuItem.Text = "Save Image As..."
        '
        'ThreeDChartToolStripMenuItem
        '
        Me.ThreeDChartToolStripMenuItem.Checked = True
        Me.ThreeDChartToolStripMenuItem.CheckState = System.Windows.Forms.CheckState.Checked
        Me.ThreeDChartToolStripMenuItem.Name = "ThreeDChartToolStripMenuItem"
        Me.ThreeDChartToolStripMenuItem.Size = New System.Drawing.Size(167, 22)
        Me.ThreeDChartToolStripMenuItem.Text = "3D Chart"
        '
        'RightClickContextMenu
        '
        Me.RightClickContextMenu.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.ThreeDChartToolStripMenuItem, Me.SaveImageContextMenuItem, Me.ToolStripSeparator1, Me.HideLegendToolStripMenuItem, Me.RotationControlsToolStripMenuItem, Me.AxisSizeControlsToolStripMenuItem, Me.GraphOnlyToolStripMenuItem})
        Me.RightClickContextMenu.Name = "RightClickContextMenu"
        Me.RightClickContextMenu.Size = New System.Drawing.Size(168, 142)
        '
        'AxisSizeControlsToolStripMenuItem
        '
        Me.AxisSizeControlsToolStripMenuItem.Name = "AxisSizeControlsToolStripMenuItem"
        Me.AxisSizeControlsToolStripMenuItem.Size = New System.Drawing.Size(167, 22)
        Me.AxisSizeControlsToolStripMenuItem.Text = "Axis Size Controls"
        '
        'GraphOnlyToolStripMenuItem
        '
        Me.GraphOnlyToolStripMenuItem.Name = "GraphOnlyToolStripMenuItem"
        Me.GraphOnlyToolStripMenuItem.Size = New System.Drawing.Size(167, 22)
        Me.GraphOnlyToolStripMenuItem.Text = "Graph Only"
        '
        'horizontalScroll
        '
        Me.horizontalScroll.Anchor = CType(((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.horizontalScroll.LargeChange = 5
        Me.horizontalScroll.Location = New System.Drawing.Point(0, 387)
        Me.horizontalScroll.Minimum = 5
        Me.horizontalScroll.Name = "horizontalScroll"
        Me.horizontalScroll.Size = New System.Drawing.Size(606, 28)
        Me.horizontalScroll.TabIndex = 30
        Me.horizontalScroll.Tag = "50"
        Me.horizontalScroll.Value = 50
        '
        'Label2
        '
        Me.Label2.AutoSize = True
        Me.Label2.Location = New System.Drawing.Point(6, 56)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(57, 13)
        Me.Label2.TabIndex = 4
        Me.Label2.Text = "X-Rotation"
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.Location = New System.Drawing.Point(6, 16)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(57, 13)
        Me.Label1.TabIndex = 3
        Me.Label1.Text = "Y-Rotation"
        '
        'verticalScroll
        '
        Me.verticalScroll.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.verticalScroll.Location = New System.Drawing.Point(648, 1)
        Me.verticalScroll.Name = "verticalScroll"
        Me.verticalScroll.Size = New System.Drawing.Size(28, 389)
        Me.verticalScroll.TabIndex = 31
        Me.verticalScroll.Tag = "50"
        Me.verticalScroll.Value = 50
        '
        'XRotationSlider
        '
        Me.XRotationSlider.AutoSize = False
        Me.XRotationSlider.Location = New System.Drawing.Point(6, 32)
        Me.XRotationSlider.Maximum = 180
        Me.XRotationSlider.Minimum = -180
        Me.XRotationSlider.Name = "XRotationSlider"
        Me.XRotationSlider.Size = New System.Drawing.Size(100, 25)
        Me.XRotationSlider.TabIndex = 1
        Me.XRotationSlider.Tag = "30"
        Me.XRotationSlider.TickFrequency = 10
        Me.XRotationSlider.TickStyle = System.Windows.Forms.TickStyle.None
        Me.XRotationSlider.Value = 30
        '
        'RotationControls
        '
        Me.RotationControls.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.RotationControls.BackColor = System.Drawing.Color.White
        Me.RotationControls.Controls.Add(Me.Label2)
        Me.RotationControls.Controls.Add(Me.Label1)
        Me.RotationControls.Controls.Add(Me.XRotationSlider)
        Me.RotationControls.Controls.Add(Me.YRotationSlider)
        Me.RotationControls.Location = New System.Drawing.Point(533, 171)
        Me.RotationControls.Name = "RotationControls"
        Me.RotationControls.Size = New System.Drawing.Size(112, 101)
        Me.RotationControls.TabIndex = 32
        Me.RotationControls.TabStop = False
        Me.RotationControls.Text = "Rotation"
        Me.RotationControls.Visible = False
        '
        'YRotationSlider
        '
        Me.YRotationSlider.AutoSize = False
        Me.YRotationSlider.Location = New System.Drawing.Point(6, 72)
        Me.YRotationSlider.Maximum = 90
        Me.YRotationSlider.Minimum = -90
        Me.YRotationSlider.Name = "YRotationSlider"
        Me.YRotationSlider.Size = New System.Drawing.Size(100, 24)
        Me.YRotationSlider.TabIndex = 2
        Me.YRotationSlider.Tag = "30"
        Me.YRotationSlider.TickStyle = System.Windows.Forms.TickStyle.None
        Me.YRotationSlider.Value = 30
        '
        'Label3
        '
        Me.Label3.AutoSize = True
        Me.Label3.Location = New System.Drawing.Point(6, 16)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(36, 13)
        Me.Label3.TabIndex = 6
        Me.Label3.Text = "X-Axis"
        '
        'Label4
        '
        Me.Label4.AutoSize = True
        Me.Label4.Location = New System.Drawing.Point(6, 60)
        Me.Label4.Name = "Label4"
        Me.Label4.Size = New System.Drawing.Size(36, 13)
        Me.Label4.TabIndex = 5
        Me.Label4.Text = "Y-Axis"
        '
        'trackbarXAdjustment
        '
        Me.trackbarXAdjustment.AutoSize = False
        Me.trackbarXAdjustment.Location = New System.Drawing.Point(6, 32)
        Me.trackbarXAdjustment.Maximum = 100
        Me.trackbarXAdjustment.Minimum = 1
        Me.trackbarXAdjustment.Name = "trackbarXAdjustment"
        Me.trackbarXAdjustment.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.trackbarXAdjustment.Size = New System.Drawing.Size(100, 25)
        Me.trackbarXAdjustment.TabIndex = 16
        Me.trackbarXAdjustment.Tag = "50"
        Me.trackbarXAdjustment.TickStyle = System.Windows.Forms.TickStyle.None
        Me.trackbarXAdjustment.Value = 50
        '
        'trackbarYAdjustment
        '
        Me.trackbarYAdjustment.AutoSize = False
        Me.trackbarYAdjustment.Location = New System.Drawing.Point(6, 76)
        Me.trackbarYAdjustment.Maximum = 400
        Me.trackbarYAdjustment.Minimum = 25
        Me.trackbarYAdjustment.Name = "trackbarYAdjustment"
        Me.trackbarYAdjustment.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.trackbarYAdjustment.Size = New System.Drawing.Size(100, 25)
        Me.trackbarYAdjustment.TabIndex = 15
        Me.trackbarYAdjustment.Tag = "100"
        Me.trackbarYAdjustment.TickStyle = System.Windows.Forms.TickStyle.None
        Me.trackbarYAdjustment.Value = 100
        '
        'ResetChartButton
        '
        Me.ResetChartButton.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.ResetChartButton.FlatAppearance.MouseOverBackColor = System.Drawing.Color.FromArgb(CType(CType(255, Byte), Integer), CType(CType(224, Byte), Integer), CType(CType(192, Byte), Integer))
        Me.ResetChartButton.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.ResetChartButton.Location = New System.Drawing.Point(649, 393)
        Me.ResetChartButton.Name = "ResetChartButton"
        Me.ResetChartButton.Size = New System.Drawing.Size(27, 23)
        Me.ResetChartButton.TabIndex = 34
        Me.ResetChartButton.Text = "R"
        Me.ResetChartButton.UseVisualStyleBackColor = True
        '
        'AxisSizeControls
        '
        Me.AxisSizeControls.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.AxisSizeControls.BackColor = System.Drawing.Color.White
        Me.AxisSizeControls.Controls.Add(Me.Label3)
        Me.AxisSizeControls.Controls.Add(Me.Label4)
        Me.AxisSizeControls.Controls.Add(Me.trackbarXAdjustment)
        Me.AxisSizeControls.Controls.Add(Me.trackbarYAdjustment)
        Me.AxisSizeControls.Location = New System.Drawing.Point(533, 278)
        Me.AxisSizeControls.Name = "AxisSizeControls"
        Me.AxisSizeControls.Size = New System.Drawing.Size(112, 109)
        Me.AxisSizeControls.TabIndex = 33
        Me.AxisSizeControls.TabStop = False
        Me.AxisSizeControls.Text = "Axis Zoom"
        Me.AxisSizeControls.Visible = False
        '
        'Chart1
        '
        Me.Chart1.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right, System.Windows.Forms.AnchorStyles)
        Me.Chart1.BackGradientStyle = System.Windows.Forms.DataVisualization.Charting.GradientStyle.DiagonalLeft
        Me.Chart1.BackHatchStyle = System.Windows.Forms.DataVisualization.Charting.ChartHatchStyle.DarkVertical
        Me.Chart1.BorderlineDashStyle = System.Windows.Forms.DataVisualization.Charting.ChartDashStyle.Solid
        ChartArea1.Area3DStyle.Enable3D = True
        ChartArea1.Area3DStyle.IsClustered = True
        ChartArea1.Area3DStyle.IsRightAngleAxes = False
        ChartArea1.Area3DStyle.PointDepth = 1000
        ChartArea1.Area3DStyle.PointGapDepth = 1000
        ChartArea1.Area3DStyle.WallWidth = 2
        ChartArea1.AxisX.Title = "X"
        ChartArea1.AxisX2.ArrowStyle = System.Windows.Forms.DataVisualization.Charting.AxisArrowStyle.Triangle
        ChartArea1.AxisX2.Enabled = System.Windows.Forms.DataVisualization.Charting.AxisEnabled.[True]
        ChartArea1.AxisX2.InterlacedColor = System.Drawing.Color.Red
        ChartArea1.AxisY.Title = "Y"
        ChartArea1.AxisY2.Enabled = System.Windows.Forms.DataVisualization.Charting.AxisEnabled.[True]
        ChartArea1.BackColor = System.Drawing.Color.White
        ChartArea1.BackSecondaryColor = System.Drawing.Color.Red
        ChartArea1.CursorX.IsUserEnabled = True
        ChartArea1.CursorX.IsUserSelectionEnabled = True
        ChartArea1.CursorX.Position = 2.0R
        ChartArea1.CursorX.SelectionColor = System.Drawing.Color.Coral
        ChartArea1.Name = "ChartArea1"
        Me.Chart1.ChartAreas.Add(ChartArea1)
        Legend1.Name = "Legend1"
        Me.Chart1.Legends.Add(Legend1)
        Me.Chart1.Location = New System.Drawing.Point(3, 1)
        Me.Chart1.Name = "Chart1"
        Me.Chart1.Palette = System.Windows.Forms.DataVisualization.Charting.ChartColorPalette.None
        Series1.ChartArea = "ChartArea1"
        Series1.ChartType = System.Windows.Forms.DataVisualization.Charting.SeriesChartType.FastLine
        Series1.CustomProperties = "PixelPointGapDepth=100"
        Series1.Label = "Test"
        Series1.Legend = "Legend1"
        Series1.Name = "Series1"
        Series1.Points.Add(DataPoint1)
        Series1.Points.Add(DataPoint2)
        Series1.Points.Add(DataPoint3)
        Series1.Points.Add(DataPoint4)
        Series1.Points.Add(DataPoint5)
        Series2.ChartArea = "ChartArea1"
        Series2.ChartType = System.Windows.Forms.DataVisualization.Charting.SeriesChartType.FastLine
        Series2.Legend = "Legend1"
        Series2.Name = "Series2"
        Series3.ChartArea = "ChartArea1"
        Series3.ChartType = System.Windows.Forms.DataVisualization.Charting.SeriesChartType.FastLine
        Series3.Legend = "Legend1"
        Series3.Name = "Series3"
        Series4.ChartArea = "ChartArea1"
        Series4.ChartType = System.Windows.Forms.DataVisualization.Charting.SeriesChartType.FastLine
        Series4.Legend = "Legend1"
        Series4.Name = "Series4"
        Series5.ChartArea = "ChartArea1"
        Series5.ChartType = System.Windows.Forms.DataVisualization.Charting.SeriesChartType.FastLine
        Series5.Legend = "Legend1"
        Series5.Name = "Series5"
        Series6.ChartArea = "ChartArea1"
        Series6.ChartType = System.Windows.Forms.DataVisualization.Charting.SeriesChartType.FastLine
        Series6.Legend = "Legend1"
        Series6.Name = "Series6"
        Me.Chart1.Series.Add(Series1)
        Me.Chart1.Series.Add(Series2)
        Me.Chart1.Series.Add(Series3)
        Me.Chart1.Series.Add(Series4)
        Me.Chart1.Series.Add(Series5)
        Me.Chart1.Series.Add(Series6)
        Me.Chart1.Size = New System.Drawing.Size(643, 383)
        Me.Chart1.TabIndex = 36
        Me.Chart1.Text = "Chart2"
        '
        'btn2dToggle
        '
        Me.btn2dToggle.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btn2dToggle.BackColor = System.Drawing.Color.Blue
        Me.btn2dToggle.FlatAppearance.BorderColor = System.Drawing.Color.CornflowerBlue
        Me.btn2dToggle.FlatAppearance.MouseOverBackColor = System.Drawing.Color.FromArgb(CType(CType(255, Byte), Integer), CType(CType(224, Byte), Integer), CType(CType(192, Byte), Integer))
        Me.btn2dToggle.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.btn2dToggle.ForeColor = System.Drawing.Color.LightSkyBlue
        Me.btn2dToggle.Location = New System.Drawing.Point(609, 392)
        Me.btn2dToggle.Name = "btn2dToggle"
        Me.btn2dToggle.Size = New System.Drawing.Size(37, 23)
        Me.btn2dToggle.TabIndex = 37
        Me.btn2dToggle.Text = "2D"
        Me.btn2dToggle.UseVisualStyleBackColor = False
        '
        'WaterfallChart
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.Controls.Add(Me.btn2dToggle)
        Me.Controls.Add(Me.horizontalScroll)
        Me.Controls.Add(Me.verticalScroll)
        Me.Controls.Add(Me.RotationControls)
        Me.Controls.Add(Me.ResetChartButton)
        Me.Controls.Add(Me.AxisSizeControls)
        Me.Controls.Add(Me.Chart1)
        Me.Name = "WaterfallChart"
        Me.Size = New System.Drawing.Size(676, 416)
        Me.RightClickContextMenu.ResumeLayout(False)
        CType(Me.XRotationSlider, System.ComponentModel.ISupportInitialize).EndInit()
        Me.RotationControls.ResumeLayout(False)
        Me.RotationControls.PerformLayout()
        CType(Me.YRotationSlider, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.trackbarXAdjustment, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.trackbarYAdjustment, System.ComponentModel.ISupportInitialize).EndInit()
        Me.AxisSizeControls.ResumeLayout(False)
        Me.AxisSizeControls.PerformLayout()
        CType(Me.Chart1, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents SaveImageFileDialog As System.Windows.Forms.SaveFileDialog
    Friend WithEvents RotationControlsToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents HideLegendToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ToolStripSeparator1 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents SaveImageContextMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ThreeDChartToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents RightClickContextMenu As System.Windows.Forms.ContextMenuStrip
    Friend WithEvents AxisSizeControlsToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents horizontalScroll As System.Windows.Forms.HScrollBar
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents verticalScroll As System.Windows.Forms.VScrollBar
    Friend WithEvents XRotationSlider As System.Windows.Forms.TrackBar
    Friend WithEvents RotationControls As System.Windows.Forms.GroupBox
    Friend WithEvents YRotationSlider As System.Windows.Forms.TrackBar
    Friend WithEvents Label3 As System.Windows.Forms.Label
    Friend WithEvents Label4 As System.Windows.Forms.Label
    Friend WithEvents trackbarXAdjustment As System.Windows.Forms.TrackBar
    Friend WithEvents trackbarYAdjustment As System.Windows.Forms.TrackBar
    Friend WithEvents ResetChartButton As System.Windows.Forms.Button
    Friend WithEvents AxisSizeControls As System.Windows.Forms.GroupBox
    Friend WithEvents Chart1 As System.Windows.Forms.DataVisualization.Charting.Chart
    Friend WithEvents btn2dToggle As System.Windows.Forms.Button
    Friend WithEvents GraphOnlyToolStripMenuItem As ToolStripMenuItem
End Class
