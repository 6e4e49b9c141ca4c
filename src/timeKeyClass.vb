Imports System
Imports System.Text
Imports OtpNet
Imports OtpNet.TimeCorrection
''' <summary>
''' Wraps OtpNet TOTP generation and checking around a text secret. Both methods build the same Totp
''' settings, so a code made by one validates with the other when the secret and span match.
''' </summary>
Public Class timeKeyClass

    Public Shared Function TimeKeyGenerate(ByVal secret_string As String, ByVal key_time_span_in_seconds As Integer) As String

        Dim test As String = secret_string
        ' ASCII encoding turns any non-ASCII character into '?', so secrets that differ only in
        ' such characters give the same key bytes.
        Dim plain As Byte() = System.Text.ASCIIEncoding.ASCII.GetBytes(test)

        Dim networkTime As DateTime = DateTime.UtcNow
        ' The correction is built from the current UTC time itself, so its offset is about zero
        ' and the local clock is used as it is.
        Dim myCorrection As New OtpNet.TimeCorrection(networkTime)
        ' Six-digit SHA-1 codes. For example, a span of 30 gives a new code every 30 seconds.
        Dim timeKey1 As New OtpNet.Totp(plain, key_time_span_in_seconds, OtpHashMode.Sha1, 6, myCorrection)

        Dim key1 As String
        key1 = timeKey1.ComputeTotp()
        Return key1

    End Function
    ''' <summary>
    ''' Rebuilds the same Totp as TimeKeyGenerate and returns whether key_to_validate matches.
    ''' </summary>
    Public Shared Function TimeKeyValidate(ByVal key_to_validate As String, ByVal secret_string As String, ByVal key_time_span_in_seconds As Integer) As Boolean

        Dim test As String = secret_string

        Dim plain As Byte() = System.Text.ASCIIEncoding.ASCII.GetBytes(test)
        Dim networkTime As DateTime = DateTime.UtcNow
        Dim myCorrection As New OtpNet.TimeCorrection(networkTime)
        Dim timeKey1 As New OtpNet.Totp(plain, key_time_span_in_seconds, OtpHashMode.Sha1, 6, myCorrection)

        Dim success As Boolean = False
        Dim timeStepMatched As Long
        ' Passing Nothing for the window leaves the matching window at OtpNet's default.
        Return timeKey1.VerifyTotp(key_to_validate, timeStepMatched, Nothing)

    End Function

End Class
