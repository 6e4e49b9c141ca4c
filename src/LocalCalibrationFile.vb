' Loads and saves a calibration DataSet kept in the file calFileName inside the assemblyLocation
' folder, and subclasses supply only GetLastUpdateTime. GetCalFile keeps the last DataSet it
' loaded in _calFile.
Imports System.Data
Public MustInherit Class LocalCalibrationFile
    Implements CalFileIO

    Private _assemblyLocation As String
    Private _calFileName As String
    Private _calFile As DataSet

    Public MustOverride Function GetLastUpdateTime(serialID As String) As Date Implements CalFileIO.GetLastUpdateTime

    Public Sub New(ByVal assemblyLocation As String, ByVal calFileName As String)
        _assemblyLocation = assemblyLocation
        _calFileName = calFileName
    End Sub

    Private Function GetLocationOfCalFile() As String
        Return IO.Path.Combine(_assemblyLocation, _calFileName)
    End Function

    ''' <summary>
    ''' Only a missing file is caught, and that returns Nothing. Any other read error reaches the
    ''' caller.
    ''' </summary>
    Public Function GetCalFile() As DataSet Implements CalFileIO.GetCalFile
        Try
            Dim location As String = GetLocationOfCalFile()
            _calFile = General.ReadFileToDS(location)
            Return _calFile
        Catch ex As IO.FileNotFoundException
            Debug.DisplayError(ex, "")
            Return Nothing
        End Try
    End Function

    ''' <summary>
    ''' Writes the DataSet as XML over the same path that GetCalFile reads. Errors are not rethrown;
    ''' the user sees a translated message box instead.
    ''' </summary>
    Public Sub SaveCalFile(calibrationDS As DataSet) Implements CalFileIO.SaveCalFile
        Try
            Dim location As String = GetLocationOfCalFile()
            calibrationDS.WriteXml(location)
        Catch ex As Exception
            Debug.DisplayError(ex, "")
            MessageBox.Show(MultiLang.Translate("An error occurred:") & System.Environment.NewLine & ex.Message, MultiLang.Translate("Error"), MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
    End Sub
End Class
