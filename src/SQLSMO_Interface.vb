''' <summary>
''' The library's wrapper over SQL Server Management Objects, used by clsDBUpdate for structure
''' updates, backup and recovery. It is handed a ConnectionToken and builds the SMO connection from
''' the token's SQL connection string (SMO sits on Microsoft.Data.SqlClient). String answers use
''' "1" for yes and "-1" for no or failure; "-1" as an argument means "none".
''' </summary>
Public Class SQLSMO_Interface

    Private _server As Microsoft.SqlServer.Management.Smo.Server
    Private _databaseName As String = ""
    Private _displayErrors As Boolean = False

    ''' <summary>
    ''' Connects to the token's server. database_name "-1" keeps the token's database. Returns
    ''' False for a token that is not a SQL token, or when the server cannot be reached; the
    ''' connection is kept so that a later testConnection can retry it.
    ''' </summary>
    Public Function initialize(ByVal connect_token As ConnectionToken, ByVal display_errors As Boolean, ByVal database_name As String) As Boolean
        _displayErrors = display_errors
        Try
            closeConnection()
            If connect_token Is Nothing OrElse connect_token.isWebServices OrElse connect_token.connectMode = ConnectionToken.connectionType.webServices Then Return False

            _databaseName = If(database_name = "-1" Or database_name = "", connect_token.Database, database_name)
            createServer(connect_token.GetSqlAuthenticationConnectionString())
            Return testConnection()
        Catch ex As Exception
            showError(ex)
            Return False
        End Try
    End Function

    ' SMO types are touched only from here on, so a non-SQL token never loads the SQL client.
    Private Sub createServer(ByVal connection_string As String)
        Dim builder As New Microsoft.Data.SqlClient.SqlConnectionStringBuilder(connection_string)
        ' The rest of the library connects through System.Data.SqlClient, which does not encrypt
        ' by default; Microsoft.Data.SqlClient does, so keep the same behaviour.
        builder.Encrypt = Microsoft.Data.SqlClient.SqlConnectionEncryptOption.Optional
        _server = New Microsoft.SqlServer.Management.Smo.Server(New Microsoft.SqlServer.Management.Common.ServerConnection(New Microsoft.Data.SqlClient.SqlConnection(builder.ConnectionString)))
    End Sub

    ''' <summary>
    ''' True when the server answers a query, False when it was never initialized or can't be
    ''' reached.
    ''' </summary>
    Public Function testConnection() As Boolean
        If _server Is Nothing Then Return False
        Try
            _server.ConnectionContext.ExecuteScalar("select 1")
            Return True
        Catch ex As Exception
            showError(ex)
            Return False
        End Try
    End Function

    Public Sub closeConnection()
        Try
            If _server IsNot Nothing AndAlso _server.ConnectionContext.IsOpen Then _server.ConnectionContext.Disconnect()
        Catch ex As Exception
            showError(ex)
        End Try
    End Sub

    ''' <summary>
    ''' Returns True when the table exists; column_type then holds the column's data type name, or
    ''' "NULL" when the table has no such column.
    ''' </summary>
    Public Function check_db_type(ByVal database_name As String, ByVal table_name As String, ByVal column_name As String, ByRef column_type As String) As Boolean
        Try
            Dim tbl = getTable(database_name, table_name)
            If tbl Is Nothing Then Return False
            Dim col = tbl.Columns(column_name)
            column_type = If(col Is Nothing, "NULL", col.DataType.Name)
            Return True
        Catch ex As Exception
            showError(ex)
            Return False
        End Try
    End Function

    ''' <summary>
    ''' action 0 adds the column when it is missing; action 1 also changes an existing column to
    ''' the given type. default_value "-1" adds no default.
    ''' </summary>
    Public Function modify_db(ByVal database_name As String, ByVal action As Integer, ByVal table_name As String, ByVal column_name As String,
                              ByVal data_type As String, ByVal data_size As Integer, ByVal allow_nulls As Boolean, ByVal default_value As String) As Boolean
        Try
            Dim tbl = getTable(database_name, table_name)
            Dim col = tbl.Columns(column_name)
            If col Is Nothing Then
                col = New Microsoft.SqlServer.Management.Smo.Column(tbl, column_name, makeDataType(data_type, data_size))
                col.Nullable = allow_nulls
                If default_value <> "-1" Then col.AddDefaultConstraint().Text = default_value
                tbl.Columns.Add(col)
                tbl.Alter()
            ElseIf action = 1 Then
                col.DataType = makeDataType(data_type, data_size)
                col.Nullable = allow_nulls
                col.Alter()
            End If
            Return True
        Catch ex As Exception
            showError(ex)
            Return False
        End Try
    End Function

    Public Function check_table(ByVal database_name As String, ByVal table_name As String) As Boolean
        Try
            Return getTable(database_name, table_name) IsNot Nothing
        Catch ex As Exception
            showError(ex)
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Drops the named foreign key, check, default, primary key or unique constraint. Returns True
    ''' when the table no longer holds it (dropped or never there), False on error.
    ''' </summary>
    Public Function dropConstraint(ByVal database_name As String, ByVal table_name As String, ByVal constraint_name As String) As Boolean
        Try
            Dim tbl = getTable(database_name, table_name)
            If tbl Is Nothing Then Return False
            If tbl.ForeignKeys(constraint_name) IsNot Nothing Then tbl.ForeignKeys(constraint_name).Drop()
            If tbl.Checks(constraint_name) IsNot Nothing Then tbl.Checks(constraint_name).Drop()
            If tbl.Indexes(constraint_name) IsNot Nothing Then tbl.Indexes(constraint_name).Drop()
            For Each col As Microsoft.SqlServer.Management.Smo.Column In tbl.Columns
                If col.DefaultConstraint IsNot Nothing AndAlso col.DefaultConstraint.Name = constraint_name Then
                    col.DefaultConstraint.Drop()
                    Exit For
                End If
            Next
            Return True
        Catch ex As Exception
            showError(ex)
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Returns the name of the table's primary key, or "-1" when it has none.
    ''' </summary>
    Public Function getPrimaryKey(ByVal database_name As String, ByVal table_name As String) As String
        Try
            Dim tbl = getTable(database_name, table_name)
            If tbl IsNot Nothing Then
                For Each idx As Microsoft.SqlServer.Management.Smo.Index In tbl.Indexes
                    If idx.IndexKeyType = Microsoft.SqlServer.Management.Smo.IndexKeyType.DriPrimaryKey Then Return idx.Name
                Next
            End If
        Catch ex As Exception
            showError(ex)
        End Try
        Return "-1"
    End Function

    ''' <summary>
    ''' Returns True when the procedure is gone (dropped or never there), False on error.
    ''' </summary>
    Public Function dropProcedure(ByVal database_name As String, ByVal procedure_name As String) As Boolean
        Try
            Dim proc = getDatabase(database_name).StoredProcedures(procedure_name)
            If proc IsNot Nothing Then proc.Drop()
            Return True
        Catch ex As Exception
            showError(ex)
            Return False
        End Try
    End Function

    Public Function doesProcedureExist(ByVal database_name As String, ByVal procedure_name As String) As String
        Try
            Dim db = getDatabase(database_name)
            db.StoredProcedures.Refresh()
            If db.StoredProcedures(procedure_name) IsNot Nothing Then Return "1"
        Catch ex As Exception
            showError(ex)
        End Try
        Return "-1"
    End Function

    Public Function doesColumnExist(ByVal database_name As String, ByVal table_name As String, ByVal column_name As String) As String
        Try
            Dim tbl = getTable(database_name, table_name)
            If tbl IsNot Nothing AndAlso tbl.Columns(column_name) IsNot Nothing Then Return "1"
        Catch ex As Exception
            showError(ex)
        End Try
        Return "-1"
    End Function

    ''' <summary>
    ''' Changes an existing column to data_type(data_size) and logs the change or the error.
    ''' </summary>
    Public Function updateColDataType(ByVal database_name As String, ByVal table_name As String, ByVal column_name As String,
                                      ByVal data_type As String, ByVal data_size As Object, ByRef log_string As String) As Boolean
        Try
            Dim col = getTable(database_name, table_name).Columns(column_name)
            col.DataType = makeDataType(data_type, data_size)
            col.Alter()
            log_string &= "  -- Column '" & column_name & "' in table " & table_name & " changed to " & data_type & " " & data_size.ToString & Environment.NewLine
            Return True
        Catch ex As Exception
            log_string &= "  ERROR - " & ex.Message & Environment.NewLine
            showError(ex)
            Return False
        End Try
    End Function

    ''' <summary>
    ''' The same column type change on the connected database.
    ''' </summary>
    Public Function updateScheduleDetail(ByVal table_name As String, ByVal column_name As String, ByVal data_type As String, ByVal data_size As Object, ByRef log_string As String) As Boolean
        Return updateColDataType(_databaseName, table_name, column_name, data_type, data_size, log_string)
    End Function

    ''' <summary>
    ''' Runs a script (GO batches allowed) on the database. non_query False fills results with
    ''' what the script returns. Errors go to the log and are then thrown on to the caller.
    ''' </summary>
    Public Function SMOScriptExecute(ByVal database_name As String, ByVal sql_script As String, ByRef log_string As String,
                                     ByVal non_query As Boolean, ByRef results As DataSet) As Boolean
        Try
            Dim db = getDatabase(database_name)
            If non_query Then
                db.ExecuteNonQuery(sql_script)
            Else
                results = db.ExecuteWithResults(sql_script)
            End If
            Return True
        Catch ex As Exception
            log_string &= "  ERROR - " & getInnerMessage(ex) & Environment.NewLine
            showError(ex)
            Throw
        End Try
    End Function

    Public Function KillAllConnections(ByVal database_name As String, ByRef log_string As String) As Boolean
        Try
            _server.KillAllProcesses(database_name)
            Return True
        Catch ex As Exception
            log_string &= "  ERROR - " & getInnerMessage(ex) & Environment.NewLine
            showError(ex)
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Sets db_is_attached and returns True when the server could be asked. refresh re-reads the
    ''' server's database list first.
    ''' </summary>
    Public Function IsDBAttached(ByVal database_name As String, ByRef db_is_attached As Boolean, ByVal refresh As Boolean, Optional ByRef log_string As String = Nothing) As Boolean
        Try
            If refresh Then _server.Databases.Refresh()
            db_is_attached = _server.Databases.Contains(database_name)
            Return True
        Catch ex As Exception
            log_string &= "  ERROR - " & getInnerMessage(ex) & Environment.NewLine
            showError(ex)
            Return False
        End Try
    End Function

    Public Function detachDB(ByVal database_name As String, ByVal update_statistics As Boolean) As Boolean
        Try
            _server.KillAllProcesses(database_name)
            _server.DetachDatabase(database_name, update_statistics)
            Return True
        Catch ex As Exception
            showError(ex)
            Return False
        End Try
    End Function

    Public Function attachDB(ByVal database_name As String, ByVal mdf_path As String, ByVal ldf_path As String) As Boolean
        Try
            Dim files As New System.Collections.Specialized.StringCollection
            files.Add(mdf_path)
            files.Add(ldf_path)
            _server.AttachDatabase(database_name, files)
            _server.Databases.Refresh()
            Return True
        Catch ex As Exception
            showError(ex)
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Returns the full path of the database's log (.ldf) file; its data file sits beside it.
    ''' </summary>
    Public Function databasePath(ByVal database_name As String) As String
        Return getDatabase(database_name).LogFiles(0).FileName
    End Function

    Private Function getDatabase(ByVal database_name As String) As Microsoft.SqlServer.Management.Smo.Database
        Return _server.Databases(database_name)
    End Function

    Private Function getTable(ByVal database_name As String, ByVal table_name As String) As Microsoft.SqlServer.Management.Smo.Table
        Dim db = getDatabase(database_name)
        db.Tables.Refresh()
        Return db.Tables(table_name)
    End Function

    ' "varchar" with 512 gives varchar(512); a size of 0, -1 or "max" on a sized type gives its
    ' max form, and types that take no size ignore it.
    Private Function makeDataType(ByVal data_type As String, ByVal data_size As Object) As Microsoft.SqlServer.Management.Smo.DataType
        Dim sql_type As Microsoft.SqlServer.Management.Smo.SqlDataType = [Enum].Parse(GetType(Microsoft.SqlServer.Management.Smo.SqlDataType), data_type.Trim, True)
        Dim size As Integer = 0
        If data_size IsNot Nothing AndAlso Not IsDBNull(data_size) AndAlso IsNumeric(data_size) Then size = CInt(data_size)
        Select Case sql_type
            Case Microsoft.SqlServer.Management.Smo.SqlDataType.VarChar, Microsoft.SqlServer.Management.Smo.SqlDataType.NVarChar, Microsoft.SqlServer.Management.Smo.SqlDataType.VarBinary
                If size <= 0 Then Return New Microsoft.SqlServer.Management.Smo.DataType(CType([Enum].Parse(GetType(Microsoft.SqlServer.Management.Smo.SqlDataType), data_type.Trim & "Max", True), Microsoft.SqlServer.Management.Smo.SqlDataType))
                Return New Microsoft.SqlServer.Management.Smo.DataType(sql_type, size)
            Case Microsoft.SqlServer.Management.Smo.SqlDataType.Char, Microsoft.SqlServer.Management.Smo.SqlDataType.NChar, Microsoft.SqlServer.Management.Smo.SqlDataType.Binary,
                 Microsoft.SqlServer.Management.Smo.SqlDataType.Decimal, Microsoft.SqlServer.Management.Smo.SqlDataType.Numeric
                If size > 0 Then Return New Microsoft.SqlServer.Management.Smo.DataType(sql_type, size)
        End Select
        Return New Microsoft.SqlServer.Management.Smo.DataType(sql_type)
    End Function

    ' SMO wraps the server's message in its own exceptions.
    Private Function getInnerMessage(ByVal ex As Exception) As String
        Dim message As String = ex.Message
        Do While ex.InnerException IsNot Nothing
            ex = ex.InnerException
            message &= " - " & ex.Message
        Loop
        Return message
    End Function

    Private Sub showError(ByVal ex As Exception)
        If _displayErrors Then Debug.DisplayError(ex, "")
    End Sub

End Class
