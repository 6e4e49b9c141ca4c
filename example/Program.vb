' Plays the calling program: creates the library's classes, hands in what a caller hands in,
' calls a few jobs and prints what they return.
Module Program

    Sub Main()
        Dim raw() As Byte = Nothing
        General.IEEEtoBinary(New Single() {230.5F}, raw)
        Console.WriteLine("IEEE bytes of 230.5: " & BitConverter.ToString(raw))

        Dim prefs As New AgentPreferences
        prefs.InitializeData()
        Console.WriteLine("Agent preferences: default save location " & prefs.System(0).DefaultSaveLocation)

        Console.WriteLine("Hardware key found: " & General.checkHardwareKey("1234", ""))
        Dim progress As New frmProgressBar : progress.FormInit() : progress.Show()
        Console.WriteLine("Progress dialog open: " & progress.Visible & ", indicator " & progress.OsProgressBar1.opt_ProgressType.ToString()) : progress.Close()
    End Sub

End Module
