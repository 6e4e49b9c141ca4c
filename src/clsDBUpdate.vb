' Upgrades a database's reference data from versioned XML script files kept under one script
' folder, and shows progress on optional labels. The constructor builds every script path from
' that folder. checkReferencesUpdateRoutine splits "structure.update.insert" version strings, runs
' pre1004Routine, then the insert routine, then the update routine, and rebuilds the version
' string from the array those routines advance. In network and utility modes each long step polls
' checkIfParentWantsToStopProcess and clears _runningProcess when told to stop. In mcegold and
' utility modes a failure starts the backup recovery sequence, and a successful run with changes
' deletes the backup database.
Imports System.Data.SqlClient
Imports System.IO
Imports System.ComponentModel
Imports Microsoft.SqlServer.Management.Smo
Imports Microsoft.SqlServer.Management.Common
Imports System.Xml
Imports System.Data.OleDb
Imports System.DirectoryServices.AccountManagement
Imports ICSharpCode.SharpZipLib
Imports System.Net.Mail
Imports System.Data.Common
Imports System.Data.Odbc
Imports System.Net.Http
Imports Newtonsoft.Json
Imports Newtonsoft.Json.Linq


Partial Public Class clsDBUpdate

    ''' <summary>
    ''' Both SetConnToken and the constructor set its timeOut to 900 before storing it.
    ''' </summary>
    Private _connectToken As ConnectionToken
    Private _parentForm As Object
    Private _transformDefFilePath As String = ""
    Private _specialCaseFilePath As String = ""
    Private _structureUpdatePath As String = ""
    Private _insertFullFilePath As String = ""
    Private _specialCasePreInsertFilePath As String = ""
    Private _specialCasePostInsertFilePath As String = ""
    Private _updateFilePath As String = ""
    Private _specialCasePreUpdateFilePath As String = ""
    Private _specialCasePostUpdateFilePath As String = ""
    Private _specialCaseNPUpdatePath As String = ""
    Private _imagesFolderSubPath As String = ""
    Private _imagesDriveFolderSubPath As String = ""
    Private _userRightsDefFilePath As String = ""
    Private _specialCaseTemplates As DataSet
    Private _logName As String = ""
    Private _sqlTablesStructure As New DataSet
    Private _tableKeysDS As New DataSet
    Private _BELMEMEX_SITE As String = "000003F0066FD34F"
    ''' <summary>
    ''' Set once in the constructor. At most one of IsMCEGoldMode, IsNetworkMode and IsUtilityMode
    ''' is true, and together they decide stop polling, error display, the user-rights path and
    ''' backup handling.
    ''' </summary>
    Private _applicationMode As updatedb_app_mode

    ''' <summary>
    ''' _localSRV, _databaseName and _localMDFPath are handed to the backup deletion and backup
    ''' recovery calls in checkReferencesUpdateRoutine.
    ''' </summary>
    Private _localSRV As New SQLSMO_Interface
    Private _databaseName As String
    Private _localMDFPath As String = ""

    ''' <summary>
    ''' _updateColor marks the version label of the routine that is running; _regularColor restores
    ''' it when that routine or the whole check ends.
    ''' </summary>
    Private _updateColor As Color = Color.DarkGreen
    Private _regularColor As Color = Color.FromArgb(255, 0, 0, 0)

    ''' <summary>
    ''' Set True when checkReferencesUpdateRoutine starts in network or utility mode, and set False
    ''' wherever a routine leaves because the parent asked it to stop; the normal path leaves it as
    ''' it is.
    ''' </summary>
    Private _runningProcess As Boolean = False
    ''' <summary>
    ''' Copied from checkReferencesUpdateRoutine's arguments only in network and utility modes; in
    ''' mcegold mode both keep their earlier values.
    ''' </summary>
    Private _runOnSpecificSite As Boolean = False
    Private _specificSiteCode As String = ""

    Public ReadOnly Property IsMCEGoldMode() As Boolean
        Get
            If _applicationMode = updatedb_app_mode.mcegold Then Return True Else Return False
        End Get
    End Property
    Public ReadOnly Property IsNetworkMode() As Boolean
        Get
            If _applicationMode = updatedb_app_mode.network Then Return True Else Return False
        End Get
    End Property

    Public ReadOnly Property IsUtilityMode() As Boolean
        Get
            If _applicationMode = updatedb_app_mode.utility Then Return True Else Return False
        End Get
    End Property


    ''' <summary>
    ''' Replaces the connection token and forces its timeOut to 900, as the constructor does. The
    ''' parameter is Object, so timeOut is set through late binding and fails at run time if the
    ''' token has no such member.
    ''' </summary>
    Public Sub SetConnToken(ByVal connect_token As Object)
        connect_token.timeOut = 900
        _connectToken = connect_token
    End Sub

    Public ReadOnly Property IsProcessRunning() As String
        Get
            Return _runningProcess
        End Get
    End Property


    ''' <summary>
    ''' Stores the parent form, mode and connection token, then builds each script and image path as
    ''' a fixed file name under script_folder_full_path; only the user-rights file location depends
    ''' on the mode. No file is checked for existence here, so a missing file shows up only when a
    ''' routine opens it.
    ''' </summary>
    Public Sub New(ByRef parent_form As Object, ByVal application_mode As Integer, ByVal script_folder_full_path As String, ByVal connection_token As Object)
        _parentForm = parent_form
        _applicationMode = application_mode
        _connectToken = connection_token
        _connectToken.timeOut = 900
        ' special case file to run
        _transformDefFilePath = Path.Combine(script_folder_full_path, "refTransform.tdf")
        _specialCaseFilePath = Path.Combine(script_folder_full_path, "s_case.dbu")

        ' databasename  - used for the database creation scripts
        _structureUpdatePath = Path.Combine(script_folder_full_path, "mcegold.dbu")

        ' file for referencellist inserts
        _insertFullFilePath = Path.Combine(script_folder_full_path, "refInsert.idf")
        _specialCasePreInsertFilePath = Path.Combine(script_folder_full_path, "s_case_pre_insert.idf")
        _specialCasePostInsertFilePath = Path.Combine(script_folder_full_path, "s_case_post_insert.idf")

        ' file for referencellist updates
        _updateFilePath = Path.Combine(script_folder_full_path, "refupdate.udf")
        _specialCasePreUpdateFilePath = Path.Combine(script_folder_full_path, "s_case_pre_update.udf")
        _specialCasePostUpdateFilePath = Path.Combine(script_folder_full_path, "s_case_post_update.udf")
        ' refNPUpdate.udf is read only by pre1004Routine.
        _specialCaseNPUpdatePath = Path.Combine(script_folder_full_path, "refNPUpdate.udf")

        ' images path for repopulating images
        _imagesFolderSubPath = Path.Combine(script_folder_full_path, "update_images")
        _imagesDriveFolderSubPath = Path.Combine(script_folder_full_path, "drive_update_images")

        If IsMCEGoldMode Or IsUtilityMode Then
            _userRightsDefFilePath = script_folder_full_path
            Dim bin_folder_found = False
            Dim found_folder As Boolean = True
            Do
                Dim this_folder As New System.IO.DirectoryInfo(_userRightsDefFilePath)
                ' Names are compared in lower case, so UI and Ui also match. A folder is tested
                ' before the loop moves up, so a script folder named ui resolves to its own
                ' parent.
                If this_folder.Name.ToLower = "ui" Then
                    found_folder = False
                ElseIf this_folder.Name.ToLower = "bin" Then
                    bin_folder_found = True
                End If
                Dim parent_folder As System.IO.DirectoryInfo = System.IO.Directory.GetParent(_userRightsDefFilePath)
                If parent_folder Is Nothing Then
                    _userRightsDefFilePath = ""
                Else
                    _userRightsDefFilePath = parent_folder.FullName
                End If
                If _userRightsDefFilePath = "" Then
                    _userRightsDefFilePath = script_folder_full_path
                    found_folder = False
                End If
            Loop Until found_folder = False
            _userRightsDefFilePath = Path.Combine(_userRightsDefFilePath, "Utility")
            If bin_folder_found Then
                _userRightsDefFilePath = Path.Combine(_userRightsDefFilePath, "bin")
            End If
            _userRightsDefFilePath = Path.Combine(_userRightsDefFilePath, "Req", "userRight.def")

        Else
            ' Network mode keeps userRight.def directly in the script folder.
            _userRightsDefFilePath = Path.Combine(script_folder_full_path, "userRight.def")
        End If


    End Sub

    ''' <summary>
    ''' Both version strings need at least three dot-separated integer parts, ordered structure,
    ''' update, insert; 1004.012.035 gives structure 1004, update 12 and insert 35. Returns True
    ''' only when a step reported a change and no exception escaped. current_version is ByRef: on
    ''' success it receives the rebuilt version, and on failure it keeps the value passed in.
    ''' </summary>
    Public Function checkReferencesUpdateRoutine(ByRef current_version As String, active_db_version As String, ByVal upgrade_to_1004 As Boolean, Optional ByRef status_label As Label = Nothing, Optional ByRef detail_status_label As Label = Nothing, Optional ByVal run_on_specific_site As Boolean = False, Optional ByVal specific_site_code As String = "", Optional ByRef current_update_label As Label = Nothing, Optional ByRef current_insert_label As Label = Nothing) As Boolean
        Dim changes_made As Boolean = False
        Dim log_string As String = ""
        Dim start_time As DateTime = DateTime.Now
        Dim versions_array() As String
        Dim current_db_version As Integer
        Dim current_db_insert As Integer
        Dim current_db_update As Integer
        Dim active_db_structure As Integer
        Dim active_db_insert As Integer
        Dim active_db_update As Integer

        Try
            ' decompose the current version
            If IsNetworkMode Or IsUtilityMode Then
                ' The stop flag and the site selection are recorded only in the modes that accept
                ' a stop request from the parent.
                _runningProcess = True
                _runOnSpecificSite = run_on_specific_site
                _specificSiteCode = specific_site_code
            End If
            ' versions_array is passed to both routines. The insert routine overwrites element 2
            ' with each completed insert number as a three-digit string, so the array must keep
            ' its three elements until current_version is rebuilt below.
            versions_array = current_version.Split(".")
            current_db_version = CInt(versions_array(0))
            current_db_update = CInt(versions_array(1))
            current_db_insert = CInt(versions_array(2))


            ' decompose the active version
            active_db_structure = CInt(active_db_version.Split(".")(0))
            active_db_update = CInt(active_db_version.Split(".")(1))
            active_db_insert = CInt(active_db_version.Split(".")(2))

            ' Order matters: pre1004Routine runs first, then inserts, then updates. Each is given
            ' the active structure version and the shared changes_made flag, which any of them may
            ' set to True.
            pre1004Routine(active_db_structure, upgrade_to_1004, changes_made)

            referenceInsertRoutine(active_db_structure, active_db_insert, current_db_version, current_db_insert, versions_array, log_string, changes_made, status_label, detail_status_label, current_insert_label, versions_array(1))
            referenceUpdateRoutine(active_db_structure, active_db_update, current_db_version, current_db_update, versions_array, log_string, changes_made, status_label, detail_status_label, current_update_label, versions_array(2))


            ' The closing entry and elapsed time are added only when some routine logged
            ' something, so a run with nothing to do writes no log.
            If log_string <> "" Then
                log_string = log_string & "REFERENCE Updates finished" & Environment.NewLine & "** " & getTimeLapse(start_time) & " **" & Environment.NewLine
            End If

            ' Rejoined after both routines so the caller gets the last completed versions. For
            ' example, 1004.012.035 becomes 1004.012.040 after inserts up to 40.
            current_version = versions_array(0) & "." & versions_array(1) & "." & versions_array(2)


            If Not current_update_label Is Nothing Then
                current_update_label.ForeColor = _regularColor
                current_update_label.Text = versions_array(1)
                Application.DoEvents()
            End If
            If Not current_insert_label Is Nothing Then
                current_insert_label.ForeColor = _regularColor
                current_insert_label.Text = versions_array(2)
                Application.DoEvents()
            End If

            ' The backup database is removed only in mcegold and utility modes and only after a
            ' change; a run with no changes keeps it.
            If IsMCEGoldMode Or IsUtilityMode Then
                If changes_made Then
                    If Not detail_status_label Is Nothing Then
                        detail_status_label.Text = ""
                        Application.DoEvents()
                    End If
                    If Not status_label Is Nothing Then
                        status_label.Text = MultiLang.Translate("Database update : Removing backup database")
                        Application.DoEvents()
                    End If

                    deleteBackUpDB(_localMDFPath, log_string)
                End If
            End If


        Catch ex As Exception
            ' Any exception, including one from a malformed version string, is shown and followed
            ' by the backup recovery sequence in mcegold and utility modes. In network mode it is
            ' swallowed and the method just returns False.
            If IsMCEGoldMode Or IsUtilityMode Then
                Debug.DisplayError(ex, "")
                runBackupDBRecoverySequence(_localSRV, _databaseName, log_string, status_label)
            End If
            changes_made = False
            current_version = current_version

        Finally
            ' The accumulated log is written to _logName whether the run succeeded or failed, as
            ' long as something was logged.
            If log_string <> "" Then
                createLog(log_string, _logName, False)
            End If
        End Try

        Return changes_made
    End Function

    ''' <summary>
    ''' Runs when the active structure is below 1004 or the upgrade is forced. Each row of
    ''' refNPUpdate.udf sets column col_name to col_val on every ref_BelmeMex_grp_as_nc_type row with
    ''' the same nc type, and stamps gmt_last_updated. Nothing happens when the file is missing.
    ''' </summary>
    Public Sub pre1004Routine(ByVal active_db_struct_version As Integer, ByVal upgrade_to_1004 As Boolean, ByRef changes_made As Boolean)
        ' Runs for any structure below 1004 or when forced; a forced run on a newer structure
        ' repeats the same writes.
        If active_db_struct_version < 1004 Or upgrade_to_1004 Then

            Dim ref_BelmeMex_grp_ass_nctype_Query As DataSet

            ' BELMEMEX-4594 TD - nameplate set nc types as required when data exists
            ' BELMEMEX-4596 DB update - update refBelmeMex_nameplate to set nc types as required when data exists
            ' BELMEMEX-4597 DB update - update refBelmeMex_engine_data_nc to set nc types as required when data exists


            ref_BelmeMex_grp_ass_nctype_Query = getTableQuery("ref_BelmeMex_grp_as_nc_type", "")

            ' The reference table is queried with an empty filter before the file check, so the
            ' query runs even when refNPUpdate.udf is absent.
            Dim grp_associated_dataset As New DataSet
            If File.Exists(_specialCaseNPUpdatePath) Then
                grp_associated_dataset = General.getEncodedXMLFileWithUnknownEncoding(_specialCaseNPUpdatePath)

                ' eng nc table
                For Each cur_group_ass_data As DataRow In grp_associated_dataset.Tables("ref_BelmeMex_nameplate").Rows
                    ' A stop request leaves before UpdateDatatable, so none of the in-memory
                    ' changes made so far are written.
                    If IsNetworkMode Or IsUtilityMode Then
                        If checkIfParentWantsToStopProcess() Then
                            _runningProcess = False
                            Exit Sub
                        End If
                    End If
                    ' Each file row is handled in its own Try. A row with a missing field or an
                    ' unknown column name is reported (mcegold and utility modes only) and
                    ' skipped, while the remaining rows continue.
                    Try
                        Dim nc_type As String = cur_group_ass_data.Item("nc_type_id")
                        Dim column_name As String = cur_group_ass_data.Item("col_name")
                        Dim col_value As String = cur_group_ass_data.Item("col_val")
                        Dim gmt_last_updated As String = cur_group_ass_data.Item("gmt_last_updated")

                        ' Matching is done in memory on the loaded table, not by a new database
                        ' query.
                        Dim found_nc_type_rows() As DataRow = ref_BelmeMex_grp_ass_nctype_Query.Tables(0).Select("belmemex_as_nc_type_id = '" & nc_type & "'")

                        ' NC Type - Asset (7)
                        If nc_type = "7" Then
                            ' Rule 5 - If BelmeMex Struct constraint column does not have any value then it is set to passed value
                            For Each gr As DataRow In found_nc_type_rows
                                ' For nc type 7 an empty column is filled and a differing value is
                                ' replaced. With col_val 1, both a null and a 0 become 1 and take
                                ' the file row's gmt_last_updated.
                                If IsDBNull(gr.Item(column_name)) Then
                                    gr.Item(column_name) = MultiLang.ParseNumberToInvariantCulture(col_value)
                                    gr.Item("gmt_last_updated") = gmt_last_updated
                                Else
                                    If Not gr.Item(column_name) = col_value Then
                                        gr.Item(column_name) = MultiLang.ParseNumberToInvariantCulture(col_value)
                                        gr.Item("gmt_last_updated") = gmt_last_updated
                                    End If
                                End If
                            Next
                        Else
                            For Each gr As DataRow In found_nc_type_rows
                                ' Other nc types only overwrite values that already exist and
                                ' differ. With col_val 1, a null stays null while a 0 becomes 1.
                                If Not IsDBNull(gr.Item(column_name)) AndAlso Not gr.Item(column_name) = col_value Then
                                    gr.Item(column_name) = MultiLang.ParseNumberToInvariantCulture(col_value)
                                    gr.Item("gmt_last_updated") = gmt_last_updated
                                End If
                            Next
                        End If
                    Catch ex As Exception
                        If IsMCEGoldMode Or IsUtilityMode Then
                            Debug.DisplayError(ex, "")
                        End If
                    End Try
                Next

                ' All changed rows are written in one UpdateDatatable call after the loop, and the
                ' tables are then cleared.
                Dim grp_associated_datatable As DataTable = ref_BelmeMex_grp_ass_nctype_Query.Tables(0)
                UpdateDatatable(grp_associated_datatable, Nothing, "")
                ref_BelmeMex_grp_ass_nctype_Query.Tables.Clear()
                ' changes_made is set whenever the file exists and the loop completes, even if no
                ' row actually differed.
                changes_made = True
            End If
        End If
    End Sub

    ''' <summary>
    ''' For an intended version A.B.C, the structure file must contain A, the insert file C and the
    ''' update file B. The first failed check exits the Try and leaves the result False. A version
    ''' with fewer than three parts throws on indexing and is also reported as False.
    ''' </summary>
    Public Function doesUpdateVersionExistInScripts(ByVal intended_db_verision As String) As Boolean
        Dim does_update_version_exist As Boolean = False
        Dim full_file_path As String
        Try
            Dim versions_arry() As String = intended_db_verision.Split(".")

            full_file_path = _structureUpdatePath
            If Not checkUpdateFileForVersion(full_file_path, versions_arry(0)) Then
                Exit Try
            End If

            full_file_path = _insertFullFilePath
            If Not checkUpdateFileForVersion(full_file_path, versions_arry(2)) Then
                Exit Try
            End If

            full_file_path = _updateFilePath
            If Not checkUpdateFileForVersion(full_file_path, versions_arry(1)) Then
                Exit Try
            End If

            does_update_version_exist = True

        Catch ex As Exception

        End Try

        Return does_update_version_exist
    End Function

    ''' <summary>
    ''' Reads the file through General.getEncodedXMLFile into a stream and checks it in one of two
    ''' ways, chosen by extension. Any read or parse error is swallowed and gives False.
    ''' </summary>
    Public Function checkUpdateFileForVersion(ByVal full_file_path As String, ByVal version_to_find As String) As Boolean
        Dim does_version_match As Boolean = False
        Try

            Dim xml_data As New MemoryStream
            Dim updateXMLDS As New DataSet
            General.getEncodedXMLFile(full_file_path, xml_data)
            ' .dbu structure files are loaded as a DataSet, and a version counts as present when a
            ' table named update_<version> exists, such as update_1004.
            If full_file_path.EndsWith(".dbu") Then
                updateXMLDS.ReadXml(xml_data)
                ' check dataset contains the version in question
                If updateXMLDS.Tables.Contains("update_" & version_to_find) Then does_version_match = True
            Else
                Dim document As XmlDocument = New XmlDocument
                Dim reader As XmlTextReader = New XmlTextReader(xml_data)
                ' With XmlResolver set to Nothing, the reader does not fetch external DTDs or
                ' entities referenced by the file.
                reader.XmlResolver = Nothing
                Dim nodes As XmlNode
                Dim found_version As String = ""
                document.Load(reader)
                ' ChildNodes(1) takes the second top-level node as the list of version entries.
                ' This is the same layout referenceInsertRoutine reads, where it prepends
                ' document.FirstChild to each entry.
                nodes = document.ChildNodes(1)
                If nodes.HasChildNodes Then
                    ' Only the last entry is examined, and with no entries the result stays False.
                    ' Its name is lowercased, stripped of version. and split on dots, and the part
                    ' after the structure number is compared, so version.1004.035 yields 035.
                    Dim version_node As XmlNode = nodes.ChildNodes.Item(nodes.ChildNodes.Count - 1)
                    found_version = version_node.Name.ToLower.Replace("version.", "")
                    found_version = found_version.Split(".")(1)
                    If found_version >= version_to_find Then does_version_match = True
                End If

            End If

        Catch ex As Exception

        End Try
        Return does_version_match
    End Function

    ''' <summary>
    ''' Applies each block of refInsert.idf whose insert number is above current_insert_version and
    ''' at most active_db_insert, and whose structure number does not exceed the active structure.
    ''' current_version_holder(2) advances after every completed block. Errors are logged and
    ''' rethrown to the caller, but a failed DeleteDatatable or InsertDatatable leaves quietly
    ''' through Exit Try.
    ''' </summary>
    Public Sub referenceInsertRoutine(active_db_struct_version As Integer, active_db_insert As Integer, current_db_version As Integer, current_insert_version As Integer, ByRef current_version_holder() As String, ByRef log_string As String, ByRef changes_made As Boolean, ByRef status_label As Label, ByRef detail_status_label As Label, Optional ByRef current_insert_label As Label = Nothing, Optional ByVal update_version As String = "")
        ' inserts
        If IsNetworkMode Or IsUtilityMode Then
            If checkIfParentWantsToStopProcess() Then
                _runningProcess = False
                Exit Sub
            End If
        End If

        ' The label turns to _updateColor on entry. The Finally below restores it only when the
        ' version test lets the Try run; otherwise checkReferencesUpdateRoutine resets it
        ' afterwards.
        If Not current_insert_label Is Nothing Then
            current_insert_label.ForeColor = _updateColor
            Application.DoEvents()
        End If

        ' Nothing is read when the database is already at or above the active insert version.
        If active_db_insert > current_insert_version Then

            Dim xml_data As New MemoryStream
            Dim updateXMLDS As New DataSet
            General.getEncodedXMLFile(_insertFullFilePath, xml_data)

            Dim no_updates_to_run As Integer = 1
            Dim total_updates_to_run As Integer = 0
            Dim tableIndex As Integer
            Dim tablesCount As Integer
            Dim updateData As DataSet

            Try
                Dim document As XmlDocument = New XmlDocument
                Dim reader As XmlTextReader = New XmlTextReader(xml_data)
                reader.XmlResolver = Nothing
                Dim nodes As XmlNode
                Dim xmlInsertData As DataSet
                document.Load(reader)
                nodes = document.ChildNodes(1)

                If nodes.HasChildNodes Then
                    For a As Integer = 0 To nodes.ChildNodes.Count - 1
                        Dim version_node As XmlNode = nodes.ChildNodes.Item(a)
                        Dim insert_version As Integer = 0
                        Dim deletion_version As Integer = 0
                        Dim s_strings() As String
                        ' Entry names are split on dots: element 1 is the structure version the
                        ' block needs and element 2 its insert number, so version.1004.036 means
                        ' structure 1004, insert 36. A name with fewer parts throws here, and the
                        ' Catch logs and rethrows it.
                        s_strings = version_node.Name.Split(".")


                        insert_version = s_strings(1)
                        deletion_version = s_strings(2)
                        'execute updates >= current db version 
                        If insert_version <= active_db_struct_version And deletion_version <= active_db_insert Then

                            ' if processing insert before deleting do counting
                            If deletion_version > current_insert_version Then

                                ' total_updates_to_run is fixed once, on the first block applied,
                                ' as the active minus the current insert version; current 10 and
                                ' active 13 give 3. Blocks are taken in file order, and because
                                ' current_insert_version rises after each block, a later block
                                ' with a lower number is skipped.
                                If total_updates_to_run = 0 Then
                                    total_updates_to_run = active_db_insert - current_insert_version
                                End If


                                ' create a dataset from the update node
                                Dim xmlStringValue As String = document.FirstChild.OuterXml + version_node.OuterXml
                                ' The document's first node is prepended to the single entry so
                                ' the string parses as a standalone XML document. ReadXml then
                                ' turns each element type inside the entry into its own table.
                                Dim sReader As New StringReader(xmlStringValue)
                                ' These if statements are meant to help with only running the updates we haven't run yet
                                Dim xmlFileReader As XmlReader = XmlReader.Create(sReader)
                                xmlInsertData = New DataSet
                                xmlInsertData.ReadXml(xmlFileReader)


                                ' The tables are reshaped by tranformDatasetToCurrentStructure
                                ' against the current structure version before any of them is
                                ' written.
                                tablesCount = xmlInsertData.Tables.Count

                                'also pre run special case routine object = s_case.udf (contains the delete statements)
                                ' currently the special cases are in the database update zip file. I pulled out the ones I could identify
                                ' they need to be added to the relevant inserts manually.
                                '
                                ' 26/02/2011 - insert special cases are put into a separate file, and now replace the deletes and inserts. So for
                                ' each insert version, delete the contents of the RefPriority list first. This will mean any renamed entries don't
                                ' conflict with the new names 
                                tranformDatasetToCurrentStructure(current_db_version, xmlInsertData)


                                If Not current_insert_label Is Nothing Then
                                    ' The label shows the insert version already reached, as three
                                    ' digits, so 7 appears as 007.
                                    current_insert_label.Text = current_insert_version.ToString("000")
                                    Application.DoEvents()
                                End If
                                ' status_label and detail_status_label are updated only when
                                ' they are passed.
                                If Not status_label Is Nothing Then
                                    status_label.Text = "Running insert routine " & no_updates_to_run & " of " & total_updates_to_run
                                End If

                                Application.DoEvents()


                                log_string = log_string & "Running PRE Insert Special Case - " & deletion_version & Environment.NewLine
                                ' The pre special cases for this insert number must succeed. A
                                ' False result becomes an exception, which the Catch logs and
                                ' rethrows so the caller's recovery runs.
                                If Not runSpecialInsertCases(_specialCasePreInsertFilePath, deletion_version, status_label, log_string) Then
                                    Throw New Exception("Could not complete special insert")
                                End If
                                log_string = log_string & "END PRE Insert Special Case - " & deletion_version & Environment.NewLine

                                log_string = log_string & "Running Insert - " & deletion_version & Environment.NewLine
                                For tableIndex = 0 To tablesCount - 1 Step 1

                                    Dim updateTable As DataTable = xmlInsertData.Tables(tableIndex)

                                    If IsNetworkMode Or IsUtilityMode Then
                                        If checkIfParentWantsToStopProcess() Then
                                            _runningProcess = False
                                            Exit Sub
                                        End If
                                    End If

                                    log_string = log_string & " - Insert table - " & (tableIndex + 1) & " of " & tablesCount & " : " & updateTable.TableName & Environment.NewLine
                                    If Not detail_status_label Is Nothing Then
                                        detail_status_label.Text = " - Inserting table - " & (tableIndex + 1) & " of " & tablesCount
                                    End If
                                    Application.DoEvents()

                                    ' A table whose name contains delete_ is passed to
                                    ' DeleteDatatable under the name without that prefix instead
                                    ' of being inserted. A False result exits the Try, which skips
                                    ' the remaining tables and blocks without raising an error.
                                    If updateTable.TableName.Contains("delete_") Then

                                        'we are just deleting all the contents of the table out
                                        updateData = General.copyTableToNewDataset(updateTable, updateTable.TableName)
                                        updateData.Tables(0).TableName = updateData.Tables(0).TableName.Replace("delete_", "")


                                        ' special cases for deletion now run through xml files
                                        ' any special cases that are needed before the delete should be done so before here
                                        ' and any snippets added to the special case file

                                        ' we are just deleting all the contents of the table out
                                        If Not DeleteDatatable(updateData.Tables(0)) Then Exit Try

                                    Else

                                        ' Builds one WHERE clause covering every incoming row by
                                        ' primary key. Keys id and lang with two rows give where (
                                        ' id = '5' and lang = 'en' ) or ( id = '6' and lang = 'en'
                                        ' ). Quotes inside values are doubled so they stay within
                                        ' the literal.
                                        Dim primary_key_string As String = "where "
                                        Dim primary_key_dt As DataTable = getTablePrimaryKeys(updateTable.TableName)


                                        For tab_row_index = 0 To updateTable.Rows.Count - 1 Step 1
                                            ' Stop requests are polled inside every loop, even
                                            ' once per key column. Each such exit leaves the
                                            ' current block unrecorded in the version array.
                                            If IsNetworkMode Or IsUtilityMode Then
                                                If checkIfParentWantsToStopProcess() Then
                                                    _runningProcess = False
                                                    Exit Sub
                                                End If
                                            End If

                                            primary_key_string = primary_key_string & "( "
                                            For index = 0 To primary_key_dt.Rows.Count - 1 Step 1
                                                Dim present_col As String = primary_key_dt.Rows(index).Item("primarykeycolumn").ToString
                                                primary_key_string = primary_key_string & present_col & " = '" & updateTable.Rows(tab_row_index).Item(present_col).ToString.Replace("'", "''") & "' "
                                                If Not index = primary_key_dt.Rows.Count - 1 Then primary_key_string = primary_key_string & " and "
                                            Next

                                            primary_key_string = primary_key_string & ") "

                                            If tab_row_index < updateTable.Rows.Count - 1 Then
                                                primary_key_string = primary_key_string & " or "
                                            End If

                                            If IsNetworkMode Or IsUtilityMode Then
                                                If checkIfParentWantsToStopProcess() Then
                                                    _runningProcess = False
                                                    Exit Sub
                                                End If
                                            End If

                                        Next

                                        ' Fetches the rows of this table that already exist in the
                                        ' database for those keys.
                                        updateData = getTableQuery(updateTable.TableName, primary_key_string)

                                        ' Each existing row is matched back to the incoming table
                                        ' on all key columns, and its copies are removed.
                                        ' InsertDatatable therefore only adds new keys; rows
                                        ' already present are left as they are and are not
                                        ' updated.
                                        For Each cur_row As DataRow In updateData.Tables(0).Rows 'each row in the updatedatatable

                                            If IsNetworkMode Or IsUtilityMode Then
                                                If checkIfParentWantsToStopProcess() Then
                                                    _runningProcess = False
                                                    Exit Sub
                                                End If
                                            End If

                                            Application.DoEvents()
                                            Dim filter_string As String = ""
                                            For index = 0 To primary_key_dt.Rows.Count - 1 Step 1
                                                filter_string = filter_string & primary_key_dt.Rows(index).Item("primarykeycolumn") & " = '" & cur_row.Item(primary_key_dt.Rows(index).Item("primarykeycolumn")).ToString.Replace("'", "''") & "'"
                                                If Not index = primary_key_dt.Rows.Count - 1 Then filter_string = filter_string & " and "
                                                If IsNetworkMode Or IsUtilityMode Then
                                                    If checkIfParentWantsToStopProcess() Then
                                                        _runningProcess = False
                                                        Exit Sub
                                                    End If
                                                End If
                                                Application.DoEvents()
                                            Next
                                            Dim found_rows() As DataRow = updateTable.Select(filter_string)
                                            If found_rows.Length > 0 Then
                                                For Each r As DataRow In found_rows
                                                    updateTable.Rows.Remove(r)
                                                Next
                                            End If
                                            If IsNetworkMode Or IsUtilityMode Then
                                                If checkIfParentWantsToStopProcess() Then
                                                    _runningProcess = False
                                                    Exit Sub
                                                End If
                                            End If
                                        Next

                                        ' A False result exits the Try, leaving later tables, the
                                        ' post special cases and the version advance undone for
                                        ' this block and all blocks after it.
                                        If Not InsertDatatable(updateTable, detail_status_label, "") Then Exit Try

                                    End If

                                    ' updateData is reused for every table, so it is cleared
                                    ' before the next one is loaded.
                                    updateData.Tables.Clear()
                                    If IsNetworkMode Or IsUtilityMode Then
                                        If checkIfParentWantsToStopProcess() Then
                                            _runningProcess = False
                                            Exit Sub
                                        End If
                                    End If

                                    Application.DoEvents()

                                Next
                                log_string = log_string & "Running POST Insert Special Case - " & deletion_version & Environment.NewLine
                                ' The post special cases run after all tables of the block and
                                ' must also succeed, or the block is not recorded.
                                If Not runSpecialInsertCases(_specialCasePostInsertFilePath, deletion_version, detail_status_label, log_string) Then
                                    Throw New Exception("Could not complete special insert")
                                End If

                                log_string = log_string & "END POST Insert Special Case - " & deletion_version & Environment.NewLine

                                ' Only now is the block counted as done. Element 2 of the caller's
                                ' version array and the local current version move to its number,
                                ' so the next block must be higher.
                                current_version_holder(2) = deletion_version.ToString("000")
                                current_insert_version = deletion_version

                                changes_made = True
                                no_updates_to_run = no_updates_to_run + 1
                            End If
                        End If
                        If IsNetworkMode Or IsUtilityMode Then
                            If checkIfParentWantsToStopProcess() Then
                                _runningProcess = False
                                Exit Sub
                            End If
                        End If
                    Next

                    ' After all entries the label shows the final insert version reached.
                    If Not current_insert_label Is Nothing Then
                        current_insert_label.Text = current_insert_version.ToString("000")
                        Application.DoEvents()
                    End If

                End If

            Catch ex As Exception
                ' The error is added to the shared log before rethrowing, so
                ' checkReferencesUpdateRoutine's Finally still writes it.
                log_string = log_string & " - ERROR INSERT - " & ex.Message & Environment.NewLine
                Throw ex
            Finally
                ' Runs alike on normal end, on Exit Try, on an Exit Sub after a stop request, and
                ' on errors.
                If Not current_insert_label Is Nothing Then
                    current_insert_label.ForeColor = _regularColor
                    Application.DoEvents()
                End If
            End Try
        End If

    End Sub

End Class
