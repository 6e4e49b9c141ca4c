Imports System.IO
Imports System.Math
Imports belmemex.util.General
Imports belmemex.util.ListData
Imports System.Runtime.Serialization.Formatters.Binary
Imports System.Security.Cryptography
Imports System.Text.RegularExpressions

Partial Public Class General

    '************************************************************
    'Purpose:   Returns the AA settings for the assets in a dataset
    'Inputs:    pdo_object, assets_dataset could have one or more assets, table_name
    'Outputs:   dataset with the settings of all assets, return nothing on failure
    '************************************************************
    Public Overloads Shared Function GetAASettingsDataSet(ByRef pdo_object As Object, ByVal assets_dataset As DataSet, Optional ByVal table_name As String = "item") As DataSet
        'returns the asset AA from the asset dataset 

        Try
            ' With no matching assets this empty dataset is returned, not Nothing. Nothing means
            ' an exception occurred, and any partial results are then discarded.
            Dim AllAASettings As New DataSet

            Dim assets_mdataset As DataSet = BelmemexDataset.GetMultiAssetDataset()
            Dim aa_settings_mdataset As DataSet
            Dim assets_pdo_dataset As DataSet
            Dim dr As DataRow

            'set up new dataset 0-global 1-local (mlocs) get the asset info ready
            aa_settings_mdataset = BelmemexDataset.GetMultiDataSetForPDOCall("GetUserAAByTmpID")
            ' Every row must carry lc_aa_local_as, asset_org_site, asset_UUID and lc_aa_tmp_id, or
            ' the exception path returns Nothing.
            For Each dr In assets_dataset.Tables(table_name).Rows

                'get them ready in the assets_mdataset
                If dr("lc_aa_local_as") = "1" Then
                    Dim newRow As DataRow = assets_mdataset.Tables("MultiAssetDataset").NewRow()
                    newRow("asset_org_site") = dr("asset_org_site")
                    newRow("asset_UUID") = dr("asset_UUID").ToString()
                    assets_mdataset.Tables("MultiAssetDataset").Rows.Add(newRow)
                ElseIf dr("lc_aa_local_as") = "0" Then

                    'add to the assets_mdataset, but only if it's not there
                    If aa_settings_mdataset.Tables("GetUserAAByTmpID").Select("user_g_aa_id = '" & dr("lc_aa_tmp_id") & "'").Length > 0 Then
                        'do nothing, we already added one like that
                    Else
                        Dim newRow As DataRow = aa_settings_mdataset.Tables("GetUserAAByTmpID").NewRow()
                        newRow("user_g_aa_id") = dr("lc_aa_tmp_id")
                        aa_settings_mdataset.Tables("GetUserAAByTmpID").Rows.Add(newRow)
                    End If

                End If

            Next

            'get and add the local ones to the collection of all the asset history, if any assets need it
            If assets_mdataset.Tables("MultiAssetDataset").Rows.Count > 0 Then
                'the saved assets from the PDO
                assets_pdo_dataset = CType(pdo_object.getAssetAA(assets_mdataset), DataSet)

                For Each dr In assets_pdo_dataset.Tables(0).Rows

                    Dim as_settings_dataset As DataSet = GetInnerDataSet(dr, "data_value")

                    'fill in the inner dataset with the current AA if this asset doesn't know
                    If as_settings_dataset.Tables.Count = 0 Then
                        as_settings_dataset = BelmemexDataset.GetAssetInnerAADataset()
                    End If

                    'add a field for reference, asset uuid and site code from the asset dataset to the settings inline
                    If Not as_settings_dataset.Tables(0).Columns.Contains("asset_org_site") Then
                        as_settings_dataset.Tables(0).Columns.Add("asset_org_site", GetType(String))
                    End If
                    If Not as_settings_dataset.Tables(0).Columns.Contains("asset_UUID") Then
                        as_settings_dataset.Tables(0).Columns.Add("asset_UUID", GetType(String))
                    End If

                    ' Each settings row is stamped with its asset's site and UUID, so rows stay
                    ' traceable after all assets are merged together.
                    For Each aarow As DataRow In as_settings_dataset.Tables(0).Rows
                        aarow("asset_org_site") = dr("asset_org_site")
                        aarow("asset_UUID") = dr("asset_UUID").ToString()
                    Next

                    ' Table names are lowercased so every merged copy lands in the same table of
                    ' AllAASettings.
                    as_settings_dataset.Tables(0).TableName = as_settings_dataset.Tables(0).TableName.ToLower
                    AllAASettings.Merge(copySelectionToNewDataset(as_settings_dataset.Tables(0), ""))
                Next
            End If

            'get and add the global ones to the collection of all the asset history, if any assets need it
            If aa_settings_mdataset.Tables("GetUserAAByTmpID").Rows.Count > 0 Then

                'create an empty dataset, used for the ones regardless of AA
                Dim assets_no_aa_dataset As DataSet = BelmemexDataset.GetMultiAssetDataset()

                ' One back-end call covers all distinct template ids queued above.
                Dim aa_pdo_dataset As DataSet = CType(pdo_object.GetUserAAByTmpID(aa_settings_mdataset), DataSet)
                'gather up the ones that have global turned off, in an empty dataset

                For Each dr In assets_dataset.Tables(table_name).Select("lc_aa_local_as = 0")

                    Dim somerows() As DataRow =  _
                        aa_pdo_dataset.Tables(0).Select("user_g_aa_id = '" & dr("lc_aa_tmp_id") & "'")
                    ' These assets fall back to their own local settings, gathered below.
                    If somerows.Length < 1 Then 'GIT is not set up with g AA, go ahead and get the local one
                        Dim newRow As DataRow = assets_no_aa_dataset.Tables("MultiAssetDataset").NewRow()
                        newRow("asset_org_site") = dr("asset_org_site")
                        newRow("asset_UUID") = dr("asset_UUID").ToString()
                        assets_no_aa_dataset.Tables("MultiAssetDataset").Rows.Add(newRow)
                    End If
                Next

                For Each dr In aa_pdo_dataset.Tables(0).Rows

                    Dim aa_settings_dataset As DataSet = GetInnerDataSet(dr, "data_value")

                    'fill in the inner dataset with the current AA if this group didn't exist
                    If aa_settings_dataset.Tables("user_AA_Mlocs") Is Nothing Then
                        aa_settings_dataset = BelmemexDataset.GetUserInnerAADataset()
                    End If

                    'add a field for reference, asset uuid and site code from the asset dataset to the settings inline
                    If Not aa_settings_dataset.Tables(0).Columns.Contains("user_g_aa_id") Then
                        aa_settings_dataset.Tables(0).Columns.Add("user_g_aa_id", GetType(String))
                    End If
                    ' Each row is stamped with its template id, so callers can match global
                    ' settings back to the assets that use that template.
                    For Each aarow As DataRow In aa_settings_dataset.Tables(0).Rows
                        aarow("user_g_aa_id") = dr("user_g_aa_id")
                    Next

                    ' Lowercased for the same reason, so global rows merge into one table.
                    aa_settings_dataset.Tables(0).TableName = aa_settings_dataset.Tables(0).TableName.ToLower

                    AllAASettings.Merge(copySelectionToNewDataset(aa_settings_dataset.Tables(0), ""))
                Next


                'do the assets_no_aa_dataset, if any set up, inform the user
                If assets_no_aa_dataset.Tables("MultiAssetDataset").Rows.Count > 0 Then

                    ' Shown once per call, however many assets fell back. This blocks the calling
                    ' UI thread until dismissed.
                    System.Windows.Forms.MessageBox.Show(MultiLang.Translate("No Global Data Available For Some Assets...Using Asset Warning Settings"), MultiLang.Translate("Alert Alarm Template"), MessageBoxButtons.OK, MessageBoxIcon.Information)

                    'the saved assets from the PDO
                    assets_pdo_dataset = CType(pdo_object.getAssetAA(assets_no_aa_dataset), DataSet)

                    For Each dr In assets_pdo_dataset.Tables(0).Rows

                        Dim as_settings_dataset As DataSet = GetInnerDataSet(dr, "data_value")

                        'fill in the inner dataset with the current AA if this asset doesn't know
                        If as_settings_dataset.Tables("Asset_AA_Mlocs") Is Nothing Then
                            as_settings_dataset = BelmemexDataset.GetAssetInnerAADataset()
                        End If

                        'add a field for reference, asset uuid and site code from the asset dataset to the settings inline
                        If Not as_settings_dataset.Tables(0).Columns.Contains("asset_org_site") Then
                            as_settings_dataset.Tables(0).Columns.Add("asset_org_site", GetType(String))
                        End If
                        If Not as_settings_dataset.Tables(0).Columns.Contains("asset_UUID") Then
                            as_settings_dataset.Tables(0).Columns.Add("asset_UUID", GetType(String))
                        End If

                        For Each aarow As DataRow In as_settings_dataset.Tables(0).Rows
                            aarow("asset_org_site") = dr("asset_org_site")
                            aarow("asset_UUID") = dr("asset_UUID").ToString()
                        Next

                        AllAASettings.Merge(copySelectionToNewDataset(as_settings_dataset.Tables(0), ""))
                    Next
                End If
            End If


            Return AllAASettings
        Catch

            Return Nothing

        End Try

    End Function


    '************************************************************
    'Purpose:   Returns the local AA settings(asset) or inner dataset(user) for an asset
    'Inputs:    pdo_object, asset_site_code, asset_uuid, lc_aa_tmp_id
    'Outputs:   dataset with asset, as dataset with single asset, return nothing on failure
    '************************************************************
    Public Overloads Shared Function GetAASettingsDataSet(ByRef pdo_object As Object, ByVal asset_site_code As String, ByVal asset_uuid As String, ByVal lc_aa_tmp_id As String) As DataSet

        Try

            Dim asset_ds As DataSet = Nothing
            ' This overload looks up the asset record itself. The next overload is for callers who
            ' already hold it.
            Dim current_asset_dataset As DataSet = pdo_object.getAssetsList("", asset_uuid)

            asset_ds = GetAASettingsDataSetCalculate(pdo_object, asset_site_code, asset_uuid, lc_aa_tmp_id, current_asset_dataset)

            Return asset_ds

        Catch
            Return Nothing  'probably an orphan asset for user AA
        End Try
    End Function

    '************************************************************
    'Purpose:   Returns the local AA settings(asset) or inner dataset(user) for an asset
    'Inputs:    pdo_object, asset_site_code, asset_uuid, lc_aa_tmp_id, asset_dataset
    'Outputs:   dataset with asset, as dataset with single asset, return nothing on failure
    '************************************************************
    Public Overloads Shared Function GetAASettingsDataSet(ByRef pdo_object As Object, ByVal asset_site_code As String,  _
                ByVal asset_uuid As String, ByVal lc_aa_tmp_id As String, ByVal asset_dataset As DataSet) As DataSet

        Try

            Dim asset_ds As DataSet = Nothing

            asset_ds = GetAASettingsDataSetCalculate(pdo_object, asset_site_code, asset_uuid, lc_aa_tmp_id, asset_dataset)

            Return asset_ds

        Catch
            Return Nothing  'probably an orphan asset for user AA
        End Try
    End Function

    '************************************************************
    'Purpose:   Returns the local AA settings(asset) or inner dataset(user) for an asset
    'Inputs:    pdo_object, asset_site_code, asset_uuid, lc_aa_tmp_id, asset_dataset
    'Outputs:   dataset with asset, as dataset with single asset
    '************************************************************
    Private Shared Function GetAASettingsDataSetCalculate(ByRef pdo_object As Object, ByVal asset_site_code As String,  _
                ByVal asset_uuid As String, ByVal lc_aa_tmp_id As String, ByVal asset_dataset As DataSet) As DataSet

        Dim return_inner_ds As DataSet = Nothing
        ' Only the first row of the asset table is read. An empty table throws here, and the
        ' public wrappers turn that into Nothing.
        Dim lc_aa_local_as As String = asset_dataset.Tables("asset").Rows(0).Item("lc_aa_local_as")
        Dim lc_aa_dataset As DataSet
        Dim assets_mdataset As DataSet = BelmemexDataset.GetMultiAssetDataset()

        ' The single-asset request is built before the switch because both branches may need it,
        ' the template branch only as a fallback.
        Dim newRow As DataRow = assets_mdataset.Tables("MultiAssetDataset").NewRow()
        newRow("asset_org_site") = asset_site_code
        newRow("asset_UUID") = asset_uuid
        assets_mdataset.Tables("MultiAssetDataset").Rows.Add(newRow)

        ' A value other than "1" or "0" matches no case and Nothing is returned without an error.
        Select Case lc_aa_local_as.ToLower
            Case "1"

                'we need the local aa_settings, not in the asset sent in
                lc_aa_dataset = pdo_object.getAssetAA(assets_mdataset)
                return_inner_ds = GetInnerDataSet(lc_aa_dataset, "data_value")
                'Some data not sent, we get a null object, return default one
                If return_inner_ds.Tables("Asset_AA_Mlocs") Is Nothing Then
                    return_inner_ds = BelmemexDataset.GetAssetInnerAADataset()
                End If

            Case "0"

                'need to get the global aa settings, need a dataset with aa, but not asset 
                'used for groups too so need the right switch
                Dim aa_request_dataset As DataSet = BelmemexDataset.GetMultiDataSetForPDOCall("GetUserAAByTmpID")
                newRow = aa_request_dataset.Tables("GetUserAAByTmpID").NewRow()
                newRow("user_g_aa_id") = lc_aa_tmp_id
                aa_request_dataset.Tables("GetUserAAByTmpID").Rows.Add(newRow)


                lc_aa_dataset = pdo_object.GetUserAAByTmpID(aa_request_dataset)

                ' With no global template data, the asset's own settings are used instead and the
                ' user is told.
                If lc_aa_dataset Is Nothing Then
                    System.Windows.Forms.MessageBox.Show(MultiLang.Translate("No Global Data Available...Using Asset Warning Settings"), MultiLang.Translate("Alert Alarm Template"), MessageBoxButtons.OK, MessageBoxIcon.Information)

                    lc_aa_dataset = pdo_object.getAssetAA(assets_mdataset)
                    return_inner_ds = GetInnerDataSet(lc_aa_dataset, "data_value")

                    'Some data not sent, we get a null object, return default one
                    If return_inner_ds.Tables("Asset_AA_Mlocs") Is Nothing Then
                        return_inner_ds = BelmemexDataset.GetAssetInnerAADataset()
                    End If

                Else
                    return_inner_ds = GetInnerDataSet(lc_aa_dataset, "data_value")

                    'Some data not sent, we get a null object, return default one
                    If return_inner_ds.Tables("User_AA_Mlocs") Is Nothing Then
                        return_inner_ds = BelmemexDataset.GetUserInnerAADataset()
                    End If

                End If
        End Select

        Return return_inner_ds

    End Function

    Public Shared Function CalculatePoleNumber(ByVal NPFreq As Integer, ByVal NamePlateRPM As Single) As Integer

        'calculate the number of poles

        Try

            ' Pole count is 120 × frequency ÷ nameplate RPM, truncated. For example, 60 Hz at 1750
            ' RPM gives 7200 / 1750 = 4.11, so 4 poles.
            CalculatePoleNumber = Int(120 * NPFreq / NamePlateRPM)
            ' An odd count is raised to the next even one, since poles come in pairs. For example,
            ' 60 Hz at 1000 RPM gives 7.2, truncated to 7, then raised to 8.
            If CalculatePoleNumber Mod 2 = 1 Then CalculatePoleNumber += 1
            ' A count below two is held at 2. For example, 50 Hz at 3100 RPM gives 0.97, truncated
            ' to 0, then set to 2. A zero frequency also ends at 2.
            If CalculatePoleNumber < 2 Then CalculatePoleNumber = 2

        Catch

            ' A zero RPM makes the quotient infinite, and converting that to Integer throws, so -1
            ' comes back.
            CalculatePoleNumber = -1

        End Try

    End Function

    '************************************************************
    'Purpose:   Returns the display path of a segment
    'Inputs:    pdo_object, segment_site, segment_uuid
    'Outputs:   display path, empty on failure
    '************************************************************
    Public Shared Function GetPathForDisplay(ByRef pdo_object As Object, ByVal segment_site As String, ByVal segment_uuid As String) As String

        Try

            'get the display path properly
            Dim current_segements_dataset As DataSet = pdo_object.getBelmeMexSegmentParentsList(segment_site, segment_uuid)

            'get the site object
            Dim currentSite As DataSet = pdo_object.getSitesList(segment_site)
            ' The site's user_tag_ident is the root of the path. An unknown site code makes the
            ' indexer throw, and "" is returned.
            Dim path As String = currentSite.Tables("site").Select("site_code ='" + segment_site + "'")(0)("user_tag_ident")

            For Each sr As DataRow In current_segements_dataset.Tables("segment").Rows
                ' Virtual segments are left out of the displayed path.
                If sr("is_virtual") <> 1 Then
                    ' Under .NET Framework, Path.Combine throws on invalid path characters, so
                    ' such a tag makes the whole call return "". Segments are appended in row
                    ' order, so the path follows the order the back end lists them.
                    path = IO.Path.Combine(path, sr("user_tag_ident"))
                End If
            Next

            Return path

        Catch
            Return ""
        End Try

    End Function

    ''' <summary>
    ''' parent_name is an extra output. If an exception occurs before it is assigned, it keeps the
    ''' caller's value.
    ''' </summary>
    Public Overloads Shared Function GetDisplayPathForSegment(ByRef pdo_object As Object, ByVal segment_site As String, ByVal segment_uuid As String, Optional ByRef parent_name As String = "") As String
        'get the display path properly

        Try

            Dim current_segements_dataset As DataSet = pdo_object.getBelmeMexSegmentParentsList(segment_site, segment_uuid)

            'get the site object
            Dim currentSite As DataSet = pdo_object.getSitesList(segment_site)
            Dim path As String = currentSite.Tables("site").Select("site_code ='" + segment_site + "'")(0)("user_tag_ident")
            Dim count_of_interest As Integer = current_segements_dataset.Tables("segment").Rows.Count
            ' Runs over all entries but the last, so the path stops at the parent. For example,
            ' three entries use indexes 0 and 1.
            For row_index = 0 To count_of_interest - 2
                If current_segements_dataset.Tables("segment").Rows(row_index)("is_virtual") <> 1 Then

                    path = IO.Path.Combine(path, current_segements_dataset.Tables("segment").Rows(row_index)("user_tag_ident"))
                End If
            Next
            ' The parent name is the second-to-last entry, or the site tag when there are one or
            ' no entries.
            If (count_of_interest > 1) Then
                parent_name = current_segements_dataset.Tables("segment").Rows(count_of_interest - 2)("user_tag_ident")
            Else
                parent_name = currentSite.Tables("site").Select("site_code ='" + segment_site + "'")(0)("user_tag_ident")
            End If
            Return path

        Catch
            Return ""
        End Try

    End Function

    '************************************************************
    'Purpose:   This returns the display path for the segment passed as parameters. Note this will include the segments name when displayed.
    'Inputs:   pdo_object for back end call
    '          parent_segment_uuid
    '          parent_segment_site
    '          parent_name as an ByRef as we need to do this calculation anyway to get the path
    'Outputs:   Display path as a string
    '************************************************************
    Public Overloads Shared Function GetDisplayPathIncludingSegment(ByRef Pdo As Object, ByVal parent_segment_site As String, ByVal parent_segment_uuid As String, Optional ByRef parent_name As String = "") As String
        'get the display path properly

        Try

            Dim current_segements_dataset As DataSet = Pdo.getBelmeMexSegmentParentsList(parent_segment_site, parent_segment_uuid)

            'get the site object
            Dim currentSite As DataSet = Pdo.getSitesList(parent_segment_site)
            Dim path As String = currentSite.Tables("site").Select("site_code ='" + parent_segment_site + "'")(0)("user_tag_ident")

            For Each sr As DataRow In current_segements_dataset.Tables("segment").Rows
                If sr("is_virtual") <> 1 Then
                    ' The separator is appended directly rather than through Path.Combine, so tag
                    ' characters are not checked here. The last segment is included in the path.
                    path &= IO.Path.DirectorySeparatorChar & sr("user_tag_ident")
                End If
            Next

            Dim rowCount As Integer = current_segements_dataset.Tables("segment").Rows.Count
            If rowCount > 0 Then
                ' The parent name is the last entry itself unless it is virtual, in which case the
                ' site tag is used.
                If current_segements_dataset.Tables("segment").Rows(rowCount - 1)("is_virtual") <> 1 Then
                    parent_name = current_segements_dataset.Tables("segment").Rows(rowCount - 1)("user_tag_ident")
                Else
                    parent_name = currentSite.Tables("site").Select("site_code ='" + parent_segment_site + "'")(0)("user_tag_ident")
                End If
            Else
                ' With no segment entries, the site tag serves as both path and parent name.
                parent_name = currentSite.Tables("site").Select("site_code ='" + parent_segment_site + "'")(0)("user_tag_ident")
            End If

            Return path

        Catch
            Return ""
        End Try

    End Function


End Class
