' Fills GUID columns and health-level values in the database through clsDBUpdate, reporting
' progress to an optional label and an optional by-reference log string. The three parallel
' routines page through asset, meas_location or segment rows 200 at a time using ROW_NUMBER. They
' hand each key row, together with paired arrays of table and column names, to an updater object.
' runNullGUIDCatchupCase gives every row still holding a null GUID a fresh one, keying each UPDATE
' on the primary key columns found by getTablePrimaryKeys, while the health-level routine links
' severity ranks to health-level codes. All routines pump UI messages with DoEvents and, in
' network or utility mode, poll checkIfParentWantsToStopProcess, clearing _runningProcess and
' leaving early when it asks them to stop.
#Region "Imports"

Imports System.Data.SqlClient

Imports FarPoint.Excel
Imports FarPoint.CalcEngine
Imports FarPoint.Win
Imports FarPoint.Win.Spread
Imports FarPoint.Win.Spread.Model
Imports FarPoint.Win.Spread.CellType
Imports FarPoint.Win.Spread.Design

Imports System.DirectoryServices.AccountManagement
Imports System.Data.Common
Imports Microsoft.SqlServer
Imports Microsoft.SqlServer.Management
Imports Microsoft.SqlServer.Management.Smo
Imports Microsoft.SqlServer.Management.Common
Imports System.Net.Mail
Imports System.Security.Cryptography.Pkcs
Imports System.Security.Cryptography.X509Certificates

Imports Microsoft.Identity.Client
Imports System.Runtime.InteropServices
Imports ICSharpCode.SharpZipLib.BZip2
Imports System.Net.Http
Imports System.Net.Http.Headers

Imports System.IO.Compression
Imports ICSharpCode.SharpZipLib
Imports ICSharpCode.SharpZipLib.Zip
Imports System.Runtime.Serialization.Json
Imports System.Text.Encoding
Imports System.Text.Json
Imports System.Text.Json.Serialization
Imports System.Security.Policy
Imports Microsoft.Web.Services3.Messaging
Imports System.IdentityModel.Tokens.Jwt
Imports Microsoft.IdentityModel.Protocols.OpenIdConnect
Imports Microsoft.IdentityModel.Logging
Imports System.Xml.Serialization
Imports Microsoft.IdentityModel.Protocols
Imports Microsoft.IdentityModel.Tokens
Imports System.Runtime.CompilerServices
Imports System.Security.Principal

Imports OtpNet

#End Region

Partial Public Class clsDBUpdate

