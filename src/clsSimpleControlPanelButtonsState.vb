''' <summary>
''' Class created to make the state in which the buttons that are avaiable for controlling are administered.
''' </summary>
''' <remarks>Class was internally called Control Panel state so it sometimes uses ButtonState but for the most part
''' it uses Control Panel Buttons state.</remarks>
Public Class SimpleControlPanelButtonsState
    ''' <summary>
    ''' A structure held through an interface field is boxed. SetValues called through the field
    ''' changes that boxed copy, so the new state persists.
    ''' </summary>
    Private Structure InternalButtonState : Implements IButtonState

        Public Sub SetValues(visible As Boolean, enabled As Boolean) Implements IButtonState.SetValues
            Me.Visible = visible
            Me.Enabled = enabled
        End Sub

        Public Property Enabled As Boolean Implements IButtonState.Enabled

        Public Property Visible As Boolean Implements IButtonState.Visible
    End Structure
    Public MessageCenter As IButtonState = New InternalButtonState
    Public ComposeNote As IButtonState = New InternalButtonState
    Public TestSelection As IButtonState = New InternalButtonState
    Public FaultZone As IButtonState = New InternalButtonState
    Public TestHistory As IButtonState = New InternalButtonState
    Public GoBack As IButtonState = New InternalButtonState

    ''' <summary>
    ''' Every button starts visible; the argument only chooses whether they start enabled.
    ''' </summary>
    Public Sub New(Optional defaultEnabledForAll As Boolean = True)
        If defaultEnabledForAll Then
            EnableAll()
        Else
            DisableAll()
        End If

    End Sub

    Public Sub EnableAll()
        SetMassValues(True)
    End Sub

    Public Sub DisableAll()
        SetMassValues(False)
    End Sub

    ''' <summary>
    ''' Visible is always set to True, so DisableAll greys buttons out but never hides them.
    ''' </summary>
    Private Sub SetMassValues(switch As Boolean)
        ComposeNote.SetValues(True, switch)
        GoBack.SetValues(True, switch)
        ComposeNote.SetValues(True, switch)
        TestSelection.SetValues(True, switch)
        FaultZone.SetValues(True, switch)
        TestHistory.SetValues(True, switch)
        MessageCenter.SetValues(True, switch)
    End Sub
    Public Interface IButtonState
        Property Visible As Boolean
        Property Enabled As Boolean
        Sub SetValues(visible As Boolean, enabled As Boolean)

    End Interface
End Class
