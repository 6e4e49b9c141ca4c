''' <summary>
''' Hashes passwords with PBKDF2 (Rfc2898DeriveBytes) over a Base64 salt and compares the results as
''' Base64 strings. getHashVariables derives the salt size, the iteration count and the output
''' length from a single integer.
''' </summary>
Public Class intetgratedHash

    Public Shared Function GenerateSalt(ByVal salt As Integer) As String

        Dim return_salt As String

        ' Using salt as the upper bound gives salt + 1 random nonzero bytes, so 89 yields 90.
        Dim bytearray(salt) As Byte
        Using rng As New System.Security.Cryptography.RNGCryptoServiceProvider
            rng.GetNonZeroBytes(bytearray)
        End Using

        return_salt = Convert.ToBase64String(bytearray)

        Return return_salt
    End Function

    Public Shared Function HashPassword(ByVal password As String, ByVal salt As String, ByVal iterations As Integer, ByVal key_byte_gen As Integer) As String

        Dim returnString As String
        Dim saltBytes() As Byte = Convert.FromBase64String(salt)

        Using rfc2898 As New System.Security.Cryptography.Rfc2898DeriveBytes(password, saltBytes, iterations)
            returnString = Convert.ToBase64String(rfc2898.GetBytes(key_byte_gen))
        End Using

        Return returnString

    End Function
    Public Shared Function verifypassword(ByVal password As String, ByVal hash_password As String, ByVal salt As String, ByVal iterations As Integer, ByVal key_byte_gen As Integer) As Boolean
        Dim to_check As String = HashPassword(password, salt, iterations, key_byte_gen)

        ' The check is an ordinal comparison of two Base64 strings, so hash_password must be in
        ' exactly the form HashPassword produces.
        Return to_check.Equals(hash_password)

    End Function
    Public Shared Function getHashVariables(ByVal key_val As String, ByRef return_salt_index As Integer, ByRef return_iterations As Integer, ByRef return_key_byte_gen As Integer) As Boolean

        Try
            Dim intVal As Integer = CInt(General.generateIntFromGuid(key_val))
            ' For 123456789 this gives salt index 89, output bytes CInt(67.89) = 68 and 789
            ' iterations.
            return_salt_index = intVal Mod 100
            return_key_byte_gen = CInt((intVal Mod 10000) / 100)
            return_iterations = intVal Mod 3000
            Return True
        Catch ex As Exception
            return_key_byte_gen = -1
            return_iterations = -1
        End Try

    End Function

End Class
