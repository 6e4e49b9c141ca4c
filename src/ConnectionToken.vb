' Holds the settings for one database or web-services connection and turns them into the login
' string a connection object receives. The constructor uses the connection mode to decide which
' fields its generic parameters fill. GetSqlAuthenticationConnectionString later reads those
' fields under the same mode, and both CanConnectToServer and ToString go through it. The
' properties read and write fields directly without checking the mode, so callers must keep the
' mode and the fields it reads in step.
Imports System.Security.Cryptography.X509Certificates

''' <summary>
''' Marked Serializable so a whole token, certificate fields included, can be written and restored
''' by the .NET serializers that honour this attribute.
''' </summary>
<Serializable()> Public Class ConnectionToken
    Private _connString As String = ""
    Private _server As String = ""
    Private _database As String = ""
    Private _login As String = ""
    Private _password As String = ""
    Private _alias As String = ""
    Private _timeOut As Integer = 15
    Private _isWebServices As Boolean
    Private _loginAuthenticationMode As Integer = 0
    Private _logOnToken As String = ""
    Private _sessionID As String = ""
    Private _url As String = ""
    Private _useDynamicPort As Boolean
    Private _portNumber As String = ""
    ''' <summary>
    ''' Placeholder written into both login and password for Windows authentication. The string
    ''' builder never reads those two fields in that mode.
    ''' </summary>
    Private _defaultWinEntries As String = "********"
    ''' <summary>
    ''' The parameterless constructor leaves this unset, so it takes the enum's zero value,
    ''' windowsAuthentication.
    ''' </summary>
    Private _connectMode As connectionType
    Private _webServicesSecurity As security_mode
    Private _serverX509Cert, _clientX509Cert As X509Certificate2
    Private _AESKeySize As Integer
    Private _oAuthToken As String = ""

    ''' <summary>
    ''' Leaves every field at its declared default. Callers then fill the token through the
    ''' properties.
    ''' </summary>
    Public Sub New()

    End Sub

    ''' <summary>
    ''' Description: Creates a connection token. Fields are set based on which connection mode is in use.
    ''' </summary>
    ''' <remarks></remarks>
    Public Sub New(connection_mode As connectionType, Optional username_or_session_id As String = "", Optional password_or_token As String = "",
                                    Optional server_or_url As String = "", Optional sql_database As String = "",
                                    Optional use_dynamic_port As Boolean = True, Optional port_number As String = "1433",
                                    Optional alias_name As String = "", Optional web_services_security As security_mode = security_mode.none,
                                    Optional server_x509_cert As X509Certificate2 = Nothing, Optional client_x509_cert As X509Certificate2 = Nothing,
                                    Optional aes_key_size As Integer = 1, Optional timeout_in_seconds As Integer = 15)

        ' Any exception while the fields are copied is logged through Debug.DisplayError and shown
        ' in a message box. The constructor still returns, keeping whatever fields were set before
        ' the failure.
        Try
            _connectMode = connection_mode
            _useDynamicPort = use_dynamic_port
            _portNumber = port_number
            _alias = alias_name
            _timeOut = timeout_in_seconds

            ' The generic parameters change meaning by mode. In web-services mode the user name
            ' becomes the session ID, the password becomes the log-on token and the server becomes
            ' the URL, while _server and _database stay empty.
            Select Case connection_mode
                Case connectionType.sqlAuthentication
                    _login = username_or_session_id
                    _password = password_or_token
                    _server = server_or_url
                    _database = sql_database

                Case connectionType.windowsAuthentication
                    _login = _defaultWinEntries
                    _password = _defaultWinEntries
                    _server = server_or_url
                    _database = sql_database

                Case connectionType.webServices
                    _logOnToken = password_or_token
                    _sessionID = username_or_session_id
                    _url = server_or_url
                    _isWebServices = True
                    _webServicesSecurity = web_services_security
                    _AESKeySize = aes_key_size

            End Select

            ' Both certificates are stored in every mode, not only for web services.
            _serverX509Cert = server_x509_cert
            _clientX509Cert = client_x509_cert

        Catch ex As Exception
            Debug.DisplayError(ex, "")
            MessageBox.Show(MultiLang.Translate("You have a malformed or empty Connection String.  Creating a new one and submitting it should resolve the issue"), MultiLang.Translate("Error!"), MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
    End Sub

    Public Enum connectionType
        windowsAuthentication = 0
        sqlAuthentication = 1
        webServices = 2
    End Enum

    Public Enum security_mode
        none = 0
        x509_encryption = 1
        x509_signature = 2
    End Enum


#Region "Methods"

    ''' <summary>
    ''' Returns the connection string needed to connect.
    ''' </summary>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function GetSqlAuthenticationConnectionString() As String
        Dim server_string As String = "data source=" & _server
        Dim webServicesLogin As String
        Dim connectionString As String

        ' When dynamic port is off, the port is appended after a comma, e.g. server db1 and port
        ' 1433 give "data source=db1,1433". A token from the parameterless constructor has this
        ' flag False, so a comma and its empty port field are added.
        If _useDynamicPort = False Then
            server_string &= "," & _portNumber
        End If

        Select Case _connectMode

            Case connectionType.sqlAuthentication

                ' Only the password goes through QuoteConnectionValue. The login and database are
                ' inserted unchanged.
                connectionString = String.Format("{0};initial catalog={1};uid={2};password={3};Trusted_Connection=False;Connection Timeout={4}", server_string, _database, _login, QuoteConnectionValue(_password), _timeOut)
                Return connectionString

            Case connectionType.windowsAuthentication
                connectionString = String.Format("{0};initial catalog={1};Trusted_Connection=TRUE;Connection Timeout={2}", server_string, _database, _timeOut)
                Return connectionString

            Case connectionType.webServices
                ' Web-services mode returns the session ID and token joined by a semicolon, e.g.
                ' "abc;xyz", rather than a connection string. server_string is not used here.
                webServicesLogin = String.Format("{0};{1}", _sessionID, _logOnToken)
                Return webServicesLogin

            ' Reached only when an integer outside the three defined values has been cast to
            ' connectionType.
            Case Else
                Return ""

        End Select
    End Function

    ''' <summary>
    ''' A value holding a semicolon or a quote, or with spaces at either end, is put in double
    ''' quotes with its own double quotes doubled, so it stays one connection-string value. Any
    ''' other value is written as it is.
    ''' </summary>
    Friend Shared Function QuoteConnectionValue(value As String) As String
        ' Nothing is returned as Nothing. Examples: pa;ss becomes "pa;ss" and a"b becomes "a""b".
        ' An apostrophe also triggers double-quote wrapping, so it's becomes "it's".
        If value Is Nothing OrElse (value.IndexOfAny({";"c, """"c, "'"c}) < 0 AndAlso value.Trim() = value) Then Return value
        Return """" & value.Replace("""", """""") & """"
    End Function

    Public Function CanConnectToServer(ByRef pdoRef As Object) As Boolean

        Try
            Cursor.Current = Cursors.WaitCursor
            ' pdoRef is late bound, so its connect member is looked up at run time. The result
            ' passes through CBool, so any return value convertible to Boolean is accepted.
            CanConnectToServer = CBool(pdoRef.connect(GetSqlAuthenticationConnectionString()))
        Catch ex As SqlClient.SqlException
            ' Only SqlException is turned into False with a message. Any other exception leaves
            ' the method, though Finally still restores the cursor.
            CanConnectToServer = False
            MessageBox.Show(MultiLang.Translate("Login Failed! MCEGold was unable to Connect to the database."), MultiLang.Translate("Login Failed"), MessageBoxButtons.OK, MessageBoxIcon.Error)
        Finally
            ' The cursor is set to AppStarting, not back to whatever it was before the call.
            Cursor.Current = Cursors.AppStarting
        End Try
    End Function

#End Region

#Region "Properties"

    Public Property clientX509Certificate() As X509Certificate2
        Get
            Return _clientX509Cert
        End Get
        Set(value As X509Certificate2)
            _clientX509Cert = value
        End Set
    End Property

    Public Property serverX509Certificate() As X509Certificate2
        Get
            Return _serverX509Cert
        End Get
        Set(value As X509Certificate2)
            _serverX509Cert = value
        End Set
    End Property

    ''' <summary>
    ''' Delegates to GetSqlAuthenticationConnectionString, so converting a token to a string gives
    ''' the same mode-dependent text.
    ''' </summary>
    Public Overrides Function ToString() As String
        Return GetSqlAuthenticationConnectionString()
    End Function

    Public Property loginAuthenticationMode() As Integer
        Get
            Return _loginAuthenticationMode
        End Get
        Set(value As Integer)
            _loginAuthenticationMode = value
        End Set
    End Property
    ''' <summary>
    ''' Description:  Timeout setting for connection.  Default is 15 seconds.  Range 1-510 according to microsoft documentation
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Property timeOut() As Integer
        Get
            Return _timeOut
        End Get
        Set(value As Integer)
            ' No range check is made here. The value goes straight into the Connection Timeout key
            ' for the two SQL modes.
            _timeOut = value
        End Set
    End Property

    ''' <summary>
    ''' Description:  Encrypted Web services login information
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Property logOnToken() As String
        Get
            Return _logOnToken
        End Get
        Set(value As String)
            _logOnToken = value
        End Set
    End Property

    Public Property Server() As String
        Get
            Return _server
        End Get
        Set(value As String)
            _server = value
        End Set
    End Property

    Public Property URL() As String
        Get
            Return _url
        End Get
        Set(value As String)
            _url = value
        End Set
    End Property

    Public Property Database() As String
        Get
            Return _database

        End Get
        Set(value As String)
            _database = value
        End Set
    End Property

    Public Property Login() As String
        Get
            Return _login
        End Get
        Set(value As String)
            _login = value
        End Set
    End Property

    Public Property sessionID() As String
        Get
            Return _sessionID
        End Get
        Set(value As String)
            _sessionID = value
        End Set
    End Property

    Public Property Password() As String
        Get
            Return _password
        End Get
        Set(value As String)
            _password = value
        End Set
    End Property

    Public Property useDynamicPort() As Boolean
        Get
            Return _useDynamicPort
        End Get
        Set(value As Boolean)
            _useDynamicPort = value
        End Set
    End Property

    Public Property portNumber() As String
        Get
            Return _portNumber
        End Get
        Set(value As String)
            _portNumber = value
        End Set
    End Property

    ''' <summary>
    ''' Kept separately from connectMode. The constructor sets it only in web-services mode, and
    ''' neither this setter nor connectMode's changes the other.
    ''' </summary>
    Public Property isWebServices() As Boolean
        Get
            Return _isWebServices
        End Get
        Set(value As Boolean)
            _isWebServices = value
        End Set
    End Property

    ''' <summary>
    ''' Reads and writes the web-services security field. The string builder does not use it.
    ''' </summary>
    Public Property securityType() As security_mode
        Get
            Return _webServicesSecurity
        End Get
        Set(value As security_mode)
            _webServicesSecurity = value
        End Set
    End Property

    Public Property AESKeySize() As Integer
        Get
            Return _AESKeySize
        End Get
        Set(value As Integer)
            _AESKeySize = value
        End Set
    End Property

    Public Property connectMode() As connectionType
        Get
            Return _connectMode
        End Get
        Set(value As connectionType)
            ' Changing the mode does not move values between fields. For example, switching a SQL
            ' token to webServices makes the string builder read sessionID and logOnToken, which
            ' stay empty unless set.
            _connectMode = value
        End Set
    End Property

    ''' <summary>
    ''' Property:  Short tag used 
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Property ConnectionAlias() As String
        Get
            Return _alias
        End Get
        Set(value As String)
            _alias = value
        End Set
    End Property

    ''' <summary>
    ''' Writeonly property
    ''' </summary>
    ''' <value></value>
    ''' <remarks></remarks>
    Public WriteOnly Property SetOAuthToken() As String
        Set(value As String)
            ' Write-only half of a pair with GetOAuthToken. Both share _oAuthToken, which no other
            ' member here reads.
            _oAuthToken = value
        End Set
    End Property

    ''' <summary>
    ''' Read-only property
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public ReadOnly Property GetOAuthToken() As String
        Get
            Return _oAuthToken
        End Get
    End Property

#End Region

End Class