#Region "CASE ONLY - assign asset UUID two parallel runs"

    ''' <summary>
    ''' Returns True when every batch finishes or when there are no assets, and False after any
    ''' exception. A stop request uses Exit Function before returnVal is returned, so the caller
    ''' then receives the Boolean default, False. The log is only extended when log_string is
    ''' non-empty on entry.
    ''' </summary>
    Public Function runAssetGUIDCatchupCase_parallel_loop(Optional ByRef status_label As Label = Nothing, Optional ByVal site_status As String = "", Optional ByRef log_string As String = "") As Boolean
        Dim returnVal As Boolean

        Dim data_set As New DataSet

        'update asset
        Dim arrayUpdateTbl As String() = New String() {"asset", "asset_chr_data", "asset_num_data", "aa_asset",
                                                       "as_on_as_schedule_config", "as_schedule", "as_schedule_audit",
                                                       "asset_model",
                                                       "asset_msgs", "asset_on_segment", "asset_owner",
                                                       "meas_location", "BelmeMex_msgs", "BelmeMex_test_event", "BelmeMex_test_event_chr_data",
                                                       "BelmeMex_test_event_num_data", "test_msgs", "ts_asset_num_data", "ts_probe", "ts_test_location"}
        ' Paired by index with arrayUpdateTbl, with 20 entries each. Index i names table i and the
        ' column that gets the asset's GUID, so an entry added to one array must be added to the
        ' other at the same position.
        Dim arrayUpdateCol As String() = New String() {"UUID", "asset_UUID", "asset_UUID", "asset_UUID",
                                                       "asset_UUID", "asset_UUID", "asset_UUID",
                                                       "asset_UUID",
                                                       "asset_UUID", "asset_UUID", "asset_UUID",
                                                       "asset_UUID", "asset_UUID", "asset_UUID", "asset_UUID",
                                                       "asset_UUID", "asset_UUID", "asset_UUID", "asset_UUID", "asset_UUID"}

        returnVal = True

        Dim row_ctr As Integer = 1
        Dim total_rows As Integer

        Dim progress_val As Double

        Dim start_index As Integer = 1
        Dim stop_index As Integer
        ' Batch size for paging. Batches run 1–200, 201–400 and so on, and the bounds are
        ' inclusive, so consecutive batches never overlap.
        Dim idx_range As Integer = 200

        ' Snapshot of the log as passed in, so the catch block can drop the partial progress lines
        ' and append only the error.
        Dim prog_str As String = log_string

        Dim windowStartDate As Date = Now()

        Try
            ' initialize the stop index
            stop_index = idx_range

            If log_string <> "" Then
                log_string += "     - RUNNING Asset UUID Catchup" & Environment.NewLine
            End If

            'get the total # of assets that needs to be updated
            Dim cmd_data As String = "select count(asset_id) from asset"
            Dim tbl_names As String = "asset"
            Dim order_by_col As String = ""

            data_set = ExecuteSelectQuery(cmd_data, tbl_names, order_by_col)

            ' The count comes back as an object and is turned into an Integer through its string
            ' form by implicit conversion.
            total_rows = data_set.Tables(0).Rows(0)(0).ToString

            If total_rows = 0 Then
                If Not status_label Is Nothing Then
                    status_label.Text = "Updating " & site_status & " NO ASSETS"
                    System.Windows.Forms.Application.DoEvents()
                End If
                Return True
            End If

            ' The loop ends only when a fetch returns no rows, so one extra empty query always
            ' runs. With 450 assets, the queries cover 1–200, 201–400, 401–450 (50 rows) and then
            ' 601–800, which is empty.
            Do
                If Me.IsNetworkMode Or Me.IsUtilityMode Then
                    If checkIfParentWantsToStopProcess() Then

                        _runningProcess = False
                        Exit Function
                    End If
                End If

                Console.WriteLine("Getting assets " & start_index & " to " & stop_index & " of " & total_rows)
                data_set = New DataSet
                ' Numbering by asset_org_site then asset_id gives every asset a fixed RowNum, so
                ' the same asset is never fetched in two batches while the table is unchanged.
                cmd_data = "WITH Results_CTE AS (SELECT asset_org_site, asset_id,  ROW_NUMBER() OVER (ORDER BY asset_org_site, asset_id) AS RowNum FROM asset) SELECT * FROM Results_CTE WHERE RowNum >= " & start_index & " AND RowNum <=" & stop_index
                tbl_names = "asset"
                order_by_col = ""
                data_set = ExecuteSelectQuery(cmd_data, tbl_names, order_by_col)

                ' get next batch
                start_index = start_index + idx_range

                stop_index = stop_index + idx_range

                For Each data_row As DataRow In data_set.Tables(0).Rows
                    Dim asset_uuid As Guid

                    ' row_ctr keeps counting across batches, so the percentage covers the whole
                    ' run. For example, the 1st of 3 assets shows 33.33 and the 150th of 400 shows
                    ' 37.5.
                    progress_val = Math.Round((row_ctr / total_rows) * 100, 2, MidpointRounding.AwayFromZero)
                    ' One GUID per asset row, shared by every table update made for that row.
                    asset_uuid = Guid.NewGuid()

                    If Not status_label Is Nothing Then
                        status_label.Text = "Updating " & site_status & " Asset (" & row_ctr.ToString("N0") & " of " & total_rows.ToString("N0") & ") Progress : " & progress_val & " % Complete"
                        System.Windows.Forms.Application.DoEvents()
                    End If

                    ' A new updater is built for each row, carrying the row's GUID, the paired
                    ' table and column arrays, the asset key row and this instance as owner.
                    Dim asset_updater As New AssetUuidTableUpdater(Nothing) With {.assetUuid = asset_uuid, .context = New AssetUuidContext(Nothing) With {.tableNames = arrayUpdateTbl, .columnNames = arrayUpdateCol, .assetRow = data_row, .owner = Me}}
                    ' Calls UpdateTable once for each index 0 to 19, with up to twice the
                    ' processor count running at once (8 on a 4-core machine). Parallel.For
                    ' returns only after every index has finished, so rows are processed one after
                    ' another and only the tables run in parallel. Failures surface as an
                    ' AggregateException caught below.
                    Parallel.For(0, arrayUpdateTbl.Length, New ParallelOptions With {.MaxDegreeOfParallelism = Environment.ProcessorCount * 2}, AddressOf asset_updater.UpdateTable)

                    If Me.IsNetworkMode Or Me.IsUtilityMode Then
                        If checkIfParentWantsToStopProcess() Then
                            _runningProcess = False
                            Exit Function
                        End If
                    End If

                    ' Advanced after each row so the label and the percentage reflect completed
                    ' rows.
                    row_ctr += 1
                    System.Windows.Forms.Application.DoEvents()
                Next


                If Me.IsNetworkMode Or Me.IsUtilityMode Then
                    If checkIfParentWantsToStopProcess() Then
                        _runningProcess = False
                        Exit Function
                    End If
                End If

            Loop Until data_set.Tables(0).Rows.Count = 0


            If log_string <> "" Then
                log_string += "     - " & getTimeLapse(windowStartDate) & Environment.NewLine

            End If

        Catch ex As Exception
            ' The log is reset to its entry value, then the error is appended. Because of this,
            ' the RUNNING line is removed from the log on failure.
            If log_string <> "" Then
                log_string = prog_str
                log_string += "  ERROR - " & ex.Message & Environment.NewLine
            End If
            returnVal = False
        End Try

        Return returnVal

    End Function

