''' <summary>
''' The caller's pdo as SCMInterfaces calls it, late-bound: it hands back template tables the test
''' fills, and the equipment numbers for the overrange check.
''' </summary>
Public Class FakeSCMPdo
    ''' <summary>
    ''' Returned as-is by getChannelTSAndSCMTemplate. Tables the test adds to this same DataSet are
    ''' therefore exactly what the build reads.
    ''' </summary>
    Public Template As New DataSet
    ''' <summary>
    ''' Handed back through the ByRef argument of getEAMOnSegment. The overrange test switches it to
    ''' "0" and "none" to change the outcome.
    ''' </summary>
    Public EAMAssignments As String = "1"
    ''' <summary>
    ''' Returned for every channel. In the overrange test it holds two rows, 500 and 400.
    ''' </summary>
    Public ChannelNumData As New DataSet

    ''' <summary>
    ''' Always an empty DataSet, whatever EAM is asked for.
    ''' </summary>
    Public Function getSCMInfoOnEAM(eam_uuid As String) As DataSet
        Return New DataSet
    End Function

    ''' <summary>
    ''' Every argument is ignored; the prepared template is the only answer.
    ''' </summary>
    Public Function getChannelTSAndSCMTemplate(belmemex_as_type_id As String, multi_mode As String, eam_uuid As String, asset_assignment As String,
                                               Optional segment_uuid As String = "", Optional segment_has_drive As Boolean = False) As DataSet
        Return Template
    End Function

    ''' <summary>
    ''' The count is written through the ByRef argument on every call, regardless of the other
    ''' arguments.
    ''' </summary>
    Public Sub getEAMOnSegment(Optional segment_uuid As String = "", Optional eam_uuid As String = "", Optional count_only As Boolean = False, Optional ByRef total_assignments As String = "")
        total_assignments = EAMAssignments
    End Sub

    ''' <summary>
    ''' Always one row with data_value "10", the calibration value the overrange comment uses.
    ''' </summary>
    Public Function getAssetNumDataViaEAM(eam_uuid As String, an_type_code As String) As DataSet
        Return SCMTests.table("num", "data_value", "10")
    End Function

    ''' <summary>
    ''' Ignores the channel and application type; every channel gets the same rows.
    ''' </summary>
    Public Function getChannelTestSetupNumDataByChannel(channel_uuid As String, application_type As String) As DataSet
        Return ChannelNumData
    End Function
End Class

Public Class FakeSCMUi
    ''' <summary>
    ''' The build reads its agent from here for the notes. Setting agent to Nothing makes the whole
    ''' build return Nothing.
    ''' </summary>
    Public ActiveSelection As New selection.ActiveSelection
End Class

Public Class SCMTests

    ' A dataset holding one string table; each row is given as "a|b|c".
    Friend Shared Function table(name As String, columns As String, ParamArray rows() As String) As DataSet
        Dim ds As New DataSet
        addTable(ds, name, columns, rows)
        Return ds
    End Function

    Private Shared Sub addTable(ds As DataSet, name As String, columns As String, ParamArray rows() As String)
        Dim t = ds.Tables.Add(name)
        For Each c In columns.Split(","c)
            t.Columns.Add(c)
        Next
        For Each r In rows
            ' More parts than columns makes DataRowCollection.Add throw ArgumentException. Fewer
            ' parts leave the trailing columns null.
            t.Rows.Add(r.Split("|"c))
        Next
    End Sub

    <Fact>
    Public Sub ChannelIsBuiltFromTheTemplateTables()
        Dim pdo As New FakeSCMPdo
        ' ds is the pdo's own Template, not a copy, so every addTable below fills the fake's
        ' answer.
        Dim ds = pdo.Template
        addTable(ds, "q_belmemex_channel", "UUID,belmemex_as_type_id,multi_mode,asset_assignment,has_drive")
        addTable(ds, "q_belmemex_channel_num_data_by_belmemex_global", "slot,ref_belmemex_as_sect_id,ts_nc_id,data_value", "1|4|8|3")
        addTable(ds, "q_belmemex_channel_num_data", "channel_UUID,slot,ref_belmemex_as_sect_id,ts_nc_id,data_value")
        ' Slot 2 defaults to application type 3 and slot 1 to type 1. Slot 2's only item has type
        ' 5, which the test expects to be stored as 0.
        addTable(ds, "q_belmemex_scm_asset_config_defaults", "slot,application_type", "2|3", "1|1")
        ' Slot 1 has items for assignment 2; slot 2 only for assignment 1 and of another type.
        addTable(ds, "q_belmemex_channel_items_by_belmemex_global",
                 "slot,asset_assignment,application_type,physical_channel,ref_belmemex_as_sect_id,belmemex_as_sect_id,scm_physical_configuration,scm_physical_type,physical_channel_index,trigger_channel,sensor_input_rating,sensor_output_rating,sensor_ratio,ml_db_site,ml_db_id,ml_type_code,scm_serial_number",
                 "1|2|1|1|4|40|3|10|1|1|5|1|5|S|11|1|SCM-A", "1|1|1|9|4|40|3|10|1|1|5|1|5|S|11|1|SCM-A", "2|1|5|2|4|40|3|2|2|0|5|1|5|S|12|1|SCM-A")
        addTable(ds, "q_belmemex_channel_items", "channel_UUID,physical_channel,slot,ref_belmemex_as_sect_id,belmemex_as_sect_id,application_type,scm_physical_configuration,fixed_conversion_factor,trigger_channel,sensor_input_rating,sensor_output_rating,sensor_ratio,magnelab_input_rating,magnelab_output_rating,magnelab_ratio,scm_physical_configuration_value,ml_db_site,ml_db_id,ml_type_code")
        ' The two factor rows differ only in phase_configuration: 3 gives 7 and 2 gives 4. Slot 1
        ' is expected to get 4.
        addTable(ds, "q_belmemex_ref_scm_default_calc_factor", "phase_configuration,scm_physical_configuration,scm_physical_type,scm_channel,fixed_conversion_factor", "3|3|10|1|7", "2|3|10|1|4")
        ' Type 10 supplies magnelab ratio 100, the value slot 1 is expected to carry.
        addTable(ds, "q_belmemex_ref_scm_physical_type", "scm_physical_type,magnelab_input_rating,magnelab_output_rating,magnelab_ratio,scm_physical_configuration_default_value", "10|100|1|100|6")
        ' The default location D/21 matches application type 1, index 1, which is slot 1. Slot 2
        ' keeps its own S/12.
        addTable(ds, "q_belmemex_channel_default_measurement_locations", "application_type,physical_channel_index,ml_db_site,ml_db_id,ml_type_code", "1|1|D|21|2")
        ' Template values are 5 for channel_ts_id 1 and 7 for id 2. The result is expected to hold
        ' 60 and 7.
        addTable(ds, "q_belmemex_channel_ts_data_by_belmemex_global", "channel_ts_id,ts_nc_id,data_value", "1|19|5", "2|3|7")
        addTable(ds, "q_belmemex_ts_channel_num_data", "UUID,channel_UUID,channel_ts_id,data_value")
        addTable(ds, "q_belmemex_scm_on_channel", "channel_UUID,scm_serial_number")
        addTable(ds, "q_belmemex_channel_tech_summary_by_asset_type", "belmemex_tech_class_id,belmemex_as_sect_id,test_type_id,test_name", "T1|40|9|Insulation")
        ' The build passes False for the drive, and L2 is the has_drive 0 location. L2 lists I2
        ' and I3, yet exactly one location row, I2, is expected.
        addTable(ds, "q_belmemex_test_locations_by_belmemex_asset_type", "excite_type,has_drive,belmemex_tech_class_id,belmemex_as_sect_id,test_loc_id", "0|1|T1|40|L1", "0|0|T1|40|L2")
        addTable(ds, "q_belmemex_test_loc_items_by_location", "test_loc_id,test_loc_item_id", "L1|I1", "L2|I2", "L2|I3")
        addTable(ds, "q_belmemex_ts_channel_test_location_by_channel_id", "UUID,channel_UUID,test_type_id,belmemex_as_sect_id,belmemex_tech_class_id,test_loc_item_id")
        addTable(ds, "q_belmemex_channel_on_segment", "channel_UUID,asset_assignment,segment_uuid")
        addTable(ds, "q_belmemex_msg_tmp", "msg_UUID,msg_class_id,msg_type_id,org_agent_site,agent_uuid,title,gmt_created,lc_ispending,data_value")
        addTable(ds, "q_belmemex_channel_msg_tmp", "UUID,msg_UUID,channel_UUID,test_type_id,rstat_type_code,lc_ispending")
        Dim ui As New FakeSCMUi
        ui.ActiveSelection.agent.agent_org_site = "SITE"
        ui.ActiveSelection.agent.agent_uuid = "AGENT"

        ' Asset type "738", multi_mode "0", EAM "EAM", assignment "2", site "SITE", segment "SEG",
        ' no drive.
        Dim result = New SCMInterfaces(pdo, ui).buildChannelEAMTSAndSCM("738", "0", "EAM", "2", "SITE", "SEG", False)

        Dim channel As String = result.Tables("q_belmemex_channel").Rows(0)("UUID")
        Assert.Equal("0", result.Tables("q_belmemex_channel").Rows(0)("has_drive"))
        ' An empty filter keeps every row; only the slot sort applies. It is textual, which is
        ' fine for "1" and "2".
        Dim items = result.Tables("q_belmemex_channel_items").Select("", "slot asc")
        Assert.Equal(2, items.Length)
        ' Slot 1: a flex coil (type 10) looks its factor up with phase configuration 2.
        Assert.Equal({"1", "1", "4", "100", "D"}, {items(0)("physical_channel"), items(0)("application_type"), items(0)("fixed_conversion_factor"), items(0)("magnelab_ratio"), items(0)("ml_db_site")})
        ' Slot 2 falls back to assignment 1 and, lacking its default type, is stored as type 0.
        Assert.Equal({"0", "S", "12"}, {items(1)("application_type"), items(1)("ml_db_site"), items(1)("ml_db_id")})
        Assert.True(items(1).IsNull("fixed_conversion_factor"))
        ' Sorted by channel_ts_id so the expected order is fixed: id 1 first, then id 2.
        Assert.Equal({"60", "7"}, result.Tables("q_belmemex_ts_channel_num_data").Select("", "channel_ts_id").Select(Function(r) CStr(r("data_value"))).ToArray())
        Assert.Equal(1, result.Tables("q_belmemex_scm_on_channel").Rows.Count)
        Assert.Equal("I2", result.Tables("q_belmemex_ts_channel_test_location_by_channel_id").Rows.Cast(Of DataRow).Single()("test_loc_item_id"))
        Assert.Equal("SEG", result.Tables("q_belmemex_channel_on_segment").Rows(0)("segment_uuid"))
        Assert.Equal({"AGENT", "Insulation"}, {result.Tables("q_belmemex_msg_tmp").Rows(0)("agent_uuid"), result.Tables("q_belmemex_msg_tmp").Rows(0)("data_value")})
        Assert.Equal(result.Tables("q_belmemex_msg_tmp").Rows(0)("msg_UUID"), result.Tables("q_belmemex_channel_msg_tmp").Rows(0)("msg_UUID"))
        ' Every item row must point at the one channel row's UUID.
        Assert.All(result.Tables("q_belmemex_channel_items").Rows.Cast(Of DataRow), Sub(r) Assert.Equal(channel, r("channel_UUID")))

        ' Without a selected agent the notes fail and the whole build gives Nothing.
        ui.ActiveSelection.agent = Nothing
        ' The same pdo is reused, so the template still holds the tables built above; only the
        ' missing agent differs.
        Assert.Null(New SCMInterfaces(pdo, ui).buildChannelEAMTSAndSCM("738", "0", "EAM", "2", "SITE", "SEG", False))
    End Sub

    <Fact>
    Public Sub OverrangeIsReportedOncePerSlot()
        Dim pdo As New FakeSCMPdo
        pdo.ChannelNumData = table("q_belmemex_ts_channel_num_data_by_channel", "data_value", "500", "400")
        ' Calibration 10 and data 500: slot 1 reads 2/1000 * 5000 = 10, slot 2 reads 2000 * 5000.
        Dim config = table("q_belmemex_channel_items", "channel_UUID,slot,application_type,fixed_conversion_factor,magnelab_ratio,sensor_ratio",
                           "C1|1|3|2|1000|1", "C1|2|3|2000|1|1", "C1|2|3|2000|1|1", "C1|3|1|2000|1|1")
        ' Slot 2 appears twice in the config, yet the expected message names it once. Slot 3, with
        ' application type 1, is not expected in the message at all.
        addTable(config, "q_belmemex_eam_list", "UUID", "EAM")
        Dim scm As New SCMInterfaces(pdo, New FakeSCMUi)
        Dim messages As String = Nothing

        ' Messages come back through the ByRef argument, each line preceded by
        ' Environment.NewLine.
        Assert.True(scm.doesEAMTestSetupHaveOverrange(config, messages))
        Assert.Equal(Environment.NewLine & "2 - Overrange warning", messages)

        pdo.EAMAssignments = "0"
        ' With a count of "0", no overrange is reported and messages is reset to "", not left
        ' holding the previous text.
        Assert.False(scm.doesEAMTestSetupHaveOverrange(config, messages))
        Assert.Equal("", messages)
        pdo.EAMAssignments = "none"
        ' A non-numeric count such as "none" does not suppress the warning.
        Assert.True(scm.doesEAMTestSetupHaveOverrange(config, messages))
    End Sub

End Class
