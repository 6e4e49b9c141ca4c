' Builds, measures and exports FarPoint Spread grids for display. The shared helpers render a
' sheet to a Bitmap, find the area its non-empty cells cover, hide rows or columns, save a spread
' to an .xls file or copy it. getImage depends on realSize: the measured extent sets the zoom of
' the active sheet's PrintInfo before OwnerPrintDraw runs. The four panel builders each create a
' new FpSpread with one SheetView and fill it from a summary object or DataSet, reached through
' late-bound component references on the ui object. Each builder gives every row the same measured
' height and widens columns to fit the heading. Each stores {ui reference, dataset} in the sheet's
' Tag, where the MouseDown handlers read it back, and returns Nothing when a step outside its
' inner Try blocks throws.
Imports System.Drawing
Imports System.Windows.Forms
Imports System.IO

''' <summary>
''' Holds only procedures and no fields. setRowsVisible and setColumnsVisible are instance members
''' and need an instance; every other member is Shared.
''' </summary>
Public Class Spreads
    ''' <summary>
    ''' Renders the active sheet into a new fps_width by fps_height bitmap through the owner-print
    ''' path rather than the screen, so the image follows the PrintInfo settings made below. The
    ''' header, border and zoom values are written to the object returned by the sheet's PrintInfo
    ''' property.
    ''' </summary>
    Public Shared Function getImage(ByRef fp_spread As FarPoint.Win.Spread.FpSpread, ByVal fps_width As Integer, ByVal fps_height As Integer, Optional ByVal maximize_image As Boolean = True) As Bitmap
        Dim fps_img As New System.Drawing.Bitmap(fps_width, fps_height)
        Dim fps_graphics As Graphics = Graphics.FromImage(fps_img)
        Dim fps_rect As New Rectangle(0, 0, fps_width, fps_height)
        Dim fps_print_info As FarPoint.Win.Spread.PrintInfo = fp_spread.ActiveSheet.PrintInfo
        Dim last_visible_col As FarPoint.Win.Spread.Column = Nothing

        ' The extent covers only columns and rows up to the last one holding text or covered by a
        ' span, so trailing empty cells do not shrink the zoom.
        Dim actualSize As Size = realSize(fp_spread)

        ' Headers and border are switched off so that the drawn content corresponds to the cell
        ' area realSize measured, which includes no header sizes.
        fps_print_info.ShowColumnHeaders = False
        fps_print_info.ShowRowHeaders = False
        fps_print_info.ShowBorder = False

        ' One scale ratio is computed per axis against the measured size plus 10 pixels, and both
        ' ratios go to lesserOf. Example: a 400x300 target and a 390x190 extent give 400/400 = 1.0
        ' and 300/200 = 1.5. The "/" operator yields Double, so the ratios are not truncated. The
        ' +10 keeps the divisor above zero even for an empty sheet.
        fps_print_info.ZoomFactor = lesserOf(fps_width / (actualSize.Width + 10), fps_height / (actualSize.Height + 10))


        ' When the caller does not want the image maximized, the computed zoom is passed with 1.0
        ' to lesserOf as well. The single-argument overload takes this path by passing False.
        If Not maximize_image Then
            fps_print_info.ZoomFactor = lesserOf(fps_print_info.ZoomFactor, 1.0)
        End If

        Try
            ' Draws page 1 of the active sheet into fps_rect on the bitmap's Graphics object.
            fp_spread.OwnerPrintDraw(fps_graphics, fps_rect, fp_spread.ActiveSheetIndex, 1)
        Catch ex As Exception
            Throw ex
        End Try

        Return fps_img
    End Function

    ''' <summary>
    ''' Forwards the Size's Width and Height to the integer overload. The single-argument overload
    ''' calls this one with realSize and maximize_image False.
    ''' </summary>
    Public Shared Function getImage(ByRef fp_spread As FarPoint.Win.Spread.FpSpread, ByRef fps_size As Size, Optional ByVal maximize_image As Boolean = True) As Bitmap
        'create a bitmap to draw the print graphics on
        Return getImage(fp_spread, fps_size.Width, fps_size.Height, maximize_image)
    End Function

    '''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
    '
    '   Method: getImage
    '
    '   summary:  takes a fpspread object, draws print graphics on it, and then 
    '             returns a bitmap image
    '
    '''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
    Public Shared Function getImage(ByRef fp_spread As FarPoint.Win.Spread.FpSpread) As Bitmap
        'create a bitmap to draw the print graphics on
        Return getImage(fp_spread, realSize(fp_spread), False)
    End Function
    ''' <summary>
    ''' Sets the active cell to row -1 and column -1, an index outside the sheet's cells.
    ''' </summary>
    Public Shared Sub clearSelection(ByRef fp_spread As FarPoint.Win.Spread.FpSpread)
        fp_spread.ActiveSheet.SetActiveCell(-1, -1)
    End Sub

    '   Method: realSize
    '   summary:   returns the size occupied by the fpspread object regardless of whether it is sheet, row, or column headers
    '
    Public Shared Function realSize(ByRef fp_spread As FarPoint.Win.Spread.FpSpread) As Size
        ' Running sums of column widths and row heights, added up from index 0 to the last used
        ' index once the scan is done.
        Dim spread_width As Integer = 0
        Dim spread_height As Integer = 0
        ' Both start at 0, so column 0 and row 0 are counted whenever the sheet has at least one
        ' column or row, even if every cell is empty.
        Dim last_visible_col_index As Integer = 0
        Dim last_visible_row_index As Integer = 0
        ' Reset to True for each column and set False only when a cell's text or a span marks the
        ' column as used.
        Dim is_hidden_col As Boolean = True
        Dim is_hidden_row As Boolean = True
        ' col_span_counter is the number of columns to the right still covered by a multi-column
        ' cell. row_span_counter is the number of rows below still covered by a row-spanning cell.
        ' While either counter is positive, the cells it covers are counted as used without
        ' reading their text.
        Dim col_span_counter As Integer = 0
        Dim row_span_counter As Integer = 0

        ' Columns are visited in index order, so the last assignment to last_visible_col_index
        ' leaves it holding the right-most used column.
        For Each fps_spread_col As FarPoint.Win.Spread.Column In fp_spread.ActiveSheet.Columns
            'assume invisible until real data is found
            is_hidden_col = True
            ' A column inside a span is marked used and its rows are not scanned. The counter
            ' drops by one per such column.
            If col_span_counter > 0 Then
                is_hidden_col = False
                col_span_counter -= 1
            Else
                ' Every row of the column is checked. A cell counts as used when its Text is not
                ' empty, and the highest such row index is kept in last_visible_row_index.
                For row_index As Integer = 0 To (fp_spread.ActiveSheet.RowCount - 1)
                    'check for data every time we're not currently inside a multi-column cell
                    'if data is found, the default visibility setting changes to true
                    If row_span_counter = 0 Then
                        ' Cells are read only while no row span is pending. Rows covered by a
                        ' pending span go to the Else branch instead.
                        If fp_spread.ActiveSheet.Cells.Item(row_index, fps_spread_col.Index).Text <> "" Then
                            is_hidden_col = False
                            last_visible_row_index = greaterOf(last_visible_row_index, row_index)
                            'calculate the rowspan counter if we're reading a data cell
                            row_span_counter = greaterOf(fp_spread.ActiveSheet.Cells.Item(row_index, fps_spread_col.Index).RowSpan - 1, row_span_counter)
                            ' ColumnSpan - 1 is how many columns to the right the cell covers.
                            ' Example: a cell spanning 3 columns offers 2 to greaterOf together
                            ' with the current counter, so the next columns are handled by the
                            ' branch above.
                            col_span_counter = greaterOf(fp_spread.ActiveSheet.Cells.Item(row_index, fps_spread_col.Index).ColumnSpan - 1, col_span_counter)
                        End If
                    Else
                        ' A row covered by a span raises last_visible_row_index even if the row
                        ' itself is empty, so the height sum reaches the bottom of a merged cell.
                        last_visible_row_index = greaterOf(last_visible_row_index, row_index)
                        row_span_counter -= 1
                    End If
                Next
            End If
            ' Only used columns move the index, so empty columns to the right of the last used one
            ' add no width.
            If Not is_hidden_col Then
                last_visible_col_index = fps_spread_col.Index
            End If
        Next

        ' The guard prevents Columns(0) being read on a sheet with no columns. Example: widths 50,
        ' 60, 70 with last_visible_col_index 1 give a width of 50 + 60 = 110.
        If fp_spread.ActiveSheet.Columns.Count > 0 Then
            For col_index As Integer = 0 To last_visible_col_index
                spread_width += fp_spread.ActiveSheet.Columns(col_index).Width
            Next
        End If

        ' Same summation for rows. A sheet with no rows keeps a height of 0.
        If fp_spread.ActiveSheet.Rows.Count > 0 Then
            For row_index As Integer = 0 To last_visible_row_index
                spread_height += fp_spread.ActiveSheet.Rows(row_index).Height
            Next
        End If

        ' The Size holds the cell area only; the row and column headers are not included.
        Return New Size(spread_width, spread_height)

    End Function
    ''' <summary>
    ''' Calls SetRowVisible for each element of row_indices in turn. It returns False as soon as a
    ''' call throws or an element cannot be converted to Integer. Rows handled before the failure
    ''' keep their new visibility. An empty collection returns True.
    ''' </summary>
    Function setRowsVisible(ByRef fp_spread As FarPoint.Win.Spread.FpSpread, ByRef row_indices As ICollection, Optional ByVal make_visible As Boolean = True) As Boolean
        Try

            ' "As Integer" on the loop variable converts each element of the untyped collection,
            ' so non-numeric elements throw here and lead to the False result.
            For Each row_index As Integer In row_indices
                fp_spread.ActiveSheet.SetRowVisible(row_index, make_visible)
            Next

        Catch ex As Exception
            Return False
        End Try
        Return True
    End Function

    ''' <summary>
    ''' Column counterpart of setRowsVisible with the same rules: stops at the first failure, keeps
    ''' earlier changes, returns True when every index succeeds.
    ''' </summary>
    Function setColumnsVisible(ByRef fp_spread As FarPoint.Win.Spread.FpSpread, ByRef col_indices As ICollection, Optional ByVal make_visible As Boolean = True) As Boolean
        Try

            For Each col_index As Integer In col_indices
                fp_spread.ActiveSheet.SetColumnVisible(col_index, make_visible)
            Next

        Catch ex As Exception
            Return False
        End Try
        Return True
    End Function

    ''' <summary>
    ''' Hides rows one at a time, starting from the last, and after each step asks
    ''' GetOwnerPrintPageCount how many pages the active sheet needs for incoming_rectangle. It
    ''' returns the index of the row just hidden once the count is at most 1. Example: with 10 rows
    ''' that fit one page once rows 7 to 9 are hidden, it returns 7, and rows 0 to 6 are the ones
    ''' that fit. Every row hidden on the way, the returned one included, is left with Visible
    ''' False.
    ''' </summary>
    Shared Function getMaxPrintableRows(ByRef fp_spread As FarPoint.Win.Spread.FpSpread, ByRef incoming_graphics As Graphics, ByRef incoming_rectangle As Rectangle) As Integer
        For i As Integer = (fp_spread.ActiveSheet.RowCount - 1) To 0 Step -1
            With fp_spread.ActiveSheet
                .Rows(i).Visible = False
                ' The page count uses the caller's Graphics and rectangle, so the result matches
                ' printing into that same target.
                If fp_spread.GetOwnerPrintPageCount(incoming_graphics, incoming_rectangle, fp_spread.ActiveSheetIndex) <= 1 Then
                    Return i
                End If
            End With
        Next

    End Function

    ''' <summary>
    ''' Column counterpart of getMaxPrintableRows: hides columns from the right until one page
    ''' suffices and returns the index of the column hidden last. Hidden columns stay hidden.
    ''' </summary>
    Shared Function getMaxPrintableColumns(ByRef fp_spread As FarPoint.Win.Spread.FpSpread, ByRef incoming_graphics As Graphics, ByRef incoming_rectangle As Rectangle) As Integer
        Dim last_column_index As Integer = fp_spread.ActiveSheet.ColumnCount - 1

        ' A sheet with no columns returns 0 without asking for a page count.
        If last_column_index < 0 Then
            Return 0
        End If

        For i As Integer = last_column_index To 0 Step -1
            fp_spread.ActiveSheet.Columns(i).Visible = False
            If fp_spread.GetOwnerPrintPageCount(incoming_graphics, incoming_rectangle, fp_spread.ActiveSheetIndex) <= 1 Then
                Return i
            End If
        Next
    End Function

    'used for populating the spreadsheet object with the appropriate nameplate information
    Public Shared Sub InitializeNPGrid(ByVal name_plate_dataset As DataSet, ByRef name_plate_grid_fp_spread As FarPoint.Win.Spread.FpSpread)

        ' Rows.Add inserts num_rows rows at index 1, and the writes fill rows 1 through num_rows,
        ' so rows below them keep their text.
        Dim row_index As Integer = 1 'ignore the header row
        Dim np_row As DataRow
        Dim num_rows As Integer = name_plate_dataset.Tables(0).Rows.Count
        With name_plate_grid_fp_spread.ActiveSheet
            ' Row 0 stays above the inserted block and keeps its content.
            .Rows.Add(row_index, num_rows)

            For Each np_row In name_plate_dataset.Tables(0).Rows
                ' The font comes from row 1, which after the insert is the first inserted row.
                ' Each later row therefore takes the font of the first data row.
                .Cells(row_index, 0).Font = .Cells(1, 0).Font
                .Cells(row_index, 0).Text = np_row.Item("belmemex_point_name_abbr")
                .Cells(row_index, 1).Font = .Cells(1, 1).Font
                ' A DBNull data_value leaves the value cell empty while the name is still written.
                If Not np_row.Item("data_value") Is System.DBNull.Value Then
                    .Cells(row_index, 1).Text = np_row.Item("data_value")
                End If
                ' row_index tracks the DataTable enumeration, so the n-th DataRow lands in sheet
                ' row n.
                row_index += 1
            Next
        End With
    End Sub

    ''' <summary>
    ''' Builds a one-column, read-only grid that summarizes test setup values for the asset in
    ''' ui_ref's active selection. The data comes from the ProcessLayer component's
    ''' TestSetup.getAssetTSSSummary. Rows are an optional heading, then label and value rows for
    ''' MCE Voltage, Probes, CT Ratio, PT Ratio and Configuration. A click anywhere on the grid
    ''' calls TestSetup_MouseDown. A failure outside the inner Try blocks returns Nothing; a failed
    ''' lookup leaves a grid with only the heading row.
    ''' </summary>
    Shared Function CreateTestSetupPanel(ByRef ui_ref As Object,
                                         test_setup_dataset As DataSet,
                                         Optional show_header As Boolean = True,
                                         Optional Header_text As String = Nothing) As FarPoint.Win.Spread.FpSpread

        ' Holds the row of the heading so the placeholder text can be replaced after row heights
        ' are set.
        Dim header_row_index As Short
        Dim spread_width As Integer = 0
        ' Element 0 is read back by TestSetup_MouseDown through the sheet's Tag to reach the
        ' "AssetManager" component.
        Dim test_setup_panel_args() As Object = {ui_ref, test_setup_dataset}

        Try

            ' A caller-supplied heading is used as given; only Nothing falls back to the
            ' MultiLang.Translate result.
            If Header_text Is Nothing Then
                Header_text = MultiLang.Translate("Auto Test Setup")
            End If

            Dim test_setup_spread As New FarPoint.Win.Spread.FpSpread
            Dim ts_spread_sheet As New FarPoint.Win.Spread.SheetView

            Dim hdr_font As New Font(test_setup_spread.Font.FontFamily, test_setup_spread.Font.Size, FontStyle.Bold)
            Dim data_font As New Font(test_setup_spread.Font.FontFamily, test_setup_spread.Font.Size, FontStyle.Regular)

            Dim parent_asset_oid, parent_asset_uuid As String
            Dim current_row As DataRow = Nothing

            Dim row_index As Integer

            ' The handlers read sheets(0).tag(0) from the sending control, so they rely on this
            ' sheet being the one at index 0.
            ts_spread_sheet.Tag = test_setup_panel_args        'this lets you load the dynamic panel whenever a row is clicked on

            test_setup_spread.Sheets.Add(ts_spread_sheet)

            ' The sheet starts empty and rows are appended at Rows.Count, so each new row's index
            ' equals the count before the add.
            ts_spread_sheet.Rows.Count = 0
            ts_spread_sheet.Columns.Count = 1

            ' With ColumnHeaderRowCount set to 0, no header row is shown even though
            ' ColumnHeaderVisible is True.
            ts_spread_sheet.ColumnHeaderVisible = True
            ts_spread_sheet.ColumnHeaderRowCount = 0
            ts_spread_sheet.RowHeaderVisible = False
            ts_spread_sheet.RowHeaderColumnCount = 0

            ' Scroll bars are off because the control height is set later to the sum of all row
            ' heights.
            test_setup_spread.SelectionBlockOptions = FarPoint.Win.Spread.SelectionBlockOptions.None
            test_setup_spread.VerticalScrollBarPolicy = FarPoint.Win.Spread.ScrollBarPolicy.Never
            test_setup_spread.HorizontalScrollBarPolicy = FarPoint.Win.Spread.ScrollBarPolicy.Never
            test_setup_spread.BorderStyle = BorderStyle.None

            ts_spread_sheet.ActiveSkin = New FarPoint.Win.Spread.SheetSkin("temp",
                                                                           Color.Transparent,
                                                                           Color.Transparent,
                                                                           Color.Blue,
                                                                           Color.Transparent,
                                                                           FarPoint.Win.Spread.GridLines.None,
                                                                           Color.Transparent,
                                                                           Color.Black,
                                                                           Color.Transparent,
                                                                           Color.Blue,
                                                                           Color.Transparent,
                                                                           Color.Transparent,
                                                                           True,
                                                                           True,
                                                                           True,
                                                                           True,
                                                                           False)

            ' ui_ref is an Object, so these members are resolved at run time (late binding,
            ' needing Option Strict Off). A missing member throws into the outer Catch and the
            ' method returns Nothing.
            parent_asset_oid = ui_ref.activeselection.asset.asset_org_site
            parent_asset_uuid = ui_ref.activeselection.asset.asset_uuid

            Debug.WriteLine("getting process layer in spreads.vb")

            Dim vPL As Object = ui_ref.getComponentRef("ProcessLayer")


            Dim asset_testsetup_summary_dataset, AssetTestSetup As Object

            ' A failure here is only written to Debug. If the first property read fails,
            ' asset_testsetup_summary_dataset stays Nothing, and the .TS access in the next Try
            ' throws and is swallowed, so the grid keeps just the heading row.
            Try
                Debug.WriteLine("retrieved PL in spreads.vb")
                asset_testsetup_summary_dataset = vPL.AssetTestSetupSummary
                AssetTestSetup = vPL.TestSetup
                Debug.WriteLine("mfinished referencing PL obj")
                ' This call's result replaces the AssetTestSetupSummary value read above whenever
                ' the call succeeds.
                asset_testsetup_summary_dataset = AssetTestSetup.getAssetTSSSummary(parent_asset_oid, parent_asset_uuid)


                Debug.WriteLine("returned from sucessful PL call")
            Catch ex As Exception
                Debug.WriteLine("failed to retrieve PL" & ex.ToString)
            End Try
            ' 0 at this point, since the sheet was created with no rows.
            row_index = ts_spread_sheet.Rows.Count

            If show_header = True Then

                ' The heading takes row 0. Its text is the placeholder "x" until the end, and the
                ' row height below is measured from Cells(0, 0).Text, so the measurement uses the
                ' placeholder, not the final heading.
                ts_spread_sheet.Rows.Add(row_index, 1)
                header_row_index = CType(row_index, Short)
                Dim header_cell As FarPoint.Win.Spread.Cell = ts_spread_sheet.Cells(row_index, 0)
                header_cell.ColumnSpan = 1
                header_cell.HorizontalAlignment = FarPoint.Win.Spread.CellHorizontalAlignment.Center
                header_cell.Text = "x"
                header_cell.Font = hdr_font
                header_cell.ForeColor = Color.Black

            Else

            End If

            Try
                ' Without attributes a single message row is appended after the heading.
                If asset_testsetup_summary_dataset.TS.oTestSetupAttribute.Count = 0 Then
                    row_index = ts_spread_sheet.Rows.Count
                    ts_spread_sheet.Rows.Add(row_index, 1)
                    ts_spread_sheet.Cells(row_index, 0).Text = MultiLang.Translate("No test setup found")

                Else
                    row_index = ts_spread_sheet.Rows.Count
                    ' Twelve rows are appended. With a heading they become rows 1 to 12, and the
                    ' fixed indices 1 to 10 below hold five label and value pairs. Without a
                    ' heading the rows are 0 to 11, and row 0 stays blank.
                    ts_spread_sheet.Rows.Add(row_index, 12)

                    ts_spread_sheet.Cells(1, 0).Text = MultiLang.Translate("MCE Voltage")

                    Dim test_setup_attributes As IEnumerable(Of Object) = asset_testsetup_summary_dataset.TS.oTestSetupAttribute

                    Dim TestSetupValue
                    ' Picks the first attribute whose TSType.TSNCID equals "15" for the MCE
                    ' Voltage value; with no match the value row shows "-". The CT Ratio, PT Ratio
                    ' and Configuration rows repeat this lookup with "1", "7" and "8".
                    TestSetupValue = (From c As Object In test_setup_attributes
                                      Where c.TSType.TSNCID = "15" Select c).FirstOrDefault()


                    If Not TestSetupValue Is Nothing Then
                        ts_spread_sheet.Cells(2, 0).Text = TestSetupValue.TSValueContent.value
                    Else
                        ts_spread_sheet.Cells(2, 0).Text = "-"
                    End If

                    ts_spread_sheet.Cells(3, 0).Text = MultiLang.Translate("Probes")
                    ts_spread_sheet.Cells(4, 0).Text = MultiLang.Translate("None Selected")

                    ' The probe row keeps its "None Selected" text unless a matching probe is
                    ' found.
                    If asset_testsetup_summary_dataset.TSProbes.Count > 0 Then
                        Dim test_setup_probes As IEnumerable(Of Object) = asset_testsetup_summary_dataset.TSProbes
                        Dim TestSetupProbeValue As Object
                        ' When the active test's type id is neither "12" nor "22", probes tied to
                        ' test types -1, 12 and 22 are all skipped. Otherwise only -1 is skipped.
                        ' Example: test type "5" and probes with TestTypeID "12" then "3" selects
                        ' the "3" probe.
                        If Not (ui_ref.activeSelection.test.test_type_id = "12" Or ui_ref.activeSelection.test.test_type_id = "22") Then
                            TestSetupProbeValue = (From c As Object In test_setup_probes
                                                   Where (c.TSTestType.TestTypeID <> "-1" And c.TSTestType.TestTypeID <> "12" And c.TSTestType.TestTypeID <> "22") Select c).FirstOrDefault
                        Else
                            TestSetupProbeValue = (From c As Object In test_setup_probes
                                                   Where (c.TSTestType.TestTypeID <> "-1") Select c).FirstOrDefault
                        End If

                        If (Not TestSetupProbeValue Is Nothing) AndAlso (Not TestSetupProbeValue.Tag Is "") Then
                            ' The selected probe's Tag replaces the "None Selected" text.
                            ts_spread_sheet.Cells(4, 0).Text = TestSetupProbeValue.Tag
                        End If
                    End If

                    ts_spread_sheet.Cells(5, 0).Text = MultiLang.Translate("CT Ratio")

                    Dim TestSetupValue2

                    TestSetupValue2 = (From c As Object In test_setup_attributes
                                       Where c.TSType.TSNCID = "1" Select c).FirstOrDefault()

                    If Not TestSetupValue2 Is Nothing Then
                        ' The attribute's TSValueContent.value is shown as text; rows 5 and 6 form
                        ' the CT Ratio pair.
                        ts_spread_sheet.Cells(6, 0).Text = TestSetupValue2.TSValueContent.value
                    Else
                        ts_spread_sheet.Cells(6, 0).Text = "-"
                    End If

                    ts_spread_sheet.Cells(7, 0).Text = MultiLang.Translate("PT Ratio")

                    Dim TestSetupValue3

                    TestSetupValue3 = (From c As Object In test_setup_attributes
                                       Where c.TSType.TSNCID = "7" Select c).FirstOrDefault()

                    If Not TestSetupValue3 Is Nothing Then
                        ts_spread_sheet.Cells(8, 0).Text = TestSetupValue3.TSValueContent.value
                    Else
                        ts_spread_sheet.Cells(8, 0).Text = "-"
                    End If

                    'Config
                    ts_spread_sheet.Cells(9, 0).Text = MultiLang.Translate("Configuration")

                    Dim TestSetupValueCon

                    TestSetupValueCon = (From c As Object In test_setup_attributes
                                         Where c.TSType.TSNCID = "8" Select c).FirstOrDefault()

                    If Not TestSetupValueCon Is Nothing Then
                        ' This row takes the unit type's BELMEMEXTag rather than value.
                        ts_spread_sheet.Cells(10, 0).Text = TestSetupValueCon.TSValueContent.TSUnitType.BELMEMEXTag
                    Else
                        ts_spread_sheet.Cells(10, 0).Text = "-"
                    End If

                End If
            Catch ex As Exception 'we don't need an error message if there's no test setup

            End Try


            ' Rows 1 to Count - 1 alternate alignment. Odd rows (labels at 1, 3, 5, 7, 9) go left
            ' and even rows (values at 2, 4, 6, 8, 10) are centered. Row 0 is skipped, so the
            ' heading keeps its centered alignment.
            For row_index = 1 To ts_spread_sheet.Rows.Count - 1
                If (row_index Mod 2) = 1 Then
                    ts_spread_sheet.Cells(row_index, 0).HorizontalAlignment = FarPoint.Win.Spread.CellHorizontalAlignment.Left
                Else
                    ts_spread_sheet.Cells(row_index, 0).HorizontalAlignment = FarPoint.Win.Spread.CellHorizontalAlignment.Center
                End If
            Next

            ' The Graphics comes from the new control and is used only for text measurement.
            Dim parent_graphics As Graphics = test_setup_spread.CreateGraphics
            ' One height for every row: the Height of what MeasureDisplayStringWidth returns for
            ' Cells(0, 0)'s text in the bold heading font.
            Dim row_height As Integer = MeasureDisplayStringWidth(parent_graphics, ts_spread_sheet.Cells(0, 0).Text, hdr_font).Height
            Dim total_row_height As Integer = 0

            ' Each row gets the same height and the control height is their plain sum. Example: 13
            ' rows of 15 pixels give 195.
            For Each np_row As FarPoint.Win.Spread.Row In ts_spread_sheet.Rows
                np_row.Height = CType(row_height, Single)

                total_row_height += row_height
            Next

            ' Sizing the control to the rows lets all rows show without the disabled scroll bars.
            test_setup_spread.Height = total_row_height

            'now set the heading (or restore the original heading if we've made it invisible)

            If show_header = True Then
                ' The real heading replaces the "x" placeholder only after the heights are fixed.
                Dim heading_cell As FarPoint.Win.Spread.Cell = ts_spread_sheet.Cells(CType(header_row_index, Integer), 0)
                heading_cell.Text = Header_text
                spread_width = 5 + MeasureDisplayStringWidth(parent_graphics, ts_spread_sheet.Cells(CType(header_row_index, Integer), 0).Text, hdr_font).Width
            End If

            ' Column 0 is set 10 pixels narrower than the control's Width at this point.
            ts_spread_sheet.Columns(0).Width = test_setup_spread.Width - 10

            ' Cells whose text does not fit show it in a floating tip after 100 ms.
            test_setup_spread.TextTipPolicy = FarPoint.Win.Spread.TextTipPolicy.Floating
            test_setup_spread.TextTipDelay = 100


            ' Docked to the top, the grid takes its parent's width and keeps the height set above.
            test_setup_spread.Dock = DockStyle.Top

            ' Read-only mode with restricted rows and columns keeps the grid fixed to the cells
            ' built here.
            ts_spread_sheet.OperationMode = FarPoint.Win.Spread.OperationMode.ReadOnly
            ts_spread_sheet.RestrictColumns = True
            ts_spread_sheet.RestrictRows = True


            ' The whole grid is a single click target; the handler ignores which cell was pressed.
            AddHandler test_setup_spread.MouseDown, AddressOf TestSetup_MouseDown

            ' The hand cursor is set for cells and the row header to show the grid can be clicked.
            test_setup_spread.SetCursor(FarPoint.Win.Spread.CursorType.Normal, Cursors.Hand)
            test_setup_spread.SetCursor(FarPoint.Win.Spread.CursorType.RowHeader, Cursors.Hand)

            Return test_setup_spread

        Catch ex As Exception
            ' Any failure outside the inner Try blocks discards the partly built control and
            ' returns Nothing.
            Return Nothing
        End Try

    End Function

    ''' <summary>
    ''' Builds a two-column nameplate grid (label, value) for the asset in ui_object's active
    ''' selection and returns it inside a Panel sized to the grid. The summary object is read from
    ''' asset_summary_panel when the caller passes one. Otherwise it is fetched through the
    ''' ProcessLayer component's AssetNP.getAssetNPSummary and written back to that ByRef argument
    ''' for reuse. Rows are an optional heading, the asset type, an optional manufacturer, the user
    ''' asset id, then one row per attribute. asset_summary_dataset itself is only kept in the Tag
    ''' for Nameplate_MouseDown.
    ''' </summary>
    Shared Function CreateNamePlatePanel(ByRef ui_object As Object,
                            asset_summary_dataset As DataSet,
                            Optional is_abbreviated As Boolean = True,
                            Optional allow_edit_nameplate As Boolean = True,
                            Optional show_header As Boolean = True,
                            Optional header_text As String = Nothing,
                            Optional include_manufacturer As Boolean = True,
                            Optional ByRef asset_summary_panel As Object = Nothing) As Panel

        Try

            Dim np_spread As New FarPoint.Win.Spread.FpSpread
            Dim np_spread_sheet As New FarPoint.Win.Spread.SheetView
            ' Nameplate_MouseDown reads element 0 to reach "AssetManager" and passes element 1,
            ' this dataset, with "editNamePlateByAssetSummary".
            Dim np_panel_args() As Object = {ui_object, asset_summary_dataset}
            Dim hd_row_index As Short
            ' The heading cell spans both columns.
            Dim hd_col_span As Integer = 2

            If header_text Is Nothing Then
                header_text = MultiLang.Translate("Nameplate Information")
            End If

            np_spread_sheet.Tag = np_panel_args        'this lets you load the dynamic panel whenever a row is clicked on

            np_spread.Sheets.Add(np_spread_sheet)

            np_spread_sheet.Rows.Count = 0
            np_spread_sheet.Columns.Count = 2
            np_spread_sheet.ColumnHeaderVisible = False
            np_spread_sheet.ColumnHeaderRowCount = 0
            np_spread_sheet.RowHeaderVisible = False
            np_spread_sheet.RowHeaderColumnCount = 0

            Dim hdr_font As New Font(np_spread.Font.FontFamily, np_spread.Font.Size, FontStyle.Bold)
            Dim data_font As New Font(np_spread.Font.FontFamily, np_spread.Font.Size, FontStyle.Regular)
            Dim spread_width As Integer = 0

            np_spread.SelectionBlockOptions = FarPoint.Win.Spread.SelectionBlockOptions.None
            np_spread.VerticalScrollBarPolicy = FarPoint.Win.Spread.ScrollBarPolicy.Never
            np_spread.HorizontalScrollBarPolicy = FarPoint.Win.Spread.ScrollBarPolicy.Never
            np_spread.BorderStyle = BorderStyle.None

            ' An editable nameplate uses blue in the two skin slots that take skin_color; a
            ' read-only one uses black there.
            Dim skin_color As Color = Color.Blue

            If allow_edit_nameplate Then
            Else
                skin_color = Color.Black
            End If

            np_spread_sheet.ActiveSkin = New FarPoint.Win.Spread.SheetSkin("temp",
                                                                           Color.White,
                                                                           Color.White,
                                                                           skin_color,
                                                                           Color.Transparent,
                                                                           FarPoint.Win.Spread.GridLines.None,
                                                                           Color.White,
                                                                           Color.Black,
                                                                           Color.White,
                                                                           skin_color,
                                                                           Color.White,
                                                                           Color.White,
                                                                           True,
                                                                           True,
                                                                           True,
                                                                           True,
                                                                           False)

            ' Late-bound reads on the active selection; a missing member throws into the outer
            ' Catch and the method returns Nothing.
            Dim parent_asset_oid As String = ui_object.activeselection.asset.asset_org_site
            Dim parent_asset_uuid As String = ui_object.activeselection.asset.asset_UUID

            Dim np_summary As Object

            ' A non-Nothing asset_summary_panel skips the ProcessLayer call. Callers that keep the
            ' variable between calls fetch the summary only once.
            If asset_summary_panel Is Nothing Then
                Debug.WriteLine("getting process layer in spreads.vb for NP")

                Dim vPL As Object = ui_object.getComponentRef("ProcessLayer")


                ' If the fetch fails, np_summary stays Nothing or holds AssetNameplateSummary. The
                ' later oAsset reads then decide whether the build continues or falls into the
                ' outer Catch.
                Try
                    Debug.WriteLine("retrieved PL in spreads.vb")
                    np_summary = vPL.AssetNameplateSummary
                    Dim AssetNP As Object = vPL.AssetNP
                    Debug.WriteLine("mfinished referencing PL obj")
                    np_summary = AssetNP.getAssetNPSummary(parent_asset_oid, parent_asset_uuid)


                    Debug.WriteLine("returned from sucessful PL call")
                    ' Written back only after a successful call, so a failed fetch leaves the
                    ' caller's variable unchanged.
                    asset_summary_panel = np_summary
                Catch ex As Exception
                    Debug.WriteLine("failed to retrieve PL" & ex.ToString)
                End Try

            Else
                np_summary = asset_summary_panel
            End If

            Dim header_row_index As Integer

            ' 0 here. The same variable is reused as the row cursor in the attribute loop.
            header_row_index = np_spread_sheet.Rows.Count

            If show_header = True Then

                ' The heading holds the placeholder "x" while row 0's text sets the row height;
                ' the real text is written after heights are fixed.
                np_spread_sheet.Rows.Add(header_row_index, 1)
                hd_row_index = CType(header_row_index, Short)
                Dim header_cell As FarPoint.Win.Spread.Cell = np_spread_sheet.Cells(header_row_index, 0)
                header_cell.ColumnSpan = hd_col_span
                header_cell.HorizontalAlignment = FarPoint.Win.Spread.CellHorizontalAlignment.Center
                header_cell.Text = "x"
                header_cell.Font = hdr_font
                header_cell.ForeColor = Color.Black

            Else

            End If


            Dim data_cell_text As String

            'Asset Type, 
            'we pull slightly different data depending on the abbreviation status
            If is_abbreviated Then
                ' A missing oAsset gives the id "0", which matches no Case and shows the "N/A"
                ' text.
                If np_summary.oAsset Is Nothing Then
                    data_cell_text = "0"
                Else
                    ' The id is held as a String, so the Select Case compares strings. Example: id
                    ' 3 becomes "3" and selects the "Wound Mtr." text.
                    data_cell_text = np_summary.oAsset.oBELMEMEXAssetType.BELMEMEXAssetTypeID
                End If
                Dim asset_type_string As String

                'setting the asset type
                Select Case data_cell_text
                    Case "1"
                        asset_type_string = MultiLang.Translate("AC Mtr.")
                    Case "2"
                        asset_type_string = MultiLang.Translate("Sync Mtr.")
                    Case "3"
                        asset_type_string = MultiLang.Translate("Wound Mtr.")
                    Case "4"
                        asset_type_string = MultiLang.Translate("DC Mtr.")
                    Case "5"
                        asset_type_string = MultiLang.Translate("AC Gen.")
                    Case "6"
                        asset_type_string = MultiLang.Translate("Sync Gen.")
                    Case "7"
                        asset_type_string = MultiLang.Translate("Wound Gen.")
                    Case "8"
                        asset_type_string = MultiLang.Translate("DC Gen.")
                    Case Else
                        asset_type_string = MultiLang.Translate("N/A")
                End Select

                AddDataRowToSpreadSheet(np_spread_sheet, MultiLang.Translate("Type"), asset_type_string)
            Else
                ' The full form reads the asset type's Tag with no Nothing check; a missing oAsset
                ' throws here and the method returns Nothing.
                AddDataRowToSpreadSheet(np_spread_sheet, MultiLang.Translate("Asset Type"), np_summary.oAsset.oBELMEMEXAssetType.Tag)
            End If

            If include_manufacturer Then
                ' Names longer than 12 characters are cut to their first 10 plus "..". Example: a
                ' 15-character name becomes 10 characters and "..", 12 in all. A name of exactly
                ' 12 characters is kept whole.
                Dim string_length_threshold As Integer = 10
                Dim man_string = np_summary.oAsset.oManuf.ManufTradeName.ToString
                If man_string.Length > (string_length_threshold + 2) Then
                    man_string = (man_string.Substring(0, string_length_threshold)) + ".."
                End If
                AddDataRowToSpreadSheet(np_spread_sheet, MultiLang.Translate("Manufacturer"), man_string)
            End If
            ' AddDataRowToSpreadSheet shows "-" for a DBNull UserTag.
            AddDataRowToSpreadSheet(np_spread_sheet, MultiLang.Translate("User Asset ID"), np_summary.oAsset.UserTag)
            ' header_row_index is still 0, so this sets the alignment of row 0: the heading when
            ' one is shown, otherwise the type row.
            np_spread_sheet.Cells(header_row_index, 0).HorizontalAlignment = FarPoint.Win.Spread.CellHorizontalAlignment.Left
            np_spread_sheet.Cells(header_row_index, 1).HorizontalAlignment = FarPoint.Win.Spread.CellHorizontalAlignment.Center

            'one row for every attribute, made up of the point name and the point value
            Dim np_attributes As IEnumerable(Of Object) = np_summary.oAsset.oAttribute

            ' Each attribute has its own Try. A failing attribute leaves its appended row partly
            ' filled and the loop moves on.
            For Each oRow As Object In np_attributes
                Try

                    header_row_index = np_spread_sheet.Rows.Count
                    np_spread_sheet.Rows.Add(header_row_index, 1)
                    ' The abbreviated form shows the attribute's ShortTag and the full form shows
                    ' its Tag.
                    If is_abbreviated Then
                        np_spread_sheet.Cells(header_row_index, 0).Text = oRow.ShortTag
                    Else
                        np_spread_sheet.Cells(header_row_index, 0).Text = oRow.Tag
                    End If
                    np_spread_sheet.Cells(header_row_index, 1).Font = data_font

                    ' A DBNull value leaves the value cell empty and keeps the default cell type.
                    If Not oRow.oValueContent.Value Is DBNull.Value Then
                        Dim tmpInt As Integer
                        ' When Decimal parses as an integer, the value cell becomes a
                        ' NumberCellType with that many decimal places. Example: Decimal "2" shows
                        ' a value with two decimals. A non-numeric Decimal gives a plain text
                        ' cell.
                        If Integer.TryParse(oRow.Decimal, tmpInt) Then
                            Dim nctext_cell_type As New FarPoint.Win.Spread.CellType.NumberCellType
                            nctext_cell_type.DecimalPlaces = oRow.Decimal
                            np_spread_sheet.Cells(header_row_index, 1).CellType = nctext_cell_type
                        Else
                            np_spread_sheet.Cells(header_row_index, 1).CellType = New FarPoint.Win.Spread.CellType.TextCellType
                        End If
                        np_spread_sheet.Cells(header_row_index, 1).Text = oRow.oValueContent.Value

                    End If

                    np_spread_sheet.Cells(header_row_index, 0).HorizontalAlignment = FarPoint.Win.Spread.CellHorizontalAlignment.Left
                    np_spread_sheet.Cells(header_row_index, 0).ColumnSpan = 1

                    np_spread_sheet.Cells(header_row_index, 1).HorizontalAlignment = FarPoint.Win.Spread.CellHorizontalAlignment.Center

                    ' Both cells carry the attribute object itself in Tag, so the cell holds its
                    ' source item.
                    np_spread_sheet.Cells(header_row_index, 0).Tag = oRow
                    np_spread_sheet.Cells(header_row_index, 1).Tag = oRow
                Catch ex As Exception

                End Try
            Next


            Dim parent_graphics As Graphics = np_spread.CreateGraphics
            ' Same height scheme as the test setup grid: one measured height from row 0's text in
            ' the heading font.
            Dim row_height As Integer = MeasureDisplayStringWidth(parent_graphics, np_spread_sheet.Cells(0, 0).Text, hdr_font).Height
            Dim total_row_height As Integer = 0

            ' Heights are summed with no extra spacing. Example: 8 rows of 16 pixels give a
            ' control 128 pixels high.
            For Each np_row As FarPoint.Win.Spread.Row In np_spread_sheet.Rows
                np_row.Height = CType(row_height, Single)

                total_row_height += (row_height)
            Next

            np_spread.Height = total_row_height

            Dim np_default_widths(1) As Integer
            ' Each column starts at its preferred width plus 10 pixels of margin.
            np_default_widths(0) = CInt(np_spread_sheet.Columns(0).GetPreferredWidth + 10)
            np_default_widths(1) = CInt(np_spread_sheet.Columns(1).GetPreferredWidth + 10)


            'now set the heading (or restore the original heading if we've made it invisible)
            If show_header = True Then
                Dim heading_cell As FarPoint.Win.Spread.Cell = np_spread_sheet.Cells(CType(hd_row_index, Integer), 0)
                heading_cell.Text = header_text
                ' spread_width is the heading's measured width plus 5. Without a heading it stays
                ' 0 and the columns are never widened.
                spread_width = 5 + MeasureDisplayStringWidth(parent_graphics, np_spread_sheet.Cells(CType(hd_row_index, Integer), 0).Text, hdr_font).Width
            End If

            ' When the heading is wider than both columns, half the shortfall is added to each.
            ' Example: widths 60 and 70 with spread_width 171 leave a shortfall of 41. Each column
            ' gets 20.5, and the Integer assignment rounds 80.5 to 80 and 90.5 to 90, ending one
            ' pixel under spread_width.
            If np_default_widths(0) + np_default_widths(1) < spread_width Then
                Dim scaling_factor As Integer = spread_width - (np_default_widths(0) + np_default_widths(1))
                np_default_widths(0) += scaling_factor / 2
                np_default_widths(1) += scaling_factor / 2
            End If

            np_spread_sheet.Columns(0).Width = CType(np_default_widths(0), Single)
            np_spread_sheet.Columns(1).Width = CType(np_default_widths(1), Single)
            ' The control width is the sum of the final column widths, which the panel copies
            ' below.
            np_spread.Width = CInt(np_spread_sheet.Columns(0).Width + np_spread_sheet.Columns(1).Width)

            np_spread.TextTipPolicy = FarPoint.Win.Spread.TextTipPolicy.Floating
            np_spread.TextTipDelay = 100

            Dim np_panel As New Panel
            np_panel.Controls.Add(np_spread)

            np_spread.Dock = DockStyle.Top

            np_spread_sheet.OperationMode = FarPoint.Win.Spread.OperationMode.ReadOnly
            np_spread_sheet.RestrictColumns = True
            np_spread_sheet.RestrictRows = True

            ' Only an editable nameplate gets the click handler and hand cursor; a read-only one
            ' shows the arrow cursor and ignores clicks.
            If allow_edit_nameplate Then
                AddHandler np_spread.MouseDown, AddressOf Nameplate_MouseDown
                np_spread.SetCursor(FarPoint.Win.Spread.CursorType.Normal, Cursors.Hand)
                np_spread.SetCursor(FarPoint.Win.Spread.CursorType.RowHeader, Cursors.Hand)
            Else
                np_spread.SetCursor(FarPoint.Win.Spread.CursorType.Normal, Cursors.Arrow)
                np_spread.SetCursor(FarPoint.Win.Spread.CursorType.RowHeader, Cursors.Arrow)
            End If
            ' The panel matches the grid's size. AutoScroll adds scroll bars if the panel is later
            ' made smaller than the grid.
            np_panel.Height = np_spread.Height
            np_panel.Width = np_spread.Width
            np_panel.AutoScroll = True

            Return np_panel

        Catch
            Return Nothing
        End Try


    End Function

    ''' <summary>
    ''' Appends one label and value row at the bottom of spread_view, with the label left-aligned in
    ''' column 0 and the value centered in column 1. A DBNull value shows "-". A Nothing field_value
    ''' makes the Equals call throw; the error goes to Debug.DisplayError and the appended row keeps
    ''' only its label.
    ''' </summary>
    Private Shared Sub AddDataRowToSpreadSheet(ByRef spread_view As FarPoint.Win.Spread.SheetView,
                                               ByVal field_display As String,
                                               ByVal field_value As Object)

        Try
            Dim row_index As Integer = spread_view.Rows.Count
            spread_view.Rows.Add(row_index, 1)
            spread_view.Cells(row_index, 0).HorizontalAlignment = FarPoint.Win.Spread.CellHorizontalAlignment.Left
            spread_view.Cells(row_index, 1).HorizontalAlignment = FarPoint.Win.Spread.CellHorizontalAlignment.Center
            spread_view.Cells(row_index, 0).Text = field_display
            If field_value.Equals(System.DBNull.Value) Then
                spread_view.Cells(row_index, 1).Text = "-"
            Else
                spread_view.Cells(row_index, 1).Text = field_value
            End If


        Catch ex As Exception
            Debug.DisplayError(ex, "")
        End Try

    End Sub


    ''' <summary>
    ''' Click handler for model nameplate grids. sender is read late-bound: sheets(0).tag(0) is the
    ''' ui reference and tag(1) the model dataset, which goes to AssetManager's methodInterface with
    ''' "showModelNamePlate". It has no Try, so a failure propagates out of the MouseDown event.
    ''' </summary>
    Friend Shared Sub modelNameplate_MouseDown(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs)
        Dim spread_panel_args As Object = sender.sheets(0).tag(0)
        Dim AM As Object = spread_panel_args.getComponentRef("AssetManager")
        AM.methodInterface("showModelNamePlate", sender.sheets(0).tag(1))
    End Sub


    ''' <summary>
    ''' Click handler for nameplate grids. It sends the asset summary dataset in tag(1) with
    ''' "editNamePlateByAssetSummary"; any mouse button or cell triggers it.
    ''' </summary>
    Friend Shared Sub Nameplate_MouseDown(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs)
        Dim spread_panel_args As Object = sender.sheets(0).tag(0)
        Dim AM As Object = spread_panel_args.getComponentRef("AssetManager")
        AM.methodInterface("editNamePlateByAssetSummary", sender.sheets(0).tag(1))
    End Sub

    ''' <summary>
    ''' Click handler for the test setup grid. It sends the fixed argument 2 with
    ''' "testSelectionSkipMtap" and does not read tag(1). Failures are reported through
    ''' Debug.DisplayError and an InformUser message instead of propagating.
    ''' </summary>
    Friend Shared Sub TestSetup_MouseDown(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs)
        Try
            Dim spread_panel_args As Object = sender.sheets(0).tag(0)
            Dim AM As Object = spread_panel_args.getComponentRef("AssetManager")
            AM.methodInterface("testSelectionSkipMtap", 2)
        Catch ex As Exception
            Debug.DisplayError(ex, "")
            InformUser.Exception(MultiLang.Translate("An error occurred while attempting to open the test selection screen"), , "Error")
        End Try
    End Sub


    '''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''     
    '   Method: InitializeNPListView
    '   summary: populates the listview control with the appropriate values for nameplate
    '   
    '            this is currently being set up so it can be deleted if we stay with fpGrid for 
    '            np operations
    Public Shared Sub InitializeNPListView(ByVal name_plate_dataset As DataSet, ByRef name_plate_list_view As ListView)
        Dim row_index As Integer = 1 'ignore the header row
        Dim np_row As DataRow
        Try
            ' The Try ignores a list view with fewer than two columns, which would throw on the
            ' index.
            name_plate_list_view.Columns(0).Width = 70
            name_plate_list_view.Columns(1).Width = 60
        Catch ex As Exception

        End Try
        Dim num_rows As Integer = name_plate_dataset.Tables(0).Rows.Count

        ' Each DataRow adds exactly one item with image index 1, so the list keeps the table's row
        ' order and count. DBNull in either field shows as an empty string.
        For Each np_row In name_plate_dataset.Tables(0).Rows
            row_index += 1
            ' "And" evaluates both comparisons. Both are plain Is tests, so neither can throw
            ' here.
            If np_row.Item("belmemex_point_name_abbr") Is System.DBNull.Value And np_row.Item("data_value") Is System.DBNull.Value Then
                Dim nullLIitem As New ListViewItem("", 1)
                nullLIitem.SubItems.Add("")

                name_plate_list_view.Items.Add(nullLIitem)
            Else
                ' No name but a value: the item text is empty and the value goes in the sub-item.
                If np_row.Item("belmemex_point_name_abbr") Is System.DBNull.Value Then
                    Dim li_item As New ListViewItem("", 1)
                    li_item.SubItems.Add(np_row.Item("data_value"))

                    name_plate_list_view.Items.Add(li_item)
                Else
                    ' Name but no value: the sub-item is an empty string, so the second column
                    ' stays blank.
                    If np_row.Item("data_value") Is System.DBNull.Value Then
                        Dim nullLIitem As New ListViewItem(np_row.Item("belmemex_point_name_abbr").ToString, 1)
                        nullLIitem.SubItems.Add("")
                        name_plate_list_view.Items.Add(nullLIitem)

                    Else

                        Dim li_item As New ListViewItem(np_row.Item("belmemex_point_name_abbr").ToString, 1)
                        li_item.SubItems.Add(np_row.Item("data_value"))
                        name_plate_list_view.Items.Add(li_item)

                    End If
                End If
            End If
        Next
    End Sub

    '''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''     
    '   Method: defaultGridSetup
    '   summary: sets the basic properties for objects we use in a lot, including:
    '            cursor type
    '            active sheet mode
    '
    Public Shared Sub defaultGridSetup(ByRef fp_spread As FarPoint.Win.Spread.FpSpread,
                                        Optional operation_mode As FarPoint.Win.Spread.OperationMode = FarPoint.Win.Spread.OperationMode.ReadOnly)
        ' Sets the active sheet's operation mode, ReadOnly unless the caller passes another, and
        ' arrow cursors for cells, row header and column header. Failures, such as a spread
        ' without an active sheet, are ignored.
        Try
            With fp_spread.ActiveSheet

                .OperationMode = operation_mode
                fp_spread.SetCursor(FarPoint.Win.Spread.CursorType.Normal, Cursors.Arrow)
                fp_spread.SetCursor(FarPoint.Win.Spread.CursorType.RowHeader, Cursors.Arrow)
                fp_spread.SetCursor(FarPoint.Win.Spread.CursorType.ColumnHeader, Cursors.Arrow)
            End With
        Catch ex As Exception

        End Try


    End Sub


    '''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
    '
    '  summary: saves the data in a spread object to a user-specified location in Excel 
    '           format
    '
    '''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
    'it looks like fpSpread has its own export fuctions and doesn't require imported MSExcel
    Public Shared Sub SaveToExcel(ByRef fp_spread As FarPoint.Win.Spread.FpSpread, ByVal file_name As String, Optional file_type_name As String = Nothing)

        ' A caller-supplied type name is used as given in the filter text.
        If file_type_name Is Nothing Then
            file_type_name = MultiLang.Translate("Excel")
        End If
        Try

            Dim msgString As String
            Dim fileDlg As New SaveFileDialog
            Dim result As DialogResult
            Dim msgTitle, myFilter, strFileName, extStr, initialDir As String

            Dim cur_file_exists As Boolean = False
            msgTitle = MultiLang.Translate("Save To Excel File")

            ' The dialog filters on .xls and opens in c:\ unless the suggested file_name sets a
            ' path.
            extStr = ".xls"
            initialDir = "c:\"

            ' Example: file_type_name "Excel" gives the filter "Excel files (*.xls)|*.xls".
            myFilter = file_type_name & " files (*" & extStr & ")|*" & extStr
            fileDlg.InitialDirectory = initialDir
            fileDlg.Title = MultiLang.Translate("Please Select Location For Your New MCEGold Database")
            fileDlg.Filter = myFilter
            fileDlg.FileName = file_name

            ' The dialog reopens until the user picks a path that does not exist. Cancel leaves
            ' without saving or showing a message, and an existing file is never overwritten from
            ' here.
            Do

                result = fileDlg.ShowDialog()
                If result <> DialogResult.OK Then Exit Sub
                strFileName = fileDlg.FileName

                cur_file_exists = File.Exists(strFileName)
                If cur_file_exists Then
                    msgString = MultiLang.Translate("File aready exists.  Please select a different name or location.")
                    MessageBox.Show(msgString, msgTitle, MessageBoxButtons.OK, MessageBoxIcon.Information)


                End If
            Loop Until cur_file_exists = False


            ' SaveExcel's Boolean result picks the completion or failure message; an exception
            ' instead shows the "Save Error" box in the Catch.
            Dim saveReturn As Boolean = fp_spread.SaveExcel(strFileName)


            If saveReturn = True Then
                msgString = MultiLang.Translate("Save completed.")
            Else
                msgString = MultiLang.Translate("Unable to save.")
            End If
            MessageBox.Show(msgString, msgTitle, MessageBoxButtons.OK, MessageBoxIcon.Information)

        Catch ex As Exception
            MessageBox.Show(MultiLang.Translate("Error in saving to Excel file."), MultiLang.Translate("Save Error"), MessageBoxButtons.OK, MessageBoxIcon.Information)
        End Try


    End Sub

    ''' <summary>
    ''' Copies through serialization: Save writes from_fp_pread into a MemoryStream, and a new
    ''' FpSpread opens that stream. Any failure returns Nothing.
    ''' </summary>
    Public Shared Function copyActiveSheetToNewSpread(ByVal from_fp_pread As FarPoint.Win.Spread.FpSpread) As FarPoint.Win.Spread.FpSpread
        Try
            Dim new_spread As New FarPoint.Win.Spread.FpSpread
            Dim temp_stream As New MemoryStream
            from_fp_pread.Save(temp_stream, False)
            ' Save leaves the position at the end of the written data, so it is reset to 0 for
            ' Open to read from the start.
            temp_stream.Position = 0
            new_spread.Open(temp_stream)
            temp_stream = Nothing

            Return new_spread

        Catch ex As Exception
            Return Nothing
        End Try
    End Function


    ''' <summary>
    ''' Three-column variant (name, value, unit) built from DataSet tables rather than the summary
    ''' object. Both the grid and the panel dock to the right. It returns Nothing when a step
    ''' outside the per-row Try fails, including an empty q_belmemex_as_sum or asset table.
    ''' </summary>
    Public Shared Function CreateNamePlatePanelChangeTextColor(ByRef ui_object As Object,
                            asset_summary_dataset As DataSet,
                            Optional is_abbreviated As Boolean = True,
                            Optional allow_edit_nameplate As Boolean = True,
                            Optional show_header As Boolean = True,
                            Optional header_text As String = Nothing) As Panel

        ' hd_row_index keeps the heading row so its "x" placeholder can be replaced after heights
        ' are set.
        Dim hd_row_index As Short
        ' The heading cell spans all three columns.
        Dim hd_col_span As Integer = 3
        Dim spread_width As Integer = 0

        Dim labelType As String
        Try

            Dim np_spread As New FarPoint.Win.Spread.FpSpread
            Dim np_spread_sheet As New FarPoint.Win.Spread.SheetView
            ' Nameplate_MouseDown passes element 1, this dataset, to AssetManager.
            Dim np_panel_args() As Object = {ui_object, asset_summary_dataset}

            If header_text Is Nothing Then
                header_text = MultiLang.Translate("Nameplate Information")
            End If

            np_spread_sheet.Tag = np_panel_args        'this lets you load the dynamic panel whenever a row is clicked on

            np_spread.Sheets.Add(np_spread_sheet)

            np_spread_sheet.Rows.Count = 0
            np_spread_sheet.Columns.Count = 3
            np_spread_sheet.ColumnHeaderVisible = False
            np_spread_sheet.ColumnHeaderRowCount = 0
            np_spread_sheet.RowHeaderVisible = False
            np_spread_sheet.RowHeaderColumnCount = 0

            Dim hdr_font As New Font(np_spread.Font.FontFamily, np_spread.Font.Size, FontStyle.Bold)
            Dim data_font As New Font(np_spread.Font.FontFamily, np_spread.Font.Size, FontStyle.Regular)


            np_spread.SelectionBlockOptions = FarPoint.Win.Spread.SelectionBlockOptions.None
            np_spread.VerticalScrollBarPolicy = FarPoint.Win.Spread.ScrollBarPolicy.Never
            np_spread.HorizontalScrollBarPolicy = FarPoint.Win.Spread.ScrollBarPolicy.Never
            np_spread.BorderStyle = BorderStyle.None

            If allow_edit_nameplate Then
                np_spread_sheet.ActiveSkin = New FarPoint.Win.Spread.SheetSkin("temp",
                                                                               Color.White,
                                                                               Color.White,
                                                                               Color.Black,
                                                                               Color.Transparent,
                                                                               FarPoint.Win.Spread.GridLines.None,
                                                                               Color.White,
                                                                               Color.Black,
                                                                               Color.White,
                                                                               Color.Black,
                                                                               Color.White,
                                                                               Color.White,
                                                                               True,
                                                                               True,
                                                                               True,
                                                                               True,
                                                                               False)
            Else
                np_spread_sheet.ActiveSkin = New FarPoint.Win.Spread.SheetSkin("temp",
                                                                               Color.White,
                                                                               Color.White,
                                                                               Color.Black,
                                                                               Color.Transparent,
                                                                               FarPoint.Win.Spread.GridLines.None,
                                                                               Color.White,
                                                                               Color.Black,
                                                                               Color.White,
                                                                               Color.Black,
                                                                               Color.White,
                                                                               Color.White,
                                                                               True,
                                                                               True,
                                                                               True,
                                                                               True,
                                                                               False)
            End If

            ' The "pdl" component supplies the asset list read below. It is late-bound, so a
            ' missing member fails into the outer Catch.
            Dim vPL As Object = ui_object.getComponentRef("pdl")

            Dim SvrOid, str_of_assets As String

            SvrOid = asset_summary_dataset.Tables("q_belmemex_as_sum").Rows(0).Item("asset_org_site")
            ' Row 0's asset_UUID is the only asset requested from getAssetsList. An empty
            ' q_belmemex_as_sum table throws here.
            str_of_assets = asset_summary_dataset.Tables("q_belmemex_as_sum").Rows(0).Item("asset_UUID").ToString

            Dim GetAssetDS As DataSet
            GetAssetDS = vPL.getAssetsList("", str_of_assets)

            Dim current_row As DataRow = Nothing
            Dim Table As DataRow()

            ' An empty filter returns every row, sorted by ordering_seq ascending; this order sets
            ' the display order of the point rows.
            Table = asset_summary_dataset.Tables("q_belmemex_as_sum").Select("", "ordering_seq ASC")

            Dim row_index As Integer
            row_index = np_spread_sheet.Rows.Count


            If show_header = True Then

                ' Two rows are inserted. The heading takes row 0, and row 1 stays empty as a gap
                ' before the type row.
                np_spread_sheet.Rows.Add(row_index, 2)
                hd_row_index = CType(row_index, Short)
                Dim header_cell As FarPoint.Win.Spread.Cell = np_spread_sheet.Cells(row_index, 0)
                header_cell.ColumnSpan = hd_col_span
                header_cell.HorizontalAlignment = FarPoint.Win.Spread.CellHorizontalAlignment.Center
                header_cell.Text = "x"
                header_cell.Font = hdr_font
                header_cell.ForeColor = Color.Black
            Else

            End If

            ' The type row is row 2 with a heading and row 0 without one.
            row_index = np_spread_sheet.Rows.Count

            np_spread_sheet.Rows.Add(row_index, 1)
            np_spread_sheet.Cells(row_index, 0).Font = data_font
            np_spread_sheet.Cells(row_index, 0).ForeColor = Color.Black
            np_spread_sheet.Cells(row_index, 1).Font = data_font
            np_spread_sheet.Cells(row_index, 1).ForeColor = Color.Black
            np_spread_sheet.Cells(row_index, 2).Font = data_font
            np_spread_sheet.Cells(row_index, 2).ForeColor = Color.Black

            'this datatable has one row for every used test point
            'each row in this datatable is made up of the point name, the point value and the unit

            Dim asset_type_string As String
            If is_abbreviated Then
                np_spread_sheet.Cells(row_index, 0).Text = MultiLang.Translate("Type")
                ' The type id comes from row 0 of the "asset" table returned by getAssetsList; an
                ' empty table throws into the outer Catch.
                labelType = GetAssetDS.Tables("asset").Rows(0).Item("belmemex_as_type_id")
                Select Case labelType
                    ' Unlike the abbreviated names in CreateNamePlatePanel, the ids "1" to "8" map
                    ' to the full type names; any other value shows "N/A".
                    Case "1"
                        asset_type_string = MultiLang.Translate("AC Induction Motor")
                    Case "2"
                        asset_type_string = MultiLang.Translate("Synchronous Motor")
                    Case "3"
                        asset_type_string = MultiLang.Translate("Wound Rotor Motor")
                    Case "4"
                        asset_type_string = MultiLang.Translate("DC Motor")
                    Case "5"
                        asset_type_string = MultiLang.Translate("AC Induction Generator")
                    Case "6"
                        asset_type_string = MultiLang.Translate("Synchronous Generator")
                    Case "7"
                        asset_type_string = MultiLang.Translate("Wound Rotor Generator")
                    Case "8"
                        asset_type_string = MultiLang.Translate("DC Generator")
                    Case Else
                        asset_type_string = MultiLang.Translate("N/A")
                End Select
            Else
                np_spread_sheet.Cells(row_index, 0).Text = MultiLang.Translate("Asset Type")
                asset_type_string = GetAssetDS.Tables("asset").Rows(0).Item("belmemex_as_type_name")
            End If
            np_spread_sheet.Cells(row_index, 1).Text = asset_type_string
            np_spread_sheet.Cells(row_index, 0).HorizontalAlignment = FarPoint.Win.Spread.CellHorizontalAlignment.Left
            np_spread_sheet.Cells(row_index, 1).HorizontalAlignment = FarPoint.Win.Spread.CellHorizontalAlignment.Center
            np_spread_sheet.Cells(row_index, 2).HorizontalAlignment = FarPoint.Win.Spread.CellHorizontalAlignment.Left

            ' current_row is still Nothing here, so the type row's three cells carry a Nothing
            ' Tag.
            np_spread_sheet.Cells(row_index, 0).Tag = current_row
            np_spread_sheet.Cells(row_index, 1).Tag = current_row
            np_spread_sheet.Cells(row_index, 2).Tag = current_row

            ' Each sorted row adds one grid row. Alignment and tags are set outside the inner Try,
            ' so a row whose content fails is still aligned and tagged.
            For Each current_row In Table
                Try
                    row_index = np_spread_sheet.Rows.Count
                    np_spread_sheet.Rows.Add(row_index, 1)
                    np_spread_sheet.Cells(row_index, 0).Text = current_row.Item("belmemex_point_name")

                    np_spread_sheet.Cells(row_index, 1).Font = data_font
                    np_spread_sheet.Cells(row_index, 1).ForeColor = Color.Black
                    np_spread_sheet.Cells(row_index, 2).Font = data_font
                    np_spread_sheet.Cells(row_index, 2).ForeColor = Color.Black

                    ' A DBNull data_value leaves both the value and unit cells empty.
                    If Not current_row.Item("data_value") Is System.DBNull.Value Then

                        'these next few lines are to filter the number display for purely numeric data
                        If Not current_row.Item("decimal_point") Is DBNull.Value Then
                            Dim nctext_cell_type As New FarPoint.Win.Spread.CellType.NumberCellType
                            nctext_cell_type.DecimalPlaces = current_row.Item("decimal_point")
                            np_spread_sheet.Cells(row_index, 1).CellType = nctext_cell_type
                        Else
                            np_spread_sheet.Cells(row_index, 1).CellType = New FarPoint.Win.Spread.CellType.TextCellType
                        End If
                        np_spread_sheet.Cells(row_index, 2).CellType = New FarPoint.Win.Spread.CellType.TextCellType
                        np_spread_sheet.Cells(row_index, 1).Text = current_row.Item("data_value")
                        ' Column 2 holds the unit abbreviation from belmemex_eu_name_abbr.
                        np_spread_sheet.Cells(row_index, 2).Text = current_row.Item("belmemex_eu_name_abbr")
                    End If

                Catch
                End Try

                np_spread_sheet.Cells(row_index, 0).HorizontalAlignment = FarPoint.Win.Spread.CellHorizontalAlignment.Left
                np_spread_sheet.Cells(row_index, 1).HorizontalAlignment = FarPoint.Win.Spread.CellHorizontalAlignment.Center
                np_spread_sheet.Cells(row_index, 2).HorizontalAlignment = FarPoint.Win.Spread.CellHorizontalAlignment.Left
                np_spread_sheet.Cells(row_index, 0).Tag = current_row
                np_spread_sheet.Cells(row_index, 1).Tag = current_row
                np_spread_sheet.Cells(row_index, 2).Tag = current_row

            Next


            Dim parent_graphics As Graphics = np_spread.CreateGraphics
            Dim row_height As Integer = MeasureDisplayStringWidth(parent_graphics, np_spread_sheet.Cells(0, 0).Text, hdr_font).Height
            Dim total_row_height As Integer = 0

            For Each np_row As FarPoint.Win.Spread.Row In np_spread_sheet.Rows
                np_row.Height = CType(row_height, Single)

                ' Each row adds 2 pixels beyond its own height to the total. Example: 10 rows of
                ' 15 pixels make the control 170 pixels high, not 150.
                total_row_height += (row_height + 2)
            Next

            np_spread.Height = total_row_height

            Dim np_default_widths(2) As Integer
            ' Each of the three columns starts at its preferred width plus 10 pixels.
            np_default_widths(0) = CInt(np_spread_sheet.Columns(0).GetPreferredWidth + 10)
            np_default_widths(1) = CInt(np_spread_sheet.Columns(1).GetPreferredWidth + 10)
            np_default_widths(2) = CInt(np_spread_sheet.Columns(2).GetPreferredWidth + 10)

            'now set the heading (or restore the original heading if we've made it invisible)
            If show_header = True Then
                Dim heading_cell As FarPoint.Win.Spread.Cell = np_spread_sheet.Cells(CType(hd_row_index, Integer), 0)
                heading_cell.Text = header_text
                spread_width = 5 + MeasureDisplayStringWidth(parent_graphics, np_spread_sheet.Cells(CType(hd_row_index, Integer), 0).Text, hdr_font).Width
            End If

            ' When the heading is wider than the three columns together, a third of the shortfall
            ' is added to each.
            If np_default_widths(0) + np_default_widths(1) + np_default_widths(2) < spread_width Then
                Dim scaling_factor As Integer = spread_width - (np_default_widths(0) + np_default_widths(1) + np_default_widths(2))
                ' The shortfall divided by 3 is a Double, and the Integer assignment rounds it.
                ' Example: a shortfall of 10 adds 3.33, rounded to 3, to each column, 9 in all.
                np_default_widths(0) += scaling_factor / 3
                np_default_widths(1) += scaling_factor / 3
                np_default_widths(2) += scaling_factor / 3
            End If

            np_spread_sheet.Columns(0).Width = CType(np_default_widths(0), Single)
            np_spread_sheet.Columns(1).Width = CType(np_default_widths(1), Single)
            np_spread_sheet.Columns(2).Width = CType(np_default_widths(2), Single)
            ' The control width is the sum of the three final column widths.
            np_spread.Width = CInt(np_spread_sheet.Columns(0).Width + np_spread_sheet.Columns(1).Width + np_spread_sheet.Columns(2).Width)

            np_spread.TextTipPolicy = FarPoint.Win.Spread.TextTipPolicy.Floating
            np_spread.TextTipDelay = 100

            Dim np_panel As New Panel
            np_panel.Controls.Add(np_spread)
            ' Docked right inside the panel, the grid keeps its width and fills the panel's
            ' height.
            np_spread.Dock = DockStyle.Right

            np_spread_sheet.OperationMode = FarPoint.Win.Spread.OperationMode.ReadOnly
            np_spread_sheet.RestrictColumns = True
            np_spread_sheet.RestrictRows = True

            ' The editable and read-only skins are the same, so editability shows only through the
            ' click handler and the hand cursor.
            If allow_edit_nameplate Then
                AddHandler np_spread.MouseDown, AddressOf Nameplate_MouseDown
                np_spread.SetCursor(FarPoint.Win.Spread.CursorType.Normal, Cursors.Hand)
                np_spread.SetCursor(FarPoint.Win.Spread.CursorType.RowHeader, Cursors.Hand)
            Else
                np_spread.SetCursor(FarPoint.Win.Spread.CursorType.Normal, Cursors.Arrow)
                np_spread.SetCursor(FarPoint.Win.Spread.CursorType.RowHeader, Cursors.Arrow)
            End If

            np_panel.Height = np_spread.Height
            np_panel.Width = np_spread.Width
            np_panel.AutoScroll = True
            ' The panel itself also docks right within whatever container receives it.
            np_panel.Dock = DockStyle.Right

            Return np_panel

        Catch
            Return Nothing
        End Try

    End Function

    ''' <summary>
    ''' For every sheet, sizes each row-header row to its preferred height and each column-header
    ''' column to its preferred width, centering both. Sheets without header rows or columns are
    ''' left as they are.
    ''' </summary>
    Public Shared Sub SetPreferredRowWidthAndColumnHeight(ByRef fp_spread As FarPoint.Win.Spread.FpSpread)

        For Each sheet As FarPoint.Win.Spread.SheetView In fp_spread.Sheets
            For Each row As FarPoint.Win.Spread.Row In sheet.RowHeader.Rows
                row.Height = row.GetPreferredHeight
                row.VerticalAlignment = FarPoint.Win.Spread.CellVerticalAlignment.Center
                row.HorizontalAlignment = FarPoint.Win.Spread.CellHorizontalAlignment.Center
            Next
            For Each col As FarPoint.Win.Spread.Column In sheet.ColumnHeader.Columns
                col.Width = col.GetPreferredWidth
                col.HorizontalAlignment = FarPoint.Win.Spread.CellHorizontalAlignment.Center
                col.VerticalAlignment = FarPoint.Win.Spread.CellVerticalAlignment.Center
            Next

        Next

    End Sub


    ''' <summary>
    ''' Two-column model nameplate grid. The type row reads row 0 of q_belmemex_mod_sum_chr and
    ''' q_belmemex_model_list. The controls are created before the Try; a failure inside it returns
    ''' Nothing.
    ''' </summary>
    Public Shared Function CreateModelNamePlatePanel(ByRef ui_ref As Object,
                            model_summary_dataset As DataSet,
                            Optional is_abbreviated As Boolean = True,
                            Optional allow_edit_np As Boolean = True,
                            Optional show_header As Boolean = True,
                            Optional Header_text As String = Nothing) As Panel

        ' Created before the Try, so a failure inside it returns Nothing and the partly configured
        ' control is discarded.
        Dim np_spread As New FarPoint.Win.Spread.FpSpread
        Dim np_spread_sheet As New FarPoint.Win.Spread.SheetView
        Dim hd_row_index As Short
        Dim hd_col_span As Integer = 2
        Dim spread_width As Integer = 0
        ' modelNameplate_MouseDown reads element 0 for AssetManager and passes element 1, this
        ' model dataset, with "showModelNamePlate".
        Dim np_panel_args() As Object = {ui_ref, model_summary_dataset}

        Dim labelType As String

        Try

            If Header_text Is Nothing Then
                Header_text = MultiLang.Translate("Model Information")
            End If

            np_spread_sheet.Tag = np_panel_args        'this lets you load the dynamic panel whenever a row is clicked on

            np_spread.Sheets.Add(np_spread_sheet)

            np_spread_sheet.Rows.Count = 0
            np_spread_sheet.Columns.Count = 2

            np_spread_sheet.ColumnHeaderVisible = False
            np_spread_sheet.ColumnHeaderRowCount = 0
            np_spread_sheet.RowHeaderVisible = False
            np_spread_sheet.RowHeaderColumnCount = 0

            Dim hdr_font As New Font(np_spread.Font.FontFamily, np_spread.Font.Size, FontStyle.Bold)
            Dim data_font As New Font(np_spread.Font.FontFamily, np_spread.Font.Size, FontStyle.Regular)

            np_spread.SelectionBlockOptions = FarPoint.Win.Spread.SelectionBlockOptions.None
            np_spread.VerticalScrollBarPolicy = FarPoint.Win.Spread.ScrollBarPolicy.Never
            np_spread.HorizontalScrollBarPolicy = FarPoint.Win.Spread.ScrollBarPolicy.Never
            np_spread.BorderStyle = BorderStyle.None

            ' An editable grid uses blue in the skin's two colour slots that differ between the
            ' branches; a read-only one uses black.
            If allow_edit_np Then
                np_spread_sheet.ActiveSkin = New FarPoint.Win.Spread.SheetSkin("temp",
                                                                               Color.White,
                                                                               Color.White,
                                                                               Color.Blue,
                                                                               Color.Transparent,
                                                                               FarPoint.Win.Spread.GridLines.None,
                                                                               Color.White,
                                                                               Color.Black,
                                                                               Color.White,
                                                                               Color.Blue,
                                                                               Color.White,
                                                                               Color.White,
                                                                               True,
                                                                               True,
                                                                               True,
                                                                               True,
                                                                               False)
            Else
                np_spread_sheet.ActiveSkin = New FarPoint.Win.Spread.SheetSkin("temp",
                                                                               Color.White,
                                                                               Color.White,
                                                                               Color.Black,
                                                                               Color.Transparent,
                                                                               FarPoint.Win.Spread.GridLines.None,
                                                                               Color.White,
                                                                               Color.Black,
                                                                               Color.White,
                                                                               Color.Black,
                                                                               Color.White,
                                                                               Color.White,
                                                                               True,
                                                                               True,
                                                                               True,
                                                                               True,
                                                                               False)

            End If

            ' The "pdl" component supplies the model list; it is late-bound, so a missing member
            ' throws into the outer Catch.
            Dim vPL As Object = ui_ref.getComponentRef("pdl")

            Dim SvrOid, str_of_models, TempModId As String

            ' All three keys come from row 0 of q_belmemex_mod_sum_chr; an empty table throws here
            ' and the method returns Nothing.
            SvrOid = model_summary_dataset.Tables("q_belmemex_mod_sum_chr").Rows(0).Item("model_db_site")
            str_of_models = model_summary_dataset.Tables("q_belmemex_mod_sum_chr").Rows(0).Item("model_db_id")
            TempModId = model_summary_dataset.Tables("q_belmemex_mod_sum_chr").Rows(0).Item("model_id")

            Dim models_ds As DataSet
            models_ds = vPL.getModelList(SvrOid, str_of_models, TempModId)

            Dim Modeldatarows(), AModelNP As DataRow, Commavalues As String

            ' All rows of q_belmemex_mod_sum_num, sorted by np_sum_ordering_seq ascending, give
            ' the order of the point rows.
            Modeldatarows = model_summary_dataset.Tables("q_belmemex_mod_sum_num").Select("", "np_sum_ordering_seq ASC")

            Dim row_index As Integer
            row_index = np_spread_sheet.Rows.Count

            If show_header = True Then

                ' One heading row at index 0 with the "x" placeholder; there is no gap row, unlike
                ' the three-column builder.
                np_spread_sheet.Rows.Add(row_index, 1)
                hd_row_index = CType(row_index, Short)
                Dim header_cell As FarPoint.Win.Spread.Cell = np_spread_sheet.Cells(row_index, 0)
                header_cell.ColumnSpan = hd_col_span
                header_cell.HorizontalAlignment = FarPoint.Win.Spread.CellHorizontalAlignment.Center
                header_cell.Text = "x"
                header_cell.Font = hdr_font
                header_cell.ForeColor = Color.Black
            Else

            End If

            'setting the asset type
            row_index = np_spread_sheet.Rows.Count

            ' The type row follows the heading, at row 1 with a heading and row 0 without one.
            np_spread_sheet.Rows.Add(row_index, 1)
            np_spread_sheet.Cells(row_index, 0).Font = data_font
            np_spread_sheet.Cells(row_index, 1).Font = data_font

            If is_abbreviated Then
                np_spread_sheet.Cells(row_index, 0).Text = MultiLang.Translate("Type")
                ' The type id comes from row 0 of q_belmemex_model_list; ids "1" to "8" map to
                ' full type names and anything else to "N/A".
                labelType = models_ds.Tables("q_belmemex_model_list").Rows(0).Item("belmemex_as_type_id")

                Select Case labelType
                    Case "1"
                        Commavalues = MultiLang.Translate("AC Induction Motor")
                    Case "2"
                        Commavalues = MultiLang.Translate("Synchronous Motor")
                    Case "3"
                        Commavalues = MultiLang.Translate("Wound Rotor Motor")
                    Case "4"
                        Commavalues = MultiLang.Translate("DC Motor")
                    Case "5"
                        Commavalues = MultiLang.Translate("AC Induction Generator")
                    Case "6"
                        Commavalues = MultiLang.Translate("Synchronous Generator")
                    Case "7"
                        Commavalues = MultiLang.Translate("Wound Rotor Generator")
                    Case "8"
                        Commavalues = MultiLang.Translate("DC Generator")
                    Case Else
                        Commavalues = MultiLang.Translate("N/A")
                End Select
            Else
                np_spread_sheet.Cells(row_index, 0).Text = MultiLang.Translate("Asset Type")
                Commavalues = models_ds.Tables("q_belmemex_model_list").Rows(0).Item("belmemex_as_type_name")
            End If
            np_spread_sheet.Cells(row_index, 1).Text = Commavalues
            np_spread_sheet.Cells(row_index, 0).HorizontalAlignment = FarPoint.Win.Spread.CellHorizontalAlignment.Left
            np_spread_sheet.Cells(row_index, 1).HorizontalAlignment = FarPoint.Win.Spread.CellHorizontalAlignment.Center

            ' AModelNP has not been assigned yet, so the type row's cells carry a Nothing Tag.
            np_spread_sheet.Cells(row_index, 0).Tag = AModelNP
            np_spread_sheet.Cells(row_index, 1).Tag = AModelNP



            ' Each sorted row is added inside its own Try. A failing row stays partly filled and
            ' is skipped over.
            For Each AModelNP In Modeldatarows
                Try
                    row_index = np_spread_sheet.Rows.Count
                    np_spread_sheet.Rows.Add(row_index, 1)
                    ' The abbreviated form shows belmemex_point_name_abbr and the full form shows
                    ' belmemex_point_name.
                    If is_abbreviated Then
                        np_spread_sheet.Cells(row_index, 0).Text = AModelNP.Item("belmemex_point_name_abbr")
                    Else
                        np_spread_sheet.Cells(row_index, 0).Text = AModelNP.Item("belmemex_point_name")
                    End If

                    np_spread_sheet.Cells(row_index, 1).Font = data_font

                    If Not AModelNP.Item("data_value") Is System.DBNull.Value Then

                        'these next few lines are to filter the number display for purely numeric data
                        If Not AModelNP.Item("decimal_point") Is DBNull.Value Then

                            ' A non-null decimal_point sets the number of decimals shown; a null
                            ' one gives a text cell.
                            Dim nctext_cell_type As New FarPoint.Win.Spread.CellType.NumberCellType
                            nctext_cell_type.DecimalPlaces = AModelNP.Item("decimal_point")
                            np_spread_sheet.Cells(row_index, 1).CellType = nctext_cell_type
                        Else

                            np_spread_sheet.Cells(row_index, 1).CellType = New FarPoint.Win.Spread.CellType.TextCellType
                        End If

                        np_spread_sheet.Cells(row_index, 1).Text = AModelNP.Item("data_value")

                    End If

                    np_spread_sheet.Cells(row_index, 0).HorizontalAlignment = FarPoint.Win.Spread.CellHorizontalAlignment.Left
                    np_spread_sheet.Cells(row_index, 0).ColumnSpan = 1

                    np_spread_sheet.Cells(row_index, 1).HorizontalAlignment = FarPoint.Win.Spread.CellHorizontalAlignment.Center


                    ' Both cells carry the source DataRow in Tag.
                    np_spread_sheet.Cells(row_index, 0).Tag = AModelNP
                    np_spread_sheet.Cells(row_index, 1).Tag = AModelNP
                Catch ex As Exception

                End Try
            Next

            Dim parent_graphics As Graphics = np_spread.CreateGraphics
            ' One row height for all rows, measured from row 0's text in the heading font, which
            ' is the "x" placeholder when a heading is shown.
            Dim row_height As Integer = MeasureDisplayStringWidth(parent_graphics, np_spread_sheet.Cells(0, 0).Text, hdr_font).Height
            Dim total_row_height As Integer = 0

            For Each np_row As FarPoint.Win.Spread.Row In np_spread_sheet.Rows
                np_row.Height = CType(row_height, Single)

                ' As in the three-column builder, 2 extra pixels per row are added to the control
                ' height.
                total_row_height += (row_height + 2)
            Next

            np_spread.Height = total_row_height

            Dim np_default_widths(1) As Integer
            np_default_widths(0) = CInt(np_spread_sheet.Columns(0).GetPreferredWidth + 10)
            np_default_widths(1) = CInt(np_spread_sheet.Columns(1).GetPreferredWidth + 10)


            'now set the heading (or restore the original heading if we've made it invisible)
            If show_header = True Then
                Dim heading_cell As FarPoint.Win.Spread.Cell = np_spread_sheet.Cells(CType(hd_row_index, Integer), 0)
                heading_cell.Text = Header_text
                spread_width = 5 + MeasureDisplayStringWidth(parent_graphics, np_spread_sheet.Cells(CType(hd_row_index, Integer), 0).Text, hdr_font).Width
            End If

            ' Half the shortfall goes to each column, rounded on assignment to Integer. Example: a
            ' shortfall of 41 adds 20.5 to each, and the rounding can leave the total a pixel off
            ' spread_width.
            If np_default_widths(0) + np_default_widths(1) < spread_width Then
                Dim scaling_factor As Integer = spread_width - (np_default_widths(0) + np_default_widths(1))
                np_default_widths(0) += scaling_factor / 2
                np_default_widths(1) += scaling_factor / 2
            End If

            np_spread_sheet.Columns(0).Width = CType(np_default_widths(0), Single)
            np_spread_sheet.Columns(1).Width = CType(np_default_widths(1), Single)
            np_spread.Width = CInt(np_spread_sheet.Columns(0).Width + np_spread_sheet.Columns(1).Width)

            np_spread.TextTipPolicy = FarPoint.Win.Spread.TextTipPolicy.Floating
            np_spread.TextTipDelay = 100

            Dim np_panel As New Panel
            np_panel.Controls.Add(np_spread)

            ' Docked to the top inside the panel, unlike the right-docked three-column variant.
            np_spread.Dock = DockStyle.Top

            np_spread_sheet.OperationMode = FarPoint.Win.Spread.OperationMode.ReadOnly
            np_spread_sheet.RestrictColumns = True
            np_spread_sheet.RestrictRows = True

            If allow_edit_np Then
                ' Editable model grids open the model nameplate on any click; read-only ones get
                ' no handler.
                AddHandler np_spread.MouseDown, AddressOf modelNameplate_MouseDown

                np_spread.SetCursor(FarPoint.Win.Spread.CursorType.Normal, Cursors.Hand)
                np_spread.SetCursor(FarPoint.Win.Spread.CursorType.RowHeader, Cursors.Hand)
            Else
                np_spread.SetCursor(FarPoint.Win.Spread.CursorType.Normal, Cursors.Arrow)
                np_spread.SetCursor(FarPoint.Win.Spread.CursorType.RowHeader, Cursors.Arrow)
            End If

            ' The panel takes the grid's size; AutoScroll provides scroll bars if the panel is
            ' later made smaller.
            np_panel.Height = np_spread.Height
            np_panel.Width = np_spread.Width
            np_panel.AutoScroll = True

            Return np_panel

        Catch
            Return Nothing
        End Try

    End Function

End Class
