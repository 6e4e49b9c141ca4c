''' <summary>
''' Busy indicator hosted by frmProgressBar. With opt_AutoProgress on, a timer moves opt_Position
''' (0 to 100) every opt_AutoProgressSpeed milliseconds, left to right and back, and the control
''' paints it as a line, as boxes, with the two images or as a wave or pulse chart.
''' </summary>
Public Class OSProgressBar
    Inherits System.Windows.Forms.Control

#Region "Enums"
    Public Enum OSProgressTypeConstants
        osLINE
        osBOXTYPE
        osGRAPHICTYPE
        osCHART
    End Enum

    Public Enum OSChartTypeConstants
        osWAVE
        osPULSE
    End Enum

    Public Enum OSProgressBoxStyleConstants
        osSOLIDSAMESIZE
    End Enum

    Public Enum OSProgressStyleConstants
        osLEFTANDRIGHT
    End Enum
#End Region

#Region "variables"
    Private Const STEP_SIZE As Integer = 5
    Private Const BOX_COUNT As Integer = 10
    ''' <summary>
    ''' Created with the control but left disabled until opt_AutoProgress turns it on, so a new bar
    ''' stays still at position 0.
    ''' </summary>
    Private WithEvents _timer As New System.Windows.Forms.Timer
    ''' <summary>
    ''' Always +1 or -1; each tick moves the position by _direction * STEP_SIZE and the tick handler
    ''' flips the sign at either end.
    ''' </summary>
    Private _direction As Integer = 1
    Private _autoProgress As Boolean
    ''' <summary>
    ''' With STEP_SIZE 5 a pass from 0 to 100 takes 20 ticks, so at the default 100 ms one sweep
    ''' lasts about two seconds.
    ''' </summary>
    Private _autoProgressSpeed As Integer = 100
    Private _position As Integer
    ''' <summary>
    ''' Kept at 2 or more by its setter, because the pulse chart divides by one less than this count
    ''' and DrawLines needs at least two points.
    ''' </summary>
    Private _chartNumPoints As Integer = 8
    Private _chartPulseTailLength As Integer = 2
    Private _chartWaveLine1Cnt As Integer = 1
    Private _chartWaveLine2Cnt As Integer = 1
    Private _indicatorColor As Color = Color.Green
    Private _indicator2Color As Color = Color.Blue
    Private _line1Color As Color = Color.Red
    Private _line2Color As Color = Color.Blue
    Private _line2IsShowing As Boolean
    Private _showBorder As Boolean = True
    Private _normalImage As Image
    Private _pointImage As Image
    Private _chartType As OSChartTypeConstants = OSChartTypeConstants.osWAVE
    Private _progressBoxStyle As OSProgressBoxStyleConstants = OSProgressBoxStyleConstants.osSOLIDSAMESIZE
    Private _progressStyle As OSProgressStyleConstants = OSProgressStyleConstants.osLEFTANDRIGHT
    Private _progressType As OSProgressTypeConstants = OSProgressTypeConstants.osLINE
#End Region

    Public Sub New()
        MyBase.New()
        ' Every shape is scaled from Width and Height, so ResizeRedraw repaints the whole control
        ' on any resize; user painting with double buffering keeps the moving indicator from
        ' flickering.
        Me.SetStyle(ControlStyles.AllPaintingInWmPaint Or ControlStyles.UserPaint Or ControlStyles.OptimizedDoubleBuffer Or ControlStyles.ResizeRedraw, True)
        ' Copies the default speed into the timer so the first ticks use it even if
        ' opt_AutoProgressSpeed is never set.
        _timer.Interval = _autoProgressSpeed
    End Sub

#Region "Properties"
    ''' <summary>
    ''' Starts or stops the timer that moves the position.
    ''' </summary>
    Public Property opt_AutoProgress() As Boolean
        Get
            Return _autoProgress
        End Get
        Set(ByVal Value As Boolean)
            _autoProgress = Value
            _timer.Enabled = Value
        End Set
    End Property

    ''' <summary>
    ''' Milliseconds between two steps of the position.
    ''' </summary>
    Public Property opt_AutoProgressSpeed() As Integer
        Get
            Return _autoProgressSpeed
        End Get
        Set(ByVal Value As Integer)
            ' Values below 1 become 1, because Timer.Interval accepts only positive values.
            _autoProgressSpeed = Math.Max(1, Value)
            _timer.Interval = _autoProgressSpeed
        End Set
    End Property

    ''' <summary>
    ''' Position of the indicator in percent, held between 0 and 100.
    ''' </summary>
    Public Property opt_Position() As Integer
        Get
            Return _position
        End Get
        Set(ByVal Value As Integer)
            ' Out-of-range values are clamped rather than rejected; setting 150 stores 100 and -3
            ' stores 0, and every change triggers a repaint, which also repaints on each timer
            ' tick.
            _position = Math.Max(0, Math.Min(100, Value))
            Me.Invalidate()
        End Set
    End Property

    Public Property opt_ChartNumPoints() As Integer
        Get
            Return _chartNumPoints
        End Get
        Set(ByVal Value As Integer)
            ' Raised to 2 at least; drawWave draws cycles times this count plus one points, and
            ' the pulse chart draws exactly this many.
            _chartNumPoints = Math.Max(2, Value)
            Me.Invalidate()
        End Set
    End Property

    Public Property opt_ChartPulseTailLength() As Integer
        Get
            Return _chartPulseTailLength
        End Get
        Set(ByVal Value As Integer)
            ' 0 leaves only the head spike, with full height mid * 1 / 1.
            _chartPulseTailLength = Math.Max(0, Value)
            Me.Invalidate()
        End Set
    End Property

    Public Property opt_ChartWaveLine1Cnt() As Integer
        Get
            Return _chartWaveLine1Cnt
        End Get
        Set(ByVal Value As Integer)
            ' Taken as given; drawWave uses at least one cycle's worth of points, but the sine
            ' itself uses the raw count, so 0 draws a flat line whose height follows the position.
            _chartWaveLine1Cnt = Value
            Me.Invalidate()
        End Set
    End Property

    Public Property opt_ChartWaveLine2Cnt() As Integer
        Get
            Return _chartWaveLine2Cnt
        End Get
        Set(ByVal Value As Integer)
            _chartWaveLine2Cnt = Value
            Me.Invalidate()
        End Set
    End Property

    Public Property opt_IndicatorColor() As Color
        Get
            Return _indicatorColor
        End Get
        Set(ByVal Value As Color)
            _indicatorColor = Value
            Me.Invalidate()
        End Set
    End Property

    Public Property opt_Indicator2Color() As Color
        Get
            Return _indicator2Color
        End Get
        Set(ByVal Value As Color)
            _indicator2Color = Value
            Me.Invalidate()
        End Set
    End Property

    Public Property opt_Line1Color() As Color
        Get
            Return _line1Color
        End Get
        Set(ByVal Value As Color)
            _line1Color = Value
            Me.Invalidate()
        End Set
    End Property

    Public Property opt_Line2Color() As Color
        Get
            Return _line2Color
        End Get
        Set(ByVal Value As Color)
            _line2Color = Value
            Me.Invalidate()
        End Set
    End Property

    Public Property opt_Line2ISShowing() As Boolean
        Get
            Return _line2IsShowing
        End Get
        Set(ByVal Value As Boolean)
            _line2IsShowing = Value
            Me.Invalidate()
        End Set
    End Property

    Public Property opt_ShowBorder() As Boolean
        Get
            Return _showBorder
        End Get
        Set(ByVal Value As Boolean)
            _showBorder = Value
            Me.Invalidate()
        End Set
    End Property

    ''' <summary>
    ''' Tiled over the bar by osGRAPHICTYPE.
    ''' </summary>
    Public Property opt_NormalImage() As Image
        Get
            Return _normalImage
        End Get
        Set(ByVal Value As Image)
            _normalImage = Value
            Me.Invalidate()
        End Set
    End Property

    ''' <summary>
    ''' Drawn at the position by osGRAPHICTYPE.
    ''' </summary>
    Public Property opt_PointImage() As Image
        Get
            Return _pointImage
        End Get
        Set(ByVal Value As Image)
            _pointImage = Value
            Me.Invalidate()
        End Set
    End Property

    Public Property opt_ChartType() As OSChartTypeConstants
        Get
            Return _chartType
        End Get
        Set(ByVal Value As OSChartTypeConstants)
            _chartType = Value
            Me.Invalidate()
        End Set
    End Property

    Public Property opt_ProgressBoxStyle() As OSProgressBoxStyleConstants
        Get
            Return _progressBoxStyle
        End Get
        Set(ByVal Value As OSProgressBoxStyleConstants)
            _progressBoxStyle = Value
            Me.Invalidate()
        End Set
    End Property

    Public Property opt_ProgressStyle() As OSProgressStyleConstants
        Get
            Return _progressStyle
        End Get
        Set(ByVal Value As OSProgressStyleConstants)
            _progressStyle = Value
        End Set
    End Property

    Public Property opt_ProgressType() As OSProgressTypeConstants
        Get
            Return _progressType
        End Get
        Set(ByVal Value As OSProgressTypeConstants)
            _progressType = Value
            Me.Invalidate()
        End Set
    End Property
