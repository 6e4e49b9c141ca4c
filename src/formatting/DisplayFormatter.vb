' Builds an asset's display text: the name plus a translated ID suffix, trimmed so a missing name
' leaves no leading spaces, or an empty string on any exception.
Namespace formatting
Public Class DisplayFormatter

    Public Shared Function AssetNameWithId(assetName As String, assetUUID As String) As String
        Try
            Dim sText As String = ""
            If assetName IsNot Nothing Then
                sText = assetName
            End If
            If Not String.IsNullOrEmpty(assetUUID) Then
                sText &= MultiLang.TranslateFormat("  (ID: {0})", assetUUID)
            End If
            Return sText.Trim()
        Catch ex As Exception
            Return ""
        End Try
    End Function

End Class
End Namespace
