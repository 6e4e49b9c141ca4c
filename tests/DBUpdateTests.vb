' Exercises the database updater against script files in a temporary folder and connection tokens
' that cannot reach a working SQL Server, so each test checks a parsing, comparison or failure
' path rather than a live update. Each test instance gets its own folder: the constructor creates
' it and Dispose deletes it with its contents. newUpdater builds each updater on that folder with
' a FakeUpdateParent and, when no token is given, a web-services token. Scripts are written
' through General.WriteEncodedXMLFile, so they must exist before the updater method under test
' reads them.
Imports System.Net
Imports System.Net.Sockets

''' <summary>
''' The caller's form handed to clsDBUpdate: it is asked, late-bound, whether to stop and gets the
''' detail status text.
''' </summary>
Public Class FakeUpdateParent
    ''' <summary>
    ''' These are public fields so the updater can reach them late-bound; _stopProcess starts False
    ''' so the updater is not asked to stop.
    ''' </summary>
    Public _stopProcess As Boolean = False
    Public Cursor As Object
    Public LastDetail As String = ""
    ''' <summary>
    ''' Each call overwrites the previous text, so a test sees only the last detail status the
    ''' updater sent.
    ''' </summary>
    Public Sub updateDetailStatusLabel(value As String)
        LastDetail = value
    End Sub
End Class

