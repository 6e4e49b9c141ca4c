' Matches alarm-value templates read from an XML file against the current data of an asset or
' model, and resolves an asset's location by walking up a segment hierarchy. setNewAssetAlarm and
' setNewModelAlarm each load the template and keep the Asset_Type rules for the record's type.
' They test each rule's constraint rows with DoesConstraintPass. When a rule passes, each
' AA_Values entry is routed to DeleteInnerAAAssetRows, UpdateInnerAAAssetRows or
' AddInnerAAAssetRows. Those helpers find their target rows through
' q_belmemex_aa_mlocs_by_belmemex_global and write into the first table of the inner alarm
' dataset. On any exception, both entry points hand back their input unchanged.
Partial Public Class General


#Region "Function"
    ''' <summary>
    ''' Starts at each segment that directly holds the asset and climbs segment_children until it
    ''' reaches a row whose is_virtual is 1 or finds no parent row. "string" returns the collected
    ''' tags joined as a path under site_name. "dataset" returns one segment_info row per segment
    ''' visited, nearest first. Any other type gives Nothing, and an exception outside the walk
    ''' gives the string "Nothing".
    ''' </summary>
    Public Shared Function findassetpathfrom(ByVal asset_UUID As String, ByVal site_name As String, ByVal site_segment_children_dataset As DataSet, ByVal site_asset_and_segment_dataset As DataSet, object_type_to_return As String) As Object
        Dim return_val As String = ""
        Dim dsReturn As New DataSet()

        Dim dtSegInfo As DataTable
        Dim rowSegInfo As DataRow
        Dim rowTag As DataRow
        Dim segment_tag As String = ""
        ' Stop flag taken from each visited row's is_virtual. It is set once for the whole call
        ' and never reset between child rows.
        Dim place_holder_updown As Integer = 0
        Dim tagArray() As DataRow
        Dim parentArray() As DataRow
        Dim parent As DataRow
        Dim childArray() As DataRow
        Dim child As DataRow
        Dim uuid_grabber As String = ""

        ' Only segment_uuid and user_tag_ident are filled below, so segment_site stays empty in
        ' the returned rows.
        dsReturn.Tables.Add("segment_info")
        dsReturn.Tables("segment_info").Columns.Add("segment_site")
        dsReturn.Tables("segment_info").Columns.Add("segment_uuid")
        dsReturn.Tables("segment_info").Columns.Add("user_tag_ident")

        Try
            ' An asset can have several parent rows here, and each one starts its own walk.
            childArray = site_asset_and_segment_dataset.Tables("as_and_sg_child").Select("child_id = '" & asset_UUID & "'")

            For Each child In childArray
                uuid_grabber = child("parent_uuid")
                Try
                    ' The condition is tested before the first pass. Once one walk has ended on a
                    ' virtual segment, the walks for later child rows do not run.
                    Do Until place_holder_updown = 1
                        parentArray = site_segment_children_dataset.Tables("segment_children").Select("child_segment_uuid = '" & uuid_grabber & "'")
                        ' With no parent row left, the walk has reached the top of the site.
                        If parentArray.Length = 0 Then Exit Do

                        For Each parent In parentArray
                            Select Case object_type_to_return.ToLower
                                Case "string"
                                    segment_tag = parent("user_tag_ident")
                                    uuid_grabber = parent("segment_uuid").ToString
                                    ' The tag is prepended before the flag is tested, so the
                                    ' segment that ends the walk is still part of the path.
                                    place_holder_updown = parent("is_virtual")

                                    ' Each step prepends the tag, so the nearest segment ends up
                                    ' last. For example, tag "T1" (is_virtual 0) and then "T2"
                                    ' (is_virtual 1) give "T2\T1" with the Windows separator.
                                    ' Path.Combine returns "T1" unchanged when the second part is
                                    ' empty.
                                    return_val = IO.Path.Combine(segment_tag, return_val)
                                Case "dataset"
                                    place_holder_updown = parent("is_virtual")
                                    uuid_grabber = parent("segment_uuid").ToString
                                    rowSegInfo = dsReturn.Tables("segment_info").NewRow
                                    rowSegInfo("segment_uuid") = parent("segment_uuid")
                                    rowSegInfo("user_tag_ident") = parent("user_tag_ident")
                                    dsReturn.Tables("segment_info").Rows.Add(rowSegInfo)
                                ' An unknown return type leaves the walk at once, and the final
                                ' Select then matches nothing.
                                Case Else
                                    Exit Do
                            End Select
                        Next
                    Loop
                Catch ex As Exception
                    ' A failure in one walk, such as an is_virtual value that cannot convert to
                    ' Integer, replaces the path built so far with "Nothing" and empties the
                    ' dataset. The outer loop then goes on to the next child row.
                    return_val = "Nothing"
                    dsReturn.Clear()
                End Try
            Next

            Select Case object_type_to_return.ToLower
                Case "string"
                    ' The site name is put in front last. If no child row matched, the result is
                    ' just site_name.
                    return_val = IO.Path.Combine(site_name, return_val)
                    Return return_val
                Case "dataset"
                    ' Marks the added rows as unchanged, so the caller receives them with no
                    ' pending row states.
                    dsReturn.AcceptChanges()
                    Return dsReturn
            End Select
        Catch ex As Exception
            Return "Nothing"
        End Try

        ' Reached only when the return type is neither "string" nor "dataset".
        Return Nothing
    End Function
#End Region

#Region "AA Calculation Functions"

    ''' <summary>
    ''' Appends one row to the first table of dsInnerAA for each global mloc that matches the base
    ''' type, section and calc type. Each new row copies the mloc id, calc type, severity rank and
    ''' rstat code, and takes NewVal as its value. Existing rows are not checked, so the caller must
    ''' first confirm that no row exists.
    ''' </summary>
    Private Shared Sub AddInnerAAAssetRows(ByVal belmemex_mloc_base_type_id As String,
                                   ByVal belmemex_as_sect_id As String,
                                   ByVal calc_type As String,
                                   ByRef TagRowAsset As DataRow,
                                   ByVal NewVal As String,
                                   ByVal globalDataSet As DataSet,
                                   ByRef dsInnerAA As DataSet)

        Dim rowTagArray() As DataRow 'Global and Asset section and primary key
        Dim rowTagAssetA As DataRow 'Fall Back DataRow

        rowTagArray = globalDataSet.Tables("q_belmemex_aa_mlocs_by_belmemex_global").Select("belmemex_mloc_base_type_id = '" & belmemex_mloc_base_type_id & "' and belmemex_as_sect_id = '" & belmemex_as_sect_id & "' and calc_type ='" & calc_type & "'")
        rowTagAssetA = Nothing
        For Each rowTagGlobal As DataRow In rowTagArray

            ' The first table of the inner dataset is assumed to be the AA mloc table the callers
            ' check by name.
            rowTagAssetA = dsInnerAA.Tables(0).NewRow

            rowTagAssetA("belmemex_mloc_id") = rowTagGlobal("belmemex_mloc_id")
            rowTagAssetA("calc_type_id") = rowTagGlobal("calc_type")
            rowTagAssetA("severity_rank_id") = rowTagGlobal("severity_rank")
            rowTagAssetA("belmemex_as_sect_id") = belmemex_as_sect_id
            rowTagAssetA("value") = NewVal
            rowTagAssetA("rstat_type_code") = rowTagGlobal("rstat_type_code")

            dsInnerAA.Tables(0).Rows.Add(rowTagAssetA)

        Next

        ' Hands back the last row added, or Nothing when no global mloc matched. The callers in
        ' this file pass the literal Nothing, so VB copies it into a temporary and the row is
        ' discarded.
        TagRowAsset = rowTagAssetA

    End Sub

    ''' <summary>
    ''' For each matching global mloc, removes at most one inner row: the first with the same mloc
    ''' id, section and calc type. Duplicates beyond the first stay in place.
    ''' </summary>
    Private Shared Sub DeleteInnerAAAssetRows(ByVal belmemex_mloc_base_type_id As String,
                                      ByVal belmemex_as_sect_id As String,
                                      ByVal calc_type As String,
                                      ByRef TagRowAsset As DataRow,
                                      ByVal globalDataSet As DataSet,
                                      ByRef dsInnerAA As DataSet)

        Dim rowTagArray() As DataRow 'Global and Asset section and primary key
        Dim rowTagAsset As DataRow ' asset tag with values
        Dim tagRowCheck As DataRow
        Dim tagRowCount As Integer
        rowTagArray = globalDataSet.Tables("q_belmemex_aa_mlocs_by_belmemex_global").Select("belmemex_mloc_base_type_id = '" & belmemex_mloc_base_type_id & "' and belmemex_as_sect_id = '" & belmemex_as_sect_id & "' and calc_type ='" & calc_type & "'")
        TagRowAsset = Nothing
        For Each rowTagGlobal As DataRow In rowTagArray

            ' The count is taken first so that the second Select is indexed only when a row
            ' exists. Indexing (0) on an empty result would throw.
            tagRowCount = dsInnerAA.Tables(0).Select("belmemex_mloc_id = '" & rowTagGlobal("belmemex_mloc_id") & "' and belmemex_as_sect_id = '" & belmemex_as_sect_id & "' and calc_type_id = '" & rowTagGlobal("calc_type") & "'").Length

            If (tagRowCount > 0) Then
                tagRowCheck = dsInnerAA.Tables(0).Select("belmemex_mloc_id = '" & rowTagGlobal("belmemex_mloc_id") & "' and belmemex_as_sect_id = '" & belmemex_as_sect_id & "' and calc_type_id = '" & rowTagGlobal("calc_type") & "'")(0)
                ' Rows.Remove takes the row out of the table rather than marking it deleted, so it
                ' is absent when the dataset is later serialized.
                dsInnerAA.Tables(0).Rows.Remove(tagRowCheck)

            End If

        Next

    End Sub

    ''' <summary>
    ''' Sets value on the first inner row matching each global mloc. A global mloc with no inner
    ''' row is skipped.
    ''' </summary>
    Private Shared Sub UpdateInnerAAAssetRows(ByVal belmemex_mloc_base_type_id As String,
                                      ByVal belmemex_as_sect_id As String,
                                      ByVal calc_type As String,
                                      ByRef TagRowAsset As DataRow,
                                      ByVal NewVal As String,
                                      ByVal globalDataSet As DataSet,
                                      ByRef dsInnerAA As DataSet)

        Dim rowTagArray() As DataRow 'Global and Asset section and primary key
        Dim rowTagAsset As DataRow ' asset tag with values

        rowTagArray = globalDataSet.Tables("q_belmemex_aa_mlocs_by_belmemex_global").Select("belmemex_mloc_base_type_id = '" & belmemex_mloc_base_type_id & "' and belmemex_as_sect_id = '" & belmemex_as_sect_id & "' and calc_type ='" & calc_type & "'")
        rowTagAsset = Nothing
        For Each rowTagGlobal As DataRow In rowTagArray

            ' Using the calc_type argument here matches using the global row's calc_type, because
            ' the global Select above already filtered on it.
            Dim inner_rows() As DataRow = dsInnerAA.Tables(0).Select("belmemex_mloc_id = '" & rowTagGlobal("belmemex_mloc_id") & "' and belmemex_as_sect_id = '" & belmemex_as_sect_id & "' and calc_type_id = '" & calc_type & "'")
            If inner_rows.Length > 0 Then
                rowTagAsset = inner_rows(0)
                rowTagAsset("value") = NewVal
            End If

        Next

        ' Nothing when no inner row was updated; otherwise the last row updated.
        TagRowAsset = rowTagAsset
    End Sub

    ''' <summary>
    ''' Applies the template to one asset alarm record. It works on a copy of alarm_row and unpacks
    ''' the copy's data_value into an inner dataset. Every Asset_Type rule whose constraints pass
    ''' applies its AA_Values, in template order, so a later rule overwrites or deletes what an
    ''' earlier one set. The inner dataset is then serialized back into the copy.
    ''' </summary>
    Public Shared Function setNewAssetAlarm(ByVal asset_dataset As DataSet, ByVal alarm_row As DataRow, ByVal global_aa_dataSet As DataSet, xml_file_name As String) As DataRow
        Dim dsAlarmTemplate As New DataSet
        Dim rowAssetType() As DataRow
        Dim rowConstraintAssets() As DataRow
        Dim rowAAValues() As DataRow
        Dim rowAAMlocs() As DataRow
        Dim rowConstraint() As DataRow
        Dim constraint_row As DataRow
        Dim selected_asset_box_type As String

        Try
            ' The original row stays untouched, so the catch below can return it as though nothing
            ' ran.
            Dim new_row As DataRow = copyDataRow(alarm_row)
            Dim dsInnerAA As DataSet
            dsAlarmTemplate.ReadXml(xml_file_name)

            ' The asset's type comes from the first row of asset_num_tmp. An empty table throws
            ' and so returns the original row.
            selected_asset_box_type = asset_dataset.Tables("asset_num_tmp").Rows(0)("belmemex_as_type_id")
            rowAssetType = dsAlarmTemplate.Tables("Asset_Type").Select("belmemex_as_type_id = '" & selected_asset_box_type & "'")

            dsInnerAA = GetInnerDataSet(new_row, "data_value")
            ' If the stored payload has no Asset_AA_Mlocs table, a fresh empty inner dataset
            ' replaces it, and whatever the payload held is not kept.
            If (dsInnerAA.Tables("Asset_AA_Mlocs") Is Nothing) Then
                dsInnerAA = BelmemexDataset.GetAssetInnerAADataset()
            End If

            For Each rowConstraintAsset As DataRow In rowAssetType
                rowConstraintAssets = dsAlarmTemplate.Tables("Constraint").Select("constraint_id = '" & rowConstraintAsset("constraint_id") & "'")
                Dim constraint_count As Integer = 0
                Dim final_result_not_exists As Boolean = False
                Dim final_result_exists As Boolean = False
                ' The constraint rows sharing one constraint_id are ANDed together. Rows that
                ' repeat the same table, column and row_id are alternatives, and any one passing
                ' is enough.
                For Each rowConstraintAssetTable As DataRow In rowConstraintAssets
                    ' Finds the asset's own record that the constraint inspects. When none exists,
                    ' Nothing is passed to DoesConstraintPass.
                    rowConstraint = asset_dataset.Tables(rowConstraintAssetTable("asset_table")).select(rowConstraintAssetTable("row_id_column") & " = '" & rowConstraintAssetTable("row_id") & "'")

                    ' Collects the alternatives for this table/column/row key, the current row
                    ' included, so each repeated row re-tests the whole group.
                    Dim new_rowConstraint() = dsAlarmTemplate.Tables("Constraint").Select("constraint_id = '" & rowConstraintAsset("constraint_id") & "' and asset_table = '" & rowConstraintAssetTable("asset_table") & "' and row_id_column = '" & rowConstraintAssetTable("row_id_column") & "' and row_id = '" & rowConstraintAssetTable("row_id") & "'")

                    If (rowConstraint.Length > 0) Then
                        constraint_row = rowConstraint(0)
                    Else
                        constraint_row = Nothing
                    End If

                    ' Only the last constraint row sets final_result_exists. Earlier rows set
                    ' final_result_not_exists, which decides whether to keep going. For example,
                    ' with two rows, a pass on the first continues and the second's outcome
                    ' decides the rule.
                    If (rowConstraintAssets.Length - 1) = constraint_count Then
                        For Each aRow As DataRow In new_rowConstraint
                            If DoesConstraintPass(aRow, constraint_row) Then
                                final_result_exists = True
                                Exit For
                            Else
                                final_result_exists = False
                            End If
                        Next
                    Else
                        For Each aRow As DataRow In new_rowConstraint
                            If DoesConstraintPass(aRow, constraint_row) Then
                                final_result_not_exists = True
                                Exit For
                            Else
                                final_result_not_exists = False
                            End If
                        Next

                    End If
                    ' Stops at the first failing non-last row. After the last row this flag still
                    ' holds the previous row's pass, and a single-row rule has already recorded
                    ' its result.
                    If final_result_not_exists = False Then
                        Exit For
                    End If
                    constraint_count = constraint_count + 1
                Next
                If final_result_exists = True Then
                    ' Each AA_Values row names a measurement base type, a calc type and the value
                    ' to apply in this rule's asset_section.
                    rowAAValues = dsAlarmTemplate.Tables("AA_Values").Select("constraint_id = '" & rowConstraintAsset("constraint_id") & "'")
                    For Each rowAAValue As DataRow In rowAAValues
                        ' Only the first matched global mloc is used for the existence check
                        ' below. If none matches, the (0) index throws and the whole call returns
                        ' the original row.
                        rowAAMlocs = global_aa_dataSet.Tables("q_belmemex_aa_mlocs_by_belmemex_global").Select("belmemex_mloc_base_type_id = '" & rowAAValue("belmemex_mloc_base_type_id") & "' and belmemex_as_sect_id = '" & rowConstraintAsset("asset_section") & "' and calc_type = '" & rowAAValue("calc_type_id") & "'")

                        ' A null or empty aa_value means the template clears this alarm limit
                        ' rather than setting it.
                        If rowAAValue("aa_value") Is DBNull.Value Then
                            DeleteInnerAAAssetRows(rowAAValue("belmemex_mloc_base_type_id"), rowConstraintAsset("asset_section"), rowAAValue("calc_type_id"), Nothing, global_aa_dataSet, dsInnerAA)
                        ElseIf rowAAValue("aa_value") = "" Then
                            DeleteInnerAAAssetRows(rowAAValue("belmemex_mloc_base_type_id"), rowConstraintAsset("asset_section"), rowAAValue("calc_type_id"), Nothing, global_aa_dataSet, dsInnerAA)
                        Else
                            Dim tag_row() As DataRow
                            tag_row = dsInnerAA.Tables("Asset_AA_Mlocs").Select("belmemex_mloc_id = '" & rowAAMlocs(0)("belmemex_mloc_id") & "' and belmemex_as_sect_id = '" & rowAAMlocs(0)("belmemex_as_sect_id") & "' and calc_type_id = '" & rowAAMlocs(0)("calc_type") & "'")
                            ' An existing row is overwritten in place and a missing one is added,
                            ' which keeps the helpers from creating duplicates for that first
                            ' mloc.
                            If tag_row.Length > 0 Then
                                UpdateInnerAAAssetRows(rowAAValue("belmemex_mloc_base_type_id"), rowConstraintAsset("asset_section"), rowAAValue("calc_type_id"), Nothing, rowAAValue("aa_value"), global_aa_dataSet, dsInnerAA)
                            Else
                                AddInnerAAAssetRows(rowAAValue("belmemex_mloc_base_type_id"), rowConstraintAsset("asset_section"), rowAAValue("calc_type_id"), Nothing, rowAAValue("aa_value"), global_aa_dataSet, dsInnerAA)
                            End If
                        End If
                    Next
                End If
            Next
            ' The edited inner dataset is written back as bytes into the copied row's data_value.
            new_row("data_value") = DataSetToByteArray(dsInnerAA)
            Return new_row
        Catch ex As Exception
            ' Any failure, including a missing template table or an unknown asset_table name,
            ' returns the caller's untouched row.
            Return alarm_row
        End Try
    End Function

    ''' <summary>
    ''' Model counterpart of setNewAssetAlarm with the same constraint and value logic. It reads
    ''' model_num_tmp and model tables, and it edits and returns a copy of alarm_dataset instead of
    ''' a byte payload.
    ''' </summary>
    Public Shared Function setNewModelAlarm(ByVal model_dataset As DataSet, ByVal alarm_dataset As DataSet, ByVal global_aa_dataSet As DataSet, xml_file_name As String) As DataSet
        Dim dsAlarmTemplate As New DataSet
        Dim rowAssetType() As DataRow
        Dim rowConstraintAssets() As DataRow
        Dim rowAAValues() As DataRow
        Dim rowAAMlocs() As DataRow
        Dim rowConstraint() As DataRow
        Dim constraint_row As DataRow
        Dim selected_asset_box_type As String


        Try
            Dim dsInnerAA As DataSet
            dsAlarmTemplate.ReadXml(xml_file_name)
            selected_asset_box_type = model_dataset.Tables("model_num_tmp").Rows(0)("belmemex_as_type_id")
            rowAssetType = dsAlarmTemplate.Tables("Asset_Type").Select("belmemex_as_type_id = '" & selected_asset_box_type & "'")

            ' Working on a copy means returning alarm_dataset from the catch yields the caller's
            ' data unchanged.
            dsInnerAA = alarm_dataset.Copy
            ' Without a user_aa_mlocs table, the copy is replaced by an empty inner dataset and
            ' its contents are dropped.
            If (dsInnerAA.Tables("user_aa_mlocs") Is Nothing) Then
                dsInnerAA = BelmemexDataset.GetUserInnerAADataset()
            End If

            For Each rowConstraintAsset As DataRow In rowAssetType
                rowConstraintAssets = dsAlarmTemplate.Tables("Constraint").Select("constraint_id = '" & rowConstraintAsset("constraint_id") & "'")
                Dim constraint_count As Integer = 0
                Dim final_result_not_exists As Boolean = False
                Dim final_result_exists As Boolean = False
                For Each rowConstraintAssetTable As DataRow In rowConstraintAssets
                    ' Template constraints name asset tables. Every case-sensitive "asset" in the
                    ' name becomes "model", so "asset_num_tmp" is read as "model_num_tmp".
                    Dim table As String = rowConstraintAssetTable("asset_table").Replace("asset", "model")
                    rowConstraint = model_dataset.Tables(table).Select(rowConstraintAssetTable("row_id_column") & " = '" & rowConstraintAssetTable("row_id") & "'")

                    ' The template is searched with the original asset_table name, because that is
                    ' how its Constraint rows are stored.
                    Dim new_rowConstraint() = dsAlarmTemplate.Tables("Constraint").Select("constraint_id = '" & rowConstraintAsset("constraint_id") & "' and asset_table = '" & rowConstraintAssetTable("asset_table") & "' and row_id_column = '" & rowConstraintAssetTable("row_id_column") & "' and row_id = '" & rowConstraintAssetTable("row_id") & "'")
                    If (rowConstraint.Length > 0) Then
                        constraint_row = rowConstraint(0)
                    Else
                        constraint_row = Nothing
                    End If


                    If (rowConstraintAssets.Length - 1) = constraint_count Then
                        For Each aRow As DataRow In new_rowConstraint
                            If DoesConstraintPass(aRow, constraint_row) Then
                                final_result_exists = True
                                Exit For
                            Else
                                final_result_exists = False
                            End If
                        Next

                    Else
                        For Each aRow As DataRow In new_rowConstraint
                            If DoesConstraintPass(aRow, constraint_row) Then
                                final_result_not_exists = True
                                Exit For
                            Else
                                final_result_not_exists = False
                            End If
                        Next

                    End If
                    If final_result_not_exists = False Then
                        Exit For
                    End If
                    constraint_count = constraint_count + 1
                Next
                If final_result_exists = True Then

                    rowAAValues = dsAlarmTemplate.Tables("AA_Values").Select("constraint_id = '" & rowConstraintAsset("constraint_id") & "'")
                    For Each rowAAValue As DataRow In rowAAValues
                        rowAAMlocs = global_aa_dataSet.Tables("q_belmemex_aa_mlocs_by_belmemex_global").Select("belmemex_mloc_base_type_id = '" & rowAAValue("belmemex_mloc_base_type_id") & "' and belmemex_as_sect_id = '" & rowConstraintAsset("asset_section") & "' and calc_type = '" & rowAAValue("calc_type_id") & "'")

                        If rowAAValue("aa_value") Is DBNull.Value Then
                            DeleteInnerAAAssetRows(rowAAValue("belmemex_mloc_base_type_id"), rowConstraintAsset("asset_section"), rowAAValue("calc_type_id"), Nothing, global_aa_dataSet, dsInnerAA)
                        ElseIf rowAAValue("aa_value") = "" Then
                            DeleteInnerAAAssetRows(rowAAValue("belmemex_mloc_base_type_id"), rowConstraintAsset("asset_section"), rowAAValue("calc_type_id"), Nothing, global_aa_dataSet, dsInnerAA)
                        Else
                            Dim tag_row() As DataRow
                            ' This existence check reads user_aa_mlocs by name, while the helpers
                            ' write to Tables(0), so that table must come first in the dataset.
                            tag_row = dsInnerAA.Tables("user_aa_mlocs").Select("belmemex_mloc_id = '" & rowAAMlocs(0)("belmemex_mloc_id") & "' and belmemex_as_sect_id = '" & rowAAMlocs(0)("belmemex_as_sect_id") & "' and calc_type_id = '" & rowAAMlocs(0)("calc_type") & "'")

                            If tag_row.Length > 0 Then

                                UpdateInnerAAAssetRows(rowAAValue("belmemex_mloc_base_type_id"), rowConstraintAsset("asset_section"), rowAAValue("calc_type_id"), Nothing, rowAAValue("aa_value"), global_aa_dataSet, dsInnerAA)
                            Else
                                AddInnerAAAssetRows(rowAAValue("belmemex_mloc_base_type_id"), rowConstraintAsset("asset_section"), rowAAValue("calc_type_id"), Nothing, rowAAValue("aa_value"), global_aa_dataSet, dsInnerAA)
                            End If
                        End If


                    Next
                End If
            Next
            ' The changes are not accepted here, so the added, modified and removed rows keep
            ' their row states for the caller.
            Return dsInnerAA
        Catch ex As Exception
            Return alarm_dataset
        End Try


    End Function


#End Region

End Class
