' Active selection state and app-wide events; translation and culture selection.
Public Class LanguageAndSelectionTests

    ' A caller's assembly with a satellite holding "<name>.Language" strings for one culture folder.
    Private Shared Function CallerWithSatellite(folder As String, culture As String, ParamArray pairs() As String) As Reflection.Assembly
        ' A fresh name on each call gives every main assembly and its satellite their own file
        ' names and identities, so several tests can build callers in the same folder without
        ' clashing.
        Dim name As String = "caller" & Guid.NewGuid().ToString("N")
        ' Save access lets both assemblies be written to disk, so the main one can be loaded back
        ' from a path with culture subfolders beside it.
        Dim save = Reflection.Emit.AssemblyBuilderAccess.Save
        Dim main = AppDomain.CurrentDomain.DefineDynamicAssembly(New Reflection.AssemblyName(name), save, folder)
        ' An empty module is enough, because the main assembly only supplies a name and a location
        ' for satellite probing.
        main.DefineDynamicModule(name & ".dll", name & ".dll")
        main.Save(name & ".dll")
        ' The satellite goes in a subfolder named after the culture, next to the main file, which
        ' is where satellite lookup for that culture searches.
        Dim satDir As String = Directory.CreateDirectory(Path.Combine(folder, culture)).FullName
        ' The satellite is named after the main assembly plus ".resources" and carries the
        ' culture, so lookup matches it to the main assembly and to that culture.
        Dim sat = AppDomain.CurrentDomain.DefineDynamicAssembly(New Reflection.AssemblyName(name & ".resources") With {.CultureInfo = New Globalization.CultureInfo(culture)}, save, satDir)
        ' The resource name is the base name "<name>.Language", then the culture, then
        ' ".resources", the layout a resource lookup for that base name expects in a satellite.
        Dim w = sat.DefineDynamicModule(name & ".resources.dll", name & ".resources.dll").DefineResource(name & ".Language." & culture & ".resources", "", Reflection.ResourceAttributes.Public)
        ' The arguments alternate key and value, so an odd count makes pairs(i + 1) index past the
        ' end and throw.
        For i As Integer = 0 To pairs.Length - 1 Step 2
            w.AddResource(pairs(i), pairs(i + 1))
        Next
        sat.Save(name & ".resources.dll")
        ' Loading from the saved path gives the assembly a location inside the folder, so its
        ' culture subfolders are found when it is passed to TranslateFromAssembly.
        Return Reflection.Assembly.LoadFrom(Path.Combine(folder, name & ".dll"))
    End Function

    ' Runs body with the thread culture and MultiLang's selection set to culture, then restores both.
    Private Shared Sub InCulture(culture As String, body As Action)
        ' Both values are captured before any change, so the Finally block can put them back even
        ' when the body throws.
        Dim savedSel As Language.CultureSelections = MultiLang.CultureSelections
        Dim savedCulture As Globalization.CultureInfo = Threading.Thread.CurrentThread.CurrentCulture
        Try
            ' A fresh selections object stops cultures or versions left by other tests from
            ' reaching the body; the saved object is restored afterwards.
            MultiLang.CultureSelections = New Language.CultureSelections
            MultiLang.SelectedCulture = New Globalization.CultureInfo(culture)
            ' The thread culture is set as well, so the code under test sees the same culture
            ' whichever of the two it reads.
            Threading.Thread.CurrentThread.CurrentCulture = New Globalization.CultureInfo(culture)
            body()
        Finally
            ' Only the thread culture and the selections object are restored here; a test that
            ' changes the UI culture or the default cultures restores those itself.
            Threading.Thread.CurrentThread.CurrentCulture = savedCulture
            MultiLang.CultureSelections = savedSel
        End Try
    End Sub


    ' Other tests may raise the same shared events meanwhile: only this test's id is recorded.
    Private ReadOnly id As String = Guid.NewGuid().ToString()
    ''' <summary>
    ''' xUnit makes a new instance for each test, so id and this list belong to one test; the list
    ''' keeps notes in the order the handlers ran.
    ''' </summary>
    Private ReadOnly got As New List(Of String)
    ''' <summary>
    ''' Events from other tests carry other ids and are dropped here, so only this test's four
    ''' raises can add entries.
    ''' </summary>
    Private Sub Note(what As String, key As String)
        If key = id Then got.Add(what)
    End Sub
    Private Sub OnHealth(a As events.UpdateAssetHealthEvents.UpdateAssetHealthArgs)
        ' The rank goes into the note so the final assertion also checks that the value passes
        ' through the event args unchanged.
        Note("health " & a.HealthLevelRank, a.AssetUUID)
    End Sub
    Private Sub OnEmax(a As events.UpdateLastEmaxTestDate.lastEmaxTestDateArgs)
        Note("emax", a.AssetUUID)
    End Sub
    Private Sub OnMce(a As events.UpdateLastMceTestDate.lastMceTestDateArgs)
        Note("mce", a.AssetUUID)
    End Sub
    Private Sub OnStarted(a As events.DataAccessEvents.DataAccessEventArgs)
        ' These args carry the key in Message, filled from the constructor argument at the raise
        ' below.
        Note("start", a.Message)
    End Sub

    <Fact>
    Public Sub SelectionStateAndAppWideEvents()
        Dim sel As New selection.ActiveSelection
        ' A new selection starts in single-select mode; the next check shows that switching to
        ' multi-select clears it.
        Assert.True(sel.isSingleSelectMode)
        sel.setMultiSelectMode()
        Assert.True(sel.isMultiSelectMode And Not sel.isSingleSelectMode)
        ' The id is stored in the selection's asset so the health raise can take its UUID from
        ' there, which checks that the value round-trips.
        sel.asset.asset_UUID = id
        ' The handlers attach to shared events and are removed in Finally, so a failed raise
        ' cannot leave this instance subscribed while later tests run.
        AddHandler events.UpdateAssetHealthEvents.AssetHealthChanged, AddressOf OnHealth
        AddHandler events.UpdateLastEmaxTestDate.lastEmaxTestDateChanged, AddressOf OnEmax
        AddHandler events.UpdateLastMceTestDate.lastMceTestDateChanged, AddressOf OnMce
        AddHandler events.DataAccessEvents.DataRetrievalStarted, AddressOf OnStarted
        Try
            ' The assertion runs after the handlers are removed, so each raise must reach its
            ' handler before it returns.
            events.UpdateAssetHealthEvents.RaiseAssetHealthChanged(New events.UpdateAssetHealthEvents.UpdateAssetHealthArgs With {.AssetUUID = sel.asset.asset_UUID, .HealthLevelRank = 5})
            events.UpdateLastEmaxTestDate.RaiseLastEmaxTestDateChanged(New events.UpdateLastEmaxTestDate.lastEmaxTestDateArgs With {.AssetUUID = id})
            events.UpdateLastMceTestDate.RaiseLastMceTestDateChanged(New events.UpdateLastMceTestDate.lastMceTestDateArgs With {.AssetUUID = id})
            events.DataAccessEvents.RaiseDataRetrievalStarted(New events.DataAccessEvents.DataAccessEventArgs(id))
        Finally
            RemoveHandler events.UpdateAssetHealthEvents.AssetHealthChanged, AddressOf OnHealth
            RemoveHandler events.UpdateLastEmaxTestDate.lastEmaxTestDateChanged, AddressOf OnEmax
            RemoveHandler events.UpdateLastMceTestDate.lastMceTestDateChanged, AddressOf OnMce
            RemoveHandler events.DataAccessEvents.DataRetrievalStarted, AddressOf OnStarted
        End Try
        ' The expected order is the raise order, so a raise that reached its handler late or twice
        ' would fail this check.
        Assert.Equal(New String() {"health 5", "emax", "mce", "start"}, got.ToArray())
    End Sub

    <Fact>
    Public Sub SecurityFlagsAndSubscriptionDays()
        Dim sel As New selection.ActiveSelection
        ' With no app_use table present, reading IsInternal throws rather than answering False.
        Assert.ThrowsAny(Of Exception)(Function() sel.IsInternal)
        ' The single row holds internal "2" and validation "0"; the test expects the first value
        ' to read as internal and the second as not validation.
        sel.AppSecurity.Tables.Add(KitTable("app_use", "internal,validation", {"2", "0"}))
        Assert.True(sel.IsInternal)
        Assert.False(sel.IsValidation)
        ' Whole days, truncated toward zero; the parts carry the sign of the span.
        sel.eacOnPremEndDate = Date.UtcNow.AddHours(47)
        ' 47 hours ahead is 1 day and about 23 hours, which gives 1 whole day.
        Assert.Equal(1, sel.OnPremSubscriptionDaysLeft)
        sel.eacOnPremEndDate = Date.UtcNow.AddHours(-10)
        ' Ten hours in the past truncates to 0, not -1.
        Assert.Equal(0, sel.OnPremSubscriptionDaysLeft)
        sel.eacOnPremEndDate = Date.UtcNow.AddMinutes(-90)
        Dim d, h, m As Integer
        sel.getOnPremSubscriptionDaysLeft(d, h, m)
        ' 90 minutes past gives 0 days, -1 hour and -30 minutes, returned through the ByRef
        ' arguments.
        Assert.Equal(New Integer() {0, -1, -30}, New Integer() {d, h, m})
    End Sub


    <Fact>
    Public Sub LanguageFileRoundTripAndSatelliteTranslation()
        Dim root As String = KitFolder()
        ' Req is created first because the language file is stored in a Req folder under the given
        ' root, as the default-load check at the end of the file depends on.
        Directory.CreateDirectory(Path.Combine(root, "Req"))
        ' The caller is built in a second folder, apart from the de-DE folder this test later
        ' makes under root.
        Dim caller As Reflection.Assembly = CallerWithSatellite(KitFolder(), "de-DE", "Motor Name", "Motorname")
        InCulture("de-DE",
            Sub()
                Dim cs As New Language.CultureSelections
                ' Version 2.5 is registered here and read back after the file is loaded, which
                ' checks that versions survive the round trip.
                Assert.True(cs.AddAvailableLanguages(New Globalization.CultureInfo("de-DE"), 2.5F))
                cs.SetSelectedCulture(New Globalization.CultureInfo("de-DE"))
                Assert.True(cs.SaveLanguageFile(root))
                ' Saving again replaces the file written first.
                Assert.True(cs.SaveLanguageFile(root))
                ' Loading through MultiLang must restore the saved selected culture and version,
                ' not the ones InCulture set.
                MultiLang.LoadLanguageFile(root)
                Assert.Equal("de-DE", MultiLang.SelectedCulture.Name)
                Assert.Equal(2.5F, MultiLang.AvailableCultures(New Globalization.CultureInfo("de-DE")))
                Assert.False(MultiLang.DoWeSkipTranslations())
                ' The key is stored as "Motor Name" but asked for in lower case, so the lookup is
                ' expected to ignore case.
                Assert.Equal("Motorname", MultiLang.TranslateFromAssembly("motor name", caller))
                ' A key missing from the satellite returns the input text unchanged.
                Assert.Equal("Not in file", MultiLang.TranslateFromAssembly("Not in file", caller))
                ' The library's own calls translate from the calling assembly, which has no satellite here.
                Assert.Equal("Motor Name", MultiLang.Translate("Motor Name"))
                Dim uiFile As String = Path.Combine(root, "main.xml")
                Directory.CreateDirectory(Path.Combine(root, "de-DE"))
                ' The file must exist in the culture folder; GetInterfaceLocation then maps
                ' root\main.xml to root\de-DE\main.xml.
                IO.File.WriteAllText(Path.Combine(root, "de-DE", "main.xml"), "<x/>")
                Assert.Equal(Path.Combine(root, "de-DE", "main.xml"), MultiLang.GetInterfaceLocation(uiFile))
            End Sub)
    End Sub

    ' The chosen culture becomes the one new threads start with. The choice is saved in the
    ' application's Req folder, made here for the test host and removed after.
    <Fact>
    Public Sub ChosenCultureIsTheDefaultForNewThreads()
        Dim req As String = Path.Combine(Windows.Forms.Application.StartupPath, "Req")
        ' The test remembers whether Req was already there, so it deletes only a folder it created
        ' itself.
        Dim madeReq As Boolean = Not Directory.Exists(req)
        Directory.CreateDirectory(req)
        Dim savedUI As Globalization.CultureInfo = Threading.Thread.CurrentThread.CurrentUICulture
        ' The process-wide defaults are saved because initApplicationLanguage changes them for
        ' every thread started afterwards, including threads in other tests.
        Dim savedDefault As Globalization.CultureInfo = Globalization.CultureInfo.DefaultThreadCurrentCulture
        Dim savedDefaultUI As Globalization.CultureInfo = Globalization.CultureInfo.DefaultThreadCurrentUICulture
        InCulture("en-US",
            Sub()
                Try
                    ' en-GB is chosen while the thread runs en-US, so both defaults ending as
                    ' en-GB shows they come from the argument.
                    MultiLang.initApplicationLanguage(New Globalization.CultureInfo("en-GB"))
                    Assert.Equal("en-GB", Globalization.CultureInfo.DefaultThreadCurrentUICulture.Name)
                    Assert.Equal("en-GB", Globalization.CultureInfo.DefaultThreadCurrentCulture.Name)
                Finally
                    Globalization.CultureInfo.DefaultThreadCurrentCulture = savedDefault
                    Globalization.CultureInfo.DefaultThreadCurrentUICulture = savedDefaultUI
                    Threading.Thread.CurrentThread.CurrentUICulture = savedUI
                    If madeReq Then Directory.Delete(req, True)
                End Try
            End Sub)
    End Sub

    ' Number strings compare by their value, cut to the given decimals.
    <Fact>
    Public Sub NumberStringsCompareByValue()
        ' Compared by value, 10 is greater than 9, although as text "10" sorts before "9".
        Assert.Equal(1, MultiLang.CompareNumberString("10", "9", 0))
        Assert.Equal(-1, MultiLang.CompareNumberString("-2", "1", 0))
        ' Both values cut to two decimals become 1.23, so they compare equal; rounding would give
        ' 1.24 against 1.23 instead.
        Assert.Equal(0, MultiLang.CompareNumberString("1.239", "1.231", 2))
    End Sub

    <Fact>
    Public Sub EnglishSkipsParentFolderIsFoundAndVersionsOnlyRise()
        Dim caller As Reflection.Assembly = CallerWithSatellite(KitFolder(), "de", "Motor Name", "Motorname")
        ' A satellite in the neutral "de" folder serves de-AT.
        InCulture("de-AT", Sub() Assert.Equal("Motorname", MultiLang.TranslateFromAssembly("Motor Name", caller)))
        ' en-US is skipped; the neutral "en" is not.
        InCulture("en-US", Sub() Assert.True(MultiLang.DoWeSkipTranslations()))
        ' Only the specific en-US culture turns translation off.
        InCulture("en", Sub() Assert.False(MultiLang.DoWeSkipTranslations()))
        ' Versions only rise; unknown cultures are refused; the selected version comes from the loaded file.
        Dim cs As New Language.CultureSelections
        Dim fr As New Globalization.CultureInfo("fr-FR")
        ' A culture not yet added is refused, so its version cannot be set.
        Assert.False(cs.UpdateCulturesVersion(fr, 1.0F))
        cs.AddAvailableLanguages(fr, 2.0F)
        ' From 2.0, a rise to 3.0 is accepted, the same 3.0 again is accepted, and 1.0 is refused.
        Assert.Equal(New Boolean() {True, True, False}, {cs.UpdateCulturesVersion(fr, 3.0F), cs.UpdateCulturesVersion(fr, 3.0F), cs.UpdateCulturesVersion(fr, 1.0F)})
        Assert.Equal(3.0F, cs.GetCultureVersion(fr))
        cs.SetSelectedCulture(fr)
        ' Selecting the culture does not copy its version 3.0 into SelectedCultureVersion.
        Assert.Equal(0F, cs.SelectedCultureVersion)
        ' No file under Req: the en-US default.
        Dim loaded As New Language.CultureSelections
        ' The new kit folder has no Req file, so the dataset holds the defaults: en-US at version
        ' 1.0.
        loaded.LoadLanguageFile(New Language.LanguageFile().GetLanguageDataset(KitFolder()))
        Assert.Equal("en-US", loaded.SelectedCulture.Name)
        Assert.Equal(1.0F, loaded.SelectedCultureVersion)
    End Sub

End Class
