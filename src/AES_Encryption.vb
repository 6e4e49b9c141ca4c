Imports System.IO
Imports System.Security.Cryptography
Imports System.Text

''' <summary>
''' Encrypts and decrypts strings with AES in CBC mode and PKCS7 padding. Each call is driven by one
''' byte array that holds both the IV and the key. The plain generators put a 16-byte IV ahead of
''' the key, and splitIVAndKeyFromArray cuts that array apart again for AES_Encrypt and AES_Decrypt,
''' which pass text through a CryptoStream and exchange Base64. The _MOBILE generators build the
''' array from UTF-8 text, and splitIVAndKeyFromArray_MOBILE reads its first 24 bytes as the key and
''' the rest as the IV for the _MOBILE encrypt and decrypt. Each encrypt method and its matching
''' decrypt split the array the same way, so both must be given the same array.
''' </summary>
Public Class AES_Encryption


    ''' <summary>
    ''' Returns random IV bytes followed by random key bytes, or Nothing if copying fails. Any index
    ''' other than 0 selects a 256-bit key.
    ''' </summary>
    Public Shared Function GenerateEncryptionKey(Optional ByVal key_size_index As Integer = 1) As Byte()

        Dim return_array() As Byte

        Dim keyGenerator As New RijndaelManaged

        keyGenerator.BlockSize = 128
        keyGenerator.Mode = CipherMode.CBC
        keyGenerator.Padding = PaddingMode.PKCS7

        ' Index 0 gives a 16-byte key and a 32-byte result. Every other value gives a 32-byte key
        ' and a 48-byte result, because the IV is always one 16-byte block.
        Select Case key_size_index
            Case 0
                keyGenerator.KeySize = 128
            Case 1
                keyGenerator.KeySize = 256
            Case Else
                keyGenerator.KeySize = 256
        End Select

        keyGenerator.GenerateKey()
        keyGenerator.GenerateIV()

        Dim iv_length As Integer = keyGenerator.IV.Length
        Dim key_length As Integer = keyGenerator.Key.Length

        ' The IV comes first and the key second, because splitIVAndKeyFromArray takes exactly the
        ' first 16 bytes as the IV; swapping the order here would break decryption.
        ReDim return_array(iv_length + key_length - 1)
        Try
            Array.Copy(keyGenerator.IV, return_array, iv_length)
            Array.Copy(keyGenerator.Key, 0, return_array, iv_length, key_length)

            keyGenerator.Dispose()
        Catch ex As Exception
            return_array = Nothing
        End Try


        Return return_array

    End Function
    ''' <summary>
    ''' Builds the array from fixed text: a 24-byte UTF-8 part at the front and an 18-byte part
    ''' after it, 42 bytes in all. splitIVAndKeyFromArray_MOBILE reads the first 24 bytes as the key
    ''' and the remaining 18 as the IV, and the _MOBILE ciphers use only the first 16 of those 18.
    ''' </summary>
    Public Shared Function GenerateEncryptionKey_MOBILE(Optional ByVal key_size_index As Integer = 1) As Byte()

        Dim return_array() As Byte
        Dim to_encrypt_string As String = "@K_random#" & "KEYPLACEHOLDER"
        Dim iv_string As String = "@i_" & "#" & "IV_PLACEHOLDER"
        Dim iv() As Byte = System.Text.Encoding.UTF8.GetBytes(to_encrypt_string)
        Dim key() As Byte = System.Text.Encoding.UTF8.GetBytes(iv_string)

        ReDim return_array(key.Length + iv.Length - 1)
        Try
            Array.Copy(iv, 0, return_array, 0, iv.Length)
            Array.Copy(key, 0, return_array, iv.Length, key.Length)
        Catch ex As Exception
            return_array = Nothing
        End Try


        Return return_array

    End Function

    ''' <summary>
    ''' Derives the array deterministically from the password's UTF-16 bytes. The 16-byte MD5 digest
    ''' becomes the IV and the 32-byte SHA-256 digest becomes the key, so the same password always
    ''' yields the same array. With index 0 only the first 16 SHA-256 bytes are kept, giving 32
    ''' bytes in all instead of 48.
    ''' </summary>
    Public Shared Function GenerateEncryptionKey(ByVal password As String, Optional ByVal key_size_index As Integer = 1) As Byte()

        Dim return_array() As Byte
        Dim unicodeEncoding As UnicodeEncoding = New UnicodeEncoding()
        Dim key() As Byte = unicodeEncoding.GetBytes(password)

        Dim sha As SHA256 = System.Security.Cryptography.SHA256.Create()
        Dim md As MD5 = System.Security.Cryptography.MD5.Create()

        Dim sha_byte() As Byte = sha.ComputeHash(key)
        Dim key_byte() As Byte = md.ComputeHash(key)

        Dim iv_length As Integer = key_byte.Length
        Dim key_length As Integer = sha_byte.Length
        If key_size_index = 0 Then
            key_length = 16
        End If

        ReDim return_array(iv_length + key_length - 1)
        Try
            Array.Copy(key_byte, return_array, iv_length)
            Array.Copy(sha_byte, 0, return_array, iv_length, key_length)
        Catch ex As Exception
            return_array = Nothing
        End Try


        Return return_array

    End Function
    ''' <summary>
    ''' Builds a 42-byte array from the local time formatted to the second. It holds 24 UTF-8 bytes
    ''' at the front, which the _MOBILE split reads as the key, then 18 bytes for the IV. Two calls
    ''' within the same second return identical arrays, so the array has to be kept in order to
    ''' decrypt later.
    ''' </summary>
    Public Shared Function GenerateEncryptionKey_MOBILE(ByVal password As String, Optional ByVal keySizeIndex As Integer = 1) As Byte()

        Dim returnArray() As Byte
        Dim toEncryptString As String = "@K_random#" & DateTime.Now.ToString("yyyyMMddHHmmss")
        Dim ivString As String = "@i_" & "#" & DateTime.Now.ToString("yyyyMMddHHmmss")

        Dim iv() As Byte = System.Text.Encoding.UTF8.GetBytes(toEncryptString)
        Dim key() As Byte = System.Text.Encoding.UTF8.GetBytes(ivString)

        ReDim returnArray(key.Length + iv.Length - 1)
        Try
            Array.Copy(iv, 0, returnArray, 0, iv.Length)
            Array.Copy(key, 0, returnArray, iv.Length, key.Length)
        Catch ex As Exception
            returnArray = Nothing
        End Try

        Return returnArray

    End Function

    ''' <summary>
    ''' Splits a combined array. Exactly 16 bytes is treated as a bare key with no IV. Anything
    ''' longer yields the first 16 bytes as the IV and the rest as the key, so 48 bytes gives a
    ''' 16-byte IV and a 32-byte key. A shorter array makes a copy fail, and both outputs come back
    ''' as Nothing.
    ''' </summary>
    Public Shared Sub splitIVAndKeyFromArray(ByVal iv_and_key() As Byte, ByRef return_iv() As Byte, ByRef return_key() As Byte)
        Dim length As Integer = iv_and_key.Length

        Try
            Select Case length
                Case 16
                    return_iv = Nothing
                    ReDim return_key(15)
                    Array.Copy(iv_and_key, return_key, length)
                Case Else
                    Dim key_length As Integer = length - 16
                    ReDim return_iv(15)
                    ReDim return_key(key_length - 1)
                    Array.Copy(iv_and_key, return_iv, 16)
                    Array.Copy(iv_and_key, 16, return_key, 0, key_length)
            End Select
        Catch ex As Exception
            return_iv = Nothing
            return_key = Nothing
        End Try


    End Sub
    ''' <summary>
    ''' Reads the first 24 bytes as the key and everything after them as the IV, and returns both as
    ''' UTF-8 strings that the _MOBILE ciphers turn back into bytes. An array shorter than 24 bytes
    ''' makes a copy fail, and both outputs become Nothing.
    ''' </summary>
    Public Shared Sub splitIVAndKeyFromArray_MOBILE(ByVal iv_and_key() As Byte, ByRef return_iv As String, ByRef return_key As String)
        Dim totalLength As Integer = iv_and_key.Length
        Dim keyLength As Integer = 24
        Dim ivLength As Integer = iv_and_key.Length - keyLength

        Try
            ' Extract key bytes
            Dim keyBytes(keyLength - 1) As Byte
            Array.Copy(iv_and_key, 0, keyBytes, 0, keyLength)

            ' Extract IV bytes
            Dim ivBytes(ivLength - 1) As Byte
            Array.Copy(iv_and_key, keyLength, ivBytes, 0, ivLength)

            ' Convert bytes to string
            return_key = System.Text.Encoding.UTF8.GetString(keyBytes)
            return_iv = System.Text.Encoding.UTF8.GetString(ivBytes)

        Catch ex As Exception
            return_iv = Nothing
            return_key = Nothing
        End Try

    End Sub


    ''' <summary>
    ''' Returns the Base64 of the CBC ciphertext of the text's UTF-8 bytes as written by a default
    ''' StreamWriter. On any failure it returns an empty string and appends the error to
    ''' tracking_string.
    ''' </summary>
    Public Shared Function AES_Encrypt(ByVal text_to_encrypt As String, ByVal iv_and_key() As Byte, Optional ByRef tracking_string As String = "") As String


        ' Nothing or empty text is handed back unchanged instead of being encrypted, while a
        ' missing key array throws before any work starts.
        If text_to_encrypt Is Nothing OrElse text_to_encrypt.Length <= 0 Then
            Return text_to_encrypt
        End If
        If iv_and_key Is Nothing OrElse iv_and_key.Length <= 0 Then
            Throw New ArgumentNullException("Key")
        End If

        Dim encrypted As String = ""
        Try

            Dim return_iv() As Byte
            Dim return_key() As Byte
            Dim encryptedData As Byte()

            Dim aes As New RijndaelManaged
            Try
                ' tracking_string is ByRef and is only ever appended to, so a caller can collect
                ' diagnostics across several calls.
                tracking_string &= "IVKey AES_Encrypt length = " & iv_and_key.Length & System.Environment.NewLine

                splitIVAndKeyFromArray(iv_and_key, return_iv, return_key)
                aes.Key = return_key
                aes.IV = return_iv
                aes.Mode = CipherMode.CBC
                aes.Padding = PaddingMode.PKCS7
                aes.BlockSize = 128

                Dim encryptor As ICryptoTransform = aes.CreateEncryptor(aes.Key, aes.IV)

                Using msEncrypt As MemoryStream = New MemoryStream()
                    Using csEncrypt As CryptoStream = New CryptoStream(msEncrypt, encryptor, CryptoStreamMode.Write)
                        Using writer As StreamWriter = New StreamWriter(csEncrypt)
                            writer.Write(text_to_encrypt)
                            writer.Dispose()
                        End Using
                        ' The ciphertext is read only after the writer's Using block ends.
                        ' Disposing the writer closes the CryptoStream, which writes the final
                        ' padded block; reading earlier would lose that block.
                        encryptedData = msEncrypt.ToArray()
                        csEncrypt.Dispose()
                    End Using
                    msEncrypt.Dispose()
                End Using
                encrypted = Convert.ToBase64String(encryptedData)
                aes.Dispose()

            Finally
                If Not (aes Is Nothing) Then
                    DirectCast(aes, IDisposable).Dispose()
                End If
            End Try

        Catch ex As Exception
            ' Errors are swallowed here, so callers see an empty string and must check
            ' tracking_string to tell a failure from success.
            tracking_string &= "AES_Encrypt ERROR = " & ex.Message & System.Environment.NewLine
            encrypted = ""
        End Try

        Return encrypted

    End Function
    ''' <summary>
    ''' Encrypts the text's UTF-8 bytes in one TransformFinalBlock call and returns Base64. It uses
    ''' the key and IV recovered by the _MOBILE split, and on failure it returns an empty string and
    ''' appends the error to tracking_string.
    ''' </summary>
    Public Shared Function AES_Encrypt_MOBILE(ByVal text_to_encrypt As String, ByVal iv_and_key() As Byte, Optional ByRef tracking_string As String = "") As String

        If text_to_encrypt Is Nothing OrElse text_to_encrypt.Length <= 0 Then
            Return text_to_encrypt
        End If
        If iv_and_key Is Nothing OrElse iv_and_key.Length <= 0 Then
            Throw New ArgumentNullException("Key")
        End If

        Dim encrypted As String = ""
        Try

            Dim return_iv As String
            Dim return_key As String

            splitIVAndKeyFromArray_MOBILE(iv_and_key, return_iv, return_key)

            Dim key_bytes() As Byte = Encoding.UTF8.GetBytes(return_key)
            Dim iv_bytes() As Byte = Encoding.UTF8.GetBytes(return_iv)
            Using AES As New System.Security.Cryptography.AesCryptoServiceProvider()

                AES.BlockSize = 128
                AES.KeySize = 256
                ' Assigning Key after KeySize replaces the size with the key's own length, so the
                ' 24-byte key from the _MOBILE generators is used as a 192-bit key. A length that
                ' AES does not accept throws and ends in the catch.
                AES.Key = key_bytes

                Dim ivBytes(15) As Byte
                ' The IV text must encode to at least 16 bytes or this copy throws. From the
                ' 18-byte generated tail, only the first 16 bytes are used.
                Array.Copy(iv_bytes, ivBytes, 16) ' Copy first 16 bytes of iv_bytes array into ivBytes
                AES.IV = ivBytes

                AES.Padding = PaddingMode.PKCS7
                AES.Mode = Security.Cryptography.CipherMode.CBC
                Using encryptor As ICryptoTransform = AES.CreateEncryptor(AES.Key, AES.IV)
                    Dim text_bytes() As Byte = Encoding.UTF8.GetBytes(text_to_encrypt)
                    Dim encrypted_byte() As Byte = encryptor.TransformFinalBlock(text_bytes, 0, text_bytes.Length)
                    Dim encrypted_output_string As String = Convert.ToBase64String(encrypted_byte)
                    encrypted = encrypted_output_string
                End Using
            End Using

        Catch ex As Exception
            tracking_string &= "AES_Encrypt ERROR = " & ex.Message & System.Environment.NewLine
            encrypted = ""
        End Try

        Return encrypted


    End Function

    ''' <summary>
    ''' Reverses AES_Encrypt using the same split: it Base64-decodes the input, decrypts it through
    ''' a CryptoStream and reads the text back. Nothing throws and empty input is returned as it is.
    ''' Any failure, such as bad Base64, a wrong key or bad padding, returns an empty string and
    ''' puts the error in tracking_string.
    ''' </summary>
    Public Shared Function AES_Decrypt(ByVal encrypted_text As String, ByVal iv_and_key() As Byte, Optional ByRef tracking_string As String = "") As String

        If encrypted_text Is Nothing Then
            Throw New ArgumentNullException("cipherText")
        End If
        If encrypted_text.Length <= 0 Then
            Return encrypted_text
        End If
        If iv_and_key Is Nothing OrElse iv_and_key.Length <= 0 Then
            Throw New ArgumentNullException("Key")
        End If

        Dim decrypted_data As String = Nothing

        Try

            Dim encrypted() As Byte
            Dim return_iv() As Byte
            Dim return_key() As Byte


            Dim aes As New RijndaelManaged
            Try

                tracking_string &= "IVKey AES_Decrypt length = " & iv_and_key.Length & System.Environment.NewLine

                ' Decoding happens inside the Try, so malformed Base64 ends in the catch instead
                ' of reaching the caller.
                encrypted = Convert.FromBase64String(encrypted_text)

                splitIVAndKeyFromArray(iv_and_key, return_iv, return_key)

                aes.Key = return_key
                aes.IV = return_iv
                aes.Mode = CipherMode.CBC
                aes.Padding = PaddingMode.PKCS7
                aes.BlockSize = 128

                Dim decryptor As ICryptoTransform = aes.CreateDecryptor(aes.Key, aes.IV)

                Using msDecrypt As MemoryStream = New MemoryStream(encrypted)
                    Using csDecrypt As CryptoStream = New CryptoStream(msDecrypt, decryptor, CryptoStreamMode.Read)
                        Using reader As StreamReader = New StreamReader(csDecrypt)
                            decrypted_data = reader.ReadToEnd()
                            reader.Dispose()
                        End Using
                        csDecrypt.Dispose()
                    End Using
                    msDecrypt.Dispose()
                End Using
                aes.Dispose()

            Finally
                If Not (aes Is Nothing) Then
                    DirectCast(aes, IDisposable).Dispose()
                End If
            End Try

        Catch ex As Exception
            tracking_string &= "AES_Decrypt ERROR = " & ex.Message & System.Environment.NewLine
            decrypted_data = ""
        End Try

        Return decrypted_data
    End Function

    ''' <summary>
    ''' Mirrors AES_Encrypt_MOBILE step by step, with the same 24-byte key split and the same
    ''' 16-byte IV truncation, so it must be given the array that method used. The decrypted bytes
    ''' are read as UTF-8.
    ''' </summary>
    Public Shared Function AES_Decrypt_MOBILE(ByVal encrypted_text As String, ByVal iv_and_key() As Byte, Optional ByRef tracking_string As String = "") As String

        If encrypted_text Is Nothing Then
            Throw New ArgumentNullException("cipherText")
        End If
        If encrypted_text.Length <= 0 Then
            Return encrypted_text
        End If
        If iv_and_key Is Nothing OrElse iv_and_key.Length <= 0 Then
            Throw New ArgumentNullException("Key")
        End If

        Dim decrypted_data As String = Nothing

        Try

            Dim return_iv As String
            Dim return_key As String

            splitIVAndKeyFromArray_MOBILE(iv_and_key, return_iv, return_key)

            Dim key_bytes() As Byte = Encoding.UTF8.GetBytes(return_key)
            Dim iv_bytes() As Byte = Encoding.UTF8.GetBytes(return_iv)
            Using AES As New System.Security.Cryptography.AesCryptoServiceProvider()

                AES.BlockSize = 128
                AES.KeySize = 256
                AES.Key = key_bytes

                Dim ivBytes(15) As Byte
                Array.Copy(iv_bytes, ivBytes, 16) ' Copy first 16 bytes of iv_bytes array into ivBytes
                AES.IV = ivBytes

                AES.Padding = PaddingMode.PKCS7
                AES.Mode = Security.Cryptography.CipherMode.CBC
                Using decryptor As ICryptoTransform = AES.CreateDecryptor(AES.Key, AES.IV)
                    Dim encrypted_bytes_array() As Byte = Convert.FromBase64String(encrypted_text)

                    ' TransformFinalBlock checks and strips the PKCS7 padding, so a mismatched key
                    ' or IV typically fails at this step and lands in the catch.
                    Dim decrypted_bytes_array() As Byte = decryptor.TransformFinalBlock(encrypted_bytes_array, 0, encrypted_bytes_array.Length)

                    Dim the_converted_string As String = Encoding.UTF8.GetString(decrypted_bytes_array)
                    decrypted_data = the_converted_string
                End Using
            End Using
        Catch ex As Exception
            tracking_string &= "AES_Decrypt ERROR = " & ex.Message & System.Environment.NewLine
            decrypted_data = ""
        End Try

        Return decrypted_data
    End Function

End Class
