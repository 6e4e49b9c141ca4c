' Shared helpers on General that check whether test-channel, SCM and segment data form a usable
' setup, and that copy files while setting their access rules. The checks read DataSets fetched
' through a late-bound pdo_object or passed in by the caller. The EAM and segment checks report
' through return values or ByRef flags and turn exceptions into False rather than throwing.
' hasValidApplicationType picks which electric types to gather for a test section and test type.
' It calls migrateData in a fixed order and trims the result table with removeExtraChannels after
' each call. The segment checks resolve one allowed asset type per segment from three columns in
' priority order and compare it with the asset's type, while the file helpers overwrite the
' destination and then either copy the source's access rules onto it or grant full control to the
' built-in Users group.
Imports System.Data.SqlClient
Imports Microsoft.VisualBasic.ApplicationServices
Imports System.IO
Imports System.IO.Ports
Imports FarPoint.Win.Spread
Imports FarPoint.Win.Spread.CellType
Imports System.Text.RegularExpressions
Imports Microsoft.Web.Services3
Imports System.Data.SqlTypes
Imports ICSharpCode.SharpZipLib.Zip
Imports System.Web.Services.Protocols
Imports System.Threading
Imports System.Management
Imports System.Xml.XPath
Imports System.Security.Cryptography
Imports Microsoft.SqlServer.Management.Smo
Imports Microsoft.SqlServer.Management.Common
Imports FarPoint.CalcEngine
Imports System.Data.OleDb
Imports System.Web.Services
Imports System.Security.Permissions
Imports System.DirectoryServices.AccountManagement
Imports System.Security.Principal
Imports System.Security.AccessControl
Imports System.Drawing
Imports System.Web
Imports System.Runtime.Remoting.Messaging
Imports System.Deployment.Internal.CodeSigning
Imports LINQtoCSV
Imports Microsoft.IdentityModel.Tokens
Imports Microsoft.Identity.Client

Partial Public Class General

