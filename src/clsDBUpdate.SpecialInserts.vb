' Compares and merges dataset tables, writes text logs under the user's Documents folder, and
' applies version-specific insert templates read from an encoded XML file. runSpecialInsertCases
' picks the template table for one version and handles its rows in order: it runs SQL directly, or
' it loads empty schema tables into _specialCaseTemplates and then calls runAssetByAssetCase or
' runModelByModelCase once per selected site. runAssetByAssetCase reads those schema tables by
' name, so _specialCaseTemplates must be filled before it is called. In network or utility mode
' the long loops poll checkIfParentWantsToStopProcess, and a stop request clears _runningProcess
' and ends the run with False. createLog and isDBInfoSame stand on their own.
Imports System.IO
Imports System.Windows.Forms

Partial Public Class clsDBUpdate

    ''' <summary>
    ''' Returns True only when every local table after the "divider" table already exists in
    ''' net_db_info_dataset and every local row's first-column value is found there. It also merges
    ''' as it checks: missing tables are copied in and missing rows are appended, so the net dataset
    ''' is changed even when the result is False. Any exception also gives False.
    ''' </summary>
    Public Function isDBInfoSame(local_db_info_dataset As Data.DataSet, net_db_info_dataset As Data.DataSet) As Boolean
        Dim success As Boolean = True
        Try
            'go through each db and find the ones that
            'have a id that is not 0000 (not a network db)
            Dim divider_idx As Integer
            ' The table name is compared case-insensitively. If no table is named "divider", the
            ' loop finishes with divider_idx equal to Tables.Count, so the comparison loop below
            ' runs zero times and the result stays True.
            For divider_idx = 0 To local_db_info_dataset.Tables.Count - 1
                If local_db_info_dataset.Tables(divider_idx).TableName.ToLower = "divider" Then
                    ' Exit For skips the loop's own increment, so the index is moved here to start
                    ' just past the divider. For example, a divider at index 2 means tables 3
                    ' onward are compared.
                    divider_idx += 1
                    Exit For
                End If
            Next

            Dim mcc_search_result As Data.DataRow()
            For i = divider_idx To local_db_info_dataset.Tables.Count - 1
                Dim table_name As String = local_db_info_dataset.Tables(i).TableName
                'create the table if it doesnt already exist
                If Not net_db_info_dataset.Tables.Contains(table_name) Then
                    ' A DataTable can belong to only one DataSet, so a copy is added instead of
                    ' the local table itself.
                    net_db_info_dataset.Tables.Add(local_db_info_dataset.Tables(i).Copy)
                    success = False
                Else
                    'now need to determine if the enterprise data is the same
                    For row_idx = 0 To local_db_info_dataset.Tables(table_name).Rows.Count - 1
                        'get the primary key value from the net db info
                        Dim id_column As String = local_db_info_dataset.Tables(table_name).Columns(0).ColumnName
                        ' Column 0 is treated as the key. Its value is converted to String here,
                        ' so a null key raises an exception, which the Catch turns into a False
                        ' result.
                        Dim id_value As String = local_db_info_dataset.Tables(table_name).Rows(row_idx).Item(0)

                        'check to see if the primary key value is in the mcc database
                        mcc_search_result = net_db_info_dataset.Tables(table_name).Select(id_column + "='" + id_value.Replace("'", "''") + "'")
                        ' The filter compares the key as a quoted string and doubles any embedded
                        ' quotes. For example, key 12'A becomes id_col='12''A'. No match means the
                        ' row is missing from the net table.
                        If mcc_search_result.Length <= 0 Then
                            'the net db row with primary key value is not in
                            'the mcc database... enterprise data is different

                            Dim new_row As Data.DataRow = net_db_info_dataset.Tables(table_name).NewRow

                            ' Values are copied by column position, so the net table is expected
                            ' to have the same column order as the local table and at least as
                            ' many columns.
                            For col_idx = 0 To local_db_info_dataset.Tables(table_name).Columns.Count - 1
                                new_row(col_idx) = local_db_info_dataset.Tables(table_name).Rows(row_idx).Item(col_idx)
                            Next
                            net_db_info_dataset.Tables(table_name).Rows.Add(new_row)

                            ' The loop keeps going after the first difference, so every missing
                            ' row is merged in one pass.
                            success = False
                        End If
                    Next
                End If
            Next
        Catch ex As Exception
            ' The error is shown only in these two modes. Otherwise it is swallowed and only the
            ' False result reports it.
            If (IsMCEGoldMode Or IsUtilityMode) Then Debug.DisplayError(ex, "")
            success = False
        End Try
        Return success
    End Function


    ''' <summary>
    ''' Writes log_string to a file in a "log" folder under My Documents, creating the folder if
    ''' needed. With overwrite_file True any existing file is replaced; with False the text is
    ''' appended.
    ''' </summary>
    Public Sub createLog(log_string As String, log_name As String, Optional overwrite_file As Boolean = True)
        Try
            Dim log_folder_path As String = Environment.GetFolderPath(Environment.SpecialFolder.MyDocuments) + IO.Path.DirectorySeparatorChar + "log"
            ' An empty name is built from the server, the database and a sortable timestamp.
            ' Directory separators in the server name become dots, so a name such as host\instance
            ' does not create a subfolder.
            If log_name = "" Then log_name = "Server_" + _connectToken.Server.Replace(IO.Path.DirectorySeparatorChar, ".") + "...Database_" + _connectToken.Database + "..." + Now.ToString("s") + ".txt"
            ' The sortable "s" timestamp contains colons, which are not allowed in Windows file
            ' names. Supplied names are cleaned the same way.
            log_name = log_name.Replace(":", "-")
            Dim log_file_path As String = IO.Path.Combine(log_folder_path, log_name)
            If Not IO.Directory.Exists(log_folder_path) Then IO.Directory.CreateDirectory(log_folder_path)

            If overwrite_file = True Then
                If IO.File.Exists(log_file_path) Then IO.File.Delete(log_file_path)

            End If


            ' The append flag is the inverse of overwrite_file. True deletes the file above and
            ' then writes a fresh one; False appends to the existing file or creates it.
            Dim sw As StreamWriter = New StreamWriter(log_file_path, (overwrite_file = False))

            ' Add a line of text to the file
            sw.Write(log_string)
            sw.Close()

        Catch ex As Exception
            ' Failures are shown to the user and not rethrown, so callers never see a logging
            ' error.
            MessageBox.Show("Failed to create log - " + ex.Message)
        End Try
    End Sub


    ''' <summary>
    ''' Returns True when the file does not exist, when it has no table for the version, or when
    ''' every template row completes. Any failing row, failed site or stop request ends the run
    ''' early with False. log_string is both read and extended, and it only grows when the caller
    ''' passes a non-empty string.
    ''' </summary>
    Public Function runSpecialInsertCases(encoded_file_path As String, intended_insert_version As String, Optional ByRef status_label As System.Windows.Forms.Label = Nothing, Optional ByRef log_string As String = "") As Boolean
        Dim success As Boolean = True
        If IO.File.Exists(encoded_file_path) Then
            Dim insert_template_dataset As New DataSet
            Dim insert_template_table_name As String
            Dim row_index As Integer
            Dim is_rsl_gold As Boolean = False
            Try

                ' Each table in the decoded file holds the template rows for one version, named
                ' "version.<version>".
                insert_template_dataset = belmemex.util.General.getEncodedXMLFileWithUnknownEncoding(encoded_file_path)

                ' For example, intended_insert_version "5.2" selects the table "version.5.2".
                insert_template_table_name = "version." + intended_insert_version
                If insert_template_dataset.Tables.Contains(insert_template_table_name) Then
                    ' Logging is opt-in: an empty log_string stays empty through the whole run.
                    If log_string <> "" Then

                        log_string = log_string + "Running Special Insert - " + insert_template_table_name + Environment.NewLine
                    End If
                    ' Rows run in table order. Each row needs an "action" column, plus "interface"
                    ' and "table_name", or "sql_command" and an optional "text_display", depending
                    ' on that action.
                    For row_index = 0 To insert_template_dataset.Tables(insert_template_table_name).Rows.Count - 1
                        Try
                            Dim insert_template_details_row As DataRow = insert_template_dataset.Tables(insert_template_table_name).Rows(row_index)
                            'get the special case templates

                            'need to change the template for each site an update the assets with the new changes
                            Dim site_info_ds As DataSet = getTableQuery("site", "")


                            ' The site list is re-queried for every template row. A site is kept
                            ' only if its site_code and st_db_site both differ from
                            ' _BELMEMEX_SITE, its st_db_id is non-zero and its st_type_code is not
                            ' 1; one further fixed site code is also excluded.
                            Dim site_info_to_update As DataRow() = site_info_ds.Tables("site").Select("(site_code <> '0000000000000000' and site_code <> '" + _BELMEMEX_SITE + "') and (st_db_site <> '" + _BELMEMEX_SITE + "' and st_db_id <> 0 and st_type_code <> 1)")

                            If log_string <> "" Then log_string = log_string & "   " & row_index.ToString & " - " & insert_template_details_row("action") & Environment.NewLine
                            ' Any unrecognized action falls into Case Else, does nothing and still
                            ' counts as a completed row.
                            Select Case insert_template_details_row("action").ToString
                                Case "asset_by_asset"
                                    If site_info_to_update.Length > 0 Then
                                        ' The site counter is 1-based and used only for the status
                                        ' text.
                                        Dim current_site_idx As Integer = 1

                                        'get the interface name and the table name
                                        Dim interface_name_array As String() = insert_template_details_row("interface").ToString.Split(",")
                                        ' "interface" and "table_name" are parallel
                                        ' comma-separated lists. For example, "a,b" with "t1,t2"
                                        ' pairs interface a with table t1. The loop runs over the
                                        ' interface count, so table_name needs at least as many
                                        ' entries.
                                        Dim table_name_array As String() = insert_template_details_row("table_name").ToString.Split(",")

                                        'get the empty table from the ref_belmemex_ts_setup table
                                        _specialCaseTemplates = New DataSet
                                        Dim temp_dataset1 As New DataSet
                                        For j As Integer = 0 To interface_name_array.Length - 1
                                            ' "where 1=0" returns no rows, so only each table's
                                            ' schema is fetched. _specialCaseTemplates is rebuilt
                                            ' for every template row, and a table name repeated in
                                            ' the list would make Tables.Add throw, ending the run
                                            ' with False.
                                            temp_dataset1 = getTableQuery(table_name_array(j), "where 1=0")
                                            _specialCaseTemplates.Tables.Add(temp_dataset1.Tables(0).Copy)
                                        Next
                                        For Each site_row In site_info_to_update
                                            Dim site_code As String = site_row("site_code")
                                            ' For example, the second of five sites gives " Site (
                                            ' 2 of 5 ) ; ", which is passed on as the prefix for
                                            ' the per-asset status text.
                                            Dim site_status As String = " Site ( " + current_site_idx.ToString + " of " + site_info_to_update.Length.ToString + " ) ; "

                                            ' A failure on any one site stops the remaining sites
                                            ' and template rows, and the function returns False
                                            ' through finished.
                                            If runAssetByAssetCase(interface_name_array, site_code, table_name_array, status_label:=status_label, site_status:=site_status) = False Then
                                                success = False
                                                GoTo finished
                                            End If
                                            ' In network or utility mode the parent is polled
                                            ' after each site. A stop request clears
                                            ' _runningProcess and returns False.
                                            If IsNetworkMode Or IsUtilityMode Then
                                                If checkIfParentWantsToStopProcess() Then
                                                    _runningProcess = False
                                                    GoTo finished
                                                End If
                                            End If
                                            ' Lets pending window messages run so the status label
                                            ' repaints and the form stays responsive during long
                                            ' runs.
                                            Application.DoEvents()

                                            current_site_idx += 1
                                        Next


                                    End If
                                ' Loads the schema tables the same way as asset_by_asset but hands
                                ' each site to runModelByModelCase. Here the stop check comes
                                ' after the counter update.
                                Case "model_by_model"

                                    If site_info_to_update.Length > 0 Then
                                        Dim current_site_idx As Integer = 1

                                        'get the interface name and the table name
                                        Dim interface_name_array As String() = insert_template_details_row("interface").ToString.Split(",")
                                        Dim table_name_array As String() = insert_template_details_row("table_name").ToString.Split(",")

                                        'get the empty table from the ref_belmemex_ts_setup table
                                        _specialCaseTemplates = New DataSet
                                        Dim temp_dataset1 As New DataSet

                                        'get the empty tables so that empty tables can be used to import data into the db
                                        For j As Integer = 0 To interface_name_array.Length - 1
                                            temp_dataset1 = getTableQuery(table_name_array(j), "where 1=0")
                                            _specialCaseTemplates.Tables.Add(temp_dataset1.Tables(0).Copy)
                                        Next
                                        For Each site_row In site_info_to_update
                                            Dim site_status As String = " Site ( " + current_site_idx.ToString + " of " + site_info_to_update.Length.ToString + " ) ; "
                                            If runModelByModelCase(interface_name_array, table_name_array, site_row("site_code"), status_label, site_status) = False Then
                                                success = False
                                                GoTo finished
                                            End If

                                            Application.DoEvents()
                                            current_site_idx += 1
                                            If IsNetworkMode Or IsUtilityMode Then
                                                If checkIfParentWantsToStopProcess() Then
                                                    _runningProcess = False
                                                    GoTo finished
                                                End If
                                            End If
                                        Next


                                    End If
                                Case "sql_command"
                                    'need to execute a non query sql command
                                    Dim sql_command As String = insert_template_details_row("sql_command").ToString
                                    ' Template SQL is stored XML-escaped, so only the less-than
                                    ' and greater-than entities are turned back. For example, "qty
                                    ' &lt; 5" becomes "qty < 5".
                                    sql_command = sql_command.Replace("&lt;", "<").Replace("&gt;", ">")

                                    ' text_display is an optional column. When it is present and
                                    ' non-empty, its text is shown through updateDetailStatusLabel
                                    ' before the command runs.
                                    If insert_template_dataset.Tables(insert_template_table_name).Columns.Contains("text_display") Then

                                        If Not insert_template_details_row("text_display").ToString Is DBNull.Value Then

                                            If insert_template_details_row("text_display").ToString.Length > 0 Then updateDetailStatusLabel(insert_template_details_row("text_display").ToString)
                                        End If

                                    End If
                                    ' A failed command becomes an exception so that the outer
                                    ' handler ends the whole run with False.
                                    If ExecuteNonQuery(sql_command, log_string) = False Then
                                        Throw New Exception("ERROR - QUERY FAILED")
                                    End If
                                    Application.DoEvents()
                                Case Else
                            End Select

                        Catch ex As Exception
                            ' The error message is added to the log before rethrowing. The outer
                            ' Catch then sets False and skips the remaining template rows.
                            If log_string <> "" Then log_string = log_string + "   - " + ex.Message + Environment.NewLine
                            Throw ex
                        End Try

                        ' success is reset after each completed row. Failures leave through an
                        ' exception or GoTo, so reaching the end with True means every row ran.
                        success = True
                    Next
                End If
            Catch ex As Exception
                success = False

            End Try
        End If

        ' The normal path returns here. The label below is reached only by the GoTo jumps after a
        ' failed site or a stop request.
        Return success
finished:
        Return False
    End Function

    ''' <summary>
    ''' interface_name and db_table_to_edit are parallel arrays. The interface name picks the query,
    ''' and the table name picks the schema table in _specialCaseTemplates that receives the rows.
    ''' site_status is put in front of every status message.
    ''' </summary>
    Public Function runAssetByAssetCase(interface_name() As String, site_code As String, db_table_to_edit() As String, Optional ByRef status_label As System.Windows.Forms.Label = Nothing, Optional site_status As String = "") As Boolean
        Dim assets_ds As New DataSet
        Dim tr_section_type_ds As New DataSet
        Dim new_dataset As DataSet
        Dim new_table As DataTable
        Dim new_row As DataRow
        Dim column_name As String
        Dim success As Boolean = True
        ' The asset counter is 1-based so that the progress text and percentage count the asset
        ' being worked on.
        Dim asset_counter As Integer = 1

        ' For each asset at the site and each interface, builds the rows missing from the matching
        ' table and inserts them. _specialCaseTemplates must already hold an empty table under
        ' each name in db_table_to_edit. The result is False when any asset's insert fails, on an
        ' exception, or on a stop request.
        Dim dummy_asset_order As Integer = -1
        Try
            'get the assets
            Dim sql_command As String = "select * from asset where asset_org_site='" & Replace(site_code, "'", "''") & "'"
            ' site_code is quote-doubled before being embedded in the query, as are the asset
            ' values used in the later queries.
            assets_ds = ExecuteSelectQuery(sql_command, "asset", "")
            Dim total_assets As Integer = assets_ds.Tables(0).Rows.Count

            ' With no assets only the label is updated. The asset loop then runs zero times and
            ' the result is True.
            If assets_ds.Tables(0).Rows.Count = 0 Then
                If Not status_label Is Nothing Then
                    status_label.Text = "Updating " + site_status + " NO ASSETS"
                    Application.DoEvents()
                    'need to see which interfaces are associated with the asset stucture
                    'just linear segments
                    'just meas locations
                    'just the nameplate speed
                    'just the nameplate number data
                End If
            End If

            For Each asset_row As DataRow In assets_ds.Tables(0).Rows
                Dim ID_TS_NC As String
                Dim test_type As Integer
                ' The percentage is rounded by CInt, which uses banker's rounding. For example,
                ' asset 3 of 8 gives 37.5, which becomes 38. total_assets cannot be zero inside
                ' this loop.
                Dim progress_value As Integer = CInt(((asset_counter) / total_assets) * 100)

                If IsNetworkMode Or IsUtilityMode Then
                    If checkIfParentWantsToStopProcess() Then
                        _runningProcess = False
                        GoTo finished
                    End If
                End If
                'get all the therms to put it into the ts_asset_num_data table
                If asset_row("as_type_code") = "509" Or asset_row("as_type_code") = "483" Then
                    ' Asset types 509 and 483 restrict the test-setup query to ts_nc_id 27 with
                    ' test type 22. All other types use five ts_nc_ids with test type 12. ID_TS_NC
                    ' is appended as an extra filter on the setup rows.
                    ID_TS_NC = " and ref_BelmeMex_ts_setup.ts_nc_id='27'"
                    test_type = 22

                Else
                    ID_TS_NC = " and (ref_BelmeMex_ts_setup.ts_nc_id='7' or ref_BelmeMex_ts_setup.ts_nc_id='26' or ref_BelmeMex_ts_setup.ts_nc_id='8' or ref_BelmeMex_ts_setup.ts_nc_id='12' or ref_BelmeMex_ts_setup.ts_nc_id='21') "
                    test_type = 12

                End If
                Dim section_type_ds As New DataSet
                ' Declared inside the asset loop and starting at -1, so the first nameplate
                ' interface for each asset always rebuilds its query.
                Dim belmemex_as_type_id_temp As Integer = -1
                Dim asset_id_value As String = asset_row("asset_id").ToString.Replace("'", "''")
                Dim asset_org_site_value As String = asset_row("asset_org_site").ToString.Replace("'", "''")


                'get the section type for the asset
                sql_command = " select ref_BelmeMex_as_sect_type.belmemex_as_sect_id,ref_BelmeMex_as_sect_type.belmemex_as_type_id " _
                & " from asset " _
                & " left join ref_BelmeMex_asset_type on ref_BelmeMex_asset_type.as_type_code= asset.as_type_code " _
                & " left join ref_BelmeMex_as_sect_type on ref_BelmeMex_as_sect_type.belmemex_as_type_id=ref_BelmeMex_asset_type.belmemex_as_type_id " _
                & " where asset_org_site='" & asset_org_site_value & "' and asset_id='" & asset_id_value & "'"

                ' The left joins start from the asset itself, so an existing asset yields at least
                ' one row even without section mappings. The nameplate case relies on this when it
                ' reads Rows(0).
                section_type_ds = ExecuteSelectQuery(sql_command, "sectionIDs", "")


                'need to add the data into the ts_asset_num_data rows
                For table_name_idx = 0 To interface_name.Length - 1
                    If IsNetworkMode Or IsUtilityMode Then
                        If checkIfParentWantsToStopProcess() Then
                            _runningProcess = False
                            GoTo finished
                        End If
                    End If

                    'need to check if there are section types or meas locations associated with the asset

                    Dim belmemex_as_sect_id_where_string As String = " "
                    'need to convert the pda_as_type_id to the belmemex_as_sect_id
                    Dim new_dataset1 As DataTable = _specialCaseTemplates.Tables(db_table_to_edit(table_name_idx))

                    ' new_dataset.Tables(0) has the target table's schema and collects the rows
                    ' built for this interface. It is inserted, then cleared, at the end of each
                    ' interface pass.
                    new_dataset = General.copyTableToNewDataset(new_dataset1, "NewDataSet")
                    If Not status_label Is Nothing Then
                        ' For example: "Updating  Site ( 2 of 5 ) ;  Asset (3 of 8) ; Sequence[1
                        ' of 3] ; Progress : 38 % Complete".
                        status_label.Text = "Updating " + site_status + " Asset (" + asset_counter.ToString("N0") + " of " + total_assets.ToString("N0") + ") ; Sequence[" + (table_name_idx + 1).ToString("N0") + " of " + interface_name.Length.ToString("N0") + "] ; Progress : " + progress_value.ToString + " % Complete"
                        Application.DoEvents()
                    End If
                    Select Case interface_name(table_name_idx)
                        ' The query selects each setup ts_id for the asset's test type, or test
                        ' type 13, and its section ids that the asset does not yet have in
                        ' ts_asset_num_data. data_value is taken from the asset's existing
                        ' test-type-13 row with the same ts_nc_id, or '1' when there is none.
                        Case "ts_asset_num_data_catch_up_012"
                            ' ORs the section ids together. For example, ids 4 and 9 give
                            ' "...belmemex_as_sect_id=4  or  ...belmemex_as_sect_id=9".
                            For i = 0 To section_type_ds.Tables(0).Rows.Count - 1
                                belmemex_as_sect_id_where_string = belmemex_as_sect_id_where_string & " ref_BelmeMex_ts_setup.belmemex_as_sect_id=" & section_type_ds.Tables(0).Rows(i)("belmemex_as_sect_id") & " "
                                If i < section_type_ds.Tables(0).Rows.Count - 1 Then belmemex_as_sect_id_where_string = belmemex_as_sect_id_where_string + " or "
                            Next

                            'need to create a new sql command and copy the rows from the belmemex_table to the new table
                            sql_command = "select distinct(ref_BelmeMex_ts_setup.ts_id),isnull(temp.data_value,'1') as data_value from ref_BelmeMex_ts_setup left join(select data_value,ts_nc_id from ts_asset_num_data join ref_BelmeMex_ts_setup on ref_BelmeMex_ts_setup.ts_id=ts_asset_num_data.ts_id where asset_id='" & asset_id_value & "' " & ID_TS_NC & "and test_type_id='13') as temp on temp.ts_nc_id=ref_BelmeMex_ts_setup.ts_nc_id " &
                           "where (ref_BelmeMex_ts_setup.test_type_id='" & test_type & "' or ref_BelmeMex_ts_setup.test_type_id='13') and ref_BelmeMex_ts_setup.ts_id not in " &
                           "(select ts_id from ts_asset_num_data where asset_id='" & asset_id_value & "') and " &
                           "( " & belmemex_as_sect_id_where_string & " ) " & ID_TS_NC

                        ' Selects the measurement locations mapped to the asset's section ids and
                        ' test type that are not yet in meas_location for this asset, tagging each
                        ' with segment_or_asset 'A'.
                        Case "meas_location_catch_up_012"
                            '  need to get all of the belmemex_mlocs that are mapped to the actual asset type!
                            For i = 0 To section_type_ds.Tables(0).Rows.Count - 1
                                belmemex_as_sect_id_where_string = belmemex_as_sect_id_where_string & " ref_BelmeMex_test_mloc.belmemex_as_sect_id=" & section_type_ds.Tables(0).Rows(i)("belmemex_as_sect_id") & " "
                                If i < section_type_ds.Tables(0).Rows.Count - 1 Then belmemex_as_sect_id_where_string = belmemex_as_sect_id_where_string + " or "
                            Next
                            'need to create a new sql command and copy the rows from the belmemex_table to the new table
                            sql_command = "select *,'A' as 'segment_or_asset' from ref_BelmeMex_test_mloc left join ref_belmemex_meas_loc on ref_BelmeMex_test_mloc.belmemex_mloc_id=ref_belmemex_meas_loc.belmemex_mloc_id where (" & belmemex_as_sect_id_where_string & ") and test_type_id='" & test_type & "' and ref_BelmeMex_test_mloc.belmemex_mloc_id not in ( select lc_belmemex_mloc_id as belmemex_mloc_id from meas_location where asset_org_site='" & asset_org_site_value & "' and asset_id='" & asset_id_value & "')"

                            'then need to find which ones are already in the meas_location table!
                        Case "nameplate_speed_catch_up_012"

                            ' The nameplate case uses the asset type id from the first section
                            ' row.
                            If belmemex_as_type_id_temp <> section_type_ds.Tables(0).Rows(0)("belmemex_as_type_id") Then
                                belmemex_as_type_id_temp = section_type_ds.Tables(0).Rows(0)("belmemex_as_type_id")
                                sql_command = "select * from ref_BelmeMex_asset_NP_num_props where belmemex_as_type_id=" & section_type_ds.Tables(0).Rows(0)("belmemex_as_type_id") & " and an_type_code not in " &
                            "(select an_type_code from asset_num_data where asset_id='" & asset_id_value & "')"

                                Dim new_table_dataset As DataSet = ExecuteSelectQuery(sql_command, "ref_BelmeMex_asset_NP_num_props", "")

                                ' The asset's an_type_code 123 row is fetched only when some
                                ' nameplate properties are missing. Extra columns carry
                                ' _BELMEMEX_SITE, 0 and 16, which are renamed below so the copied
                                ' row is stored as type 16. When nothing is missing, sql_command
                                ' still holds the properties query, which returns no rows again,
                                ' so nothing is inserted.
                                If new_table_dataset.Tables(0).Rows.Count > 0 Then
                                    'need to get the record from the asset_num_data and update with the spec speed value
                                    sql_command = "select *,'" & Replace(_BELMEMEX_SITE, "'", "''") & "' as 'an_db_site_temp', '0' as 'an_db_id_temp', '16' as 'an_type_code_nps'  from asset_num_data where asset_id='" & asset_id_value & "' and an_type_code='123'"
                                End If
                            End If
                        Case Else
                    End Select

                    ' Runs whichever query the Select Case above left in sql_command.
                    Dim new_table_dataset1 As DataSet = ExecuteSelectQuery(sql_command, "", "")

                    'if ts data
                    '    then need to change the where clause!
                    new_table = new_table_dataset1.Tables(0)

                    Select Case interface_name(table_name_idx)
                        Case "ts_asset_num_data_catch_up_012"
                            '   need to get rid of the duplicates 

                            'start by creating a new table
                            Dim duplicate_test_row_numbers As New ArrayList
                            Try
                                'get the duplicate tests and remove them from the table
                                'get the next duplicate row
                                Dim search_result As DataRow()
                                ' DISTINCT applies to the ts_id and data_value pair, so one ts_id
                                ' can appear twice with different values. Every row whose ts_id
                                ' first appears earlier in the table is marked. For example,
                                ' ts_ids 5, 7, 5 mark index 2.
                                For table_idx = 0 To new_table_dataset1.Tables(0).Rows.Count - 1
                                    search_result = new_table_dataset1.Tables(0).Select("ts_id=" & new_table_dataset1.Tables(0).Rows(table_idx).Item("ts_id"))
                                    If search_result.Length > 1 AndAlso search_result(0) IsNot new_table_dataset1.Tables(0).Rows(table_idx) Then
                                        duplicate_test_row_numbers.Add(table_idx)
                                    End If
                                Next

                                If duplicate_test_row_numbers.Count > 0 Then
                                    ' Rows are removed from the highest index down so the indices
                                    ' still waiting to be removed stay valid. Any error during
                                    ' de-duplication is ignored, and the table is used as it is.
                                    For idx = duplicate_test_row_numbers.Count - 1 To 0 Step -1
                                        new_table_dataset1.Tables(0).Rows.RemoveAt(duplicate_test_row_numbers(idx))
                                    Next
                                End If
                            Catch dup_ex As Exception

                            End Try
                        Case Else
                    End Select
                    'need to change the col names for 
                    If new_table.Columns.Contains("an_type_code_nps") Then
                        If new_table.Columns.Contains("an_type_code") Then
                            new_table.Columns.Remove("an_type_code")
                            new_table.Columns("an_type_code_nps").ColumnName = "an_type_code"
                        End If
                        If new_table.Columns.Contains("an_db_site_temp") Then
                            new_table.Columns.Remove("an_db_site")
                            new_table.Columns("an_db_site_temp").ColumnName = "an_db_site"
                        End If
                        If new_table.Columns.Contains("an_db_id_temp") Then
                            new_table.Columns.Remove("an_db_id")
                            new_table.Columns("an_db_id_temp").ColumnName = "an_db_id"
                        End If
                    End If

                    'need to create row for each
                    For i = 0 To new_table.Rows.Count - 1

                        ' Stop requests are polled at every level of the nested loops, down to
                        ' each column, so a stop takes effect quickly even on large sites.
                        If IsNetworkMode Or IsUtilityMode Then
                            If checkIfParentWantsToStopProcess() Then
                                _runningProcess = False
                                GoTo finished
                            End If
                        End If
                        ' The new row follows the target table's schema. Columns that none of the
                        ' rules below match keep their defaults.
                        new_row = new_dataset.Tables(0).NewRow

                        Dim col_idx As Integer
                        ' Each column is filled by name: first from the query result, then from
                        ' the asset row (except user_tag_ident), then from the special cases
                        ' below.
                        For col_idx = 0 To new_dataset.Tables(0).Columns.Count - 1
                            If IsNetworkMode Or IsUtilityMode Then

                                If checkIfParentWantsToStopProcess() Then
                                    _runningProcess = False
                                    GoTo finished
                                End If
                            End If
                            column_name = new_dataset.Tables(0).Columns(col_idx).ColumnName
                            'get the column name and look for the column value in the new table
                            If new_table.Columns.Contains(column_name) Then
                                new_row(column_name) = new_table.Rows(i)(column_name)
                            Else
                                'if the column is in the asset_table then replace with the value in the current asset table row
                                If assets_ds.Tables(0).Columns.Contains(column_name) And column_name <> "user_tag_ident" Then
                                    'need to get the val from the assets_ds
                                    new_row(column_name) = asset_row(column_name)
                                Else
                                    Select Case column_name
                                        Case "meas_loc_site"
                                            new_row(column_name) = site_code

                                        Case "segment_or_asset"
                                            new_row(column_name) = "A"
                                        Case "user_tag_ident"
                                            ' user_tag_ident is kept out of the asset-row rule so
                                            ' that a measurement location is labeled with its
                                            ' belmemex_ml_name rather than the asset's tag.
                                            new_row(column_name) = new_table.Rows(i)("belmemex_ml_name")

                                        Case "lc_belmemex_mloc_id"
                                            new_row(column_name) = new_table.Rows(i)("belmemex_mloc_id")
                                        Case "lc_belmemex_as_sect_id"
                                            new_row(column_name) = new_table.Rows(i)("belmemex_as_sect_id")
                                        Case "meas_loc_id"
                                            ' -1 means not loaded yet. The first meas_loc_id
                                            ' needed reads the current max once, and later ids are
                                            ' counted up in memory for every asset in this call.
                                            ' Example: max 500 gives 501, then 502. An empty
                                            ' meas_location table returns a null max, which is
                                            ' counted as 0.
                                            If dummy_asset_order = -1 Then
                                                Dim max_asset_order_ds As New DataSet
                                                sql_command = "select max(meas_loc_id) from meas_location"
                                                max_asset_order_ds = ExecuteSelectQuery(sql_command, "meas_location", "")
                                                If IsDBNull(max_asset_order_ds.Tables(0).Rows(0)(0)) Then
                                                    dummy_asset_order = 0
                                                Else
                                                    dummy_asset_order = max_asset_order_ds.Tables(0).Rows(0)(0)
                                                End If

                                            End If

                                            dummy_asset_order = dummy_asset_order + 1

                                            new_row(column_name) = dummy_asset_order
                                        Case Else
                                    End Select

                                End If

                            End If


                            If IsNetworkMode Or IsUtilityMode Then
                                If checkIfParentWantsToStopProcess() Then
                                    _runningProcess = False
                                    GoTo finished
                                End If
                            End If
                            Application.DoEvents()
                        Next
                        If IsNetworkMode Or IsUtilityMode Then

                            If checkIfParentWantsToStopProcess() Then
                                _runningProcess = False
                                GoTo finished
                            End If
                        End If
                        Application.DoEvents()

                        'need to insert into the db
                        new_dataset.Tables(0).Rows.Add(new_row)


                    Next

                    'insert the rows into the db
                    If new_dataset.Tables(0).Rows.Count > 0 Then
                        'need to insert the new rows into the ts_asset_num_data
                        If InsertDatatable(new_dataset.Tables(0), Nothing, "") = False Then
                            ' A failed insert marks the result False and leaves only the interface
                            ' loop. Later assets are still processed, but the result stays False.
                            success = False
                            Exit For

                        End If
                    End If
                    'end of current loop
                    new_dataset.Tables(0).Clear()
                    Application.DoEvents()
                    If IsNetworkMode Or IsUtilityMode Then
                        If checkIfParentWantsToStopProcess() Then
                            _runningProcess = False
                            GoTo finished
                        End If
                    End If
                Next
                ' The counter advances only after every interface for the asset has been
                ' processed.
                asset_counter += 1
                Application.DoEvents()
                If IsNetworkMode Or IsUtilityMode Then
                    If checkIfParentWantsToStopProcess() Then
                        _runningProcess = False
                        GoTo finished
                    End If
                End If
            Next
        Catch ex As Exception
            success = False
        End Try
        Return success
' Reached only through the GoTo jumps taken on a stop request, so a stopped run always reports
' False.
finished:
        Return False
    End Function

End Class
