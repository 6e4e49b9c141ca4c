Imports System
Imports System.IO
Imports System.Web
Imports System.Security.Cryptography
Imports System.Windows.Forms
Imports FarPoint.Win.Spread
Imports System.Xml
Imports ICSharpCode.SharpZipLib.Zip
Imports ICSharpCode.SharpZipLib.Core
Imports FarPoint.Win.Spread.Model
Imports System.Drawing
Imports System.Drawing.Drawing2D
Imports System.Data.SqlClient
Imports System.Net.Http
Imports belmemex.global.belmemexConstants
Imports System.Runtime.InteropServices
Imports Microsoft.IdentityModel.Protocols.OpenIdConnect
Imports System.Text.Json
Imports System.Text.Json.Nodes
Partial Public Class General

    ' Get a count of the items in the current dispaly asset folder
    ' If the number of assets in the folder is less than 200 then just add the newly asserted assets to the folder
    ' If the number ofitems is greater then create a new folder, create the DisplayFullPath to the folder and add the new items
    Public Shared Function GetDisplayNewAssetsSegmentPath(ByRef pdo_ref As Object, ByVal parent_segment_site As String, ByRef path_segment_uuid As String, ByRef segment_name As String, ByRef new_asset_segment_uuid As String, ByRef new_asset_folder_needed As Boolean, Optional ByVal max_assets_per_folder As Integer = 200) As String
        Dim asset_count As Integer
        Dim search_asset_count As String = ""
        Dim displayManagedPath As String = ""
        Dim ds_searchCriteria As New DataSet
        Dim ds_SearchReturn As New DataSet
        Dim displayNewAssets As String = "New Assets"
        Try
            Dim ds As DataSet
            ds = pdo_ref.getSitesList(parent_segment_site)
            displayManagedPath = ds.Tables("site").Rows(0)("user_tag_ident")
            ' At this point the new assets segment path has been selected, need to make sure the new assets folder exists
            ' if not then, create it.
            ' seach for the subfoilder following the path that has fewer than 200 assets in the folder
            ds_searchCriteria = pdo_ref.getSegmentChildrenList(parent_segment_site)
            Dim selectedRows() As DataRow = ds_searchCriteria.Tables(0).Select("user_tag_ident='" & displayNewAssets & "'")
            If (selectedRows.Length > 0) Then
                new_asset_segment_uuid = selectedRows(0)("segment_uuid").ToString()
                displayManagedPath = Path.Combine(displayManagedPath, selectedRows(0)("user_tag_ident"))
                ds_SearchReturn = pdo_ref.getSegmentChildrenList(parent_segment_site, new_asset_segment_uuid)
                ' This counts the subfolders under "New Assets", not the assets. The asset count
                ' comes later, from getAssetsOnSegmentList.
                asset_count = ds_SearchReturn.Tables(0).Rows.Count
            Else
                Dim ds_ptmp As DataSet
                Dim ds_pid As New DataSet
                Dim ds_site_children As New DataSet
                Dim new_ds_segment_pid As Guid = Guid.NewGuid()
                ' create the new asset director
                Dim ds_new_dataRow As DataRow
                Dim new_folder_ordering_sequence_number As Integer = 1
                ds_site_children = pdo_ref.getSiteSegmentChildrenList(parent_segment_site)
                selectedRows = ds_site_children.Tables(0).Select("is_virtual='1'", "ordering_seq ASC")
                If (selectedRows.Length > 0) Then
                    ' The rows are sorted ascending, so the last one has the highest ordering_seq.
                    ' The new folder goes one past it, or 1 when there are no virtual children.
                    new_folder_ordering_sequence_number = selectedRows(selectedRows.Length - 1)("ordering_seq") + 1
                End If
                ds_ptmp = pdo_ref.getSegmentTemplate
                ' create the new asset folder
                ds_new_dataRow = ds_ptmp.Tables("q_belmemex_sg_tmp").NewRow()
                ds_new_dataRow("segment_uuid") = new_ds_segment_pid.ToString()
                ds_new_dataRow("is_virtual") = "0"
                ds_new_dataRow("sg_db_site") = "000003F0066FD34F"
                ds_new_dataRow("sg_db_id") = 0
                ds_new_dataRow("sg_type_code") = 4
                ds_new_dataRow("segment_group_yn") = "N"
                ds_new_dataRow("user_tag_ident") = displayNewAssets
                ds_new_dataRow("name") = displayNewAssets
                ds_new_dataRow("rstat_type_code") = 1
                ds_new_dataRow("lc_health_level_id") = 0
                ds_new_dataRow("lc_IsPending") = 0
                ds_ptmp.Tables("q_belmemex_sg_tmp").Rows.Add(ds_new_dataRow)
                ' create the site row that ties the new folder to the current insp site
                ds_new_dataRow = ds_ptmp.Tables("q_belmemex_sg_on_site_tmp").NewRow()
                ds_new_dataRow("site_code") = parent_segment_site
                ds_new_dataRow("segment_uuid") = new_ds_segment_pid.ToString()
                ds_ptmp.Tables("q_belmemex_sg_on_site_tmp").Rows.Add(ds_new_dataRow)
                ds_new_dataRow = ds_ptmp.Tables("segment_children").NewRow()
                ds_new_dataRow("segment_uuid") = new_ds_segment_pid.ToString()
                ds_new_dataRow("child_sg_site") = parent_segment_site
                ds_new_dataRow("ordering_seq") = new_folder_ordering_sequence_number
                ds_new_dataRow("lc_top_sg") = "False"
                ds_new_dataRow("rstat_type_code") = 1
                ds_new_dataRow("lc_IsPending") = 0
                ds_ptmp.Tables("segment_children").Rows.Add(ds_new_dataRow)
                pdo_ref.createSegment(ds_ptmp, ds_pid)
                ' The uuid is taken from the keys table returned by createSegment, not from the
                ' Guid generated above.
                new_asset_segment_uuid = ds_pid.Tables("keys").Rows(0)("value")
                If (new_asset_segment_uuid <> "") Then
                    displayManagedPath = Path.Combine(displayManagedPath, displayNewAssets)
                End If
                ' A freshly created folder has no subfolders, so the branch below names the first
                ' one "Sub Folder 1 - " plus max_assets_per_folder.
                asset_count = 0
            End If
            If (asset_count > 0) Then
                ' The subfolders are sorted by the first number in their name, and the last one is
                ' taken as the current subfolder to fill.
                selectedRows = ds_SearchReturn.Tables(0).Select("", "user_tag_ident ASC") ' sort the segments by name
                selectedRows = selectedRows.OrderBy(Function(r) GetSubFolderStart(r("user_tag_ident").ToString())).ToArray()
                path_segment_uuid = selectedRows(asset_count - 1)("segment_uuid")
                ' get the count of the selectable assets on the current new asset subfolder
                pdo_ref.getAssetsOnSegmentList(parent_segment_site, path_segment_uuid, , True, search_asset_count)
                ' search_asset_count is filled ByRef by the call above. If it comes back
                ' non-numeric, CInt throws and the catch returns "".
                If (CInt(search_asset_count) >= max_assets_per_folder) Then
                    ' need to create a new asset folder use the ordering sequence number as the number of assets  in the folder to be created
                    Dim min_asset_count As Integer = ((asset_count * max_assets_per_folder) + 1)
                    Dim max_asset_count As Integer = min_asset_count + max_assets_per_folder - 1
                    ' set the segment name = to the next available name and add to the parent new_asset_segment_uuid
                    segment_name = displayNewAssets & " Sub Folder " & min_asset_count & " - " & max_asset_count
                    new_asset_folder_needed = True
                Else
                    new_asset_folder_needed = False
                    segment_name = selectedRows(asset_count - 1)("user_tag_ident")
                End If
            Else
                segment_name = displayNewAssets & " Sub Folder 1 - " & max_assets_per_folder
                new_asset_folder_needed = True
                path_segment_uuid = ""
            End If
            displayManagedPath = Path.Combine(displayManagedPath, segment_name)
        Catch ex As Exception
            ' Only the path, the flag and path_segment_uuid are reset here. segment_name and
            ' new_asset_segment_uuid keep whatever was assigned before the failure.
            displayManagedPath = ""
            new_asset_folder_needed = False
            path_segment_uuid = ""
        End Try
        Return displayManagedPath
    End Function

    Private Shared Function GetSubFolderStart(ByVal folder_name As String) As Double
        Dim marker As Integer = folder_name.LastIndexOf("Sub Folder ")
        If marker < 0 Then Return 0
        Return Val(folder_name.Substring(marker + "Sub Folder ".Length).Split(" "c)(0))
    End Function

    Public Shared Function GetAssetParentDisplayPath(ByRef Pdo As Object, ByVal asset_UUID As String, ByVal asset_org_site As String, Optional ByRef parent_name As String = "") As String
        Dim ds_search_return As DataSet
        Dim ds_search_return_site As DataSet
        Dim r As DataRow
        Dim displayManagedPath As String
        Dim d_site_code As String

        Try

            ds_search_return = Pdo.getBelmeMexAssetParentsList(asset_org_site, asset_UUID)
            ' Rows(0) is read before the row count check below. An empty segment table throws here
            ' and the function returns "".
            d_site_code = ds_search_return.Tables("segment").Rows(0)("segment_site")
            ds_search_return_site = Pdo.getSitesList(d_site_code)
            displayManagedPath = ds_search_return_site.Tables("site").Select("site_code ='" + d_site_code + "'")(0)("user_tag_ident")
            ' parent_name stays as the site tag unless a segment path is found.
            parent_name = displayManagedPath
            If (ds_search_return.Tables("segment").Rows.Count > 0) Then
                For Each r In ds_search_return.Tables("segment").Rows
                    displayManagedPath = Path.Combine(displayManagedPath, r("segment_name_path"))
                Next
                ' The parent name is the last "\" component of the first row's segment_name_path.
                Dim parent_path = ds_search_return.Tables("segment").Rows(0)("segment_name_path").ToString().Split("\"c)
                If (parent_path.Length > 0) Then
                    parent_name = parent_path(parent_path.Length - 1)
                End If
            End If
            Return displayManagedPath
        Catch ex As Exception
            Return ""
        End Try

    End Function

	Public Shared Function getAttributeValueFromReader(ByVal reader As System.Xml.XmlReader, ByVal att As String)
		Dim attributeValue
		attributeValue = reader.GetAttribute(att)
		If attributeValue Is Nothing Then
			' A missing attribute yields a single space, not Nothing or an empty string.
			getAttributeValueFromReader = " "
		Else
			Return attributeValue
		End If
	End Function
	''' <summary>
	''' this function is used to determine if a baseline exists for a given test type
	''' and asset. The query searches for baseline events of the asset within the given range
	''' if any are found then the function returns information about the first record found.
	''' the function return will be true if a baseline already exists.
	''' </summary>
	Public Shared Function isTestEventBaselineExist(ByRef pdo As Object, ByVal asset_org_site As String, ByVal asset_UUID As String, Optional ByVal belmemex_tech_class_id As String = "", Optional ByVal belmemex_as_sect_id As String = "", Optional ByVal test_type_id As String = "", Optional ByVal min_gmt_event As String = "", Optional ByVal max_gmt_event As String = "", Optional ByVal count_only As Boolean = False, Optional ByRef row_count As String = "", Optional ByRef dsReturn_baselinedate As String = "", Optional ByRef dsReturn_BaselineTestDataDataSet As DataSet = Nothing) As Boolean
		Dim d_baseline_exists As Boolean
		Try
			Dim ds_ret As DataSet = pdo.getTestEventsByAssetList(asset_org_site, asset_UUID, belmemex_tech_class_id, "1", belmemex_as_sect_id, test_type_id, min_gmt_event, max_gmt_event, False, row_count)
			If (ds_ret.Tables("q_belmemex_test_event_by_asset").Rows.Count > 0) Then
				' return the found baseline date
				dsReturn_baselinedate = ds_ret.Tables("q_belmemex_test_event_by_asset").Rows(0)("gmt_event")
				d_baseline_exists = True
                ' Baseline data is fetched only when the caller passes a non-Nothing DataSet. The
                ' passed reference is replaced, not filled.
                If dsReturn_BaselineTestDataDataSet IsNot Nothing Then
                    ' Min and max are both the baseline date, so only scalar data at that event
                    ' time is returned.
                    dsReturn_BaselineTestDataDataSet = pdo.getBelmeMexTestScalarData(asset_org_site, asset_UUID, "", belmemex_as_sect_id, test_type_id, dsReturn_baselinedate, dsReturn_baselinedate)
                End If
            End If
            ' Any exception is passed on to the caller.
            Return d_baseline_exists
        Catch ex As Exception
            Throw
        End Try
	End Function

	Public Shared Function MeasureDisplayStringWidth(ByVal graphics As Graphics, ByVal text As String, ByVal font As Font) As Size
		If (text Is Nothing) Then
			Return New Size()
		Else
			' Create a dummy bitmap just to get a graphics object
			Dim height As Integer
			Dim width As Integer
			Dim measure_bitmap = New Bitmap(32, 1, graphics)
			' Measure the string.
			Dim string_size As SizeF = graphics.MeasureString(text, font)
			' Create the graphics object to do the measuring.
			Dim measure_graphics As Graphics = System.Drawing.Graphics.FromImage(measure_bitmap)
			' Assigning a Single to an Integer rounds to whole pixels.
			width = string_size.Width
			height = string_size.Height
			If measure_graphics IsNot Nothing Then
				Dim x As Integer
				measure_graphics.Clear(Color.White)
				' Draw the string on the bitmap.
				measure_graphics.DrawString(text & "|", font, Brushes.Black, 32 - width, -font.Height / 2.0)
				' See how many columns are not white.
				For x = 31 To 0 Step -1
					' Width shrinks by one for each column scanned from the right, up to and
					' including the first non-white pixel. This removes the blank space to the
					' right of the drawn text.
					width -= 1
					' See if this pixel is not white.
					If measure_bitmap.GetPixel(x, 0).R <> 255 Then
						'  Found it.
						Exit For
					End If
				Next
			End If
			If measure_graphics IsNot Nothing Then measure_graphics.Dispose()
			measure_bitmap.Dispose()
			Dim s As New Size(width, CType(string_size.Height, Integer))
			Return s
		End If


	End Function
	''' <summary>
	''' This function uses a different way of measuring the size of a string to
	''' account for the 4 pixel margin on each side of grid column widths
	''' </summary>
	Public Shared Function MeasureDisplayStringWidthStripped(ByVal graphics As Graphics, ByVal text As String, ByVal font As Font) As Size
		Try
			If (text Is Nothing) Then Return New Size()
			Dim sf As StringFormat = New StringFormat()
			' Text wider or taller than 1000 pixels is measured within this layout rectangle.
			Dim rectf As RectangleF = New RectangleF(0, 0, 1000, 1000)
			Dim ranges(0) As CharacterRange
			Dim regions(1) As Region
			ranges(0) = New CharacterRange(0, text.Length)
			sf.SetMeasurableCharacterRanges(ranges)
			regions = graphics.MeasureCharacterRanges(text, font, rectf, sf)
			rectf = regions(0).GetBounds(graphics)
			sf.Dispose()
			For Each rg As Region In regions
				rg.Dispose()
			Next
			' Both the right edge and the height get one extra pixel, and the Single values are
			' rounded to Integer.
			Return New Size(rectf.Right + 1.0F, rectf.Height + 1.0F)
		Catch ex As Exception
		End Try
	End Function

	Public Shared Function getParentFolderName(ByVal path As String) As String
		Dim dirinfo As DirectoryInfo = Directory.GetParent(path)
		' For a root path GetParent returns Nothing, and ToString then throws.
		Dim parentPath As String = dirinfo.ToString()
		Return parentPath
	End Function
	''' <summary>
	'''  gets the  sample rowset from the data table
	''' </summary>
	''' <param name="dt">is a full data table</param>
	''' <param name="keycols"> is an array of columns in the datatable that will be used to select distinct rows</param>
	''' <remarks>this can be used for create sample spreadsheets to be used for labels or asset upload</remarks>
	Public Shared Function getSampleRowset(ByRef dt As DataTable, ByRef keycols As String()) As DataRowCollection
		' Rows are removed from a copy, so the caller's table is left unchanged.
		Dim ds_sample As DataTable = dt.Copy
		Dim ds_Sample_only As DataTable = dt.Clone
		Dim InitialColumns As New ArrayList()
		Dim sqls As String
		Try
			Dim dr(), sample_dr As DataRow
			Dim i As Integer
			If (isValidDatatable(ds_sample)) Then
				' find the first sample row and then select all of the rows including that row
				sample_dr = ds_sample.NewRow
				' Each pass keeps the first remaining row and removes every row sharing its key
				' values, itself included. The result is one row per distinct key combination,
				' with the first occurrence kept in its original order.
				Do While (ds_sample.Rows.Count > 0)
					' import the rows into the sample only table
					ds_Sample_only.ImportRow(ds_sample.Rows(0))
					' With an empty keycols array the filter matches every row, so only the first
					' row is returned.
					sqls = "1 = 1"
					' get the list of matching rows
					For i = 0 To keycols.Length - 1
						If IsDBNull(ds_sample.Rows(0)(keycols(i))) Then
							sqls += " AND " & keycols(i) & " IS NULL"
						Else
							' Single quotes are doubled for the Select filter, and key values are
							' compared as strings.
							sqls += " AND " & keycols(i) & " = '" & Replace(CStr(ds_sample.Rows(0)(keycols(i))), "'", "''") & "'"
						End If
					Next
					dr = ds_sample.Select(sqls)
					If Array.IndexOf(dr, ds_sample.Rows(0)) < 0 Then
						Dim first_row As DataRow = ds_sample.Rows(0)
						Dim key_list As String() = keycols
						dr = ds_sample.Select().Where(Function(r) key_list.All(Function(k) r(k).Equals(first_row(k)))).ToArray()
					End If
					For Each sample_dr In dr
						ds_sample.Rows.Remove(sample_dr)
                    Next
				Loop
			End If
		Catch ex As Exception
			InitialColumns.Clear()
		End Try
		' After an exception, only the rows imported so far are returned.
		Return ds_Sample_only.Rows
	End Function


    Public Shared Function getSeverityColorAsColor(ByRef pdo As Object, ByVal SeverityName As enumSeverityName) As System.Drawing.Color
        Try

            Dim ds_severityRank As DataSet
            Dim sqls As String
            Dim selectionrows() As DataRow
            ds_severityRank = pdo.getSeverityRank
            sqls = "severity_rank='" & Val(SeverityName) & "'"
            selectionrows = ds_severityRank.Tables("q_belmemex_ref_severity_rank").Select(sqls)
            Dim col As Integer = General.convertRGBStringToInteger(CType(selectionrows(0)("lc_color_code"), String))
            ' FromWin32 reads the integer as 0x00BBGGRR. When no row matches, the exception leaves
            ' the default Color.Empty as the result.
            Return System.Drawing.ColorTranslator.FromWin32(col)
        Catch ex As Exception

        End Try
    End Function

    Public Shared Function getHealthLevelColorAsColor(ByRef pdo As Object, ByVal healthLevelName As enumHealthLevel) As System.Drawing.Color
        Dim status_color_id As Integer
        Dim sqls As String
        Dim selectionrows() As DataRow

        Try
            Dim ds_healthlevel As DataSet = pdo.getHealthLevel

            ' Val gives the enum's numeric value, which is matched as a quoted string.
            sqls = "health_lev_type_code='" & Val(healthLevelName) & "'"
            selectionrows = ds_healthlevel.Tables("q_belmemex_health_level_type").Select(sqls)
            status_color_id = General.convertRGBStringToInteger(CType(selectionrows(0)("lc_color_code"), String))
            Return System.Drawing.ColorTranslator.FromWin32(status_color_id)
        Catch ex As Exception
        End Try
    End Function

    Public Shared Function convertDecimalToHex(ByVal inputDec As String, Optional ByVal MinLength As String = "1") As String
        Try
            'Clean up the hex number
            If MinLength > 16 Then MinLength = 16
            Dim strHex As String = Hex(inputDec)

            ' Worked example: "255" with MinLength "4" becomes "FF", padded to "00FF". Non-numeric
            ' input throws and returns "0".
            Do Until strHex.Length >= MinLength
                strHex = "0" & strHex
            Loop

            Return strHex
        Catch : Return "0"
        End Try

    End Function

    Public Shared Function convertHexToDecimal(ByVal inputHex As String) As String
        Try

            'Clean up the hex number
            If InStr(1, inputHex, "&h", CompareMethod.Text) = 0 Then inputHex = "&h" & inputHex
            Return CStr(Val(inputHex))
        Catch : Return "0"
        End Try

    End Function


End Class
