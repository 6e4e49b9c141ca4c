' Builds SOAP 1.2 requests, posts them over HTTP or HTTPS, and turns the replies into
' XmlDocuments, strings or DataSets. Every request starts as a clone of a container envelope,
' which is loaded from a file or built in. getSoapRequestXML puts an interface element into its
' Body, taken from Req\properties.xml or from a generic fallback. WSProcess fills named parameter
' elements directly, while the X64 variants pack the whole payload into xParameterXMLB64 as
' Base64, optionally AES-encoded and deflate-compressed, alongside isCompressed and sections.
' SOAPPost sends the envelope, and WSProcessWithX64 reverses the payload encoding on the
' <method>Result text. Settings are fixed through the setters before calling; the constructor
' defaults are compression on, no security encoding and logging off.
Imports System.Xml
Imports System.Text
Imports System.Security
Imports System.ComponentModel
Imports System.Net
Imports System.Runtime
Imports System.IO


Imports System.Security.Cryptography.X509Certificates
Imports System.Security.Policy
Imports ICSharpCode.SharpZipLib.Zip.Compression
Imports ICSharpCode.SharpZipLib.Zip.Compression.Streams


Public Class clsISOAP

    ''' <summary>
    ''' Default endpoint, used whenever a Process method is called with an empty web_service_url.
    ''' </summary>
    Dim _WSHTTPAddress As String
    ''' <summary>
    ''' Folder under which getSoapRequestXML looks for Req\properties.xml.
    ''' </summary>
    Dim _assemblyLocation As String
    ''' <summary>
    ''' Envelope template; each request works on a Clone of it, so it stays unchanged between calls.
    ''' </summary>
    Dim _containerXMLDoc As XmlDocument
    Dim _createLog As Boolean
    ''' <summary>
    ''' Chooses deflate plus Base64 over plain ASCII Base64 in both directions and decides the
    ''' isCompressed flag sent as "1" or "0"; requests and responses are handled with the same
    ''' setting.
    ''' </summary>
    Dim _isCompressed As Boolean
    ''' <summary>
    ''' Key handed to encodeWithAES for the outgoing payload in WSProcessWithX64.
    ''' </summary>
    Dim _serverAESKey() As Byte
    ''' <summary>
    ''' Key handed to decodeWithAES when getResponseXML unpacks a reply.
    ''' </summary>
    Dim _AESKey() As Byte
    ''' <summary>
    ''' Used only to encrypt db_tokens, and only when the mode is x509_encryption and this has been
    ''' set.
    ''' </summary>
    Dim _serverX509 As x509Encryption
    Dim _clientX509 As x509Encryption
    ''' <summary>
    ''' Read by encodeWithAES and decodeWithAES to choose between pass-through and AES, and by the
    ''' X64 methods to decide whether db_tokens are certificate-encrypted.
    ''' </summary>
    Dim _securityEncoding As security_mode

    Public Enum security_mode
        none
        x509_encryption
        x509_signature
    End Enum

