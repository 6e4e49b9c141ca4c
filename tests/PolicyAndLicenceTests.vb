' Password policy and expiry, and the licence key-info view. Both keep refusing what they refuse.
Public Class PolicyAndLicenceTests

    ' length 8, 1 special, 1 upper, 1 number, 2 letters, specials on, 30 days, alert 5 days before, 3 old passwords barred
    Private Shared Function Policy() As passwordRequirements
        Return New passwordRequirements(8, 1, 1, 1, 2, True, 30, True, 5, 3)
    End Function

    ''' <summary>
    ''' Wraps policy XML as the acm_data_value of one db_info row, the shape that
    ''' getPasswordRequirements reads and that FakePasswordPdo.getDBInfo also returns.
    ''' </summary>
    Friend Shared Function DbInfo(acm As String) As DataSet
        Return KitDataSet(KitTable("db_info", "acm_data_value", {acm}))
    End Function

    <Fact>
    Public Sub StoredPolicyChecksPasswordsAndExpiry()
        ' The policy is written to dataset XML and parsed back, so every check below runs on the
        ' stored form; no pdo is given because db_info is supplied.
        Dim req As passwordRequirements = New passwordRequirements().getPasswordRequirements(Nothing, DbInfo(Policy().generateDataset().GetXml()))
        Dim msg As String = Nothing
        ' Nine characters with one capital, one digit, one symbol and six letters meet each
        ' minimum and leave the message empty.
        Assert.True(req.doesPasswordFitRequirements("Abc1!defg", msg))
        Assert.Equal("", msg)
        ' "abc" fails on length, symbol, capital and digit, but its three letters meet the
        ' two-letter minimum, so the message leaves letters out.
        Assert.False(req.doesPasswordFitRequirements("abc", msg))
        Assert.StartsWith("The Password entered is invalid. ", msg)
        For Each part As String In {"character length of 8", "special character(s) of 1", "uppercase character(s) of 1", "numeric character(s) of 1"}
            Assert.Contains("Minimum " & part & " not met", msg)
        Next
        Assert.DoesNotContain("letter(s)", msg)
        ' Forty-five days after the change is past the 30-day limit; nineteen days is not.
        Assert.True(req.isPasswordExpired("2024-01-01T00:00:00", "2024-02-15T00:00:00"))
        Assert.False(req.isPasswordExpired("2024-01-01T00:00:00", "2024-01-20T00:00:00"))
        ' Twenty days have passed of 30, which leaves 10.
        Assert.Equal(10, req.daysBeforePasswordExpires("2024-01-01T00:00:00", "2024-01-21T00:00:00"))
        ' The requirement list words the rule differently from the failure message.
        Assert.Contains("Minimum of 1 uppercase letter(s)", req.getPasswordReqList())
    End Sub

    <Fact>
    Public Sub OldPasswordsBarredCharactersLengthCapAndNoExpiry()
        Dim req As passwordRequirements = Policy()
        ' History is newest first; FakePasswordPdo dates index i at i days before 2024-01-01 but
        ' adds the rows oldest first.
        Dim pdo As New FakePasswordPdo With {.History = {"Abc1!new3", "Abc1!new2", "Abc1!new1", "Abc1!old0"}}
        Dim msg As String = Nothing
        ' Only the newest three (by gmt_event) are barred.
        Assert.False(req.doesPasswordFitRequirementsANDPrevPassword("Abc1!new1", msg, pdo, "agent-1"))
        Assert.Contains("Password cannot match previous password", msg)
        Assert.Equal("agent-1", pdo.AskedFor)
        Assert.True(req.doesPasswordFitRequirementsANDPrevPassword("Abc1!old0", msg, pdo, "agent-1"))
        ' The space is refused even though the policy allows special characters, and the message
        ' names spaces.
        Assert.False(req.doesPasswordFitRequirements("Abc1!#$&*( fg", msg))
        Assert.Contains("Password cannot contain: (Spaces) , ", msg)
        ' Five plus sixteen characters is 21, over a cap of 20 that none of the policy arguments
        ' sets.
        Assert.False(req.doesPasswordFitRequirements("Abc1!" & New String("x"c, 16), msg))
        Assert.Contains("Password cannot be more than 20 characters", msg)
        ' Special characters off: a password holding one is refused, as the list says.
        Dim noSpecials As New passwordRequirements(5, 0, 0, 0, 0, False, 0, False, 0, 0)
        Assert.False(noSpecials.doesPasswordFitRequirements("Abc1!fg", msg))
        Assert.Contains("CANNOT contain special characters", noSpecials.getPasswordReqList())
        Assert.Contains("CANNOT contain special characters", msg)
        Assert.True(noSpecials.doesPasswordFitRequirements("Abc1fg", msg))
        ' Expiry off: never expired, days answer -100.
        Dim noExpiry As New passwordRequirements(5, 0, 0, 0, 0, True, 0, False, 0, 0)
        Assert.False(noExpiry.isPasswordExpirationSet())
        Assert.False(noExpiry.isPasswordExpired("2000-01-01T00:00:00", "2024-01-01T00:00:00"))
        ' With expiry off, -100 comes back in place of a day count.
        Assert.Equal(-100, noExpiry.daysBeforePasswordExpires("2000-01-01T00:00:00", "2024-01-01T00:00:00"))
    End Sub

    <Fact>
    Public Sub UnreadablePoliciesFallBackToDefaults()
        ' No policy columns: the built-in defaults, with twelve old passwords barred.
        Dim fallback As New passwordRequirements(New DataSet)
        ' A dataset with no tables falls back to minimum length 5, twelve barred passwords and an
        ' alert 5 days ahead.
        Assert.Equal(New Integer() {5, 12, 5}, {fallback.minimum_length, fallback.number_of_old_passwords_that_cannot_be_used, fallback.number_days_alert_user_of_expiration})
        ' An empty stored value keeps the default policy; no db_info given asks the pdo.
        Assert.Equal(5, New passwordRequirements().getPasswordRequirements(Nothing, DbInfo("")).minimum_length)
        Dim pdo As New FakePasswordPdo With {.DbInfoXml = Policy().generateDataset().GetXml()}
        ' With no db_info, the pdo's getDBInfo is called late-bound and returns the stored policy,
        ' so the minimum is 8.
        Assert.Equal(8, New passwordRequirements().getPasswordRequirements(pdo, Nothing).minimum_length)
    End Sub

    Private Shared Function KeyInfo() As DataSet
        ' Each table has one row except appmode, which has two; the apostrophes in the second
        ' lockout name check that matching is literal.
        Return KitDataSet(KitTable("enterprise_info", "id", {"ENT-7"}), KitTable("app_use", "validation,internal", {"False", "0"}),
                       KitTable("appmode", "mode", {"5"}, {"4"}), KitTable("appmodename", "name", {"Server"}),
                       KitTable("serial", "number", {"1234"}), KitTable("license_to", "name", {"Plant A"}),
                       KitTable("unit_id", "z8_number", {"77"}), KitTable("emax", "Modular,Hybrid", {"True", "False"}),
                       KitTable("lockout_ComponentName", "ComponentName", {"Reports"}, {"O'Brien's tool"}),
                       KitTable("lockout_asset_type", "belmemex_as_type_id", {"12"}))
    End Function

    <Fact>
    Public Sub KeyInfoViewAndLockouts()
        ' Licensing reads the given dataset each time it is asked; the next test changes tables
        ' after construction and sees the changes.
        Dim lic As New Licensing(KeyInfo())
        ' The serial and unit number are stored as text and expected back as the Integers 1234 and
        ' 77.
        Assert.Equal(New Object() {"ENT-7", AppMode.Server, "Server", 1234, "Plant A", 77},
                     New Object() {lic.EnterpriseID, lic.AppMode, lic.AppModeName, lic.SerialNumber, lic.LicensedToName, lic.Z8Number})
        ' Validation "False" and internal "0" both read as false.
        Assert.False(lic.isValidation Or lic.IsInternal)
        ' Modular True with Hybrid False counts as M-series.
        Assert.True(lic.isMSeries)
        Assert.True(lic.AppModeIsAllowed(AppMode.NetworkDesktop))
        Assert.False(lic.AppModeIsAllowed(AppMode.StandAlone))
        Assert.True(lic.checkLockoutComponent("Reports"))
        Assert.False(lic.checkLockoutComponent("Trending"))
        Assert.True(lic.checkLockoutAssetType("12"))
        Assert.False(lic.checkLockoutAssetType("13"))
    End Sub

    <Fact>
    Public Sub SeriesRulesQuotedNamesAndMissingTables()
        Dim ds As DataSet = KeyInfo()
        Dim lic As New Licensing(ds)
        Assert.True(lic.checkLockoutComponent("O'Brien's tool"))
        ' With no sp_info table, the version is an empty string rather than an exception.
        Assert.Equal("", lic.ServicePackVersion)
        ds.Tables.Add(KitTable("sp_info", "Version", {"SP3"}))
        Assert.Equal("SP3", lic.ServicePackVersion)
        ds.Tables("app_use").Rows(0)("internal") = "2"
        Assert.True(lic.IsInternal)
        ' A hybrid modular unit is no M-series; an mce Modular column decides before emax.
        ds.Tables("emax").Rows(0)("Hybrid") = "True"
        Assert.False(lic.isMSeries)
        ds.Tables.Add(KitTable("mce", "Modular", {"True"}))
        Assert.True(lic.isMSeries)
        ' Without the tables nothing is locked out and no mode is granted.
        Dim bare As New Licensing(New DataSet)
        Assert.False(bare.checkLockoutComponent("Reports") Or bare.checkLockoutAssetType("12") Or bare.isMSeries)
        ' With no appmode table, asking about a mode throws rather than answering False.
        Assert.ThrowsAny(Of Exception)(Function() bare.AppModeIsAllowed(AppMode.Server))
    End Sub

