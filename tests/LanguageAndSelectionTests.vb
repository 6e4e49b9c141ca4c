' Jobs 38 (active selection state, app-wide events) and 39 (translation and culture selection).
Public Class LanguageAndSelectionTests

    Private Shared Function TempFolder() As String
        Dim folder As String = Path.Combine(Path.GetTempPath(), "lst_" & Guid.NewGuid().ToString("N"))
        Directory.CreateDirectory(folder)
        Return folder
    End Function

    ' A caller's assembly with a satellite holding "<name>.Language" strings for one culture folder.
    Private Shared Function CallerWithSatellite(folder As String, cultureFolder As String, ParamArray pairs() As String) As Reflection.Assembly
        Dim name As String = "caller" & Guid.NewGuid().ToString("N")
        Dim mainName As New Reflection.AssemblyName(name)
        Dim main As Reflection.Emit.AssemblyBuilder = AppDomain.CurrentDomain.DefineDynamicAssembly(mainName, Reflection.Emit.AssemblyBuilderAccess.Save, folder)
        main.DefineDynamicModule(name & ".dll", name & ".dll")
        main.Save(name & ".dll")
        Dim satDir As String = Path.Combine(folder, cultureFolder)
        Directory.CreateDirectory(satDir)
        Dim satName As New Reflection.AssemblyName(name & ".resources") With {.CultureInfo = New Globalization.CultureInfo(cultureFolder)}
        Dim sat As Reflection.Emit.AssemblyBuilder = AppDomain.CurrentDomain.DefineDynamicAssembly(satName, Reflection.Emit.AssemblyBuilderAccess.Save, satDir)
        Dim m As Reflection.Emit.ModuleBuilder = sat.DefineDynamicModule(name & ".resources.dll", name & ".resources.dll")
        Dim w As Resources.IResourceWriter = m.DefineResource(name & ".Language." & cultureFolder & ".resources", "", Reflection.ResourceAttributes.Public)
        For i As Integer = 0 To pairs.Length - 1 Step 2
            w.AddResource(pairs(i), pairs(i + 1))
        Next
        sat.Save(name & ".resources.dll")
        Return Reflection.Assembly.LoadFrom(Path.Combine(folder, name & ".dll"))
    End Function

    ' Runs body with the thread culture and MultiLang's selection set to culture, then restores both.
    Private Shared Sub InCulture(culture As String, body As Action)
        Dim savedSel As Language.CultureSelections = MultiLang.CultureSelections
        Dim savedCulture As Globalization.CultureInfo = Threading.Thread.CurrentThread.CurrentCulture
        Try
            MultiLang.CultureSelections = New Language.CultureSelections
            MultiLang.SelectedCulture = New Globalization.CultureInfo(culture)
            Threading.Thread.CurrentThread.CurrentCulture = New Globalization.CultureInfo(culture)
            body()
        Finally
            Threading.Thread.CurrentThread.CurrentCulture = savedCulture
            MultiLang.CultureSelections = savedSel
        End Try
    End Sub

    ' ---- job 38 --------------------------------------------------------------------------------

    <Fact>
    Public Sub Job38_SelectionStateAndAppWideEvents()
        Dim sel As New selection.ActiveSelection
        Assert.True(sel.isSingleSelectMode)
        sel.setMultiSelectMode()
        Assert.True(sel.isMultiSelectMode)
        Assert.False(sel.isSingleSelectMode)
        sel.asset.asset_UUID = "A-1"
        Dim copy As selection.Asset = sel.asset.Copy()
        copy.asset_UUID = "A-2"
        copy.model.model_id = "M-9"
        Assert.Equal("A-1", sel.asset.asset_UUID)
        Assert.Equal("M-9", sel.asset.model.model_id)

        Dim got As New List(Of String)
        Dim health As events.UpdateAssetHealthEvents.AssetHealthChangedEventHandler = Sub(a) got.Add("health " & a.AssetUUID & " " & a.HealthLevelRank)
        Dim emax As events.UpdateLastEmaxTestDate.lastEmaxTestDateChangedEventHandler = Sub(a) got.Add("emax " & a.AssetUUID)
        Dim mce As events.UpdateLastMceTestDate.lastMceTestDateChangedEventHandler = Sub(a) got.Add("mce " & a.AssetUUID)
        Dim started As events.DataAccessEvents.DataRetrievalStartedEventHandler = Sub(a) got.Add("start " & a.Message)
        AddHandler events.UpdateAssetHealthEvents.AssetHealthChanged, health
        AddHandler events.UpdateLastEmaxTestDate.lastEmaxTestDateChanged, emax
        AddHandler events.UpdateLastMceTestDate.lastMceTestDateChanged, mce
        AddHandler events.DataAccessEvents.DataRetrievalStarted, started
        Try
            events.UpdateAssetHealthEvents.RaiseAssetHealthChanged(New events.UpdateAssetHealthEvents.UpdateAssetHealthArgs With {.AssetUUID = sel.asset.asset_UUID, .HealthLevelRank = 5})
            events.UpdateLastEmaxTestDate.RaiseLastEmaxTestDateChanged(New events.UpdateLastEmaxTestDate.lastEmaxTestDateArgs With {.AssetUUID = "A-1"})
            events.UpdateLastMceTestDate.RaiseLastMceTestDateChanged(New events.UpdateLastMceTestDate.lastMceTestDateArgs With {.AssetUUID = "A-1"})
            events.DataAccessEvents.RaiseDataRetrievalStarted(New events.DataAccessEvents.DataAccessEventArgs("assets"))
        Finally
            RemoveHandler events.UpdateAssetHealthEvents.AssetHealthChanged, health
            RemoveHandler events.UpdateLastEmaxTestDate.lastEmaxTestDateChanged, emax
            RemoveHandler events.UpdateLastMceTestDate.lastMceTestDateChanged, mce
            RemoveHandler events.DataAccessEvents.DataRetrievalStarted, started
        End Try
        Assert.Equal(New String() {"health A-1 5", "emax A-1", "mce A-1", "start assets"}, got.ToArray())
    End Sub

    <Fact>
    Public Sub Job38_SecurityFlagsSubscriptionDaysAndHandlerErrors()
        Dim sel As New selection.ActiveSelection
        Assert.ThrowsAny(Of Exception)(Function() sel.IsInternal)
        Dim use As DataTable = sel.AppSecurity.Tables.Add("app_use")
        use.Columns.Add("internal")
        use.Columns.Add("validation")
        use.Rows.Add("2", "0")
        Assert.True(sel.IsInternal)
        Assert.False(sel.IsValidation)
        ' Whole days, truncated toward zero; the parts carry the sign of the span.
        sel.eacOnPremEndDate = Date.UtcNow.AddHours(47)
        Assert.Equal(1, sel.OnPremSubscriptionDaysLeft)
        sel.eacOnPremEndDate = Date.UtcNow.AddHours(-10)
        Assert.Equal(0, sel.OnPremSubscriptionDaysLeft)
        sel.eacOnPremEndDate = Date.UtcNow.AddMinutes(-90)
        Dim d, h, m As Integer
        sel.getOnPremSubscriptionDaysLeft(d, h, m)
        Assert.Equal(New Integer() {0, -1, -30}, New Integer() {d, h, m})
        Dim seg As New selection.Segment With {.sg_db_site = "0000000000000000"}
        Assert.True(seg.isSegment())
        Assert.False(seg.isFolder())
        ' A handler's exception reaches the caller that raised the event.
        Dim failing As events.UpdateLastMceTestDate.lastMceTestDatePreviewPaneEventHandler = Sub(s) Throw New InvalidOperationException(s)
        AddHandler events.UpdateLastMceTestDate.lastMceTestDatePreviewPane, failing
        Try
            Assert.Throws(Of InvalidOperationException)(Sub() events.UpdateLastMceTestDate.RaiseLastMCeTestDatePreviewPane("pane"))
        Finally
            RemoveHandler events.UpdateLastMceTestDate.lastMceTestDatePreviewPane, failing
        End Try
    End Sub

    ' ---- job 39 --------------------------------------------------------------------------------

    <Fact>
    Public Sub Job39_LanguageFileRoundTripAndSatelliteTranslation()
        Dim root As String = TempFolder()
        Directory.CreateDirectory(Path.Combine(root, "Req"))
        Dim caller As Reflection.Assembly = CallerWithSatellite(TempFolder(), "de-DE", "Motor Name", "Motorname")
        InCulture("de-DE",
            Sub()
                Dim cs As New Language.CultureSelections
                Assert.True(cs.AddAvailableLanguages(New Globalization.CultureInfo("de-DE"), 2.5F))
                cs.SetSelectedCulture(New Globalization.CultureInfo("de-DE"))
                Assert.True(cs.SaveLanguageFile(root))
                MultiLang.LoadLanguageFile(root)
                Assert.Equal("de-DE", MultiLang.SelectedCulture.Name)
                Assert.Equal(2.5F, MultiLang.AvailableCultures(New Globalization.CultureInfo("de-DE")))
                Assert.False(MultiLang.DoWeSkipTranslations())
                Assert.Equal("Motorname", MultiLang.TranslateFromAssembly("motor name", caller))
                Assert.Equal("Not in file", MultiLang.TranslateFromAssembly("Not in file", caller))
                ' The library's own calls translate from the calling assembly, which has no satellite here.
                Assert.Equal("Motor Name", MultiLang.Translate("Motor Name"))
                Dim uiFile As String = Path.Combine(root, "main.xml")
                Directory.CreateDirectory(Path.Combine(root, "de-DE"))
                IO.File.WriteAllText(Path.Combine(root, "de-DE", "main.xml"), "<x/>")
                Assert.Equal(Path.Combine(root, "de-DE", "main.xml"), MultiLang.GetInterfaceLocation(uiFile))
            End Sub)
    End Sub

    <Fact>
    Public Sub Job39_EnglishSkipsParentFolderIsFoundAndVersionsOnlyRise()
        Dim caller As Reflection.Assembly = CallerWithSatellite(TempFolder(), "de", "Motor Name", "Motorname")
        ' A satellite in the neutral "de" folder serves de-AT.
        InCulture("de-AT", Sub() Assert.Equal("Motorname", MultiLang.TranslateFromAssembly("Motor Name", caller)))
        ' en-US is skipped; the neutral "en" is not.
        InCulture("en-US",
            Sub()
                Assert.True(MultiLang.DoWeSkipTranslations())
                Assert.Equal("x.xml", MultiLang.GetInterfaceLocation("x.xml"))
            End Sub)
        InCulture("en", Sub() Assert.False(MultiLang.DoWeSkipTranslations()))
        ' Versions only rise; unknown cultures are refused; the selected version comes from the loaded file.
        Dim cs As New Language.CultureSelections
        Dim fr As New Globalization.CultureInfo("fr-FR")
        Assert.False(cs.UpdateCulturesVersion(fr, 1.0F))
        cs.AddAvailableLanguages(fr, 2.0F)
        Assert.True(cs.UpdateCulturesVersion(fr, 3.0F))
        Assert.True(cs.UpdateCulturesVersion(fr, 3.0F))
        Assert.False(cs.UpdateCulturesVersion(fr, 1.0F))
        Assert.Equal(3.0F, cs.GetCultureVersion(fr))
        Assert.Equal(0F, cs.GetCultureVersion(New Globalization.CultureInfo("it-IT")))
        cs.SetSelectedCulture(fr)
        Assert.Equal(0F, cs.SelectedCultureVersion)
        cs.SetSelectedCulture(New Globalization.CultureInfo("en-US"))
        Assert.Equal(1.0F, cs.SelectedCultureVersion)
        ' No file under Req: the en-US default.
        Dim lf As New Language.LanguageFile
        Dim ds As DataSet = lf.GetLanguageDataset(TempFolder())
        Assert.Equal("en-US", ds.Tables("selectedLanguage").Rows(0)("code"))
        Dim loaded As New Language.CultureSelections
        loaded.LoadLanguageFile(ds)
        Assert.Equal("en-US", loaded.SelectedCulture.Name)
        Assert.Equal(1, loaded.AvailableCultures.Count)
    End Sub

End Class
