' Catch-up routines repair and back-fill database content. They convert each agent's old data
' value into encoded XML and assign agent GUIDs, fanning the GUID work out over a list of
' table;column pairs in parallel. They add an integration_info block to db_info, rewrite
' event_history rows and add a companion row for each, create drive_on_segment rows for segments
' still flagged has_drive=0, and fill belmemex_as_type_id on schedule segments. Most of them read
' with ExecuteSelectQuery, loop over the rows pumping Application.DoEvents so the UI stays live,
' write back with ExecuteNonQuery or UpdateDatatable, append to the ByRef log_string and return a
' success flag.
Imports System.IO
Imports FarPoint.Win.Spread
Imports FarPoint.Win.Spread.CellType

Imports System.Xml
Imports System.Data.SqlClient

Imports System.Security.Cryptography
Imports FarPoint.Win
Imports System.Math

Partial Public Class clsDBUpdate

    ''' <summary>
    ''' Rebuilds data_value for every agent whose data_value_old is filled: the old text is decoded,
    ''' turned into a data_info XML dataset and re-encoded into bytes, and the batch is saved in one
    ''' UpdateDatatable call after the loop. Returns True at once when the data_value_old column
    ''' does not exist, False when a stop is requested or an exception occurs.
    ''' </summary>
    Public Function runAgentDataValueCatchupCase_non_parallel(Optional ByRef status_label As Label = Nothing, Optional ByVal site_status As String = "", Optional ByRef log_string As String = "") As Boolean
        Dim all_clean As Boolean = True
        Dim ds As New DataSet
        Dim x As Integer = 1

        Dim tmp_log_string As String = log_string
        ' Default date written into password_info. It is not reset per row, so once a row parses
        ' as a plain date, later rows that fall into the is_easy path reuse that row's date.
        Dim pw_change_date As String = "2023-09-20T00:00:00.000000000"

        Dim t_delta As DateTime
        t_delta = Date.Now()

        Dim bUpdateNeeded As Boolean = False
        Try
            ' The 1=2 filter returns no rows but still yields the table schema, which is all the
            ' column check below needs.
            Dim sql As String = "select * from belmemex_agent where 1=2"
            Dim tbl As String = "belmemex_agent"
            Dim err_string As String = ""
            ds = Me.ExecuteSelectQuery(sql, tbl, err_string)

            ' Log lines are appended only when the caller passed a non-empty log_string; an empty
            ' one stays empty for the whole run.
            If (log_string <> "") Then log_string &= "     - RUNNING Agent Data Value Catchup" & System.Environment.NewLine

            If Not ds.Tables(0).Columns.Contains("data_value_old") Then
                'we're done here
                If (log_string <> "") Then log_string &= "     - No data_value_old exists" & System.Environment.NewLine
                Return True
            End If

            sql = "select agent_id, data_value_old, data_value from belmemex_agent where data_value_old is not null and data_value_old <> ''"
            tbl = "belmemex_agent"
            err_string = ""
            ds = Me.ExecuteSelectQuery(sql, tbl, err_string)

            Dim total_count As Integer = ds.Tables(0).Rows.Count
            ' The label is touched only when the query found no rows; progress for non-empty runs
            ' goes through updateDetailStatusLabel instead.
            If ds.Tables(0).Rows.Count = 0 Then
                If Not status_label Is Nothing Then
                    status_label.Text = "Updating Agent Data Value Catchup"
                    Application.DoEvents()
                End If
            End If

            For Each dr As DataRow In ds.Tables(0).Rows
                ' total_count is at least 1 inside the loop, so the division is safe; for example,
                ' row 3 of 8 gives 3 / 8 * 100 = 37.5.
                Dim complete_percent As Double = Math.Round(CDbl(x) / CDbl(total_count) * 100, 2, MidpointRounding.AwayFromZero)
                updateDetailStatusLabel("Updating Asset Data (" & x.ToString("N0") & " of " & total_count.ToString("N0") & ") Progress : " & complete_percent & " % Complete")

                Dim data_value_old As String = ""
                Dim data_value As Byte()

                Try
                    ' The stored value may be Base64 of an encoded XML file. If the Base64 decode
                    ' throws or getEncodedXMLFile returns False, the raw column text is used as it
                    ' is.
                    Dim temp_b As Byte() = Convert.FromBase64String(dr("data_value_old").ToString())
                    If Not General.getEncodedXMLFile(temp_b, data_value_old) Then data_value_old = dr("data_value_old").ToString()
                Catch e As Exception
                    data_value_old = dr("data_value_old").ToString()
                End Try

                Dim ds_old As New DataSet
                Dim is_easy As Boolean = False
                Dim dt As DateTime
                Try
                    ' A value that parses as a date is taken as the password change date. Anything
                    ' else is read as XML into ds_old, and if that read throws, the row also takes
                    ' the date path.
                    If DateTime.TryParse(data_value_old, dt) Then
                        is_easy = True
                        pw_change_date = data_value_old
                    Else
                        ds_old.ReadXml(New StringReader(data_value_old))  'repopulates the dataset
                    End If
                Catch e As Exception
                    'not xml just the date
                    is_easy = True
                End Try

                If is_easy Then
                    bUpdateNeeded = True
                    ' On the date path any partly read XML is discarded and replaced by a fresh
                    ' data_info dataset holding one password_info row with last_updated_gmt.
                    ds_old = New DataSet("data_info")
                    Dim pw_info As New DataTable("password_info")
                    pw_info.Columns.Add("last_updated_gmt")
                    ds_old.Tables.Add(pw_info)
                    ds_old.AcceptChanges()

                    If ds_old.Tables("password_info").Rows.Count > 0 Then
                        ds_old.Tables("password_info").Rows(0).Item("last_updated_gmt") = pw_change_date
                    Else
                        Dim row_pw_info As DataRow = ds_old.Tables("password_info").NewRow
                        row_pw_info.Item("last_updated_gmt") = pw_change_date
                        ds_old.Tables("password_info").Rows.Add(row_pw_info)
                    End If
                End If

                ' For rows read as XML, this re-serialises the parsed dataset unchanged, so every
                ' row is rewritten in the encoded byte format whether or not its content changed.
                data_value_old = ds_old.GetXml()
                ' data_value is only assigned when encoding succeeds; a failed encode leaves that
                ' row's data_value as it came from the query.
                If General.WriteEncodedXMLFile(data_value_old, data_value) Then
                    dr("data_value") = data_value
                    bUpdateNeeded = True
                End If

                ' Returning here skips the save after the loop, so none of the rows changed so far
                ' are written.
                If Me.IsNetworkMode Or Me.IsUtilityMode Then
                    'check to see if we want to stop
                    If Me.checkIfParentWantsToStopProcess() Then
                        Me._runningProcess = False
                        Return False
                    End If
                End If
                x += 1

                Application.DoEvents()
            Next


            If bUpdateNeeded Then
                ' The old column is dropped from the in-memory table before saving, so
                ' UpdateDatatable is handed only agent_id and data_value.
                ds.Tables(0).Columns.Remove("data_value_old")
                Me.UpdateDatatable(ds.Tables(0), Nothing, "")
            End If

            If (log_string <> "") Then log_string &= "     - " & Me.getTimeLapse(t_delta) & System.Environment.NewLine

        Catch ex As Exception
            ' On error the log is reset to its value on entry plus the error, which discards lines
            ' appended during this run.
            If (log_string <> "") Then log_string = tmp_log_string & "  ERROR - " & ex.Message & System.Environment.NewLine
            all_clean = False
        End Try

        Return all_clean
    End Function
    ''' <summary>
    ''' Gives every agent with a null agent_uuid a new GUID, generated by NEWID() in the select
    ''' itself, then runs AgentGuidTableUpdater.UpdateTable once per table;column entry in parallel.
    ''' A single updater instance and a single AgentGuidProgress, holding the agent dataset and the
    ''' row count, are shared by all iterations.
    ''' </summary>
    Public Function runAgentGuidCatchupCase_parallel_loop(Optional ByRef status_label As Label = Nothing, Optional ByVal site_status As String = "", Optional ByRef log_string As String = "") As Boolean
        Dim all_clean As Boolean = True
        Dim ds As New DataSet
        Dim tableList As String()
        Dim x As Integer = 1

        Dim tmp_log_string As String = log_string

        Dim t_delta As DateTime
        t_delta = Date.Now()

        Try
            Dim sql As String = "select agent_id, NEWID() as agent_uuid from belmemex_agent where agent_uuid is null"
            Dim tbl As String = "belmemex_agent"
            Dim err_string As String = ""
            ds = Me.ExecuteSelectQuery(sql, tbl, err_string)

            If (log_string <> "") Then log_string &= "     - RUNNING Agent GUID Catchup" & System.Environment.NewLine
            Dim total_count As Integer = ds.Tables(0).Rows.Count
            If total_count = 0 Then
                If Not status_label Is Nothing Then
                    status_label.Text = "NO Agent GUID Catchup Needed"
                    Application.DoEvents()
                End If

                ' Jumps past the parallel update straight to the elapsed-time log line; the method
                ' still returns True.
                GoTo WriteTime
            End If

            ' The agent with id 0 gets Guid.Empty in place of its generated NEWID value.
            Dim drList As DataRow() = ds.Tables(0).Select("agent_id=0")
            If drList.Length > 0 Then
                drList.First.Item("agent_uuid") = Guid.Empty.ToString
            End If

            ' Each entry is "table;column_name". A table can appear more than once when it holds
            ' several agent columns, such as as_schedule with by_agent_uuid and
            ' assigned_agent_uuid.
            tableList = {"BelmeMex_agent;agent_uuid", "agent;agent_uuid", "aa_belmemex_global;by_agent_uuid", "aa_user_global;by_agent_uuid", "agent_info;agent_uuid",
                         "agent_on_group;agent_uuid", "agent_on_site;agent_uuid", "agent_profile;agent_uuid", "agent_role;agent_uuid", "agent_role_with_agent;agent_uuid",
                         "agent_role_with_agent;other_agent_uuid", "as_on_as_schedule_config;by_agent_uuid", "as_schedule;by_agent_uuid", "as_schedule;assigned_agent_uuid", "as_schedule_audit;by_agent_uuid",
                         "as_schedule_config;by_agent_uuid", "as_schedule_config;default_assigned_agent_uuid", "as_schedule_config_items;by_agent_uuid", "asset_event;by_agent_uuid", "asset_health;by_agent_uuid",
                         "asset_on_segment;installed_by_agent_uuid", "asset_on_segment;removed_by_agent_uuid", "eac_task_queue;agent_uuid", "eac_task_queue;cancelled_agent_uuid", "eam_history;agent_uuid",
                         "eam_test_queue;agent_uuid", "messages;agent_uuid", "mobile_push_info;agent_uuid", "mobile_session_tokens;agent_uuid", "model;lc_by_agent_uuid",
                         "BelmeMex_logon_agent;agent_uuid", "BelmeMex_ms_templates;belmemex_agent_uuid", "BelmeMex_msgs;belmemex_agent_uuid", "BelmeMex_test_event;agent_uuid", "BelmeMex_watch_list;belmemex_agent_uuid",
                         "segment_event;by_agent_uuid", "segment_history;agent_uuid", "sg_on_sg_schedule_config;by_agent_uuid", "sg_schedule;by_agent_uuid", "sg_schedule;assigned_agent_uuid", "sg_schedule_audit;by_agent_uuid",
                         "sg_schedule_config;by_agent_uuid", "sg_schedule_config;default_assigned_agent_uuid", "sg_schedule_config_items;by_agent_uuid", "site_event;by_agent_uuid", "ts_belmemex_global;by_agent_uuid",
                         "ts_user_global;by_agent_uuid", "user_faultzone_desc;agent_uuid", "user_faultzone_rec;agent_uuid", "user_mloc_base_type_desc;agent_uuid"}

            ' The thread cap is twice the core count; for example, 4 logical processors allow up
            ' to 8 tables at once.
            Dim po As ParallelOptions = New ParallelOptions With {
                .MaxDegreeOfParallelism = Environment.ProcessorCount * 2
            }

            ' Parallel.ForEach blocks until every entry has been handled, and exceptions thrown in
            ' iterations surface here as an AggregateException, handled by the Catch below.
            Dim result As ParallelLoopResult =
                Parallel.ForEach(tableList, po, AddressOf New AgentGuidTableUpdater(Nothing) With {.tableNames = tableList, .progress = New AgentGuidProgress(Nothing) With {.totalCount = total_count, .agentData = ds, .owner = Me}}.UpdateTable)

