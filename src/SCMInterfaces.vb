' Builds in-memory DataSets for a new measurement channel and for SCM correction records, starting
' from template DataSets returned by the late-bound object held in _pdo, and checks a channel
' configuration for readings above a fixed limit. buildChannelEAMTSAndSCM fetches one template,
' appends rows to its tables under a fresh channel GUID, and has
' buildChannelItemsFromGlobalBasedOnAssetAssignment add the physical channel item rows to that
' same DataSet. SCMCorrectionChangeRoutine compares stored corrections with the modules now
' attached and, on any mismatch, builds replacements with buildSCMCorrectionInfo before it removes
' the old records and creates the new ones. Failures inside Try blocks are returned as Nothing or
' True instead of being thrown.
Imports System.Windows.Forms

Public Class SCMInterfaces
    ''' <summary>
    ''' Holds the data-access object; every call on it is resolved at run time, so a misspelled
    ''' member or a wrong argument count only fails when that line runs.
    ''' </summary>
    Private _pdo As Object
    ''' <summary>
    ''' Read only when notes are written, for the active agent's site and UUID.
    ''' </summary>
    Private _ui As Object

    ''' <summary>
    ''' Keeps the two references as given without checking them; if either is Nothing, the first
    ''' member call made on it raises an exception.
    ''' </summary>
    Public Sub New(ByRef incoming_pdo As Object, ByRef incoming_ui As Object)
        _pdo = incoming_pdo
        _ui = incoming_ui
    End Sub
    ''' <summary>
    ''' Returns the template DataSet with new rows added for one channel: the channel itself, its
    ''' numeric data, physical items, test setup data, SCM serials, test locations, the segment link
    ''' and one pre-test note per test. It returns Nothing if any step throws, so callers must check
    ''' for Nothing before using the result.
    ''' </summary>
    Public Function buildChannelEAMTSAndSCM(ByVal belmemex_as_type_id As String, ByVal multi_mode As String, ByVal eam_uuid As String, ByVal asset_assignment As String, ByVal segment_site As String, ByVal segment_uuid As String, ByVal segment_has_drive As Boolean) As DataSet
        Dim return_dataset As New DataSet()
        Try
            Dim row As DataRow
            Dim tech_class_row As DataRow
            Dim channel_uuid As Guid = Guid.Empty
            Dim scm_eam_info_dataset As New DataSet()
            ' The has_drive column stores the Boolean as 1 or 0, so True becomes 1.
            Dim connected_drive As Integer = 0
            If segment_has_drive = True Then
                connected_drive = 1
            End If
            ' This one GUID is the channel_UUID on every row added below and is what ties those
            ' rows together.
            channel_uuid = Guid.NewGuid()
            ' This result is only handed on to the item builder below.
            scm_eam_info_dataset = _pdo.getSCMInfoOnEAM(eam_uuid)

            ' The empty argument slot leaves that optional parameter at its default. Every table
            ' named later must exist in the returned DataSet; if one is missing, indexing it
            ' throws and the method returns Nothing.
            return_dataset = _pdo.getChannelTSAndSCMTemplate(belmemex_as_type_id, multi_mode, eam_uuid, asset_assignment,, segment_has_drive)
            '***Build driving channel
            row = return_dataset.Tables("q_belmemex_channel").NewRow()
            row("UUID") = channel_uuid
            row("belmemex_as_type_id") = belmemex_as_type_id
            row("multi_mode") = multi_mode
            row("asset_assignment") = asset_assignment
            row("has_drive") = connected_drive
            return_dataset.Tables("q_belmemex_channel").Rows.Add(row)
            '***Create channel num data
            For Each tech_class_row In return_dataset.Tables("q_belmemex_channel_num_data_by_belmemex_global").Rows
                ' Each global numeric data row is copied to the channel-specific table with its
                ' slot, section, id and value unchanged, keyed by the new channel.
                row = return_dataset.Tables("q_belmemex_channel_num_data").NewRow()
                row("channel_UUID") = channel_uuid
                row("slot") = tech_class_row("slot")
                row("ref_belmemex_as_sect_id") = tech_class_row("ref_belmemex_as_sect_id")
                row("ts_nc_id") = tech_class_row("ts_nc_id")
                row("data_value") = tech_class_row("data_value")
                return_dataset.Tables("q_belmemex_channel_num_data").Rows.Add(row)
            Next
            '***Build physical channels based on asset assignment
            buildChannelItemsFromGlobalBasedOnAssetAssignment(asset_assignment, segment_has_drive, channel_uuid, return_dataset, scm_eam_info_dataset)

            '***Create channel ts data
            For Each tech_class_row In return_dataset.Tables("q_belmemex_channel_ts_data_by_belmemex_global").Rows
                ' DoEvents lets the form's message loop run between rows so the UI keeps painting,
                ' which also means other event handlers can run while this DataSet is half built.
                Application.DoEvents()
                row = return_dataset.Tables("q_belmemex_ts_channel_num_data").NewRow()
                row("UUID") = Guid.NewGuid()
                row("channel_UUID") = channel_uuid
                row("channel_ts_id") = tech_class_row("channel_ts_id")
                ' The ids are compared as strings, so numeric and text columns match alike; rows
                ' with ts_nc_id 19 or 24 get "60", and every other row keeps the global value.
                If (tech_class_row("ts_nc_id").ToString() = "19") Or (tech_class_row("ts_nc_id").ToString() = "24") Then
                    row("data_value") = "60"
                Else
                    row("data_value") = tech_class_row("data_value")
                End If

                return_dataset.Tables("q_belmemex_ts_channel_num_data").Rows.Add(row)
                Application.DoEvents()
            Next
            '***Set scm serial numbers on channel
            Dim tempSCMTable As New DataTable
            Dim strarySCMSerialNumber As String() = {"scm_serial_number"}
            ' ToTable with distinct set to True keeps one row per serial number; for example,
            ' global items with serials A, A and B give two SCM rows, A and B.
            tempSCMTable = return_dataset.Tables("q_belmemex_channel_items_by_belmemex_global").DefaultView.ToTable(True, strarySCMSerialNumber)
            For Each tech_class_row In tempSCMTable.Rows
                Application.DoEvents()
                row = return_dataset.Tables("q_belmemex_scm_on_channel").NewRow()
                row("channel_UUID") = channel_uuid
                row("scm_serial_number") = tech_class_row("scm_serial_number")
                return_dataset.Tables("q_belmemex_scm_on_channel").Rows.Add(row)
                Application.DoEvents()
            Next
            '***Create channel ms data
            Dim channel_id As String
            Dim tech_class_location_rows() As DataRow
            Dim location_item As DataRow()
            For Each tech_class_row In return_dataset.Tables("q_belmemex_channel_tech_summary_by_asset_type").Rows
                Application.DoEvents()
                ' Despite its name this holds the drive flag used in the filter below, "1" with a
                ' drive and "0" without, matching the has_drive column of the test locations.
                channel_id = "0"
                If segment_has_drive = True Then
                    channel_id = "1"
                End If
                ' Only locations with excite_type 0 that match the drive flag, tech class and
                ' section of the current summary row are kept, so a summary row can produce zero
                ' or several location rows.
                tech_class_location_rows = return_dataset.Tables("q_belmemex_test_locations_by_belmemex_asset_type").Select("excite_type=0 and has_drive='" & channel_id & "' and belmemex_tech_class_id='" & tech_class_row("belmemex_tech_class_id") & "' and belmemex_as_sect_id='" & tech_class_row("belmemex_as_sect_id") & "'")

                For Each test_location As DataRow In tech_class_location_rows
                    Application.DoEvents()
                    ' Only the first matching item is used below; if a location has no items,
                    ' indexing element 0 throws and the whole build returns Nothing.
                    location_item = return_dataset.Tables("q_belmemex_test_loc_items_by_location").Select("test_loc_id='" & test_location("test_loc_id") & "'")
                    row = return_dataset.Tables("q_belmemex_ts_channel_test_location_by_channel_id").NewRow()
                    row("UUID") = Guid.NewGuid()
                    row("channel_UUID") = channel_uuid
                    row("test_type_id") = tech_class_row("test_type_id")
                    row("belmemex_as_sect_id") = tech_class_row("belmemex_as_sect_id")
                    row("belmemex_tech_class_id") = tech_class_row("belmemex_tech_class_id")
                    row("test_loc_item_id") = location_item(0)("test_loc_item_id")
                    return_dataset.Tables("q_belmemex_ts_channel_test_location_by_channel_id").Rows.Add(row)
                    Application.DoEvents()
                Next
                Application.DoEvents()
            Next

            '***Assign channel to segment based on passed in asset assignment
            row = return_dataset.Tables("q_belmemex_channel_on_segment").NewRow()
            row("channel_UUID") = channel_uuid
            row("asset_assignment") = asset_assignment
            row("segment_uuid") = segment_uuid
            return_dataset.Tables("q_belmemex_channel_on_segment").Rows.Add(row)
            '***Notes
            Dim set_time = System.DateTime.Now
            Dim gmt_now = set_time.ToUniversalTime()
            Dim gmt_now_string As String
            ' The "s" format gives a sortable yyyy-MM-ddTHH:mm:ss string with no offset, so
            ' readers must know it is UTC.
            gmt_now_string = gmt_now.ToString("s")
            For Each tech_class_row In return_dataset.Tables("q_belmemex_channel_tech_summary_by_asset_type").Rows
                Application.DoEvents()
                ' Each test summary row produces one message row and one channel-message row, and
                ' the shared msg_guid links the two.
                Dim msg_guid As Guid = Guid.NewGuid()
                Dim msg_row As DataRow = return_dataset.Tables("q_belmemex_msg_tmp").NewRow()
                msg_row("msg_UUID") = msg_guid
                msg_row("msg_class_id") = "5"
                msg_row("msg_type_id") = "8"
                ' If the UI has no active agent selection, this late-bound access throws and the
                ' method returns Nothing.
                msg_row("org_agent_site") = _ui.ActiveSelection.agent.agent_org_site
                msg_row("agent_uuid") = _ui.ActiveSelection.agent.agent_uuid
                msg_row("title") = MultiLang.Translate("Pre-Test Note")
                msg_row("gmt_created") = gmt_now_string
                msg_row("lc_ispending") = "0"
                msg_row("data_value") = tech_class_row("test_name")
                return_dataset.Tables("q_belmemex_msg_tmp").Rows.Add(msg_row)
                Dim channel_msg_row As DataRow = return_dataset.Tables("q_belmemex_channel_msg_tmp").NewRow()
                channel_msg_row("UUID") = Guid.NewGuid()
                channel_msg_row("msg_UUID") = msg_guid
                channel_msg_row("channel_UUID") = channel_uuid
                channel_msg_row("test_type_id") = tech_class_row("test_type_id")
                channel_msg_row("rstat_type_code") = 1
                channel_msg_row("lc_ispending") = 0
                return_dataset.Tables("q_belmemex_channel_msg_tmp").Rows.Add(channel_msg_row)
                Application.DoEvents()
            Next

        Catch ex As Exception
            ' Any partly filled DataSet is discarded rather than returned half built.
            return_dataset = Nothing

        End Try

        Return return_dataset

    End Function
    ''' <summary>
    ''' Rebuilds correction records when the set of attached modules no longer matches them.
    ''' Matching is on serial number, physical type and slot, checked in both directions. Returns
    ''' False when existing records match exactly or the rebuild fails. Otherwise it returns the
    ''' create result, including when there were no records at all.
    ''' </summary>
    Public Function SCMCorrectionChangeRoutine(ByVal eam_uuid As String) As Boolean
        Dim return_bool As Boolean = True
        Dim scm_correction_dataset As New DataSet()

        ' The first optional argument is omitted, so records are looked up by equipment UUID
        ' alone; Tables(0) must exist or this line throws, because it is outside any Try.
        scm_correction_dataset = _pdo.getSCMCorrections(, eam_uuid)

        '***Check if correction dataset info matches current equipment info
        If scm_correction_dataset.Tables(0).Rows.Count > 0 Then
            Dim scm_space_dataset As DataSet = New DataSet()
            Dim correction_row As DataRow
            Dim scm_info_on_eam_row As DataRow
            Dim scm_info_on_eam_array() As DataRow
            return_bool = False
            scm_space_dataset = _pdo.getSCMInfoOnEAM(eam_uuid)
            '***Check if there is an scm that is in the correction table, but not attached to the eam
            For Each scm_info_on_eam_row In scm_space_dataset.Tables(0).Rows
                ' Corrections hold one row per ts_nc_id for each module, so this match can return
                ' several rows and only an empty result counts. For example, an attached module
                ' with serial X, type 3 and slot 2 and no correction row with that same triple
                ' sets True and stops the loop.
                scm_info_on_eam_array = scm_correction_dataset.Tables(0).Select("scm_serial_number='" & scm_info_on_eam_row("scm_serial_number") & "' and scm_physical_type='" & scm_info_on_eam_row("scm_physical_type") & "' and slot='" & scm_info_on_eam_row("slot") & "'")

                If scm_info_on_eam_array.Length = 0 Then
                    return_bool = True
                    Exit For
                End If
            Next
            '***Check if there is an scm connected to the eam, but not attached to the correction table
            If return_bool = False Then
                For Each correction_row In scm_correction_dataset.Tables(0).Rows
                    scm_info_on_eam_array = scm_space_dataset.Tables(0).Select("scm_serial_number='" & correction_row("scm_serial_number") & "' and scm_physical_type='" & correction_row("scm_physical_type") & "' and slot='" & correction_row("slot") & "'")

                    If scm_info_on_eam_array.Length = 0 Then
                        return_bool = True
                        Exit For
                    End If
                Next
            End If
        End If
        If return_bool = True Then
            ' The old records are kept so they can be removed only after a rebuild has succeeded.
            Dim old_correction_dataset As DataSet = scm_correction_dataset
            scm_correction_dataset = New DataSet()
            ' This can be Nothing if building fails; the old records are then kept and False is
            ' returned.
            scm_correction_dataset = buildSCMCorrectionInfo(eam_uuid)
            If scm_correction_dataset Is Nothing Then
                Return False
            End If
            ' Removal waits until the rebuild has succeeded.
            If old_correction_dataset.Tables(0).Rows.Count > 0 Then
                _pdo.removeSCMCorrections(old_correction_dataset)
            End If
            ' The create result becomes the method's result, so a failed create reports False even
            ' though the old records are already gone.
            return_bool = _pdo.createSCMCorrectionInfo(scm_correction_dataset)
        End If

        Return return_bool

    End Function
    ''' <summary>
    ''' Reports whether the segment has an asset and a drive, using only the first row of the first
    ''' table. Both outputs start as False; when a table exists with no rows, Rows(0) throws and the
    ''' Catch leaves both False.
    ''' </summary>
    Private Sub getAssetOnSegmentVariables(ByVal segment_uuid As String, ByRef return_does_segment_have_asset As Boolean, ByRef return_does_segment_have_drive As Boolean)
        Try
            Dim SegmentConnectionInfo As DataSet = New DataSet()
            SegmentConnectionInfo = _pdo.getSegmentConnectionInfo(segment_uuid)
            return_does_segment_have_drive = False
            return_does_segment_have_asset = False
            If SegmentConnectionInfo.Tables.Count > 0 Then
                If String.IsNullOrEmpty(SegmentConnectionInfo.Tables(0).Rows(0)("asset_uuid").ToString()) = False Then
                    return_does_segment_have_asset = True
                End If
                ' DBNull converts to an empty string, so a null drive column leaves the flag
                ' False; only the exact text "1" sets it True.
                If String.IsNullOrEmpty(SegmentConnectionInfo.Tables(0).Rows(0)("segment_has_drive").ToString()) = False Then
                    If SegmentConnectionInfo.Tables(0).Rows(0)("segment_has_drive").ToString() = "1" Then
                        return_does_segment_have_drive = True
                    End If
                End If
            End If
        Catch ex As Exception
            return_does_segment_have_asset = False
            return_does_segment_have_drive = False
        End Try

    End Sub
    ''' <summary>
    ''' Adds one row to q_belmemex_channel_items for each matching global item, slot by slot, in the
    ''' passed DataSet. This Sub has no Try, so a failure here is caught by the caller, which then
    ''' returns Nothing.
    ''' </summary>
    Private Sub buildChannelItemsFromGlobalBasedOnAssetAssignment(ByVal asset_assignment As Integer, ByVal does_asset_have_drive As Boolean, ByVal channel_guid As Guid, ByRef channel_ts_and_scm_template_dataset As DataSet, ByVal eam_scm_info_dataset As DataSet)
        ' An empty filter with a "slot asc" sort returns every default row ordered by slot, so
        ' items are added in slot order.
        Dim default_config_array() As DataRow = channel_ts_and_scm_template_dataset.Tables("q_belmemex_scm_asset_config_defaults").Select("", "slot asc")
        Dim temp_data_array() As DataRow
        ' This is only set for rows with a positive application type, so rows of type 0 look up
        ' physical-type ratings with the value the last positive row left behind, or an empty
        ' string if there was none yet.
        Dim scm_physical_type As String = ""
        Dim physical_channel_index As Integer
        Dim channel_item_row As DataRow
        Dim temp_phase_configuration As String
        Dim default_application_type As Integer = 1
        ' Set per item: 0 when the fallback search below was used, otherwise the item's own type.
        Dim applied_application_type As Integer = 0
        Dim existing_physical_channel As Boolean = False

        For Each default_config_row As DataRow In default_config_array
            '***Get default physical channels based on asset assignment. if none then pull on asset assignment with a value of 1 (basic assignment)

            Dim search_statement As String = " and asset_assignment='" & asset_assignment & "'"
            ' search_statement records which assignment matched, so every later lookup for this
            ' slot uses the same one. For example, with assignment 3 and no slot rows for it, all
            ' lookups for that slot use '1'.
            Dim asset_assignment_channel_array() As DataRow = channel_ts_and_scm_template_dataset.Tables("q_belmemex_channel_items_by_belmemex_global").Select("slot='" & default_config_row("slot").ToString() & "' " & search_statement)
            If asset_assignment_channel_array.Length = 0 Then
                search_statement = " and asset_assignment='1'"
                asset_assignment_channel_array = channel_ts_and_scm_template_dataset.Tables("q_belmemex_channel_items_by_belmemex_global").Select("slot='" & default_config_row("slot").ToString() & "' " & search_statement)
            End If
            '***Build application type 1,2 (Olf ch1,ch2) channels or application types 1,5,6 (RICH, BAL, LOS) channels
            Dim is_application_type_zero As Boolean = False
            If asset_assignment_channel_array.Length > 0 Then
                ' The first match's type is kept as the fallback in case the default config's type
                ' has no rows.
                Dim application_type As String = asset_assignment_channel_array(0)("application_type").ToString()

                asset_assignment_channel_array = channel_ts_and_scm_template_dataset.Tables("q_belmemex_channel_items_by_belmemex_global").Select("slot='" & default_config_row("slot").ToString() & "' and application_type='" & default_config_row("application_type").ToString() & "'" & search_statement)
                '***If application type 1,2 (Olf ch1,ch2) and search type returns no results, then return the first olf channel search to grab the application type 5 (DRIVE) channels
                If asset_assignment_channel_array.Length = 0 Then
                    asset_assignment_channel_array = channel_ts_and_scm_template_dataset.Tables("q_belmemex_channel_items_by_belmemex_global").Select("slot='" & default_config_row("slot").ToString() & "' and application_type='" & application_type & "'" & search_statement)
                    ' Items written with type 0 skip the conversion-factor lookup, so their
                    ' fixed_conversion_factor column is never set.
                    is_application_type_zero = True
                End If
                For Each asset_config_row As DataRow In asset_assignment_channel_array
                    Application.DoEvents
                    If is_application_type_zero = True Then
                        applied_application_type = 0
                    Else
                        applied_application_type = asset_config_row("application_type")
                    End If

                    channel_item_row = channel_ts_and_scm_template_dataset.Tables("q_belmemex_channel_items").NewRow()
                    channel_item_row("channel_UUID") = channel_guid
                    channel_item_row("physical_channel") = asset_config_row("physical_channel")
                    channel_item_row("slot") = asset_config_row("slot")
                    ' A null reference section is stored as "0" instead of DBNull.
                    If asset_config_row("ref_belmemex_as_sect_id") Is DBNull.Value Then
                        channel_item_row("ref_belmemex_as_sect_id") = "0"
                    Else
                        channel_item_row("ref_belmemex_as_sect_id") = asset_config_row("ref_belmemex_as_sect_id")
                    End If
                    channel_item_row("belmemex_as_sect_id") = asset_config_row("belmemex_as_sect_id")
                    channel_item_row("application_type") = applied_application_type
                    channel_item_row("scm_physical_configuration") = asset_config_row("scm_physical_configuration")
                    If applied_application_type > 0 Then
                        ' The phase configuration comes from the slot's numeric data row with
                        ' ts_nc_id 8, or "0" when there is no such row.
                        temp_data_array = channel_ts_and_scm_template_dataset.Tables("q_belmemex_channel_num_data_by_belmemex_global").Select("slot='" & asset_config_row("slot").ToString().Trim() & "' and ts_nc_id='8'")
                        If temp_data_array.Length > 0 Then
                            temp_phase_configuration = temp_data_array(0)("data_value").ToString()
                        Else
                            temp_phase_configuration = "0"
                        End If
                        scm_physical_type = asset_config_row("scm_physical_type").ToString().Trim()
                        '***Force conversion factor to be 2 is scm_physical_type is a flex rogowski coil - scm_physical_type of 10, 11 or 12
                        If (scm_physical_type = "10") Or (scm_physical_type = "11") Or (scm_physical_type = "12") Then
                            temp_phase_configuration = "2"
                        End If
                        ' The trimmed string is converted to Integer implicitly, so a non-numeric
                        ' or empty index throws and ends the whole channel build.
                        physical_channel_index = asset_config_row("physical_channel_index").ToString().Trim()

                        ' The factor is matched on four keys at once. For example, phase "2",
                        ' configuration "1", type "11" and channel 1 take the first row with all
                        ' four values, and any miss stores "0".
                        temp_data_array = channel_ts_and_scm_template_dataset.Tables("q_belmemex_ref_scm_default_calc_factor").Select("phase_configuration='" & temp_phase_configuration & "' and scm_physical_configuration='" & asset_config_row("scm_physical_configuration").ToString().Trim() & "' and scm_physical_type='" & scm_physical_type & "' and scm_channel='" & physical_channel_index & "'")
                        If temp_data_array.Length > 0 Then
                            channel_item_row("fixed_conversion_factor") = temp_data_array(0)("fixed_conversion_factor").ToString().Trim()
                        Else
                            channel_item_row("fixed_conversion_factor") = "0"
                        End If
                    End If

                    channel_item_row("trigger_channel") = asset_config_row("trigger_channel")
                    channel_item_row("sensor_input_rating") = asset_config_row("sensor_input_rating")
                    channel_item_row("sensor_output_rating") = asset_config_row("sensor_output_rating")
                    channel_item_row("sensor_ratio") = asset_config_row("sensor_ratio")
                    ' When the physical type is not in the reference table, the four rating
                    ' columns are left unset on the item row.
                    temp_data_array = channel_ts_and_scm_template_dataset.Tables("q_belmemex_ref_scm_physical_type").Select("scm_physical_type='" & scm_physical_type & "'")
                    If temp_data_array.Length > 0 Then
                        channel_item_row("magnelab_input_rating") = temp_data_array(0)("magnelab_input_rating")
                        channel_item_row("magnelab_output_rating") = temp_data_array(0)("magnelab_output_rating")
                        channel_item_row("magnelab_ratio") = temp_data_array(0)("magnelab_ratio")
                        channel_item_row("scm_physical_configuration_value") = temp_data_array(0)("scm_physical_configuration_default_value")
                    End If


                    ' The default measurement location is keyed on the applied type, so items
                    ' forced to type 0 look up type-0 defaults; if none are found, the location
                    ' from the item's own global row is used.
                    temp_data_array = channel_ts_and_scm_template_dataset.Tables("q_belmemex_channel_default_measurement_locations").Select("application_type='" & applied_application_type & "' and physical_channel_index='" & asset_config_row("physical_channel_index") & "'")
                    If temp_data_array.Length > 0 Then
                        channel_item_row("ml_db_site") = temp_data_array(0)("ml_db_site")
                        channel_item_row("ml_db_id") = temp_data_array(0)("ml_db_id")
                        channel_item_row("ml_type_code") = temp_data_array(0)("ml_type_code")
                    Else
                        '***If no default measurement location exists, place default on first measuremen location found
                        channel_item_row("ml_db_site") = asset_config_row("ml_db_site")
                        channel_item_row("ml_db_id") = asset_config_row("ml_db_id")
                        channel_item_row("ml_type_code") = asset_config_row("ml_type_code")
                    End If

                    channel_ts_and_scm_template_dataset.Tables("q_belmemex_channel_items").Rows.Add(channel_item_row)
                    Application.DoEvents
                Next
            End If
        Next

    End Sub
    ''' <summary>
    ''' For each module in the template's module table, one correction row is added per global
    ''' correction row with the same slot, with all values trimmed strings. For example, modules in
    ''' slots 1 and 2, where slot 1 has three global rows and slot 2 has none, give three rows. It
    ''' returns Nothing on failure, which SCMCorrectionChangeRoutine checks for before removing
    ''' anything.
    ''' </summary>
    Private Function buildSCMCorrectionInfo(ByVal eam_uuid As String) As DataSet
        Dim return_dataset As New DataSet()
        Try

            return_dataset = _pdo.getSCMCorrectionsTemplate(eam_uuid)
            Dim ref_scm_default_correction_factor_array() As DataRow
            For Each scm_eam_row As DataRow In return_dataset.Tables("q_belmemex_scm_info_on_eam").Rows
                ref_scm_default_correction_factor_array = return_dataset.Tables("q_belmemex_ref_belmemex_scm_global_correction_info").Select("slot='" & scm_eam_row("slot").ToString() & "'")
                For Each correction_row As DataRow In ref_scm_default_correction_factor_array
                    Dim temp_correction_row As DataRow = return_dataset.Tables("q_belmemex_scm_correction_info").NewRow()
                    temp_correction_row("scm_serial_number") = scm_eam_row("scm_serial_number").ToString().Trim()
                    temp_correction_row("scm_physical_type") = scm_eam_row("scm_physical_type").ToString().Trim()
                    temp_correction_row("slot") = scm_eam_row("slot").ToString().Trim()
                    temp_correction_row("ts_nc_id") = correction_row("ts_nc_id").ToString().Trim()
                    temp_correction_row("data_value") = correction_row("data_value").ToString().Trim()
                    return_dataset.Tables("q_belmemex_scm_correction_info").Rows.Add(temp_correction_row)
                Next
            Next

        Catch ex As Exception

            return_dataset = Nothing

        End Try

        Return return_dataset

    End Function
    ''' <summary>
    ''' Returns True when any pressure item's scaled reading is above the limit, listing each such
    ''' slot in the message string, and also returns True on any exception. Because messages are
    ''' only built after the loops, True with an empty message string means an exception occurred.
    ''' </summary>
    Public Function doesEAMTestSetupHaveOverrange(scm_config_dataset As DataSet, ByRef return_overange_messages As String) As Boolean
        Dim return_bool As Boolean = False
        return_overange_messages = ""
        Try
            ' Items with application_type 3 are taken, sorted by slot, so rows for the same slot
            ' are next to each other for the slot check below.
            Dim pressure_channel_array() As DataRow = scm_config_dataset.Tables("q_belmemex_channel_items").Select("application_type=3", "slot asc")
            If pressure_channel_array.Length > 0 Then
                Dim eam_uuid As String = scm_config_dataset.Tables("q_belmemex_eam_list").Rows(0)("UUID").ToString()
                Dim eam_total_assignments As String = ""
                ' The total assignment count comes back through the ByRef argument; if it is left
                ' empty, CInt below throws and the method returns True.
                _pdo.getEAMOnSegment(, eam_uuid, True, eam_total_assignments)
                Dim pressure_calib_data As DataSet
                Dim pressure_calib_value As Double
                ' With no assignments, the check is skipped and the method returns False with an
                ' empty message.
                If CInt(eam_total_assignments) > 0 Then
                    pressure_calib_data = _pdo.getAssetNumDataViaEAM(eam_uuid, "115")
                    ' Only the first row of the calibration data is used, and a missing row or a
                    ' non-numeric value throws.
                    pressure_calib_value = Convert.ToDouble(pressure_calib_data.Tables(0).Rows(0)("data_value").ToString())
                    ' The channel UUID is taken from the first row of the whole items table, not
                    ' from the first pressure row.
                    Dim pressure_channel_num_data_id As String = scm_config_dataset.Tables("q_belmemex_channel_items").Rows(0)("channel_UUID").ToString()
                    Dim pressure_chn_num_data_set As DataSet = _pdo.getChannelTestSetupNumDataByChannel(pressure_channel_num_data_id, "3")
                    Dim current_slot As String = ""
                    Dim previous_overrage_slot_array As New Generic.List(Of String)
                    For Each app_type_1_chn_row As DataRow In pressure_channel_array
                        ' current_slot is only updated inside the inner loop, so when there is at
                        ' least one setup row, just the first item of each slot is checked and
                        ' later items in that slot are skipped.
                        If current_slot <> app_type_1_chn_row("slot").ToString().Trim() Then
                            For Each zero_ts_row As DataRow In pressure_chn_num_data_set.Tables("q_belmemex_ts_channel_num_data_by_channel").Rows
                                current_slot = app_type_1_chn_row("slot").ToString().Trim()
                                ' Once a slot is flagged, the remaining setup rows are not checked
                                ' against it, so each slot is listed at most once.
                                If (previous_overrage_slot_array.Contains(current_slot) = False) Then
                                    ' Items with a DBNull factor, or a magnelab_ratio or
                                    ' sensor_ratio of "0", are skipped.
                                    If (app_type_1_chn_row("fixed_conversion_factor") Is DBNull.Value = False And Not (app_type_1_chn_row("magnelab_ratio").ToString() = "0" Or app_type_1_chn_row("sensor_ratio").ToString() = "0")) Then
                                        ' The scale is the factor divided by the product of the
                                        ' two ratios. For example, factor 4 with ratios 2 and 1
                                        ' gives 2; with calibration 10 and value 500000 the
                                        ' reading is 5000000, and 2 times that is 10000000, which
                                        ' is above 8388600, so the slot is flagged.
                                        Dim alt_a As Double = Convert.ToDouble(app_type_1_chn_row("fixed_conversion_factor").ToString()) / (Convert.ToDouble(app_type_1_chn_row("magnelab_ratio")) * Convert.ToDouble(app_type_1_chn_row("sensor_ratio")))
                                        Dim current_eng_value As Double = Convert.ToDouble(zero_ts_row("data_value").ToString())
                                        Dim temp_eng_value As Double = pressure_calib_value * current_eng_value
                                        Dim temp_ts_value_display As Double = Math.Abs(alt_a * temp_eng_value)
                                        '***Check if reading is overrage or not
                                        If temp_ts_value_display > 8388600 Then
                                            previous_overrage_slot_array.Add(current_slot)
                                            return_bool = True
                                        End If
                                    End If
                                End If
                            Next
                        End If
                    Next
                    If previous_overrage_slot_array.Count > 0 Then
                        For Each temp_overrage_slot As String In previous_overrage_slot_array
                            current_slot = temp_overrage_slot
                            ' Each slot goes on its own line, and the string starts with a line
                            ' break. For example, slots 1 and 3 give a newline, "1 - Overrange
                            ' warning", a newline, "3 - Overrange warning".
                            return_overange_messages = return_overange_messages & Environment.NewLine & current_slot & " - Overrange warning"
                        Next
                    End If
                End If
            End If

        Catch ex As Exception
            ' A failure is reported the same way as an overrange, so callers cannot tell the two
            ' apart from the Boolean alone.
            return_bool = True

        End Try

        Return return_bool

    End Function

End Class
