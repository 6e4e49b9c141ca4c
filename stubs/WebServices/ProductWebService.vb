' Stand-in for the product's web service, which can't be had here: the SOAP 1.2 interfaces that
' clsISOAP posts to and the process layer's REST calls that webAPIInterfaces.runAPICall sends to
' processlayer.<host>. Written from those requests only. Each request is decoded with the library's
' own scheme (xmlCompressionAndEncoding: AES key, isCompressed), its "sections" must carry the
' session token the service holds, and the answer is the request's parameters as a DataSet,
' encoded the same way.

Public Class ProductWebService
    Inherits HttpStandIn

    Private Const SOAP12 As String = "http://www.w3.org/2003/05/soap-envelope"
    ' The SOAP interfaces that take an encoded parameter document (clsISOAP.WSProcessWithX64).
    Private Shared ReadOnly _soapMethods() As String = {"getList", "getObject", "getTableDataList"}

    Private ReadOnly _clientAESKey() As Byte
    Private ReadOnly _serverAESKey() As Byte
    Private ReadOnly _securityMode As ConnectionToken.security_mode
    Private ReadOnly _serverX509 As Object
    Private _sessionToken As String

    ''' <summary>
    ''' Requests are decoded with server_aes_key and answers encoded with client_aes_key.
    ''' session_token is "session_id;token"; the process layer hands out a new token with each
    ''' call. server_x509 (an x509Encryption holding the server's private key) decrypts sections
    ''' sent under x509_encryption.
    ''' </summary>
    Public Sub New(ByVal port As Integer, ByVal client_aes_key() As Byte, ByVal server_aes_key() As Byte,
                   ByVal security_mode As ConnectionToken.security_mode, ByVal session_token As String,
                   Optional ByVal server_x509 As Object = Nothing, Optional ByVal idle_seconds As Integer = 30)
        MyBase.New(port, idle_seconds)
        _clientAESKey = client_aes_key
        _serverAESKey = server_aes_key
        _securityMode = security_mode
        _sessionToken = session_token
        _serverX509 = server_x509
    End Sub

    Protected Overrides Function Serve(ByVal request As StandInRequest) As StandInResponse
        If request.Method = "POST" Then Return ServeSoap(request)
        If request.Method = "GET" AndAlso request.Host.StartsWith("processlayer.") Then Return ServeProcessLayer(request)
        Return New StandInResponse(404, "text/plain", "No such resource: " & request.Target)
    End Function

    Private Function AcceptsSections(ByVal sections As String) As Boolean
        If _securityMode = ConnectionToken.security_mode.x509_encryption AndAlso _serverX509 IsNot Nothing Then
            sections = _serverX509.Decrypt(sections)
        End If
        Return sections = _sessionToken
    End Function

    Private Function ServeSoap(ByVal request As StandInRequest) As StandInResponse
        Dim envelope As New XmlDocument
        envelope.LoadXml(request.Body)
        Dim ns As New XmlNamespaceManager(envelope.NameTable)
        ns.AddNamespace("soap12", SOAP12)
        Dim call_node As XmlElement = envelope.SelectSingleNode("/soap12:Envelope/soap12:Body/*", ns)
        If call_node Is Nothing Then Return SoapFault("soap12:Sender", "The request has no SOAP 1.2 body.")

        Dim method As String = call_node.LocalName
        If Array.IndexOf(_soapMethods, method) < 0 Then
            Return SoapFault("soap12:Sender", "Server did not recognize the method " & method & ".")
        End If
        If Not AcceptsSections(ChildText(call_node, "sections")) Then
            Return SoapFault("soap12:Sender", "The session token was refused.")
        End If

        Dim is_compressed As String = ChildText(call_node, "isCompressed")
        Dim parameters As XmlDocument = xmlCompressionAndEncoding.decodeAndDecompressFromBase64(ChildText(call_node, "xParameterXMLB64"), _serverAESKey, _securityMode, is_compressed)
        If parameters.DocumentElement Is Nothing Then
            Return SoapFault("soap12:Sender", "xParameterXMLB64 could not be decoded.")
        End If

        Dim result As String = xmlCompressionAndEncoding.encodeAndCompressToBase64(ParametersAsDataSet(parameters, method & "_ack").GetXml(), _securityMode, is_compressed, _clientAESKey)
        Dim answer As String = "<?xml version=""1.0"" encoding=""utf-8""?>" &
            "<soap12:Envelope xmlns:soap12=""" & SOAP12 & """><soap12:Body>" &
            "<" & method & "Response xmlns=""http://tempuri.org/""><" & method & "Result>" & result & "</" & method & "Result></" & method & "Response>" &
            "</soap12:Body></soap12:Envelope>"
        Return New StandInResponse(200, "application/soap+xml; charset=utf-8", answer)
    End Function

    Private Function ServeProcessLayer(ByVal request As StandInRequest) As StandInResponse
        If Not AcceptsSections(request.Header("sections")) Then
            Return New StandInResponse(401, "text/plain", "The session token was refused.")
        End If

        ' The answer holds the API's name and its query values.
        Dim api_name As String = request.Path.Trim("/"c).Replace("/", "_")
        Dim answer As New DataSet("processlayer")
        Dim table As DataTable = answer.Tables.Add(If(api_name = "", "api", api_name))
        Dim row As DataRow = table.NewRow()
        For Each key As String In request.Query.AllKeys
            table.Columns.Add(key)
            row(key) = request.Query(key)
        Next
        table.Rows.Add(row)

        ' Each call hands out a new token for the session; the old one is refused from now on.
        Dim new_token As String = Guid.NewGuid().ToString("N")
        _sessionToken = _sessionToken.Split(";"c)(0) & ";" & new_token
        xmlCompressionAndEncoding.encryptWithAES(new_token, _clientAESKey, _securityMode)

        Dim response As New StandInResponse(200, "text/plain",
            xmlCompressionAndEncoding.encodeAndCompressToBase64(answer.GetXml(), _securityMode, request.Header("isCompressed"), _clientAESKey))
        response.Headers("new_token") = new_token
        Return response
    End Function

    ''' <summary>
    ''' Every param element of the request document becomes a row of a table of its name, one
    ''' column per attribute.
    ''' </summary>
    Private Shared Function ParametersAsDataSet(ByVal parameters As XmlDocument, ByVal dataset_name As String) As DataSet
        Dim answer As New DataSet(dataset_name)
        For Each param As XmlElement In parameters.GetElementsByTagName("param")
            Dim table As DataTable = If(answer.Tables.Contains("param"), answer.Tables("param"), answer.Tables.Add("param"))
            Dim row As DataRow = table.NewRow()
            For Each attribute As XmlAttribute In param.Attributes
                If Not table.Columns.Contains(attribute.Name) Then table.Columns.Add(attribute.Name)
                row(attribute.Name) = attribute.Value
            Next
            table.Rows.Add(row)
        Next
        Return answer
    End Function

    Private Shared Function ChildText(ByVal parent As XmlElement, ByVal local_name As String) As String
        For Each child As XmlNode In parent.ChildNodes
            If child.LocalName = local_name Then Return child.InnerText
        Next
        Return ""
    End Function

    Private Shared Function SoapFault(ByVal code As String, ByVal reason As String) As StandInResponse
        Dim fault As String = "<?xml version=""1.0"" encoding=""utf-8""?>" &
            "<soap12:Envelope xmlns:soap12=""" & SOAP12 & """><soap12:Body><soap12:Fault>" &
            "<soap12:Code><soap12:Value>" & code & "</soap12:Value></soap12:Code>" &
            "<soap12:Reason><soap12:Text xml:lang=""en"">" & Security.SecurityElement.Escape(reason) & "</soap12:Text></soap12:Reason>" &
            "</soap12:Fault></soap12:Body></soap12:Envelope>"
        Return New StandInResponse(500, "application/soap+xml; charset=utf-8", fault)
    End Function

End Class
