Imports System.Threading
Imports System.Windows.Forms

Partial Public Class clsDBUpdate

    Partial Friend NotInheritable Class v
        Public dz As DataSet
        Public ea As Double
        Public eb As Integer
        Public ec As Integer
        Public ed As String
        Public ee As String
        Public ef As clsDBUpdate

        ''' <summary>
        ''' Per-row body for a parallel loop: runs the catch-up steps for one asset row in a
        ''' fixed order and yields to the UI message loop between steps. When a stop is
        ''' requested, it returns before eb is incremented.
        ''' </summary>
        Friend Sub eg(ByVal assetRow As DataRow, ByVal state As ParallelLoopState)
            ' Select returns the rows of table 0 whose as_type_code matches. Indexing (0)
            ' throws if the asset's type code has no row there. The resulting type id is only
            ' used by the tsNum and pretest-notes steps.
            Dim type_id As String = CStr(dz.Tables(0).Select("as_type_code='" & assetRow("as_type_code").ToString() & "'")(0)("belmemex_as_type_id"))
            ' eb is read before this row's own increment, so the count shown excludes the
            ' current row. With eb = 1 and ec = 3, this gives 33.33. If ec is 0, the division
            ' yields Infinity or NaN rather than throwing.
            Dim doneCount As Integer = eb
            Dim progress As Double = Math.Round(doneCount / ec * 100, 2, MidpointRounding.AwayFromZero)
            ea = progress
            ef.updateDetailStatusLabel("Updating Asset References (" & CStr(doneCount) & " of " & CStr(ec) & ") Progress : " & CStr(progress) & " % Complete")
            ef.driveMeasLocationCatchupOnAsset(assetRow("asset_org_site").ToString(), assetRow("UUID").ToString(), assetRow("as_type_code").ToString(), dz, ed, ee)
            Application.DoEvents()
            ef.measLocationCatchupOnAsset(assetRow("asset_org_site").ToString(), assetRow("UUID").ToString(), assetRow("as_type_code").ToString(), dz, ed, ee)
            Application.DoEvents()
            ef.tsTestLocationCatchupOnAsset(assetRow("asset_org_site").ToString(), assetRow("UUID").ToString(), assetRow("as_type_code").ToString(), dz, ee, ed)
            Application.DoEvents()
            ef.probeCatchupOnAsset(assetRow("asset_org_site").ToString(), assetRow("UUID").ToString(), assetRow("as_type_code").ToString(), dz, ed, ee)
            Application.DoEvents()
            ef.tsNumCatchupOnAsset(assetRow("asset_org_site").ToString(), assetRow("UUID").ToString(), type_id, ed, ee)
            Application.DoEvents()
            ef.pretestNotesCatchupOnAsset(assetRow("asset_org_site").ToString(), assetRow("UUID").ToString(), type_id, ed)
            Application.DoEvents()
            ef.updateAssetDriveAlertAlarm(assetRow("UUID").ToString(), assetRow("as_type_code").ToString(), ed)
            Application.DoEvents()
            ef.copyAndDeleteAssetDriveTests(assetRow("uuid").ToString(), ed)
            If ef.IsNetworkMode Or ef.IsUtilityMode Then
                If ef.checkIfParentWantsToStopProcess() Then
                    ' Stop prevents new iterations from starting, but iterations already
                    ' running on other threads still finish.
                    ef._runningProcess = False
                    state.Stop()
                    Return
                End If
            End If
            ' Iterations can run concurrently, so the shared counter is incremented
            ' atomically.
            Interlocked.Increment(eb)
            Application.DoEvents()
        End Sub
    End Class

    Public Enum updatedb_app_mode
        network = 0
        mcegold = 1
        utility = 2
    End Enum

End Class
