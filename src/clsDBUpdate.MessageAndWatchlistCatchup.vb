Imports System.IO
Imports System.Xml
Imports System.Windows.Forms

Partial Public Class clsDBUpdate
#Region "run special case routines"
    Public Function runSpecialUpdateCases_backup(ByVal update_file_path As String, ByVal intended_update_version As String, Optional ByRef status_label As Label = Nothing, Optional ByRef log_string As String = "") As Boolean
        Dim chng_success As Boolean = True
        ' A missing update file is not treated as an error: chng_success keeps its initial True,
        ' so the function reports success without doing anything. The same holds when the file
        ' loads but has no table for the requested version.
        If (System.IO.File.Exists(update_file_path)) Then
            Dim inbound_dt As New DataSet

            Try 'try loading the inbound file
                inbound_dt = General.getEncodedXMLFileWithUnknownEncoding(update_file_path)

                ' The update file is read as a DataSet, and each special-case version is a table
                ' named "version." plus the version string. For example, intended_update_version
                ' "5.2" looks for a table called "version.5.2", and each of its rows is one
                ' action, run in row order.
                Dim special_case_ver_name As String = "version." & intended_update_version
                If inbound_dt.Tables.Contains(special_case_ver_name) Then 'does the inbound file contain this update version name
                    If log_string <> "" Then
                        log_string &= "Running Special Update - " & special_case_ver_name & Environment.NewLine
                    End If


                    Dim io As Integer

                    Dim site_dt As DataSet = getTableQuery("site", "")
                    Dim site_rows() As DataRow
                    ' The filter keeps only sites whose code is neither the literal shown nor
                    ' _BELMEMEX_SITE, whose st_db_site is not _BELMEMEX_SITE, whose st_db_id is
                    ' nonzero and whose st_type_code is not 1. Most actions below run only when at
                    ' least one site passes this filter. They then receive just the first matching
                    ' site's name.
                    site_rows = site_dt.Tables("site").Select("(site_code <> '0000000000000000' and site_code <> '" & _BELMEMEX_SITE & "') and (st_db_site <> '" & _BELMEMEX_SITE & "' and st_db_id <> 0 and st_type_code <> 1)")
                    ' Each row is handled in order. A routine that returns False makes the whole
                    ' function return False at once, and the remaining rows are not run. An
                    ' exception in a row is logged by the inner catch, rethrown, logged again by
                    ' the outer catch, and turned into a False result.
                    For io = 0 To inbound_dt.Tables(special_case_ver_name).Rows.Count - 1
                        Try
                            Dim tempRow As DataRow = inbound_dt.Tables(special_case_ver_name).Rows(io)
                            If log_string <> "" Then
                                log_string &= "   " & io & " - " & tempRow.Item("action").ToString & Environment.NewLine
                            End If

                            Select Case tempRow.Item("action").ToString
                                Case "message_guid_catchup"
                                    ' When no site passes the filter, this action and the others
                                    ' guarded the same way are skipped silently, and the row still
                                    ' counts as handled.
                                    If site_rows.Length > 0 Then
                                        If Not runMessageGUIDCatchupCase_parallel_loop(status_label, site_rows(0).Item("name"), log_string) Then Return False
                                        Application.DoEvents()
                                    End If
                                Case "asset_guid_catchup"
                                    If site_rows.Length > 0 Then
                                        If Not runAssetGUIDCatchupCase_parallel_loop(status_label, site_rows(0).Item("name"), log_string) Then Return False
                                        Application.DoEvents()
                                    End If
                                Case "meas_loc_guid_catchup"
                                    If site_rows.Length > 0 Then
                                        If Not runMeasLocGUIDCatchupCase_parallel_loop(status_label, site_rows(0).Item("name"), log_string) Then Return False
                                        Application.DoEvents()
                                    End If
                                Case "asset_health_level_type_catchup"
                                    If site_rows.Length > 0 Then
                                        If Not runAssetHealthLevelTypeCatchupCase(status_label, site_rows(0).Item("name"), log_string) Then Return False
                                        Application.DoEvents()
                                    End If
                                Case "watchlist_health_level_type_catchup"
                                    If site_rows.Length > 0 Then
                                        If Not runWatchlistHealthLevelCatchupCase(status_label, log_string) Then Return False
                                        Application.DoEvents()
                                    End If
                                Case "alert_alarm_dc_catch_up"
                                    If site_rows.Length > 0 Then
                                        If Not runDCMotorAndGenAACatchUp(status_label, log_string) Then Return False
                                        Application.DoEvents()
                                    End If
                                Case "dc_speed_catch_up"
                                    ' Unlike most catch-up actions, this one runs whether or not
                                    ' any site passed the filter.
                                    If Not runDCMotorAndGenSpeedCatchUp(status_label, log_string) Then Return False
                                Case "asset_nameplate_test_setup_catchup"
                                    If site_rows.Length > 0 Then
                                        If Not runAssetNPAndTestSetupCatchupCase_parallel_loop(status_label, site_rows(0).Item("name"), log_string, "", "2018-03-27T18:00:00.000000000") Then Return False
                                        Application.DoEvents()
                                    End If
                                Case "model_nameplate_test_setup_catchup"
                                    If site_rows.Length > 0 Then
                                        If Not runModelNPAndTestSetupCatchupCase(status_label, site_rows(0).Item("name"), log_string) Then Return False
                                        Application.DoEvents()
                                    End If
                                Case "meas_event_test_type_catchup"
                                    If site_rows.Length > 0 Then
                                        If Not runMeasEventTestTypeCatchupCase_parallel_loop(status_label, site_rows(0).Item("name"), log_string) Then Return False
                                        Application.DoEvents()
                                    End If
                                Case "test_location_image_catchup"
                                    ' If the images folder is missing, the whole special update
                                    ' fails with False. The drive image action further down
                                    ' instead skips the work and carries on.
                                    If Directory.Exists(_imagesFolderSubPath) Then 'does the shares path exist.
                                        If Not testLocationImageUpdateRoutine(_imagesFolderSubPath, status_label, log_string) Then Return False
                                    Else
                                        Return False
                                    End If
                                    Application.DoEvents()
                                Case "test_location_catchup"
                                    If site_rows.Length > 0 Then
                                        If Not newTestLocationCatchUp(status_label, log_string) Then Return False
                                    End If
                                Case "null_guid_catchup"
                                    If site_rows.Length > 0 Then
                                        ' This action takes its target from the row itself: the
                                        ' table_name and interface columns are passed through to
                                        ' the catch-up routine.
                                        If Not runNullGUIDCatchupCase(tempRow.Item("table_name").ToString, tempRow.Item("interface").ToString(), status_label, site_rows(0).Item("name"), log_string) Then Return False
                                        Application.DoEvents()
                                    End If
                                Case "drop_keys"
                                    ' The batch collects one ALTER TABLE ... DROP CONSTRAINT
                                    ' statement for every default, check, foreign key, primary key
                                    ' and unique constraint on the table named in the row, then
                                    ' runs it with sp_executesql. Ordering by type sorts
                                    ' 'C','D','F','PK','UQ' alphabetically, so foreign keys are
                                    ' dropped before the primary key. The Boolean result of
                                    ' ExecuteNonQuery is not checked here.
                                    ExecuteNonQuery("DECLARE @sql NVARCHAR(MAX);SET @sql = N'';SELECT @sql = @sql + N'  ALTER TABLE ' + QUOTENAME(s.name) + N'.'  + QUOTENAME(t.name) + N' DROP CONSTRAINT '  + QUOTENAME(c.name) + ';'FROM sys.objects AS c INNER JOIN sys.tables AS t ON c.parent_object_id = t.[object_id] INNER JOIN sys.schemas AS s ON t.[schema_id] = s.[schema_id] WHERE c.[type] IN ('D','C','F','PK','UQ') and t.name='" & tempRow.Item("table_name").ToString & "' ORDER BY c.[type]; EXEC sys.sp_executesql @sql;", "")
                                    Application.DoEvents()
                                Case "drop_single_key"
                                    ' The constraint named in the interface column is dropped only
                                    ' when OBJECT_ID finds an object by that name. A row naming a
                                    ' constraint that is already gone therefore does nothing.
                                    ExecuteNonQuery("IF OBJECT_ID('dbo.[" & tempRow.Item("interface").ToString & "]') IS NOT NULL ALTER TABLE " & tempRow.Item("table_name").ToString & " DROP CONSTRAINT " & tempRow.Item("interface").ToString(), "")
                                    Application.DoEvents()
                                Case "watchlist_catchup"
                                    If site_rows.Length > 0 Then
                                        If Not runWatchlistCatchupCase(status_label, log_string) Then Return False
                                        Application.DoEvents()
                                    End If
                                Case "asset_health_history_catchup"
                                    If Not assetHealthHistoryCatchUp(status_label, log_string) Then Return False
                                    Application.DoEvents()
                                Case "segment_guid_catchup"
                                    If site_rows.Length > 0 Then
                                        If Not runSegmentGUIDCatchupCase_parallel_loop(status_label, site_rows(0).Item("name"), log_string) Then Return False
                                        Application.DoEvents()
                                    End If
                                Case "drive_test_location_image_catchup"
                                    ' A missing drive images folder only skips this step, and
                                    ' processing continues with the next row.
                                    If Directory.Exists(_imagesDriveFolderSubPath) Then 'does the shares path exist.
                                        If Not testLocationImageUpdateRoutine(_imagesDriveFolderSubPath, status_label, log_string) Then Return False
                                    End If
                                    Application.DoEvents()
                                Case "drive_global_aa_catchup"
                                    If Not updateGlobalDriveAlertAlarm(status_label, log_string) Then Return False
                                Case "drive_ts_test_location_catchup"
                                    If site_rows.Length > 0 Then
                                        If Not runAssetTSTestLocationCatchupCase_parallel_loop(status_label, site_rows(0).Item("name"), log_string) Then Return False
                                    End If
                                Case "belmemex_agent_data_value_catchup"
                                    If Not runAgentDataValueCatchupCase_non_parallel(status_label, "", log_string) Then Return False
                                Case "agent_guid_catchup"
                                    If Not runAgentGuidCatchupCase_parallel_loop(status_label, "", log_string) Then Return False
                                Case "segment_drive_catchup"
                                    If Not segmentHasDriveCatchUpRoutine(status_label, log_string) Then Return False
                                Case "sql_command"
                                    Dim test_query As String = tempRow.Item("sql_command").ToString
                                    ' Literal "&lt;" and "&gt;" sequences left in the stored
                                    ' command text are turned back into < and >, so comparison
                                    ' operators in the SQL reach the server as operators.
                                    test_query = test_query.Replace("&lt;", "<").Replace("&gt;", ">")


                                    ' The optional text_display column, when present and non-empty
                                    ' on this row, is shown on the detail status label before the
                                    ' query runs.
                                    If inbound_dt.Tables(special_case_ver_name).Columns.Contains("text_display") Then
                                        If (Not tempRow.Item("text_display").ToString Is DBNull.Value) Then
                                            If tempRow.Item("text_display").ToString.Length > 0 Then
                                                updateDetailStatusLabel(tempRow.Item("text_display").ToString)
                                            End If
                                        End If
                                    End If

                                    ' A failed query is turned into an exception. It is then
                                    ' logged with the row index by the inner catch and ends the
                                    ' special update with False.
                                    If Not ExecuteNonQuery(test_query, log_string) Then
                                        Throw New Exception("ERROR - QUERY FAILED")
                                    End If
                                    Application.DoEvents()
                                ' Actions not listed above are ignored, and processing moves on to
                                ' the next row.
                                Case Else
                                    Dim msgBoxResponse As String = ""
                            End Select
                            tempRow = Nothing
                        Catch icase_ex As Exception
                            If log_string <> "" Then
                                log_string &= "  ERROR - ERROR - special_case #" & io & " -  " & icase_ex.Message & Environment.NewLine
                            End If
                            ' Rethrowing means one bad row stops all later rows; it is not
                            ' skipped.
                            Throw icase_ex
                        End Try
                        chng_success = True
                    Next io
                End If
            Catch ex As Exception
                If log_string <> "" Then
                    log_string &= "ERROR - " & ex.Message & Environment.NewLine
                End If
                chng_success = False
            End Try
        End If
        Return chng_success
    End Function
    ''' <summary>
    ''' Walks every message in pages and hands each message row to a MessageUuidUpdater through a
    ''' parallel loop. Returns False on error or when a parent process asks it to stop.
    ''' </summary>
    Public Function runMessageGUIDCatchupCase_parallel_loop(Optional ByRef status_label As Label = Nothing, Optional site_status As String = "", Optional ByRef log_string As String = "") As Boolean
        ' The table and column arrays are built so that entry i of one lines up with entry i of
        ' the other. The messages table uses UUID, and the ten related tables use msg_UUID.
        Dim msg_uudi_tables(0 To 10) As String
        msg_uudi_tables(0) = "messages"
        msg_uudi_tables(1) = "msg_num_data"
        msg_uudi_tables(2) = "msg_chr_data"
        msg_uudi_tables(3) = "msg_blob_data"
        msg_uudi_tables(4) = "sg_schedule"
        msg_uudi_tables(5) = "sg_schedule_audit"
        msg_uudi_tables(6) = "asset_msgs"
        msg_uudi_tables(7) = "BelmeMex_msgs"
        msg_uudi_tables(8) = "as_schedule"
        msg_uudi_tables(9) = "as_schedule_audit"
        msg_uudi_tables(10) = "segment_msgs"
        Dim msg_uudi_columns(0 To 10) As String
        msg_uudi_columns(0) = "UUID"
        msg_uudi_columns(1) = "msg_UUID"
        msg_uudi_columns(2) = "msg_UUID"
        msg_uudi_columns(3) = "msg_UUID"
        msg_uudi_columns(4) = "msg_UUID"
        msg_uudi_columns(5) = "msg_UUID"
        msg_uudi_columns(6) = "msg_UUID"
        msg_uudi_columns(7) = "msg_UUID"
        msg_uudi_columns(8) = "msg_UUID"
        msg_uudi_columns(9) = "msg_UUID"
        msg_uudi_columns(10) = "msg_UUID"


        Dim success As Boolean = True
        Dim msg_dt As New DataSet
        Dim inner_loop As Integer = 1
        Dim row_count As Integer = 1

        ' Page size. The window starts at RowNum 1 to 200 and both ends move up by 200 per pass.
        Dim db_amount As Integer = 200
        Dim db_bucket As Integer
        Dim upper_bound As Integer
        ' The caller's log text is saved here so the catch block can drop any partial lines this
        ' run appended and write only the error.
        Dim detail_status_label_original_string As String = log_string
        Dim elapsed_time As DateTime = DateTime.Now
        Try
            upper_bound = db_amount
            If log_string <> "" Then
                log_string &= "     - RUNNING Message Catchup" & Environment.NewLine
            End If

            Dim q As String = "select count(msg_id) from messages"
            msg_dt = ExecuteSelectQuery(q, "messages", "")
            ' The single-cell count result is converted to an Integer through its string form.
            ' Zero messages ends the routine early with success and a status message.
            db_bucket = msg_dt.Tables(0).Rows(0).Item(0).ToString
            If db_bucket = 0 Then
                updateDetailStatusLabel("Updating " & site_status & " NO MESSAGES")
                Return True
            End If

            ' The updater is given the total count, the site name, the table/column arrays and
            ' this object as owner. Every row in every page goes through this one instance.
            Dim message_updater As New MessageUuidUpdater(Nothing) With {.totalCount = db_bucket, .sourceName = site_status, .tableNames = msg_uudi_tables, .columnNames = msg_uudi_columns, .owner = Me}
            Do
                If IsNetworkMode Or IsUtilityMode Then 'Check if a parent form has sent the stop process flag
                    ' When a stop is requested, Exit Function returns the Boolean default, False,
                    ' so callers treat the interrupted run as a failure.
                    If checkIfParentWantsToStopProcess() Then
                        _runningProcess = False
                        Exit Function
                    End If
                End If
                msg_dt = New DataSet
                ' ROW_NUMBER ordered by msg_id gives stable 1-based positions for paging. For
                ' example, with 450 messages the passes fetch rows 1–200, 201–400 and 401–450. A
                ' fourth pass for 451–600 returns nothing and ends the loop.
                Dim query As String = "WITH Results_CTE AS (SELECT msg_id,  ROW_NUMBER() OVER (ORDER BY msg_id) AS RowNum FROM messages) SELECT * FROM Results_CTE WHERE RowNum >=" & row_count & " AND RowNum <=" & upper_bound
                msg_dt = ExecuteSelectQuery(query, "messages", "")
                row_count += db_amount
                upper_bound += db_amount

                Dim tableRows() As DataRow = msg_dt.Tables(0).Select()
                Dim options As ParallelOptions = New ParallelOptions() With {
                    .MaxDegreeOfParallelism = Environment.ProcessorCount * 2
                }
                ' UpdateMessageRow is called once per row of the current page. Parallel.ForEach
                ' returns only after all of those calls finish, so pages never overlap.
                Dim po As ParallelLoopResult = Parallel.ForEach(tableRows, options, AddressOf message_updater.UpdateMessageRow)
                If po.IsCompleted = True Then
                    Dim test As String = ""
                Else
                    Dim test As String = ""
                End If
            Loop While msg_dt.Tables(0).Rows.Count <> 0
            If log_string <> "" Then
                log_string &= "     - " & getTimeLapse(elapsed_time) & Environment.NewLine
            End If
        Catch ex As Exception
            If log_string <> "" Then
                log_string = detail_status_label_original_string
                log_string &= "  ERROR - " & ex.Message & Environment.NewLine
            End If
            success = False
        End Try
        Return success
    End Function
    ''' <summary>
    ''' Adds an asset_UUID to each watchlist entry that lacks one and saves the changed watchlist
    ''' back. Watchlists whose entries cannot be matched to assets are queued and deleted at the
    ''' end.
    ''' </summary>
    Public Function runWatchlistCatchupCase(Optional ByRef status_label As Label = Nothing, Optional ByRef log_string As String = "") As Boolean
        Dim success As Boolean = True
        Dim watchlist_list_ds, watchlist_ds, watchlist_data_ds As DataSet
        Dim row_counter As Integer = 1
        Dim watchlist_id As String = ""
        Dim delete_list As New List(Of String)
        Dim percent_complete As Integer
        Dim asset_ds As DataSet
        Dim asset_rows() As DataRow
        ' Setting XmlResolver to Nothing means no external resources are resolved while the
        ' watchlist XML is parsed.
        Dim xml_doc As New XmlDocument With {.XmlResolver = Nothing}
        Try
            If log_string <> "" Then
                log_string &= "     - RUNNING Watchlist Catchup" & Environment.NewLine
            End If
            watchlist_list_ds = getWatchListList()
            For Each watchlist_row As DataRow In watchlist_list_ds.Tables(0).Rows
                Dim query As String
                If status_label IsNot Nothing Then
                    ' Progress is computed before the row is processed. For example, row 3 of 8
                    ' gives 37.5, which CInt rounds to 38.
                    percent_complete = CInt(row_counter / watchlist_list_ds.Tables(0).Rows.Count * 100)
                    status_label.Text = "Updating  Watchlist (" & row_counter.ToString("N0") & " of " & watchlist_list_ds.Tables(0).Rows.Count.ToString("N0") & ") Progress : " & percent_complete & " % Complete"
                    Application.DoEvents()
                End If
                watchlist_ds = New DataSet
                watchlist_data_ds = New DataSet
                watchlist_id = watchlist_row.Item("watch_list_id").ToString
                watchlist_ds = getWatchList(watchlist_id)
                ' Each watchlist's entries are stored as XML in the data_value column of the first
                ' row that getWatchList returns. That XML is reparsed into its own DataSet so it
                ' can be edited as a table.
                xml_doc.LoadXml(CStr(watchlist_ds.Tables(0).Rows(0).Item("data_value")))
                watchlist_data_ds.ReadXml(New XmlTextReader(xml_doc.InnerXml, XmlNodeType.Document, Nothing) With {.XmlResolver = Nothing})
                If watchlist_data_ds.Tables.Count > 0 Then
                    ' Watchlists whose first table already has asset_UUID are left untouched. A
                    ' watchlist whose first table lacks asset_id or asset_org_site cannot be
                    ' matched, so it is queued for deletion.
                    If Not watchlist_data_ds.Tables(0).Columns.Contains("asset_UUID") Then
                        If Not watchlist_data_ds.Tables(0).Columns.Contains("asset_id") Or Not watchlist_data_ds.Tables(0).Columns.Contains("asset_org_site") Then
                            delete_list.Add(watchlist_id)
                        Else
                            watchlist_data_ds.Tables(0).Columns.Add("asset_UUID")
                            ' A watchlist with the new column but no entries is not saved, because
                            ' the update only happens inside this branch.
                            If watchlist_data_ds.Tables(0).Rows.Count > 0 Then
                                ' A single query fetches the UUIDs for all entries, with one ANDed
                                ' pair per entry joined by OR. Two entries give "(asset_id='a' and
                                ' asset_org_site='s') or (asset_id='b' and asset_org_site='t')".
                                ' Single quotes in the values are doubled.
                                query = "select asset_org_site, asset_id, UUID as asset_UUID from asset where ("
                                For i As Integer = 0 To watchlist_data_ds.Tables(0).Rows.Count - 1
                                    query &= "(asset_id='" & watchlist_data_ds.Tables(0).Rows(i).Item("asset_id").ToString.Replace("'", "''") & "' and " & "asset_org_site='" & watchlist_data_ds.Tables(0).Rows(i).Item("asset_org_site").ToString.Replace("'", "''") & "')"
                                    If i < watchlist_data_ds.Tables(0).Rows.Count - 1 Then
                                        query &= " or "
                                    End If
                                Next
                                query &= ")"
                                asset_ds = New DataSet
                                asset_ds = ExecuteSelectQuery(query, "", "")
                                ' Rows are walked from last to first so that RemoveAt does not
                                ' shift the indices of rows still to be visited.
                                For j As Integer = watchlist_data_ds.Tables(0).Rows.Count - 1 To 0 Step -1
                                    asset_rows = asset_ds.Tables(0).Select("asset_org_site='" & watchlist_data_ds.Tables(0).Rows(j).Item("asset_org_site").ToString.Replace("'", "''") & "' and " & "asset_id='" & watchlist_data_ds.Tables(0).Rows(j).Item("asset_id").ToString.Replace("'", "''") & "'")
                                    If asset_rows.Length > 0 Then
                                        watchlist_data_ds.Tables(0).Rows(j).Item("asset_UUID") = asset_rows(0).Item("asset_UUID").ToString
                                    Else
                                        ' An entry whose asset_id and asset_org_site pair no
                                        ' longer matches any asset is dropped from the watchlist,
                                        ' not kept without a UUID.
                                        watchlist_data_ds.Tables(0).Rows.RemoveAt(j)
                                    End If
                                    Application.DoEvents()
                                Next
                                ' The edited entries are serialized back into data_value and
                                ' passed through convertStrColToAscii before the row is written
                                ' with UpdateDatatable.
                                watchlist_ds.Tables(0).Rows(0).Item("data_value") = watchlist_data_ds.GetXml
                                convertStrColToAscii(watchlist_ds.Tables(0), "data_value")
                                If Not UpdateDatatable(watchlist_ds.Tables(0), Nothing, "") Then
                                    success = False
                                    ' Exit For still reaches the deletion step below, so
                                    ' watchlists queued before a failed save are deleted anyway.
                                    ' The result is then False.
                                    Exit For
                                End If
                                If IsNetworkMode Or IsUtilityMode Then 'Check if a parent form has sent the stop process flag
                                    If checkIfParentWantsToStopProcess() Then
                                        _runningProcess = False
                                        ' Stopping here, or at the later check, returns False and
                                        ' skips deleteWatchListFromList, so queued deletions are
                                        ' not carried out.
                                        Exit Function
                                    End If
                                End If
                            End If
                        End If
                    End If
                End If
                Application.DoEvents()
                If IsNetworkMode Or IsUtilityMode Then 'Check if a parent form has sent the stop process flag
                    If checkIfParentWantsToStopProcess() Then
                        _runningProcess = False
                        Exit Function
                    End If
                End If
                row_counter += 1
            Next
            ' Deletions happen only after every watchlist has been visited, so the list being
            ' iterated is never changed during the loop. An exception here propagates to the catch
            ' below and makes the result False.
            deleteWatchListFromList(delete_list, log_string)
        Catch ex As Exception
            If log_string <> "" Then
                log_string &= "  ERROR - " & ex.Message & Environment.NewLine
            End If
            success = False
        End Try
        Return success
    End Function
    ''' <summary>
    ''' Deletes each listed watch_list_id from BelmeMex_watch_list over one shared connection, using
    ''' a parameterized command per id.
    ''' </summary>
    Private Sub deleteWatchListFromList(watchList_id_list As List(Of String), Optional ByRef log_string As String = "")
        Dim UUID2Delete As String
        Dim query As String
        Dim sqlConnectionCurrentSite As SqlClient.SqlConnection = Nothing
        Dim sFileDestinationMySQLCmd As New SqlClient.SqlCommand
        Dim sqlDepartTrans As SqlClient.SqlTransaction = Nothing

        Try
            sqlConnectionCurrentSite = New SqlClient.SqlConnection
            sqlConnectionCurrentSite.ConnectionString = _connectToken.GetSqlAuthenticationConnectionString()
            sqlConnectionCurrentSite.Open()
            ' An empty list opens and closes the connection without deleting anything.
            For Each UUID2Delete In watchList_id_list
                If log_string <> "" Then
                    log_string &= "   deleting watchlist " & UUID2Delete & Environment.NewLine
                End If
                query = "delete from BelmeMex_watch_list where watch_list_id=@watch_list_id"
                sFileDestinationMySQLCmd = New SqlClient.SqlCommand(query, sqlConnectionCurrentSite)
                sFileDestinationMySQLCmd.Parameters.AddWithValue("@watch_list_id", UUID2Delete)
                ' Each id gets its own transaction, committed right after its delete. If a later
                ' delete fails, the earlier ones stay committed and only the current one is rolled
                ' back.
                sqlDepartTrans = sqlConnectionCurrentSite.BeginTransaction
                sFileDestinationMySQLCmd.CommandText = query
                sFileDestinationMySQLCmd.Transaction = sqlDepartTrans
                sFileDestinationMySQLCmd.ExecuteNonQuery()
                sqlDepartTrans.Commit()
                Application.DoEvents()
            Next
            sqlConnectionCurrentSite.Close()
        Catch ex As Exception
            If log_string <> "" Then
                log_string &= "  ERROR deleting watchlist - " & ex.Message & Environment.NewLine
            End If
            ' The rollback is attempted only while the transaction still has a connection. A
            ' transaction that was already committed has none. Errors from the rollback itself are
            ' swallowed, so the original exception is the one rethrown.
            If sqlDepartTrans IsNot Nothing AndAlso sqlDepartTrans.Connection IsNot Nothing Then
                Try
                    sqlDepartTrans.Rollback()
                Catch
                End Try
            End If
            ' Rethrowing lets runWatchlistCatchupCase record the failure and return False. The
            ' Finally block still closes the connection.
            Throw
        Finally
            If sqlConnectionCurrentSite IsNot Nothing Then
                sqlConnectionCurrentSite.Close()
            End If
        End Try
    End Sub

#End Region
#Region "updating routine"

#End Region
End Class
