Imports System.Xml
Imports System.IO
Imports ICSharpCode.SharpZipLib.Zip.Compression
Imports ICSharpCode.SharpZipLib.Zip.Compression.Streams
''' <summary>
''' Converts text to and from Base64 for transport, with optional AES via AES_Encryption and
''' optional zlib deflate. The decode methods run the steps in reverse order to
''' encodeAndCompressToBase64.
''' </summary>
Public Class xmlCompressionAndEncoding
    Public Shared Shadows Function decodeAndDecompressFromBase64(ByVal xParameterXMLB64 As String, ByVal AESKey() As Byte, ByVal securityMode As ConnectionToken.security_mode, Optional ByVal isCompressed As String = "0", Optional ByVal bypassDecode As Boolean = False, Optional ByRef trackingStr As String = "") As XmlDocument
        Dim byteArray As Byte()

        Dim encoding As New System.Text.UTF8Encoding()
        Dim xmlDocRet As New XmlDocument
        Dim decryptSucceeded As Boolean = True
        ' trackingStr is ByRef, so the caller receives this trace together with the decoded text
        ' added below.
        trackingStr &= "xParameterXMLB64 = " & xParameterXMLB64 & System.Environment.NewLine

        ' Only the exact string "0" means plain Base64. Any other value, including "" or "false",
        ' goes through Decompress.
        If isCompressed = "0" Then
            ' Both the Base64 decoding and Decompress are outside the Try, so malformed input
            ' throws to the caller instead of being logged.
            byteArray = System.Convert.FromBase64String(xParameterXMLB64)
        Else
            byteArray = Decompress(xParameterXMLB64)
        End If

        ' UTF-8 matches the encoding used by Compress and encodeAndCompressToBase64.
        Dim str As String = encoding.GetString(byteArray)

        trackingStr &= "str = " & str & System.Environment.NewLine
        Try
            If Not bypassDecode Then
                ' Only x509_encryption changes the text. x509_signature and any other mode leave
                ' str as decoded and decryptSucceeded stays True.
                Select Case securityMode
                    Case ConnectionToken.security_mode.x509_encryption
                        ' decryptWithAES overwrites str through ByRef only when it succeeds.
                        decryptSucceeded = decryptWithAES(str, AESKey, securityMode, trackingStr)
                    Case ConnectionToken.security_mode.x509_signature
                End Select
            End If
            If decryptSucceeded Then
                ' Removes an XML declaration placed right after <schema>, because LoadXml rejects
                ' a declaration that is not at the start of the document.
                str = str.Replace("<schema><?xml version=""1.0"" encoding=""utf-16""?>", "<schema>")
                ' If parsing throws, the message goes to trackingStr and the empty XmlDocument is
                ' returned, so a failure shows up only as a document with no DocumentElement.
                xmlDocRet.LoadXml(str)
            Else
                trackingStr &= "decodeAndDecompressFromBase64 ERROR = decryption failed" & System.Environment.NewLine
            End If
        Catch ex As Exception
            trackingStr &= "decodeAndDecompressFromBase64 ERROR = " & ex.Message & System.Environment.NewLine
        End Try
        Return xmlDocRet
    End Function
    ''' <summary>
    ''' Follows the same steps as decodeAndDecompressFromBase64 but returns the text without the
    ''' schema replacement or parsing. An empty string marks failed decryption.
    ''' </summary>
    Public Shared Shadows Function decodeAndDecompressFromBase64AsString(ByVal xParameterXMLB64 As String, ByVal AESKey() As Byte, ByVal securityMode As ConnectionToken.security_mode, Optional ByVal isCompressed As String = "0", Optional ByVal bypassDecode As Boolean = False, Optional ByRef trackingStr As String = "") As String
        Dim byteArray As Byte()

        Dim encoding As New System.Text.UTF8Encoding()
        Dim xmlDocRet As New XmlDocument
        Dim decryptSucceeded As Boolean = True
        trackingStr &= "xParameterXMLB64 = " & xParameterXMLB64 & System.Environment.NewLine
        If isCompressed = "0" Then
            byteArray = System.Convert.FromBase64String(xParameterXMLB64)
        Else
            byteArray = Decompress(xParameterXMLB64)
        End If
        Dim str As String = encoding.GetString(byteArray)
        trackingStr &= "str = " & str & System.Environment.NewLine
        Try
            If Not bypassDecode Then
                Select Case securityMode
                    Case ConnectionToken.security_mode.x509_encryption
                        decryptSucceeded = decryptWithAES(str, AESKey, securityMode, trackingStr)
                    Case ConnectionToken.security_mode.x509_signature
                End Select
            End If
            If Not decryptSucceeded Then
                trackingStr &= "decodeAndDecompressFromBase64 ERROR = decryption failed" & System.Environment.NewLine
                str = ""
            End If
        Catch ex As Exception
            trackingStr &= "decodeAndDecompressFromBase64 ERROR = " & ex.Message & System.Environment.NewLine
            ' str is cleared only when decryption had already reported failure; otherwise the
            ' decoded text is returned.
            If Not decryptSucceeded Then str = ""
        End Try
        Return str
    End Function
    ''' <summary>
    ''' Returns True, and replaces stringToDecrypt, only when AES_Decrypt gives non-empty text. An
    ''' empty result, an exception, or any mode other than x509_encryption returns False and leaves
    ''' the caller's string unchanged.
    ''' </summary>
    Public Shared Function decryptWithAES(ByRef stringToDecrypt As String, ByVal AESKeyPassword As Byte(), ByVal securityMode As ConnectionToken.security_mode, Optional ByRef trackingStr As String = "") As Boolean
        Dim returnsString As Boolean = False
        Dim encrString As String = ""
        Dim oldString As String = ""
        Select Case securityMode
            Case ConnectionToken.security_mode.x509_encryption
                Try
                    oldString = stringToDecrypt
                    encrString = AES_Encryption.AES_Decrypt(stringToDecrypt, AESKeyPassword, trackingStr)
                    If encrString = "" Then
                        returnsString = False
                    Else
                        stringToDecrypt = encrString
                        returnsString = True
                    End If
                Catch ex As Exception
                    trackingStr &= "decryptWithAES ERROR = " & ex.Message & System.Environment.NewLine
                    ' Restores the saved input so a failed call leaves the caller's string
                    ' unchanged.
                    stringToDecrypt = oldString
                    returnsString = False
                End Try
            Case ConnectionToken.security_mode.x509_signature

        End Select
        Return returnsString
    End Function
    ''' <summary>
    ''' Decodes Base64 and inflates the zlib stream written by Compress, reading chunks until Read
    ''' returns 0.
    ''' </summary>
    Public Shared Function Decompress(ByVal compStr As String) As Byte()
        Dim bytToDecompress() As Byte = System.Convert.FromBase64String(compStr)

        Dim s2 As New InflaterInputStream(New MemoryStream(bytToDecompress))

        Dim ims As New System.IO.MemoryStream()

        ' A VB upper bound of 4096 gives 4097 bytes, and Read is given chars.Length, so the whole
        ' buffer is used.
        Dim chars(4096) As Byte

        Dim len As Integer

        Try
            Do
                len = s2.Read(chars, 0, chars.Length)
                If len > 0 Then
                    ims.Write(chars, 0, len)
                Else
                    Exit Do
                End If
            Loop
            s2.Close()
        Catch ex As Exception
            ' The bare Throw keeps the original stack trace, so corrupt compressed data reaches
            ' the caller.
            Throw
        End Try
        ' ToArray copies only the bytes written, not the unused capacity.
        Return ims.ToArray()
    End Function
    ''' <summary>
    ''' Serializes the document with InnerXml, which adds no indentation, and passes the text to the
    ''' string overload.
    ''' </summary>
    Public Shared Function encodeAndCompressToBase64(ByVal xParameterXML As XmlDocument, ByVal securityMode As ConnectionToken.security_mode, Optional ByVal isCompressed As String = "0", Optional ByVal clientAESKey() As Byte = Nothing, Optional ByRef encryptedLength As Integer = -1) As String
        Return encodeAndCompressToBase64(xParameterXML.InnerXml, securityMode, isCompressed, clientAESKey, encryptedLength)
    End Function

    ''' <summary>
    ''' Encrypts when the mode is x509_encryption, then takes UTF-8 bytes or deflates, then
    ''' Base64-encodes. Decoding with the same isCompressed flag and key reverses these steps.
    ''' </summary>
    Public Shared Function encodeAndCompressToBase64(ByVal content As String, ByVal securityMode As ConnectionToken.security_mode, Optional ByVal isCompressed As String = "0", Optional ByVal clientAESKey() As Byte = Nothing, Optional ByRef encryptedLength As Integer = -1) As String
        Dim str As String = ""
        Dim byteArray As Byte()

        Dim encoding As New System.Text.UTF8Encoding()
        Dim encryptSucceeded As Boolean = False
        str = content
        If securityMode = ConnectionToken.security_mode.x509_encryption Then
            encryptSucceeded = encryptWithAES(str, clientAESKey, securityMode)
            ' A failed encryption stops the call instead of continuing with the unencrypted text.
            If Not encryptSucceeded Then Throw New System.Security.Cryptography.CryptographicException("encodeAndCompressToBase64 ERROR = encryption failed")
        End If
        ' Counts characters after encryption but before compression and Base64. For example, a
        ' 100-character encrypted string reports 100 even though the Base64 output is longer.
        encryptedLength = str.Length
        ' As when decoding, only the exact string "0" skips compression.
        If isCompressed = "0" Then
            byteArray = encoding.GetBytes(str)
        Else
            byteArray = Compress(str)
        End If
        Dim retStr As String = Convert.ToBase64String(byteArray)
        Return retStr
    End Function

    Public Shared Function Compress(ByVal inputStr As String) As Byte()
        ' UTF-8, so text outside ASCII is kept
        Dim encoding As New System.Text.UTF8Encoding()

        Dim byteInput() As Byte = encoding.GetBytes(inputStr)
        ' Holds the compressed data until it is returned
        Dim ms As New System.IO.MemoryStream()
        Try
            ' Uses the highest deflate level, trading CPU time for smaller output.
            Dim HighlyCompressedStream As New Deflater(Deflater.BEST_COMPRESSION)
            ' The 128 * 1024 = 131072-byte buffer batches writes into the memory stream.
            Dim ZipStream As New DeflaterOutputStream(ms, HighlyCompressedStream, 128 * 1024)

            ZipStream.Write(byteInput, 0, byteInput.Length)
            ' Close writes the final deflate block. ToArray below still works on a closed
            ' MemoryStream.
            ZipStream.Close()
        Catch ex As System.Exception

        End Try
        Return ms.ToArray()
    End Function
    ''' <summary>
    ''' Works like decryptWithAES in reverse. It passes "" as the tracking argument, so nothing is
    ''' traced, and it leaves the string unchanged on failure or for other modes.
    ''' </summary>
    Public Shared Function encryptWithAES(ByRef stringToEncrypt As String, ByVal AESKeyPassword As Byte(), ByVal securityMode As ConnectionToken.security_mode) As Boolean
        Dim returnsString As Boolean = False
        Dim encrString As String = ""
        Dim oldString As String = ""
        Select Case securityMode
            Case ConnectionToken.security_mode.x509_encryption
                Try
                    oldString = stringToEncrypt
                    encrString = AES_Encryption.AES_Encrypt(stringToEncrypt, AESKeyPassword, "")
                    If encrString = "" Then
                        returnsString = False
                    Else
                        stringToEncrypt = encrString
                        returnsString = True
                    End If
                Catch ex As Exception
                    stringToEncrypt = oldString
                    returnsString = False
                End Try
            Case ConnectionToken.security_mode.x509_signature

        End Select
        Return returnsString
    End Function
End Class
