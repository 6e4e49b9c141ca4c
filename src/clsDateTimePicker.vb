' Extends DateTimePicker so that Value can carry DBNull for data binding. A null is shown by
' swapping CustomFormat to a single space, with the old format saved, and a later real date
' restores it. The Value setter and the control's own ValueChanged event both go through
' SetDBValue.
Public Partial Class clsDateTimePicker

    Inherits System.Windows.Forms.DateTimePicker

    Private bIsNull As Boolean = False
    Private bReturnNull As Boolean = False
    Private oldCustomFormat As String
    Private SetValue As Boolean = False

    Public Sub New()
        MyBase.New()
        InitializeComponent()
    End Sub

    Private Sub SetDBValue(ByVal _Value As Object)
        ' The SetValue flag guards against re-entry, because the base value change below raises
        ' ValueChanged, which calls back into this method.
        If SetValue Then Return

        If IsDBNull(_Value) Then

            bReturnNull = True

            If Not bIsNull Then
                SetValue = True
                oldCustomFormat = Me.CustomFormat
                Me.CustomFormat = " "
                ' Nudging the base value by one second raises ValueChanged while SetValue is still
                ' True, so that nested call returns at once.
                MyBase.Value = MyBase.Value.AddSeconds(1)
                bIsNull = True
                SetValue = False
            End If

        Else

            bReturnNull = False

            MyBase.Value = Convert.ToDateTime(_Value)

            If bIsNull Then
                Me.CustomFormat = oldCustomFormat
                bIsNull = False
            End If

        End If
    End Sub

    <System.ComponentModel.Bindable(True), System.ComponentModel.Browsable(True)>
    Public Overloads Property Value As Object

        Get
            ' The getter keeps returning DBNull until a non-null value passes through SetDBValue.
            If bReturnNull Then
                Return DBNull.Value
            End If

            Return MyBase.Value
        End Get

        Set(ByVal value As Object)
            SetDBValue(value)
        End Set
    End Property

    Private Sub DBDateTimePicker_ValueChanged(ByVal sender As Object, ByVal e As EventArgs) Handles Me.ValueChanged
        ' When the user picks a date, the base value is never DBNull, so this clears the null
        ' state and restores the saved format.
        SetDBValue(DirectCast(sender, System.Windows.Forms.DateTimePicker).Value)
    End Sub

End Class
