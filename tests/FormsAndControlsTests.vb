' Base form and controller, health level control and its dialog, the last-test controls and the
' resolution formatter, joined to a caller's UI object and pdo. Runs under Xvfb on the tests'
' shared UI thread; every modal window is closed from a timer.
' Shares the time-zone settings' shared state, so runs apart from the other class that does.
<Collection("Shared time zone")>
Public Class FormsAndControlsTests

    ''' <summary>
    ''' Builds a fake caller UI and pdo and returns them wrapped as the references the code under
    ''' test takes. The ByRef parameters keep the fake types in the test's hands. The asset manager
    ''' shares the same pdo. The active selection describes one asset in SITE1 at health level 5,
    ''' "Good", colour 0,255,0.
    ''' </summary>
    Private Shared Function NewCaller(ByRef ui As FormsCallerUI, ByRef pdo As FormsCallerPdo, Optional ByVal asset_uuid As String = Nothing) As ReferenceObjects
        ui = New FormsCallerUI
        pdo = New FormsCallerPdo
        Dim refs As New ReferenceObjects With {.UI = ui, .Pdo = pdo}
        ui.Components(ComponentNames.AssetManager) = New FormsCallerAssetManager With {.Pdo = pdo}
        With ui.activeSelection
            .appMode = AppMode.NetworkDesktop
            .NodeType = "asset"
            .site.site_code = "SITE1"
            .agent.agent_uuid = "agent-1"
            .asset.asset_UUID = asset_uuid
            .asset.asset_org_site = "SITE1"
            .asset.belmemex_health_name = "Good"
            .asset.lc_health_level_id = "5"
            .asset.lc_color_code = "0,255,0"
        End With
        ' The asset row is added only when a uuid is given, and it repeats the selection's site,
        ' level, health name and colour, so lookups through the pdo agree with the selection.
        If asset_uuid IsNot Nothing Then pdo.Assets.Rows.Add(asset_uuid, "SITE1", "Pump 1", "5", "Good", "0,255,0")
        Return refs
    End Function

    ''' <summary>
    ''' Gives the agent's one group the health level right (allowed or not) and builds the rights.
    ''' </summary>
    Private Shared Sub SetHealthLevelRight(ByVal ui As FormsCallerUI, ByVal pdo As FormsCallerPdo, ByVal allowed As Boolean)
        Dim on_group As New DataTable("agent_on_group")
        on_group.Columns.Add("site_code") : on_group.Columns.Add("agent_org_site") : on_group.Columns.Add("agent_uuid") : on_group.Columns.Add("group_id")
        on_group.Rows.Add("SITE1", "SITE1", "agent-1", "g1")
        Dim def_ds As DataSet = authorization.AgentRights.GetGroupRightsDataset
        ' The right's id is the enum's integer as text, and its allowed flag is "1" or "0".
        def_ds.Tables(0).Rows.Add(CInt(agentRightsEnum.Set_Health_Level).ToString, "Set Health Level", If(allowed, "1", "0"))
        Dim groups As New DataTable("user_group")
        groups.Columns.Add("group_id") : groups.Columns.Add("user_right_def")
        ' The group's right definitions are stored as the XML of the whole definition dataset.
        groups.Rows.Add("g1", def_ds.GetXml)
        ' Assigning the tables replaces any set by an earlier call, so calling again with a
        ' different flag overrides the right rather than adding a second group.
        pdo.Tables("agent_on_group") = on_group
        pdo.Tables("user_group") = groups

        ' Both references are set before initialize, and initialize is run on every call, so the
        ' rights are rebuilt from the tables just stored.
        Dim rights = ui.activeSelection.agentrights
        rights.setpdoRef(pdo)
        rights.setActiveSelectionRef(ui.activeSelection)
        rights.initialize()
    End Sub

    ''' <summary>
    ''' Runs the action, and on the first modal window that opens meanwhile runs on_modal, from a
    ''' timer. Any modal window still open after two seconds is closed. Returns the window seen.
    ''' </summary>
    Private Shared Function WithModal(ByVal action As Action, ByVal on_modal As Action(Of Windows.Forms.Form)) As Windows.Forms.Form
        ' The closure writes seen, and it is read after the action returns.
        Dim seen As Windows.Forms.Form = Nothing
        Dim started As Date = Now
        ' A Windows Forms timer ticks through the message loop, which a modal window runs itself,
        ' so the tick handler still fires while the action is blocked showing that window.
        Dim timer As New Windows.Forms.Timer With {.Interval = 50}
        AddHandler timer.Tick, Sub()
                                   ' The open forms are copied to a list because closing one
                                   ' changes the collection while it is being walked.
                                   For Each f As Windows.Forms.Form In Windows.Forms.Application.OpenForms.Cast(Of Windows.Forms.Form).ToList
                                       If f.Modal AndAlso f.Visible Then
                                           ' Only the first modal window goes to on_modal. Later
                                           ' ones are closed once two seconds have passed since
                                           ' WithModal began, not since they opened.
                                           If seen Is Nothing Then
                                               seen = f
                                               Try
                                                   on_modal(f)
                                               Catch
                                                   f.Close()
                                               End Try
                                           ElseIf (Now - started).TotalSeconds > 2 Then
                                               f.Close()
                                           End If
                                       End If
                                   Next
                               End Sub
        timer.Start()
        Try
            action()
        Finally
            ' Stopping and disposing in Finally keeps the timer from ticking into later tests when
            ' the action throws.
            timer.Stop()
            timer.Dispose()
        End Try
        ' Nothing means no modal window opened during the action.
        Return seen
    End Function

    ''' <summary>
    ''' Pumps messages until done is true or five seconds pass. A timeout returns silently and
    ''' leaves the failure to the caller's assertions. The short sleep keeps the loop from spinning
    ''' the CPU.
    ''' </summary>
    Private Shared Sub PumpUntil(ByVal done As Func(Of Boolean))
        Dim started As Date = Now
        Do Until done() OrElse (Now - started).TotalSeconds > 5
            Windows.Forms.Application.DoEvents()
            Threading.Thread.Sleep(5)
        Loop
    End Sub

    Private Shared Function NewRightsCheckedHealthControl(ByVal refs As ReferenceObjects, ByVal host As Windows.Forms.Form) As healthLevelControl
        Dim control As New healthLevelControl
        ' The control is placed on the host before Initialize.
        host.Controls.Add(control)
        Dim completed As Boolean = False
        ' The handler is attached before Initialize so a completion raised during the call is not
        ' missed.
        AddHandler control.InitializeCompleted, Sub(sender) completed = True
        control.Initialize(refs, Nothing)
        PumpUntil(Function() completed)
        Return control
    End Function

    <Fact>
    Public Sub ResizeFormTakesThePercentOrPixelRowOfItsName()
        ' UiThread.Run runs the body on the tests' shared UI thread.
        UiThread.Run(Sub()
            Dim ui As FormsCallerUI = Nothing, pdo As FormsCallerPdo = Nothing
            Dim refs = NewCaller(ui, pdo)
            Dim sizing As New DataTable("form_sizes")
            For Each col As String In {"name", "is_percent", "width", "height", "xlocation", "ylocation"}
                sizing.Columns.Add(col)
            Next
            ' Percent values are fractions of the screen area. The expected bounds imply a 1200 by
            ' 800 area: width 0.5 gives 600, height 0.25 gives 200, x 0.25 gives 300, y 0.1 gives
            ' 80.
            sizing.Rows.Add("PercentForm", "True", "0.5", "0.25", "0.25", "0.1")
            ' Pixel values are used as given.
            sizing.Rows.Add("PixelForm", "False", "320", "240", "15", "25")
            Dim ds As New DataSet
            ds.Tables.Add(sizing)

            Using percent_form As New BelmemexForm(refs, False), pixel_form As New BelmemexForm(refs, False), other_form As New BelmemexForm(refs, False)
                percent_form.Name = "PercentForm"
                pixel_form.Name = "PixelForm"
                other_form.Name = "OtherForm"
                ' OtherForm has no row, so its size and location set here must come back
                ' unchanged.
                other_form.Size = New Drawing.Size(200, 150)
                other_form.Location = New Drawing.Point(7, 9)

                percent_form.ResizeForm(ds)
                pixel_form.ResizeForm(ds)
                other_form.ResizeForm(ds)

                Assert.Equal(New Drawing.Rectangle(300, 80, 600, 200), percent_form.Bounds)
                Assert.Equal(New Drawing.Rectangle(15, 25, 320, 240), pixel_form.Bounds)
                Assert.Equal(New Drawing.Rectangle(7, 9, 200, 150), other_form.Bounds)
            End Using
        End Sub)
    End Sub

    <Fact>
    Public Sub ShownFormIsRegisteredWithTheCallerUntilClosed()
        UiThread.Run(Sub()
            Dim ui As FormsCallerUI = Nothing, pdo As FormsCallerPdo = Nothing
            Dim refs = NewCaller(ui, pdo)
            Dim form As New BelmemexForm(refs, False)
            Try
                Assert.Empty(ui.openformdata.Forms)
                form.Show()
                ' A shown form is keyed by its hash code and must be the same object, not a copy.
                Assert.Same(form, ui.openformdata.Forms(form.GetHashCode))
                Assert.Same(ui, form.UI)
                form.Close()
                Assert.Empty(ui.openformdata.Forms)
            Finally
                ' Disposing in Finally frees the form even when an assertion fails before Close.
                form.Dispose()
            End Try
        End Sub)
    End Sub

    <Fact>
    Public Sub ControllerRefusesNothingAndSharesTheCallersReferences()
        ' This runs off the UI thread because no window is shown. Passing Nothing must throw
        ' NullReferenceException.
        Assert.Throws(Of NullReferenceException)(Function() New BelmemexController(Nothing))

        Dim ui As FormsCallerUI = Nothing, pdo As FormsCallerPdo = Nothing
        Dim refs = NewCaller(ui, pdo, "asset-ctl")
        Dim controller As New BelmemexController(refs)
        Assert.Same(pdo, controller.PdO)
        Assert.Equal("SITE1", controller.SiteCode)
        ' Same, not Equal: the controller exposes the selection's own asset object.
        Assert.Same(ui.activeSelection.asset, controller.ActiveAsset)
    End Sub

    <Fact>
    Public Sub HealthLevelControlShowsTheAssetHealthAndChangesItThroughTheDialog()
        UiThread.Run(Sub()
            Dim ui As FormsCallerUI = Nothing, pdo As FormsCallerPdo = Nothing
            ' A fresh uuid gives this run its own asset.
            Dim refs = NewCaller(ui, pdo, Guid.NewGuid.ToString)
            ' The manager registered by NewCaller collects the health change messages that the
            ' assertions read.
            Dim manager As FormsCallerAssetManager = ui.Components(ComponentNames.AssetManager)
            Using host As New Windows.Forms.Form
                host.Show()
                Dim control = NewRightsCheckedHealthControl(refs, host)
                ' A second control on the same asset lets the test check that a change made
                ' through one control is also shown by the other.
                Dim other = NewRightsCheckedHealthControl(refs, host)
                ' The control's first child is the button that is clicked and whose colour is
                ' checked.
                Dim button As Windows.Forms.Button = control.Controls(0)
                Assert.Equal("Good", control.ConditionText)
                Assert.Equal(Drawing.Color.FromArgb(0, 255, 0).ToArgb, button.BackColor.ToArgb)

                ' Without the right: a message, no dialog
                SetHealthLevelRight(ui, pdo, False)
                ' Without the right, the click opens some modal window that is not the change
                ' dialog. It is closed at once, and no message may be recorded.
                Dim seen = WithModal(Sub() button.PerformClick(), Sub(f) f.Close())
                Assert.NotNull(seen)
                Assert.IsNotType(Of FormChangeHealthLevel)(seen)
                Assert.Empty(manager.Messages)

                ' With it: Cancel changes nothing, OK records the picked level and every control shows it
                SetHealthLevelRight(ui, pdo, True)
                Dim listed As New List(Of String)
                Dim preselected As Object = Nothing
                seen = WithModal(Sub() button.PerformClick(),
                                 Sub(f)
                                     ' The dialog's list box holds the level names, with the
                                     ' asset's current level preselected.
                                     Dim list As Windows.Forms.ListBox = f.Controls.OfType(Of Windows.Forms.ListBox).First
                                     listed.AddRange(list.Items.Cast(Of String))
                                     preselected = list.SelectedItem
                                     ' Cancel must leave the messages and the shown condition
                                     ' untouched.
                                     CType(f, FormChangeHealthLevel).CancelButton.PerformClick()
                                 End Sub)
                Assert.IsType(Of FormChangeHealthLevel)(seen)
                Assert.Equal({"Good", "Caution", "Severe"}, listed)
                Assert.Equal("Good", preselected)
                Assert.Empty(manager.Messages)
                Assert.Equal("Good", control.ConditionText)

                ' Choosing "Severe" and pressing OK records one change message.
                seen = WithModal(Sub() button.PerformClick(),
                                 Sub(f)
                                     f.Controls.OfType(Of Windows.Forms.ListBox).First.SelectedItem = "Severe"
                                     CType(f, FormChangeHealthLevel).AcceptButton.PerformClick()
                                 End Sub)
                Assert.Equal(Windows.Forms.DialogResult.OK, seen.DialogResult)
                Dim msg As methodInterfaceObjects.assethealthlevelchange = Assert.Single(manager.Messages)
                ' The message carries the old level (5, "Good") from the selection and the new one
                ' (2, "Severe") from the dialog's choice.
                Assert.Equal({"5", "Good", "2", "Severe"}, {msg.old_HealthLevelID, msg.old_HealthLevelName, msg.new_HealthLevelID, msg.new_HealthLevelName})
                Assert.Equal("Severe", control.ConditionText)
                Assert.Equal(2, control.HealthLevelID)
                ' The button turns red for the new level.
                Assert.Equal(Drawing.Color.FromArgb(255, 0, 0).ToArgb, button.BackColor.ToArgb)
                Assert.Equal("Severe", other.ConditionText)
            End Using
        End Sub)
    End Sub

    <Fact>
    Public Sub LastTestControlsShowTheCallersLastTestDateAndFollowItsChanges()
        UiThread.Run(Sub()
            Dim ui As FormsCallerUI = Nothing, pdo As FormsCallerPdo = Nothing
            Dim uuid As String = Guid.NewGuid.ToString
            Dim refs = NewCaller(ui, pdo, uuid)
            ' The time zone settings are initialised from the caller before the controls format
            ' any date.
            BelmemexTimeZoneInformation.Init(ui)
            ' Tech type "2" feeds the EMAX control and "1" the MCE control, as the assertions
            ' below pair them.
            pdo.LastTests.Rows.Add(uuid, "2", "2024-03-05 10:20:30.000")
            pdo.LastTests.Rows.Add(uuid, "1", "2024-01-02 08:00:00.000")

            Using host As New Windows.Forms.Form, emax As New LastEmaxTestControl, mce As New LastMceTestControl
                host.Controls.AddRange({emax, mce})
                emax.Initialize(refs, Nothing)
                mce.Initialize(refs, Nothing)
                ' The stored time is shown cut to minutes, with seconds and milliseconds dropped,
                ' after a fixed label and a line break.
                Assert.Equal("Last EMAX Test: " & Environment.NewLine & "2024-03-05 10:20", emax.Controls(0).Text)
                Assert.Equal("Last MCE Test: " & Environment.NewLine & "2024-01-02 08:00", mce.Controls(0).Text)

                ' The controls only pick up the new dates when the change events for their asset
                ' uuid are raised. These new stamps have no milliseconds.
                pdo.LastTests.Rows(0)("Latest_Test_Date") = "2024-06-07 11:12:13"
                pdo.LastTests.Rows(1)("Latest_Test_Date") = "2024-06-08 09:30:00"
                events.UpdateLastEmaxTestDate.RaiseLastEmaxTestDateChanged(New events.UpdateLastEmaxTestDate.lastEmaxTestDateArgs With {.AssetUUID = uuid})
                events.UpdateLastMceTestDate.RaiseLastMceTestDateChanged(New events.UpdateLastMceTestDate.lastMceTestDateArgs With {.AssetUUID = uuid})
                Assert.Equal("Last EMAX Test: " & Environment.NewLine & "2024-06-07 11:12", emax.Controls(0).Text)
                Assert.Equal("Last MCE Test: " & Environment.NewLine & "2024-06-08 09:30", mce.Controls(0).Text)
            End Using
        End Sub)
    End Sub

    <Fact>
    Public Sub LastTestButtonsOpenTheHistoryOfTheAssetTheyShow()
        UiThread.Run(Sub()
            Dim ui As FormsCallerUI = Nothing, pdo As FormsCallerPdo = Nothing
            ' Two uuids: active is the selection's asset, and shown is the asset the controls are
            ' given, so the history must follow the asset the controls show.
            Dim active As String = Guid.NewGuid.ToString, shown As String = Guid.NewGuid.ToString
            Dim refs = NewCaller(ui, pdo, active)
            BelmemexTimeZoneInformation.Init(ui)
            pdo.Assets.Rows.Add(shown, "SITE1", "Fan 2", "5", "Good", "0,255,0")
            ' Both assets are listed in an asset table with one UUID column.
            pdo.Tables("asset") = New DataTable("asset")
            pdo.Tables("asset").Columns.Add("UUID")
            For Each uuid In {active, shown}
                pdo.Tables("asset").Rows.Add(uuid)
                ' Both tech types exist for both assets, so neither control lacks data whichever
                ' asset it looks up.
                For Each tech In {"1", "2"}
                    pdo.LastTests.Rows.Add(uuid, tech, "2024-03-05 10:20:30.000")
                    pdo.TestEvents.Rows.Add(uuid, tech, "2024-03-05 10:20:30.000", "7", "sect-1", "field")
                Next
            Next
            Dim history As New FormsCallerTestHistory

            Using host As New Windows.Forms.Form, emax As New LastEmaxTestControl, mce As New LastMceTestControl
                host.Controls.AddRange({emax, mce})
                ' The host is shown because Button.PerformClick raises Click only on a visible,
                ' selectable button.
                host.Show()
                Dim asset As New selection.Asset With {.asset_UUID = shown, .asset_org_site = "SITE1", .name = "Fan 2"}
                emax.Initialize(refs, asset, False, history)
                mce.Initialize(refs, asset, False, history)
                CType(emax.Controls(0), Windows.Forms.Button).PerformClick()
                CType(mce.Controls(0), Windows.Forms.Button).PerformClick()
            End Using
            ' The history fake keeps its recorded calls after the controls are disposed, so the
            ' check runs after the Using block.
            Assert.Equal({shown, shown}, history.Shown.Select(Function(m) CStr(m.AssetUUID)))
            Assert.Equal({"Fan 2", "Fan 2"}, history.Shown.Select(Function(m) CStr(m.AssetName)))
            ' The EMAX click comes first and uses tech type "2"; the MCE click follows with "1".
            Assert.Equal({"2", "1"}, history.Shown.Select(Function(m) CStr(m.techTypeId)))
        End Sub)
    End Sub

    <Fact>
    Public Sub ResolutionFormatterRoundsToTheResolutionOfTheValuesRange()
        Dim ui As FormsCallerUI = Nothing, pdo As FormsCallerPdo = Nothing
        Dim refs = NewCaller(ui, pdo)
        ' Each row gives type 7, two null columns, a range minimum, a maximum (null for no upper
        ' bound) and the resolution. Here 0 to 100 has resolution 0.5, and above 100.001 it is
        ' 0.01.
        pdo.Resolutions.Rows.Add(7, DBNull.Value, DBNull.Value, 0.0F, 100.0F, 0.5F)
        pdo.Resolutions.Rows.Add(7, DBNull.Value, DBNull.Value, 100.001F, DBNull.Value, 0.01F)
        ' Initialize runs after the rows are added so it reads both ranges.
        ResolutionFormatter.Initialize(refs)
        Dim saved_culture = Threading.Thread.CurrentThread.CurrentCulture
        ' The invariant culture fixes "." as the decimal point whatever the machine's culture, and
        ' Finally restores the saved culture.
        Threading.Thread.CurrentThread.CurrentCulture = Globalization.CultureInfo.InvariantCulture
        Try
            Dim decimals As Integer
            ' 12.34 falls in 0 to 100, so it is rounded to the nearest 0.5, giving 12.5 with one
            ' decimal.
            Assert.Equal("12.5", ResolutionFormatter.FormatValueForResolution(12.34F, 7, 3, , decimals))
            Assert.Equal(1, decimals)
            ' 250.456 falls in the open upper range, so it is rounded to 0.01, giving 250.46 with
            ' two decimals.
            Assert.Equal("250.46", ResolutionFormatter.FormatValueForResolution(250.456F, 7, 3, , decimals))
            Assert.Equal(2, decimals)
            ' A type the list lacks keeps the default resolution
            Assert.Equal("12.340", ResolutionFormatter.FormatValueForResolution(12.34F, 99, 3, , decimals))
            Assert.Equal(3, decimals)
            ' The expected name is followed by two spaces and the id in parentheses.
            Assert.Equal("Pump 1  (ID: u-1)", formatting.DisplayFormatter.AssetNameWithId("Pump 1", "u-1"))
        Finally
            Threading.Thread.CurrentThread.CurrentCulture = saved_culture
        End Try
    End Sub

End Class
