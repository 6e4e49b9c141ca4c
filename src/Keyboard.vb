''' <summary>
''' An on-screen keyboard dialog that builds text in tbInput from button clicks. Every control in
''' gbLetters is wired to LetterButtonPressed, which toggles Shift or Caps Lock, deletes a
''' character, or appends the button's caption. Two flags hold the Shift and Caps Lock state, and
''' each toggle relabels the letter buttons through ChangeCase. Shift turns itself off after one
''' appended character. Callers preset or read the text through InputText and check DialogResult
''' once the form closes.
''' </summary>
Public Class Keyboard

    ''' <summary>
    ''' Maps each lowercase letter to its capital and each digit to its shifted symbol;
    ''' InitializeHash fills it once.
    ''' </summary>
    Private _capsKeys As Dictionary(Of String, String)
    Private _capsLockOn As Boolean
    Private _shiftOn As Boolean

    Public Sub New()

        ' This call is required by the designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.
        InitializeHash()
        ' Must run after InitializeComponent, because the buttons in gbLetters only exist once the
        ' designer code has run.
        InitializeHandlers()

        _capsLockOn = False
        _shiftOn = False

    End Sub

    Private Sub InitializeHash()

        _capsKeys = New Dictionary(Of String, String)

        _capsKeys.Add("a", "A")
        _capsKeys.Add("b", "B")
        _capsKeys.Add("c", "C")
        _capsKeys.Add("d", "D")
        _capsKeys.Add("e", "E")
        _capsKeys.Add("f", "F")
        _capsKeys.Add("g", "G")
        _capsKeys.Add("h", "H")
        _capsKeys.Add("i", "I")
        _capsKeys.Add("j", "J")
        _capsKeys.Add("k", "K")
        _capsKeys.Add("l", "L")
        _capsKeys.Add("m", "M")
        _capsKeys.Add("n", "N")
        _capsKeys.Add("o", "O")
        _capsKeys.Add("p", "P")
        _capsKeys.Add("q", "Q")
        _capsKeys.Add("r", "R")
        _capsKeys.Add("s", "S")
        _capsKeys.Add("t", "T")
        _capsKeys.Add("u", "U")
        _capsKeys.Add("v", "V")
        _capsKeys.Add("w", "W")
        _capsKeys.Add("x", "X")
        _capsKeys.Add("y", "Y")
        _capsKeys.Add("z", "Z")

        _capsKeys.Add("1", "!")
        _capsKeys.Add("2", "@")
        _capsKeys.Add("3", "#")
        _capsKeys.Add("4", "$")
        _capsKeys.Add("5", "%")
        _capsKeys.Add("6", "^")
        _capsKeys.Add("7", "&")
        _capsKeys.Add("8", "*")
        _capsKeys.Add("9", "(")
        _capsKeys.Add("0", ")")

    End Sub

    Private Sub InitializeHandlers()

        For Each c As Control In gbLetters.Controls
            AddHandler c.Click, AddressOf LetterButtonPressed
        Next

    End Sub

    Private Sub AddLetter(ByVal letter As String)

        tbInput.AppendText(letter)

        ' Shift applies to one character only, so after appending, FlipShift clears it and
        ' restores the captions.
        If _shiftOn Then
            FlipShift()
        End If

    End Sub

    Private Sub btnOkay_Click(sender As Object, e As EventArgs) Handles btnOkay.Click

        Me.DialogResult = DialogResult.OK
        Me.Close()

    End Sub

    Private Sub btnCancel_Click(sender As Object, e As EventArgs) Handles btnCancel.Click

        ' On a form shown with ShowDialog, assigning DialogResult is enough to close it.
        Me.DialogResult = DialogResult.Cancel

    End Sub

    Public Property InputText() As String
        Get
            Return tbInput.Text
        End Get
        Set(value As String)
            tbInput.Text = value
        End Set
    End Property

    Private Sub Keyboard_Load(sender As Object, e As EventArgs) Handles MyBase.Load

        ' The guard matters because on empty text TextLength - 1 is -1, and a negative
        ' SelectionStart throws.
        If tbInput.TextLength > 0 Then
            tbInput.SelectionStart = tbInput.TextLength - 1
        End If

    End Sub

    ''' <summary>
    ''' The location String is converted implicitly to a number, and the character just before that
    ''' position is removed. For "abc" at 3, this gives "ab" &amp; "" = "ab". Empty text or location
    ''' 0 leaves the text unchanged.
    ''' </summary>
    Private Sub btnBackSpace_Click(location As String)

        Dim text As String = tbInput.Text

        If text.Length > 0 And location > 0 Then
            Dim firstHalf As String = text.Substring(0, location - 1)
            Dim secondHalf As String = text.Substring(location)
            tbInput.Text = firstHalf & secondHalf
        End If

    End Sub

    Private Sub LetterButtonPressed(sender As Object, e As EventArgs)

        ' The caption is read late-bound from sender. Any caption other than the three control
        ' names is appended as typed.
        Dim letter As String = sender.text

        Select Case letter
            Case "Shift"
                FlipShift()
                Exit Sub
            Case "Caps Lock"
                FlipCapsLock()
                Exit Sub
            Case "Backspace"
                btnBackSpace_Click(tbInput.TextLength)
                Exit Sub
        End Select

        AddLetter(letter)
        tbInput.ScrollToCaret()

    End Sub

    Private Sub FlipShift()

        'Since shift is a toggle, we just need to see which way we are now going and set appropriately.
        _shiftOn = Not _shiftOn

        ' Shift inverts Caps Lock. With caps on, pressing Shift gives lowercase and releasing it
        ' returns to uppercase; without caps, Shift alone decides.
        If _capsLockOn And _shiftOn Then
            ChangeCase(False)
        ElseIf _capsLockOn And Not _shiftOn Then
            ChangeCase(True)
        Else
            ChangeCase(_shiftOn)
        End If

    End Sub

    Private Sub FlipCapsLock()

        'Simple toggle caps lock to it's opposite state
        _capsLockOn = Not _capsLockOn
        ChangeCase(_capsLockOn)

    End Sub

    Private Sub ChangeCase(goToUpper As Boolean)

        For Each c As Control In gbLetters.Controls

            ' Control buttons are skipped so their captions still match the Select Case in
            ' LetterButtonPressed.
            If Not IsControlButton(c) Then
                c.Text = PutInCorrectCase(c, goToUpper)
            End If

        Next

    End Sub

    Private Function PutInCorrectCase(ByRef button As Button, toUpper As Boolean) As String

        ' For a tagged button, each call swaps Text and Tag whatever toUpper is. For example, Text
        ' "1" with Tag "!" leaves Tag "1" and returns "!", which ChangeCase writes to Text.
        If IsSpecialCharacter(button) Then
            'flip the tag and the text and return
            Dim tempTag As String = button.Text
            Dim tempText As String = button.Tag
            button.Tag = tempTag
            Return tempText
        Else
            'change the case to the appropriate value and return 
            If toUpper Then
                Return button.Text.ToUpper
            Else
                Return button.Text.ToLower
            End If
        End If

    End Function

    Private Function IsSpecialCharacter(ByRef button As Button) As Boolean
        ' Any non-Nothing Tag marks a button as swapping. Otherwise the function falls through and
        ' returns the default, False.
        If button.Tag IsNot Nothing Then
            Return True
        Else

        End If
    End Function

    Private Function IsControlButton(ByRef button As Button) As Boolean

        Select Case button.Text
            Case "Shift"
                Return True
            Case "Caps Lock"
                Return True
            Case "Backspace"
                Return True
            Case Else
                Return False
        End Select

    End Function

End Class
