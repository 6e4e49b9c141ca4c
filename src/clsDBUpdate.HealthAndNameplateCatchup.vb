' Runs one-off data catch-up passes against the asset database, each as a public method on
' clsDBUpdate. One pass rewrites watchlist XML from severity ranks to health levels. Another
' appends global alert/alarm rows to DC motor and generator assets. Others copy speed values, fill
' missing segment type ids, and send per-asset nameplate, test-setup and synchronous-generator
' work to parallel worker objects. Every method reads rows with ExecuteSelectQuery and writes back
' through UpdateDatatable or ExecuteNonQuery. Log text is appended to the ByRef log_string only
' when it arrives non-empty, and the methods return True unless a save fails, an exception is
' caught, or the run stops early.
Imports System.Xml
Imports ICSharpCode.SharpZipLib.Zip
Imports ICSharpCode.SharpZipLib.Core
Imports ICSharpCode.SharpZipLib.GZip

Partial Public Class clsDBUpdate

    Public Function runWatchlistHealthLevelCatchupCase(Optional ByRef status_label As System.Windows.Forms.Label = Nothing, Optional ByRef log_string As String = "") As Boolean
        Dim temp_bln As Boolean = True
        Dim temp_dst As DataSet
        Dim info_dst As DataSet
        Dim temp_xmldoc As New XmlDocument
        Dim temp_asset_dst As DataSet
        Dim temp_asset_dat_rows() As DataRow
        Dim asset_level_dst As DataSet
        ' One-based position of the current watchlist, used only for the progress text.
        Dim row_start As Integer
        row_start = 1

        Try
            ' Lists every watchlist. Each one is then reloaded on its own by id, so that its
            ' stored XML can be edited and saved back.
            temp_dst = getWatchListList()

            ' Log lines are only appended when the caller passes a non-empty log, so an empty log
            ' stays empty for the whole run.
            If log_string <> "" Then
                log_string = log_string & "RUNNING Watchlist Health Catchup" & Environment.NewLine
            End If

            For Each row As DataRow In temp_dst.Tables(0).Rows

                '!=== Start Update Status
                If status_label IsNot Nothing Then
                    Dim percentage As Integer
                    ' `/` is floating-point division, and the result is rounded when it is stored
                    ' in an Integer. For example, row 2 of 3 gives 66.67, which becomes 67.
                    percentage = ((row_start / temp_dst.Tables(0).Rows.Count) * 100)
                    status_label.Text = "Updating Watchlist (" & row_start.ToString("N0") & " of " & temp_dst.Tables(0).Rows.Count.ToString("N0") & ") Progress : " & percentage & " % Complete"
                    ' Pumps the message loop so the label repaints and the form stays responsive
                    ' during this long synchronous loop.
                    Application.DoEvents()
                End If
                '!=== End Update Status

                info_dst = New DataSet
                temp_asset_dst = New DataSet

                ' The first row's data_value holds the watchlist's asset list as an XML string. A
                ' watchlist with no rows throws here, which ends the whole run through the Catch.
                info_dst = getWatchList(row("watch_list_id"))
                temp_xmldoc.LoadXml(info_dst.Tables(0).Rows(0)("data_value"))

                ' Parses the XML into a DataSet, so its first table holds one row per watched
                ' asset, with asset_UUID and the rank columns.
                temp_asset_dst.ReadXml(New XmlTextReader(temp_xmldoc.InnerXml, XmlNodeType.Document, Nothing))

                If temp_asset_dst.Tables.Count > 0 Then
                    ' Only watchlists that still carry the old lc_severity_rank column are
                    ' converted. Once the column has been renamed and saved, a rerun skips that
                    ' watchlist.
                    If temp_asset_dst.Tables(0).Columns.Contains("lc_severity_rank") Then

                        temp_asset_dst.Tables(0).Columns("lc_severity_rank").ColumnName = "lc_health_level_id"

                        If temp_asset_dst.Tables(0).Rows.Count > 0 Then
                            ' Builds one OR chain, so all current levels come back in a single
                            ' query, with quotes doubled. For UUIDs a and b the filter becomes
                            ' ((asset_UUID='a') or (asset_UUID='b')).
                            Dim mystr As String = "select lc_health_level_id,asset_UUID from asset where ("
                            For i As Integer = 0 To temp_asset_dst.Tables(0).Rows.Count - 1
                                mystr &= "(asset_UUID='" & temp_asset_dst.Tables(0).Rows(i)("asset_UUID").ToString.Replace("'", "''") & "')"
                                If i < temp_asset_dst.Tables(0).Rows.Count - 1 Then
                                    mystr &= " or "
                                End If
                            Next
                            mystr &= ")"
                            asset_level_dst = New DataSet
                            asset_level_dst = ExecuteSelectQuery(mystr, "", "")
                            For i As Integer = temp_asset_dst.Tables(0).Rows.Count - 1 To 0 Step -1
                                ' Matches the in-memory result by UUID. When an asset is found,
                                ' its live lc_health_level_id replaces the old rank value.
                                temp_asset_dat_rows = asset_level_dst.Tables(0).Select("asset_UUID='" & temp_asset_dst.Tables(0).Rows(i)("asset_UUID").ToString & "'")
                                If temp_asset_dat_rows.Length > 0 Then
                                    temp_asset_dst.Tables(0).Rows(i)("lc_health_level_id") = temp_asset_dat_rows(0)("lc_health_level_id").ToString
                                Else
                                    '=== level not on network.  reassign value
                                    Dim tempint As Integer = 0
                                    ' Assets missing from the database keep a converted rank:
                                    ' -1→0, 0→5, 1→4, 5→3, 10→2. Any other value, and a null,
                                    ' falls through to 0. For example, a stored rank of 5 becomes
                                    ' health level 3.
                                    Select Case temp_asset_dst.Tables(0).Rows(i)("lc_health_level_id").ToString
                                        Case "-1"
                                            tempint = 0
                                        Case "0"
                                            tempint = 5
                                        Case "1"
                                            tempint = 4
                                        Case "5"
                                            tempint = 3
                                        Case "10"
                                            tempint = 2
                                    End Select
                                    temp_asset_dst.Tables(0).Rows(i)("lc_health_level_id") = tempint
                                End If
                            Next

                            ' The timestamp column is renamed along with the rank column. This
                            ' happens only when the watchlist has rows, so both columns leave the
                            ' XML under their new names.
                            If temp_asset_dst.Tables(0).Columns.Contains("lc_gmt_last_sev_rank_chg") Then
                                temp_asset_dst.Tables(0).Columns("lc_gmt_last_sev_rank_chg").ColumnName = "lc_gmt_last_health_level_chg"
                            End If

                            ' Writes the edited DataSet back into the fetched row as XML. The
                            ' string then goes through convertStrColToAscii, the same step the
                            ' other catch-ups take on data_value before UpdateDatatable.
                            info_dst.Tables(0).Rows(0)("data_value") = temp_asset_dst.GetXml
                            convertStrColToAscii(info_dst.Tables(0), "data_value")


                            ' A failed save leaves the loop and skips the remaining watchlists.
                            ' The function then returns False.
                            If UpdateDatatable(info_dst.Tables(0), Nothing, "") = False Then
                                temp_bln = False
                                Exit For
                            End If

                            ' Stop requests are checked after each save and again at the end of
                            ' each row. Exit Function returns the function's default False, not
                            ' temp_bln, and watchlists already saved stay saved.
                            If IsNetworkMode Or IsUtilityMode Then
                                If checkIfParentWantsToStopProcess() Then
                                    _runningProcess = False
                                    Exit Function
                                End If
                            End If

                        End If


                    End If

                End If
                If IsNetworkMode Or IsUtilityMode Then
                    If checkIfParentWantsToStopProcess() Then
                        _runningProcess = False
                        Exit Function
                    End If
                End If
                row_start = row_start + 1


            Next

        Catch ex As Exception
            ' The error text goes into the log only when logging is on. Any exception, including a
            ' bad XML string in a single watchlist, stops processing of all remaining watchlists.
            If log_string <> "" Then
                log_string = log_string & "  ERROR - " & ex.Message & Environment.NewLine
            End If

            temp_bln = False
        End Try


        Return temp_bln

    End Function

    Public Function runDCMotorAndGenAACatchUp(Optional ByRef status_label As System.Windows.Forms.Label = Nothing, Optional ByRef log_string As String = "") As Boolean
        Dim temp_bln As Boolean = True
        Dim temp_dst As DataSet
        Dim info_dst As DataSet
        Dim global_dst As DataSet
        Dim motor_dst As DataSet
        Dim row_start As Integer
        row_start = 1
        Dim global_source_dst As DataSet
        Dim temp_xmldoc As New XmlDocument

        Try
            ' Selects the aa_asset rows of assets whose mapped type id is 4 or 8, together with
            ' that type id. Assets with no aa_asset row are left out by the not-null filter.
            temp_dst = ExecuteSelectQuery("select belmemex_as_type_id,aa_asset.* from asset " _
                                          & " left join ref_BelmeMex_asset_type on asset.as_type_code=ref_BelmeMex_asset_type.as_type_code" _
                                          & " left join aa_asset on aa_asset.asset_UUID=asset.UUID" _
                                          & " where ref_BelmeMex_asset_type.belmemex_as_type_id in (4,8) and aa_asset.asset_UUID is not null ", "aa_asset", log_string)

            ' data_value is decoded back to plain text before it is parsed as XML. It is
            ' re-encoded with convertStrColToAscii after the loop, just before saving.
            convertAsciiColToStr(temp_dst.Tables(0), "data_value")
            ' Global alert/alarm rows for type id 4 come from sections 25 and 27, and rows for
            ' type id 8 from sections 26 and 28. Rows with a null value are skipped.
            global_dst = ExecuteSelectQuery("SELECT * FROM aa_belmemex_global_mloc  WHERE aa_belmemex_global_mloc.belmemex_g_aa_id=4 and value is not null and aa_belmemex_global_mloc.belmemex_as_sect_id in (25,27)", "", log_string)
            motor_dst = ExecuteSelectQuery("SELECT * FROM aa_belmemex_global_mloc  WHERE aa_belmemex_global_mloc.belmemex_g_aa_id=8 and value is not null and aa_belmemex_global_mloc.belmemex_as_sect_id in (26,28)", "", log_string)

            If log_string <> "" Then
                log_string = log_string & "RUNNING DC AA Catchup" & Environment.NewLine
            End If

            For Each row As DataRow In temp_dst.Tables(0).Rows

                '!=== Start Update Status
                If status_label IsNot Nothing Then
                    Dim percentage As Integer
                    percentage = ((row_start / temp_dst.Tables(0).Rows.Count) * 100)
                    status_label.Text = "Updating Alert Alarm (" & row_start.ToString("N0") & " of " & temp_dst.Tables(0).Rows.Count.ToString("N0") & ") Progress : " & percentage & " % Complete"
                    Application.DoEvents()
                End If
                '!=== End Update Status

                info_dst = New DataSet
                ' Parses this asset's stored XML. The changes are written back only into this
                ' in-memory row, not to the database.
                temp_xmldoc.LoadXml(row("data_value"))
                info_dst.ReadXml(New XmlTextReader(temp_xmldoc.InnerXml, XmlNodeType.Document, Nothing))

                If info_dst.Tables.Count > 0 Then
                    global_source_dst = global_dst
                    ' Type id 8 takes the motor set. Every other row, which the query limits to
                    ' type id 4, takes global_dst.
                    If row("belmemex_as_type_id") = 8 Then
                        global_source_dst = motor_dst
                    End If

                    ' Each global row becomes a new row in the asset's first XML table. Values are
                    ' copied only for columns that exist in both tables, and the rest stay unset.
                    ' Existing rows are not checked, so each run appends the full set again.
                    For Each drow As DataRow In global_source_dst.Tables(0).Rows
                        Dim idtorow As DataRow = info_dst.Tables(0).NewRow
                        For Each column As DataColumn In info_dst.Tables(0).Columns
                            If global_source_dst.Tables(0).Columns.Contains(column.ColumnName) Then
                                idtorow(column.ColumnName) = drow(column.ColumnName)
                            End If
                            Application.DoEvents()
                        Next
                        Application.DoEvents()
                        info_dst.Tables(0).Rows.Add(idtorow)
                    Next

                    ' Stores the extended XML back in the row. The table is marked changed for the
                    ' single save after the loop.
                    row("data_value") = info_dst.GetXml

                    ' A stop request exits before the save at the end, so none of the XML changes
                    ' made so far in this run reach the database.
                    If IsNetworkMode Or IsUtilityMode Then
                        If checkIfParentWantsToStopProcess() Then
                            _runningProcess = False
                            Exit Function
                        End If
                    End If
                End If
                If IsNetworkMode Or IsUtilityMode Then
                    If checkIfParentWantsToStopProcess() Then
                        _runningProcess = False
                        Exit Function
                    End If
                End If
                row_start = row_start + 1
                Application.DoEvents()
            Next

            ' The whole aa_asset table is re-encoded and saved in one UpdateDatatable call, and
            ' its result becomes the return value.
            convertStrColToAscii(temp_dst.Tables(0), "data_value")
            temp_bln = UpdateDatatable(temp_dst.Tables(0), Nothing, "")

        Catch ex As Exception
            If log_string <> "" Then
                log_string = log_string & "  ERROR - " & ex.Message & Environment.NewLine
            End If

            temp_bln = False
        End Try

        Return temp_bln

    End Function

    Public Function runDCMotorAndGenSpeedCatchUp(Optional ByRef status_label As System.Windows.Forms.Label = Nothing, Optional ByRef log_string As String = "") As Boolean
        Dim temp_bln As Boolean = True


        Dim temp_dst As DataSet
        Dim row_start As Integer
        row_start = 1

        Dim sqlstr As String = ""
        Try
            ' Reads the numeric data type 123 rows of assets with type codes 509 and 483. Each one
            ' supplies the value used for the same asset's type 5 row.
            temp_dst = ExecuteSelectQuery("select * from asset_num_data where asset_UUID in (select UUID as asset_UUID from asset where as_type_code in (509,483) ) and an_type_code in (123)", "asset_num_data", log_string)
            ' Unlike the other passes, this start line is logged only in network or utility mode.
            If IsNetworkMode Or IsUtilityMode Then
                If log_string <> "" Then
                    log_string = log_string & "RUNNING DC Speed Catchup" & Environment.NewLine
                End If
            End If

            For Each row As DataRow In temp_dst.Tables(0).Rows

                '!=== Start Update Status
                If status_label IsNot Nothing Then
                    Dim percentage As Integer
                    percentage = ((row_start / temp_dst.Tables(0).Rows.Count) * 100)
                    status_label.Text = "Updating Speed (" & row_start.ToString("N0") & " of " & temp_dst.Tables(0).Rows.Count.ToString("N0") & ") Progress : " & percentage & " % Complete"
                    Application.DoEvents()
                End If
                '!=== End Update Status

                sqlstr = ("update asset_num_data set data_value=" & If(row("data_value") Is DBNull.Value, "null", Convert.ToString(row("data_value"), System.Globalization.CultureInfo.InvariantCulture)) & " where an_type_code=5 and data_value is null and asset_UUID='" & row("asset_UUID").ToString.Replace("'", "''") & "'")
                ' Each asset is updated directly with its own statement. A stop request keeps the
                ' updates already executed.
                ExecuteNonQuery(sqlstr, log_string)
                If IsNetworkMode Or IsUtilityMode Then
                    If checkIfParentWantsToStopProcess() Then
                        _runningProcess = False
                        Exit Function
                    End If
                End If

                row_start = row_start + 1
                Application.DoEvents()
            Next

            ' The loop doesn't change temp_dst. The return value comes from this save call.
            temp_bln = UpdateDatatable(temp_dst.Tables(0), Nothing, "")


        Catch ex As Exception
            If log_string <> "" Then
                log_string = log_string & "  ERROR - " & ex.Message & Environment.NewLine
            End If

            temp_bln = False
        End Try

        Return temp_bln

    End Function

    Public Function runAssetNPAndTestSetupCatchupCase_parallel_loop(Optional ByRef status_label As System.Windows.Forms.Label = Nothing, Optional ByVal site_status As String = "", Optional ByRef log_string As String = "", Optional ByVal as_type_code_list As String = "", Optional ByVal gmt_last_updated As String = "2018-03-27T18:00:00.000000000") As Boolean
        Dim temp_dst As DataSet = New DataSet
        Dim ref_belmemex_dataset As DataSet = New DataSet
        ' The log as it stood on entry. On error the log is rebuilt from it, which drops any lines
        ' appended during this run.
        Dim backup_string As String = log_string
        Dim temp_bln As Boolean = True
        Dim start_time_dte As Date = Date.Now
        Dim sqlstr As String = ""
        Dim row_start As Integer = 1

        Try

            ' The list is placed directly inside IN(...). For example, "509,483" gives where
            ' as_type_code in (509,483). An empty list selects every asset.
            If as_type_code_list <> "" Then
                sqlstr = " where as_type_code in (" & as_type_code_list & ") "
            End If
            temp_dst = ExecuteSelectQuery("select asset_org_site,UUID,as_type_code from asset " & sqlstr & "order by as_type_code asc", "", "")
            ' Reference map from section ids to type ids and type codes. It is loaded once and
            ' handed to the worker object, which all threads share.
            ref_belmemex_dataset = ExecuteSelectQuery("select ref_BelmeMex_as_sect_type.belmemex_as_sect_id, ref_BelmeMex_as_sect_type.ref_belmemex_as_sect_id, ref_BelmeMex_as_sect_type.belmemex_as_type_id,ref_BelmeMex_asset_type.as_type_code from ref_BelmeMex_as_sect_type left join ref_BelmeMex_asset_type on ref_BelmeMex_as_sect_type.belmemex_as_type_id= ref_BelmeMex_asset_type.belmemex_as_type_id order by ref_BelmeMex_asset_type.belmemex_as_type_id asc", "", "")
            If log_string <> "" Then

                log_string = log_string & "     - RUNNING NP and Test Setup Catchup" & Environment.NewLine

            End If

            Dim asset_count As Integer = temp_dst.Tables(0).Rows.Count

            ' No matching assets: only the status label is set, and the method returns True
            ' without writing the elapsed-time line.
            If temp_dst.Tables(0).Rows.Count = 0 Then
                If status_label IsNot Nothing Then
                    status_label.Text = "Updating " & site_status & "NP and Test Setup Catchup"
                    Application.DoEvents()
                End If
                Return True
            Else

                ' Caps the workers at twice the processor count, for example 8 on a 4-core
                ' machine. A single AssetReferenceCatchup instance receives the reference data,
                ' total count, starting log and gmt_last_updated, and its CatchupAssetRow runs for
                ' every asset row. Parallel.ForEach blocks until all rows are done. Exceptions
                ' thrown by workers come back as one AggregateException, handled by the Catch
                ' below.
                Dim max_concurrent_threads As Integer = Environment.ProcessorCount * 2

                ' Parallel for each loop processing data with a maximum threads set above
                Dim results As ParallelLoopResult =
        Parallel.ForEach(
            temp_dst.Tables(0).Select(),
            New ParallelOptions() With {.MaxDegreeOfParallelism = max_concurrent_threads},
            AddressOf New AssetReferenceCatchup With {.assetTypes = ref_belmemex_dataset, .totalCount = asset_count, .errorLog = log_string, .testLocationInfo = gmt_last_updated, .owner = Me}.CatchupAssetRow)

                If results.IsCompleted Then
                    Dim end_end As String = ""
                End If


            End If
            ' Appends the time taken since start_time_dte, as formatted by getTimeLapse.
            If log_string <> "" Then
                log_string = log_string & "     - " & getTimeLapse(start_time_dte) & Environment.NewLine
            End If

        Catch ex As Exception

            ' The error line is added only if the log was non-empty on entry.
            If backup_string <> "" Then
                log_string = backup_string & "  ERROR - " & ex.Message & Environment.NewLine
            End If
            temp_bln = False
        End Try

        Return temp_bln

    End Function

    ''' <summary>
    ''' Fills in the missing belmemex_as_type_id on drive segments for site '0000000000000000'. Only
    ''' segments whose type is still null are selected, so segments handled in an earlier run are
    ''' not picked up again.
    ''' </summary>
    Public Function segmentDriveBelmemexAsTypeCatchup(Optional ByRef status_label As System.Windows.Forms.Label = Nothing, Optional ByVal site_status As String = "", Optional ByRef log_string As String = "") As Boolean
        ' The select below can return several rows for one segment when it has several assets,
        ' schedules or channels. Each row issues its own update, so the last row processed decides
        ' the stored value.
        Dim temp_dst As DataSet = New DataSet
        Dim backup_string As String = log_string
        Dim temp_bln As Boolean = True
        Dim start_time_dte As Date = Date.Now
        Dim sqlstr As String = ""
        Dim row_start As Integer = 1


        Try
            ' Gathers, for each still-untyped drive segment of the site in the filter, the type id
            ' found through its asset's reference type, its schedule and its channel. Left joins
            ' leave any of the three null.
            sqlstr = "select drive_on_segment.segment_uuid,ref_BelmeMex_asset_type.belmemex_as_type_id as asset_belmemex_as_type_id,eam_schedule_on_segment.belmemex_as_type_id as schedule_belmemex_as_type_id, channel.belmemex_as_type_id as channel_belmemex_as_type_id, drive_on_segment.belmemex_as_type_id as drive_on_segment_belmemex_as_type_id from drive_on_segment" _
                & " left join asset_on_segment on drive_on_segment.segment_uuid=asset_on_segment.segment_uuid" _
                & " left join segment on drive_on_segment.segment_uuid=segment.segment_uuid" _
                & " left join eam_schedule_on_segment on eam_schedule_on_segment.segment_uuid=drive_on_segment.segment_uuid" _
                & " left join channel_on_segment on channel_on_segment.segment_uuid=drive_on_segment.segment_uuid" _
                & " left join channel on channel_on_segment.channel_uuid=channel.uuid" _
                & " left join asset on asset_on_segment.asset_uuid=asset.uuid" _
                & " left join ref_BelmeMex_asset_type on ref_BelmeMex_asset_type.as_db_site=asset.as_db_site and ref_BelmeMex_asset_type.as_db_id=asset.as_db_id and ref_BelmeMex_asset_type.as_type_code=asset.as_type_code" _
                & " where drive_on_segment.belmemex_as_type_id is null and segment.sg_db_site='0000000000000000'"
            temp_dst = ExecuteSelectQuery(sqlstr, "", "")
            If log_string <> "" Then
                log_string = log_string & "     - RUNNING Segment BelmeMex Type Catchup" & Environment.NewLine
            End If

            Dim segment_count As Integer = temp_dst.Tables(0).Rows.Count

            ' Nothing left to type: the status label is set and the method returns True at once.
            If temp_dst.Tables(0).Rows.Count = 0 Then
                If status_label IsNot Nothing Then
                    status_label.Text = "Updating " & site_status & " Segment BelmeMex Type Catchup"
                    Application.DoEvents()
                End If
                Return True
            Else
                For Each drow As DataRow In temp_dst.Tables(0).Rows
                    ' Picks the first non-null source in order: asset, then schedule, then
                    ' channel. If all three are null it falls back to "1". For example, asset null
                    ' and schedule 3 gives "3".
                    Dim segment_belmemex_as_type_id As String = ""
                    If drow("asset_belmemex_as_type_id") IsNot DBNull.Value Then
                        segment_belmemex_as_type_id = drow("asset_belmemex_as_type_id")
                    End If
                    If segment_belmemex_as_type_id = "" Then
                        If drow("schedule_belmemex_as_type_id") IsNot DBNull.Value Then
                            segment_belmemex_as_type_id = drow("schedule_belmemex_as_type_id")
                        End If
                    End If
                    If segment_belmemex_as_type_id = "" Then
                        If drow("channel_belmemex_as_type_id") IsNot DBNull.Value Then
                            segment_belmemex_as_type_id = drow("channel_belmemex_as_type_id")
                        End If
                    End If
                    If segment_belmemex_as_type_id = "" Then
                        segment_belmemex_as_type_id = "1"
                    End If
                    ' The chosen id is written as a quoted string literal, with quotes doubled in
                    ' both values. After this, the segment no longer matches the null filter on
                    ' later runs.
                    sqlstr = "update drive_on_segment set belmemex_as_type_id='" & segment_belmemex_as_type_id.Replace("'", "''") & "' where segment_uuid='" & drow("segment_uuid").ToString.Replace("'", "''") & "'"
                    ExecuteNonQuery(sqlstr, log_string)
                    Application.DoEvents()

                    ' Progress as a percentage rounded to two decimals, for example 1 of 3 gives
                    ' 33.33. It is reported through updateDetailStatusLabel, not the status_label
                    ' argument.
                    Dim percentage As Double = (Math.Round((CDbl(row_start) / CDbl(segment_count) * 100), 2, MidpointRounding.AwayFromZero))
                    updateDetailStatusLabel("Updating Segment BelmeMex Type (" & row_start.ToString("N0") & " of " & segment_count.ToString("N0") & ") Progress : " & percentage & " % Complete")
                    row_start = row_start + 1
                    Application.DoEvents()

                Next


            End If
            ' Logs elapsed time only when logging is on. An exception in any update ends the loop,
            ' but earlier updates stay executed.
            If log_string <> "" Then
                log_string = log_string & "     - " & getTimeLapse(start_time_dte) & Environment.NewLine
            End If
        Catch ex As Exception

            If backup_string <> "" Then
                log_string = backup_string & "  ERROR - " & ex.Message & Environment.NewLine
            End If
            temp_bln = False
        End Try

        Return temp_bln

    End Function
    ''' <summary>
    ''' Same flow as the nameplate and test-setup pass, but each asset row goes to
    ''' AssetNameplateCatchup. The log line and the empty-case status text match that pass word for
    ''' word.
    ''' </summary>
    Public Function runAssetNPCatchupCase_parallel_loop(Optional ByRef status_label As System.Windows.Forms.Label = Nothing, Optional ByVal site_status As String = "", Optional ByRef log_string As String = "", Optional ByVal as_type_code_list As String = "", Optional ByVal gmt_last_updated As String = "2018-03-27T18:00:00.000000000") As Boolean
        Dim temp_dst As DataSet = New DataSet
        Dim ref_belmemex_dataset As DataSet = New DataSet
        Dim backup_string As String = log_string
        Dim temp_bln As Boolean = True
        Dim start_time_dte As Date = Date.Now
        Dim sqlstr As String = ""
        Dim row_start As Integer = 1

        Try

            ' Restricts the assets to the comma-separated type codes given. With no list, every
            ' asset is processed.
            If as_type_code_list <> "" Then
                sqlstr = " where as_type_code in (" & as_type_code_list & ") "
            End If
            temp_dst = ExecuteSelectQuery("select asset_org_site,UUID,as_type_code from asset " & sqlstr & "order by as_type_code asc", "", "")
            ' Shared reference map from section ids to type ids and type codes, handed to every
            ' worker.
            ref_belmemex_dataset = ExecuteSelectQuery("select ref_BelmeMex_as_sect_type.belmemex_as_sect_id, ref_BelmeMex_as_sect_type.ref_belmemex_as_sect_id, ref_BelmeMex_as_sect_type.belmemex_as_type_id,ref_BelmeMex_asset_type.as_type_code from ref_BelmeMex_as_sect_type left join ref_BelmeMex_asset_type on ref_BelmeMex_as_sect_type.belmemex_as_type_id= ref_BelmeMex_asset_type.belmemex_as_type_id order by ref_BelmeMex_asset_type.belmemex_as_type_id asc", "", "")
            If log_string <> "" Then

                log_string = log_string & "     - RUNNING NP and Test Setup Catchup" & Environment.NewLine

            End If

            Dim asset_count As Integer = temp_dst.Tables(0).Rows.Count

            ' No assets: only the status is shown, and the method returns True without logging
            ' elapsed time.
            If temp_dst.Tables(0).Rows.Count = 0 Then
                If status_label IsNot Nothing Then
                    status_label.Text = "Updating " & site_status & "NP and Test Setup Catchup"
                    Application.DoEvents()
                End If
                Return True
            Else

                ' Up to twice the processor count run at once. One AssetNameplateCatchup instance
                ' holds the reference set, count, starting log and owner, and handles every row.
                ' The call returns once all rows finish, or rethrows worker errors as an
                ' AggregateException.
                Dim max_concurrent_threads As Integer = Environment.ProcessorCount * 2

                ' Parallel for each loop processing data with a maximum threads set above
                Dim results As ParallelLoopResult =
        Parallel.ForEach(
            temp_dst.Tables(0).Select(),
            New ParallelOptions() With {.MaxDegreeOfParallelism = max_concurrent_threads},
            AddressOf New AssetNameplateCatchup With {.assetTypes = ref_belmemex_dataset, .totalCount = asset_count, .errorLog = log_string, .owner = Me}.CatchupAssetRow)

                If results.IsCompleted Then
                    Dim end_end As String = ""
                End If


            End If
            ' Elapsed time for the whole parallel pass.
            If log_string <> "" Then
                log_string = log_string & "     - " & getTimeLapse(start_time_dte) & Environment.NewLine
            End If

        Catch ex As Exception

            ' Rebuilds the log from its entry value plus the error message, so lines appended
            ' during the run are lost.
            If backup_string <> "" Then
                log_string = backup_string & "  ERROR - " & ex.Message & Environment.NewLine
            End If
            temp_bln = False
        End Try

        Return temp_bln

    End Function
    ''' <summary>
    ''' Runs the measurement-location catch-up for synchronous generators: assets with type code '2'
    ''' are processed in parallel by SynchGenReferenceCatchup.
    ''' </summary>
    Public Function runSynchGeneratorMeasLocationCatchupCase_parallel_loop(Optional ByRef status_label As System.Windows.Forms.Label = Nothing, Optional ByRef log_string As String = "") As Boolean
        Dim temp_dst As DataSet = New DataSet
        Dim ref_belmemex_dataset As DataSet = New DataSet
        Dim backup_string As String = log_string
        Dim temp_bln As Boolean = True
        Dim start_time_dte As Date = Date.Now
        Dim row_start As Integer = 1

        Try

            ' Only assets with type code '2' are selected. The ordering has no effect, since every
            ' row shares that one code.
            temp_dst = ExecuteSelectQuery("select asset_org_site,UUID,as_type_code from asset where as_type_code='2' order by as_type_code asc", "", "")
            ' The same section-to-type reference map as in the other parallel passes, shared by
            ' every worker.
            ref_belmemex_dataset = ExecuteSelectQuery("select ref_BelmeMex_as_sect_type.belmemex_as_sect_id, ref_BelmeMex_as_sect_type.ref_belmemex_as_sect_id, ref_BelmeMex_as_sect_type.belmemex_as_type_id,ref_BelmeMex_asset_type.as_type_code from ref_BelmeMex_as_sect_type left join ref_BelmeMex_asset_type on ref_BelmeMex_as_sect_type.belmemex_as_type_id= ref_BelmeMex_asset_type.belmemex_as_type_id order by ref_BelmeMex_asset_type.belmemex_as_type_id asc", "", "")
            If log_string <> "" Then

                log_string = log_string & "     - RUNNING Synch Gen Catchup" & Environment.NewLine

            End If

            Dim asset_count As Integer = temp_dst.Tables(0).Rows.Count

            ' No type '2' assets: the status is shown, and the method returns True without logging
            ' elapsed time.
            If temp_dst.Tables(0).Rows.Count = 0 Then
                If status_label IsNot Nothing Then
                    status_label.Text = "Updating Synch Gen Meas Catchup"
                    Application.DoEvents()
                End If
                Return True
            Else

                ' Up to twice the processor count run at once. One SynchGenReferenceCatchup
                ' instance receives the reference set, total count, starting log and owner, and
                ' processes every generator row.
                Dim max_concurrent_threads As Integer = Environment.ProcessorCount * 2

                ' Parallel for each loop processing data with a maximum threads set above
                Dim results As ParallelLoopResult =
        Parallel.ForEach(
            temp_dst.Tables(0).Select(),
            New ParallelOptions() With {.MaxDegreeOfParallelism = max_concurrent_threads},
            AddressOf New SynchGenReferenceCatchup With {.assetTypes = ref_belmemex_dataset, .totalCount = asset_count, .errorLog = log_string, .owner = Me}.CatchupAssetRow)

                If results.IsCompleted Then
                    Dim end_end As String = ""
                End If


            End If
            ' Elapsed time is logged only when the pass ran without an exception.
            If log_string <> "" Then
                log_string = log_string & "     - " & getTimeLapse(start_time_dte) & Environment.NewLine
            End If

        Catch ex As Exception

            ' On failure the log goes back to its entry text plus the error message, and the
            ' method returns False.
            If backup_string <> "" Then
                log_string = backup_string & "  ERROR - " & ex.Message & Environment.NewLine
            End If
            temp_bln = False
        End Try

        Return temp_bln

    End Function


End Class