#End Region

#Region "Progress and Painting"
    ''' <summary>
    ''' osLEFTANDRIGHT runs the position up to 100, then back down to 0, and so on.
    ''' </summary>
    Private Sub _timer_Tick(ByVal sender As Object, ByVal e As EventArgs) Handles _timer.Tick
        ' Checks the next position before stepping; at 100 moving up, 105 would be over, so the
        ' direction flips and the tick goes to 95, and at 0 moving down it goes to 5, so each end
        ' shows for one tick.
        If _position + _direction * STEP_SIZE > 100 Or _position + _direction * STEP_SIZE < 0 Then
            _direction = -_direction
        End If
        ' Goes through the property so the value is clamped and the control repaints; if the
        ' position was set by hand to 98 while rising, 103 flips the direction and it drops to 93
        ' without reaching 100.
        Me.opt_Position = _position + _direction * STEP_SIZE
    End Sub

    Protected Overrides Sub OnPaint(ByVal e As PaintEventArgs)
        MyBase.OnPaint(e)
        Try
            Dim g As Graphics = e.Graphics
            ' One pixel smaller than the client size because DrawRectangle covers width plus one
            ' pixels, so the border still fits inside the control.
            Dim area As New Rectangle(0, 0, Me.Width - 1, Me.Height - 1)
            ' Pixel where the indicator ends; with Width 201 the area is 200 wide and position 30
            ' gives 60.
            Dim headX As Integer = CInt(area.Width * _position / 100)
            Select Case _progressType
                Case OSProgressTypeConstants.osLINE
                    Using brush As New SolidBrush(_indicatorColor)
                        ' Fills the full control height; the border is drawn last, so it stays
                        ' visible over the fill.
                        g.FillRectangle(brush, 0, 0, headX, Me.Height)
                    End Using
                Case OSProgressTypeConstants.osBOXTYPE
                    ' osSOLIDSAMESIZE: equal solid boxes, filled up to the position, the last one in the second colour.
                    Dim boxWidth As Single = CSng(area.Width / BOX_COUNT)
                    ' Rounds up so any part of a box counts; with 10 boxes position 30 fills 3, 31
                    ' fills 4 and 0 fills none.
                    Dim filled As Integer = CInt(Math.Ceiling(_position * BOX_COUNT / 100))
                    For i As Integer = 0 To filled - 1
                        Using brush As New SolidBrush(If(i = filled - 1, _indicator2Color, _indicatorColor))
                            ' Each box is inset by one pixel on both sides, so with a 20-pixel box
                            ' width each one is 18 wide with 2-pixel gaps.
                            g.FillRectangle(brush, i * boxWidth + 1, 1, boxWidth - 2, area.Height - 1)
                        End Using
                    Next
                Case OSProgressTypeConstants.osGRAPHICTYPE
                    If _normalImage IsNot Nothing Then
                        ' Tiles the image from the left edge until the area is covered; Math.Max
                        ' keeps the step positive for a zero-width image.
                        For x As Integer = 0 To area.Width Step Math.Max(1, _normalImage.Width)
                            g.DrawImage(_normalImage, x, 0)
                        Next
                    End If
                    If _pointImage IsNot Nothing Then
                        ' The point image ends at headX, so its right edge marks the position, and
                        ' it is held at x 0 when headX is smaller than the image.
                        g.DrawImage(_pointImage, Math.Max(0, headX - _pointImage.Width), 0)
                    End If
                Case OSProgressTypeConstants.osCHART
                    Me.paintChart(g, area)
            End Select
            If _showBorder Then
                g.DrawRectangle(SystemPens.ControlDark, area)
            End If
        Catch ex As Exception
            ' Any exception while drawing goes to Debug.DisplayError instead of leaving OnPaint.
            Debug.DisplayError(ex, "")
        End Try
    End Sub

    ''' <summary>
    ''' osWAVE draws one or two sine lines of opt_ChartWaveLine1Cnt/2Cnt cycles, opt_ChartNumPoints
    ''' points a cycle, shifted by the position.
    ''' osPULSE draws a flat line with a spike at the position and opt_ChartPulseTailLength smaller
    ''' spikes behind it.
    ''' </summary>
    Private Sub paintChart(ByVal g As Graphics, ByVal area As Rectangle)
        Dim mid As Single = area.Height / 2.0F
        ' Maps position to a full turn of phase, so 25 gives pi/2 and 100 returns the wave to
        ' where it started at 0.
        Dim phase As Double = _position / 100.0 * 2 * Math.PI
        If _chartType = OSChartTypeConstants.osWAVE Then
            Me.drawWave(g, area, _line1Color, _chartWaveLine1Cnt, phase)
            If _line2IsShowing Then
                ' The negated phase makes the second line move against the first as the position
                ' changes.
                Me.drawWave(g, area, _line2Color, _chartWaveLine2Cnt, -phase)
            End If
        Else
            Dim pts(_chartNumPoints - 1) As PointF
            ' Index of the spike point; with 8 points and position 50, 3.5 is rounded by CInt to
            ' 4.
            Dim head As Integer = CInt(_position * (_chartNumPoints - 1) / 100)
            For i As Integer = 0 To _chartNumPoints - 1
                Dim behind As Integer = head - i
                Dim amp As Single = 0
                If behind >= 0 And behind <= _chartPulseTailLength Then
                    ' Heights fall off linearly behind the head; with tail 2, points 4, 3 and 2
                    ' get mid, two thirds of mid and one third of mid, and the rest stay on the
                    ' centre line.
                    amp = mid * (_chartPulseTailLength + 1 - behind) / (_chartPulseTailLength + 1)
                End If
                ' Amplitudes are subtracted from mid, so spikes point up toward the top edge, and
                ' the points are spread evenly from 0 to the area width.
                pts(i) = New PointF(CSng(i * area.Width / (_chartNumPoints - 1)), mid - amp)
            Next
            Using pen As New Pen(_line1Color)
                g.DrawLines(pen, pts)
            End Using
        End If
    End Sub

    Private Sub drawWave(ByVal g As Graphics, ByVal area As Rectangle, ByVal lineColor As Color, ByVal cycles As Integer, ByVal phase As Double)
        Dim mid As Single = area.Height / 2.0F
        ' One cycle with 8 points per cycle gives 9 points, x running from 0 to 1 in eighths, so
        ' the line reaches both edges.
        Dim count As Integer = Math.Max(1, cycles) * _chartNumPoints + 1
        Dim pts(count - 1) As PointF
        For i As Integer = 0 To count - 1
            Dim x As Double = i / (count - 1)
            ' Amplitude mid - 1 keeps the curve one pixel inside the top and bottom edges, and a
            ' positive sine is drawn above the centre line.
            pts(i) = New PointF(CSng(x * area.Width), CSng(mid - (mid - 1) * Math.Sin(x * cycles * 2 * Math.PI + phase)))
        Next
        Using pen As New Pen(lineColor)
            g.DrawLines(pen, pts)
        End Using
    End Sub

    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing Then
            ' The timer is a field rather than a registered component, so it is disposed here so
            ' it cannot tick on a disposed control.
            _timer.Dispose()
        End If
        MyBase.Dispose(disposing)
    End Sub
#End Region

End Class
