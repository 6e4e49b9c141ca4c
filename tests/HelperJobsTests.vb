''' <summary>
''' Stands in for the calling program's data-access object (pdo) in the asset and segment lookups:
''' it answers from tables the test fills in.
''' </summary>
Public Class LookupCallerPdo
    Public Assets, Models, Connections, AssetTypes, Sites, Parents, AssetAA As DataTable
    Public Drives As New DataTable("drive")

    Private Shared Function Wrap(t As DataTable, Optional filter As String = "") As DataSet
        Dim ds As New DataSet
        Dim copy = t.Clone()
        For Each r As DataRow In t.Select(filter)
            copy.ImportRow(r)
        Next
        ds.Tables.Add(copy)
        Return ds
    End Function

    Public Function getAssetsList(site As String, asset_uuid As String) As DataSet
        Return Wrap(Assets, "asset_UUID='" & asset_uuid & "'")
    End Function
    Public Function getDriveOnAsset(asset_uuid As String) As DataSet
        Return Wrap(Drives)
    End Function
    Public Function getModelByAsset(site As String, asset_uuid As String) As DataSet
        Return Wrap(Models)
    End Function
    Public Function getAssetChrData(site As String, asset_uuid As String, chr_id As Integer) As DataSet
        Return Wrap(TextTables.Make("chr", "data_value", If(chr_id = 14, "2", "")))
    End Function
    Public Function getBelmeMexAssetParentsList(site As String, asset_uuid As String) As DataSet
        Return Wrap(Parents)
    End Function
    Public Function getBelmeMexSegmentParentsList(site As String, segment_uuid As String) As DataSet
        Return Wrap(Parents)
    End Function
    Public Function getSitesList(site As String) As DataSet
        Return Wrap(Sites)
    End Function
    Public Function getSegmentConnectionInfo(segment_uuid As String, Optional a As String = "", Optional b As String = "", Optional all As Boolean = True) As DataSet
        Return Wrap(Connections)
    End Function
    Public Function getBelmeMexAssetTypesInfo(type_id As String) As DataSet
        Return Wrap(AssetTypes, "id='" & type_id & "'")
    End Function
    Public Function getAssetAA(assets As DataSet) As DataSet
        Return Wrap(AssetAA)
    End Function
End Class

''' <summary>The calling program's UI object, holding its active selection.</summary>
Public Class LookupCallerUI
    Public activeSelection As New selection.ActiveSelection
End Class

Public Class TextTables
    ''' <summary>A table of text columns; each row is given as "a|b|c", "~" standing for DBNull.</summary>
    Public Shared Function Make(name As String, columns As String, ParamArray rows As String()) As DataTable
        Dim t As New DataTable(name)
        For Each c In columns.Split(","c)
            t.Columns.Add(c)
        Next
        For Each r In rows
            t.Rows.Add(r.Split("|"c).Select(Function(v) If(v = "~", CObj(DBNull.Value), v)).ToArray())
        Next
        Return t
    End Function
End Class

