Imports System.Data
Imports System.IO


Public Class enterpriseOverride

   ''' <summary>
   ''' Stays Nothing when the override file is absent or fails to load; isIDAEnterpriseOverride then
   ''' returns False for every ID.
   ''' </summary>
   Private Shared _enterpriseOverrideIDsDS As DataSet = Nothing

   Public Shared Sub initialize(ByVal assembly_path As String)

      Try
         ' The file is looked for in a Req subfolder of the given path, e.g. C:\App gives
         ' C:\App\Req\companies.ovr.
         Dim ovrPathFileName As String = Path.Combine(assembly_path, "Req", "companies.ovr")
         If System.IO.File.Exists(ovrPathFileName) Then
            _enterpriseOverrideIDsDS = New DataSet
            _enterpriseOverrideIDsDS = General.getEncodedXMLFileWithUnknownEncoding(ovrPathFileName)
         Else
            _enterpriseOverrideIDsDS = Nothing
         End If
      Catch ex As Exception
         Debug.DisplayError(ex, "")
         _enterpriseOverrideIDsDS = Nothing
      End Try

   End Sub

   Public Shared Function isIDAEnterpriseOverride(ByVal enterprise_id As String) As Boolean

      Dim retVal As Boolean = False
      Try

         If _enterpriseOverrideIDsDS IsNot Nothing Then
            ' Quotes are doubled so O'Neil becomes the filter id='O''Neil'; a missing table or id
            ' column throws and the catch returns False.
            Dim SearchRows As DataRow() = _enterpriseOverrideIDsDS.Tables(0).Select("id='" & Replace(enterprise_id, "'", "''") & "'")

            If SearchRows.Length > 0 Then retVal = True

         End If

      Catch ex As Exception
         retVal = False
      End Try

      Return retVal

   End Function

End Class
