Imports System.Net.Http
Imports System.Net.Http.Headers
Imports System.Collections.Generic
Imports System.Linq

Public Class webAPIInterfaces

   ''' <summary>
   ''' Builds the process-layer URL from the connection token and sends a GET with compression and
   ''' auth sections as headers. It stores the returned new_token on the token and returns the
   ''' decoded body. A non-success status or any exception returns an empty string; pdl is late
   ''' bound, so missing members also end in the catch.
   ''' </summary>
   Public Function runAPICall(ByRef pdl As Object, compressed As Integer, api_url_string As String) As String
      Dim returnXML As String = ""
      Dim new_tkn As String = ""
      Dim http_status_code As String = ""
      Dim sections As String = ""
      Dim responseToken As Net.Http.HttpClient = Nothing
      Dim values As IEnumerable(Of String)
      Dim api_name As String
      Dim convertedURIAPI_string As String = ""

      Try
         Dim tkn As String = pdl.connectToken.URL
         If tkn.Contains(":") Then
            tkn = tkn + "/"
         End If
         If tkn.Contains("http://") Then
            convertedURIAPI_string = tkn.Replace("http://", "http://processlayer.")
         ElseIf tkn.Contains("https://") Then
            convertedURIAPI_string = tkn.Replace("https://", "https://processlayer-")
         ElseIf tkn.Contains("http:\\") Then
            convertedURIAPI_string = tkn.Replace("http:\\", "http://processlayer.")
         End If

         responseToken = New Net.Http.HttpClient()
         api_name = api_url_string.Insert(0, convertedURIAPI_string)

         responseToken.BaseAddress = New Uri(api_name)
         responseToken.DefaultRequestHeaders.Accept.Clear()
         sections = pdl.connectToken.GetSqlAuthenticationConnectionString
         ' In x509 mode the sections string is encrypted before it goes into the header.
         If pdl.connectToken.securityType = ConnectionToken.security_mode.x509_encryption Then
            sections = pdl.getServerX509Encryption.Encrypt(sections)
         End If
         responseToken.DefaultRequestHeaders.Add("isCompressed", compressed.ToString())
         responseToken.DefaultRequestHeaders.Add("sections", sections)
         ' .Result blocks the calling thread until the response arrives.
         Using response3 As Net.Http.HttpResponseMessage = responseToken.GetAsync(api_name).Result
            If (response3.IsSuccessStatusCode = True) Then
               ' GetValues throws when the response has no new_token header, so the call returns
               ' an empty string.
               values = (CType(response3.Headers, System.Net.Http.Headers.HttpResponseHeaders)).GetValues("new_token")
               new_tkn = values.FirstOrDefault
               xmlCompressionAndEncoding.decryptWithAES(new_tkn, pdl.getAESKey, pdl.connectToken.securityType, "")
               pdl.connectToken.logOnToken = new_tkn
               Dim xmlString As String = response3.Content.ReadAsStringAsync().Result
               'Run decompressXML On the found value
               returnXML = xmlCompressionAndEncoding.decodeAndDecompressFromBase64AsString(xmlString, pdl.getAESKey, pdl.connectToken.securityType, compressed, False, http_status_code)
            End If
         End Using
      Catch ex As Exception
         returnXML = ""
      Finally
         If responseToken IsNot Nothing Then
            responseToken.Dispose()
         End If
      End Try
      Return returnXML
   End Function

End Class
