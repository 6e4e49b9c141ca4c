''' <summary>
''' Shows a progress box whose panels, messages, side images and optional command button are set up
''' by a style preset. The constructor saves each panel's designer height and width, so the
''' visibility setters can collapse a panel to zero and shrink or grow the form by exactly that
''' saved amount. Callers set messages, images and button1, choose ProgressBoxStyle, then call
''' FormInit. FormInit runs the matching preset, which applies its settings through the public
''' property setters, so the layout changes go through the same collapse-and-restore logic. A click
''' on the command button invokes a method by reflection, using the array given to button1.
''' </summary>
Public Class frmProgressBar
#Region "variables"
    ''' <summary>
    ''' In each dimension array, index 0 holds the height and index 1 the width, as captured by
    ''' getDefaultDimensions.
    ''' </summary>
    Private panelBottomDim(1) As Integer
    Private panelLeftDim(1) As Integer
    Private panelRightDim(1) As Integer
    Private panelBottomMessagDim(1) As Integer
    Private panelTopMessageDim(1) As Integer
    Private panelBarDim(1) As Integer
    Private FormDim(1) As Integer
    ''' <summary>
    ''' Set to True once FormInit has run its preset.
    ''' </summary>
    Private isFormLoaded As Boolean

#End Region

#Region "Property Specific Variables"
    Public Enum ProgressBoxStyles
        defaultProgressGraphicsStyle
        defaultProgressBoxStyle
        EmaxTestingProgressBoxStyle
        MCETestingProgressBoxStyle
        DalnonorFavTestingProgressBoxStyle
        customProgressBoxStyle
    End Enum
    ''' <summary>
    ''' If the caller never sets ProgressBoxStyle, FormInit runs the box-type preset.
    ''' </summary>
    Dim _ProgressBoxStyle As ProgressBoxStyles = ProgressBoxStyles.defaultProgressBoxStyle
    Dim _isLeftImageVisible As Boolean = True
    Dim _isRightImageVisible As Boolean = True
    Dim _LeftImage As Image
    Dim _RightImage As Image
    Dim _cmdCaption As String
    Dim _topMessage() As String = Nothing
    Dim _bottomMessage() As String = Nothing
    ''' <summary>
    ''' Created in code, not by the designer; the constructor wires its Click event and centerbutton
    ''' places it.
    ''' </summary>
    Friend WithEvents _button1 As New System.Windows.Forms.Button
    Dim _isbuttonVisible As Boolean = True
    ''' <summary>
    ''' Read by initCommandButton and button_Click: element 0 is the caption, 1 the target object, 2
    ''' the method name, and 3 the argument array passed to Invoke.
    ''' </summary>
    Dim _objbutton1() As Object = Nothing
#End Region

#Region "Set Up"

    Public Sub New()

        ' This call is required by the Windows Form Designer.
        InitializeComponent()
        ' This must run after InitializeComponent so that the saved sizes are the designer sizes.
        ' The visibility setters compare the current panel sizes against them.
        Me.getDefaultDimensions()
        AddHandler _button1.Click, AddressOf button_Click
    End Sub

    Public Property ProgressBoxStyle() As ProgressBoxStyles
        Get
            Return _ProgressBoxStyle
        End Get
        Set(ByVal Value As ProgressBoxStyles)
            _ProgressBoxStyle = Value
            ' Setting the style does not change the layout; FormInit reads the stored value and
            ' applies the preset.
            Me.Validate()
        End Set
    End Property

    Public Property isLeftImageVisible() As Boolean
        Get
            Return _isLeftImageVisible
        End Get
        Set(ByVal Value As Boolean)
            _isLeftImageVisible = Value
            ' The form is resized as soon as this property is set, not when FormInit runs.
            Me.setPanelLeftView()
        End Set
    End Property

    Public Property isRightImageVisible() As Boolean
        Get
            Return _isRightImageVisible
        End Get
        Set(ByVal Value As Boolean)
            _isRightImageVisible = Value
            Me.setPanelRightView()
        End Set
    End Property

    Public Property LeftImage() As Image
        Get
            Return _LeftImage
        End Get
        Set(ByVal Value As Image)
            _LeftImage = Value
            PictureBoxLeft.Image = _LeftImage
            Me.Invalidate()
        End Set
    End Property

    Public Property RightImage() As Image
        Get
            Return _RightImage
        End Get
        Set(ByVal Value As Image)
            _RightImage = Value
            PictureBoxRight.Image = _RightImage
            Me.Invalidate()
        End Set
    End Property

    Public Property cmdCaption() As String
        Get
            Return _cmdCaption
        End Get
        Set(ByVal Value As String)
            _cmdCaption = Value
            Me.Invalidate()
        End Set
    End Property

    Public Property topMessage() As String()
        Get
            Return _topMessage
        End Get
        Set(ByVal Value As String())
            _topMessage = Value
            ' Lines replaces all text in the box, one element per line. The presets' three-element
            ' arrays, such as {"", text, ""}, put the text on the middle line.
            textBoxTop.Lines = _topMessage
        End Set
    End Property

    Public Property bottomMessage() As String()
        Get
            Return _bottomMessage
        End Get
        Set(ByVal Value As String())
            _bottomMessage = Value
            textBoxBottom.Lines = _bottomMessage
        End Set
    End Property

    Public Property isbuttonVisible() As Boolean
        Get
            Return _isbuttonVisible
        End Get
        Set(ByVal Value As Boolean)
            _isbuttonVisible = Value
            Me.setPanelBottomView()
        End Set
    End Property

    Public Property button1() As Object()
        Get
            Return _objbutton1
        End Get
        Set(ByVal Value As Object())
            _objbutton1 = Value
            ' Nothing disables the button; any array enables it and uses element 0 as its caption.
            Me.initCommandButton()
        End Set
    End Property

    ''' <summary>
    ''' Call this after setting messages. Each preset fills in a message only when it is still
    ''' Nothing, so caller text survives. The custom and Dalnonor styles change nothing here.
    ''' </summary>
    Public Sub FormInit()
        ' The Dalnonor value matches no Case, so for it only isFormLoaded is set.
        Select Case _ProgressBoxStyle
            Case ProgressBoxStyles.defaultProgressGraphicsStyle
                Me.initDefaultGraphicSetUp()
            Case ProgressBoxStyles.defaultProgressBoxStyle
                Me.initDefaultBoxSetUp()
            Case ProgressBoxStyles.EmaxTestingProgressBoxStyle
                Me.initEmaxTestingSetup()
            Case ProgressBoxStyles.MCETestingProgressBoxStyle
                Me.initMCETestingSetup()
            Case ProgressBoxStyles.customProgressBoxStyle
        End Select
        Me.isFormLoaded = True
    End Sub

    Private Sub initDefaultGraphicSetUp()
        Try
            Me.OsProgressBar1.opt_ProgressType = OSProgressBar.OSProgressTypeConstants.osGRAPHICTYPE
            Me.OsProgressBar1.opt_AutoProgressSpeed = 150
            If _topMessage Is Nothing Then
                Me.topMessage = New String() {"", belmemex.util.MultiLang.Translate("Loading Data"), ""}
            End If
            If _bottomMessage Is Nothing Then
                Me.bottomMessage = New String() {"", belmemex.util.MultiLang.Translate("Please Wait")}
            End If
            ' Hides both image panels and the button panel. Each panel that was showing shrinks
            ' the form by its saved size.
            Me.isRightImageVisible = False
            Me.isLeftImageVisible = False
            Me.isbuttonVisible = False
        Catch ex As Exception
        End Try
    End Sub

    Private Sub initDefaultBoxSetUp()
        Try
            Me.OsProgressBar1.opt_ProgressType = OSProgressBar.OSProgressTypeConstants.osBOXTYPE
            Me.OsProgressBar1.opt_AutoProgressSpeed = 150
            If _topMessage Is Nothing Then
                Me.topMessage = New String() {"", belmemex.util.MultiLang.Translate("Loading Data"), ""}
            End If
            If _bottomMessage Is Nothing Then
                Me.bottomMessage = New String() {"", belmemex.util.MultiLang.Translate("Please Wait")}
            End If
            Me.isRightImageVisible = False
            Me.isLeftImageVisible = False
            Me.isbuttonVisible = False
        Catch ex As Exception
        End Try
    End Sub

    Private Sub initEmaxTestingSetup()
        ' An exception in a preset ends it with no message, and the steps already done stay
        ' applied.
        Try
            Me.OsProgressBar1.opt_AutoProgressSpeed = 225
            Me.OsProgressBar1.opt_ProgressType = OSProgressBar.OSProgressTypeConstants.osCHART
            Me.OsProgressBar1.opt_ChartType = OSProgressBar.OSChartTypeConstants.osWAVE
            If _topMessage Is Nothing Then
                Me.topMessage = New String() {"", belmemex.util.MultiLang.Translate("Testing in Progress"), ""}
            End If
            If _bottomMessage Is Nothing Then
                Me.bottomMessage = New String() {"", belmemex.util.MultiLang.Translate("Please Wait")}
            End If
            Me.isRightImageVisible = False
            Me.isLeftImageVisible = True
            Me.isbuttonVisible = False
            ' Uses image index 0 for this style; the MCE preset uses index 1.
            Me.LeftImage = ImageList1.Images.Item(0)
        Catch ex As Exception
        End Try
    End Sub

    Private Sub initMCETestingSetup()
        Try
            Me.OsProgressBar1.opt_AutoProgressSpeed = 200
            Me.OsProgressBar1.opt_ProgressType = OSProgressBar.OSProgressTypeConstants.osCHART
            Me.OsProgressBar1.opt_ChartType = OSProgressBar.OSChartTypeConstants.osPULSE
            If _topMessage Is Nothing Then
                Me.topMessage = New String() {"", belmemex.util.MultiLang.Translate("Testing in Progress"), ""}
            End If
            If _bottomMessage Is Nothing Then
                Me.bottomMessage = New String() {"", belmemex.util.MultiLang.Translate("Please Wait")}
            End If
            Me.isRightImageVisible = False
            Me.isLeftImageVisible = True
            ' This preset leaves button visibility at whatever value it had before FormInit.
            Me.LeftImage = ImageList1.Images.Item(1)
        Catch ex As Exception
        End Try
    End Sub
    Private Sub initCustomTestingSetup()
        Try

        Catch ex As Exception
        End Try
    End Sub

    Private Sub getDefaultDimensions()
        ' Called only from the constructor, so these are the designer sizes. They must not be
        ' re-captured after a panel is collapsed, or the saved size would become 0.
        panelBottomDim(0) = Me.PanelBottom.Height
        panelBottomDim(1) = Me.PanelBottom.Width
        panelLeftDim(0) = Me.PanelLeft.Height
        panelLeftDim(1) = Me.PanelLeft.Width
        panelRightDim(0) = Me.PanelRight.Height
        panelRightDim(1) = Me.PanelRight.Width
        panelBottomMessagDim(0) = Me.PanelBottomMessage.Height
        panelBottomMessagDim(1) = Me.PanelBottomMessage.Width
        panelTopMessageDim(0) = Me.PanelTopMessage.Height
        panelTopMessageDim(1) = Me.PanelTopMessage.Width
        panelBarDim(0) = Me.PanelBar.Height
        panelBarDim(1) = Me.PanelBar.Width
        FormDim(0) = Me.Height
        FormDim(1) = Me.Width
    End Sub

    Private Sub initCommandButton()
        If _objbutton1 Is Nothing Then
            _button1.Enabled = False
        Else
            _button1.Enabled = True
            ' Element 0 is converted implicitly to the caption string. The whole array goes into
            ' Tag, so any handler can reach the target and method name.
            _button1.Text = _objbutton1(0)
            _button1.Tag = _objbutton1
        End If
    End Sub


#End Region

#Region "Set Up Sub's for Visible Property"

    Private Sub setPanelBottomView()
        ' The second condition on each branch makes repeated calls harmless. Showing a panel that
        ' is already at full height, or hiding one already at 0, changes nothing. With a saved
        ' height of 40 and a form height of 200, hiding sets the form to 160 and the panel to 0;
        ' showing again restores 200. A panel height that is neither 0 nor the saved value matches
        ' no branch.
        If _isbuttonVisible And Me.PanelBottom.Height = 0 Then
            Me.PanelBottom.Visible = True
            Me.Height = Me.Height + panelBottomDim(0)
            Me.PanelBottom.Height = panelBottomDim(0)
        ElseIf Not _isbuttonVisible And Me.PanelBottom.Height = panelBottomDim(0) Then
            Me.PanelBottom.Visible = False
            Me.Height = Me.Height - panelBottomDim(0)
            Me.PanelBottom.Height = 0
        End If
        ' Re-centers after any size change, because the button's position depends on the panel's
        ' current size.
        If _isbuttonVisible = True Then
            Me.centerbutton()
        End If
    End Sub

    Private Sub setPanelLeftView()
        ' Works like the bottom panel but on width. With a saved width of 64 and a form width of
        ' 400, hiding sets the form to 336.
        If _isLeftImageVisible And Me.PanelLeft.Width = 0 Then
            Me.PanelLeft.Visible = True
            Me.Width = Me.Width + panelLeftDim(1)
            Me.PanelLeft.Width = panelLeftDim(1)
        ElseIf Not _isLeftImageVisible And Me.PanelLeft.Width = panelLeftDim(1) Then
            Me.PanelLeft.Visible = False
            Me.Width = Me.Width - panelLeftDim(1)
            Me.PanelLeft.Width = 0
        End If
        If _isbuttonVisible = True Then
            Me.centerbutton()
        End If
    End Sub

    Private Sub setPanelRightView()
        ' The right panel follows the same width rule, so hiding both side panels narrows the form
        ' by the sum of their saved widths.
        If _isRightImageVisible And Me.PanelRight.Width = 0 Then
            Me.PanelRight.Visible = True
            Me.Width = Me.Width + panelRightDim(1)
            Me.PanelRight.Width = panelRightDim(1)
        ElseIf Not _isRightImageVisible And Me.PanelRight.Width = panelRightDim(1) Then
            Me.PanelRight.Visible = False
            Me.Width = Me.Width - panelRightDim(1)
            Me.PanelRight.Width = 0
        End If
        If _isbuttonVisible = True Then
            Me.centerbutton()
        End If
    End Sub

    ''' <summary>
    ''' If no method is found, the click does nothing. Any exception from lookup or invocation is
    ''' shown in a message box.
    ''' </summary>
    Private Sub button_Click(ByVal sender As Object, ByVal e As EventArgs)
        Try
            ' The method name comes from element 2 and is passed to getMember with the target from
            ' element 1.
            Dim methodName() As String = {_objbutton1(2)}
            Dim myMethod As Reflection.MethodInfo = belmemex.util.General.getMember(_objbutton1(1), methodName, True)
            If myMethod Is Nothing Then
                Exit Sub
            Else
                ' Element 3 is passed as the parameter array, so its length and types must match
                ' the found method.
                myMethod.Invoke(_objbutton1(1), _objbutton1(3))
            End If
        Catch ex As Exception
            ' GetBaseException unwraps the TargetInvocationException that Invoke raises, so the
            ' message shown is the one thrown by the invoked method.
            MessageBox.Show(ex.GetBaseException().Message)
        End Try
    End Sub
    Private Sub centerbutton()
        ' Positions are relative to PanelBottom. The division gives a Double, which is rounded
        ' back to Integer using banker's rounding. A panel width of 300 and a button width of 75
        ' give 150 - 37.5 = 112.5, which rounds to 112.
        _button1.Left = (Me.PanelBottom.Width / 2) - (_button1.Width / 2)
        _button1.Top = (Me.PanelBottom.Height / 2) - (_button1.Height / 2)
    End Sub

#End Region

End Class
