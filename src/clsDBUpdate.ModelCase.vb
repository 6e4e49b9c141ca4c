' Copies seed rows into per-model target tables. For every model that getModelList returns for a
' site, and for every interface name paired by index with a template table, it builds a source
' query and adjusts some values in the fetched rows. It then maps the source columns onto a copy
' of the template table and inserts the rows. Progress goes to an optional label, and in network
' or utility mode a stop request is checked repeatedly. Two small helpers forward status text to
' the parent form and write the database version into db_info inside a transaction.
Imports System.Data.SqlClient
Imports FarPoint.Win.Spread
Imports belmemex.util.clsModel
Imports belmemex.util.clsUnit
Imports System.Math
Imports Microsoft.SqlServer.Management.Smo
Imports System.Text.RegularExpressions
Imports Microsoft.Web.Services3
Imports System.ServiceModel
Imports Newtonsoft.Json.Linq
Imports belmemex.util.clsWorkOrder
Imports belmemex.util.clsAsset
Imports belmemex.util.clsAlarmView
Imports belmemex.util.clsAlarmType
Imports belmemex.util.clsImport
Imports belmemex.util.clsProcessMeas
Imports System.Linq
Imports Microsoft.SqlServer.Log
Imports belmemex.util.clsReports
Imports Microsoft.VisualBasic.ApplicationServices

Partial Public Class clsDBUpdate

#Region "Private Members"
#End Region

