' Jobs 24 (password policy checks and expiry) and 26 (licence key-info view). Both keep refusing what they refuse.
Public Class PolicyAndLicenceTests

    Private Shared Function Policy() As passwordRequirements
        ' length 8, 1 special, 1 upper, 1 number, 2 letters, specials on, 30 days, alert 5 days before, 3 old passwords barred
        Return New passwordRequirements(8, 1, 1, 1, 2, True, 30, True, 5, 3)
    End Function

    Private Shared Function DbInfo(acm As String) As DataSet
        Dim ds As New DataSet
        ds.Tables.Add("db_info").Columns.Add("acm_data_value")
        ds.Tables(0).Rows.Add(acm)
        Return ds
    End Function

    ' ---- job 24 --------------------------------------------------------------------------------

    <Fact>
    Public Sub Job24_StoredPolicyChecksPasswordsAndExpiry()
        Dim stored As String = Policy().generateDataset().GetXml()
        Dim req As passwordRequirements = New passwordRequirements().getPasswordRequirements(Nothing, DbInfo(stored))
        Dim msg As String = Nothing
        Assert.True(req.doesPasswordFitRequirements("Abc1!defg", msg))
        Assert.Equal("", msg)
        Assert.False(req.doesPasswordFitRequirements("abc", msg))
        Assert.StartsWith("The Password entered is invalid. ", msg)
        For Each part As String In {"Minimum character length of 8 not met", "Minimum special character(s) of 1 not met",
                                    "Minimum uppercase character(s) of 1 not met", "Minimum numeric character(s) of 1 not met"}
            Assert.Contains(part, msg)
        Next
        Assert.DoesNotContain("letter(s)", msg)
        Assert.True(req.isPasswordExpirationSet())
        Assert.True(req.isPasswordExpired("2024-01-01T00:00:00", "2024-02-15T00:00:00"))
        Assert.False(req.isPasswordExpired("2024-01-01T00:00:00", "2024-01-20T00:00:00"))
        Assert.Equal(10, req.daysBeforePasswordExpires("2024-01-01T00:00:00", "2024-01-21T00:00:00"))
        Assert.Contains("Minimum of 1 uppercase letter(s)", req.getPasswordReqList())
    End Sub

    <Fact>
    Public Sub Job24_OldPasswordsBarredCharactersLengthCapAndNoExpiry()
        Dim req As passwordRequirements = Policy()
        Dim pdo As New FakePasswordPdo({"Abc1!new3", "Abc1!new2", "Abc1!new1", "Abc1!old0"})
        Dim msg As String = Nothing
        ' Only the newest three (by gmt_event) are barred.
        Assert.False(req.doesPasswordFitRequirementsANDPrevPassword("Abc1!new1", msg, pdo, "agent-1"))
        Assert.Contains("Password cannot match previous password", msg)
        Assert.Equal("agent-1", pdo.AskedFor)
        Assert.True(req.doesPasswordFitRequirementsANDPrevPassword("Abc1!old0", msg, pdo, "agent-1"))
        ' Barred characters and the 20-character cap.
        Assert.False(req.doesPasswordFitRequirements("Abc1!de fg", msg))
        Assert.Contains("Password cannot contain: ", msg)
        Assert.False(req.doesPasswordFitRequirements("Abc1!" & New String("x"c, 16), msg))
        Assert.Contains("Password cannot be more than 20 characters", msg)
        ' Expiry off: never expired, days answer -100.
        Dim noExpiry As New passwordRequirements(5, 0, 0, 0, 0, True, 0, False, 0, 0)
        Assert.False(noExpiry.isPasswordExpirationSet())
        Assert.False(noExpiry.isPasswordExpired("2000-01-01T00:00:00", "2024-01-01T00:00:00"))
        Assert.Equal(-100, noExpiry.daysBeforePasswordExpires("2000-01-01T00:00:00", "2024-01-01T00:00:00"))
    End Sub

    <Fact>
    Public Sub Job24_UnreadablePoliciesFallBackToDefaults()
        ' A dataset without the policy columns gives the built-in defaults (12 old passwords barred).
        Dim fallback As New passwordRequirements(New DataSet)
        Assert.Equal(5, fallback.minimum_length)
        Assert.Equal(12, fallback.number_of_old_passwords_that_cannot_be_used)
        Assert.Equal(5, fallback.number_days_alert_user_of_expiration)
        ' An empty stored value, or no db_info given, asks the pdo and keeps the default policy.
        Dim req As passwordRequirements = New passwordRequirements().getPasswordRequirements(Nothing, DbInfo(""))
        Assert.Equal(5, req.minimum_length)
        Dim pdo As New FakePasswordPdo(New String() {}) With {.DbInfoXml = Policy().generateDataset().GetXml()}
        Assert.Equal(8, New passwordRequirements().getPasswordRequirements(pdo, Nothing).minimum_length)
        ' A policy stored without the old-password column bars the built-in twelve.
        Dim old As DataSet = Policy().generateDataset()
        old.Tables(0).Columns.Remove("number_of_old_passwords_that_cannot_be_used")
        Assert.Equal(12, New passwordRequirements(old).number_of_old_passwords_that_cannot_be_used)
    End Sub

    ' ---- job 26 --------------------------------------------------------------------------------

    Private Shared Sub AddTable(ds As DataSet, table As String, cols() As String, ParamArray rows()() As Object)
        Dim t As DataTable = ds.Tables.Add(table)
        For Each c In cols
            t.Columns.Add(c)
        Next
        For Each r In rows
            t.Rows.Add(r)
        Next
    End Sub

    Private Shared Function KeyInfo() As DataSet
        Dim ds As New DataSet("key_info")
        AddTable(ds, "enterprise_info", {"id"}, {"ENT-7"})
        AddTable(ds, "app_use", {"validation", "internal"}, {"False", "0"})
        AddTable(ds, "appmode", {"mode"}, {"5"}, {"4"})
        AddTable(ds, "appmodename", {"name"}, {"Server"})
        AddTable(ds, "serial", {"number"}, {"1234"})
        AddTable(ds, "license_to", {"name"}, {"Plant A"})
        AddTable(ds, "model", {"name"}, {"EMAX"})
        AddTable(ds, "unit_id", {"z8_number"}, {"77"})
        AddTable(ds, "emax", {"Modular", "Hybrid"}, {"True", "False"})
        AddTable(ds, "lockout_ComponentName", {"ComponentName"}, {"Reports"}, {"O'Brien's tool"})
        AddTable(ds, "lockout_asset_type", {"belmemex_as_type_id"}, {"12"})
        Return ds
    End Function

    <Fact>
    Public Sub Job26_KeyInfoViewAndLockouts()
        Dim lic As New Licensing(KeyInfo())
        Assert.Equal("ENT-7", lic.EnterpriseID)
        Assert.Equal(AppMode.Server, lic.AppMode)
        Assert.Equal("Server", lic.AppModeName)
        Assert.Equal(1234, lic.SerialNumber)
        Assert.Equal("Plant A", lic.LicensedToName)
        Assert.Equal(77, lic.Z8Number)
        Assert.False(lic.isValidation)
        Assert.False(lic.IsInternal)
        Assert.True(lic.isMSeries)
        Assert.True(lic.AppModeIsAllowed(AppMode.NetworkDesktop))
        Assert.False(lic.AppModeIsAllowed(AppMode.StandAlone))
        Assert.True(lic.checkLockoutComponent("Reports"))
        Assert.False(lic.checkLockoutComponent("Trending"))
        Assert.True(lic.checkLockoutAssetType("12"))
        Assert.False(lic.checkLockoutAssetType("13"))
    End Sub

    <Fact>
    Public Sub Job26_SeriesRulesQuotedNamesAndMissingTables()
        Dim ds As DataSet = KeyInfo()
        Dim lic As New Licensing(ds)
        Assert.True(lic.checkLockoutComponent("O'Brien's tool"))
        Assert.Equal("", lic.ServicePackVersion)
        Assert.Equal("", lic.SpecialReleaseVersion)
        ds.Tables.Add("sp_info").Columns.Add("Version")
        ds.Tables("sp_info").Rows.Add("SP3")
        Assert.Equal("SP3", lic.ServicePackVersion)
        ds.Tables("app_use").Rows(0)("internal") = "2"
        Assert.True(lic.IsInternal)
        ' A hybrid modular unit is no M-series; an mce Modular column decides before emax.
        ds.Tables("emax").Rows(0)("Hybrid") = "True"
        Assert.False(lic.isMSeries)
        ds.Tables.Add("mce").Columns.Add("Modular")
        ds.Tables("mce").Rows.Add("True")
        Assert.True(lic.isMSeries)
        ' Without the tables nothing is locked out and no mode is granted.
        Dim bare As New Licensing(New DataSet)
        Assert.False(bare.checkLockoutComponent("Reports"))
        Assert.False(bare.checkLockoutAssetType("12"))
        Assert.False(bare.isMSeries)
        Assert.False(bare.isHybrid)
        Assert.ThrowsAny(Of Exception)(Function() bare.AppModeIsAllowed(AppMode.Server))
        Assert.ThrowsAny(Of Exception)(Function() bare.EnterpriseID)
    End Sub

End Class

' The calling program's data object as passwordRequirements reaches it, late-bound.
Public Class FakePasswordPdo
    Private ReadOnly _history() As String
    Public AskedFor As String
    Public DbInfoXml As String = ""

    Public Sub New(newestFirst() As String)
        _history = newestFirst
    End Sub

    Public Function getBelmeMexAgent(agent_uuid As String) As DataSet
        AskedFor = agent_uuid
        Dim hist As New DataSet("history")
        Dim t As DataTable = hist.Tables.Add("password_history")
        t.Columns.Add("password")
        t.Columns.Add("gmt_event")
        For i As Integer = _history.Length - 1 To 0 Step -1
            t.Rows.Add(_history(i), New DateTime(2024, 1, 1).AddDays(-i).ToString("s"))
        Next
        Dim agent As New DataSet
        agent.Tables.Add("agent").Columns.Add("data_value")
        agent.Tables(0).Rows.Add(hist.GetXml())
        Return agent
    End Function

    Public Function getDBInfo() As DataSet
        Dim ds As New DataSet
        ds.Tables.Add("db_info").Columns.Add("acm_data_value")
        ds.Tables(0).Rows.Add(DbInfoXml)
        Return ds
    End Function
End Class
