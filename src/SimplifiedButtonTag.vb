''' <summary>
''' This clas is one step away from depricating the ControlPanel Button Command class
''' once its functionality has been built in the main class
''' in here, as the conversion class it is a temporary bridge that allows to not end up with two 
''' different class from having to do one job.
''' </summary>
''' <remarks></remarks>
Public Class SimplifiedButtonTag
    ''' <summary>
    ''' All arguments are optional: an empty tooltip, DefaultIcon and no tag.
    ''' </summary>
    Public Sub New(Optional toolTipText As String = "", Optional icon As SimplifiedIconSelection = SimplifiedIconSelection.DefaultIcon,
                   Optional tag As Object = Nothing)
        _toolTipText = toolTipText
        _icon = icon
        _tag = tag
    End Sub

    Private _tag As Object

    ''' <summary>
    ''' Tag holds any caller object; nothing here reads or checks it.
    ''' </summary>
    Public Property Tag As Object
        Get
            Return Me._tag
        End Get
        Set(ByVal value As Object)
            _tag = value
        End Set
    End Property
    Private _icon As SimplifiedIconSelection
    ''' <summary>
    ''' This is a field that is to have an expandable expression evaluating what Icon should be displayed
    ''' an instantiation of an IButtonBinder should act as Teh ToolStripButtonLayer, and would perform an 
    ''' evalaution of sorts to make the proper decision of what tl display, so selected_icon depends on that State Structure
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Property SelectedIcon As SimplifiedIconSelection
        Get
            Return _icon
        End Get
        Set(ByVal value As SimplifiedIconSelection)
            _icon = value
        End Set
    End Property
    Private _toolTipText As String
    ''' <summary>
    ''' This field contains the text to be shown on the visual controls property ToolTipText
    ''' it does not necessarily have to be really static, since conditional tooltips is a possibility
    ''' within this inteligent rendering of the control
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks>Need to be converted to a State Structure</remarks>
    Public Property ToolTipText As String
        Get
            Return _toolTipText
        End Get
        Set(ByVal value As String)
            _toolTipText = value
        End Set
    End Property
End Class
