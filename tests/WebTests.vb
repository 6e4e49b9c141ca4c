' The caller's data-access object, as webAPIInterfaces.runAPICall reads it (the tests run it
' without x509 security, so it holds no server certificate).
Public Class WebTestsPdl
    ''' <summary>
    ''' ConnectionToken carrying the session id and logon token that runAPICall sends; the test
    ''' reads logOnToken back from here to see whether the service's reply replaced it.
    ''' </summary>
    Public connectToken As ConnectionToken
    Public getAESKey() As Byte
    Public Function getServerX509Encryption() As Object
        Return Nothing
    End Function
End Class

' The caller's web-service proxy: answers validateUserRequest for its one live session.
Public Class WebTestsServiceProxy
    Public Function validateUserRequest(ByVal request As Xml.XmlDocument) As Xml.XmlDocument
        ' The session, token and timeout flag arrive as attributes of a single param element under
        ' the request's validateUserRequest_req node.
        Dim param As Xml.XmlNode = request.SelectSingleNode("/belmemex_interface/validateUserRequest_req/param")
        Dim reply As New Xml.XmlDocument
        ' Only the exact trio session s1, token t1 and timeout flag "1" is accepted; any other
        ' session, any other token, or a request with the timeout switched off gets the empty
        ' answer below.
        If param.Attributes("session_id").Value = "s1" AndAlso param.Attributes("token").Value = "t1" AndAlso param.Attributes("enable_token_timeout").Value = "1" Then
            ' One param row with the agent's id, name and the two payload strings, and row_count 1
            ' so the caller finds exactly one match.
            reply.LoadXml("<belmemex_interface><validateUserRequest_ack><param agent_uuid='A-1' agent_name='Ann' payload='Y2xpZW50' db_payload='c2VydmVy'/>" &
                          "<status row_count='1'/></validateUserRequest_ack></belmemex_interface>")
        Else
            ' No param row and row_count 0: the answer the validation test expects to turn into
            ' -1.
            reply.LoadXml("<belmemex_interface><validateUserRequest_ack><status row_count='0'/></validateUserRequest_ack></belmemex_interface>")
        End If
        Return reply
    End Function
End Class

Public Class WebTests

    ''' <summary>
    ''' Binding to port 0 lets the system pick a free loopback port; the probe is stopped at once so
    ''' the service under test can bind that port itself.
    ''' </summary>
    Private Shared Function FreePort() As Integer
        Dim probe As New Net.Sockets.TcpListener(Net.IPAddress.Loopback, 0)
        probe.Start()
        Dim port As Integer = CType(probe.LocalEndpoint, Net.IPEndPoint).Port
        probe.Stop()
        Return port
    End Function

    ''' <summary>
    ''' JWT-style base64url: padding stripped, then + becomes - and / becomes _; for example "ab"
    ''' encodes to "YWI=" and comes out as "YWI".
    ''' </summary>
    Private Shared Function Base64Url(ByVal text As String) As String
        Return Convert.ToBase64String(System.Text.Encoding.UTF8.GetBytes(text)).TrimEnd("="c).Replace("+", "-").Replace("/", "_")
    End Function

    ''' <summary>
    ''' Builds the three dot-separated parts of a JWT; the third part is a fixed literal rather than
    ''' a signature over the first two, so these tokens only serve tests that read the header and
    ''' claims.
    ''' </summary>
    Private Shared Function MakeToken(ByVal header As String, ByVal payload As String) As String
        Return Base64Url(header) & "." & Base64Url(payload) & ".c2ln"
    End Function

    ''' <summary>
    ''' Points the SOAP client at the local service's asmx path on the given port, with compression
    ''' switched per test.
    ''' </summary>
    Private Shared Function SoapClient(ByVal port As Integer, ByVal compressed As Boolean) As clsISOAP
        Dim soap As New clsISOAP()
        soap.setWebAddress = "http://127.0.0.1:" & port & "/service.asmx"
        soap.setLocation = AppDomain.CurrentDomain.BaseDirectory
        soap.setCompression = compressed
        Return soap
    End Function

    ''' <summary>
    ''' Runs once with compression off and once with it on, so both encodings must round-trip the
    ''' same request.
    ''' </summary>
    <Theory, InlineData(False), InlineData(True)>
    Public Sub SoapRequestRoundTripsThroughTheService(ByVal compressed As Boolean)
        Dim port As Integer = FreePort()
        Dim client_key() As Byte = AES_Encryption.GenerateEncryptionKey(1)
        Dim server_key() As Byte = AES_Encryption.GenerateEncryptionKey(1)
        ' The service holds both keys, runs in x509 mode and accepts only the session;token pair
        ' "s1;t1"; leaving the Using block disposes it.
        Using service As New WebServices.ProductWebService(port, client_key, server_key, ConnectionToken.security_mode.x509_encryption, "s1;t1")
            Dim soap As clsISOAP = SoapClient(port, compressed)
            soap.setSecurityEncodingMode = clsISOAP.security_mode.x509_encryption
            soap.setAESKey = client_key
            soap.setServerAESKey = server_key
            Dim request As New Xml.XmlDocument
            ' The whereFilter carries escaped < and > plus single quotes, so markup-significant
            ' characters must survive encryption and, in one run, compression.
            request.LoadXml("<belmemex_interface><getTableDataList_req><param sTablesName='site' whereFilter=""where a&lt;&gt;'b'""/></getTableDataList_req></belmemex_interface>")

            Dim answer As Xml.XmlDocument = soap.WSProcessWithX64("getTableDataList", request, "", "s1;t1")
            Assert.Equal("site", answer.SelectSingleNode("/getTableDataList_ack/param/sTablesName").InnerText)
            ' The escaped entities come back as literal text, so the answer was parsed as XML
            ' rather than echoed as raw markup.
            Assert.Equal("where a<>'b'", answer.SelectSingleNode("/getTableDataList_ack/param/whereFilter").InnerText)
        End Using
    End Sub

    <Fact>
    Public Sub SoapRefusalsComeBackAsErrors()
        Dim port As Integer = FreePort()
        Dim key() As Byte = AES_Encryption.GenerateEncryptionKey(1)
        ' No message security here, so the same key serves both sides.
        Using service As New WebServices.ProductWebService(port, key, key, ConnectionToken.security_mode.none, "s1;t1")
            Dim soap As clsISOAP = SoapClient(port, False)
            Dim error_text As String = ""
            ' A method the service doesn't serve answers with a SOAP fault.
            Assert.Equal("-2", soap.getSoapRequest("getFaultZones", {"xParameterXMLB64", "isCompressed", "sections"}, {"", "0", "s1;t1"}, error_text))
            ' The error text carries the HTTP 500 status that came with the fault, while the call
            ' itself returns the string "-2" instead of throwing.
            Assert.Contains("(500)", error_text)

            ' So does a stale session token.
            Dim request As New Xml.XmlDocument
            request.LoadXml("<belmemex_interface><asset_req><param id='7'/></asset_req></belmemex_interface>")
            ' A stale token makes WSProcessWithX64 throw a plain Exception rather than return an
            ' answer.
            Dim refused As Exception = Assert.Throws(Of Exception)(Function() soap.WSProcessWithX64("getList", request, "", "s1;old"))
            Assert.StartsWith("SOAP Request Failed", refused.Message)
            ' The same request with the current token succeeds, so the refusal above came from the
            ' token alone; the answer carries id 7 back.
            Assert.Equal("7", soap.WSProcessWithX64("getList", request, "", "s1;t1").SelectSingleNode("//param/id").InnerText)
        End Using
    End Sub

    <Fact>
    Public Sub RunAPICallReturnsTheDecodedBodyAndStoresTheNewToken()
        Dim port As Integer = FreePort()
        Dim client_key() As Byte = AES_Encryption.GenerateEncryptionKey(1)
        ' The server key is a fresh key that nothing else uses, since this service runs without
        ' message security.
        Using service As New WebServices.ProductWebService(port, client_key, AES_Encryption.GenerateEncryptionKey(1), ConnectionToken.security_mode.none, "s1;t1")
            Dim pdl As New WebTestsPdl With {
                .connectToken = New ConnectionToken(ConnectionToken.connectionType.webServices, "s1", "t1", "http://localhost:" & port),
                .getAESKey = client_key}
            Dim api As New webAPIInterfaces()
            ' runAPICall asks for processlayer.<host>; the machine finds that name through its hosts
            ' file (.ci/run adds it).
            Assert.True(Net.Dns.GetHostAddresses("processlayer.localhost").Any(Function(a) Net.IPAddress.IsLoopback(a)),
                        "needs the line '127.0.0.1 processlayer.localhost' in /etc/hosts")

            ' The first call returns the decoded body for site S1 and writes the token the service
            ' issued into pdl.connectToken.
            Dim body As String = api.runAPICall(pdl, 1, "api/assets?site=S1")
            Assert.Contains("<site>S1</site>", body)
            ' The service rotated the token, so the stored one no longer equals the "t1" it
            ' started with.
            Assert.NotEqual("t1", pdl.connectToken.logOnToken)
            ' The service takes only the new token from now on.
            Assert.Contains("<site>S2</site>", api.runAPICall(pdl, 0, "api/assets?site=S2"))
            ' Putting the superseded token back makes the next call come back as an empty string
            ' rather than throw.
            pdl.connectToken.logOnToken = "t1"
            Assert.Equal("", api.runAPICall(pdl, 0, "api/assets?site=S3"))
        End Using
    End Sub

    <Fact>
    Public Sub ValidateUserRequestReadsTheProxysAnswer()
        ' Held as Object; the fake serves only by having a validateUserRequest method of the
        ' expected shape.
        Dim proxy As Object = New WebTestsServiceProxy()
        ' org starts as "x" so the test can see it overwritten.
        Dim org As String = "x", uuid As String = "", name As String = "", client_key As String = "", server_key As String = ""

        ' The session and token in "s1;t1" and True for the timeout flag match what the proxy
        ' accepts, so the call returns its row count of 1.
        Assert.Equal(1, WebValidation.validateUserRequest(proxy, "db=1", "s1;t1", org, uuid, name, client_key, server_key, True, 30))
        ' The ByRef outputs take the ack's attributes, and org is cleared to "" since the ack
        ' carries none.
        Assert.Equal({"", "A-1", "Ann", "Y2xpZW50", "c2VydmVy"}, {org, uuid, name, client_key, server_key})

        Assert.Equal(-1, WebValidation.validateUserRequest(proxy, "db=1", "s1;old", org, uuid, name, client_key, server_key, True, 30))
        ' A stale token and a string with no ';' both end as -1, although the proxy's refusal
        ' reports row_count 0.
        Assert.Equal(-1, WebValidation.validateUserRequest(proxy, "db=1", "no session", org, uuid, name, client_key, server_key, True, 30))
    End Sub

    <Theory, InlineData(1), InlineData(2)>
    Public Async Function RefreshAccessTokenStoresTheNewTokenAndPassesItOn(ByVal oauth_version As Integer) As Task
        Dim port As Integer = FreePort()
        Using endpoint As New WebServices.TokenEndpoint(port, "tenant-1", "client-1", "secret-1")
            ' Version 1 reaches the endpoint through a sign-in path and the refused client below
            ' uses the bare address; the test expects both to work.
            Dim auth As New oAuthClass(Nothing, "client-1", "tenant-1", "http://localhost/", "api://app/.default", "", "secret-1", oauth_version, "http://127.0.0.1:" & port & "/sign-in")
            Dim token As New ConnectionToken()
            ' Registering the token lets RefreshAccessToken write the new access token into it.
            auth.AddFormToList(token)
            Await auth.RefreshAccessToken()
            Assert.False(oAuthClass.HasTokenExpired(token.GetOAuthToken))
            ' The tid claim read from the new token shows it was issued for the tenant the client
            ' asked for.
            Assert.Equal("tenant-1", oAuthClass.GetTokenPropertyValue(token.GetOAuthToken, "tid"))

            ' A refused refresh keeps the old token.
            Dim refused As New oAuthClass(Nothing, "client-1", "tenant-1", "http://localhost/", "api://app/.default", "", "wrong", oauth_version, "http://127.0.0.1:" & port)
            Dim other As New ConnectionToken()
            other.SetOAuthToken = "old"
            refused.AddFormToList(other)
            Await refused.RefreshAccessToken()
            ' After the refused refresh the registered token is blank, not "old".
            Assert.Equal("", other.GetOAuthToken)
        End Using
    End Function

    ' A token that expires in five minutes and three seconds is refreshed by itself about three
    ' seconds later.
    <Fact>
    Public Async Function RefreshedTokenIsRefreshedAgainBeforeItExpires() As Task
        Dim port As Integer = FreePort()
        ' A token lifetime of 5.05 minutes is 303 seconds, three seconds beyond a five-minute
        ' margin.
        Using endpoint As New WebServices.TokenEndpoint(port, "tenant-1", "client-1", "secret-1", 5.05)
            Dim auth As New oAuthClass(Nothing, "client-1", "tenant-1", "http://localhost/", "api://app/.default", "", "secret-1", 2, "http://127.0.0.1:" & port)
            Dim token As New ConnectionToken()
            auth.AddFormToList(token)
            Await auth.RefreshAccessToken()
            Dim first As String = token.GetOAuthToken
            Assert.NotEqual("", first)
            Dim waited = Stopwatch.StartNew()
            ' Polls every 100 ms for up to 15 seconds, well past the expected three, until the
            ' stored token changes.
            Do While token.GetOAuthToken = first AndAlso waited.Elapsed.TotalSeconds < 15
                Await Task.Delay(100)
            Loop
            Assert.NotEqual(first, token.GetOAuthToken)
        End Using
    End Function

    <Fact>
    Public Sub TokenFileRoundTrip()
        ' A GUID in the name keeps concurrent runs from sharing a file.
        Dim file_path As String = Path.Combine(Path.GetTempPath(), "belmemex_" & Guid.NewGuid().ToString("N") & ".dat")
        Dim token As String = MakeToken("{""alg"":""none""}", "{""email"":""ann@example.com""}")
        Try
            Assert.True(oAuthClass.SaveToken(token, file_path))
            ' The saved file must not hold the token as plain text, yet loading it gives the token
            ' back unchanged.
            Assert.DoesNotContain(token, File.ReadAllText(file_path))
            Assert.Equal(token, oAuthClass.LoadTokenFromFile(file_path))
        Finally
            File.Delete(file_path)
        End Try
        ' A missing file loads as "" rather than throwing.
        Assert.Equal("", oAuthClass.LoadTokenFromFile(file_path))
    End Sub

    <Fact>
    Public Sub ClaimsAndExpiryAreReadFromTheToken()
        ' Times are relative to now so the nbf and exp windows hold whenever the test runs.
        Dim now As Long = DateTimeOffset.UtcNow.ToUnixTimeSeconds()
        ' unique_name is a single space, a blank claim, so the e-mail lookup must pass over it to
        ' preferred_username.
        Dim live As String = MakeToken("{""kid"":""k1""}", "{""nbf"":" & now - 60 & ",""exp"":" & now + 600 & ",""unique_name"":"" "",""preferred_username"":""ann@example.com""}")
        Dim expired As String = MakeToken("{""kid"":""k1""}", "{""nbf"":" & now - 600 & ",""exp"":" & now - 60 & "}")
        Dim not_yet As String = MakeToken("{""kid"":""k1""}", "{""nbf"":" & now + 600 & ",""exp"":" & now + 1200 & "}")

        Assert.False(oAuthClass.HasTokenExpired(live))
        Assert.True(oAuthClass.HasTokenExpired(expired))
        ' A token whose nbf is still in the future counts as expired too.
        Assert.True(oAuthClass.HasTokenExpired(not_yet))
        ' An unparsable string counts as expired, and its expiry date reads as DateTime.MinValue.
        Assert.True(oAuthClass.HasTokenExpired("not a token"))
        Assert.Equal(DateTimeOffset.FromUnixTimeSeconds(now + 600).UtcDateTime, oAuthClass.GetTokenExpiredDate(live))
        Assert.Equal(DateTime.MinValue, oAuthClass.GetTokenExpiredDate("not a token"))
        ' A blank claim gives way to the next one.
        Assert.Equal("ann@example.com", oAuthClass.GetEMailFromTokenValues(live))
        Assert.Equal("k1", oAuthClass.GetTokenPropertyValue(live, "kid"))
        ' A claim absent from the token reads as "".
        Assert.Equal("", oAuthClass.GetTokenPropertyValue(live, "email"))
    End Sub

    <Fact>
    Public Sub ActiveDirectoryFindsNoDomainHere()
        ' Both start as "x" so the test can see the lookup clear them.
        Dim name As String = "x", guid As String = "x"
        activeDirectory.getCurrentUser(name, guid, False)
        Assert.Equal({"", ""}, {name, guid})
        activeDirectory.getCurrentUser(name, guid, True)
        Assert.Equal({"", ""}, {name, guid})
        ' Mono has no System.DirectoryServices.AccountManagement, so the lookups can't load here.
        Assert.Throws(Of FileNotFoundException)(Function() activeDirectory.doesUserExist("ann"))
        Assert.Throws(Of FileNotFoundException)(Function() activeDirectory.findUser("ann", guid))
    End Sub

End Class
