' The calling program's objects as the library's forms and controls call them (late-bound): its UI
' object, its pdo and its AssetManager component.

Public Class FormsCallerUI
    Public activeSelection As New selection.ActiveSelection
    Public RunningInSimplified As Boolean = False
    Public openformdata As New FormsCallerOpenForms
    Public Components As New Dictionary(Of String, Object)
    ''' <summary>
    ''' GetWorkspaceSize returns this value, 1200 by 800 unless a test changes it.
    ''' </summary>
    Public WorkspaceSize As New Drawing.Size(1200, 800)
    ''' <summary>
    ''' UseLocal is set as the text "False", not a Boolean.
    ''' </summary>
    Public TimeZone As New selection.TimeZone With {.tzName = "UTC", .UseLocal = "False"}
    Public DateTimeFormat As New FormsCallerDateTimeFormat

    Public Function GetWorkspaceSize() As Drawing.Size
        Return WorkspaceSize
    End Function

    Public Sub addform(ByVal form As Windows.Forms.Form)
        ' The form's hash code is the key, so adding the same form twice replaces its entry.
        openformdata.addForm(form.GetHashCode, form.Text, form)
    End Sub

    Public Function getComponentRef(ByVal name As String) As Object
        ' The Dictionary indexer throws KeyNotFoundException for a name never registered, so tests
        ' must fill Components first.
        Return Components(name)
    End Function
End Class

Public Class FormsCallerOpenForms
    Public Forms As New Dictionary(Of Integer, Windows.Forms.Form)

    Public Sub addForm(ByVal key As Integer, ByVal caption As String, ByVal form As Windows.Forms.Form)
        ' The caption is accepted but not kept.
        Forms(key) = form
    End Sub

    Public Sub CloseFormForGood(ByVal key As Integer)
        ' Removing a key that is not present does nothing.
        Forms.Remove(key)
    End Sub
End Class

Public Class FormsCallerDateTimeFormat
    Public UseLocal As Boolean = False
    Public DatePattern() As String = {"yyyy-MM-dd"}
    Public TimePattern() As String = {"HH:mm"}
End Class

