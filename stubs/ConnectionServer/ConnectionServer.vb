' Stand-in for the Connection Server's REST API (/view-vlsi/rest/v1/), a server that is not to be had
' here. It listens with HTTPS on 127.0.0.1 at the port named first on its command line, with a
' self-signed certificate that it makes at start, and serves the users and pools of the JSON file
' named second, read anew for each request: login, queryservice/DesktopSummaryView, desktop/get,
' queryservice/create (the MachineDetailsView query on desktopData.id) and queryservice/delete.
Imports System.IO
Imports System.Net
Imports System.Net.Security
Imports System.Net.Sockets
Imports System.Security.Authentication
Imports System.Security.Cryptography
Imports System.Security.Cryptography.X509Certificates
Imports System.Text
Imports System.Web.Script.Serialization

Module ConnectionServer
    Private ReadOnly json As New JavaScriptSerializer
    Private datafile As String
    ' Maps a session cookie to the CSRF token handed out with it.
    Private ReadOnly sessions As New Dictionary(Of String, String)
    Private ReadOnly queries As New HashSet(Of String)

    Sub Main(args As String())
        datafile = args(1)
        Dim certificate = MakeCertificate()
        Dim listener As New TcpListener(IPAddress.Loopback, CInt(args(0)))
        listener.Start()
        Console.WriteLine("Listening on https://localhost:" & args(0) & ", certificate thumbprint " & certificate.Thumbprint)
        Do
            Dim client = listener.AcceptTcpClient()
            Threading.ThreadPool.QueueUserWorkItem(Sub() Serve(client, certificate))
        Loop
    End Sub

    Private Function MakeCertificate() As X509Certificate2
        Dim key As New RSACryptoServiceProvider(2048)
        Dim builder As New Mono.Security.X509.X509CertificateBuilder(3) With {
            .SerialNumber = Guid.NewGuid().ToByteArray(), .IssuerName = "CN=localhost", .SubjectName = "CN=localhost",
            .SubjectPublicKey = key, .NotBefore = Date.UtcNow.AddDays(-1), .NotAfter = Date.UtcNow.AddYears(1), .Hash = "SHA256"}
        Dim pkcs12 As New Mono.Security.X509.PKCS12 With {.Password = "stand-in"}
        pkcs12.AddCertificate(New Mono.Security.X509.X509Certificate(builder.Sign(key)))
        pkcs12.AddPkcs8ShroudedKeyBag(key)
        Return New X509Certificate2(pkcs12.GetBytes(), "stand-in")
    End Function

    ' Answers one HTTP request on the connection, then closes it.
    Private Sub Serve(client As TcpClient, certificate As X509Certificate2)
        Try
            Using tls As New SslStream(client.GetStream())
                tls.AuthenticateAsServer(certificate, False, SslProtocols.Tls12, False)
                Dim head As String = ""
                ' The request head is read byte by byte up to the blank line, and the body only by
                ' Content-Length, so a chunked request body is never read, whereas an HTTP/1.1
                ' server must accept chunked transfer coding.
                Do Until head.EndsWith(vbCrLf & vbCrLf)
                    Dim b = tls.ReadByte()
                    If b < 0 Then Return
                    head &= ChrW(b)
                Loop
                Dim lines = head.Split({vbCrLf}, StringSplitOptions.RemoveEmptyEntries)
                Dim request = lines(0).Split(" "c)
                Dim headers As New Dictionary(Of String, String)(StringComparer.OrdinalIgnoreCase)
                For Each line In lines.Skip(1)
                    headers(line.Substring(0, line.IndexOf(":"c))) = line.Substring(line.IndexOf(":"c) + 1).Trim()
                Next
                Dim body(If(headers.ContainsKey("Content-Length"), CInt(headers("Content-Length")), 0) - 1) As Byte
                Dim count = 0
                While count < body.Length
                    count += tls.Read(body, count, body.Length - count)
                End While
                Dim status = "200 OK", extra = "", reply As String
                SyncLock sessions
                    reply = Answer(request(0), New Uri("https://localhost" & request(1)), headers, Encoding.UTF8.GetString(body), status, extra)
                End SyncLock
                Console.WriteLine(request(0) & " " & request(1) & " " & status)
                Dim content = Encoding.UTF8.GetBytes(reply)
                ' Each connection answers exactly one request and then closes, where an HTTP/1.1
                ' server keeps the connection open for further requests by default; a client must
                ' therefore open a new connection for every call.
                Dim response = Encoding.ASCII.GetBytes("HTTP/1.1 " & status & vbCrLf & "Content-Type: application/json" & vbCrLf & "Content-Length: " & content.Length & vbCrLf & "Connection: close" & vbCrLf & extra & vbCrLf)
                tls.Write(response, 0, response.Length)
                tls.Write(content, 0, content.Length)
            End Using
        Catch ex As Exception
            Console.WriteLine("Connection dropped: " & ex.Message)
        Finally
            client.Close()
        End Try
    End Sub

    Private Function Answer(method As String, url As Uri, headers As Dictionary(Of String, String), body As String, ByRef status As String, ByRef extra As String) As String
        Dim path = url.AbsolutePath.Replace("/view-vlsi/rest/v1/", "")
        Dim id = Uri.UnescapeDataString(url.Query.Replace("?id=", ""))
        ' The data file is read anew for every request, so an edit shows at the next call.
        Dim data = json.Deserialize(Of Dictionary(Of String, Object))(File.ReadAllText(datafile))
        Dim pools As ArrayList = data("pools")
        If path = "login" And method = "POST" Then
            Dim login = json.Deserialize(Of Dictionary(Of String, String))(body)
            For Each user In data("users")
                If user("user") = login("domain") & "\" & login("username") And user("password") = login("password") Then
                    Dim session = Guid.NewGuid().ToString("N")
                    sessions(session) = Guid.NewGuid().ToString("N")
                    extra = "Set-Cookie: JSESSIONID=" & session & "; Path=/; Secure; HttpOnly" & vbCrLf & "CSRFToken: " & sessions(session) & vbCrLf
                    Return "{}"
                End If
            Next
            Return Refuse(status, "401 Unauthorized", "Invalid user name or password")
        End If
        ' Every other call needs the session cookie and the CSRF token that came with it.
        Dim cookie = If(headers.ContainsKey("Cookie"), headers("Cookie"), "").Split(";"c).Select(Function(c) c.Trim()).FirstOrDefault(Function(c) c.StartsWith("JSESSIONID="))
        Dim token As String = Nothing
        If cookie Is Nothing OrElse Not sessions.TryGetValue(cookie.Substring(11), token) OrElse Not headers.ContainsKey("CSRFToken") OrElse headers("CSRFToken") <> token Then
            Return Refuse(status, "401 Unauthorized", "Not authenticated")
        End If
        Select Case method & " " & path
            Case "GET queryservice/DesktopSummaryView"
                Return json.Serialize(New With {.results = pools.Cast(Of Dictionary(Of String, Object)).Select(Function(p) New With {.id = p("id"), .desktopSummaryData = New With {.name = p("name"), .enabled = p("enabled"), .source = p("source")}})})
            Case "GET desktop/get"
                For Each p In pools
                    If p("id") = id Then Return json.Serialize(New With {.id = p("id"), .base = New With {.name = p("name")}, .automatedDesktopData = New With {.virtualCenterNamesData = New With {.parentVmPath = p("parentVmPath"), .snapshotPath = p("snapshotPath"), .hostOrClusterPath = p("hostOrClusterPath"), .datacenterPath = p("datacenterPath")}}})
                Next
            Case "POST queryservice/create"
                Dim filter = json.Deserialize(Of Dictionary(Of String, Object))(body)("filter")
                ' Only a filter on desktopData.id is answered here; any other filter falls through
                ' to the 404 refusal below.
                If filter("memberName") = "desktopData.id" Then
                    Dim queryid = Guid.NewGuid().ToString("N")
                    queries.Add(queryid)
                    Dim machines As New List(Of Object)
                    For Each p In pools
                        If p("id") = filter("value") Then machines.AddRange(CType(p("machines"), ArrayList).Cast(Of Object).Select(Function(m) New With {.data = New With {.name = m}}))
                    Next
                    Return json.Serialize(New With {.id = queryid, .results = machines})
                End If
            Case "GET queryservice/delete"
                If queries.Remove(id) Then Return "{}"
        End Select
        Return Refuse(status, "404 Not Found", "No such resource")
    End Function

    Private Function Refuse(ByRef status As String, refusal As String, message As String) As String
        status = refusal
        Return json.Serialize(New With {.errorMessage = message})
    End Function
End Module
