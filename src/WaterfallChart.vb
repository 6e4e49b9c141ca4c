' Hosts a chart control that draws each enabled series as a fast line and lets the user rotate the
' 3D view, zoom and pan the axes, highlight one series and move a snapping cursor. AddSeries and
' the enable/disable methods refit the axes through SetYMaxMinValues, which also widens the
' initial* bounds that ResetChartToDefaults restores and that the Y trackbar, X trackbar and
' horizontal scrollbar scale against. Mouse drags, sliders, trackbars, the wheel and both
' scrollbars all change the axes or 3D angles of CurrentChartArea, and every setter here keeps the
' secondary axes equal to the primary ones. A cursor move snaps to the nearest point of the
' selected series, fills CurrentYPoints with every active series' Y at that index and raises
' CursorPositionChanged. Series selection is an index into ActiveSeries, which is rebuilt from the
' enabled series on each access, so the same index can name a different series after enabling or
' disabling.
Option Strict On
Option Explicit On
Imports System.Drawing.Imaging
Imports System.IO
Imports System.Windows.Forms.DataVisualization.Charting

Public Class WaterfallChart
    ''' <summary>
    ''' Last mouse location during a left-button drag; an empty Point means no drag origin has been
    ''' recorded yet.
    ''' </summary>
    Private pointStart As Point
    Private lastDirectionWasGoingRight As Boolean = False
    ''' <summary>
    ''' The initial* bounds are what ResetChartToDefaults restores; SetYMaxMinValues only ever
    ''' widens them, and they can hold NaN when copied from an axis still on automatic scaling,
    ''' which SetMaxesIfUndefined checks for.
    ''' </summary>
    Private initialXMinimum As Double
    Private initialXMaximum As Double
    Private initialYMaximum As Double
    Private initialYMinimum As Double
    Private originalSize As Size = New Size()
    Private originalParentSize As Size = New Size
    ''' <summary>
    ''' Y bounds from the last data fit, kept apart from the live axis so vertical scroll steps stay
    ''' constant while the user pans.
    ''' </summary>
    Private currentYMaxBound As Double
    Private currentYMinBound As Double
    ''' <summary>
    ''' Index into ActiveSeries, not into Chart1.Series.
    ''' </summary>
    Private Property CurrentlySelectedSeriesIndex As Integer = 0
    Private Property CurrentlySelectedSeriesColor As Color = Nothing
    ''' <summary>
    ''' Selects the area CurrentChartArea returns; nothing here changes it from 0.
    ''' </summary>
    Private Property CurrentlySelectedChartAreaIndex As Integer = 0

    ''' <summary>
    ''' Raised with the X value of the point the cursor snapped to, not the raw cursor position.
    ''' </summary>
    Public Event CursorPositionChanged(ByVal xValue As Double)

    Public Sub New()
        MyBase.New()

        'This call is required by the Windows Form Designer.
        InitializeComponent()

        'Add any initialization after the InitializeComponent() call.
        Try
            ' Every chart area gets two-decimal axis labels, automatic layout and its disabled
            ' secondary axes, and its maxima are captured as the first initial bounds.
            For Each chartArea As ChartArea In Chart1.ChartAreas
                chartArea.Area3DStyle.PointDepth = 1000
                chartArea.AxisX.LabelStyle.Format = "f2"
                chartArea.AxisX2.LabelStyle.Format = "f2"
                chartArea.AxisY.LabelStyle.Format = "f2"
                chartArea.AxisY2.LabelStyle.Format = "f2"

                ' Removes any series placed by the designer, so only series passed to AddSeries
                ' are drawn.
                Chart1.Series.Clear()

                For Each series1 As Series In Chart1.Series
                    series1.SetCustomProperty("PixelPointGapDepth", "100")
                    series1.BorderWidth = 1
                Next

                chartArea.InnerPlotPosition.Auto = True
                chartArea.Position.Auto = True

                ' Copied from the axis, so this stays NaN while the axis is on automatic scaling
                ' until SetMaxesIfUndefined fills it in.
                initialYMaximum = chartArea.AxisY.Maximum
                initialXMaximum = chartArea.AxisX.Maximum
                chartArea.CursorX.IntervalType = DateTimeIntervalType.Milliseconds
                ' Acts on CurrentChartArea rather than the loop's chartArea.
                SetEnabledStateOnSecondAxis(AxisEnabled.False)
            Next
        Catch ex As Exception
            Debug.DisplayError(ex, "")
        End Try

    End Sub

    ''' <summary>
    ''' Every added series is forced to FastLine with a 1-pixel border, whatever type the caller
    ''' set.
    ''' </summary>
    Public Sub AddSeries(series As Series, Optional chartAreaIndex As Integer = 0)
        series.SetCustomProperty("PixelPointGapDepth", "100")
        series.BorderWidth = 1
        series.ChartType = SeriesChartType.FastLine

        ' A chartAreaIndex outside Chart1.ChartAreas throws here, before the series is added.
        series.ChartArea = Me.Chart1.ChartAreas(chartAreaIndex).Name

        Chart1.Series.Add(series)
        Chart1.Update()
        ' Runs before the refit so NaN initial bounds are replaced from the axes first and can
        ' then be widened by SetYMaxMinValues.
        SetMaxesIfUndefined()
        SetYMaxMinValues()
    End Sub

    ''' <summary>
    ''' Scans the enabled series for their X and Y extremes, sets the axes to those with a 10%
    ''' margin, widens the initial bounds and recentres the horizontal scrollbar.
    ''' </summary>
    Private Sub SetYMaxMinValues()
        ' maxY starts at 0, so when every Y value is negative the upper bound stays at 0.
        Dim maxY = 0.0
        Dim minY = Double.MaxValue

        Dim maxX = 0.0
        Dim minX = Double.MaxValue

        For Each series As Series In ActiveSeries
            If (series.Points.Count > 0) Then
                maxY = Math.Max(maxY, series.Points.FindMaxByValue.YValues(0))
                ' Keeping minY at least 0.0001 below maxY makes a flat series still give a usable
                ' range; for all Y equal to 5, maxY is 5 and minY is 4.9999.
                minY = Math.Min(minY, Math.Min(maxY - 0.0001, series.Points.FindMinByValue.YValues(0)))

                Dim maxPoint = series.Points.FindMaxByValue
                Dim minPoint = series.Points.FindMinByValue

                ' X extremes come from full linear scans because FindMaxByValue and FindMinByValue
                ' look at Y values.
                maxX = Math.Max(maxX, GetMaxXValue(series))
                minX = Math.Min(minX, Math.Min(maxX - 0.0001, GetMinXvalue(series)))

            End If
        Next

        ' False when no enabled series has points (maxY 0, minY Double.MaxValue), so the axes are
        ' then left as they were.
        If maxY > minY Then
            ' Example: maxY 200 and minY -50 give a Y axis of 220 down to -55.
            CurrentYMax = maxY * 1.1
            CurrentYMin = minY - Math.Abs(minY) * 0.1
            ' Stored for GetViewingRange, which sizes vertical scroll steps.
            currentYMaxBound = CurrentYMax
            currentYMinBound = CurrentYMin
        End If

        If maxX > minX Then
            ' Example: X from 100 to 1000 becomes an axis of 90 to 1100.
            CurrentXMax = maxX * 1.1
            CurrentXMin = minX * 0.9
        End If


        ' The reset bounds only grow, so a reset view covers the widest data range seen so far.
        If CurrentYMax > initialYMaximum Then initialYMaximum = CurrentYMax
        If CurrentYMin < initialYMinimum Then initialYMinimum = CurrentYMin
        If CurrentXMax > initialXMaximum Then initialXMaximum = CurrentXMax
        If CurrentXMin < initialXMinimum Then initialXMinimum = CurrentXMin

        ResetXScrollbarValues()

        Return
    End Sub

    ''' <summary>
    ''' Returns Double.MinValue for a series with no points; SetYMaxMinValues only calls it when
    ''' points exist.
    ''' </summary>
    Private Function GetMaxXValue(ByRef series As Series) As Double
        Dim maxPoint As Double = Double.MinValue
        For Each point As DataPoint In series.Points
            If point.XValue > maxPoint Then
                maxPoint = point.XValue
            End If
        Next
        Return maxPoint
    End Function

    ''' <summary>
    ''' Returns Double.MaxValue for a series with no points.
    ''' </summary>
    Private Function GetMinXvalue(ByRef series As Series) As Double
        Dim minPoint As Double = Double.MaxValue
        For Each point As DataPoint In series.Points
            If (point.XValue < minPoint) Then
                minPoint = point.XValue
            End If
        Next
        Return minPoint

    End Function

    ''' <summary>
    ''' Returns the vertical scrollbar to its stored start value, then refits the axes to the
    ''' enabled data.
    ''' </summary>
    Public Sub RefreshViewingBoundaries()
        ResetVerticalScrollBar()
        SetYMaxMinValues()
        Return
    End Sub

    ''' <summary>
    ''' Tag holds the value stored by SetMaxesIfUndefined; a missing or out-of-range Tag throws and
    ''' the reset is silently skipped. Setting Value in code does not raise Scroll, so the Y axis is
    ''' not shifted by this.
    ''' </summary>
    Private Sub ResetVerticalScrollBar()
        Try
            verticalScroll.Value = CInt(verticalScroll.Tag)
        Catch ex As Exception
        End Try
    End Sub

    ''' <summary>
    ''' Each axis-range property reads the primary axis and writes both primary and secondary so the
    ''' two never drift apart.
    ''' </summary>
    Public Property CurrentYMax As Double
        Get
            Return AxisY.Maximum
        End Get
        Set(ByVal value As Double)
            AxisY.Maximum = value
            AxisY2.Maximum = value
        End Set
    End Property

    Public Property CurrentYMin As Double
        Get
            Return AxisY.Minimum
        End Get
        Set(ByVal value As Double)
            AxisY.Minimum = value
            AxisY2.Minimum = value
        End Set
    End Property

    Public Property CurrentXMax As Double
        Get
            Return AxisX.Maximum
        End Get
        Set(ByVal value As Double)
            AxisX.Maximum = value
            AxisX2.Maximum = value
        End Set
    End Property

    Public Property CurrentXMin As Double
        Get
            Return AxisX.Minimum
        End Get
        Set(ByVal value As Double)
            AxisX.Minimum = value
            AxisX2.Minimum = value
        End Set
    End Property

    Public Sub SetAxisXTitle(ByVal titleString As String)
        CurrentChartArea.AxisX.Title = titleString
    End Sub

    ''' <summary>
    ''' Index counts only enabled series, so a series hidden here can no longer be reached by index,
    ''' and later indexes shift down by one.
    ''' </summary>
    Public Sub SetSeriesVisibility(ByVal visible As Boolean, ByVal Index As Integer)
        Me.ActiveSeries(Index).Enabled = visible
    End Sub

    Public Sub SetAxisYTitle(ByVal titleString As String)
        CurrentChartArea.AxisY.Title = titleString
    End Sub

    ''' <summary>
    ''' Rotation is copied straight from the slider, so the slider range must stay within the
    ''' chart's -180 to 180 limit.
    ''' </summary>
    Private Sub XRotationSlider_Scroll(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles XRotationSlider.Scroll
        Try
            CurrentChartArea.Area3DStyle.Rotation = XRotationSlider.Value
        Catch ex As Exception
            Debug.DisplayError(ex, "")
        End Try
    End Sub

    ''' <summary>
    ''' Inclination is copied straight from the slider, so the slider range must stay within -90 to
    ''' 90.
    ''' </summary>
    Private Sub YRotationSlider_Scroll(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles YRotationSlider.Scroll
        Try
            CurrentChartArea.Area3DStyle.Inclination = YRotationSlider.Value
        Catch ex As Exception
            Debug.DisplayError(ex, "")
        End Try
    End Sub

    ''' <summary>
    ''' Requires a parent; the size ratios stored here are what SetCorrectSize uses to restore the
    ''' control after graph-only mode.
    ''' </summary>
    Private Sub Form1_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        initialXMaximum = CurrentChartArea.AxisX.Maximum
        initialXMinimum = CurrentChartArea.AxisX.Minimum

        ' Example: a control 300 high in a 600-high parent stores 0.5.
        originalPercentHeightOfParent = CDbl(Me.Height) / CDbl(Me.Parent.Height)
        originalPercentWidthOfParent = CDbl(Me.Width) / CDbl(Me.Parent.Width)
    End Sub

    ''' <summary>
    ''' The right button opens the context menu; any other button records the drag origin for
    ''' chart_drag.
    ''' </summary>
    Private Sub Chart1_MouseDown(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles Chart1.MouseDown
        If e.Button = Windows.Forms.MouseButtons.Right Then
            RightClickContextMenu.Show(Chart1, e.X, e.Y)
        Else
            pointStart = e.Location
        End If
    End Sub

    Private Sub chart_drag(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles Chart1.MouseMove
        If (e.Button = Windows.Forms.MouseButtons.Left) Then

            ' Covers a drag that starts without a recorded origin; the first move only sets it.
            If pointStart = New Point Then
                pointStart = e.Location
                Return
            End If

            ' Each 5 pixels of horizontal movement turns one degree, right movement lowering
            ' rotation; from 100 to 112 is 2.4, rounded to 2, so 30 becomes 28.
            Dim horizontalNewValue As Integer = CInt(CurrentChartArea.Area3DStyle.Rotation - Math.Round((e.Location.X - Me.pointStart.X) / 5.0))
            ' Clamped to the chart's allowed rotation range so the property setter does not throw.
            If horizontalNewValue < -180 Then horizontalNewValue = -180
            If horizontalNewValue > 180 Then horizontalNewValue = 180
            CurrentChartArea.Area3DStyle.Rotation = horizontalNewValue

            ' Downward movement raises inclination by one degree per 5 pixels, clamped to -90 to
            ' 90.
            Dim verticalNewValue As Integer = CInt(CurrentChartArea.Area3DStyle.Inclination + Math.Round((e.Location.Y - Me.pointStart.Y) / 5.0))
            If verticalNewValue < -90 Then verticalNewValue = -90
            If verticalNewValue > 90 Then verticalNewValue = 90
            CurrentChartArea.Area3DStyle.Inclination = verticalNewValue

            ' Moving the origin each time makes every event apply only the movement since the last
            ' one.
            pointStart = e.Location
            Console.WriteLine(e.Location)
            ' The sliders must accept -180 to 180 and -90 to 90, or setting their Value throws.
            UpdateScrollsToCurrentValues()
        End If
    End Sub

    Private Sub UpdateScrollsToCurrentValues()
        YRotationSlider.Value = CurrentChartArea.Area3DStyle.Inclination
        XRotationSlider.Value = CurrentChartArea.Area3DStyle.Rotation
    End Sub

    ''' <summary>
    ''' Restores 30-degree angles, the widest data bounds on all four axes, clears all zoom levels,
    ''' and puts scrollbars, sliders and trackbars back to their Tag values.
    ''' </summary>
    Private Sub ResetChartToDefaults()
        CurrentChartArea.Area3DStyle.Inclination = 30
        CurrentChartArea.Area3DStyle.Rotation = 30
        AxisX.Maximum = initialXMaximum
        AxisX.Minimum = initialXMinimum
        AxisY.Maximum = initialYMaximum
        AxisY.Minimum = initialYMinimum
        AxisX2.Maximum = initialXMaximum
        AxisX2.Minimum = initialXMinimum
        AxisY2.Maximum = initialYMaximum
        AxisY2.Minimum = initialYMinimum
        ' ZoomReset(0) discards every stored zoom level rather than just the last one.
        AxisX.ScaleView.ZoomReset(0)
        AxisX2.ScaleView.ZoomReset(0)
        AxisY.ScaleView.ZoomReset(0)
        AxisY2.ScaleView.ZoomReset(0)
        horizontalScroll.Value = CInt(horizontalScroll.Tag)
        ResetVerticalScrollBar()
        ' Setting slider values in code does not raise Scroll, so the angles stay at the 30
        ' degrees set above.
        XRotationSlider.Value = CInt(XRotationSlider.Tag)
        YRotationSlider.Value = CInt(YRotationSlider.Tag)
        ' This raises ValueChanged, so ScrollXBarZoom then recomputes the X maximum from
        ' initialXMaximum, overriding the value restored above.
        trackbarXAdjustment.Value = CInt(trackbarXAdjustment.Tag)
        trackbarYAdjustment.Value = CInt(trackbarYAdjustment.Tag)
    End Sub

    ''' <summary>
    ''' The wheel moves the X trackbar by LargeChange within its limits; its ValueChanged handler
    ''' then rescales X, wheel-up giving a larger maximum and so a wider view.
    ''' </summary>
    Private Sub Chart1_MouseWheel(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles Chart1.MouseWheel
        If e.Delta > 0 Then
            Dim newValue As Integer = (trackbarXAdjustment.Value + trackbarXAdjustment.LargeChange)
            trackbarXAdjustment.Value = Math.Min(trackbarXAdjustment.Maximum, newValue)
        Else
            Dim newValue As Integer = (trackbarXAdjustment.Value - trackbarXAdjustment.LargeChange)
            trackbarXAdjustment.Value = Math.Max(trackbarXAdjustment.Minimum, newValue)
        End If
        Return
    End Sub

    ''' <summary>
    ''' Toggles 3D, keeping the menu check mark in step and showing on the button the mode a click
    ''' would switch to.
    ''' </summary>
    Private Sub AlternateChartAs3D()
        CurrentChartArea.Area3DStyle.Enable3D = Not CurrentChartArea.Area3DStyle.Enable3D
        ThreeDChartToolStripMenuItem.Checked = CurrentChartArea.Area3DStyle.Enable3D

        If CurrentChartArea.Area3DStyle.Enable3D Then
            btn2dToggle.Text = "2D"
            SetEnabledStateOnSecondAxis(AxisEnabled.False)
        Else
            btn2dToggle.Text = "3D"
            SetEnabledStateOnSecondAxis(AxisEnabled.False)
        End If

        Return
    End Sub

    Private Sub SetEnabledStateOnSecondAxis(ByVal setToState As AxisEnabled)
        CurrentChartArea.AxisX2.Enabled = setToState
        CurrentChartArea.AxisY2.Enabled = setToState
        Return
    End Sub

    ''' <summary>
    ''' Fills the initial bounds from the live axes while they are still NaN; called again after
    ''' each 3D paint so they are filled once the axes hold real values.
    ''' </summary>
    Private Sub SetMaxesIfUndefined()
        Try
            If Double.IsNaN(initialXMaximum) Then
                initialXMaximum = AxisX.Maximum
                initialXMinimum = AxisX.Minimum
                initialYMaximum = AxisY.Maximum
                initialYMinimum = AxisY.Minimum
                ' The vertical scrollbar's starting value is captured only here, the first time
                ' the X bounds are filled.
                verticalScroll.Tag = verticalScroll.Value
            End If

            If Double.IsNaN(initialYMaximum) Then
                initialYMaximum = CurrentChartArea.AxisY.Maximum
                initialYMinimum = CurrentChartArea.AxisY.Minimum
            End If
        Catch ex As Exception
            Debug.DisplayError(ex, "")
        End Try
        Return
    End Sub

    ''' <summary>
    ''' Builds the horizontal scrollbar in X axis units from initialXMinimum to 110% of
    ''' initialXMaximum with the thumb centred; for 0 to 1000 that is Minimum 0, Maximum 1100, Value
    ''' 500.
    ''' </summary>
    Private Sub ResetXScrollbarValues()
        SetMaxesIfUndefined()
        If Not Double.IsNaN(initialXMaximum) Then
            horizontalScroll.Maximum = CInt(1.1 * initialXMaximum)
            horizontalScroll.Minimum = CInt(initialXMinimum)
            horizontalScroll.Value = CInt(((initialXMaximum - initialXMinimum) / 2) + initialXMinimum)
        End If
        ' Stored so ResetChartToDefaults can return the thumb here.
        horizontalScroll.Tag = horizontalScroll.Value
        Return
    End Sub

    ''' <summary>
    ''' Shifts the X window by the thumb movement; since the scrollbar range is in X units, moving
    ''' from 500 to 520 moves both limits up by 20.
    ''' </summary>
    Private Sub horizontalScroll_Scroll(ByVal sender As System.Object, ByVal e As System.Windows.Forms.ScrollEventArgs) Handles horizontalScroll.Scroll
        Try
            ' The new and old values are in the e.OldValue and e.NewValue properties.
            CurrentChartArea.AxisX.Maximum += e.NewValue - e.OldValue
            CurrentChartArea.AxisX.Minimum += e.NewValue - e.OldValue

            CurrentChartArea.AxisX2.Maximum += e.NewValue - e.OldValue
            CurrentChartArea.AxisX2.Minimum += e.NewValue - e.OldValue
            ' The scale view is kept aligned with the shifted minimum so a zoomed view pans along
            ' with the axis.
            AxisX.ScaleView.Position = AxisX.Minimum
            AxisX2.ScaleView.Position = AxisX.Minimum
        Catch ex As Exception
            Debug.DisplayError(ex, "")
        End Try
    End Sub

    ''' <summary>
    ''' Zooms Y around the centre of the initial range, the trackbar value being the percentage of
    ''' that range shown; for initial -55 to 220 (span 275, centre 82.5) a value of 50 gives 13.75
    ''' to 151.25.
    ''' </summary>
    Private Sub trackbarYAdjustment_Scroll(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles trackbarYAdjustment.Scroll
        Try
            Dim maxRange As Single = CSng(initialYMaximum)
            Dim minRange As Single = CSng(initialYMinimum)

            Dim concreteySRange As Double = 0.0
            ' Both branches give max minus min; the bounds are narrowed to Single precision first.
            If minRange <= 0 Then
                concreteySRange = maxRange + Math.Abs(minRange)
            Else
                concreteySRange = maxRange - minRange
            End If

            Dim yCenter As Double = 0.0
            If (maxRange + minRange) <> 0 Then
                yCenter = (maxRange + minRange) / 2
            Else
                yCenter = 0
            End If

            Dim percentOfRange = trackbarYAdjustment.Value / 100.0
            Dim halfOfDesired = (percentOfRange * concreteySRange) / 2.0

            Dim y1 As Double = 0.0
            ' A negative trackbar value makes halfOfDesired negative; the Max and Min below put y1
            ' and y2 in order either way.
            If (halfOfDesired > 0.0) Then
                y1 = yCenter + halfOfDesired
            Else
                y1 = yCenter - halfOfDesired
            End If

            Dim y2 As Double = 0.0
            If (halfOfDesired > 0.0) Then
                y2 = yCenter - halfOfDesired
            Else
                y2 = yCenter + halfOfDesired
            End If

            CurrentChartArea.AxisY.Maximum = Math.Max(y1, y2)
            CurrentChartArea.AxisY.Minimum = Math.Min(y1, y2)
            Debug.WriteLine($"Maximum: {CurrentChartArea.AxisY.Maximum}   Minimum: {CurrentChartArea.AxisY.Minimum}")
            CurrentChartArea.AxisY2.Maximum = CurrentChartArea.AxisY.Maximum
            CurrentChartArea.AxisY2.Minimum = CurrentChartArea.AxisY.Minimum
        Catch ex As Exception
            Debug.DisplayError(ex, "")
        End Try

    End Sub

    Private Sub trackbarXAdjustment_Scroll(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles trackbarXAdjustment.Scroll
        ScrollXBarZoom()
    End Sub

    Private Sub trackbarXAdjustment_ValueChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles trackbarXAdjustment.ValueChanged
        ScrollXBarZoom()
    End Sub

    ''' <summary>
    ''' Sets the X maximum to the trackbar's percentage of initialXMaximum and leaves the minimum
    ''' alone; with 1100 and a value of 40 the maximum becomes 440. Skipped when it would not exceed
    ''' the minimum, and errors are ignored.
    ''' </summary>
    Private Sub ScrollXBarZoom()
        Try
            Dim percentDesired As Double = initialXMaximum / 100
            Dim desiredMaximum As Double = percentDesired * trackbarXAdjustment.Value
            If desiredMaximum > CurrentXMin Then
                AxisX.Maximum = desiredMaximum
                AxisX2.Maximum = desiredMaximum
            End If

        Catch ex As Exception

        End Try
    End Sub

    ''' <summary>
    ''' Series name labels are drawn only in 3D, after the chart has painted.
    ''' </summary>
    Private Sub Chart1_PostPaint(ByVal sender As Object, ByVal e As System.Windows.Forms.DataVisualization.Charting.ChartPaintEventArgs) Handles Chart1.PostPaint
        If sender Is Chart1 AndAlso CurrentChartArea.Area3DStyle.Enable3D Then AddSeriesLabelsToX2Axis(e)
        Return
    End Sub

    ''' <summary>
    ''' For each active series, projects the bottom edge of the plot at that series' depth into
    ''' screen space and draws its legend text rotated to lie along it; it uses ChartAreas(0), not
    ''' CurrentChartArea.
    ''' </summary>
    Private Sub AddSeriesLabelsToX2Axis(ByRef e As System.Windows.Forms.DataVisualization.Charting.ChartPaintEventArgs)

        Dim drawFont As New System.Drawing.Font("MS Sans Serif", 9, FontStyle.Regular, GraphicsUnit.Point)
        Dim drawFormat As New StringFormat()
        Dim drawBrush As New SolidBrush(Color.DarkSlateGray)
        drawFormat.LineAlignment = StringAlignment.Center

        For Each Series As Series In ActiveSeries


            ' Get the chart area.
            Dim area As ChartArea = e.Chart.ChartAreas(0)

            ' Point at the end of the completed route.
            Dim points() As Point3D = _
                New Point3D() {New Point3D(), New Point3D()}
            ' Relative coordinates are percentages of the chart, and InnerPlotPosition is a
            ' percentage of the area; an area at X 10 with width 80 and inner right 90 gives 10 +
            ' 0.8 × 90 = 82.
            points(0).X = area.Position.X + ((area.Position.Width / 100.0F) _
                * area.InnerPlotPosition.Right)
            points(0).Y = area.Position.Y + ((area.Position.Height / 100.0F) _
                * area.InnerPlotPosition.Bottom)
            points(0).Z = area.GetSeriesZPosition(Series)

            ' The final point on the route.
            points(1).X = area.Position.X
            ' Same bottom edge at the area's left side, so the pair defines the X axis line at
            ' this series' depth.
            points(1).Y = area.Position.Y + ((area.Position.Height / 100.0F) _
                * area.InnerPlotPosition.Bottom)
            points(1).Z = area.GetSeriesZPosition(Series)


            ' Displace by 2 in the X axis degrees (2D view).
            points(0).X += 2

            ' TransformPoints applies the 3D projection in place, after which only points(0) is
            ' turned into pixels as the text anchor.
            area.TransformPoints(points)
            Dim secondPoint As PointF = e.ChartGraphics.GetAbsolutePoint(points(0).PointF)


            ' Find the angle formed by the line from Point1 to Point2. (3D view).
            Dim dy As Double = (points(0).Y - points(1).Y)
            Dim dx As Double = (points(0).X - points(1).X)
            ' Uses the projected points; a vertical edge (dx 0) gives an angle of ±90 degrees.
            Dim angle As Single = CSng(Math.Atan(dy / dx) * 180 / Math.PI)

            ' Graphics.Transform returns a copy, so the saved matrix is restored afterwards and
            ' then disposed.
            Dim t As Drawing2D.Matrix = e.ChartGraphics.Graphics.Transform
            Dim r As New Drawing2D.Matrix
            r.RotateAt(angle, secondPoint)
            e.ChartGraphics.Graphics.Transform = r

            e.ChartGraphics.Graphics.DrawString(Series.LegendText, drawFont, _
                drawBrush, secondPoint, drawFormat)

            e.ChartGraphics.Graphics.Transform = t
            r.Dispose()
            t.Dispose()
        Next

        drawBrush.Dispose()
        drawFormat.Dispose()
        drawFont.Dispose()
        SetMaxesIfUndefined()
    End Sub

    ''' <summary>
    ''' Span of the last fitted Y bounds; every branch works out max minus min, so 220 and -55 give
    ''' 275, and a max at or below 0 with a min at or above 0 gives 0.
    ''' </summary>
    Private Function GetViewingRange() As Double
        Dim value As Double = 0

        If currentYMaxBound > 0 And currentYMinBound >= 0 Then
            value = (currentYMaxBound - currentYMinBound)
        ElseIf currentYMaxBound > 0 And currentYMinBound < 0 Then
            value = currentYMaxBound + Math.Abs(currentYMinBound)
        ElseIf currentYMaxBound <= 0 And currentYMinBound < 0 Then
            value = Math.Abs(currentYMaxBound) + Math.Abs(currentYMinBound)
        End If

        Return value
    End Function

    ''' <summary>
    ''' Each scrollbar unit moves both Y limits by 1% of the fitted span; with span 275, moving from
    ''' 50 to 53 lowers both by 8.25.
    ''' </summary>
    Private Sub verticalScroll_Scroll(ByVal sender As System.Object, ByVal e As System.Windows.Forms.ScrollEventArgs) Handles verticalScroll.Scroll
        Dim range = GetViewingRange()
        Dim percentageOfYRangeOfScroll = range / 100.0
        CurrentChartArea.AxisY.Maximum += (e.OldValue - e.NewValue) * percentageOfYRangeOfScroll
        CurrentChartArea.AxisY.Minimum += (e.OldValue - e.NewValue) * percentageOfYRangeOfScroll
        CurrentChartArea.AxisY2.Maximum += (e.OldValue - e.NewValue) * percentageOfYRangeOfScroll
        CurrentChartArea.AxisY2.Minimum += (e.OldValue - e.NewValue) * percentageOfYRangeOfScroll
        Return
    End Sub

    Private Sub SaveImageContextMenuItem_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles SaveImageContextMenuItem.Click
        SaveChartImageAs()
    End Sub

    Private Sub HideLegendToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles HideLegendToolStripMenuItem.Click
        Chart1.Legends(0).Enabled = Not Chart1.Legends(0).Enabled
        HideLegendToolStripMenuItem.Checked = Chart1.Legends(0).Enabled

    End Sub

    Private Sub RotationControlsToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles RotationControlsToolStripMenuItem.Click
        ' The menu check mark follows the rotation panel's visibility.
        RotationControls.Visible = Not RotationControls.Visible
        RotationControlsToolStripMenuItem.Checked = RotationControls.Visible
    End Sub

    Private Sub ResetChartButton_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles ResetChartButton.Click
        ResetChartToDefaults()
    End Sub

    Private Sub AxisSizeControlsToolStripMenuItem_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles AxisSizeControlsToolStripMenuItem.Click
        AxisSizeControls.Visible = Not AxisSizeControls.Visible
        AxisSizeControlsToolStripMenuItem.Checked = AxisSizeControls.Visible
    End Sub

    Private Sub ThreeDChartToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ThreeDChartToolStripMenuItem.Click
        AlternateChartAs3D()
    End Sub

    ''' <summary>
    ''' Clears every series colour, moves to the next active series with wrap-around and paints it
    ''' red; does nothing when no series is enabled.
    ''' </summary>
    Public Sub HighlightNextSeries()
        If ActiveSeries.Count > 0 Then
            DeHighlightCurrentSelection()
            CurrentlySelectedSeriesIndex = GetNextSeriesIndex()
            CurrentlySelectedSeriesColor = ActiveSeries(CurrentlySelectedSeriesIndex).Color

            HighlightSeries(CurrentlySelectedSeriesIndex)
        End If
    End Sub

    Public Sub HighlightPreviousSeries()
        DeHighlightCurrentSelection()
        Dim previousIndex As Integer = GetPreviousSeriesSeriesIndex()
        ' With no enabled series the index falls back to 0, and HighlightSeries then does nothing
        ' because 0 is not below a count of 0.
        If ActiveSeries.Count = 0 Then
            CurrentlySelectedSeriesIndex = 0
        Else
            CurrentlySelectedSeriesIndex = previousIndex Mod ActiveSeries.Count
            CurrentlySelectedSeriesColor = ActiveSeries(CurrentlySelectedSeriesIndex).Color
        End If
        HighlightSeries(CurrentlySelectedSeriesIndex)
    End Sub

    Public Sub HighlightSeries(ByVal series As Series)
        series.Color = Color.Red
    End Sub

    Public Sub UnHighlightCurrentSeries(ByVal series As Series)
        ' An empty Color lets the chart fall back to its palette colour for the series.
        series.Color = New Color()
    End Sub

    Public Sub DeHighlightCurrentSelection()
        DeHighlightAllSeries()
    End Sub

    Private Sub DeHighlightAllSeries()

        ' Runs over all series, enabled or not.
        For Each series As Series In Chart1.Series
            series.Color = New Color()
        Next
    End Sub

    ''' <summary>
    ''' Index counts enabled series only; an index at or beyond their count is ignored, while a
    ''' negative one throws.
    ''' </summary>
    Public Sub HighlightSeries(ByVal index As Integer)
        DeHighlightCurrentSelection()
        If index < ActiveSeries.Count Then
            CurrentlySelectedSeriesColor = ActiveSeries(index).Color
            ActiveSeries(index).Color = Color.Red
        End If

    End Sub

    ''' <summary>
    ''' Builds a new list on every access with the enabled series in collection order, so changes to
    ''' the list do not affect the chart's collection.
    ''' </summary>
    Public ReadOnly Property ActiveSeries() As List(Of Series)
        Get
            Return (From s In Chart1.Series Where s.Enabled Select s).ToList
        End Get
    End Property

    ''' <summary>
    ''' Wraps past the end: with 3 active series and index 2 the next is 3 mod 3 = 0.
    ''' </summary>
    Public Function GetNextSeriesIndex() As Integer
        If ActiveSeries.Count <= 0 Then
            Return 0
        Else

            Dim nnewIndex = CurrentlySelectedSeriesIndex + 1

            If nnewIndex < ActiveSeries.Count Then
                Return nnewIndex
            Else
                Return nnewIndex Mod ActiveSeries.Count
            End If

        End If
    End Function

    ''' <summary>
    ''' Wraps below zero to the last active series: index 0 with 3 series gives 2, and 0 when none
    ''' are enabled.
    ''' </summary>
    Public Function GetPreviousSeriesSeriesIndex() As Integer

        Dim newIndex = CurrentlySelectedSeriesIndex - 1

        If newIndex < 0 Then
            Return Math.Max(0, ActiveSeries.Count - 1)
        Else
            Return newIndex
        End If

    End Function

    ''' <summary>
    ''' Errors from the dialog or the save are shown to the user.
    ''' </summary>
    Private Sub SaveChartImageAs()
        Try
            ' The chosen file is always written as PNG, whatever extension the user types.
            SaveImageFileDialog.FileName = "ChartName"
            SaveImageFileDialog.DefaultExt = ".png"
            If SaveImageFileDialog.ShowDialog() = DialogResult.OK Then
                Chart1.SaveImage(SaveImageFileDialog.FileName, ImageFormat.Png)
            End If
        Catch ex As Exception
            InformUser.Exception(MultiLang.Translate("An error occurred while attempting to save the image."), ex, "Error")
        End Try
    End Sub

    ''' <summary>
    ''' Errors are reported through Debug.DisplayError instead of reaching the caller.
    ''' </summary>
    Public Sub SaveImage(ByVal imageStream As Stream, ByVal format As ImageFormat)
        Try
            Chart1.SaveImage(imageStream, format)
        Catch ex As Exception
            Debug.DisplayError(ex, "")
        End Try
    End Sub

    Public Sub SaveImage(ByVal imageFileName As String, ByVal format As ImageFormat)
        Try
            Chart1.SaveImage(imageFileName, format)
        Catch ex As Exception
            Debug.DisplayError(ex, "")
        End Try
    End Sub

    Public ReadOnly Property CurrentChartArea As ChartArea
        Get
            Return Chart1.ChartAreas(CurrentlySelectedChartAreaIndex)
        End Get
    End Property

    ''' <summary>
    ''' Returns Nothing when the index is at or beyond the number of enabled series.
    ''' </summary>
    Public ReadOnly Property CurrentlySelectedSeries As Series
        Get
            If ActiveSeries.ElementAtOrDefault(CurrentlySelectedSeriesIndex) IsNot Nothing Then
                Return ActiveSeries.ElementAt(CurrentlySelectedSeriesIndex)
            Else
                Return Nothing
            End If
        End Get
    End Property

    Public ReadOnly Property CurrentSeriesIndex As Integer
        Get
            Return CurrentlySelectedSeriesIndex
        End Get
    End Property

    Public ReadOnly Property Series As SeriesCollection
        Get
            Return Chart1.Series
        End Get
    End Property

    Public ReadOnly Property AxisX As Axis
        Get
            Return CurrentChartArea.AxisX
        End Get
    End Property

    Public ReadOnly Property AxisX2 As Axis
        Get
            Return CurrentChartArea.AxisX2
        End Get
    End Property

    Public ReadOnly Property AxisY As Axis
        Get
            Return CurrentChartArea.AxisY
        End Get
    End Property

    Public ReadOnly Property AxisY2 As Axis
        Get
            Return CurrentChartArea.AxisY2
        End Get
    End Property

    Private Sub btn2dToggle_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btn2dToggle.Click
        AlternateChartAs3D()
    End Sub

    ''' <summary>
    ''' Snaps the cursor to the nearest point of the selected series, records every active series' Y
    ''' there and raises CursorPositionChanged with that point's X.
    ''' </summary>
    Private Sub Chart1_CursorPositionChanged(ByVal sender As Object, ByVal e As CursorEventArgs) Handles Chart1.CursorPositionChanged
        If Not Double.IsNaN(e.NewPosition) AndAlso CurrentlySelectedSeries IsNot Nothing AndAlso CurrentlySelectedSeries.Points.Count > 0 Then
            ' GetNearestPreceedingPoint gives -1 when the cursor is left of the first point; Max
            ' clamps it to the first point.
            Dim pointIndex As Integer = Math.Max(0, GetNearestPreceedingPoint(e.NewPosition))
            If pointIndex + 1 < CurrentlySelectedSeries.Points.Count Then
                Dim distanceToNext As Double = Math.Abs(e.NewPosition - CurrentlySelectedSeries.Points(pointIndex + 1).XValue)
                Dim distanceToPrevious As Double = Math.Abs(e.NewPosition - CurrentlySelectedSeries.Points(pointIndex).XValue)
                ' Example: points at X 0, 10, 20 and a cursor at 14 give preceding index 1;
                ' distance 6 to the next against 4 to the previous keeps index 1, while 16 would
                ' move to index 2.
                If distanceToNext < distanceToPrevious Then pointIndex += 1
            End If
            ' Reads the same index from every active series, so each one must have at least
            ' pointIndex + 1 points or the Points indexer throws.
            SetCurrentYPoints(pointIndex)
            Dim xValue As Double = CurrentlySelectedSeries.Points(pointIndex).XValue
            CurrentChartArea.CursorX.Position = xValue
            RaiseEvent CursorPositionChanged(xValue)
        End If
    End Sub

    ''' <summary>
    ''' Entries follow ActiveSeries order, one per enabled series.
    ''' </summary>
    Private Sub SetCurrentYPoints(ByVal xIndex As Integer)
        CurrentYPoints.Clear()
        For Each activeSeriesItem As Series In ActiveSeries
            CurrentYPoints.Add(activeSeriesItem.Points(xIndex).YValues(0))
        Next
    End Sub

    ''' <summary>
    ''' This scans points in stored order, so it assumes X values rise with index. An exact match
    ''' returns its own index. Otherwise it returns the index just before the first larger X, or the
    ''' last index if every X is smaller than xValue.
    ''' </summary>
    Private Function GetNearestPreceedingPoint(ByVal xValue As Double) As Integer
        If CurrentlySelectedSeries IsNot Nothing Then
            For pointIndex As Integer = 0 To CurrentlySelectedSeries.Points.Count - 1
                Dim difference As Double = xValue - CurrentlySelectedSeries.Points.ElementAt(pointIndex).XValue
                Dim differenceSign As Double = Math.Sign(difference)
                If differenceSign = 0 Then Return pointIndex
                ' For an xValue below the first point this is -1.
                If differenceSign < 0 Then Return pointIndex - 1
            Next
            Return CurrentlySelectedSeries.Points.Count - 1
        End If
        ' With no selected series the first index is returned.
        Return 0
    End Function

    ''' <summary>
    ''' Refilled on each snapped cursor move; callers read it after CursorPositionChanged.
    ''' </summary>
    Public Property CurrentYPoints As List(Of Double) = New List(Of Double)

    Public Sub DisableAllSeries()
        ' Unlike DisableSeries, the axes are not refitted here.
        For Each chartSeries As Series In Chart1.Series
            chartSeries.Enabled = False
        Next
    End Sub

    Public Sub EnableSeries(ByVal series As Series)
        Try
            ' Looks up by name, so the argument only needs the name of a series in the chart; an
            ' unknown name changes nothing.
            Dim foundSeries As Series = Chart1.Series.FindByName(series.Name)
            If foundSeries IsNot Nothing Then
                foundSeries.Enabled = True
                SetYMaxMinValues()
            End If
        Catch ex As Exception
            Debug.DisplayError(ex, "")
        End Try
    End Sub

    Public Sub EnableSeriesBasedOnId(ByVal id As Integer)
    End Sub

    Public Sub DisableSeries(ByVal series As Series)
        Try
            Dim foundSeries As Series = Chart1.Series.FindByName(series.Name)
            If foundSeries IsNot Nothing Then
                foundSeries.Enabled = False
                SetYMaxMinValues()
            End If
        Catch ex As Exception
            Debug.DisplayError(ex, "")
        End Try
    End Sub

    ''' <summary>
    ''' Recentres the X window on xValue while keeping its width; 100 to 300 centred on 500 becomes
    ''' 400 to 600.
    ''' </summary>
    Public Sub FocusOnXPoint(ByVal xValue As Double)
        Try
            Dim visibleRange As Double = CurrentXMax - CurrentXMin
            Dim halfRange As Double = visibleRange / 2
            CurrentXMax = xValue + halfRange
            CurrentXMin = xValue - halfRange
        Catch ex As Exception
            Debug.DisplayError(ex, "")
        End Try
    End Sub

    ''' <summary>
    ''' Parent-size ratios replaced in Form1_Load and used by SetCorrectSize.
    ''' </summary>
    Private originalPercentWidthOfParent As Double = 100.0
    Private originalPercentHeightOfParent As Double = 100.0

    Private previousAnchorStyle As AnchorStyles = Nothing
    Private previousDockStyle As DockStyle = Nothing
    ''' <summary>
    ''' Toggles graph-only mode: entering it saves dock and anchor and fills the parent; leaving
    ''' restores them and resizes from the stored ratios, since Fill changed the size.
    ''' </summary>
    Private Sub GraphOnlyToolStripMenuItem_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles GraphOnlyToolStripMenuItem.Click

        If GraphOnlyToolStripMenuItem.Checked Then
            Me.Dock = previousDockStyle
            Me.Anchor = previousAnchorStyle
            GraphOnlyToolStripMenuItem.Checked = False
            SetCorrectSize()
        Else
            previousAnchorStyle = Me.Anchor
            previousDockStyle = Me.Dock
            Me.Dock = DockStyle.Fill

            GraphOnlyToolStripMenuItem.Checked = True
        End If

        ' Keeps the control above its siblings, so a filled chart covers them.
        Me.BringToFront()

    End Sub

    ''' <summary>
    ''' Requires a parent; a ratio of 0.5 with an 800-high parent gives a height of 400.
    ''' </summary>
    Private Sub SetCorrectSize()
        Me.Height = CInt(originalPercentHeightOfParent * Me.Parent.Height)
        Me.Width = CInt(originalPercentWidthOfParent * Me.Parent.Width)
    End Sub
End Class
