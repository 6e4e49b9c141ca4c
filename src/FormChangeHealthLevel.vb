''' <summary>
''' Lists the health levels from the caller's pdo and lets the user pick one for the asset. On OK the
''' change goes as an assethealthlevelchange message to the caller's AssetManager, which records it
''' for the asset, and is raised through UpdateAssetHealthEvents for the other controls; the dialog
''' then returns OK. Cancel changes nothing.
''' </summary>
Public Class FormChangeHealthLevel : Inherits BelmemexForm
    Private _asset As selection.Asset
    Private _healthLevelDS As DataSet
    Private lstHealthLevel As New ListBox
    Private WithEvents btnOK As New Button
    Private btnCancel As New Button

    ''' <summary>
    ''' Shown as a dialog, so the form is not added to the caller's form tracking.
    ''' </summary>
    Public Sub New(ByRef refs As ReferenceObjects, ByVal asset As selection.Asset)
        MyBase.New(refs, False)
        _asset = asset

        Name = "FormChangeHealthLevel"
        Text = MultiLang.Translate("Change Health Level")
        FormBorderStyle = Windows.Forms.FormBorderStyle.FixedDialog
        StartPosition = FormStartPosition.CenterParent
        MaximizeBox = False
        MinimizeBox = False
        ClientSize = New Size(260, 220)

        lstHealthLevel.SetBounds(10, 10, 240, 160)
        btnOK.SetBounds(94, 180, 75, 28)
        btnOK.Text = MultiLang.Translate("OK")
        btnCancel.SetBounds(175, 180, 75, 28)
        btnCancel.Text = MultiLang.Translate("Cancel")
        btnCancel.DialogResult = Windows.Forms.DialogResult.Cancel
        Controls.AddRange(New Control() {lstHealthLevel, btnOK, btnCancel})
        AcceptButton = btnOK
        CancelButton = btnCancel

        LoadHealthLevels()
    End Sub

    ''' <summary>
    ''' One list entry per row of the pdo's health levels, in their order; the asset's current level
    ''' starts selected.
    ''' </summary>
    Private Sub LoadHealthLevels()
        Try
            _healthLevelDS = References.Pdo.getHealthLevel
            For Each health_row As DataRow In _healthLevelDS.Tables("q_belmemex_health_level_type").Rows
                lstHealthLevel.Items.Add(health_row("belmemex_health_name").ToString)
                If health_row("health_lev_type_code").ToString = _asset.lc_health_level_id Then
                    lstHealthLevel.SelectedIndex = lstHealthLevel.Items.Count - 1
                End If
            Next
        Catch ex As Exception
            Debug.DisplayError(ex, "Error while loading the health levels")
        End Try
    End Sub

    ''' <summary>
    ''' With no level picked, or when the change fails, the dialog stays open.
    ''' </summary>
    Private Sub btnOK_Click(sender As Object, e As EventArgs) Handles btnOK.Click
        Try
            If lstHealthLevel.SelectedIndex < 0 Then Exit Sub
            Dim health_row As DataRow = _healthLevelDS.Tables("q_belmemex_health_level_type").Rows(lstHealthLevel.SelectedIndex)

            Dim change_msg As New methodInterfaceObjects.assethealthlevelchange
            change_msg.new_HealthLevelID = health_row("health_lev_type_code").ToString
            change_msg.new_HealthLevelName = health_row("belmemex_health_name").ToString
            change_msg.old_HealthLevelID = _asset.lc_health_level_id
            change_msg.old_HealthLevelName = _asset.belmemex_health_name
            change_msg.asset_org_site = _asset.asset_org_site
            change_msg.asset_UUID = _asset.asset_UUID
            References.GetComponentRef(ComponentNames.AssetManager).methodInterface("assethealthlevelchange", change_msg)

            Dim health_args As New belmemex.util.events.UpdateAssetHealthEvents.UpdateAssetHealthArgs
            health_args.AssetOrgSite = _asset.asset_org_site
            health_args.AssetUUID = _asset.asset_UUID
            health_args.HealthName = change_msg.new_HealthLevelName
            health_args.HealthRGBColor = health_row("lc_color_code").ToString
            health_args.HealthLevelRank = CInt(health_row("health_lev_type_code"))
            belmemex.util.events.UpdateAssetHealthEvents.RaiseAssetHealthChanged(health_args)

            DialogResult = Windows.Forms.DialogResult.OK
        Catch ex As Exception
            Debug.DisplayError(ex, "")
            InformUser.Exception(MultiLang.Translate("An error occurred while attempting to change the health level."), , "Error")
        End Try
    End Sub

End Class
