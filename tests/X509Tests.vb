' X.509: encrypt, decrypt, sign and validate XML, and secure a SOAP message, with self-made
' certificates that the fixture puts into the current user's "My" store and takes out again.

''' <summary>Two self-signed certificates in the current user's store: a client one with its private
''' key, a server one without (as a client holds the server's certificate).</summary>
Public Class X509StoreFixture
    Implements IDisposable

    ''' <summary>
    ''' A fresh GUID in each subject keeps these certificates apart from any left in the store by
    ''' other runs.
    ''' </summary>
    Public ReadOnly ClientName As String = "CN=belmemex_client_" & Guid.NewGuid().ToString("N")
    Public ReadOnly ServerName As String = "CN=belmemex_server_" & Guid.NewGuid().ToString("N")
    Public ReadOnly Client As System.Security.Cryptography.X509Certificates.X509Certificate2
    Public ReadOnly Server As System.Security.Cryptography.X509Certificates.X509Certificate2
    ''' <summary>
    ''' Set only on Mono, so Dispose deletes a key container only when one was made.
    ''' </summary>
    Private ReadOnly _monoKeyContainer As String

    ''' <summary>
    ''' Mono is recognised by the presence of its Mono.Runtime type.
    ''' </summary>
    Public Shared ReadOnly OnMono As Boolean = Type.GetType("Mono.Runtime") IsNot Nothing

    Public Sub New()
        ' Receives the client certificate's tbsCertificate bytes, which name its key container on
        ' Mono.
        Dim tbs() As Byte = Nothing
        Dim key As System.Security.Cryptography.RSAParameters
        Do ' Mono drops a stored certificate's private key when one of its numbers starts with a zero byte
            ' Each retry makes a new key pair and certificate and overwrites tbs, so tbs always
            ' belongs to the certificate that is kept.
            Client = MakeCertificate(ClientName, tbs)
            key = CType(Client.PrivateKey, System.Security.Cryptography.RSA).ExportParameters(True)
        Loop While {key.D, key.P, key.Q, key.DP, key.DQ, key.InverseQ}.Any(Function(n) n(0) = 0)
        ' The server certificate is rebuilt from its raw bytes alone, so Server carries no private
        ' key.
        Dim serverWithKey = MakeCertificate(ServerName, Nothing)
        Server = New System.Security.Cryptography.X509Certificates.X509Certificate2(serverWithKey.RawData)
        ' Both certificates go into the current user's My store, where x509Encryption looks them
        ' up by subject name.
        Using store As New System.Security.Cryptography.X509Certificates.X509Store(System.Security.Cryptography.X509Certificates.StoreName.My, System.Security.Cryptography.X509Certificates.StoreLocation.CurrentUser)
            store.Open(System.Security.Cryptography.X509Certificates.OpenFlags.ReadWrite)
            store.Add(Client)
            store.Add(Server)
        End Using
        If OnMono Then
            ' Mono's X509Store.Add keeps no private key; Mono gives a stored certificate the key pair
            ' it finds in its key-pair store under the hex hash of the certificate's tbsCertificate.
            _monoKeyContainer = BitConverter.ToString(System.Security.Cryptography.SHA256.Create().ComputeHash(tbs)).Replace("-", "")
            ' Importing the exported key under that container name and persisting it is what lets
            ' the stored certificate carry its private key on Mono.
            Using rsa As New System.Security.Cryptography.RSACryptoServiceProvider(New System.Security.Cryptography.CspParameters With {.KeyContainerName = _monoKeyContainer})
                rsa.ImportParameters(key)
                rsa.PersistKeyInCsp = True
            End Using
        End If
    End Sub

    ''' <summary>
    ''' Makes a self-signed 2048-bit RSA certificate, issuer equal to subject, valid from a day ago
    ''' to a day ahead, and returns its tbsCertificate bytes through tbs.
    ''' </summary>
    Private Shared Function MakeCertificate(name As String, ByRef tbs() As Byte) As System.Security.Cryptography.X509Certificates.X509Certificate2
        Dim keyGen As New Org.BouncyCastle.Crypto.Generators.RsaKeyPairGenerator()
        keyGen.Init(New Org.BouncyCastle.Crypto.KeyGenerationParameters(New Org.BouncyCastle.Security.SecureRandom(), 2048))
        Dim keys = keyGen.GenerateKeyPair()
        Dim dn As New Org.BouncyCastle.Asn1.X509.X509Name(name)
        Dim gen As New Org.BouncyCastle.X509.X509V3CertificateGenerator()
        ' The current tick count gives each certificate a different serial number.
        gen.SetSerialNumber(Org.BouncyCastle.Math.BigInteger.ValueOf(DateTime.UtcNow.Ticks))
        gen.SetIssuerDN(dn)
        gen.SetSubjectDN(dn)
        gen.SetNotBefore(DateTime.UtcNow.AddDays(-1))
        gen.SetNotAfter(DateTime.UtcNow.AddDays(1))
        gen.SetPublicKey(keys.Public)
        Dim cert = gen.Generate(New Org.BouncyCastle.Crypto.Operators.Asn1SignatureFactory("SHA256WITHRSA", keys.Private))
        tbs = cert.GetTbsCertificate()
        ' The certificate and key are packed into a PKCS#12 blob with password "pw" so
        ' X509Certificate2 can load them together.
        Dim pfx = New Org.BouncyCastle.Pkcs.Pkcs12StoreBuilder().Build()
        pfx.SetKeyEntry("key", New Org.BouncyCastle.Pkcs.AsymmetricKeyEntry(keys.Private), {New Org.BouncyCastle.Pkcs.X509CertificateEntry(cert)})
        Using ms As New MemoryStream()
            pfx.Save(ms, "pw".ToCharArray(), New Org.BouncyCastle.Security.SecureRandom())
            ' PersistKeySet keeps the key for the store on Windows; Mono would keep it under the alias instead.
            Return New System.Security.Cryptography.X509Certificates.X509Certificate2(ms.ToArray(), "pw",
                System.Security.Cryptography.X509Certificates.X509KeyStorageFlags.Exportable Or If(OnMono, 0, System.Security.Cryptography.X509Certificates.X509KeyStorageFlags.PersistKeySet))
        End Using
    End Function

    ''' <summary>
    ''' Takes both certificates out of the store and, on Mono, deletes the key container the
    ''' constructor made.
    ''' </summary>
    Public Sub Dispose() Implements IDisposable.Dispose
        Using store As New System.Security.Cryptography.X509Certificates.X509Store(System.Security.Cryptography.X509Certificates.StoreName.My, System.Security.Cryptography.X509Certificates.StoreLocation.CurrentUser)
            store.Open(System.Security.Cryptography.X509Certificates.OpenFlags.ReadWrite)
            store.Remove(Client)
            store.Remove(Server)
        End Using
        If _monoKeyContainer IsNot Nothing Then
            Using rsa As New System.Security.Cryptography.RSACryptoServiceProvider(New System.Security.Cryptography.CspParameters With {.KeyContainerName = _monoKeyContainer})
                ' Turning persistence off before Clear makes Clear delete the container instead of
                ' leaving the key behind.
                rsa.PersistKeyInCsp = False
                rsa.Clear()
            End Using
        End If
    End Sub
End Class

''' <summary>
''' As a class fixture the store certificates are made once before the first test and removed after
''' the last.
''' </summary>
Public Class X509Tests
    Implements IClassFixture(Of X509StoreFixture)

    Private ReadOnly _certs As X509StoreFixture

    Public Sub New(certs As X509StoreFixture)
        _certs = certs
    End Sub

    Private Shared Function SampleDocument() As System.Xml.XmlDocument
        Dim doc As New System.Xml.XmlDocument()
        doc.LoadXml("<motor><rating>15 kW</rating><poles>4</poles></motor>")
        Return doc
    End Function

    <Fact>
    Public Sub EncryptThenDecryptWithStoreCertificate()
        Dim err As String = ""
        ' err receives any error text from the certificate lookup.
        Dim crypto As New x509Encryption(_certs.ClientName, err)
        Dim cipher = crypto.Encrypt("rotor bar 7 cracked")
        Assert.NotEqual("rotor bar 7 cracked", cipher)
        Assert.Equal("rotor bar 7 cracked", crypto.Decrypt(cipher))

        ' The server's certificate opens what was sealed for it; a different one cannot.
        Dim forServer = crypto.Encrypt("for the server", _certs.Server)
        ' The client's private key cannot open what was sealed for the server.
        Assert.ThrowsAny(Of Exception)(Function() crypto.Decrypt(forServer))
        ' The server certificate has no private key, so it cannot decrypt either.
        Assert.ThrowsAny(Of Exception)(Function() New x509Encryption(_certs.Server).Decrypt(cipher))
        ' A name not in the store leaves no certificate, and Encrypt refuses.
        Assert.Throws(Of ArgumentNullException)(Function() New x509Encryption("CN=nobody_" & Guid.NewGuid().ToString("N")).Encrypt("x"))
    End Sub

    <Fact>
    Public Sub SignedXmlValidatesUntilChanged()
        Dim crypto As New x509Encryption(_certs.ClientName)
        Dim doc = SampleDocument()
        Dim trace As String = ""
        ' trace collects the signing steps; "after AppendChild" shows the signature was added to
        ' the document.
        crypto.signXML(doc, trace)
        Assert.Contains("after AppendChild", trace)
        Assert.True(crypto.validateSignedXML(doc))
        ' Validation depends on the certificate the instance holds: the server's certificate
        ' rejects the client's signature.
        Assert.False(New x509Encryption(_certs.Server).validateSignedXML(doc))

        ' Changing signed content after signing makes validation fail.
        doc.SelectSingleNode("/motor/poles").InnerText = "2"
        Assert.False(crypto.validateSignedXML(doc))
        ' A document that was never signed does not validate.
        Assert.False(crypto.validateSignedXML(SampleDocument()))
    End Sub

    <Fact>
    Public Sub SignatureCarriesTheSigner()
        Dim crypto As New x509Encryption(_certs.ClientName)
        Dim doc As New System.Xml.XmlDocument()
        ' getSignature returns XML text with root x509 that validates on its own.
        doc.LoadXml(crypto.getSignature())
        Assert.Equal("x509", doc.DocumentElement.Name)
        Assert.True(crypto.validateSignedXML(doc))
        Dim carried = doc.GetElementsByTagName("X509Certificate")(0).InnerText
        ' The embedded X509Certificate element is the base64 form of the client certificate,
        ' matched by thumbprint.
        Assert.Equal(_certs.Client.Thumbprint, New System.Security.Cryptography.X509Certificates.X509Certificate2(Convert.FromBase64String(carried)).Thumbprint)

        Dim signer = x509Encryption.getCertificateFromSignedXML(doc)
        If X509StoreFixture.OnMono Then
            Assert.Null(signer) ' Mono: X509Certificate2.Import throws PlatformNotSupportedException
        Else
            Assert.Equal(_certs.Client.Thumbprint, signer.Thumbprint)
        End If
        ' A document without a signature yields Nothing.
        Assert.Null(x509Encryption.getCertificateFromSignedXML(SampleDocument()))
    End Sub

    <Fact>
    Public Sub SecureMessageAddsTokenSignatureAndEncryption()
        Dim crypto As New x509Encryption(_certs.ClientName)
        Dim header As New Microsoft.Web.Services3.Security.Security()
        ' Arguments are the envelope, the security header, the signer's subject name and the
        ' recipient's subject name.
        crypto.SecureMessage(New Microsoft.Web.Services3.SoapEnvelope(), header, _certs.ClientName, _certs.ServerName)

        Dim clientToken = Assert.IsType(Of Microsoft.Web.Services3.Security.Tokens.X509SecurityToken)(Assert.Single(header.Tokens))
        Assert.Equal(_certs.Client.Thumbprint, clientToken.Certificate.Thumbprint)
        ' Two header elements in order: the signature first, then the encryption.
        Assert.Equal(2, header.Elements.Count)
        Assert.Same(clientToken, Assert.IsType(Of Microsoft.Web.Services3.Security.MessageSignature)(header.Elements(0)).SecurityToken)
        Dim sealedFor = Assert.IsType(Of Microsoft.Web.Services3.Security.EncryptedData)(header.Elements(1)).SecurityToken
        ' The data is encrypted for the server's certificate.
        Assert.Equal(_certs.Server.Thumbprint, CType(sealedFor, Microsoft.Web.Services3.Security.Tokens.X509SecurityToken).Certificate.Thumbprint)
    End Sub

    <Fact>
    Public Sub SecureMessageFaultsWhenACertificateIsMissing()
        Dim crypto As New x509Encryption(_certs.ClientName)
        Dim missing = "CN=nobody_" & Guid.NewGuid().ToString("N")
        Dim header As New Microsoft.Web.Services3.Security.Security()
        ' With the signer missing, the fault comes before anything is added to the header.
        Assert.Throws(Of Microsoft.Web.Services3.Security.SecurityFault)(Sub() crypto.SecureMessage(New Microsoft.Web.Services3.SoapEnvelope(), header, missing, _certs.ServerName))
        Assert.Empty(header.Tokens)
        Assert.Empty(header.Elements)

        ' The same header is reused; with the recipient missing, the signature is already in place
        ' before the fault, so signing precedes the recipient lookup.
        Assert.Throws(Of Microsoft.Web.Services3.Security.SecurityFault)(Sub() crypto.SecureMessage(New Microsoft.Web.Services3.SoapEnvelope(), header, _certs.ClientName, missing))
        Assert.IsType(Of Microsoft.Web.Services3.Security.MessageSignature)(Assert.Single(header.Elements))
        ' An unknown name gives no token rather than an exception.
        Assert.Null(crypto.GetSecurityToken(missing))
    End Sub

End Class
