' Acquires, stores, refreshes and validates OAuth access tokens for a Windows Forms application. A
' token comes either from an interactive sign-in (GetAccessTokenAsync) or from the
' client-credentials flow (GetSilentAccessTokenAsync). Each success stores the token and its
' expiry, pushes the token to every registered child form, and arms a one-shot timer. When that
' timer fires, RefreshAccessToken runs and re-arms it after a successful refresh. Shared helpers
' read claims from a token without checking its signature, and save the token and a last-login
' record to files encrypted for the current Windows user. Validation goes through either the
' OpenID configuration or a key set fetched by hand, and failures are reported through
' GET_TOKEN_VALIDATION_ERROR.
Imports System.Net.Http
Imports System.Net.Http.Headers
Imports System.Security.Cryptography.X509Certificates
Imports System.Text.Json
Imports Microsoft.Identity.Client
Imports Newtonsoft.Json.Linq
Imports System.Timers
Imports System.Security.Claims
Imports Microsoft.IdentityModel.Protocols.OpenIdConnect
Imports ICSharpCode.SharpZipLib.Zip.Compression
Imports System.IO
Imports System.Text
Imports System.Threading
Imports System.Reflection
Imports Microsoft.IdentityModel.Protocols
Imports System.IdentityModel.Tokens.Jwt
Imports Microsoft.IdentityModel.Tokens
Imports System.IdentityModel
Imports Microsoft.IdentityModel.Logging

