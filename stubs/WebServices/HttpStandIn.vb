' Small HTTP/1.1 server beneath the stand-ins of this folder (the product's web service and the
' sign-in service's token endpoint, which can't be had here). It listens on 127.0.0.1 only, on the
' port its creator gives, answers one request per connection, and stops by itself once no request
' has come for idle_seconds (or when disposed).

''' <summary>
''' One request as it came in. Target is what the request line names: a path, or a whole address
''' when the caller sent it through a proxy; Host and Path are read from either form.
''' </summary>
Public Class StandInRequest
    Public Method As String = ""
    Public Target As String = ""
    Public Host As String = ""
    Public Path As String = ""
    Public Query As Specialized.NameValueCollection
    Public Headers As New Dictionary(Of String, String)(StringComparer.OrdinalIgnoreCase)
    Public Body As String = ""

    Public Function Header(ByVal name As String) As String
        Dim value As String = ""
        If Not Headers.TryGetValue(name, value) Then value = ""
        Return value
    End Function
End Class

Public Class StandInResponse
    Public Status As Integer
    Public ContentType As String
    Public Body As String
    Public Headers As New Dictionary(Of String, String)

    Public Sub New(ByVal status_code As Integer, ByVal content_type As String, ByVal body_text As String)
        Status = status_code
        ContentType = content_type
        Body = body_text
    End Sub
End Class

''' <summary>
''' Each connection gets one request and is then closed, and every response says Connection: close,
''' so a keep-alive or pipelined request after the first on the same connection gets no answer,
''' unlike a full HTTP/1.1 server.
''' </summary>
Public MustInherit Class HttpStandIn
    Implements IDisposable

    Private ReadOnly _listener As TcpListener
    Private ReadOnly _idleTimer As Threading.Timer
    Private ReadOnly _idleMs As Integer
    Private _stopped As Boolean

    Protected Sub New(ByVal port As Integer, ByVal idle_seconds As Integer)
        _idleMs = idle_seconds * 1000
        _listener = New TcpListener(IPAddress.Loopback, port)
        _listener.Start()
        _idleTimer = New Threading.Timer(Sub(state) [Stop](), Nothing, _idleMs, Threading.Timeout.Infinite)
        _listener.BeginAcceptTcpClient(AddressOf Accepted, Nothing)
    End Sub

    Protected MustOverride Function Serve(ByVal request As StandInRequest) As StandInResponse

    Public Sub [Stop]()
        SyncLock _listener
            If _stopped Then Return
            _stopped = True
        End SyncLock
        _idleTimer.Dispose()
        _listener.Stop()
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        [Stop]()
    End Sub

    Private Sub Accepted(ByVal result As IAsyncResult)
        Dim client As TcpClient
        Try
            client = _listener.EndAcceptTcpClient(result)
            _idleTimer.Change(_idleMs, Threading.Timeout.Infinite)
            _listener.BeginAcceptTcpClient(AddressOf Accepted, Nothing)
        Catch ex As Exception
            ' The listener has stopped.
            Return
        End Try

        Using client
            Dim stream As NetworkStream = client.GetStream()
            Dim response As StandInResponse
            Try
                Dim request As StandInRequest = ReadRequest(stream)
                response = Serve(request)
            Catch ex As Exception
                ' Any failure, including an unreadable request line or address, is answered with
                ' 500 and the exception's message, where an HTTP server would answer a malformed
                ' request with a 4xx status.
                response = New StandInResponse(500, "text/plain; charset=utf-8", ex.Message)
            End Try
            WriteResponse(stream, response)
        End Using
    End Sub

    Private Shared Function ReadLine(ByVal stream As Stream) As String
        Dim bytes As New List(Of Byte)
        Do
            Dim b As Integer = stream.ReadByte()
            If b < 0 OrElse b = 10 Then Exit Do
            If b <> 13 Then bytes.Add(CByte(b))
        Loop
        Return Encoding.ASCII.GetString(bytes.ToArray())
    End Function

    Private Shared Function ReadRequest(ByVal stream As NetworkStream) As StandInRequest
        Dim request As New StandInRequest
        Dim request_line() As String = ReadLine(stream).Split(" "c)
        request.Method = request_line(0)
        request.Target = request_line(1)

        Dim line As String = ReadLine(stream)
        Do While line <> ""
            Dim colon As Integer = line.IndexOf(":"c)
            If colon > 0 Then request.Headers(line.Substring(0, colon).Trim()) = line.Substring(colon + 1).Trim()
            line = ReadLine(stream)
        Loop

        Dim address As Uri
        If request.Target.StartsWith("/") Then
            address = New Uri("http://" & request.Header("Host") & request.Target)
        Else
            address = New Uri(request.Target)
        End If
        request.Host = address.Host
        request.Path = address.AbsolutePath
        request.Query = Web.HttpUtility.ParseQueryString(address.Query)

        ' A client that waits for leave to send its body gets it at once.
        If request.Header("Expect").ToLower() = "100-continue" Then
            Dim go_on() As Byte = Encoding.ASCII.GetBytes("HTTP/1.1 100 Continue" & vbCrLf & vbCrLf)
            stream.Write(go_on, 0, go_on.Length)
        End If

        ' Only Content-Length frames a body here: a chunked body is not decoded, and a request
        ' without that header reads as an empty body.
        Dim length As Integer = 0
        Integer.TryParse(request.Header("Content-Length"), length)
        Dim body(length - 1) As Byte
        Dim read As Integer = 0
        Do While read < length
            Dim n As Integer = stream.Read(body, read, length - read)
            If n <= 0 Then Exit Do
            read += n
        Loop
        request.Body = Encoding.UTF8.GetString(body, 0, read)
        Return request
    End Function

    Private Shared Sub WriteResponse(ByVal stream As NetworkStream, ByVal response As StandInResponse)
        Dim body() As Byte = Encoding.UTF8.GetBytes(response.Body)
        Dim head As New StringBuilder
        head.Append("HTTP/1.1 " & response.Status & " " & Web.HttpWorkerRequest.GetStatusDescription(response.Status) & vbCrLf)
        head.Append("Content-Type: " & response.ContentType & vbCrLf)
        head.Append("Content-Length: " & body.Length & vbCrLf)
        For Each pair In response.Headers
            head.Append(pair.Key & ": " & pair.Value & vbCrLf)
        Next
        head.Append("Connection: close" & vbCrLf & vbCrLf)
        Dim head_bytes() As Byte = Encoding.ASCII.GetBytes(head.ToString())
        stream.Write(head_bytes, 0, head_bytes.Length)
        stream.Write(body, 0, body.Length)
        stream.Flush()
    End Sub

End Class
