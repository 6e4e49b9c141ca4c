' Stand-in for the Scripting runtime's FileSystemObject (COM ProgId "Scripting.FileSystemObject"),
' which this machine lacks. CreateObject finds this class by its ProgId among the assemblies beside
' the library. Written from the calls of belmemexutil only: FolderExists and CreateFolder.

Namespace Scripting

    <ComVisible(True), ProgId("Scripting.FileSystemObject")>
    Public Class FileSystemObject

        Public Function FolderExists(ByVal FolderSpec As String) As Boolean
            Return Directory.Exists(FolderSpec)
        End Function

        ''' <summary>
        ''' Creates the last level of the path only, as the Scripting runtime does: an existing
        ''' folder or a missing parent folder is an error.
        ''' </summary>
        Public Sub CreateFolder(ByVal Path As String)
            Dim full_path As String = IO.Path.GetFullPath(Path)
            If Directory.Exists(full_path) OrElse File.Exists(full_path) Then
                Throw New IOException("File already exists: " & Path)
            End If
            If Not Directory.Exists(IO.Path.GetDirectoryName(full_path.TrimEnd(IO.Path.DirectorySeparatorChar))) Then
                Throw New DirectoryNotFoundException("Path not found: " & Path)
            End If
            Directory.CreateDirectory(full_path)
        End Sub

    End Class

End Namespace