#End Region

#Region "assign MeasLoc UUID Case - parallel loop"

    ''' <summary>
    ''' Formats the whole minutes between start_date and now as hours and minutes. Abs keeps the
    ''' result positive even if start_date lies in the future.
    ''' </summary>
    Public Function getTimeLapse(start_date As Date) As String
        Dim tme_val As String
        Dim nowDate As Date = Now
        Dim nowDiff As Int64
        Dim nowHours As Integer
        Dim nowMins As Integer

        ' For example, 135 minutes gives 135 \ 60 = 2 hours and 135 Mod 60 = 15 minutes.
        nowDiff = DateDiff(DateInterval.Minute, start_date, nowDate)
        nowHours = Math.Abs(nowDiff) \ 60
        nowMins = Math.Abs(nowDiff) Mod 60

        tme_val = " Time Elapse " & nowHours & " hours " & nowMins & " minutes"

        Return tme_val

    End Function

    ''' <summary>
    ''' Same paging scheme as the asset routine over meas_location, but here the rows of each batch
    ''' run in parallel rather than the tables of one row. Its return values and stop behaviour
    ''' match the asset routine.
    ''' </summary>
    Public Function runMeasLocGUIDCatchupCase_parallel_loop(Optional ByRef status_label As Label = Nothing, Optional ByVal site_status As String = "", Optional ByRef log_string As String = "") As Boolean
        Dim returnVal As Boolean

        Dim data_set As New DataSet

        Dim arrayUpdateTbl As String() = New String() {"meas_location", "meas_event", "mevent_num_data", "spa_alarm_reg", "BelmeMex_sp_raw_data", "BelmeMex_spa_peak"}
        ' Paired by index with arrayUpdateTbl (6 entries each). The meas_location table itself
        ' uses its UUID column.
        Dim arrayUpdateCol As String() = New String() {"UUID", "meas_loc_UUID", "meas_loc_UUID", "meas_loc_UUID", "meas_loc_UUID", "meas_loc_UUID"}

        returnVal = True

        Dim row_ctr As Integer = 1
        Dim total_rows As Integer

        Dim progress_val As Double

        Dim start_index As Integer = 1
        Dim stop_index As Integer
        Dim idx_range As Integer = 200

        Dim prog_loop_msg As String

        Dim windowStartDate As Date = Now()

        Dim prog_str As String = log_string

        Try
            ' initialize the stop index
            stop_index = idx_range

            If log_string <> "" Then
                log_string += "     - RUNNING MeasLoc UUID Catchup" & Environment.NewLine
            End If

            'get the total # of meas locations that needs to be updated
            Dim cmd_data As String = "select count(meas_loc_id) from meas_location"
            Dim tbl_names As String = "meas_location"
            Dim order_by_col As String = ""

            data_set = ExecuteSelectQuery(cmd_data, tbl_names, order_by_col)

            total_rows = data_set.Tables(0).Rows(0)(0).ToString

            If total_rows = 0 Then
                If Not status_label Is Nothing Then
                    status_label.Text = "Updating " & site_status & " NO MeasLocs"
                    System.Windows.Forms.Application.DoEvents()
                End If
                Return True
            End If

            ' A single updater serves every batch. It starts with currentIndex 1 and the full row
            ' count, and receives site_status as its sourceName.
            Dim meas_loc_updater As New MeasLocUuidUpdater(Nothing) With {.currentIndex = row_ctr, .totalCount = total_rows, .sourceName = site_status, .tableNames = arrayUpdateTbl, .columnNames = arrayUpdateCol, .owner = Me}
            Do
                If Me.IsNetworkMode Or Me.IsUtilityMode Then
                    If checkIfParentWantsToStopProcess() Then

                        _runningProcess = False
                        Exit Function
                    End If
                End If

                Console.WriteLine("Getting meas loc " & start_index & " to " & stop_index)
                data_set = New DataSet
                cmd_data = "WITH Results_CTE AS (SELECT meas_loc_site, meas_loc_id,  ROW_NUMBER() OVER (ORDER BY meas_loc_site, meas_loc_id) AS RowNum FROM meas_location) SELECT * FROM Results_CTE WHERE RowNum >= " & start_index & " AND RowNum <=" & stop_index
                tbl_names = "meas_location"
                order_by_col = ""
                data_set = ExecuteSelectQuery(cmd_data, tbl_names, order_by_col)

                ' get next batch
                start_index = start_index + idx_range

                stop_index = stop_index + idx_range

                ' Select() with no filter returns all rows of the batch as an array. Each row is
                ' passed to UpdateMeasLocRow on up to twice the processor count of threads, all
                ' sharing the one updater. The batch completes before the next page is queried.
                Parallel.ForEach(data_set.Tables(0).Select(), New ParallelOptions With {.MaxDegreeOfParallelism = Environment.ProcessorCount * 2}, AddressOf meas_loc_updater.UpdateMeasLocRow)

                If Me.IsNetworkMode Or Me.IsUtilityMode Then
                    If checkIfParentWantsToStopProcess() Then
                        _runningProcess = False
                        Exit Function
                    End If
                End If

            Loop Until data_set.Tables(0).Rows.Count = 0


            If log_string <> "" Then
                log_string += "     - " & getTimeLapse(windowStartDate) & Environment.NewLine

            End If


        Catch ex As Exception
            If log_string <> "" Then
                log_string = prog_str
                ' Parallel.ForEach wraps failures from its workers in an AggregateException, so
                ' the inner exception's message is logged when there is one.
                log_string += "  ERROR - " & If(ex.InnerException IsNot Nothing, ex.InnerException.Message, ex.Message) & Environment.NewLine
            End If
            returnVal = False
        End Try

        Return returnVal

    End Function


#End Region

#Region "assign segment UUID Case - parallel loop"

    ''' <summary>
    ''' Same paging and parallel-row pattern as the meas location routine, applied to segments, with
    ''' an extra cutoff value handed to the updater.
    ''' </summary>
    Public Function runSegmentGUIDCatchupCase_parallel_loop(Optional ByRef status_label As Label = Nothing, Optional ByVal site_status As String = "", Optional ByRef log_string As String = "") As Boolean
        Dim returnVal As Boolean

        Dim data_set As New DataSet

        ' Passed unchanged to the updater as gmtLastUpdated.
        Dim cutoffDateString As String = "2022-02-28T18:00:00.000000000"

        Dim arrayUpdateTbl As String() = New String() {"segment", "segment_child", "segment_child", "segment_chr_data", "segment_event",
                                                       "segment_history", "segment_msgs", "segment_num_data", "segment_rt_configs",
                                                       "sg_on_sg_schedule_config", "sg_schedule", "sg_schedule_audit",
                                                       "asset_on_segment", "channel_on_segment", "eam_on_segment", "meas_event",
                                                       "model"}
        ' segment_child appears twice in arrayUpdateTbl, once paired with segment_UUID and once
        ' with child_segment_UUID, so both of its columns are covered. The two arrays have 17
        ' entries each and must stay aligned.
        Dim arrayUpdateCol As String() = New String() {"segment_UUID", "segment_UUID", "child_segment_UUID", "segment_UUID", "segment_UUID",
                                                       "segment_UUID", "segment_UUID", "segment_UUID", "segment_UUID",
                                                       "segment_UUID", "segment_UUID", "segment_UUID",
                                                       "segment_UUID", "segment_UUID", "segment_UUID", "segment_UUID",
                                                       "segment_UUID"}

        returnVal = True

        Dim row_ctr As Integer = 1
        Dim total_rows As Integer

        Dim progress_val As Double

        Dim start_index As Integer = 1
        Dim stop_index As Integer
        Dim idx_range As Integer = 200

        Dim prog_loop_msg As String

        Dim windowStartDate As Date = Now()

        Try
            ' initialize the stop index
            stop_index = idx_range

            If log_string <> "" Then
                log_string += "     - RUNNING Segment UUID Catchup" & Environment.NewLine
            End If

            'get the total # of segments that needs to be updated
            Dim cmd_data As String = "select count(segment_id) from segment"
            Dim tbl_names As String = "segment"
            Dim order_by_col As String = ""

            data_set = ExecuteSelectQuery(cmd_data, tbl_names, order_by_col)

            total_rows = data_set.Tables(0).Rows(0)(0).ToString

            If total_rows = 0 Then
                If Not status_label Is Nothing Then
                    status_label.Text = "Updating " & site_status & " NO Segments"
                    System.Windows.Forms.Application.DoEvents()
                End If
                Return True
            End If

            Dim segment_updater As New SegmentUuidUpdater(Nothing) With {.currentIndex = row_ctr, .totalCount = total_rows, .sourceName = site_status, .gmtLastUpdated = cutoffDateString, .tableNames = arrayUpdateTbl, .columnNames = arrayUpdateCol, .owner = Me}
            Do
                If Me.IsNetworkMode Or Me.IsUtilityMode Then
                    If checkIfParentWantsToStopProcess() Then

                        _runningProcess = False
                        Exit Function
                    End If
                End If

                Console.WriteLine("Getting segments " & start_index & " to " & stop_index)
                data_set = New DataSet
                ' NEWID() is evaluated by SQL Server for each row, so every fetched segment
                ' arrives with its own segment_uuid. The last_upd_db_site and last_upd_db_id
                ' columns are also available to the updater.
                cmd_data = "WITH Results_CTE AS (SELECT segment_site, segment_id,  ROW_NUMBER() OVER (ORDER BY segment_site, segment_id) AS RowNum,  NEWID() as segment_uuid,last_upd_db_site,last_upd_db_id FROM segment) SELECT * FROM Results_CTE WHERE RowNum >= " & start_index & " AND RowNum <=" & stop_index
                tbl_names = "segment"
                order_by_col = ""
                data_set = ExecuteSelectQuery(cmd_data, tbl_names, order_by_col)

                ' get next batch
                start_index = start_index + idx_range

                stop_index = stop_index + idx_range

                Parallel.ForEach(data_set.Tables(0).Select(), New ParallelOptions With {.MaxDegreeOfParallelism = Environment.ProcessorCount * 2}, AddressOf segment_updater.UpdateSegmentRow)

                If Me.IsNetworkMode Or Me.IsUtilityMode Then
                    If checkIfParentWantsToStopProcess() Then
                        _runningProcess = False
                        Exit Function
                    End If
                End If
            Loop Until data_set.Tables(0).Rows.Count = 0


            If log_string <> "" Then
                log_string += "     - " & getTimeLapse(windowStartDate) & Environment.NewLine
            End If


        Catch ex As Exception
            ' Unlike the other two parallel routines, the log is not reset first, so the RUNNING
            ' line stays ahead of the error.
            If log_string <> "" Then
                log_string += "  ERROR - " & If(ex.InnerException IsNot Nothing, ex.InnerException.Message, ex.Message) & Environment.NewLine
            End If
            returnVal = False
        Finally

        End Try

        Return returnVal

    End Function


#End Region


#Region "CASE ONLY - assign asset null UUID two parallel runs"

    ''' <summary>
    ''' Assigns a new GUID to each row of table_name whose guid_col_name is null, one UPDATE per
    ''' row. It returns True unless an exception occurs. A stop request exits with the Boolean
    ''' default, False.
    ''' </summary>
    Public Function runNullGUIDCatchupCase(ByVal table_name As String, ByVal guid_col_name As String, Optional ByRef status_label As Label = Nothing, Optional ByVal site_status As String = "", Optional ByRef log_string As String = "") As Boolean
        Dim data_row As DataRow
        Dim data_set As New DataSet
        Dim alteredGUID As String = ""
        Dim newguid_val As Guid
        Dim loopflag As Boolean = True
        Dim progress_val As Integer
        Dim counter As Integer = 1
        Dim total_rows As Integer
        Dim db_name As String
        Dim pk_list As New List(Of String)

        Try
            db_name = _connectToken.Database

            'get the asset info of all assets
            Dim cmd_data As String = "select * from " & table_name & " where " & guid_col_name & " is null"
            Dim tbl_names As String = ""
            ' Selecting all columns keeps the primary key values of each row available for
            ' building the WHERE clause.
            data_set = ExecuteSelectQuery(cmd_data, tbl_names, "")

            If log_string <> "" Then
                log_string += "RUNNING Null UUID Catchup" & Environment.NewLine
            End If


            ' Primary keys are looked up only when there is at least one row to update, so an
            ' empty result costs a single query.
            total_rows = data_set.Tables(0).Rows.Count

            If data_set.Tables(0).Rows.Count = 0 Then

                If Not status_label Is Nothing Then
                    status_label.Text = "Updating " & site_status & " NO NULL"
                    System.Windows.Forms.Application.DoEvents()
                End If

            Else
                ' get the primary keys names of this table
                pk_list = getTablePrimaryKeys(table_name, guid_col_name)

            End If

            For Each data_row In data_set.Tables(0).Rows

                newguid_val = Guid.NewGuid()
                loopflag = True
                ' Integer progress rounded to a whole percent. For example, 1 of 3 gives 33 and 2
                ' of 3 gives 67.
                progress_val = Math.Round(counter / total_rows * 100)

                If Not status_label Is Nothing Then
                    status_label.Text = "Updating " & table_name & " " & guid_col_name & " (" & counter & " of " & total_rows & ") Progress : " & progress_val & " % Complete"
                    System.Windows.Forms.Application.DoEvents()
                End If

                ' Each row gets its own GUID, written as a quoted string literal.
                alteredGUID = "update " & table_name & " set " & guid_col_name & "='" & newguid_val.ToString() & "' where "

                'build the where portion of the update command
                For idx As Integer = 0 To pk_list.Count - 1
                    ' Key columns holding a database null are left out of the WHERE clause.
                    If Not IsDBNull(data_row(pk_list(idx))) Then

                        ' Embedded quotes are doubled. For keys site and id with values A and
                        ' O'Neil, the clause becomes site='A'  and id='O''Neil'.
                        alteredGUID += pk_list(idx) & "='" & Replace(data_row(pk_list(idx)).ToString, "'", "''") & "' "

                        'if idx is less than the count of primary keys then add 'and'
                        If idx < pk_list.Count - 1 Then
                            alteredGUID += " and "
                        End If
                    End If

                    System.Windows.Forms.Application.DoEvents()

                    If Me.IsNetworkMode Or Me.IsUtilityMode Then
                        If checkIfParentWantsToStopProcess() Then
                            _runningProcess = False
                            Exit Function
                        End If
                    End If

                Next

                ' If the last key value is null, the previous key has already appended " and ".
                ' For example, "where site='A'  and " ends with "and" after trimming, and removing
                ' its last 4 characters ("and ") leaves "where site='A'  ".
                If alteredGUID.Trim.EndsWith("and") Then
                    alteredGUID = alteredGUID.Remove(alteredGUID.Length - 4, 4)
                End If

                ' Run once per row after its WHERE clause is complete.
                ExecuteNonQuery(alteredGUID, "")

                If Me.IsNetworkMode Or Me.IsUtilityMode Then
                    If checkIfParentWantsToStopProcess() Then
                        _runningProcess = False
                        Exit Function
                    End If
                End If

                counter += 1

                System.Windows.Forms.Application.DoEvents()

            Next

        Catch ex As Exception
            If log_string <> "" Then
                log_string += "  ERROR - " & ex.Message & Environment.NewLine
            End If
            loopflag = False
        End Try

        Return loopflag

    End Function

    ''' <summary>
    ''' Returns the primary key columns of table_name in key-ordinal order, excluding
    ''' column_exception_name.
    ''' </summary>
    Public Function getTablePrimaryKeys(table_name As String, column_exception_name As String) As List(Of String)
        Dim sqlcmd As String = ""
        Dim data_set As New DataSet
        Dim list_col As New List(Of String)
        Dim pk_rows As DataRow()

        Try
            ' The table name is quoted with its single quotes doubled. Ordering by
            ' ORDINAL_POSITION lists composite key columns in their declared key order.
            sqlcmd = "SELECT KU.table_name as TABLENAME,column_name as PRIMARYKEYCOLUMN FROM INFORMATION_SCHEMA.TABLE_CONSTRAINTS AS TC INNER JOIN INFORMATION_SCHEMA.KEY_COLUMN_USAGE AS KU ON TC.CONSTRAINT_TYPE = 'PRIMARY KEY' AND TC.CONSTRAINT_NAME = KU.CONSTRAINT_NAME AND KU.table_name='" & Replace(table_name, "'", "''") & "' ORDER BY KU.TABLE_NAME, KU.ORDINAL_POSITION"

            data_set = ExecuteSelectQuery(sqlcmd, "", "")

            ' The DataTable filter drops the GUID column itself when it is part of the key, so it
            ' is never used to locate rows that hold a null in it.
            pk_rows = data_set.Tables(0).Select("PRIMARYKEYCOLUMN <> '" & Replace(column_exception_name, "'", "''") & "'")

            For Each row In pk_rows
                list_col.Add(row("PRIMARYKEYCOLUMN").ToString)
                System.Windows.Forms.Application.DoEvents()

            Next

        Catch ex As Exception

        End Try

        ' Any error is swallowed, so the caller receives whatever columns were collected, possibly
        ' none.
        Return list_col
    End Function

