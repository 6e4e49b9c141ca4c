' Runs single SQL statements and queries against the database described by _connectToken. It also
' supplies the per-item bodies for parallel loops that convert stored asset data, stamp new GUIDs
' on agent, message, asset, measurement location and segment rows, and run asset catch-up steps.
' Each body takes a DataRow, table name or table index plus a ParallelLoopState, so it fits
' Parallel.ForEach or Parallel.For, and it calls back into its clsDBUpdate owner for
' ExecuteNonQuery, status text and the stop flag. Counters live on the updater object and are
' shared by every iteration running on it: iterations read them for the progress text and advance
' them with Interlocked.Increment when an item finishes. In network or utility mode each body
' polls checkIfParentWantsToStopProcess, and on a stop request clears _runningProcess and stops
' the loop before counting the item.
Imports System.Threading
Imports System.DirectoryServices.ActiveDirectory
Imports Microsoft.Identity.Client
Imports System.Net.Http
Imports System.Net.Http.Headers
Imports System.Globalization
Imports Microsoft.SqlServer.Management.Smo
Imports Microsoft.Win32
Imports FarPoint.Win.Spread
Imports ICSharpCode.SharpZipLib.Zip
Imports System.Timers
Imports Microsoft.IdentityModel.Tokens
Imports Microsoft.VisualBasic.ApplicationServices
Imports System.Runtime.InteropServices
Imports System.Windows.Forms

