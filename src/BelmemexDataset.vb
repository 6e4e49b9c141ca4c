' Extends DataSet with GetXml overloads that build XML through General.getTableXML, getRowXML and
' getColumnXML. It also has shared factories that return empty DataSets with fixed, nullable
' schemas for alarm batch data, multi-selection, multi-asset, watch list, per-PDO-call and inner
' AA records. ConvertDatasetToArray splits a dataset's first table into fixed-size chunks. Most
' methods swallow exceptions. The XML overloads then return Nothing, and the factories return
' whatever schema was built before the failure.
Option Explicit On
Option Strict On

Imports System.Data
Imports System.Text

Public Class BelmemexDataset : Inherits DataSet
    Public Sub New()
        MyBase.New()
    End Sub

    Public Sub New(ByVal datasetname As String)
        MyBase.New(datasetname)
    End Sub

    'replaces the base GetXml
    Overloads Function GetXml() As String
        ' Wraps every table's XML in one element named after DataSetName, with a line break after
        ' the opening and the closing tags. Any exception throws away the partial text and returns
        ' Nothing.
        Try
            Dim sb As New StringBuilder
            sb.Append("<" & DataSetName & ">" & vbCrLf)
            For Each item As DataTable In Tables
                sb.Append(General.getTableXML(item, False))
            Next
            sb.Append("</" & DataSetName & ">" & vbCrLf)
            Return sb.ToString
        Catch exp As Exception

        End Try
        Return Nothing
    End Function

    Overloads Function GetXml(ByVal tablename As String) As String

        ' Unlike the other overloads there is no Try here, so any exception reaches the caller.
        ' Tables(tablename) is matched by name and yields Nothing when no table has that name, and
        ' that Nothing is passed on unchecked.
        Return util.General.getTableXML(Me.Tables(tablename), False)
    End Function

    Overloads Function GetXml(ByVal tablename As String, ByVal rowindex As Integer) As String
        Try
            ' An out-of-range rowindex or an unknown table name throws, and the empty Catch turns
            ' either case into a Nothing result.
            Return util.General.getRowXML(Me.Tables(tablename).Rows(rowindex))
        Catch exp As Exception

        End Try
        Return Nothing
    End Function

    Overloads Function GetXml(ByVal tablename As String, ByVal columnname As String) As String
        Try
            ' Columns(columnname) yields Nothing for an unknown column, and that value is passed
            ' on unchecked. An unknown table throws here and the method returns Nothing.
            Return util.General.getColumnXML(Me.Tables(tablename).Columns(columnname))
        Catch exp As Exception

        End Try
        Return Nothing
    End Function


    ''' <summary>
    ''' Every column is a String, even numeric-looking ones such as severity_rank and Precision. The
    ''' table is created as AABatchData but looked up as aabatchdata, which works because
    ''' DataTableCollection name lookup ignores case when only one table matches.
    ''' </summary>
    Public Shared Function GetAlarmDataset() As DataSet
        Dim dsAlertAlarm As New DataSet("dsAlertAlarm")
        Try
            dsAlertAlarm.Tables.Add("AABatchData")
            dsAlertAlarm.Tables("aabatchdata").Columns.Add("asset_org_site", GetType(String))
            dsAlertAlarm.Tables("aabatchdata").Columns.Add("asset_id", GetType(String))
            dsAlertAlarm.Tables("aabatchdata").Columns.Add("asset_UUID", GetType(String))

            ' Columns.Add returns the new DataColumn, so the chained DefaultValue is set on that
            ' column and filled into rows made with NewRow when no value is given.
            dsAlertAlarm.Tables("aabatchdata").Columns.Add("belmemex_mloc_id", GetType(String)).DefaultValue = "0"
            dsAlertAlarm.Tables("aabatchdata").Columns.Add("belmemex_mloc_type_id", GetType(String))
            dsAlertAlarm.Tables("aabatchdata").Columns.Add("belmemex_mloc_base_type_id", GetType(String))
            dsAlertAlarm.Tables("aabatchdata").Columns.Add("data_value", GetType(String))
            dsAlertAlarm.Tables("aabatchdata").Columns.Add("data_status", GetType(String)).DefaultValue = "0"
            dsAlertAlarm.Tables("aabatchdata").Columns.Add("severity_rank", GetType(String)).DefaultValue = "0"
            dsAlertAlarm.Tables("aabatchdata").Columns.Add("display_color", GetType(String)).DefaultValue = "255,255,255"
            dsAlertAlarm.Tables("aabatchdata").Columns.Add("display_label", GetType(String)).DefaultValue = "0"
            dsAlertAlarm.Tables("aabatchdata").Columns.Add("baseline_value", GetType(String))
            dsAlertAlarm.Tables("aabatchdata").Columns.Add("baseline_status", GetType(String)).DefaultValue = "0"
            dsAlertAlarm.Tables("aabatchdata").Columns.Add("baseline_severity_rank", GetType(String)).DefaultValue = "0"
            dsAlertAlarm.Tables("aabatchdata").Columns.Add("baseline_display_color", GetType(String)).DefaultValue = "255,255,255"
            dsAlertAlarm.Tables("aabatchdata").Columns.Add("baseline_display_label", GetType(String))
            dsAlertAlarm.Tables("aabatchdata").Columns.Add("Precision", GetType(String)).DefaultValue = "2"

            dsAlertAlarm.Tables("aabatchdata").Columns.Add("belmemex_eu_name", GetType(String))
            dsAlertAlarm.Tables("aabatchdata").Columns.Add("belmemex_ml_name", GetType(String)).DefaultValue = "0"
            dsAlertAlarm.Tables("aabatchdata").Columns.Add("belmemex_mloc_type_code", GetType(String))
            dsAlertAlarm.Tables("aabatchdata").Columns.Add("belmemex_as_sect_id", GetType(String)).DefaultValue = "0"
            dsAlertAlarm.Tables("aabatchdata").Columns.Add("test_type_id", GetType(String)).DefaultValue = "0"
            dsAlertAlarm.Tables("aabatchdata").Columns.Add("belmemex_tech_type_id", GetType(String)).DefaultValue = "0"
            dsAlertAlarm.Tables("aabatchdata").Columns.Add("gmt_event", GetType(String))
            dsAlertAlarm.Tables("aabatchdata").Columns.Add("display_gmt_event", GetType(String))
            dsAlertAlarm.Tables("aabatchdata").Columns.Add("meas_loc_UUID", GetType(String))
            dsAlertAlarm.Tables("aabatchdata").Columns.Add("eu_db_site", GetType(String))
            dsAlertAlarm.Tables("aabatchdata").Columns.Add("eu_db_id", GetType(String))
            dsAlertAlarm.Tables("aabatchdata").Columns.Add("eu_type_code", GetType(String))
            dsAlertAlarm.Tables("aabatchdata").Columns.Add("tech_class_name", GetType(String))

            Dim col As DataColumn
            ' New DataColumns already allow DBNull by default, so this loop makes that explicit
            ' for every column just added.
            For Each col In dsAlertAlarm.Tables("AABatchData").Columns
                col.AllowDBNull = True
            Next

        Catch ex As Exception

        End Try
        ' If a step above threw, the dataset is still returned, holding only the tables and
        ' columns added before the failure.
        Return dsAlertAlarm

    End Function


    ''' <summary>
    ''' Builds one table named item inside UIMultiSelectionDataSet. Callers must use that exact
    ''' table name, which GetWatchListDataset also uses in its own dataset.
    ''' </summary>
    Public Shared Function GetMultiSelectDataset() As DataSet
        Dim dsMultiSelection As New DataSet("UIMultiSelectionDataSet")
        Try

            dsMultiSelection.Tables.Add("item")
            dsMultiSelection.Tables("item").Columns.Add("asset_org_site", GetType(String))
            dsMultiSelection.Tables("item").Columns.Add("asset_id", GetType(String))
            dsMultiSelection.Tables("item").Columns.Add("asset_UUID", GetType(String))
            dsMultiSelection.Tables("item").Columns.Add("as_db_site", GetType(String))
            dsMultiSelection.Tables("item").Columns.Add("as_db_id", GetType(String))
            dsMultiSelection.Tables("item").Columns.Add("as_type_code", GetType(String))

            dsMultiSelection.Tables("item").Columns.Add("name", GetType(String))
            dsMultiSelection.Tables("item").Columns.Add("circuit", GetType(String))
            dsMultiSelection.Tables("item").Columns.Add("lc_user_as_tag", GetType(String))
            dsMultiSelection.Tables("item").Columns.Add("lc_health_level_id", GetType(String))
            dsMultiSelection.Tables("item").Columns.Add("belmemex_health_name", GetType(String))
            dsMultiSelection.Tables("item").Columns.Add("lc_color_code", GetType(String))
            dsMultiSelection.Tables("item").Columns.Add("asset_segmentsite", GetType(String))
            dsMultiSelection.Tables("item").Columns.Add("asset_segment_uuid", GetType(String))
            dsMultiSelection.Tables("item").Columns.Add("lc_aa_tmp_id", GetType(String))
            dsMultiSelection.Tables("item").Columns.Add("lc_aa_local_as", GetType(String))
            dsMultiSelection.Tables("item").Columns.Add("belmemex_as_type_id", GetType(String))
            dsMultiSelection.Tables("item").Columns.Add("lc_model_created", GetType(String))

            Dim col As DataColumn
            For Each col In dsMultiSelection.Tables("item").Columns
                col.AllowDBNull = True
            Next

        Catch ex As Exception

        End Try
        Return dsMultiSelection

    End Function

    ''' <summary>
    ''' The single table has the same name as its dataset, and it has only the six asset identity
    ''' columns that start the other asset schemas.
    ''' </summary>
    Public Shared Function GetMultiAssetDataset() As DataSet
        Dim dsMultiAsset As New DataSet("MultiAssetDataset")
        Try

            dsMultiAsset.Tables.Add("MultiAssetDataset")
            dsMultiAsset.Tables("MultiAssetDataset").Columns.Add("asset_org_site", GetType(String))
            dsMultiAsset.Tables("MultiAssetDataset").Columns.Add("asset_id", GetType(String))
            dsMultiAsset.Tables("MultiAssetDataset").Columns.Add("asset_UUID", GetType(String))
            dsMultiAsset.Tables("MultiAssetDataset").Columns.Add("as_db_site", GetType(String))
            dsMultiAsset.Tables("MultiAssetDataset").Columns.Add("as_db_id", GetType(String))
            dsMultiAsset.Tables("MultiAssetDataset").Columns.Add("as_type_code", GetType(String))

            Dim col As DataColumn
            For Each col In dsMultiAsset.Tables("MultiAssetDataset").Columns
                col.AllowDBNull = True
            Next

        Catch ex As Exception

        End Try
        Return dsMultiAsset

    End Function

    ''' <summary>
    ''' ordering_seq is a String column, so any sort on it compares text, where "10" comes before
    ''' "9".
    ''' </summary>
    Public Shared Function GetWatchListDataset() As DataSet
        Dim dsWatchList As New DataSet("WatchListDataSet")
        Try

            dsWatchList.Tables.Add("item")
            dsWatchList.Tables("item").Columns.Add("asset_org_site", GetType(String))
            dsWatchList.Tables("item").Columns.Add("asset_id", GetType(String))
            dsWatchList.Tables("item").Columns.Add("asset_UUID", GetType(String))
            dsWatchList.Tables("item").Columns.Add("as_db_site", GetType(String))
            dsWatchList.Tables("item").Columns.Add("as_db_id", GetType(String))
            dsWatchList.Tables("item").Columns.Add("as_type_code", GetType(String))
            dsWatchList.Tables("item").Columns.Add("name", GetType(String))

            dsWatchList.Tables("item").Columns.Add("lc_health_level_id", GetType(String))
            dsWatchList.Tables("item").Columns.Add("belmemex_health_name", GetType(String))
            dsWatchList.Tables("item").Columns.Add("lc_color_code", GetType(String))
            dsWatchList.Tables("item").Columns.Add("asset_segmentsite", GetType(String))
            dsWatchList.Tables("item").Columns.Add("asset_segment_uuid", GetType(String))
            dsWatchList.Tables("item").Columns.Add("lc_aa_tmp_id", GetType(String))
            dsWatchList.Tables("item").Columns.Add("lc_aa_local_as", GetType(String))
            dsWatchList.Tables("item").Columns.Add("belmemex_as_type_name", GetType(String))
            dsWatchList.Tables("item").Columns.Add("ordering_seq", GetType(String))
            dsWatchList.Tables("item").Columns.Add("asset_available", GetType(String))
            dsWatchList.Tables("item").Columns.Add("lc_model_created", GetType(String))

            Dim col As DataColumn
            For Each col In dsWatchList.Tables("item").Columns
                col.AllowDBNull = True
            Next

        Catch ex As Exception

        End Try
        Return dsWatchList

    End Function

    ''' <summary>
    ''' Both the dataset and its only table are named after PDOCall. The Select compares lowercased
    ''' names, so any casing of GetUserAAByTmpID gets the user_g_aa_id column. Any other name yields
    ''' a table with no columns.
    ''' </summary>
    Public Shared Function GetMultiDataSetForPDOCall(ByVal PDOCall As String) As DataSet
        Dim dsMutiForPDOCall As New DataSet(PDOCall)
        Try

            dsMutiForPDOCall.Tables.Add(PDOCall)
            Select Case PDOCall.ToLower
                Case "GetUserAAByTmpID".ToLower
                    'not enough columns available from this PDO so it is used as master table
                    dsMutiForPDOCall.Tables(PDOCall).Columns.Add("user_g_aa_id", GetType(String))

            End Select

            Dim col As DataColumn
            For Each col In dsMutiForPDOCall.Tables(PDOCall).Columns
                col.AllowDBNull = True
            Next

        Catch ex As Exception

        End Try
        Return dsMutiForPDOCall

    End Function

    ''' <summary>
    ''' Splits the rows of the first table into datasets of at most max rows, each with the same
    ''' schema. For example, 120 rows with max 50 give three datasets holding rows 0–49, 50–99 and
    ''' 100–119. Tables after the first are cloned as schema only, with no rows.
    ''' </summary>
    Public Shared Function ConvertDatasetToArray(ByVal ds As DataSet, Optional ByVal max As Integer = 50) As DataSet()
        Dim TotalRows As Integer
        Try
            TotalRows = ds.Tables(0).Rows.Count
            ' The / operator divides as Double, so Floor(120 / 50) = 2, and the nonzero remainder
            ' of 20 then raises the count to 3. A max of 0 makes CInt overflow, which ends in the
            ' Catch.
            Dim dsCount As Integer = CInt(Math.Floor(TotalRows / max))
            If (TotalRows Mod max) > 0 Then
                dsCount += 1
            End If

            ' With zero rows dsCount is 0, so dsa(-1) is an empty array, the loop is skipped and
            ' an empty array is returned.
            Dim dsa(dsCount - 1) As DataSet
            For dsIndex As Integer = 0 To dsCount - 1
                Dim lastRowIndex As Integer = dsIndex * max
                ' Clone copies the schema of all tables without rows, and ImportRow then brings
                ' each row across with its values and row state.
                Dim tmpDS As DataSet = ds.Clone
                For rowIndex As Integer = 0 To max - 1

                    ' The guard stops the last chunk at TotalRows, so a short final chunk does not
                    ' index past the end.
                    If (rowIndex + lastRowIndex) < TotalRows Then
                        tmpDS.Tables(0).ImportRow(ds.Tables(0).Rows(rowIndex + lastRowIndex))
                    End If
                Next

                ' Each array slot gets its own Copy of the chunk.
                dsa(dsIndex) = tmpDS.Copy

            Next

            Return dsa
        Catch
            ' Any failure, such as a dataset without tables, returns a one-element array holding a
            ' full copy of the input. If ds is Nothing, Copy throws here instead, and that
            ' exception reaches the caller.
            Dim dsa(0) As DataSet
            dsa(0) = ds.Copy
            Return dsa
        End Try

    End Function

    ''' <summary>
    ''' Columns added by name only are of type String. The schema matches GetUserInnerAADataset
    ''' column for column, and only the dataset and table names differ.
    ''' </summary>
    Public Shared Function GetAssetInnerAADataset() As DataSet
        Dim ds As New DataSet("AssetInnerAADataset")
        Try
            ds.Tables.Add("Asset_AA_Mlocs")
            ds.Tables(0).Columns.Add("belmemex_mloc_id")
            ds.Tables(0).Columns.Add("calc_type_id")
            ds.Tables(0).Columns.Add("severity_rank_id")
            ds.Tables(0).Columns.Add("belmemex_as_sect_id")
            ds.Tables(0).Columns.Add("value")
            ds.Tables(0).Columns.Add("rstat_type_code")

        Catch ex As Exception

        End Try
        Return ds
    End Function

    ''' <summary>
    ''' Columns are addressed through Tables(0), so this relies on User_AA_Mlocs being the only
    ''' table. The columns keep the default AllowDBNull of True without a loop.
    ''' </summary>
    Public Shared Function GetUserInnerAADataset() As DataSet
        Dim ds As New DataSet("UserInnerAADataset")
        Try
            ds.Tables.Add("User_AA_Mlocs")
            ds.Tables(0).Columns.Add("belmemex_mloc_id")
            ds.Tables(0).Columns.Add("calc_type_id")
            ds.Tables(0).Columns.Add("severity_rank_id")
            ds.Tables(0).Columns.Add("belmemex_as_sect_id")
            ds.Tables(0).Columns.Add("value")
            ds.Tables(0).Columns.Add("rstat_type_code")

        Catch ex As Exception

        End Try
        Return ds
    End Function
End Class
