Imports System.Globalization
Imports System.Reflection
Imports System.Resources
Imports System.IO

Namespace Language
Public Class LangugageSatelliteResourceFileManager
  ''' <summary>
  ''' Shared across all instances and keyed by "&lt;short name&gt;.Language". Only assemblies whose
  ''' satellite file was found are cached, so the others are checked on disk again on every call.
  ''' </summary>
  Private Shared _rmHash As Dictionary(Of String, ResourceManager) = New Dictionary(Of String, ResourceManager)

  Public Function DoesFileExist(ByVal directory As String, ByVal fileName As String) As Boolean
    Dim fullFileName As String = Path.Combine(directory, fileName)
    Return File.Exists(fullFileName)
  End Function

  ''' <summary>
  ''' For example, "MyApp.Forms, Version=..., Culture=neutral" gives "MyApp.Forms.Language", the
  ''' base name the embedded resources must carry.
  ''' </summary>
  Public Function GetFormattedAssemblyName(ByRef callingAssembly As Reflection.Assembly) As String
    'Get the Assembly short name, usually that is the first part of the FullName
    Dim low_level_name As String() = callingAssembly.FullName.Split(",")
    Return low_level_name(0).ToString & ".Language"
  End Function
  Public Function GetSatelliteFileName(ByRef callingAssembly As Reflection.Assembly) As String
    Dim low_level_name As String() = callingAssembly.FullName.Split(",")
    Return low_level_name(0).ToString & ".resources.dll"
  End Function
  Public Function GetResourceSet(ByRef callingAssembly As Reflection.Assembly) As ResourceSet

    Dim formattedAssemblyName = GetFormattedAssemblyName(callingAssembly)

    'Load resource manager
    If _rmHash.ContainsKey(formattedAssemblyName) Then
      ' The culture is read on each call, so a cached manager follows later culture changes.
      ' Parent cultures are tried when the exact one has no set.
      Return _rmHash(formattedAssemblyName).GetResourceSet(CultureInfo.CurrentCulture, True, True)
    Else
      'Does this assembly have a resource file?
      If DoesAssemblyResourceExist(callingAssembly) Then
        _rmHash.Add(formattedAssemblyName, New ResourceManager(formattedAssemblyName, callingAssembly))
        ' The recursion runs only once: the key was just added, so the next call hits the cache.
        Return GetResourceSet(callingAssembly)
      Else
        Return Nothing
      End If

    End If
  End Function

  Public Function DoesAssemblyResourceExist(ByRef callingAssembly As Reflection.Assembly) As Boolean
    Try
      'The path should be \
      '-MainApplication\std.exe <-Startup
      '-MainApplication\en - OR po etc.
      '-MainApplication\en\belmemex.baseinterface.Language.dll
      Dim callingAssemblyPath As String = Path.GetDirectoryName(callingAssembly.Location)
      Dim resource_filename As String = GetSatelliteFileName(callingAssembly)

      '-Check the most specific culture.
      '-Check the second most specific culture.
      '     Ie. if a file exists in the de-DE folder then it should be checked
      '     already, if the file is nothing then we check in just the "de folder.

      'If we have an en-US folder, then we check in it.
      'If we have a de-DE folder then we check in it.
      'If we have an en folder then we check in it.
      '"de" is the neutral parent for common sub-cultures language requirements like de-DE and de-CH, we would check this if the hard directory were not found.
      '"en" is the neutral parent for common sub language cultures en-US, en-NZ and en-CANADIAN, we would check this if the hard directory were not found.
      Dim hard_directory As String = Path.Combine(callingAssemblyPath, CultureInfo.CurrentCulture.ToString)
      If DoesFileExist(hard_directory, resource_filename) Then
        Return True
      End If

      ' For a neutral culture such as "de", the parent is the invariant culture, whose empty name
      ' points at the assembly's own folder. Any failure, such as an assembly with no file
      ' location, counts as no satellite.
      Dim soft_directory As String = Path.Combine(callingAssemblyPath, CultureInfo.CurrentCulture.Parent.ToString)
      Return DoesFileExist(soft_directory, resource_filename)

    Catch ex As Exception
      Return False
    End Try
  End Function

End Class
End Namespace
