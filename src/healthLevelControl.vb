' Shows an asset's health level on a button, with the health name as its text and the level's RGB
' colour as its background, and lets users with the right permission open a dialog to change it.
' Initialize picks the asset, then starts a background worker, and the worker's completion handler
' paints the button and raises InitializeCompleted. A shared AssetHealthChanged event repaints the
' button whenever a change arrives for the same asset UUID. Initialize must run before the button
' is clicked, because the rights check and the dialog read References and SelectedAsset.
Imports belmemex.util.events
Imports belmemex.util.selection

Public Class healthLevelControl
    Public Property References As ReferenceObjects = Nothing
    Public Property AssetDS As DataSet = Nothing
    Public Property SelectedAsset As belmemex.util.selection.Asset
    Public Property HealthName As String
    Public Property HealthLevelID As Integer
    Public Property HealthColor As Color
    Public Event InitializeCompleted(sender As Object)

    Public Sub New()
        InitializeComponent()

        ' Each instance reacts to health changes raised elsewhere, and the RemoveHandler in
        ' Disposed stops a disposed control from still receiving them.
        AddHandler UpdateAssetHealthEvents.AssetHealthChanged, AddressOf UpdateAssetHealthHandler
        ' The completion handler is attached in code, not with Handles, so that BackgroundWorker1
        ' and the fallback worker in Initialize can share it.
        AddHandler BackgroundWorker1.RunWorkerCompleted, AddressOf BackgroundWorker_WorkCompleted
    End Sub

    Private Sub healthLevelControl_Disposed(sender As Object, e As EventArgs) Handles Me.Disposed
        RemoveHandler UpdateAssetHealthEvents.AssetHealthChanged, AddressOf UpdateAssetHealthHandler
    End Sub



    ''' <summary>
    ''' reference_objects is dereferenced at once, so it must not be Nothing. After this call
    ''' References is set, so completion paints from SelectedAsset.
    ''' </summary>
    Public Sub Initialize(ByRef reference_objects As ReferenceObjects, selection_asset As Asset, Optional ByVal asset_dataset As DataSet = Nothing)
        References = reference_objects
        AssetDS = asset_dataset


        ' For a segment, SelectedAsset is set only when the segment holds exactly one asset with a
        ' non-null UUID. With zero or several rows, it keeps any earlier value and AssetDS stays
        ' as passed.
        If reference_objects.ActiveSelection.NodeType = "segment" Then    'Test for segment Selection
            Dim ds As New DataSet
            ds = reference_objects.Pdo.getAssetOnSegmentTableList(reference_objects.ActiveSelection.segment.segment_site, reference_objects.ActiveSelection.segment.segment_uuid)

            If ds.Tables(0).Rows.Count = 1 Then 'only 1 asset on segment
                If Not ds.Tables(0).Rows(0).Item("asset_UUID") Is DBNull.Value Then
                    SelectedAsset = General.generateActiveSelectionAssetObject(reference_objects.Pdo, ds.Tables(0).Rows(0).Item("asset_UUID").ToString, AssetDS, "")
                    ' AssetDS is replaced only after the asset object is generated, so
                    ' generateActiveSelectionAssetObject receives the caller's dataset.
                    AssetDS = reference_objects.Pdo.getAssetsList("", ds.Tables(0).Rows(0).Item("asset_UUID").ToString)  'get a fresh copy from the DB
                End If
            End If
        Else
            If selection_asset IsNot Nothing Then
                SelectedAsset = selection_asset.Copy
            Else
                SelectedAsset = reference_objects.ActiveAsset.Copy
            End If
        End If

        ' RunWorkerAsync throws if the worker is busy, so a repeated Initialize starts a new
        ' worker with the same handlers. Each run then raises InitializeCompleted once.
        If BackgroundWorker1.IsBusy = False Then
            BackgroundWorker1.RunWorkerAsync(AssetDS)
        Else
            Dim bw As New System.ComponentModel.BackgroundWorker

            AddHandler bw.RunWorkerCompleted, AddressOf BackgroundWorker_WorkCompleted
            AddHandler bw.DoWork, AddressOf BackgroundWorker1_DoWork
            bw.RunWorkerAsync(AssetDS)
        End If
    End Sub

    Private Sub BackgroundWorker_WorkCompleted(sender As Object, e As System.ComponentModel.RunWorkerCompletedEventArgs)
        If References IsNot Nothing Then
            SetHealthLevelOnGui(SelectedAsset)
        Else
            ' e.Result is typed Object, so which SetHealthLevelOnGui overload runs depends on its
            ' runtime type: a DataSet from GetAssetDS or an Asset.
            SetHealthLevelOnGui(e.Result)
        End If

        RaiseEvent InitializeCompleted(Me)
    End Sub

    ''' <summary>
    ''' Get the Asset DataSet from the DB
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <param name="e"></param>
    ''' <remarks></remarks>
    Private Sub BackgroundWorker1_DoWork(sender As Object, e As System.ComponentModel.DoWorkEventArgs) Handles BackgroundWorker1.DoWork
        Dim dataset_from_form As DataSet = e.Argument

        ' The result here is References.ActiveAsset, but the completion handler paints from
        ' SelectedAsset whenever References is set.
        If References IsNot Nothing Then
            e.Result = References.ActiveAsset
        Else
            If AssetIsValid() Then
                ' The database is queried only when no dataset was passed in, and only for an
                ' asset with both a UUID and an org site. Otherwise e.Result stays Nothing.
                If dataset_from_form Is Nothing Then
                    e.Result = GetAssetDS()
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' A fresh copy of the selected asset's dataset from the caller's pdo.
    ''' </summary>
    Private Function GetAssetDS() As DataSet
        Return References.Pdo.getAssetsList("", SelectedAsset.asset_UUID)
    End Function

    ''' <summary>
    ''' An asset counts as valid only when both asset_UUID and asset_org_site are non-empty.
    ''' </summary>
    Private Function AssetIsValid() As Boolean
        If String.IsNullOrEmpty(SelectedAsset.asset_UUID) Then
            Return False
        End If

        If String.IsNullOrEmpty(SelectedAsset.asset_org_site) Then
            Return False
        End If

        Return True
    End Function

    Private Sub UpdateAssetHealthHandler(asset_health_args As UpdateAssetHealthEvents.UpdateAssetHealthArgs)
        ' The Nothing check lets events arriving before Initialize pass harmlessly, and the UUID
        ' comparison ignores other assets.
        If SelectedAsset IsNot Nothing AndAlso asset_health_args.AssetUUID = SelectedAsset.asset_UUID Then
            '2) Set Local Color and Rank
            HealthColor = ConvertStringToColor(asset_health_args.HealthRGBColor)
            '3) Set Local HealthName
            HealthName = asset_health_args.HealthName
            '4) Set Local HealthLevel ID
            HealthLevelID = asset_health_args.HealthLevelRank
            UpdateLocalHealthLevel(HealthColor, HealthName)
        End If
    End Sub

    ''' <summary>
    ''' Only the first row of the "asset" table is read, so the table must contain at least one row.
    ''' </summary>
    Private Sub SetHealthLevelOnGui(asset_dataset As DataSet)
        If asset_dataset IsNot Nothing Then
            '1) Get RGB String from asset_dataset
            Dim rgb_color_string As String = asset_dataset.Tables("asset").Rows(0).Item("lc_color_code")

            '2) Set Local Color and Rank
            HealthColor = ConvertStringToColor(rgb_color_string)

            '3) Set Local HealthName
            HealthName = asset_dataset.Tables("asset").Rows(0).Item("belmemex_health_name")

            '4) Set Local HealthLevel ID
            HealthLevelID = asset_dataset.Tables("asset").Rows(0).Item("lc_health_level_id")

            UpdateLocalHealthLevel(HealthColor, HealthName)
        Else
            ' When the dataset is Nothing, the problem is only logged and the button keeps its
            ' previous look.
            Debug.Danger("AssetDS was null inside ConditionCodeControl. Likely Cause: It came back null from the database")
        End If
    End Sub

    ''' <summary>
    ''' Mirrors the DataSet overload, but takes the three values from the Asset's properties.
    ''' </summary>
    Private Sub SetHealthLevelOnGui(active_asset As belmemex.util.selection.Asset)
        If active_asset IsNot Nothing Then
            '1) Get RGB String from active_asset
            Dim rgb_color_string As String = active_asset.lc_color_code

            '2) Set Local Color and Rank
            HealthColor = ConvertStringToColor(rgb_color_string)

            '3) Set Local HealthName
            HealthName = active_asset.belmemex_health_name

            '4) Set Local HealthLevel ID
            HealthLevelID = active_asset.lc_health_level_id

            UpdateLocalHealthLevel(HealthColor, HealthName)
        Else
            Debug.Danger("active_asset was null inside ConditionCodeControl. Likely Cause: It came back null from the database")
        End If
    End Sub

    ''' <summary>
    ''' Convert an RGB String to a RGB Color
    ''' </summary>
    ''' <param name="rgb_color_string"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Private Function ConvertStringToColor(rgb_color_string As String) As Color
        '1) Convert String to Integer
        Dim health_color_integer As Integer = belmemex.util.General.convertRGBStringToInteger(rgb_color_string)

        '2) Convert Integer to Color
        Dim health_color As Color = ColorTranslator.FromWin32(health_color_integer)

        Return health_color
    End Function

    ''' <summary>
    ''' Updates the Gui with the Proper Health Text and Color
    ''' </summary>
    ''' <param name="color_to_set"></param>
    ''' <param name="text_to_set"></param>
    ''' <remarks></remarks>
    Private Sub UpdateLocalHealthLevel(color_to_set As Color, text_to_set As String)
        ' Every painting path ends here, so the button's text, back colour and fore colour always
        ' change together.
        btnChangeHealthLevel.Text = text_to_set
        btnChangeHealthLevel.BackColor = color_to_set
        btnChangeHealthLevel.ForeColor = GetCorrectForecolor(color_to_set)
    End Sub

    ''' <summary>
    ''' Returns the correct ForeColor given a specific background Color
    ''' </summary>
    ''' <param name="background_color"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Private Function GetCorrectForecolor(background_color As Color) As Color
        ' Select Case compares ARGB values only, so named and non-named colours match alike.
        ' Any colour not listed gets black text.
        Select Case background_color.ToArgb()
            ' For example, FromWin32(&HFFFF) has red 255, green 255 and blue 0, which equals
            ' Color.Yellow's ARGB, so the text is black.
            Case Color.Yellow.ToArgb()
                Return Color.Black
            Case Color.Lime.ToArgb()
                Return Color.Black
            ' FromWin32(255) gives ARGB FF FF 00 00, which matches Color.Red, so the text is
            ' white.
            Case Color.Red.ToArgb()
                Return Color.White
            ' Red 0, green 128 and blue 255, which FromWin32(&HFF8000) produces, also gets white
            ' text.
            Case Color.FromArgb(0, 128, 255).ToArgb()
                Return Color.White
        End Select

        Return Color.Black
    End Function

    ''' <summary>
    ''' Opens the Change Condition Form
    ''' </summary>
    ''' <remarks></remarks>
    Private Sub OpenHealthLevelChangeForm()
        ' The dialog receives the shared References and the current SelectedAsset.
        Dim change_health_level_form As New belmemex.util.FormChangeHealthLevel(References, SelectedAsset)
        If change_health_level_form.ShowDialog = Windows.Forms.DialogResult.OK Then
            ' Only an OK result reloads the asset from the database and repaints. Any other result
            ' leaves the button as it was.
            AssetDS = GetAssetDS()

            SetHealthLevelOnGui(AssetDS)
        End If
    End Sub

    Private Function HasRightsToChangeConditionCode() As Boolean
        ' References.ActiveSelection must be set, which Initialize ensures. The check uses an
        ' empty string as its second argument.
        If References.ActiveSelection.agentrights.checkRights(agentRightsEnum.Set_Health_Level, "") Then
            Return True
        End If

        Return False
    End Function

    Private Sub Button1_Click(sender As Object, e As EventArgs) Handles btnChangeHealthLevel.Click
        If HasRightsToChangeConditionCode() Then
            OpenHealthLevelChangeForm()
        Else
            ' Users without the Set_Health_Level right get a translated error message, and the
            ' dialog does not open.
            InformUser.ProgramError(MultiLang.Translate("You do not have the required permissions to change the condition of this asset"), MultiLang.Translate("Insufficient Rights"))
        End If
    End Sub

    ''' <summary>
    ''' Returns whatever the button currently shows: the health name once painted, or the designer
    ''' text before that.
    ''' </summary>
    ReadOnly Property ConditionText As String
        Get
            Return btnChangeHealthLevel.Text
        End Get
    End Property

    Private Sub btnChangeCondition_MouseEnter(sender As Object, e As EventArgs) Handles btnChangeHealthLevel.MouseEnter
        ' Cursor here belongs to the whole control, so the hand cursor shows over all of it until
        ' the mouse leaves the button.
        Cursor = Cursors.Hand
    End Sub

    Private Sub btnChangeCondition_MouseLeave(sender As Object, e As EventArgs) Handles btnChangeHealthLevel.MouseLeave
        Cursor = Cursors.Arrow
    End Sub
End Class