End Class

' The calling program's data object as passwordRequirements reaches it, late-bound.
Public Class FakePasswordPdo
    ''' <summary>
    ''' Entries run newest first; getBelmeMexAgent gives entry i the date i days before 2024-01-01.
    ''' </summary>
    Public History() As String = {}
    Public AskedFor As String
    Public DbInfoXml As String = ""

    ''' <summary>
    ''' Named as the code under test calls it late-bound; it records the agent id so the test can
    ''' check that the id was passed through.
    ''' </summary>
    Public Function getBelmeMexAgent(agent_uuid As String) As DataSet
        AskedFor = agent_uuid
        Dim hist As New DataSet("history")
        hist.Tables.Add(KitTable("password_history", "password,gmt_event"))
        ' Rows are added from the oldest entry to the newest, so row order is the reverse of
        ' recency.
        For i As Integer = History.Length - 1 To 0 Step -1
            hist.Tables(0).Rows.Add(History(i), New DateTime(2024, 1, 1).AddDays(-i).ToString("s"))
        Next
        ' The history dataset's XML is nested as a string in agent.data_value, which the caller
        ' must parse again.
        Return KitDataSet(KitTable("agent", "data_value", {hist.GetXml()}))
    End Function

    Public Function getDBInfo() As DataSet
        ' Returns the same db_info shape as the tests' DbInfo helper, built from DbInfoXml.
        Return PolicyAndLicenceTests.DbInfo(DbInfoXml)
    End Function
End Class