''' <summary>
''' Holds the caller's tables in memory and answers the pdo calls with copies of their rows.
''' </summary>
Public Class FormsCallerPdo
    ''' <summary>
    ''' Columns added by name alone default to String, so every value in these tables is text.
    ''' Resolutions is the exception, with typed columns.
    ''' </summary>
    Public Assets As New DataTable("asset")
    Public HealthLevels As New DataTable("q_belmemex_health_level_type")
    Public LastTests As New DataTable("q_belmemex_last_test_date_by_asset_health")
    Public Resolutions As New DataTable("q_belmemex_mloc_resolution")
    Public TestEvents As New DataTable("test_event")
    ''' <summary>
    ''' Keyed by table name for getTableDataList, which throws for a name not added here.
    ''' </summary>
    Public Tables As New Dictionary(Of String, DataTable)

    Public Sub New()
        For Each col As String In {"asset_UUID", "asset_org_site", "user_tag_ident", "lc_health_level_id", "belmemex_health_name", "lc_color_code"}
            Assets.Columns.Add(col)
        Next
        For Each col As String In {"health_lev_type_code", "belmemex_health_name", "lc_color_code"}
            HealthLevels.Columns.Add(col)
        Next
        ' Three levels with codes 5, 3 and 2, each with an R,G,B colour text.
        HealthLevels.Rows.Add("5", "Good", "0,255,0")
        HealthLevels.Rows.Add("3", "Caution", "255,255,0")
        HealthLevels.Rows.Add("2", "Severe", "255,0,0")
        For Each col As String In {"asset_UUID", "belmemex_tech_class_id", "Latest_Test_Date"}
            LastTests.Columns.Add(col)
        Next
        For Each col As String In {"asset_UUID", "belmemex_tech_class_id", "gmt_event", "test_type_id", "belmemex_as_sect_id", "measurement_source"}
            TestEvents.Columns.Add(col)
        Next
        Resolutions.Columns.Add("belmemex_mloc_type_id", GetType(Integer))
        Resolutions.Columns.Add("ref_value", GetType(Integer))
        Resolutions.Columns.Add("ref_eu_type_code", GetType(Integer))
        Resolutions.Columns.Add("lower_range_value", GetType(Single))
        Resolutions.Columns.Add("upper_range_value", GetType(Single))
        Resolutions.Columns.Add("resolution", GetType(Single))
    End Sub

    ''' <summary>
    ''' Clone copies only the schema, and ImportRow copies each matching row. Callers therefore get
    ''' separate rows and cannot change the stored tables. An empty filter selects every row.
    ''' </summary>
    Private Shared Function Copy(ByVal table As DataTable, ByVal filter As String) As DataSet
        Dim ds As New DataSet
        Dim result As DataTable = table.Clone
        For Each row As DataRow In table.Select(filter)
            result.ImportRow(row)
        Next
        ds.Tables.Add(result)
        Return ds
    End Function

    ''' <summary>
    ''' The site is ignored; only the UUID filters.
    ''' </summary>
    Public Function getAssetsList(ByVal site As String, ByVal asset_uuid As String) As DataSet
        Return Copy(Assets, "asset_UUID='" & asset_uuid & "'")
    End Function

    Public Function getHealthLevel() As DataSet
        Return Copy(HealthLevels, "")
    End Function

    ''' <summary>
    ''' Builds an IN list from the given assets; for A1 and A2 the filter is asset_UUID in
    ''' ('A1','A2'). latest and site are ignored.
    ''' </summary>
    Public Function getAssetLastTestDateByHealthLevel(ByVal latest As Boolean, Optional ByVal site As Object = Nothing, Optional ByVal asset_ds As DataSet = Nothing) As DataSet
        Dim uuids As New List(Of String)
        For Each row As DataRow In asset_ds.Tables(0).Rows
            uuids.Add("'" & row("asset_UUID").ToString & "'")
        Next
        Return Copy(LastTests, "asset_UUID in (" & String.Join(",", uuids) & ")")
    End Function

    Public Function getTableDataList(ByVal table_name As String, Optional ByVal columns As Object = Nothing, Optional ByVal where As String = "") As DataSet
        ' Returns the whole table; the columns and where arguments are ignored.
        Return Copy(Tables(table_name), "")
    End Function

    Public Function getTestEventsByAssetList(ByVal site As String, ByVal asset_uuid As String, ByVal tech_class_id As Integer, Optional ByVal flag As Object = Nothing,
                                             Optional ByVal section_id As Object = Nothing, Optional ByVal test_type_id As Object = Nothing, Optional ByVal min_gmt_event As String = Nothing,
                                             Optional ByVal max_gmt_event As String = Nothing, Optional ByVal descending As Object = Nothing, Optional ByVal row_count As Object = Nothing) As DataSet
        ' Only the asset, tech class and gmt_event range filter the rows. Each is compared as
        ' text, so the range relies on the event times sorting correctly as strings. The remaining
        ' optional arguments are ignored.
        Return Copy(TestEvents, "asset_UUID='" & asset_uuid & "' and belmemex_tech_class_id='" & tech_class_id & "' and gmt_event>='" & min_gmt_event & "' and gmt_event<='" & max_gmt_event & "'")
    End Function

    Public Function getMeasLocResolutionList() As DataSet
        Return Copy(Resolutions, "")
    End Function
End Class

''' <summary>
''' The caller's AssetManager: records a health level change on the asset in its pdo.
''' </summary>
Public Class FormsCallerAssetManager
    Public Pdo As FormsCallerPdo
    ''' <summary>
    ''' Every args object is recorded, whatever the method name.
    ''' </summary>
    Public Messages As New List(Of Object)

    Public Sub methodInterface(ByVal method_name As String, ByVal args As Object)
        Messages.Add(args)
        If method_name = "assethealthlevelchange" Then
            ' args is read late-bound. The level row must exist or (0) throws. For
            ' new_HealthLevelID 3, "Caution" and "255,255,0" are copied onto every asset row with
            ' that UUID.
            Dim level As DataRow = Pdo.HealthLevels.Select("health_lev_type_code='" & args.new_HealthLevelID & "'")(0)
            For Each asset_row As DataRow In Pdo.Assets.Select("asset_UUID='" & args.asset_UUID & "'")
                asset_row("lc_health_level_id") = level("health_lev_type_code")
                asset_row("belmemex_health_name") = level("belmemex_health_name")
                asset_row("lc_color_code") = level("lc_color_code")
            Next
        End If
    End Sub
End Class

''' <summary>
''' The caller's test history screen: records each history it is asked to show.
''' </summary>
Public Class FormsCallerTestHistory
    Public Shown As New List(Of Object)

    Public Sub DisplayTestHistoryByTestTypeAndSection(ByVal args As Object)
        ' Records each request so a test can check what the library asked to show.
        Shown.Add(args)
    End Sub
End Class
