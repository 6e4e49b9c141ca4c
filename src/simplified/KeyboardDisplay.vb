' One shared Keyboard form serves every text box. AddKeyboardHandlerToTextboxes walks a form's
' whole control tree and hooks the MouseClick of each TextBox and RichTextBox to OpenKeyboard.
' OpenKeyboard places the keyboard near the bottom of the screen, loads it with the box's text,
' and copies the edited text back when the dialog returns OK. Each call adds the handler again, so
' a form passed twice shows the keyboard twice per click.
Imports System.Windows.Forms

Namespace simplified
Public Module KeyboardDisplay
    Private _keyboard As New Keyboard

    ''' <summary>
    ''' The module constructor runs once, before first use, so the Manual start position holds for
    ''' every later showing and the set Location is honoured.
    ''' </summary>
    Sub New()
        _keyboard.StartPosition = FormStartPosition.Manual
    End Sub

    Public Sub AddKeyboardHandlerToTextboxes(ByRef form As System.Windows.Forms.Form)
        For Each c As Control In form.Controls
            RecursiveAddHandler(c)
        Next
    End Sub

    Private Sub RecursiveAddHandler(ByRef theControl As Control)
        For Each c As Control In theControl.Controls
            RecursiveAddHandler(c)
        Next
        If TypeOf theControl Is TextBox Or TypeOf theControl Is RichTextBox Then
            AddHandler theControl.MouseClick, AddressOf OpenKeyboard
        End If
    End Sub

    Private Sub OpenKeyboard(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs)
        Try
            ' sender is late-bound, so Enabled and Text are looked up at run time, and a disabled
            ' box opens no keyboard.
            If sender.enabled = False Then Exit Sub
            'because the Keyboard is dependent on touch
            'set the positioning so it appears close 
            'to the textbox
            _keyboard.Location = GetCorrectPositioning(_keyboard.Size)
            _keyboard.InputText = sender.text
            If _keyboard.ShowDialog() = Windows.Forms.DialogResult.OK Then sender.text = _keyboard.InputText
        Catch ex As Exception
            Debug.DisplayError(ex, "")
            Windows.Forms.MessageBox.Show(MultiLang.Translate("An error occurred while displaying the on screen keyboard"), MultiLang.Translate("Error"), MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
    End Sub

    ''' <summary>
    ''' Centres the keyboard horizontally and lets its bottom edge reach 5 pixels past the
    ''' working-area height. For a 1920x1040 working area and an 800x300 keyboard, X = 560 and Y =
    ''' 745. The width difference is halved only when it is positive.
    ''' </summary>
    Private Function GetCorrectPositioning(formSize As Size) As Point
        Dim PS As Rectangle = Screen.PrimaryScreen.WorkingArea
        Dim locationHeight As Integer = PS.Height - formSize.Height + 5
        Dim locationWidth As Integer = PS.Width - formSize.Width
        If locationWidth > 0 Then locationWidth = CInt(locationWidth / 2)
        Dim _location As New Point(locationWidth, locationHeight)
        Return _location
    End Function
End Module
End Namespace
