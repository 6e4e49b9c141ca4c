''' <summary>
''' On-screen keyboard and progress dialog under Xvfb. All forms are made and
''' shown on the tests' shared UI thread (UiThread); every modal dialog is closed by a timer.
''' </summary>
Public Class ProgressAndKeyboardTests

    ''' <summary>Runs work on the tests' shared UI thread and rethrows what it threw.</summary>
    Private Shared Sub OnUi(work As Action)
        UiThread.Run(work)
    End Sub

    Private Shared Sub Press(form As Windows.Forms.Form, ParamArray names() As String)
        For Each n As String In names
            ' The search includes nested controls and takes the first match; if no button has that
            ' name, indexing the empty result throws.
            CType(form.Controls.Find(n, True)(0), Windows.Forms.Button).PerformClick()
        Next
    End Sub

    Private Shared Function TextOf(form As Windows.Forms.Form, name As String) As String
        Return form.Controls.Find(name, True)(0).Text
    End Function

    ''' <summary>
    ''' Clicks the text box as a user would; the keyboard opens modally, and a timer types the keys
    ''' on it and closes it with the given button (a second timer closes it whatever happens).
    ''' </summary>
    Private Shared Function TypeThroughKeyboard(box As Windows.Forms.TextBox, closeWith As String, ParamArray keys() As String) As Boolean
        ' Set only when a visible keyboard is found, so a click that opens nothing returns False.
        Dim opened As Boolean = False
        Dim failure As Exception = Nothing
        ' The click blocks while the keyboard is shown modally, so a UI-thread timer, which still
        ' ticks in the modal loop, polls for it every 50 ms.
        Dim typer As New Windows.Forms.Timer With {.Interval = 50}
        Dim guard As New Windows.Forms.Timer With {.Interval = 10000}
        AddHandler typer.Tick, Sub()
                                   Dim kb As Keyboard = Windows.Forms.Application.OpenForms.OfType(Of Keyboard)().FirstOrDefault(Function(f) f.Visible)
                                   If kb Is Nothing Then Exit Sub
                                   ' The timer stops before any key is pressed, so a later tick
                                   ' cannot press keys a second time.
                                   typer.Stop()
                                   opened = True
                                   Try
                                       Press(kb, keys)
                                       Press(kb, closeWith)
                                   Catch ex As Exception
                                       ' An exception is kept rather than thrown inside the tick,
                                       ' then rethrown on the test's own path after the click
                                       ' returns.
                                       failure = ex
                                   Finally
                                       ' If the closing button left the keyboard open, Abort
                                       ' closes it so the blocked click can return.
                                       If kb.Visible Then kb.DialogResult = Windows.Forms.DialogResult.Abort
                                   End Try
                               End Sub
        AddHandler guard.Tick, Sub()
                                   guard.Stop()
                                   ' After 10 seconds, every modal form still open is aborted, so
                                   ' a keyboard the typer never found cannot hang the test.
                                   For Each f As Windows.Forms.Form In Windows.Forms.Application.OpenForms.OfType(Of Windows.Forms.Form)().Where(Function(x) x.Modal).ToList()
                                       f.DialogResult = Windows.Forms.DialogResult.Abort
                                   Next
                               End Sub
        typer.Start()
        guard.Start()
        ' OnMouseClick is protected, so it is called by reflection to run the box's click
        ' handlers; the call returns only once the modal keyboard has closed.
        GetType(Windows.Forms.Control).GetMethod("OnMouseClick", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).Invoke(box, New Object() {New Windows.Forms.MouseEventArgs(Windows.Forms.MouseButtons.Left, 1, 2, 2, 0)})
        ' Both timers are stopped and disposed, so neither ticks during later tests.
        typer.Stop()
        guard.Stop()
        typer.Dispose()
        guard.Dispose()
        ' Capture keeps the original stack trace when the failure is thrown again.
        If failure IsNot Nothing Then Runtime.ExceptionServices.ExceptionDispatchInfo.Capture(failure).Throw()
        Return opened
    End Function

    <Fact>
    Public Sub KeyboardKeysShiftCapsLockAndBackspaceBuildInputText()
        OnUi(Sub()
                 Using kb As New Keyboard
                     kb.Show()
                     ' Without Shift or Caps Lock, letters come out small.
                     Press(kb, "btnH", "btnI", "btnSpaceBar")
                     Assert.Equal("hi ", kb.InputText)
                     ' Shift lasts one key: a capital, then small letters again; on a digit key the shifted symbol.
                     Press(kb, "Button6", "btnH", "btnI", "Button6", "btn1", "btn2")
                     Assert.Equal("hi Hi!2", kb.InputText)
                     ' Caps Lock holds capitals and shifted symbols until pressed again; Shift under it gives a small letter.
                     Press(kb, "btnCapsLock", "btnA", "Button3", "Button6", "b", "btnC", "btnCapsLock", "btnD")
                     Assert.Equal("hi Hi!2A?bCd", kb.InputText)
                     ' After the sequence, the Shift key's caption is back to "Shift".
                     Assert.Equal("Shift", TextOf(kb, "Button6"))
                     Press(kb, "btnBackSpace", "btnBackSpace")
                     Assert.Equal("hi Hi!2A?b", kb.InputText)
                     kb.InputText = ""
                     ' Backspace on empty text leaves it empty and does not throw.
                     Press(kb, "btnBackSpace")
                     Assert.Equal("", kb.InputText)
                 End Using
             End Sub)
    End Sub

    <Fact>
    Public Sub KeyboardDisplayHooksEveryTextBoxAndKeepsTextOnlyOnOk()
        OnUi(Sub()
                 Using host As New Windows.Forms.Form
                     Dim nested As New Windows.Forms.TextBox With {.Text = "ab"}
                     Dim panel As New Windows.Forms.Panel
                     Dim group As New Windows.Forms.GroupBox
                     group.Controls.Add(nested)
                     panel.Controls.Add(group)
                     Dim top As New Windows.Forms.TextBox With {.Text = "xy", .Top = 100}
                     Dim disabled As New Windows.Forms.TextBox With {.Text = "no", .Top = 130, .Enabled = False}
                     host.Controls.AddRange(New Windows.Forms.Control() {panel, top, disabled})
                     ' The nested box is two containers deep, so hooking it shows the search goes
                     ' through panels and group boxes.
                     simplified.KeyboardDisplay.AddKeyboardHandlerToTextboxes(host)
                     host.Show()

                     ' Typed keys are appended to the existing "ab".
                     Assert.True(TypeThroughKeyboard(nested, "btnOkay", "btnC", "btn1"))
                     Assert.Equal("abc1", nested.Text)
                     ' Cancel throws away the typed "z" and keeps the original text.
                     Assert.True(TypeThroughKeyboard(top, "btnCancel", "btnZ"))
                     Assert.Equal("xy", top.Text)
                     ' A disabled box opens no keyboard.
                     Assert.False(TypeThroughKeyboard(disabled, "btnOkay", "btnZ"))
                     Assert.Equal("no", disabled.Text)
                 End Using
             End Sub)
    End Sub

    <Fact>
    Public Sub ProgressDialogFormInitSetsIndicatorAndMessagesPerStyle()
        OnUi(Sub()
                 ' Each row gives a style, the expected indicator type, the expected second line
                 ' of the top text, and whether the left panel shows.
                 Dim cases = New Object()() {
                     New Object() {frmProgressBar.ProgressBoxStyles.defaultProgressGraphicsStyle, OSProgressBar.OSProgressTypeConstants.osGRAPHICTYPE, "Loading Data", False},
                     New Object() {frmProgressBar.ProgressBoxStyles.defaultProgressBoxStyle, OSProgressBar.OSProgressTypeConstants.osBOXTYPE, "Loading Data", False},
                     New Object() {frmProgressBar.ProgressBoxStyles.EmaxTestingProgressBoxStyle, OSProgressBar.OSProgressTypeConstants.osCHART, "Testing in Progress", True},
                     New Object() {frmProgressBar.ProgressBoxStyles.MCETestingProgressBoxStyle, OSProgressBar.OSProgressTypeConstants.osCHART, "Testing in Progress", True},
                     New Object() {frmProgressBar.ProgressBoxStyles.customProgressBoxStyle, OSProgressBar.OSProgressTypeConstants.osLINE, "Line 2", True}}
                 For Each c In cases
                     Using dlg As New frmProgressBar
                         dlg.ProgressBoxStyle = c(0)
                         dlg.FormInit()
                         dlg.Show()
                         ' Pumping messages lets the shown form finish loading before its controls
                         ' are read.
                         Windows.Forms.Application.DoEvents()
                         Assert.Equal(c(1), dlg.OsProgressBar1.opt_ProgressType)
                         ' The top text is split on either CRLF or LF, and the second line is
                         ' compared.
                         Assert.Equal(CStr(c(2)), dlg.Controls.Find("textBoxTop", True)(0).Text.Split(New String() {vbCrLf, vbLf}, StringSplitOptions.None)(1))
                         Assert.Equal(CBool(c(3)), dlg.Controls.Find("PanelLeft", True)(0).Visible)
                         Select Case c(0)
                             Case frmProgressBar.ProgressBoxStyles.EmaxTestingProgressBoxStyle
                                 Assert.Equal(OSProgressBar.OSChartTypeConstants.osWAVE, dlg.OsProgressBar1.opt_ChartType)
                                 Assert.NotNull(dlg.LeftImage)
                             Case frmProgressBar.ProgressBoxStyles.MCETestingProgressBoxStyle
                                 Assert.Equal(OSProgressBar.OSChartTypeConstants.osPULSE, dlg.OsProgressBar1.opt_ChartType)
                                 Assert.NotNull(dlg.LeftImage)
                             Case frmProgressBar.ProgressBoxStyles.defaultProgressBoxStyle
                                 ' The box style also hides the right image and the button.
                                 Assert.False(dlg.Controls.Find("PanelRight", True)(0).Visible)
                                 Assert.False(dlg.Controls.Find("PanelBottom", True)(0).Visible)
                         End Select
                     End Using
                 Next
                 ' A message the caller set survives FormInit.
                 Using dlg As New frmProgressBar
                     dlg.topMessage = New String() {"Saving"}
                     dlg.FormInit()
                     Assert.Equal("Saving", dlg.Controls.Find("textBoxTop", True)(0).Text)
                     ' The bottom message gets its default second line even when only the top one
                     ' was set.
                     Assert.Equal("Please Wait", dlg.bottomMessage(1))
                 End Using
             End Sub)
    End Sub

    <Fact>
    Public Sub ProgressDialogButtonInvokesCallersMethod()
        OnUi(Sub()
                 Dim caller As New FakeProgressCaller
                 Using dlg As New frmProgressBar
                     dlg.ProgressBoxStyle = frmProgressBar.ProgressBoxStyles.customProgressBoxStyle
                     ' The array holds the caption, the target object, the method name and its
                     ' arguments.
                     dlg.button1 = New Object() {"Stop test", caller, "stopTest", New Object() {"by user"}}
                     dlg.FormInit()
                     dlg.Show()
                     Dim btn As Windows.Forms.Button = dlg.Controls.Find("_button1", True)(0)
                     Assert.Equal("Stop test", btn.Text)
                     btn.PerformClick()
                     Assert.Equal("by user", caller.StoppedBy)
                     ' A method the caller lacks does nothing.
                     dlg.button1 = New Object() {"Other", caller, "noSuchMethod", Nothing}
                     btn.PerformClick()
                     ' The count stays at one, showing the missing method was neither called nor
                     ' replaced by stopTest.
                     Assert.Equal(1, caller.Calls)
                 End Using
             End Sub)
    End Sub

    <Fact>
    Public Sub OSProgressBarMovesOnItsOwnOnlyWithAutoProgress()
        OnUi(Sub()
                 Using host As New Windows.Forms.Form
                     ' The bar starts at the right end, position 100.
                     Dim bar As New OSProgressBar With {.Size = New Drawing.Size(200, 20), .opt_Position = 100, .opt_AutoProgressSpeed = 10}
                     host.Controls.Add(bar)
                     host.Show()
                     ' Each indicator type is painted once on the shown bar.
                     For Each type As OSProgressBar.OSProgressTypeConstants In [Enum].GetValues(GetType(OSProgressBar.OSProgressTypeConstants))
                         bar.opt_ProgressType = type
                         bar.Refresh()
                     Next
                     Dim watch = Diagnostics.Stopwatch.StartNew()
                     ' For 150 ms of message pumping with AutoProgress off, the position must stay
                     ' at 100.
                     While watch.ElapsedMilliseconds < 150
                         Windows.Forms.Application.DoEvents()
                     End While
                     Assert.Equal(100, bar.opt_Position)
                     bar.opt_AutoProgress = True
                     watch.Restart()
                     ' The loop waits until the position falls to 80 or below, for at most 3
                     ' seconds.
                     While bar.opt_Position > 80 And watch.ElapsedMilliseconds < 3000
                         Windows.Forms.Application.DoEvents()
                         Threading.Thread.Sleep(5)
                     End While
                     ' From the right end it turns back left, staying within 0 to 100.
                     Assert.InRange(bar.opt_Position, 0, 80)
                     ' Auto progress is turned off before the host form is disposed.
                     bar.opt_AutoProgress = False
                 End Using
             End Sub)
    End Sub

End Class

''' <summary>The caller object whose method the progress dialog's button invokes.</summary>
Public Class FakeProgressCaller
    Public StoppedBy As String
    Public Calls As Integer

    ''' <summary>
    ''' Records the reason and counts calls, so the test can tell whether a later click reached this
    ''' method again.
    ''' </summary>
    Public Sub stopTest(reason As String)
        StoppedBy = reason
        Calls += 1
    End Sub
End Class
