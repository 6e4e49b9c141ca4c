''' <summary>
''' Creates and checks time-bound login tokens of the form "unix-time;hash;salt".
''' generateWindowsLoginToken interleaves the user name with a Unix-seconds string, hashes that text
''' with PBKDF2 under a fresh random salt and returns all three parts. verifypassword rebuilds the
''' same text from the user name and the time part, then rehashes it with the given salt. Both sides
''' strip the user-name letters out again with splitPassword and take the salt size, iteration count
''' and output length from the first nine remaining digits, so those values depend only on the time.
''' </summary>
Public Class intetgratedHash_timeBased

    ''' <summary>
    ''' Uses the current UTC time unless seed_2 supplies a value convertible to Date. Any failure,
    ''' including a failed conversion, yields an empty token.
    ''' </summary>
    Public Shared Function generateWindowsLoginToken(ByVal seed_1 As String, Optional seed_2 As Object = Nothing) As String
        Dim returnToken As String

        Try

            Dim gmt_time As Date = Date.UtcNow
            If Not seed_2 Is Nothing Then
                gmt_time = CDate(seed_2)
            End If

            Dim salt As String = ""
            Dim u_string As String = ""
            Dim hash_password As String = generatePassword(seed_1, gmt_time, True, salt, u_string)

            ' The parts are joined with ';', and verifypassword receives them separately as
            ' gmt_time, hash_password and salt.
            returnToken = u_string & ";" & hash_password & ";" & salt

        Catch ex As Exception
            returnToken = ""
        End Try

        Return returnToken


    End Function
    Public Shared Function verifypassword(ByVal user_name As String, ByVal gmt_time As String, ByVal hash_password As String, ByVal salt As String) As Boolean
        Dim is_verified As Boolean = False

        Try

            Dim to_check As String = generatePassword(user_name, gmt_time)
            ' The string overload of generatePassword repeats the interleaving of the Date
            ' overload, so passing the token's time part reproduces the text that was hashed.
            to_check = HashPasswordWithSalt(user_name, to_check, salt)

            ' An empty result means hashing failed, and it is never accepted, even against an
            ' empty stored hash.
            is_verified = to_check <> "" AndAlso to_check.Equals(hash_password)

        Catch ex As Exception
            is_verified = False
        End Try

        Return is_verified

    End Function

    Private Shared Function GenerateSalt(ByVal salt As Integer) As String

        Dim return_salt As String
        ' salt is an upper bound, so the array holds salt + 1 nonzero random bytes; index 89 gives
        ' 90 bytes and a 120-character Base64 string.
        Dim bytearray(salt) As Byte
        Using rng As New System.Security.Cryptography.RNGCryptoServiceProvider
            rng.GetNonZeroBytes(bytearray)
        End Using

        return_salt = Convert.ToBase64String(bytearray)
        Return return_salt
    End Function
    Private Shared Function HashPassword(ByVal user_name As String, ByVal password As String, ByRef return_salt As String) As String
        Dim returnString As String
        Try
            Dim salt As Integer
            Dim iterations As Integer
            Dim keygenbytes As Integer
            ' Removing the user-name letters leaves the time digits, and those digits alone decide
            ' the salt size, the iterations and the output length.
            Dim splitPass As String = splitPassword(user_name, password)
            getHashVariables(splitPass, salt, iterations, keygenbytes)
            return_salt = GenerateSalt(salt)
            Dim saltBytes() As Byte = Convert.FromBase64String(return_salt)
            Using rfc2898 As New System.Security.Cryptography.Rfc2898DeriveBytes(password, saltBytes, iterations)
                returnString = Convert.ToBase64String(rfc2898.GetBytes(keygenbytes))
                Exit Try
            End Using
        Catch ex As Exception
            Throw
        End Try
        Return returnString
    End Function
    Private Shared Function HashPasswordWithSalt(ByVal user_name As String, ByVal password As String, ByVal incoming_salt As String) As String
        Dim returnString As String
        Try
            Dim salt As Integer
            Dim iterations As Integer
            Dim keygenbytes As Integer
            Dim splitPass As String = splitPassword(user_name, password)
            ' Derives iterations and output length exactly as HashPassword does but reuses the
            ' stored salt instead of drawing a new one, so the same inputs reproduce the stored
            ' hash.
            getHashVariables(splitPass, salt, iterations, keygenbytes)
            Dim saltBytes() As Byte = Convert.FromBase64String(incoming_salt)
            Using rfc2898 As New System.Security.Cryptography.Rfc2898DeriveBytes(password, saltBytes, iterations)
                returnString = Convert.ToBase64String(rfc2898.GetBytes(keygenbytes))
                Exit Try
            End Using
        Catch ex As Exception
            returnString = ""
        End Try
        Return returnString
    End Function
    Private Shared Function generatePassword(ByVal seed_1 As String, ByVal seed_2 As String) As String
        Dim keystr As String = ""

        Dim stringLength As Integer = seed_1.Length
        If seed_2.Length > stringLength Then stringLength = seed_2.Length

        Dim char_seed_1() As Char = seed_1.ToCharArray
        Dim char_seed_2() As Char = seed_2.ToCharArray

        For i As Integer = 0 To stringLength - 1
            If i <= char_seed_1.Length - 1 Then
                ' The first and last user-name characters are upper-cased, and splitPassword
                ' matches both cases, so it can still remove them.
                If i = 0 Or i = char_seed_1.Length - 1 Then
                    keystr &= Char.ToUpper(char_seed_1(i))
                Else
                    keystr &= char_seed_1(i)
                End If
            End If
            If i <= char_seed_2.Length - 1 Then
                keystr &= char_seed_2(i)
            End If
        Next

        Return keystr
    End Function
    Private Shared Function getHashVariables(ByVal key_val As String, ByRef return_salt_index As Integer, ByRef return_iterations As Integer, ByRef return_key_byte_gen As Integer) As Boolean
        Dim returnValue As Boolean = False
        Try
            Dim intVal As Integer = CInt(generateIntFromUtime(key_val))
            return_salt_index = intVal Mod 100
            ' For 123456789 this gives salt index 89, CInt(6789 / 100) = CInt(67.89) = 68 output
            ' bytes and 789 iterations.
            return_key_byte_gen = CInt((intVal Mod 10000) / 100)
            return_iterations = intVal Mod 3000
            returnValue = True
        Catch ex As Exception
            return_key_byte_gen = -1
            return_iterations = -1
        End Try
        Return returnValue
    End Function
    Private Shared Function generateIntFromUtime(ByVal incoming_utime As String) As String
        Dim returnValue As String = ""

        Try

            returnValue = System.Text.RegularExpressions.Regex.Replace(incoming_utime, "[^0-9]", "")
            ' Keeping at most nine digits keeps the value below Int32.MaxValue, so the CInt call
            ' that follows cannot overflow.
            If returnValue.Length > 9 Then
                returnValue = returnValue.Substring(0, 9)
            End If

        Catch ex As Exception
            returnValue = ""
        End Try

        Return returnValue
    End Function
    Private Shared Function generatePassword(ByVal seed_1 As String,
                                        ByVal seed_2 As Date,
                                        ByVal hash_password As Boolean,
                                        ByRef return_salt As String,
                                        ByRef return_u_time As String) As String
        Dim keystr As String = ""

        Dim stringLength As Integer = seed_1.Length
        ' Seconds since the Unix epoch with the decimal point removed, so any fractional seconds
        ' add extra digits to the string.
        return_u_time = DateTimeToUnix(seed_2)
        If return_u_time.Length > stringLength Then stringLength = return_u_time.Length


        Dim char_seed_1() As Char = seed_1.ToCharArray
        Dim char_seed_2() As Char = return_u_time.ToCharArray

        ' Interleaves the two strings: with user "abc" and time "1234567890" the result is
        ' "A1b2C34567890".
        For i As Integer = 0 To stringLength - 1

            If i <= char_seed_1.Length - 1 Then
                If i = 0 Or i = char_seed_1.Length - 1 Then
                    keystr &= Char.ToUpper(char_seed_1(i))
                Else
                    keystr &= char_seed_1(i)
                End If
            End If
            If i <= char_seed_2.Length - 1 Then
                keystr &= char_seed_2(i)
            End If

        Next

        If hash_password Then
            keystr = HashPassword(seed_1, keystr, return_salt)
        End If

        Return keystr

    End Function
    ''' <summary>
    ''' Drops each password character that equals the next expected user-name character or its
    ''' upper-case form, and keeps the rest in order. For example, "A1b2C34567890" with "abc" gives
    ''' "1234567890".
    ''' </summary>
    Private Shared Function splitPassword(ByVal user_name As String, ByVal password As String) As String
        Dim split_pass As String = ""
        Dim index As Integer = 0

        Dim char_seed_1() As Char = user_name.ToCharArray
        Dim pass_array() As Char = password.ToCharArray

        For i As Integer = 0 To pass_array.Length - 1
            If index <= char_seed_1.Length - 1 Then
                If pass_array(i) = char_seed_1(index) Or pass_array(i) = [Char].ToUpper(char_seed_1(index)) Then
                    index += 1
                Else
                    split_pass &= pass_array(i)
                End If
            Else
                split_pass &= pass_array(i)
            End If
        Next

        Return split_pass

    End Function
    Private Shared Function DateTimeToUnix(ByVal date_time As Date) As String
        Dim baseDate As Date = #1/1/1970#
        Dim dateDiff As TimeSpan
        dateDiff = date_time - baseDate
        Return dateDiff.TotalSeconds.ToString.Replace(".", "")
    End Function


End Class
