Option Explicit On

'*****************************************************************************************
'Description: Base form / control class for the Client toolset
'
'Add UI close behavior when the form is closed on redclick or close button - 08\23\07
'Control positioning is based on runtime monitor resolution
'*****************************************************************************************
''' <summary>
''' This file does not turn on Option Strict, so calls on References.UI are late-bound and resolved
''' at run time. Properties read and write the shared ReferenceObjects rather than form-local state.
''' </summary>
Public Class BelmemexForm : Inherits System.Windows.Forms.Form
    Private _references As New ReferenceObjects

    Private _displayedAsDialog As Boolean = False
    Private _hasKeyboardEvent As Boolean = False
    Private _addedFormTracking As Boolean = False

    Public Sub setReferences(ByRef referenceObject As ReferenceObjects)
        _references = referenceObject
    End Sub

    Public Property References() As ReferenceObjects
        Get
            Return _references
        End Get
        Set(ByVal value As ReferenceObjects)
            _references = value
        End Set
    End Property

    Public Property Report() As Object
        Get
            Return _references.Report
        End Get
        Set(ByVal value As Object)
            _references.Report = value
        End Set
    End Property

    Public Property UI() As Object
        Get
            Return _references.UI
        End Get
        Set(ByVal value As Object)
            _references.UI = value
        End Set
    End Property

    Public Property AssemblyLocation() As String
        Get
            Return _references.Location
        End Get
        Set(ByVal value As String)
            _references.Location = value
        End Set
    End Property

    Public Property PdO() As Object
        Get
            Return _references.Pdo
        End Get
        Set(ByVal value As Object)
            _references.Pdo = value
        End Set
    End Property

    Public ReadOnly Property SiteCode()
        Get
            Return _references.ActiveSiteCode
        End Get
    End Property

    Public Property AzureBus() As Object
        Get
            Return _references.AzureBus
        End Get
        Set(ByVal value As Object)
            _references.AzureBus = value
        End Set
    End Property


    Public ReadOnly Property ActiveAsset() As selection.Asset
        Get
            Return _references.ActiveAsset
        End Get
    End Property

    ''' <summary>
    ''' Uses the first row in the first table whose name equals this form's Name. With no matching
    ''' row, size and location stay as they are. Errors are reported, not thrown.
    ''' </summary>
    Public Sub ResizeForm(ByVal sizingDataset As DataSet)

        Try

            Dim rows() As DataRow = sizingDataset.Tables(0).Select(String.Format("name = '{0}'", Name))
            If rows.Length > 0 Then
                Dim row As DataRow = rows(0)

                With row
                    Dim formWidth As Integer = Width
                    Dim formHeight As Integer = Height
                    Dim formLocation As Point = Location

                    ' Figure out if the width/height values are percentages
                    If CBool(.Item("is_percent")) Then
                        Dim workspace As Size
                        ' can also resolve with the current resolution of the monitor (this is same as workspace with 1200px width)
                        workspace = References.UI.GetWorkspaceSize

                        ' Percent rows hold fractions of the workspace. For example, width 0.5 on
                        ' a 1200 px wide workspace gives 600, and xlocation 0.25 gives X = 300.
                        formWidth = CInt(workspace.Width * MultiLang.ParseNumberToInvariantCulture(.Item("width")))
                        formHeight = CInt(workspace.Height * MultiLang.ParseNumberToInvariantCulture(.Item("height")))

                        formLocation.X = CInt(workspace.Width * MultiLang.ParseNumberToInvariantCulture(.Item("xlocation")))
                        formLocation.Y = CInt(workspace.Height * MultiLang.ParseNumberToInvariantCulture(.Item("ylocation")))
                    Else
                        ' Non-percent rows hold absolute pixel values.
                        formWidth = CInt(.Item("width"))
                        formHeight = CInt(.Item("height"))

                        formLocation.X = CInt(.Item("xlocation"))
                        formLocation.Y = CInt(.Item("ylocation"))
                    End If

                    ' Set the form size and location
                    Size = New Size(formWidth, formHeight)
                    ' Location is set after Size, so a failure here leaves the new size applied.
                    Location = formLocation
                End With
            End If
        Catch ex As Exception
            Debug.DisplayError(ex, "Error while attempting to resize the forms")
        End Try
    End Sub

    ''' <summary>
    ''' With asDialog the form opens modally and is not passed to addform. Otherwise it is
    ''' registered with the UI before it is shown.
    ''' </summary>
    Public Overloads Sub Show(Optional ByVal asDialog As Boolean = False)
        Try

            If References.UI.RunningInSimplified Then
                Try
                    ' The flag keeps keyboard handlers from being attached again each time the
                    ' same form is shown.
                    If Not _hasKeyboardEvent And CType(UI.SystemPreferences(), SystemPreferencesDS).StationTester(0).DisplayOnScreenKeyboard Then
                        simplified.KeyboardDisplay.AddKeyboardHandlerToTextboxes(Me)
                        _hasKeyboardEvent = True
                    End If
                    If asDialog Then
                        ShowAsDialog()
                    Else
                        'hide main toolbar
                        References.UI.hideToolbar()

                        References.UI.addform(Me)

                        MyBase.Show()
                        'restore main tool bar - 08\23\07
                        References.UI.showToolbar()
                    End If
                Catch ex As NullReferenceException
                    Debug.DisplayError(ex, "")
                End Try
            Else
                If asDialog Then
                    ShowAsDialog()
                Else
                    References.UI.addform(Me)
                    MyBase.Show()
                End If

            End If

        Catch ex As Exception
            Debug.DisplayError(ex, "")
        End Try
    End Sub

    ''' <summary>
    ''' ShowDialog needs a top-level form that is not already visible, so the parent is detached and
    ''' the form hidden first.
    ''' </summary>
    Private Sub ShowAsDialog()
        If Me.Parent IsNot Nothing Then
            Me.Parent = Nothing
        End If
        Me.TopLevel = True
        Me.Visible = False
        Try
            ' Set before ShowDialog so OnFormClosing skips removal from form tracking unless the
            ' constructor registered the form. Nothing resets it, so once an untracked form has
            ' been a dialog, later closes also skip removal.
            _displayedAsDialog = True
            ' The UI object is passed as the dialog owner.
            ShowDialog(_references.UI)
        Catch ex As Exception
            Debug.DisplayError(ex, "")
        End Try
    End Sub

    ''' <summary>
    ''' The base call runs first so closing handlers can set e.Cancel. Only a close that goes ahead
    ''' is removed from tracking. The key is GetHashCode, the same key the constructor registers
    ''' with.
    ''' </summary>
    Protected Overrides Sub OnFormClosing(ByVal e As FormClosingEventArgs)
        Try
            MyBase.OnFormClosing(e)
            If Not e.Cancel AndAlso (Not _displayedAsDialog OrElse _addedFormTracking) Then
                If _references.UI IsNot Nothing Then _references.UI.openformdata.CloseFormForGood(Me.GetHashCode)
            End If
        Catch ex As Exception
            Debug.DisplayError(ex, "")
        End Try
    End Sub

    ''' <summary>
    ''' Keeps the field-initialized ReferenceObjects and does no form tracking.
    ''' </summary>
    Public Sub New()
        MyBase.New()
    End Sub

    Public Sub New(ByRef refs As ReferenceObjects, Optional ByVal addFormTracking As Boolean = True)
        MyBase.New()
        _references = refs
        If addFormTracking Then
            ' Text is read before any derived constructor body runs, so a caption set later is not
            ' what gets registered.
            If _references.UI IsNot Nothing Then
                _references.UI.openformdata.addForm(Me.GetHashCode, Me.Text, Me)
                _addedFormTracking = True
            End If
        End If
    End Sub

End Class
