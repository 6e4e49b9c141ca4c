' Fills in rows that are missing from per-asset, per-model and per-channel tables by copying them
' from reference tables. Each routine runs one SELECT that leaves out rows the target already has,
' using NOT IN or NOT EXISTS on the type code, section or id. It then builds one literal INSERT or
' UPDATE string per returned row and runs it through ExecuteNonQuery. Every routine shares the
' ByRef log_string: on failure it appends the message and rethrows. The caller decides what to do
' with that error, and runModelNPAndTestSetupCatchupCase turns it into a False result.
' Application.DoEvents is called between database round trips so the UI keeps processing messages
' during long loops.
Imports System.Data.SqlClient

Partial Public Class clsDBUpdate


	''' <summary>
	''' Adds the numeric ('N') type rows that are configured for the asset type and are not yet in
	''' asset_num_data for this asset. The exclusion subquery sits in the LEFT JOIN's ON clause, so
	''' an already-present code gives NULL reference columns. The WHERE test num_or_chr='N' then
	''' drops that row, because NULL never equals 'N'. belmemex_as_type_id is concatenated unquoted,
	''' so it must be numeric text, or the query fails and the catch block runs.
	''' </summary>
	Private Sub npNumCatchupOnAsset(ByVal asset_org_site As String, asset_uuid As String, belmemex_as_type_id As String, Optional ByRef log_string As String = "")
		Dim ds As New DataSet
		Dim ds2 As New DataSet
		Dim sql As String = ""
		Dim xx As String = ""

		' The values appended below must follow this column order. After gmt_last_updated come
		' _BELMEMEX_SITE, then 0, 1 and 0 for last_upd_db_id, rstat_type_code and lc_IsPending,
		' then the asset UUID and a fresh GUID.
		Dim insert As String = "insert into asset_num_data(asset_org_site,an_db_site, an_db_id, an_type_code, eu_db_site, eu_db_id, eu_type_code,gmt_last_updated,last_upd_db_site,last_upd_db_id,rstat_type_code,lc_IsPending,asset_UUID,UUID) VALUES ("
		Try
			sql = "select ref_belmemex_as_nc_type.anc_db_site as an_db_site,ref_belmemex_as_nc_type.anc_db_id as an_db_id,ref_belmemex_as_nc_type.anc_type_code as an_type_code, " &
			"ref_belmemex_as_nc_type.eu_db_site, ref_belmemex_as_nc_type.eu_db_id, ref_belmemex_as_nc_type.eu_type_code from ref_belmemex_grp_as_nc_type " &
			"left join ref_belmemex_as_nc_type on ref_belmemex_grp_as_nc_type.belmemex_as_nc_type_id=ref_belmemex_as_nc_type.belmemex_as_nc_type_id " &
			"and ref_belmemex_as_nc_type.anc_type_code not in ( select an_type_code as anc_type_code from asset_num_data where  asset_UUID='" & asset_uuid & "') " &
			"where ref_belmemex_as_nc_type.num_or_chr='N' and belmemex_as_type_id=" & belmemex_as_type_id
			ds2 = ExecuteSelectQuery(sql, "", log_string)
			Application.DoEvents()
			For Each dr As DataRow In ds2.Tables(0).Rows
				' Site columns are quoted and the id and type-code columns are not, so those must
				' be numeric. A DBNull turns into an empty string here and leaves a gap such as
				' ",," in the VALUES list, which makes the insert fail.
				xx = insert & "'" & asset_org_site & "'," & "'" & dr.Item("an_db_site").ToString & "'," & dr.Item("an_db_id").ToString & "," & dr.Item("an_type_code").ToString & "," &
				"'" & dr.Item("eu_db_site").ToString & "'," & dr.Item("eu_db_id").ToString & "," & dr.Item("eu_type_code").ToString & "," & "'2018-03-27T18:00:00.000000000','" & _BELMEMEX_SITE & "',0,1,0,'" & asset_uuid & "','" & Guid.NewGuid().ToString() & "')"
				ExecuteNonQuery(xx, log_string)

				Application.DoEvents()
			Next

			Application.DoEvents()
		Catch ex As Exception
			' The message is appended before the rethrow so the log keeps the failure even though
			' the caller also receives the exception.
			log_string = log_string & ex.Message & Environment.NewLine
			Throw ex
		End Try


	End Sub
	''' <summary>
	''' Same flow as the numeric version, but for character ('C') types against asset_chr_data. The
	''' reference columns are aliased to ac_ names so the row reads below match the insert's column
	''' names.
	''' </summary>
	Private Sub npChrCatchupOnAsset(ByVal asset_org_site As String, asset_uuid As String, belmemex_as_type_id As String, Optional ByRef log_string As String = "")
		Dim ds As New DataSet
		Dim ds2 As New DataSet
		Dim sql As String = ""
		Dim xx As String = ""

		Dim insert As String = "insert into asset_chr_data(asset_org_site,ac_db_site, ac_db_id, ac_type_code, eu_db_site, eu_db_id, eu_type_code,gmt_last_updated,last_upd_db_site,last_upd_db_id,rstat_type_code,lc_IsPending,asset_UUID,UUID) VALUES ("
		Try
			sql = "select ref_belmemex_as_nc_type.anc_db_site as ac_db_site,ref_belmemex_as_nc_type.anc_db_id as ac_db_id,ref_belmemex_as_nc_type.anc_type_code as ac_type_code, " &
			"ref_belmemex_as_nc_type.eu_db_site, ref_belmemex_as_nc_type.eu_db_id, ref_belmemex_as_nc_type.eu_type_code from ref_belmemex_grp_as_nc_type " &
			"left join ref_belmemex_as_nc_type on ref_belmemex_grp_as_nc_type.belmemex_as_nc_type_id=ref_belmemex_as_nc_type.belmemex_as_nc_type_id " &
			"and ref_belmemex_as_nc_type.anc_type_code not in ( select ac_type_code as anc_type_code from asset_chr_data where  asset_UUID='" & asset_uuid & "') " &
			"where ref_belmemex_as_nc_type.num_or_chr='C' and belmemex_as_type_id=" & belmemex_as_type_id
			ds2 = ExecuteSelectQuery(sql, "", log_string)
			Application.DoEvents()
			For Each dr As DataRow In ds2.Tables(0).Rows
				xx = insert & "'" & asset_org_site & "'," & "'" & dr.Item("ac_db_site").ToString & "'," & dr.Item("ac_db_id").ToString & "," & dr.Item("ac_type_code").ToString & "," &
				"'" & dr.Item("eu_db_site").ToString & "'," & dr.Item("eu_db_id").ToString & "," & dr.Item("eu_type_code").ToString & "," & "'2018-03-27T18:00:00.000000000','" & _BELMEMEX_SITE & "',0,1,0,'" & asset_uuid & "','" & Guid.NewGuid().ToString() & "')"
				ExecuteNonQuery(xx, log_string)

				Application.DoEvents()
			Next

			Application.DoEvents()
		Catch ex As Exception
			' Unlike the numeric variant, this prefixes the method name so the log shows which
			' catch-up step failed.
			log_string = log_string & "npChrCatchupOnAsset - " & ex.Message & Environment.NewLine
			Throw ex
		End Try


	End Sub

	''' <summary>
	''' Links each missing (section, test type) pair to one test-location item and inserts it into
	''' ts_test_location. The item is picked by matching the asset's drive presence and excite type
	''' against candidate items for the asset type's sections. A pair with no matching candidate is
	''' skipped silently.
	''' </summary>
	Private Sub tsTestLocationCatchupOnAsset(ByVal asset_org_site As String, asset_uuid As String, as_type_code As String, sections_dataset As DataSet, gmt_last_updated As String, Optional ByRef log_string As String = "")
		Dim ds As New DataSet
		Dim ds2 As New DataSet
		Dim has_drive As Integer = 0
		Dim excite_type As Integer = 0
		Dim tmp_str As String = ""
		Dim dtRows As DataRow()
		Dim sql As String = ""
		Dim xx As String = ""

		Dim insert As String = "insert into ts_test_location(asset_org_site,test_type_id,belmemex_as_sect_id,belmemex_tech_class_id,test_loc_item_id,gmt_last_updated,last_upd_db_site,last_upd_db_id,rstat_type_code,lc_IsPending,asset_UUID,UUID) VALUES ("

		Try
			' The DataTable.Select filter compares as_type_code unquoted, so it is a numeric
			' comparison inside the in-memory table, not a database query.
			dtRows = sections_dataset.Tables(0).Select("as_type_code=" & as_type_code)
			' Builds the IN list, so sections 3 and 7 become "3 ,7 ". If no section matches, the
			' list stays empty, the later "in ()" is invalid SQL, and the catch block runs.
			For i As Integer = 0 To dtRows.Length - 1
				tmp_str = tmp_str & dtRows(i).Item("belmemex_as_sect_id") & " "
				If i < dtRows.Length - 1 Then
					tmp_str = tmp_str & ","
				End If
				Application.DoEvents()
			Next

			' Only items with Test_Loc_Type_ID=0 and display=1 are candidates. They are loaded
			' once and then filtered in memory for each pair in the loop below.
			sql = "SELECT BelmeMex_test_loc_items.Test_Loc_Item_ID,BelmeMex_test_loc_items.name,BelmeMex_test_loc_items.display,BelmeMex_test_location.belmemex_as_sect_id, BelmeMex_test_location.belmemex_tech_class_id, BelmeMex_test_location.has_drive, BelmeMex_test_location.excite_type " &
					"from BelmeMex_test_loc_items left join BelmeMex_test_location on BelmeMex_test_location.test_loc_id = BelmeMex_test_loc_items.Test_Loc_ID " &
					"where Test_Loc_Type_ID=0 and display=1 and belmemex_as_sect_id in (" & tmp_str & ")"
			ds2 = ExecuteSelectQuery(sql, "", log_string)
			Application.DoEvents()

			ds = New DataSet
			' count(*) always returns exactly one row, so Rows(0) exists even when the asset has
			' no drives.
			sql = "SELECT count(*) from drive_on_asset where asset_UUID='" & asset_uuid & "'"
			ds = ExecuteSelectQuery(sql, "", log_string)
			' Any drive count above zero becomes 1 for the has_drive filter below.
			has_drive = If(CInt(ds.Tables(0).Rows(0).Item(0)) > 0, 1, 0)
			Application.DoEvents()

			ds = New DataSet
			' excite_type stays 0 when the asset has no row for character type 14 or the value is
			' NULL. A non-numeric value fails the conversion and goes to the catch block.
			sql = "SELECT data_value from asset_chr_data where ac_type_code=14 and asset_UUID='" & asset_uuid & "'"
			ds = ExecuteSelectQuery(sql, "", log_string)
			If ds.Tables(0).Rows.Count > 0 Then
				If Not ds.Tables(0).Rows(0).Item(0) Is System.DBNull.Value Then
					excite_type = ds.Tables(0).Rows(0).Item(0)
				End If
			End If
			Application.DoEvents()

			ds = New DataSet
			' NOT EXISTS keeps only the section and test-type pairs that this asset does not
			' already have in ts_test_location, so running again inserts nothing new for pairs
			' already done.
			sql = "SELECT * FROM  ref_BelmeMex_sect_test_type f " &
			"where not exists ( select 1 from ts_test_location l where f.test_type_id=l.test_type_id and f.belmemex_as_sect_id=l.belmemex_as_sect_id and l.asset_UUID='" & asset_uuid & "') and belmemex_as_sect_id in (" & tmp_str & ")"
			ds = ExecuteSelectQuery(sql, "", log_string)
			Application.DoEvents()

			For Each dr As DataRow In ds.Tables(0).Rows
				' For a section 3 with tech class 1, on an asset with a drive and excite type 2,
				' this filters for sect 3, has_drive 1, excite_type 2 and class 1. Only the first
				' match, dtRows(0), is used.
				dtRows = ds2.Tables(0).Select("belmemex_as_sect_id=" & dr.Item("belmemex_as_sect_id").ToString & " and has_drive=" & has_drive & " and excite_type=" & excite_type & " and belmemex_tech_class_id=" & dr.Item("belmemex_tech_class_id").ToString)
				If dtRows.Length > 0 Then
					xx = insert & "'" & asset_org_site & "'," & dr.Item("test_type_id").ToString & "," & dr.Item("belmemex_as_sect_id").ToString & "," & dr.Item("belmemex_tech_class_id").ToString & "," & dtRows(0).Item("Test_Loc_Item_ID") & ",'" & gmt_last_updated & "','" & _BELMEMEX_SITE & "',0,1,0,'" & asset_uuid & "','" & Guid.NewGuid().ToString() & "')"
					ExecuteNonQuery(xx, log_string)
				End If
				Application.DoEvents()
			Next

			Application.DoEvents()
		Catch ex As Exception
			log_string = log_string & "tsTestLocationCatchupOnAsset - " & ex.Message & Environment.NewLine
			Throw ex
		End Try


	End Sub

	''' <summary>
	''' Runs one query per section of the asset type and selects the tech-class-2 test types that
	''' ts_probe lacks for this asset and section. Each one is inserted with probe_id -1 and class
	''' 2, in ascending test_type_id order.
	''' </summary>
	Private Sub probeCatchupOnAsset(ByVal asset_org_site As String, asset_uuid As String, as_type_code As String, sections_dataset As DataSet, Optional ByRef log_string As String = "", Optional gmt_last_updated As String = "2018-03-27T18:00:00.000000000")
		Dim ds As New DataSet
		Dim ds2 As New DataSet
		Dim dtRows As DataRow()
		Dim sql As String = ""
		Dim xx As String = ""

		Dim insert As String = "insert into ts_probe(probe_id,asset_org_site,test_type_id,belmemex_as_sect_id,belmemex_tech_class_id,gmt_last_updated,last_upd_db_site,last_upd_db_id,rstat_type_code,lc_IsPending,asset_UUID,UUID) VALUES ("

		Try
			dtRows = sections_dataset.Tables(0).Select("as_type_code=" & as_type_code)

			For Each dr As DataRow In dtRows
				' The NOT IN subquery is limited to this asset, this section and class 2, so
				' probes of other sections or classes do not block an insert.
				sql = "select * from ref_BelmeMex_sect_test_type where belmemex_as_sect_id=" & dr.Item("belmemex_as_sect_id") & " and belmemex_tech_class_id=2 " &
				"and test_type_id not in (select test_type_id from ts_probe where belmemex_tech_class_id=2 and asset_UUID='" & asset_uuid & "' and belmemex_as_sect_id=" & dr.Item("belmemex_as_sect_id") & ") order by test_type_id asc"
				ds2 = ExecuteSelectQuery(sql, "", log_string)
				Application.DoEvents()
				For Each dr2 As DataRow In ds2.Tables(0).Rows
					xx = insert & "-1,'" & asset_org_site & "'," & dr2.Item("test_type_id").ToString & "," & dr.Item("belmemex_as_sect_id") & ",2,'" & gmt_last_updated & "','" & _BELMEMEX_SITE & "',0,1,0,'" & asset_uuid & "','" & Guid.NewGuid().ToString() & "')"
					ExecuteNonQuery(xx, log_string)

					Application.DoEvents()
				Next
				Application.DoEvents()
			Next

			Application.DoEvents()
		Catch ex As Exception
			log_string = log_string & ex.Message & Environment.NewLine
			Throw ex
		End Try


	End Sub

	''' <summary>
	''' Copies the global numeric values for the given id into ts_asset_num_data, skipping any ts_id
	''' the asset already holds. The parameter is compared with belmemex_g_ts_id, not with an
	''' asset-type column.
	''' </summary>
	Private Sub tsNumCatchupOnAsset(ByVal asset_org_site As String, asset_uuid As String, belmemex_as_type_id As String, Optional ByRef log_string As String = "", Optional gmt_last_updated As String = "2018-03-27T18:00:00.000000000")
		Dim ds As New DataSet
		Dim ds2 As New DataSet
		Dim sql As String = ""
		Dim xx As String = ""

		Dim insert As String = "insert into ts_asset_num_data(asset_org_site,ts_id,data_value,gmt_last_updated,last_upd_db_site,last_upd_db_id,rstat_type_code,lc_IsPending,asset_UUID,UUID) VALUES ("
		Try
			sql = "select * from ts_belmemex_global_num_data where ts_id not in(select ts_id from ts_asset_num_data where asset_UUID = '" & asset_uuid & "') and belmemex_g_ts_id=" & belmemex_as_type_id
			ds2 = ExecuteSelectQuery(sql, "", log_string)
			Application.DoEvents()
			For Each dr As DataRow In ds2.Tables(0).Rows
				' data_value is written unquoted, so it must be numeric. A NULL value becomes an
				' empty string and breaks the statement.
				xx = insert & "'" & asset_org_site & "'," & dr.Item("ts_id").ToString & "," & dr.Item("data_value").ToString & ",'" & gmt_last_updated & "','" & _BELMEMEX_SITE & "',0,1,0,'" & asset_uuid & "','" & Guid.NewGuid().ToString() & "')"
				ExecuteNonQuery(xx, log_string)

				Application.DoEvents()
			Next

			Application.DoEvents()
		Catch ex As Exception
			log_string = log_string & "tsNumCatchupOnAsset - " & ex.Message & Environment.NewLine
			Throw ex
		End Try


	End Sub

	''' <summary>
	''' Inserts the reference measurement locations of the asset type's sections that the asset does
	''' not yet have. Existing locations are identified by lc_belmemex_mloc_id.
	''' </summary>
	Private Sub measLocationCatchupOnAsset(ByVal asset_org_site As String, asset_uuid As String, as_type_code As String,
  sections_dataset As DataSet, Optional ByRef log_string As String = "", Optional gmt_date As String = "2018-03-27T18:00:00.000000000")
		Dim ds As New DataSet
		Dim ds2 As New DataSet
		Dim ds3 As New DataSet

		Dim dtRows As DataRow()
		Dim sql As String = ""
		Dim xx As String = ""
		Dim tmp_str As String = ""
		Dim belmemex_mloc_ids As String = ""
		Dim insert As String = "insert into meas_location(meas_loc_site,ml_db_site, ml_db_id, ml_type_code, segment_or_asset, asset_org_site, user_tag_ident,lc_belmemex_mloc_id,lc_belmemex_as_sect_id,gmt_last_updated,last_upd_db_site,last_upd_db_id,rstat_type_code,lc_IsPending,asset_UUID,UUID) VALUES ("

		Try
			dtRows = sections_dataset.Tables(0).Select("as_type_code=" & as_type_code)
			For i As Integer = 0 To dtRows.Length - 1
				tmp_str = tmp_str & dtRows(i).Item("belmemex_as_sect_id") & " "
				If i < dtRows.Length - 1 Then
					tmp_str = tmp_str & ","
				End If
				Application.DoEvents()
			Next

			' Collects the mloc ids already on this asset. With 5 and 9 present, the list becomes
			' "5 ,9 ".
			ds3 = ExecuteSelectQuery("select lc_belmemex_mloc_id as belmemex_mloc_id from meas_location where asset_UUID='" & asset_uuid & "'", "", log_string)
			With ds3.Tables(0)
				For i As Integer = 0 To .Rows.Count - 1
					'define a comma selarated string of column values
					belmemex_mloc_ids = belmemex_mloc_ids & .Rows(i).Item("belmemex_mloc_id") & " "
					If i < .Rows.Count - 1 Then
						belmemex_mloc_ids = belmemex_mloc_ids & ","
					End If
					Application.DoEvents()
				Next
			End With
			' With no existing locations, "not in ()" would be invalid SQL. Using '' keeps the
			' syntax valid, so every reference location qualifies.
			If belmemex_mloc_ids = "" Then belmemex_mloc_ids = "''"

			' The constant column 'A' supplies segment_or_asset so every inserted row is marked as
			' asset-level.
			sql = "select *,'A' as 'segment_or_asset' from ref_BelmeMex_test_mloc " &
			"left join ref_belmemex_meas_loc on ref_BelmeMex_test_mloc.belmemex_mloc_id=ref_belmemex_meas_loc.belmemex_mloc_id " &
			"where ref_BelmeMex_test_mloc.belmemex_as_sect_id in (" & tmp_str & ")  " &
			"and ref_BelmeMex_test_mloc.belmemex_mloc_id not in ( " & belmemex_mloc_ids & ") " &
			"order by test_type_id asc"
			ds2 = ExecuteSelectQuery(sql, "", log_string)
			Application.DoEvents()

			For Each dr2 As DataRow In ds2.Tables(0).Rows
				' asset_org_site fills both meas_loc_site and asset_org_site, and belmemex_ml_name
				' becomes user_tag_ident. gmt_date, not a fixed value, stamps gmt_last_updated.
				xx = insert & "'" & asset_org_site & "'," & "'" & dr2.Item("ml_db_site").ToString & "'," & dr2.Item("ml_db_id").ToString & "," & dr2.Item("ml_type_code").ToString & ",'" & dr2.Item("segment_or_asset").ToString & "','" & asset_org_site & "','" & dr2.Item("belmemex_ml_name").ToString & "'," & dr2.Item("belmemex_mloc_id").ToString & "," & dr2.Item("belmemex_as_sect_id").ToString & ",'" & gmt_date & "','" & _BELMEMEX_SITE & "',0,1,0,'" & asset_uuid & "','" & Guid.NewGuid().ToString() & "')"
				ExecuteNonQuery(xx, log_string)

				Application.DoEvents()
			Next


			Application.DoEvents()
		Catch ex As Exception
			log_string = log_string & ex.Message & Environment.NewLine
			Throw ex
		End Try
	End Sub
	''' <summary>
	''' Recomputes has_drive for every channel, not only for channels that changed, and stamps each
	''' updated row with gmt_date.
	''' </summary>
	Private Sub channelHasDriveCatchup(Optional ByRef log_string As String = "", Optional gmt_date As String = "2024-01-18T18:00:00.000000000")
		Dim ds As New DataSet

		Dim sql As String = ""

		Try
			' The left joins keep channels that have no segment, asset or drive. IIF gives 0 for
			' those rows and MAX per channel yields 1 if any linked asset has a drive row. For
			' example, a channel with two assets, one of them with a drive, gets MAX(0,1)=1.
			sql = "select channel.UUID as channel_uuid, MAX(IIF(drive_on_asset.asset_UUID is NULL,0,1)) as has_drive from channel " &
						 "left join channel_on_segment on channel_on_segment.channel_UUID=channel.UUID " &
						 "left join asset_on_segment on asset_on_segment.segment_uuid=channel_on_segment.segment_uuid " &
						 "left join drive_on_asset on drive_on_asset.asset_UUID=asset_on_segment.asset_UUID " &
						 "group by channel.UUID"
			ds = ExecuteSelectQuery(sql, "", log_string)
			Application.DoEvents()

			For Each dr As DataRow In ds.Tables(0).Rows
				sql = "update channel set has_drive=" & dr.Item("has_drive").ToString & ", gmt_last_updated='" & gmt_date & "' where uuid='" & dr.Item("channel_uuid").ToString & "'"
				ExecuteNonQuery(sql, log_string)
				Application.DoEvents()
			Next

			Application.DoEvents()
		Catch ex As Exception
			log_string = log_string & ex.Message & Environment.NewLine
			Throw ex
		End Try
	End Sub


	''' <summary>
	''' Public entry point that walks each model whose asset type maps to belmemex_as_type_id 1, 2,
	''' 4 or 8. For each model it runs five model-level catch-up steps in a fixed order: numeric,
	''' character, test location, probe and global numeric. Any exception stops the loop and makes
	''' the function return False. Progress goes to status_label when one is given.
	''' </summary>
	Public Function runModelNPAndTestSetupCatchupCase(Optional ByRef status_label As Label = Nothing, Optional site_status As String = "", Optional ByRef log_string As String = "") As Boolean
		Dim ds As New DataSet
		Dim dr As DataRow
		Dim xx As String = ""
		Dim result As Boolean = True
		Dim cnt As Integer = 1, num_records As Integer, prog As Integer
		Dim segmentList As New List(Of String)

		Try
			' The WHERE test on the joined table's column discards models that have no matching
			' ref_BelmeMex_asset_type row, even though the join is a LEFT JOIN.
			ds = ExecuteSelectQuery("select model.model_db_site,model.model_db_id,model.model_id,model.lc_ts_tmp_id as user_g_ts_id,ref_BelmeMex_asset_type.belmemex_as_type_id from model " &
															"left join ref_BelmeMex_asset_type on ref_BelmeMex_asset_type.as_type_code = model.as_type_code where belmemex_as_type_id in(1,2,4,8) order by belmemex_as_type_id asc", "", log_string)

			If log_string <> "" Then log_string = log_string & "RUNNING Model NP and Test Setup Catchup" & Environment.NewLine
			num_records = ds.Tables(0).Rows.Count
			' With no models, the label shows a single generic message and the loop does nothing,
			' so the result stays True.
			If ds.Tables(0).Rows.Count = 0 Then
				If Not IsNothing(status_label) Then
					status_label.Text = "Updating " & site_status & "Model NP and Test Setup Catchup"
					Application.DoEvents()
				End If
			End If
			For Each dr In ds.Tables(0).Rows
				result = True
				' Assigning to the Integer prog rounds the percentage. For 1 of 3, 33.33 becomes
				' 33, and for 2 of 3, 66.67 becomes 67. num_records is at least 1 inside the loop.
				prog = ((CDbl(cnt) / CDbl(num_records)) * 100)
				If Not IsNothing(status_label) Then
					status_label.Text = "Updating Model References (" & cnt.ToString("N0") & " of " & num_records.ToString("N0") & ") Progress : " & prog & " % Complete"
					Application.DoEvents()
				End If


				npNumCatchupOnModel(dr.Item("model_db_site").ToString, dr.Item("model_db_id").ToString, dr.Item("model_id").ToString, dr.Item("belmemex_as_type_id").ToString, log_string)
				Application.DoEvents()
				npChrCatchupOnModel(dr.Item("model_db_site").ToString, dr.Item("model_db_id").ToString, dr.Item("model_id").ToString, dr.Item("belmemex_as_type_id").ToString, log_string)

				Application.DoEvents()
				tsTestLocationCatchupOnModel(dr.Item("user_g_ts_id").ToString, dr.Item("belmemex_as_type_id").ToString, log_string)

				Application.DoEvents()
				probeCatchupOnModel(dr.Item("user_g_ts_id").ToString, dr.Item("belmemex_as_type_id").ToString, log_string)

				Application.DoEvents()
				tsNumCatchupOnModel(dr.Item("user_g_ts_id").ToString, dr.Item("belmemex_as_type_id").ToString, log_string)

				Application.DoEvents()

				' A stop request returns before the return value is assigned, so the caller gets
				' the Boolean default, False. _runningProcess is cleared so other code can see
				' that the run ended.
				If Me.IsNetworkMode Or IsUtilityMode Then
					If checkIfParentWantsToStopProcess() Then
						_runningProcess = False
						Exit Function
					End If
				End If

				cnt = cnt + 1
				Application.DoEvents()
			Next
		Catch ex As Exception
			If log_string <> "" Then log_string = log_string & "  ERROR - " & ex.Message & Environment.NewLine
			result = False

		End Try

		runModelNPAndTestSetupCatchupCase = result
	End Function
	''' <summary>
	''' Model counterpart of npNumCatchupOnAsset, keyed on model_id in model_num_data. It writes no
	''' asset_UUID or UUID columns. The Integer parameter receives a string from the caller, so
	''' non-numeric text fails at the call, inside the caller's Try.
	''' </summary>
	Private Sub npNumCatchupOnModel(ByVal model_db_site As String, model_db_id As String, model_id As String, belmemex_as_type_id As Integer, Optional ByRef log_string As String = "")
		Dim ds As New DataSet
		Dim ds2 As New DataSet
		Dim sql As String = ""
		Dim xx As String = ""

		Dim insert As String = "insert into model_num_data(model_db_site,model_db_id, model_id, an_db_site, an_db_id, an_type_code, eu_db_site, eu_db_id, eu_type_code,gmt_last_updated,last_upd_db_site,last_upd_db_id,rstat_type_code,lc_IsPending) VALUES ("
		Try
			sql = "select ref_belmemex_as_nc_type.anc_db_site as an_db_site,ref_belmemex_as_nc_type.anc_db_id as an_db_id,ref_belmemex_as_nc_type.anc_type_code as an_type_code, " &
			"ref_belmemex_as_nc_type.eu_db_site, ref_belmemex_as_nc_type.eu_db_id, ref_belmemex_as_nc_type.eu_type_code from ref_belmemex_grp_as_nc_type " &
			"left join ref_belmemex_as_nc_type on ref_belmemex_grp_as_nc_type.belmemex_as_nc_type_id=ref_belmemex_as_nc_type.belmemex_as_nc_type_id " &
			"and ref_belmemex_as_nc_type.anc_type_code not in ( select an_type_code as anc_type_code from model_num_data where  model_id='" & model_id & "') " &
			"where ref_belmemex_as_nc_type.num_or_chr='N' and belmemex_as_type_id=" & belmemex_as_type_id
			ds2 = ExecuteSelectQuery(sql, "", log_string)
			Application.DoEvents()
			For Each dr As DataRow In ds2.Tables(0).Rows
				' model_db_id is unquoted and model_id is quoted, matching how model_id is
				' compared as a string in the exclusion subquery above.
				xx = insert & "'" & model_db_site & "'," & model_db_id & ",'" & model_id & "','" & dr.Item("an_db_site").ToString & "'," & dr.Item("an_db_id").ToString & "," & dr.Item("an_type_code").ToString & "," &
				"'" & dr.Item("eu_db_site").ToString & "'," & dr.Item("eu_db_id").ToString & "," & dr.Item("eu_type_code").ToString & "," & "'2018-03-27T18:00:00.000000000','" & _BELMEMEX_SITE & "',0,1,0)"
				ExecuteNonQuery(xx, log_string)
				Application.DoEvents()
			Next

			Application.DoEvents()
		Catch ex As Exception
			log_string = log_string & ex.Message & Environment.NewLine
			Throw ex
		End Try


	End Sub


End Class
