' The waterfall chart filled as a caller fills it, the date-time picker that takes
' DBNull, tree-node tags and the control-panel button state. Forms run on the shared UI thread.
Public Class ChartAndTagTests

    ''' <summary>
    ''' Mono's System.Windows.Forms.DataVisualization is an empty shell (Chart.BeginInit and
    ''' ChartAreas.Add throw NotImplementedException), so the chart tests run on .NET Framework only.
    ''' </summary>
    Public Class ChartFactAttribute
        Inherits FactAttribute
        Public Sub New()
            If Type.GetType("Mono.Runtime") IsNot Nothing Then Skip = "Mono's DataVisualization Chart is not implemented"
        End Sub
    End Class

    Private Shared Function NewSeries(name As String, ParamArray xy As Double()) As Windows.Forms.DataVisualization.Charting.Series
        Dim s As New Windows.Forms.DataVisualization.Charting.Series(name)
        For i = 0 To xy.Length - 1 Step 2
            s.Points.AddXY(xy(i), xy(i + 1))
        Next
        Return s
    End Function

    ' The axes are padded 10% around the caller's data, the selection highlights one
    ' series in red, and the chart draws it into an image.
    <ChartFact>
    Public Sub WaterfallChartBoundsHighlightsAndDrawsSeries()
        UiThread.Run(Sub()
                         Using chart As New WaterfallChart With {.Size = New Drawing.Size(400, 300)}
                             chart.AddSeries(NewSeries("run 1", 10, 10, 50, 30, 100, 50))
                             Assert.Equal({9.0, 55.0, 9.0, 110.0}, {chart.CurrentYMin, chart.CurrentYMax, chart.CurrentXMin, chart.CurrentXMax}.Select(Function(v) Math.Round(v, 6)))
                             Assert.Equal(Windows.Forms.DataVisualization.Charting.SeriesChartType.FastLine, chart.Series("run 1").ChartType)
                             chart.AddSeries(NewSeries("run 2", 10, 5, 100, 30))

                             chart.HighlightNextSeries()
                             Assert.Equal("run 2", chart.CurrentlySelectedSeries.Name)
                             Assert.Equal(Drawing.Color.Red, chart.Series("run 2").Color)
                             Assert.True(chart.Series("run 1").Color.IsEmpty)

                             Dim ms As New MemoryStream
                             chart.SaveImage(ms, Drawing.Imaging.ImageFormat.Png)
                             ms.Position = 0
                             Using bmp As New Drawing.Bitmap(ms)
                                 Assert.True(bmp.Width > 100 AndAlso bmp.Height > 100)
                             End Using
                         End Using
                     End Sub)
    End Sub

    ' The bounds follow the enabled series only, and selection steps wrap over them both ways.
    <ChartFact>
    Public Sub WaterfallChartFollowsEnabledSeries()
        UiThread.Run(Sub()
                         Using chart As New WaterfallChart
                             Dim low = NewSeries("low", 10, 5, 100, 30)
                             chart.AddSeries(NewSeries("b", 10, 20, 100, 40))
                             chart.AddSeries(NewSeries("a", 10, 10, 100, 50))
                             chart.AddSeries(low)
                             Assert.Equal(4.5, Math.Round(chart.CurrentYMin, 6))
                             chart.DisableSeries(low)
                             Assert.Equal({9.0, 55.0}, {Math.Round(chart.CurrentYMin, 6), Math.Round(chart.CurrentYMax, 6)})

                             chart.HighlightPreviousSeries()
                             Assert.Equal("a", chart.CurrentlySelectedSeries.Name)
                             chart.HighlightNextSeries()
                             Assert.Equal("b", chart.CurrentlySelectedSeries.Name)
                             chart.EnableSeries(low)
                             chart.HighlightPreviousSeries()
                             Assert.Equal("low", chart.CurrentlySelectedSeries.Name)
                             Assert.Equal(4.5, Math.Round(chart.CurrentYMin, 6))

                             chart.FocusOnXPoint(80)
                             Assert.Equal({29.5, 130.5}, {Math.Round(chart.CurrentXMin, 6), Math.Round(chart.CurrentXMax, 6)})
                         End Using
                     End Sub)
    End Sub

    ' A bound DBNull shows a blank picker and reads back as DBNull; a date brings the
    ' caller's format back.
    <Fact>
    Public Sub DateTimePickerTakesDBNull()
        UiThread.Run(Sub()
                         Using picker As New clsDateTimePicker With {.Format = Windows.Forms.DateTimePickerFormat.Custom, .CustomFormat = "yyyy-MM-dd"}
                             Dim row = New DataTable().Columns.Add("due", GetType(Object)).Table.Rows.Add(DBNull.Value)
                             picker.Value = row("due")
                             Assert.Same(DBNull.Value, picker.Value)
                             Assert.Equal(" ", picker.CustomFormat)
                             picker.Value = #3/5/2024 2:07:00 PM#
                             Assert.Equal(#3/5/2024 2:07:00 PM#, CDate(picker.Value))
                             Assert.Equal("yyyy-MM-dd", picker.CustomFormat)
                         End Using
                     End Sub)
    End Sub

    ' A second DBNull keeps the saved format, and a pick in the control itself leaves null mode.
    <Fact>
    Public Sub DateTimePickerNullModeRules()
        UiThread.Run(Sub()
                         Using picker As New clsDateTimePicker With {.Format = Windows.Forms.DateTimePickerFormat.Custom, .CustomFormat = "dd.MM.yyyy"}
                             picker.Value = DBNull.Value
                             picker.Value = DBNull.Value
                             CType(picker, Windows.Forms.DateTimePicker).Value = #1/2/2030#
                             Assert.Equal(#1/2/2030#, CDate(picker.Value))
                             Assert.Equal("dd.MM.yyyy", picker.CustomFormat)
                         End Using
                     End Sub)
    End Sub

    ' A tree tagged with NodeTagData finds its node by the id a data row holds, as text
    ' or as a number, and a cloned tag is a separate copy.
    <Fact>
    Public Sub TreeTagsMatchIdsAndClone()
        UiThread.Run(Sub()
                         Using tree As New Windows.Forms.TreeView
                             For Each id In {"7", "12", "x9"}
                                 tree.Nodes.Add(New Windows.Forms.TreeNode("asset " & id) With {.Tag = New NodeTagData With {.Id = id, .siteCode = "S1", .nodeType = "asset", .lc_color_code = "0,255,0", .Populated = True}})
                             Next
                             Dim byNumber = tree.Nodes.Cast(Of Windows.Forms.TreeNode).Where(Function(n) n.Tag.Equals(12)).ToList
                             Assert.Equal({"asset 12"}, byNumber.Select(Function(n) n.Text))
                             Assert.Equal("asset x9", tree.Nodes.Cast(Of Windows.Forms.TreeNode).Single(Function(n) n.Tag.Equals("x9")).Text)
                             Assert.False(tree.Nodes(2).Tag.Equals(9))

                             Dim tag As NodeTagData = tree.Nodes(0).Tag
                             Dim copy = tag.Clone()
                             Assert.Equal({"7", "S1", "asset", "0,255,0", "True"}, {copy.asset_id, copy.asset_org_site, copy.nodeType, CStr(copy.lc_color_code), CStr(copy.Populated)})
                             copy.lc_color_code = "255,0,0"
                             Assert.Equal("0,255,0", tag.lc_color_code)
                         End Using
                     End Sub)
    End Sub

    ' The control panel state sets all six buttons at once, keeps them visible, and keeps
    ' a single button's change.
    <Fact>
    Public Sub ControlPanelButtonStateSetsAllSix()
        Assert.True(New SimpleControlPanelButtonsState().GoBack.Enabled)
        Dim state As New SimpleControlPanelButtonsState(False)
        Dim all = Function() {state.MessageCenter, state.ComposeNote, state.TestSelection, state.FaultZone, state.TestHistory, state.GoBack}
        Assert.All(all(), Sub(b) Assert.True(b.Visible AndAlso Not b.Enabled))
        state.FaultZone.SetValues(False, True)
        Assert.True(state.FaultZone.Enabled AndAlso Not state.FaultZone.Visible)
        state.EnableAll()
        Assert.All(all(), Sub(b) Assert.True(b.Visible AndAlso b.Enabled))
        state.DisableAll()
        Assert.All(all(), Sub(b) Assert.True(b.Visible AndAlso Not b.Enabled))
    End Sub

End Class