#Region "SEED Data"


    ''' <summary>
    ''' interface_name and db_table_to_edit are parallel arrays: entry i of each describes one
    ''' sequence step, and db_table_to_edit(i) must name a table in _specialCaseTemplates. Returns
    ''' True when there is no model list or it has no rows. Returns False when a stop is requested,
    ''' because result is only set from success at the end. Also returns False if any insert fails
    ''' or an exception occurs.
    ''' </summary>
    Public Function runModelByModelCase(ByVal interface_name() As String, ByVal db_table_to_edit() As String, ByVal model_db_site As String, Optional ByRef status_label As Label = Nothing, Optional ByVal site_status As String = "") As Boolean
        Dim result As Boolean = False

        Dim model_dataset As DataSet
        Dim navedb_DataSet As New DataSet
        Dim unit_data_points As New DataSet
        Dim navigated_datatable_client As DataTable

        Dim navigate_row As DataRow
        Dim structureRow As DataRow

        Dim matchs As String

        Dim success As Boolean = True
        Dim counter As Integer = 1

        Try

            ' A Nothing dataset counts as nothing to do, so the method returns True rather than
            ' failing.
            model_dataset = getModelList(model_db_site)

            If model_dataset Is Nothing Then
                result = True
                Return result
            End If
            ' Only the first table of the model list is used, and the code assumes it exists.
            Dim num_rows_model As Integer = model_dataset.Tables(0).Rows.Count
            'do we have rows 
            If num_rows_model = 0 Then
                If Not status_label Is Nothing Then
                    status_label.Text = "NO MODELS"
                    Application.DoEvents()
                End If
                result = True
                Return result
            End If

            '----================----

            For Each structureRow In model_dataset.Tables(0).Rows
                'Lets run though each point in the group 
                '============================================
                'Runs the commands to move data from one table to another for the selected model_id
                '==================================================================================

                Dim i As Integer

                ' On a stop request _runningProcess is cleared and the still-False result is
                ' returned. Rows already inserted for earlier models are not undone.
                If IsNetworkMode Or IsUtilityMode Then
                    If checkIfParentWantsToStopProcess() Then
                        _runningProcess = False
                        Return result
                    End If
                End If

                For i = 0 To interface_name.Length - 1

                    If IsNetworkMode Or IsUtilityMode Then
                        If checkIfParentWantsToStopProcess() Then
                            _runningProcess = False
                            Return result
                        End If
                    End If

                    ' A fresh empty copy of the template is taken at each step, so the rows built
                    ' here always have the target table's columns, whatever the source query
                    ' returns.
                    navedb_DataSet = General.copyTableToNewDataset(_specialCaseTemplates.Tables(db_table_to_edit(i)), "NewDataSet")

                    ' The percentage is per model, not per step. With 12 models and counter 3,
                    ' 3/12 = 0.25 gives 25 for every step of that model.
                    Dim percent_complete As Integer = CInt((CDbl(counter / num_rows_model) * 100))
                    If Not status_label Is Nothing Then
                        status_label.Text = "Updating " & site_status & " Model (" & counter.ToString("N0") & " of " & num_rows_model.ToString("N0") & ")  ; Sequence[" & (i + 1).ToString("N0") & " of " & interface_name.Length.ToString("N0") & "] ; Progress : " & percent_complete & " % Complete"
                        Application.DoEvents()
                    End If
                    Dim set_ref As New DataSet
                    Dim sql_cmd As String
                    ' Declared inside the step loop, so it starts at -1 on every sequence step.
                    Dim belmemex_as_sect_type_id_prev As Integer = -1

                    '///########get the belmemex_as_sect_id of the model record
                    sql_cmd = " select ref_BelmeMex_as_sect_type.belmemex_as_sect_id,ref_BelmeMex_as_sect_type.belmemex_as_type_id " & _
        " from model " & _
        " left join ref_BelmeMex_asset_type on ref_BelmeMex_asset_type.as_type_code= model.as_type_code " & _
        " left join ref_BelmeMex_as_sect_type on ref_BelmeMex_as_sect_type.belmemex_as_type_id=ref_BelmeMex_asset_type.belmemex_as_type_id " & _
        " where model_db_site='" & Convert.ToString(structureRow("model_db_site")).Replace("'", "''") & "' and model_id='" & Convert.ToString(structureRow("model_id")).Replace("'", "''") & "'"

                    ' Row 0 of this result is read by both special cases below, so the model must
                    ' match at least one row.
                    set_ref = ExecuteSelectQuery(sql_cmd, "", "")

                    Select Case interface_name(i)
                        ' Finds nameplate numeric props for the asset type that the model does not
                        ' yet have. If any exist, the source becomes the model's an_type_code 123
                        ' rows plus temp columns for site, id '0' and type code '16'. If none
                        ' exist, sql_cmd keeps the props query, and the shared query below reruns
                        ' it and gets no rows.
                        Case "model_nameplate_speed_catch_up_012"
                            'NOTE ABOUT conditional 297 and NPS
                            'based on setting NPSP1-NPSP27 there is a condtional that needs to be set based on the model_num_data record 297 before copy the record
                            'need to look at the ref_BelmeMex_asset_NP_num_props and if any of the speed(npsp1-nspsp27) then set and increment the cond point eg 201,202,203....
                            'else if npsp1... is in table ref_BelmeMex_as_nameplate_prop then increment the 297 record value 

                            If belmemex_as_sect_type_id_prev <> set_ref.Tables(0).Rows(0).Item("belmemex_as_type_id") Then

                                belmemex_as_sect_type_id_prev = CInt(set_ref.Tables(0).Rows(0).Item("belmemex_as_type_id"))
                                sql_cmd = "select * from ref_BelmeMex_asset_NP_num_props where belmemex_as_type_id=" & set_ref.Tables(0).Rows(0).Item("belmemex_as_type_id") & " and an_type_code not in " & _
                            "(select an_type_code from model_num_data where model_id='" & Convert.ToString(structureRow("model_id")).Replace("'", "''") & "')"

                                unit_data_points = ExecuteSelectQuery(sql_cmd, "ref_BelmeMex_asset_NP_num_props", "")
                                If unit_data_points.Tables(0).Rows.Count > 0 Then
                                    'select points
                                    sql_cmd = "select *,'" & Convert.ToString(_BELMEMEX_SITE).Replace("'", "''") & "' as 'an_db_site_temp', '0' as 'an_db_id_temp', '16' as 'an_type_code_nps' " & _
                                    " from model_num_data where model_id='" & Convert.ToString(structureRow("model_id")).Replace("'", "''") & "' and an_type_code='123'"
                                End If

                            End If
                            'DBUpdate SQL for Catch up
                            'cond points with the current asset
                        Case "ts_user_global_num_data_catch_up_012"

                            ' Takes the global numeric data for the asset type, skipping ts_id
                            ' values already held under this model's lc_ts_tmp_id. Each row is
                            ' tagged with that id as user_g_ts_id.
                            sql_cmd = "select *, '" & Convert.ToString(structureRow("lc_ts_tmp_id")).Replace("'", "''") & "' as 'user_g_ts_id' from ts_belmemex_global_num_data " & _
                            "where belmemex_g_ts_id=" & set_ref.Tables(0).Rows(0).Item("belmemex_as_type_id") & " and ts_id not in " & _
                            "(select ts_id from ts_user_global_num_data where user_g_ts_id='" & Convert.ToString(structureRow("lc_ts_tmp_id")).Replace("'", "''") & "')"
                        ' For any other interface name, sql_cmd still holds the model/section
                        ' lookup, so that query feeds the copy.
                        Case Else
                    End Select

                    ' One shared query run for every case; its first table is the source for the
                    ' column mapping below.
                    unit_data_points = ExecuteSelectQuery(sql_cmd, "", "")
                    navigated_datatable_client = unit_data_points.Tables(0)



                    'set the default value for the mode condp points for the ts_user_num_global
                    Select Case interface_name(i)
                        Case "ts_user_global_num_data_catch_up_012"
                            ' Defaults for this step: ts_id 800 to 805 get data_value 0 and 806 to
                            ' 811 get 100, overriding what the source returned.
                            Dim ConCatON As String = " ts_id='800' or ts_id='801' or ts_id='802' or ts_id='803' or ts_id='804' or ts_id='805' "
                            Dim ConCatOFF As String = " ts_id='806' or ts_id='807' or ts_id='808' or ts_id='809' or ts_id='810' or ts_id='811' "
                            Dim tempresult As DataRow() = navigated_datatable_client.Select(ConCatON)
                            Dim j As Integer
                            For j = 0 To tempresult.Length - 1
                                tempresult(j)("data_value") = 0
                            Next
                            tempresult = navigated_datatable_client.Select(ConCatOFF)
                            For j = 0 To tempresult.Length - 1
                                tempresult(j)("data_value") = 100
                            Next

                            Dim unitData As New DataSet
                            ' If the model's an_type_code 98 value is above 1000 (for example
                            ' 1500), every Phase Configuration point of the section is set to 2.
                            ' With 1000 or less, or no such row, the values stay as fetched.
                            sql_cmd = "SELECT data_value FROM model_num_data WHERE  model_id = '" & Convert.ToString(structureRow("model_id")).Replace("'", "''") & "' and an_type_code=98"
                            unitData = ExecuteSelectQuery(sql_cmd, "model_num_data", "")
                            If unitData.Tables(0).Rows.Count > 0 Then
                                If unitData.Tables(0).Rows(0).Item(0) > 1000 Then
                                    Dim phase As New DataSet
                                    sql_cmd = "SELECT DISTINCT ref_BelmeMex_ts_setup.ts_id " & _
                                            "FROM ref_BelmeMex_ts_setup INNER JOIN ref_BelmeMex_ts_nc_type ON ref_BelmeMex_ts_setup.ts_nc_id = ref_BelmeMex_ts_nc_type.ts_nc_id " & _
                                            "WHERE ref_BelmeMex_ts_nc_type.ts_point_name=N'Phase Configuration' and belmemex_as_sect_id=" & set_ref.Tables(0).Rows(0).Item("belmemex_as_sect_id")
                                    phase = ExecuteSelectQuery(sql_cmd, "", "")
                                    For j = 0 To phase.Tables(0).Rows.Count - 1
                                        tempresult = navigated_datatable_client.Select("ts_id=" & phase.Tables(0).Rows(j).Item("ts_id"))
                                        ' Only the first source row matching each ts_id is
                                        ' changed.
                                        If tempresult.Length > 0 Then tempresult(0)("data_value") = 2
                                    Next
                                End If
                            End If
                        Case "model_nameplate_speed_catch_up_012"
                        Case Else
                    End Select
                    'update the an_type_code with the temp value for nps usage.
                    If navigated_datatable_client.Columns.Contains("an_type_code_nps") Then
                        If navigated_datatable_client.Columns.Contains("an_type_code") Then
                            navigated_datatable_client.Columns.Remove("an_type_code")
                            navigated_datatable_client.Columns("an_type_code_nps").ColumnName = "an_type_code"
                        End If
                        If navigated_datatable_client.Columns.Contains("an_db_site_temp") Then
                            ' Assumes the source also has an_db_site; Remove would throw otherwise
                            ' and the whole run would return False.
                            navigated_datatable_client.Columns.Remove("an_db_site")
                            navigated_datatable_client.Columns("an_db_site_temp").ColumnName = "an_db_site"
                        End If
                        If navigated_datatable_client.Columns.Contains("an_db_id_temp") Then
                            navigated_datatable_client.Columns.Remove("an_db_id")
                            navigated_datatable_client.Columns("an_db_id_temp").ColumnName = "an_db_id"
                        End If
                    End If
                    ' One template row is built per source row, so an empty source inserts nothing
                    ' for this step.
                    For j As Integer = 0 To navigated_datatable_client.Rows.Count - 1

                        If IsNetworkMode Or IsUtilityMode Then
                            If checkIfParentWantsToStopProcess() Then
                                _runningProcess = False
                                Return result
                            End If
                        End If
                        ' NewRow only creates the row; it joins the table when added after all
                        ' columns are filled.
                        navigate_row = navedb_DataSet.Tables(0).NewRow
                        'populate all colums by their name 
                        For k As Integer = 0 To navedb_DataSet.Tables(0).Columns.Count - 1

                            If IsNetworkMode Or IsUtilityMode Then
                                If checkIfParentWantsToStopProcess() Then
                                    _runningProcess = False
                                    Return result
                                End If
                            End If
                            matchs = navedb_DataSet.Tables(0).Columns(k).ColumnName 'get the column name

                            ' A same-named source column always wins over the model row and the
                            ' defaults.
                            If navigated_datatable_client.Columns.Contains(matchs) Then
                                navigate_row(matchs) = navigated_datatable_client.Rows(j).Item(matchs) ' get the value of the column
                            Else 'populate some vlaues manully here
                                ' Each column is filled from the source row first, then from the
                                ' model list row, then from the fixed defaults below.
                                ' user_tag_ident is kept out of the model copy so it takes the
                                ' source's belmemex_ml_name. A column matched by none of these
                                ' stays unset.
                                If model_dataset.Tables(0).Columns.Contains(matchs) And matchs <> "user_tag_ident" Then
                                    navigate_row(matchs) = structureRow(matchs)
                                Else
                                    Select Case matchs
                                        Case "meas_loc_site"
                                            navigate_row(matchs) = "000000000"
                                        Case "segment_or_asset"
                                            navigate_row(matchs) = "A"
                                        Case "user_tag_ident"
                                            ' Relies on the source having belmemex_ml_name
                                            ' whenever the template has user_tag_ident and the
                                            ' source lacks it.
                                            navigate_row(matchs) = navigated_datatable_client.Rows(j).Item("belmemex_ml_name")
                                        Case "lc_belmemex_mloc_id"
                                            navigate_row(matchs) = navigated_datatable_client.Rows(j).Item("belmemex_mloc_id")
                                        Case "lc_belmemex_as_sect_id"
                                            navigate_row(matchs) = navigated_datatable_client.Rows(j).Item("belmemex_as_sect_id")
                                        Case "model_db_site"
                                            navigate_row(matchs) = structureRow("model_db_site")
                                        Case "model_db_id"
                                            navigate_row(matchs) = structureRow("model_db_id")
                                        Case "model_id"
                                            navigate_row(matchs) = structureRow("model_id")
                                    End Select
                                End If
                            End If

                            If IsNetworkMode Or IsUtilityMode Then
                                If checkIfParentWantsToStopProcess() Then
                                    _runningProcess = False
                                    Return result
                                End If
                            End If
                            ' Pumps UI messages after every column so the label and any stop
                            ' request stay responsive during long copies.
                            Application.DoEvents()
                        Next k
                        Application.DoEvents()
                        navedb_DataSet.Tables(0).Rows.Add(navigate_row)
                        If IsNetworkMode Or IsUtilityMode Then
                            If checkIfParentWantsToStopProcess() Then
                                _runningProcess = False
                                Return result
                            End If
                        End If

                    Next j
                    ' Empty steps skip the insert. On a failed insert, Exit For leaves only the
                    ' step loop. The next model still runs, but success stays False and so does
                    ' the final result.
                    If navedb_DataSet.Tables(0).Rows.Count > 0 Then

                        If Not InsertDatatable(navedb_DataSet.Tables(0), Nothing, "") Then
                            success = False
                            Exit For
                        End If
                    End If
                    ' Clears the rows so they cannot be inserted again.
                    navedb_DataSet.Tables(0).Clear()

                    Application.DoEvents()

                    If IsNetworkMode Or IsUtilityMode Then
                        If checkIfParentWantsToStopProcess() Then
                            _runningProcess = False
                            Return result
                        End If
                    End If

                Next i
                ' Counts models, not steps, and feeds the progress figures.
                counter += 1
            Next structureRow
        Catch ex As Exception
            ' Any exception ends all remaining models and is not rethrown; the caller only sees
            ' False.
            success = False
        End Try

        result = success

        Return result

    End Function

#End Region
    ''' <summary>
    ''' Pumps messages after forwarding so the new text shows during long runs on the UI thread.
    ''' </summary>
    Public Sub updateDetailStatusLabel(value As String)
        _parentForm.updateDetailStatusLabel(value)
        Application.DoEvents()
    End Sub
    ''' <summary>
    ''' The update has no WHERE clause, so every db_info row gets the version.
    ''' </summary>
    Public Sub setDBInfoDBVersion(db_version As String)
        Dim lc_transaction As SqlClient.SqlTransaction
        Dim sqlConnection1 As SqlClient.SqlConnection = Nothing
        Dim command As New SqlClient.SqlCommand
        Dim commandparam As String = "update db_info set db_version=@db_version"

        Try
            sqlConnection1 = New SqlClient.SqlConnection
            sqlConnection1.ConnectionString = _connectToken.GetSqlAuthenticationConnectionString
            sqlConnection1.Open()

            command = New SqlClient.SqlCommand(commandparam, sqlConnection1)
            ' A Nothing version is stored as an empty string rather than passed as a null
            ' parameter.
            command.Parameters.AddWithValue("@db_version", If(db_version, ""))
            lc_transaction = sqlConnection1.BeginTransaction

            command.Transaction = lc_transaction

            command.ExecuteNonQuery()

            lc_transaction.Commit()

            sqlConnection1.Close()

        Catch ex As Exception
            ' Rethrows with the original stack, so a failed open, update or commit reaches the
            ' caller.
            Throw
        Finally
            ' Closing the connection also rolls back any transaction left uncommitted.
            If sqlConnection1 IsNot Nothing Then sqlConnection1.Close()
        End Try

    End Sub
End Class
