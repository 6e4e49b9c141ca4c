' Backs up a local SQL Server database's data and log files before an update, restores or removes
' that copy afterwards, and provides helper queries for table contents, column structure, primary
' keys, key-based row deletion and table existence. runBackUpSequence checks free space, detaches
' the database, copies the .mdf and .ldf into a "temp" folder beside them and reattaches it. It
' stores the data file path in _localMDFPath, which runBackupDBRecoverySequence later reads to
' detach, move the copies back, reattach and delete the temp folder, so the backup sequence must
' run first on the same instance. Structure and key lookups are cached per table name in
' _sqlTablesStructure and _tableKeysDS, and DeleteDatatable uses the key cache to build one DELETE
' per row. Errors are appended to the ByRef log_string and then rethrown or swallowed, depending
' on the method.
Imports System.Data.SqlClient
Imports System.IO
Imports System.Text
Imports System.Windows.Forms
Partial Public Class clsDBUpdate



    ''' <summary>
    ''' Replaces a string column with a Byte() column of the same name, filled from
    ''' Util.General.WriteEncodedXMLFile for each row. The target is the named table, or the first
    ''' table when no name is given or the named table is missing. Rows whose value is empty, DBNull
    ''' or fails to encode keep DBNull in the new column, and every error is swallowed, so the
    ''' caller gets no failure signal.
    ''' </summary>
    Private Sub encryptDataColumn(ByRef incoming_dataset As DataSet, ByVal column_name As String, Optional ByVal table_name As String = "")
        Try
            If Util.General.isValidDataset(incoming_dataset) Then
                Dim dt As New DataTable
                ' The "_temp" column is a staging column; if one with that name already exists it
                ' is reused rather than added again.
                Dim enc_column_name As String = column_name & "_temp"
                If table_name = "" Then
                    dt = incoming_dataset.Tables(0)
                Else
                    If incoming_dataset.Tables.Contains(table_name) Then
                        dt = incoming_dataset.Tables(table_name)
                    Else
                        dt = incoming_dataset.Tables(0)
                    End If
                End If

                If Not dt.Columns.Contains(enc_column_name) Then
                    'add new column with original name plus _temp
                    Dim col As New DataColumn(enc_column_name, System.Type.GetType("System.Byte[]"))
                    dt.Columns.Add(col)
                End If

                'populate the new column
                For Each dr As DataRow In dt.Rows
                    Try
                        ' CType of DBNull to String throws, and the per-row Try makes only that
                        ' row skip, leaving the loop running.
                        Dim xmlString As String = CType(dr.Item(column_name), String)
                        If xmlString.Length > 0 Then
                            Dim outByted As Byte()
                            If Util.General.WriteEncodedXMLFile(xmlString, outByted) Then
                                dr.Item(enc_column_name) = outByted
                            End If
                        End If
                    Catch ex As Exception
                    End Try
                Next

                'remove original column & rename new column
                If dt.Columns.Contains(column_name) Then dt.Columns.Remove(column_name)
                ' Renaming after the removal gives callers the original column name with a Byte()
                ' type, now placed last in column order; unlike decryptDataColumn, no
                ' AcceptChanges is called here.
                dt.Columns(enc_column_name).ColumnName = column_name

            End If
        Catch ex As Exception
        End Try
    End Sub
    ''' <summary>
    ''' Reverses encryptDataColumn: each non-null, non-empty value is taken as a byte array, or
    ''' Base64-decoded if stored as text, then passed to Util.General.getEncodedXMLFile. The
    ''' resulting string goes into a String staging column that replaces the original. Nothing
    ''' changes when the column is absent, and per-row failures leave DBNull in that row.
    ''' </summary>
    Private Sub decryptDataColumn(ByRef incoming_dataset As DataSet, ByVal column_name As String, Optional ByVal table_name As String = "")
        Dim enc As New System.Text.ASCIIEncoding()
        Dim enc_column_name As String = column_name & "_temp"
        Dim dt As New DataTable
        Try
            If Util.General.isValidDataset(incoming_dataset) Then
                If table_name = "" Then
                    dt = incoming_dataset.Tables(0)
                Else
                    If incoming_dataset.Tables.Contains(table_name) Then
                        dt = incoming_dataset.Tables(table_name)
                    Else
                        dt = incoming_dataset.Tables(0)
                    End If
                End If

                If dt.Columns.Contains(column_name) Then
                    If Not dt.Columns.Contains(enc_column_name) Then
                        'add new column with original name plus _temp
                        dt.Columns.Add(enc_column_name)
                    End If

                    ' decBase64 is shared across rows and only written to a row when
                    ' getEncodedXMLFile returns True.
                    Dim decBase64 As String = ""
                    'populate the new column
                    Dim bytBase64 As Byte()
                    For Each dr As DataRow In dt.Rows
                        If dr.Item(column_name) IsNot DBNull.Value Then
                            If dr(column_name).ToString.Length > 0 Then
                                Try

                                    ' VB's TypeName reports a byte array as "Byte()"; anything
                                    ' else is read as Base64 text, e.g. "AQID" becomes the bytes
                                    ' 1, 2, 3.
                                    If TypeName(dr(column_name)) <> "Byte()" Then
                                        bytBase64 = Convert.FromBase64String(dr(column_name).ToString())
                                    Else
                                        bytBase64 = CType(dr(column_name), Byte())
                                    End If

                                    If bytBase64.Length > 0 Then
                                        If Util.General.getEncodedXMLFile(bytBase64, decBase64) Then
                                            dr.Item(enc_column_name) = decBase64
                                        End If
                                    End If

                                Catch ex As Exception
                                End Try
                            End If
                        End If
                    Next

                    'remove original column & rename new column
                    dt.Columns.Remove(column_name)
                    ' The staging column was added by name only, so the renamed column is of type
                    ' String.
                    dt.Columns(enc_column_name).ColumnName = column_name

                    'commit the changes to the incoming dataset
                    incoming_dataset.AcceptChanges()
                End If
            End If
        Catch ex As Exception
            Debug.DisplayError(ex, "Error pdo 18234")
        End Try
    End Sub

    ''' <summary>
    ''' Returns 1 on success and -1 when the space check fails or space is short. When the data file
    ''' is not found (-2), only a log line is written and 1 is still returned, with no backup made.
    ''' </summary>
    Public Function runBackUpSequence(ByRef display_label As Label, ByRef log_string As String, ByRef server_smo As SQLSMO_Interface, database_name As String) As Integer

        Dim return_code As Integer = 1

        'get the path for updating the ldf file - we can use the same path for both
        log_string += "Getting Local Path" & Environment.NewLine
        _localMDFPath = getDBPath(server_smo, database_name)
        ' Lowercases the path and turns a log-file path into a data-file path, e.g.
        ' "D:\Data\Stock.LDF" becomes "d:\data\stock.mdf". Later ".mdf"/".ldf" replacements rely
        ' on this lowercase form.
        _localMDFPath = _localMDFPath.ToLower.Replace(".ldf", ".mdf")
        log_string += "Local path = " & _localMDFPath & Environment.NewLine

        'detach the local database
        log_string += "Detaching local Database" & Environment.NewLine

        ' Free space is checked before detaching, so the database is not taken offline when the
        ' copy could not complete.
        Dim spaceAvailable As Integer = isSpaceForDBBackupAvailable(_localMDFPath, log_string)
        If spaceAvailable = -2 Then
            log_string += "Local Database could not be found" & Environment.NewLine

        ElseIf spaceAvailable = -1 Then
            return_code = -1

        ElseIf spaceAvailable = 0 Then

            If display_label IsNot Nothing Then
                display_label.Text = MultiLang.Translate("Database update : Insufficient Disk Space")
                Application.DoEvents()
            End If

            ' The message box blocks until the user dismisses it; the caller then acts on the -1.
            MessageBox.Show(MultiLang.TranslateFormat("There is not enough disk space available to back up the database.{0}Please try again after more disk space has been made available.{0}MCEGold wil now close.", Environment.NewLine), MultiLang.Translate("Insufficient Disk Space"), MessageBoxButtons.OK, MessageBoxIcon.Error)
            return_code = -1

        ElseIf spaceAvailable = 1 Then

            If display_label IsNot Nothing Then
                display_label.Text = MultiLang.Translate("Database update : Backing up database")
                Application.DoEvents()
            End If

            ' SQL Server keeps the files open while attached, so the database is detached before
            ' copying.
            detachLocal(server_smo, database_name, log_string)
            log_string += "Database has been Detached Successfully" & Environment.NewLine

            'make a copy of the local mdf and ldf file
            log_string += "Backing up database" & Environment.NewLine
            backUpDB(_localMDFPath, log_string)

            If display_label IsNot Nothing Then
                display_label.Text = MultiLang.Translate("Database update : Database backup completed")
                Application.DoEvents()
            End If

            log_string += "DB backed up Successfully" & Environment.NewLine

            'reattach the db just detached to protect it incase of any mistakes
            log_string += "Attaching local database" & Environment.NewLine
            ' attachLocal rethrows on failure, and this method has no handler, so the exception
            ' reaches the caller with the database left detached.
            attachLocal(server_smo, database_name, _localMDFPath, log_string)
            log_string += "DB attach Successfully" & Environment.NewLine

            If display_label IsNot Nothing Then
                display_label.Text = MultiLang.Translate("Database update : Attaching database")
                Application.DoEvents()
            End If

            return_code = 1

        End If

        Return return_code

    End Function

    ''' <summary>
    ''' Requires _localMDFPath from an earlier runBackUpSequence on this instance, and the copies in
    ''' the temp folder. Order matters: detach to release the files, move the copies back, attach,
    ''' then delete the folder. Errors from the first three steps are logged and rethrown with their
    ''' stack intact. deleteBackUpDB logs its own errors and does not rethrow.
    ''' </summary>
    Public Sub runBackupDBRecoverySequence(ByRef server_smo As SQLSMO_Interface, database_name As String, ByRef log_string As String, Optional ByRef display_label As Label = Nothing)
        Try
            'if not connected, then reconnect
            If server_smo.testConnection = False Then server_smo.initialize(_connectToken, False, "-1")

            log_string += "Running Recovery Sequence" & Environment.NewLine & _
                            "Detaching local Database" & Environment.NewLine

            If display_label IsNot Nothing Then
                display_label.Text = MultiLang.Translate("Database update : Detaching database")
                Application.DoEvents()
            End If

            'detach the db
            detachLocal(server_smo, database_name, log_string)

            If display_label IsNot Nothing Then
                display_label.Text = MultiLang.Translate("Database update : Recovering backup database")
                Application.DoEvents()
            End If

            'recover the backup mdf ldf file to the original place
            recoverBackUpDB(_localMDFPath, log_string)

            If display_label IsNot Nothing Then
                display_label.Text = MultiLang.Translate("Database update : Attaching backup database")
                Application.DoEvents()
            End If

            'attach the backup db: recovered from backup sequence
            attachLocal(server_smo, database_name, _localMDFPath, log_string)

            If display_label IsNot Nothing Then
                display_label.Text = MultiLang.Translate("Database update : Removing backup database")
                Application.DoEvents()
            End If

            deleteBackUpDB(_localMDFPath, log_string) 'delete the backup db

        Catch ex As Exception
            log_string += "ERROR: runBackupDBRecoverySequence - " & ex.Message & Environment.NewLine
            If IsMCEGoldMode Or IsUtilityMode Then Debug.DisplayError(ex, "")
            Throw
        End Try
    End Sub

    ''' <summary>
    ''' Derives the log path from the data path, e.g. "d:\data\stock.mdf" gives "d:\data\stock.ldf".
    ''' Any attached database of that name is detached first so the attach does not collide with it.
    ''' Errors are logged, shown in the listed modes and rethrown.
    ''' </summary>
    Private Sub attachLocal(ByRef server_smo As SQLSMO_Interface, ByVal database_name As String, ByVal mdf_path As String, ByRef log_string As String)
        Try
            Dim returnValue As Boolean
            Dim mdf As String
            Dim ldf As String
            mdf = mdf_path
            ldf = mdf.ToLower.Replace(".mdf", ".ldf")
            Dim db_is_attached As Boolean = True

            'If the database is currently attached we should detach it first
            server_smo.IsDBAttached(database_name, db_is_attached, True, Nothing)
            If db_is_attached Then
                server_smo.detachDB(database_name, True)
            End If

            returnValue = server_smo.attachDB(database_name, mdf, ldf)
            ' A false result from attachDB is raised as an exception after the cursor is reset,
            ' through a late-bound call, so _parentForm must expose a Cursor property.
            If Not returnValue Then
                'fault
                _parentForm.Cursor = Cursors.Default
                Throw New Exception("Database " & database_name & " could not be attached")
            Else
                log_string += "Database has been Attached Successfully" & Environment.NewLine
            End If
        Catch ex As Exception
            log_string += "ERROR: attachLocal - " & ex.Message & Environment.NewLine
            If IsMCEGoldMode Or IsUtilityMode Then Debug.DisplayError(ex, "")
            Throw ex
        End Try
    End Sub

    Private Function getDBPath(ByRef server_smo As SQLSMO_Interface, database_name As String) As String
        Return server_smo.databasePath(database_name)
    End Function

    ''' <summary>
    ''' Detaches only when IsDBAttached reports the database attached. If detachDB returns False,
    ''' the cursor is reset and the method returns normally without an exception or log entry, so
    ''' callers go on to their next step.
    ''' </summary>
    Private Sub detachLocal(ByRef server_smo As SQLSMO_Interface, database_name As String, ByRef log_string As String)
        Dim returnValue As Boolean
        Dim db_is_attached As Boolean
        Try
            returnValue = server_smo.IsDBAttached(database_name, db_is_attached, True, Nothing)

            'check if db exists, if not continue
            If db_is_attached Then
                returnValue = server_smo.detachDB(database_name, True)

                If Not returnValue Then
                    'fault
                    _parentForm.Cursor = Cursors.Default
                    Exit Sub

                End If
            End If
        Catch ex As Exception
            log_string += "ERROR: detachLocal - " & ex.Message & Environment.NewLine
            If IsMCEGoldMode Or IsUtilityMode Then Debug.DisplayError(ex, "")
            Throw ex
        End Try
    End Sub

    ''' <summary>
    ''' Copies both files into a "temp" subfolder of the data file's folder, creating it if needed
    ''' and deleting earlier copies first. The log file name comes from a case-sensitive ".mdf"
    ''' replace on the file name, which matches because runBackUpSequence passes a lowercased path.
    ''' </summary>
    Private Sub backUpDB(local_mdf_path As String, ByRef log_string As String)
        Try
            Dim mdf_file_info As FileInfo = New FileInfo(local_mdf_path)
            Dim mdf_name As String = mdf_file_info.Name
            Dim ldf_name As String = mdf_name.Replace(".mdf", ".ldf")

            Dim directoryName As String = mdf_file_info.DirectoryName
            Dim temp_path As String = Path.Combine(directoryName, "temp")
            'create temp Dir if it does not exists
            If Not Directory.Exists(temp_path) Then
                log_string += "Temp directory does not exist: " & temp_path & Environment.NewLine
                Directory.CreateDirectory(temp_path)
                log_string += "Temp directory created: " & temp_path & Environment.NewLine
            End If

            'delete existing files
            If File.Exists(Path.Combine(temp_path, mdf_name)) Then
                log_string += "Deleting existing temp file: " & Path.Combine(temp_path, mdf_name) & Environment.NewLine
                File.Delete(Path.Combine(temp_path, mdf_name))
            End If
            If File.Exists(Path.Combine(temp_path, ldf_name)) Then
                log_string += "Deleting existing temp file: " & Path.Combine(temp_path, ldf_name) & Environment.NewLine
                File.Delete(Path.Combine(temp_path, ldf_name))
            End If

            'copy the .mdf file
            log_string += "Copying file: " & mdf_name & Environment.NewLine
            File.Copy(Path.Combine(directoryName, mdf_name), Path.Combine(temp_path, mdf_name), True)
            log_string += "File copy to : " & Path.Combine(temp_path, mdf_name) & " - successful" & Environment.NewLine

            'copy the .ldf file
            log_string += "Copying file: " & ldf_name & Environment.NewLine
            File.Copy(Path.Combine(directoryName, ldf_name), Path.Combine(temp_path, ldf_name), True)
            log_string += "File copy to : " & Path.Combine(temp_path, ldf_name) & " - successful" & Environment.NewLine
        Catch ex As Exception
            log_string += "ERROR: copying database - " & ex.Message & Environment.NewLine
            If IsMCEGoldMode Or IsUtilityMode Then Debug.DisplayError(ex, "")
            Throw ex
        End Try
    End Sub

    ''' <summary>
    ''' Returns 1 when enough space is free, 0 when not, -2 when the data file is missing and -1 on
    ''' any exception. The required size is the data file plus the log file if present. For example,
    ''' a 400 MB .mdf with a 100 MB .ldf needs more than 500 MB; exactly 500 MB free gives 0 because
    ''' the comparison is strict.
    ''' </summary>
    Public Function isSpaceForDBBackupAvailable(mdf_path As String, Optional ByRef log_string As String = Nothing) As Integer
        Dim success As Integer = -2
        Try
            If File.Exists(mdf_path) Then
                Dim mdf_file_info As FileInfo = New FileInfo(mdf_path)
                Dim ldf_file_path As String = mdf_file_info.FullName.ToLower.Replace(".mdf", ".ldf")

                Dim requiredSpace As Long = mdf_file_info.Length
                ' The FileInfo variable is reused for the log file; the drive root below comes
                ' from that path, which shares the data file's folder.
                mdf_file_info = New FileInfo(ldf_file_path)
                If mdf_file_info.Exists Then requiredSpace += mdf_file_info.Length

                Dim driveRoot As String = Directory.GetDirectoryRoot(mdf_file_info.FullName)
                Dim availableSpace As Long = FilesControl.getAvailableSpaceInDrives(driveRoot)

                If availableSpace > requiredSpace Then
                    success = 1
                Else
                    success = 0
                End If

            Else
                success = -2
            End If


        Catch ex As Exception
            Debug.DisplayError(ex, "necessary backup space available")
            ' log_string is optional and defaults to Nothing, so it is only appended to when a
            ' caller passed one.
            If log_string IsNot Nothing Then
                log_string += "Error checking necessary space : " & ex.Message & Environment.NewLine
            End If
            success = -1
        End Try
        Return success
    End Function

    ''' <summary>
    ''' Moves rather than copies the backups, so a successful run leaves the temp folder without
    ''' these two files. The live files are deleted first because File.Move fails when the
    ''' destination exists. A failure between the deletes and the moves is logged and rethrown.
    ''' </summary>
    Private Sub recoverBackUpDB(local_mdf_path As String, ByRef log_string As String)
        Try
            Dim mdf_file_info As FileInfo = New FileInfo(local_mdf_path)
            Dim mdf_name As String = mdf_file_info.Name
            Dim ldf_name As String = mdf_name.Replace(".mdf", ".ldf")

            Dim directoryName As String = mdf_file_info.DirectoryName
            Dim temp_path As String = Path.Combine(directoryName, "temp")

            'if the temp directory exists
            If Directory.Exists(temp_path) Then

                'delete existing files
                If File.Exists(Path.Combine(directoryName, mdf_name)) Then
                    log_string += "Deleting existing mdf file: " & Path.Combine(directoryName, mdf_name) & Environment.NewLine
                    File.Delete(Path.Combine(directoryName, mdf_name))
                End If
                If File.Exists(Path.Combine(directoryName, ldf_name)) Then
                    log_string += "Deleting existing ldf file: " & Path.Combine(directoryName, ldf_name) & Environment.NewLine
                    File.Delete(Path.Combine(directoryName, ldf_name))
                End If

                'move the .mdf file
                log_string += "Moving file: " & mdf_name & Environment.NewLine
                File.Move(Path.Combine(temp_path, mdf_name), Path.Combine(directoryName, mdf_name))
                log_string += "File move to : " & Path.Combine(temp_path, mdf_name) & " - successful" & Environment.NewLine

                'move the .ldf file
                log_string += "Copying file: " & ldf_name & Environment.NewLine
                File.Move(Path.Combine(temp_path, ldf_name), Path.Combine(directoryName, ldf_name))
                log_string += "File copy to : " & Path.Combine(directoryName, ldf_name) & " - successful" & Environment.NewLine

            Else
                log_string += "Temp folder does not exist : " & temp_path & Environment.NewLine
            End If

        Catch ex As Exception
            log_string += "ERROR: copying database - " & ex.Message & Environment.NewLine
            If IsMCEGoldMode Or IsUtilityMode Then Debug.DisplayError(ex, "")
            Throw ex
        End Try
    End Sub

    ''' <summary>
    ''' Does nothing for an empty path and also requires the live data file to exist before touching
    ''' the temp folder. Errors are logged but not rethrown, so a leftover backup never stops the
    ''' recovery sequence.
    ''' </summary>
    Private Sub deleteBackUpDB(local_mdf_path As String, ByRef log_string As String)
        Try
            If local_mdf_path <> "" Then
                If File.Exists(local_mdf_path) Then
                    Dim mdf_file_info As FileInfo = New FileInfo(local_mdf_path)
                    Dim mdf_name As String = mdf_file_info.Name
                    Dim ldf_name As String = mdf_name.Replace(".mdf", ".ldf")

                    Dim directoryName As String = mdf_file_info.DirectoryName
                    Dim temp_path As String = Path.Combine(directoryName, "temp")

                    'if the temp directory exists
                    If Directory.Exists(temp_path) Then
                        'delete existing mdf
                        If File.Exists(Path.Combine(temp_path, mdf_name)) Then
                            log_string += "Deleting backup mdf file: " & Path.Combine(temp_path, mdf_name) & Environment.NewLine
                            File.Delete(Path.Combine(temp_path, mdf_name))
                        End If
                        'delete existing ldf
                        If File.Exists(Path.Combine(temp_path, ldf_name)) Then
                            log_string += "Deleting backup ldf file: " & Path.Combine(temp_path, ldf_name) & Environment.NewLine
                            File.Delete(Path.Combine(temp_path, ldf_name))
                        End If


                        'delete temp directory
                        Directory.Delete(temp_path, True)
                    Else
                        log_string += "Temp folder does not exist : " & temp_path & Environment.NewLine
                    End If
                Else
                    log_string += local_mdf_path & " does not exist" & Environment.NewLine
                End If
            End If

        Catch ex As Exception
            log_string += "ERROR: deleting backup database - " & ex.Message & Environment.NewLine
            If IsMCEGoldMode Or IsUtilityMode Then Debug.DisplayError(ex, "")
        End Try
    End Sub

    ''' <summary>
    ''' The filter must include its own WHERE keyword, e.g. ("Orders", "where id = 5") runs "select
    ''' * from Orders where id = 5". If the query throws, the empty DataSet created above is
    ''' returned.
    ''' </summary>
    Public Function getTableQuery(table_name As String, Optional filter_including_where As String = "") As DataSet

        Dim ds As New DataSet
        Dim sSQL As String = "select * from " + table_name + " " + filter_including_where
        Dim message As String = ""

        Try
            ds = Me.ExecuteSelectQuery(sSQL, table_name, message)
        Catch ex As Exception
        End Try

        Return ds
    End Function

    ''' <summary>
    ''' Caches each table's column names and data types in _sqlTablesStructure. Only the first call
    ''' per name queries INFORMATION_SCHEMA, so schema changes made later in this instance's life
    ''' are not seen. On a swallowed error the lookup returns Nothing when nothing is cached under
    ''' that name.
    ''' </summary>
    Public Function getTableStructure(table_name As String) As DataTable


        Dim sSQL As String = "SELECT column_name, DATA_TYPE FROM INFORMATION_SCHEMA.COLUMNS WHERE TABLE_NAME = '" & table_name.Replace("'", "''") & "'"

        Dim message As String = ""
        Try
            If Not _sqlTablesStructure.Tables.Contains(table_name) Then
                Dim sql_ds = New DataSet
                sql_ds = Me.ExecuteSelectQuery(sSQL, table_name, message)
                ' A DataTable can belong to only one DataSet, so a copy is added to the cache.
                _sqlTablesStructure.Tables.Add(sql_ds.Tables(0).Copy)
            End If

        Catch ex As Exception
        End Try

        Return _sqlTablesStructure.Tables(table_name)
    End Function

    ''' <summary>
    ''' Returns one row per primary key column, ordered by ORDINAL_POSITION, so a composite key
    ''' gives several rows. It is cached in _tableKeysDS on the same first-call-only basis as
    ''' getTableStructure.
    ''' </summary>
    Public Function getTablePrimaryKeys(table_name As String) As DataTable


        Dim sSQL As String = "SELECT KU.table_name as TABLENAME,column_name as PRIMARYKEYCOLUMN,KU.ORDINAL_POSITION FROM INFORMATION_SCHEMA.TABLE_CONSTRAINTS AS TC INNER JOIN INFORMATION_SCHEMA.KEY_COLUMN_USAGE AS KU ON TC.CONSTRAINT_TYPE = 'PRIMARY KEY' AND TC.CONSTRAINT_NAME = KU.CONSTRAINT_NAME AND KU.table_name = '" & table_name.Replace("'", "''") & "' ORDER BY  KU.ORDINAL_POSITION"

        Dim message As String = ""
        Try
            If Not _tableKeysDS.Tables.Contains(table_name) Then
                Dim sql_ds = New DataSet
                sql_ds = Me.ExecuteSelectQuery(sSQL, table_name, message)
                _tableKeysDS.Tables.Add(sql_ds.Tables(0).Copy)
            End If

        Catch ex As Exception
        End Try

        Return _tableKeysDS.Tables(table_name)
    End Function

    ''' <summary>
    ''' Deletes each row by matching all its primary key columns as quoted literals with apostrophes
    ''' doubled. For example, keys OrderId and LineNo with values 7 and 2 give "delete from Lines
    ''' where (OrderId= '7' and LineNo= '2') ". Each row runs in its own transaction, committed at
    ''' once, so a failure midway leaves earlier rows deleted. An empty table returns True without
    ''' opening a connection. A table with no key rows produces an empty WHERE clause, which SQL
    ''' Server rejects, so the call throws.
    ''' </summary>
    Public Function DeleteDatatable(delete_datatable As DataTable) As Boolean

        Dim cmdExecDelete As New SqlCommand
        Dim ok As Boolean = False
        Dim sQuery As String = ""
        Dim dtPKs As New DataTable
        Dim tran As SqlTransaction = Nothing
        Dim SQLServerConnection As SqlConnection = Nothing
        Try
            If delete_datatable.Rows.Count > 0 Then
                dtPKs = getTablePrimaryKeys(delete_datatable.TableName)
                SQLServerConnection = New SqlConnection
                ' Opens its own connection from the SQL-authentication string rather than going
                ' through ExecuteSelectQuery.
                SQLServerConnection.ConnectionString = _connectToken.GetSqlAuthenticationConnectionString
                SQLServerConnection.Open()

                For Each drItem As DataRow In delete_datatable.Rows
                    cmdExecDelete = New SqlCommand(sQuery, SQLServerConnection)
                    tran = SQLServerConnection.BeginTransaction
                    sQuery = "delete from " & delete_datatable.TableName & " where ("
                    For y As Integer = 0 To dtPKs.Rows.Count - 1
                        ' DataRow lookup by column name falls back to case-insensitive matching,
                        ' so "primarykeycolumn" finds the PRIMARYKEYCOLUMN alias.
                        Dim sPrimaryKeyColumn As String = dtPKs.Rows(y)("primarykeycolumn").ToString()
                        sQuery += sPrimaryKeyColumn + "= '" + drItem(sPrimaryKeyColumn).ToString.Replace("'", "''") & "'"
                        If y < dtPKs.Rows.Count - 1 Then sQuery += " and "
                        Application.DoEvents()
                    Next
                    sQuery += ") "
                    ' The command was built before this row's statement, so the text set here is
                    ' what actually runs.
                    cmdExecDelete.CommandText = sQuery
                    cmdExecDelete.Transaction = tran
                    cmdExecDelete.ExecuteNonQuery()
                    tran.Commit()
                    ' DoEvents keeps the form responsive between rows of a long deletion.
                    Application.DoEvents()
                Next
                SQLServerConnection.Close()
            End If
            ok = True
        Catch ex As Exception
            ' After Commit the transaction's Connection is Nothing, so a failure after a commit
            ' does not try to roll back already committed work.
            If tran IsNot Nothing AndAlso tran.Connection IsNot Nothing Then tran.Rollback()
            Throw ex
        Finally
            ' Runs on every path; closing an already closed SqlConnection is harmless.
            If SQLServerConnection IsNot Nothing Then SQLServerConnection.Close()
        End Try

        Return ok
    End Function

    ''' <summary>
    ''' True when INFORMATION_SCHEMA.TABLES has a matching row, which includes views and any schema.
    ''' Any error, such as a lost connection, also yields False, so it cannot be told apart from a
    ''' missing table.
    ''' </summary>
    Public Function doesTableExist(table_name As String) As Boolean
        Dim exists As Boolean = False
        Dim message As String = ""
        Try
            Dim sql_ds = New DataSet
            sql_ds = Me.ExecuteSelectQuery("select table_catalog from INFORMATION_SCHEMA.TABLES where table_name='" & table_name.Replace("'", "''") & "'", table_name, message)
            If sql_ds.Tables(0).Rows.Count > 0 Then
                exists = True
            End If
        Catch ex As Exception
            exists = False
        End Try

        Return exists
    End Function
End Class