Public Class DBUpdateTests
    Implements IDisposable

    ''' <summary>
    ''' The GUID in N format gives every test instance a folder of its own, so runs do not share
    ''' script or database files.
    ''' </summary>
    Private ReadOnly _folder As String = Path.Combine(Path.GetTempPath(), "dbupdate_" & Guid.NewGuid().ToString("N"))

    Public Sub New()
        Directory.CreateDirectory(_folder)
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        ' The recursive delete removes everything the test wrote into the folder, including
        ' scripts and database files.
        Directory.Delete(_folder, True)
    End Sub

    ' A token that is not a SQL token: its connection text is "session;token".
    Private Shared Function webToken() As ConnectionToken
        ' The URL points at loopback, so nothing outside the machine is reached through this
        ' token.
        Return New ConnectionToken(ConnectionToken.connectionType.webServices, "s1", "t1", "http://127.0.0.1/")
    End Function

    ' A SQL token for 127.0.0.1 on a port nothing listens on.
    Private Shared Function closedPortToken() As ConnectionToken
        ' Binding to port 0 lets the OS choose a free port. Stopping the listener at once leaves
        ' that port closed, so a connect attempt is refused instead of answered.
        Dim listener As New TcpListener(IPAddress.Loopback, 0)
        listener.Start()
        Dim port As Integer = CType(listener.LocalEndpoint, IPEndPoint).Port
        listener.Stop()
        ' The one-second timeout bounds the failing connect, which keeps
        ' SMOInterfaceFailsFastWithoutASqlServer under its ten-second limit.
        Return New ConnectionToken(ConnectionToken.connectionType.sqlAuthentication, "sa", "pw", "127.0.0.1", "stock", False, port.ToString(), timeout_in_seconds:=1)
    End Function

    Private Function newUpdater(Optional token As ConnectionToken = Nothing) As clsDBUpdate
        ' If(token, webToken()) uses the web token whenever the caller passes Nothing or omits the
        ' argument.
        Return New clsDBUpdate(New FakeUpdateParent(), clsDBUpdate.updatedb_app_mode.network, _folder, If(token, webToken()))
    End Function

    Private Sub writeScript(name As String, xml As String)
        ' Asserting that the write succeeded means a later failure points at the updater rather
        ' than at a missing script file.
        Assert.True(General.WriteEncodedXMLFile(xml, Path.Combine(_folder, name)))
    End Sub

    <Fact>
    Public Sub ScriptVersionProbeFindsPresentAndMissingVersions()
        writeScript("mcegold.dbu", "<NewDataSet><update_1005><order>1</order></update_1005></NewDataSet>")
        writeScript("refInsert.idf", "<?xml version=""1.0""?><inserts><version.1005.011/><version.1005.012/></inserts>")
        writeScript("refupdate.udf", "<?xml version=""1.0""?><updates><version.1005.015/></updates>")
        Dim updater = newUpdater()
        ' Expected results: 1005.015.012 is found. Changing the first part to 1006 or the second
        ' to 016 gives a version that none of the three scripts lists, so the probe answers False.
        Assert.True(updater.doesUpdateVersionExistInScripts("1005.015.012"))
        Assert.False(updater.doesUpdateVersionExistInScripts("1006.015.012"))
        Assert.False(updater.doesUpdateVersionExistInScripts("1005.016.012"))
    End Sub

    <Fact>
    Public Sub TransformRenamesColumnsUpToTheStructureVersion()
        writeScript("refTransform.tdf", "<NewDataSet>" &
                    "<asset_1004><column_name>old_name</column_name><new_column_name>mid_name</new_column_name></asset_1004>" &
                    "<asset_1006><column_name>mid_name</column_name><new_column_name>new_name</new_column_name></asset_1006></NewDataSet>")
        Dim ds As New DataSet
        ds.Tables.Add("asset").Columns.Add("old_name")
        ds.Tables("asset").Rows.Add("x")
        ' Structure version 1005 applies the asset_1004 rename of old_name to mid_name but not
        ' asset_1006, so the column ends as mid_name and its value x is kept.
        newUpdater().tranformDatasetToCurrentStructure(1005, ds)
        Assert.True(ds.Tables("asset").Columns.Contains("mid_name"))
        Assert.Equal("x", ds.Tables("asset").Rows(0)("mid_name"))
    End Sub

    <Fact>
    Public Sub DBInfoComparisonAddsWhatTheNetworkLacksAfterTheDivider()
        Dim local As New DataSet
        local.Tables.Add("before").Columns.Add("id")
        local.Tables("before").Rows.Add("1")
        local.Tables.Add("divider")
        local.Tables.Add("rights").Columns.Add("id")
        local.Tables("rights").Rows.Add("7")
        local.Tables("rights").Rows.Add("8")
        Dim net As New DataSet
        net.Tables.Add("rights").Columns.Add("id")
        net.Tables("rights").Rows.Add("7")
        Dim updater = newUpdater()
        ' The local set holds rights rows 7 and 8 after the divider table, while the network holds
        ' only 7. The first comparison reports a difference and adds row 8 without copying the
        ' before table, which sits ahead of the divider. The second comparison then finds both
        ' sides equal.
        Assert.False(updater.isDBInfoSame(local, net))
        Assert.Equal(2, net.Tables("rights").Rows.Count)
        Assert.False(net.Tables.Contains("before"))
        Assert.True(updater.isDBInfoSame(local, net))
    End Sub

    <Fact>
    Public Sub TimeLapseGivesHoursAndMinutes()
        ' 135 minutes back from Now is 2 hours and 15 minutes; the expected text begins with a
        ' space.
        Assert.Equal(" Time Elapse 2 hours 15 minutes", newUpdater().getTimeLapse(Now.AddMinutes(-135)))
    End Sub

    <Fact>
    Public Sub AsciiColumnsRoundTripAndNullRowsAreDropped()
        Dim table As New DataTable
        table.Columns.Add("id")
        table.Columns.Add("data_value")
        table.Rows.Add("0", DBNull.Value)
        table.Rows.Add("1", "abc")
        Dim updater = newUpdater()
        ' To bytes: the column type becomes Byte(), abc becomes 97, 98, 99 and the DBNull cell
        ' stays DBNull.
        updater.convertStrColToAscii(table, "data_value")
        Assert.Equal(GetType(Byte()), table.Columns("data_value").DataType)
        Assert.Equal(DBNull.Value, table.Rows(0)("data_value"))
        Assert.Equal(New Byte() {97, 98, 99}, table.Rows(1)("data_value"))
        ' Back to text: abc is restored and the row whose value was null is removed, leaving one
        ' row.
        updater.convertAsciiColToStr(table, "data_value")
        Assert.Equal(1, table.Rows.Count)
        Assert.Equal("abc", table.Rows(0)("data_value"))
    End Sub

    <Fact>
    Public Sub BackupSpaceCheckSeesTheDatabaseFiles()
        Dim mdf As String = Path.Combine(_folder, "stock.mdf")
        ' An mdf and an ldf of 1024 and 512 zero bytes share a base name in the test folder. The
        ' check answers 1 for that mdf and -2 for an mdf path that does not exist.
        File.WriteAllBytes(mdf, New Byte(1023) {})
        File.WriteAllBytes(Path.Combine(_folder, "stock.ldf"), New Byte(511) {})
        Dim updater = newUpdater()
        Assert.Equal(1, updater.isSpaceForDBBackupAvailable(mdf, ""))
        Assert.Equal(-2, updater.isSpaceForDBBackupAvailable(Path.Combine(_folder, "missing.mdf"), ""))
    End Sub

    <Fact>
    Public Sub SpecialUpdateInDebugModeWithoutServerFailsIntoTheLog()
        Dim log As String = "start" & Environment.NewLine
        ' Debug mode with an empty server and a Nothing connection fails and returns False. The
        ' log, passed by reference, gains the special update's header and an ERROR line after the
        ' existing start line.
        Assert.False(newUpdater().runSpecialUpdateCases("", "1", Nothing, log, True, "asset_guid_catchup"))
        Assert.Contains("Running Special Update - update_tester", log)
        Assert.Contains("ERROR - ", log)
    End Sub

    <Fact>
    Public Sub StructureCheckLeavesMatchingOrNewerDatabasesAlone()
        Dim db_info As New DataSet
        db_info.Tables.Add("db_info").Columns.Add("db_version")
        db_info.Tables(0).Rows.Add("1005.002.001")
        Dim changed As Boolean = True
        ' A database at 1005.002.001 checked against 1005.003.000 answers 1 and sets changed to
        ' False. Against 1004.000.000 the answer is 0.
        Assert.Equal(1, newUpdater().checkDBStructure(db_info, AppMode.NetworkDesktop, "1005.003.000", changed, False))
        Assert.False(changed)
        Assert.Equal(0, newUpdater().checkDBStructure(db_info, AppMode.NetworkDesktop, "1004.000.000", changed, False))
    End Sub

    ' A script that fails (here: no server) is logged and stops the update: the structure update
    ' answers -1 and keeps the old version; a special-case table stops at its row and rethrows.
    <Fact>
    Public Sub FailingScriptStopsTheStructureUpdate()
        writeScript("mcegold.dbu", "<NewDataSet><update_1005><order>1</order><table>asset</table><command_type>create_table</command_type>" &
                    "<sql_command>create table asset (id int)</sql_command></update_1005></NewDataSet>")
        writeScript("s_case.dbu", "<NewDataSet><case.1005><action>first</action><sql_command>select 1</sql_command></case.1005>" &
                    "<case.1005><action>second</action><sql_command>select 2</sql_command></case.1005></NewDataSet>")
        Dim db_info As New DataSet
        db_info.Tables.Add("db_info").Columns.Add("db_version")
        db_info.Tables(0).Columns.Add("version_id")
        db_info.Tables(0).Rows.Add("1004.000.000", "1004")
        Dim changed As Boolean = True
        ' The database at 1004.000.000 must reach 1005.000.000, so the update_1005 script is
        ' attempted. It fails for lack of a server: the call answers -1, changed is False and
        ' db_version is unchanged.
        Assert.Equal(-1, newUpdater().checkDBStructure(db_info, AppMode.NetworkDesktop, "1005.000.000", changed, False))
        Assert.False(changed)
        Assert.Equal("1004.000.000", db_info.Tables(0).Rows(0)("db_version"))

        Dim log As String = ""
        ' The SQLSMO_Interface is never initialised here, so special case #0 for 1005 fails. Its
        ' error goes to the log and the rethrow keeps case #1 from starting.
        Assert.ThrowsAny(Of Exception)(Sub() newUpdater().runSpecialCaseUpdates(New SQLSMO_Interface, "1005", log))
        Assert.Contains("ERROR - special_case #0", log)
        Assert.DoesNotContain("Running special_case #1", log)

        ' A failing special case stops the update too, when the version's own scripts are skipped.
        writeScript("mcegold.dbu", "<NewDataSet><update_1004.5><order>1</order><table>asset</table><command_type>create_table</command_type>" &
                    "<sql_command>create table asset (id int)</sql_command></update_1004.5></NewDataSet>")
        writeScript("s_case.dbu", "<NewDataSet><case.1004><action>first</action><sql_command>select 1</sql_command></case.1004></NewDataSet>")
        ' Second round: the database is at 1003.000.000 with version_id 1004, there is a script
        ' only for 1004.5 and a special case for 1004. The call again answers -1 and db_version
        ' stays at 1003.000.000.
        db_info.Tables(0).Rows(0).ItemArray = {"1003.000.000", "1004"}
        Assert.Equal(-1, newUpdater().checkDBStructure(db_info, AppMode.NetworkDesktop, "1005.000.000", changed, False))
        Assert.Equal("1003.000.000", db_info.Tables(0).Rows(0)("db_version"))
    End Sub

    <Fact>
    Public Sub TableAccessReportsAnUnusableConnectionInTheLog()
        Dim updater = newUpdater()
        Dim log As String = ""
        ' The web token gives no usable SQL connection. The non-query returns False and the select
        ' throws ArgumentException; both write to the log first. setDBInfoDBVersion lets its
        ' exception reach the caller.
        Assert.False(updater.ExecuteNonQuery("delete from asset", log))
        Assert.NotEqual("", log)
        log = ""
        Assert.Throws(Of ArgumentException)(Function() updater.ExecuteSelectQuery("select * from asset", "asset", log))
        Assert.NotEqual("", log)
        Assert.ThrowsAny(Of Exception)(Sub() updater.setDBInfoDBVersion("1005.000.000"))
    End Sub

    <Fact>
    Public Sub SMOInterfaceFailsFastWithoutASqlServer()
        Dim watch = Stopwatch.StartNew()
        Dim smo As New SQLSMO_Interface
        ' Both a web token and a SQL token for a closed port make initialize and testConnection
        ' answer False. doesColumnExist then gives -1, and the whole sequence must finish within
        ' ten seconds.
        Assert.False(smo.initialize(webToken(), False, "-1"))
        Assert.False(smo.testConnection())
        Assert.False(smo.initialize(closedPortToken(), False, "-1"))
        Assert.False(smo.testConnection())
        Assert.Equal("-1", smo.doesColumnExist("stock", "asset", "lc_location"))
        Assert.True(watch.Elapsed.TotalSeconds < 10, watch.Elapsed.ToString())
    End Sub

    <Fact>
    Public Sub TrafficRecordConnectsToTheTokensServerAndKeepsFailuresInside()
        Dim listener As New TcpListener(IPAddress.Loopback, 0)
        listener.Start()
        ' The accept is started before the call so the test can confirm that a TCP connection
        ' reached the token's host and port.
        Dim accepted = listener.AcceptTcpClientAsync()
        Dim token As New ConnectionToken(ConnectionToken.connectionType.sqlAuthentication, "sa", "pw", "127.0.0.1", "stock", False,
                                         CType(listener.LocalEndpoint, IPEndPoint).Port.ToString(), timeout_in_seconds:=1)
        Try
            ' The listener takes the connection but never answers as SQL Server does.
            dbCComTrafficTracking.addOutgoingEntry(token, 1, "000003F0066FD34F", 7, "tester", "2024-01-01T00:00:00", 2048)
            Assert.True(accepted.Wait(5000))
            accepted.Result.Close()
        Finally
            ' Stopping the listener in Finally frees the port even when an assertion fails.
            listener.Stop()
        End Try
    End Sub

End Class
