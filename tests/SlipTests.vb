Imports System.Globalization

''' <summary>
''' Stands in for the calling program's data-access object (pdo) in the segment lookups: it
''' answers from tables the test fills in.
''' </summary>
Public Class SlipFakePdo
    Public Segments As New DataSet
    Public Sites As New DataSet

    Public Function getBelmeMexSegmentParentsList(segment_site As String, segment_uuid As String) As DataSet
        Return Segments
    End Function

    Public Function getSitesList(segment_site As String) As DataSet
        Return Sites
    End Function
End Class

Public Class SlipTests

    Private Shared Function NewTable(name As String, columns As String(), ParamArray rows As Object()()) As DataTable
        Dim dt As New DataTable(name)
        For Each c In columns
            dt.Columns.Add(c)
        Next
        For Each r In rows
            dt.Rows.Add(r)
        Next
        Return dt
    End Function

    ' The merge takes rows newer than the target's newest stamp.
    <Fact>
    Public Sub MergeCopiesSourceRowsNewerThanTarget()
        Dim cols = {"id", "name", General.LAST_UPDATED_COLUMN}
        Dim target As New DataSet
        target.Tables.Add(NewTable("asset", cols, New Object() {"1", "old", "2020-01-01 00:00:00"}))
        Dim src As New DataSet
        src.Tables.Add(NewTable("asset", cols, New Object() {"1", "new", "2021-01-01 00:00:00"},
                                New Object() {"2", "stale", "2019-01-01 00:00:00"}))
        src.Tables(0).PrimaryKey = {src.Tables(0).Columns("id")}

        General.myMerge(target, src)

        Dim rows = target.Tables("asset").Rows
        Assert.Equal(1, rows.Count)
        Assert.Equal("new", rows(0)("name"))
    End Sub

    ' The postal and telephone patterns build and match.
    <Fact>
    Public Sub PostalAndPhonePatternsMatch()
        Assert.True(StringUtil.testexpression_noOptions("12345-6789", StringUtil.RegEx_ZipCode))
        Assert.False(StringUtil.testexpression_noOptions("1234", StringUtil.RegEx_ZipCode))
        Assert.True(StringUtil.testexpression_noOptions("sw1a 1aa", StringUtil.RegEx_UKPostCode))
        Assert.False(StringUtil.testexpression_noOptions("sw1a", StringUtil.RegEx_UKPostCode))
        Assert.True(StringUtil.testexpression_noOptions("+44 (020) 7946 0958 ext. 12", StringUtil.RegEx_TelephoneNumber))
        Assert.False(StringUtil.testexpression_noOptions("call me", StringUtil.RegEx_TelephoneNumber))
    End Sub

    ' A negative minimum length means no minimum.
    <Fact>
    Public Sub NoSpecialCharsTakesNegativeMinimum()
        Dim reason As String() = Nothing
        Assert.True(StringUtil.text_NoSpecialChars("abc", -1, 0, reason))
    End Sub

    ' The segment path is built from the pdo's segment rows, virtual ones left out.
    <Fact>
    Public Sub DisplayPathForSegmentWalksSegmentRows()
        Dim pdo As New SlipFakePdo
        pdo.Sites.Tables.Add(NewTable("site", {"site_code", "user_tag_ident"}, New Object() {"S1", "Plant"}))
        Dim seg = NewTable("segment", {"user_tag_ident"})
        seg.Columns.Add("is_virtual", GetType(Integer))
        For Each r In {New Object() {"Area", 0}, New Object() {"Hidden", 1}, New Object() {"Line", 0}, New Object() {"Pump", 0}}
            seg.Rows.Add(r)
        Next
        pdo.Segments.Tables.Add(seg)

        Dim parent As String = ""
        Dim path = General.GetDisplayPathForSegment(pdo, "S1", "seg-pump", parent)

        Assert.Equal(IO.Path.Combine("Plant", "Area", "Line"), path)
        Assert.Equal("Line", parent)
    End Sub

    ' A model without user alarms gets the template's alarm value.
    <Fact>
    Public Sub NewModelAlarmSetsTemplateValue()
        Dim template As New DataSet("AlarmTemplate")
        template.Tables.Add(NewTable("Asset_Type", {"belmemex_as_type_id", "constraint_id", "asset_section"}, New Object() {"AC", "c1", "s1"}))
        template.Tables.Add(NewTable("Constraint", {"constraint_id", "asset_table", "row_id_column", "row_id", "constraint_type", "constraint_value"},
                                     New Object() {"c1", "asset_spec", "spec_id", "poles", "=", "4"}))
        template.Tables.Add(NewTable("AA_Values", {"constraint_id", "belmemex_mloc_base_type_id", "calc_type_id", "aa_value"}, New Object() {"c1", "b1", "ct", "7"}))
        Dim file = Path.GetTempFileName()
        template.WriteXml(file)

        Dim model As New DataSet
        model.Tables.Add(NewTable("model_num_tmp", {"belmemex_as_type_id"}, New Object() {"AC"}))
        model.Tables.Add(NewTable("model_spec", {"spec_id", "data_value"}, New Object() {"poles", "4"}))
        Dim global_aa As New DataSet
        global_aa.Tables.Add(NewTable("q_belmemex_aa_mlocs_by_belmemex_global",
                                      {"belmemex_mloc_id", "belmemex_mloc_base_type_id", "belmemex_as_sect_id", "calc_type", "severity_rank", "rstat_type_code"},
                                      New Object() {"m1", "b1", "s1", "ct", "2", "r"}))
        Try
            Dim result = General.setNewModelAlarm(model, New DataSet, global_aa, file)

            Dim row = result.Tables("user_aa_mlocs").Rows(0)
            Assert.Equal("m1", row("belmemex_mloc_id"))
            Assert.Equal("7", row("value"))

            ' A second global mloc with no user row yet: the existing row takes the new value.
            global_aa.Tables(0).Rows.Add("m2", "b1", "s1", "ct", "2", "r")
            template.Tables("AA_Values").Rows(0)("aa_value") = "9"
            template.WriteXml(file)
            Assert.Equal("9", General.setNewModelAlarm(model, result, global_aa, file).Tables("user_aa_mlocs").Rows(0)("value"))
        Finally
            IO.File.Delete(file)
        End Try
    End Sub

    ' The path runs from the site down to the asset's segment, whole; a failed lookup
    ' answers the text "Nothing", not a Boolean.
    <Fact>
    Public Sub AssetPathFinderAnswersThePathOrTextOnFailure()
        Dim segments As New DataSet
        segments.Tables.Add(NewTable("segment_children", {"child_segment_uuid", "segment_uuid", "user_tag_ident", "is_virtual"},
                                     New Object() {"L", "A", "Line", 0}, New Object() {"A", "P", "Area", 0}, New Object() {"P", "root", "Plant", 1}))
        Dim assets As New DataSet
        assets.Tables.Add(NewTable("as_and_sg_child", {"child_id", "parent_uuid"}, New Object() {"asset-1", "L"}))
        Assert.Equal(Of Object)(Path.Combine("North Works", "Plant", "Area", "Line"), General.findassetpathfrom("asset-1", "North Works", segments, assets, "string"))
        ' With no virtual ancestor the walk ends at the top segment; an unknown type gives Nothing.
        segments.Tables(0).Rows(2)("is_virtual") = 0
        Assert.Equal(Of Object)(Path.Combine("North Works", "Plant", "Area", "Line"), General.findassetpathfrom("asset-1", "North Works", segments, assets, "string"))
        Assert.Null(General.findassetpathfrom("asset-1", "North Works", segments, assets, "list"))

        Dim result = General.findassetpathfrom("asset-1", "Plant", New DataSet, New DataSet, "string")
        Assert.Equal(Of Object)("Nothing", result)
    End Sub

    ' Hash settings derived from a GUID are reported as found and hash a password.
    <Fact>
    Public Sub HashVariablesFromGuidHashPassword()
        Dim salt_index, iterations, key_bytes As Integer
        Assert.True(intetgratedHash.getHashVariables("1b4e28ba-2fa1-11d2-883f-0016d3cca427", salt_index, iterations, key_bytes))
        Dim salt = intetgratedHash.GenerateSalt(salt_index)
        Dim hash = intetgratedHash.HashPassword("s3cret", salt, iterations, key_bytes)
        Assert.True(intetgratedHash.verifypassword("s3cret", hash, salt, iterations, key_bytes))
    End Sub

    ' DisplayArray writes the joined items to the debug output.
    <Fact>
    Public Sub DisplayArrayWritesItems()
        Dim sw As New StringWriter
        Dim listener As New System.Diagnostics.TextWriterTraceListener(sw)
        System.Diagnostics.Debug.Listeners.Add(listener)
        Try
            belmemex.util.Debug.DisplayArray(New Object() {"slip-a", 42})
            listener.Flush()
        Finally
            System.Diagnostics.Debug.Listeners.Remove(listener)
        End Try
        Assert.Contains("slip-a, 42", sw.ToString)
    End Sub

    ' The invariant percent sign is stripped when the thread culture writes it otherwise.
    <Fact>
    Public Sub ParseNumberStripsInvariantPercent()
        Dim saved = Threading.Thread.CurrentThread.CurrentCulture
        Dim ci = CType(New CultureInfo("en-US", False).Clone(), CultureInfo)
        ci.NumberFormat.PercentSymbol = "pct"
        Threading.Thread.CurrentThread.CurrentCulture = ci
        Try
            Assert.Equal(Of Object)(50.0, MultiLang.ParseNumberToInvariantCulture("50%"))
        Finally
            Threading.Thread.CurrentThread.CurrentCulture = saved
        End Try
    End Sub

End Class
