' Sends one HTTP request to a server and stores the reply text in the public rstr field. The
' constructor sets up logging and holds the request text in "url;body" form. ResponseReceived can
' encrypt the body, add a version-dependent Cookie header, read the reply and decrypt it. It also
' wraps some replies in a tag named after the URL. Each call writes
' url;seconds;milliseconds;length timing into LastCmdTimeStr, and the next call sends it back in
' the Cookie header.
Imports System.IO
Imports System.Net
Imports System.Text
Imports log4net

Public Class PostData
    Private actionstr As String = ""
    Public LastCmdTimeStr As String = ""
    ''' <summary>
    ''' Shared result slot for callers. It holds WaitRstr until ResponseReceived ends, then either
    ''' the reply text or a "ToYoStoreServerError" value.
    ''' </summary>
    Public rstr As String
    Public WaitRstr As String = "Waiting R"
    Private UseAESPostdata As Boolean
    Private APIVersion As String = ""
    Private ClientVersion As String
    ''' <summary>
    ''' Raised both for trace messages (isError False) and for failures (isError True).
    ''' </summary>
    Public Event PostDataError(ByVal ErrorMsg As String, ByVal isError As Boolean)
    Private MaxLogReturnLen As Integer = 1024
    ''' <summary>
    ''' Given in seconds and multiplied by 1000 for HttpWebRequest.Timeout.
    ''' </summary>
    Private TimeOut As Integer = 10
    Private ClientType As String = ""
    Public BRIVETIX_MANU As String = ""
    Public BRIVETIX_PROD As String = ""
    Public OS_VER As String = ""
    Public SID As String = ""

    ''' <summary>
    ''' Shared by every instance, and each constructor re-runs log4net configuration on it.
    ''' </summary>
    Private Shared log As ILog
    Private Shared logPath As String = Environment.GetFolderPath(Environment.SpecialFolder.ApplicationData) & Path.DirectorySeparatorChar & "BRIVERIA WebStorage" & Path.DirectorySeparatorChar

    ''' <summary>
    ''' The LogPath property must be set before Configure runs, so that the config file can use it
    ''' for the log folder. InActionstr must look like "url;body", where an empty body means GET.
    ''' </summary>
    Sub New(ByVal InActionstr As String, ByVal UseAES As Boolean, ByVal inAPIVersion As String, ByVal inClientVersion As String, ByVal inClientType As String, ByVal inSID As String, Optional ByVal inTimeOut As Integer = 10)
        ' setup log4net
        GlobalContext.Properties("LogPath") = logPath + "Logs"

        ' init
        log4net.Config.XmlConfigurator.Configure(New FileInfo(logPath + "log4net.config"))

        ' create log instance
        log = LogManager.GetLogger("PostData")

        UseAESPostdata = UseAES
        APIVersion = inAPIVersion
        ClientVersion = inClientVersion
        actionstr = InActionstr
        rstr = WaitRstr
        TimeOut = inTimeOut
        ClientType = inClientType
        SID = inSID
    End Sub
    ''' <summary>
    ''' Only blanks the string fields. It releases no streams or connections, because
    ''' ResponseReceived closes its own.
    ''' </summary>
    Public Sub Dispose()

        APIVersion = ""
        ClientVersion = ""
        actionstr = ""
        rstr = ""
        ClientType = ""

    End Sub
    ''' <summary>
    ''' Runs the whole request synchronously. A WebException sets rstr to
    ''' "ToYoStoreServerError:ReceiveFailure", and any other exception sets it to
    ''' "ToYoStoreServerError"; both raise PostDataError with isError True and neither propagates.
    ''' </summary>
    Public Sub ResponseReceived()
        Dim encryptCMD As CRijndael
        Dim HttpWebRequestLib As HttpWebRequest
        ' The URL is the text before the first semicolon and the body is everything after it. With
        ' no semicolon, IndexOf gives -1, so both urlstr and sendstr become the whole actionstr.
        Dim urlstr As String = actionstr.Split(";").GetValue(0)
        Dim sendstr As String = actionstr.Substring(actionstr.IndexOf(";") + 1)
        log.Debug(urlstr)
        log.Debug(sendstr)
        ' Only the first MaxLogReturnLen (1024) characters go to the event, so large bodies don't
        ' flood listeners.
        If sendstr.Length > MaxLogReturnLen Then
            RaiseEvent PostDataError("postData Send Data:" & sendstr.Substring(0, MaxLogReturnLen), False)
        Else
            RaiseEvent PostDataError("postData Send Data:" & sendstr, False)
        End If

        ' This local shadows the field, so Me.rstr is used wherever the public result must change.
        Dim rstr As String = ""
        Try
            If UseAESPostdata Then
                encryptCMD = New CRijndael
                sendstr = encryptCMD.StringEncrypt(sendstr, "")
            End If
        Catch ex As Exception
            log.Error(ex.Message)
        Finally
            encryptCMD = Nothing
        End Try

        Try
            Dim targetUri As New Uri(urlstr)
            HttpWebRequestLib = DirectCast(WebRequest.Create(targetUri), HttpWebRequest)
            targetUri = Nothing
            ' 10 seconds becomes 10000 ms.
            HttpWebRequestLib.Timeout = TimeOut * 1000
            HttpWebRequestLib.UserAgent = "Mozilla/5.0 (Windows; U; Windows NT 5.1; en-US; rv:1.8.1.13) Gecko/20080311 Firefox/2.0.0.13"
            ' A null proxy makes the request connect directly.
            HttpWebRequestLib.Proxy = Nothing
            ' The method depends on the body after encryption.
            If sendstr.Length > 0 Then
                log.Debug("POST")
                HttpWebRequestLib.Method = "POST"
            Else
                log.Debug("GET")
                HttpWebRequestLib.Method = "GET"
            End If

            ' Only the major version is parsed. A non-numeric APIVersion, including an empty one,
            ' makes CInt throw, which ends in the generic "ToYoStoreServerError" handler.
            If CInt(APIVersion.Split(".").GetValue(0)) >= 1 Then
                Dim headerstr As New StringBuilder("")


                ' Previous-call timing is sent only after a successful earlier call has filled all
                ' four fields.
                If LastCmdTimeStr.Split(";").Length >= 4 Then
                    headerstr.Append("Cookie=OMNISTORE_VER=1_0;a=")
                    headerstr.Append(LastCmdTimeStr.Split(";").GetValue(0))
                    headerstr.Append(";t=")
                    headerstr.Append(LastCmdTimeStr.Split(";").GetValue(1))
                    headerstr.Append(";d=")
                    headerstr.Append(LastCmdTimeStr.Split(";").GetValue(2))
                    headerstr.Append(";l=")
                    headerstr.Append(LastCmdTimeStr.Split(";").GetValue(3))
                    headerstr.Append(";c=")

                    headerstr.Append(ClientType)

                    headerstr.Append(";v=" & ClientVersion)

                    headerstr.Append(";BRIVETIX_MANU=")
                    headerstr.Append(BRIVETIX_MANU)

                    headerstr.Append(";BRIVETIX_PROD=")
                    headerstr.Append(BRIVETIX_PROD)

                    headerstr.Append(";OS_VER=")
                    headerstr.Append(OS_VER)

                    headerstr.Append(";sid=")
                    headerstr.Append(SID)

                    HttpWebRequestLib.Headers.Add("Cookie", headerstr.ToString())
                Else
                    headerstr.Append("Cookie=OMNISTORE_VER=1_0")
                    headerstr.Append(";c=")
                    headerstr.Append(ClientType)
                    headerstr.Append(";v=" & ClientVersion)
                    headerstr.Append(";BRIVETIX_MANU=")
                    headerstr.Append(BRIVETIX_MANU)
                    headerstr.Append(";BRIVETIX_PROD=")
                    headerstr.Append(BRIVETIX_PROD)
                    headerstr.Append(";OS_VER=")
                    headerstr.Append(OS_VER)
                    headerstr.Append(";sid=")
                    headerstr.Append(SID)

                    HttpWebRequestLib.Headers.Add("Cookie", headerstr.ToString())
                End If
                headerstr = Nothing
            Else
                ' APIVersion below 1 gets only this protocol header and no Cookie.
                HttpWebRequestLib.Headers.Add("x-omnistore-protocal-version", "0.9")
            End If

            Dim encoder As New UTF8Encoding()
            Dim httpWebresponseLib As HttpWebResponse = Nothing
            Dim streamReaderLib As StreamReader = Nothing
            Dim ack, cmdtime As DateTime

            Try
                If HttpWebRequestLib.Method = "POST" Then
                    Dim os As Stream
                    Dim buffer As Byte()

                    buffer = Encoding.UTF8.GetBytes(sendstr)
                    ' ContentLength is set only for a non-empty buffer.
                    If buffer.Length > 0 Then
                        HttpWebRequestLib.ContentLength = buffer.Length
                    End If

                    ' cmdtime is taken just before the upload, so the measured duration covers
                    ' upload, server work and download.
                    cmdtime = Now
                    Try
                        os = HttpWebRequestLib.GetRequestStream() ' get handler to write
                        os.Write(buffer, 0, buffer.Length)
                        os.Close()
                    Catch ex As Exception
                        ' stream closer occur timeout
                    End Try
                    buffer = Nothing
                    os = Nothing
                Else
                    cmdtime = Now
                End If

                httpWebresponseLib = DirectCast(HttpWebRequestLib.GetResponse(), HttpWebResponse)
                ' The reply is read as UTF-8, the same encoding used for the request body.
                streamReaderLib = New StreamReader(httpWebresponseLib.GetResponseStream(), encoder)
                rstr = streamReaderLib.ReadToEnd()
                log.Debug("backStr =" + rstr)


            Catch ex As Exception
                Try
                    streamReaderLib.Close()
                Catch errr As Exception

                End Try
                streamReaderLib = Nothing
                encoder = Nothing
                Try
                    httpWebresponseLib.Close()
                Catch errr As Exception

                End Try
                httpWebresponseLib = Nothing
                HttpWebRequestLib = Nothing
                Me.rstr = "ToYoStoreServerError"
                Throw ex
            End Try
            Try
                streamReaderLib.Close()
            Catch errr As Exception

            End Try
            streamReaderLib = Nothing
            encoder = Nothing
            Try
                httpWebresponseLib.Close()
            Catch errr As Exception

            End Try
            httpWebresponseLib = Nothing
            HttpWebRequestLib = Nothing

            ack = Now
            Dim epoch As New DateTime(1970, 1, 1, 0, 0, 0, 0)
            Dim logstr As New StringBuilder("")
            logstr.Append(urlstr)
            logstr.Append(";")
            ' Seconds since 1970 taken from local Now, not UTC. The Integer conversion rounds, so
            ' 1000.6 becomes 1001.
            logstr.Append(CType((cmdtime.Ticks - epoch.Ticks) / TimeSpan.TicksPerSecond, Integer))
            logstr.Append(";")
            ' A reply arriving 2.5 s after cmdtime gives 2500.
            logstr.Append(CType((ack.Ticks - cmdtime.Ticks) / TimeSpan.TicksPerMillisecond, Integer))
            logstr.Append(";")
            ' Adds the sent length (after encryption) to the raw reply length (before decryption).
            logstr.Append(sendstr.Length + rstr.Length)
            LastCmdTimeStr = logstr.ToString()
            logstr = Nothing
            epoch = Nothing

            Try
                If UseAESPostdata Then
                    encryptCMD = New CRijndael
                    rstr = encryptCMD.StringDecrypt(rstr, "")
                    log.Debug("backStr=" + rstr)
                End If
            Catch ex As Exception
                log.Error(ex.Message)
            Finally
                encryptCMD = Nothing
            End Try

            If rstr.Length > MaxLogReturnLen Then
                RaiseEvent PostDataError("postData Get Data:" & rstr.Substring(0, MaxLogReturnLen) & "...Cut Data In Len " & MaxLogReturnLen & "...", False)
            Else
                RaiseEvent PostDataError("postData Get Data:" & rstr, False)
            End If

            Dim TempName As String = urlstr.Split("/").GetValue(urlstr.Split("/").Length - 2)
            Dim TempName2 As String = TempName.ToLower


            ' Wrapping happens only when the reply lacks that tag and does not begin with "<?xml"
            ' (case-insensitive). A reply with no "<" or ">" makes the Substring length negative,
            ' and the resulting throw is reported as "ToYoStoreServerError".
            If rstr.IndexOf("<" & TempName2 & ">") < 0 AndAlso rstr.ToLower.IndexOf("<?xml") <> 0 Then
                ' Compares the first tag name with the text between the last "/" and the last ">".
                ' For a single element such as "<status>0</status>", both are "status".
                If rstr.Substring(rstr.IndexOf("<") + 1, rstr.IndexOf(">") - rstr.IndexOf("<") - 1) = rstr.Substring(rstr.LastIndexOf("/") + 1, rstr.LastIndexOf(">") - rstr.LastIndexOf("/") - 1) Then
                    ' A single-element reply is wrapped only when it is a status element. For
                    ' example, "<status>0</status>" becomes "<login><status>0</status></login>".
                    If rstr.Substring(rstr.IndexOf("<") + 1, rstr.IndexOf(">") - rstr.IndexOf("<") - 1) = "status" Then
                        logstr = New StringBuilder("")
                        logstr.Append("<")
                        logstr.Append(TempName2)
                        logstr.Append(">")
                        logstr.Append(rstr)
                        logstr.Append("</")
                        logstr.Append(TempName2)
                        logstr.Append(">")
                        rstr = logstr.ToString()
                        logstr = Nothing
                    End If
                Else
                    ' Replies whose first and last tags differ, such as several sibling elements,
                    ' are always wrapped so that they have one root.
                    logstr = New StringBuilder("")
                    logstr.Append("<")
                    logstr.Append(TempName2)
                    logstr.Append(">")
                    logstr.Append(rstr)
                    logstr.Append("</")
                    logstr.Append(TempName2)
                    logstr.Append(">")
                    rstr = logstr.ToString()
                    logstr = Nothing
                End If
            End If

            ' The reply is published only here, after decryption and wrapping, so callers polling
            ' rstr never see a half-processed reply.
            Me.rstr = rstr
            log.Debug("RETURN=" & Me.rstr)
        Catch ex As WebException
            ' Closing the error response frees its connection.
            If ex.Response IsNot Nothing Then ex.Response.Close()
            Me.rstr = "ToYoStoreServerError:ReceiveFailure"
            Try
                RaiseEvent PostDataError("postData WebException:" & ex.Message, True)
            Catch err As Exception

            End Try
            Exit Sub
        Catch ex As Exception
            Me.rstr = "ToYoStoreServerError"
            Try
                RaiseEvent PostDataError("postData Err:" & ex.Message, True)
            Catch err As Exception

            End Try
            Exit Sub
        Finally
        End Try
    End Sub

End Class
