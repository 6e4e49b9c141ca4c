' Writes DataTable rows into the SQL Server table that has the same name as the DataTable, either
' as updates matched on primary key columns or as inserts, and also inserts a single row given as
' parallel arrays. UpdateDatatable and InsertDatatable first read the table's schema through
' getTablePrimaryKeys and getTableStructure and keep only the DataTable columns that exist in the
' database. They then build one parameterised statement and run it once per row on a single open
' connection, with each row in its own committed transaction. Each parameter's SqlDbType is picked
' from the database column's data_type, and unlisted types fall back to NVarChar. An optional
' Label shows row progress, and Application.DoEvents calls let the window keep processing messages
' while the loops run on the calling thread.
Imports System.Data.SqlClient
Imports System.Threading
Imports System.Windows.Forms

Partial Public Class clsDBUpdate

    ''' <summary>
    ''' Returns True when it finishes, including when the table has no rows. Failures surface as
    ''' rethrown exceptions, so the caller never gets False back from a failed write.
    ''' </summary>
    Public Function UpdateDatatable(ByVal update_datatable As DataTable,
                                    Optional ByRef status_label As Label = Nothing,
                                    Optional ByVal data_encoding As String = "") As Boolean

        ' This first command is replaced by a new one for every row.
        Dim cmd As New SqlCommand
        Dim connection As SqlConnection = Nothing
        ' A new transaction is started for each row inside the row loop.
        Dim transaction As SqlTransaction

        Dim retbool As Boolean = False
        Dim sqlstring As String = ""
        ' pkDt supplies a primarykeycolumn field per key column, and colDt supplies a column_name
        ' and a data_type per database column.
        Dim pkDt, colDt As New DataTable
        Dim pk_rows() As DataRow
        Dim col_rows() As DataRow
        Dim byteimage() As Byte
        Dim lbl_text_orig As String = ""
        ' 1-based number of the row being written, used only in the progress text.
        Dim MyCounter As Integer = 1

        Try
            ' For an empty table no schema is read and no connection is opened, so connection
            ' stays Nothing and Finally has nothing to dispose.
            If update_datatable.Rows.Count > 0 Then


                If Not status_label Is Nothing Then
                    ' The original text is kept so each progress update replaces the suffix
                    ' instead of appending one suffix after another.
                    lbl_text_orig = status_label.Text
                    Application.DoEvents()
                End If


                'get all primary keys. 
                pkDt = getTablePrimaryKeys(update_datatable.TableName)

                'get the structure of the ttable so we know which columns we can update.. 
                colDt = getTableStructure(update_datatable.TableName)

                ' One connection serves the whole method and every row's command.
                connection = New SqlConnection
                connection.ConnectionString = _connectToken.GetSqlAuthenticationConnectionString()
                Dim datarow As DataRow

                connection.Open()

                ' The statement text is built once here and is identical for every row; only
                ' parameter values change.
                sqlstring = "update " & update_datatable.TableName & " set "

                'the sqlsring for updating... 
                For i As Integer = 0 To update_datatable.Columns.Count - 1
                    'does the column exists in the database? 
                    If colDt.Select("column_name='" & update_datatable.Columns(i).ColumnName & "'").Length > 0 Then
                        ' Only columns found in the database reach this point, so DataTable-only
                        ' columns never appear in the SET list.
                        Dim col As DataColumn = update_datatable.Columns(i)
                        ' A primary key column is left out of the SET list and used only in the
                        ' WHERE clause.
                        pk_rows = pkDt.Select("primarykeycolumn='" & col.ColumnName & "'")

                        If pk_rows.Length = 0 Then
                            'this is not a primarykey, and can be updated.. 
                            sqlstring &= col.ColumnName & "=@" & col.ColumnName

                            ' The comma is placed by position among all DataTable columns, not
                            ' among written ones, so a key or unknown column in last place leaves
                            ' a trailing " , " that is removed further down.
                            If i < update_datatable.Columns.Count - 1 Then
                                sqlstring &= " , "
                            End If
                        End If
                        Application.DoEvents()
                    End If
                Next

                'trim the excessive , if it is present
                If sqlstring.Trim.EndsWith(",") Then
                    ' The text ends with " , ", and removing the last two characters drops ", ".
                    ' For example, "update T set A=@A , " becomes "update T set A=@A ".
                    sqlstring = sqlstring.Remove(sqlstring.Length - 2, 2)
                End If

                'set up the where clause.. 
                sqlstring &= " where ("

                ' Every primary key column is joined with "and". For example, keys Id and Lang
                ' give "where (Id= @Id and Lang= @Lang) ".
                For Counter As Integer = 0 To pkDt.Rows.Count - 1
                    datarow = pkDt.Rows(Counter)
                    sqlstring &= datarow.Item("primarykeycolumn").ToString & "= @" & datarow.Item("primarykeycolumn").ToString

                    If Counter < pkDt.Rows.Count - 1 Then
                        sqlstring &= " and "
                    End If
                Next

                sqlstring &= ") "

                'add the parameters, and loop through all the rows, columns, and update. 
                For Each datarow In update_datatable.Rows

                    If Not status_label Is Nothing Then
                        ' Label text reads like the original text followed by " [3 / 10]" while
                        ' the third of ten rows is written.
                        status_label.Text = lbl_text_orig & " [" & MyCounter & " / " & update_datatable.Rows.Count & "]"
                        Application.DoEvents()
                    End If

                    ' A fresh command per row keeps the previous row's parameters from carrying
                    ' over, since the same parameter names are added again.
                    cmd = New SqlCommand(sqlstring, connection)
                    ' Each row is committed on its own. If row 5 throws, rows 1 to 4 are already
                    ' stored.
                    transaction = connection.BeginTransaction()

                    For Each col As DataColumn In update_datatable.Columns

                        ' Key columns are found by name in pkDt, and AddWithValue infers their SQL
                        ' type from the .NET value of the cell.
                        pk_rows = pkDt.Select("primarykeycolumn='" & col.ColumnName & "'")
                        If pk_rows.Length > 0 Then
                            cmd.Parameters.AddWithValue("@" & col.ColumnName, datarow.Item(col.ColumnName))
                        Else

                            ' A non-key column missing from the database gets no parameter, which
                            ' matches its absence from the SET list.
                            col_rows = colDt.Select("column_name='" & col.ColumnName & "'")

                            If col_rows.Length > 0 Then
                                ' The SqlDbType depends on the database's data_type string for the
                                ' column, not on the DataColumn's .NET type.
                                Select Case col_rows(0).Item("data_type").ToString

                                    ' All these numeric database types are sent as Float.
                                    Case "numeric", "int", "bigint", "smallint", "tinyint", "float", "real", "decimal"



                                        If datarow(col.ColumnName) Is DBNull.Value Then
                                            cmd.Parameters.Add("@" & col.ColumnName, SqlDbType.Float).Value = DBNull.Value
                                        Else
                                            ' An empty string, or the text "null" in any case with
                                            ' surrounding spaces (for example " NULL "), is
                                            ' written as DBNull.
                                            If datarow(col.ColumnName).ToString.Length = 0 Or datarow(col.ColumnName).ToString.Trim.ToLower = "null" Then
                                                cmd.Parameters.Add("@" & col.ColumnName, SqlDbType.Float).Value = DBNull.Value
                                            Else
                                                ' Columns that are not whitelisted are converted by
                                                ' MultiLang.ParseNumberToInvariantCulture first.
                                                ' Whitelisted columns pass the stored value
                                                ' unchanged.
                                                If MultiLang.IsColumnWhiteListed(col.ColumnName) = False Then
                                                    Dim val As Object = MultiLang.ParseNumberToInvariantCulture(datarow(col.ColumnName))
                                                    cmd.Parameters.Add("@" & col.ColumnName, SqlDbType.Float).Value = val
                                                Else
                                                    Dim val As Object = datarow.Item(col.ColumnName)
                                                    cmd.Parameters.Add("@" & col.ColumnName, SqlDbType.Float).Value = val
                                                End If


                                            End If
                                        End If

                                    ' "time" values are sent as text, like
                                    ' the other string types.
                                    Case "character", "char", "nvarchar", "varchar", "time" 'strings

                                        ' A size of -1 makes the parameter NVarChar(max), so long
                                        ' text is not cut to a fixed length.
                                        cmd.Parameters.Add("@" & col.ColumnName, SqlDbType.NVarChar, -1).Value = datarow.Item(col.ColumnName)
                                    Case "guid", "uniqueidentifier"
                                        If datarow(col.ColumnName) Is DBNull.Value Then
                                            cmd.Parameters.Add("@" & col.ColumnName, SqlDbType.UniqueIdentifier).Value = DBNull.Value
                                        Else
                                            If datarow(col.ColumnName).ToString.Length = 0 Or datarow(col.ColumnName).ToString.Trim.ToLower = "null" Then
                                                cmd.Parameters.Add("@" & col.ColumnName, SqlDbType.UniqueIdentifier).Value = DBNull.Value
                                            Else
                                                ' New Guid throws FormatException on text that is
                                                ' not a GUID. The exception ends the method, and
                                                ' earlier rows stay committed.
                                                cmd.Parameters.Add("@" & col.ColumnName, SqlDbType.UniqueIdentifier).Value = New Guid(datarow(col.ColumnName).ToString)

                                            End If

                                        End If
                                    ' A Byte() value is passed as is and a String value is
                                    ' encoded. Any other value, including DBNull, leaves byteimage
                                    ' Nothing and is written as DBNull.
                                    Case "image", "varbinary"
                                        byteimage = Nothing
                                        If TypeOf datarow.Item(col.ColumnName) Is Byte() Then
                                            byteimage = CType(datarow.Item(col.ColumnName), Byte())
                                        ElseIf TypeOf datarow.Item(col.ColumnName) Is String Then

                                            ' fix IA-4630 - Patent view with specific characters saves wrong file
                                            Dim str = CStr(datarow.Item(col.ColumnName))
                                            ' "&lt;" and "&gt;" are turned back into "<" and ">"
                                            ' before the text is encoded.
                                            str = str.Replace("&lt;", "<").Replace("&gt;", ">")

                                            ' The encoding name is matched case-insensitively.
                                            ' Only "ascii" selects ASCII; anything else, including
                                            ' the default "", uses UTF-16 little-endian, so "ab"
                                            ' becomes 4 bytes.
                                            Dim encoding As String = data_encoding.ToLower()
                                            Select Case encoding
                                                Case "ascii"
                                                    byteimage = System.Text.Encoding.ASCII.GetBytes(str)
                                                Case Else
                                                    byteimage = System.Text.Encoding.Unicode.GetBytes(str)
                                            End Select
                                        End If
                                        If byteimage Is Nothing Then
                                            cmd.Parameters.Add("@" & col.ColumnName, SqlDbType.Image).Value = DBNull.Value
                                        Else
                                            ' The parameter size is set to the exact byte count of
                                            ' the value.
                                            cmd.Parameters.Add("@" & col.ColumnName, SqlDbType.Image, byteimage.Length).Value = byteimage
                                        End If

                                    Case Else
                                        'default to a NVarchar - probaly not the best approach, but lets see.. 
                                        cmd.Parameters.Add("@" & col.ColumnName, System.Data.SqlDbType.NVarChar, 2048).Value = datarow.Item(col.ColumnName)
                                End Select


                            End If
                        End If
                        ' Runs once per DataTable column so the window stays responsive during
                        ' wide rows.
                        Application.DoEvents()

                    Next

                    ' The command already has this text from its constructor; assigning it again
                    ' leaves it unchanged.
                    cmd.CommandText = sqlstring
                    cmd.Transaction = transaction
                    cmd.ExecuteNonQuery()
                    ' The commit happens before moving on, so the next row's BeginTransaction on
                    ' the same connection is allowed.
                    transaction.Commit()
                    MyCounter += 1
                    Application.DoEvents()
                Next
                connection.Close()
            End If

            retbool = True
        Catch ex As Exception
            ' The exception goes up to the caller, and Finally still disposes the connection.
            Throw ex
        Finally
            ' Disposing also releases the connection when an exception skipped the Close call
            ' above.
            If connection IsNot Nothing Then connection.Dispose()
        End Try
        Return retbool
    End Function

    ''' <summary>
    ''' Uses the same per-type parameter rules as UpdateDatatable, but it reads no primary keys and
    ''' inserts every DataTable column that exists in the database. For numbers and GUIDs, only
    ''' DBNull and empty text become NULL here; the text "null" is not treated as NULL.
    ''' </summary>
    Public Function InsertDatatable(ByVal insert_datatable As DataTable,
                                    Optional ByRef status_label As Label = Nothing,
                                    Optional ByVal data_encoding As String = "") As Boolean

        Dim cmd As New SqlCommand
        Dim connection As SqlConnection = Nothing
        Dim transaction As SqlTransaction
        Dim struc_table As DataTable
        Dim retbool As Boolean = False
        Dim sqlstring As String = ""
        Dim ts_start As String = ""
        Dim ts_values As String = ""
        Dim ts_end As String = ""
        Dim byteimage() As Byte
        Dim struct_rows() As DataRow
        Dim col_type As String = ""

        Dim lbl_text_orig As String = ""
        ' 1-based number of the row being written, used only in the progress label.
        Dim rows_count As Integer = 1

        Try
            If insert_datatable.Rows.Count > 0 Then

                If Not status_label Is Nothing Then
                    lbl_text_orig = status_label.Text
                End If



                'get the structure of the ttable so we know whivh columns we can insert... 
                struc_table = getTableStructure(insert_datatable.TableName)


                connection = New SqlConnection
                connection.ConnectionString = _connectToken.GetSqlAuthenticationConnectionString()
                Dim datarow As DataRow

                connection.Open()

                ' Column and placeholder lists are built once with a trailing comma after each
                ' entry. For example, columns A and B give "insert into T(A,B," and "@A,@B,".
                ts_start = "insert into " & insert_datatable.TableName & "("

                ts_end = ""
                For Each col As DataColumn In insert_datatable.Columns

                    ' Columns missing from the database are left out of both lists, and the row
                    ' loop skips them with the same filter, so placeholders and parameters match.
                    struct_rows = struc_table.Select("column_name='" & col.ColumnName & "'")


                    If struct_rows.Length > 0 Then
                        ts_start &= col.ColumnName & ","
                        ts_end &= "@" & col.ColumnName & ","
                    End If

                    Application.DoEvents()
                Next

                'add the parameters, and loop through all the rows, columns, and update. 
                For Each datarow In insert_datatable.Rows

                    ' sqlstring is empty at this point; the full statement is assigned to
                    ' CommandText before execution.
                    cmd = New SqlCommand(sqlstring, connection)
                    transaction = connection.BeginTransaction()


                    If Not status_label Is Nothing Then
                        ' Progress text has the form " - [3 / 10]" after the original label text.
                        status_label.Text = lbl_text_orig & " - [" & rows_count & " / " & insert_datatable.Rows.Count & "]"
                        Application.DoEvents()
                    End If

                    For Each col As DataColumn In insert_datatable.Columns

                        struct_rows = struc_table.Select("column_name='" & col.ColumnName & "'")

                        If struct_rows.Length > 0 Then

                            col_type = struct_rows(0).Item("data_type").ToString

                            Select Case col_type
                                Case "numeric", "int", "bigint", "smallint", "tinyint", "float", "real", "decimal"
                                    If datarow(col.ColumnName) Is DBNull.Value Then
                                        cmd.Parameters.Add("@" & col.ColumnName, SqlDbType.Float).Value = DBNull.Value
                                    Else
                                        ' Only a zero-length value becomes NULL. Text such as
                                        ' "null" goes on to ParseNumberToInvariantCulture or is
                                        ' passed as is.
                                        If datarow(col.ColumnName).ToString.Length = 0 Then
                                            cmd.Parameters.Add("@" & col.ColumnName, SqlDbType.Float).Value = DBNull.Value
                                        Else
                                            If MultiLang.IsColumnWhiteListed(col.ColumnName) = False Then
                                                Dim val As Object = MultiLang.ParseNumberToInvariantCulture(datarow(col.ColumnName))
                                                cmd.Parameters.Add("@" & col.ColumnName, SqlDbType.Float).Value = val
                                            Else
                                                Dim val As Object = datarow.Item(col.ColumnName)
                                                cmd.Parameters.Add("@" & col.ColumnName, SqlDbType.Float).Value = val
                                            End If

                                        End If
                                    End If

                                Case "character", "char", "nvarchar", "varchar", "time" 'strings

                                    cmd.Parameters.Add("@" & col.ColumnName, SqlDbType.NVarChar, -1).Value = datarow.Item(col.ColumnName)
                                Case "guid", "uniqueidentifier"
                                    If datarow(col.ColumnName) Is DBNull.Value Then
                                        cmd.Parameters.Add("@" & col.ColumnName, SqlDbType.UniqueIdentifier).Value = DBNull.Value
                                    Else
                                        ' Only empty text becomes NULL. Any other text, including
                                        ' "null", goes to New Guid, which throws on a value that
                                        ' is not a GUID.
                                        If datarow(col.ColumnName).ToString.Length = 0 Then
                                            cmd.Parameters.Add("@" & col.ColumnName, SqlDbType.UniqueIdentifier).Value = DBNull.Value
                                        Else
                                            cmd.Parameters.Add("@" & col.ColumnName, SqlDbType.UniqueIdentifier).Value = New Guid(datarow(col.ColumnName).ToString)

                                        End If

                                    End If
                                Case "image", "varbinary"
                                    byteimage = Nothing
                                    If TypeOf datarow.Item(col.ColumnName) Is Byte() Then
                                        byteimage = CType(datarow.Item(col.ColumnName), Byte())
                                    ElseIf TypeOf datarow.Item(col.ColumnName) Is String Then

                                        ' fix IA-4630 - Patent view with specific characters saves wrong file
                                        Dim str = CStr(datarow.Item(col.ColumnName))
                                        ' "&lt;" and "&gt;" are turned back into "<" and ">"
                                        ' before encoding, the same as in UpdateDatatable.
                                        str = str.Replace("&lt;", "<").Replace("&gt;", ">")

                                        ' The encoding is chosen as in UpdateDatatable: "ascii" in
                                        ' any case selects ASCII, and anything else selects
                                        ' UTF-16.
                                        Dim encoding As String = data_encoding.ToLower()
                                        Select Case encoding
                                            Case "ascii"
                                                byteimage = System.Text.Encoding.ASCII.GetBytes(str)
                                            Case Else
                                                byteimage = System.Text.Encoding.Unicode.GetBytes(str)
                                        End Select
                                    End If
                                    If byteimage Is Nothing Then
                                        cmd.Parameters.Add("@" & col.ColumnName, SqlDbType.Image).Value = DBNull.Value
                                    Else
                                        cmd.Parameters.Add("@" & col.ColumnName, SqlDbType.Image, byteimage.Length).Value = byteimage
                                    End If

                                Case Else
                                    'default to a NVarchar - probaly not the best approach, but lets see.. 
                                    cmd.Parameters.Add("@" & col.ColumnName, System.Data.SqlDbType.NVarChar, 2048).Value = datarow.Item(col.ColumnName)
                            End Select

                            Application.DoEvents()
                        End If

                    Next
                    ' The last comma is stripped from a copy each time, so ts_start and ts_end
                    ' stay intact for the next row. For example, the result is "insert into T(A,B)
                    ' VALUES (@A,@B)".
                    sqlstring = ts_start.Remove(ts_start.Length - 1, 1)
                    ts_values = ts_end.Remove(ts_end.Length - 1, 1)
                    sqlstring &= ") VALUES (" & ts_values & ")"
                    Application.DoEvents()
                    cmd.CommandText = sqlstring
                    cmd.Transaction = transaction
                    cmd.ExecuteNonQuery()
                    ' Each inserted row is committed on its own, so a failure keeps the rows
                    ' inserted before it.
                    transaction.Commit()
                    ' Clearing sqlstring means the next row's command is again created without
                    ' text until its statement is built.
                    sqlstring = ""
                    Application.DoEvents()
                    rows_count += 1


                Next
                connection.Close()
            End If

            retbool = True
        Catch ex As Exception
            Throw ex
        Finally
            If connection IsNot Nothing Then connection.Dispose()
        End Try

        Return retbool
    End Function
    ''' <summary>
    ''' Inserts a single row described by three arrays that are read by the same index: column
    ''' names, database type names and values. col_type and col_content must have at least as many
    ''' entries as col_names. The insert runs in one transaction, and the function returns True once
    ''' it is committed.
    ''' </summary>
    Public Function ExecuteInsertQuery(ByVal table_name As String, ByVal col_names() As String, ByVal col_type() As String, ByVal col_content() As Object) As Boolean
        Dim cmd As New SqlCommand
        Dim connection As SqlConnection = Nothing
        Dim transaction As SqlTransaction
        Dim retbool As Boolean = False
        Dim sqlstring As String = "insert into " & table_name & "("
        Dim valuestring As String = ""

        Dim byteimage() As Byte
        Try
            connection = New SqlConnection
            connection.ConnectionString = _connectToken.GetSqlAuthenticationConnectionString()

            connection.Open()
            ' The transaction is opened before any parameter is added, and the command is bound to
            ' it just before execution.
            transaction = connection.BeginTransaction()
            cmd = New SqlCommand(sqlstring, connection)
            ' Only this method applies the timeout from _connectToken; the DataTable methods keep
            ' the command's default timeout.
            cmd.CommandTimeout = _connectToken.timeOut
            For i As Integer = 0 To col_names.Length - 1
                sqlstring &= col_names(i) & ","
                valuestring &= "@" & col_names(i) & ","

                Select Case col_type(i)
                    ' This list accepts only these integer and numeric type names, and the value
                    ' is sent as Float without any NULL or culture handling.
                    Case "numeric", "int", "bigint", "smallint", "tinyint"
                        cmd.Parameters.Add("@" & col_names(i), SqlDbType.Float).Value = col_content(i)
                    Case "character", "char", "nvarchar" 'strings
                        ' String values here are limited to a 2048-character NVarChar, unlike the
                        ' max-length parameter used in the DataTable methods.
                        cmd.Parameters.Add("@" & col_names(i), SqlDbType.NVarChar, 2048).Value = col_content(i)
                    Case "guid", "uniqueidentifier"
                        ' The value is turned into text and parsed, so it may be a Guid or a
                        ' string in GUID format.
                        cmd.Parameters.Add("@" & col_names(i), SqlDbType.UniqueIdentifier).Value = New Guid(col_content(i).ToString)
                    Case "image"
                        ' The value must already be a Byte() array; CType throws for any other
                        ' type.
                        byteimage = CType(col_content(i), Byte())
                        cmd.Parameters.Add("@" & col_names(i), SqlDbType.Image, byteimage.Length).Value = byteimage
                End Select
                Application.DoEvents()
            Next
            ' Both lists drop their trailing comma. For example, col_names {"Id","Name"} give
            ' "insert into T(Id,Name) VALUES (@Id,@Name)".
            sqlstring = sqlstring.Remove(sqlstring.Length - 1, 1)
            valuestring = valuestring.Remove(valuestring.Length - 1, 1)
            sqlstring &= ") VALUES (" & valuestring & ")"
            Application.DoEvents()
            cmd.CommandText = sqlstring
            cmd.Transaction = transaction
            cmd.ExecuteNonQuery()
            ' The commit covers only this one insert; Close follows only after a successful
            ' commit.
            transaction.Commit()
            connection.Close()

            retbool = True
        Catch ex As Exception
            ' Any error, including a failed cast or GUID parse, reaches the caller instead of a
            ' False result.
            Throw ex
        Finally
            ' Disposing releases the connection on both the success and the failure path.
            If connection IsNot Nothing Then connection.Dispose()
        End Try
        Return retbool
    End Function
End Class
