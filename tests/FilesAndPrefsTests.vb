' Zip round trip, version comparison, folder limits and free space; system preferences.
Public Class FilesAndPrefsTests


    <Fact>
    Public Sub ZipUnzipRoundTripAndVersionComparison()
        Dim src As String = KitFolder()
        IO.File.WriteAllText(Path.Combine(src, "a.txt"), "motor A")
        ' Builds 3000 binary bytes cycling through 0 to 250; the Mod 251 keeps each value within
        ' Byte range, so CByte never overflows.
        IO.File.WriteAllBytes(Path.Combine(src, "b.cal"), Enumerable.Range(0, 3000).Select(Function(i) CByte(i Mod 251)).ToArray())
        Dim zipFile As String = Path.Combine(KitFolder(), "logs.zip")
        FilesControl.Zip(src, zipFile)
        Dim dest As String = KitFolder()
        ' A longer file already in the folder is replaced whole.
        IO.File.WriteAllText(Path.Combine(dest, "a.txt"), "an older, longer log of motor A")
        FilesControl.Unzip(zipFile, dest)
        ' If Unzip overwrote in place without truncating, this read would give "motor A" followed
        ' by the last 24 of the old file's 31 characters.
        Assert.Equal("motor A", IO.File.ReadAllText(Path.Combine(dest, "a.txt")))
        Assert.Equal(IO.File.ReadAllBytes(Path.Combine(src, "b.cal")), IO.File.ReadAllBytes(Path.Combine(dest, "b.cal")))
        ' Parts are compared as numbers: 10 beats 9, although "1.2.10" sorts before "1.2.9" as
        ' text.
        Assert.Equal(1, FilesControl.compareMCEGoldVersions("1.2.10", "1.2.9"))
    End Sub

    <Fact>
    Public Sub VersionComparisonRules()
        Assert.Equal(0, FilesControl.compareMCEGoldVersions("4.10.2", "4.10.2"))
        ' The second part decides: 9 is less than 10, so the later parts are never looked at.
        Assert.Equal(-1, FilesControl.compareMCEGoldVersions("4.9.9", "4.10.0"))
        ' Equal shared parts: the longer text is greater; a part that is no number gives 0.
        Assert.Equal(1, FilesControl.compareMCEGoldVersions("1.2.1", "1.2"))
        Assert.Equal(-1, FilesControl.compareMCEGoldVersions("1.2", "1.2.1"))
        ' "x" is not a number, so the result is 0 even though the texts differ.
        Assert.Equal(0, FilesControl.compareMCEGoldVersions("1.x", "1.2"))
        ' File comparison: a missing file gives -1, an older write time 1.
        Dim folder As String = KitFolder()
        Dim older As String = Path.Combine(folder, "old.txt")
        Dim newer As String = Path.Combine(folder, "new.txt")
        IO.File.WriteAllText(older, "1")
        IO.File.WriteAllText(newer, "2")
        ' Moving the write time back a day keeps the two files' times clearly apart.
        IO.File.SetLastWriteTime(older, DateTime.Now.AddDays(-1))
        Assert.Equal(-1, FilesControl.compareFileVersions(older, Path.Combine(folder, "none.txt")))
        Assert.Equal(1, FilesControl.compareFileVersions(older, newer))
        ' The first file being newer also gives 0, so 0 covers both equal and newer-first.
        Assert.Equal(0, FilesControl.compareFileVersions(newer, older))
    End Sub

    <Fact>
    Public Sub FolderLimitKeepsTheNewestAndFreeSpaceFindsTheDrive()
        Dim folder As String = KitFolder()
        For i As Integer = 1 To 4
            Dim f As String = Path.Combine(folder, "log" & i & ".txt")
            IO.File.WriteAllText(f, CStr(i))
            ' File i is i hours old, so log1 is the newest and log4 the oldest.
            IO.File.SetLastWriteTime(f, DateTime.Now.AddHours(-i))
        Next
        ' A limit of 0 removes nothing: all four files remain.
        FilesControl.limitFolder(folder, 0)
        Assert.Equal(4, Directory.GetFiles(folder).Length)
        FilesControl.limitFolder(folder, 2)
        ' A limit of 2 keeps the two newest files, log1 and log2. The names are sorted because
        ' GetFiles returns them in no set order.
        Assert.Equal(New String() {"log1.txt", "log2.txt"}, Directory.GetFiles(folder).Select(Function(f) Path.GetFileName(f)).OrderBy(Function(n) n).ToArray())
        ' The first ready drive's name is upper-cased, so the lookup must still find the drive.
        Dim root As String = IO.DriveInfo.GetDrives().First(Function(d) d.IsReady).Name
        Assert.True(FilesControl.getAvailableSpaceInDrives(root.ToUpper()) >= 0)
        ' A name matching no drive gives -1 rather than an exception.
        Assert.Equal(-1L, FilesControl.getAvailableSpaceInDrives("no-such-drive"))
    End Sub


    Private Shared Sub WriteUserCfg(folder As String)
        ' Writes an old-style usercfg.xml whose station_tester_search_prefs table holds one row of
        ' three settings.
        KitDataSet(KitTable("station_tester_search_prefs", "id_partial_search,site_code,onscreen_keyboard", {"false", "S-7", "true"})).WriteXml(Path.Combine(folder, "usercfg.xml"))
    End Sub

    <Fact>
    Public Sub FirstLoadMigratesOldSettingsThenSaveAndReload()
        Dim ui As New FakePrefsUi With {.Folder = KitFolder()}
        WriteUserCfg(ui.Folder)
        ' No SystemPreferences.spf exists yet, so the values come from usercfg.xml in the folder
        ' that FakePrefsUi reports.
        Dim prefs As New SystemPreferences(ui, "org-1")
        Dim st As SystemPreferencesDS.StationTesterRow = prefs.SystemPrefsDS.StationTester(0)
        Assert.False(st.IdPartialSearch)
        Assert.Equal("S-7", st.DefaultSiteCode)
        Assert.True(st.DisplayOnScreenKeyboard)
        ' NamePartialSearch is not in the old file, so it keeps its default of True.
        Assert.True(st.NamePartialSearch)
        Assert.Equal("org-1", prefs.SystemPrefsDS.OrgSite)
        ' Loading alone writes nothing; the .spf file appears only on SaveSystemPreferences.
        Assert.False(IO.File.Exists(Path.Combine(ui.Folder, "SystemPreferences.spf")))
        prefs.SystemPrefsDS.SystemPrefs(0).DetachDatabaseOnCloseOptions = 5
        prefs.SaveSystemPreferences()
        Dim again As New SystemPreferences(ui, "org-2")
        ' The 5S literal matters because DetachDatabaseOnCloseOptions is a Short, and Assert.Equal
        ' compares the two values as one type.
        Assert.Equal(5S, again.SystemPrefsDS.SystemPrefs(0).DetachDatabaseOnCloseOptions)
        Assert.Equal("S-7", again.SystemPrefsDS.StationTester(0).DefaultSiteCode)
        ' OrgSite follows the constructor argument, not the saved file.
        Assert.Equal("org-2", again.SystemPrefsDS.OrgSite)
    End Sub

    <Fact>
    Public Sub SavedFileWinsMissingTablesGetDefaultsAndSaveFailureIsReported()
        Dim ui As New FakePrefsUi With {.Folder = KitFolder()}
        ' A saved file with only the station table: the old file is not migrated again, SystemPrefs gets its defaults.
        Dim saved As New SystemPreferencesDS
        ' NewStationTesterRow fills the column defaults before the row is added and its site code
        ' set.
        saved.StationTester.Rows.Add(saved.StationTester.NewStationTesterRow())
        saved.StationTester(0).DefaultSiteCode = "S-9"
        saved.WriteXml(Path.Combine(ui.Folder, "SystemPreferences.spf"))
        WriteUserCfg(ui.Folder)
        Dim prefs As New SystemPreferences(ui, "org")
        Assert.Equal("S-9", prefs.SystemPrefsDS.StationTester(0).DefaultSiteCode)
        ' SystemPrefs is missing from the saved file, so it gets exactly one row with the default
        ' of 2.
        Assert.Equal(1, prefs.SystemPrefsDS.SystemPrefs.Count)
        Assert.Equal(2S, prefs.SystemPrefsDS.SystemPrefs(0).DetachDatabaseOnCloseOptions)
        ' Filling in defaults on load leaves no pending changes.
        Assert.False(prefs.SystemPrefsDS.HasChanges())
        ' The caller's folder is gone: saving fails with the library's message.
        Directory.Delete(ui.Folder, True)
        ' Assert.Throws(Of Exception) passes only when the exact type Exception is thrown, not a
        ' subclass.
        Dim ex As Exception = Assert.Throws(Of Exception)(Sub() prefs.SaveSystemPreferences())
        Assert.Equal("Unable to save the system preferences.", ex.Message)
    End Sub

    <Fact>
    Public Sub UnreadableFileIsReportedAndResetToDefaults()
        UiThread.Run(Sub()
            Dim ui As New FakePrefsUi With {.Folder = KitFolder()}
            ' The XML is cut off after the first open tags, so the file cannot be read.
            IO.File.WriteAllText(Path.Combine(ui.Folder, "SystemPreferences.spf"), "<SystemPreferencesDS><StationTester>")
            Dim shown As New List(Of String)
            ' The library tells the user in a message box; the test reads and closes the boxes of its own thread.
            Using closer As New System.Windows.Forms.Timer With {.Interval = 100}
                AddHandler closer.Tick, Sub()
                                            ' Windows Forms timer ticks run on the creating thread
                                            ' while messages are pumped, so they can run while the
                                            ' modal box blocks the constructor. The InvokeRequired
                                            ' filter keeps only this thread's forms, and ToList
                                            ' copies the list so closing forms does not change the
                                            ' collection being enumerated.
                                            For Each f As System.Windows.Forms.Form In System.Windows.Forms.Application.OpenForms.Cast(Of System.Windows.Forms.Form).Where(Function(x) Not x.InvokeRequired).ToList()
                                                shown.Add(f.Text)
                                                f.Close()
                                            Next
                                        End Sub
                closer.Start()
                Dim prefs As New SystemPreferences(ui, "org")
                closer.Stop()
                ' Exactly one box, titled Error, is expected.
                Assert.Equal(New String() {"Error"}, shown.ToArray())
                ' After the failed read the preferences are reset: "-1" as the site code and 2 as
                ' the detach option.
                Assert.Equal("-1", prefs.SystemPrefsDS.StationTester(0).DefaultSiteCode)
                Assert.Equal(2S, prefs.SystemPrefsDS.SystemPrefs(0).DetachDatabaseOnCloseOptions)
            End Using
                     End Sub)
    End Sub

End Class

' The calling program's UI object as SystemPreferences reaches it, late-bound.
Public Class FakePrefsUi
    Public Folder As String
    Public activeSelection As New selection.ActiveSelection
    ''' <summary>
    ''' Returns Folder whatever component is named, so SystemPreferences reads and writes in the
    ''' test's folder.
    ''' </summary>
    Public Function getComponentAssemblyLocation(component As String) As String
        Return Folder
    End Function
End Class