WriteTime:
            If (log_string <> "") Then log_string &= "     - " & Me.getTimeLapse(t_delta) & System.Environment.NewLine

        Catch ex As Exception
            If (log_string <> "") Then log_string = tmp_log_string & "  ERROR - " & ex.Message & System.Environment.NewLine
            all_clean = False
        End Try

        Return all_clean
    End Function
    ''' <summary>
    ''' Adds an integration_info table with one row, alotted_accounts = "0", to the decrypted XML in
    ''' db_info.data_value when that table is missing. The value is then re-encrypted and saved. It
    ''' does nothing when data_value is empty or integration_info already exists, so repeated calls
    ''' are harmless. Errors are rethrown, including the one raised when db_info has no rows and
    ''' Rows(0) fails.
    ''' </summary>
    Public Sub appendDBInfoIntegrationInfo()
        Try
            Dim db_info_ds As New DataSet
            db_info_ds = Me.getTableQuery("db_info", "")

            If db_info_ds.Tables(0).Rows(0).Item("data_value").ToString() = "" Then
                'skip
            Else
                Dim tmp_ds As New DataSet
                Dim err_string As String = ""

                ' data_value is decrypted in place, so the next line reads plain XML text.
                Me.decryptDataColumn(db_info_ds, "data_value", "")
                Dim testDS_String As String = db_info_ds.Tables("db_info").Rows(0).Item("data_value")

                Dim reader As New StringReader(testDS_String)
                Dim xmlReader As XmlReader = XmlReader.Create(reader)
                tmp_ds.ReadXml(xmlReader)

                If Not tmp_ds.Tables.Contains("integration_info") Then
                    Dim int_dt As New DataTable("integration_info")
                    int_dt.Columns.Add("alotted_accounts")
                    Dim r As DataRow = int_dt.NewRow()
                    r.Item("alotted_accounts") = "0"
                    int_dt.Rows.Add(r)
                    tmp_ds.Tables.Add(int_dt)

                    ' The whole dataset is re-serialised, keeping the existing tables and adding
                    ' the new one.
                    db_info_ds.Tables(0).Rows(0).Item("data_value") = tmp_ds.GetXml
                    Me.encryptDataColumn(db_info_ds, "data_value", "")

                    ' acm_data_value is dropped from the in-memory table before the save, so
                    ' UpdateDatatable writes data_value without it.
                    If db_info_ds.Tables(0).Columns.Contains("acm_data_value") Then db_info_ds.Tables(0).Columns.Remove("acm_data_value")
                    Me.UpdateDatatable(db_info_ds.Tables("db_info"), Nothing, "")
                End If
            End If
        Catch ex As Exception
            Throw ex
        End Try
    End Sub
    ''' <summary>
    ''' For every event_history row, ordered by entity and date, this rewrites data_value as asset
    ''' info XML with entity_type 1 and then inserts a new entity_type 0 row carrying segment info.
    ''' The select has no filter, so each run also reprocesses rows inserted by earlier runs.
    ''' status_label is used without a null check; a Nothing label throws on the first row and the
    ''' method returns False.
    ''' </summary>
    Public Function eventHistoryCatchUpRoutine(ByRef status_label As Label, ByRef log_string As String) As Boolean
        Dim success As Boolean = False
        Dim sql As String = "select event_history.* from event_history order by entity_uuid,event_date asc"
        Dim x As Integer = 1

        Try
            Dim ds As DataSet = Me.ExecuteSelectQuery(sql, "", log_string)
            Application.DoEvents()

            For Each dr As DataRow In ds.Tables(0).Rows
                status_label.Text = "Running Event History catchup - " & x & " of " & ds.Tables(0).Rows.Count
                Application.DoEvents()

                Dim event_uuid As String = ""
                ' action_type "0" selects the first event type GUID, and any other value,
                ' including empty, selects the second.
                If dr.Item("action_type").ToString() = "0" Then
                    event_uuid = "F866E21F-D6AB-44DC-BD8E-D7DCA1C5CCEF"
                Else
                    event_uuid = "21C81548-00D7-41CC-A515-7E0A3B4C4270"
                End If

                Dim data_info_ds As DataSet = New DataSet("event_info")
                data_info_ds.Tables.Add("info")
                data_info_ds.Tables(0).Columns.Add("asset_UUID")
                data_info_ds.Tables(0).Columns.Add("asset_user_tag_ident")
                Dim info_r As DataRow = data_info_ds.Tables(0).NewRow()
                info_r.Item("asset_UUID") = dr.Item("asset_uuid").ToString()
                info_r.Item("asset_user_tag_ident") = dr.Item("asset_user_tag_ident").ToString()
                data_info_ds.Tables(0).Rows.Add(info_r)

                ' Single quotes in the XML are doubled so the text stays inside the SQL string
                ' literal.
                sql = "update event_history set data_value='" & data_info_ds.GetXml.Replace("'", "''") & "', entity_type='1',event_type_uuid='" & event_uuid & "' where uuid='" & dr.Item("uuid").ToString() & "'"
                Me.ExecuteNonQuery(sql, log_string)

                data_info_ds = New DataSet("event_info")
                data_info_ds.Tables.Add("info")
                data_info_ds.Tables(0).Columns.Add("segment_uuid")
                data_info_ds.Tables(0).Columns.Add("segment_user_tag_ident")
                info_r = data_info_ds.Tables(0).NewRow()
                ' The segment info takes its uuid from the original row's entity_uuid.
                info_r.Item("segment_uuid") = dr.Item("entity_uuid").ToString()
                info_r.Item("segment_user_tag_ident") = dr.Item("segment_user_tag_ident").ToString()
                data_info_ds.Tables(0).Rows.Add(info_r)


                ' A fresh GUID per source row keys the inserted companion row.
                Dim new_guid As Guid = System.Guid.NewGuid()

                ' The audit columns (gmt_last_updated, last_upd_db_site and the rest) are copied
                ' unchanged from the source row; only data_value and entity_type differ from it.
                sql = "insert into event_history (uuid,agent_uuid,entity_uuid,asset_uuid,event_date,entity_type,event_type_uuid,action_type,data_value,gmt_last_updated,last_upd_db_site,last_upd_db_id,rstat_type_code,lc_ispending) " &
                      "values('" & new_guid.ToString() & "','" & dr.Item("agent_uuid").ToString() & "','" & dr.Item("asset_uuid").ToString() &
                      "','" & dr.Item("asset_uuid").ToString() & "','" & dr.Item("event_date").ToString() & "','0" &
                      "','" & event_uuid &
                      "','" & dr.Item("action_type").ToString() &
                      "','" & data_info_ds.GetXml().Replace("'", "''") &
                      "','" & dr.Item("gmt_last_updated").ToString() &
                      "','" & dr.Item("last_upd_db_site").ToString() &
                      "','" & dr.Item("last_upd_db_id").ToString() &
                      "','" & dr.Item("rstat_type_code").ToString() &
                      "','" & dr.Item("lc_ispending").ToString() &
                      "')"
                Me.ExecuteNonQuery(sql, log_string)

                Application.DoEvents()
                x += 1
            Next

            Application.DoEvents()
            success = True
        Catch ex As Exception
            ' Each statement commits on its own, so rows handled before an error stay changed
            ' while the method returns False.
            log_string &= ex.Message & System.Environment.NewLine
        Finally

        End Try

        Return success
    End Function
    ''' <summary>
    ''' Picks the routine by checking whether drive_on_segment has the stator_voltage column, read
    ''' from an empty schema-only result.
    ''' </summary>
    Private Function segmentHasDriveCatchUpRoutine(Optional ByRef status_label As Label = Nothing, Optional ByRef log_string As String = "") As Boolean
        Dim ds As DataSet = Me.ExecuteSelectQuery("select db_version from db_info", "db_info", log_string)
        Dim tmp_ds As DataSet = Me.ExecuteSelectQuery("select * from drive_on_segment where 1=2", "drive_on_segment", log_string)
        If tmp_ds.Tables(0).Columns.Contains("stator_voltage") Then
            Return Me.segmentHasDriveCatchUp_with_new_columns(status_label, log_string)
        Else
            Return Me.segmentHasDriveCatchUp(status_label, log_string)
        End If
    End Function
    ''' <summary>
    ''' Finds segments with has_drive=0 whose asset has a drive_on_asset row, inserts a
    ''' drive_on_segment row copying the non-empty drive fields, and then sets has_drive=1. The
    ''' select runs once, so a segment joined to several drive assets gets several inserts in the
    ''' same run.
    ''' </summary>
    Private Function segmentHasDriveCatchUp(Optional ByRef status_label As Label = Nothing, Optional ByRef log_string As String = "") As Boolean
        Dim ds As DataSet = New DataSet
        Dim sql As String = ""
        Dim success As Boolean = False
        Dim loop_var As Integer = 1
        Dim gmt_last_updated As String
        Dim dt As DateTime = Date.Now()
        dt = dt.ToUniversalTime
        ' One UTC timestamp, taken before the loop, stamps every row. It has seconds precision,
        ' with nine literal zeros as the fraction.
        gmt_last_updated = dt.ToString("yyyy-MM-ddTHH:mm:ss.000000000")

        Try
            sql = "select eam_on_segment.eam_uuid, eam_on_segment.segment_uuid, segment.has_drive," &
            "asset_on_segment.asset_uuid, " &
            " drive_on_asset.manufacturer," &
            "drive_on_asset.model," &
            "drive_on_asset.serial," &
            "drive_on_asset.asset_identification," &
            "drive_on_asset.voltage," &
            " drive_on_asset.vf_mode," &
            "drive_on_asset.max_speed," &
            "drive_on_asset.max_frequency," &
            "drive_on_asset.field_regulator " &
            "from eam_on_segment left join segment on segment.segment_UUID=eam_on_segment.segment_uuid " &
            "left join asset_on_segment on eam_on_segment.segment_uuid=asset_on_segment.segment_uuid " &
            "left join asset on asset_on_segment.asset_uuid=asset.uuid left join drive_on_asset on asset.uuid=drive_on_asset.asset_uuid " &
            "where drive_on_asset.asset_UUID is not null and segment.has_drive=0"

            ds = Me.ExecuteSelectQuery(sql, "", log_string)
            Application.DoEvents()

            For Each dr As DataRow In ds.Tables(0).Rows
                If status_label IsNot Nothing Then status_label.Text = "Running Segment Drive catchup - sequence " & loop_var & " of " & ds.Tables(0).Rows.Count
                Application.DoEvents()

                sql = "insert into drive_on_segment (segment_uuid, gmt_last_updated,last_upd_db_site,last_upd_db_id,rstat_type_code,lc_ispending"
                ' last_upd_db_id, rstat_type_code and lc_ispending are always 1, 1 and 0. The site
                ' comes from _BELMEMEX_SITE.
                Dim value_line As String = " values ('" & dr.Item("segment_uuid").ToString() & "','" & gmt_last_updated & "','" & _BELMEMEX_SITE & "',1,1,0"

                Dim field_list() As String = {"manufacturer", "model", "serial",
                                              "voltage", "vf_mode", "max_speed", "max_frequency", "field_regulator"}

                ' The column list and the value list grow together, so their order always matches.
                ' Empty fields are left out of both, and the table's default or NULL applies to
                ' those columns.
                For Each fld As String In field_list
                    If Not String.IsNullOrEmpty(dr.Item(fld).ToString()) Then
                        value_line &= ",'" & dr.Item(fld).ToString().Replace("'", "''") & "'"
                        sql &= "," & fld
                    End If
                    Application.DoEvents()
                Next

                ' With only model filled, for example, the statement ends "...,lc_ispending,model)
                ' values ('<seg>','<ts>','<site>',1,1,0,'<model>')".
                sql &= ") " & value_line & ")"

                Me.ExecuteNonQuery(sql, log_string)
                Application.DoEvents()

                ' Setting has_drive=1 removes the segment from the select's where clause on later
                ' runs.
                sql = "update segment set has_drive=1, gmt_last_updated='" & gmt_last_updated & "' where segment_UUID='" & dr.Item("segment_uuid").ToString() & "'"

                Me.ExecuteNonQuery(sql, log_string)

                Application.DoEvents()
                loop_var += 1
            Next

            Application.DoEvents()
            success = True
        Catch ex As Exception
            log_string &= "segmentHasDriveCatchUp - " & ex.Message & System.Environment.NewLine
        Finally

        End Try

        Return success
    End Function
    ''' <summary>
    ''' This matches segmentHasDriveCatchUp but copies the newer drive columns plus the asset's
    ''' belmemex_as_type_id. The drive_asset_id alias is also the target column name.
    ''' </summary>
    Private Function segmentHasDriveCatchUp_with_new_columns(Optional ByRef status_label As Label = Nothing, Optional ByRef log_string As String = "") As Boolean
        ' Runs the same steps as segmentHasDriveCatchUp, with its own column list for the insert.
        Dim ds As DataSet = New DataSet
        Dim sql As String = ""
        Dim success As Boolean = False
        Dim loop_var As Integer = 1
        Dim gmt_last_updated As String
        Dim dt As DateTime = Date.Now()
        dt = dt.ToUniversalTime
        gmt_last_updated = dt.ToString("yyyy-MM-ddTHH:mm:ss.000000000")

        Try
            ' The extra join finds the asset's belmemex_as_type_id by matching site, db id and
            ' type code; when no type matches, the field comes back empty and is left out of the
            ' insert.
            sql = "select eam_on_segment.eam_uuid, eam_on_segment.segment_uuid, ref_BelmeMex_asset_type.belmemex_as_type_id, segment.has_drive," &
            "asset_on_segment.asset_uuid, " &
            " drive_on_asset.manufacturer," &
            "drive_on_asset.model," &
            "drive_on_asset.serial," &
            "drive_on_asset.asset_identification as drive_asset_id," &
            "drive_on_asset.vf_mode," &
            " drive_on_asset.stator_voltage," &
            "drive_on_asset.stator_current," &
            "drive_on_asset.stator_horse_power," &
            "drive_on_asset.stator_min_frequency," &
            " drive_on_asset.stator_max_frequency," &
            "drive_on_asset.armature_kilowatts," &
            "drive_on_asset.armature_voltage," &
            "drive_on_asset.armature_current," &
            " drive_on_asset.armature_horse_power," &
            "drive_on_asset.field_voltage," &
            "drive_on_asset.field_current," &
            "drive_on_asset.field_reg_voltage," &
            " drive_on_asset.field_reg_current," &
            "drive_on_asset.field_reg_type " &
            "from eam_on_segment left join segment on segment.segment_UUID=eam_on_segment.segment_uuid " &
            "left join asset_on_segment on eam_on_segment.segment_uuid=asset_on_segment.segment_uuid " &
            "left join asset on asset_on_segment.asset_uuid=asset.uuid left join drive_on_asset on asset.uuid=drive_on_asset.asset_uuid " &
            "left join ref_BelmeMex_asset_type on ref_BelmeMex_asset_type.as_db_site=asset.as_db_site " &
            "and ref_BelmeMex_asset_type.as_db_id=asset.as_db_id and ref_BelmeMex_asset_type.as_type_code=asset.as_type_code " &
            "where drive_on_asset.asset_UUID is not null and segment.has_drive=0"

            ds = Me.ExecuteSelectQuery(sql, "", log_string)
            Application.DoEvents()

            For Each dr As DataRow In ds.Tables(0).Rows
                ' The label shows the row position against the total; each row is one insert plus
                ' one update.
                If status_label IsNot Nothing Then status_label.Text = "Running Segment Drive catchup - sequence " & loop_var & " of " & ds.Tables(0).Rows.Count
                Application.DoEvents()

                sql = "insert into drive_on_segment (segment_uuid, gmt_last_updated,last_upd_db_site,last_upd_db_id,rstat_type_code,lc_ispending"
                Dim value_line As String = " values ('" & dr.Item("segment_uuid").ToString() & "','" & gmt_last_updated & "','" & _BELMEMEX_SITE & "',1,1,0"

                Dim field_list() As String = {"belmemex_as_type_id", "manufacturer", "model", "serial", "drive_asset_id",
                                              "vf_mode", "stator_voltage", "stator_current",
                                                "stator_horse_power", "stator_min_frequency", "stator_max_frequency",
                                                "armature_kilowatts", "armature_voltage", "armature_current",
                                                "armature_horse_power", "field_voltage", "field_current",
                                                "field_reg_voltage", "field_reg_current", "field_reg_type"}

                ' As in the older variant, each non-empty field adds one column and one quoted
                ' value, so column and value positions stay aligned.
                For Each fld As String In field_list
                    If Not String.IsNullOrEmpty(dr.Item(fld).ToString()) Then
                        value_line &= ",'" & dr.Item(fld).ToString().Replace("'", "''") & "'"
                        sql &= "," & fld
                    End If
                    Application.DoEvents()
                Next

                sql &= ") " & value_line & ")"

                Me.ExecuteNonQuery(sql, log_string)
                Application.DoEvents()

                ' has_drive=1 is set after the insert, so a failed insert throws before the flag
                ' changes and the segment is picked up again next run.
                sql = "update segment set has_drive=1, gmt_last_updated='" & gmt_last_updated & "' where segment_UUID='" & dr.Item("segment_uuid").ToString() & "'"

                Me.ExecuteNonQuery(sql, log_string)

                Application.DoEvents()
                loop_var += 1
            Next

            Application.DoEvents()
            success = True
        Catch ex As Exception
            log_string &= "segmentHasDriveCatchUp - " & ex.Message & System.Environment.NewLine
        Finally

        End Try

        Return success
    End Function

    ''' <summary>
    ''' This fills belmemex_as_type_id on schedule-segment rows, preferring the asset's type over the
    ''' channel's. The joins can return several rows for one segment and config, and the last one
    ''' processed wins.
    ''' </summary>
    Private Function eamScheduleBelmemexAssetTypeCatchUp(Optional ByRef status_label As Label = Nothing, Optional ByRef log_string As String = "") As Boolean
        ' Rows where both type ids are null are removed by the where clause. Each remaining row
        ' updates every eam_schedule_on_segment row matching its segment_uuid and
        ' sched_config_uuid.
        Dim ds As DataSet = New DataSet
        Dim sql As String = ""
        Dim success As Boolean = False
        Dim loop_var As Integer = 1
        Dim gmt_last_updated As String
        Dim dt As DateTime = Date.Now()
        dt = dt.ToUniversalTime
        gmt_last_updated = dt.ToString("yyyy-MM-ddTHH:mm:ss.000000000")

        Try
            sql = "select eam_schedule_on_segment.segment_UUID,eam_schedule_on_segment.sched_config_uuid, " &
            "ref_BelmeMex_asset_type.belmemex_as_type_id as asset_belmemex_as_type_id, " &
            "channel.belmemex_as_type_id as channel_belmemex_as_type_id " &
            "from eam_schedule_on_segment left join eam_on_segment on eam_on_segment.segment_UUID=eam_schedule_on_segment.segment_UUID " &
            "left join asset_on_segment on asset_on_segment.segment_UUID=eam_schedule_on_segment.segment_UUID " &
            "left join asset on asset.UUID=asset_on_segment.asset_UUID " &
            "left join channel_on_segment on channel_on_segment.segment_UUID=eam_schedule_on_segment.segment_UUID " &
            "left join channel on channel_on_segment.channel_UUID=channel.UUID " &
            "left join ref_BelmeMex_asset_type on ref_BelmeMex_asset_type.as_db_site=asset.as_db_site " &
            "and ref_BelmeMex_asset_type.as_db_id=asset.as_db_id and ref_BelmeMex_asset_type.as_type_code=asset.as_type_code " &
            "where not (ref_BelmeMex_asset_type.belmemex_as_type_id is null and channel.belmemex_as_type_id is null) "

            ds = Me.ExecuteSelectQuery(sql, "", log_string)
            Application.DoEvents()

            For Each dr As DataRow In ds.Tables(0).Rows
                If status_label IsNot Nothing Then status_label.Text = "Running EAM Schedule catchup - sequence " & loop_var & " of " & ds.Tables(0).Rows.Count
                Application.DoEvents()

                Dim tmp_belmemex_as_type_id As String = ""
                ' An empty asset type falls back to the channel type; for example, asset empty and
                ' channel 5 gives 5.
                If Not String.IsNullOrEmpty(dr.Item("asset_belmemex_as_type_id").ToString()) Then
                    tmp_belmemex_as_type_id = dr.Item("asset_belmemex_as_type_id").ToString()
                ElseIf Not String.IsNullOrEmpty(dr.Item("channel_belmemex_as_type_id").ToString()) Then
                    tmp_belmemex_as_type_id = dr.Item("channel_belmemex_as_type_id").ToString()
                End If

                ' A row whose two ids are both empty after conversion to text is skipped without
                ' an update.
                If tmp_belmemex_as_type_id <> "" Then
                    sql = "update eam_schedule_on_segment set belmemex_as_type_id='" & tmp_belmemex_as_type_id & "' where segment_uuid='" & dr.Item("segment_uuid").ToString() & "' and sched_config_uuid='" & dr.Item("sched_config_uuid").ToString() & "'"

                    Me.ExecuteNonQuery(sql, log_string)

                End If

                Application.DoEvents()
                loop_var += 1
            Next

            Application.DoEvents()
            success = True
        Catch ex As Exception
            ' The error is logged with the routine name and the method returns False; updates
            ' already executed stay applied.
            log_string &= "eamScheduleBelmemexAssetTypeCatchUp - " & ex.Message & System.Environment.NewLine
        Finally

        End Try

        Return success
    End Function

End Class
