' Reads watch lists and a site's active models from the database, converts DataTable columns
' between ASCII byte arrays and strings, loads PNG files into test-location rows, and runs
' catch-up routines that rebuild asset health history, reassign meas_event test types and move
' agent data values back from data_value_old. Queries go through ExecuteSelectQuery and
' ExecuteNonQuery with SQL built by string concatenation. getWatchList and
' assetHealthHistoryCatchUp both pass the loaded data_value column through convertAsciiColToStr,
' so later code reads it as text. The catch-up routines report progress through a Label or
' updateDetailStatusLabel with Application.DoEvents and add lines to a log string passed by
' reference. In network or utility mode the meas_event routine polls
' checkIfParentWantsToStopProcess and clears _runningProcess when it stops early.
Imports System.Security.Cryptography
Imports System.Text
Imports System.IO
Imports System.Data.SqlClient
Imports FarPoint.Win.Spread

Imports FarPoint.Win.Spread.Model
Imports System.Collections.Concurrent

Partial Public Class clsDBUpdate

#Region "Variable Declarations"

#End Region

#Region "Getters and Setters"

    '#################################
    '###### Watch List
    '#################################

#Region "Watch List"

    ''' <summary>
    ''' Lists the active models (rstat_type_code 1) of one site together with their asset type.
    ''' Models whose type code has no ref_BelmeMex_asset_type row are left out. Errors are swallowed
    ''' and give an empty DataSet.
    ''' </summary>
    Public Function getModelList(model_db_site As String) As DataSet
        Dim status_3 As String = ""
        Dim sqlstmt As String = ""
        Dim tmp_ds As New DataSet

        Try
            ' Single quotes in model_db_site are doubled so the value stays inside its SQL string
            ' literal; for example O'X is sent as O''X.
            sqlstmt = "SELECT model.model_db_site, model.model_db_id, model.model_id, model.as_db_site, model.as_db_id, model.as_type_code, model.lc_by_agent_site, model.lc_by_agent_id,model.mf_db_site, model.mf_db_id, model.manuf_code, model.user_tag_ident, model.name, model.prod_family, model.prod_family_member, prod_family_member_rev, model.part_number, model.segment_site, model.segment_id, model.lc_model_number, model.lc_revision_number, model.lc_manu_id, lc_aa_tmp_id, model.lc_ts_tmp_id, model.gmt_last_updated, model.last_upd_db_site, model.last_upd_db_id, model.rstat_type_code, model.lc_IsPending, ref_BelmeMex_asset_type.belmemex_as_type_id,ref_BelmeMex_asset_type.belmemex_as_type_name FROM model INNER JOIN ref_BelmeMex_asset_type ON ref_BelmeMex_asset_type.as_type_code=model.as_type_code where model.model_db_site='" & Replace(model_db_site, "'", "''") & "' and model.rstat_type_code = 1 order by model.user_tag_ident asc"

            tmp_ds = ExecuteSelectQuery(sqlstmt, "modellist", status_3)
        Catch ex As Exception

        End Try
        Return tmp_ds
    End Function

    ''' <summary>
    ''' Lists every watch list with the logon of the agent that owns it, sorted by logon and then by
    ''' list name. data_value is not selected here, so no byte conversion is needed. Watch lists
    ''' whose agent row is missing are dropped by the inner join. Any exception leaves the empty
    ''' DataSet created above as the result.
    ''' </summary>
    Public Function getWatchListList() As DataSet
        Dim status_3 As String = ""
        Dim sqlstmt As String = ""
        Dim tmp_ds As New DataSet

        Try
            sqlstmt = "SELECT  belmemex_watch_list.watch_list_id,belmemex_watch_list.belmemex_agent_id,belmemex_watch_list.gmt_created,belmemex_watch_list.name as watch_list_name,belmemex_watch_list.site_code,belmemex_watch_list.description,belmemex_watch_list.is_shared,belmemex_watch_list.gmt_last_updated,belmemex_watch_list.last_upd_db_site,belmemex_watch_list.last_upd_db_id, belmemex_watch_list.rstat_type_code,belmemex_agent.logon FROM BelmeMex_watch_list INNER JOIN  BelmeMex_agent ON BelmeMex_watch_list.belmemex_agent_id = BelmeMex_agent.agent_id order by  BelmeMex_agent.logon, BelmeMex_watch_list.name"

            tmp_ds = ExecuteSelectQuery(sqlstmt, "watchlistlist", status_3)
        Catch ex As Exception

        End Try
        Return tmp_ds
    End Function

    ''' <summary>
    ''' Loads one watch list by id with the same agent join, this time including data_value.
    ''' convertAsciiColToStr deletes rows whose data_value is null, so a watch list with no stored
    ''' value comes back with an empty table.
    ''' </summary>
    Public Function getWatchList(watch_list_id As String) As DataSet
        Dim status_3 As String = ""
        Dim sqlstmt As String = ""
        Dim tmp_ds As New DataSet

        Try
            sqlstmt = "SELECT  belmemex_watch_list.watch_list_id,belmemex_watch_list.belmemex_agent_id,belmemex_watch_list.gmt_created,belmemex_watch_list.name as watch_list_name,belmemex_watch_list.data_value,belmemex_watch_list.site_code,belmemex_watch_list.description,belmemex_watch_list.is_shared,belmemex_watch_list.gmt_last_updated,belmemex_watch_list.last_upd_db_site,belmemex_watch_list.last_upd_db_id, belmemex_watch_list.rstat_type_code,belmemex_agent.logon FROM BelmeMex_watch_list INNER JOIN BelmeMex_agent ON BelmeMex_watch_list.belmemex_agent_id = BelmeMex_agent.agent_id where BelmeMex_watch_list.watch_list_id='" & Replace(watch_list_id, "'", "''") & "' order by  BelmeMex_agent.logon, BelmeMex_watch_list.name"

            tmp_ds = ExecuteSelectQuery(sqlstmt, "BelmeMex_watch_list", status_3)

            ' When General.isValidDataset rejects the result, the conversion is skipped and the
            ' caller receives the DataSet exactly as ExecuteSelectQuery returned it.
            If General.isValidDataset(tmp_ds) Then
                Dim source_datatable As DataTable = tmp_ds.Tables(0)
                convertAsciiColToStr(source_datatable, "data_value")
            End If

        Catch ex As Exception

        End Try
        Return tmp_ds
    End Function
