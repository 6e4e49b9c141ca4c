Imports System.Data
Imports System.Data.SqlClient
Imports System.IO
Imports FarPoint.Win.Spread
Imports ICSharpCode.SharpZipLib.Zip
Imports System.Security.Cryptography
Imports Microsoft.VisualBasic.FileIO
Imports ICSharpCode.SharpZipLib.Core
Partial Public Class clsDBUpdate

    '--------------------
    '   CLASS MEMBERS
    '--------------------

#Region "Class Members"

#End Region

    '--------------------
    '   PROPERTIES
    '--------------------

#Region "Properties"

#End Region

    '--------------------
    '   FUNCTIONS WITHOUT UPDATES
    '--------------------

#Region "Functions without Updates"

#End Region

    '--------------------
    '   FUNCTIONS WITH UPDATES
    '--------------------

#Region "Functions with Updates"

    ''' <summary>
    ''' Runs the special update actions for one version, taken from the update XML file (or one
    ''' action in debug mode), one row at a time. It returns False on the first action that reports
    ''' failure, and also when any exception occurs. It returns True when there is nothing to run.
    ''' Text is appended to log_string only if the caller passed a non-empty string, so logging is
    ''' opt-in.
    ''' </summary>
    Public Function runSpecialUpdateCases(ByVal update_file_path As String, ByVal intended_update_version As String, Optional ByRef status_label As Label = Nothing, Optional ByRef log_string As String = "", Optional ByVal running_debug_mode As Boolean = False, Optional ByVal debug_interface_to_run As String = "") As Boolean
        ' Stays True unless the outer Catch runs, so a missing file, a missing version table or an
        ' empty debug action all yield True.
        Dim success As Boolean = True
        Dim update_exists As Boolean = False

        Dim update_ds As New DataSet
        Dim special_update_title As String = ""
        ' Debug mode ignores the file and builds a one-row table named "update_tester" holding
        ' only an "action" column. It therefore suits actions that read no other column from the
        ' row; with an empty debug_interface_to_run nothing runs.
        If running_debug_mode Then
            If debug_interface_to_run <> "" Then
                special_update_title = "update_tester"
                Dim temp_dt As New DataTable(special_update_title)
                temp_dt.Columns.Add("action")
                Dim temp_dr As DataRow = temp_dt.NewRow
                temp_dr("action") = debug_interface_to_run
                temp_dt.Rows.Add(temp_dr)
                update_ds.Tables.Add(temp_dt)
                update_exists = True
            End If
        Else
            ' When the file is absent, update_exists stays False and the method reports success
            ' without touching the database.
            If File.Exists(update_file_path) Then
                ' The loaded DataSet replaces the empty one created above; each table in it holds
                ' the actions for one version.
                update_ds = General.getEncodedXMLFileWithUnknownEncoding(update_file_path)

                ' The table is looked up by version, e.g. intended_update_version "5.2" gives
                ' table "version.5.2"; every row of that table is one action.
                special_update_title = "version." & intended_update_version
                If update_ds.Tables.Contains(special_update_title) Then
                    update_exists = True
                End If
            End If
        End If

        If update_exists Then
            Try

                ' The header line goes in only when logging was requested by a non-empty
                ' log_string, matching every other log append in this method.
                If log_string <> "" Then
                    log_string &= "Running Special Update - " & special_update_title & Environment.NewLine
                End If

                Dim objDBSite As DataSet
                ' Any failure here, before the loop starts, is caught by the outer Catch and turns
                ' into a False result.
                objDBSite = getTableQuery("site", "")
                Dim site_rows As DataRow()
                ' Keeps only sites whose site_code is neither the all-zero code nor
                ' _BELMEMEX_SITE, whose st_db_site is not _BELMEMEX_SITE, whose st_db_id is
                ' non-zero and whose st_type_code is not 1. Most cases below act only when at
                ' least one such row exists, and they pass just the first row's name.
                site_rows = objDBSite.Tables("site").Select("(site_code <> '0000000000000000' and site_code <> '" & _BELMEMEX_SITE & "') and (st_db_site <> '" & _BELMEMEX_SITE & "' and st_db_id <> 0 and st_type_code <> 1)")


                ' Rows run strictly in table order, so an action can rely on earlier rows having
                ' finished; the first failure stops the rest.
                For i As Integer = 0 To update_ds.Tables(special_update_title).Rows.Count - 1

                    Try

                        Dim dr As DataRow = update_ds.Tables(special_update_title).Rows(i)
                        If log_string <> "" Then
                            log_string &= "   " & i & " - " & dr("action").ToString & Environment.NewLine
                        End If
                        ' The action text must match a Case exactly (case-sensitive); unknown
                        ' actions fall to Case Else and are skipped silently.
                        Select Case dr("action").ToString
                            Case "message_guid_catchup"
                                ' With no qualifying site row the action is skipped rather than
                                ' failed, and the loop moves on.
                                If site_rows.Length > 0 Then
                                    If Not runMessageGUIDCatchupCase_parallel_loop(status_label, site_rows(0)("name"), log_string) Then
                                        Return False
                                    End If
                                    ' Lets queued UI messages, such as status_label repaints, be
                                    ' processed between long-running actions.
                                    Application.DoEvents()
                                End If
                            Case "asset_guid_catchup"
                                If site_rows.Length > 0 Then
                                    If Not runAssetGUIDCatchupCase_parallel_loop(status_label, site_rows(0)("name"), log_string) Then
                                        Return False
                                    End If
                                    Application.DoEvents()
                                End If
                            Case "meas_loc_guid_catchup"
                                If site_rows.Length > 0 Then
                                    If Not runMeasLocGUIDCatchupCase_parallel_loop(status_label, site_rows(0)("name"), log_string) Then
                                        Return False
                                    End If
                                    Application.DoEvents()
                                End If
                            Case "asset_health_level_type_catchup"
                                If site_rows.Length > 0 Then
                                    If Not runAssetHealthLevelTypeCatchupCase(status_label, site_rows(0)("name"), log_string) Then
                                        Return False
                                    End If
                                    Application.DoEvents()
                                End If
                            Case "watchlist_health_level_type_catchup"
                                If site_rows.Length > 0 Then
                                    If Not runWatchlistHealthLevelCatchupCase(status_label, log_string) Then
                                        Return False
                                    End If
                                    Application.DoEvents()
                                End If

                            Case "alert_alarm_dc_catch_up"
                                If site_rows.Length > 0 Then
                                    If Not runDCMotorAndGenAACatchUp(status_label, log_string) Then
                                        Return False
                                    End If
                                    Application.DoEvents()
                                End If
                            ' Unlike the site-guarded cases, this action runs whether or not a
                            ' qualifying site row exists.
                            Case "dc_speed_catch_up"
                                If Not runDCMotorAndGenSpeedCatchUp(status_label, log_string) Then
                                    Return False
                                End If
                            Case "asset_nameplate_test_setup_catchup"
                                If site_rows.Length > 0 Then
                                    ' The empty string and fixed date are passed through
                                    ' unchanged; their meaning lies inside the called routine.
                                    If Not runAssetNPAndTestSetupCatchupCase_parallel_loop(status_label, site_rows(0)("name"), log_string, "", #3/27/2018 6:00:00 PM#) Then
                                        Return False
                                    End If
                                    Application.DoEvents()
                                End If
                            Case "segment_drive_belmemex_as_type_id_catchup"
                                If Not segmentDriveBelmemexAsTypeCatchup(status_label, "", log_string) Then
                                    Return False
                                End If
                            Case "asset_drive_nameplate_catchup"
                                If site_rows.Length > 0 Then
                                    ' Like the case above, this passes a fixed list string and a
                                    ' cutoff date straight to the routine.
                                    If Not runAssetNPCatchupCase_parallel_loop(status_label, site_rows(0)("name"), log_string, "738,509", #10/18/2024#) Then
                                        Return False
                                    End If
                                    Application.DoEvents()
                                End If
                            Case "model_nameplate_test_setup_catchup"
                                If site_rows.Length > 0 Then
                                    If Not runModelNPAndTestSetupCatchupCase(status_label, site_rows(0)("name"), log_string) Then
                                        Return False
                                    End If
                                    Application.DoEvents()
                                End If
                            Case "meas_event_test_type_catchup"
                                If site_rows.Length > 0 Then
                                    If Not runMeasEventTestTypeCatchupCase_parallel_loop(status_label, site_rows(0)("name"), log_string) Then
                                        Return False
                                    End If
                                    Application.DoEvents()
                                End If
                            ' A missing images folder counts as failure here, while the drive
                            ' image case below skips silently.
                            Case "test_location_image_catchup"
                                If Directory.Exists(_imagesFolderSubPath) Then
                                    If Not testLocationImageUpdateRoutine(_imagesFolderSubPath, status_label, log_string) Then
                                        Return False
                                    End If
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
                                    ' This row must also carry "table_name" and "interface"
                                    ' columns; if they are absent, the DataRow lookup throws and
                                    ' the inner Catch logs it.
                                    If Not runNullGUIDCatchupCase(dr("table_name").ToString, dr("interface").ToString, status_label, site_rows(0)("name"), log_string) Then
                                        Return False
                                    End If
                                    Application.DoEvents()
                                End If
                            Case "drop_keys"
                                Dim sql As String
                                ' Builds and runs dynamic T-SQL that concatenates one ALTER TABLE
                                ' ... DROP CONSTRAINT per default, check, foreign key, primary key
                                ' and unique constraint whose parent is the named table. ORDER BY
                                ' type sorts alphabetically (C, D, F, PK, UQ), so the table's own
                                ' foreign keys are dropped before its primary key. Single quotes
                                ' in the name are doubled to keep the literal intact.
                                sql = "DECLARE @sql NVARCHAR(MAX);" &
                                "SET @sql = N'';" &
                                "SELECT @sql = @sql + N'  ALTER TABLE ' " &
                                "+ QUOTENAME(s.name) + N'.'  " &
                                "+ QUOTENAME(t.name) + N' DROP CONSTRAINT '  " &
                                "+ QUOTENAME(c.name) + ';'" &
                                "FROM sys.objects AS c " &
                                "INNER JOIN sys.tables AS t " &
                                "ON c.parent_object_id = t.[object_id] " &
                                "INNER JOIN sys.schemas AS s " &
                                "ON t.[schema_id] = s.[schema_id] " &
                                "WHERE c.[type] IN ('D','C','F','PK','UQ') " &
                                "and t.name='" & dr("table_name").ToString.Replace("'", "''") & "' " &
                                "ORDER BY c.[type]; " &
                                "EXEC sys.sp_executesql @sql;"
                                ' An empty log string is passed, so query errors from this case
                                ' are not appended to log_string.
                                If Not ExecuteNonQuery(sql, "") Then Return False
                                Application.DoEvents()
                            Case "drop_single_key"
                                Dim sql As String
                                ' For this action the "interface" column holds the constraint
                                ' name. The OBJECT_ID check in the dbo schema makes the drop a
                                ' no-op when the constraint does not exist.
                                sql = "IF OBJECT_ID('dbo.[" & dr("interface").ToString & "]') IS NOT NULL " &
                                        "ALTER TABLE " & dr("table_name").ToString & " DROP CONSTRAINT " & dr("interface").ToString
                                If Not ExecuteNonQuery(sql, "") Then Return False
                                Application.DoEvents()
                            Case "watchlist_catchup"
                                If site_rows.Length > 0 Then
                                    If Not runWatchlistCatchupCase(status_label, log_string) Then
                                        Return False
                                    End If
                                    Application.DoEvents()
                                End If
                            Case "asset_health_history_catchup"
                                If Not assetHealthHistoryCatchUp(status_label, log_string) Then
                                    Return False
                                End If
                                Application.DoEvents()
                            Case "segment_guid_catchup"
                                If site_rows.Length > 0 Then
                                    If Not runSegmentGUIDCatchupCase_parallel_loop(status_label, site_rows(0)("name"), log_string) Then
                                        Return False
                                    End If
                                    Application.DoEvents()
                                End If
                            Case "drive_test_location_image_catchup"
                                ' When this folder is absent, the action is simply skipped and
                                ' still counts as success.
                                If Directory.Exists(_imagesDriveFolderSubPath) Then
                                    If Not testLocationImageUpdateRoutine(_imagesDriveFolderSubPath, status_label, log_string) Then
                                        Return False
                                    End If
                                End If
                                Application.DoEvents()
                            Case "drive_global_aa_catchup"
                                If Not updateGlobalDriveAlertAlarm(status_label, log_string) Then
                                    Return False
                                End If
                            Case "drive_ts_test_location_catchup"
                                If site_rows.Length > 0 Then
                                    If Not runAssetTSTestLocationCatchupCase_parallel_loop(status_label, site_rows(0)("name"), log_string) Then
                                        Return False
                                    End If
                                End If
                            Case "belmemex_agent_data_value_catchup"
                                ' An empty string goes where site-based cases pass the first
                                ' site's name, so this case needs no qualifying site row.
                                If Not runAgentDataValueCatchupCase_non_parallel(status_label, "", log_string) Then
                                    Return False
                                End If
                            Case "agent_guid_catchup"
                                If Not runAgentGuidCatchupCase_parallel_loop(status_label, "", log_string) Then
                                    Return False
                                End If
                            Case "segment_drive_catchup"
                                If Not segmentHasDriveCatchUpRoutine(status_label, log_string) Then
                                    Return False
                                End If
                            Case "eam_schedule_belmemex_asset_type_catchup"
                                If Not eamScheduleBelmemexAssetTypeCatchUp(status_label, log_string) Then
                                    Return False
                                End If
                            Case "synch_gen_meas_catchup"
                                If Not runSynchGeneratorMeasLocationCatchupCase_parallel_loop(status_label, log_string) Then
                                    Return False
                                End If
                            Case "event_history_catchup"
                                If Not eventHistoryCatchUpRoutine(status_label, log_string) Then
                                    Return False
                                End If
                            Case "sql_command"
                                ' Only these two entities are converted; other escaped text such
                                ' as "&amp;" reaches the server as written.
                                Dim update_sql As String = dr("sql_command").ToString
                                'convert "&lt;" to "<"
                                update_sql = update_sql.Replace("&lt;", "<")
                                'convert "&gt;" to ">"
                                update_sql = update_sql.Replace("&gt;", ">")

                                ' The "text_display" column is optional per file; when present
                                ' with text, that text is shown as detail status before the query
                                ' runs.
                                If update_ds.Tables(special_update_title).Columns.Contains("text_display") Then
                                    If dr("text_display").ToString IsNot DBNull.Value Then
                                        If dr("text_display").ToString.Length > 0 Then
                                            updateDetailStatusLabel(dr("text_display").ToString)
                                        End If
                                    End If
                                End If

                                ' Unlike the other cases, a failed query throws instead of
                                ' returning False, so it passes through the inner Catch and is
                                ' logged with the row index.
                                If Not ExecuteNonQuery(update_sql, log_string) Then
                                    Throw New Exception("ERROR - QUERY FAILED")
                                End If
                                Application.DoEvents()
                            ' Deliberately empty: unrecognised actions neither fail nor log beyond
                            ' the action line already written.
                            Case Else
                        End Select
                    Catch ex2 As Exception
                        ' Records the zero-based row index of the failing action before the
                        ' exception is rethrown.
                        If log_string <> "" Then
                            log_string &= "  ERROR - ERROR - special_case #" & i & " -  " & ex2.Message & Environment.NewLine
                        End If
                        ' Rethrowing ends the loop; the outer Catch logs the message a second time
                        ' and sets success to False.
                        Throw ex2
                    End Try

                    ' Reached only after an action finishes without returning or throwing, so
                    ' success is still True at this point.
                    success = True
                Next
            Catch ex As Exception
                ' Catches failures from the site query as well as rethrown action errors; a Return
                ' False inside the loop bypasses this Catch and adds no log line.
                If log_string <> "" Then
                    log_string &= "ERROR - " & ex.Message & Environment.NewLine
                End If
                ' Because the Catch is outside the loop, no later actions run after the first
                ' exception.
                success = False
            End Try
        End If

        ' A False result from a failed action never reaches this line, because those cases return
        ' directly from inside the loop.
        Return success
    End Function

#End Region

    '--------------------
    '   SUB ROUTINES WITH UPDATES
    '--------------------

#Region "Subs with Updates"

#End Region

End Class
