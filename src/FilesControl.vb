' Static file helpers. Zip packs one folder's top-level files into an archive, and Unzip extracts
' an archive entry by entry, sending every entry name through GetEntryPath so that nothing is
' written outside the destination. Unzip and ClearFolder use CreateNewFolder to make missing
' folders, and ClearFolder calls itself to empty a folder tree. The other methods stand alone:
' keeping only a folder's newest files, replacing characters in file names, splitting a path,
' comparing dotted version strings or two files' versions, and reading a drive's free space.
Imports System.IO
Imports ICSharpCode.SharpZipLib
Imports ICSharpCode.SharpZipLib.Checksums
Imports ICSharpCode.SharpZipLib.Zip
Imports ICSharpCode.SharpZipLib.Zip.Compression.Streams
Public Class FilesControl

    ''' <summary>
    ''' Only files directly inside SourceFolder are packed, since subfolders are not walked, and
    ''' each entry is named by the bare file name. Each file is read whole into one byte array
    ''' before it is written.
    ''' </summary>
    Public Shared Sub Zip(ByVal SourceFolder As String, ByVal DestFile As String)
        Dim dirInf As DirectoryInfo = New DirectoryInfo(SourceFolder)
        Dim files As FileInfo() = dirInf.GetFiles()
        Dim crc As Crc32 = New Crc32()
        Using zipStream As ZipOutputStream = New ZipOutputStream(File.Create(DestFile))
            ' SharpZipLib levels run from 0 to 9, so 9 asks for the strongest compression.
            zipStream.SetLevel(9)
            For Each fil As FileInfo In files
                Using fsInf As FileStream = File.OpenRead(fil.FullName)
                    ' An empty file gives Length - 1 = -1, which makes a zero-length array, so an
                    ' empty file still becomes an empty entry.
                    Dim bytes As Byte() = New Byte(CInt(fsInf.Length - 1)) {}
                    fsInf.Read(bytes, 0, bytes.Length)
                    Dim entry As ZipEntry = New ZipEntry(fil.Name)
                    ' The entry is stamped with the time of zipping, not with the file's own
                    ' timestamp.
                    entry.DateTime = DateTime.Now
                    entry.Size = fsInf.Length
                    fsInf.Close()
                    ' One Crc32 serves every file, so it must be reset first, or the checksum
                    ' would include the earlier files' bytes. Size and Crc are set before
                    ' PutNextEntry so that the entry header carries them.
                    crc.Reset()
                    crc.Update(bytes)
                    entry.Crc = crc.Value
                    zipStream.PutNextEntry(entry)
                    zipStream.Write(bytes, 0, bytes.Length)
                End Using
            Next

            zipStream.Finish()
            zipStream.Close()
        End Using
    End Sub

    ''' <summary>
    ''' Reads the entry count through ZipFile, then for entry i reopens the archive as a new
    ''' ZipInputStream and steps forward i entries to reach it. Four entries therefore read 1+2+3+4
    ''' = 10 entry headers in total.
    ''' </summary>
    Public Shared Sub Unzip(ByVal Source As String, ByVal DestFolder As String)
        Dim i As Integer
        Dim i2 As Integer
        Dim zent As ZipEntry = Nothing
        Dim zfile As ZipFile = New ZipFile(File.OpenRead(Source))
        Dim cnt As Integer = zfile.Size
        zfile.Close()
        If Not File.Exists(DestFolder) Then CreateNewFolder(DestFolder)
        For i = 1 To cnt
            Dim zipInpStream As ZipInputStream = New ZipInputStream(File.OpenRead(Source))

            For i2 = 1 To i
                zent = zipInpStream.GetNextEntry()
            Next

            ' If a name resolves outside DestFolder, GetEntryPath throws, and extraction stops
            ' with the earlier entries already written.
            Dim entryPath As String = GetEntryPath(DestFolder, zent.Name)
            ' Names with an extension become files and all others become folders, so
            ' "data/log.txt" is written as a file and "data/logs" is created as a folder. A file's
            ' parent folder must already exist, or File.Create throws.
            If Path.HasExtension(zent.Name) Then
                Dim infile As FileStream = File.Create(entryPath)

                Dim b As Integer = zipInpStream.ReadByte()
                Do While b <> -1
                    infile.WriteByte(CByte(b))
                    b = zipInpStream.ReadByte()
                Loop

                infile.Close()
            Else
                Directory.CreateDirectory(entryPath)
            End If
            zipInpStream.Close()
        Next

    End Sub

    ''' <summary>
    ''' Resolves entryName against destFolder and rejects any result outside it. The base gets a
    ''' trailing separator first, so that with destination "C:\out" a target such as "C:\output\x"
    ''' fails the prefix test. Entry "..\evil.txt" resolves to "C:\evil.txt", which does not start
    ''' with "C:\out\", so IOException is thrown. Both tests ignore case, and the second one accepts
    ''' a target that is the folder itself.
    ''' </summary>
    Private Shared Function GetEntryPath(ByVal destFolder As String, ByVal entryName As String) As String
        Dim baseFull As String = Path.GetFullPath(destFolder)
        If Not baseFull.EndsWith(Path.DirectorySeparatorChar.ToString()) Then baseFull &= Path.DirectorySeparatorChar
        Dim target As String = Path.GetFullPath(Path.Combine(baseFull, entryName))
        If Not (target.StartsWith(baseFull, StringComparison.OrdinalIgnoreCase) OrElse
                String.Equals(target, baseFull.TrimEnd(Path.DirectorySeparatorChar), StringComparison.OrdinalIgnoreCase)) Then
            Throw New IOException("Zip entry '" & entryName & "' is outside the destination folder.")
        End If
        Return target
    End Function

    ''' <summary>
    ''' Works through the late-bound COM object Scripting.FileSystemObject. Returns True only when
    ''' it created the folder, and False when the folder already existed or any exception was
    ''' raised.
    ''' </summary>
    Public Shared Function CreateNewFolder(ByVal FullPath As String) As Boolean
        Try
            Dim fso = CreateObject("Scripting.FileSystemObject")

            If Not (fso.FolderExists(FullPath)) Then
                fso.CreateFolder(FullPath)
                CreateNewFolder = True
            Else
                CreateNewFolder = False
            End If

            fso = Nothing
        Catch ex As Exception
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Deletes the files, then calls itself with DeleteFolder = True on each subfolder, so the tree
    ''' is emptied and removed from the bottom up. By the time the non-recursive Directory.Delete
    ''' runs, the folder is empty. Returns False at the first file or folder that survives or on any
    ''' exception, and whatever was deleted before that stays deleted.
    ''' </summary>
    Public Shared Function ClearFolder(ByVal FullPath As String, Optional ByVal DeleteFolder As Boolean = False) As Boolean
        Try
            'if folder is not exists we will create the folder
            If Not (Directory.Exists(FullPath)) Then
                'if we just want to delete the folder then we will not create that 
                If Not (DeleteFolder) Then
                    CreateNewFolder(FullPath)
                End If
                Return True
            Else

                Dim dirInfo As New DirectoryInfo(FullPath)
                'delete all the files from folder
                Dim files As FileInfo() = dirInfo.GetFiles()

                For Each fil As FileInfo In files
                    ' delete that file
                    fil.Delete()

                    ' check if file is still exists
                    If (File.Exists(fil.FullName)) Then
                        'if file is exists we will return false
                        Return False
                    End If
                Next

                'now get all the folder from folder
                Dim directories As DirectoryInfo() = dirInfo.GetDirectories()

                'loop each sub folder
                For Each dr As DirectoryInfo In directories
                    'recall the clear folder function
                    If Not (ClearFolder(dr.FullName, True)) Then
                        Return False
                    End If

                Next

                'now check if we want to delete the folder
                If (DeleteFolder) Then
                    ' delete the folder itself
                    Directory.Delete(FullPath)

                    ' check the whether folder is still exists
                    If (Directory.Exists(FullPath)) Then
                        'if folder is exists then return false
                        Return False
                    End If
                End If

                Return True
            End If

        Catch ex As Exception
            'if any error heppened then return a false
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Keeps the fileLimit most recently written top-level files, sorted by LastWriteTime with the
    ''' newest first. With 5 files and fileLimit 3, rows 3 and 4 (the two oldest) are deleted. A
    ''' missing folder is created and nothing else happens, and a fileLimit of 0 or less deletes
    ''' nothing.
    ''' </summary>
    Public Shared Sub limitFolder(ByVal folderPath As String, Optional ByVal fileLimit As Integer = 0)
        If Not Directory.Exists(folderPath) Then 'create the folder if it does not exist
            Directory.CreateDirectory(folderPath)
            Exit Sub
        End If

        If fileLimit <= 0 Then 'no filelimit set then
            Exit Sub
        End If
        Dim creationTimes As DataTable = New DataTable("creationTimes")
        Dim col As DataColumn = New DataColumn("filePath")
        creationTimes.Columns.Add(col)
        col = New DataColumn("last_write_time", Type.GetType("System.DateTime"))
        creationTimes.Columns.Add(col)
        Dim newRow As DataRow
        'first get all the file names and creation times into a datatable
        Dim dir As DirectoryInfo = New DirectoryInfo(folderPath)
        Dim FileArr As FileInfo() = dir.GetFiles()
        Dim fileItem As FileInfo
        For Each fileItem In FileArr
            Try
                newRow = creationTimes.NewRow
                newRow("filePath") = fileItem.FullName
                newRow("last_write_time") = fileItem.LastWriteTime
                ' If a file's row cannot be added, that file is left out of the table and is never
                ' deleted.
                creationTimes.Rows.Add(newRow)
            Catch ex As Exception

            End Try
        Next

        'sort the table
        Dim rows As DataRow() = creationTimes.Select("", "last_write_time DESC")
        If rows.Length > fileLimit Then
            For i As Integer = fileLimit To rows.Length - 1
                File.Delete(CStr(rows(i)("filePath")))
            Next
        End If
    End Sub


    ''' <summary>
    ''' Replaces each of / \ : * ? " &lt; &gt; | with "_" and writes the result back through ByRef,
    ''' so "a/b:c?.txt" becomes "a_b_c_.txt". If FileName is Nothing, Replace throws, the empty
    ''' Catch swallows the error, and the caller's variable is left unchanged.
    ''' </summary>
    Public Shared Sub FileNameCheck(ByRef FileName As String)

        Dim OldFileName As String = FileName
        'Description: Check the Filename

        'Parameters: FileName - Name, possible External name to change


        Try
            'replace the characters that are not allowed in file names
            OldFileName = OldFileName.Replace("/", "_")
            OldFileName = OldFileName.Replace("\", "_")
            OldFileName = OldFileName.Replace(":", "_")
            OldFileName = OldFileName.Replace("*", "_")
            OldFileName = OldFileName.Replace("?", "_")
            OldFileName = OldFileName.Replace(ControlChars.Quote, "_")
            OldFileName = OldFileName.Replace("<", "_")
            OldFileName = OldFileName.Replace(">", "_")
            OldFileName = OldFileName.Replace("|", "_")

            FileName = OldFileName

        Catch ex As Exception

        End Try
    End Sub

    ''' <summary>
    ''' InStr searches again from just past each separator it finds, so PathLength ends one past the
    ''' last separator. For "C:\dir\a.txt" (12 characters), the separators sit at 3 and 7 and
    ''' PathLength becomes 8. FilePath is then "C:\dir\" with its trailing separator, and FileName
    ''' is the last 12-8+1 = 5 characters, "a.txt". With no separator at all, FilePath is empty and
    ''' FileName is the whole string.
    ''' </summary>
    Public Shared Sub getFileNamefromFullPath(ByVal FullPath As String, ByRef FilePath As String, ByRef FileName As String)
        'gets the path and filename from the complete path string
        Dim blnFindSlash As Boolean = False
        Dim PathLength As Integer = 1

        Do While Not blnFindSlash
            Dim PathLen As Integer = InStr(PathLength, FullPath, System.IO.Path.DirectorySeparatorChar)
            If PathLen = 0 Then
                blnFindSlash = True
            Else
                PathLength = PathLen + 1
            End If
        Loop

        FilePath = Left(FullPath, PathLength - 1)
        FileName = Right(FullPath, Len(FullPath) - PathLength + 1)
    End Sub

    ''' <summary>
    ''' Returns 1 when versionOne is higher, -1 when it is lower and 0 when they are equal. The
    ''' parts split on "." are compared as integers over the shorter count, and the first unequal
    ''' pair decides. If all those parts match, the longer string wins, so "1.2.3" against "1.2"
    ''' gives 1. If the loop reaches a part that CInt cannot convert, the result is 0.
    ''' </summary>
    Public Shared Function compareMCEGoldVersions(ByVal versionOne As String, ByVal versionTwo As String) As Integer

        Dim comparisonValue As Integer
        Dim unitVersionArray, goldVersionArray As String()
        Try
            unitVersionArray = versionOne.Split(".")
            goldVersionArray = versionTwo.Split(".")
            Dim numOfParts As Integer
            If unitVersionArray.Length > goldVersionArray.Length Then
                numOfParts = goldVersionArray.Length
            Else
                numOfParts = unitVersionArray.Length
            End If

            Dim unitVersionElement As Integer
            Dim goldVersionElement As Integer

            For i = 0 To numOfParts - 1
                unitVersionElement = CInt(unitVersionArray(i))
                goldVersionElement = CInt(goldVersionArray(i))
                Dim difference As Integer = unitVersionElement - goldVersionElement
                Select Case True
                    Case difference = 0
                        comparisonValue = 0
                    Case difference < 0
                        comparisonValue = -1
                        Exit For
                    Case difference > 0
                        comparisonValue = 1
                        Exit For
                End Select
            Next

            If comparisonValue = 0 Then
                If versionOne.Length > versionTwo.Length Then
                    comparisonValue = 1
                ElseIf versionOne.Length < versionTwo.Length Then
                    comparisonValue = -1
                End If
            End If
        Catch ex As Exception
            comparisonValue = 0
        End Try
        Return comparisonValue
    End Function

    ''' <summary>
    ''' Returns -1 when either file is missing, and 1 when any one of three tests marks file1 as
    ''' older. The tests are a lower FileVersion, a lower ProductVersion (both compared as text, not
    ''' part by part), or an earlier last-write time. Otherwise it returns 0.
    ''' </summary>
    Public Shared Function compareFileVersions(ByVal file1 As String, ByVal file2 As String) As Integer
        Dim result As Integer = -1

        If Not ((File.Exists(file1)) And (File.Exists(file2))) Then
            Return result
        End If

        Dim file1Date As New FileInfo(file1)
        Dim file1VersionInfo As FileVersionInfo = FileVersionInfo.GetVersionInfo(file1)
        Dim file2Date As New FileInfo(file2)
        Dim file2VersionInfo As FileVersionInfo = FileVersionInfo.GetVersionInfo(file2)

        If ((file1VersionInfo.FileVersion < file2VersionInfo.FileVersion) _
                    Or (file1VersionInfo.ProductVersion < file2VersionInfo.ProductVersion) _
                    Or (DateTime.Compare(file1Date.LastWriteTime, file2Date.LastWriteTime) < 0)) Then
            'file1 is an older version than file 2
            result = 1
        Else
            result = 0
        End If

        Return result

    End Function

    ''' <summary>
    ''' Matches driveName against DriveInfo.Name ignoring case, and these names include the root
    ''' separator, as in "C:\". Returns the free bytes available to the caller, or -1 when the drive
    ''' is not found, is not ready, or an exception is raised.
    ''' </summary>
    Public Shared Function getAvailableSpaceInDrives(ByVal driveName As String) As Long
        'returns the available free space under the Drive in bytes
        Dim availableFreeSpace As Long = -1
        Try
            Dim allDrives As DriveInfo() = DriveInfo.GetDrives()
            'Loop throught the drives
            Dim d As DriveInfo
            For Each d In allDrives
                If driveName.ToLower = d.Name.ToLower Then
                    If d.IsReady Then
                        availableFreeSpace = d.AvailableFreeSpace
                    End If
                    Exit For
                End If
            Next
        Catch ex As Exception
            If ex.Message.ToLower.Contains("arithmatic overflow") Then
                availableFreeSpace = 9000000000000000000 '9000 Petabytes - 90% of 10000 Petabytes - this figure was purely a guess and of course, way off.
            Else
                availableFreeSpace = -1
            End If
            Debug.DisplayError(ex, "error getting drive space")
            availableFreeSpace = -1
        End Try
        Return availableFreeSpace
    End Function

End Class