#End Region

    '#################################
    '###### SCHEMA UPDATES
    '#################################

    Public Sub convertAsciiColToStr(ByRef source_datatable As DataTable, col_name As String)
        ' Replaces the byte-array column col_name with a string column of the same name, decoding
        ' each value as ASCII. ASCIIEncoding turns bytes above 127 into '?'. Rows whose value is
        ' null are removed from the table rather than kept.
        Dim ASCII_encoding As New System.Text.ASCIIEncoding()

        Try
            ' When the column is absent nothing is added, and the Finally block then finds no _tmp
            ' column, so the table is left unchanged.
            If source_datatable.Columns.Contains(col_name) Then
                Dim temp_col_name As String = col_name & "_tmp"
                ' The temporary column is added without a type, so it is a String column that
                ' receives the decoded text.
                source_datatable.Columns.Add(temp_col_name)

                Dim removal_list As New List(Of Integer)
                Dim row_idx As Integer = 0
                For Each tmp_row As DataRow In source_datatable.Rows
                    If tmp_row(col_name) Is DBNull.Value Then
                        ' Null rows are recorded by index and removed after the loop, because
                        ' removing rows from Rows while For Each is enumerating it throws.
                        removal_list.Add(row_idx)
                    Else
                        tmp_row(temp_col_name) = ASCII_encoding.GetString(tmp_row(col_name))
                    End If

                    row_idx = row_idx + 1
                Next

                '----- remove the rows with no data.
                For idx As Integer = removal_list.Count - 1 To 0 Step -1
                    ' Removal runs from the highest collected index downward so earlier deletions
                    ' don't shift later ones. With indexes 1 and 3, deleting 1 first would move
                    ' the old row 3 to position 2, and RemoveAt(3) would then delete the wrong
                    ' row.
                    source_datatable.Rows.RemoveAt(removal_list(idx))
                Next
            End If
        Catch ex As Exception

        Finally
            '----- Finally remove the original col and change the temp col to be the original col
            If source_datatable.Columns.Contains(col_name & "_tmp") Then
                ' Finally runs even when the loop threw, so the swap still happens; rows the loop
                ' didn't reach keep null in the new column.
                If source_datatable.Columns.Contains(col_name) Then
                    source_datatable.Columns.Remove(col_name)
                End If

                ' The renamed column was added last, so after the swap col_name sits at the end of
                ' the column list rather than at its old ordinal.
                source_datatable.Columns(col_name & "_tmp").ColumnName = col_name
            End If
        End Try
    End Sub

    ''' <summary>
    ''' Converts a string column into a Byte() column of the same name by ASCII-encoding each value;
    ''' the reverse of convertAsciiColToStr, except that null rows are kept.
    ''' </summary>
    Public Sub convertStrColToAscii(ByRef source_datatable As DataTable, col_name As String)
        Dim ASCII_encoding As New System.Text.ASCIIEncoding()
        ' Only this array's type is used, to give the temporary column the Byte() data type.
        Dim bytes(2) As Byte

        Try
            ' There is no check that col_name exists. If it is missing, the loop throws and the
            ' exception is swallowed, and Finally renames the empty _tmp column to col_name,
            ' leaving an all-null byte column.
            source_datatable.Columns.Add(col_name & "_tmp", bytes.GetType())

            For Each tmp_row As DataRow In source_datatable.Rows
                ' A null value stays null in the byte column.
                If tmp_row(col_name) IsNot DBNull.Value Then tmp_row(col_name & "_tmp") = ASCII_encoding.GetBytes(tmp_row(col_name))
            Next
        Catch ex As Exception

        Finally
            '----- Finally remove the original col and change the temp col to be the original col
            If source_datatable.Columns.Contains(col_name & "_tmp") Then
                If source_datatable.Columns.Contains(col_name) Then
                    source_datatable.Columns.Remove(col_name)
                End If

                source_datatable.Columns(col_name & "_tmp").ColumnName = col_name
            End If
        End Try
    End Sub

    ''' <summary>
    ''' Writes each PNG file in images_folder_path into BelmeMex_test_location.image_data. The row
    ''' is the one whose test_loc_id equals the file name without its extension. Each image is first
    ''' cleared, then written with fixed site, rstat and pending values. The status label is updated
    ''' per file, and the function name serves as the return variable.
    ''' </summary>
    Public Function testLocationImageUpdateRoutine(images_folder_path As String, ByRef status_label As Label, ByRef log_str As String) As Boolean

        Dim update_trans As SqlTransaction
        Dim update_connection As SqlConnection
        Dim update_cmd As New SqlCommand

        testLocationImageUpdateRoutine = False
        'TestLocation:
        'TEST_LOC_ID, RSTAT_TYPE_CODE, IMAGE_FILE_SPEC, GMT_LAST_UPDATED, IMAGE_DATA, LAST_UPD_DB_SITE, LAST_UPD_DB_ID, LC_IS_PENDING
        Dim sqlstmt_test_loc_id As String = "update BelmeMex_test_location set image_data=@image_data, last_upd_db_site='000003F0066FD34F',last_upd_db_id=0,rstat_type_code=1,lc_ispending=0 where test_loc_id=@test_loc_id"
        ' This statement runs before the image write, in its own committed transaction, so every
        ' matched row is set to null first.
        Dim sqlstmt_test_loc_id_del As String = "update BelmeMex_test_location set image_data=null where test_loc_id=@test_loc_id"

        Try
            ' collect files in directory
            Dim images_list() As String = Directory.GetFiles(images_folder_path)

            ' With an empty folder no connection is opened and the function still returns True.
            If images_list.Length > 0 Then
                '----- Open connection
                update_connection = New SqlConnection()
                update_connection.ConnectionString = _connectToken.GetSqlAuthenticationConnectionString

                update_connection.Open()

                ' image_ctr advances for every file, PNG or not, so the label's "x of N" counts
                ' all files in the folder.
                Dim image_ctr As Integer = 1
                Dim file_info As FileInfo

                For Each str_loc As String In images_list
                    file_info = New FileInfo(str_loc)

                    ' The test is a case-insensitive substring match, so ".PNG" passes and so does
                    ' any extension containing "png".
                    If file_info.Extension.ToLower.Contains("png") Then

                        status_label.Text = "Update images " & image_ctr & " of " & images_list.Length
                        Application.DoEvents()

                        ' Replace removes every occurrence of the extension text from the name;
                        ' "12.png" gives test_loc_id "12".
                        Dim test_loc_id As String = file_info.Name.Replace(file_info.Extension, "")

                        Dim image As System.Drawing.Bitmap

                        ' Building a Bitmap makes a file that can't be decoded as an image throw
                        ' before its raw bytes are read. The stored data is the file's own bytes,
                        ' not a re-encoded bitmap.
                        image = New Bitmap(str_loc)

                        Dim fi As New FileStream(str_loc, FileMode.Open, FileAccess.Read)

                        ' Create a byte array of file stream length
                        Dim myData(Fix(fi.Length) - 1) As Byte

                        ' Read block of bytes from stream into the byte array
                        fi.Read(myData, 0, CInt(fi.Length))

                        'Close the File Stream
                        fi.Close()

                        '####################################################################################################################
                        '####################################################################################################################
                        update_cmd = New SqlCommand(sqlstmt_test_loc_id_del, update_connection)
                        ' Clearing and writing each commit separately, so if the second command
                        ' fails the row is left with image_data null.
                        update_trans = update_connection.BeginTransaction
                        ' The id string is sent as a Float parameter, so a file name that isn't a
                        ' number fails when the command executes and ends in the Catch block.
                        update_cmd.Parameters.Add("@test_loc_id", SqlDbType.Float).Value = test_loc_id
                        update_cmd.Transaction = update_trans
                        update_cmd.ExecuteNonQuery()
                        update_trans.Commit()

                        update_cmd = New SqlCommand(sqlstmt_test_loc_id, update_connection)
                        update_trans = update_connection.BeginTransaction
                        update_cmd.Parameters.Add("@test_loc_id", SqlDbType.Float).Value = test_loc_id
                        ' SqlDbType.Image carries the raw byte array read from the file.
                        update_cmd.Parameters.Add("@image_data", SqlDbType.Image).Value = myData
                        update_cmd.Transaction = update_trans
                        update_cmd.ExecuteNonQuery()
                        update_trans.Commit()
                        '####################################################################################################################
                        '####################################################################################################################
                    End If

                    image_ctr = image_ctr + 1
                    Application.DoEvents()
                Next

                testLocationImageUpdateRoutine = True
                '----- Close connection   
                update_connection.Close()
            End If

            testLocationImageUpdateRoutine = True
        Catch ex As Exception
            ' The message is added to log_str and the exception is rethrown, so callers see the
            ' failure as an exception rather than as a False result.
            log_str &= ex.Message & Environment.NewLine
            Throw ex

        Finally

        End Try

        Return testLocationImageUpdateRoutine
    End Function


    ''' <summary>
    ''' Rebuilds asset_health rows from messages with msg_type_id 7. For each asset linked to such
    ''' messages, the messages are loaded and data_value is decoded to text. The last word of each
    ''' message is matched to a health_level_type name, and one asset_health row is inserted per
    ''' match. Returns False when an exception stops the run.
    ''' </summary>
    Private Function assetHealthHistoryCatchUp(ByRef status_label As Label, Optional ByRef log_string As String = "") As Boolean
        Dim ds1 As New DataSet
        Dim ds2 As New DataSet
        Dim ds3 As New DataSet
        Dim sqlstmt_4 As String = ""
        Dim sqlstmt_5 As String = ""
        Dim query_tmp As String = "insert into asset_health(UUID,asset_UUID, gmt_assessment, gmt_created, by_agent_site, by_agent_id, health_level_UUID,gmt_last_updated,last_upd_db_site,last_upd_db_id,rstat_type_code,lc_IsPending) VALUES ("
        Dim new_health_level_UUID As Guid
        Dim row_ctr As Integer = 1
        Dim data_held As Integer = 1
        Dim health_row() As DataRow
        Dim ret_bool As Boolean = True


        Try
            sqlstmt_4 = "select distinct asset_UUID from asset_msgs where msg_UUID in (select UUID from messages where msg_type_id=7)"
            ds1 = ExecuteSelectQuery(sqlstmt_4, "", log_string)

            ' The health level table is loaded once and then filtered in memory for every message.
            sqlstmt_4 = "select UUID,belmemex_health_name from health_level_type"
            ds2 = ExecuteSelectQuery(sqlstmt_4, "", log_string)

            Application.DoEvents()

            For Each tmp_row As DataRow In ds1.Tables(0).Rows
                status_label.Text = "Update Asset Health History " & row_ctr.ToString("N0") & " of " & ds1.Tables(0).Rows.Count.ToString("N0")
                Application.DoEvents()

                ' The WHERE condition on asset_msgs.asset_UUID removes the rows the left join
                ' would pad with nulls, so only messages linked to this asset remain.
                sqlstmt_4 = "select messages.* from messages left join asset_msgs on messages.UUID=asset_msgs.msg_UUID where messages.msg_type_id=7 and asset_msgs.asset_UUID='" & tmp_row.Item("asset_UUID").ToString & "'"
                ds3 = ExecuteSelectQuery(sqlstmt_4, "", log_string)
                If General.isValidDataset(ds3) Then
                    Dim source_datatable As DataTable = ds3.Tables(0)
                    ' Messages with a null data_value are deleted by the conversion and are never
                    ' examined below.
                    convertAsciiColToStr(source_datatable, "data_value")
                End If

                Application.DoEvents()

                ' data_held is the one-based position of the current message within this asset,
                ' shown in brackets on the label.
                data_held = 1
                For Each tmp_row_3 As DataRow In ds3.Tables(0).Rows
                    status_label.Text = "Update Asset Health History " & row_ctr.ToString("N0") & " of " & ds1.Tables(0).Rows.Count.ToString("N0") & " [" & data_held & " / " & ds3.Tables(0).Rows.Count & "]"
                    Application.DoEvents()


                    new_health_level_UUID = Guid.NewGuid
                    ' Example: "Health changed to Critical." becomes lowercase, splits on spaces
                    ' into four words, and its last word "critical." loses the period to give
                    ' "critical".
                    Dim msg_split() As String = tmp_row_3.Item("data_value").ToString.ToLower.Split(" ")
                    Dim term As String = msg_split(msg_split.Length - 1).Replace(".", "")

                    ' A message with no space splits into a single element and is skipped, so
                    ' one-word messages never produce a row.
                    If msg_split.Length > 1 Then
                        ' DataTable.Select compares strings case-insensitively by default, and
                        ' quotes are doubled to keep the filter expression valid. When several
                        ' names match, only the first row's UUID is used.
                        health_row = ds2.Tables(0).Select("belmemex_health_name='" & term.Replace("'", "''") & "'")

                        If health_row.Length > 0 Then
                            ' The message's gmt_last_updated serves as assessment, creation and
                            ' last-updated time. last_upd_db_id is inserted unquoted, and
                            ' rstat_type_code and lc_IsPending are fixed at 1 and 0.
                            sqlstmt_5 = query_tmp & "'" & new_health_level_UUID.ToString & "'" & "," & "'" & tmp_row.Item("asset_UUID").ToString & "'" & "," & "'" & tmp_row_3.Item("gmt_last_updated").ToString & "'" & "," & "'" & tmp_row_3.Item("gmt_last_updated").ToString & "'" & "," & "'" & tmp_row_3.Item("org_agent_site").ToString & "'" & "," & "'" & tmp_row_3.Item("agent_id").ToString & "'" & "," & "'" & health_row(0).Item("UUID").ToString & "'" & "," & "'" & tmp_row_3.Item("gmt_last_updated").ToString & "'" & "," & "'" & tmp_row_3.Item("last_upd_db_site").ToString & "'" & "," & tmp_row_3.Item("last_upd_db_id").ToString & "," & 1 & "," & 0 & ")"
                            ' The result is not checked, so the loop goes on to the next message
                            ' whether or not the insert succeeded.
                            ExecuteNonQuery(sqlstmt_5, log_string)
                        End If
                    Else
                        Dim ccv As String = ""
                    End If
                    data_held = data_held + 1
                Next
                row_ctr = row_ctr + 1

                Application.DoEvents()
            Next

            Application.DoEvents()


        Catch ex As Exception
            ' An exception ends the whole run; rows already inserted for earlier assets stay in
            ' the table.
            log_string &= ex.Message & Environment.NewLine
            ret_bool = False

        End Try

        Return ret_bool

    End Function