#Region "setters"
    Public WriteOnly Property setWebAddress As String
        Set(value As String)
            _WSHTTPAddress = value
        End Set
    End Property

    ''' <summary>
    ''' The chosen value is also written into the isCompressed request element, and the response is
    ''' decoded with the same setting.
    ''' </summary>
    Public WriteOnly Property setCompression As Boolean
        Set(value As Boolean)
            _isCompressed = value
        End Set
    End Property

    ''' <summary>
    ''' Folder passed to getSoapRequestXML; the template file is expected at
    ''' &lt;folder&gt;\Req\properties.xml.
    ''' </summary>
    Public WriteOnly Property setLocation As String
        Set(value As String)
            _assemblyLocation = value
        End Set
    End Property




    Public WriteOnly Property setClientX509Encryption As x509Encryption
        Set(value As x509Encryption)
            _clientX509 = value
        End Set
    End Property

    Public WriteOnly Property setServerX509Encryption As x509Encryption
        Set(value As x509Encryption)
            _serverX509 = value
        End Set
    End Property

    ''' <summary>
    ''' Decodes responses; setServerAESKey sets the separate key used to encode requests.
    ''' </summary>
    Public WriteOnly Property setAESKey As Byte()
        Set(value As Byte())
            _AESKey = value
        End Set
    End Property

    Public WriteOnly Property setServerAESKey As Byte()
        Set(value As Byte())
            _serverAESKey = value
        End Set
    End Property

    Public WriteOnly Property setSecurityEncodingMode As security_mode
        Set(value As security_mode)
            _securityEncoding = value
        End Set
    End Property

#End Region

#Region "getters"
    ''' <summary>
    ''' When true, WSProcess and WSProcessWithX64 pass call timings to
    ''' errorLogging.createLogSequence after each request.
    ''' </summary>
    Public Property createLogFlag As Boolean
        Get
            Return _createLog
        End Get
        Set(ByVal value As Boolean)
            _createLog = value
        End Set
    End Property

#End Region

#Region "constructors"
    ''' <summary>
    ''' An empty path, or one naming no existing file, falls back to the built-in envelope without
    ''' error; an existing file that is not valid XML makes Load throw out of the constructor.
    ''' </summary>
    Public Sub New(Optional ByVal xml_container_full_path As String = "")
        Dim create_container As Boolean = True

        If xml_container_full_path <> "" Then
            If File.Exists(xml_container_full_path) Then
                create_container = False
            End If
        End If

        _containerXMLDoc = New XmlDocument()

        If create_container Then
            createContainerXMLDoc()
        Else
            _containerXMLDoc.Load(xml_container_full_path)
        End If
        ' These defaults apply whichever container source was used, so compression is on until
        ' setCompression is called.
        _createLog = False
        _isCompressed = True
        _securityEncoding = security_mode.none

    End Sub
#End Region


#Region "private methods"
    ''' <summary>
    ''' Builds an empty SOAP 1.2 envelope. getSoapRequestXML finds the Body by the prefixed name
    ''' "soap12:Body", so a container loaded from file must use that same prefix.
    ''' </summary>
    Private Sub createContainerXMLDoc()
        Dim container_soap As String
        container_soap = "<?xml version=""1.0"" encoding=""utf-8""?> " & _
            "<soap12:Envelope xmlns:xsi=""http://www.w3.org/2001/XMLSchema-instance"" " & _
            "xmlns:xsd = ""http://www.w3.org/2001/XMLSchema"" xmlns:soap12=""http://www.w3.org/2003/05/soap-envelope""> " & _
            "<soap12:Body></soap12:Body></soap12:Envelope>"
        ' A StringReader is used because XmlDocument.Load with a plain string would treat the text
        ' as a path or URL.
        _containerXMLDoc.Load(New StringReader(container_soap))
    End Sub

    ''' <summary>
    ''' Returns a copy of the container with the interface element in its Body. The element
    ''' comes from Req\properties.xml under the given folder, or from a generic fallback.
    ''' Exceptions, for example when properties.xml cannot be loaded, are rethrown to the
    ''' caller.
    ''' </summary>
    Private Function getSoapRequestXML(ByVal interface_name As String, ByVal xml_container_parent_path As String) As XmlDocument
        Dim request_xml_doc As New XmlDocument
        Dim template_xml_doc As New XmlDocument
        Dim nodes As XmlNodeList
        Dim new_node, body_node As XmlNode
        Dim parent_path As String
        ' For a folder "app" this gives "app\Req\properties.xml"; the file is reread on every
        ' request.
        parent_path = Path.Combine(xml_container_parent_path, "Req", "properties.xml")

        Try
            ' Cloning keeps _containerXMLDoc free of Body content, so bodies do not pile up across
            ' calls.
            template_xml_doc = _containerXMLDoc.Clone
            ' If the container has no soap12:Body element, the indexer returns Nothing and the
            ' later AppendChild throws.
            body_node = template_xml_doc.GetElementsByTagName("soap12:Body")(0)
            request_xml_doc.Load(parent_path)

            nodes = request_xml_doc.GetElementsByTagName(interface_name)
            If nodes.Count > 0 Then
                ' Only the first element with the interface name is used; ImportNode with
                ' deep=True copies it with its children into the template's document, which is
                ' required before appending a node that belongs to another XmlDocument.
                new_node = template_xml_doc.ImportNode(nodes(0), True)
                body_node.AppendChild(new_node)

            Else
                ' The fallback supplies the three slots that the X64 methods fill; the placeholder
                ' text "string" is overwritten with InnerXml there.
                Dim xml_fragment As XmlDocumentFragment = template_xml_doc.CreateDocumentFragment()
                xml_fragment.InnerXml = "<" + interface_name + " xmlns=""http://tempuri.org/"">" +
                    "<xParameterXMLB64>string</xParameterXMLB64>" +
                    "<isCompressed>string</isCompressed>" +
                    "<sections>string</sections>" +
                    "</" + interface_name + ">"
                body_node.AppendChild(xml_fragment)
            End If

        Catch ex As Exception
            Throw
        End Try

        Return template_xml_doc

    End Function

    ''' <summary>
    ''' Throws for any scheme other than http or https. On an HTTP error the server's body is put
    ''' into soap_response with an "Error: " prefix before a new exception is thrown, so callers
    ''' that let the exception propagate never parse that text.
    ''' </summary>
    Private Sub SOAPPost(ByVal soap_url As String, ByVal soap_request As String, ByRef soap_response As String)
        Dim uri As New Uri(soap_url)
        ' This assignment is process-wide, so every later ServicePointManager-based request in the
        ' application is limited to TLS 1.2.
        System.Net.ServicePointManager.SecurityProtocol = Net.SecurityProtocolType.Tls12

        ' Validate URI scheme
        If uri.Scheme <> Uri.UriSchemeHttp AndAlso uri.Scheme <> Uri.UriSchemeHttps Then
            Throw New Exception("Unsupported URI Scheme: " & uri.Scheme)
        End If

        ' Create the HTTP request
        Dim postRequest As HttpWebRequest = CType(WebRequest.Create(uri), HttpWebRequest)
        postRequest.Method = "POST"
        postRequest.ContentType = "application/soap+xml"

        ' Convert SOAP request to bytes
        Dim bytes As Byte() = Encoding.UTF8.GetBytes(soap_request)
        ' ContentLength comes from the UTF-8 byte count, not the character count, so multi-byte
        ' characters are sized correctly.
        postRequest.ContentLength = bytes.Length

        Try
            ' Write the request body
            Using requestStream As Stream = postRequest.GetRequestStream()
                requestStream.Write(bytes, 0, bytes.Length)
            End Using

            ' Get the response
            Using responseStream As WebResponse = postRequest.GetResponse()
                Using reader As New StreamReader(responseStream.GetResponseStream(), Encoding.UTF8)
                    soap_response = reader.ReadToEnd()
                End Using
            End Using

        Catch ex As WebException
            ' Handle web exceptions and extract error messages from response
            Using errorResponse As WebResponse = ex.Response
                If errorResponse IsNot Nothing Then
                    Using streamReader As New StreamReader(errorResponse.GetResponseStream())
                        soap_response = "Error: " & streamReader.ReadToEnd()
                    End Using
                End If
            End Using
            ' Wrapping the error loses the original WebException type and status; callers see only
            ' its message.
            Throw New Exception("SOAP Request Failed: " & ex.Message)

        Catch ex As Exception
            ' Handle other exceptions
            Throw
        End Try
    End Sub


    ''' <summary>
    ''' Sends only when the scheme is exactly "http"; for any other scheme nothing is posted and
    ''' soap_response keeps the value the caller passed in.
    ''' </summary>
    Private Sub SOAPPost_old(ByVal soap_url As String, ByVal soap_request As String, ByRef soap_response As String)
        Dim post_response As String
        Dim uri As Uri
        uri = New Uri(soap_url)

        Try
            Dim soapDocumentPost As String
            soapDocumentPost = soap_request

            Dim postRequest As HttpWebRequest
            Dim postResponse As HttpWebResponse
            If uri.Scheme = "http" Then
                postRequest = DirectCast(WebRequest.Create(uri), HttpWebRequest)
                postRequest.Method = "POST"
                postRequest.ContentLength = soapDocumentPost.Length
                postRequest.ContentType = "application/soap+xml"
                Dim requestWriter As StreamWriter
                requestWriter = New StreamWriter(postRequest.GetRequestStream())
                requestWriter.Write(soapDocumentPost)
                requestWriter.Close()
                postResponse = DirectCast(postRequest.GetResponse(), HttpWebResponse)
                Dim responseReader As StreamReader
                responseReader = New StreamReader(postResponse.GetResponseStream)
                post_response = responseReader.ReadToEnd
                postResponse.Close()
                soap_response = post_response

            End If

        Catch ex As Exception
            Throw (ex)
        End Try
    End Sub

    ''' <summary>
    ''' With mode none the text is returned unchanged and key_array is ignored; with x509_encryption
    ''' AES_Encryption.AES_Encrypt produces the result from the text and key.
    ''' </summary>
    Private Function encodeWithAES(ByVal xml_content As String, ByVal key_array() As Byte) As String
        Dim encoded_xml As String = ""

        Try

            Select Case _securityEncoding
                Case security_mode.none
                    encoded_xml = xml_content
                Case security_mode.x509_encryption
                    encoded_xml = AES_Encryption.AES_Encrypt(xml_content, key_array)
                Case security_mode.x509_signature
            End Select

        Catch ex As Exception
            Throw
        End Try

        Return encoded_xml

    End Function

    ''' <summary>
    ''' Mirror of encodeWithAES, so a reply can only be decoded when the same mode is set on both
    ''' sides.
    ''' </summary>
    Private Function decodeWithAES(ByVal xml_content As String, ByVal key_array() As Byte) As String
        Dim decoded_xml As String = ""

        Try

            Select Case _securityEncoding
                Case security_mode.none
                    decoded_xml = xml_content
                Case security_mode.x509_encryption
                    decoded_xml = AES_Encryption.AES_Decrypt(xml_content, key_array)
                Case security_mode.x509_signature
            End Select

        Catch ex As Exception
            Throw
        End Try

        Return decoded_xml

    End Function

    ''' <summary>
    ''' Looks in the current user's personal store for the subject distinguished name and returns a
    ''' certificate only when exactly one matches and its chain passes Verify; zero or several
    ''' matches, a failed check, or an exception (written to the console) all give Nothing.
    ''' </summary>
    Public Function GetSecurityCertificate(ByVal subject_name As String) As X509Certificate2
        Dim cert_list As X509Certificate2Collection
        Dim cert As X509Certificate2 = Nothing

        Dim store As New X509Store(StoreName.My, StoreLocation.CurrentUser)

        store.Open(OpenFlags.ReadOnly)
        Try
            Try
                ' validOnly is False, so expired or untrusted certificates are found too and only
                ' Verify decides.
                cert_list = store.Certificates.Find(X509FindType.FindBySubjectDistinguishedName, subject_name, False)

                If cert_list.Count = 1 Then
                    If cert_list.Item(0).Verify Then
                        cert = cert_list.Item(0)
                    End If
                End If

            Catch ex As System.Exception
                System.Console.WriteLine(ex.ToString())
            End Try

        Finally
            If (store IsNot Nothing) Then
                store.Close()
            End If
        End Try

        Return cert
    End Function

    ''' <summary>
    ''' Encrypts, in place, the first element whose tag name matches element_to_encrypt_name.
    ''' </summary>
    Public Sub Encrypt(ByVal xml_document As XmlDocument, ByVal element_to_encrypt_name As String, ByVal x509_cert As X509Certificate2)
        'Check the arguments.  

        If (xml_document Is Nothing) Then
            Throw New ArgumentNullException("Doc")
        End If

        If (element_to_encrypt_name Is Nothing) Then
            Throw New ArgumentNullException("ElementToEncrypt")
        End If

        If (x509_cert Is Nothing) Then
            Throw New ArgumentNullException("Cert")
        End If

        ' The XmlNodeList indexer returns Nothing when no element has that name, which leads
        ' to the XmlException below.
        Dim element_to_encrypt As XmlElement = CType(xml_document.GetElementsByTagName(element_to_encrypt_name)(0), XmlElement)

        If (element_to_encrypt Is Nothing) Then
            Throw New XmlException("The specified element was not found")

        End If

        'Create a new EncryptedXml object.
        Dim exml As New System.Security.Cryptography.Xml.EncryptedXml()

        'Encrypt the element using the public key.
        Dim edElement As System.Security.Cryptography.Xml.EncryptedData = exml.Encrypt(element_to_encrypt, x509_cert)


        'Replace the element from the original XmlDocument 
        System.Security.Cryptography.Xml.EncryptedXml.ReplaceElement(element_to_encrypt, edElement, False)
    End Sub

    ''' <summary>
    ''' DecryptDocument replaces every EncryptedData element in place; decrypting a
    ''' certificate-wrapped key needs the matching certificate with its private key to be available
    ''' to EncryptedXml.
    ''' </summary>
    Public Sub Decrypt(ByVal xml_document As XmlDocument)
        'Check the arguments.  

        If (xml_document Is Nothing) Then
            Throw New ArgumentNullException("Doc")
        End If

        'Create a new EncryptedXml object.
        Dim exml As New System.Security.Cryptography.Xml.EncryptedXml(xml_document)

        'Decrypt the element using the private key.
        exml.DecryptDocument()
    End Sub


    ''' <summary>
    ''' Reverses getxParameterXMLB64: Base64 and optional inflate give bytes, ASCII turns them into
    ''' text, decodeWithAES uses _AESKey, and the result becomes the document. Decompress does its
    ''' own Base64 decoding, so only the uncompressed branch calls FromBase64String here.
    ''' </summary>
    Private Function getResponseXML(ByVal x_parameter_xml_base_64 As String, Optional ByVal is_compressed As Boolean = False) As XmlDocument
        Dim resp_string() As Byte
        Dim ascii As New System.Text.ASCIIEncoding()
        Dim response_xml_doc As New XmlDocument
        Dim resp_string_str As String = ""
        Dim decrypted_resp_string As String = ""

        If Not is_compressed Then
            resp_string = Convert.FromBase64String(x_parameter_xml_base_64)
        Else
            resp_string = Decompress(x_parameter_xml_base_64)
        End If

        ' ASCIIEncoding turns every byte above 127 into "?", so only 7-bit content survives this
        ' step.
        resp_string_str = ascii.GetString(resp_string)
        decrypted_resp_string = decodeWithAES(resp_string_str, _AESKey)
        ' Setting InnerXml parses the text and throws XmlException if it is not well-formed.
        response_xml_doc.InnerXml = decrypted_resp_string

        Return response_xml_doc
    End Function


    ''' <summary>
    ''' Both overloads produce the xParameterXMLB64 text: ASCII bytes, or deflate output when
    ''' compressed, then Base64. This one takes the document's InnerXml, so no XML declaration is
    ''' sent.
    ''' </summary>
    Private Function getxParameterXMLB64(ByVal xml_document As XmlDocument, Optional ByVal is_compressed As Boolean = False) As String
        Dim ascii As New System.Text.ASCIIEncoding()
        Dim bytes_xParameterXML() As Byte
        Dim xParameterXMLB64 As String

        If is_compressed = False Then
            bytes_xParameterXML = ascii.GetBytes(xml_document.InnerXml)
        Else
            bytes_xParameterXML = Compress(xml_document.InnerXml)
        End If

        xParameterXMLB64 = Convert.ToBase64String(bytes_xParameterXML)

        Return xParameterXMLB64
    End Function

    Private Function getxParameterXMLB64(ByVal x_parameter_xml_string As String, Optional ByVal is_compressed As Boolean = False) As String
        Dim ascii As New System.Text.ASCIIEncoding()
        Dim bytes_xParameterXML() As Byte
        Dim xParameterXMLB64 As String

        If is_compressed = False Then
            bytes_xParameterXML = ascii.GetBytes(x_parameter_xml_string)
        Else
            bytes_xParameterXML = Compress(x_parameter_xml_string)
        End If

        xParameterXMLB64 = Convert.ToBase64String(bytes_xParameterXML)

        Return xParameterXMLB64
    End Function
#End Region

#Region "public methods"
    ''' <summary>
    ''' Deflates the ASCII bytes of the text at best compression with a 131072-byte buffer. Closing
    ''' ds writes the final block and also closes ms, and ToArray still works on a closed
    ''' MemoryStream. Any exception is caught and whatever ms holds at that point is returned.
    ''' </summary>
    Public Function Compress(ByVal input_string As String) As Byte()
        ' Transform string into byte[]  
        Dim ascii As New System.Text.ASCIIEncoding()
        Dim inputByteArray() As Byte = ascii.GetBytes(input_string)

        ' Prepare for compression  
        Dim ms As New IO.MemoryStream()

        Try
            Dim deflater As New Deflater(Deflater.BEST_COMPRESSION)

            Dim ds As New DeflaterOutputStream(ms, deflater, 131072)
            ds.Write(inputByteArray, 0, inputByteArray.Length)
            ds.Close()
        Catch ex As Exception

        End Try

        Return ms.ToArray()
    End Function

    ''' <summary>
    ''' Takes Base64 text, not bytes, and inflates it in chunks into a MemoryStream. In VB
    ''' writeData(4096) has 4097 elements; Read returns 0 at the end of the data.
    ''' </summary>
    Public Function Decompress(ByVal compressed_string As String) As Byte()
        Dim ByteArray() As Byte = Convert.FromBase64String(compressed_string)

        Dim ds As New InflaterInputStream(New IO.MemoryStream(ByteArray))
        Dim memoryStream As New IO.MemoryStream
        Dim writeData(4096) As Byte
        ' Starting at 1 lets the While loop run its first Read.
        Dim size As Integer = 1

        Try
            While size > 0
                size = ds.Read(writeData, 0, writeData.Length)
                If size > 0 Then
                    memoryStream.Write(writeData, 0, size)
                End If
            End While

            ds.Close()
        Catch ex As Exception
            Throw
        End Try

        Return memoryStream.ToArray()
    End Function

    ''' <summary>
    ''' Builds the envelope for method_name, then for each index i writes param_array_values(i) as
    ''' InnerXml of the first element named param_array_names(i). Names with no matching element are
    ''' skipped, values must be well-formed markup or plain text, and the values array must be at
    ''' least as long as the names array. An empty names array (UBound -1) sets nothing.
    ''' </summary>
    Public Function WSProcess(ByVal method_name As String, ByVal param_array_names() As String, ByVal param_array_values() As String, Optional ByVal web_service_url As String = "") As XmlDocument
        Dim i As Integer
        Dim xml_doc_response As New XmlDocument
        Dim request_XML_doc As New XmlDocument
        Dim request As String = ""
        Dim response As String = ""

        request_XML_doc = getSoapRequestXML(method_name, _assemblyLocation)
        Dim param_xml_nodes As XmlNodeList

        For i = 0 To UBound(param_array_names)
            param_xml_nodes = request_XML_doc.GetElementsByTagName(param_array_names(i))
            If param_xml_nodes.Count > 0 Then
                param_xml_nodes(0).InnerXml = param_array_values(i)
            End If
        Next

        request = request_XML_doc.OuterXml

        Dim start_time, end_time As String

        ' The format is hours, minutes, seconds and ten-thousandths of a second, for example
        ' 14:03:09:1234.
        start_time = Now.ToString("HH:mm:ss:ffff") 'These are used to generate logs (if necessary)
        If web_service_url = "" Then
            SOAPPost(_WSHTTPAddress, request, response)
        Else
            SOAPPost(web_service_url, request, response)
        End If
        end_time = Now.ToString("HH:mm:ss:ffff")

        ' "-1" fills the third time slot, which WSProcessWithX64 uses for the end of decoding.
        If _createLog Then errorLogging.createLogSequence(method_name, start_time, end_time, "-1")

        xml_doc_response = New XmlDocument
        ' SOAPPost throws on HTTP errors, so only a successful reply body reaches here; a non-XML
        ' body makes LoadXml throw.
        xml_doc_response.LoadXml(response)

        Return xml_doc_response
    End Function

    ''' <summary>
    ''' Encrypts db_tokens when configured, builds a label for the log, encodes the payload with
    ''' _serverAESKey, compresses or plain-encodes it into xParameterXMLB64, and sets isCompressed
    ''' and sections. After posting, it decodes the text of &lt;method_name&gt;Result into the
    ''' returned document. A reply without that element throws on Item(0).
    ''' </summary>
    Public Function WSProcessWithX64(ByVal method_name As String, ByRef xml_document As XmlDocument, Optional ByVal web_service_url As String = "", Optional db_tokens As String = "") As XmlDocument
        Dim reqStr As String
        Dim resp As String = ""
        Dim x_parameter_xml_base_64 As String
        Dim resp_root As XmlDocument
        Dim xml_doc_response As New XmlDocument
        Dim request_XML_doc As New XmlDocument
        Dim item_list As XmlNodeList
        Dim item_str, method, start_time, end_time, end_time_netwrk As String
        Dim new_xml_doc As XmlNodeList
        Dim plain_text_xml As String = ""

        'Encrypt confidential info in db_tokens such as private key used for communicating with DB
        If _securityEncoding = security_mode.x509_encryption Then
            If _serverX509 IsNot Nothing Then
                db_tokens = _serverX509.Encrypt(db_tokens)
            End If
        End If

        'Extracting values for fast lookup in exception logs
        Select Case method_name.ToLower
            ' These label lookups assume the elements exist. A missing param element,
            ' sTablesName attribute or belmemex_interface element throws before anything is
            ' sent.
            Case "gettabledatalist"
                new_xml_doc = xml_document.GetElementsByTagName("param")
                ' For method_name "getTableDataList" with sTablesName="assets" the label is
                ' "getTableDataList - assets".
                method = method_name + " - " + new_xml_doc.Item(0).Attributes.ItemOf("sTablesName").Value
            Case "getlist", "getobject"
                new_xml_doc = xml_document.GetElementsByTagName("belmemex_interface")
                ' For method_name "GetList" whose belmemex_interface element begins with child
                ' "asset_list_req" this gives "GetList - asset_list_req", and Replace removes
                ' every "_req" to give "GetList - asset_list".
                method = method_name + " - " + new_xml_doc.Item(0).ChildNodes(0).Name
                method = method.Replace("_req", "")
            Case Else
                method = method_name
        End Select

        'Creating envelope for sending request
        request_XML_doc = getSoapRequestXML(method_name, _assemblyLocation)

        ' With mode none this is the InnerXml unchanged; the AES step comes before compression and
        ' Base64.
        plain_text_xml = encodeWithAES(xml_document.InnerXml, _serverAESKey)
        x_parameter_xml_base_64 = getxParameterXMLB64(plain_text_xml, _isCompressed) 'This is the xParameterXMLB64 value of the SOAP envelope
        item_list = request_XML_doc.GetElementsByTagName("xParameterXMLB64")
        If item_list.Count > 0 Then
            item_list(0).InnerXml = x_parameter_xml_base_64
        End If


        item_list = request_XML_doc.GetElementsByTagName("isCompressed")
        If item_list.Count > 0 Then
            If _isCompressed = False Then
                item_list(0).InnerXml = "0"
            Else
                item_list(0).InnerXml = "1"
            End If
        End If

        item_list = request_XML_doc.GetElementsByTagName("sections")
        If item_list.Count > 0 Then
            ' db_tokens is set as InnerXml, so it must be text or well-formed markup;
            ' certificate-encrypted tokens go in this way as well.
            item_list(0).InnerXml = db_tokens
        End If


        reqStr = request_XML_doc.OuterXml

        'by default the stored web service address is used, otherwise an address may be passed in by the parent
        start_time = Now.ToString("HH:mm:ss:ffff") 'These are used to generate logs (if necessary)
        If web_service_url = "" Then
            SOAPPost(_WSHTTPAddress, reqStr, resp)
        Else
            SOAPPost(web_service_url, reqStr, resp)
        End If
        ' Separates network time from decoding time: the log receives start_time, end_time_netwrk
        ' and end_time.
        end_time_netwrk = Now.ToString("HH:mm:ss:ffff")

        xml_doc_response = New XmlDocument
        xml_doc_response.LoadXml(resp)

        ' For method_name "GetList" the result element is "GetListResult"; its InnerText holds the
        ' encoded reply.
        item_list = xml_doc_response.GetElementsByTagName(method_name + "Result")
        x_parameter_xml_base_64 = item_list.Item(0).InnerText
        resp_root = New XmlDocument
        resp_root = getResponseXML(x_parameter_xml_base_64, _isCompressed)

        end_time = Now.ToString("HH:mm:ss:ffff")

        If _createLog Then errorLogging.createLogSequence(method, start_time, end_time_netwrk, end_time)

        Return resp_root
    End Function

    ''' <summary>
    ''' Builds the request the same way as WSProcessWithX64, except the payload skips encodeWithAES.
    ''' The reply is returned as the full SOAP envelope without decoding, and no log entry is
    ''' written.
    ''' </summary>
    Public Function WSDirectProcessWithX64(ByVal method_name As String, ByRef xml_document As XmlDocument, Optional ByVal web_service_url As String = "", Optional db_tokens As String = "") As XmlDocument
        Dim req_xml_doc_str As String
        Dim resp As String = ""
        Dim x_parameter_xml_base_64 As String
        Dim resp_root As XmlDocument
        Dim item_list As XmlNodeList
        Dim item_str, method, start_time, end_time As String
        Dim new_xml_doc As XmlNodeList
        Dim request_xml_doc As New XmlDocument
        Dim plain_text_xml As String = ""

        'Encrypt confidential info in db_tokens such as private key used for communicating with DB
        If _securityEncoding = security_mode.x509_encryption Then
            If _serverX509 IsNot Nothing Then
                db_tokens = _serverX509.Encrypt(db_tokens)
            End If
        End If

        'Extract values for fast lookup in exception logs
        Select Case method_name.ToLower
            Case "gettabledatalist"
                new_xml_doc = xml_document.GetElementsByTagName("param")
                method = method_name + " - " + new_xml_doc.Item(0).Attributes.ItemOf("sTablesName").Value
            Case "getlist", "getobject"
                new_xml_doc = xml_document.GetElementsByTagName("belmemex_interface")
                method = method_name + " - " + new_xml_doc.Item(0).ChildNodes(0).Name
                method = method.Replace("_req", "")
            Case Else
                method = method_name
        End Select

        'Creating envelope for sending request
        request_xml_doc = getSoapRequestXML(method_name, _assemblyLocation)

        ' Uses the document overload, so the payload's InnerXml goes straight to compression or
        ' ASCII Base64.
        x_parameter_xml_base_64 = getxParameterXMLB64(xml_document, _isCompressed)
        item_list = request_xml_doc.GetElementsByTagName("xParameterXMLB64")
        If item_list.Count > 0 Then
            item_list(0).InnerXml = x_parameter_xml_base_64
        End If


        item_list = request_xml_doc.GetElementsByTagName("isCompressed")
        If item_list.Count > 0 Then
            If _isCompressed = False Then
                item_list(0).InnerXml = "0"
            Else
                item_list(0).InnerXml = "1"
            End If
        End If

        item_list = request_xml_doc.GetElementsByTagName("sections")
        If item_list.Count > 0 Then
            item_list(0).InnerXml = db_tokens
        End If


        req_xml_doc_str = request_xml_doc.OuterXml

        'by default the stored web service address is used, otherwise an address may be passed in by the parent
        start_time = Now.ToString("HH:mm:ss:ffff") 'These are used to generate logs (if necessary)
        If web_service_url = "" Then
            SOAPPost(_WSHTTPAddress, req_xml_doc_str, resp)
        Else
            SOAPPost(web_service_url, req_xml_doc_str, resp)
        End If
        end_time = Now.ToString("HH:mm:ss:ffff")

        resp_root = New XmlDocument
        ' The caller receives the whole envelope and must pull out and decode the result itself.
        resp_root.LoadXml(resp)

        Return resp_root
    End Function

    ''' <summary>
    ''' With no tag name, soapResultsToXMLString uses all the text in the envelope. Any failure in
    ''' the call, trimming or parsing yields Nothing rather than an exception.
    ''' </summary>
    Public Function getSoapRequestAsDataset(ByVal method_name As String, ByVal param_array_names() As String, ByVal param_array_values() As String) As DataSet
        Dim xml_response_doc As XmlDocument
        Dim xml_string As String
        Dim ds As DataSet = New DataSet

        Try
            xml_response_doc = WSProcess(method_name, param_array_names, param_array_values)
            xml_string = soapResultsToXMLString(xml_response_doc)
            ds = faultZoneXMLToDS(xml_string, method_name)

        Catch ex As Exception
            ds = Nothing
        End Try

        Return ds

    End Function

    ''' <summary>
    ''' Returns "-2" with the exception message on failure, and "1" after a dataset is filled. The
    ''' &lt;method_name&gt;Result content and return_error_string are set only when the reply
    ''' contains a Message element; otherwise the return is "1" or an empty string.
    ''' </summary>
    Public Function getSoapRequest(ByVal method_name As String, ByVal param_array_names() As String, ByVal param_array_values() As String, ByRef return_error_string As String, Optional ByVal convert_results_to_dataset As Boolean = False, Optional ByRef return_dataset As DataSet = Nothing) As String
        Dim processed_value As String = ""
        Dim xml_response_doc As New XmlDocument
        Dim xml_doc_response As New XmlDocument
        Dim new_xml_doc As XmlNodeList
        Dim item_str, xmlstr As String

        Try
            xml_response_doc = WSProcess(method_name, param_array_names, param_array_values)

            If convert_results_to_dataset Then
                xmlstr = soapResultsToXMLString(xml_response_doc)
                return_dataset = faultZoneXMLToDS(xmlstr, method_name)
                processed_value = "1"
            End If

            new_xml_doc = xml_response_doc.GetElementsByTagName("Message")

            If new_xml_doc.Count > 0 Then
                return_error_string = new_xml_doc.Item(0).InnerXml

                new_xml_doc = xml_response_doc.GetElementsByTagName(method_name + "Result")
                If new_xml_doc.Count > 0 Then
                    processed_value = new_xml_doc.Item(0).InnerXml
                End If
            End If

        Catch ex As Exception
            return_error_string = ex.Message
            processed_value = "-2"
        End Try

        Return processed_value
    End Function

    ''' <summary>
    ''' Picks the text of the first tag_name element, or all text of the document, and then cuts
    ''' away anything after the last "&gt;" and before the first "&lt;". For "abc&lt;r/&gt;xyz", the
    ''' last "&gt;" is at index 6, so removal from 7 gives "abc&lt;r/&gt;"; the first "&lt;" is at
    ''' 3, which gives "&lt;r/&gt;".
    ''' </summary>
    Public Function soapResultsToXMLString(ByVal soap_xml_document As XmlDocument, Optional ByVal tag_name As String = "") As String
        Dim fzone_str As String
        Dim fzone_xml_nodes As XmlNodeList
        Dim ds As New DataSet

        Try
            If tag_name <> "" Then
                fzone_xml_nodes = soap_xml_document.GetElementsByTagName(tag_name) 'That is "strXMLLabResults"
                If fzone_xml_nodes.Count > 0 Then
                    fzone_str = fzone_xml_nodes.Item(0).InnerText
                Else
                    fzone_str = ""
                End If
            Else
                fzone_str = soap_xml_document.InnerText
            End If

            If fzone_str.EndsWith(">") = False Then
                ' With no ">" at all, LastIndexOf gives -1, so location is 0 and the whole string
                ' is removed, leaving an empty result.
                Dim location As Integer = fzone_str.LastIndexOf(">") + 1
                If Not location < 0 Then
                    fzone_str = fzone_str.Remove(location, fzone_str.Length - location)
                End If
            End If

            If fzone_str.StartsWith("<") = False Then
                Dim location As Integer = fzone_str.IndexOf("<")
                If Not location < 0 Then
                    fzone_str = fzone_str.Remove(0, location)
                End If
            End If

            Return fzone_str

        Catch ex As Exception
            Return Nothing
        End Try

    End Function

    ''' <summary>
    ''' Parses the XML into a DataSet with an inferred schema. Only for intfaultzonesbyassetid is
    ''' post-processing done; any parsing error returns Nothing.
    ''' </summary>
    Public Function faultZoneXMLToDS(ByVal fault_zone_xml_string As String, ByVal method_name As String) As DataSet
        Dim ds As New DataSet
        Dim reader As StringReader

        Try

            reader = New StringReader(fault_zone_xml_string)
            ds.ReadXml(reader)

            Select Case method_name.ToLower
                Case "intfaultzonesbyassetid"

                    If ds.Tables.Contains("details") Then
                        If ds.Tables("details").Columns.Contains("tag") Then
                            ' The nested XML in each "tag" cell is parsed into a new Object
                            ' column, then the old column is removed and the new one renamed, so
                            ' "tag" keeps its name but moves to the last column position.
                            Dim new_col As New DataColumn("tag_temp", Type.GetType("System.Object"))
                            ds.Tables("details").Columns.Add(new_col)
                            For il As Integer = 0 To ds.Tables("details").Rows.Count() - 1
                                Dim dr As DataRow = ds.Tables("details").Rows(il)
                                Try
                                    If Not dr.Item("tag") Is DBNull.Value Then
                                        Dim reader1 As New StringReader(CStr(dr.Item("tag")))
                                        Dim inner_ds As New DataSet
                                        inner_ds.ReadXml(reader1)
                                        ' Stores the first DataRow of a separately parsed DataSet
                                        ' as the cell value; rows whose tag is DBNull or fails to
                                        ' parse keep DBNull in the new column.
                                        dr.Item("tag_temp") = inner_ds.Tables(0).Rows(0)
                                    End If
                                Catch ex As Exception

                                End Try
                                dr = Nothing
                            Next
                            ds.Tables("details").Columns.Remove("tag")
                            ds.Tables("details").Columns("tag_temp").ColumnName = "tag"
                        End If
                    End If

            End Select
            Return ds

        Catch ex As Exception
            Return Nothing
        End Try
    End Function
#End Region

End Class
