Imports System.Threading
Imports System.Windows.Forms

Partial Public Class clsDBUpdate

    Partial Friend NotInheritable Class AssetCatchupLoop
        Public sections_dataset As DataSet
        Public progress As Double
        Public asset_counter As Integer
        Public total_assets As Integer
        Public log_string As String
        Public gmt_last_updated As String
        Public db_update As clsDBUpdate

        ''' <summary>
        ''' Per-row body for a parallel loop: runs the catch-up steps for one asset row in a
        ''' fixed order and yields to the UI message loop between steps. When a stop is
        ''' requested, it returns before asset_counter is incremented.
        ''' </summary>
        Friend Sub runAssetCatchup(ByVal assetRow As DataRow, ByVal state As ParallelLoopState)
            ' Select returns the rows of table 0 whose as_type_code matches. Indexing (0)
            ' throws if the asset's type code has no row there. The resulting type id is only
            ' used by the tsNum and pretest-notes steps.
            Dim type_id As String = CStr(sections_dataset.Tables(0).Select("as_type_code='" & assetRow("as_type_code").ToString() & "'")(0)("belmemex_as_type_id"))
            ' asset_counter is read before this row's own increment, so the count shown excludes
            ' the current row. With asset_counter = 1 and total_assets = 3, this gives 33.33. If
            ' total_assets is 0, the division yields Infinity or NaN rather than throwing.
            Dim done_count As Integer = asset_counter
            Dim row_progress As Double = Math.Round(done_count / total_assets * 100, 2, MidpointRounding.AwayFromZero)
            progress = row_progress
            db_update.updateDetailStatusLabel("Updating Asset References (" & CStr(done_count) & " of " & CStr(total_assets) & ") Progress : " & CStr(row_progress) & " % Complete")
            db_update.driveMeasLocationCatchupOnAsset(assetRow("asset_org_site").ToString(), assetRow("UUID").ToString(), assetRow("as_type_code").ToString(), sections_dataset, log_string, gmt_last_updated)
            Application.DoEvents()
            db_update.measLocationCatchupOnAsset(assetRow("asset_org_site").ToString(), assetRow("UUID").ToString(), assetRow("as_type_code").ToString(), sections_dataset, log_string, gmt_last_updated)
            Application.DoEvents()
            db_update.tsTestLocationCatchupOnAsset(assetRow("asset_org_site").ToString(), assetRow("UUID").ToString(), assetRow("as_type_code").ToString(), sections_dataset, gmt_last_updated, log_string)
            Application.DoEvents()
            db_update.probeCatchupOnAsset(assetRow("asset_org_site").ToString(), assetRow("UUID").ToString(), assetRow("as_type_code").ToString(), sections_dataset, log_string, gmt_last_updated)
            Application.DoEvents()
            db_update.tsNumCatchupOnAsset(assetRow("asset_org_site").ToString(), assetRow("UUID").ToString(), type_id, log_string, gmt_last_updated)
            Application.DoEvents()
            db_update.pretestNotesCatchupOnAsset(assetRow("asset_org_site").ToString(), assetRow("UUID").ToString(), type_id, log_string)
            Application.DoEvents()
            db_update.updateAssetDriveAlertAlarm(assetRow("UUID").ToString(), assetRow("as_type_code").ToString(), log_string)
            Application.DoEvents()
            db_update.copyAndDeleteAssetDriveTests(assetRow("uuid").ToString(), log_string)
            If db_update.IsNetworkMode Or db_update.IsUtilityMode Then
                If db_update.checkIfParentWantsToStopProcess() Then
                    ' Stop prevents new iterations from starting, but iterations already
                    ' running on other threads still finish.
                    db_update._runningProcess = False
                    state.Stop()
                    Return
                End If
            End If
            ' Iterations can run concurrently, so the shared counter is incremented
            ' atomically.
            Interlocked.Increment(asset_counter)
            Application.DoEvents()
        End Sub
    End Class

    Public Enum updatedb_app_mode
        network = 0
        mcegold = 1
        utility = 2
    End Enum

End Class
