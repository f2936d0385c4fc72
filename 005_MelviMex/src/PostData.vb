' Sends a request string of the form "uri;body" to a server over HTTP or HTTPS and leaves either
' the reply text or an error text in the public rstr field. The constructor stores the request
' string and the client identity. Callers can then set the public cookie fields and flags, call
' PostDataByAPProxy or ResponseReceived, and read rstr afterwards. Both methods read proxy
' settings from the current user's registry, build a Cookie header from the identity fields, and
' report log lines and failures through the PostDataError event. ResponseReceived also records the
' timing of each exchange in LastCmdTimeStr, which the next call on the same instance sends back
' in its cookie.
Imports System
Imports System.IO
Imports System.Text
Imports System.Net
Imports Microsoft.Win32
Imports System.Security.Cryptography
Imports LibraryWow
Imports System.Globalization

Public Class PostData

    ''' <summary>
    ''' Everything before the first semicolon is the URI and everything after it is the body, so the
    ''' body may itself contain semicolons.
    ''' </summary>
    Private actionstr As String = ""
    ''' <summary>
    ''' After a successful ResponseReceived this holds "uri;startSeconds;durationMs;length". The
    ''' next call sends the first four parts as the a, t, d and l cookie values, but only when
    ''' splitting on semicolons gives at least four parts.
    ''' </summary>
    Public LastCmdTimeStr As String = ""
    ''' <summary>
    ''' Starts as WaitRstr and is overwritten when a request finishes, either with the reply or with
    ''' a message starting "ToYoStoreServerError". No method shown resets it to WaitRstr before a
    ''' second call.
    ''' </summary>
    Public rstr As String
    Public WaitRstr As String = "Waiting R"
    ''' <summary>
    ''' Takes effect only when UseHttpsConn is False; with HTTPS the body and the reply pass through
    ''' unencrypted.
    ''' </summary>
    Private UseAESPostdata As Boolean
    ''' <summary>
    ''' Only the text before the first dot is used, and it must convert to an integer. For example,
    ''' "1.2" gives 1 and selects the cookie header, while "0.9" gives 0 and selects the
    ''' protocol-version header.
    ''' </summary>
    Private APIVersion As String = ""
    Private ClientVersion As String
    ''' <summary>
    ''' Used both for log lines (isError False) and for failures (isError True), so handlers must
    ''' check the flag.
    ''' </summary>
    Public Event PostDataError(ByVal ErrorMsg As String, ByVal isError As Boolean)

    ''' <summary>
    ''' Caps how many characters of the sent body and of the reply are copied into log events.
    ''' </summary>
    Private MaxLogReturnLen As Integer = 1024
    ''' <summary>
    ''' In seconds. It is multiplied by 1000 for HttpWebRequest.Timeout, so the default of 10
    ''' becomes 10000 ms.
    ''' </summary>
    Private TimeOut As Integer = 10
    Private ClientType As String = ""

    Public BRIVETIX_MANU As String = ""
    Public BRIVETIX_PROD As String = ""
    Public OS_VER As String = ""
    Public SID As String = ""
    Public SkuNumber As String = ""

    Public RequestPercentMode As Boolean = False
    ''' <summary>
    ''' Chunk size in bytes for percent-mode uploads. A 2500-byte body is written as 1024, 1024 and
    ''' 452 bytes.
    ''' </summary>
    Private RequestPercentModeBufferLen As Integer = 1024
    ''' <summary>
    ''' Checked before each percent-mode chunk. Setting it True stops further writes to the request
    ''' stream.
    ''' </summary>
    Public RequestPercentMode_StopPostData As Boolean = False

    Public logit As Boolean = False
    Public UseHttpsConn As Boolean = True

    ''' <summary>
    ''' Updated only by the percent-mode upload loop in ResponseReceived, and readable through
    ''' NowPostRequestPercent.
    ''' </summary>
    Private inNowPostRequestPercent As Integer = 0

    ''' <summary>
    ''' rstr starts at WaitRstr, so a caller polling rstr can tell that no reply has arrived yet.
    ''' inTimeOut is in seconds.
    ''' </summary>
    Public Sub New(ByVal InActionstr As String, ByVal UseAES As Boolean, ByVal inAPIVersion As String, ByVal inClientVersion As String, ByVal inClientType As String, ByVal inSID As String, ByVal inSkuNumber As String, Optional ByVal inTimeOut As Integer = 10, Optional ByVal inRequestPercentMode As Boolean = False)
        UseAESPostdata = UseAES
        APIVersion = inAPIVersion
        ClientVersion = inClientVersion
        actionstr = InActionstr
        rstr = WaitRstr
        TimeOut = inTimeOut

        ClientType = inClientType
        SID = inSID
        SkuNumber = inSkuNumber

        RequestPercentMode = inRequestPercentMode
    End Sub


    ''' <summary>
    ''' Clears only the string fields. Afterwards rstr is empty and no longer equals WaitRstr.
    ''' </summary>
    Public Sub Dispose()
        APIVersion = ""
        ClientVersion = ""
        actionstr = ""
        rstr = ""
        ClientType = ""
    End Sub

    ''' <summary>
    ''' Shared across all instances. The first read of System_OSPlatformIsX64 fills both fields, and
    ''' every later read returns OPIs64 without touching the registry.
    ''' </summary>
    Friend Shared HadGetOP6432 As Boolean = False
    Friend Shared OPIs64 As Boolean = False

    ''' <summary>
    ''' Treats the OS as 64-bit when the "ProgramFilesDir (x86)" value is non-empty, either under
    ''' CurrentVersion or under its Wow6432Node copy. Any exception, such as a missing key making
    ''' OpenSubKey return Nothing, yields False, and that False is cached as well.
    ''' </summary>
    Public ReadOnly Property System_OSPlatformIsX64() As Boolean
        Get
            If HadGetOP6432 = True Then
                Return OPIs64
            End If

            ' Assigns the property's implicit return value, which End Get returns when no Return
            ' statement runs.
            System_OSPlatformIsX64 = False

            Try
                Dim GetProgramFilesDir_x86 As String = ""
                GetProgramFilesDir_x86 = CStr(Registry.LocalMachine.OpenSubKey("SOFTWARE\Microsoft\Windows\CurrentVersion", False).GetValue("ProgramFilesDir (x86)", ""))
                If GetProgramFilesDir_x86 = "" Then
                    GetProgramFilesDir_x86 = CStr(Registry.LocalMachine.OpenSubKey("SOFTWARE\Wow6432Node\Microsoft\Windows\CurrentVersion", False).GetValue("ProgramFilesDir (x86)", ""))
                    If GetProgramFilesDir_x86 = "" Then
                        System_OSPlatformIsX64 = False
                    Else
                        System_OSPlatformIsX64 = True
                    End If
                Else
                    System_OSPlatformIsX64 = True
                End If
            Catch ex As Exception
                System_OSPlatformIsX64 = False
            End Try

            HadGetOP6432 = True
            OPIs64 = System_OSPlatformIsX64
        End Get
    End Property


    ''' <summary>
    ''' ResponseReceived does not reset the backing field before an upload, so a caller that polls
    ''' this property can set it to 0 first.
    ''' </summary>
    Public Property NowPostRequestPercent() As Integer
        Get
            Return inNowPostRequestPercent
        End Get
        Set(ByVal value As Integer)
            inNowPostRequestPercent = value
        End Set
    End Property


    ''' <summary>
    ''' Splits actionstr into URI and body and POSTs the body as UTF-8 with an identity cookie in
    ''' which a, t, d and l are empty. It stores the reply in rstr. Unlike ResponseReceived, it does
    ''' no encryption or https rewriting, does not choose GET for an empty body, and does not update
    ''' LastCmdTimeStr.
    ''' </summary>
    Public Sub PostDataByAPProxy()
        Dim tactionstr As String
        tactionstr = actionstr
        Dim uri As String = tactionstr.Split(";")(0)
        Dim postData As String = actionstr.Substring(actionstr.IndexOf(";") + 1)

        Dim request As New System.Net.WebClient()
        Dim newheaders As New System.Text.StringBuilder("")
        newheaders.Append("Cookie=OMNISTORE_VER=1_0;a=")
        newheaders.Append("")
        newheaders.Append(";t=")
        newheaders.Append("")
        newheaders.Append(";d=")
        newheaders.Append("")
        newheaders.Append(";l=")
        newheaders.Append("")
        newheaders.Append(";c=")
        newheaders.Append(ClientType)
        newheaders.Append(";v=" & ClientVersion)
        newheaders.Append(";BRIVETIX_MANU=")
        newheaders.Append(BRIVETIX_MANU)
        newheaders.Append(";BRIVETIX_PROD=")
        newheaders.Append(BRIVETIX_PROD)
        newheaders.Append(";OS_VER=")
        newheaders.Append(OS_VER)
        newheaders.Append(";sid=")
        newheaders.Append(SID)
        newheaders.Append(";x-skunum=")
        newheaders.Append(SkuNumber)

        request.Headers.Add(HttpRequestHeader.Cookie, newheaders.ToString)


        Dim Proxyip As String = ""
        Dim ProxyPort As String = ""
        Dim ProxyUid As String = ""
        Dim ProxyPswd As String = ""

        Dim iwebp As WebProxy = Nothing

        ' A missing UseProxy value defaults to "A", and uppercasing lets "n" and "a" match. This
        ' read sits outside the Try below, so an exception here reaches the caller instead of
        ' being written to rstr.
        Dim tUseProxy As String = CType(Registry.CurrentUser.OpenSubKey("SOFTWARE\OBSAZA\OmniStore\YoStore").GetValue("UseProxy", "A"), String)
        tUseProxy = tUseProxy.ToUpper(CultureInfo.CurrentCulture)

        ' "N" means a direct connection, "A" means the system default proxy, and any other value
        ' means a manual proxy built from ProxyUrl, ProxyPort, ProxyUID and ProxyPassword.
        If tUseProxy = "N" Then
            iwebp = Nothing
            request.Proxy = Nothing
        ElseIf tUseProxy = "A" Then
            AutoProxy(request)
        Else
            Proxyip = CType(Registry.CurrentUser.OpenSubKey("SOFTWARE\OBSAZA\OmniStore\YoStore").GetValue("ProxyUrl", ""), String)
            ProxyPort = CType(Registry.CurrentUser.OpenSubKey("SOFTWARE\OBSAZA\OmniStore\YoStore").GetValue("ProxyPort", ""), String)
            ProxyUid = CType(Registry.CurrentUser.OpenSubKey("SOFTWARE\OBSAZA\OmniStore\YoStore").GetValue("ProxyUID", ""), String)
            ProxyPswd = CType(Registry.CurrentUser.OpenSubKey("SOFTWARE\OBSAZA\OmniStore\YoStore").GetValue("ProxyPassword", ""), String)

            iwebp = New WebProxy
            If iwebp Is Nothing Then
                request.Proxy = Nothing
            Else
                ' An empty ProxyUrl falls back to no proxy. The port is used only when it is
                ' numeric: "8080" gives port 8080, while "abc" gives a proxy built from the URL
                ' alone.
                If Proxyip = "" Then
                    request.Proxy = Nothing
                Else
                    If ProxyPort = "" Then
                        iwebp = New WebProxy(Proxyip)
                    Else
                        If IsNumeric(ProxyPort) Then
                            iwebp = New WebProxy(Proxyip, CInt(ProxyPort))
                        Else
                            iwebp = New WebProxy(Proxyip)
                        End If
                    End If
                    If ProxyUid = "" Then
                    Else
                        iwebp.Credentials = New System.Net.NetworkCredential(ProxyUid, ProxyPswd)
                    End If

                    ' This is a process-wide ServicePointManager setting. From now on every later
                    ' request in the process sends its body without waiting for a 100-Continue
                    ' reply.
                    System.Net.ServicePointManager.Expect100Continue = False
                    request.Proxy = iwebp
                End If
            End If
        End If

        Dim parameters As Byte() = System.Text.Encoding.ASCII.GetBytes(postData)

        Try
            Dim MyPostUri As System.Uri
            MyPostUri = New System.Uri(uri)
            Dim WebReq As System.Net.HttpWebRequest
            WebReq = CType(WebRequest.Create(MyPostUri), HttpWebRequest)
            MyPostUri = Nothing
            ' Converts seconds to the milliseconds that HttpWebRequest expects.
            WebReq.Timeout = (TimeOut * 1000)
            WebReq.Headers.Add("Cookie", newheaders.ToString())

            Dim encoding As New System.Text.UTF8Encoding()
            Dim postByteArray() As Byte
            Dim myhttpWebResponse As HttpWebResponse = Nothing
            Dim sr As StreamReader = Nothing
            Dim postStream As System.IO.Stream

            WebReq.Method = "POST"

            ' The proxy mode is applied again to the HttpWebRequest. In mode "N" iwebp is still
            ' Nothing, so the request goes direct.
            If tUseProxy = "A" Then
                AutoProxy(WebReq)
            Else
                WebReq.Proxy = iwebp
            End If

            postByteArray = System.Text.Encoding.UTF8.GetBytes(postData)

            ' Content-Length is set only for a non-empty body.
            If postByteArray.Length > 0 Then
                WebReq.ContentLength = postByteArray.Length
            End If
            ' Errors while opening or writing the request stream are swallowed here, so the
            ' outcome of the call is decided by GetResponse below.
            Try
                postStream = WebReq.GetRequestStream()
                Try
                    postStream.Write(postByteArray, 0, postByteArray.Length)
                Catch ex As Exception
                End Try
                postStream.Close()
            Catch ex As Exception
            End Try
            postByteArray = Nothing
            postStream = Nothing

            ' The reply is read as UTF-8 straight into rstr, with no wrapping and no logging.
            myhttpWebResponse = CType(WebReq.GetResponse(), HttpWebResponse)
            Try
                sr = New StreamReader(myhttpWebResponse.GetResponseStream, encoding)
                rstr = sr.ReadToEnd()
            Finally
                If sr IsNot Nothing Then sr.Close()
                myhttpWebResponse.Close()
            End Try
        Catch webex As WebException
            ' Closing the error response releases its connection. Each RaiseEvent is wrapped in
            ' its own Try, so an exception thrown by a handler cannot escape this method.
            If webex.Response IsNot Nothing Then webex.Response.Close()
            rstr = "ToYoStoreServerError:ReceiveFailure=>" & webex.Message
            Try
                RaiseEvent PostDataError("postData WebException:" & webex.Message, True)
            Catch ex As Exception
            End Try
        Catch ex As Exception
            rstr = "ToYoStoreServerError=>" & ex.Message
            Try
                RaiseEvent PostDataError("postData Err:" & ex.Message, True)
            Catch ex1 As Exception
            End Try
            Return
        Finally
        End Try
    End Sub

    ''' <summary>
    ''' Both overloads assign the system default proxy from WebRequest.DefaultWebProxy.
    ''' </summary>
    Public Sub AutoProxy(ByRef request As WebClient)
        request.Proxy = System.Net.WebRequest.DefaultWebProxy
    End Sub
    Public Sub AutoProxy(ByRef request As HttpWebRequest)
        request.Proxy = System.Net.WebRequest.DefaultWebProxy
    End Sub
    ''' <summary>
    ''' This is the main exchange. It logs and optionally encrypts the body, then builds the request
    ''' with its proxy and header, uploads the body (throttled, chunked with progress, or whole) and
    ''' reads the reply. After that it records timing in LastCmdTimeStr, optionally decrypts, logs,
    ''' wraps the reply in an element named after the URI, and stores the result in rstr.
    ''' </summary>
    Public Sub ResponseReceived()
        Dim tactionstr As String
        Dim strResponse As String
        Dim myCRijndael As CRijndael
        tactionstr = actionstr
        Dim uri As String = tactionstr.Split(";")(0)
        Dim postData As String = actionstr.Substring(actionstr.IndexOf(";") + 1)

        Dim request As HttpWebRequest

        ' The log shows the plain body before any encryption, cut to MaxLogReturnLen characters
        ' (1024 by default).
        If postData.Length > MaxLogReturnLen Then
            RaiseEvent PostDataError("postData Send Data:" & postData.Substring(0, MaxLogReturnLen), False)
        Else
            RaiseEvent PostDataError("postData Send Data:" & postData, False)
        End If
        strResponse = ""

        If UseHttpsConn = True Then
        Else
            ' If encryption throws, the exception is swallowed and the body is sent unencrypted.
            Try
                If UseAESPostdata Then
                    myCRijndael = New CRijndael
                    postData = myCRijndael.StringEncrypt(postData, "")
                End If
            Catch ex As Exception
            Finally
                myCRijndael = Nothing
            End Try
        End If

        Try
            Dim starttimeClock As DateTime
            Dim endtimeClock As DateTime
            Dim startnowtimeClock As DateTime
            Dim encoding As System.Text.Encoding
            Dim myhttpWebResponse As HttpWebResponse
            Dim sr As StreamReader
            Dim tuseproxystr As String
            Dim postByteArray() As Byte
            Dim i As Integer
            Dim pstream As System.IO.Stream

            If UseHttpsConn Then
                If uri.StartsWith("http://", StringComparison.OrdinalIgnoreCase) Then
                    uri = "https://" & uri.Substring(7)
                End If
            End If

            Dim MyPostUri As System.Uri
            MyPostUri = New System.Uri(uri)
            request = CType(WebRequest.Create(MyPostUri), HttpWebRequest)
            MyPostUri = Nothing
            request.Timeout = (TimeOut * 1000)
            request.UserAgent = "Mozilla/5.0 (Windows; U; Windows NT 5.1; en-US; rv:1.8.1.13) Gecko/20080311 Firefox/2.0.0.13"

            Dim Proxyip As String = ""
            Dim ProxyPort As String = ""
            Dim ProxyUid As String = ""
            Dim ProxyDomain As String = ""
            Dim ProxyPswd As String = ""

            Dim wp As WebProxy = Nothing
            ' Uses the same modes as PostDataByAPProxy, but here a missing registry key is caught
            ' below and ends as "ToYoStoreServerError 2=>" in rstr.
            tuseproxystr = CType(Registry.CurrentUser.OpenSubKey("SOFTWARE\OBSAZA\OmniStore\YoStore").GetValue("UseProxy", "A"), String)
            tuseproxystr = tuseproxystr.ToUpper(CultureInfo.CurrentCulture)

            If tuseproxystr = "N" Then
                wp = Nothing
                request.Proxy = wp
            ElseIf tuseproxystr = "A" Then
                AutoProxy(request)
            Else
                Proxyip = CType(Registry.CurrentUser.OpenSubKey("SOFTWARE\OBSAZA\OmniStore\YoStore").GetValue("ProxyUrl", ""), String)
                ProxyPort = CType(Registry.CurrentUser.OpenSubKey("SOFTWARE\OBSAZA\OmniStore\YoStore").GetValue("ProxyPort", ""), String)
                ProxyUid = CType(Registry.CurrentUser.OpenSubKey("SOFTWARE\OBSAZA\OmniStore\YoStore").GetValue("ProxyUID", ""), String)

                If ProxyUid.IndexOf("\") > 0 Then
                    ProxyDomain = ProxyUid.Split("\")(0)
                    ProxyUid = ProxyUid.Split("\")(1)
                End If

                ProxyPswd = CType(Registry.CurrentUser.OpenSubKey("SOFTWARE\OBSAZA\OmniStore\YoStore").GetValue("ProxyPassword", ""), String)
                wp = New WebProxy

                If wp Is Nothing Then
                    request.Proxy = Nothing
                Else
                    If Proxyip = "" Then
                        request.Proxy = Nothing
                    Else
                        If ProxyPort = "" Then
                            wp = New WebProxy(Proxyip)
                        Else
                            If IsNumeric(ProxyPort) Then
                                wp = New WebProxy(Proxyip, CInt(ProxyPort))
                            Else
                                wp = New WebProxy(Proxyip)
                            End If
                        End If

                        If ProxyUid = "" Then
                        Else
                            If ProxyDomain = "" Then
                                wp.Credentials = New System.Net.NetworkCredential(ProxyUid, ProxyPswd)
                            Else
                                wp.Credentials = New System.Net.NetworkCredential(ProxyUid, ProxyPswd, ProxyDomain)
                            End If
                        End If
                        request.Proxy = wp
                    End If
                End If
            End If

            ' An empty body, after any encryption, turns the request into a GET.
            If postData.Length > 0 Then
                request.Method = "POST"
            Else
                request.Method = "GET"
            End If

            ' A non-numeric or empty major version makes CInt throw, which the outer catch turns
            ' into "ToYoStoreServerError 2=>" in rstr.
            If CInt(APIVersion.Split(".")(0)) >= 1 Then
                Dim strb As StringBuilder
                strb = New StringBuilder("")

                ' On a fresh instance LastCmdTimeStr is empty, splits into one part, and the
                ' shorter cookie without a, t, d and l is sent.
                If LastCmdTimeStr.Split(";").Length >= 4 Then
                    strb.Append("Cookie=OMNISTORE_VER=1_0;a=")
                    strb.Append(LastCmdTimeStr.Split(";").GetValue(0))
                    strb.Append(";t=")
                    strb.Append(LastCmdTimeStr.Split(";").GetValue(1))
                    strb.Append(";d=")
                    strb.Append(LastCmdTimeStr.Split(";").GetValue(2))
                    strb.Append(";l=")
                    strb.Append(LastCmdTimeStr.Split(";").GetValue(3))
                    strb.Append(";c=")
                    strb.Append(ClientType)
                    strb.Append(";v=" & ClientVersion)
                    strb.Append(";BRIVETIX_MANU=")
                    strb.Append(BRIVETIX_MANU)
                    strb.Append(";BRIVETIX_PROD=")
                    strb.Append(BRIVETIX_PROD)
                    strb.Append(";OS_VER=")
                    strb.Append(OS_VER)
                    strb.Append(";sid=")
                    strb.Append(SID)
                    strb.Append(";x-skunum=")
                    strb.Append(SkuNumber)

                    request.Headers.Add("Cookie", strb.ToString)
                Else
                    strb.Append("Cookie=OMNISTORE_VER=1_0")
                    strb.Append(";c=")
                    strb.Append(ClientType)
                    strb.Append(";v=" & ClientVersion)
                    strb.Append(";BRIVETIX_MANU=")
                    strb.Append(BRIVETIX_MANU)
                    strb.Append(";BRIVETIX_PROD=")
                    strb.Append(BRIVETIX_PROD)
                    strb.Append(";OS_VER=")
                    strb.Append(OS_VER)
                    strb.Append(";sid=")
                    strb.Append(SID)
                    strb.Append(";x-skunum=")
                    strb.Append(SkuNumber)

                    request.Headers.Add("Cookie", strb.ToString)
                End If
                strb = Nothing
            Else
                request.Headers.Add("x-omnistore-protocal-version", "0.9")
            End If

            ' The reply is decoded as UTF-8, the same encoding the request body is sent in.
            encoding = New System.Text.UTF8Encoding()
            myhttpWebResponse = Nothing
            sr = Nothing

            Try
                If (request.Method = "POST") Then
                    postByteArray = System.Text.Encoding.UTF8.GetBytes(postData)
                    If postByteArray.Length > 0 Then
                        request.ContentLength = postByteArray.Length
                    End If

                    ' The start time is taken before the upload, so the duration recorded later
                    ' covers the upload, the server's work and the reply read.
                    starttimeClock = Now
                    Try
                        Dim ipostspeed As Integer = 0
                        Try
                            ' A missing or unconvertible UploadSpeedInKbps leaves 0, which
                            ' disables throttling. Only values from 1 to 1999 throttle.
                            ipostspeed = CType(Registry.CurrentUser.OpenSubKey("SOFTWARE\OBSAZA\OmniStore\YoStore").GetValue("UploadSpeedInKbps", "0"), Integer)
                        Catch exInSet As Exception
                        End Try

                        If ipostspeed > 0 And ipostspeed < 2000 Then
                            pstream = request.GetRequestStream()
                            Dim sleepTime As Integer
                            sleepTime = ipostspeed
                            ' Writes 1024-byte chunks and sleeps CInt(1000 / speed) ms after each
                            ' one. With speed 100 and a 2500-byte body, it writes 1024, 1024 and
                            ' 452 bytes with three 10 ms pauses. In this path percent mode is
                            ' ignored and no progress is recorded.
                            For i = 0 To postByteArray.Length - 1 Step 1024
                                If postByteArray.Length - i < 1024 Then
                                    pstream.Write(postByteArray, i, postByteArray.Length - i)
                                Else
                                    pstream.Write(postByteArray, i, 1024)
                                End If
                                System.Threading.Thread.Sleep(CInt(1000 / sleepTime))
                            Next
                            pstream.Close()
                        Else
                            pstream = request.GetRequestStream()
                            Try
                                ' Progress is updated after each chunk, so NowPostRequestPercent
                                ' can be polled from another thread while the upload runs.
                                If RequestPercentMode = True Then
                                    Dim intNowLoadNo As Integer
                                    Dim intNowLoadmaxyes As Integer

                                    intNowLoadmaxyes = postByteArray.Length
                                    intNowLoadNo = 0

                                    While intNowLoadNo < intNowLoadmaxyes
                                        If RequestPercentMode_StopPostData = True Then
                                            Exit While
                                        End If

                                        If RequestPercentModeBufferLen > intNowLoadmaxyes - intNowLoadNo Then
                                            pstream.Write(postByteArray, intNowLoadNo, intNowLoadmaxyes - intNowLoadNo)
                                            intNowLoadNo = intNowLoadmaxyes
                                        Else
                                            pstream.Write(postByteArray, intNowLoadNo, RequestPercentModeBufferLen)
                                            intNowLoadNo = intNowLoadNo + RequestPercentModeBufferLen
                                        End If

                                        ' Reaches 100 only once every byte is written. The 0
                                        ' branches apply only when nothing has been written yet.
                                        If intNowLoadmaxyes > 0 Then
                                            If intNowLoadNo > 0 Then
                                                If intNowLoadNo < intNowLoadmaxyes Then
                                                    Try
                                                        ' Percent is truncated. For 2500 bytes the steps are
                                                        ' 40, 81 and then 100. The product is computed as Long
                                                        ' so large bodies stay within range.
                                                        inNowPostRequestPercent = CInt(Fix((CLng(intNowLoadNo) * 100) / intNowLoadmaxyes))
                                                    Catch exInPercent As Exception
                                                    End Try
                                                Else
                                                    inNowPostRequestPercent = 100
                                                End If
                                            Else
                                                inNowPostRequestPercent = 0
                                            End If
                                        Else
                                            inNowPostRequestPercent = 0
                                        End If
                                    End While
                                Else
                                    pstream.Write(postByteArray, 0, postByteArray.Length)
                                End If
                            Catch ex As Exception
                            End Try

                            pstream.Close()
                        End If
                    Catch ex As Exception
                    End Try
                    postByteArray = Nothing
                    pstream = Nothing
                Else
                    starttimeClock = Now
                End If

                ' On failure the handler closes whatever is open (each Close is wrapped because sr
                ' or the response may still be Nothing) and then rethrows. The outer catches then
                ' overwrite the "ToYoStoreServerError 1=>" text with their own message.
                myhttpWebResponse = CType(request.GetResponse(), HttpWebResponse)
                sr = New StreamReader(myhttpWebResponse.GetResponseStream, encoding)
                strResponse = sr.ReadToEnd()
            Catch ex As Exception
                Try
                    sr.Close()
                Catch ex1 As Exception
                End Try
                sr = Nothing
                encoding = Nothing
                Try
                    myhttpWebResponse.Close()
                Catch ex1 As Exception
                End Try
                myhttpWebResponse = Nothing
                request = Nothing
                rstr = "ToYoStoreServerError 1=>" & ex.Message
                Throw ex
            End Try
            Try
                sr.Close()
            Catch ex1 As Exception
            End Try

            sr = Nothing
            encoding = Nothing

            Try
                myhttpWebResponse.Close()
            Catch ex1 As Exception
            End Try

            myhttpWebResponse = Nothing
            request = Nothing

            endtimeClock = Now
            ' Ticks divided by 10^7 give seconds since this base, measured against the local clock
            ' from Now, and Ticks divided by 10^4 give milliseconds. For example, a 1.5 s exchange
            ' records 1500.
            startnowtimeClock = New DateTime(1970, 1, 1, 0, 0, 0, 0)
            Dim strb2 As StringBuilder
            strb2 = New StringBuilder("")

            strb2.Append(uri)
            strb2.Append(";")
            strb2.Append(CLng((starttimeClock.Ticks - startnowtimeClock.Ticks) / 10000000))
            strb2.Append(";")
            strb2.Append(CLng((endtimeClock.Ticks - starttimeClock.Ticks) / 10000))
            strb2.Append(";")
            ' Adds the character counts of the body as sent (after any encryption) and of the
            ' reply before any decryption.
            strb2.Append(postData.Length + strResponse.Length)
            LastCmdTimeStr = strb2.ToString
            strb2 = Nothing
            startnowtimeClock = Nothing

            If UseHttpsConn = True Then
            Else
                ' If decryption throws, the reply is kept as received.
                Try
                    If UseAESPostdata Then
                        myCRijndael = New CRijndael
                        strResponse = myCRijndael.StringDecrypt(strResponse, "")
                    End If
                Catch ex As Exception
                Finally
                    myCRijndael = Nothing
                End Try
            End If

            'Response process
            If strResponse.Length > MaxLogReturnLen Then
                RaiseEvent PostDataError("postData Get Data:" & strResponse.Substring(0, MaxLogReturnLen) & "...Cut Data In Len " & MaxLogReturnLen & "...", False)
            Else
                RaiseEvent PostDataError("postData Get Data:" & strResponse, False)
            End If

            Dim strResponse_lowercase_firstiter As String
            strResponse_lowercase_firstiter = CStr(uri.Split("/").GetValue(uri.Split("/").Length - 2)).ToLower

            ' Leaves the reply as it is if it already contains "<name>" or starts with "<?xml"
            ' (case-insensitive). A reply lacking "<" or ">", including an empty one, makes the
            ' Substring calls below throw, and it ends in the outer catch.
            If strResponse.IndexOf("<" & strResponse_lowercase_firstiter & ">") >= 0 Then

            ElseIf strResponse.ToLower.IndexOf("<?xml") = 0 Then

            ElseIf strResponse.Substring(strResponse.IndexOf("<") + 1, strResponse.IndexOf(">") - strResponse.IndexOf("<") - 1) = strResponse.Substring(strResponse.LastIndexOf("/") + 1, strResponse.LastIndexOf(">") - strResponse.LastIndexOf("/") - 1) Then
                If strResponse.Substring(strResponse.IndexOf("<") + 1, strResponse.IndexOf(">") - strResponse.IndexOf("<") - 1) = "status" Then
                    Dim tsb As StringBuilder
                    tsb = New StringBuilder("")
                    tsb.Append("<")
                    tsb.Append(strResponse_lowercase_firstiter)
                    tsb.Append(">")
                    tsb.Append(strResponse)
                    tsb.Append("</")
                    tsb.Append(strResponse_lowercase_firstiter)
                    tsb.Append(">")
                    strResponse = tsb.ToString
                    tsb = Nothing
                End If
            Else
                ' Any other reply is wrapped whole in an element named after the URI segment.
                Dim tsb As StringBuilder
                tsb = New StringBuilder("")
                tsb.Append("<")
                tsb.Append(strResponse_lowercase_firstiter)
                tsb.Append(">")
                tsb.Append(strResponse)
                tsb.Append("</")
                tsb.Append(strResponse_lowercase_firstiter)
                tsb.Append(">")
                strResponse = tsb.ToString
                tsb = Nothing
            End If

            ' rstr is written only at the end, so a poller comparing it with WaitRstr sees the
            ' final, wrapped reply.
            rstr = strResponse
        Catch webex As WebException
            ' A WebException, including one rethrown from the response block above, replaces rstr
            ' with its message. The event is raised inside a Try so handler errors stay inside
            ' this method.
            rstr = "ToYoStoreServerError:ReceiveFailure 2=>" & webex.Message
            Try
                RaiseEvent PostDataError("postData WebException:" & webex.Message, True)
            Catch ex As Exception
            End Try
        Catch ex As Exception
            ' Any other exception, such as a bad API version or a reply that cannot be parsed,
            ' lands here and replaces rstr with its message.
            rstr = "ToYoStoreServerError 2=>" & ex.Message
            Try
                RaiseEvent PostDataError("postData Err:" & ex.Message, True)
            Catch ex1 As Exception
            End Try
        Finally
        End Try
    End Sub
End Class