Partial Public Class clsDBUpdate

    'Returns true/false
    Public Function ExecuteNonQuery(ByVal query As String, Optional ByRef log_string As String = "") As Boolean
        ' Opens a fresh connection for this one statement and closes it in Finally, so each call,
        ' including calls from parallel iterations, has its own connection. Any exception, from
        ' building the connection string through execution, is caught. Its message plus a newline
        ' is appended to log_string and False is returned, so callers test the result and read
        ' log_string for the reason, as the retry loops below do when they look for a deadlock.
        Dim aConn As SqlClient.SqlConnection
        ' Created up front so Finally always has a command to inspect. If the connection string or
        ' connection fails before the reassignment below, this command has no connection and the
        ' close is skipped.
        Dim aCmd As New SqlClient.SqlCommand
        Dim result As Boolean = False

        Try
            aConn = New SqlClient.SqlConnection(_connectToken.GetSqlAuthenticationConnectionString())
            aCmd = New SqlClient.SqlCommand(query, aConn)
            aCmd.Connection.Open()
            ' The timeout comes from the same token as the connection string and only has to be
            ' set before the statement runs.
            aCmd.CommandTimeout = _connectToken.timeOut
            ' The affected row count is discarded, so an update that matches zero rows still
            ' counts as success.
            aCmd.ExecuteNonQuery()

            result = True

        Catch ex As Exception
            log_string += ex.Message + System.Environment.NewLine
            result = False

        Finally
            If aCmd.Connection IsNot Nothing AndAlso aCmd.Connection.State = ConnectionState.Open Then aCmd.Connection.Close()
        End Try

        Return result
    End Function

    ''' <summary>
    ''' Fills a new DataSet with the result sets the query returns and can rename the first table.
    ''' Unlike ExecuteNonQuery it does not absorb failures: the message is appended to log_string
    ''' and the exception is rethrown, so the caller gets no DataSet.
    ''' </summary>
    Public Function ExecuteSelectQuery(ByVal query As String, Optional results_table_name As String = "",
                                                Optional ByRef log_string As String = "") As DataSet
        Dim Conn As SqlClient.SqlConnection
        Dim da As New SqlClient.SqlDataAdapter
        Dim cmd As New SqlClient.SqlCommand
        Dim ds As New DataSet

        Try
            Conn = New SqlClient.SqlConnection
            Conn.ConnectionString = Me._connectToken.GetSqlAuthenticationConnectionString()

            cmd = Conn.CreateCommand
            cmd.CommandText = query

            da.SelectCommand = cmd

            ' The connection is opened explicitly, so Fill leaves it open after reading, and the
            ' Finally block is what closes it.
            Conn.Open()
            cmd.CommandTimeout = Me._connectToken.timeOut

            da.Fill(ds)
            ' An empty name keeps the default table name that Fill assigns.
            If (results_table_name <> "") Then ds.Tables(0).TableName = results_table_name

        Catch ex As Exception
            log_string &= ex.Message & System.Environment.NewLine

            Throw ex

        Finally
            If cmd.Connection IsNot Nothing AndAlso cmd.Connection.State = ConnectionState.Open Then cmd.Connection.Close()
        End Try

        Return ds
    End Function

    ''' <summary>
    ''' Polled by the parallel bodies below when the owner runs in network or utility mode. CBool
    ''' converts the parent form's _stopProcess value, so that value must be convertible to Boolean.
    ''' </summary>
    Public Function checkIfParentWantsToStopProcess() As Boolean
        Return CBool(Me._parentForm._stopProcess)
    End Function

    ''' <summary>
    ''' Shared state for converting each row's data_value_old into data_value across a table. When
    ''' one instance's ProcessAgentRow is the loop body, its fields are seen by all iterations.
    ''' </summary>
    Friend NotInheritable Class AssetDataConversionState
        Public progressPercent As Double
        Public currentIndex As Integer
        Public totalCount As Integer
        ''' <summary>
        ''' The last timestamp text seen. Rows whose data reads as neither a timestamp nor XML take
        ''' this value, and because iterations run in parallel, which earlier row supplied it
        ''' depends on scheduling.
        ''' </summary>
        Public lastUpdatedGmt As String
        ''' <summary>
        ''' Set whenever a row is rebuilt as password_info data and never cleared here.
        ''' </summary>
        Public hasPasswordInfo As Boolean
        Public owner As clsDBUpdate

        Friend Sub ProcessAgentRow(ByVal agentRow As DataRow, ByVal state As ParallelLoopState)

            ' Integer divided by Integer gives a Double in Visual Basic, so 37 of 120 gives
            ' 30.8333 and rounds to 30.83. With totalCount and currentIndex both 0 the division
            ' yields NaN rather than throwing.
            progressPercent = Math.Round((currentIndex / totalCount) * 100, 2, MidpointRounding.AwayFromZero)
            owner.updateDetailStatusLabel("Updating Asset Data (" & currentIndex.ToString("N0") & " of " & totalCount.ToString("N0") & ") Progress : " & progressPercent & " % Complete")
            Dim old_data As String = ""
            Dim modified_dataset As DataSet
            ' The old value is first read as Base64 and handed to General.getEncodedXMLFile. If
            ' the decode throws or that call returns False, the raw column text is used, so both
            ' encoded and plain values reach the parsing step.
            Try
                Dim encoded_data_bytes As Byte()
                encoded_data_bytes = Convert.FromBase64String(agentRow("data_value_old").ToString)
                If General.getEncodedXMLFile(encoded_data_bytes, old_data) = False Then
                    old_data = agentRow("data_value_old").ToString
                End If

            Catch ex As Exception
                old_data = agentRow("data_value_old").ToString
            End Try

            modified_dataset = New DataSet
            Dim old_data_is_time As Boolean = False
            Dim old_time As New DateTime
            ' Starts from the shared fallback stamp and is replaced only when this row's own text
            ' is an exact timestamp.
            Dim row_updated_gmt As String = lastUpdatedGmt
            Try
                ' Text that is not a timestamp in this pattern is treated as XML.
                If (DateTime.TryParseExact(old_data,
                                    "yyyy-MM-ddTHH:mm:ss",
                                    CultureInfo.InvariantCulture,
                                    DateTimeStyles.None,
                                    old_time)) Then

                    old_data_is_time = True
                    row_updated_gmt = old_data
                    ' Storing the stamp in the shared field lets later rows that cannot be parsed
                    ' inherit it.
                    lastUpdatedGmt = old_data
                Else
                    modified_dataset.ReadXml(New System.IO.StringReader(old_data))
                End If
            Catch ex As Exception
                ' Text that is neither an exact timestamp nor readable XML ends here and is
                ' treated as time data with the fallback stamp. For example, a value with
                ' fractional seconds fails TryParseExact, ReadXml then throws on it, and the row
                ' gets the last stamp seen.
                old_data_is_time = True

            End Try

            If (old_data_is_time) Then
                ' Time-only data is rebuilt as a data_info dataset holding a single
                ' password_info row that carries the row's own timestamp, or the last one seen.
                hasPasswordInfo = True
                ' Anything ReadXml loaded is discarded, and the dataset name becomes the root
                ' element of the XML that GetXml produces below.
                modified_dataset = New DataSet("data_info")

                Dim password_info As New DataTable("password_info")
                password_info.Columns.Add("last_updated_gmt")
                modified_dataset.Tables.Add(password_info)
                modified_dataset.AcceptChanges()

                If modified_dataset.Tables("password_info").Rows.Count > 0 Then
                    modified_dataset.Tables("password_info").Rows(0)("last_updated_gmt") = row_updated_gmt
                Else
                    Dim imin_row As DataRow
                    imin_row = modified_dataset.Tables("password_info").NewRow
                    imin_row("last_updated_gmt") = row_updated_gmt
                    modified_dataset.Tables("password_info").Rows.Add(imin_row)
                End If
            End If

            ' As in the sequential catch-up, the converted data replaces the row's data_value.
            ' Rows of one table are written by several iterations, so the write is locked.
            Dim data_value As Byte() = Nothing
            ' If encoding fails, data_value keeps its old content and the row is still counted.
            If General.WriteEncodedXMLFile(modified_dataset.GetXml(), data_value) Then
                SyncLock agentRow.Table
                    agentRow("data_value") = data_value
                End SyncLock
            End If

            ' The stop request is checked only after the row is written, so a stopped row is
            ' converted but not counted.
            If (owner.IsNetworkMode Or owner.IsUtilityMode) Then
                If (owner.checkIfParentWantsToStopProcess) Then
                    owner._runningProcess = False
                    state.Stop()
                    Exit Sub
                End If
            End If

            ' The row is counted only after it is fully handled; the progress text of other
            ' iterations reads this value without a lock.
            Interlocked.Increment(currentIndex)
            ' Pumps the Windows message queue so the form can repaint and register a stop request
            ' during a long run.
            Application.DoEvents()
        End Sub
    End Class

    ''' <summary>
    ''' Counters and the agent list shared by the agent GUID table loop. The first table of
    ''' agentData supplies the agent_id and agent_uuid pairs written into every table.
    ''' </summary>
    Friend NotInheritable Class AgentGuidProgress
        Public progressPercent As Double
        Public currentIndex As Integer
        Public totalCount As Integer
        Public agentData As DataSet
        Public owner As clsDBUpdate

        ''' <summary>
        ''' Copies the counters and the agentData reference but not owner, so owner must be assigned
        ''' before UpdateTable uses it.
        ''' </summary>
        Public Sub New(ByVal source As AgentGuidProgress)
            If source IsNot Nothing Then
                Me.progressPercent = source.progressPercent
                Me.currentIndex = source.currentIndex
                Me.totalCount = source.totalCount
                Me.agentData = source.agentData
            End If
        End Sub
    End Class

    ''' <summary>
    ''' Parallel body that writes every agent's agent_uuid into one table per iteration.
    ''' </summary>
    Friend NotInheritable Class AgentGuidTableUpdater
        Public tableNames As String()
        Public progress As AgentGuidProgress

        ''' <summary>
        ''' Copies only tableNames. progress must be assigned before UpdateTable runs, because every
        ''' call uses it.
        ''' </summary>
        Public Sub New(ByVal source As AgentGuidTableUpdater)
            If source IsNot Nothing Then
                Me.tableNames = source.tableNames
            End If
        End Sub

        ''' <summary>
        ''' Each item names a table and column as "table;column". For the item
        ''' "asset;owner_agent_uuid" and an agent with agent_id 7 and agent_uuid X, the statement is
        ''' update asset set owner_agent_uuid='X' where owner_agent_id='7'. The id column is found
        ''' by a case-sensitive replace of agent_uuid in the column name.
        ''' </summary>
        Friend Sub UpdateTable(ByVal currentTableName As String, ByVal state As ParallelLoopState)

            Dim errString As String = ""
            Dim str As String() = currentTableName.Split(";"c)
            ' The percentage divides by tableNames.Length. progress.totalCount is used only by the
            ' console line.
            Me.progress.progressPercent = Math.Round((Me.progress.currentIndex / Me.tableNames.Length) * 100, 2, MidpointRounding.AwayFromZero)
            Me.progress.owner.updateDetailStatusLabel("Updating Agent GUID (" & Me.progress.currentIndex.ToString("N0") & " of " & Me.tableNames.Length.ToString("N0") & ") Progress : " & Me.progress.progressPercent & " % Complete")
            Console.WriteLine("Updating Agent GUID (" & Me.progress.currentIndex.ToString("N0") & " of " & Me.progress.totalCount.ToString("N0") & ") Progress : " & Me.progress.progressPercent & " % Complete")
            ' Sends one update per agent. The first failed update stops the whole loop and leaves
            ' this table partly updated and uncounted.
            For Each r As DataRow In Me.progress.agentData.Tables(0).Rows
                ' Single quotes in the values are doubled so the values stay inside their SQL
                ' string literals.
                If (Not (Me.progress.owner.ExecuteNonQuery("update " & str(0) & " set " & str(1) & "='" & r("agent_uuid").ToString.Replace("'", "''") & "' where " & str(1).Replace("agent_uuid", "agent_id") & "='" & r("agent_id").ToString.Replace("'", "''") & "'", errString))) Then
                    Me.progress.owner._runningProcess = False
                    state.Stop()
                    Exit Sub
                End If
                Application.DoEvents()
            Next
            ' The table is counted only after every agent has been written to it.
            System.Threading.Interlocked.Increment(Me.progress.currentIndex)
            If ((Me.progress.owner.IsNetworkMode Or Me.progress.owner.IsUtilityMode)) Then
                If (Me.progress.owner.checkIfParentWantsToStopProcess) Then
                    Me.progress.owner._runningProcess = False
                    state.Stop()
                    Exit Sub
                End If
            End If
            Application.DoEvents()
        End Sub
    End Class

    ''' <summary>
    ''' Parallel body for message rows. Each row gets one new GUID, written into a column of every
    ''' listed table. tableNames and columnNames are read pairwise by index, so columnNames needs an
    ''' entry for each table.
    ''' </summary>
    Friend NotInheritable Class MessageUuidUpdater
        Public currentIndex As Integer
        Public totalCount As Integer
        Public sourceName As String
        Public tableNames As String()
        Public columnNames As String()
        Public owner As clsDBUpdate
        Public rowAction As Action(Of DataRow, ParallelLoopState)

        ''' <summary>
        ''' Copies everything except owner and rowAction, so owner must be assigned before
        ''' UpdateMessageRow runs.
        ''' </summary>
        Public Sub New(ByVal source As MessageUuidUpdater)
            If source IsNot Nothing Then
                Me.currentIndex = source.currentIndex
                Me.totalCount = source.totalCount
                Me.sourceName = source.sourceName
                Me.tableNames = source.tableNames
                Me.columnNames = source.columnNames
            End If
        End Sub

        Friend Sub UpdateMessageRow(ByVal currentRow As DataRow, ByVal state As ParallelLoopState)
            Dim errString As String = ""
            Dim retry_On_Error As Boolean = True
            Dim query As String = ""
            Dim percentComplete As Double
            ' Generated once per row, so every table holds the same value for this message, while
            ' newid() gives each table's own UUID column a separate value.
            Dim uuid As Guid = Guid.NewGuid

            percentComplete = Math.Round((Me.currentIndex / Me.totalCount) * 100, 2, MidpointRounding.AwayFromZero)
            Me.owner.updateDetailStatusLabel("Updating " & Me.sourceName & " Message (" & Me.currentIndex.ToString("N0") & " of " & Me.totalCount.ToString("N0") & ") Progress : " & percentComplete & " % Complete")
            Console.WriteLine("Updating " & Me.sourceName & " Message (" & Me.currentIndex & " of " & Me.totalCount & ") Progress : " & percentComplete & " % Complete")

            For i As Integer = 0 To Me.tableNames.Length - 1
                query = "update " & Me.tableNames(i) & " set " & Me.columnNames(i) & "='" & uuid.ToString & "'"
                ' When the target column is UUID itself, adding UUID = newid() would name that
                ' column twice in the SET clause, which SQL Server rejects, so it is left out.
                If (Me.columnNames(i) <> "UUID") Then
                    query &= ", UUID = newid()"
                End If

                query &= " where msg_id='" & currentRow("msg_id").ToString.Replace("'", "''") & "'"
                ' The loop repeats while retry_On_Error is False. A failure whose message contains
                ' "deadlock" in any case resends the same statement, and success ends the loop.
                ' Any other failure stops the parallel loop and throws, and the tables already
                ' done for this row stay updated.
                Do
                    If Not (Me.owner.ExecuteNonQuery(query, errString)) Then
                        If (errString.ToLower.Contains("deadlock")) Then
                            retry_On_Error = False
                            errString = ""
                        Else
                            state.Stop()

                            Throw New Exception("Exception Occurred updating UUID - " + errString + System.Environment.NewLine)
                        End If
                    Else
                        retry_On_Error = True
                    End If
                    errString = ""
                Loop While retry_On_Error = False

                Application.DoEvents()

                ' Stop is checked after each table, so a stopped row can have only some of its
                ' tables updated.
                If ((Me.owner.IsNetworkMode Or Me.owner.IsUtilityMode)) Then
                    If (Me.owner.checkIfParentWantsToStopProcess) Then
                        Me.owner._runningProcess = False
                        state.Stop()
                        Exit Sub
                    End If
                End If

            Next
            ' The message is counted only after all its tables are updated.
            Interlocked.Increment(Me.currentIndex)
            Application.DoEvents()

        End Sub
    End Class

    ''' <summary>
    ''' Per-asset data shared by the table-by-table loop. assetRow supplies the where clause keys
    ''' and errorLog collects failure messages.
    ''' </summary>
    Friend NotInheritable Class AssetUuidContext
        Public tableNames As String()
        Public columnNames As String()
        Public assetRow As DataRow
        Public errorLog As String
        Public owner As clsDBUpdate

        ''' <summary>
        ''' Copies every field except owner, so owner must be assigned before the context is used.
        ''' </summary>
        Public Sub New(ByVal source As AssetUuidContext)
            If source IsNot Nothing Then
                Me.tableNames = source.tableNames
                Me.columnNames = source.columnNames
                Me.assetRow = source.assetRow
                Me.errorLog = source.errorLog
            End If
        End Sub
    End Class

    ''' <summary>
    ''' Parallel.For body over table indices for one asset. Every table receives the same assetUuid.
    ''' The copy constructor copies only that value, so context must be assigned afterwards.
    ''' </summary>
    Friend NotInheritable Class AssetUuidTableUpdater
        Public assetUuid As Guid
        Public context As AssetUuidContext

        Public Sub New(ByVal source As AssetUuidTableUpdater)
            If source IsNot Nothing Then
                Me.assetUuid = source.assetUuid
            End If
        End Sub

        ''' <summary>
        ''' Builds one update for the indexed table: columnNames at the same index receives
        ''' assetUuid, and UUID also gets newid() unless it is the target column.
        ''' </summary>
        Friend Sub UpdateTable(ByVal currentTableIndex As Integer, ByVal state As ParallelLoopState)
            Dim query As String = "update " & Me.context.tableNames(currentTableIndex) & " set " & Me.context.columnNames(currentTableIndex) & "='" & Me.assetUuid.ToString & "'"
            Dim errString As String = ""
            Dim retry_On_Error As Boolean = True
            If (Me.context.columnNames(currentTableIndex) <> "UUID") Then
                query &= ", UUID = newid()"
            End If

            ' Matches rows by the asset's asset_org_site and asset_id from the shared context row.
            query &= " where asset_org_site='" & Me.context.assetRow("asset_org_site").ToString.Replace("'", "''") & "' and asset_id='" & Me.context.assetRow("asset_id").ToString.Replace("'", "''") & "'"
            Do
                If (Me.context.owner.ExecuteNonQuery(query, errString)) Then
                    retry_On_Error = True
                Else
                    ' Every failure, deadlock or not, is written to the console together with its
                    ' statement before the retry decision.
                    Console.WriteLine("ERROR -  " & errString & " : " & query)
                    If (errString.ToLower.Contains("deadlock")) Then
                        retry_On_Error = False
                        errString = ""
                    Else
                        ' Appended before the throw so the message stays in the shared log after
                        ' this iteration ends.
                        Me.context.errorLog &= errString
                        Me.context.owner._runningProcess = False
                        state.Stop()
                        Throw New Exception("Exception Occurred updating UUID - " + errString + System.Environment.NewLine)
                    End If
                End If
                errString = ""
            Loop While retry_On_Error = False

            ' No counter is advanced here, because this loop runs over tables rather than items
            ' with a progress total.
            Application.DoEvents()
            If ((Me.context.owner.IsNetworkMode Or Me.context.owner.IsUtilityMode)) Then
                If (Me.context.owner.checkIfParentWantsToStopProcess) Then
                    Me.context.owner._runningProcess = False
                    state.Stop()
                    Exit Sub
                End If

            End If

        End Sub
    End Class

    ''' <summary>
    ''' Same per-row GUID pattern as MessageUuidUpdater, keyed by measurement location site and id
    ''' instead of msg_id.
    ''' </summary>
    Friend NotInheritable Class MeasLocUuidUpdater
        Public progressPercent As Double
        Public currentIndex As Integer
        Public totalCount As Integer
        Public sourceName As String
        Public tableNames As String()
        Public columnNames As String()
        Public owner As clsDBUpdate
        Public rowAction As Action(Of DataRow, ParallelLoopState)

        ''' <summary>
        ''' owner and rowAction are not copied, so owner must be assigned before UpdateMeasLocRow
        ''' runs.
        ''' </summary>
        Public Sub New(ByVal source As MeasLocUuidUpdater)
            If source IsNot Nothing Then
                Me.progressPercent = source.progressPercent
                Me.currentIndex = source.currentIndex
                Me.totalCount = source.totalCount
                Me.sourceName = source.sourceName
                Me.tableNames = source.tableNames
                Me.columnNames = source.columnNames
            End If
        End Sub

        Friend Sub UpdateMeasLocRow(ByVal measLocRow As DataRow, ByVal state As ParallelLoopState)
            Dim errString As String = ""
            Dim retry_On_Error As Boolean = True
            Dim query As String = ""
            ' One GUID per measurement location, shared by every listed table for this row.
            Dim uuid As Guid = Guid.NewGuid

            Me.progressPercent = Math.Round((Me.currentIndex / Me.totalCount) * 100, 2, MidpointRounding.AwayFromZero)
            Me.owner.updateDetailStatusLabel("Updating " & Me.sourceName & " MeasLoc (" & Me.currentIndex.ToString("N0") & " of " & Me.totalCount.ToString("N0") & ") Progress : " & Me.progressPercent & " % Complete")
            Console.WriteLine("Updating " & Me.sourceName & " MeasLoc (" & Me.currentIndex & " of " & Me.totalCount & ") Progress : " & Me.progressPercent & " % Complete")

            For i As Integer = 0 To Me.tableNames.Length - 1
                query = "update " & Me.tableNames(i) & " set " & Me.columnNames(i) & "='" & uuid.ToString & "'"
                If (Me.columnNames(i) <> "UUID") Then
                    query &= ", UUID = newid()"
                End If

                ' Matches rows by meas_loc_site and meas_loc_id from the row being processed.
                query &= " where meas_loc_site='" & measLocRow("meas_loc_site").ToString.Replace("'", "''") & "' and meas_loc_id='" & measLocRow("meas_loc_id").ToString.Replace("'", "''") & "'"
                ' Deadlock failures resend the statement; any other failure clears
                ' _runningProcess, stops the loop and throws.
                Do
                    If Not (Me.owner.ExecuteNonQuery(query, errString)) Then
                        If (errString.ToLower.Contains("deadlock")) Then
                            retry_On_Error = False
                            errString = ""
                        Else
                            Me.owner._runningProcess = False
                            state.Stop()

                            Throw New Exception("Exception Occurred updating UUID - " + errString + System.Environment.NewLine)
                        End If
                    Else
                        retry_On_Error = True
                    End If
                    errString = ""
                Loop While retry_On_Error = False

                Application.DoEvents()

                If ((Me.owner.IsNetworkMode Or Me.owner.IsUtilityMode)) Then
                    If (Me.owner.checkIfParentWantsToStopProcess) Then
                        Me.owner._runningProcess = False
                        state.Stop()
                        Exit Sub
                    End If
                End If

            Next
            ' Counted only after every table for this location has been updated.
            Interlocked.Increment(Me.currentIndex)
            Application.DoEvents()

        End Sub
    End Class

    ''' <summary>
    ''' For each segment row, registers one new GUID in segment_on_site and then writes it, with
    ''' gmtLastUpdated, into a column of each listed table.
    ''' </summary>
    Friend NotInheritable Class SegmentUuidUpdater
        Public progressPercent As Double
        Public currentIndex As Integer
        Public totalCount As Integer
        Public sourceName As String
        ''' <summary>
        ''' One stamp shared by all rows. It goes into the inserted segment_on_site row and into
        ''' gmt_last_updated on every updated table.
        ''' </summary>
        Public gmtLastUpdated As String
        Public tableNames As String()
        Public columnNames As String()
        Public owner As clsDBUpdate
        Public rowAction As Action(Of DataRow, ParallelLoopState)

        ''' <summary>
        ''' Copies every field except owner and rowAction, so owner must be assigned before
        ''' UpdateSegmentRow runs.
        ''' </summary>
        Public Sub New(ByVal source As SegmentUuidUpdater)
            If source IsNot Nothing Then
                Me.progressPercent = source.progressPercent
                Me.currentIndex = source.currentIndex
                Me.totalCount = source.totalCount
                Me.sourceName = source.sourceName
                Me.gmtLastUpdated = source.gmtLastUpdated
                Me.tableNames = source.tableNames
                Me.columnNames = source.columnNames
            End If
        End Sub

        Friend Sub UpdateSegmentRow(ByVal segmetnTableRow As DataRow, ByVal state As ParallelLoopState)
            Dim errString As String = ""
            Dim retry_On_Error As Boolean = True
            Dim query As String = ""
            Dim uuid As Guid = Guid.NewGuid

            Me.progressPercent = Math.Round((Me.currentIndex / Me.totalCount) * 100, 2, MidpointRounding.AwayFromZero)
            Me.owner.updateDetailStatusLabel("Updating " & Me.sourceName & " Segment (" & Me.currentIndex.ToString("N0") & " of " & Me.totalCount.ToString("N0") & ") Progress : " & Me.progressPercent & " % Complete")
            Console.WriteLine("Updating " & Me.sourceName & " Segment (" & Me.currentIndex & " of " & Me.totalCount & ") Progress : " & Me.progressPercent & " % Complete")

            ' The segment_on_site row is inserted before any segment table is touched. If the
            ' insert fails, the loop stops and throws, no tables are updated and currentIndex is
            ' not advanced.
            query = "insert into segment_on_site (site_code, segment_uuid, gmt_last_updated,last_upd_db_site,last_upd_db_id,rstat_type_code,lc_IsPending) values ('" & segmetnTableRow("segment_site").ToString.Replace("'", "''") & "','" & uuid.ToString & "','" & Me.gmtLastUpdated.Replace("'", "''") & "','" & segmetnTableRow("last_upd_db_site").ToString.Replace("'", "''") & "','" & segmetnTableRow("last_upd_db_id").ToString.Replace("'", "''") & "',1,0)"
            If (Not (Me.owner.ExecuteNonQuery(query, errString))) Then
                Me.owner._runningProcess = False
                state.Stop()

                Throw New Exception("Exception Occurred inserting segment site - " + errString + System.Environment.NewLine)
            Else

                For i As Integer = 0 To Me.tableNames.Length - 1
                    ' No UUID = newid() is added here, unlike the other updaters, but every table
                    ' also gets gmt_last_updated set to the shared stamp.
                    query = "update " & Me.tableNames(i) & " set " & Me.columnNames(i) & "='" & uuid.ToString & "', gmt_last_updated='" & Me.gmtLastUpdated.Replace("'", "''") & "'"
                    ' Only the segment table gets is_virtual. A segment_id of "0" sets it to '1',
                    ' and any other id sets it to '0'.
                    If (Me.tableNames(i) = "segment") Then
                        If (segmetnTableRow("segment_id") = "0") Then
                            query &= ", is_virtual='1' "
                        Else
                            query &= ", is_virtual='0' "
                        End If

                    End If
                    ' For segment_child, the child_segment_UUID column belongs to the child side,
                    ' so rows are matched by child_sg_site and child_sg_id. Every other table and
                    ' column pair matches by segment_site and segment_id.
                    If (Me.tableNames(i) = "segment_child" And Me.columnNames(i) = "child_segment_UUID") Then
                        query &= " where child_sg_site='" & segmetnTableRow("segment_site").ToString.Replace("'", "''") & "' and child_sg_id='" & segmetnTableRow("segment_id").ToString.Replace("'", "''") & "'"
                    Else
                        query &= " where segment_site='" & segmetnTableRow("segment_site").ToString.Replace("'", "''") & "' and segment_id='" & segmetnTableRow("segment_id").ToString.Replace("'", "''") & "'"
                    End If


                    ' Same retry rule as the other updaters: resend on deadlock, otherwise clear
                    ' _runningProcess, stop and throw, with segment_on_site already inserted for
                    ' this row.
                    Do
                        If Not (Me.owner.ExecuteNonQuery(query, errString)) Then
                            If (errString.ToLower.Contains("deadlock")) Then
                                retry_On_Error = False
                                errString = ""
                            Else
                                Me.owner._runningProcess = False
                                state.Stop()

                                Throw New Exception("Exception Occurred updating UUID - " + errString + System.Environment.NewLine)
                            End If
                        Else
                            retry_On_Error = True
                        End If
                        errString = ""
                    Loop While retry_On_Error = False

                    Application.DoEvents()


                    If ((Me.owner.IsNetworkMode Or Me.owner.IsUtilityMode)) Then
                        If (Me.owner.checkIfParentWantsToStopProcess) Then
                            Me.owner._runningProcess = False
                            state.Stop()
                            Exit Sub
                        End If
                    End If

                Next

                ' Checked once more after the table loop and before the row is counted.
                If ((Me.owner.IsNetworkMode Or Me.owner.IsUtilityMode)) Then
                    If (Me.owner.checkIfParentWantsToStopProcess) Then
                        Me.owner._runningProcess = False
                        state.Stop()
                        Exit Sub
                    End If
                End If
                Interlocked.Increment(Me.currentIndex)
                Application.DoEvents()

            End If


        End Sub
    End Class

    ''' <summary>
    ''' Parallel body that runs every asset-level catch-up step for one asset row. Each step
    ''' identifies the asset by asset_org_site and the asset's UUID column.
    ''' </summary>
    Friend NotInheritable Class AssetReferenceCatchup
        Public assetTypes As DataSet
        Public progressPercent As Double
        Public currentIndex As Integer
        Public totalCount As Integer
        Public errorLog As String
        Public testLocationInfo As String
        Public owner As clsDBUpdate

        Friend Sub CatchupAssetRow(ByVal assetRow As DataRow, ByVal state As ParallelLoopState)

            ' Finds the asset's type in the first table of assetTypes and takes
            ' belmemex_as_type_id from the first matching row. If no row matches, indexing the
            ' empty result throws and this iteration fails before any step runs.
            Dim belmemex_as_type_id As String = CStr(Me.assetTypes.Tables(0).Select("as_type_code='" + assetRow("as_type_code").ToString + "'")(0)("belmemex_as_type_id"))
            Me.progressPercent = Math.Round((Me.currentIndex / Me.totalCount) * 100, 2, MidpointRounding.AwayFromZero)
            Me.owner.updateDetailStatusLabel("Updating Asset References (" & Me.currentIndex.ToString("N0") & " of " & Me.totalCount.ToString("N0") & ") Progress : " & Me.progressPercent & " % Complete")
            ' The catchup steps run in this fixed order for each asset. Steps called with the
            ' type code also receive assetTypes, and the others receive the looked-up
            ' belmemex_as_type_id.
            Me.owner.npNumCatchupOnAsset(assetRow("asset_org_site").ToString, assetRow("UUID").ToString, belmemex_as_type_id, Me.errorLog)
            Application.DoEvents()
            Me.owner.npChrCatchupOnAsset(assetRow("asset_org_site").ToString, assetRow("UUID").ToString, belmemex_as_type_id, Me.errorLog)
            Application.DoEvents()
            ' The same fixed timestamp string is passed to measLocationCatchupOnAsset,
            ' probeCatchupOnAsset and tsNumCatchupOnAsset.
            Me.owner.measLocationCatchupOnAsset(assetRow("asset_org_site").ToString, assetRow("UUID").ToString, assetRow("as_type_code").ToString, Me.assetTypes, Me.errorLog, "2018-03-27T18:00:00.000000000")
            Application.DoEvents()
            ' Only this step receives testLocationInfo.
            Me.owner.tsTestLocationCatchupOnAsset(assetRow("asset_org_site").ToString, assetRow("UUID").ToString, assetRow("as_type_code").ToString, Me.assetTypes, Me.testLocationInfo, Me.errorLog)
            Application.DoEvents()
            Me.owner.probeCatchupOnAsset(assetRow("asset_org_site").ToString, assetRow("UUID").ToString, assetRow("as_type_code").ToString, Me.assetTypes, Me.errorLog, "2018-03-27T18:00:00.000000000")
            Application.DoEvents()
            Me.owner.tsNumCatchupOnAsset(assetRow("asset_org_site").ToString, assetRow("UUID").ToString, belmemex_as_type_id, Me.errorLog, "2018-03-27T18:00:00.000000000")
            Application.DoEvents()
            Me.owner.pretestNotesCatchupOnAsset(assetRow("asset_org_site").ToString, assetRow("UUID").ToString, belmemex_as_type_id, Me.errorLog)
            Application.DoEvents()

            ' The stop check comes after all seven steps, so a stop request never leaves an asset
            ' midway, but the stopped asset is not counted.
            If ((Me.owner.IsNetworkMode Or Me.owner.IsUtilityMode)) Then
                If (Me.owner.checkIfParentWantsToStopProcess) Then
                    Me.owner._runningProcess = False
                    state.Stop()
                    Exit Sub
                End If
            End If
            System.Threading.Interlocked.Increment(Me.currentIndex)
            Application.DoEvents()
        End Sub
    End Class

    ''' <summary>
    ''' Runs only the two nameplate steps for each asset, numeric then character. Its status text
    ''' reuses the asset references wording.
    ''' </summary>
    Friend NotInheritable Class AssetNameplateCatchup
        Public assetTypes As DataSet
        Public progressPercent As Double
        Public currentIndex As Integer
        Public totalCount As Integer
        Public errorLog As String
        Public owner As clsDBUpdate

        Friend Sub CatchupAssetRow(ByVal assetRow As DataRow, ByVal state As ParallelLoopState)

            ' The same type lookup as AssetReferenceCatchup, with the same failure when the type
            ' code has no row in assetTypes.
            Dim belmemex_as_type_id As String = CStr(Me.assetTypes.Tables(0).Select("as_type_code='" + assetRow("as_type_code").ToString + "'")(0)("belmemex_as_type_id"))
            Me.progressPercent = Math.Round((Me.currentIndex / Me.totalCount) * 100, 2, MidpointRounding.AwayFromZero)
            Me.owner.updateDetailStatusLabel("Updating Asset References (" & Me.currentIndex.ToString("N0") & " of " & Me.totalCount.ToString("N0") & ") Progress : " & Me.progressPercent & " % Complete")
            Me.owner.npNumCatchupOnAsset(assetRow("asset_org_site").ToString, assetRow("UUID").ToString, belmemex_as_type_id, Me.errorLog)
            Application.DoEvents()
            Me.owner.npChrCatchupOnAsset(assetRow("asset_org_site").ToString, assetRow("UUID").ToString, belmemex_as_type_id, Me.errorLog)
            Application.DoEvents()

            If ((Me.owner.IsNetworkMode Or Me.owner.IsUtilityMode)) Then
                If (Me.owner.checkIfParentWantsToStopProcess) Then
                    Me.owner._runningProcess = False
                    state.Stop()
                    Exit Sub
                End If
            End If
            System.Threading.Interlocked.Increment(Me.currentIndex)
            Application.DoEvents()
        End Sub
    End Class

    ''' <summary>
    ''' Runs only the measurement location step for each asset, with its own fixed timestamp string,
    ''' which differs from the one AssetReferenceCatchup passes.
    ''' </summary>
    Friend NotInheritable Class SynchGenReferenceCatchup
        Public assetTypes As DataSet
        Public progressPercent As Double
        Public currentIndex As Integer
        Public totalCount As Integer
        Public errorLog As String
        Public owner As clsDBUpdate

        Friend Sub CatchupAssetRow(ByVal assetRow As DataRow, ByVal state As ParallelLoopState)
            ' The type id is looked up for every asset even though the one step here receives the
            ' type code and assetTypes instead.
            Dim belmemex_as_type_id As String = CStr(Me.assetTypes.Tables(0).Select("as_type_code='" + assetRow("as_type_code").ToString + "'")(0)("belmemex_as_type_id"))
            Me.progressPercent = Math.Round((Me.currentIndex / Me.totalCount) * 100, 2, MidpointRounding.AwayFromZero)
            Me.owner.updateDetailStatusLabel("Updating Synch Gen References (" & Me.currentIndex.ToString("N0") & " of " & Me.totalCount.ToString("N0") & ") Progress : " & Me.progressPercent & " % Complete")
            Me.owner.measLocationCatchupOnAsset(assetRow("asset_org_site").ToString, assetRow("UUID").ToString, assetRow("as_type_code").ToString, Me.assetTypes, Me.errorLog, "2024-05-20T00:00:00.000000000")
            Application.DoEvents()

            If ((Me.owner.IsNetworkMode Or Me.owner.IsUtilityMode)) Then
                If (Me.owner.checkIfParentWantsToStopProcess) Then
                    Me.owner._runningProcess = False
                    state.Stop()
                    Exit Sub
                End If
            End If
            System.Threading.Interlocked.Increment(Me.currentIndex)
            Application.DoEvents()
        End Sub
    End Class

    Partial Friend NotInheritable Class AssetCatchupState
        ''' <summary>
        ''' Holds the same type table, counters, error log and owner as the catch-up classes above,
        ''' plus optionText.
        ''' </summary>
        Public assetTypes As DataSet
        Public progressPercent As Double
        Public currentIndex As Integer
        Public totalCount As Integer
        Public errorLog As String
        Public optionText As String
        Public owner As clsDBUpdate
    End Class

End Class
