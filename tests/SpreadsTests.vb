''' <summary>
''' Tests of the Spreads and related grid helpers on FarPoint sheets, most of them run through
''' UiThread.Run. NewGrid builds a one-sheet grid whose cells read "r,c", and TextsOf reads a column
''' back as an array for comparison. GridUI, GridProcessLayer, GridAssetManager and GridNode act as
''' the caller's late-bound objects. getComponentRef returns the asset manager or the process layer,
''' and the process layer answers both AssetNP and TestSetup with itself. Its summary lookups record
''' "site/uuid" in Asked and return whatever GridNode tree the test put in Summary.
''' </summary>
Public Class SpreadsTests

    ' A grid with one sheet of the given size, each cell (r, c) holding "r,c" where fill says so.
    Private Shared Function NewGrid(rows As Integer, columns As Integer, Optional fill As Func(Of Integer, Integer, Boolean) = Nothing) As FarPoint.Win.Spread.FpSpread
        Dim grid As New FarPoint.Win.Spread.FpSpread
        ' Row and column counts are set in the initializer, before any cell is addressed.
        Dim sheet As New FarPoint.Win.Spread.SheetView With {.RowCount = rows, .ColumnCount = columns}
        grid.Sheets.Add(sheet)
        For r As Integer = 0 To rows - 1
            For c As Integer = 0 To columns - 1
                ' With no fill function, every cell gets text. OrElse keeps a Nothing fill from
                ' being invoked.
                If fill Is Nothing OrElse fill(r, c) Then sheet.Cells(r, c).Text = r & "," & c
            Next
        Next
        Return grid
    End Function

    <Fact>
    Public Sub GetImageDrawsTheUsedCells()
        UiThread.Run(Sub()
            ' Only (0,0) and (3,1) hold text, so the used range is columns 0-1 and rows 0-3.
            Dim grid = NewGrid(6, 3, Function(r, c) (r = 0 AndAlso c = 0) OrElse (r = 3 AndAlso c = 1))
            grid.ActiveSheet.Columns(1).Width = 80
            Dim image As Drawing.Bitmap = Spreads.getImage(grid)
            ' Columns 0-1 (60 + 80) and rows 0-3 (4 x 20) are in use; column 2 and rows 4-5 are not.
            Assert.Equal(New Drawing.Size(140, 80), image.Size)
            ' Any pixel with non-zero alpha counts as drawn; this walks all 140 × 80 pixels.
            Dim drawn = From x In Enumerable.Range(0, 140) From y In Enumerable.Range(0, 80) Where image.GetPixel(x, y).A > 0
            Assert.NotEmpty(drawn)
        End Sub)
    End Sub

    <Fact>
    Public Sub GetMaxPrintableRowsHidesRowsUntilOnePage()
        UiThread.Run(Sub()
            Dim grid = NewGrid(50, 2)
            Dim page As New Drawing.Rectangle(0, 0, 300, 300)
            Using g As Drawing.Graphics = Drawing.Graphics.FromImage(New Drawing.Bitmap(300, 300))
                ' Precondition: 50 rows must overflow one 300 × 300 page, or the rest proves
                ' nothing.
                Assert.True(grid.GetOwnerPrintPageCount(g, page, 0) > 1)
                Dim shown As Integer = Spreads.getMaxPrintableRows(grid, g, page)
                ' The upper bound keeps Rows(shown) inside the 50-row sheet for the checks below.
                Assert.InRange(shown, 1, 48)
                Assert.Equal(1, grid.GetOwnerPrintPageCount(g, page, 0))
                ' Rows before the count stay visible and the next one is hidden.
                Assert.True(grid.ActiveSheet.Rows(shown - 1).Visible)
                Assert.False(grid.ActiveSheet.Rows(shown).Visible)
                ' One more row would not fit.
                grid.ActiveSheet.Rows(shown).Visible = True
                ' Showing one more row brings back a second page, so the returned count is the
                ' largest that fits.
                Assert.Equal(2, grid.GetOwnerPrintPageCount(g, page, 0))
            End Using
        End Sub)
    End Sub

    <Fact>
    Public Sub NamePlatePanelShowsTheCallersAsset()
        UiThread.Run(Sub()
            ' The default selection is asset S1/U1, which the panel is expected to pass on as
            ' "S1/U1".
            Dim ui As New GridUI
            Dim asset As New GridNode With {.UserTag = "M-101", .oBELMEMEXAssetType = New GridNode With {.BELMEMEXAssetTypeID = "1"},
                                            .oManuf = New GridNode With {.ManufTradeName = "ACME Motors Intl"}}
            ' Decimal "2" formats the value with two places. The expected text uses the same
            ' ToString, so the check holds under any culture.
            asset.oAttribute.Add(New GridNode With {.ShortTag = "HP", .[Decimal] = "2", .oValueContent = New GridNode With {.Value = 12.345}})
            ' An empty Decimal leaves the value as its plain text, "445T".
            asset.oAttribute.Add(New GridNode With {.ShortTag = "Frame", .[Decimal] = "", .oValueContent = New GridNode With {.Value = "445T"}})
            ui.ProcessLayer.Summary = New GridNode With {.oAsset = asset}
            Dim data As New DataSet

            Dim panel As Windows.Forms.Panel = Spreads.CreateNamePlatePanel(ui, data)

            Assert.Equal("S1/U1", ui.ProcessLayer.Asked)
            Dim grid As FarPoint.Win.Spread.FpSpread = panel.Controls(0)
            Dim sheet = grid.ActiveSheet
            Assert.Equal({"Nameplate Information", "Type", "Manufacturer", "User Asset ID", "HP", "Frame"}, TextsOf(sheet, 0))
            ' The manufacturer is expected as its first ten characters plus "..": "ACME Motors
            ' Intl" becomes "ACME Motor..".
            Assert.Equal({"", "AC Mtr.", "ACME Motor..", "M-101", 12.345.ToString("F2"), "445T"}, TextsOf(sheet, 1))
            ' A click goes to the caller's asset manager with the dataset the panel was given.
            grid.GetType.GetMethod("OnMouseDown", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).
                Invoke(grid, {New Windows.Forms.MouseEventArgs(Windows.Forms.MouseButtons.Left, 1, 5, 5, 0)})
            ' OnMouseDown is protected, so it is invoked by reflection with a single left click at
            ' (5,5).
            Assert.Equal("editNamePlateByAssetSummary", ui.AssetManager.Called)
            ' Assert.Same demands the very DataSet instance handed to the panel, not a copy.
            Assert.Same(data, ui.AssetManager.Argument)
        End Sub)
    End Sub

    ' A heading between the width of the first two columns and of all three leaves the columns
    ' as they are; a heading wider than all three shares the difference among them.
    <Fact>
    Public Sub NamePlatePanelColumnsFitTheHeading()
        UiThread.Run(Sub()
            Dim ui As New GridUI
            ui.ProcessLayer.Assets = New DataSet
            ui.ProcessLayer.Assets.Tables.Add(TextTables.Make("asset", "belmemex_as_type_id", "1"))
            Dim data As New DataSet
            data.Tables.Add(TextTables.Make("q_belmemex_as_sum", "asset_org_site,asset_UUID,ordering_seq,belmemex_point_name,data_value,decimal_point,belmemex_eu_name_abbr",
                                            "S1|U1|1|Rated speed|1780|~|rpm"))
            ' Builds a fresh panel for each heading and returns its first three column widths.
            Dim widthsUnder = Function(heading As String) As Single()
                                  Dim sheet = CType(Spreads.CreateNamePlatePanelChangeTextColor(ui, data, True, True, True, heading).Controls(0), FarPoint.Win.Spread.FpSpread).ActiveSheet
                                  Return {sheet.Columns(0).Width, sheet.Columns(1).Width, sheet.Columns(2).Width}
                              End Function
            ' The one-letter heading gives the baseline widths.
            Dim plain = widthsUnder("x")
            Dim grid As New FarPoint.Win.Spread.FpSpread
            ' Bold measured width plus 5. The loop below grows the heading until this passes the
            ' first two columns.
            Dim headingWidth = Function(heading As String) 5 + General.MeasureDisplayStringWidth(grid.CreateGraphics, heading, New Drawing.Font(grid.Font, Drawing.FontStyle.Bold)).Width
            Dim between As String = "W"
            Do Until headingWidth(between) > plain(0) + plain(1)
                between &= "W"
            Loop
            ' The grown heading must still be narrower than all three columns, so it falls in the
            ' band that leaves widths unchanged.
            Assert.True(headingWidth(between) < plain.Sum)
            Assert.Equal(plain, widthsUnder(between))

            ' Three times as many W's, so it is expected to exceed all three columns.
            Dim wide As New String("W"c, between.Length * 3)
            Dim widened = widthsUnder(wide)
            ' A ±2 tolerance allows for rounding when the extra width is split.
            Assert.InRange(widened.Sum, headingWidth(wide) - 2, headingWidth(wide) + 2)
            ' Each column must grow, not just one.
            Assert.All(Enumerable.Range(0, 3), Sub(i) Assert.True(widened(i) > plain(i)))
        End Sub)
    End Sub

    <Fact>
    Public Sub TestSetupPanelShowsTheCallersSetupOrSaysThereIsNone()
        UiThread.Run(Sub()
            Dim ui As New GridUI
            Dim setup As New GridNode With {.TS = New GridNode, .TSProbes = New List(Of Object)}
            ' The expected sheet shows 480 under MCE Voltage and Delta under Configuration.
            setup.TS.oTestSetupAttribute.Add(New GridNode With {.TSType = New GridNode With {.TSNCID = "15"}, .TSValueContent = New GridNode With {.Value = "480"}})
            setup.TS.oTestSetupAttribute.Add(New GridNode With {.TSType = New GridNode With {.TSNCID = "8"},
                                             .TSValueContent = New GridNode With {.TSUnitType = New GridNode With {.BELMEMEXTag = "Delta"}}})
            ' Probes with test types 12 and 3 are supplied; only "Probe 3" is expected under
            ' Probes.
            setup.TSProbes.Add(New GridNode With {.TSTestType = New GridNode With {.TestTypeID = "12"}, .Tag = "Probe 12"})
            setup.TSProbes.Add(New GridNode With {.TSTestType = New GridNode With {.TestTypeID = "3"}, .Tag = "Probe 3"})
            ui.ProcessLayer.Summary = setup

            Dim sheet = Spreads.CreateTestSetupPanel(ui, New DataSet).ActiveSheet

            Assert.Equal({"Auto Test Setup", "MCE Voltage", "480", "Probes", "Probe 3", "CT Ratio", "-", "PT Ratio", "-", "Configuration", "Delta", "", ""},
                         TextsOf(sheet, 0))
            ' Labels are expected left-aligned and values centred.
            Assert.Equal(FarPoint.Win.Spread.CellHorizontalAlignment.Left, sheet.Cells(1, 0).HorizontalAlignment)
            Assert.Equal(FarPoint.Win.Spread.CellHorizontalAlignment.Center, sheet.Cells(2, 0).HorizontalAlignment)

            ' A TS with no attributes and no probes.
            ui.ProcessLayer.Summary = New GridNode With {.TS = New GridNode}
            ' The heading is taken from the argument "Setup". The sheet is expected to shrink to
            ' two rows.
            sheet = Spreads.CreateTestSetupPanel(ui, New DataSet, True, "Setup").ActiveSheet
            Assert.Equal({"Setup", "No test setup found"}, TextsOf(sheet, 0))
        End Sub)
    End Sub

    <Fact>
    Public Sub SaveToExcelWritesAnXlsThatReadsBack()
        UiThread.Run(Sub()
            ' Only column 0 is filled; cell (1,1) is set below.
            Dim grid = NewGrid(3, 2, Function(r, c) c = 0)
            Dim number As New FarPoint.Win.Spread.CellType.NumberCellType With {.DecimalPlaces = 1}
            ' One decimal place for display, yet the file is expected to hold 2.25, not a rounded
            ' value.
            grid.ActiveSheet.Cells(1, 1).CellType = number
            grid.ActiveSheet.Cells(1, 1).Text = "2.25"
            ' A GUID in "N" form keeps the file name unique per run.
            Dim file As String = Path.Combine(Path.GetTempPath, "spreads_" & Guid.NewGuid.ToString("N") & ".xls")
            ' Accept the save dialog with the name handed in, then the message that follows; give up after 10 s.
            Dim answer As New Windows.Forms.Timer With {.Interval = 200}
            Dim ticks As Integer = 0
            Dim answered As Boolean = False
            ' The timer runs on this thread's message loop while the modal dialog is up. After 50
            ' ticks (10 s at 200 ms), it closes matching forms instead of accepting them.
            AddHandler answer.Tick, Sub()
                                        ticks += 1
                                        ' ToList takes a snapshot, because closing a form changes
                                        ' OpenForms while it is being walked.
                                        For Each f As Windows.Forms.Form In Windows.Forms.Application.OpenForms.Cast(Of Windows.Forms.Form).ToList
                                            If f.Text <> "Please Select Location For Your New MCEGold Database" AndAlso f.Text <> "Save To Excel File" Then Continue For
                                            answered = True
                                            If f.AcceptButton IsNot Nothing AndAlso ticks < 50 Then f.AcceptButton.PerformClick() Else f.Close()
                                        Next
                                    End Sub
            answer.Start()
            Try
                Spreads.SaveToExcel(grid, file)
                ' Mono can dismiss its file dialog before it shows, on a message left by an earlier window: ask again once.
                If Not answered Then Spreads.SaveToExcel(grid, file)
            Finally
                ' Stopped in Finally so no tick reaches a later test's windows.
                answer.Stop()
            End Try
            Using stream As New FileStream(file, FileMode.Open, FileAccess.Read)
                ' NPOI's HSSF reader opens the legacy .xls format; sheet 0 is the copied grid.
                Dim ws = New NPOI.HSSF.UserModel.HSSFWorkbook(stream).GetSheetAt(0)
                Assert.Equal("2,0", ws.GetRow(2).GetCell(0).StringCellValue)
                Assert.Equal(2.25, ws.GetRow(1).GetCell(1).NumericCellValue)
            End Using
            IO.File.Delete(file)
        End Sub)
    End Sub

    <Fact>
    Public Sub CopyActiveSheetToNewSpreadCopiesTheCells()
        UiThread.Run(Sub()
            Dim grid = NewGrid(4, 3)
            Dim sheet = grid.ActiveSheet
            ' A number type, a span, a hidden row and a column width are each set so the copy can
            ' be checked for all of them.
            sheet.Cells(1, 1).CellType = New FarPoint.Win.Spread.CellType.NumberCellType With {.DecimalPlaces = 3}
            sheet.Cells(1, 1).Value = 1.5
            sheet.Cells(0, 0).ColumnSpan = 2
            sheet.Rows(2).Visible = False
            sheet.Columns(2).Width = 90

            Dim copy = Spreads.copyActiveSheetToNewSpread(grid).ActiveSheet

            Assert.Equal(TextsOf(sheet, 0), TextsOf(copy, 0))
            Assert.Equal(TextsOf(sheet, 2), TextsOf(copy, 2))
            ' The copy must keep the cell type: 1.5 shows with three places.
            Assert.Equal(1.5.ToString("F3"), copy.Cells(1, 1).Text)
            Assert.Equal(2, copy.Cells(0, 0).ColumnSpan)
            Assert.False(copy.Rows(2).Visible)
            Assert.Equal(90.0F, copy.Columns(2).Width)
            copy.Cells(3, 2).Text = "changed"
            ' The original is unchanged after editing the copy, so the copy holds its own cells.
            Assert.Equal("3,2", sheet.Cells(3, 2).Text)
        End Sub)
    End Sub

    <Fact>
    Public Sub SelectedRowsComeInSelectionOrder()
        UiThread.Run(Sub()
            Dim sheet = NewGrid(10, 2).ActiveSheet
            ' With no selection, the result is Nothing, not an empty array.
            Assert.Null(spreadsheet.SpreadsheetUtil.getFpListSelectedItemsCurrentRows(sheet))
            ' The arguments are row, column, row count and column count: rows 2-4 here, then row 7
            ' alone. This gives {2, 3, 4, 7}.
            sheet.AddSelection(2, 0, 3, 2)
            sheet.AddSelection(7, 1, 1, 1)
            Assert.Equal(New Short() {2, 3, 4, 7}, spreadsheet.SpreadsheetUtil.getFpListSelectedItemsCurrentRows(sheet))
        End Sub)
    End Sub

    <Fact>
    Public Sub TranslateSpreadSheetTranslatesEveryCellOfEverySheet()
        UiThread.Run(Sub()
            ' The fill is never true, so every cell starts blank.
            Dim grid = NewGrid(2, 2, Function(r, c) False)
            grid.ActiveSheet.Cells(1, 1).Text = "Motor"
            grid.ActiveSheet.Cells(0, 0).Text = "no such key"
            Dim second As New FarPoint.Win.Spread.SheetView With {.RowCount = 1, .ColumnCount = 3}
            second.Cells(0, 2).Text = "Generator"
            grid.Sheets.Add(second)
            ' Both cultures are saved and restored in Finally so a failure cannot leak German
            ' culture into other tests.
            Dim before = Threading.Thread.CurrentThread.CurrentCulture
            Dim chosen = MultiLang.SelectedCulture
            Try
                Threading.Thread.CurrentThread.CurrentCulture = New Globalization.CultureInfo("de-DE")
                MultiLang.SelectedCulture = New Globalization.CultureInfo("de-DE")
                MultiLang.TranslateSpreadSheet(grid)
            Finally
                Threading.Thread.CurrentThread.CurrentCulture = before
                MultiLang.SelectedCulture = chosen
            End Try
            Assert.Equal("Motor (de)", grid.Sheets(0).Cells(1, 1).Text)
            ' Text without a translation entry stays as it was.
            Assert.Equal("no such key", grid.Sheets(0).Cells(0, 0).Text)
            ' The second sheet is translated as well, not just the active one.
            Assert.Equal("Generator (de)", grid.Sheets(1).Cells(0, 2).Text)
        End Sub)
    End Sub

    <Fact>
    Public Sub NamePlateGridFillsTheRowsBelowTheHeader()
        ' Runs outside UiThread.Run; no drawing or form is involved.
        Dim grid = NewGrid(2, 2)
        Dim plate As New DataTable
        plate.Columns.Add("belmemex_point_name_abbr") : plate.Columns.Add("data_value")
        plate.Rows.Add("kW", "7.5") : plate.Rows.Add("RPM", DBNull.Value)
        Dim ds As New DataSet
        ds.Tables.Add(plate)
        Spreads.InitializeNPGrid(ds, grid)
        ' The two plate rows are inserted below row 0 and the original row 1 is pushed to row 3,
        ' so the sheet grows from two rows to four.
        Assert.Equal({"0,0", "kW", "RPM", "1,0"}, TextsOf(grid.ActiveSheet, 0))
        ' A DBNull value is expected as empty text.
        Assert.Equal({"0,1", "7.5", "", "1,1"}, TextsOf(grid.ActiveSheet, 1))
    End Sub

    Private Shared Function TextsOf(sheet As FarPoint.Win.Spread.SheetView, c As Integer) As String()
        ' Reads column c across every row, in row order.
        Return Enumerable.Range(0, sheet.RowCount).Select(Function(r) sheet.Cells(r, c).Text).ToArray
    End Function