' Dates for display, numeric and text helpers, and the asset and segment
' lookups through a caller's pdo.
Public Class HelperJobsTests

    Private Const AssetCols = "asset_UUID,asset_org_site,user_tag_ident,as_db_site,as_db_id,as_type_code,lc_aa_tmp_id,lc_aa_local_as,drive,circuit,lc_user_as_tag,lc_model_created,belmemex_as_type_id,belmemex_as_type_name,lc_health_level_id,belmemex_health_name,lc_color_code"
    Private Const ConnCols = "is_segment,asset_uuid,eam_sched_seg_belmemex_as_type_id,channel_belmemex_as_type_id,segment_drive_belmemex_as_type_id"

    Private Shared Function NewPdo() As LookupCallerPdo
        Return New LookupCallerPdo With {
            .Assets = TextTables.Make("asset", AssetCols, "a1|S1|Pump 1|D|1|M|t|l|~|~|~|~|7|Motor|5|Alert|255,0,0", "a2|S1|Fan|D|2|M|t|l|1|C3|tag|1|7|Motor|0|x|1,2,3"),
            .Models = TextTables.Make("query_md_by_asset", "model_id,model_db_id,model_db_site,as_db_site,as_db_id,as_type_code,user_tag_ident", "m1|1|D|D|1|M|Model 1"),
            .Sites = TextTables.Make("site", "site_code,user_tag_ident", "S1|Plant"),
            .Parents = TextTables.Make("segment", "segment_site,segment_uuid_path,segment_name_path,user_tag_ident,is_virtual", "S1|g1|Area|Area|0", "S1|g1\g2|Line|Line|0"),
            .Connections = TextTables.Make("conn", ConnCols, "1|~|7|~|~"),
            .AssetTypes = TextTables.Make("type", "id,name", "7|Motor", "8|Generator")}
    End Function

    ' A stamp with a test type sorts by type within the second; a table's gmt columns get
    ' local display columns; a time in a zone converts back to UTC.
    <Fact>
    Public Sub TestDatesConvertForDisplay()
        Assert.Equal("2024-03-05T14:07:09.000000042", General.convertTestDateTime("2024-03-05 14:07:09.5", 42))
        Assert.Equal("2024-03-05T14:07:09", General.convertTestDateTime("2024-03-05 14:07:09"))
        Assert.Equal("2024-03-05T14:07:09.000000000", General.convertTestDateTimeStandardFormat("2024-03-05 14:07:09"))

        Dim ds As New DataSet
        ds.Tables.Add(TextTables.Make("test", "test_date_GMT,name", "2024-03-05 14:07:09|a", "~|b", "n/a|c"))
        ds.Tables.Add(TextTables.Make("note", "gmt_sent", "2024-12-31 23:30:00"))
        Dim tz = TimeZoneInfo.CreateCustomTimeZone("Test/Plus2", TimeSpan.FromHours(2), "Test", "Test")
        General.addDisplayTimes(ds, tz)

        Dim shown = ds.Tables("test").AsEnumerable().Select(Function(r) r("display_test_date_GMT")).ToArray()
        Assert.Equal(New Object() {#3/5/2024 4:07:09 PM#, DBNull.Value, DBNull.Value}, shown)
        Assert.False(ds.Tables("test").Columns.Contains("display_name"))
        Assert.Equal(#1/1/2025 1:30:00 AM#, ds.Tables("note").Rows(0)("display_gmt_sent"))
        Assert.Equal(#3/5/2024 2:07:09 PM#, BelmemexTimeZoneInformation.ConvertDateTimeToUtc(#3/5/2024 4:07:09 PM#, tz))
    End Sub

    ' Text that isn't a date comes back as given; a stamp with a 7-digit negative part is cut to
    ' its date and time.
    <Fact>
    Public Sub TestDateConversionEdgeCases()
        Assert.Equal("2024-03-05T14:07:09", General.convertTestDateTime("2024-03-05T14:07:09-1234567"))
        Assert.Equal("soon", General.convertTestDateTime("soon"))
        Assert.Equal("soon", General.convertTestDateTimeStandardFormat("soon"))
    End Sub

    ' The chosen zone is written to the settings file as the one zone row, beside the
    ' caller's other tables.
    <Fact>
    Public Sub TimeZoneHelperWritesOneZoneRow()
        Dim ds As New DataSet("settings")
        ds.Tables.Add(TextTables.Make("time_zone_selection", "id", "Old/One", "Old/Two"))
        ds.Tables.Add(TextTables.Make("printer", "name", "P1"))
        Dim tz = TimeZoneInfo.CreateCustomTimeZone("Test/Plus0530", New TimeSpan(5, 30, 0), "Test India", "Test IST")
        Dim file = Path.GetTempFileName()
        Try
            TimeZoneHelper.SaveTimeZoneInformation(ds, file, tz)
            Dim back As New DataSet
            back.ReadXml(file)
            Dim rows = back.Tables("time_zone_selection").Rows
            Assert.Equal(1, rows.Count)
            Assert.Equal({"Test/Plus0530", "Test IST", "198000000000", "False"}, {rows(0)("id"), rows(0)("standard_name"), rows(0)("base_utc_offset"), rows(0)("supports_daylight_saving_time")})
            Assert.Equal("P1", back.Tables("printer").Rows(0)("name"))
        Finally
            IO.File.Delete(file)
        End Try
    End Sub

    ' A caller scales a picture, reads a nameplate and checks an address.
    <Fact>
    Public Sub NumericAndTextHelpers()
        Dim ratio = General.getRatio(New Drawing.Size(400, 300), New Drawing.Size(200, 100))
        Assert.Equal(2.0F, ratio)
        Assert.Equal(New Drawing.Size(200, 150), General.setRatio(ratio, New Drawing.Size(400, 300)))
        Assert.Equal(4, General.CalculatePoleNumber(60, 1750))
        Assert.Equal({98.0, 37.8}, {General.ConvertCelsiusToFahrenheit(36.66), General.ConvertFahrenheitToCelsius(100)})
        Assert.Equal("00FF", General.convertDecimalToHex("255", "4"))
        Assert.Equal("255", General.convertHexToDecimal("ff"))
        Dim out As Integer
        Assert.Equal(0S, General.ConvHexData("1F", out))
        Assert.Equal(31, out)
        Assert.True(General.isEmailSyntaxValid("first.last+tag@mail.example.org"))
    End Sub

    ' Either argument order gives the same answer in every overload.
    <Fact>
    Public Sub GreaterAndLesserOfEitherOrder()
        Assert.Equal({7, 7, 3, 3}, {General.greaterOf(3, 7), General.greaterOf(7, 3), General.lesserOf(3, 7), General.lesserOf(7, 3)})
        Assert.Equal({-1.5F, -1.5F, -2.5F, -2.5F}, {General.greaterOf(-1.5F, -2.5F), General.greaterOf(-2.5F, -1.5F), General.lesserOf(-1.5F, -2.5F), General.lesserOf(-2.5F, -1.5F)})
        Assert.Equal({0.2, 0.2, 0.1, 0.1}, {General.greaterOf(0.1, 0.2), General.greaterOf(0.2, 0.1), General.lesserOf(0.1, 0.2), General.lesserOf(0.2, 0.1)})
        Assert.Equal({"pear", "pear", "apple", "apple"}, {General.greaterOf("apple", "pear"), General.greaterOf("pear", "apple"), General.lesserOf("apple", "pear"), General.lesserOf("pear", "apple")})
    End Sub

    ' Non-positive sizes give the fixed ratios; poles come in pairs, at least two, and a zero
    ' speed is an error.
    <Fact>
    Public Sub RatioAndPoleLimits()
        Assert.Equal({100.0F, 0.01F, 1.0F}, {General.getRatio(5, 0), General.getRatio(0, 5), General.getRatio(0, 0)})
        Assert.Equal({8, 2, -1}, {General.CalculatePoleNumber(60, 1000), General.CalculatePoleNumber(50, 7000), General.CalculatePoleNumber(60, 0)})
    End Sub

    ' Hex helpers: the padding is capped at 16 digits, a given "&h" is not doubled, and bad text
    ' is reported rather than thrown.
    <Fact>
    Public Sub HexConversionLimitsAndErrors()
        Assert.Equal("0000000000000001", General.convertDecimalToHex("1", "20"))
        Assert.Equal("0", General.convertDecimalToHex("ten"))
        Assert.Equal("255", General.convertHexToDecimal("&hFF"))
        Dim out As Integer = 5
        Assert.Equal(1S, General.ConvHexData("zz", out))
        Assert.Equal(5, out)
    End Sub

    <Fact>
    Public Sub EmailSyntaxRejectsMalformedAddresses()
        For Each bad In {"a..b@x.com", "a@b.c", "a b@x.com", "@x.com", "a@x", "a@x.com "}
            Assert.False(General.isEmailSyntaxValid(bad), bad)
        Next
    End Sub

    ' Health level, active selection and segment check, as a caller makes them.
    <Fact>
    Public Sub AssetLookupsThroughCallerPdo()
        Dim pdo = NewPdo()
        Dim level As Integer, name As String = "", rgb As String = "", color As Integer
        Assert.True(General.GetHealthLevel(pdo, "S1", "a1", level, name, rgb, color))
        Assert.Equal({"5", "Alert", "255,0,0", "255"}, {CStr(level), name, rgb, CStr(color)})

        Dim ui As New LookupCallerUI
        ui.activeSelection.setMultiSelectMode()
        Assert.True(General.setAssetActiveSelection(ui, pdo, "S1", "a1"))
        With ui.activeSelection
            Assert.True(.isSingleSelectMode)
            Assert.Equal("asset", .NodeType)
            Assert.Equal({"Pump 1", "a1", "255,0,0", "5", "g2", "Model 1"}, {.asset.name, .asset.asset_UUID, .testHistory.lc_color_code, .testHistory.lc_health_level_id, .asset.asset_segment_uuid, .asset.model.user_tag_ident})
            Assert.Equal(IO.Path.Combine("Plant", "Area", "Line"), .asset.asset_location)
        End With

        Assert.True(General.doesSegmentAllowAssetType(pdo, "g2", "7"))
        Assert.False(General.doesSegmentAllowAssetType(pdo, "g2", "8"))

        ' Locally set assets give their stored settings; one whose settings hold no table gets the
        ' empty default and the others still come back.
        pdo.AssetAA = New DataTable("asset")
        pdo.AssetAA.Columns.Add("asset_org_site") : pdo.AssetAA.Columns.Add("asset_UUID")
        pdo.AssetAA.Columns.Add("data_value", GetType(Byte()))
        pdo.AssetAA.Rows.Add("S1", "a1", Text.Encoding.ASCII.GetBytes("<data_info />"))
        pdo.AssetAA.Rows.Add("S1", "a2", Text.Encoding.ASCII.GetBytes("<data_info><Asset_AA_Mlocs><belmemex_mloc_id>m1</belmemex_mloc_id></Asset_AA_Mlocs></data_info>"))
        Dim assets As New DataSet
        assets.Tables.Add(TextTables.Make("item", "lc_aa_local_as,asset_org_site,asset_UUID,lc_aa_tmp_id", "1|S1|a1|t1", "1|S1|a2|t1"))
        Dim row As DataRow = Assert.Single(General.GetAASettingsDataSet(pdo, assets).Tables("asset_aa_mlocs").Rows.Cast(Of DataRow))
        Assert.Equal({"m1", "a2"}, {row("belmemex_mloc_id"), row("asset_UUID")})
    End Sub

    ' An asset's optional fields, an unassigned health level and a model matched twice; a health
    ' level the pdo can't find is a failure.
    <Fact>
    Public Sub ActiveSelectionAssetFieldRules()
        Dim pdo = NewPdo()
        pdo.Models.Rows.Add(pdo.Models.Rows(0).ItemArray)
        pdo.Drives.Columns.Add("x") : pdo.Drives.Rows.Add("d")
        Dim a2 As selection.Asset = General.generateActiveSelectionAssetObject(pdo, "a2", Nothing, "Given\Path")
        Assert.Equal({"True", "1", "2", "C3", "Given\Path", "255,255,255"}, {CStr(a2.drive_optional), CStr(a2.drive_on_asset), CStr(a2.excite_type), a2.circuit, a2.asset_location, a2.lc_color_code})
        Assert.Null(a2.lc_health_level_id)
        Assert.Null(a2.model.model_id)

        Dim level As Integer = -2
        Assert.False(General.GetHealthLevel(pdo, "S1", "gone", level))
        Assert.Equal(-2, level)
    End Sub

    ' The allowed type comes from the first type id set; a plain node, no connection, or no type
    ' set allows any; two connections refuse.
    <Fact>
    Public Sub SegmentAllowsAssetTypeRules()
        Dim check = Function(rows As String()) General.doesSegmentAllowAssetType(New LookupCallerPdo With {.Connections = TextTables.Make("c", ConnCols, rows)}, "g", "7")
        Assert.True(check({"1|~|7|8|8"}))
        Assert.True(check({"1|~|~|| 7 "}))
        Assert.False(check({"1|~|~|8|7"}))
        Assert.True(check({"0|~|8|8|8"}))
        Assert.True(check({"1|~|~|~|~"}))
        Assert.True(check({}))
        Assert.False(check({"1|~|7|~|~", "1|~|7|~|~"}))
        Assert.False(General.doesSegmentAllowAssetType(New LookupCallerPdo With {.Connections = TextTables.Make("c", "is_segment", "1")}, "g", "7"))

        Dim typeName As String = ""
        Assert.False(General.doesSegmentAllowAssetType(NewPdo(), "g", "8", Nothing, True, typeName))
        Assert.Equal("Motor", typeName)
    End Sub

    ' A segment that already holds an asset refuses a transfer before its type is looked at.
    <Fact>
    Public Sub TransferRefusesOccupiedSegment()
        Dim pdo = NewPdo()
        pdo.Connections = TextTables.Make("c", ConnCols, "1|a9|7|~|~", "1|~|8|~|~")
        Dim message As String = ""
        Assert.False(General.canAssetBeTransferredToSegment(pdo, "g", "7", Nothing, True, message))
        Assert.NotEqual("", message)
        pdo.Connections.Rows(0)("asset_uuid") = ""
        Assert.True(General.canAssetBeTransferredToSegment(pdo, "g", "7"))
    End Sub

    ' The path including the segment skips virtual entries; a virtual last entry hands the parent
    ' name to the site.
    <Fact>
    Public Sub DisplayPathIncludingSegmentSkipsVirtual()
        Dim pdo = NewPdo()
        Dim parent As String = ""
        Assert.Equal("Plant" & IO.Path.DirectorySeparatorChar & "Area" & IO.Path.DirectorySeparatorChar & "Line", General.GetDisplayPathIncludingSegment(pdo, "S1", "g2", parent))
        Assert.Equal("Line", parent)
        pdo.Parents.Rows(1)("is_virtual") = "1"
        Assert.Equal("Plant" & IO.Path.DirectorySeparatorChar & "Area", General.GetDisplayPathIncludingSegment(pdo, "S1", "g2", parent))
        Assert.Equal("Plant", parent)
    End Sub

End Class