#End Region

#Region "OPP EVENT PARALLELIZE LOOP"

    ''' <summary>
    ''' Sets meas_event.test_type_id in three passes. First, characters 28–29 of gmt_event give the
    ''' type directly. Second, rows where those characters are '17' take their type from
    ''' BelmeMex_test_event matched by gmt_event. Third, gmt_events with several differing
    ''' test-event rows, or whose update deadlocked, are resolved per asset. Afterwards, meas_events
    ''' with no matching test event are deleted. The loops run one row at a time.
    ''' </summary>
    Public Function runMeasEventTestTypeCatchupCase_parallel_loop(Optional ByRef status_label As Label = Nothing, Optional site_status As String = "", Optional ByRef log_str As String = "") As Boolean
        Dim ds As New DataSet
        ' Every update in this routine writes this same fixed value into gmt_last_updated.
        Dim transaction_time As String = "2022-08-01T18:00:00.000000000"
        Dim sqlstmt As String = ""
        Dim ret_bool As Boolean = True
        Dim counter As Integer = 1
        Dim progress As Double
        Dim record_count As Integer
        Dim start As DateTime = DateTime.Now

        Dim meas_event_dup_list As New List(Of String)

        Try
            ' Progress lines are appended only when the caller passed a non-empty log, so an empty
            ' log stays empty.
            If log_str <> "" Then
                log_str &= "     - RUNNING Meas_Event Test Type Catchup" & Environment.NewLine
            End If

            '----- Count the test events
            ds = ExecuteSelectQuery("SELECT distinct test_type_id,gmt_event, belmemex_as_sect_id FROM BelmeMex_test_event order by gmt_event asc", "BelmeMex_test_event")
            record_count = ds.Tables(0).Rows.Count

            '------ Return True if no records are to be updated
            If record_count = 0 Then
                If Not status_label Is Nothing Then
                    status_label.Text = "Updating " & site_status & " NO MEAS_Events"
                    Application.DoEvents()
                End If

                Return True
            End If

            '----- Inital Update Meas Events first
            If IsNetworkMode Or IsUtilityMode Then
                If checkIfParentWantsToStopProcess() Then
                    _runningProcess = False
                    Return False
                End If
            End If

            updateDetailStatusLabel("Updating Inital Meas Event")
            Console.WriteLine("Updating " & "Inital Meas Event")

            ' T-SQL SUBSTRING is 1-based; a gmt_event whose 28th and 29th characters are "04" gets
            ' test_type_id 4. Rows whose characters are "17" are left for the loop below.
            Dim update_query As String = "update meas_event set test_type_id=CAST(SUBSTRING(gmt_event,28,2) as int), gmt_last_updated='" & transaction_time & "' where SUBSTRING(gmt_event,28,2) != '17'"
            If Not ExecuteNonQuery(update_query, sqlstmt) Then
                If log_str <> "" Then
                    log_str &= "  ERROR - " & sqlstmt & Environment.NewLine
                End If

                Return False
            End If

            '----- Count the test events of type 17
            ds = ExecuteSelectQuery("SELECT distinct test_type_id,gmt_event, belmemex_as_sect_id FROM BelmeMex_test_event where SUBSTRING(gmt_event,28,2) = '17' order by gmt_event asc", "BelmeMex_test_event")
            ' Only test events whose gmt_event has "17" at characters 28–29 are counted and
            ' processed here.
            record_count = ds.Tables(0).Rows.Count

            For Each tmp_row As DataRow In ds.Tables(0).Rows

                Dim feedback_3 As String = ""
                Dim sqlstmt_3 As String = ""
                Dim bool_3 As Boolean = True
                Dim meas_event_rows() As DataRow

                ' Example: counter 3 with record_count 8 gives 37.5 percent.
                progress = Math.Round(CDbl(counter / CDbl(record_count)) * 100, 2, MidpointRounding.AwayFromZero)
                updateDetailStatusLabel("Updating " & site_status & " Meas Event (" & counter.ToString("N0") & " of " & record_count.ToString("N0") & ")" & " Progress : " & progress & " % Complete")
                Console.WriteLine("Updating " & site_status & " Meas Event (" & counter & " of " & record_count & ")" & " Progress : " & progress & " % Complete")

                ' The query is DISTINCT over type, gmt_event and section, so more than one row for
                ' a gmt_event means differing types or sections share it; such events are deferred
                ' to the per-asset pass.
                meas_event_rows = ds.Tables(0).Select("gmt_event='" & tmp_row("gmt_event").ToString & "'")
                If meas_event_rows.Length > 1 Then
                    bool_3 = False

                    If Not meas_event_dup_list.Contains(tmp_row("gmt_event").ToString) Then
                        meas_event_dup_list.Add(tmp_row("gmt_event").ToString)
                    End If
                Else
                    ' A gmt_event already queued, for example after a deadlock on an earlier row,
                    ' is skipped here and handled in the per-asset pass.
                    If meas_event_dup_list.Contains(tmp_row("gmt_event").ToString) Then
                        bool_3 = False
                    End If
                End If

                '----- Update is there is no conflict in gmt_created
                If bool_3 Then
                    update_query = "update meas_event set test_type_id='" & tmp_row("test_type_id").ToString & "', gmt_last_updated='" & transaction_time & "' where gmt_event='" & tmp_row("gmt_event").ToString & "'"

                    ' Only a deadlock queues the gmt_event for retry. Other failures clear
                    ' _runningProcess but the loop continues with the next row.
                    If Not ExecuteNonQuery(update_query, feedback_3) Then
                        If feedback_3.ToLower.Contains("deadlocked") Then
                            If Not meas_event_dup_list.Contains(tmp_row("gmt_event").ToString) Then
                                meas_event_dup_list.Add(tmp_row("gmt_event").ToString)
                            End If
                        End If

                        _runningProcess = False
                    End If
                End If

                If IsNetworkMode Or IsUtilityMode Then
                    If checkIfParentWantsToStopProcess() Then
                        _runningProcess = False
                        Return False
                    End If
                End If

                counter = counter + 1
                Application.DoEvents()
            Next

            If IsNetworkMode Or IsUtilityMode Then
                If checkIfParentWantsToStopProcess() Then
                    _runningProcess = False
                    Return False
                End If
            End If

            ' Each deferred gmt_event is updated once per test-event row, limited to meas_events
            ' whose meas location belongs to that row's asset, so different assets can receive
            ' different types.
            For Each tmp_gmt_event As String In meas_event_dup_list
                Application.DoEvents()
                '#############################################################
                ds = New DataSet
                ds = ExecuteSelectQuery("select test_type_id,gmt_event, belmemex_as_sect_id,asset_uuid from BelmeMex_test_event where gmt_event='" & tmp_gmt_event & "'", "BelmeMex_test_event")

                For Each tmp_row As DataRow In ds.Tables(0).Rows
                    Application.DoEvents()
                    update_query = "update meas_event set test_type_id='" & tmp_row("test_type_id").ToString & "', gmt_last_updated='" & transaction_time & "' where gmt_event='" & tmp_row("gmt_event").ToString & "' and meas_event.meas_loc_UUID in (select meas_location.UUID from asset left join meas_location on asset.UUID=meas_location.asset_UUID where asset.uuid='" & tmp_row("asset_uuid").ToString & "')"

                    If Not ExecuteNonQuery(update_query, sqlstmt) Then
                        ' A failure here returns False at once, without adding an error line to
                        ' log_str.
                        Return False
                    End If

                    If IsNetworkMode Or IsUtilityMode Then
                        If checkIfParentWantsToStopProcess() Then
                            _runningProcess = False
                            Return False
                        End If
                    End If

                    Application.DoEvents()
                Next
                '#############################################################

                Application.DoEvents()
            Next

            sqlstmt = ""
            ' The delete runs only after both update passes have finished without returning early.
            If Not ExecuteNonQuery("delete from meas_event where gmt_event not in (select gmt_event from BelmeMex_test_event )", sqlstmt) Then
                Return False
            End If

            If log_str <> "" Then
                log_str &= "     - " & getTimeLapse(start) & Environment.NewLine
            End If
        Catch ex As Exception
            If log_str <> "" Then
                ' The inner exception's message is logged when there is one, otherwise the outer
                ' message.
                log_str &= "  ERROR - " & If(ex.InnerException IsNot Nothing, ex.InnerException.Message, ex.Message) & Environment.NewLine
            End If

            ret_bool = False
        Finally

        End Try

        Return ret_bool
    End Function
#End Region

#Region "Agent Data Value Parallel Loop"

    ''' <summary>
    ''' When belmemex_agent still has a data_value_old column, copies it into data_value for every
    ''' agent where it is not null, then sets data_value_old to null and stamps fixed update values.
    ''' The per-agent updates run concurrently with Parallel.ForEach, up to twice the processor
    ''' count at once.
    ''' </summary>
    Public Function runAgentDataValueCatchupCase_parallel_loop(Optional ByRef status_label As Label = Nothing, Optional site_status As String = "", Optional ByRef log_string As String = "") As Boolean
        Dim ds2 As New DataSet
        Dim ret_bool As Boolean = True
        Dim failed_count As Integer = 1
        Dim parent_log_string As String = log_string
        Dim transaction_time As String = "2023-09-20T00:00:00.000000000"
        Dim start As DateTime = DateTime.Now
        Dim record_failure As Boolean = False

        Try
            ' The condition 1=2 returns no rows, only the table's columns, which is enough to test
            ' whether data_value_old exists.
            Dim sqlstmt As String = "select * from belmemex_agent where 1=2"
            Dim dummy_str_1 As String = ""
            Dim dummy_str_2 As String = ""
            ds2 = ExecuteSelectQuery(sqlstmt, dummy_str_1, dummy_str_2)

            If log_string <> "" Then
                log_string &= "     - RUNNING Agent Data Value Catchup" & Environment.NewLine
            End If

            ' Without the column there is nothing to move, and the routine counts as successful.
            If Not ds2.Tables(0).Columns.Contains("data_value_old") Then
                If log_string <> "" Then
                    log_string &= "     - No data_value_old exists" & Environment.NewLine
                End If

                Return True
            End If

            sqlstmt = "select agent_id, data_value_old, data_value from belmemex_agent where data_value_old is not null"
            ds2 = ExecuteSelectQuery(sqlstmt, "belmemex_agent")
            Dim total_count As Integer = ds2.Tables(0).Rows.Count

            If ds2.Tables(0).Rows.Count = 0 Then
                If Not status_label Is Nothing Then
                    status_label.Text = "Updating Agent Data Value Catchup"
                    Application.DoEvents()
                End If
            End If

            '----- USE PARRELLEL TASKING
            Dim result = Parallel.ForEach(ds2.Tables(0).Select, New ParallelOptions() With {.MaxDegreeOfParallelism = Environment.ProcessorCount * 2},
                New Action(Of DataRow, ParallelLoopState)(
                    Sub(tmp_row, loopState)
                        ' Joins the first three characters of agent_id with ", "; an id of "ABC9"
                        ' gives "A, B, C". An id shorter than three characters makes Substring
                        ' throw, which surfaces from Parallel.ForEach as an exception handled by
                        ' the Catch below.
                        Dim agent_id_piece As String = tmp_row("agent_id").ToString.Substring(0, 1) & ", " & tmp_row("agent_id").ToString.Substring(1, 1) & ", " & tmp_row("agent_id").ToString.Substring(2, 1)
                        Dim status_3 As String = ""
                        Dim sqlstmt_3 As String = ""

                        sqlstmt_3 = "update belmemex_agent set data_value = data_value_old, data_value_old=null, gmt_last_updated='" & transaction_time & "', last_upd_db_site='000003F0066FD34F', last_upd_db_id='" & agent_id_piece & "' where agent_id = '" & tmp_row("agent_id").ToString & "'"

                        ' Every iteration builds its own statement and status string; a failed
                        ' update sets record_failure, which is checked after the loop.
                        If Not ExecuteNonQuery(sqlstmt_3, status_3) Then
                            failed_count = failed_count + 1
                            record_failure = True
                        End If
                    End Sub))

            If result.IsCompleted Then
                Dim tmp_str As String = ""
            End If

            If record_failure Then
                ' After any failed update, the table loaded above is passed to UpdateDatatable.
                UpdateDatatable(ds2.Tables(0))
            End If

            If log_string <> "" Then
                log_string &= "     - " & getTimeLapse(start) & Environment.NewLine
            End If

        Catch ex As Exception
            If log_string <> "" Then
                ' On an exception the log is reset to its value on entry plus the error line,
                ' which drops the "RUNNING" line added during this call.
                log_string = parent_log_string & "  ERROR - " & ex.Message & Environment.NewLine
            End If

            ret_bool = False

        End Try

        Return ret_bool
    End Function
#End Region

End Class 'clsDBUpdate
