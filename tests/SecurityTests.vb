' AES text encryption, payload encode/compress, password hashing and time-based login tokens,
' and TOTP time keys, called as a caller calls them.
Public Class SecurityTests

    <Fact>
    Public Sub AesDesktopAndMobileRoundTrip()
        ' The key is generated fresh, so only the round trip, not the cipher text, can be
        ' asserted.
        Dim key = AES_Encryption.GenerateEncryptionKey()
        Dim cipher = AES_Encryption.AES_Encrypt("stator 3, 415 V", key)
        Assert.NotEqual("stator 3, 415 V", cipher)
        Assert.Equal("stator 3, 415 V", AES_Encryption.AES_Decrypt(cipher, key))
        ' The overload taking 0 produces another key that must still round-trip.
        Dim small = AES_Encryption.GenerateEncryptionKey(0)
        Assert.Equal("128 bit", AES_Encryption.AES_Decrypt(AES_Encryption.AES_Encrypt("128 bit", small), small))
        Dim fromPassword = AES_Encryption.GenerateEncryptionKey("s3cret")
        ' The same password must give the same key twice, so data encrypted under it can be
        ' decrypted later.
        Assert.Equal(fromPassword, AES_Encryption.GenerateEncryptionKey("s3cret"))
        Assert.Equal("by password", AES_Encryption.AES_Decrypt(AES_Encryption.AES_Encrypt("by password", fromPassword), fromPassword))

        ' The MOBILE functions form their own pair; the test only round-trips within that pair.
        Dim mobileKey = AES_Encryption.GenerateEncryptionKey_MOBILE("s3cret")
        Dim mobileCipher = AES_Encryption.AES_Encrypt_MOBILE("from the handheld", mobileKey)
        Assert.NotEqual("from the handheld", mobileCipher)
        Assert.Equal("from the handheld", AES_Encryption.AES_Decrypt_MOBILE(mobileCipher, mobileKey))
    End Sub

    <Fact>
    Public Sub AesWrongKeyAndEmptyInput()
        Dim cipher = AES_Encryption.AES_Encrypt("stator 3", AES_Encryption.GenerateEncryptionKey("s3cret"))
        Dim trace As String = ""
        ' A wrong key does not throw. The result is "" and the failure is written to the optional
        ' trace string.
        Assert.Equal("", AES_Encryption.AES_Decrypt(cipher, AES_Encryption.GenerateEncryptionKey("other"), trace))
        Assert.Contains("AES_Decrypt ERROR", trace)
        ' Desktop cipher text fed to the mobile decryptor with an unrelated key also yields "".
        Assert.Equal("", AES_Encryption.AES_Decrypt_MOBILE(cipher, AES_Encryption.GenerateEncryptionKey_MOBILE()))
        Assert.Equal("", AES_Encryption.AES_Encrypt("", AES_Encryption.GenerateEncryptionKey()))
        ' A Nothing key is the one case that throws, unlike a wrong key.
        Assert.Throws(Of ArgumentNullException)(Function() AES_Encryption.AES_Encrypt("x", Nothing))
        ' An empty text encrypts to an empty text, and that decrypts back to it.
        Assert.Equal("", AES_Encryption.AES_Decrypt("", AES_Encryption.GenerateEncryptionKey()))
        ' Encryption and decryption use two separately generated keys and still give "", so empty
        ' input does not depend on the key.
        Assert.Equal("", AES_Encryption.AES_Decrypt_MOBILE(AES_Encryption.AES_Encrypt_MOBILE("", AES_Encryption.GenerateEncryptionKey_MOBILE()), AES_Encryption.GenerateEncryptionKey_MOBILE()))
    End Sub

    <Fact>
    Public Sub PayloadEncodeThenDecode()
        Dim doc As New System.Xml.XmlDocument()
        ' é and Ω are non-ASCII, so a lossy text encoding anywhere in the round trip would fail
        ' the comparison.
        doc.LoadXml("<request><asset id=""7"">Pump motor " & ChrW(&HE9) & ChrW(&H2126) & "</asset></request>")
        Dim key = AES_Encryption.GenerateEncryptionKey()
        ' Covers all four combinations: uncompressed and compressed, crossed with no security and
        ' x509 encryption.
        For Each compressed In {"0", "1"}
            For Each mode In {ConnectionToken.security_mode.none, ConnectionToken.security_mode.x509_encryption}
                Dim encoded = xmlCompressionAndEncoding.encodeAndCompressToBase64(doc, mode, compressed, key)
                Assert.Equal(doc.InnerXml, xmlCompressionAndEncoding.decodeAndDecompressFromBase64(encoded, key, mode, compressed).InnerXml)
                Assert.Equal(doc.InnerXml, xmlCompressionAndEncoding.decodeAndDecompressFromBase64AsString(encoded, key, mode, compressed))
            Next
        Next
        Dim plain = xmlCompressionAndEncoding.encodeAndCompressToBase64(doc.InnerXml, ConnectionToken.security_mode.none)
        ' Uncompressed with no security, the output is plain Base64 of the UTF-8 text.
        Assert.Equal(doc.InnerXml, System.Text.Encoding.UTF8.GetString(Convert.FromBase64String(plain)))
        Dim packed = xmlCompressionAndEncoding.encodeAndCompressToBase64(New String("a"c, 2000), ConnectionToken.security_mode.none, "1")
        ' 2000 repeated characters must compress to fewer than 200 Base64 characters, which shows
        ' compression really runs with "1".
        Assert.True(packed.Length < 200)
    End Sub

    <Fact>
    Public Sub PayloadWithWrongKeyIsRefused()
        Dim doc As New System.Xml.XmlDocument()
        doc.LoadXml("<request><asset id=""7"">Pump motor</asset></request>")
        Dim encoded = xmlCompressionAndEncoding.encodeAndCompressToBase64(doc, ConnectionToken.security_mode.x509_encryption, "1", AES_Encryption.GenerateEncryptionKey("s3cret"))
        Dim wrongKey = AES_Encryption.GenerateEncryptionKey("other")
        Dim trace As String = ""
        ' Failure returns an XmlDocument with no root rather than Nothing, and the trace says
        ' "decryption failed".
        Dim back = xmlCompressionAndEncoding.decodeAndDecompressFromBase64(encoded, wrongKey, ConnectionToken.security_mode.x509_encryption, "1", False, trace)
        Assert.Null(back.DocumentElement)
        Assert.Contains("decryption failed", trace)
        Assert.Equal("", xmlCompressionAndEncoding.decodeAndDecompressFromBase64AsString(encoded, wrongKey, ConnectionToken.security_mode.x509_encryption, "1"))
        ' bypassDecode hands back the still-encrypted text
        Assert.NotEqual("", xmlCompressionAndEncoding.decodeAndDecompressFromBase64AsString(encoded, Nothing, ConnectionToken.security_mode.x509_encryption, "1", True))
    End Sub

    <Fact>
    Public Sub PasswordHashAndTimeBasedLoginToken()
        ' Salt length 16, 1000 iterations and 32 output bytes. Verification needs the same salt,
        ' iteration count and length.
        Dim salt = intetgratedHash.GenerateSalt(16)
        Dim hash = intetgratedHash.HashPassword("Winding#42", salt, 1000, 32)
        Assert.True(intetgratedHash.verifypassword("Winding#42", hash, salt, 1000, 32))
        ' Case differs only in the first letter, and verification must fail.
        Assert.False(intetgratedHash.verifypassword("winding#42", hash, salt, 1000, 32))
        ' A fresh salt must fail even with the right password.
        Assert.False(intetgratedHash.verifypassword("Winding#42", hash, intetgratedHash.GenerateSalt(16), 1000, 32))

        ' The token is three ";"-separated parts. The first part must parse as a Long, which the
        ' last assertion relies on.
        Dim token = intetgratedHash_timeBased.generateWindowsLoginToken("jsmith", New Date(2026, 3, 14, 9, 26, 53)).Split(";"c)
        Assert.Equal(3, token.Length)
        Assert.NotEqual("", token(1))
        Assert.True(intetgratedHash_timeBased.verifypassword("jsmith", token(0), token(1), token(2)))
        ' The token is bound to the user name; another name fails.
        Assert.False(intetgratedHash_timeBased.verifypassword("jdoe", token(0), token(1), token(2)))
        ' Empty second and third parts must fail, not pass as a match.
        Assert.False(intetgratedHash_timeBased.verifypassword("jsmith", token(0), "", ""))
        ' Shifting the first part by one must invalidate the token.
        Assert.False(intetgratedHash_timeBased.verifypassword("jsmith", (CLng(token(0)) + 1).ToString(), token(1), token(2)))
    End Sub

    <Fact>
    Public Sub TimeKeyGeneratedThenValidated()
        ' 3600 is passed to both generation and validation. The key is exactly six digits.
        Dim key = timeKeyClass.TimeKeyGenerate("bench-7 secret", 3600)
        Assert.Matches("^[0-9]{6}$", key)
        Assert.True(timeKeyClass.TimeKeyValidate(key, "bench-7 secret", 3600))
        Assert.False(timeKeyClass.TimeKeyValidate(key, "bench-8 secret", 3600))
        ' The neighbouring code wraps at a million, e.g. 999999 becomes 000000, and keeps six
        ' digits. It must be rejected.
        Assert.False(timeKeyClass.TimeKeyValidate(((CInt(key) + 1) Mod 1000000).ToString("000000"), "bench-7 secret", 3600))
    End Sub

End Class
