' Tests ServerAPI against FixedReplyServer, an in-process HTTPS server on a loopback port whose
' certificate is built once per process. The server accepts connections on a background thread and
' serves each one on the thread pool. Serving means a TLS 1.2 handshake, parsing the request line
' and headers, and reading the body by Content-Length. The request is then recorded and one reply
' is taken from that path's queue. Each ServerAPITests instance builds its own server and a PF in
' a new temp folder, pointed there through servicePortalURL.
Imports System.IO
Imports System.Net
Imports System.Net.Security
Imports System.Net.Sockets
Imports System.Security.Cryptography
Imports System.Security.Cryptography.X509Certificates
Imports System.Text
Imports System.Threading
Imports System.Xml
Imports WeldeBex
Imports Xunit

' Several test classes of this assembly (PF, ServerAPI, TorviNia) point the client's settings in
' HKCU at their own local servers; run one test at a time so that none sees another's settings.
<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

''' <summary>
''' A local HTTPS server (self-signed certificate for 127.0.0.1) that answers each path with
''' fixed replies in turn, the last one repeating, and "ok" for any other path, with the
''' X-Omni-Status 0 that JSON calls read. It keeps every request: path, headers and body.
''' </summary>
Public Class FixedReplyServer
    Implements IDisposable

    ''' <summary>
    ''' One recorded request. Header names are matched ignoring case, as HTTP header names are
    ''' case-insensitive, so tests may look them up in any case.
    ''' </summary>
    Public Class Request
        Public Path As String
        Public Headers As New Dictionary(Of String, String)(StringComparer.OrdinalIgnoreCase)
        Public Body As String
    End Class

    Public ReadOnly Url As String
    Public ReadOnly Requests As New List(Of Request)
    ''' <summary>
    ''' Reply queues per path. Reply and Serve run on different threads, so every access takes a
    ''' SyncLock on this dictionary.
    ''' </summary>
    Private ReadOnly Replies As New Dictionary(Of String, Queue(Of String))
    Private ReadOnly Listener As TcpListener
    ''' <summary>
    ''' Built on first use and shared by every server instance, so each test does not generate its
    ''' own RSA key.
    ''' </summary>
    Private Shared ReadOnly Cert As X509Certificate2 = MakeCertificate()

    ''' <summary>
    ''' Builds a self-signed X.509 v3 certificate whose issuer and subject are the same CN, valid
    ''' from one day before now to one day after. The certificate and its RSA private key are packed
    ''' into PKCS#12 under the password "p". X509Certificate2 then loads it with the private key,
    ''' which AuthenticateAsServer needs.
    ''' </summary>
    Private Shared Function MakeCertificate() As X509Certificate2
        Dim rsa As New RSACryptoServiceProvider(2048)
        Dim cb As New Mono.Security.X509.X509CertificateBuilder(3)
        cb.SerialNumber = New Byte() {1, 2, 3, 4}
        cb.IssuerName = "CN=127.0.0.1"
        cb.SubjectName = "CN=127.0.0.1"
        cb.SubjectPublicKey = rsa
        cb.NotBefore = Now.AddDays(-1)
        cb.NotAfter = Now.AddDays(1)
        cb.Hash = "SHA256"
        Dim p12 As New Mono.Security.X509.PKCS12()
        p12.Password = "p"
        p12.AddCertificate(New Mono.Security.X509.X509Certificate(cb.Sign(rsa)))
        p12.AddPkcs8ShroudedKeyBag(rsa)
        Return New X509Certificate2(p12.GetBytes(), "p")
    End Function

    Public Sub New()
        ' Port 0 lets the system choose a free port, and Url is built from the number actually
        ' bound.
        Listener = New TcpListener(IPAddress.Loopback, 0)
        Listener.Start()
        Url = "https://127.0.0.1:" & CType(Listener.LocalEndpoint, IPEndPoint).Port
        ' A background thread does not keep the test process alive after the tests end.
        Dim t As New Thread(AddressOf AcceptLoop) With {.IsBackground = True}
        t.Start()
    End Sub

    ''' <summary>
    ''' Replaces any earlier queue for the path. Bodies are given in the order they are to be
    ''' served.
    ''' </summary>
    Public Sub Reply(ByVal path As String, ByVal ParamArray bodies() As String)
        SyncLock Replies
            Replies(path) = New Queue(Of String)(bodies)
        End SyncLock
    End Sub

    ''' <summary>
    ''' FindAll returns a new list built under the lock, so callers can enumerate it while Serve
    ''' keeps adding requests.
    ''' </summary>
    Public Function RequestsTo(ByVal path As String) As List(Of Request)
        SyncLock Requests
            Return Requests.FindAll(Function(r) r.Path = path)
        End SyncLock
    End Function

    ''' <summary>
    ''' Listener.Stop in Dispose makes AcceptTcpClient throw, which ends this loop through the empty
    ''' Catch.
    ''' </summary>
    Private Sub AcceptLoop()
        Try
            Do
                Dim c As TcpClient = Listener.AcceptTcpClient()
                ' Each connection is served on a pool thread, so a slow handshake does not hold up
                ' accepting the next client.
                ThreadPool.QueueUserWorkItem(Sub() Serve(c))
            Loop
        Catch ex As Exception
        End Try
    End Sub

    Private Sub Serve(ByVal c As TcpClient)
        Try
            Using c
                Dim s As New SslStream(c.GetStream())
                ' No client certificate is asked for, only TLS 1.2 is offered, and revocation is
                ' not checked.
                s.AuthenticateAsServer(Cert, False, System.Security.Authentication.SslProtocols.Tls12, False)
                Dim r As New StreamReader(s, Encoding.UTF8)
                ' A request line such as "POST /member/requesttoken/ HTTP/1.1" splits on spaces
                ' into method, path and version. Item 1 is the path.
                Dim req As New Request With {.Path = r.ReadLine().Split(" "c)(1)}
                Dim line As String = r.ReadLine()
                ' Headers end at the first empty line. VB compares Nothing as equal to "", so the
                ' loop also stops if the stream ends early.
                Do While line <> ""
                    Dim i As Integer = line.IndexOf(":")
                    ' Splitting at the first colon keeps values that contain colons, such as hosts
                    ' with ports, whole.
                    req.Headers(line.Substring(0, i)) = line.Substring(i + 1).Trim()
                    line = r.ReadLine()
                Loop
                ' Without Content-Length, len is 0 and buf(-1) declares an empty array, so the
                ' body becomes an empty string.
                Dim len As Integer = If(req.Headers.ContainsKey("Content-Length"), CInt(req.Headers("Content-Length")), 0)
                Dim buf(len - 1) As Char
                r.ReadBlock(buf, 0, len)
                req.Body = New String(buf)
                SyncLock Requests
                    Requests.Add(req)
                End SyncLock
                ' Paths with no queued replies get "ok".
                Dim body As String = "ok"
                SyncLock Replies
                    If Replies.ContainsKey(req.Path) Then
                        Dim q As Queue(Of String) = Replies(req.Path)
                        ' The last queued body is peeked instead of dequeued, so it repeats. With
                        ' replies A and B, the first request gets A, and the second and every
                        ' later one get B.
                        body = If(q.Count > 1, q.Dequeue(), q.Peek())
                    End If
                End SyncLock
                Dim b() As Byte = Encoding.UTF8.GetBytes(body)
                ' An exact Content-Length plus "Connection: close" tell the client where the reply
                ' ends. X-Omni-Status 0 is the header JSON calls read for their status.
                Dim head() As Byte = Encoding.ASCII.GetBytes("HTTP/1.1 200 OK" & vbCrLf & "Content-Type: text/xml" & vbCrLf & "X-Omni-Status: 0" & vbCrLf & "Content-Length: " & b.Length & vbCrLf & "Connection: close" & vbCrLf & vbCrLf)
                s.Write(head, 0, head.Length)
                s.Write(b, 0, b.Length)
                s.Flush()
            End Using
        Catch ex As Exception
        End Try
    End Sub

    ''' <summary>
    ''' Stops accepting, which ends AcceptLoop. Connections already on pool threads are still served
    ''' to the end.
    ''' </summary>
    Public Sub Dispose() Implements IDisposable.Dispose
        Listener.Stop()
    End Sub
End Class

''' <summary>
''' ServerAPI against a FixedReplyServer that stands as service portal, gateway and relay. The
''' settings the client keeps in the registry (values and per-user keys) are put back afterwards.
''' </summary>
Public Class ServerAPITests
    Implements IDisposable

    ''' <summary>
    ''' Field initialisers run before the constructor body, so the settings snapshot is taken before
    ''' NewPF or SetSettingValue write anything.
    ''' </summary>
    Private ReadOnly Saved As New SavedSettings
    Private ReadOnly Folder As String = Path.Combine(Path.GetTempPath(), "sapitest-" & Guid.NewGuid().ToString("N"))
    Private ReadOnly Server As New FixedReplyServer
    Private ReadOnly PF As PublicFunction

    Public Sub New()
        ' NewPF creates the temp folder with its Language subfolder, clears the shared wording
        ' table and returns a PF working there.
        PF = SavedSettings.NewPF(Folder)
        PF.SetSettingValue("servicePortalURL", Server.Url)
        ' The program's own way to accept the self-signed certificate of a host it was given.
        PF.SetPassSslError(Server.Url)
        Dim host As String = Server.Url.Substring("https://".Length)
        ' The gateway lookup answers with this server's own host, so gateway calls after it come
        ' back to the same server.
        Server.Reply("/member/requestservicegateway/", "<requestservicegateway><status>0</status><servicegateway>" & host & "</servicegateway></requestservicegateway>")
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        Server.Dispose()
        Saved.Restore(Folder)
    End Sub

    ''' <summary>
    ''' Builds an aaa reply with the given status and token, whose info relay, web relay and
    ''' chameleon database hosts all name this server. The optional "more" is inserted inside aaa
    ''' for extra elements such as validateid.
    ''' </summary>
    Private Function TokenReply(ByVal status As String, Optional ByVal token As String = "", Optional ByVal more As String = "") As String
        Dim host As String = Server.Url.Substring("https://".Length)
        Return "<aaa><status>" & status & "</status><token>" & token & "</token><inforelay>" & host & "</inforelay><webrelay>" & host & "</webrelay><chameleondb>" & host & "</chameleondb>" & more & "</aaa>"
    End Function

    <Fact>
    Public Sub RequestToken_PostsTheAaaBodyWithTheClientHeaders_AndKeepsTheToken()
        ' A single queued reply repeats, so any later token request would also get TOKEN-1.
        Server.Reply("/member/requesttoken/", TokenReply("0", "TOKEN-1"))
        Dim SAPI As ServerAPI = ServerAPI.GetServerAPI(PF, False, "")

        Dim r As ServerAPI_AAA.RequestToken_Return = SAPI.API_RequestToken4("alice@example.org", "pwhash", True)

        Assert.Equal(0, CInt(r.RequestToken_Status))
        Assert.Equal(ServerAPI_AAA.RequestTokenStatus.Success, r.RequestToken_Status)
        Assert.Equal("0", r.status)
        Assert.Equal("TOKEN-1", r.token)
        Assert.True(SAPI.IsConnected)
        Assert.Equal("TOKEN-1", SAPI.Token(1))
        Assert.Equal(Server.Url, SAPI.ServiceGatewayURL)
        Assert.Equal(Server.Url, SAPI.InfoRelayURL)

        ' The request body must be an aaa document carrying the user id, the password hash, the
        ' 24-character product key and a symmetrypwd element.
        Dim sent As FixedReplyServer.Request = Server.RequestsTo("/member/requesttoken/").Single()
        Dim doc As New XmlDocument
        doc.LoadXml(sent.Body)
        Assert.Equal("aaa", doc.DocumentElement.Name)
        Assert.Equal("alice@example.org", doc.SelectSingleNode("aaa/userid").InnerText)
        Assert.Equal("pwhash", doc.SelectSingleNode("aaa/hashpwd").InnerText)
        Assert.Equal(PF.ProductKeyLen24, doc.SelectSingleNode("aaa/progkey").InnerText)
        Assert.NotNull(doc.SelectSingleNode("aaa/symmetrypwd"))
        ' The header value itself begins with "Cookie=", and the session id follows later in it
        ' after ";sid=".
        Assert.StartsWith("Cookie=OMNISTORE_VER=1_0", sent.Headers("Cookie"))
        Assert.Contains(";sid=" & PF.SID, sent.Headers("Cookie"))
        Assert.Equal(PF.ClientVersion, sent.Headers("x-asc-sid-version"))
        Assert.True(sent.Headers.ContainsKey("x-asc-device-name"))
    End Sub

    <Theory>
    <InlineData("504", "", ServerAPI_AAA.RequestTokenStatus.OTP)>
    <InlineData("505", "", ServerAPI_AAA.RequestTokenStatus.NeedUnlock)>
    <InlineData("508", "", ServerAPI_AAA.RequestTokenStatus.Captcha)>
    <InlineData("508", "<validateid>V9</validateid><auxpasswordurl>https%3A%2F%2Fcaptcha.example%2Fimg</auxpasswordurl>", ServerAPI_AAA.RequestTokenStatus.CaptchaB)>
    <InlineData("2", "", ServerAPI_AAA.RequestTokenStatus.RequestToken_LoginFail)>
    Public Sub RequestToken_EachRefusalGetsItsStatus(ByVal status As String, ByVal more As String, ByVal expected As ServerAPI_AAA.RequestTokenStatus)
        ' Each case answers the token request with a refusal status. The 508 case that also
        ' carries validateid and auxpasswordurl maps to CaptchaB, while 508 alone maps to Captcha.
        Server.Reply("/member/requesttoken/", TokenReply(status, "", more))
        Dim SAPI As ServerAPI = ServerAPI.GetServerAPI(PF, False, "")

        Dim r As ServerAPI_AAA.RequestToken_Return = SAPI.API_RequestToken4("alice@example.org", "pwhash", True)

        Assert.Equal(expected, r.RequestToken_Status)
        Assert.Equal(status, r.status)
        Assert.False(SAPI.IsConnected)
        If more <> "" Then
            Assert.Equal("V9", r.validateid)
            ' The URL-encoded auxpasswordurl comes back decoded, with "?validateid=V9" appended.
            Assert.Equal("https://captcha.example/img?validateid=V9", r.Captcha_Url)
        End If
    End Sub

    <Fact>
    Public Sub RequestToken_WithThePortalUnreachable_IsNoNetwork()
        ' Binding to port 0 and stopping at once leaves a port number where nothing listens, so
        ' the portal connection is refused.
        Dim l As New TcpListener(IPAddress.Loopback, 0)
        l.Start()
        Dim closed As String = "https://127.0.0.1:" & CType(l.LocalEndpoint, IPEndPoint).Port
        l.Stop()
        PF.SetSettingValue("servicePortalURL", closed)
        Dim SAPI As ServerAPI = ServerAPI.GetServerAPI(PF, False, "")

        Dim r As ServerAPI_AAA.RequestToken_Return = SAPI.API_RequestToken4("alice@example.org", "pwhash", True)

        ' An unreachable portal maps to No_Network, which is a non-zero status, and no connection
        ' is kept.
        Assert.Equal(ServerAPI_AAA.RequestTokenStatus.No_Network, r.RequestToken_Status)
        Assert.NotEqual(0, CInt(r.RequestToken_Status))
        Assert.False(SAPI.IsConnected)
    End Sub

    <Fact>
    Public Sub RelayCall_WithARejectedToken_GetsANewTokenAndIsSentAgain()
        ' The first login gets TOKEN-1. The new request made after the rejection gets TOKEN-2.
        Server.Reply("/member/requesttoken/", TokenReply("0", "TOKEN-1"), TokenReply("0", "TOKEN-2"))
        ' Trace: the first sumfoldersize call carries TOKEN-1 and gets status 2. The client asks
        ' for a new token, receives TOKEN-2 and sends the call again, which gets status 0 with
        ' size 42, 3 files and scrip S2.
        Server.Reply("/fsentry/sumfoldersize/", "<sumfoldersize><status>2</status></sumfoldersize>", "<sumfoldersize><status>0</status><filecount>3</filecount><foldercount>1</foldercount><size>42</size><scrip>S2</scrip></sumfoldersize>")
        Dim SAPI As ServerAPI = ServerAPI.GetServerAPI(PF, False, "")
        SAPI.API_RequestToken4("alice@example.org", "pwhash", True)

        Dim r As ServerAPI.SumFolderSizeReturn = SAPI.API_SumFolderSize("123")

        Assert.Equal("0", r.status)
        Assert.Equal(42, r.size)
        Assert.Equal(3, r.filecount)
        Dim calls As List(Of FixedReplyServer.Request) = Server.RequestsTo("/fsentry/sumfoldersize/")
        Assert.Equal(2, calls.Count)
        Assert.Contains("<token>TOKEN-1</token>", calls(0).Body)
        Assert.Contains("<token>TOKEN-2</token>", calls(1).Body)
        ' The reply's scrip element ends up as etagString.
        Assert.Equal("S2", SAPI.etagString)
    End Sub

    <Fact>
    Public Sub RelayCall_ThatNeverGetsAReply_IsTriedThreeTimesAndFails()
        Server.Reply("/member/requesttoken/", TokenReply("0", "TOKEN-1"))
        ' "not xml" repeats for every request. The client sends the call three times, then returns
        ' with status left at Nothing.
        Server.Reply("/fsentry/sumfoldersize/", "not xml")
        Dim SAPI As ServerAPI = ServerAPI.GetServerAPI(PF, False, "")
        SAPI.API_RequestToken4("alice@example.org", "pwhash", True)

        Dim r As ServerAPI.SumFolderSizeReturn = SAPI.API_SumFolderSize("123")

        Assert.Null(r.status)
        Assert.Equal(3, Server.RequestsTo("/fsentry/sumfoldersize/").Count)
    End Sub

    <Fact>
    Public Sub MessageCentreUpdate_IsSignedAndSentAsJson_AndSucceedsOnSuccess()
        Server.Reply("/member/requesttoken/", TokenReply("0", "TOKEN-1"))
        ' The chameleon endpoint answers each request with a JSON Status of SUCCESS.
        Server.Reply("/chameleon/", "{""Status"":""SUCCESS""}")
        Dim SAPI As ServerAPI = ServerAPI.GetServerAPI(PF, False, "")
        SAPI.API_RequestToken4("alice@example.org", "pwhash", True)
        Dim item As New ServerAPI.API_Message_ListItemInfo With {.entryId = "e1", .isFolder = True, .type = 2}

        Assert.True(SAPI.API_Message_changeHadRead("p1", item, True))

        Dim sent As FixedReplyServer.Request = Server.RequestsTo("/chameleon/").Single()
        Assert.Equal("ChameleonDB.UpdateEntry", sent.Headers("X-Omni-Target"))
        Assert.Equal("TOKEN-1", sent.Headers("X-Omni-Token"))
        Assert.Equal("text/x-omni-json-1.0", sent.Headers("Content-Type"))
        Assert.Contains("message_to_alice@example.org_notify", sent.Body)
        ' Authorization: signature_method=HMAC-SHA1,timestamp=T,nonce=T,signature=S where S is the
        ' HMAC-SHA1 of the sorted, URL-encoded parameters under the product key.
        Dim parts As New Dictionary(Of String, String)
        ' Each comma-separated pair is cut at its first "=", so a value is kept whole even if it
        ' contains "=".
        For Each kv As String In sent.Headers("Authorization").Split(","c)
            parts(kv.Split("="c)(0)) = kv.Substring(kv.IndexOf("=") + 1)
        Next
        Assert.Equal("HMAC-SHA1", parts("signature_method"))
        ' The client uses the same value for nonce and timestamp.
        Assert.Equal(parts("timestamp"), parts("nonce"))
        ' HttpUtility.UrlEncode writes lower-case escapes such as %2b. The regex upper-cases them
        ' to %2B, so the expected text matches the encoding in the header.
        Dim upper As Func(Of String, String) = Function(v) Text.RegularExpressions.Regex.Replace(Web.HttpUtility.UrlEncode(v), "%[0-9a-f]{2}", Function(m) m.Value.ToUpper())
        ' The signed base is the parameters in alphabetical order (nonce, signature_method,
        ' timestamp), joined with & and URL-encoded as a whole.
        Dim signed As String = upper("nonce=" & parts("nonce") & "&signature_method=HMAC-SHA1&timestamp=" & parts("timestamp"))
        Dim mac As New HMACSHA1(Encoding.UTF8.GetBytes(PF.ProductKey))
        ' The HMAC-SHA1 is keyed with PF.ProductKey in UTF-8, and the result is Base64-encoded,
        ' then encoded the same way before comparing.
        Assert.Equal(upper(Convert.ToBase64String(mac.ComputeHash(Encoding.UTF8.GetBytes(signed)))), parts("signature"))
        Assert.Contains("""read"":true", sent.Body)

        ' False marks the message unread again.
        Assert.True(SAPI.API_Message_changeHadRead("p1", item, False))
        ' The newest request to /chameleon/ is the one just sent, marking the entry unread.
        Assert.Contains("""read"":false", Server.RequestsTo("/chameleon/").Last().Body)

        ' A notification entry carries each wording text it is given.
        Assert.True(SAPI.API_Message_PutWebNotificationEntry("bob@example.org", "Gift", "w1", "w2", "w3", "", "", "", Now))
        ' The notification entry is the newest request to /chameleon/. Its body must carry each
        ' non-empty wording text under its own key.
        Dim entry As String = Server.RequestsTo("/chameleon/").Last().Body
        Assert.Contains("""wording02"": ""w2""", entry)
        Assert.Contains("""wording03"": ""w3""", entry)
    End Sub

    <Fact>
    Public Sub RequestToken_WithAReplyHandedIn_TakesItsTokenWithoutAskingTheServer()
        Dim SAPI As ServerAPI = ServerAPI.GetServerAPI(PF, False, "")

        ' This overload takes a reply document rather than credentials, so it parses the given XML
        ' instead of posting. The userid element in it becomes NowUserID.
        Dim r As ServerAPI_AAA.RequestToken_Return = SAPI.API_RequestToken4(TokenReply("0", "TOKEN-SSO", "<userid>bob@example.org</userid>"), True)

        Assert.Equal(ServerAPI_AAA.RequestTokenStatus.OK, r.RequestToken_Status)
        Assert.Equal("TOKEN-SSO", r.token)
        Assert.Equal("bob@example.org", SAPI.NowUserID)
        ' No token request reached the server, which shows the reply handed in was used as it
        ' stood.
        Assert.Empty(Server.RequestsTo("/member/requesttoken/"))
    End Sub
End Class