Public Class oAuthClass
    Private _apiScopes As String()
    Private _clientID As String = ""
    Private _clientURI As String = ""
    ''' <summary>
    ''' Authority root used to build the token endpoint in RefreshAccessToken; the constructor
    ''' replaces it with the scheme and host of client_url when one is given.
    ''' </summary>
    Private _baseCLientURI As String = "https://login.microsoftonline.com/"
    Private _clientSecret As String = ""
    Private _redirectURI As String = ""
    Private _tenantID As String = ""
    ''' <summary>
    ''' Issuer that ValidateTokenViaManualKey requires; it stays empty unless oauth_version is 1 or
    ''' 2.
    ''' </summary>
    Private _tenantURI As String = ""
    Private _openIdConfigurationEndpoint As String = ""
    ''' <summary>
    ''' Most recent token from interactive, silent or refresh acquisition; it is pushed to child
    ''' forms and posted as refresh_token by RefreshAccessToken.
    ''' </summary>
    Private _currentToken As String = ""
    ''' <summary>
    ''' Shared paths beside the executable, so the static save and load helpers work without an
    ''' instance; passing a non-empty file_path overrides them.
    ''' </summary>
    Private Shared _tokenFilePath As String = Path.Combine(Application.StartupPath, "sync.dat")
    Private Shared _lastLoginFilePath As String = Path.Combine(Application.StartupPath, "sync.llf")
    Private _tokenValidationError As String = ""
    ''' <summary>
    ''' Window handed to MSAL so the interactive sign-in dialog is owned by it; it is held as Object
    ''' and passed through unchecked.
    ''' </summary>
    Private _parentForm As Object
    ''' <summary>
    ''' Forms that receive every new token through a late-bound SetOAuthToken property;
    ''' AddFormToList keeps entries unique.
    ''' </summary>
    Private _childFormList As New List(Of Object)
    Private _refreshTimer As System.Timers.Timer
    ''' <summary>
    ''' UTC expiry read from the token's exp claim; SetRefreshTimer schedules from it, so it must be
    ''' updated before each timer is armed.
    ''' </summary>
    Private _tokenExpirationDate As DateTime
    Private _IAccount As IAccount
    ''' <summary>
    ''' Selects the authority suffix, issuer, token endpoint and key-set endpoint; any value other
    ''' than 1 or 2 leaves those strings empty.
    ''' </summary>
    Private _oAuthVersion As Integer

    ''' <summary>
    ''' Holds the last error text from GetSilentAccessTokenAsync or ValidateToken, prefixed with
    ''' "ERROR - "; nothing resets it after a later success.
    ''' </summary>
    Public ReadOnly Property GET_TOKEN_VALIDATION_ERROR As String
        Get
            Return _tokenValidationError
        End Get
    End Property

    ''' <summary>
    ''' Wraps a single scope string into a one-element array and delegates to the array overload.
    ''' </summary>
    Public Sub New(ByRef parent_form As Object, client_id As String, tenant_id As String, redirect_url As String, api_scopes As String, open_api_endpoint As String, Optional client_secret As String = "", Optional oauth_version As Integer = 2, Optional client_url As String = "")
        Call Me.New(parent_form, client_id, tenant_id, redirect_url, {api_scopes}, open_api_endpoint, client_secret, oauth_version, client_url)
    End Sub

    ''' <summary>
    ''' Stores the settings and derives the authority and the expected issuer; it does not contact
    ''' the network.
    ''' </summary>
    Public Sub New(ByRef parent_form As Object, client_id As String, tenant_id As String, redirect_url As String, api_scopes As String(), open_api_endpoint As String, Optional client_secret As String = "", Optional oauth_version As Integer = 2, Optional client_url As String = "")
        _parentForm = parent_form
        _apiScopes = api_scopes
        _clientID = client_id
        _clientSecret = client_secret
        _redirectURI = redirect_url
        _tenantID = tenant_id
        _openIdConfigurationEndpoint = open_api_endpoint
        _oAuthVersion = oauth_version ' 1 = version 1, 2 = version 2

        ' Without client_url the authority is built from the tenant, e.g. tenant "t1" with version
        ' 2 gives the base root followed by "t1/v2.0", and version 1 gives the root followed by
        ' "t1/".
        If client_url = "" Then

            _clientURI = _baseCLientURI & _tenantID & "/"

            Select Case oauth_version
                Case 1

                Case 2
                    _clientURI &= "v2.0"

            End Select
        Else
            ' A given client_url is used as the authority unchanged; the Uri constructor throws
            ' here if it is not absolute.
            _clientURI = client_url

            Dim uri As Uri
            uri = New Uri(_clientURI)
            ' Keeps only scheme and host plus "/", so RefreshAccessToken builds its endpoint on
            ' the same host as the custom authority.
            _baseCLientURI = uri.GetLeftPart(UriPartial.Authority) & "/"

        End If

        ' The issuer the sign-in service writes into its version 1 and version 2 tokens.
        Select Case oauth_version
            Case 1
                _tenantURI = "https://sts.windows.net/" & _tenantID & "/"
            Case 2
                _tenantURI = "https://login.microsoftonline.com/" & _tenantID & "/v2.0"
        End Select

        ' Starts the expiry at the current time, so a timer armed before any token is acquired
        ' would fall back to the five-minute delay.
        _tokenExpirationDate = DateTime.UtcNow

        ' Sets the protocol for the whole process through ServicePointManager, not just for this
        ' class's connections.
        System.Net.ServicePointManager.SecurityProtocol = System.Net.SecurityProtocolType.Tls12

    End Sub

    ''' <summary>
    ''' Contains uses Equals, so registering the same form object twice leaves one entry and one
    ''' token push per refresh.
    ''' </summary>
    Public Sub AddFormToList(ByRef incoming_child_form As Object)
        If _childFormList.Contains(incoming_child_form) = False Then
            _childFormList.Add(incoming_child_form)
        End If
    End Sub

    ''' <summary>
    ''' Encrypts the token with DPAPI under CurrentUser scope and overwrites the file; only the same
    ''' Windows user can decrypt it. Any error is swallowed and reported only as False.
    ''' </summary>
    Public Shared Function SaveToken(incoming_token As String, Optional file_path As String = "") As Boolean

        Dim status As Boolean = False

        Try

            If file_path = "" Then
                file_path = _tokenFilePath
            End If

            Dim data As Byte() = System.Text.Encoding.UTF8.GetBytes(incoming_token)
            Dim encryptedData As Byte() = System.Security.Cryptography.ProtectedData.Protect(data, Nothing, System.Security.Cryptography.DataProtectionScope.CurrentUser)

            ' Write the encrypted data to a binary file.
            System.IO.File.WriteAllBytes(file_path, encryptedData)

            status = True


        Catch ex As Exception

        End Try

        Return status

    End Function

    ''' <summary>
    ''' Reverses SaveToken. A missing file, a file encrypted by another user or corrupt data all
    ''' return an empty string, so callers cannot tell those cases apart.
    ''' </summary>
    Public Shared Function LoadTokenFromFile(Optional file_path As String = "") As String

        Dim return_token As String = ""

        If file_path = "" Then
            file_path = _tokenFilePath
        End If

        If System.IO.File.Exists(file_path) = True Then

            Try


                ' Read the encrypted data from the binary file.
                Dim encryptedData As Byte() = System.IO.File.ReadAllBytes(file_path)

                ' Decrypt the data.
                Dim decryptedData As Byte() = System.Security.Cryptography.ProtectedData.Unprotect(encryptedData, Nothing, System.Security.Cryptography.DataProtectionScope.CurrentUser)

                ' Convert decrypted data to a string.
                Dim decrypted As String = System.Text.Encoding.UTF8.GetString(decryptedData)
                return_token = decrypted
            Catch ex As Exception

            End Try

        End If

        Return return_token

    End Function

    ''' <summary>
    ''' Despite its parameter name, this stores a one-row XML record of the Windows SID and the
    ''' token's e-mail claim, not the token itself; each call overwrites the previous record.
    ''' </summary>
    Public Shared Function SaveLastLoginFile(incoming_token As String, Optional file_path As String = "") As Boolean

        Dim status As Boolean = False

        Try

            If file_path = "" Then
                file_path = _lastLoginFilePath
            End If

            Dim temp_ds As DataSet = buildLLCDataset(incoming_token)
            Dim data As Byte() = System.Text.Encoding.UTF8.GetBytes(temp_ds.GetXml)
            Dim encryptedData As Byte() = System.Security.Cryptography.ProtectedData.Protect(data, Nothing, System.Security.Cryptography.DataProtectionScope.CurrentUser)

            ' Write the encrypted data to a binary file.
            System.IO.File.WriteAllBytes(file_path, encryptedData)

            status = True


        Catch ex As Exception

        End Try

        Return status

    End Function

    ''' <summary>
    ''' Returns an empty DataSet when the file is missing and Nothing when it cannot be read,
    ''' decrypted or parsed; callers must handle both outcomes.
    ''' </summary>
    Private Shared Function loadLastLoginDSFromFile(Optional file_path As String = "") As DataSet

        Dim return_ds As New DataSet

        If file_path = "" Then
            file_path = _lastLoginFilePath
        End If

        If System.IO.File.Exists(file_path) = True Then

            Try


                ' Read the encrypted data from the binary file.
                Dim encryptedData As Byte() = System.IO.File.ReadAllBytes(file_path)

                ' Decrypt the data.
                Dim decryptedData As Byte() = System.Security.Cryptography.ProtectedData.Unprotect(encryptedData, Nothing, System.Security.Cryptography.DataProtectionScope.CurrentUser)

                ' Convert decrypted data to a string.
                Dim decrypted As String = System.Text.Encoding.UTF8.GetString(decryptedData)

                Using sr As New StringReader(decrypted)
                    return_ds.ReadXml(sr)
                End Using

            Catch ex As Exception
                return_ds = Nothing
            End Try

        End If

        Return return_ds

    End Function

    ''' <summary>
    ''' Builds the "oauth_config" DataSet with one "last_entry" row pairing the current Windows SID
    ''' with the e-mail read from the token; getLastLoggedInUserInfo later matches on that row.
    ''' </summary>
    Private Shared Function buildLLCDataset(access_token As String) As DataSet

        Dim return_ds As New DataSet("oauth_config")

        Dim return_table As DataTable
        Dim return_row As DataRow

        return_ds.Tables.Add("last_entry")
        return_ds.Tables("last_entry").Columns.Add("sid")
        return_ds.Tables("last_entry").Columns.Add("user_email")

        return_row = return_ds.Tables("last_entry").NewRow
        return_row.Item("sid") = getLoginSID()
        return_row.Item("user_email") = GetEMailFromTokenValues(access_token)
        return_ds.Tables("last_entry").Rows.Add(return_row)


        Return return_ds

    End Function

    ''' <summary>
    ''' Returns the SID string of the Windows account running the process, or an empty string if it
    ''' cannot be read.
    ''' </summary>
    Public Shared Function getLoginSID() As String

        Dim return_value As String = ""

        Try

            Dim user As System.Security.Principal.WindowsIdentity = System.Security.Principal.WindowsIdentity.GetCurrent
            return_value = user.User.Value

        Catch ex As Exception
            return_value = ""
        End Try
        Return return_value
    End Function

    ''' <summary>
    ''' Pushes _currentToken to each registered form through late binding, which compiles only with
    ''' Option Strict Off. A form without a settable SetOAuthToken throws, and the error is ignored
    ''' so the remaining forms still get the token.
    ''' </summary>
    Private Sub SetChildFormTokens()

        For Each child_form As Object In _childFormList

            Try

                child_form.SetOAuthToken = _currentToken

            Catch ex As Exception

            End Try

        Next

    End Sub

    ''' <summary>
    ''' Arms a one-shot timer to fire five minutes before expiry. For example, with expiry 60
    ''' minutes away it waits 55 minutes; if that moment is less than a second away or already past,
    ''' it waits 300000 ms (five minutes). Each call creates a new timer object.
    ''' </summary>
    Private Sub SetRefreshTimer()

        Dim diff As TimeSpan

        Dim rt As DateTime = _tokenExpirationDate.AddMinutes(-5)

        diff = rt - DateTime.UtcNow

        If diff.TotalSeconds > 1 Then
            _refreshTimer = New System.Timers.Timer(diff.TotalMilliseconds)
        Else
            _refreshTimer = New System.Timers.Timer(300000)
        End If

        ' System.Timers.Timer raises Elapsed on a thread-pool thread when no SynchronizingObject
        ' is set, so the refresh and the child-form updates run off the UI thread.
        AddHandler _refreshTimer.Elapsed, AddressOf refreshTimer_Tick

        _refreshTimer.AutoReset = False ' Only run once
        _refreshTimer.Enabled = True

    End Sub

    ''' <summary>
    ''' Finds the JSON web key whose kid equals incoming_kid and returns its x5c certificate as bare
    ''' base64 text; a null key set gives an empty string.
    ''' </summary>
    Private Function GetX5c(ByVal keys_jobject As JObject, incoming_kid As String) As String

        Dim return_value As String = ""

        Try

            If Not keys_jobject Is Nothing Then
                ' The Where/Select query is lazy; it runs when indexed below.
                Dim x5c = keys_jobject("keys").Where(Function(p) p("kid") = incoming_kid).Select(Function(w) w("x5c"))
                If x5c Is Nothing = False Then ' Check for "Enumeration yielded no results"
                    ' x5c is a JSON array, so its text form is stripped of brackets, quotes and
                    ' whitespace, e.g. ["abc"] becomes abc. If no key matches, indexing the empty
                    ' sequence throws and the catch returns Nothing.
                    return_value = x5c(0).ToString.Replace("[", "").Replace("]", "").Replace(Chr(34), "").Trim ' Remove extra whitespace

                End If
            End If

        Catch ex As Exception
            return_value = Nothing
        End Try

        Return return_value

    End Function

    ''' <summary>
    ''' Reads a claim from the merged header and payload object built by ParseIDToken, without any
    ''' signature check; a missing claim or a malformed token gives an empty string.
    ''' </summary>
    Public Shared Function GetTokenPropertyValue(ByVal access_token As String, ByVal property_name As String) As String
        Dim return_value As String = ""
        Dim discovery_keys As JObject

        Try
            Dim id_token_jobject As JObject = ParseIDToken(access_token)
            return_value = id_token_jobject(property_name).ToString

        Catch ex As Exception
            return_value = ""
        End Try

        Return return_value
    End Function

    ''' <summary>
    ''' Converts the exp claim to a UTC DateTime; any parse failure gives DateTime.MinValue.
    ''' </summary>
    Public Shared Function GetTokenExpiredDate(ByVal access_token As String) As DateTime
        Dim return_value As DateTime

        Try
            Dim id_token_jobject As JObject = ParseIDToken(access_token)
            Return UnixValueToDateTime(id_token_jobject("exp").ToString)

        Catch ex As Exception
            Return DateTime.MinValue
        End Try

    End Function

    ''' <summary>
    ''' A token counts as valid only while nbf &lt;= now &lt;= exp, in UTC with no tolerance. A
    ''' missing nbf or exp claim, or any parse failure, returns True.
    ''' </summary>
    Public Shared Function HasTokenExpired(ByVal access_token As String) As Boolean
        Dim has_expired As Boolean = True
        Dim id_token_jobject As JObject

        Try

            id_token_jobject = ParseIDToken(access_token)

            Dim current_time As DateTime = DateTime.UtcNow
            Dim nbf_time As DateTime = UnixValueToDateTime(id_token_jobject("nbf").ToString)
            Dim exp_time As DateTime = UnixValueToDateTime(id_token_jobject("exp").ToString)

            If (current_time >= nbf_time) And (current_time <= exp_time) Then
                has_expired = False
            End If

        Catch ex As Exception
            has_expired = True

        End Try

        Return has_expired

    End Function

    ''' <summary>
    ''' Turns a Unix seconds string into a UTC DateTime.
    ''' </summary>
    Private Shared Function UnixValueToDateTime(ByVal incoming_unix_value As String) As DateTime

        Try

            Dim parsed_value As Long
            Dim tempDate As DateTime

            ' The TryParse result is ignored, so non-numeric text leaves 0 and yields 1970-01-01
            ' UTC instead of an error.
            Long.TryParse(incoming_unix_value, parsed_value)

            ' Values outside DateTimeOffset's range throw here and return DateTime.MinValue.
            tempDate = DateTimeOffset.FromUnixTimeSeconds(parsed_value).UtcDateTime


            Return tempDate


        Catch ex As Exception
            Return DateTime.MinValue
        End Try

    End Function

    ''' <summary>
    ''' Reads the saved token's e-mail, then looks up the SID recorded for that e-mail in the
    ''' last-login file. It returns True only when a matching row exists; both outputs are cleared
    ''' on any failure.
    ''' </summary>
    Public Shared Function getLastLoggedInUserInfo(ByRef return_email As String, ByRef return_sid As String) As Boolean

        Dim status As Boolean = False

        return_email = ""
        return_sid = ""

        Try
            Dim temp_ds As DataSet
            Dim temp_dr As DataRow()

            return_email = GetEMailFromTokenValues(LoadTokenFromFile)

            temp_ds = loadLastLoginDSFromFile()

            ' Single quotes are doubled because DataTable.Select takes a filter expression, e.g.
            ' o'neil becomes 'o''neil'. A missing file gives an empty DataSet with no "last_entry"
            ' table, which throws and lands in the catch.
            temp_dr = temp_ds.Tables("last_entry").Select("user_email='" & return_email.Replace("'", "''") & "'")

            If temp_dr.Length > 0 Then
                return_sid = temp_dr(0).Item("sid").ToString
                status = True
            Else

            End If


        Catch ex As Exception
            return_email = ""
            return_sid = ""
            status = False
        End Try

        Return status

    End Function

    ''' <summary>
    ''' Returns the first non-blank value among the email, unique_name and preferred_username
    ''' claims, in that order.
    ''' </summary>
    Public Shared Function GetEMailFromTokenValues(access_token As String) As String

        Dim return_email As String = ""

        Try

            Dim idToken As JObject = ParseIDToken(access_token)

            Dim email_keys() As String = {"email", "unique_name", "preferred_username"}

            For Each email_key In email_keys
                If idToken.ContainsKey(email_key) Then
                    return_email = idToken(email_key).ToString()
                    ' A blank value does not stop the search. If no later key exists, the blank or
                    ' whitespace-only value found last is what gets returned.
                    If return_email.Trim <> "" Then
                        Exit For
                    End If
                End If
            Next

        Catch ex As Exception
            return_email = ""
        End Try

        Return return_email

    End Function


    ''' <summary>
    ''' Decodes the first two dot-separated JWT segments and joins them into one JObject, so header
    ''' fields such as kid and payload claims are read the same way. No signature check happens
    ''' here.
    ''' </summary>
    Private Shared Function ParseIDToken(ByVal token_value As String) As JObject

        Dim jwt As String() = token_value.Split("."c)
        Dim header As String = Base64UrlDecode(jwt(0))
        Dim token As String = Base64UrlDecode(jwt(1))

        ' Turns the header's closing brace into a comma and drops the payload's opening brace,
        ' e.g. {"kid":"k"} and {"exp":5} become {"kid":"k","exp":5}.
        Dim idToken As JObject = JObject.Parse(header.Replace("}", ",") & token.Replace("{", ""))

        Return idToken

    End Function

    ''' <summary>
    ''' Converts base64url to standard base64 and decodes the result as UTF-8.
    ''' </summary>
    Private Shared Function Base64UrlDecode(ByVal incoming_string As String) As String

        incoming_string = incoming_string.Replace("-", "+").Replace("_", "/")
        ' Pads to a multiple of four, e.g. length 10 gets (4 - 2) Mod 4 = 2 "=" characters, and
        ' length 8 gets none.
        incoming_string = incoming_string.PadRight(incoming_string.Length + (4 - incoming_string.Length Mod 4) Mod 4, "="c)

        Dim codeInBytes As Byte() = Convert.FromBase64String(incoming_string)
        Return Encoding.UTF8.GetString(codeInBytes, 0, Enumerable.Count(codeInBytes))


    End Function

    ''' <summary>
    ''' Builds a public client for this authority and removes accounts one at a time, re-reading the
    ''' list after each removal until it is empty.
    ''' </summary>
    Public Async Function ClearTokenCacheAsync() As Task
        Dim pca = PublicClientApplicationBuilder.Create(_clientID).WithAuthority(New Uri(_clientURI), True).WithRedirectUri(_redirectURI).Build()
        Dim accounts = Await pca.GetAccountsAsync()
        Do While accounts.Any()
            Await pca.RemoveAsync(accounts.First())
            accounts = Await pca.GetAccountsAsync()
        Loop
    End Function


    ''' <summary>
    ''' Interactive sign-in; on success it updates the token and expiry, pushes the token to child
    ''' forms and arms the refresh timer. On failure it returns an empty string and leaves the
    ''' earlier token in place.
    ''' </summary>
    Public Async Function GetAccessTokenAsync() As Task(Of String)
        Dim pca = PublicClientApplicationBuilder.Create(_clientID).WithAuthority(New Uri(_clientURI), True).WithRedirectUri(_redirectURI).Build()
        Dim result As AuthenticationResult = Nothing
        Dim return_value As String = ""


        Try

            ' Prompt.SelectAccount makes the user pick an account on every call instead of reusing
            ' a cached one silently.
            result = Await pca.AcquireTokenInteractive(_apiScopes).WithParentActivityOrWindow(_parentForm).WithPrompt(Prompt.SelectAccount).ExecuteAsync()

            Dim accounts As IEnumerable(Of IAccount) = Await pca.GetAccountsAsync()

            If accounts.Count > 0 Then
                _IAccount = accounts.FirstOrDefault


            End If


            _currentToken = result.AccessToken

            return_value = result.AccessToken

            ' Expiry must be set before SetRefreshTimer, which schedules from it.
            _tokenExpirationDate = GetTokenExpiredDate(_currentToken)

            SetChildFormTokens()
            SetRefreshTimer()
        Catch ex As Exception
            Console.WriteLine($"Error acquiring token: {ex.Message}")
            return_value = ""
        End Try

        Return return_value


    End Function
    ''' <summary>
    ''' Posts a refresh_token grant using the value held in _currentToken, then pushes whatever
    ''' token is current to the child forms. Only a successful response re-arms the timer, so a
    ''' failed refresh ends the automatic cycle.
    ''' </summary>
    Public Async Function RefreshAccessToken() As Task

        Using client As New HttpClient()

            Dim formContent = New FormUrlEncodedContent(New Dictionary(Of String, String) From {
                    {"grant_type", "refresh_token"},
                    {"refresh_token", _currentToken},
                    {"client_id", _clientID},
                    {"client_secret", _clientSecret}
                })

            Dim tokenEndpoint As String = ""

            ' The endpoint uses _baseCLientURI, so a custom client_url also moves the refresh
            ' host; with another oauth_version the endpoint stays empty and the post fails into
            ' the catch.
            Select Case _oAuthVersion

                Case 1
                    tokenEndpoint = _baseCLientURI & _tenantID & "/oauth2/token"

                Case 2
                    tokenEndpoint = _baseCLientURI & _tenantID & "/oauth2/v2.0/token"

            End Select

            Try

                Dim response As HttpResponseMessage = Await client.PostAsync(tokenEndpoint, formContent)
                Dim responseContent As String = Await response.Content.ReadAsStringAsync()

                If response.IsSuccessStatusCode Then
                    Dim jsonResponse = JsonDocument.Parse(responseContent)

                    ' Only access_token is read from the response; expiry comes from its exp claim
                    ' rather than from any expires_in field.
                    _currentToken = jsonResponse.RootElement.GetProperty("access_token").GetString()
                    _tokenExpirationDate = GetTokenExpiredDate(_currentToken)
                    SetRefreshTimer()
                    Console.WriteLine("New Access Token received.")

                Else
                    Console.WriteLine("Error: " & responseContent)
                End If
            Catch ex As Exception
                Console.WriteLine("Request failed: " & ex.Message)
            End Try

        End Using

        ' Runs after the Using block whether or not the refresh succeeded, so on failure the forms
        ' receive the unchanged token again.
        SetChildFormTokens()

    End Function


    ''' <summary>
    ''' Async Sub event handler, so exceptions from RefreshAccessToken that escape its own catch are
    ''' not observed by the timer.
    ''' </summary>
    Private Async Sub refreshTimer_Tick(sender As Object, e As ElapsedEventArgs)


        ' Do NOT set childform tokens in the sub, if you do it defeats the purpose (state machine cannot confirm when the task ends)
        Await RefreshAccessToken()
        ' Put all of your code into the RefreshAccessToken module

    End Sub

    ''' <summary>
    ''' Client-credentials flow with the client secret: the token belongs to the application, not to
    ''' a user. Success follows the same store, push and arm sequence as the interactive path.
    ''' </summary>
    Public Async Function GetSilentAccessTokenAsync() As Task(Of String)
        Dim return_value As String = ""

        Try
            ' Create the confidential client (used for silent flow)
            Dim app = ConfidentialClientApplicationBuilder.Create(_clientID).WithClientSecret(_clientSecret).WithAuthority(New Uri(_clientURI), True).Build()
            Dim result As AuthenticationResult = Nothing

            result = Await app.AcquireTokenForClient(_apiScopes).ExecuteAsync()

            _currentToken = result.AccessToken

            return_value = result.AccessToken

            _tokenExpirationDate = GetTokenExpiredDate(_currentToken)

            SetChildFormTokens()
            SetRefreshTimer()
        Catch ex As Exception
            Console.WriteLine($"Error acquiring token: {ex.Message}")
            ' Unlike the interactive path, a failure here is also exposed through
            ' GET_TOKEN_VALIDATION_ERROR.
            _tokenValidationError = "ERROR - " & ex.Message
            return_value = ""
        End Try

        Return return_value


    End Function

    ''' <summary>
    ''' Validates whatever token was last acquired or refreshed.
    ''' </summary>
    Public Async Function ValidateSelfToken() As Task(Of Boolean)

        Return Await ValidateToken(_currentToken)

    End Function

    ''' <summary>
    ''' Checks signature, issuer, audience and lifetime against the OpenID configuration at
    ''' _openIdConfigurationEndpoint. Any failure returns False, and diagnostics are written to
    ''' files.
    ''' </summary>
    Public Async Function ValidateToken(ByVal access_token As String) As Task(Of Boolean)

        Dim status As Boolean = False
        Dim error_filepath As String = Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "oauth_validation_error.txt")

        Try
            Dim tokenHandler As New JwtSecurityTokenHandler()
            Dim openIdConfig As OpenIdConnectConfiguration

            ' Limits the configuration download to 10 seconds.
            Using cancellationTokenSource As New CancellationTokenSource(TimeSpan.FromSeconds(10))

                ' Get the OpenID Connect configuration
                Dim configManager As New ConfigurationManager(Of OpenIdConnectConfiguration)(_openIdConfigurationEndpoint, New OpenIdConnectConfigurationRetriever())

                Try
                    openIdConfig = Await configManager.GetConfigurationAsync(cancellationTokenSource.Token) _
                      .ConfigureAwait(False)
                Catch cancel_ex As OperationCanceledException
                    ' A cancellation caused by the 10-second limit is rethrown as
                    ' TimeoutException; any other cancellation is rethrown unchanged.
                    If cancellationTokenSource.Token.IsCancellationRequested Then
                        Throw New TimeoutException("The ConfigurationManager request timed out.", cancel_ex)
                    End If
                    Throw
                End Try

            End Using

            ' Validate the token's signature and claims
            Dim tokenValidationParameters As New TokenValidationParameters() With {
                 .ValidateIssuerSigningKey = True,
                 .IssuerSigningKeys = openIdConfig.SigningKeys,
                 .ValidateIssuer = True,
                 .ValidIssuer = openIdConfig.Issuer,
                 .ValidateAudience = True,
                 .ValidAudience = _clientID, ' Replace with your resource identifier (should match the expected audience)
                 .RequireExpirationTime = True,
                 .ValidateLifetime = True,
                 .ClockSkew = TimeSpan.Zero
             }

            ' Throws on any failed check; ClockSkew of zero rejects the token from the second
            ' after exp. The returned principal is not used, since reaching the next line is the
            ' success signal.
            Dim claimsPrincipal As ClaimsPrincipal = tokenHandler.ValidateToken(access_token, tokenValidationParameters, Nothing)

            status = True


        Catch FILE_EX As FileLoadException

            ' A FileLoadException writes only its fusion log beside the application and leaves
            ' GET_TOKEN_VALIDATION_ERROR unchanged.
            Try
                System.IO.File.WriteAllText(error_filepath, FILE_EX.FusionLog(), System.Text.Encoding.UTF8)
            Catch ex As Exception

            End Try


        Catch ex As Exception
            ' Other failures record the message, then append the full exception, loader exceptions
            ' and inner-exception chain to a fixed log path.
            _tokenValidationError = "ERROR - " & ex.Message

            Dim logFilePath As String = "C:\FusionLogs\eac_error.log"
            Dim sb As New StringBuilder()

            sb.AppendLine(DateTime.Now.ToString())
            sb.AppendLine(ex.ToString())

            Dim fileLoadEx As FileLoadException = TryCast(ex, FileLoadException)
            If fileLoadEx IsNot Nothing Then
                sb.AppendLine("--- FusionLog ---")
                sb.AppendLine(fileLoadEx.FusionLog)

            End If

            Dim reflectionEx As ReflectionTypeLoadException = TryCast(ex, ReflectionTypeLoadException)
            If reflectionEx IsNot Nothing Then
                For Each loaderEx As Exception In reflectionEx.LoaderExceptions
                    sb.AppendLine("LoaderException: " & loaderEx?.ToString())
                Next
            End If

            Dim innerEx As Exception = ex.InnerException
            While innerEx IsNot Nothing
                sb.AppendLine("--- InnerException ---")
                sb.AppendLine(innerEx.ToString())
                innerEx = innerEx.InnerException
            End While

            sb.AppendLine("---")

            Try
                File.AppendAllText(logFilePath, sb.ToString())
            Catch log_ex As Exception

            End Try

            Try
                ' Writes only when an inner exception exists; otherwise reading its Message throws
                ' and the empty catch skips the file.
                System.IO.File.WriteAllText(error_filepath, ex.InnerException.Message(), System.Text.Encoding.UTF8)
            Catch exx As Exception

            End Try

            status = False
        End Try

        Return status


    End Function

    ''' <summary>
    ''' Validates using a certificate chosen by the token's kid from a key set fetched directly,
    ''' with _tenantURI as the required issuer. Any failure, including a missing key set or key,
    ''' returns False without recording an error.
    ''' </summary>
    Public Async Function ValidateTokenViaManualKey(ByVal access_token As String) As Task(Of Boolean)

        Dim status As Boolean = False


        Try
            Dim discovery_nethost As JObject

            ' get some crucial information from the token such as the tenant_id, aud, etc.,
            Dim id_token_jobject As JObject

            ' A Nothing key set makes GetX5c return an empty string, and building a certificate
            ' from empty bytes then throws into the catch.
            discovery_nethost = Await GetDiscoveryKeys()

            ' Keep personal data out of identity log messages
            IdentityModelEventSource.ShowPII = False

            ' Prepare JwtSecurityTokenHandler for validation
            Dim tokenHandler As New JwtSecurityTokenHandler()

            ' Parse the JWT token
            id_token_jobject = ParseIDToken(access_token)

            ' Find the matching key based on the "kid" claim
            Dim x509_key As String = GetX5c(discovery_nethost, id_token_jobject("kid").ToString)

            ' Decode the base64-encoded certificate
            Dim certBytes As Byte() = System.Convert.FromBase64String(x509_key)
            ' The key must carry an x5c certificate; the modulus and exponent fields of the key
            ' are not used.
            Dim certificate As New X509Certificate2(certBytes)

            ' Create a SecurityKey from the certificate
            Dim key As New X509SecurityKey(certificate)

            ' Validate the token's signature and claims
            Dim tokenValidationParameters As New TokenValidationParameters() With {
               .ValidateIssuerSigningKey = True,
               .IssuerSigningKey = key,
               .ValidateIssuer = True,
               .ValidIssuer = _tenantURI,
               .ValidateAudience = True,
               .ValidAudience = _clientID,
               .RequireExpirationTime = True,
               .ValidateLifetime = True,
               .ClockSkew = TimeSpan.Zero
           }

            ' The same checks as ValidateToken, except that issuer and key come from this class
            ' rather than from the OpenID configuration.
            Dim claimsPrincipal As ClaimsPrincipal = tokenHandler.ValidateToken(access_token, tokenValidationParameters, Nothing)

            status = True

        Catch ex As Exception

            Dim x As Exception = ex
            status = False


        End Try

        Return status


    End Function

    ''' <summary>
    ''' Downloads the signing key set as a JObject; a non-success status or any exception gives
    ''' Nothing.
    ''' </summary>
    Private Async Function GetDiscoveryKeys() As Task(Of JObject)
        Dim result As JObject = Nothing

        Try
            Dim discovery_keys_endpoint As String = ""

            Select Case _oAuthVersion

                ' Version 1 reads the shared common key set, and version 2 reads the tenant's own
                ' key set; any other version leaves the URL empty and the request fails into the
                ' catch.
                Case 1
                    discovery_keys_endpoint = "https://login.microsoftonline.com/common/discovery/keys"
                Case 2
                    discovery_keys_endpoint = "https://login.microsoftonline.com/" & _tenantID & "/discovery/v2.0/keys"
            End Select

            Using client As New HttpClient()
                Using response = Await client.GetAsync(discovery_keys_endpoint)
                    If response.IsSuccessStatusCode Then
                        Dim content As String = Await response.Content.ReadAsStringAsync()
                        result = JObject.Parse(content)
                    End If
                End Using
            End Using


        Catch ex As Exception
            Dim x As Exception = ex
            result = Nothing
        End Try

        Return result

    End Function

End Class
