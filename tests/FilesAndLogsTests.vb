''' <summary>
''' Tests the library's file, log, history, override-list and calibration-file helpers against real
''' files. Each test gets its own instance, so the constructor makes a fresh temp folder and Dispose
''' deletes it with all contents. Every test writes only below that folder. The log test is the
''' exception to in-process calls: it emits a small executable into a subfolder and runs it under
''' mono, because errorLogging places its logs relative to the running program's folder. The test
''' then reads the XML those calls left under UI/log.
''' </summary>
Public Class FilesAndLogsTests
    Implements IDisposable

    ''' <summary>
    ''' The GUID in "N" form gives 32 hex digits with no hyphens, so concurrent tests never share a
    ''' folder.
    ''' </summary>
    Private ReadOnly _dir As String = Path.Combine(Path.GetTempPath(), "belmemex_files_" & Guid.NewGuid().ToString("N"))

    Public Sub New()
        Directory.CreateDirectory(_dir)
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        ' The recursive flag also removes subfolders, including the UI/log files written by the
        ' spawned program.
        Directory.Delete(_dir, True)
    End Sub

    ' The caller's own calibration file class.
    Private Class StationCalFile
        Inherits LocalCalibrationFile
        ''' <summary>
        ''' Passes the folder and the file name station.cal to the base class, which the test then
        ''' saves to and reads from.
        ''' </summary>
        Public Sub New(location As String)
            MyBase.New(location, "station.cal")
        End Sub
        Public Overrides Function GetLastUpdateTime(serialID As String) As Date
            ' Takes the first row whose serial matches and converts its updated text with CDate,
            ' so the ISO text saved by the test comes back as the same Date; a serial with no row
            ' makes the (0) index throw.
            Return CDate(GetCalFile().Tables("cal").Select("serial='" & serialID & "'")(0)("updated"))
        End Function
    End Class

    <Fact>
    Public Sub UnzipRefusesAnEntryOutsideTheFolder()
        Dim archive As String = Path.Combine(_dir, "slip.zip")
        ' The entry name starts with "../", so extracting it literally would land one level above
        ' the destination, directly in _dir.
        Using zip As New ICSharpCode.SharpZipLib.Zip.ZipOutputStream(File.Create(archive))
            zip.PutNextEntry(New ICSharpCode.SharpZipLib.Zip.ZipEntry("../escaped.txt"))
            Dim bytes() As Byte = Text.Encoding.ASCII.GetBytes("out")
            zip.Write(bytes, 0, bytes.Length)
        End Using

        Assert.Throws(Of IOException)(Sub() FilesControl.Unzip(archive, Path.Combine(_dir, "dest")))
        ' Checks that the refusal happens before anything is written, not only that an exception
        ' follows.
        Assert.False(File.Exists(Path.Combine(_dir, "escaped.txt")))
    End Sub

    <Fact>
    Public Sub CreateNewFolderAndClearFolder()
        Dim folder As String = Path.Combine(_dir, "new")
        ' True means the folder was made; the next call on the same path returns False because it
        ' already exists.
        Assert.True(FilesControl.CreateNewFolder(folder))
        Assert.True(Directory.Exists(folder))
        Assert.False(FilesControl.CreateNewFolder(folder))
        ' Only the last level is made.
        Assert.False(FilesControl.CreateNewFolder(Path.Combine(_dir, "missing", "child")))

        File.WriteAllText(Path.Combine(folder, "x.txt"), "x")
        Directory.CreateDirectory(Path.Combine(folder, "sub"))
        File.WriteAllText(Path.Combine(folder, "sub", "y.txt"), "y")
        ' With no second argument, the files and subfolders go but the folder itself stays.
        Assert.True(FilesControl.ClearFolder(folder))
        Assert.True(Directory.Exists(folder))
        Assert.Empty(Directory.GetFileSystemEntries(folder))

        ' Passing True removes the folder itself as well.
        Assert.True(FilesControl.ClearFolder(folder, True))
        Assert.False(Directory.Exists(folder))
        ' A missing folder is made unless it is to be deleted.
        Assert.True(FilesControl.ClearFolder(folder))
        Assert.True(Directory.Exists(folder))
    End Sub

    ' errorLogging writes in UI/log beside the folder of the running program. The test host sits in
    ' the SDK, so a small program made here in a temp folder makes the calls as a caller would.
    <Fact>
    Public Sub ErrorLoggingWritesItsLogFiles()
        Dim app_dir As String = Path.Combine(_dir, "app")
        ' The program path is quoted so a temp path with spaces stays one argument. iface_1
        ' becomes args(0), the interface name in both calls. UseShellExecute must be False for
        ' EnvironmentVariables to take effect.
        Dim start As New ProcessStartInfo("mono", """" & WriteLogCaller(app_dir) & """ iface_1") With {.UseShellExecute = False}
        ' Lets the spawned program load the library assembly, which sits in the test's output
        ' folder, not beside logcaller.exe.
        start.EnvironmentVariables("MONO_PATH") = AppDomain.CurrentDomain.BaseDirectory
        Using caller As Process = Process.Start(start)
            ' False here would mean the program hung for the full 60 seconds.
            Assert.True(caller.WaitForExit(60000))
            ' The exit code is the value returned by the second createLogSequence call.
            Assert.Equal(1, caller.ExitCode)
        End Using

        ' app_dir is _dir/app, so the folder beside it is _dir, and the logs are looked for under
        ' _dir/UI/log.
        Dim texts = Directory.GetFiles(Path.Combine(_dir, "UI", "log")).Select(Function(f) File.ReadAllText(f)).ToList()
        ' 1.5 seconds is the gap between the first two emitted times, 10:00:00:0000 and
        ' 10:00:01:5000, printed in TimeSpan form.
        Assert.Contains(texts, Function(t) t.Contains("<Interface>iface_1</Interface>") AndAlso t.Contains("<time_difference>00:00:01.5000000</time_difference>"))
        Assert.Contains(texts, Function(t) t.Contains("<Message>disk full</Message>"))
    End Sub

    ' Emits logcaller.exe: createLogSequence(args(0), start, end, decompress) and then
    ' createLogSequence(args(0), New InvalidOperationException("disk full")), whose answer is the exit code.
    Private Shared Function WriteLogCaller(ByVal app_dir As String) As String
        Directory.CreateDirectory(app_dir)
        ' Save access is what allows the builder to write the assembly to app_dir as a file.
        Dim builder = AppDomain.CurrentDomain.DefineDynamicAssembly(New Reflection.AssemblyName("logcaller"), Reflection.Emit.AssemblyBuilderAccess.Save, app_dir)
        ' The module's file name must match the name later given to Save.
        Dim program = builder.DefineDynamicModule("logcaller", "logcaller.exe").DefineType("LogCaller", Reflection.TypeAttributes.Public)
        ' A static Main that takes String() and returns Integer can serve as the entry point, and
        ' its return value becomes the process exit code.
        Dim main = program.DefineMethod("Main", Reflection.MethodAttributes.Public Or Reflection.MethodAttributes.Static, GetType(Integer), {GetType(String())})
        Dim il = main.GetILGenerator()
        ' The second overload takes its Exception ByRef, so the exception must live in a local
        ' whose address can be pushed.
        Dim ex_local = il.DeclareLocal(GetType(Exception))
        ' Pushes args(0): the array, index 0, then the element load.
        il.Emit(Reflection.Emit.OpCodes.Ldarg_0) : il.Emit(Reflection.Emit.OpCodes.Ldc_I4_0) : il.Emit(Reflection.Emit.OpCodes.Ldelem_Ref)
        ' The three times follow args(0) on the stack, in order, as the remaining arguments of the
        ' four-string overload.
        For Each time As String In {"10:00:00:0000", "10:00:01:5000", "10:00:02:0000"}
            il.Emit(Reflection.Emit.OpCodes.Ldstr, time)
        Next
        il.Emit(Reflection.Emit.OpCodes.Call, GetType(errorLogging).GetMethod("createLogSequence", {GetType(String), GetType(String), GetType(String), GetType(String)}))
        ' Drops the first call's result so the stack holds only the second call's Integer when ret
        ' runs.
        il.Emit(Reflection.Emit.OpCodes.Pop)
        il.Emit(Reflection.Emit.OpCodes.Ldstr, "disk full")
        il.Emit(Reflection.Emit.OpCodes.Newobj, GetType(InvalidOperationException).GetConstructor({GetType(String)}))
        il.Emit(Reflection.Emit.OpCodes.Stloc, ex_local)
        il.Emit(Reflection.Emit.OpCodes.Ldarg_0) : il.Emit(Reflection.Emit.OpCodes.Ldc_I4_0) : il.Emit(Reflection.Emit.OpCodes.Ldelem_Ref)
        il.Emit(Reflection.Emit.OpCodes.Ldloca, ex_local)
        ' MakeByRefType picks the overload with a ByRef Exception. Its result is left on the stack
        ' and returned by ret.
        il.Emit(Reflection.Emit.OpCodes.Call, GetType(errorLogging).GetMethod("createLogSequence", {GetType(String), GetType(Exception).MakeByRefType()}))
        il.Emit(Reflection.Emit.OpCodes.Ret)
        ' The type must be completed before the assembly can be saved; SetEntryPoint makes the
        ' saved file an executable.
        program.CreateType()
        builder.SetEntryPoint(main)
        builder.Save("logcaller.exe")
        Return Path.Combine(app_dir, "logcaller.exe")
    End Function

    <Fact>
    Public Sub SyncHistoryRoundTrip()
        Dim file_path As String = Path.Combine(_dir, "history.xml")
        Dim up As String = "", down As String = "", clear As String = ""

        ' With no history file yet, each of the three fields comes back as "-".
        synchHistory.getSyncHistory(file_path, up, down, clear)
        Assert.Equal({"-", "-", "-"}, {up, down, clear})

        Assert.True(synchHistory.setSyncHistory(file_path, "2024-01-01 10:00", "-", "2024-01-03 09:00"))
        ' "-" leaves a field as it is.
        Assert.True(synchHistory.setSyncHistory(file_path, "-", "2024-01-02 11:00", "-"))
        synchHistory.getSyncHistory(file_path, up, down, clear)
        Assert.Equal({"2024-01-01 10:00", "2024-01-02 11:00", "2024-01-03 09:00"}, {up, down, clear})
    End Sub

    <Fact>
    Public Sub EnterpriseOverrideReadsItsList()
        Directory.CreateDirectory(Path.Combine(_dir, "Req"))
        ' The second ID contains an apostrophe, which checks that lookups cope with quote
        ' characters in IDs.
        Dim list As String = "<companies><company><id>E-1</id></company><company><id>O'Neil</id></company></companies>"
        ' The list is written through WriteEncodedXMLFile into Req/companies.ovr under _dir, which
        ' is where initialize looks when given _dir.
        Assert.True(General.WriteEncodedXMLFile(list, Path.Combine(_dir, "Req", "companies.ovr")))

        enterpriseOverride.initialize(_dir)
        Assert.True(enterpriseOverride.isIDAEnterpriseOverride("E-1"))
        Assert.True(enterpriseOverride.isIDAEnterpriseOverride("O'Neil"))
        Assert.False(enterpriseOverride.isIDAEnterpriseOverride("E-2"))

        ' Initialising again with a folder that has no list must drop the earlier IDs, so E-1
        ' stops matching.
        enterpriseOverride.initialize(Path.Combine(_dir, "none"))
        Assert.False(enterpriseOverride.isIDAEnterpriseOverride("E-1"))
    End Sub

    <Fact>
    Public Sub CalibrationFileSavesAndReads()
        Dim cal As New StationCalFile(_dir)
        ' Before anything is saved there is no file, so GetCalFile returns Nothing.
        Assert.Null(cal.GetCalFile())

        Dim ds As New DataSet("calibration")
        Dim table As DataTable = ds.Tables.Add("cal")
        table.Columns.Add("serial")
        table.Columns.Add("updated")
        table.Rows.Add("S-7", "2024-05-06T07:08:09")
        ' Saving and then reading through the same object checks the round trip on disk.
        cal.SaveCalFile(ds)

        Assert.Equal("S-7", cal.GetCalFile().Tables("cal").Rows(0)("serial"))
        Assert.Equal(New Date(2024, 5, 6, 7, 8, 9), cal.GetLastUpdateTime("S-7"))
    End Sub

End Class
