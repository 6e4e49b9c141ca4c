' Applies an ordered set of schema update scripts to the connected SQL Server database and keeps
' the stored user-rights definition in step with a reference file. updateDBStructure reads an XML
' file in which each table is one version step and each row is one command. It applies only the
' steps between the stored major version and the expected one, then runs any special-case scripts
' for that version through runSpecialCaseUpdates. It rewrites db_version in the caller's dataset
' as it goes. checkUserRightsDef compares the decrypted data_value of the db_info row with a
' definition file and saves it back encrypted when needed.
Imports System.Data.Common
Imports System.Data.SqlClient
Imports System.IO
Imports System.Windows.Forms.ComponentModel.Com2Interop
Imports System.Xml

Imports ICSharpCode.SharpZipLib.GZip
Imports ICSharpCode.SharpZipLib.Tar
Imports Microsoft.Win32

Partial Public Class clsDBUpdate

    ''' <summary>
    ''' Returns 1 when every step succeeds and -1 when any exception is caught. It returns 0 when a
    ''' backup failure or a stop request jumps straight to EndOfFunction, which skips recovery, log
    ''' writing and the label colour reset. db_info_dataset must hold a first row with db_version in
    ''' major.minor.patch form and a version_id. On success, that row's db_version holds the last
    ''' applied major version.
    ''' </summary>
    Public Function updateDBStructure(ByRef server_smo As SQLSMO_Interface, app_mode As Integer,
                            ByRef db_info_dataset As DataSet, ByRef changes_made_to_db_info As Boolean,
                            ByRef update_to_1004 As Boolean, active_db_version As String,
                            Optional ByRef display_label As Label = Nothing, Optional ByRef current_structure_label As Label = Nothing) As Integer

        Dim return_value_int As Integer = 0
        Dim LogString As String = ""

        Dim success_blnl As Integer = 0
        Dim sErrorStringsList As String = ""
        Dim cmd_group_order_int As Integer

        ' The first run of a create_procedure script is followed by up to this many existence
        ' checks, each of which may re-run the script.
        Dim numberOfRetries As Integer = 3
        ' This is used as the target database for every SMO call below and is also stored in
        ' _databaseName for the rest of the class.
        Dim db_name As String = _connectToken.Database

        Try
            _databaseName = db_name

            ' Only the major part of the expected version is kept. For example, "1010.2.0" gives
            ' 1010, which is the upper bound on which steps get applied.
            Dim db_version_int As Integer = active_db_version.Split(".")(0)
            Dim start_time_dt = Now()

            Dim db_name_str As String = ""

            If IsNetworkMode Then

                Select Case app_mode
                    Case 1
                        db_name_str = "MCEGold_Local"
                    Case 2
                        db_name_str = "MCEGold_FT"
                    Case Else
                        ' Path.DirectorySeparatorChar is '\' on Windows, so an instance name such
                        ' as HOST\INST appears as HOST.INST in the log text and in the log file
                        ' name built from db_name_str.
                        db_name_str = "Server_" + _connectToken.Server.Replace(Path.DirectorySeparatorChar, ".") + "..." + "Database_" + db_name + "..."
                End Select


                LogString &= "Updating " + db_name_str + " Database" + Environment.NewLine
            ElseIf IsMCEGoldMode Or IsUtilityMode Then
                Select Case app_mode
                    Case 1
                        db_name_str = "MCEGold_Local"
                        LogString &= "Updating Stand Alone Database" + Environment.NewLine
                    Case 2, 3
                        db_name_str = "MCEGold_FT"
                        LogString &= "Updating Field Tester Local Database" + Environment.NewLine
                End Select

                ' A backup is taken only in the non-network branch, which is also the only branch
                ' where recovery runs on failure. A -1 result abandons the update before any
                ' script runs.
                If runBackUpSequence(display_label, LogString, server_smo, db_name_str) = -1 Then
                    GoTo EndOfFunction
                End If
            End If

            ' The "s" format gives the sortable yyyy-MM-ddTHH:mm:ss pattern, so each run writes
            ' its own log file.
            _logName = db_name_str + "_" + Now().ToString("s") + ".txt"

            ' Each table is one version step, named with the version after its last underscore,
            ' and the steps are visited in the order the file lists them.
            Dim db_order_ds As DataSet = getEncodedXMLFileWithUnknownEncoding(_structureUpdatePath)
            Dim table_name_str As String = db_order_ds.Tables(0).TableName
            Dim start_index_int As Integer
            Dim update_version_str As String

            ' This first pass only counts the applicable steps so the progress text can show "n of
            ' total". The second pass does the actual work.
            Dim number_of_updates_int As Integer = 0
            For Each dt As DataTable In db_order_ds.Tables
                table_name_str = dt.TableName
                start_index_int = table_name_str.LastIndexOf("_")
                update_version_str = table_name_str.Remove(0, start_index_int + 1)
                If db_info_dataset.Tables(0).Rows(0)("db_version") < update_version_str And update_version_str <= db_version_int Then
                    number_of_updates_int += 1
                End If

                If IsNetworkMode Or IsUtilityMode Then
                    If checkIfParentWantsToStopProcess() Then
                        Me._runningProcess = False
                        GoTo EndOfFunction
                    End If
                End If
            Next

            Dim number_of_updates_done_int As Integer = 0

            If current_structure_label IsNot Nothing Then
                current_structure_label.ForeColor = _updateColor
                Application.DoEvents()
            End If

            Dim current_cmd_processed_int = 0
            Dim portion_of_cur_db_version_complete As Integer = 0

            ' This holds the fraction of rows done in the current step. It is turned into a whole
            ' percentage for the progress label.
            Dim cmd_count_div As Double

            If display_label IsNot Nothing Then
                display_label.Text = TranslateFormat("Update (1 of {0}) Progress : {1} % Complete",
                                           number_of_updates_int, portion_of_cur_db_version_complete)
                Application.DoEvents()
            End If

            For Each dt As DataTable In db_order_ds.Tables

                If IsNetworkMode Or IsUtilityMode Then
                    If checkIfParentWantsToStopProcess() Then
                        Me._runningProcess = False
                        GoTo EndOfFunction
                    End If
                End If

                table_name_str = dt.TableName
                start_index_int = table_name_str.LastIndexOf("_")
                update_version_str = table_name_str.Remove(0, start_index_int + 1)


                ' if the update version > db version and the update_version <= expected db version (passed in, which could
                ' be the new version)

                Dim dbVersionInfo As String() = db_info_dataset.Tables(0).Rows(0)("db_version").ToString.Split(".")

                Dim db_major_version_double As Double = CDbl(ParseNumberToInvariantCulture(dbVersionInfo(0)))
                Dim update_version_double As Double = CDbl(ParseNumberToInvariantCulture(update_version_str))
                Dim expected_version_double As Double = CDbl(ParseNumberToInvariantCulture(db_version_int))

                ' For example, a stored version of 1003.x.x and an expected version of 1005 admit
                ' steps 1004, 1004.5 and 1005, but not 1003 or 1006.
                If db_major_version_double < update_version_double And update_version_double <= expected_version_double Then


                    If IsNetworkMode Or IsUtilityMode Then
                        If checkIfParentWantsToStopProcess() Then
                            Me._runningProcess = False
                            GoTo EndOfFunction
                        End If
                    End If

                    If current_structure_label IsNot Nothing Then
                        current_structure_label.Text = update_version_str
                        Application.DoEvents()
                    End If

                    LogString &= "Update (" + (number_of_updates_done_int + 1).ToString("N0") + " of " + number_of_updates_int.ToString("N0") + ") ~ " + table_name_str + Environment.NewLine

                    number_of_updates_done_int += 1

                    current_cmd_processed_int = 0

                    Dim run_updates As Boolean = True

                    ' Databases whose version_id is already past 1003 skip the 1004.5 scripts. The
                    ' step is still counted as done: special-case scripts run and db_version is
                    ' bumped below.
                    If CInt(db_info_dataset.Tables(0).Rows(0)("version_id")) > 1003 And update_version_str = "1004.5" Then
                        LogString &= "DB Version = " & db_info_dataset.Tables(0).Rows(0)("version_id") & "; Update skipped" & Environment.NewLine
                        run_updates = False
                    End If

                    If run_updates = True Then

                        For Each r As DataRow In dt.Rows
                            ' Set fail to false for each row so the retry logic works
                            Dim fail As Boolean = False


                            Dim table_name As String = r("table")
                            Dim cmd_type As String = r("command_type")

                            Select Case cmd_type.ToLower
                                Case "create_table"
                                    ' The create script runs only when the table is missing, so
                                    ' re-running a step does not try to create a table twice.
                                    If server_smo.check_table(db_name, table_name) = False Then
                                        fail = True
                                    End If
                                Case "drop_table"
                                    If server_smo.check_table(db_name, table_name) = True Then
                                        fail = True
                                    End If
                                Case "drop_single_key"
                                    ' This case calls dropConstraint directly and never runs the
                                    ' row's script.
                                    If r("column") IsNot DBNull.Value Then
                                        If r("column") <> "" Then
                                            server_smo.dropConstraint(db_name, table_name, r("column"))
                                        End If
                                    End If
                                Case "primary_key"
                                    If server_smo.getPrimaryKey(db_name, table_name) = "-1" Then
                                        fail = True
                                    End If

                                Case "foreign_key"
                                    ' The script runs when no constraint name is given. Otherwise,
                                    ' whether it runs follows the Boolean returned by
                                    ' dropConstraint.
                                    fail = True
                                    If r("column") IsNot DBNull.Value Then
                                        If r("column") <> "" Then
                                            fail = server_smo.dropConstraint(db_name, table_name, r("column"))
                                        End If
                                    End If

                                Case "create_procedure"
                                    ' The existing procedure is dropped first, and the create
                                    ' script runs only when that drop reports True.
                                    If server_smo.dropProcedure(db_name, table_name) Then
                                        fail = True
                                    End If

                                Case "update_col_datatype"
                                    LogString &= "Running command #" & r("order") & " : '" & cmd_type & "' for " & table_name & " column " & r("column") & Environment.NewLine
                                    ' A missing column is only logged. The column type is changed
                                    ' through updateColDataType, not through the row's script.
                                    If server_smo.doesColumnExist(db_name, table_name, r("column")) = "1" Then

                                        server_smo.updateColDataType(db_name, table_name, r("column"),
                                r("data_type"), r("data_size"), LogString)
                                    Else
                                        LogString &= "  -- Column '" & r("column") & "' does not exist " & "in table " & table_name & Environment.NewLine
                                    End If
                                Case "update_schedule_detail"
                                    LogString &= "Running command #" & r("order") & " : '" & cmd_type & "' for " & table_name & " column " & r("column") & Environment.NewLine
                                    server_smo.updateScheduleDetail(table_name, r("column"),
                            r("data_type"), r("data_size"), LogString)
                                Case "change_col_name", "drop_column"
                                    ' A rename or drop script runs only while the column still
                                    ' exists.
                                    If server_smo.doesColumnExist(db_name, table_name, r("column")) = "1" Then
                                        fail = True
                                    Else
                                        LogString &= "  -- Column '" & r("column") & "' does not exist " & "in table " & table_name & Environment.NewLine
                                    End If

                                Case "add_column"
                                    ' An add script runs only when the column is absent, and an
                                    ' existing column is just logged.
                                    If server_smo.doesColumnExist(db_name, table_name, r("column")) = "1" Then
                                        LogString &= "  -- Column '" & r("column") & "' exist " & "in table " & table_name & Environment.NewLine
                                    Else
                                        fail = True
                                    End If
                                Case Else
                                    ' Any unrecognised command type always runs its script.
                                    fail = True
                            End Select

                            If IsNetworkMode Or IsUtilityMode Then
                                If checkIfParentWantsToStopProcess() Then
                                    Me._runningProcess = False
                                    GoTo EndOfFunction
                                End If
                            End If

                            Dim number_of_retries_int As Integer = 1

                            If fail Then

                                LogString &= "Running command #" & r("order") & " : '" & cmd_type & "' script for " & table_name & Environment.NewLine
                                Dim sqlScript As String = r("sql_command")
                                ' A failing script is logged and thrown on to the Catch below.
                                server_smo.SMOScriptExecute(db_name, sqlScript, LogString, True, Nothing)

                                If cmd_type = "create_procedure" Then ' For procedures, retry a few times.

                                    Do
                                        ' The procedure is checked after each run. The loop
                                        ' re-runs the script while doesProcedureExist returns
                                        ' "-1", and it stops early once the procedure is found or
                                        ' a stop is requested.
                                        If server_smo.doesProcedureExist(db_name, table_name) = "-1" Then ' -1 indicates failure
                                            LogString &= "Error - Procedure not created successfully " + Environment.NewLine
                                            LogString &= "Re-Running command #" & r("order") & " attempt " & CStr(number_of_retries_int) & " : '" & cmd_type & "' script for " & table_name & Environment.NewLine

                                            sqlScript = r("sql_command")
                                            server_smo.SMOScriptExecute(db_name, sqlScript, LogString, True, Nothing)
                                        Else
                                            LogString &= "Procedure created successfully " + Environment.NewLine
                                            Exit Do
                                        End If
                                        number_of_retries_int += 1

                                        If IsNetworkMode Or IsUtilityMode Then
                                            If checkIfParentWantsToStopProcess() Then
                                                Me._runningProcess = False
                                                GoTo EndOfFunction
                                            End If
                                        End If

                                    Loop While number_of_retries_int <= numberOfRetries

                                End If
                            End If

                            current_cmd_processed_int += 1

                            If display_label IsNot Nothing Then
                                ' The percentage is based on the current step's row count. For
                                ' example, 3 of 12 rows gives 0.25, which is stored as 25 when
                                ' assigned to the Integer.
                                cmd_count_div = current_cmd_processed_int / db_order_ds.Tables(table_name_str).Rows.Count

                                portion_of_cur_db_version_complete = cmd_count_div * 100

                                display_label.Text = TranslateFormat("Update ({0} of {1}) Progress : {2} % Complete",
                                                   number_of_updates_done_int, number_of_updates_int, portion_of_cur_db_version_complete)

                                Application.DoEvents()

                            End If

                            If IsNetworkMode Or IsUtilityMode Then
                                If checkIfParentWantsToStopProcess() Then
                                    Me._runningProcess = False
                                    GoTo EndOfFunction
                                End If
                            End If

                        Next ' For Each r As DataRow In dt.Rows
                    End If

                    ' This is set once a step completes, even if its row scripts were skipped, so
                    ' that a later exception still turns the result to -1 in the Catch.
                    success_blnl = 1
                    changes_made_to_db_info = True

                    Dim update_version_index As Integer = table_name_str.LastIndexOf("_")

                    Dim update_version_string As String = table_name_str.Remove(0, update_version_index + 1)

                    ' Only the major part of the step's version is kept. "1004.5" becomes "1004",
                    ' which is also the key passed to runSpecialCaseUpdates.
                    update_version_string = update_version_string.Split(".")(0)

                    Dim db_version_ver() As String = db_info_dataset.Tables(0).Rows(0)("db_version").ToString.Split(".")

                    Dim db_version_double As Double = CDbl(ParseNumberToInvariantCulture(db_version_ver(0)))

                    runSpecialCaseUpdates(server_smo, update_version_string, LogString)

                    If IsNetworkMode Or IsUtilityMode Then
                        Try
                            ' Failures here are ignored so that dropping connections never stops
                            ' the update.
                            server_smo.KillAllConnections(db_name, LogString)
                        Catch ex As Exception

                        End Try
                    End If

                    ' IF the current version is newer than the database version, and the database version is 1003 (MCEGold),
                    ' then flag as updating to 1004
                    If update_version_double > db_version_double And db_version_double = 1003 Then
                        update_to_1004 = True
                    End If

                    db_version_ver(0) = update_version_string
                    ' The new major version replaces the old one while the stored minor and patch
                    ' parts are kept. For example, "1003.2.7" with step 1005 becomes "1005.2.7".
                    ' This needs the stored value to have at least three dot-separated parts.
                    db_info_dataset.Tables(0).Rows(0)("db_version") = db_version_ver(0) & "." & db_version_ver(1) & "." & db_version_ver(2)

                End If

                If IsNetworkMode Or IsUtilityMode Then
                    If checkIfParentWantsToStopProcess() Then
                        Me._runningProcess = False
                        GoTo EndOfFunction
                    End If
                End If

            Next

            ' This point is reached only when every table has been visited without an exception or
            ' a stop request.
            success_blnl = 1

        Catch ex As Exception

            success_blnl = -1
            If IsMCEGoldMode Or IsUtilityMode Then
                DisplayError(ex, "")
            End If

            ' This tells the caller that db_info_dataset should not be saved, even though
            ' db_version may already have been bumped for the steps that finished.
            changes_made_to_db_info = False
        End Try

        If IsMCEGoldMode Or IsUtilityMode Then

            Try
                If success_blnl <> 1 Then
                    ' Recovery from the backup taken at the start runs only when the update did
                    ' not finish with 1. Errors raised during recovery are shown but not rethrown.
                    runBackupDBRecoverySequence(server_smo, db_name, LogString, display_label)
                End If
            Catch ex As Exception
                If IsMCEGoldMode Or IsUtilityMode Then
                    DisplayError(ex, "")
                End If
            End Try
        End If

        If current_structure_label IsNot Nothing Then
            current_structure_label.ForeColor = _regularColor
            Application.DoEvents()
        End If

        Try
            ' The log is written for both success and failure, and the dialog that follows names
            ' the same file.
            createLog(LogString, _logName, True)

            If IsMCEGoldMode Or IsUtilityMode Then
                If success_blnl <> 1 Then
                    MessageBox.Show(TranslateFormat("MCEGold update has encountered an error during the database update.{0}A log file was created in the 'My Documents/Log' Folder: {1}{0}Please contact BelmeMex Tech support.{0}MCEGold will now close.", Environment.NewLine, _logName), Translate("Update Error"), MessageBoxButtons.OK, MessageBoxIcon.Information)
                End If
            End If
        Catch ex As Exception
            If IsMCEGoldMode Or IsUtilityMode Then
                DisplayError(ex, "")
                If success_blnl <> 1 Then
                    MessageBox.Show(TranslateFormat("MCEGold update has encountered an error during the database update.{0}A log file could not be created.{0}Please contact BelmeMex Tech support.{0}MCEGold will now close.", Environment.NewLine), Translate("Update Error"), MessageBoxButtons.OK, MessageBoxIcon.Information)
                Else
                    ' This message is shown when the update succeeded but only the log write
                    ' failed.
                    MessageBox.Show(TranslateFormat("Failed to create log - {0}", ex.Message))
                End If
            End If
        End Try

        return_value_int = success_blnl

EndOfFunction:
        Return return_value_int
    End Function


    ''' <summary>
    ''' This runs every script in the first special-case table whose name part after the first dot
    ''' equals intended_update_version. A missing file does nothing. A failing script stops the rest
    ''' of that table. The error is logged with its zero-based row index and rethrown, so the caller
    ''' does not record the version as applied.
    ''' </summary>
    Public Sub runSpecialCaseUpdates(ByRef server_smo As SQLSMO_Interface, intended_update_version As String, ByRef log_string As String)
        ' A missing file means no special-case scripts exist for any version.
        If File.Exists(_specialCaseFilePath) Then
            Dim specialCased_ds As New DataSet
            Dim compressed As New MemoryStream
            Dim specialCaseExists As Boolean = False
            Dim currentSpecialCase As String
            Dim r_index As Integer
            Dim s_index As Integer
            Try
                specialCased_ds = getEncodedXMLFileWithUnknownEncoding(_specialCaseFilePath)

                For r_index = 0 To specialCased_ds.Tables.Count - 1
                    ' A table name without a dot raises an exception here. It is caught by the
                    ' outer handler, logged with special_case #0 and rethrown.
                    currentSpecialCase = specialCased_ds.Tables(r_index).TableName.Split(".")(1)
                    If currentSpecialCase = intended_update_version Then
                        specialCaseExists = True
                        Exit For
                    End If
                Next

                If specialCaseExists Then

                    ' After Exit For, r_index still points at the matching table. It is used only
                    ' when a match was found, because otherwise it equals the table count.
                    For s_index = 0 To specialCased_ds.Tables(r_index).Rows.Count - 1
                        Try
                            log_string &= "Running special_case #" & CStr(s_index) & " : '" & specialCased_ds.Tables(r_index).Rows(s_index)("action") & "' script for " & intended_update_version & Environment.NewLine
                            ' The scripts run against _connectToken.Database, which is the same
                            ' database the caller stored in _databaseName.
                            server_smo.SMOScriptExecute(_connectToken.Database,
                                                    specialCased_ds.Tables(r_index).Rows(s_index)("sql_command"), log_string, True, Nothing)
                        Catch e As Exception
                            Throw e
                        End Try
                    Next

                End If
            Catch e As Exception
                ' s_index still holds the row that failed, or 0 if no row had started, so the log
                ' shows which special case stopped the table.
                log_string &= "ERROR - special_case #" + CStr(s_index) + " -  " + e.Message + Environment.NewLine
                Throw
            End Try

        End If

    End Sub


    ''' <summary>
    ''' Brings the stored user-rights definition up to date and saves it to db_info. It needs a
    ''' db_info table whose first row has a data_value column. Unless is_data_val_converted is True,
    ''' that value is decrypted in the caller's dataset first. If nothing needs updating, the caller
    ''' is left with the decrypted text. Any exception is shown in the non-network modes and then
    ''' rethrown.
    ''' </summary>
    Public Sub checkUserRightsDef(ByRef db_info_dataset As DataSet, Optional is_data_val_converted As Boolean = False)
        Try
            Dim current_db_info_ds As New DataSet
            Dim user_rights_def_ds As New DataSet

            Dim update_required_blnl As Boolean = False
            Dim user_rights_def_xml_str As String = ""
            Dim blank_userRightsDef As Boolean = False

            user_rights_def_ds = getEncodedXMLFileWithUnknownEncoding(_userRightsDefFilePath)

            If Not is_data_val_converted Then
                decryptDataColumn(db_info_dataset, "data_value", "")
            End If

            ' If there is no data, the whole definition has to be written.
            If db_info_dataset.Tables("db_info").Rows(0)("data_value") Is DBNull.Value Then
                blank_userRightsDef = True
            ElseIf db_info_dataset.Tables("db_info").Rows(0)("data_value") = "" Then
                blank_userRightsDef = True
            End If

            If blank_userRightsDef Then
                ' The divider table is removed so it is not written into the stored definition.
                If user_rights_def_ds.Tables.Contains("divider") Then
                    user_rights_def_ds.Tables.Remove("divider")
                End If

                user_rights_def_xml_str = user_rights_def_ds.GetXml
                update_required_blnl = True
            Else

                Dim current_db_data_value_str As String
                current_db_data_value_str = db_info_dataset.Tables("db_info").Rows(0)("data_value")

                Dim sr As New StringReader(current_db_data_value_str)
                Dim xmlFile As XmlReader

                xmlFile = XmlReader.Create(sr)

                ' The stored value must be well-formed XML, or ReadXml throws and the exception is
                ' rethrown to the caller.
                current_db_info_ds.ReadXml(xmlFile)

                If isDBInfoSame(user_rights_def_ds, current_db_info_ds) = False Then
                    ' When the definitions differ, the stored definition is re-serialized as
                    ' parsed and written back.
                    user_rights_def_xml_str = current_db_info_ds.GetXml

                    update_required_blnl = True
                End If

            End If

            If update_required_blnl Then
                db_info_dataset.Tables("db_info").Rows(0)("data_value") = user_rights_def_xml_str

                ' The column was decrypted earlier, so it is encrypted again here before the save.
                encryptDataColumn(db_info_dataset, "data_value", "")

                If db_info_dataset.Tables("db_info").Columns.Contains("acm_data_value") Then
                    ' This column is dropped from the caller's table before saving, so
                    ' UpdateDatatable never sees it.
                    db_info_dataset.Tables("db_info").Columns.Remove("acm_data_value")
                End If

                UpdateDatatable(db_info_dataset.Tables("db_info"), Nothing, "")
            End If

        Catch ex As Exception
            If IsMCEGoldMode Or IsUtilityMode Then
                DisplayError(ex, "")
            End If
            Throw ex
        End Try

    End Sub
End Class
