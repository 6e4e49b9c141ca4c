' Stand-in for the sign-in service's OAuth 2.0 token endpoint (Azure AD), which can't be had here.
' Written from oAuthClass.RefreshAccessToken only: the refresh_token grant posted to
' <client_url>/<tenant>/oauth2/token (version 1) or <client_url>/<tenant>/oauth2/v2.0/token
' (version 2). It knows one tenant and one client with its secret, and issues HMAC-signed JWT
' access tokens that live for lifetime_minutes. A refresh token must be one it issued, for that
' client and still live; an empty one asks for a token for the client itself.

Public Class TokenEndpoint
    Inherits HttpStandIn

    Private ReadOnly _tenantID As String
    Private ReadOnly _clientID As String
    Private ReadOnly _clientSecret As String
    Private ReadOnly _lifetime As TimeSpan
    ''' <summary>
    ''' Tokens are signed with HS256 under a random key made for each instance, unlike Azure AD,
    ''' which signs with RS256 keys it publishes, so only this instance can check the tokens it
    ''' issued.
    ''' </summary>
    Private ReadOnly _signingKey() As Byte = Guid.NewGuid().ToByteArray()

    Public Sub New(ByVal port As Integer, ByVal tenant_id As String, ByVal client_id As String, ByVal client_secret As String,
                   Optional ByVal lifetime_minutes As Double = 60, Optional ByVal idle_seconds As Integer = 30)
        MyBase.New(port, idle_seconds)
        _tenantID = tenant_id
        _clientID = client_id
        _clientSecret = client_secret
        _lifetime = TimeSpan.FromMinutes(lifetime_minutes)
    End Sub

    Protected Overrides Function Serve(ByVal request As StandInRequest) As StandInResponse
        Dim version As String
        If request.Path = "/" & _tenantID & "/oauth2/token" Then
            version = "1.0"
        ElseIf request.Path = "/" & _tenantID & "/oauth2/v2.0/token" Then
            version = "2.0"
        Else
            Return TokenError(404, "invalid_request", "There is no token endpoint at " & request.Path & ".")
        End If
        If request.Method <> "POST" Then Return TokenError(405, "invalid_request", "The token endpoint takes POST only.")

        Dim form As Specialized.NameValueCollection = Web.HttpUtility.ParseQueryString(request.Body)
        If form("grant_type") <> "refresh_token" Then
            Return TokenError(400, "unsupported_grant_type", "Only the refresh_token grant is served.")
        End If
        If form("client_id") <> _clientID OrElse form("client_secret") <> _clientSecret Then
            Return TokenError(401, "invalid_client", "The client id or secret is not valid.")
        End If

        Dim subject As String = _clientID
        If form("refresh_token") <> "" Then
            ' Here a refresh token must be a JWT this endpoint signed, which means an access token
            ' it issued, whereas Azure AD's refresh tokens are opaque.
            Dim claims As JObject = ReadOwnToken(form("refresh_token"))
            If claims Is Nothing Then Return TokenError(400, "invalid_grant", "The refresh token is not valid or has expired.")
            subject = claims("sub").ToString()
        End If

        Dim answer As New JObject From {
            {"token_type", "Bearer"},
            {"expires_in", CLng(_lifetime.TotalSeconds)},
            {"access_token", IssueToken(subject, version)}
        }
        Return New StandInResponse(200, "application/json; charset=utf-8", answer.ToString(Newtonsoft.Json.Formatting.None))
    End Function

    Private Function IssueToken(ByVal subject As String, ByVal version As String) As String
        Dim now As Long = DateTimeOffset.UtcNow.ToUnixTimeSeconds()
        Dim header As New JObject From {{"typ", "JWT"}, {"alg", "HS256"}}
        Dim claims As New JObject From {
            {"aud", _clientID},
            {"iss", "https://login.microsoftonline.com/" & _tenantID & If(version = "2.0", "/v2.0", "/")},
            {"tid", _tenantID},
            {"sub", subject},
            {"ver", version},
            {"iat", now},
            {"nbf", now},
            {"exp", now + CLng(_lifetime.TotalSeconds)}
        }
        Dim unsigned As String = Base64Url(Encoding.UTF8.GetBytes(header.ToString(Newtonsoft.Json.Formatting.None))) & "." &
                                 Base64Url(Encoding.UTF8.GetBytes(claims.ToString(Newtonsoft.Json.Formatting.None)))
        Return unsigned & "." & Sign(unsigned)
    End Function

    ''' <summary>
    ''' The claims of a token this endpoint signed for its client and that has not expired, else
    ''' Nothing.
    ''' </summary>
    Private Function ReadOwnToken(ByVal token As String) As JObject
        Try
            Dim parts() As String = token.Split("."c)
            If parts.Length <> 3 OrElse Sign(parts(0) & "." & parts(1)) <> parts(2) Then Return Nothing
            Dim payload As String = parts(1).Replace("-", "+").Replace("_", "/")
            payload = payload.PadRight(payload.Length + (4 - payload.Length Mod 4) Mod 4, "="c)
            Dim claims As JObject = JObject.Parse(Encoding.UTF8.GetString(Convert.FromBase64String(payload)))
            If claims("aud").ToString() <> _clientID Then Return Nothing
            If CLng(claims("exp")) < DateTimeOffset.UtcNow.ToUnixTimeSeconds() Then Return Nothing
            Return claims
        Catch ex As Exception
            Return Nothing
        End Try
    End Function

    Private Function Sign(ByVal unsigned As String) As String
        Using hmac As New Security.Cryptography.HMACSHA256(_signingKey)
            Return Base64Url(hmac.ComputeHash(Encoding.ASCII.GetBytes(unsigned)))
        End Using
    End Function

    Private Shared Function Base64Url(ByVal bytes() As Byte) As String
        Return Convert.ToBase64String(bytes).TrimEnd("="c).Replace("+", "-").Replace("/", "_")
    End Function

    Private Shared Function TokenError(ByVal status As Integer, ByVal code As String, ByVal description As String) As StandInResponse
        Dim answer As New JObject From {{"error", code}, {"error_description", description}}
        Return New StandInResponse(status, "application/json; charset=utf-8", answer.ToString(Newtonsoft.Json.Formatting.None))
    End Function

End Class