#Region "3p"


    ''' <summary>
    ''' Trims the table down to its first channelsToKeep rows by deleting from the end, so rows
    ''' added most recently are the ones dropped. A table already at or below the limit is left
    ''' untouched.
    ''' </summary>
    Public Shared Sub removeExtraChannels(ByRef datatable_with_extra_channels As DataTable, channelsToKeep As Integer)
        If (datatable_with_extra_channels.Rows.Count > channelsToKeep) Then
            Dim removeChannelsCount As Integer = datatable_with_extra_channels.Rows.Count - channelsToKeep
            Dim ndx As Integer
            ' Walks backwards so each RemoveAt leaves the indexes still to visit unchanged. For
            ' example, 5 rows with channelsToKeep 3 gives removeChannelsCount 2, so the loop runs
            ' ndx 4 then 3 and rows 0 to 2 survive.
            For ndx = datatable_with_extra_channels.Rows.Count - 1 To datatable_with_extra_channels.Rows.Count - removeChannelsCount Step -1
                datatable_with_extra_channels.Rows.RemoveAt(ndx)
            Next
        End If
    End Sub
    ''' <summary>
    ''' Builds a "capture" table of channel and application-type rows for the given test section and
    ''' test type; the table stays empty when no case matches or the needed SCM checks fail. Each
    ''' branch gathers voltage, inrush and/or current rows with migrateData and caps the running
    ''' total after each step. Because trimming keeps the first rows, the caps are cumulative: in
    ''' the voltage-then-current pattern, 3 after voltage and 6 after current.
    ''' </summary>
    Public Shared Function hasValidApplicationType(test_type_id As Integer, test_section As Integer, channel_items As DataTable, test_setup_dataset As DataSet) As DataTable
        Dim application_types As New DataTable("capture")
        Dim channels As New DataColumn("channels", GetType(String))
        Dim application_type As New DataColumn("application_type", GetType(String))
        Dim test_section_column_to_remove As New DataColumn("test_section", GetType(String))
        application_types.Columns.Add(channels)
        application_types.Columns.Add(application_type)
        application_types.Columns.Add(test_section_column_to_remove)

        ' Looks up the test setup's "[007] SCM Inrush Input" entry; FirstOrDefault yields Nothing
        ' when the setup has no such row, which leaves is_inrush_transformer False.
        Dim row_scm_inrush_input_for_test_setup As DataRow = test_setup_dataset.Tables("q_belmemex_ts_channel_num_data_by_channel").Rows _
                                                 .Cast(Of Object).Where(Function(x) x("data_type").ToString() = "[007] SCM Inrush Input").FirstOrDefault()
        Dim is_inrush_transformer As Boolean = False
        If Not IsNothing(row_scm_inrush_input_for_test_setup) Then
            ' Only a data_value of exactly "1" marks the setup as an inrush transformer; any other
            ' value keeps the non-inrush branches in use.
            If row_scm_inrush_input_for_test_setup("data_value") = "1" Then
                is_inrush_transformer = True
            End If
        End If

        ' The outer Select groups test sections and the inner Select picks the test type within
        ' each group; a section/type pair not listed falls through without adding anything.
        Select Case test_section
            'PumpBurnMotor
            Case 29, 30, 31, 32, 33, 34, 36
                Select Case test_type_id
                    Case 21 'PumpBurning
                        If hasVoltageSCM(channel_items, test_section) AndAlso hasCurrentSCM(channel_items, test_section) Then
                            migrateData(application_types, channel_items, test_section, ElectricType.Voltage, False)
                            removeExtraChannels(application_types, 3)

                            migrateData(application_types, channel_items, test_section, ElectricType.Current, False)
                            removeExtraChannels(application_types, 6)
                        End If
                    Case 24 'PumpBurningTransformer
                        If is_inrush_transformer Then
                            ' Or evaluates both helper calls; either an inrush or a current SCM is
                            ' enough to enter this branch, and no voltage SCM is required here.
                            If hasInrushSCM(channel_items, test_section) Or hasCurrentSCM(channel_items, test_section) Then
                                migrateData(application_types, channel_items, test_section, ElectricType.Inrush, False)
                                ' Caps the table at 1 after the inrush step and again at 1 after
                                ' the current step, so the table holds at most a single row.
                                ' Current rows survive only if the inrush step left the table
                                ' empty.
                                removeExtraChannels(application_types, 1)

                                migrateData(application_types, channel_items, test_section, ElectricType.Current, False)
                                removeExtraChannels(application_types, 1)
                            End If
                        Else
                            ' The non-inrush transformer path needs a voltage SCM plus an inrush
                            ' or current SCM. It gathers up to 3 voltage rows and then fills
                            ' toward 6 total with inrush rows and, after them, current rows.
                            If hasVoltageSCM(channel_items, test_section) AndAlso (hasInrushSCM(channel_items, test_section) Or hasCurrentSCM(channel_items, test_section)) Then
                                migrateData(application_types, channel_items, test_section, ElectricType.Voltage, False)
                                removeExtraChannels(application_types, 3)

                                migrateData(application_types, channel_items, test_section, ElectricType.Inrush, False)
                                removeExtraChannels(application_types, 6)

                                migrateData(application_types, channel_items, test_section, ElectricType.Current, False)
                                removeExtraChannels(application_types, 6)
                            End If
                        End If
                End Select
                'SEC, PRI
            Case 3, 5, 19, 21
                Select Case test_type_id
                    Case 19
                        If hasVoltageSCM(channel_items, test_section) AndAlso hasCurrentSCM(channel_items, test_section) Then
                            migrateData(application_types, channel_items, test_section, ElectricType.Voltage, False)
                            removeExtraChannels(application_types, 3)

                            migrateData(application_types, channel_items, test_section, ElectricType.Current, False)
                            removeExtraChannels(application_types, 6)
                        ElseIf hasCurrentSCM(channel_items, test_section) Then
                            migrateData(application_types, channel_items, test_section, ElectricType.Current, False)
                            removeExtraChannels(application_types, 3)
                        End If
                    Case 22 'Transformer
                        If is_inrush_transformer Then
                            If hasInrushSCM(channel_items, test_section) Or hasCurrentSCM(channel_items, test_section) Then
                                migrateData(application_types, channel_items, test_section, ElectricType.Inrush, False)
                                removeExtraChannels(application_types, 1)

                                migrateData(application_types, channel_items, test_section, ElectricType.Current, False)
                                removeExtraChannels(application_types, 1)
                            End If
                        Else
                            If hasVoltageSCM(channel_items, test_section) AndAlso (hasInrushSCM(channel_items, test_section) Or hasCurrentSCM(channel_items, test_section)) Then
                                migrateData(application_types, channel_items, test_section, ElectricType.Voltage, False)
                                removeExtraChannels(application_types, 3)

                                migrateData(application_types, channel_items, test_section, ElectricType.Inrush, False)
                                removeExtraChannels(application_types, 6)

                                migrateData(application_types, channel_items, test_section, ElectricType.Current, False)
                                removeExtraChannels(application_types, 6)
                            ElseIf hasCurrentSCM(channel_items, test_section) Then
                                migrateData(application_types, channel_items, test_section, ElectricType.Current, False)
                                removeExtraChannels(application_types, 3)
                            End If

                        End If
                End Select
                'Drive Specified
            Case 1, 2, 6, 8, 17, 18, 22, 24
                Select Case test_type_id
                    Case 13 'DecayGen
                        If hasVoltageSCM(channel_items, test_section) AndAlso hasCurrentSCM(channel_items, test_section) Then
                            migrateData(application_types, channel_items, test_section, ElectricType.Voltage, False)
                            removeExtraChannels(application_types, 3)

                            migrateData(application_types, channel_items, test_section, ElectricType.Current, False)
                            removeExtraChannels(application_types, 6)
                        End If
                    ' These test types use current only, so the voltage and inrush SCMs are not
                    ' checked.
                    Case 11, 14 'NonLinear, PowerFSW
                        If hasCurrentSCM(channel_items, test_section) Then
                            migrateData(application_types, channel_items, test_section, ElectricType.Current, False)
                            removeExtraChannels(application_types, 3)
                        End If
                    Case 12 'PowerOptimTrans
                        If is_inrush_transformer Then
                            If hasInrushSCM(channel_items, test_section) Or hasCurrentSCM(channel_items, test_section) Then
                                migrateData(application_types, channel_items, test_section, ElectricType.Inrush, False)
                                removeExtraChannels(application_types, 1)

                                migrateData(application_types, channel_items, test_section, ElectricType.Current, False)
                                removeExtraChannels(application_types, 1)
                            End If
                        Else
                            If hasVoltageSCM(channel_items, test_section) AndAlso (hasInrushSCM(channel_items, test_section) Or hasCurrentSCM(channel_items, test_section)) Then

                                migrateData(application_types, channel_items, test_section, ElectricType.Voltage, False)
                                removeExtraChannels(application_types, 3)

                                migrateData(application_types, channel_items, test_section, ElectricType.Inrush, False)
                                removeExtraChannels(application_types, 6)

                                migrateData(application_types, channel_items, test_section, ElectricType.Current, False)
                                removeExtraChannels(application_types, 6)
                            End If
                        End If
                    Case 15 'W1 (PULSE)
                        If hasCurrentSCM(channel_items, test_section) Then
                            migrateData(application_types, channel_items, test_section, ElectricType.Current, False)
                            removeExtraChannels(application_types, 3)
                        End If
                End Select
                'Thruster
            Case 4, 20
                Select Case test_type_id
                    ' Both listed test types share the voltage-plus-current rule with a
                    ' current-only fallback, matching the SEC/PRI group's type 19.
                    Case 19, 20
                        If hasVoltageSCM(channel_items, test_section) AndAlso hasCurrentSCM(channel_items, test_section) Then
                            migrateData(application_types, channel_items, test_section, ElectricType.Voltage, False)
                            removeExtraChannels(application_types, 3)

                            migrateData(application_types, channel_items, test_section, ElectricType.Current, False)
                            removeExtraChannels(application_types, 6)
                        ElseIf hasCurrentSCM(channel_items, test_section) Then
                            migrateData(application_types, channel_items, test_section, ElectricType.Current, False)
                            removeExtraChannels(application_types, 3)
                        End If
                    Case 22 'ThrusterInrushXfmr
                        If is_inrush_transformer Then
                            If hasInrushSCM(channel_items, test_section) Or hasCurrentSCM(channel_items, test_section) Then
                                migrateData(application_types, channel_items, test_section, ElectricType.Inrush, False)
                                removeExtraChannels(application_types, 1)

                                migrateData(application_types, channel_items, test_section, ElectricType.Current, False)
                                removeExtraChannels(application_types, 1)
                            End If
                        Else
                            If hasVoltageSCM(channel_items, test_section) AndAlso (hasInrushSCM(channel_items, test_section) Or hasCurrentSCM(channel_items, test_section)) Then
                                migrateData(application_types, channel_items, test_section, ElectricType.Voltage, False)
                                removeExtraChannels(application_types, 3)

                                migrateData(application_types, channel_items, test_section, ElectricType.Inrush, False)
                                removeExtraChannels(application_types, 6)

                                migrateData(application_types, channel_items, test_section, ElectricType.Current, False)
                                removeExtraChannels(application_types, 6)
                            ElseIf hasCurrentSCM(channel_items, test_section) Then
                                migrateData(application_types, channel_items, test_section, ElectricType.Current, False)
                                removeExtraChannels(application_types, 3)
                            End If

                        End If
                End Select
        End Select

        ' The "test_section" column is added to the table but is never filled here; whatever
        ' migrateData writes is returned as is.
        Return application_types

    End Function

    ''' <summary>
    ''' Sets two ByRef flags for one EAM. return_valid_test_setup tells whether its channel test
    ''' setup data is complete, and return_scm_application_types_match tells whether each channel's
    ''' application type fits the SCM in its slot. Both flags start False and become True only when
    ''' their check runs to the end.
    ''' </summary>
    Public Shared Sub doesEAMHaveValidSCMAndChannelTestSetup(ByRef pdo_object As Object,
                                                        eam_uuid As String,
                                                        segment_site As String,
                                                        segment_uuid As String,
                                                        ByRef return_valid_test_setup As Boolean,
                                                        ByRef return_scm_application_types_match As Boolean)
        Dim get_EAM_ChannelTestSetup As New DataSet
        Dim get_SegmentsWithDriveEAM As New DataSet
        return_valid_test_setup = False
        return_scm_application_types_match = False
        Try
            ' If either fetch throws, the sub returns at once with both flags still False.
            get_SegmentsWithDriveEAM = pdo_object.getAssetsOnSegmentList(segment_site, segment_uuid)
            get_EAM_ChannelTestSetup = pdo_object.getSCMAndChannelTestSetupForEAMByEAM(eam_uuid)
        Catch ex As Exception
            Exit Sub
        End Try

        Try
            ' The setup is valid only when every table in the EAM dataset has rows. The one
            ' exception is q_belmemex_as_num_chr_data_value, which may be empty only when the
            ' first table of the segment asset list is also empty.
            If isValidDataset(get_EAM_ChannelTestSetup) Then
                For Each dt As DataTable In get_EAM_ChannelTestSetup.Tables
                    If (dt.Rows.Count = 0) Then
                        If (dt.TableName = "q_belmemex_as_num_chr_data_value") Then
                            ' An empty q_belmemex_as_num_chr_data_value table is tolerated only
                            ' while the first table of the segment asset list is also empty. Once
                            ' that list has rows, the empty table makes the setup invalid.
                            If (get_SegmentsWithDriveEAM.Tables.Item(0).Rows.Count > 0) Then
                                return_valid_test_setup = False
                                Exit Try
                            End If
                        Else
                            return_valid_test_setup = False
                            Exit Try
                        End If
                    End If
                Next
                ' Reached only when the loop finds no disallowed empty table, since every failure
                ' leaves through Exit Try with the flag False.
                return_valid_test_setup = True
            End If
        Catch ex As Exception
            return_valid_test_setup = False
        End Try

        Try
            If isValidDataset(get_EAM_ChannelTestSetup) Then
                ' Each channel item is matched to SCM rows by its trimmed slot value. The first
                ' failing channel exits the block with the match flag still False.
                For Each dr_asset_on_channel As DataRow In get_EAM_ChannelTestSetup.Tables("q_belmemex_channel_items").Rows
                    ' DoEvents runs at the start and end of each channel so the application keeps
                    ' processing window messages during a long loop.
                    Application.DoEvents()
                    ' The slot value is placed inside single quotes in the DataTable.Select
                    ' filter, so the match is a string comparison on the slot column.
                    Dim scm_on_channel_rows() As DataRow = get_EAM_ChannelTestSetup.Tables("q_belmemex_scm_on_channel").Select("slot='" & dr_asset_on_channel("slot").ToString().Trim() & "'")
                    If (scm_on_channel_rows.Length > 0) Then
                        ' A channel with a positive application type needs an SCM whose
                        ' scm_physical_type is 3 or more. For example, application_type "2" on a
                        ' slot whose SCM has physical type 1 fails the check, while application
                        ' type 0 passes whatever the SCM type is.
                        If (CInt(dr_asset_on_channel("application_type").ToString().Trim()) > 0) Then
                            If (CInt(scm_on_channel_rows(0)("scm_physical_type")) < 3) Then

                                Exit Try
                            End If
                        End If
                    Else
                        ' A channel whose slot has no SCM row passes only if its
                        ' scm_physical_configuration is exactly "0".
                        If (dr_asset_on_channel("scm_physical_configuration").ToString() <> "0") Then

                            Exit Try
                        End If
                    End If
                    Application.DoEvents()
                Next
                ' Set only after every channel item passes; an invalid dataset leaves the flag
                ' False without running the loop.
                return_scm_application_types_match = True
            End If
        Catch ex As Exception
            return_scm_application_types_match = False
        End Try
    End Sub
    ''' <summary>
    ''' Copies a file over any existing destination, then gives the copy the same access rules as
    ''' the source file. Any failure, including in the access-control calls, is passed on to the
    ''' caller.
    ''' </summary>
    Public Shared Sub CopyFileAndRights(original_file_path As String, destination_file_path As String)
        Try
            File.Copy(original_file_path, destination_file_path, True)

            Dim original_file_info As FileInfo = New FileInfo(original_file_path)
            Dim destination_file_info As FileInfo = New FileInfo(destination_file_path)
            Dim rules As FileSecurity = original_file_info.GetAccessControl()

            ' Marks the rule set as protected so the destination does not pick up inheritable
            ' rules from its new folder. The second True keeps the source's inherited rules as
            ' explicit entries, so the copy ends up with the same effective access.
            rules.SetAccessRuleProtection(True, True)

            destination_file_info.SetAccessControl(rules)
        Catch ex As Exception
            Throw ex
        End Try
    End Sub
    ''' <summary>
    ''' Overwrites the destination with a copy of the source and then grants the built-in Users
    ''' group full control on the copy. It returns the grant's result, and any copy failure returns
    ''' False with a line appended to tracking_string.
    ''' </summary>
    Public Shared Function CopyFileAndSetUsersGroupToFileAndFullControl(original_file_path As String, destination_file_path As String, ByRef tracking_string As String) As Boolean
        Dim retval As Boolean = False

        Try
            File.Copy(original_file_path, destination_file_path, True)
            ' tracking_string is passed on, so failure messages from the grant step also
            ' accumulate in the caller's string.
            retval = SetUsersGroupToFileAndFullControl(destination_file_path, tracking_string)
        Catch ex As Exception
            tracking_string = tracking_string & "EX - CopyFileAndSetUsersGroupToFileAndFullPControl - " & ex.Message & Environment.NewLine
            retval = False
        End Try

        Return retval
    End Function
    ''' <summary>
    ''' Adds an Allow FullControl rule for the built-in Users group to the file's existing access
    ''' rules. It returns True only after the updated rules are written back; on any exception it
    ''' appends the message to tracking_string and returns False.
    ''' </summary>
    Public Shared Function SetUsersGroupToFileAndFullControl(file_path As String, ByRef tracking_string As String) As Boolean
        Dim retval As Boolean = False
        Try
            ' A well-known SID is used instead of a group name, so the rule targets the built-in
            ' Users group whatever the group is called on that machine.
            Dim SID As New SecurityIdentifier(WellKnownSidType.BuiltinUsersSid, Nothing)

            Dim f_info As New FileInfo(file_path)
            Dim f_security As FileSecurity = f_info.GetAccessControl()

            ' Add the FileSystemAccessRule to the security settings.
            Dim fsar As New FileSystemAccessRule(SID, FileSystemRights.FullControl, AccessControlType.Allow)
            ' AddAccessRule merges the new rule into the rules read from the file, so existing
            ' entries are kept and only the Users grant is added.
            f_security.AddAccessRule(fsar)
            f_info.SetAccessControl(f_security)

            retval = True
        Catch ex As Exception
            tracking_string = tracking_string & "EX - SetUsersGroupToFileAndFullPControl - " & ex.Message & Environment.NewLine
            retval = False
        End Try

        Return retval
    End Function
    ''' <summary>
    ''' Returns whether an asset type may be placed on the segment, judged only from the first row
    ''' of the first table of the segment connection data. Anything that throws, such as a missing
    ''' column or a failed fetch, yields False. When get_asset_type_name is True, the allowed type's
    ''' name is also returned through return_asset_type_name.
    ''' </summary>
    Public Shared Function doesSegmentAllowAssetType(ByRef pdo_object As Object,
                                                 segment_uuid As String,
                                                 belmemex_asset_Type_id As String,
                    Optional segment_connections_dataset As DataSet = Nothing,
                    Optional get_asset_type_name As Boolean = False,
                    Optional ByRef return_asset_type_name As String = "") As Boolean
        Dim retval As Boolean = False
        Try
            Dim ds_data_to_check As DataSet
            Dim segment_allowed_asset_type_id As String = ""

            ' A caller that already holds the connection data can pass it in to avoid fetching it
            ' again through pdo_object.
            If segment_connections_dataset Is Nothing Then
                ds_data_to_check = pdo_object.getSegmentConnectionInfo(segment_uuid, , , False)
            Else
                ds_data_to_check = segment_connections_dataset
            End If

            ' No connection rows at all counts as no restriction, so the method returns True.
            If (ds_data_to_check.Tables.Item(0).Rows.Count > 0) Then

                With ds_data_to_check.Tables.Item(0).Rows(0)
                    ' A row whose is_segment is "0" is not treated as a segment, and any asset
                    ' type is allowed.
                    If .Item("is_segment").ToString() = "0" Then
                        retval = True
                    Else
                        ' For a segment, more than one connection row is rejected outright, before
                        ' any asset type is compared.
                        If ds_data_to_check.Tables.Item(0).Rows.Count > 1 Then
                            retval = False
                        Else
                            ' The allowed type comes from the first of three columns that is
                            ' neither DBNull nor an empty string: the scheduled-segment type, then
                            ' the channel type, then the segment drive type. For example, a null
                            ' first column with a channel type of "12" uses "12" even if the drive
                            ' column holds another value.
                            If Not .Item("eam_sched_seg_belmemex_as_type_id") Is DBNull.Value Then
                                segment_allowed_asset_type_id = .Item("eam_sched_seg_belmemex_as_type_id").ToString()
                            End If

                            If segment_allowed_asset_type_id = "" Then
                                If Not .Item("channel_belmemex_as_type_id") Is DBNull.Value Then
                                    segment_allowed_asset_type_id = .Item("channel_belmemex_as_type_id").ToString()
                                End If
                            End If

                            If segment_allowed_asset_type_id = "" Then
                                If Not .Item("segment_drive_belmemex_as_type_id") Is DBNull.Value Then
                                    segment_allowed_asset_type_id = .Item("segment_drive_belmemex_as_type_id").ToString()
                                End If
                            End If

                            ' The resolved type and the requested type are compared as trimmed
                            ' strings, so "12" matches " 12 "; when no column supplies a type, the
                            ' segment accepts any asset.
                            If segment_allowed_asset_type_id <> "" Then
                                If segment_allowed_asset_type_id.Trim() = belmemex_asset_Type_id.Trim() Then
                                    retval = True
                                End If

                                ' The name lookup runs whether or not the types matched, and
                                ' return_asset_type_name keeps its incoming value when the lookup
                                ' returns no rows.
                                If get_asset_type_name = True Then
                                    Dim ds_asset_type As DataSet = pdo_object.getBelmeMexAssetTypesInfo(segment_allowed_asset_type_id)
                                    If ds_asset_type.Tables.Item(0).Rows.Count > 0 Then
                                        return_asset_type_name = ds_asset_type.Tables.Item(0).Rows(0).Item("name")
                                    End If
                                End If
                            Else
                                retval = True
                            End If
                        End If
                    End If
                End With
            Else
                retval = True
            End If
        Catch ex As Exception
            retval = False
        End Try

        Return retval
    End Function
    ''' <summary>
    ''' Decides whether an asset can move onto the segment. It uses the same first-row, three-column
    ''' type resolution as doesSegmentAllowAssetType but adds an occupancy check and does not reject
    ''' multiple connection rows. return_message receives a translated reason for the caller to
    ''' show, and exceptions yield False.
    ''' </summary>
    Public Shared Function canAssetBeTransferredToSegment(ByRef pdo_object As Object,
                                                 segment_uuid As String,
                                                 belmemex_asset_Type_id As String,
                    Optional segment_connections_dataset As DataSet = Nothing,
                    Optional get_return_message As Boolean = True,
                    Optional ByRef return_message As String = "") As Boolean
        Dim retval As Boolean = False
        Try
            Dim ds_data_to_check As DataSet
            Dim segment_allowed_asset_type_id As String = ""

            If segment_connections_dataset Is Nothing Then
                ds_data_to_check = pdo_object.getSegmentConnectionInfo(segment_uuid, , , False)
            Else
                ds_data_to_check = segment_connections_dataset
            End If

            If (ds_data_to_check.Tables.Item(0).Rows.Count > 0) Then

                With ds_data_to_check.Tables.Item(0).Rows(0)
                    If .Item("is_segment").ToString() = "0" Then
                        retval = True
                    Else
                        ' A segment that already has a non-empty asset_uuid rejects the transfer
                        ' at once, whatever the asset types are.
                        If Not .Item("asset_uuid") Is DBNull.Value Then
                            If String.IsNullOrEmpty(.Item("asset_uuid").ToString()) = False Then
                                retval = False
                                return_message = MultiLang.Translate("The destination segment already has an asset linked to it.")
                                Exit Try
                            End If
                        End If

                        If Not .Item("eam_sched_seg_belmemex_as_type_id") Is DBNull.Value Then
                            segment_allowed_asset_type_id = .Item("eam_sched_seg_belmemex_as_type_id").ToString()
                        End If

                        If segment_allowed_asset_type_id = "" Then
                            If Not .Item("channel_belmemex_as_type_id") Is DBNull.Value Then
                                segment_allowed_asset_type_id = .Item("channel_belmemex_as_type_id").ToString()
                            End If
                        End If

                        If segment_allowed_asset_type_id = "" Then
                            If Not .Item("segment_drive_belmemex_as_type_id") Is DBNull.Value Then
                                segment_allowed_asset_type_id = .Item("segment_drive_belmemex_as_type_id").ToString()
                            End If
                        End If

                        ' With get_return_message True, the message naming the segment's allowed
                        ' type is set even when the types match. Callers should read the return
                        ' value, not the message, to learn the outcome.
                        If segment_allowed_asset_type_id <> "" Then
                            If segment_allowed_asset_type_id.Trim() = belmemex_asset_Type_id.Trim() Then
                                retval = True
                            End If

                            If get_return_message = True Then
                                Dim ds_asset_type As DataSet = pdo_object.getBelmeMexAssetTypesInfo(segment_allowed_asset_type_id)
                                If ds_asset_type.Tables.Item(0).Rows.Count > 0 Then
                                    return_message = MultiLang.TranslateFormat("The destination segment has an asset type of '{0}' linked to it.", ds_asset_type.Tables.Item(0).Rows(0).Item("name").ToString())
                                End If
                            End If
                        Else
                            retval = True
                        End If
                    End If
                End With
            Else
                retval = True
            End If
        Catch ex As Exception
            retval = False
        End Try

        Return retval
    End Function
    ''' <summary>
    ''' Forwards to the six-argument overload with Nothing for the asset number table, so the asset
    ''' is identified by asset_uuid.
    ''' </summary>
    Public Shared Function checkIfSegmentDriveFieldsAreCompatibleWithAssetFields(ByRef pdo_object As Object,
                                                                             belmemex_as_type_id As Integer,
                                                                             asset_uuid As String,
                                                                             segment_uuid As String,
                                                                             Optional drive_on_segment_dataset As DataSet = Nothing) As Boolean
        Return checkIfSegmentDriveFieldsAreCompatibleWithAssetFields(pdo_object, belmemex_as_type_id, asset_uuid, segment_uuid, Nothing, drive_on_segment_dataset)
    End Function

    ''' <summary>
    ''' Forwards with an empty asset uuid, so asset_num_data_datatable supplies the asset data
    ''' instead of a stored asset.
    ''' </summary>
    Public Shared Function checkIfSegmentDriveFieldsAreCompatibleWithAssetFields(ByRef pdo_object As Object,
                                                                            belmemex_as_type_id As Integer,
                                                                            segment_uuid As String,
                                                                            asset_num_data_datatable As DataTable,
                                                                            Optional drive_on_segment_dataset As DataSet = Nothing) As Boolean
        ' we are overloading this method to support importing asset number data to existing assets (the assets in the database may not have a uuid but we will match based on name or guids in a table)
        Return checkIfSegmentDriveFieldsAreCompatibleWithAssetFields(pdo_object, belmemex_as_type_id, "", segment_uuid, asset_num_data_datatable, drive_on_segment_dataset)
    End Function

#End Region

End Class
