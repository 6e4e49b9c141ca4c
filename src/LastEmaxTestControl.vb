' A Windows Forms control that shows the date of the latest test of tech class 2 (EMAX) for one
' asset on a button, and opens that asset's test history when the button is clicked. Initialize
' picks and copies the asset, loads its dataset through References.Pdo, sets the button text and
' subscribes to one of two shared events depending on preview-pane mode. GetLastEmaxTestTakenText
' and OpenTestHistoryForTechType both refill _dsSelectedAssetLastTestDS, which GetLastTestDate
' then filters, so one of them must run before GetLastTestDate. The button is enabled only when a
' date was found, and the hand cursor follows that state.
Imports belmemex.util.events
Imports belmemex.util.selection

Public Class LastEmaxTestControl
    Public Property References As ReferenceObjects = Nothing
    Public Property AssetDS As DataSet = New DataSet
    Public Property SelectedAsset As Asset

    Public Property SeverityName As String
    Public Property SeverityRank As Integer
    Public Property SeverityColor As Color

    ''' <summary>
    ''' Optional target handed to OpenTestHistoryForTechType on click; when Nothing, the
    ''' AssetManager component is used instead.
    ''' </summary>
    Private _testHistoryController As Object

    ''' <summary>
    ''' Last-test-date rows, overwritten on every lookup and read only by GetLastTestDate.
    ''' </summary>
    Private _dsSelectedAssetLastTestDS As DataSet
    Public Sub Initialize(ByRef ref_objects As ReferenceObjects, selected_asset As Asset, Optional is_preview_pane As Boolean = False, Optional test_history_controller As Object = Nothing, Optional is_web_api As Boolean = False)
        References = ref_objects
        _testHistoryController = test_history_controller
        ' Falls back to the reference objects' active asset when none is passed; in both cases the
        ' control keeps the result of Copy, not the object it was given.
        If selected_asset IsNot Nothing Then
            SelectedAsset = selected_asset.Copy
        Else
            SelectedAsset = ref_objects.ActiveAsset.Copy
        End If
        If is_web_api Then
        Else
            If SelectedAsset.asset_UUID IsNot Nothing Then
                GetAssetDS()
                If AssetDS IsNot Nothing Then
                    ' AssetDS is passed as the summary dataset so the asset row is not queried a
                    ' second time.
                    Me.lastEmaxBT.Text = GetLastEmaxTestTakenText(SelectedAsset.asset_UUID, AssetDS)
                End If


            End If
        End If


        ' Preview-pane instances listen to a separate event and update for any asset UUID, while
        ' the other mode filters by SelectedAsset.
        If is_preview_pane Then
            AddHandler UpdateLastEmaxTestDate.lastEmaxTestDatePreviewPane, AddressOf UpdateLastEmaxTestPreviewPane
        Else
            AddHandler UpdateLastEmaxTestDate.lastEmaxTestDateChanged, AddressOf UpdateLastEmaxTestDateHandler
        End If


    End Sub

    Private Sub UpdateLastEmaxTestDateHandler(last_emax_test_args As UpdateLastEmaxTestDate.lastEmaxTestDateArgs)
        ' Only events for this control's asset refresh the text; AssetDS is reused but the
        ' last-test dates are fetched again.
        If last_emax_test_args.AssetUUID = SelectedAsset.asset_UUID Then
            Me.lastEmaxBT.Text = GetLastEmaxTestTakenText(SelectedAsset.asset_UUID, AssetDS)
        End If
    End Sub

    Private Sub UpdateLastEmaxTestPreviewPane(last_emax_test_args As UpdateLastEmaxTestDate.lastEmaxTestDateArgs)
        ' Passing Nothing makes the asset row be looked up by the event's UUID, since this handler
        ' does not compare it with SelectedAsset.
        Me.lastEmaxBT.Text = GetLastEmaxTestTakenText(last_emax_test_args.AssetUUID, Nothing)
    End Sub
    Private Sub UpdateLastEmaxTestPreviewPane(date_string As String)
        Me.lastEmaxBT.Text = GetLastEmaxTestTakenText(date_string)
    End Sub


    ''' <summary>
    ''' Refreshes AssetDS with a fresh copy of the selected asset's dataset from the caller's pdo.
    ''' </summary>
    Private Function GetAssetDS() As DataSet
        AssetDS = References.Pdo.getAssetsList("", SelectedAsset.asset_UUID)
        Return AssetDS
    End Function

    ''' <summary>
    ''' Formats a date already in hand without querying; Nothing gives "No Emax" and a disabled
    ''' button.
    ''' </summary>
    Public Function GetLastEmaxTestTakenText(date_string As String) As String
        Dim date_text As String = date_string
        If date_text Is Nothing Then
            date_text = MultiLang.Translate("No Emax")
            Me.lastEmaxBT.Enabled = False
        Else
            Me.lastEmaxBT.Enabled = True
            date_text = FormatRawDateString(date_text)
        End If
        ' The result has two lines: the translated label, then the date or "No Emax".
        Dim last_emax_test As String = String.Format(MultiLang.Translate("Last EMAX Test: {0}{1}"), Environment.NewLine, date_text)
        Return last_emax_test
    End Function

    Public Function GetLastEmaxTestTakenText(selection_id As String, Optional asset_summary_dataset As DataSet = Nothing, Optional ByRef test_found As Boolean = False) As String
        If asset_summary_dataset Is Nothing Then
            ' Without a summary dataset the asset row is queried by UUID, with single quotes
            ' doubled so the value stays one SQL literal (a'b becomes a''b); the UUID column is
            ' then renamed to asset_uuid before the dataset goes to
            ' getAssetLastTestDateByHealthLevel.
            asset_summary_dataset = CType(References.Pdo.getTableDataList("asset",, "where uuid='" & Replace(selection_id, "'", "''") & "'"), System.Data.DataSet)
            asset_summary_dataset.Tables(0).Columns("UUID").ColumnName = "asset_uuid"
        End If

        ' Must run before GetLastTestDate on the next line, which reads this field.
        _dsSelectedAssetLastTestDS = CType(References.Pdo.getAssetLastTestDateByHealthLevel(True, , asset_summary_dataset), DataSet)
        Dim date_text As String = GetLastTestDate(selection_id, 2)
        If date_text Is Nothing Then
            date_text = MultiLang.Translate("No Emax")
            Me.lastEmaxBT.Enabled = False
            ' test_found is ByRef so callers learn whether a date exists without parsing the text.
            test_found = False
        Else
            Me.lastEmaxBT.Enabled = True
            date_text = FormatRawDateString(date_text)
            test_found = True
        End If
        Dim last_emax_test As String = String.Format(MultiLang.Translate("Last EMAX Test: {0}{1}"), Environment.NewLine, date_text)
        Return last_emax_test
    End Function
    Public Function GetLastTestDate(asset_uuid As String, tech_type_id As Integer) As String
        ' For UUID abc and class 2 the filter reads asset_UUID='abc' AND belmemex_tech_class_id
        ' ='2'.
        Dim filter As String = String.Format("asset_UUID='{0}' AND belmemex_tech_class_id ='{1}'", asset_uuid, tech_type_id)

        Dim last_test_row_collection As DataRow() = _dsSelectedAssetLastTestDS.Tables("q_belmemex_last_test_date_by_asset_health").Select(filter)
        ' Only the first matching row is used; no match returns Nothing, which callers show as "No
        ' Emax".
        If last_test_row_collection.Length > 0 Then
            Dim last_test_row As DataRow = last_test_row_collection(0)
            Return CType(last_test_row("Latest_Test_Date"), String)
        Else
            Return Nothing
        End If
    End Function
    Public Function FormatRawDateString(raw_date As String) As String
        ' Only the first 19 characters go to CDate, so anything after them is ignored; a shorter
        ' string makes Substring throw ArgumentOutOfRangeException.
        Dim last_test_date As String = raw_date.Substring(0, 19)
        Return BelmemexTimeZoneInformation.ConvertAndFormatDisplayDateTime(CDate(last_test_date))
    End Function

    ''' <summary>
    ''' Parses the whole string and uses FormatDisplayDateTime rather than
    ''' ConvertAndFormatDisplayDateTime.
    ''' </summary>
    Public Function FormatWebAPIRawDateString(raw_date As String) As String
        Return BelmemexTimeZoneInformation.FormatDisplayDateTime(CDate(raw_date))
    End Function
    Public Sub OpenTestHistoryForTechType(tech_type_id As Integer, Optional history_controller As Object = Nothing)
        Try
            'get the information for this section, from the asset this control shows
            Dim assetOrgSite As String = SelectedAsset.asset_org_site
            Dim assetName As String = SelectedAsset.name
            Dim as_db_site As String = SelectedAsset.as_db_site
            Dim as_db_id As String = SelectedAsset.as_db_id
            Dim as_Type_Code As String = SelectedAsset.as_type_code
            Dim assetUUID As String = SelectedAsset.asset_UUID

            'get the dataset of information I need to make the report
            Dim db As DataSet = Nothing

            ' Same asset lookup and column rename as in GetLastEmaxTestTakenText, so the last-test
            ' table is loaded for the requested tech type.
            db = CType(References.Pdo.getTableDataList("asset",, "where uuid='" & Replace(assetUUID, "'", "''") & "'"), System.Data.DataSet)
            db.Tables(0).Columns("UUID").ColumnName = "asset_uuid"
            _dsSelectedAssetLastTestDS = CType(References.Pdo.getAssetLastTestDateByHealthLevel(True, , db), DataSet)

            Dim date_text As String = GetLastTestDate(assetUUID, tech_type_id)

            ' The last test date is given as both ends of the date range, so only events at that
            ' date are fetched.
            Dim ds_vib_filtered = CType(References.Pdo.getTestEventsByAssetList(assetOrgSite, assetUUID, tech_type_id, , , , date_text, date_text, False, 1), System.Data.DataSet)
            If ds_vib_filtered.Tables(0).Rows.Count > 0 Then
                ' The first returned event supplies test type, section id and measurement source
                ' for the history request.
                Dim test_event_row As DataRow = ds_vib_filtered.Tables(0).Select()(0)
                Dim method_interface As New methodInterfaceObjects.showTestHistoryByTestTypeAndSectionInterface
                method_interface.AssetOrgSite = assetOrgSite
                method_interface.as_db_site = as_db_site
                method_interface.as_db_id = as_db_id
                method_interface.as_Type_Code = as_Type_Code
                method_interface.AssetName = assetName

                method_interface.techTypeId = CType(tech_type_id, String)

                method_interface.test_type_id = CType(test_event_row("test_type_id"), String)
                method_interface.belmemex_as_sect_id = CType(test_event_row("belmemex_as_sect_id"), String)
                method_interface.AssetUUID = assetUUID
                method_interface.measurement_source = CType(test_event_row("measurement_source"), String)

                Dim am_component As Object = References.GetComponentRef("AssetManager")
                ' Without a controller the request is routed by name through AssetManager's
                ' methodInterface; otherwise the controller's
                ' DisplayTestHistoryByTestTypeAndSection is called late-bound, since both are
                ' typed Object.
                If history_controller Is Nothing Then
                    am_component.methodInterface("showTestHistoryByTestTypeAndSectionInterface", method_interface)
                Else
                    history_controller.DisplayTestHistoryByTestTypeAndSection(method_interface)
                End If

            Else
                ' Tech type 1 is reported as MCE, every other value as EMAX.
                If tech_type_id = 1 Then
                    InformUser.Info(MultiLang.Translate("No MCE test data exists for the selected asset."), MultiLang.Translate("No Test Data"))
                Else
                    InformUser.Info(MultiLang.Translate("No EMAX test data exists for the selected asset."), MultiLang.Translate("No Test Data"))
                End If
            End If

        Catch ex As Exception
            ' Any failure in the lookup or the history call is logged and shown as one generic
            ' message instead of propagating out of the click handler.
            Debug.DisplayError(ex)
            InformUser.Exception(MultiLang.Translate("An error occurred while attempting to open the test history."), , "Error")
        End Try
    End Sub

    Private Sub lastEmaxBT_Click(sender As Object, e As EventArgs) Handles lastEmaxBT.Click
        If _testHistoryController Is Nothing Then
            ' The button always opens tech type 2, the same class whose date it shows.
            OpenTestHistoryForTechType(2)
        Else
            OpenTestHistoryForTechType(2, _testHistoryController)

        End If
    End Sub

    Private Sub lastEmaxBT_MouseEnter(sender As Object, e As EventArgs) Handles lastEmaxBT.MouseEnter
        ' The hand cursor signals a clickable button only when a test date was found.
        If lastEmaxBT.Enabled Then
            Cursor = System.Windows.Forms.Cursors.Hand
        End If
    End Sub

    Private Sub lastEmaxBT_MouseLeave(sender As Object, e As EventArgs) Handles lastEmaxBT.MouseLeave
        ' Reset unconditionally so a disabled button never leaves the hand cursor behind.
        Cursor = System.Windows.Forms.Cursors.Arrow
    End Sub
End Class
