' Shows an asset's last MCE test date as the caption of a button, and opens that asset's test
' history when the button is clicked. Initialize picks the asset, loads its dataset and subscribes
' to one of two date-changed events. Those handlers refresh the caption. GetLastMceTestTakenText
' for an asset id stores the last-test dataset in _dsSelectedAssetLastTestDS, and GetLastTestDate
' reads it, so that dataset must be loaded first. A click runs OpenTestHistoryForTechType with
' tech type 1, which reloads that dataset and hands the newest matching test event to a history
' controller or the AssetManager component.
Imports belmemex.util.selection
Imports belmemex.util.methodInterfaceObjects
Imports belmemex.util.events.UpdateLastMceTestDate

Public Class LastMceTestControl

    Public Sub New()
        InitializeComponent()

    End Sub

    Public Property References As ReferenceObjects = Nothing
    Public Property AssetDS As New DataSet
    Public Property SelectedAsset As Asset
    Public Property SeverityName As String
    Public Property SeverityRank As Integer
    Public Property SeverityColor As Color

    ''' <summary>
    ''' Late-bound controller kept from Initialize; when set, the click handler sends history
    ''' requests to it instead of to AssetManager.
    ''' </summary>
    Private _testHistoryController As Object
    ''' <summary>
    ''' Per-asset last-test dataset, rewritten by each id lookup and each history open;
    ''' GetLastTestDate reads it.
    ''' </summary>
    Private _dsSelectedAssetLastTestDS As DataSet

    Public Sub Initialize(ByRef refs As ReferenceObjects, asset As Asset,
            Optional ByVal isPreviewPane As Boolean = False,
            Optional ByVal testHistoryController As Object = Nothing,
            Optional ByVal webAPI As Boolean = False)
        References = refs
        _testHistoryController = testHistoryController
        ' With no asset given, the control falls back to the references' active asset.
        If asset IsNot Nothing Then
            SelectedAsset = asset.Copy()
        Else
            SelectedAsset = refs.ActiveAsset.Copy()
        End If
        ' With webAPI set, no dataset is loaded and the button text is left unchanged.
        If webAPI = False Then
            If SelectedAsset.asset_UUID IsNot Nothing Then
                Call GetAssetDS()
                If AssetDS IsNot Nothing Then
                    lastMceTestBT.Text = GetLastMceTestTakenText(SelectedAsset.asset_UUID, AssetDS)
                End If
            End If
        End If

        ' A preview pane listens to a different event, and its handler does not filter by asset.
        If Not isPreviewPane Then
            AddHandler lastMceTestDateChanged, AddressOf UpdateLastMceTestDateHandler
        Else
            AddHandler lastMceTestDatePreviewPane, AddressOf UpdateLastMceTestPreviewPane
        End If


    End Sub

    Private Sub UpdateLastMceTestDateHandler(args As lastMceTestDateArgs)
        ' Events for other assets are ignored, and the dataset loaded in Initialize is reused.
        If args.AssetUUID = SelectedAsset.asset_UUID Then
            lastMceTestBT.Text = GetLastMceTestTakenText(SelectedAsset.asset_UUID, AssetDS)
        End If
    End Sub
    Private Sub UpdateLastMceTestPreviewPane(args As lastMceTestDateArgs)
        ' Passing two arguments binds to the id overload with no dataset, so the asset row is
        ' fetched by UUID.
        lastMceTestBT.Text = GetLastMceTestTakenText(args.AssetUUID, Nothing)
    End Sub

    ''' <summary>
    ''' One string argument binds to the raw-date overload.
    ''' </summary>
    Private Sub UpdateLastMceTestPreviewPane(tInfo As String)
        lastMceTestBT.Text = GetLastMceTestTakenText(tInfo)
    End Sub

    ''' <summary>
    ''' A call passing only one string binds to this overload, so tInfo is read as a raw date
    ''' string; a call for an asset id passes the asset dataset too. Nothing yields the "No MCE"
    ''' text and disables the button.
    ''' </summary>
    Public Function GetLastMceTestTakenText(ByVal tInfo As String) As String
        Dim rv As String = tInfo
        If rv Is Nothing Then
            rv = MultiLang.Translate("No MCE")
            lastMceTestBT.Enabled = False
        Else
            lastMceTestBT.Enabled = True
            ' Enabling the button only when a date exists means only a found test can be clicked
            ' through to history.
            rv = FormatRawDateString(rv)
        End If
        Dim SummaryText As String = String.Format(MultiLang.Translate("Last MCE Test: {0}{1}"), Environment.NewLine, rv)
        Return SummaryText
    End Function

    ''' <summary>
    ''' Refreshes AssetDS with a fresh copy of the selected asset's dataset from the caller's pdo.
    ''' </summary>
    Private Function GetAssetDS() As DataSet
        ' Takes the asset dataset straight from the pdo for the selected UUID, so it needs
        ' References and SelectedAsset already set.
        AssetDS = References.Pdo.getAssetsList("", SelectedAsset.asset_UUID)
        Return AssetDS
    End Function

    Public Function FormatWebAPIRawDateString(rawDate As String) As String
        ' Unlike FormatRawDateString, this parses the whole string and does not trim it to 19
        ' characters.
        Return BelmemexTimeZoneInformation.FormatDisplayDateTime(CDate(rawDate))
    End Function

    Public Function GetLastMceTestTakenText(ByVal selectionId As String,
                                            Optional summaryDatasetDS As DataSet = Nothing, Optional ByRef testFound As Boolean = False) As String
        ' When no dataset is given, the asset row is loaded by UUID, with quotes doubled for the
        ' SQL literal, and its UUID column is renamed to asset_uuid.
        If summaryDatasetDS Is Nothing Then
            summaryDatasetDS = CType(References.Pdo.getTableDataList("asset", , "where uuid='" & Replace(selectionId, "'", "''") & "'"), DataSet)
            summaryDatasetDS.Tables(0).Columns("UUID").ColumnName = "asset_uuid"
        End If

        _dsSelectedAssetLastTestDS = References.Pdo.getAssetLastTestDateByHealthLevel(True, , summaryDatasetDS)
        ' Tech class 1 is the one the history messages below call MCE.
        Dim tInfo As String = GetLastTestDate(selectionId, 1)
        If tInfo Is Nothing Then
            tInfo = MultiLang.Translate("No MCE")
            lastMceTestBT.Enabled = False
            ' testFound is ByRef, so callers can tell a real date from the "No MCE" text.
            testFound = False
        Else
            lastMceTestBT.Enabled = True
            tInfo = FormatRawDateString(tInfo)
            testFound = True
        End If
        Dim SummaryText As String = String.Format(MultiLang.Translate("Last MCE Test: {0}{1}"), Environment.NewLine, tInfo)
        Return SummaryText

    End Function

    Public Function GetLastTestDate(assetUUID As String, techTypeId As Integer) As String
        ' Both values are put in quotes and inserted as they stand into a DataTable.Select filter.
        Dim param1 As String = String.Format("asset_UUID='{0}' AND belmemex_tech_class_id ='{1}'", assetUUID, techTypeId)
        Dim dr As DataRow() = _dsSelectedAssetLastTestDS.Tables("q_belmemex_last_test_date_by_asset_health").Select(param1)
        If dr.Length > 0 Then
            ' Only the first matching row is used, and Nothing means no test of that class.
            Return dr(0)("Latest_Test_Date")
        End If
        Return Nothing
    End Function

    Public Function FormatRawDateString(rawDate As String) As String
        ' Keeps the first 19 characters, which is the length of a yyyy-MM-ddTHH:mm:ss prefix, so
        ' fractional seconds and any trailing text are dropped; input shorter than 19 characters
        ' throws.
        Dim rv As String = rawDate.Substring(0, 19)
        Return BelmemexTimeZoneInformation.ConvertAndFormatDisplayDateTime(CType(rv, Date))
    End Function


    Public Sub OpenTestHistoryForTechType(techTypeId As Integer, Optional ByVal historyController As Object = Nothing)
        Try

            ' The asset this control shows.
            Dim assetUUID As String = SelectedAsset.asset_UUID
            Dim assetOrgSite As String = SelectedAsset.asset_org_site
            Dim assetName As String = SelectedAsset.name
            Dim as_db_site As String = SelectedAsset.as_db_site
            Dim as_db_id As String = SelectedAsset.as_db_id
            Dim as_type_code As String = SelectedAsset.as_type_code

            Dim nde_rpt_ds As DataSet = Nothing
            nde_rpt_ds = CType(References.Pdo.getTableDataList("asset", , "where uuid='" & Replace(assetUUID, "'", "''") & "'"), DataSet)
            nde_rpt_ds.Tables(0).Columns("UUID").ColumnName = "asset_uuid"
            ' Reloads the last-test dataset so the date is current when history is opened, not
            ' only when the caption was set.
            _dsSelectedAssetLastTestDS = References.Pdo.getAssetLastTestDateByHealthLevel(True, , nde_rpt_ds)
            Dim lastTestDate As String = GetLastTestDate(assetUUID, techTypeId)

            ' The last test date is passed as both range bounds to narrow the events to that
            ' latest test.
            Dim ResultsDS As DataSet = References.Pdo.getTestEventsByAssetList(assetOrgSite, assetUUID, techTypeId, , , , lastTestDate, lastTestDate, False, 1)

            If ResultsDS.Tables(0).Rows.Count > 0 Then

                ' The first returned row supplies the test type and section used to open history.
                Dim ResultsRow As DataRow = ResultsDS.Tables(0).Select()(0)
                Dim params2 As New methodInterfaceObjects.showTestHistoryByTestTypeAndSectionInterface
                params2.AssetOrgSite = assetOrgSite
                params2.as_db_site = as_db_site
                params2.as_db_id = as_db_id
                params2.as_Type_Code = as_type_code
                params2.AssetName = assetName
                params2.techTypeId = techTypeId
                params2.test_type_id = ResultsRow("test_type_id")
                params2.belmemex_as_sect_id = ResultsRow("belmemex_as_sect_id")
                params2.AssetUUID = assetUUID

                ' above - These lines pass the sql server ids to Test History - these are not needed when users just want to view the test history.
                params2.measurement_source = ResultsRow("measurement_source")
                Dim assetController As Object = References.GetComponentRef("AssetManager")

                If historyController Is Nothing Then
                    ' With no controller, the request goes by name through AssetManager's
                    ' late-bound methodInterface.
                    assetController.methodInterface("showTestHistoryByTestTypeAndSectionInterface", params2)
                Else
                    historyController.DisplayTestHistoryByTestTypeAndSection(params2)
                End If
            Else

                ' Only tech type 1 gets the MCE message, and every other type gets the EMax one.
                If techTypeId = 1 Then
                    belmemex.util.InformUser.Info(belmemex.util.MultiLang.Translate("No MCE test data exists for the selected asset."), belmemex.util.MultiLang.Translate("No Test Data"))
                Else
                    belmemex.util.InformUser.Info(belmemex.util.MultiLang.Translate("No EMax test data exists for the selected asset."), belmemex.util.MultiLang.Translate("No Test Data"))
                End If

            End If
        Catch ex As Exception
            ' Any failure in loading or dispatching is logged and reported as one generic message.
            Debug.DisplayError(ex, "")
            InformUser.Exception(MultiLang.Translate("An error occurred while attempting to open the test history."), Nothing, "Error")
        End Try

    End Sub


    Private Sub lastMceTestBT_Click(sender As Object, e As EventArgs) Handles lastMceTestBT.Click

        If _testHistoryController Is Nothing Then
            ' The click always asks for tech type 1 and passes along any controller saved by
            ' Initialize.
            OpenTestHistoryForTechType(1, Nothing)
        Else
            OpenTestHistoryForTechType(1, _testHistoryController)
        End If

    End Sub

    Private Sub lastMceTestBT_MouseEnter(sender As Object, e As EventArgs) Handles lastMceTestBT.MouseEnter
        If lastMceTestBT.Enabled Then
            ' The hand cursor appears only while the button is enabled, that is, when a test date
            ' was found.
            Cursor = System.Windows.Forms.Cursors.Hand
        End If
    End Sub

    Private Sub lastMceTestBT_MouseLeave(sender As Object, e As EventArgs) Handles lastMceTestBT.MouseLeave
        Cursor = System.Windows.Forms.Cursors.Arrow
    End Sub


End Class