End Class

' The caller's UI object, process layer and asset manager, reached late-bound by the panel builders.
Public Class GridUI
    ''' <summary>
    ''' Default selection: asset S1/U1 and test type 5.
    ''' </summary>
    Public activeSelection As New GridNode With {.asset = New GridNode With {.asset_org_site = "S1", .asset_uuid = "U1"},
                                                 .test = New GridNode With {.test_type_id = "5"}}
    Public ProcessLayer As New GridProcessLayer
    Public AssetManager As New GridAssetManager
    Public Function getComponentRef(name As String) As Object
        ' Any name other than "AssetManager" gets the process layer. CObj gives both branches of
        ' If one type.
        Return If(name = "AssetManager", AssetManager, CObj(ProcessLayer))
    End Function
End Class

Public Class GridProcessLayer
    Public Summary As Object
    Public Assets As DataSet
    Public Asked As String
    Public AssetNameplateSummary, AssetTestSetupSummary As Object
    Public ReadOnly Property AssetNP As Object
        Get
            ' Returns itself, so anything reached through AssetNP lands on this object.
            Return Me
        End Get
    End Property
    Public ReadOnly Property TestSetup As Object
        Get
            ' Same as AssetNP: calls reached through TestSetup land here too.
            Return Me
        End Get
    End Property
    Public Function getAssetNPSummary(oid As String, uuid As String) As Object
        ' Records the arguments as "site/uuid" for the test to check, then returns the prepared
        ' tree.
        Asked = oid & "/" & uuid
        Return Summary
    End Function
    Public Function getAssetsList(site As String, uuid As String) As Object
        Return Assets
    End Function
    Public Function getAssetTSSSummary(oid As String, uuid As String) As Object
        ' Records the lookup the same way as getAssetNPSummary.
        Asked = oid & "/" & uuid
        Return Summary
    End Function
End Class

Public Class GridAssetManager
    Public Called As String
    Public Argument As Object
    ''' <summary>
    ''' Keeps only the most recent call's name and argument.
    ''' </summary>
    Public Sub methodInterface(name As String, argument As Object)
        Called = name
        Me.Argument = argument
    End Sub
End Class

' One node of the caller's summary objects; each test fills the fields its builder reads.
Public Class GridNode
    ''' <summary>
    ''' Declared as Object so the builders' late-bound reads work at any nesting depth.
    ''' </summary>
    Public asset, test, oAsset, oBELMEMEXAssetType, oManuf, oValueContent, TS, TSType, TSValueContent, TSUnitType, TSTestType As Object
    Public asset_org_site, asset_uuid, test_type_id, BELMEMEXAssetTypeID, ManufTradeName, UserTag, ShortTag, Tag, [Decimal],
           TSNCID, BELMEMEXTag, TestTypeID As String
    Public Value As Object
    Public oAttribute As New List(Of Object)
    Public oTestSetupAttribute As New List(Of Object)
    Public TSProbes As New List(Of Object)
End Class
