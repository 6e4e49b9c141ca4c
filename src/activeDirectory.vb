' Looks up Windows users in Active Directory: it resolves the current logon to an account name and
' object GUID, and searches the current domain for an account by sAMAccountName. getCurrentUser
' binds straight to the directory object for the process's SID and returns its results through
' ByRef parameters. findUser and doesUserExist each build a query-by-example UserPrincipal on the
' current domain and stop at the first match. No state is shared between calls, and each call
' opens and disposes its own directory objects.
Imports System.DirectoryServices
Imports System.DirectoryServices.ActiveDirectory
Imports System.DirectoryServices.AccountManagement

Public Class activeDirectory


    ''' <summary>
    ''' Results come back only through the ByRef parameters, and every failure path clears both, so
    ''' callers should test for an empty name rather than expect an exception.
    ''' </summary>
    Public Shared Sub getCurrentUser(ByRef return_user_name As String, ByRef return_user_guid As String, ByVal get_info_from_exception As Boolean)
        Try
            Dim user_SID As System.Security.Principal.SecurityIdentifier = System.Security.Principal.WindowsIdentity.GetCurrent.User
            ' The <SID=...> path binds to the object by its SID without needing a distinguished
            ' name, and DirectoryEntry binds lazily, so a bind failure surfaces when the
            ' properties are read, inside this Try.
            Using de As New DirectoryEntry("LDAP://<SID=" & user_SID.Value & ">")
                If Not de Is Nothing Then
                    return_user_name = de.Properties("samAccountName").Value
                    return_user_guid = de.Guid.ToString
                Else
                    return_user_name = ""
                    return_user_guid = ""
                End If
            End Using
        Catch ex As Exception
            return_user_name = ""
            return_user_guid = ""
            ' The text is lowercased before matching, so only exceptions whose message contains
            ' this phrase trigger the fallback, and only when the caller passes True.
            If ex.Message.ToString.ToLower.Contains("domain either does not exist or could not be contacted") And get_info_from_exception = True Then
                ' Off-domain, the local logon name and a fixed GUID give callers a non-empty
                ' identity instead of blanks.
                return_user_name = SystemInformation.UserName
                return_user_guid = "19A137CF-A70D-2888-343A-BC1158BF7F9F"

            End If
        End Try

    End Sub

    ''' <summary>
    ''' Returns True and sets return_user_guid from the first match; with no match, return_user_guid
    ''' keeps whatever the caller passed in.
    ''' </summary>
    Public Shared Function findUser(ByVal user_name As String, ByRef return_user_guid As String) As Boolean
        Dim b As Boolean = False 'return value
        Try
            ' GetCurrentDomain throws when the machine has no reachable domain, and a null
            ' user_name throws on Trim; the Catch turns both into False.
            Using currentDomain As Domain = Domain.GetCurrentDomain, ctx As New PrincipalContext(ContextType.Domain, currentDomain.Name), up As New UserPrincipal(ctx)
                up.SamAccountName = user_name.Trim

                Using src As New PrincipalSearcher(up), results As PrincipalSearchResult(Of Principal) = src.FindAll()
                    ' The loop variable is typed Object, so result.GUID is resolved by late
                    ' binding; Exit For keeps only the first match if several share the name.
                    For Each result As Object In results
                        return_user_guid = result.GUID.ToString
                        b = True
                        Exit For
                    Next
                End Using
            End Using

        Catch ex As Exception
            b = False
        End Try
        Return b
    End Function

    ''' <summary>
    ''' Runs the same search as findUser but only reports whether anything matched; any exception
    ''' also gives False.
    ''' </summary>
    Public Shared Function doesUserExist(ByVal user_name As String) As Boolean
        Dim b As Boolean = False 'return value
        Try
            Using currentDomain As Domain = Domain.GetCurrentDomain, ctx As New PrincipalContext(ContextType.Domain, currentDomain.Name), up As New UserPrincipal(ctx)
                up.SamAccountName = user_name.Trim

                Using src As New PrincipalSearcher(up), results As PrincipalSearchResult(Of Principal) = src.FindAll()
                    For Each result As Object In results
                        b = True
                        Exit For
                    Next
                End Using
            End Using

        Catch ex As Exception
            b = False
        End Try
        Return b
    End Function

End Class
