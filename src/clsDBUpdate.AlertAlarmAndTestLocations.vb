Imports System.Security.Cryptography
Imports System.Text

Partial Public Class clsDBUpdate

    ''' <summary>
    ''' Reads rows from aa_asset when alert_type is 0, matched on asset_uuid, or from aa_user_global
    ''' for any other alert_type, matched on belmemex_as_type_id. It decodes each row's data_value
    ''' bytes as XML and appends copies of selected rows under a new section and new mloc ids. It
    ''' then writes the table back. Any error is appended to log_string and thrown again.
    ''' </summary>
    Private Sub updateAlertAlarm(as_type_code As String, alert_type As Integer, filter_value As String, Optional ByRef log_string As String = "")
        Try
            ' Only type codes 737, 738 and 509 have mapping arrays in the Select Case below, so
            ' any other code returns before the database is touched.
            If as_type_code = "737" Or as_type_code = "738" Or as_type_code = "509" Then
            Else
                Exit Sub
            End If
            Dim alarm_code As String = ""
            ' When a row's decoded text equals this empty element (compared case-insensitively),
            ' it is not parsed and is carried through unchanged by the Else branch further down.
            Dim Asset_AA_Mlocs As String = "<Asset_AA_Mlocs />"
            Dim ds_asset As New DataSet
            If alert_type = 0 Then
                ds_asset = ExecuteSelectQuery("select * from aa_asset where asset_uuid='" & filter_value & "'", "aa_asset", log_string)
            Else
                ds_asset = ExecuteSelectQuery("select * from aa_user_global where belmemex_as_type_id='" & filter_value & "'", "aa_user_global", log_string)
            End If
            ' An empty query result writes nothing.
            If ds_asset.Tables(0).Rows.Count > 0 Then

                ' The new text for each row is collected here because data_value holds bytes. A
                ' row whose data_value is null leaves this column null, and that null is what gets
                ' written back.
                ds_asset.Tables(0).Columns.Add("data_value_temp")

                For Each dr As DataRow In ds_asset.Tables(0).Rows
                    If dr("data_value") Is DBNull.Value Then
                    Else
                        Dim convertClobToDataSet As Boolean = False
                        Dim ds As New DataSet
                        Try
                            Dim encoding = New System.Text.ASCIIEncoding()
                            ' Any byte above 127 decodes as '?' under ASCII, so the XML that is
                            ' parsed and later written back holds '?' in its place.
                            Dim parseString = encoding.GetString(dr("data_value"))
                            If parseString.ToLower <> Asset_AA_Mlocs.ToLower Then
                                ' ReadXml infers the schema from the text. A parse error falls
                                ' into the Catch below, which leaves the flag False, so the row
                                ' keeps its decoded original text.
                                ds.ReadXml(New System.IO.StringReader(parseString))
                                If ds.Tables.Count > 0 Then

                                    convertClobToDataSet = True
                                End If
                            End If

                        Catch ex As Exception
                            convertClobToDataSet = False
                        End Try
                        If convertClobToDataSet = True Then
                            Dim belmemex_as_sect_ids_str() As String
                            Dim belmemex_as_sect_id As Integer
                            Dim belmemex_as_sect_id_new As Integer
                            Dim belmemex_as_sect_ids_new_str() As String
                            ' Each case fixes a source section id, a target section id and two
                            ' six-entry arrays paired by index. The array named
                            ' belmemex_as_sect_ids_new_str supplies the mloc ids searched for, and
                            ' belmemex_as_sect_ids_str supplies the ids written. For example, with
                            ' 737 a row with mloc 1760 in section 1 is copied as mloc 3485 in
                            ' section 29.
                            Select Case as_type_code
                                Case "737"
                                    belmemex_as_sect_id = 1
                                    belmemex_as_sect_ids_new_str = New String() {"1760", "1763", "1766", "1840", "1843", "1849"}
                                    belmemex_as_sect_id_new = 29
                                    belmemex_as_sect_ids_str = New String() {"3485", "3488", "3491", "3564", "3567", "3573"}
                                Case "738"
                                    belmemex_as_sect_id = 2
                                    belmemex_as_sect_ids_new_str = New String() {"1945", "1948", "1954", "1865", "1868", "1871"}
                                    belmemex_as_sect_id_new = 30
                                    belmemex_as_sect_ids_str = New String() {"3661", "3664", "3667", "3741", "3744", "3750"}
                                Case "509"
                                    belmemex_as_sect_id = 4
                                    belmemex_as_sect_ids_new_str = New String() {"1362", "1363", "1364", "1374", "1375", "1376"}
                                    belmemex_as_sect_id_new = 31
                                    belmemex_as_sect_ids_str = New String() {"3986", "3987", "3988", "3998", "3999", "4000"}
                            End Select



                            ' Select returns an array snapshot, so adding rows inside this loop
                            ' does not change the rows being copied. The copies carry the target
                            ' section id, so they never match the source filter on later passes.
                            ' Values are quoted, so the filter compares them as text.
                            For iLoop = 0 To belmemex_as_sect_ids_new_str.Length - 1
                                ' DoEvents keeps the form responsive during long runs; the calls
                                ' throughout this file serve only that purpose.
                                System.Windows.Forms.Application.DoEvents()
                                Dim filtered_Row() As DataRow = ds.Tables(0).Select("belmemex_mloc_id='" & belmemex_as_sect_ids_new_str(iLoop) & "' and belmemex_as_sect_id='" & belmemex_as_sect_id & "'")

                                For Each dr_single_row As DataRow In filtered_Row
                                    Dim drNewRow As DataRow
                                    drNewRow = ds.Tables(0).NewRow
                                    System.Windows.Forms.Application.DoEvents()

                                    ' Every column except the section and mloc ids is copied from
                                    ' the source row. Source nulls are skipped, so the new row
                                    ' keeps that column's default.
                                    For Each dc As DataColumn In ds.Tables(0).Columns
                                        System.Windows.Forms.Application.DoEvents()
                                        Select Case dc.ColumnName
                                            Case "belmemex_as_sect_id"
                                                drNewRow("belmemex_as_sect_id") = belmemex_as_sect_id_new
                                            Case "belmemex_mloc_id"
                                                drNewRow("belmemex_mloc_id") = belmemex_as_sect_ids_str(iLoop)
                                            Case Else
                                                If dr_single_row(dc.ColumnName) Is DBNull.Value Then
                                                Else
                                                    drNewRow(dc.ColumnName) = dr_single_row(dc.ColumnName)
                                                End If


                                        End Select

                                        System.Windows.Forms.Application.DoEvents()
                                    Next
                                    ' The original row is kept and the copy is appended. No check
                                    ' is made for copies that already exist, so calling this again
                                    ' on the same data appends another set.
                                    ds.Tables(0).Rows.Add(drNewRow)
                                    System.Windows.Forms.Application.DoEvents()
                                Next
                                System.Windows.Forms.Application.DoEvents()
                            Next
                            ' GetXml serializes the whole parsed DataSet, including the appended
                            ' rows. Its text layout may differ from the stored original even where
                            ' no rows were added.
                            dr("data_value_temp") = ds.GetXml()

                        Else
                            ' Rows that were not parsed, or that held only the empty element, keep
                            ' their decoded text.
                            dr("data_value_temp") = New System.Text.ASCIIEncoding().GetString(dr("data_value"))
                        End If


                    End If
                Next
                ' The text column takes the original column's name, so the table passed on has the
                ' same column names it was read with.
                ds_asset.Tables(0).Columns.Remove("data_value")
                ds_asset.Tables(0).Columns("data_value_temp").ColumnName = "data_value"
                convertStrColToAscii(ds_asset.Tables(0), "data_value")

                ' The reshaped table, holding every row read, is handed to UpdateDatatable with no
                ' extra arguments.
                UpdateDatatable(ds_asset.Tables(0), Nothing, "")

            End If


        Catch ex As Exception
            log_string &= "updateAlertAlarm - " & ex.Message & Environment.NewLine
            Throw ex
        End Try

    End Sub

    ''' <summary>
    ''' Gathers everything stored for one test event into a single DataSet, with one table per
    ''' source table named after it. The three belmemex_test_event tables are filtered on asset,
    ''' event time, test type and section. meas_event is filtered through the asset's measurement
    ''' locations in that section. Four further tables are filtered by the meas_loc_uuid values
    ''' found in meas_event.
    ''' </summary>
    Private Function getTestEventDataSet(asset_uuid As String, gmt_event As String, test_type_id As Integer, belmemex_as_sect_id As Integer, Optional ByRef log_string As String = "") As DataSet
        Dim ds As New DataSet
        Dim ds_base As New DataSet
        Dim sql As String = ""
        Dim filter_meas_loc_uuid As String = ""
        Try
            sql = "SELECT * from belmemex_test_event where asset_uuid='" & asset_uuid & "' and gmt_event='" & gmt_event & "' and test_type_id='" & test_type_id & "' and belmemex_as_sect_id='" & belmemex_as_sect_id & "'"
            ds_base = ExecuteSelectQuery(sql, "belmemex_test_event", log_string)
            Application.DoEvents()

            sql = "SELECT * from belmemex_test_event_num_data where asset_uuid='" & asset_uuid & "' and gmt_event='" & gmt_event & "' and test_type_id='" & test_type_id & "' and belmemex_as_sect_id='" & belmemex_as_sect_id & "'"
            ds = ExecuteSelectQuery(sql, "belmemex_test_event_num_data", log_string)
            ' Merge adds each result under the table name passed to ExecuteSelectQuery.
            ' replaceOldTestDataSetWithNewValues later looks those tables up by name.
            ds_base.Merge(ds)
            Application.DoEvents()

            ds = New DataSet
            sql = "SELECT * from belmemex_test_event_chr_data where asset_uuid='" & asset_uuid & "' and gmt_event='" & gmt_event & "' and test_type_id='" & test_type_id & "' and belmemex_as_sect_id='" & belmemex_as_sect_id & "'"
            ds = ExecuteSelectQuery(sql, "belmemex_test_event_chr_data", log_string)
            ds_base.Merge(ds)
            Application.DoEvents()

            ds = New DataSet
            sql = "SELECT * from meas_event where gmt_event='" & gmt_event & "' and test_type_id='" & test_type_id & "' and meas_loc_uuid in (select uuid as meas_loc_uuid from meas_location where asset_UUID='" & asset_uuid & "' and lc_belmemex_as_sect_id='" & belmemex_as_sect_id & "')"
            ds = ExecuteSelectQuery(sql, "meas_event", log_string)
            ds_base.Merge(ds)
            Application.DoEvents()

            ' At this point ds holds only the meas_event result, so the IN list is built from its
            ' rows. For example, rows with uuids A and B give " and meas_loc_uuid in ( 'A','B')".
            ' A repeated uuid is listed twice, which does not change the match.
            If ds.Tables(0).Rows.Count > 0 Then

                filter_meas_loc_uuid = " and meas_loc_uuid in ( "
                For iLoop As Integer = 0 To ds.Tables(0).Rows.Count - 1
                    Application.DoEvents()
                    filter_meas_loc_uuid &= "'" & ds.Tables(0).Rows(iLoop)("meas_loc_uuid").ToString & "'"
                    If iLoop < ds.Tables(0).Rows.Count - 1 Then
                        filter_meas_loc_uuid &= ","
                    End If

                    Application.DoEvents()
                Next
                filter_meas_loc_uuid &= ")"
            Else
                ' With no meas_event rows the event is logged as bad data. The filter " and 1=0"
                ' makes the four queries below still run but match nothing.
                log_string &= "asset_uuid='" & asset_uuid & "' and gmt_event='" & gmt_event & "' and test_type_id='" & test_type_id & "' NEEDS TO BE DELETED/Bad data " & Environment.NewLine
                filter_meas_loc_uuid = " and 1=0"
            End If


            ds = New DataSet
            sql = "SELECT * from mevent_num_data where gmt_event='" & gmt_event & "' " & filter_meas_loc_uuid
            ds = ExecuteSelectQuery(sql, "mevent_num_data", log_string)
            ds_base.Merge(ds)
            Application.DoEvents()

            ds = New DataSet
            ' This table is matched on gmt_alarm_start instead of gmt_event.
            sql = "SELECT * from spa_alarm_reg where gmt_alarm_start='" & gmt_event & "' " & filter_meas_loc_uuid
            ds = ExecuteSelectQuery(sql, "spa_alarm_reg", log_string)
            ds_base.Merge(ds)
            Application.DoEvents()

            ds = New DataSet
            sql = "SELECT * from BelmeMex_sp_raw_data where gmt_event='" & gmt_event & "' " & filter_meas_loc_uuid
            ds = ExecuteSelectQuery(sql, "BelmeMex_sp_raw_data", log_string)
            ds_base.Merge(ds)
            Application.DoEvents()

            ds = New DataSet
            sql = "SELECT * from BelmeMex_spa_peak where gmt_event='" & gmt_event & "' " & filter_meas_loc_uuid
            ds = ExecuteSelectQuery(sql, "BelmeMex_spa_peak", log_string)
            ds_base.Merge(ds)
            Application.DoEvents()
        Catch ex As Exception
            log_string &= "getTestEventDataSet - " & ex.Message & Environment.NewLine
            Throw ex
        End Try
        ' The return is reached only on success, because the Catch throws again.
        Return ds_base
    End Function

    ''' <summary>
    ''' Pairs each of the asset's measurement locations in the old section with locations in the new
    ''' section that share ml_db_site, ml_db_id, ml_type_code, the eu_* values and the mloc type
    ''' from ref_BelmeMex_meas_loc. Old locations with no match, including those without a reference
    ''' row (whose null eu values fail the equality), are dropped by the not-null filter. One old
    ''' location can match several new ones and yield several rows.
    ''' </summary>
    Private Function getMeasLocationEquivalent(asset_uuid As String, old_belmemex_as_sect_id As String, new_belmemex_as_sect_id As String) As DataSet

        Dim ds_location As New DataSet

        Try
            Dim sql As String = "select old.lc_belmemex_mloc_id as old_belmemex_mloc_id, old.lc_belmemex_as_sect_id as  old_belmemex_as_sect_id,old.meas_loc_uuid as old_meas_loc_uuid, new.lc_belmemex_mloc_id, new.lc_belmemex_as_sect_id, new.meas_loc_uuid, new.ml_db_site, new.ml_db_id, new.ml_type_code, new.belmemex_mloc_type_id,new.eu_db_site,new.eu_db_id,new.eu_type_code,new.user_tag_ident from "
            sql &= "(select meas_location.lc_belmemex_mloc_id, meas_location.lc_belmemex_as_sect_id, meas_location.uuid as meas_loc_uuid, meas_location.ml_db_site, meas_location.ml_db_id, meas_location.ml_type_code,ref_BelmeMex_meas_loc.belmemex_mloc_type_id,ref_BelmeMex_meas_loc.eu_db_site, ref_BelmeMex_meas_loc.eu_db_id, ref_BelmeMex_meas_loc.eu_type_code,meas_location.user_tag_ident from meas_location left join ref_BelmeMex_meas_loc on meas_location.lc_belmemex_mloc_id=ref_BelmeMex_meas_loc.belmemex_mloc_id where asset_uuid='" & asset_uuid & "' and lc_belmemex_as_sect_id='" & old_belmemex_as_sect_id & "' ) old "
            sql &= "Left Join ( select meas_location.lc_belmemex_mloc_id, meas_location.lc_belmemex_as_sect_id, meas_location.uuid as meas_loc_uuid,  meas_location.ml_db_site, meas_location.ml_db_id, meas_location.ml_type_code,  ref_BelmeMex_meas_loc.belmemex_mloc_type_id, ref_BelmeMex_meas_loc.eu_db_site, ref_BelmeMex_meas_loc.eu_db_id, ref_BelmeMex_meas_loc.eu_type_code, meas_location.user_tag_ident from meas_location left join ref_BelmeMex_meas_loc on meas_location.lc_belmemex_mloc_id=ref_BelmeMex_meas_loc.belmemex_mloc_id where asset_uuid='" & asset_uuid & "' and lc_belmemex_as_sect_id='" & new_belmemex_as_sect_id & "' ) new on old.ml_db_site=new.ml_db_site and old.ml_db_id =new.ml_db_id and old.ml_type_code=new.ml_type_code and old.eu_db_site=new.eu_db_site and old.eu_db_id =new.eu_db_id and old.eu_type_code=new.eu_type_code and old.belmemex_mloc_type_id=new.belmemex_mloc_type_id where new.meas_loc_uuid is not null order by lc_belmemex_mloc_id, old_belmemex_mloc_id asc"
            ' Unlike the other queries here, no log_string is passed.
            ds_location = ExecuteSelectQuery(sql, "meas_location")

        Catch ex As Exception
            Throw
        End Try
        Return ds_location

    End Function
    ''' <summary>
    ''' Works on a copy, so incoming_dataset itself is not changed. The three test-event tables get
    ''' the new section id, and their mloc id is mapped through old_belmemex_mloc_id. The five
    ''' measurement tables get their meas_loc_uuid mapped through old_meas_loc_uuid, plus a fresh
    ''' uuid. All eight tables must exist, as getTestEventDataSet returns them; a missing name makes
    ''' Tables(tbl) return Nothing and the loop throws.
    ''' </summary>
    Private Function replaceOldTestDataSetWithNewValues(ByRef incoming_dataset As DataSet, new_meas_location_dataset As DataSet, new_sect_id As String) As DataSet
        Dim sql As String = ""
        Dim pk_base_id_test_event() As String = New String() {"belmemex_test_event", "belmemex_test_event_num_data", "belmemex_test_event_chr_data"}
        Dim pk_base_id_meas_event() As String = New String() {"meas_event", "mevent_num_data", "spa_alarm_reg", "BelmeMex_sp_raw_data", "BelmeMex_spa_peak"}
        Dim return_dataset As New DataSet

        Try
            return_dataset = incoming_dataset.Copy()
            For Each tbl As String In pk_base_id_test_event
                Application.DoEvents()
                For Each dr As DataRow In return_dataset.Tables(tbl).Rows
                    dr("belmemex_as_sect_id") = new_sect_id
                    If return_dataset.Tables(tbl).Columns.Contains("belmemex_mloc_id") Then
                        Dim filtered_location() As DataRow = new_meas_location_dataset.Tables(0).Select("old_belmemex_mloc_id='" & dr("belmemex_mloc_id").ToString & "'")
                        ' Both branches take the first row Select returns, so several matches
                        ' resolve to the first one. When nothing matches, the old mloc id stays.
                        If filtered_location.Length = 1 Then
                            dr("belmemex_mloc_id") = filtered_location(0)("lc_belmemex_mloc_id")
                        ElseIf filtered_location.Length > 1 Then
                            dr("belmemex_mloc_id") = filtered_location(0)("lc_belmemex_mloc_id")
                        End If
                        Application.DoEvents()
                    End If

                    Application.DoEvents()
                Next
                Application.DoEvents()
            Next


            For Each tbl As String In pk_base_id_meas_event
                Application.DoEvents()
                For Each dr As DataRow In return_dataset.Tables(tbl).Rows
                    ' Same mapping rule for measurement rows: first match wins, and with no match
                    ' the old uuid is kept.
                    Dim filtered_location() As DataRow = new_meas_location_dataset.Tables(0).Select("old_meas_loc_uuid='" & dr("meas_loc_uuid").ToString & "'")
                    If filtered_location.Length = 1 Then
                        dr("meas_loc_uuid") = filtered_location(0)("meas_loc_uuid")
                    ElseIf filtered_location.Length > 1 Then
                        dr("meas_loc_uuid") = filtered_location(0)("meas_loc_uuid")
                    End If

                    ' Each copied row gets an identifier distinct from its source row's.
                    If return_dataset.Tables(tbl).Columns.Contains("uuid") Then
                        dr("uuid") = Guid.NewGuid.ToString
                    End If

                    Application.DoEvents()
                Next
                Application.DoEvents()
            Next
        Catch ex As Exception
            Throw
        End Try
        Return return_dataset
    End Function

    ''' <summary>
    ''' Loads displayed test location items with has_drive=0 and excite_type=0, then rewrites
    ''' test_loc_item_id in three tables in two passes. Pass one moves rows with item 62 to each
    ''' type-0 item. Pass two moves rows with any id listed in an item's comma-separated
    ''' old_test_loc_item_id. Errors are logged and not thrown, so the False return is the only
    ''' failure signal.
    ''' </summary>
    Private Function newTestLocationCatchUp(Optional ByRef status_label As Windows.Forms.Label = Nothing, Optional ByRef log_string As String = "") As Boolean
        Dim ds As New DataSet
        Dim sql As String = ""
        Dim sql_update As String = ""
        Dim rows() As DataRow
        Dim test_loc_ids() As String
        Dim success As Boolean = False
        Dim iLoop As Integer = 1
        Dim gmt_last_updated As String
        Dim now_date As Date = Date.Now
        now_date = now_date.ToUniversalTime
        ' One UTC stamp serves the whole run. Every update sets gmt_last_updated to it and
        ' requires a smaller stored value, so a row rewritten once is skipped by every later
        ' statement in the same run. The comparison is on text, so it orders correctly only
        ' against values stored in this same layout.
        gmt_last_updated = now_date.ToString("yyyy-MM-ddTHH:mm:ss.000000000")
        Try
            ' Because the where clause tests columns of the left-joined table, items with no
            ' matching test location have null values there and are excluded.
            sql = "select BelmeMex_test_loc_items.Test_Loc_Item_ID,BelmeMex_test_loc_items.Test_Loc_Type_ID,BelmeMex_test_loc_items.ordering_seq, BelmeMex_test_loc_items.name, BelmeMex_test_loc_items.old_test_loc_item_id, BelmeMex_test_loc_items.display,BelmeMex_test_location.belmemex_as_sect_id, BelmeMex_test_location.belmemex_tech_class_id, BelmeMex_test_location.has_drive, BelmeMex_test_location.excite_type  from BelmeMex_test_loc_items left join BelmeMex_test_location on BelmeMex_test_location.test_loc_id = BelmeMex_test_loc_items.Test_Loc_ID where has_drive=0 and excite_type=0 and display=1"
            ds = ExecuteSelectQuery(sql, "", log_string)
            Application.DoEvents()
            rows = ds.Tables(0).Select("test_loc_type_id=0")

            For Each dr As DataRow In rows
                ' iLoop counts rows, so the label shows how far pass one has got through the
                ' type-0 items.
                If status_label IsNot Nothing Then status_label.Text = "Running Test location catchup [1 of 2] - sequence " & iLoop & " of " & rows.Length
                sql_update = "update BelmeMex_test_event set test_loc_item_id='" & dr("test_loc_item_id").ToString & "', gmt_last_updated='" & gmt_last_updated & "' where belmemex_as_sect_id='" & dr("belmemex_as_sect_id").ToString & "' and test_loc_item_id='62' and belmemex_tech_class_id='" & dr("belmemex_tech_class_id").ToString & "' and gmt_last_updated <'" & gmt_last_updated & "'"
                ExecuteNonQuery(sql_update, log_string)
                Application.DoEvents()
                sql_update = "update ts_test_location set test_loc_item_id='" & dr("test_loc_item_id").ToString & "', gmt_last_updated='" & gmt_last_updated & "' where belmemex_as_sect_id='" & dr("belmemex_as_sect_id").ToString & "' and test_loc_item_id='62' and belmemex_tech_class_id='" & dr("belmemex_tech_class_id").ToString & "' and gmt_last_updated <'" & gmt_last_updated & "'"
                ExecuteNonQuery(sql_update, log_string)
                Application.DoEvents()
                sql_update = "update ts_user_test_location set test_loc_item_id='" & dr("test_loc_item_id").ToString & "', gmt_last_updated='" & gmt_last_updated & "' where belmemex_as_sect_id='" & dr("belmemex_as_sect_id").ToString & "' and test_loc_item_id='62' and belmemex_tech_class_id='" & dr("belmemex_tech_class_id").ToString & "' and gmt_last_updated <'" & gmt_last_updated & "'"
                ExecuteNonQuery(sql_update, log_string)
                Application.DoEvents()

                iLoop += 1
            Next
            Application.DoEvents()
            ' Pass two restarts the counter over items that list old ids.
            rows = ds.Tables(0).Select("old_test_loc_item_id is not null and old_test_loc_item_id <>''")
            iLoop = 1
            For Each dr As DataRow In rows
                ' Values made only of spaces pass the Select filter but are skipped here.
                If dr("old_test_loc_item_id").ToString.Trim <> "" Then
                    ' Pieces are not trimmed, so "12, 13" yields "12" and " 13", and the second
                    ' matches only stored ids with a leading space.
                    test_loc_ids = dr("old_test_loc_item_id").ToString.Split(","c)

                    For Each id As String In test_loc_ids
                        ' iLoop advances per item and not per id, so the label repeats the same
                        ' number for each id of one item.
                        If status_label IsNot Nothing Then status_label.Text = "Running Test location catchup [2 of 2] - sequence " & iLoop & " of " & rows.Length
                        sql_update = "update BelmeMex_test_event set test_loc_item_id='" & dr("test_loc_item_id").ToString & "', gmt_last_updated='" & gmt_last_updated & "' where belmemex_as_sect_id='" & dr("belmemex_as_sect_id").ToString & "' and test_loc_item_id='" & id & "' and belmemex_tech_class_id='" & dr("belmemex_tech_class_id").ToString & "' and gmt_last_updated <'" & gmt_last_updated & "'"
                        ExecuteNonQuery(sql_update, log_string)
                        Application.DoEvents()
                        sql_update = "update ts_test_location set test_loc_item_id='" & dr("test_loc_item_id").ToString & "', gmt_last_updated='" & gmt_last_updated & "' where belmemex_as_sect_id='" & dr("belmemex_as_sect_id").ToString & "' and test_loc_item_id='" & id & "' and belmemex_tech_class_id='" & dr("belmemex_tech_class_id").ToString & "' and gmt_last_updated <'" & gmt_last_updated & "'"
                        ExecuteNonQuery(sql_update, log_string)
                        Application.DoEvents()
                        sql_update = "update ts_user_test_location set test_loc_item_id='" & dr("test_loc_item_id").ToString & "', gmt_last_updated='" & gmt_last_updated & "' where belmemex_as_sect_id='" & dr("belmemex_as_sect_id").ToString & "' and test_loc_item_id='" & id & "' and belmemex_tech_class_id='" & dr("belmemex_tech_class_id").ToString & "' and gmt_last_updated <'" & gmt_last_updated & "'"
                        ExecuteNonQuery(sql_update, log_string)
                        Application.DoEvents()
                    Next
                End If
                iLoop += 1
            Next
            Application.DoEvents()
            success = True
        Catch ex As Exception
            log_string &= "newTestLocationCatchUp - " & ex.Message & Environment.NewLine
        End Try
        Return success
    End Function
    ''' <summary>
    ''' Finds the test types of the asset's section types that have no type-8 message whose
    ''' msg_chr_data value equals that type. For each such type that has text in
    ''' ref_belmemex_pre_test_msgs, it inserts a messages row, an asset_msgs link and a msg_chr_data
    ''' row, all sharing one msg_uuid. Agent and timestamp come from an existing type-8 message on
    ''' the asset, or else from agent 0 with the current UTC time.
    ''' </summary>
    Private Sub pretestNotesCatchupOnAsset(asset_org_site As String, asset_uuid As String, belmemex_as_type_id As String, Optional ByRef log_string As String = "")
        Dim ds As New DataSet
        Dim ds_note As New DataSet
        Dim ds_asset As New DataSet
        Dim msg_uuid As Guid
        Dim pre_test_note As String = ""
        Dim sql As String = ""
        Dim sql_insert As String = ""
        Dim sql_insert_msg_link As String = "insert into asset_msgs(UUID, msg_UUID, asset_org_site,asset_UUID,gmt_last_updated,last_upd_db_site,last_upd_db_id,rstat_type_code,lc_IsPending) VALUES ("
        Dim sql_insert_msg_chr_data As String = "insert into msg_chr_data(belmemex_msg_nc_type_id, eu_db_site, eu_db_id, eu_type_code, data_value,gmt_last_updated,last_upd_db_site,last_upd_db_id,rstat_type_code,lc_IsPending,msg_UUID,UUID) VALUES ("
        Dim insert_gmt_created As String
        Dim now_date As Date
        Try
            sql = "select * from ref_belmemex_pre_test_msgs"
            ds_note = ExecuteSelectQuery(sql, "", log_string)
            Application.DoEvents()
            ' Top 1 has no ordering, so which existing message supplies the agent and time is not
            ' fixed by the query.
            sql = "select top 1 org_agent_site,agent_id,gmt_created from messages where msg_type_id=8 and UUID in(select msg_UUID as UUID from asset_msgs where asset_UUID = '" & asset_uuid & "')"
            ds_asset = ExecuteSelectQuery(sql, "", log_string)

            ' If agent 0 is also missing, ds_asset stays empty and the first Rows(0) access in the
            ' loop throws; that error is caught and thrown again.
            If ds_asset.Tables(0).Rows.Count = 0 Then
                now_date = Date.Now
                now_date = now_date.ToUniversalTime
                insert_gmt_created = now_date.ToString("yyyy-MM-ddTHH:mm:ss.000000000")
                sql = "select top 1 org_agent_site,agent_id,'" & insert_gmt_created & "' as gmt_created from agent where agent_id=0"
                ds_asset = ExecuteSelectQuery(sql, "", log_string)
            End If
            Application.DoEvents()
            ' lets check for and insert any missing pre-test msgs
            sql = "select distinct test_type_id  from ref_BelmeMex_sect_test_type where belmemex_as_sect_id in (select belmemex_as_sect_id from ref_BelmeMex_as_sect_type where belmemex_as_type_id=" & belmemex_as_type_id & ")and test_type_id not in (select  msg_chr_data.data_value as test_type_id from asset_msgs left join messages  on (asset_msgs.msg_UUID=messages.UUID) left join msg_chr_data on (msg_chr_data.msg_UUID=messages.UUID) where msg_type_id=8 and  asset_UUID = '" & asset_uuid & "')"
            ds = ExecuteSelectQuery(sql, "", log_string)
            Application.DoEvents()

            For Each dr_type As DataRow In ds.Tables(0).Rows
                msg_uuid = Guid.NewGuid()

                Dim enc = New System.Text.ASCIIEncoding()

                Dim new_notes() As Byte
                ' A type with no reference text inserts nothing and is found missing again on the
                ' next call.
                Dim dr_notes() As DataRow = ds_note.Tables(0).Select("test_type_id=" & dr_type("test_type_id").ToString)

                If dr_notes.Length > 0 Then
                    pre_test_note = dr_notes(0)("message").ToString
                    ' The note is stored as ASCII bytes in the image column.
                    new_notes = enc.GetBytes(pre_test_note)

                    Dim insert_table_name As String = "messages"
                    Dim insert_col_names() As String = {"msg_class_id", "msg_type_id", "org_agent_site", "agent_id", "title", "gmt_created", "data_value", "gmt_last_updated", "last_upd_db_site", "last_upd_db_id", "rstat_type_code", "lc_IsPending", "UUID"}
                    Dim insert_col_types() As String = {"numeric", "numeric", "character", "numeric", "character", "character", "image", "character", "character", "numeric", "numeric", "numeric", "guid"}
                    ' Values follow insert_col_names in order. gmt_created is reused as
                    ' gmt_last_updated, and the same ds_asset row feeds every note inserted in
                    ' this call.
                    Dim insert_values() As Object = {1, 8, ds_asset.Tables(0).Rows(0)("org_agent_site").ToString, ds_asset.Tables(0).Rows(0)("agent_id").ToString, "Pretest Note", ds_asset.Tables(0).Rows(0)("gmt_created").ToString, new_notes, ds_asset.Tables(0).Rows(0)("gmt_created").ToString, _BELMEMEX_SITE, 0, 1, 0, msg_uuid.ToString}

                    ExecuteInsertQuery(insert_table_name, insert_col_names, insert_col_types, insert_values)

                    Application.DoEvents()

                    ' The link row gets its own new uuid but carries the msg_uuid of the messages
                    ' row just inserted, tying the message to the asset.
                    sql_insert = sql_insert_msg_link & "'" & Guid.NewGuid.ToString & "','" & msg_uuid.ToString & "','" & asset_org_site & "','" & asset_uuid & "','" & ds_asset.Tables(0).Rows(0)("gmt_created").ToString & "','" & _BELMEMEX_SITE & "',0,1,0)"
                    ExecuteNonQuery(sql_insert, log_string)
                    Application.DoEvents()

                    ' The data_value column receives the test type id. This is the value the NOT
                    ' IN subquery checks, so later calls skip this type.
                    sql_insert = sql_insert_msg_chr_data & "2,'0000000000000000',0,241," & dr_type("test_type_id").ToString & ",'" & ds_asset.Tables(0).Rows(0)("gmt_created").ToString & "','" & _BELMEMEX_SITE & "',0,1,0,'" & msg_uuid.ToString & "','" & Guid.NewGuid.ToString & "')"
                    ExecuteNonQuery(sql_insert, log_string)
                    Application.DoEvents()

                End If
            Next
            Application.DoEvents()
        Catch ex As Exception
            ' The message is logged without a method prefix before being thrown again.
            log_string &= ex.Message & Environment.NewLine
            Throw ex
        End Try
    End Sub

End Class
