Imports System.ComponentModel
Imports System.Security.Cryptography.X509Certificates
Imports System.Security.Cryptography.Xml
Imports System.Xml
Imports System.Security
Imports System.Security.Cryptography
Imports Microsoft.Web.Services3
Imports Microsoft.Web.Services3.Security
Imports Microsoft.Web.Services3.Security.Tokens

''' <summary>
''' Wraps one RSA certificate for three jobs: OAEP encryption and decryption of short strings as
''' Base64, enveloped XML digital signatures and their checking, and WSE 3 SOAP message security.
''' The certificate lives in _serverx509Cert and is set by either constructor. The instance Encrypt,
''' Decrypt, signXML, getSignature and validateSignedXML methods all read it, while the overloads
''' taking an X509Certificate2 bypass it. Shared lookup helpers find a certificate in a Windows
''' certificate store by subject or load one from a file. They return Nothing instead of throwing on
''' most failures, and several write diagnostics into a ByRef error_string.
''' </summary>
Public Class x509Encryption

#Region " Public Shared Methods "

    ''' <summary>
    ''' Subject name used only by the string constructor; nothing else in the class reads it after
    ''' construction.
    ''' </summary>
    Private _serverCert As String = "CN=XML_ENC_TEST_CERT"
    ''' <summary>
    ''' The certificate every instance-level crypto method relies on. It stays Nothing when the
    ''' string constructor gets an empty name or the lookup finds no single match. In that case
    ''' Encrypt and Decrypt throw ArgumentNullException and validateSignedXML returns False.
    ''' </summary>
    Private _serverx509Cert As X509Certificate2

    ''' <summary>
    ''' Searches the current user's personal store by subject distinguished name through the
    ''' two-argument GetX509Certificate. error_string is passed ByRef down to that helper, so it
    ''' receives the match count and any exception text. An empty name skips the lookup entirely.
    ''' </summary>
    Sub New(ByVal server_cert_name As String, Optional ByRef error_string As String = "")
        If Not server_cert_name = "" Then
            Me._serverCert = server_cert_name
            Me._serverx509Cert = GetX509Certificate(Me._serverCert, error_string)
        End If
    End Sub
    ''' <summary>
    ''' Uses the given certificate as is, so a certificate loaded from a file via
    ''' GetX509CertificateFromFilePath can be used without touching a store.
    ''' </summary>
    Sub New(ByVal x509_certificate As X509Certificate2)
        Me._serverx509Cert = x509_certificate
    End Sub
    ''' <summary>
    ''' UTF-8 encodes the text, RSA-encrypts it in one block with OAEP padding (the True argument),
    ''' then Base64-encodes the result. Because it is one block, a 2048-bit key with SHA-1 OAEP
    ''' takes at most 256 - 42 = 214 bytes of input, and longer input makes the provider throw. The
    ''' output is as long as the key, e.g. 256 bytes become 344 Base64 characters.
    ''' </summary>
    Public Function Encrypt(ByVal string_to_encrypt As String) As String

        If _serverx509Cert Is Nothing Then
            Throw New ArgumentNullException("Cert")
        End If
        ' PublicKey.Key is narrowed to RSACryptoServiceProvider here, so a certificate with a
        ' non-RSA key fails with a cast exception.
        Dim certProvider As RSACryptoServiceProvider = _serverx509Cert.PublicKey.Key
        Dim encryptedBytes As Byte() = certProvider.Encrypt(System.Text.Encoding.UTF8.GetBytes(string_to_encrypt), True)
        Encrypt = Convert.ToBase64String(encryptedBytes)
    End Function
    ''' <summary>
    ''' Reverses Encrypt: Base64-decodes, RSA-decrypts with OAEP, then UTF-8 decodes. It needs the
    ''' private key, because PrivateKey is Nothing for a certificate loaded without one. Malformed
    ''' Base64 raises FormatException, and ciphertext made with another key or without OAEP raises
    ''' CryptographicException.
    ''' </summary>
    Public Function Decrypt(ByVal doc_string_value As String) As String



        If _serverx509Cert Is Nothing Then
            Throw New ArgumentNullException("Cert")
        End If
        Dim certProvider As RSACryptoServiceProvider = _serverx509Cert.PrivateKey
        Dim byte_array_val As Byte() = Convert.FromBase64String(doc_string_value)
        Dim encryptedBytes As Byte() = certProvider.Decrypt(byte_array_val, True)
        Decrypt = System.Text.Encoding.UTF8.GetString(encryptedBytes)
    End Function
    ''' <summary>
    ''' Same as Encrypt above but with a caller-supplied certificate, leaving the instance field
    ''' unused.
    ''' </summary>
    Public Function Encrypt(ByVal string_to_encrypt As String, ByVal x509_cert As X509Certificate2) As String

        If x509_cert Is Nothing Then
            Throw New ArgumentNullException("Cert")
        End If
        Dim certProvider As RSACryptoServiceProvider = x509_cert.PublicKey.Key
        Dim encryptedBytes As Byte() = certProvider.Encrypt(System.Text.Encoding.UTF8.GetBytes(string_to_encrypt), True)
        Encrypt = Convert.ToBase64String(encryptedBytes)
    End Function
    ''' <summary>
    ''' Mirrors Decrypt with a caller-supplied certificate, which must carry a private key.
    ''' </summary>
    Public Function Decrypt(ByVal doc_string_value As String, ByVal x509_cert As X509Certificate2) As String



        If doc_string_value Is Nothing Then
            Throw New ArgumentNullException("Doc")
        End If
        Dim certProvider As RSACryptoServiceProvider = x509_cert.PrivateKey
        Dim byte_array_val As Byte() = Convert.FromBase64String(doc_string_value)
        Dim encryptedBytes As Byte() = certProvider.Decrypt(byte_array_val, True)
        Decrypt = System.Text.Encoding.UTF8.GetString(encryptedBytes)
    End Function
    ''' <summary>
    ''' Looks up the current user's personal store by subject distinguished name. validOnly is
    ''' False, so expired or untrusted certificates still match. Exactly one hit is required: zero
    ''' or several matches return Nothing, as does any exception inside the Try. Open sits outside
    ''' the Try, so a failure to open the store reaches the caller.
    ''' </summary>
    Public Shared Function GetX509Certificate(ByVal subject_name As String) As X509Certificate2
        Dim store As New X509Store(StoreName.My, StoreLocation.CurrentUser)
        store.Open(OpenFlags.ReadOnly)
        Try
            Dim certColl As X509Certificate2Collection = store.Certificates.Find(X509FindType.FindBySubjectDistinguishedName, subject_name, False) ' Returns a copy of Certificates. 
            If certColl.Count = 1 Then
                GetX509Certificate = certColl(0)
            Else
                GetX509Certificate = Nothing
            End If
        Catch Ex As Exception
            GetX509Certificate = Nothing
        Finally
            If store IsNot Nothing Then store.Close()
        End Try
    End Function
    ''' <summary>
    ''' Same lookup in a store chosen by integers, appending the match count and any exception
    ''' message to error_string.
    ''' </summary>
    Public Shared Function GetX509Certificate(ByVal subject_name As String, ByVal store_name_int As Integer, ByVal store_location_int As Integer, ByRef error_string As String) As X509Certificate2
        Dim store As X509Store
        Dim certColl As X509Certificate2Collection
        Dim store_name As StoreName
        Dim store_location As StoreLocation
        Try
            ' Maps 0 to 7 onto the StoreName members in declaration order, e.g. 4 selects My. Any
            ' other number leaves store_name at its zero default, which is not a StoreName member.
            ' The X509Store constructor then rejects it and the Catch records the message.
            Select Case store_name_int
                Case 0 : store_name = StoreName.AddressBook
                Case 1 : store_name = StoreName.AuthRoot
                Case 2 : store_name = StoreName.CertificateAuthority
                Case 3 : store_name = StoreName.Disallowed
                Case 4 : store_name = StoreName.My
                Case 5 : store_name = StoreName.Root
                Case 6 : store_name = StoreName.TrustedPeople
                Case 7 : store_name = StoreName.TrustedPublisher

            End Select
            ' 0 is CurrentUser and 1 is LocalMachine; any other value fails the same way as an
            ' unknown store number.
            Select Case store_location_int
                Case 0 : store_location = StoreLocation.CurrentUser
                Case 1 : store_location = StoreLocation.LocalMachine
            End Select
            ' store is assigned only once the constructor succeeds, which is why the Finally tests
            ' it for Nothing before closing.
            store = New X509Store(store_name, store_location)
            store.Open(OpenFlags.ReadOnly)
            certColl = store.Certificates.Find(X509FindType.FindBySubjectDistinguishedName, subject_name, False) ' Returns a copy of Certificates.
            error_string += "Cert count = " & certColl.Count & " ; "
            If certColl.Count = 1 Then
                GetX509Certificate = certColl(0)
            Else
                GetX509Certificate = Nothing
            End If
        Catch Ex As Exception
            error_string += Ex.Message
            GetX509Certificate = Nothing
        Finally
            If store IsNot Nothing Then store.Close()
        End Try
    End Function
    ''' <summary>
    ''' Unlike the Find-based overloads, scans every certificate in the chosen store and compares
    ''' the whole Subject string with =. The name must therefore match the certificate's Subject
    ''' formatting character for character. The first hit wins even when duplicates exist. Each
    ''' subject examined is appended to error_string, which can grow large for a full store.
    ''' </summary>
    Public Shared Function GetX509Certificate2(ByVal subject_name As String, ByVal store_name_int As Integer, ByVal store_location_int As Integer, ByRef error_string As String) As X509Certificate2
        Dim store As X509Store
        Dim store_name As StoreName
        Dim store_location As StoreLocation
        Try
            ' Same integer-to-enum mapping as the overload above, with the same failure for
            ' unlisted numbers.
            Select Case store_name_int
                Case 0 : store_name = StoreName.AddressBook
                Case 1 : store_name = StoreName.AuthRoot
                Case 2 : store_name = StoreName.CertificateAuthority
                Case 3 : store_name = StoreName.Disallowed
                Case 4 : store_name = StoreName.My
                Case 5 : store_name = StoreName.Root
                Case 6 : store_name = StoreName.TrustedPeople
                Case 7 : store_name = StoreName.TrustedPublisher

            End Select
            Select Case store_location_int
                Case 0 : store_location = StoreLocation.CurrentUser
                Case 1 : store_location = StoreLocation.LocalMachine
            End Select
            store = New X509Store(store_name, store_location)
            store.Open(OpenFlags.ReadOnly)
            Dim certColl As X509Certificate2Collection = store.Certificates ' Returns a copy of Certificates.
            Dim found As Boolean = False
            error_string += "count  = " & certColl.Count & Environment.NewLine
            For Each cer In certColl
                error_string += cer.Subject & " = " & found & " ?? " & Environment.NewLine
                If cer.Subject = subject_name Then
                    GetX509Certificate2 = cer
                    found = True
                    Exit For
                End If
            Next
            error_string += "Cert status = " & found & " ; "
            If Not found Then
                GetX509Certificate2 = Nothing
            End If
        Catch Ex As Exception
            error_string += Ex.Message
            GetX509Certificate2 = Nothing
        Finally
            If store IsNot Nothing Then store.Close()
        End Try
    End Function
    ''' <summary>
    ''' Typed-enum version of the store lookup. Besides the count, it appends whether a certificate
    ''' was set, ending that note with a newline.
    ''' </summary>
    Public Shared Function GetX509Certificate(ByVal subject_name As String, ByVal store_name As StoreName, ByVal store_location As StoreLocation, ByRef error_string As String) As X509Certificate2
        Dim store As New X509Store(store_name, store_location)
        store.Open(OpenFlags.ReadOnly)
        Try
            Dim certColl As X509Certificate2Collection = store.Certificates.Find(X509FindType.FindBySubjectDistinguishedName, subject_name, False) ' Returns a copy of Certificates. 
            error_string += "Cert count = " & certColl.Count & " ; "
            If certColl.Count = 1 Then
                GetX509Certificate = certColl(0)
                error_string += "Cert set " & Environment.NewLine
            Else
                GetX509Certificate = Nothing
                error_string += "Cert IS NOTHING " & Environment.NewLine
            End If
        Catch Ex As Exception
            error_string += Ex.Message
            GetX509Certificate = Nothing
        Finally
            If store IsNot Nothing Then store.Close()
        End Try
    End Function
    ''' <summary>
    ''' Personal-store lookup used by the string constructor. It appends the count and any exception
    ''' message to the caller's error_string rather than replacing it.
    ''' </summary>
    Public Shared Function GetX509Certificate(ByVal subject_name As String, ByRef error_string As String) As X509Certificate2
        Dim store As New X509Store(StoreName.My, StoreLocation.CurrentUser)
        store.Open(OpenFlags.ReadOnly)
        Try
            Dim certColl As X509Certificate2Collection = store.Certificates.Find(X509FindType.FindBySubjectDistinguishedName, subject_name, False) ' Returns a copy of Certificates. 
            error_string += "Cert count = " & certColl.Count & " ; "
            If certColl.Count = 1 Then
                GetX509Certificate = certColl(0)
            Else
                GetX509Certificate = Nothing
            End If
        Catch Ex As Exception
            error_string += Ex.Message
            GetX509Certificate = Nothing
        Finally
            If store IsNot Nothing Then store.Close()
        End Try
    End Function
    ''' <summary>
    ''' Imports a PFX file with a fixed password into the machine key set, so the private key is
    ''' kept per machine rather than per user. Any failure, such as a wrong password or unreadable
    ''' file, returns Nothing with no detail.
    ''' </summary>
    Public Shared Function GetX509CertificateFromFilePath(ByVal file_path As String) As X509Certificate2
        Dim cert As X509Certificate2 = New X509Certificate2
        Try
            cert.Import(file_path, "mypassword", X509KeyStorageFlags.MachineKeySet)
        Catch ex As Exception
            cert = Nothing
        End Try
        Return cert
    End Function
    ''' <summary>
    ''' Same import, but the exception message overwrites error_string instead of being appended.
    ''' </summary>
    Public Shared Function GetX509CertificateFromFilePath(ByVal file_path As String, ByRef error_string As String) As X509Certificate2
        Dim cert As X509Certificate2 = New X509Certificate2
        Try
            cert.Import(file_path, "mypassword", X509KeyStorageFlags.MachineKeySet)
        Catch ex As Exception
            error_string = ex.Message
            cert = Nothing
        End Try
        Return cert
    End Function
    ''' <summary>
    ''' An empty password imports without a password and with default key storage flags; Nothing
    ''' also compares equal to "" in Visual Basic. Otherwise the given password is used with the
    ''' machine key set.
    ''' </summary>
    Public Shared Function GetX509CertificateFromFilePath(ByVal file_path As String, ByVal cert_password As String, ByRef error_string As String) As X509Certificate2
        Dim cert As X509Certificate2 = New X509Certificate2
        Try
            If cert_password = "" Then cert.Import(file_path) Else cert.Import(file_path, cert_password, X509KeyStorageFlags.MachineKeySet)
        Catch ex As Exception
            error_string = ex.Message
            cert = Nothing
        End Try
        Return cert
    End Function
    ''' <summary>
    ''' Builds WSE 3 security for an outgoing SOAP message. The client certificate's token is added
    ''' and used to sign the message, then the server certificate's token encrypts it. Both
    ''' certificates come from the current user's personal store through GetSecurityToken.
    ''' </summary>
    Public Sub SecureMessage(ByVal soap_envelope As SoapEnvelope, ByVal security_token As Microsoft.Web.Services3.Security.Security, ByVal client_cert_name As String, ByVal server_cert_name As String)

        Dim clientToken As X509SecurityToken = GetSecurityToken(client_cert_name)
        If clientToken Is Nothing Then
            Throw New SecurityFault("Message Requirements could not be satisfied.")
        End If

        'Add the client token to the elements collection
        security_token.Tokens.Add(clientToken)

        'Sign the SOAP message (Body and Timestamp elements)
        Dim Sig As New MessageSignature(clientToken)
        security_token.Elements.Add(Sig)

        ' The server lookup runs after the client token and signature are already in
        ' security_token, so a failure here throws with the header partly filled.
        Dim serverToken As X509SecurityToken = GetSecurityToken(server_cert_name)
        If serverToken Is Nothing Then
            Throw New SecurityFault("Message Requirements could not be satisfied.")
        End If
        '' Create the EncryptedDataelement and add it to the Security elements collection
        Dim data As New Microsoft.Web.Services3.Security.EncryptedData(serverToken)
        security_token.Elements.Add(data)
    End Sub

    ''' <summary>
    ''' Wraps the single personal-store certificate matching subject_name in a WSE token. No match,
    ''' several matches or any lookup error yield Nothing, which SecureMessage turns into a
    ''' SecurityFault.
    ''' </summary>
    Public Function GetSecurityToken(ByVal subject_name As String) As X509SecurityToken

        Dim token As X509SecurityToken = Nothing

        Dim store As New X509Store(StoreName.My, StoreLocation.CurrentUser)
        store.Open(OpenFlags.ReadOnly)

        Try
            Dim certColl As X509Certificate2Collection = store.Certificates.Find(X509FindType.FindBySubjectDistinguishedName, subject_name, False) ' Returns a copy of Certificates. 

            If certColl.Count = 1 Then
                Dim cert As X509Certificate2 = certColl(0)

                token = New X509SecurityToken(cert)
            Else
                token = Nothing
            End If
        Catch
            token = Nothing ' Don't leak information
        Finally
            If store IsNot Nothing Then store.Close()
        End Try

        Return token
    End Function
    ''' <summary>
    ''' Signs the whole document with an enveloped XML signature using the instance certificate's
    ''' private key. A progress note goes into return_error_string after each step so a failure can
    ''' be located, and errors are noted and rethrown.
    ''' </summary>
    Public Sub signXML(ByVal xml_document As XmlDocument, ByRef return_error_string As String)

        If xml_document Is Nothing Then
            Throw New ArgumentException("xmlDoc")
        End If
        Dim signedXml As New SignedXml
        Dim keyInfo As New KeyInfo()
        Dim keyInfoData As New KeyInfoX509Data
        Dim reference As New Reference()

        Try
            return_error_string += "Before Signed" & Environment.NewLine
            signedXml = New SignedXml(xml_document)
            return_error_string += "after Signed" & Environment.NewLine
            ' SigningKey needs the private key; a certificate without one leaves it Nothing and
            ' ComputeSignature then throws.
            signedXml.SigningKey = Me._serverx509Cert.PrivateKey
            ' ToXmlString(False) exports only the public modulus and exponent, so this note holds
            ' no private key material.
            return_error_string += "provider = " & Me._serverx509Cert.PrivateKey.ToXmlString(False) & Environment.NewLine
            return_error_string += "after PrivateKey" & Environment.NewLine
            keyInfoData.AddCertificate(Me._serverx509Cert)
            return_error_string += "after AddIssuerSerial" & Environment.NewLine
            keyInfoData.AddIssuerSerial(Me._serverx509Cert.Issuer, Me._serverx509Cert.GetSerialNumberString)
            return_error_string += "after AddClause" & Environment.NewLine
            ' KeyInfo carries both the full certificate and its issuer and serial number, letting
            ' a verifier identify the signer. getCertificateFromSignedXML reads the certificate
            ' back out of it.
            keyInfo.AddClause(keyInfoData)
            signedXml.KeyInfo = keyInfo
            ' An empty Uri references the entire containing document.
            reference.Uri = ""
            ' The enveloped transform drops the Signature element from the digest, so appending it
            ' to the root afterwards does not invalidate the signature.
            reference.AddTransform(New XmlDsigEnvelopedSignatureTransform())
            signedXml.AddReference(reference)
            return_error_string += "after AddReference" & Environment.NewLine

            signedXml.ComputeSignature()
            return_error_string += "after ComputeSignature" & Environment.NewLine
            Dim xmlDigitalSignature As XmlElement = signedXml.GetXml()
            return_error_string += "after XmlElement" & Environment.NewLine
            ' ImportNode copies the signature element into this document, since GetXml builds it
            ' in a separate one. The signature becomes the last child of the root element.
            xml_document.DocumentElement.AppendChild(xml_document.ImportNode(xmlDigitalSignature, True))
            return_error_string += "after AppendChild" & Environment.NewLine
        Catch ex As Exception
            return_error_string += "ERROR signing EX - " + ex.Message & Environment.NewLine
            Throw ex
        End Try

    End Sub
    ''' <summary>
    ''' Same enveloped signature as the overload above, without progress notes or exception
    ''' handling.
    ''' </summary>
    Public Sub signXML(ByVal xml_document As XmlDocument)


        If xml_document Is Nothing Then
            Throw New ArgumentException("xmlDoc")
        End If
        Dim signedXml As New SignedXml(xml_document)
        Dim keyInfo As New KeyInfo()
        Dim keyInfoData As New KeyInfoX509Data
        Dim reference As New Reference()


        signedXml.SigningKey = Me._serverx509Cert.PrivateKey
        keyInfoData.AddCertificate(Me._serverx509Cert)
        keyInfoData.AddIssuerSerial(Me._serverx509Cert.Issuer, Me._serverx509Cert.GetSerialNumberString)
        keyInfo.AddClause(keyInfoData)
        signedXml.KeyInfo = keyInfo
        reference.Uri = ""
        reference.AddTransform(New XmlDsigEnvelopedSignatureTransform())
        signedXml.AddReference(reference)

        signedXml.ComputeSignature()
        Dim xmlDigitalSignature As XmlElement = signedXml.GetXml()
        xml_document.DocumentElement.AppendChild(xml_document.ImportNode(xmlDigitalSignature, True))


    End Sub
    ''' <summary>
    ''' Signs a fresh document whose only content is the empty root element that a DataSet named
    ''' x509 serializes to, and returns the signed XML text. The result carries the instance
    ''' certificate and a signature over that element, and depends on nothing supplied by the
    ''' caller.
    ''' </summary>
    Public Function getSignature() As String
        Dim returnDoc As New XmlDocument
        Dim returnXML As DataSet = New DataSet("x509")
        returnXML.AcceptChanges()
        returnDoc.LoadXml(returnXML.GetXml())
        Dim signedXml As New SignedXml(returnDoc)
        Dim keyInfo As New KeyInfo()
        Dim keyInfoData As New KeyInfoX509Data
        Dim reference As New Reference()


        signedXml.SigningKey = Me._serverx509Cert.PrivateKey
        keyInfoData.AddCertificate(Me._serverx509Cert)
        keyInfoData.AddIssuerSerial(Me._serverx509Cert.Issuer, Me._serverx509Cert.GetSerialNumberString)
        keyInfo.AddClause(keyInfoData)
        signedXml.KeyInfo = keyInfo
        reference.Uri = ""
        reference.AddTransform(New XmlDsigEnvelopedSignatureTransform())
        signedXml.AddReference(reference)

        signedXml.ComputeSignature()
        Dim xmlDigitalSignature As XmlElement = signedXml.GetXml()
        returnDoc.DocumentElement.AppendChild(returnDoc.ImportNode(xmlDigitalSignature, True))

        Return returnDoc.InnerXml
    End Function
    ''' <summary>
    ''' Checks the first element named Signature against the instance certificate's public key only;
    ''' verifySignatureOnly True skips chain and validity checks. GetElementsByTagName matches the
    ''' qualified name, so a prefixed ds:Signature is not found. No signature, a mismatch or any
    ''' exception all return False.
    ''' </summary>
    Public Function validateSignedXML(ByVal xml_document As XmlDocument) As Boolean
        Dim returnValue As Boolean = False
        Dim signedXml As New SignedXml(xml_document)
        Dim xmlnodelist As XmlNodeList = Nothing
        Try

            xmlnodelist = xml_document.GetElementsByTagName("Signature")
            If xmlnodelist.Count > 0 Then
                signedXml.LoadXml(CType(xmlnodelist(0), XmlElement))
                If signedXml.CheckSignature(Me._serverx509Cert, True) Then
                    returnValue = True
                End If
            End If
        Catch ex As Exception

        End Try
        Return returnValue
    End Function
    ''' <summary>
    ''' Reads the first X509Certificate element, as written into KeyInfo by signXML, and imports the
    ''' ASCII bytes of its Base64 text as a certificate. No such element, or text that Import cannot
    ''' parse, returns Nothing. Nothing here checks that this certificate produced the signature.
    ''' </summary>
    Public Shared Function getCertificateFromSignedXML(ByVal xml_document As XmlDocument) As X509Certificate2
        Dim xmlnodelist As XmlNodeList = Nothing
        Dim rValue As X509Certificate2
        Dim byte_array_val As Byte()
        Try
            xmlnodelist = xml_document.GetElementsByTagName("X509Certificate")
            If xmlnodelist.Count > 0 Then
                byte_array_val = System.Text.Encoding.ASCII.GetBytes(xmlnodelist(0).InnerText)
                rValue = New X509Certificate2
                rValue.Import(byte_array_val)
            Else
                rValue = Nothing
            End If
        Catch ex As Exception
            rValue = Nothing
        End Try
        Return rValue
    End Function


#End Region


End Class
