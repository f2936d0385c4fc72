' Handles several jobs for the client. It expands one %NAME% placeholder in a path, and it stores
' event-handling settings (mass-delete detection and the file-extension-change warning) as string
' codes through GetSettingValue/SetSettingValue. It keeps a list of hosts whose certificate errors
' are accepted, checks a remote RSS feed for a newer EULA, and sends usage events to Google
' Analytics. SetPassSslError must run before connecting to a listed host, because it both records
' the host and installs ValidateServerCertificate on ServicePointManager, which then applies to
' every HttpWebRequest in the process. CheckEula and PostGA_URL build their proxy from the same
' current-user registry values, while GA_SendEvent assembles the hit URL from cached install, user
' and hardware values and posts it on a separate thread.
Imports System.Net
Imports System.Text
Imports System.IO
Imports System.Management
Imports System.Windows.Forms
Imports Microsoft.Win32

Partial Public Class PublicFunction
    ''' <summary>
    ''' Only the first %NAME% pair is looked up, using Environ. For example "%APPDATA%\x" gives
    ''' pathPos1=0 and pathPos2=8, so the key is APPDATA.
    ''' </summary>
    Public Function GetRealPath(ByVal inPath As String) As String
        Dim RealPath As String = ""
        If inPath.IndexOf("%") > -1 Then
            Dim pathPos1, pathPos2 As Integer
            Dim ss, getKeyStr As String
            ss = ""
            getKeyStr = ""
            pathPos1 = inPath.IndexOf("%")
            pathPos2 = inPath.IndexOf("%", pathPos1 + 1)
            ' A single percent sign with no closing partner returns the input untouched.
            If pathPos2 = -1 Then Return inPath
            ' The length pathPos2-(pathPos1-1)-2 simplifies to pathPos2-pathPos1-1, the characters
            ' strictly between the two percent signs: 8-0-1=7 for "APPDATA".
            getKeyStr = inPath.Substring(pathPos1 + 1, pathPos2 - (pathPos1 - 1) - 2)
            ' Environ returns an empty string for an undefined variable, so "%NOPE%\a" becomes
            ' "\a".
            ss = Environ(getKeyStr)
            ' Replace swaps every occurrence of the same token, so "%A%\%A%" has both copies
            ' expanded, while a different second token such as %B% is left as text.
            RealPath = inPath.Replace("%" & getKeyStr & "%", ss)
        Else
            RealPath = inPath
        End If
        Return RealPath
    End Function
    '9>> 錯誤處理機制
    '執行緒偵測到可能的大量刪除檔案時的執行動作(單一檔案部份)
    Public Property EventOP_TooManyDeleteEvent() As TooManyDeleteEvent_Status
        Get
            Dim ReturnSt As TooManyDeleteEvent_Status
            Dim s_RWW As String
            s_RWW = GetSettingValue("EOP_RWW", "0", True)
            ' Stored codes map "0" to None, "1" to Had_Delete and "2" to Had_Rename. Any other
            ' text hits the empty Case Else and returns the enum's default zero value.
            Select Case s_RWW
                Case "0"
                    '未設定時預設為無動作
                    ReturnSt = TooManyDeleteEvent_Status.None
                Case "1"
                    ReturnSt = TooManyDeleteEvent_Status.Had_Delete
                Case "2"
                    ReturnSt = TooManyDeleteEvent_Status.Had_Rename
                Case Else

            End Select
            Return ReturnSt
        End Get
        Set(ByVal value As TooManyDeleteEvent_Status)
            Select Case value
                Case TooManyDeleteEvent_Status.None
                    SetSettingValue("EOP_RWW", "0", True)
                Case TooManyDeleteEvent_Status.Had_Delete
                    SetSettingValue("EOP_RWW", "1", True)
                Case TooManyDeleteEvent_Status.Had_Rename
                    SetSettingValue("EOP_RWW", "2", True)
                ' Unknown enum values are written as "0", so the getter always reads back a known
                ' code.
                Case Else
                    SetSettingValue("EOP_RWW", "0", True)
            End Select

        End Set
    End Property
    '是否為第一次設定，尚未設定過
    Public ReadOnly Property EventOP_TooManyDeleteEvent_Enable_HadSet As Boolean
        Get
            Dim ReturnSt As Boolean
            ' Reading with an empty default separates "never stored" from a stored "0", which the
            ' Enable getter cannot do because it defaults to "0".
            Dim s_RWW As String = GetSettingValue("EOP_D_PIEnable", "", True)
            ReturnSt = If(s_RWW = "", False, True)
            Return ReturnSt
        End Get
    End Property
    '執行緒偵測到可能的大量刪除檔案時是否啟用處理
    Public Property EventOP_TooManyDeleteEvent_Enable() As Boolean
        Get
            Dim ReturnSt As Boolean
            Dim s_RWW As String = GetSettingValue("EOP_D_PIEnable", "0", True)
            ' Only the exact text "1" counts as enabled; empty, "0" or any other text is False.
            ReturnSt = If(s_RWW = "1", True, False)
            Return ReturnSt
        End Get
        Set(ByVal value As Boolean)
            If value = True Then
                SetSettingValue("EOP_D_PIEnable", "1", True)
            Else
                SetSettingValue("EOP_D_PIEnable", "0", True)
            End If
        End Set
    End Property
    Public ReadOnly Property EventOP_FileExtChangeWarning_Enable_HadSet As Boolean
        Get
            Dim ReturnSt As Boolean
            Dim s_RWW As String = GetSettingValue("FileExtChangeW", "", True)
            ReturnSt = If(s_RWW = "", False, True)
            Return ReturnSt
        End Get
    End Property
    Public Property EventOP_FileExtChangeWarning_Enable() As FileExtChangeWarningrETURN
        Get
            Dim ReturnSt As FileExtChangeWarningrETURN
            ' For non-private clients the getter itself writes "1" the first time it finds no
            ' value. Reading therefore has a side effect, and
            ' EventOP_FileExtChangeWarning_Enable_HadSet reports True afterwards.
            If IsPrivateClient = False Then
                If GetSettingValue("FileExtChangeW", "", True) = "" Then
                    SetSettingValue("FileExtChangeW", "1", True)
                End If
            End If
            Dim s_RWW As String = GetSettingValue("FileExtChangeW", "0", True)
            ' Numeric text is passed through CInt and cast to the enum, so "1" yields the member
            ' whose value is 1; non-numeric text yields Disable.
            ReturnSt = If(IsNumeric(s_RWW), CType(CInt(s_RWW), FileExtChangeWarningrETURN), FileExtChangeWarningrETURN.Disable)
            Return ReturnSt
        End Get
        Set(ByVal value As FileExtChangeWarningrETURN)
            ' Stores the enum's integer value as text, which the getter's CInt turns back into the
            ' same member.
            SetSettingValue("FileExtChangeW", CInt(value).ToString, True)
        End Set
    End Property
    '執行緒偵測到可能的大量刪除檔案時的秒數(單一檔案部份)
    Public Property EventOP_DeletePassInSec() As Integer
        Get
            Dim ReturnSt As Integer '大量刪除的間隔秒數
            Dim s_RWW As String
            ' When nothing is stored this reads "100" seconds; stored text that is not numeric
            ' gives 0.
            s_RWW = GetSettingValue("EOP_D_PISec", "100", True)
            If IsNumeric(s_RWW) Then
                ' The numeric string is converted implicitly to Integer, so "30" becomes 30.
                ReturnSt = s_RWW
            Else
                ReturnSt = 0
            End If
            Return ReturnSt
        End Get
        Set(ByVal value As Integer)
            SetSettingValue("EOP_D_PISec", value.ToString, True)
        End Set
    End Property


    '執行緒偵測到可能的大量刪除檔案時的數量上限
    Public Property EventOP_DeletePassInCountLimit() As Integer
        Get
            Dim ReturnSt As Integer
            Dim s_RWW As String
            ' Same scheme as EventOP_DeletePassInSec: the default limit is "100", and non-numeric
            ' text gives 0.
            s_RWW = GetSettingValue("EOP_D_PILimit", "100", True)
            If IsNumeric(s_RWW) Then
                ReturnSt = s_RWW
            Else
                ReturnSt = 0
            End If
            Return ReturnSt
        End Get
        Set(ByVal value As Integer)
            SetSettingValue("EOP_D_PILimit", value.ToString, True)
        End Set
    End Property


    Public Sub SetPassSslError(ByVal PassSSL_url As String)
        ' An address ending in "/sg" is stored without those three characters, so the callback
        ' compares against the base address.
        If PassSSL_url.EndsWith("/sg") = True Then
            PassSSL_url = PassSSL_url.Substring(0, PassSSL_url.Length - 3)
        End If
        If DebugShowAll = True Then debugLog(debugType.Log_Info, "SetPassSslError :" & PassSSL_url)

        ' Blank input still installs the callback but adds no entry.
        If PassSSL_url.Trim.Length > 0 Then
            ' ArrayList.Contains compares exact strings, so entries differing only in case are
            ' both kept; matching later lowercases them anyway.
            If PassSslErrUrl.Contains(PassSSL_url) = False Then
                PassSslErrUrl.Add(PassSSL_url)
            End If
            ' Assigning the callback replaces any earlier one for the whole process, and repeated
            ' calls simply set it again.
            ServicePointManager.ServerCertificateValidationCallback = AddressOf ValidateServerCertificate
            If DebugShowAll = True Then debugLog(debugType.Log_Info, "SetPassSslError RemoteCertificateValidationCallback set to AddressOf ValidateServerCertificate")
        Else
            ServicePointManager.ServerCertificateValidationCallback = AddressOf ValidateServerCertificate
            If DebugShowAll = True Then debugLog(debugType.Log_Info, "SetPassSslError RemoteCertificateValidationCallback set to AddressOf ValidateServerCertificate")
        End If

    End Sub
    ''' <summary>
    ''' Addresses or host strings whose certificate errors ValidateServerCertificate accepts; in
    ''' this code only SetPassSslError adds to it.
    ''' </summary>
    Private PassSslErrUrl As ArrayList
    Private Function ValidateServerCertificate(
    ByVal sender As Object,
    ByVal certificate As System.Security.Cryptography.X509Certificates.X509Certificate,
    ByVal chain As System.Security.Cryptography.X509Certificates.X509Chain,
    ByVal sslPolicyErrors__1 As System.Net.Security.SslPolicyErrors) As Boolean

        '確認憑證主機是否有問題 start
        If sslPolicyErrors__1 = System.Net.Security.SslPolicyErrors.None Then
            Return True
        End If
        Dim HostJpnName As String = ""
        ' The host comes from whichever request type raised the check; if none applies, or reading
        ' it throws, the host stays empty and only the policy check can pass.
        If TypeOf sender Is HttpWebRequest Then
            Try
                HostJpnName = DirectCast(sender, HttpWebRequest).RequestUri.Host
            Catch ex As Exception
            End Try
        End If
        If TypeOf sender Is WebClient Then
            Try
                Dim objClient As WebClient
                objClient = DirectCast(sender, WebClient)
                ' A WebClient without BaseAddress makes New Uri throw, which is swallowed, leaving
                ' the host empty.
                HostJpnName = New Uri(objClient.BaseAddress).Host
            Catch ex As Exception
            End Try
        End If
        ' HttpWebRequest also derives from WebRequest, so this block reassigns the same host for
        ' those senders.
        If TypeOf sender Is WebRequest Then
            Try
                HostJpnName = DirectCast(sender, WebRequest).RequestUri.Host
            Catch ex As Exception
            End Try
        End If
        If HostJpnName.IndexOf("127.0.0.1") > -1 Then
            Return True
        End If
        Dim CheckFindUrl As Boolean = False
        Try
            If HostJpnName.Length > 0 Then
                ' Anything from a colon onward is dropped so that only the bare host name is
                ' compared.
                If HostJpnName.IndexOf(":") >= 0 Then
                    HostJpnName = HostJpnName.Substring(0, HostJpnName.IndexOf(":"))
                End If
                If PassSslErrUrl.Count > 0 Then
                    Dim everyUrl As String = ""
                    For Each everyUrl In PassSslErrUrl
                        everyUrl = everyUrl.ToLower.Replace("http://", "https://")
                        If everyUrl.IndexOf("//") > -1 Then
                            If everyUrl.IndexOf("/", 8) > -1 Then
                                If everyUrl.IndexOf(":", 8) > -1 Then
                                    If everyUrl.IndexOf("https://" & HostJpnName.ToLower & ":") > -1 Then
                                        CheckFindUrl = True
                                        Exit For
                                    End If
                                Else
                                    If everyUrl.IndexOf("https://" & HostJpnName.ToLower & "/") > -1 Then
                                        CheckFindUrl = True
                                        Exit For
                                    End If
                                End If
                            Else
                                If everyUrl = "https://" & HostJpnName.ToLower Then
                                    CheckFindUrl = True
                                    Exit For
                                End If
                            End If
                        Else
                            ' Entries without a scheme are matched by finding the host followed by
                            ' ":" or "/" anywhere in the entry.
                            If everyUrl.IndexOf("/") > -1 Then
                                If everyUrl.IndexOf(":") > -1 Then
                                    If everyUrl.IndexOf(HostJpnName.ToLower & ":") > -1 Then
                                        CheckFindUrl = True
                                        Exit For
                                    End If
                                Else
                                    If everyUrl.IndexOf(HostJpnName.ToLower & "/") > -1 Then
                                        CheckFindUrl = True
                                        Exit For
                                    End If
                                End If
                            Else
                                If everyUrl.IndexOf(":") > -1 Then
                                    If everyUrl.IndexOf(HostJpnName.ToLower & ":") > -1 Then
                                        CheckFindUrl = True
                                        Exit For
                                    End If
                                Else
                                    ' A bare host entry must equal the host exactly; there is no
                                    ' Exit For here, so the loop continues, but CheckFindUrl stays
                                    ' True.
                                    If everyUrl.ToLower = HostJpnName Then
                                        CheckFindUrl = True
                                    End If
                                End If
                            End If
                        End If
                    Next
                End If
            End If
        Catch ex As Exception

        End Try

        If CheckFindUrl = True Then
            Return True
        End If

        Return False

    End Function
    Private inLastCmdTimeStr As String
    ''' <summary>
    ''' The value can be read once: the getter returns the stored text and clears it, so a second
    ''' read gets the placeholder.
    ''' </summary>
    Public Property LastCmdTimeStr() As String
        Get
            Dim ss As String = ""
            If String.IsNullOrEmpty(inLastCmdTimeStr) = False Then
                ss = inLastCmdTimeStr
                inLastCmdTimeStr = ""
            End If

            If String.IsNullOrEmpty(ss) = True Then
                ' When nothing is pending, this returns four semicolons, which is five empty
                ' fields.
                ss = ";;;;"
            End If
            Return ss
        End Get
        Set(ByVal value As String)
            inLastCmdTimeStr = value
        End Set
    End Property
    Public Property EulaVersion As String
        Get
            Dim ss As String = GetSettingValue("EulaVersion", "", False)
            If String.IsNullOrEmpty(ss) = True Then ss = "0.0.0.0"
            Return ss
        End Get
        Set(value As String)
            SetSettingValue("EulaVersion", value, False)
        End Set
    End Property
    Public Function CheckEula(ByVal Uid As String) As CheckEulaReturn
        Dim Ret As New PublicFunction.CheckEulaReturn
        ' Private clients, and versions containing "(GOV)" after the first character, never query
        ' the server and always report no new EULA.
        If IsPrivateClient = True Or ClientVersion.IndexOf("(GOV)") > 0 Then
            Ret.HadNewEula = False
            Return Ret
        End If
        Ret.HadNewEula = False

        ' The %aid% and %version% tokens are replaced with the user id and the stored EulaVersion.
        Dim CheckUrl As String = "https://update2.example/gus/AWS/EULA/?id=%aid%&v=%version%"
        Try
            CheckUrl = CheckUrl.Replace("%aid%", Uid)
            CheckUrl = CheckUrl.Replace("%version%", EulaVersion)

        Catch ex As Exception
            Return Ret
        End Try
        Dim getResultStr As String = ""
        Dim ProxyUrl As String = ""
        Dim ProxyPort As String = ""
        Dim PProxyUID As String = ""
        Dim ProxyPassword As String = ""
        Dim IsUseProxy As Boolean = False
        Dim UseProxy As String = ""
        Dim getGUID As String = ""
        Try
            ' UseProxy "N" means no proxy, "A" means AutoProxy, and any other value means a manual
            ' proxy read from the registry. It defaults to "N" here, and any registry error also
            ' leaves the proxy off.
            UseProxy = OpenCurrentUserReg("SOFTWARE\OBSAZA\OmniStore\YoStore", False).GetValue("UseProxy", "N")
            UseProxy = UseProxy.ToUpper(Globalization.CultureInfo.CurrentCulture)
            If UseProxy = "N" Then
                IsUseProxy = False
            ElseIf UseProxy = "A" Then
                IsUseProxy = True
            Else
                IsUseProxy = True
                ProxyUrl = OpenCurrentUserReg("SOFTWARE\OBSAZA\OmniStore\YoStore", False).GetValue("ProxyUrl", "")
                ProxyPort = OpenCurrentUserReg("SOFTWARE\OBSAZA\OmniStore\YoStore", False).GetValue("ProxyPort", "")
                PProxyUID = OpenCurrentUserReg("SOFTWARE\OBSAZA\OmniStore\YoStore", False).GetValue("ProxyUID", "")
                ProxyPassword = OpenCurrentUserReg("SOFTWARE\OBSAZA\OmniStore\YoStore", False).GetValue("ProxyPassword", "")
                ' A manual setting without an address falls back to a direct connection.
                If ProxyUrl = "" Then
                    IsUseProxy = False
                End If
            End If
        Catch ex As Exception
            IsUseProxy = False
        End Try


        Try
            Dim request As WebRequest = WebRequest.Create(CheckUrl)

            request.Method = "GET"
            '2019-11-27 add proxy
            If IsUseProxy = True Then
                If UseProxy = "A" Then
                    AutoProxy(request)
                Else
                    If ProxyUrl = "" Then
                        request.Proxy = Nothing
                    Else
                        Dim myproxy As WebProxy
                        If ProxyPort = "" Then
                            myproxy = New WebProxy(ProxyUrl)
                        Else
                            If IsNumeric(ProxyPort) = True Then
                                myproxy = New WebProxy(ProxyUrl, CInt(ProxyPort))
                            Else
                                myproxy = New WebProxy(ProxyUrl)
                            End If

                        End If
                        If PProxyUID <> "" Then
                            myproxy.Credentials = New NetworkCredential(PProxyUID, ProxyPassword)
                        End If
                        ' Expect100Continue is a ServicePointManager setting, so turning it off
                        ' affects every later request in the process.
                        Net.ServicePointManager.Expect100Continue = False
                        request.Proxy = myproxy
                    End If
                End If
            Else
                request.Proxy = Nothing
            End If
            ' Any network or response failure returns Ret with HadNewEula False, so callers see a
            ' failed check as "no new EULA".
            Using reader As New System.IO.StreamReader(request.GetResponse().GetResponseStream(), System.Text.Encoding.UTF8)
                getResultStr = reader.ReadToEnd()
            End Using
        Catch ex As Exception
            Return Ret
        End Try

        '確認xml格式是否正常
        Dim xmlDoc As New System.Xml.XmlDocument
        ' Clearing XmlResolver keeps LoadXml from fetching external DTDs or entities named in the
        ' response.
        xmlDoc.XmlResolver = Nothing
        Try
            xmlDoc.LoadXml(getResultStr)
        Catch ex As Exception
            Return Ret
        End Try
        Dim downloadUrl As String = ""
        Dim fname As String = ""
        Dim remark As String = ""

        Try

            Dim rssNode As System.Xml.XmlNodeList = xmlDoc.SelectNodes("rss")
            ' The response must be rss/channel/item; if rss or channel is missing, the call throws
            ' and the outer Catch returns no new EULA.
            Dim itempNode As System.Xml.XmlNodeList = rssNode.Item(0).SelectSingleNode("channel").SelectNodes("item")

            Dim everyNode As System.Xml.XmlNode
            For Each everyNode In itempNode
                Try
                    ' Only the first non-empty guid is kept; items lacking a guid throw inside the
                    ' inner Try and are skipped.
                    If String.IsNullOrEmpty(getGUID) Then
                        getGUID = everyNode.SelectSingleNode("guid").InnerText
                    End If

                Catch ex As Exception

                End Try
            Next
            xmlDoc = Nothing
        Catch ex As Exception
            Return Ret
        End Try
        ' Any guid in the feed counts as a new EULA, and no comparison with EulaVersion happens
        ' here; the current version only travels in the query string.
        If String.IsNullOrEmpty(getGUID) Then
            Ret.HadNewEula = False
        Else
            Ret.NewEulaVersion = getGUID
            Ret.HadNewEula = True
        End If
        Return Ret
    End Function

    Private GA_inInstallGUID As String

    ''' <summary>
    ''' The value is cached after the first non-empty read from the local-machine registry; an empty
    ''' result is re-read on every call.
    ''' </summary>
    Private ReadOnly Property GA_InstallGuid As String
        Get
            Dim ReturnSt As String = ""
            If String.IsNullOrEmpty(GA_inInstallGUID) Then
                GA_inInstallGUID = OpenLocalMachineReg("SOFTWARE\OBSAZA\OmniStore\YoStore", False).GetValue("GAGUID", "")
            End If
            ReturnSt = GA_inInstallGUID
            Return ReturnSt
        End Get
    End Property
    Private GA_inCurrentUser As String

    ''' <summary>
    ''' The raw user id is cached, but only its MD5 leaves this property; without a user it returns
    ''' "not_login".
    ''' </summary>
    Private ReadOnly Property GA_CurrentUser As String
        Get
            Dim ReturnSt As String
            ReturnSt = ""
            If String.IsNullOrEmpty(GA_inCurrentUser) Then
                If USERID_Is_Null = False Then
                    GA_inCurrentUser = GetUID
                End If
            End If
            If String.IsNullOrEmpty(GA_inCurrentUser) Then
                ReturnSt = "not_login"
            Else
                ReturnSt = MD5(GA_inCurrentUser)
            End If
            Return ReturnSt
        End Get
    End Property
    Private GA_inProductModel As String

    ''' <summary>
    ''' GetSelfActivation_Info is parsed as "key:value" pairs joined by semicolons, and the
    ''' manufacturer and productname values are combined. For example
    ''' "manufacturer:Acme;productname:X1" gives "Acme-X1".
    ''' </summary>
    Private ReadOnly Property GA_ProductModel As String
        Get
            Dim ReturnSt As String
            ReturnSt = ""
            If String.IsNullOrEmpty(GA_inProductModel) Then
                Dim inInfo As String = GetSelfActivation_Info()
                Dim getAllDetail() As String = inInfo.Split(";")
                Dim productModleName, ProductName As String
                productModleName = ""
                ProductName = ""
                Dim idxAll As Integer
                For idxAll = 0 To getAllDetail.Length - 1
                    If getAllDetail(idxAll).Split(":").GetValue(0) = "manufacturer" Then
                        productModleName = getAllDetail(idxAll).Split(":").GetValue(1)
                    ElseIf getAllDetail(idxAll).Split(":").GetValue(0) = "productname" Then
                        ProductName = getAllDetail(idxAll).Split(":").GetValue(1)
                    End If
                Next
                ' The result is cached even when both values are missing, which yields just "-".
                GA_inProductModel = productModleName & "-" & ProductName
            End If
            ReturnSt = GA_inProductModel
            Return ReturnSt
        End Get
    End Property
    Private nowSystemWinVersion As Version
    ''' <summary>
    ''' Registry CurrentMajorVersionNumber and CurrentMinorVersionNumber take precedence.
    ''' Environment.OSVersion is used when a value is absent, or when the key cannot be opened and
    ''' the resulting exception is caught. The result is cached on this instance.
    ''' </summary>
    Public Function GetWindowsVersion() As Version '20220204
        If nowSystemWinVersion Is Nothing Then
            Dim MajarInt, MinorInt As Integer
            MajarInt = System.Environment.OSVersion.Version.Major
            MinorInt = System.Environment.OSVersion.Version.Minor
            Try
                MajarInt = Microsoft.Win32.Registry.LocalMachine.OpenSubKey("SOFTWARE\Microsoft\Windows NT\CurrentVersion", False).GetValue("CurrentMajorVersionNumber", System.Environment.OSVersion.Version.Major)
            Catch ex As Exception

            End Try
            Try
                MinorInt = Microsoft.Win32.Registry.LocalMachine.OpenSubKey("SOFTWARE\Microsoft\Windows NT\CurrentVersion", False).GetValue("CurrentMinorVersionNumber", System.Environment.OSVersion.Version.Minor)
            Catch ex As Exception

            End Try
            nowSystemWinVersion = New Version(MajarInt, MinorInt)
        End If
        Return nowSystemWinVersion
    End Function
    Private nowSystemWinVersionName As String
    Public Function GetWindowsVersionName() As String
        If String.IsNullOrEmpty(nowSystemWinVersionName) Then
            Try
                ' ProductName falls back to the OSVersion major number, such as "10". If opening
                ' the key throws, the field stays Nothing and the next call tries again.
                nowSystemWinVersionName = Microsoft.Win32.Registry.LocalMachine.OpenSubKey("SOFTWARE\Microsoft\Windows NT\CurrentVersion", False).GetValue("ProductName", System.Environment.OSVersion.Version.Major)
            Catch ex As Exception
            End Try

        End If
        Return nowSystemWinVersionName
    End Function
    Public Function GA_SendEvent(ByVal EventA As GA_EventAction, Optional ByVal UID As String = "") As Boolean
        Dim ReturnB As Boolean = True
        ' A private client without its own analytics name sends nothing and returns False.
        If IsPrivateClient = True And String.IsNullOrEmpty(GetPrivateClient_GANAME) Then Return False
        Try

            Dim firstType, SecondType As String
            firstType = ""
            SecondType = ""
            ' Each enum value maps to an event category (ec) and action (ea); values not listed
            ' here send both as empty strings.
            If EventA = GA_EventAction.Login_UserOP Then
                firstType = "Login"
                SecondType = "Login OK"
            ElseIf EventA = GA_EventAction.Login_Fail_UserOP Then
                firstType = "Login"
                SecondType = "Login Fail"
            ElseIf EventA = GA_EventAction.LogOut_UserOP Then
                firstType = "Login"
                SecondType = "LogOut"
            ElseIf EventA = GA_EventAction.RegistryAccount_UserOP Then
                firstType = "SignUp"
                SecondType = "RegistryAccount"
            ElseIf EventA = GA_EventAction.AccumulatePrivilege Then
                firstType = "SignUp"
                SecondType = "AccumulatePrivilege"
            ElseIf EventA = GA_EventAction.ExitApp_UserOP Then
                firstType = "RUN"
                SecondType = "ExitApp"
            ElseIf EventA = GA_EventAction.StartApp Then
                firstType = "RUN"
                SecondType = "StartApp"
            ElseIf EventA = GA_EventAction.ReRunApp Then
                firstType = "RUN"
                SecondType = "ReRunApp"
            ElseIf EventA = GA_EventAction.RD_TEST Then
                firstType = "TEST"
                SecondType = "FromRD"
            ElseIf EventA = GA_EventAction.UpdateDownloadFIleSignErr Then
                firstType = "UpdateError"
                SecondType = "DownloadFIleSignErr"
            ElseIf EventA = GA_EventAction.UpdateXMLEncodeErr Then
                firstType = "UpdateError"
                SecondType = "XMLEncodeErr"
            ElseIf EventA = GA_EventAction.NUP_SystemTaryMenu Then
                firstType = "Promote"
                SecondType = "新用戶促購_右鍵選單"
            ElseIf EventA = GA_EventAction.NUP_SettingForm Then
                firstType = "Promote"
                SecondType = "新用戶促購_設定資訊"
            ElseIf EventA = GA_EventAction.OPENID_GOOGLE Then
                firstType = "OPENID"
                SecondType = "Google"
            ElseIf EventA = GA_EventAction.OPENID_FB Then
                firstType = "OPENID"
                SecondType = "Facebook"
            End If
            'Get Showing Size
            Dim sizeX, sizeY As Integer
            sizeX = Screen.PrimaryScreen.Bounds.Width
            sizeY = Screen.PrimaryScreen.Bounds.Height

            'build Url
            Dim resultUrl As String = ""
            ' The hit carries these parameters: ul language, sr screen size such as 1920x1080, cid
            ' install id, an app name, av version, uid hashed user and cd1 hardware model.
            Dim sbSql As New StringBuilder("https://www.google-analytics.com/r/collect?v=1&t=event&_s=1")
            '20220718 Add  "&de=UTF-8" to Url
            sbSql.Append("&ul=" & GetLanguageSet)
            sbSql.Append("&de=UTF-8")
            sbSql.Append("&sr=")
            sbSql.Append(sizeX)
            sbSql.Append("x")
            sbSql.Append(sizeY)
            sbSql.Append("&cid=")
            sbSql.Append(System.Web.HttpUtility.UrlEncode(GA_InstallGuid))
            sbSql.Append("&tid=YOUR_GA_TRACKING_ID")
            sbSql.Append("&an=")
            If String.IsNullOrEmpty(GetPrivateClient_GANAME) Then
                sbSql.Append(System.Web.HttpUtility.UrlEncode(PRODUCT_NAME))
            Else
                sbSql.Append(System.Web.HttpUtility.UrlEncode(GetPrivateClient_GANAME))
            End If
            sbSql.Append("&av=")
            sbSql.Append(System.Web.HttpUtility.UrlEncode(ClientVersion))
            sbSql.Append("&ea=")
            sbSql.Append(System.Web.HttpUtility.UrlEncode(SecondType))
            sbSql.Append("&ec=")
            sbSql.Append(System.Web.HttpUtility.UrlEncode(firstType))
            sbSql.Append("&uid=")
            Dim userIDStr As String = ""
            ' A passed UID is lowercased and then hashed. The default path uses GA_CurrentUser,
            ' which is already hashed (or "not_login"), and only lowercases it.
            If String.IsNullOrEmpty(UID) Then
                userIDStr = GA_CurrentUser.ToLower
                sbSql.Append(System.Web.HttpUtility.UrlEncode(userIDStr))
            Else
                userIDStr = UID.ToLower
                sbSql.Append(System.Web.HttpUtility.UrlEncode(MD5(userIDStr)))
            End If
            sbSql.Append("&cd1=")
            sbSql.Append(System.Web.HttpUtility.UrlEncode(GA_ProductModel))
            resultUrl = sbSql.ToString
            debugLog(debugType.Log_Info, "GA URL:" & resultUrl)

            'Send Web request
            Dim ourPost As New PostGA_Data
            ourPost.Url_GA = resultUrl
            '20220204 借用win10 chrome
            ourPost.UserAgent = "Mozilla/5.0 (Windows NT " & GetWindowsVersion.Major & "." & GetWindowsVersion.Minor & "; Win64; x64) AppleWebKit/537.36 (KHTML, like Gecko) Chrome/59.0.3071.115 Safari/537.36"

            ' The request runs on its own thread so the caller does not wait. A True result means
            ' only that the thread started, not that the hit was delivered.
            Dim oSendThread As New System.Threading.Thread(AddressOf PostGA_URL)
            oSendThread.Start(ourPost)

        Catch ex As Exception
            debugLog(debugType.Log_Info, "GA err:" & ex.Message)
            ReturnB = False
        End Try
        Return ReturnB
    End Function
    ''' <summary>
    ''' Resolves the proxy the same way as CheckEula, except that an unset UseProxy defaults to "A"
    ''' here and the registry is read again for each comparison.
    ''' </summary>
    Private Sub PostGA_URL(ByVal inGAData As PostGA_Data)
        Try

            ' The result of WebRequest.Create is narrowed implicitly to HttpWebRequest so that
            ' KeepAlive, UserAgent and Accept can be set.
            Dim request As HttpWebRequest = WebRequest.Create(inGAData.Url_GA)

            If OpenCurrentUserReg("SOFTWARE\OBSAZA\OmniStore\YoStore", False).GetValue("UseProxy", "A") = "N" Then
                request.Proxy = Nothing
            ElseIf OpenCurrentUserReg("SOFTWARE\OBSAZA\OmniStore\YoStore", False).GetValue("UseProxy", "A") = "A" Then
                AutoProxy(request)
            Else
                Dim ProxyUrl, PProxyUID, ProxyPassword, ProxyPort As String
                ProxyUrl = OpenCurrentUserReg("SOFTWARE\OBSAZA\OmniStore\YoStore", False).GetValue("ProxyUrl", "")
                ProxyPort = OpenCurrentUserReg("SOFTWARE\OBSAZA\OmniStore\YoStore", False).GetValue("ProxyPort", "")
                PProxyUID = OpenCurrentUserReg("SOFTWARE\OBSAZA\OmniStore\YoStore", False).GetValue("ProxyUID", "")
                ProxyPassword = OpenCurrentUserReg("SOFTWARE\OBSAZA\OmniStore\YoStore", False).GetValue("ProxyPassword", "")
                If ProxyUrl = "" Then
                    request.Proxy = Nothing
                Else
                    Dim myproxy As WebProxy
                    If ProxyPort = "" Then
                        myproxy = New WebProxy(ProxyUrl)
                    Else
                        If IsNumeric(ProxyPort) = True Then
                            myproxy = New WebProxy(ProxyUrl, CInt(ProxyPort))
                        Else
                            myproxy = New WebProxy(ProxyUrl)
                        End If
                    End If
                    ' Credentials are attached only when a proxy user is stored; the password may
                    ' be empty.
                    If PProxyUID <> "" Then myproxy.Credentials = New NetworkCredential(PProxyUID, ProxyPassword)
                    request.Proxy = myproxy
                End If
            End If
            request.KeepAlive = True

            If Not (String.IsNullOrEmpty(inGAData.UserAgent)) Then
                request.UserAgent = inGAData.UserAgent
            End If
            request.Accept = "image/webp,image/apng,image/*,*/*;q=0.8"
            ' The response body is read fully and discarded; any failure is only logged, since
            ' nothing waits on this thread.
            Dim response As HttpWebResponse = request.GetResponse()
            Dim enc As New UTF8Encoding()
            Dim s As StreamReader = New StreamReader(response.GetResponseStream(), DirectCast(enc, Encoding))
            Dim ss As String
            Using (s)
                ss = s.ReadToEnd
            End Using
            request = Nothing

        Catch ex As Exception
            debugLog(debugType.Log_Info, "GA 1 err:" & ex.Message)

        End Try

    End Sub
    Partial Public Structure FItemType
        Public SelfShared As Boolean
        Public FriendShared As Boolean
        Public infected As Boolean
        Public isorigdeleted As Boolean
        ''' <summary>
        ''' Clears all four flags to False, the same state a new structure starts with, so this
        ''' matters when an existing value is reused.
        ''' </summary>
        Public Sub init()
            SelfShared = False
            FriendShared = False
            infected = False
            isorigdeleted = False
        End Sub
    End Structure
End Class
