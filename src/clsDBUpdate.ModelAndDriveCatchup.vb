' Brings model-level and asset-level data up to date. It inserts rows that the BelmeMex reference
' tables define but the user tables lack, and it moves drive-asset measurement locations and tests
' from old section ids to new ones. Each model catch-up Sub runs one select that finds the missing
' rows, then issues one insert per returned row with fixed audit values. The two public runners
' load every asset and the section/asset-type reference once. They then run the per-asset steps
' either one after another in a fixed order, or by handing the rows to an AssetCatchupLoop through
' Parallel.ForEach. Each private Sub appends its error to a ByRef log string and rethrows, while
' the Boolean functions catch the error and return False.
Imports System.Windows.Forms

Partial Public Class clsDBUpdate

    ''' <summary>
    ''' Doubles each single quote so the value can sit inside a '...' SQL literal, e.g. it's becomes
    ''' it''s. Nothing yields an empty string rather than an exception. Numeric values concatenated
    ''' without quotes elsewhere do not pass through here.
    ''' </summary>
    Private Shared Function sqlTextLiteral(ByVal value As String) As String
        If value Is Nothing Then Return ""
        Return value.Replace("'", "''")
    End Function

    ''' <summary>
    ''' Adds to model_chr_data every character-type ('C') reference ac/eu code pair for the given
    ''' asset type that the model does not already hold, with one insert per missing row.
    ''' model_db_id is placed unquoted in the insert, so it must be numeric text.
    ''' </summary>
    Private Sub npChrCatchupOnModel(ByVal model_db_site As String, ByVal model_db_id As String, ByVal model_id As String, ByVal belmemex_as_type_id As Integer, Optional ByRef log_string As String = "")
        Dim ds_model_num_chr As New DataSet
        Dim ref_belmemex_as_nc_type As New DataSet
        Dim select_qry As String = ""
        Dim insert_qry As String = ""
        Dim insert_string As String = "insert into model_chr_data(model_db_site,model_db_id, model_id,ac_db_site, ac_db_id, ac_type_code, eu_db_site, eu_db_id, eu_type_code,gmt_last_updated,last_upd_db_site,last_upd_db_id,rstat_type_code,lc_IsPending) VALUES ("
        Try
            ' The exclusion sits in the LEFT JOIN's ON clause. A group row whose anc_type_code
            ' already exists for the model gets NULL columns from ref_belmemex_as_nc_type, and the
            ' WHERE test num_or_chr='C' then drops it, so only codes still missing come back.
            select_qry = "select ref_belmemex_as_nc_type.anc_db_site as ac_db_site,ref_belmemex_as_nc_type.anc_db_id as ac_db_id,ref_belmemex_as_nc_type.anc_type_code as ac_type_code, " &
                   "ref_belmemex_as_nc_type.eu_db_site, ref_belmemex_as_nc_type.eu_db_id, ref_belmemex_as_nc_type.eu_type_code " &
                   "from ref_belmemex_grp_as_nc_type " &
                   "left join ref_belmemex_as_nc_type on ref_belmemex_grp_as_nc_type.belmemex_as_nc_type_id=ref_belmemex_as_nc_type.belmemex_as_nc_type_id " &
                   "and ref_belmemex_as_nc_type.anc_type_code not in ( " &
                   "select ac_type_code as anc_type_code from model_chr_data where model_id='" & sqlTextLiteral(model_id) & "') " &
                   "where ref_belmemex_as_nc_type.num_or_chr='C' and belmemex_as_type_id=" & belmemex_as_type_id
            ref_belmemex_as_nc_type = ExecuteSelectQuery(select_qry, , log_string)
            ' Lets Windows Forms process pending messages so the UI keeps responding during long
            ' catch-up runs; the same reason holds for each DoEvents call in this class.
            Application.DoEvents()

            For Each ref_belmemex_as_nc_type_row As DataRow In ref_belmemex_as_nc_type.Tables(0).Rows
                ' Each insert stamps a fixed timestamp literal, last_upd_db_site from
                ' _BELMEMEX_SITE, last_upd_db_id 0, rstat_type_code 1 and lc_IsPending 0. The db
                ' id and type code columns are concatenated unquoted, so those reference values
                ' must be numeric.
                insert_qry = insert_string & "'" & sqlTextLiteral(model_db_site) & "'," & model_db_id & ",'" & sqlTextLiteral(model_id) & "','" & sqlTextLiteral(ref_belmemex_as_nc_type_row("ac_db_site").ToString()) & "'," & ref_belmemex_as_nc_type_row("ac_db_id").ToString() & "," & ref_belmemex_as_nc_type_row("ac_type_code").ToString() & ",'" & sqlTextLiteral(ref_belmemex_as_nc_type_row("eu_db_site").ToString()) & "'," & ref_belmemex_as_nc_type_row("eu_db_id").ToString() & "," & ref_belmemex_as_nc_type_row("eu_type_code").ToString() & ",'2018-03-27T18:00:00.000000000','" & sqlTextLiteral(_BELMEMEX_SITE) & "',0,1,0)"
                ExecuteNonQuery(insert_qry, log_string)
                Application.DoEvents()
            Next
            Application.DoEvents()
        Catch ex As Exception
            ' Records the message in the caller's log and rethrows, so the caller's own handler
            ' decides the overall result.
            log_string = log_string & ex.Message & Environment.NewLine
            Throw ex
        End Try
    End Sub

    ''' <summary>
    ''' Copies into ts_user_global_num_data every global numeric row whose belmemex_g_ts_id equals
    ''' belmemex_as_type_id and whose ts_id the user set does not yet hold. A rerun therefore
    ''' inserts only the rows still missing.
    ''' </summary>
    Private Sub tsNumCatchupOnModel(ByVal user_g_ts_id As String, ByVal belmemex_as_type_id As Integer, Optional ByRef log_string As String = "")
        Dim ds_model_num_chr As New DataSet
        Dim global_num_ts As New DataSet
        Dim select_qry As String = ""
        Dim insert_qry As String = ""
        Dim insert_string As String = "insert into ts_user_global_num_data(user_g_ts_id,ts_id,data_value,gmt_last_updated,last_upd_db_site,last_upd_db_id,rstat_type_code,lc_IsPending) VALUES ("
        Try
            ' user_g_ts_id is placed unquoted in this subquery but quoted in the insert below, so
            ' it must be numeric text for the select to parse.
            select_qry = "select * from ts_belmemex_global_num_data where ts_id not in(select ts_id from ts_user_global_num_data where user_g_ts_id =" & user_g_ts_id & ") and belmemex_g_ts_id=" &
                belmemex_as_type_id
            global_num_ts = ExecuteSelectQuery(select_qry, , log_string)
            Application.DoEvents()

            For Each global_num_row As DataRow In global_num_ts.Tables(0).Rows
                insert_qry = insert_string & "'" & sqlTextLiteral(user_g_ts_id) & "'," & global_num_row("ts_id").ToString() & "," & global_num_row("data_value").ToString() & ",'2018-03-27T18:00:00.000000000','" & sqlTextLiteral(_BELMEMEX_SITE) & "',0,1,0)"
                ExecuteNonQuery(insert_qry, log_string)
                Application.DoEvents()
            Next
            Application.DoEvents()
        Catch ex As Exception
            log_string = log_string & ex.Message & Environment.NewLine
            Throw ex
        End Try
    End Sub

    ''' <summary>
    ''' Adds ts_user_probe rows, with tech class 2 and probe_id -1, for each test type linked to the
    ''' asset type's sections in ref_BelmeMex_sect_test_type that the user set does not already
    ''' have.
    ''' </summary>
    Private Sub probeCatchupOnModel(ByVal user_g_ts_id As String, ByVal belmemex_as_type_id As Integer, Optional ByRef log_string As String = "")
        Dim ds_model_probe As New DataSet
        Dim ref_belmemex_probe_sect As New DataSet
        'following are BelmeMex Asset Sections
        Dim Rus_pipe_sections() As Integer = {1}
        Dim Copper_cable_sections() As Integer = {2, 3}
        Dim Pole_sections() As Integer = {4, 5, 25, 27}
        Dim Electrical_sections() As Integer = {20, 21, 26, 28}
        Dim selected_sections() As Integer = Nothing

        Dim select_qry As String = ""
        Dim insert_qry As String = ""
        Dim insert_string As String = "insert into ts_user_probe(user_g_ts_id,test_type_id,belmemex_as_sect_id,belmemex_tech_class_id,probe_id,gmt_last_updated,last_upd_db_site,last_upd_db_id,rstat_type_code,lc_IsPending) VALUES ("
        Try
            'select appropriate sections
            Select Case belmemex_as_type_id
                Case 1
                    selected_sections = Rus_pipe_sections
                Case 2
                    selected_sections = Copper_cable_sections
                Case 4
                    selected_sections = Pole_sections
                Case 8
                    selected_sections = Electrical_sections
                Case 3
            End Select
            ' Sections run one after another, and each select excludes test types already in
            ' ts_user_probe for this user set, including rows inserted by earlier passes. A test
            ' type linked to both sections 2 and 3 is therefore inserted only for section 2.
            For Each selected_section As Integer In selected_sections
                select_qry = "select * from ref_BelmeMex_sect_test_type " &
                    "where belmemex_as_sect_id=" & selected_section & " and belmemex_tech_class_id=2 and test_type_id not in (select test_type_id from ts_user_probe where user_g_ts_id='" & sqlTextLiteral(user_g_ts_id) & "') " &
                    "order by test_type_id asc"
                ref_belmemex_probe_sect = ExecuteSelectQuery(select_qry, , log_string)
                Application.DoEvents()
                For Each ref_belmemex_probe_sect_row As DataRow In ref_belmemex_probe_sect.Tables(0).Rows
                    insert_qry = insert_string & "'" & sqlTextLiteral(user_g_ts_id) & "'," & ref_belmemex_probe_sect_row("test_type_id").ToString() & "," & selected_section & ",2,-1,'2018-03-27T18:00:00.000000000','" & sqlTextLiteral(_BELMEMEX_SITE) & "',0,1,0)"
                    ExecuteNonQuery(insert_qry, log_string)
                    Application.DoEvents()
                Next
                Application.DoEvents()
            Next

            Application.DoEvents()
        Catch ex As Exception
            log_string = log_string & ex.Message & Environment.NewLine
            Throw ex
        End Try
    End Sub

    ''' <summary>
    ''' Adds ts_user_test_location rows for every test type and section pair of the asset type's
    ''' sections that the user set lacks. The tech class comes from the reference row, and
    ''' test_loc_item_id is fixed at 62.
    ''' </summary>
    Private Sub tsTestLocationCatchupOnModel(ByVal user_g_ts_id As String, ByVal belmemex_as_type_id As Integer, Optional ByRef log_string As String = "")
        Dim DS_test_location As New DataSet
        'following are BelmeMex AssetType and ref Asset Sections
        Dim Rus_pipe_sections As String = "1"
        Dim Copper_cable_sections As String = "2, 3"
        Dim Pole_sections As String = "4, 5, 25, 27"
        Dim Electrical_sections As String = "20, 21, 26, 28"
        Dim selected_sections As String = ""

        Dim select_string As String = ""
        Dim insert_qry As String = ""
        Dim insert_string As String = "insert into ts_user_test_location(user_g_ts_id,test_type_id,belmemex_as_sect_id,belmemex_tech_class_id,test_loc_item_id,gmt_last_updated,last_upd_db_site,last_upd_db_id,rstat_type_code,lc_IsPending) VALUES ("
        Try
            'select appropriate sections
            Select Case belmemex_as_type_id
                Case 1
                    selected_sections = Rus_pipe_sections
                Case 2
                    selected_sections = Copper_cable_sections
                Case 4
                    selected_sections = Pole_sections
                Case 8
                    selected_sections = Electrical_sections
                Case 3
            End Select
            ' Unlike the probe catch-up, the NOT EXISTS test matches on both test_type_id and
            ' belmemex_as_sect_id, so a test type shared by two sections gets one row per section.
            ' All sections are fetched in a single query.
            select_string = "SELECT * FROM  ref_BelmeMex_sect_test_type f " &
                "where not exists ( select 1 from ts_user_test_location l where f.test_type_id=l.test_type_id and " &
                "f.belmemex_as_sect_id=l.belmemex_as_sect_id and l.user_g_ts_id='" & sqlTextLiteral(user_g_ts_id) & "') and belmemex_as_sect_id in (" & selected_sections & ")"
            DS_test_location = ExecuteSelectQuery(select_string, , log_string)
            Application.DoEvents()
            For Each test_location_row As DataRow In DS_test_location.Tables(0).Rows
                insert_qry = insert_string & "'" & sqlTextLiteral(user_g_ts_id) & "'," & test_location_row("test_type_id").ToString() & "," & test_location_row("belmemex_as_sect_id").ToString() & "," & test_location_row("belmemex_tech_class_id").ToString() & ",62,'2018-03-27T18:00:00.000000000','" & sqlTextLiteral(_BELMEMEX_SITE) & "',0,1,0)"
                ExecuteNonQuery(insert_qry, log_string)
                Application.DoEvents()
            Next
            Application.DoEvents()
        Catch ex As Exception
            log_string = log_string & ex.Message & Environment.NewLine
            Throw ex
        End Try
    End Sub

    ''' <summary>
    ''' Runs every per-asset catch-up step in sequence for each asset row, showing progress on an
    ''' optional status label, and returns False if any step throws. The first exception ends the
    ''' loop, leaving later assets unprocessed.
    ''' </summary>
    Public Function runAssetTSTestLocationCatchupCase_non_parallel(Optional ByRef status_label As Label = Nothing, Optional ByVal site_status As String = "", Optional ByRef log_string As String = "") As Boolean
        Dim DS_test_location, ref_BelmeMex_as_sect_type_dataset As New DataSet
        Dim ts_user_asset_row As DataRow
        Dim ts_user_model_id As String = ""
        Dim asset_type_id As String = ""
        Dim ret_val As Boolean = True
        Dim counter As Integer = 1
        Dim total_counter, progress_counter As Integer
        ' Passed as the gmt date to the asset steps that accept one, so the rows they insert share
        ' this fixed timestamp instead of the literal used by the model catch-ups.
        Dim time_stamp As String = "2023-03-13T00:00:00.000000000"

        Dim problem_list As New List(Of String)
        Try
            Dim select_string = "select asset_org_site,UUID,as_type_code from asset order by as_type_code asc"

            Dim exclude_uuid As String = ""
            Dim message As String = ""

            ' Both reference reads pass locals as the extra arguments, so whatever those calls
            ' report does not reach log_string.
            DS_test_location = ExecuteSelectQuery(select_string, exclude_uuid, message)

            Dim select_qry = "select ref_BelmeMex_as_sect_type.belmemex_as_sect_id, ref_BelmeMex_as_sect_type.ref_belmemex_as_sect_id, ref_BelmeMex_as_sect_type.belmemex_as_type_id,ref_BelmeMex_asset_type.as_type_code " &
                "from ref_BelmeMex_as_sect_type " &
                "left join ref_BelmeMex_asset_type on ref_BelmeMex_as_sect_type.belmemex_as_type_id= ref_BelmeMex_asset_type.belmemex_as_type_id " &
                "order by ref_BelmeMex_asset_type.belmemex_as_type_id asc"

            exclude_uuid = ""
            message = ""

            ref_BelmeMex_as_sect_type_dataset = ExecuteSelectQuery(select_qry, exclude_uuid, message)

            ' The header and the error line below are added only when the caller passed a
            ' non-empty log. The individual steps still append their own errors either way.
            If log_string <> "" Then
                log_string = log_string & "RUNNING Asset Test Location Catchup" & Environment.NewLine
            End If

            total_counter = DS_test_location.Tables(0).Rows.Count

            ' With no assets, this is the only label update. Otherwise the label is rewritten for
            ' each row inside the loop, and since the loop only runs when total_counter is above
            ' zero, the percentage below never divides by zero.
            If DS_test_location.Tables(0).Rows.Count = 0 Then
                If status_label IsNot Nothing Then
                    status_label.Text = "Updating " & site_status & " Asset Test Location Catchup"
                    Application.DoEvents()
                End If
            End If

            For Each ts_user_asset_row In DS_test_location.Tables(0).Rows
                ret_val = True
                ' Percentage of assets reached, rounded by CInt with banker's rounding: asset 3 of
                ' 8 gives 37.5, which becomes 38, and asset 1 of 8 gives 12.5, which becomes 12.
                progress_counter = CInt((counter / total_counter) * 100)

                ' Resolves the asset type id by matching the asset's as_type_code in the section
                ' reference, where several section rows can match and only the first is used. If
                ' no row matches, indexing (0) throws and the run ends with False.
                asset_type_id = ref_BelmeMex_as_sect_type_dataset.Tables(0).Select("as_type_code='" & sqlTextLiteral(ts_user_asset_row("as_type_code").ToString) & "'")(0).Item("belmemex_as_type_id")
                If status_label IsNot Nothing Then
                    status_label.Text = "Updating Asset References (" & counter.ToString("N0") & " of " & total_counter.ToString("N0") & ") Progress : " & progress_counter & " % Complete"
                    Application.DoEvents()
                End If

                ' Order matters here. This step inserts new-section meas_location rows for drive
                ' assets, and copyAndDeleteAssetDriveTests, at the end of the same iteration,
                ' looks up those equivalents to move tests onto them.
                driveMeasLocationCatchupOnAsset(ts_user_asset_row("asset_org_site").ToString(), ts_user_asset_row("UUID").ToString(), ts_user_asset_row("as_type_code").ToString(), ref_BelmeMex_as_sect_type_dataset, log_string, time_stamp)
                Application.DoEvents()

                measLocationCatchupOnAsset(ts_user_asset_row("asset_org_site").ToString(), ts_user_asset_row("UUID").ToString(), ts_user_asset_row("as_type_code").ToString(), ref_BelmeMex_as_sect_type_dataset, log_string, time_stamp)
                Application.DoEvents()

                tsTestLocationCatchupOnAsset(ts_user_asset_row("asset_org_site").ToString(), ts_user_asset_row("UUID").ToString(), ts_user_asset_row("as_type_code").ToString(), ref_BelmeMex_as_sect_type_dataset, time_stamp, log_string)
                Application.DoEvents()

                probeCatchupOnAsset(ts_user_asset_row("asset_org_site").ToString(), ts_user_asset_row("UUID").ToString(), ts_user_asset_row("as_type_code").ToString(), ref_BelmeMex_as_sect_type_dataset, log_string, time_stamp)
                Application.DoEvents()

                ' The numeric time-series and pretest-note steps take the resolved type id instead
                ' of the type code used by the earlier steps.
                tsNumCatchupOnAsset(ts_user_asset_row("asset_org_site").ToString(), ts_user_asset_row("UUID").ToString(), asset_type_id, log_string, time_stamp)
                Application.DoEvents()

                pretestNotesCatchupOnAsset(ts_user_asset_row("asset_org_site").ToString(), ts_user_asset_row("UUID").ToString(), asset_type_id, log_string)
                Application.DoEvents()

                updateAssetDriveAlertAlarm(ts_user_asset_row("UUID").ToString(), ts_user_asset_row("as_type_code").ToString(), log_string)
                Application.DoEvents()

                ' Runs last for each asset, after every insert for it, and removes the old-section
                ' test data once it has been copied.
                copyAndDeleteAssetDriveTests(ts_user_asset_row("uuid").ToString(), log_string)

                counter += 1
                Application.DoEvents()
            Next

        Catch ex As Exception
            If log_string <> "" Then
                log_string = log_string & "  ERROR - " & ex.Message & Environment.NewLine
            End If
            ret_val = False
        End Try

        Return ret_val

    End Function

    ''' <summary>
    ''' Performs the same catch-up as the sequential runner, but fans the asset rows out over
    ''' Parallel.ForEach. Each row is passed to AssetCatchupLoop.runAssetCatchup, which has the
    ''' shared fields set on class_params.
    ''' </summary>
    Public Function runAssetTSTestLocationCatchupCase_parallel_loop(Optional ByRef status_label As Label = Nothing, Optional ByVal site_status As String = "", Optional ByRef log_string As String = "") As Boolean
        Dim class_params As New AssetCatchupLoop
        class_params.db_update = Me
        Dim DS_test_location As New DataSet
        class_params.sections_dataset = New DataSet
        Dim ret_val As Boolean = True
        class_params.asset_counter = 1
        ' The worker side writes to class_params.log_string rather than the ByRef log_string, so
        ' the log is copied in here and copied back after the loop.
        class_params.log_string = log_string
        class_params.gmt_last_updated = "2023-03-13T00:00:00.000000000"

        ' Start time for the elapsed-time line that getTimeLapse produces when logging is on.
        Dim time_stamp As DateTime = DateTime.Now
        Try
            Dim select_string = "select asset_org_site,UUID,as_type_code from asset order by as_type_code asc"

            Dim exclude_uuid As String = ""
            Dim message As String = ""

            DS_test_location = ExecuteSelectQuery(select_string, exclude_uuid, message)

            Dim select_qry = "select ref_BelmeMex_as_sect_type.belmemex_as_sect_id, ref_BelmeMex_as_sect_type.ref_belmemex_as_sect_id, ref_BelmeMex_as_sect_type.belmemex_as_type_id,ref_BelmeMex_asset_type.as_type_code " &
                "from ref_BelmeMex_as_sect_type " &
                "left join ref_BelmeMex_asset_type on ref_BelmeMex_as_sect_type.belmemex_as_type_id= ref_BelmeMex_asset_type.belmemex_as_type_id " &
                "order by ref_BelmeMex_asset_type.belmemex_as_type_id asc"

            exclude_uuid = ""
            message = ""

            class_params.sections_dataset = ExecuteSelectQuery(select_qry, exclude_uuid, message)

            If log_string <> "" Then
                log_string = log_string & "     - RUNNING Asset Test Location Catchup" & Environment.NewLine
                class_params.log_string = log_string
            End If

            class_params.total_assets = DS_test_location.Tables(0).Rows.Count

            If DS_test_location.Tables(0).Rows.Count = 0 Then
                If status_label IsNot Nothing Then
                    status_label.Text = "Updating " & site_status & " Asset Test Location Catchup"
                    Application.DoEvents()
                End If
            End If

            ' Select() with no filter returns all rows as an array. Concurrency is capped at twice
            ' the processor count, e.g. 8 workers on 4 cores. ForEach blocks until every row is
            ' handled, and a worker exception surfaces as an AggregateException caught below.
            If Parallel.ForEach(DS_test_location.Tables(0).Select(), New ParallelOptions With {
                                    .MaxDegreeOfParallelism = Environment.ProcessorCount * 2
                                    }, AddressOf class_params.runAssetCatchup).IsCompleted Then
                Dim is_completed As String = ""
            End If
            log_string = class_params.log_string

            If log_string <> "" Then
                log_string = log_string & "     - " & getTimeLapse(time_stamp) & Environment.NewLine
            End If

        Catch ex As Exception
            If log_string <> "" Then
                ' On failure the log is rebuilt from class_params.log_string, so entries written
                ' by workers before the failure are kept.
                log_string = class_params.log_string & "  ERROR - " & ex.Message & Environment.NewLine
            End If
            ret_val = False
        End Try

        Return ret_val

    End Function

    ''' <summary>
    ''' Copies reference measurement locations from each old section to its replacement section for
    ''' drive-type assets, pairing old_sections(i) with new_sections(i) by index. For example, type
    ''' 738 maps section 2 to 30 and section 3 to 33. Any other as_type_code leaves isPass False,
    ''' and nothing is inserted.
    ''' </summary>
    Private Sub driveMeasLocationCatchupOnAsset(ByVal asset_org_site As String, ByVal asset_uuid As String, ByVal as_type_code As String, ByVal sections_dataset As DataSet, Optional ByRef log_string As String = "", Optional ByVal gmt_date As String = "2018-03-27T18:00:00.000000000")
        Dim old_sections() As String
        Dim new_sections() As String
        Dim DS_ml_temp As New DataSet
        Dim select_qry As String = ""
        Dim insert_qry As String = ""
        Dim isPass As Boolean = True
        Dim insert_string As String = "insert into meas_location(meas_loc_site,ml_db_site, ml_db_id, ml_type_code, segment_or_asset, asset_org_site, user_tag_ident,lc_belmemex_mloc_id,lc_belmemex_as_sect_id,gmt_last_updated,last_upd_db_site,last_upd_db_id,rstat_type_code,lc_IsPending,asset_UUID,UUID) VALUES ("
        Try
            Select Case as_type_code
                Case "737" ' drive pipe
                    old_sections = {"1"}
                    new_sections = {"29"}
                Case "738" ' drive Joint
                    old_sections = {"2", "3"}
                    new_sections = {"30", "33"}
                Case "509" ' Cable Pole Skycal
                    old_sections = {"4", "5"}
                    new_sections = {"31", "34"}
                Case "2" 'Fencing
                    old_sections = {"19"}
                    new_sections = {"36"}
                Case "483" 'Troughs
                    old_sections = {"21"}
                    new_sections = {"35"}
                Case Else
                    isPass = False
            End Select
            If isPass = True Then

                For i As Integer = 0 To old_sections.Length - 1
                    Application.DoEvents()
                    ' The inner query finds reference locations the asset already uses in the old
                    ' section. The right join pairs each one with a new-section reference row that
                    ' has the same ml and eu site, id and type code. Old locations with no
                    ' new-section match come back with NULL left-side columns.
                    select_qry = "select distinct ref_BelmeMex_meas_loc.* from ref_BelmeMex_meas_loc right join " _
                    & "( select ref_BelmeMex_meas_loc.*  from ref_BelmeMex_meas_loc where belmemex_mloc_id in " _
                    & "( select lc_belmemex_mloc_id from meas_location where lc_belmemex_as_sect_id='" & old_sections(i) & "' and asset_uuid='" & sqlTextLiteral(asset_uuid) & "' ) ) old on " _
                    & " ref_BelmeMex_meas_loc.ml_db_site=old.ml_db_site and ref_BelmeMex_meas_loc.ml_db_id=old.ml_db_id and ref_BelmeMex_meas_loc.ml_type_code=old.ml_type_code and ref_BelmeMex_meas_loc.eu_db_site=old.eu_db_site and ref_BelmeMex_meas_loc.eu_db_id=old.eu_db_id and ref_BelmeMex_meas_loc.eu_type_code=old.eu_type_code and ref_BelmeMex_meas_loc.belmemex_as_sect_id='" & new_sections(i) & "'order by ref_BelmeMex_meas_loc.ml_type_code asc"
                    DS_ml_temp = New DataSet
                    DS_ml_temp = ExecuteSelectQuery(select_qry, , log_string)
                    For Each belmemex_ml_row As DataRow In DS_ml_temp.Tables(0).Rows
                        Application.DoEvents()
                        'insert the records
                        If belmemex_ml_row("belmemex_mloc_id").ToString.Trim.Length > 0 Then
                            ' Each inserted location is tied to the asset through asset_UUID and
                            ' gets segment_or_asset 'A'. Its user tag comes from the reference
                            ' name, and its UUID is a fresh Guid.
                            insert_qry = insert_string & "'" & sqlTextLiteral(asset_org_site) & "','" & sqlTextLiteral(belmemex_ml_row("ml_db_site").ToString()) & "'," & belmemex_ml_row("ml_db_id").ToString() & "," & belmemex_ml_row("ml_type_code").ToString() & ",'A','" & sqlTextLiteral(asset_org_site) & "','" & sqlTextLiteral(belmemex_ml_row("belmemex_ml_name").ToString()) & "'," & belmemex_ml_row("belmemex_mloc_id").ToString() & "," &
                                belmemex_ml_row("belmemex_as_sect_id").ToString() & ",'" & sqlTextLiteral(gmt_date) & "','" & sqlTextLiteral(_BELMEMEX_SITE) & "',0,1,0,'" & sqlTextLiteral(asset_uuid) & "','" & Guid.NewGuid.ToString & "')"
                            ExecuteNonQuery(insert_qry, log_string)
                        End If
                        Application.DoEvents()
                    Next
                    Application.DoEvents()
                Next
                Application.DoEvents()
            End If
            Application.DoEvents()

        Catch ex As Exception
            log_string = log_string & ex.Message & Environment.NewLine
            Throw ex
        End Try
    End Sub

    ''' <summary>
    ''' Moves drive test events of test types 21 and 24 from an asset's old sections to the
    ''' replacement sections. It copies each event's data onto the equivalent new meas locations,
    ''' then deletes the source rows.
    ''' </summary>
    Private Sub copyAndDeleteAssetDriveTests(ByVal asset_uuid As String, Optional ByRef log_string As String = "")
        Dim ref_BelmeMex_as_sect_id As Integer
        Dim ds_dest_meas_location, ds_source_meas_location, ds_test_events, ds_dest_events_dataset As New DataSet
        Dim sql_qry As String = ""
        Try
            sql_qry = "SELECT test_type_id,belmemex_as_sect_id,gmt_event from belmemex_test_event " _
       & "where asset_uuid='" & sqlTextLiteral(asset_uuid) & "' and test_type_id in (21,24)  and belmemex_as_Sect_id in (1,2,3,4,5,19,21)"
            ds_source_meas_location = ExecuteSelectQuery(sql_qry, , log_string)
            Application.DoEvents()
            For Each ref_belmemex_as_sect_row As DataRow In ds_source_meas_location.Tables(0).Rows ' loop for belmemex_as_sect
                Application.DoEvents()
                ' The SQL filter admits exactly the seven sections handled here, so every row sets
                ' the mapped id from its own section. The mapping matches the old/new pairs in
                ' driveMeasLocationCatchupOnAsset, e.g. 3 maps to 33.
                Select Case ref_belmemex_as_sect_row("belmemex_as_sect_id").ToString.Trim
                    Case "1"
                        ref_BelmeMex_as_sect_id = 29
                    Case "2"
                        ref_BelmeMex_as_sect_id = 30
                    Case "3"
                        ref_BelmeMex_as_sect_id = 33
                    Case "4"
                        ref_BelmeMex_as_sect_id = 31
                    Case "5"
                        ref_BelmeMex_as_sect_id = 34
                    Case "21"
                        ref_BelmeMex_as_sect_id = 35
                    Case "19"
                        ref_BelmeMex_as_sect_id = 36
                End Select
                ds_test_events = New DataSet
                ds_test_events = getTestEventDataSet(asset_uuid, ref_belmemex_as_sect_row("gmt_event").ToString, CInt(ref_belmemex_as_sect_row("test_type_id").ToString), CInt(ref_belmemex_as_sect_row("belmemex_as_sect_id").ToString), log_string)
                'copy the old tests to new test models
                If ds_test_events.Tables("meas_event").Rows.Count > 0 Then
                    ds_dest_meas_location = getMeasLocationEquivalent(asset_uuid, ref_belmemex_as_sect_row("belmemex_as_sect_id").ToString.Trim, CStr(ref_BelmeMex_as_sect_id))
                    ds_dest_events_dataset = replaceOldTestDataSetWithNewValues(ds_test_events, ds_dest_meas_location, CStr(ref_BelmeMex_as_sect_id))
                    For Each dest_dataset_table As DataTable In ds_dest_events_dataset.Tables
                        Application.DoEvents()
                        InsertDatatable(dest_dataset_table, Nothing, "")
                        Application.DoEvents()
                    Next
                End If
                'Delete the source tests
                For i = ds_test_events.Tables.Count - 1 To 0 Step -1
                    Application.DoEvents()
                    DeleteDatatable(ds_test_events.Tables(i))
                    Application.DoEvents()
                Next
                Application.DoEvents()
            Next
            Application.DoEvents()
        Catch ex As Exception
            log_string = log_string & "copyAndDeleteAssetDriveTests - " & ex.Message & Environment.NewLine
            Throw ex
        End Try
    End Sub

    ''' <summary>
    ''' Refreshes alert/alarm data for one asset, but only for the three drive type codes; other
    ''' types return at once. It passes 0 and the asset uuid, whereas the global refresh passes 1
    ''' and a ts id.
    ''' </summary>
    Private Sub updateAssetDriveAlertAlarm(ByVal asset_uuid As String, ByVal as_type_code As String, Optional ByRef log_string As String = "")
        Try
            If Not (as_type_code = "737" Or as_type_code = "738" Or as_type_code = "509") Then
                Exit Sub
            End If
            Application.DoEvents()
            updateAlertAlarm(as_type_code, 0, asset_uuid, log_string)
        Catch ex As Exception
            log_string = log_string & "updateAssetDriveAlertAlarm - " & ex.Message & Environment.NewLine
            Throw ex
        End Try
    End Sub

    ''' <summary>
    ''' Runs the global alert/alarm refresh for the three drive types, pairing ts_id(i) with
    ''' as_type_code(i), e.g. "2" with "738". Unlike the asset-level step it does not rethrow: a
    ''' failure is logged, the remaining types are skipped, and the function returns False.
    ''' </summary>
    Private Function updateGlobalDriveAlertAlarm(ByRef status_label As Label, Optional ByRef log_string As String = "") As Boolean
        Dim ts_id() As String = {"1", "2", "4"}
        Dim as_type_code() As String = {"737", "738", "509"}
        Dim retval As Boolean = True
        Try
            If log_string <> "" Then
                log_string = log_string & "     - RUNNING Global Drive AA Catchup" & Environment.NewLine
            End If

            For i = 0 To ts_id.Length - 1
                If status_label IsNot Nothing Then
                    ' + binds tighter than &, so i + 1 is added before concatenation; for i = 0
                    ' the label reads "Updating 1/3 Global Drive AA Catchup".
                    status_label.Text = "Updating " & i + 1 & "/3 Global Drive AA Catchup"
                    Application.DoEvents()
                End If
                Application.DoEvents()
                updateAlertAlarm(as_type_code(i), 1, ts_id(i), log_string)
                Application.DoEvents()
            Next
        Catch ex As Exception
            log_string = log_string & "updateGlobalDriveAlertAlarm - " & ex.Message & Environment.NewLine
            retval = False
        End Try
        Return retval
    End Function

End Class
