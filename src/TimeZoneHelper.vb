''' <summary>
''' Resolves and stores the user's time zone. Reading goes through the late-bound
''' ui.AgentPreferences: the Id in the first TimezoneSelection row is used, or the machine's local
''' zone when the table is empty. That id goes to FindSystemTimeZoneById, which throws if the id
''' does not exist on this machine. Saving works on a plain DataSet: any existing
''' "time_zone_selection" table is removed, a new table with six untyped columns gets one row filled
''' from the zone, with the base offset stored as a tick count, and the whole DataSet has its
''' changes accepted and is written as XML to location, replacing that file. Repeated saves
''' therefore always leave exactly one row.
''' </summary>
Public Class TimeZoneHelper
    Private Shared tableName As String = "time_zone_selection"

    Public Shared Function GetSelectedTimeZone(ByRef ui As Object) As TimeZoneInfo
        Dim tzId As String = ""
        Dim prefs As AgentPreferences = CType(ui.AgentPreferences, AgentPreferences)
        If Not (prefs.TimezoneSelection.Rows.Count < 1) Then
            tzId = prefs.TimezoneSelection(0).Id
        Else
            tzId = TimeZoneInfo.Local.Id
        End If
        Return TimeZoneInfo.FindSystemTimeZoneById(tzId)
    End Function

    Private Shared Sub CreateInitialEntriesInDataset(ByRef ds As DataSet, ByVal location As String, ByVal timeZone As TimeZoneInfo)
        Dim table As DataTable = CreateTableWithSchema()
        InsertTimeZoneIntoTable(table, timeZone)
        ds.Tables.Add(table)
        WriteToConfig(ds, location)
    End Sub

    Private Shared Function CreateTableWithSchema() As DataTable
        Dim table As New DataTable(tableName)
        table.Columns.Add("id")
        table.Columns.Add("daylight_name")
        table.Columns.Add("display_name")
        table.Columns.Add("base_utc_offset")
        table.Columns.Add("standard_name")
        table.Columns.Add("supports_daylight_saving_time")
        table.AcceptChanges()
        Return table
    End Function

    Public Shared Sub WriteToConfig(ByRef ds As DataSet, ByVal location As String)
        ds.AcceptChanges()
        ds.WriteXml(location)
    End Sub

    Public Shared Sub SaveTimeZoneInformation(ByRef ds As DataSet, ByVal location As String, ByVal timezone As TimeZoneInfo)
        If ds.Tables.Contains(tableName) Then
            ds.Tables.Remove(tableName)
        End If
        CreateInitialEntriesInDataset(ds, location, timezone)
    End Sub

    Private Shared Sub InsertTimeZoneIntoTable(ByRef table As DataTable, ByVal timeZone As TimeZoneInfo)
        Dim row As DataRow = table.NewRow()
        With timeZone
            row("id") = .Id
            row("daylight_name") = .DaylightName
            row("display_name") = .DisplayName
            row("base_utc_offset") = .BaseUtcOffset.Ticks
            row("standard_name") = .StandardName
            row("supports_daylight_saving_time") = .SupportsDaylightSavingTime
        End With
        table.Rows.Add(row)
        table.AcceptChanges()
    End Sub
End Class