#End Region

#Region "CASE ONLY - assign asset healthlevel and severity rank"

    ''' <summary>
    ''' For each health_level_type row, sets lc_health_level_id on every asset whose
    ''' lc_severity_rank matches that code's rank. It returns True unless an exception occurs, and a
    ''' stop request returns False.
    ''' </summary>
    Public Function runAssetHealthLevelTypeCatchupCase(Optional ByRef status_label As Label = Nothing, Optional ByVal site_status As String = "", Optional ByRef log_string As String = "") As Boolean
        Dim data_row As DataRow
        Dim data_set As New DataSet
        Dim health_level_str As String = ""
        Dim loopflag As Boolean
        Dim loopUpdateSuccess As Boolean
        Dim progress_val As Integer
        Dim counter As Integer = 1
        Dim total_rows As Integer

        loopflag = True
        loopUpdateSuccess = True

        Try
            'get the asset info of all assets
            Dim cmd_data As String = "select health_lev_type_code,UUID from health_level_type"
            Dim tbl_names As String = ""
            Dim order_by_col As String = ""

            data_set = ExecuteSelectQuery(cmd_data, tbl_names, order_by_col)

            If log_string <> "" Then
                log_string += "RUNNING Asset Health Catchup" & Environment.NewLine
            End If


            total_rows = data_set.Tables(0).Rows.Count

            For Each data_row In data_set.Tables(0).Rows

                loopflag = True
                loopUpdateSuccess = True
                ' counter and total_rows count health_level_type rows, not assets.
                progress_val = Math.Round(counter / total_rows * 100)

                If Not status_label Is Nothing Then
                    status_label.Text = "Updating asset (" & counter.ToString("N0") & " of " & total_rows.ToString("N0") & ") Progress : " & progress_val & " % Complete"
                    System.Windows.Forms.Application.DoEvents()
                End If

                'setting the input health_lev_type_code in the UUID
                health_level_str = "update asset set lc_health_level_id='" & data_row("health_lev_type_code").ToString & "' where "

                'setting the severity_rank from health_lev_type_code
                Select Case data_row("health_lev_type_code").ToString

                    Case "0" ' no diagnosis state
                        health_level_str += "lc_severity_rank='-1'"

                    Case "2"  ' high alert
                        health_level_str += "lc_severity_rank='10'"

                    Case "3" ' medium alert
                        health_level_str += "lc_severity_rank='5'"

                    Case "4" ' low alert
                        health_level_str += "lc_severity_rank='1'"

                    Case "5" ' healthy
                        health_level_str += "lc_severity_rank='0'"
                    Case Else
                        ' Codes outside 0, 2, 3, 4 and 5 (for example "1") issue no update, and
                        ' the loop moves on to the next type.
                        loopUpdateSuccess = False
                End Select

                If loopUpdateSuccess Then
                    ' Executed once per recognised code, updating all matching assets in one
                    ' statement.
                    ExecuteNonQuery(health_level_str)
                End If

                If Me.IsNetworkMode Or Me.IsUtilityMode Then
                    If checkIfParentWantsToStopProcess() Then
                        _runningProcess = False
                        Exit Function
                    End If
                End If
                counter += 1

                System.Windows.Forms.Application.DoEvents()

            Next

        Catch ex As Exception
            If log_string <> "" Then
                log_string += "  ERROR - " & ex.Message & Environment.NewLine
            End If
            loopflag = False
        End Try

        ' True unless the catch block ran. loopUpdateSuccess affects only whether a single code's
        ' update runs.
        Return loopflag

    End Function

#End Region

End Class
