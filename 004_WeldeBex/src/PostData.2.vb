' Sends one HTTP request built from an action string of the form "url;body" and leaves the reply
' in rstr. The constructor only stores settings. InitPF, when called first, makes sure PF exists,
' sets SSL-error exemptions and resolves the product name that redirects per-user registry
' lookups. ResponseReceived then picks a proxy from the registry, adds the cookie and headers,
' writes the body (throttled, chunked with progress, or whole), reads a plain or gzip reply and
' stores timing in PF.LastCmdTimeStr, which the next request's cookie reads back. Non-JSON replies
' are wrapped in an element named after a URL path segment, and failures leave an error marker in
' rstr plus a coded message in Last_PostData_Error.
Imports System.IO
Imports System.Net
Imports Microsoft.Win32
Imports System.Text
Public Class PostData
  Dim actionstr As String = ""
  ''' <summary>
  ''' Holds WaitRstr until ResponseReceived finishes, then the processed reply or one of the error
  ''' marker strings set in its Catch blocks.
  ''' </summary>
  Public rstr As String
  ''' <summary>
  ''' Filled only for JSON requests whose X-Omni-Status response header is numeric; it keeps the raw
  ''' reply body while rstr gets a status element.
  ''' </summary>
  Public rstr_JSON As String = ""
  ''' <summary>
  ''' Sentinel copied into rstr by the constructor, so a caller comparing rstr to it can tell that
  ''' no reply or error has been stored yet.
  ''' </summary>
  Public WaitRstr As String = "Waiting R"
  ''' <summary>
  ''' Takes effect only when UseHttpsConn is False: the body is encrypted before sending and the
  ''' reply decrypted after reading.
  ''' </summary>
  Dim UseAESPostdata As Boolean
  Dim APIVersion As String = ""
  Dim ClientVersion As String
  ''' <summary>
  ''' Used as a log channel: ResponseReceived raises it with isError False for the sent body and the
  ''' received reply, each cut to MaxLogReturnLen characters.
  ''' </summary>
  Public Event PostDataError(ByVal ErrorMsg As String, ByVal isError As Boolean)
  Dim MaxLogReturnLen As Integer = 1024
  ''' <summary>
  ''' Seconds; ResponseReceived multiplies it by 1000 for HttpWebRequest.Timeout, so 10 gives 10000
  ''' ms.
  ''' </summary>
  Dim TimeOut As Integer = 10
  Dim ClientType As String = ""
  ''' <summary>
  ''' Filled lazily by GetWMIInfo and sent in both the cookie and the device-maker and device-model
  ''' headers.
  ''' </summary>
  Public BRIVETIX_MANU As String = ""
  Public BRIVETIX_PROD As String = ""
  Public OS_VER As String = ""
  Public SID As String = ""
  Public ProductKey As String = ""
  Public addAuthorize As String = ""
  Public SkuNumber As String = ""
  ''' <summary>
  ''' When True and the upload is not throttled, the body is written in RequestPercentModeBufferLen
  ''' pieces and NowPostRequestPercent is updated after each one.
  ''' </summary>
  Public RequestPercentMode As Boolean
  Dim RequestPercentModeBufferLen As Integer = 1024
  ''' <summary>
  ''' Checked before each chunk in the progress-mode write loop; once True the loop exits and the
  ''' stream is closed with only the bytes written so far.
  ''' </summary>
  Public RequestPercentMode_StopPostData As Boolean = False
  ''' <summary>
  ''' When True, the upload-speed limit read from the registry is ignored.
  ''' </summary>
  Public isSpeedUnlimited As Boolean = False
  ''' <summary>
  ''' Prefix tells which handler stored the message: "1:" the inner response block, "2:" a
  ''' WebException, "3:" any other exception.
  ''' </summary>
  Public Last_PostData_Error As String = ""
  ''' <summary>
  ''' When True, the reply body is replaced by "&lt;status&gt;" plus the trimmed "status" response
  ''' header plus "&lt;/status&gt;".
  ''' </summary>
  Public http200ToXmlStatus0 As Boolean = False
  ''' <summary>
  ''' Decides both the URL scheme rewrite and whether AES is applied to the body and the reply.
  ''' </summary>
  Public UseHttpsConn As Boolean = True
  Public isJSON As Boolean = False
  ''' <summary>
  ''' When isJSON is True, it must hold the X-Omni-Target, X-Omni-Clientset and X-Omni-Token values
  ''' that are copied into headers.
  ''' </summary>
  Public JSON_Header_Data As Hashtable
  Dim PF As PublicFunction
  Dim API_Info As String = ""
  ''' <summary>
  ''' Stores settings only and does no I/O; rstr starts at WaitRstr so callers can poll it.
  ''' </summary>
  Public Sub New(ByRef inPF As PublicFunction, ByVal InActionstr As String, ByVal UseAES As Boolean,
                 ByVal inAPIVersion As String, ByVal inClientVersion As String, ByVal inClientType As String,
                 ByVal inSID As String, ByVal inProductKey As String, ByVal inSkuNumber As String, ByVal inTimeOut As Integer,
                 ByVal inRequestPercentMode As Boolean,
                 ByVal inaddAuthorize As String)
    PF = inPF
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
    ProductKey = inProductKey
    addAuthorize = inaddAuthorize
    Try : API_Info = actionstr.Substring(actionstr.IndexOf("/")) : API_Info = API_Info.Substring(API_Info.IndexOf("/")) : API_Info = API_Info.Substring(API_Info.IndexOf("/")) : Catch ex As Exception : End Try
  End Sub
  ''' <summary>
  ''' Must run before ResponseReceived when PF was passed as Nothing, and before any request that
  ''' relies on the product-specific registry path.
  ''' </summary>
  Public Sub InitPF()
    Try
      If PF Is Nothing Then PF = PublicFunction.GetPF(200809170900, "")
    Catch ex As Exception
    End Try
    Try
      ' In home-cloud mode, the loopback address and the user-entered server host, with "/sg/"
      ' removed, are exempted; otherwise, when a private server URL is configured, SetPassSslError
      ' is called with an empty string.
      If PF.HomeCloud_IsHomeCloud Then
        PF.SetPassSslError(("127.0.0.1"))
        PF.SetPassSslError(PF.PrivateClientUserInputSG_Url.Replace("/sg/", ""))
      ElseIf PF.GetPrivateClientSG_Url_InputByUser() Or PF.GetPrivateClientSG_Url_InputByResx().Length > 0 Then
        PF.SetPassSslError("")
      End If
    Catch ex As Exception
    End Try
    ' Sets strProductName, which GetRealProductCurrentUserRegPath uses to redirect proxy and speed
    ' settings to the product's own key.
    Try : GetWorkIDInfo() : Catch ex As Exception : End Try
  End Sub
  ''' <summary>
  ''' Only clears strings and releases nothing else; rstr becomes "" and therefore no longer equals
  ''' WaitRstr.
  ''' </summary>
  Public Sub Dispose()
    APIVersion = ""
    ClientVersion = ""
    actionstr = ""
    rstr = ""
    ClientType = ""
  End Sub
  ''' <summary>
  ''' Shared, so the check runs once per process across all instances; the false result is cached
  ''' too.
  ''' </summary>
  Friend Shared HadGetOP6432 As Boolean = False
  Friend Shared OPIs64 As Boolean = False
  ''' <summary>
  ''' Reports 64-bit when a "ProgramFilesDir (x86)" value exists under the native CurrentVersion key
  ''' or under its Wow6432Node copy.
  ''' </summary>
  Public ReadOnly Property System_OSPlatformIsX64 As Boolean
    Get
      If HadGetOP6432 Then Return OPIs64
      Dim isX64 As Boolean = False
      Try
        Dim tmpstr As String = ""
        ' A missing key makes OpenSubKey return Nothing, and the call on it throws; the empty
        ' Catch leaves tmpstr as "" so the next view is tried.
        Try : tmpstr = Registry.LocalMachine.OpenSubKey("SOFTWARE\Microsoft\Windows\CurrentVersion", False).GetValue("ProgramFilesDir (x86)", "") : Catch ex As Exception : End Try
        If tmpstr = "" Then
          Try : tmpstr = Registry.LocalMachine.OpenSubKey("SOFTWARE\Wow6432Node\Microsoft\Windows\CurrentVersion", False).GetValue("ProgramFilesDir (x86)", "") : Catch ex As Exception : End Try
          If tmpstr = "" Then isX64 = False Else isX64 = True
        Else
          isX64 = True
        End If
      Catch ex As Exception
        isX64 = False
      End Try
      HadGetOP6432 = True
      OPIs64 = isX64
      Return isX64
    End Get
  End Property
  ''' <summary>
  ''' Parses PF.SelfActivationInfo as "key:value" pairs separated by ";", e.g.
  ''' "manufacturer:M1;productname:P1" gives BRIVETIX_MANU "M1" and BRIVETIX_PROD "P1". Only the
  ''' text up to the next ":" is kept. It reparses both when either one is still empty.
  ''' </summary>
  Private Sub GetWMIInfo()
    If BRIVETIX_MANU = "" Or BRIVETIX_PROD = "" Then
      Dim tmpstr As String = PF.SelfActivationInfo
      Dim Temparray As String() = tmpstr.Split(";")
      Dim i As Integer
      For i = 0 To Temparray.Length - 1
        If Temparray(i).Split(":").GetValue(0) = "manufacturer" Then
          BRIVETIX_MANU = Temparray(i).Split(":").GetValue(1)
        ElseIf Temparray(i).Split(":").GetValue(0) = "productname" Then
          BRIVETIX_PROD = Temparray(i).Split(":").GetValue(1)
        End If
      Next
    End If
  End Sub
  ''' <summary>
  ''' Upload progress from 0 to 100, written only by the progress-mode loop in ResponseReceived; the
  ''' setter lets a caller reset it.
  ''' </summary>
  Public Property NowPostRequestPercent As Integer
    Get
      Return inNowPostRequestPercent
    End Get
    Set(value As Integer)
      inNowPostRequestPercent = value
    End Set
  End Property
  Dim inNowPostRequestPercent As Integer = 0
  Dim strProductName As String = ""
  ''' <summary>
  ''' Only asks the server for gzip through a header; decompression depends on the response's
  ''' ContentEncoding, not on this flag.
  ''' </summary>
  Public UseGZIP As Boolean = True
  ''' <summary>
  ''' Finds the value name under the product registry key whose data equals PF.WorkFolder,
  ''' case-insensitively and with a trailing "\" added to both sides, and stores it in
  ''' strProductName. The Wow6432Node view is used when the native key is missing or has no values.
  ''' </summary>
  Private Sub GetWorkIDInfo()
    Dim tmpstr As String = ""
    Dim tmAllSubItemsArray As String()
    Dim tmpstr2 As String
    Dim WorkDirectory As String = PF.WorkFolder
    If WorkDirectory.Trim() <> "" Then
      Try
        tmAllSubItemsArray = Registry.LocalMachine.OpenSubKey("SOFTWARE\OBSAZA\OmniStore\Product", False).GetValueNames()
      Catch ex As Exception
      End Try
      If tmAllSubItemsArray Is Nothing Then
        Try
          tmAllSubItemsArray = Registry.LocalMachine.OpenSubKey("SOFTWARE\Wow6432Node\OBSAZA\OmniStore\Product", False).GetValueNames()
        Catch ex As Exception
        End Try
      ElseIf tmAllSubItemsArray.Length = 0 Then
        Try
          tmAllSubItemsArray = Registry.LocalMachine.OpenSubKey("SOFTWARE\Wow6432Node\OBSAZA\OmniStore\Product", False).GetValueNames()
        Catch ex As Exception
        End Try
      End If
      If Not tmAllSubItemsArray Is Nothing Then
        If tmAllSubItemsArray.Length > 0 Then
          Dim tmpWorkDirectory As String = WorkDirectory.ToLower(Globalization.CultureInfo.CurrentCulture).ToString
          If Not tmpWorkDirectory.EndsWith("\") Then tmpWorkDirectory = tmpWorkDirectory + "\"
          For Each tmpvl In tmAllSubItemsArray
            tmpstr = tmpvl
            Try : tmpstr2 = Registry.LocalMachine.OpenSubKey("SOFTWARE\OBSAZA\OmniStore\Product", False).GetValue(tmpstr, "").ToString.ToLower(Globalization.CultureInfo.CurrentCulture) : Catch ex As Exception : End Try
            ' Each value is looked up in the native view first and read from the Wow6432Node view
            ' when it is empty or missing there.
            If tmpstr2 = "" Then
              Try : tmpstr2 = Registry.LocalMachine.OpenSubKey("SOFTWARE\Wow6432Node\OBSAZA\OmniStore\Product", False).GetValue(tmpstr, "").ToString.ToLower(Globalization.CultureInfo.CurrentCulture) : Catch ex As Exception : End Try
            End If
            If Not tmpstr2.EndsWith("\") Then tmpstr2 = tmpstr2 & "\"
            ' The loop has no early exit, so when several values match the working folder, the
            ' last one wins.
            If tmpstr2 = tmpWorkDirectory Then strProductName = tmpstr
          Next
        End If
      End If
    End If
  End Sub
  ''' <summary>
  ''' Lowercases the result whenever it rewrites a path; Windows registry key names are
  ''' case-insensitive, so lookups are unaffected. With no product name, the path is returned
  ''' unchanged.
  ''' </summary>
  Private Function GetRealProductCurrentUserRegPath(ByVal RegPath As String) As String
    Dim tmpret As String = RegPath
    Dim DefRegPath As String = "SOFTWARE\OBSAZA\OmniStore"
    DefRegPath = DefRegPath.ToLower
    If strProductName <> "" Then
      ' A path that already contains the base key plus the product name is returned unchanged, in
      ' its original case.
      If RegPath.ToLower.IndexOf(DefRegPath + "\" + strProductName) >= 0 Then
      ElseIf RegPath.ToLower.IndexOf(DefRegPath + "\yostore") >= 0 Then
        ' The default sub-key after the base key is swapped for the product name, e.g.
        ' base\yostore with product "p2" becomes base\p2.
        tmpret = RegPath.ToLower.Replace(DefRegPath + "\yostore", DefRegPath + "\" + strProductName)
      Else
        ' Any other path gets the product name inserted right after the base key, so base\x
        ' becomes base\p2\x.
        tmpret = RegPath.ToLower.Replace(DefRegPath, DefRegPath + "\" + strProductName)
      End If
    End If
    Return tmpret
  End Function
  ''' <summary>
  ''' Runs the whole request synchronously on the calling thread. On success rstr holds the reply;
  ''' on failure rstr holds an error marker and Last_PostData_Error holds the coded message, and
  ''' nothing is rethrown to the caller.
  ''' </summary>
  Public Sub ResponseReceived()
    Dim strUri As String
    Dim CmdStr As String
    strUri = actionstr.Split(";").GetValue(0)
    CmdStr = actionstr.Substring(actionstr.IndexOf(";") + 1)
    If PF.DebugShowAll = True Then
      PF.debugLog2("PostData actionstr:", actionstr, PublicFunction.LogLevel.Msg)
      PF.debugLog2("PostData MeThreadUrl:", strUri, PublicFunction.LogLevel.Msg)
      PF.debugLog2("PostData MeThreaddataStr:", CmdStr, PublicFunction.LogLevel.Msg)
    End If
    If CmdStr.Length > Me.MaxLogReturnLen Then
      RaiseEvent PostDataError("postData Send Data:" & CmdStr.Substring(0, Me.MaxLogReturnLen), False)
    Else
      RaiseEvent PostDataError("postData Send Data:" & CmdStr, False)
    End If
    Dim str_Get As String = ""
    Dim WebReq As HttpWebRequest
    ' AES is applied only on plain HTTP; if encryption throws, the empty Catch sends the body
    ' unencrypted.
    If UseHttpsConn Then
    Else
      Try
        Try
          If UseAESPostdata Then CmdStr = PF.ObsazaAES_StringEncrypt(CmdStr, "")
        Catch ex As Exception
        End Try
      Finally
      End Try
    End If
    Try
      Try
        If UseHttpsConn Then
          If strUri.ToLower.StartsWith("http://") Then
            strUri = "https://" & strUri.Substring(7)
          Else
          End If
        Else
          If strUri.ToLower.StartsWith("https://") Then
            strUri = "http://" & strUri.Substring(8)
          Else
          End If
        End If
      Catch ex As Exception
        PF.debugLog2("PostData MeThreadUrl https op err:", ex.Message, PublicFunction.LogLevel.isError)
      End Try
      ' A malformed URL throws here and ends in the generic Catch at the bottom, giving the "3:"
      ' error.
      Dim MyUri As Uri = New Uri(strUri)
      WebReq = HttpWebRequest.Create(MyUri)
      MyUri = Nothing
      WebReq.Timeout = Me.TimeOut * 1000
      Dim ProxyUrl As String = ""
      Dim ProxyPort As String = ""
      Dim ProxyUid As String = ""
      Dim ProxyWinDomain As String = ""
      Dim ProxyPassword As String = ""
      Dim MeProxy As WebProxy = Nothing
      Dim UseProxy As String
      Dim strContent As StringBuilder
      ' "N" means no proxy, "A" means automatic through PF.AutoProxy, and any other value means
      ' manual settings. The ?. and If(…, "A") make a missing key or value fall back to "A".
      UseProxy = If(Registry.CurrentUser.OpenSubKey(GetRealProductCurrentUserRegPath("SOFTWARE\OBSAZA\OmniStore\YoStore"))?.GetValue("UseProxy", "A"), "A")
      UseProxy = UseProxy.ToUpper(Globalization.CultureInfo.CurrentCulture)
      If UseProxy = "N" = True Then
        MeProxy = Nothing
        WebReq.Proxy = MeProxy
      Else
        If UseProxy = "A" Then
          PF.AutoProxy(WebReq)
        Else
          ProxyUrl = Registry.CurrentUser.OpenSubKey(GetRealProductCurrentUserRegPath("SOFTWARE\OBSAZA\OmniStore\YoStore")).GetValue("ProxyUrl", "")
          ProxyPort = Registry.CurrentUser.OpenSubKey(GetRealProductCurrentUserRegPath("SOFTWARE\OBSAZA\OmniStore\YoStore")).GetValue("ProxyPort", "")
          ProxyUid = Registry.CurrentUser.OpenSubKey(GetRealProductCurrentUserRegPath("SOFTWARE\OBSAZA\OmniStore\YoStore")).GetValue("ProxyUID", "")
          If ProxyUid.IndexOf("\") > 0 Then
            ProxyWinDomain = ProxyUid.Split("\").GetValue(0)
            ProxyUid = ProxyUid.Split("\").GetValue(1)
          End If
          ProxyPassword = Registry.CurrentUser.OpenSubKey(GetRealProductCurrentUserRegPath("SOFTWARE\OBSAZA\OmniStore\YoStore")).GetValue("ProxyPassword", "")
          MeProxy = New WebProxy()
          If MeProxy Is Nothing Then
            WebReq.Proxy = Nothing
          Else
            ' With no proxy URL, the request goes out with no proxy at all, even in manual mode.
            If ProxyUrl = "" Then
              WebReq.Proxy = Nothing
            Else
              If ProxyPort = "" Then
                MeProxy = New WebProxy(ProxyUrl)
              Else
                ' A non-numeric port is ignored and the URL-only constructor is used.
                If IsNumeric(ProxyPort) Then
                  MeProxy = New WebProxy(ProxyUrl, CInt(ProxyPort))
                Else
                  MeProxy = New WebProxy(ProxyUrl)
                End If
              End If
              If Not ProxyUid = "" Then
                If ProxyWinDomain = "" Then
                  MeProxy.Credentials = New System.Net.NetworkCredential(ProxyUid, ProxyPassword)
                Else
                  MeProxy.Credentials = New System.Net.NetworkCredential(ProxyUid, ProxyPassword, ProxyWinDomain)
                End If
              End If
              WebReq.Proxy = MeProxy
            End If
          End If
        End If
      End If
      ' An empty body sends GET; any body sends POST.
      If CmdStr.Length > 0 Then
        WebReq.Method = "POST"
      Else
        WebReq.Method = "GET"
      End If
      ' Must run before the cookie is built, because the cookie and device headers include
      ' BRIVETIX_MANU and BRIVETIX_PROD.
      GetWMIInfo()
      Dim CookieStr As String = ""
      ' Uses the major part of APIVersion, e.g. "1.2" gives 1, to choose between the
      ' cookie-and-header set and the single 0.9 protocol header. An empty or non-numeric version
      ' makes CInt throw, which ends in the generic Catch.
      If CInt(APIVersion.Split(".").GetValue(0)) >= 1 Then
        strContent = New StringBuilder("")
        '加入Cookie封包
        Dim GetLastCmdTimeStr As String = PF.LastCmdTimeStr
        ' PF.LastCmdTimeStr is written at the end of the previous successful request as
        ' "endpoint;epochSeconds;elapsedMs;chars". Its four parts become a, t, d and l, so each
        ' request reports the timing of the one before it.
        If GetLastCmdTimeStr.Split(";").Length >= 4 Then
          strContent.Append("Cookie=OMNISTORE_VER=1_0;a=")
          Dim tmpAPI As String = CStr(GetLastCmdTimeStr.Split(";").GetValue(0))
          Try
            If tmpAPI.EndsWith("/") Then tmpAPI = tmpAPI.Substring(0, tmpAPI.Length - 1)
            If tmpAPI.IndexOf("/") > 0 Then tmpAPI = tmpAPI.Substring(tmpAPI.LastIndexOf("/") + 1)
          Catch ex As Exception
          End Try
          strContent.Append(tmpAPI)
          strContent.Append(";t=")
          strContent.Append(GetLastCmdTimeStr.Split(";").GetValue(1))
          strContent.Append(";d=")
          strContent.Append(GetLastCmdTimeStr.Split(";").GetValue(2))
          strContent.Append(";l=")
          strContent.Append(GetLastCmdTimeStr.Split(";").GetValue(3))
          strContent.Append(";c=")
          strContent.Append(ClientType)
          strContent.Append(";v=" & ClientVersion)
          strContent.Append(";BRIVETIX_MANU=")
          strContent.Append(BRIVETIX_MANU)
          strContent.Append(";BRIVETIX_PROD=")
          strContent.Append(BRIVETIX_PROD)
          strContent.Append(";OS_VER=")
          strContent.Append(OS_VER)
          strContent.Append(";sid=")
          strContent.Append(SID)
          strContent.Append(";x-skunum=")
          strContent.Append(SkuNumber)
          CookieStr = strContent.ToString
          strContent = Nothing
        Else
          strContent.Append("Cookie=OMNISTORE_VER=1_0")
          strContent.Append(";c=")
          strContent.Append(ClientType)
          strContent.Append(";v=" & ClientVersion)
          strContent.Append(";BRIVETIX_MANU=")
          strContent.Append(BRIVETIX_MANU)
          strContent.Append(";BRIVETIX_PROD=")
          strContent.Append(BRIVETIX_PROD)
          strContent.Append(";OS_VER=")
          strContent.Append(OS_VER)
          strContent.Append(";sid=")
          strContent.Append(SID)
          strContent.Append(";x-skunum=")
          strContent.Append(SkuNumber)
          CookieStr = strContent.ToString
          strContent = Nothing
        End If
        WebReq.Headers.Add("Cookie", CookieStr)
        '20170331加入Cookie封包END
        '20170407加入Http封包
        WebReq.Headers.Add("x-asc-sid", SID)
        WebReq.Headers.Add("x-asc-os-version", PF.GetWindowsVersionName)
        WebReq.Headers.Add("x-asc-sid-version", ClientVersion)
        WebReq.Headers.Add("x-asc-device-name", PF.GetMachineName)
        WebReq.Headers.Add("x-asc-device-maker", BRIVETIX_MANU)
        WebReq.Headers.Add("x-asc-device-model", BRIVETIX_PROD)
        ' JSON requests also carry the same cookie text in this header.
        If isJSON Then WebReq.Headers.Add("extension-pragma", CookieStr)
        '20170407加入Http封包END
      Else
        WebReq.Headers.Add("x-omnistore-protocal-version", "0.9")
      End If
      ' Reads JSON_Header_Data without a null check, so isJSON True with no table set throws and
      ' ends in the generic Catch.
      If isJSON Then
        WebReq.Headers.Add("X-Omni-Target", JSON_Header_Data.Item("X-Omni-Target"))
        WebReq.ContentType = "text/x-omni-json-1.0"
        WebReq.Headers.Add("X-Omni-Clientset", JSON_Header_Data.Item("X-Omni-Clientset"))
        WebReq.Headers.Add("X-Omni-Token", JSON_Header_Data.Item("X-Omni-Token"))
        WebReq.Headers.Add("X-Omni-Sid", SID)
      End If
      If UseGZIP Then
        WebReq.Headers.Add("X-Omni-Resp-Encoding", "gzip")
      End If
      If Not String.IsNullOrEmpty(addAuthorize) Then
        WebReq.Headers.Add("sid", SID)
        WebReq.Headers.Add("Authorization", addAuthorize)
        ' The debug log writes "(set)" rather than the header value.
        If PF.DebugShowAll = True Then PF.debugLog2("PostData addAuthorize:", "(set)", PublicFunction.LogLevel.Msg)
      End If
      Dim DataEncoder As System.Text.UTF8Encoding = New System.Text.UTF8Encoding()
      Dim GetJSON_Header_Status As String = ""
      Dim ResChench As HttpWebResponse = Nothing
      Dim RequestTime As Date
      Dim bs1 As Stream
      ' Any failure in this block is logged, sets "1:" and the first error marker, and is
      ' rethrown. The outer Catch blocks then overwrite Last_PostData_Error and rstr with their
      ' own "2:" or "3:" values.
      Try
        Dim DataPack As String = CmdStr
        Dim bArr1() As Byte
        If WebReq.Method = "POST" Then
          bArr1 = System.Text.Encoding.UTF8.GetBytes(DataPack)
          ' ContentLength is set only for a non-empty body.
          If bArr1.Length > 0 Then WebReq.ContentLength = bArr1.Length
          RequestTime = Now()
          Try
            Dim tmp_Strm As Integer = 0
            ' A missing or non-numeric UploadSpeedInKbps value leaves 0, which disables
            ' throttling.
            Try : tmp_Strm = Registry.CurrentUser.OpenSubKey(GetRealProductCurrentUserRegPath("SOFTWARE\OBSAZA\OmniStore\YoStore")).GetValue("UploadSpeedInKbps", "0") : Catch ex As Exception : End Try
            ' Throttling applies only for speeds from 1 to 1999 when isSpeedUnlimited is False.
            If tmp_Strm > 0 And tmp_Strm < 2000 And isSpeedUnlimited = False Then
              bs1 = WebReq.GetRequestStream()
              Dim tmpPerSpeed As Integer = tmp_Strm
              Dim tmpiLoop As Integer
              For tmpiLoop = 0 To bArr1.Length - 1 Step 1024
                If bArr1.Length - tmpiLoop < 1024 Then
                  bs1.Write(bArr1, tmpiLoop, bArr1.Length - tmpiLoop)
                Else
                  bs1.Write(bArr1, tmpiLoop, 1024)
                End If
                ' Sleeps 1000/speed ms after each 1024-byte chunk, e.g. speed 100 sleeps 10 ms per
                ' chunk, or about 100 KB per second before write time.
                System.Threading.Thread.Sleep(1000 / tmpPerSpeed)
              Next
              bs1.Close()
            Else
              bs1 = WebReq.GetRequestStream()
              Try
                ' Percent is rounded down after each chunk, e.g. 2500 bytes give 40 after 1024
                ' (102400/2500 = 40.96), 81 after 2048, and 100 after the last 452.
                If RequestPercentMode Then
                  Dim ttlLen As Integer = bArr1.Length
                  Dim GetPos As Integer = 0
                  While GetPos < ttlLen
                    If RequestPercentMode_StopPostData Then Exit While
                    If RequestPercentModeBufferLen > (ttlLen - GetPos) Then
                      bs1.Write(bArr1, GetPos, ttlLen - GetPos)
                      GetPos = ttlLen
                    Else
                      bs1.Write(bArr1, GetPos, RequestPercentModeBufferLen)
                      GetPos = GetPos + RequestPercentModeBufferLen
                    End If
                    If ttlLen > 0 Then
                      If GetPos > 0 Then
                        If GetPos < ttlLen Then
                          Try
                            inNowPostRequestPercent = Fix((GetPos * 100) / ttlLen)
                          Catch ex As Exception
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
                  bs1.Write(bArr1, 0, bArr1.Length)
                End If
              Catch ex As Exception
                PF.debugLog2("PostData isSpeedUnlimited:" & ex.Message, "", PublicFunction.LogLevel.Msg)
              End Try
              bs1.Close()
            End If
          Catch ex As Exception
            PF.debugLog2("PostData RequestStream:" & ex.Message, "", PublicFunction.LogLevel.Msg)
            PF.debugLog_Error(PublicFunction.Log_Error_Type.ServerConnectError, "PostData " & strUri & " RequestStream-" & ex.Message)
          End Try
          bArr1 = Nothing
          bs1 = Nothing
        Else
          RequestTime = Now()
        End If
        ' A non-success HTTP status makes GetResponse throw a WebException; after the inner
        ' rethrow it reaches the "2:" handler.
        ResChench = WebReq.GetResponse()
        If isJSON Then
          GetJSON_Header_Status = ResChench.Headers.Item("X-Omni-Status")
        End If
        Dim GetIfCptxt As StringBuilder = New StringBuilder("")
        ' Decompression follows the server's Content-Encoding header; if gzip decoding throws,
        ' str_Get stays empty.
        If ResChench.ContentEncoding = "gzip" Then
          Try
            Dim outMS As MemoryStream = New MemoryStream
            Using tmpGS As Compression.GZipStream = New Compression.GZipStream(ResChench.GetResponseStream, Compression.CompressionMode.Decompress)
              Dim Readbytes As Integer = 256
              Dim tmpBuffer(Readbytes - 1) As Byte
              Dim Msgpos As Integer = 0
              Dim AllReadLen As Long = 0
              Using tmpReader As StreamReader = New StreamReader(tmpGS, DataEncoder)
                str_Get = tmpReader.ReadToEnd
              End Using
            End Using
          Catch ex As Exception
          End Try
        Else
          Using MeReader As StreamReader = New StreamReader(ResChench.GetResponseStream, DataEncoder)
            str_Get = MeReader.ReadToEnd()
          End Using
        End If
        If http200ToXmlStatus0 Then
          Try
            Dim tmpstr As String = ""
            ' A missing "status" header makes Trim throw, and the empty Catch keeps the body as
            ' read.
            tmpstr = ResChench.Headers("status").Trim
            str_Get = "<status>" & tmpstr & "</status>"
          Catch ex As Exception
          End Try
        End If
        If isJSON Then
          ' Only a numeric status triggers the swap: the raw body goes to rstr_JSON and rstr
          ' receives a status element. Otherwise the body is kept.
          If IsNumeric(GetJSON_Header_Status) Then
            rstr_JSON = str_Get
            str_Get = "<status>" & GetJSON_Header_Status & "</status>"
          End If
        End If
      Catch ex As Exception
        PF.debugLog_Error(PublicFunction.Log_Error_Type.ServerConnectError, "PostData " & strUri & " Response-" & ex.Message)
        DataEncoder = Nothing
        Try
          ResChench.Close()
        Catch ex2 As Exception
        End Try
        ResChench = Nothing
        WebReq = Nothing
        Last_PostData_Error = "1:" & ex.Message
        rstr = "ToYoStoreServerError"
        Throw ex
      End Try
      DataEncoder = Nothing
      Try
        ResChench.Close()
      Catch ex As Exception
      End Try
      ResChench = Nothing
      WebReq = Nothing
      Dim ResponseTime As Date = Now()
      ' Ticks are 100 ns, so dividing by 10,000,000 gives seconds since 1970 and by 10,000 gives
      ' milliseconds. RequestTime comes from Now, so the seconds count starts from local time, not
      ' UTC.
      Dim TURT As DateTime = New DateTime(1970, 1, 1, 0, 0, 0, 0)
      strContent = New StringBuilder("")
      Dim LastTimeAP As String = strUri
      Try
        If LastTimeAP.EndsWith("/") Then LastTimeAP = LastTimeAP.Substring(0, LastTimeAP.Length - 1)
        If LastTimeAP.IndexOf("/") > 0 Then LastTimeAP = LastTimeAP.Substring(LastTimeAP.LastIndexOf("/") + 1)
      Catch ex As Exception
      End Try
      strContent.Append(LastTimeAP)
      strContent.Append(";")
      strContent.Append(CLng((RequestTime.Ticks - TURT.Ticks) / 10000000))
      strContent.Append(";")
      strContent.Append(CLng((ResponseTime.Ticks - RequestTime.Ticks) / 10000))
      strContent.Append(";")
      ' The size counts characters of the body as sent, after any encryption, plus the reply
      ' before decryption.
      strContent.Append(CmdStr.Length + str_Get.Length)
      PF.LastCmdTimeStr = strContent.ToString
      strContent = Nothing
      TURT = Nothing
      If UseHttpsConn Then
      Else
        Try
          Try
            If UseAESPostdata Then str_Get = PF.ObsazaAES_StringDecrypt(str_Get, "")
          Catch ex As Exception
          End Try
        Finally
        End Try
      End If
      If str_Get.Length > Me.MaxLogReturnLen Then
        RaiseEvent PostDataError("postData Get Data:" & str_Get.Substring(0, Me.MaxLogReturnLen) & "...Cut Data In Len " & CStr(Me.MaxLogReturnLen) & "...", False)
      Else
        RaiseEvent PostDataError("postData Get Data:" & str_Get, False)
      End If
      If isJSON Then
        If GetJSON_Header_Status = "0" Then
          'JSON資料正常
        Else
        End If
      Else
        Dim subPath As String = strUri.Split("/").GetValue(strUri.Split("/").Length - 2).ToLower
        ' A reply that lacks a <subPath> tag and does not start with "<?xml" is wrapped in that
        ' tag, unless its first and last tag names match and are something other than "status".
        ' For example, "<status>0</status>" becomes "<login><status>0</status></login>".
        If str_Get.IndexOf("<" & subPath & ">") < 0 AndAlso str_Get.ToLower.IndexOf("<?xml") <> 0 Then
          If str_Get.Substring(str_Get.IndexOf("<") + 1, str_Get.IndexOf(">") - str_Get.IndexOf("<") - 1) = str_Get.Substring(str_Get.LastIndexOf("/") + 1, str_Get.LastIndexOf(">") - str_Get.LastIndexOf("/") - 1) Then
            If str_Get.Substring(str_Get.IndexOf("<") + 1, str_Get.IndexOf(">") - str_Get.IndexOf("<") - 1) = "status" Then
              strContent = New StringBuilder("")
              strContent.Append("<" & subPath & ">")
              strContent.Append(str_Get)
              strContent.Append("</" & subPath & ">")
              str_Get = strContent.ToString
              strContent = Nothing
            End If
          Else
            strContent = New StringBuilder("")
            strContent.Append("<" & subPath & ">")
            strContent.Append(str_Get)
            strContent.Append("</" & subPath & ">")
            str_Get = strContent.ToString
            strContent = Nothing
          End If
        End If
      End If
      ' rstr gets the reply only when every step above succeeded.
      rstr = str_Get
    Catch ex As WebException
      ' Closes any error response body before storing the receive-failure marker.
      If ex.Response IsNot Nothing Then ex.Response.Close()
      PF.debugLog_Error(PublicFunction.Log_Error_Type.ServerConnectError, "PostData " & strUri & " WebException-" & ex.Message)
      Last_PostData_Error = "2:" & ex.Message
      rstr = "ToYoStoreServerError:ReceiveFailure"
    Catch ex As Exception
      PF.debugLog_Error(PublicFunction.Log_Error_Type.ServerConnectError, "PostData " & strUri & " Exception-" & ex.Message)
      Last_PostData_Error = "3:" & ex.Message
      rstr = "ToYoStoreServerError"
    End Try
  End Sub
End Class
