' Plays the calling program: creates the library's classes, hands in what a caller hands in,
' calls a few jobs and prints what they return.
Module Program

    Sub Main()
        ' raw starts as Nothing and is printed after the call, so the bytes shown are whatever
        ' IEEEtoBinary left in it.
        Dim raw() As Byte = Nothing
        General.IEEEtoBinary(New Single() {230.5F}, raw)
        Console.WriteLine("IEEE bytes of 230.5: " & BitConverter.ToString(raw))

        Dim prefs As New AgentPreferences
        prefs.InitializeData()
        Console.WriteLine("Agent preferences: default save location " & prefs.System(0).DefaultSaveLocation)

        Console.WriteLine("Hardware key found: " & General.checkHardwareKey("1234", ""))

        ' CallerUI's constructor sets the active asset, and CallerPdo echoes that UUID into its
        ' single last-test row, so the control has one asset and one test to show.
        Dim refs As New ReferenceObjects With {.UI = New CallerUI, .Pdo = New CallerPdo}
        Console.WriteLine("Last EMAX control on a form shows: " & CallerUI.ShowOnForm(refs, New LastEmaxTestControl))

        Dim grid As New FarPoint.Win.Spread.FpSpread
        grid.Sheets.Add(New FarPoint.Win.Spread.SheetView With {.RowCount = 3, .ColumnCount = 3})
        ' Only cell (1,1) of the 3 by 3 sheet holds text.
        grid.ActiveSheet.Cells(1, 1).Text = "230.5 V"
        Console.WriteLine("Grid image of its used cells: " & Spreads.getImage(grid).Size.ToString)

        Dim progress As New frmProgressBar
        progress.FormInit()
        progress.Show()
        Console.WriteLine("Progress dialog open: " & progress.Visible & ", indicator " & progress.OsProgressBar1.opt_ProgressType.ToString())
        progress.Close()
    End Sub

End Module
