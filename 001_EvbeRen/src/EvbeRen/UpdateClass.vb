' Checks a remote RSS feed for a newer build, checks a downloaded installer against what the feed
' announced, and maps registry paths onto the installed product's own subkeys. CheckUpdate fills
' the URL template with version, language and Uid and fetches it through CheckUpdatePostData. It
' parses each RSS item's link into an update XML and stores the download URL, size, MD5 and
' version in public fields. CheckFileIsRightWithUpdateInfo reads the size and MD5 fields and also
' checks the file's signature, so it expects CheckUpdate to have run first. The constructor and
' GetWorkIDInfo match the work folder against HKLM product entries, and those matches drive the
' path rewriting in OpenCurrentUserReg and OpenLocalMachineReg.
Imports weldeBex
Imports System.Threading
Imports System.IO
Imports Microsoft.VisualBasic.ApplicationServices
Imports System.Web
Imports System.Xml
Imports System.Net.Security
Imports System.Security.Cryptography
Imports System.Security.Cryptography.X509Certificates
Imports System.Net.Http
Imports Microsoft.Win32

Namespace EvbeRen
Public Class UpdateClass

    ''' <summary>
    ''' CheckUpdate overwrites this template in place. A later call therefore sees text that is
    ''' already filled in, and the EndsWith test stops "&amp;r=1" from being added twice.
    ''' </summary>
    Public rss_update_url As String = "https://update2.example/gus/AWS/awssync4win/?id=%aid%&v=%version%"
    ''' <summary>
    ''' Copied over rss_update_url when the client version contains "(GOV)".
    ''' </summary>
    Public rss_update_GOV_url As String = "https://update06.example/gus/AWS/awssync4win_isc/?id=%aid%&v=%version%"
    ''' <summary>
    ''' Goes in for %aid%, so the caller must set it before CheckUpdate.
    ''' </summary>
    Public Uid As String = ""
    ''' <summary>
    ''' Raw response body from the last CheckUpdate request; CheckUpdatePostData returns an empty
    ''' string on failure, so this is never Nothing after a call.
    ''' </summary>
    Private restr As String = ""
    Private proxyURI As String = ""
    Private proxyPORT As String = ""
    Private proxyUID As String = ""
    Private proxyPWD As String = ""
    Private proxyEnable As Boolean = False
    Private useProxy As String = ""

    ''' <summary>
    ''' When True, CheckUpdate adds "&amp;r=1" to the request URL.
    ''' </summary>
    Public UpdateByUser As Boolean = False
    ''' <summary>
    ''' These four fields are filled by CheckUpdate from the last RSS item it handles. They keep
    ''' their old values if the feed has no items, and an empty UpdateDownloadUrl means no update.
    ''' </summary>
    Public UpdateDownloadUrl As String = ""
    Public UpdateDownloadSize As String = ""
    Public UpdateDownloadMD5 As String = ""
    Public UpdateDownloadVersion As String = ""
    ''' <summary>
    ''' Set True only on the HadNewVersion path. It is set False when building or sending the
    ''' request fails; the other error returns leave it as it was.
    ''' </summary>
    Public UpdateCheck_Yes As Boolean = False
    ''' <summary>
    ''' System default LANGID, used in LanguageSetCheck_ForServer when the AcceptLanguage registry
    ''' value is empty.
    ''' </summary>
    Public Declare Function GetSystemDefaultLangID Lib "kernel32" () As Short
    Private iLanguageSetForServer As String = ""


    <System.Runtime.InteropServices.DllImport("kernel32.dll", SetLastError:=True, CallingConvention:=System.Runtime.InteropServices.CallingConvention.ThisCall)> _
    Private Shared Function IsWow64Process( _
    ByVal hProcess As Long, _
    ByRef Wow64Process As Boolean) As Long
    End Function

    Private HadGetOP6432 As Boolean = False
    Private OPIs64 As Boolean = False


    ''' <summary>
    ''' Sends a blocking GET with a 10-second timeout through the handler from
    ''' PF.GetHttpClientHandler_Proxy. Only a 2xx response gives a body; any other status, a timeout
    ''' or an exception gives an empty string after logging. A failed request therefore reaches
    ''' CheckUpdate as an empty body, which it reports as AlreadyLatestVersion.
    ''' </summary>
    Private Function CheckUpdatePostData(ByVal in_rss_update_url As String) As String
        Dim tmpStr As String = ""
        Try
            Dim handler As HttpClientHandler = PF.GetHttpClientHandler_Proxy()

            ' 使用 using 語句確保 HttpClient 正確釋放
            Using client As New System.Net.Http.HttpClient(handler)
                ' 設定超時時間 (可選，但推薦)
                client.Timeout = TimeSpan.FromSeconds(10)

                ' 發送 GET 請求
                Dim response = client.GetAsync(in_rss_update_url).Result

                ' 檢查請求是否成功
                If response.IsSuccessStatusCode Then
                    ' 讀取並返回響應內容
                    tmpStr = response.Content.ReadAsStringAsync().Result
                End If
            End Using
        Catch ex As Exception
            PF.debugLog("CheckUpdatePostData err:" & ex.Message, PublicFunction.LogLevel.Error)
        End Try
        Return tmpStr
    End Function

    Enum CheckUpdate_Return
        HadNewVersion
        AlreadyLatestVersion
        HadError
    End Enum

    ''' <summary>
    ''' Builds the request URL, downloads the feed and walks rss/channel/item. Any parse or field
    ''' failure returns HadError. An empty body returns AlreadyLatestVersion. HadNewVersion is
    ''' returned only when an item gave a non-empty client_uri.
    ''' </summary>
    Public Function CheckUpdate() As CheckUpdate_Return
        Dim tmpValue As CheckUpdate_Return = CheckUpdate_Return.AlreadyLatestVersion
        Dim restr_xml As XmlDocument
        Try
            ' IndexOf > 0 needs "(GOV)" to appear after the first character. Any exception, such
            ' as a Nothing version, keeps the default URL.
            If PF.ClientVersion.IndexOf("(GOV)") > 0 Then
                rss_update_url = rss_update_GOV_url
            End If
        Catch ex As Exception

        End Try


        Try
            '將輸入的RSS更新的 url 做一下文字更換
            If rss_update_url.ToLower.StartsWith("http://") Then
                rss_update_url = "https://" + rss_update_url.Substring(7)
            End If

            ' Both %value1% and %version% take the application's product version. The built-in
            ' templates have only %aid% and %version%, so the other replacements change nothing
            ' there.
            rss_update_url = rss_update_url.Replace("%value1%", GetLocalMachineBriveriaWebstorageVersion)
            ' OpenCurrentUserReg uses CreateSubKey, so this read also creates the product key
            ' under HKCU if it is missing.
            rss_update_url = rss_update_url.Replace("%value2%", OpenCurrentUserReg("SOFTWARE\OBSAZA\OmniStore\YoStore").GetValue("VersionZ", ""))
            ' Gives a code such as "en_US" or "zh_TW"; see LanguageSetCheck_ForServer.
            rss_update_url = rss_update_url.Replace("%value3%", LanguageSetCheck_ForServer)
            rss_update_url = rss_update_url.Replace("%aid%", Uid)
            rss_update_url = rss_update_url.Replace("%version%", GetLocalMachineBriveriaWebstorageVersion)

            If UpdateByUser Then
                If rss_update_url.EndsWith("&r=1") = False Then
                    rss_update_url = rss_update_url & "&r=1"
                End If
            End If

        Catch ex As Exception
            UpdateCheck_Yes = False
            Return CheckUpdate_Return.HadError
        End Try

        Try
            '此時已把 PostData 放在 rss_update_url 裡

            restr = CheckUpdatePostData(rss_update_url)
        Catch ex As Exception
            PF.debugLog("Update link conn err:" & ex.Message, PublicFunction.LogLevel.Error)
            UpdateCheck_Yes = False
            Return CheckUpdate_Return.HadError
        End Try

        ' A body of only whitespace also counts as "no update".
        If String.IsNullOrEmpty(restr.Trim) Then
            PF.debugLog("Update link XML null: Already Latest Version", PublicFunction.LogLevel.Info)
            Return CheckUpdate_Return.AlreadyLatestVersion
        End If

        restr_xml = New XmlDocument
        '關閉無效的xml檢查
        restr_xml.XmlResolver = Nothing

        Try
            '載入 xml string
            restr_xml.LoadXml(restr)
        Catch ex As Exception
            PF.debugLog("Update link XML err1:" & ex.Message, PublicFunction.LogLevel.Error)
            Return CheckUpdate_Return.HadError
        End Try


        Dim description As String = ""
        Dim restr_yes_info As String = ""
        Dim restr_yes_html_iframe As String = ""

        Try

            Dim asnode As XmlNodeList
            Dim asnode2 As XmlNodeList
            Dim asnode3 As XmlNode
            ' If rss or channel is missing, a NullReferenceException is raised, and the outer
            ' Catch turns it into HadError.
            asnode = restr_xml.SelectNodes("rss")
            asnode2 = asnode(0).SelectSingleNode("channel").SelectNodes("item")

            ' Each item overwrites the download fields, so the last item wins. One bad item ends
            ' the whole check with HadError, even after earlier items have already written the
            ' fields.
            For Each asnode3 In asnode2
                Dim DecryptString As String = ""
                Try
                    ' The item's link text goes to PF.DecryptString with a key string made by
                    ' Base64-decoding a literal and reading the bytes as ASCII. An empty result or
                    ' an exception sends an Update_Fail event and stops the check.
                    DecryptString = PF.DecryptString(asnode3.SelectSingleNode("link").InnerText, System.Text.Encoding.ASCII.GetString(Convert.FromBase64String("")), False)
                    If String.IsNullOrEmpty(DecryptString) Then
                        PF.debugLog("Update XML encode Info Error, pass update! null decode string", PublicFunction.LogLevel.Error)
                        SAPI.GA_SendEvent(ServerAPI.GA_EventAction.Update_Fail, "")
                        Return CheckUpdate_Return.HadError
                    End If
                Catch ex As Exception
                    PF.debugLog("Update XML encode Info Error, pass update!" & ex.Message, PublicFunction.LogLevel.Error)
                    SAPI.GA_SendEvent(ServerAPI.GA_EventAction.Update_Fail, "")
                    Return CheckUpdate_Return.HadError
                End Try

                Dim dst_restr_xml As XmlDocument = New XmlDocument
                dst_restr_xml.XmlResolver = Nothing

                Try
                    '載入資料
                    dst_restr_xml.LoadXml(DecryptString)
                    ' The inner document must have update/client_uri, update/size and update/md5.
                    ' If any is missing, SelectSingleNode returns Nothing and the exception gives
                    ' HadError.
                    UpdateDownloadUrl = dst_restr_xml.SelectSingleNode("update").SelectSingleNode("client_uri").InnerText
                    UpdateDownloadSize = dst_restr_xml.SelectSingleNode("update").SelectSingleNode("size").InnerText
                    UpdateDownloadMD5 = dst_restr_xml.SelectSingleNode("update").SelectSingleNode("md5").InnerText
                    PF.debugLog("Update file URL:" & UpdateDownloadUrl, PublicFunction.LogLevel.Info)
                Catch ex As Exception
                    PF.debugLog("Update XML Error, pass update!" & ex.Message, PublicFunction.LogLevel.Error)
                    Return CheckUpdate_Return.HadError
                End Try
                ' These two reads sit outside the inner Try, so a missing guid or description is
                ' caught by the outer Catch and also gives HadError.
                UpdateDownloadVersion = asnode3.SelectSingleNode("guid").InnerText
                description = asnode3.SelectSingleNode("description").InnerText
            Next
            restr_xml = Nothing
            Try

                Dim tmp2_restr_xml As XmlDocument = New XmlDocument
                tmp2_restr_xml.XmlResolver = Nothing
                ' The description is wrapped in <root> so that text with several top-level
                ' elements still parses. Only the last item's description gets here. Any failure
                ' in this block is swallowed and does not change the result.
                tmp2_restr_xml.LoadXml("<root>" & description & "</root>")
                restr_yes_info = "Click [OK] to install BRIVERIA WebStorage now !"
                restr_yes_html_iframe = tmp2_restr_xml.SelectSingleNode("root").SelectSingleNode("oninstall").Attributes.Item(0).Value
                tmp2_restr_xml = Nothing


            Catch ex As Exception

            End Try

        Catch ex As Exception
            PF.debugLog("Update link XML err2:" & ex.Message, PublicFunction.LogLevel.Error)
            Return CheckUpdate_Return.HadError
        End Try

        ' The outcome depends only on whether an item set a download URL; size and MD5 may be
        ' empty.
        If String.IsNullOrEmpty(UpdateDownloadUrl) Then
            Return CheckUpdate_Return.AlreadyLatestVersion
        End If
        UpdateCheck_Yes = True
        Return CheckUpdate_Return.HadNewVersion
    End Function


    ''' <summary>
    ''' Runs three checks in a row. Each failure clears the result but does not stop the later
    ''' checks, so every failure gets logged. The signature check always runs. The size and MD5
    ''' checks run only when CheckUpdate supplied those values.
    ''' </summary>
    Public Function CheckFileIsRightWithUpdateInfo(ByVal NewFIlePath As String) As Boolean
        Dim tmpRe As Boolean = True
        If CheckDownloadFileX509(NewFIlePath, "") = True Then
            PF.debugLog("CheckFileIsRightWithUpdateInfo:file Sign check OK!", PublicFunction.LogLevel.Info)
        Else
            PF.debugLog("CheckFileIsRightWithUpdateInfo:X509 not match", PublicFunction.LogLevel.Info)
            tmpRe = False
        End If

        ' IsNumeric gates the check. A size beyond Integer range makes CInt throw, and this method
        ' does not catch that. If the file is missing, the signature check has already failed and
        ' FileInfo.Length throws here.
        If IsNumeric(UpdateDownloadSize) Then
            Dim f As FileInfo = New FileInfo(NewFIlePath)
            If f.Length = CInt(UpdateDownloadSize) Then
                PF.debugLog("CheckFileIsRightWithUpdateInfo:Size Check OK!", PublicFunction.LogLevel.Info)
            Else
                PF.debugLog("CheckFileIsRightWithUpdateInfo:Size Check Fail!", PublicFunction.LogLevel.Error)
                tmpRe = False
            End If
        Else
            PF.debugLog("CheckFileIsRightWithUpdateInfo:No Size Info", PublicFunction.LogLevel.Info)
        End If


        Try
            ' FileMD5 returns 32 lowercase hex characters, and the feed value is compared against
            ' that text as it is. An exception while hashing, such as a locked file, is logged and
            ' leaves the result unchanged.
            If String.IsNullOrEmpty(UpdateDownloadMD5) = False Then
                If FileMD5(NewFIlePath) = UpdateDownloadMD5 Then
                    PF.debugLog("CheckFileIsRightWithUpdateInfo:MD5 Check OK!", PublicFunction.LogLevel.Info)
                Else
                    PF.debugLog("CheckFileIsRightWithUpdateInfo:MD5 Check Fail!", PublicFunction.LogLevel.Error)
                    tmpRe = False
                End If
            Else
                PF.debugLog("CheckFileIsRightWithUpdateInfo:No MD5 Info", PublicFunction.LogLevel.Info)
            End If
        Catch ex As Exception
            PF.debugLog("CheckFileIsRightWithUpdateInfo ERR:" & ex.Message, PublicFunction.LogLevel.Error)
        End Try


        Return tmpRe
    End Function

    ''' <summary>
    ''' Returns False for a missing file or one without an Authenticode signature. Otherwise it
    ''' builds the signer's chain with online revocation checking (root excluded) and then needs the
    ''' subject Organization to match.
    ''' </summary>
    Private Function CheckDownloadFileX509(ByVal filePath As String, Optional ByVal CheckOName As String = "") As Boolean
        Dim tmpRe As Boolean = False
        If File.Exists(filePath) = False Then
            Return tmpRe
        End If

        Dim certificate As X509Certificate2
        Try
            Dim tmpCert As X509Certificate = X509Certificate.CreateFromSignedFile(filePath)
            certificate = New X509Certificate2(tmpCert)
            certificate.Verify()
        Catch ex As Exception
            PF.debugLog("Update File download sign Error, No digital signature found!" & ex.Message, PublicFunction.LogLevel.Error)
            Return tmpRe
        End Try

        '判斷簽章是否有效
        Dim isValid As Boolean = False
        '宣告變數，此變數用於控制X509Certificate2憑證的效期

        Dim X509C2Chain = New X509Chain()
        '指出查核時是否要排除信任錨點
        X509C2Chain.ChainPolicy.RevocationFlag = X509RevocationFlag.ExcludeRoot
        '指定指示將在正在建置的鏈結中執行哪一種驗證鏈結的模式
        X509C2Chain.ChainPolicy.RevocationMode = X509RevocationMode.Online
        '取得或設定指出 URL 擷取期間的逾時時間 這值將會回傳一個timeSpan值
        X509C2Chain.ChainPolicy.UrlRetrievalTimeout = New TimeSpan(0)
        '取得或設定將用來驗證憑證的旗號

        X509C2Chain.ChainPolicy.VerificationFlags = X509VerificationFlags.NoFlag

        '執行驗證鏈結的建置作業，若執行成功，則 Build 會傳回 True；反之，會傳回 False。
        isValid = X509C2Chain.Build(certificate)
        ' If the first build at the current time fails, the chain is rebuilt with VerificationTime
        ' set to 1 January of each year from the loop's first year onward. It stops at the first
        ' success, or once that year's 1 January is later than now. For example, if the current
        ' year is three years past the first year, the loop tries at most four dates.
        For i As Integer = 2021 To 2050
            If isValid Then
                Exit For
            End If
            If New DateTime(i, 1, 1) > DateTime.Now Then
                Exit For
            End If
            '取得或設定驗證時間點
            X509C2Chain.ChainPolicy.VerificationTime = New DateTime(i, 1, 1)
            '執行驗證鏈結的建置作業，若執行成功，則 Build 會傳回 True；反之，會傳回 False。
            isValid = X509C2Chain.Build(certificate)
        Next

        If isValid = True Then
            '簽章值是有效的
            If String.IsNullOrEmpty(CheckOName) Then
                ' With no organization passed in, the hard-coded organization name is required.
                If SubjectHasOrganization(certificate, "BRIVERIA Cloud Corporation") Then
                    tmpRe = True
                End If
            Else
                If SubjectHasOrganization(certificate, CheckOName) Then
                    tmpRe = True
                End If
            End If
            If tmpRe Then
                PF.debugLog("CheckDownloadFileX509 OK !", PublicFunction.LogLevel.Info)
            Else
                PF.debugLog("CheckDownloadFileX509 Error, not right sign!", PublicFunction.LogLevel.Error)
            End If

        End If

        Return tmpRe
    End Function


    ''' <summary>
    ''' Format(True) puts each subject RDN on its own line. The lines are split on CRLF or LF,
    ''' trimmed and compared to "O=" plus the name, ignoring case. For example, "CN=Tool, O=Example
    ''' Org, C=TW" gives the line "O=Example Org", which matches "example org".
    ''' </summary>
    Private Function SubjectHasOrganization(ByVal certificate As X509Certificate2, ByVal organization As String) As Boolean
        For Each rdn As String In certificate.SubjectName.Format(True).Split(New String() {vbCrLf, vbLf}, StringSplitOptions.RemoveEmptyEntries)
            If String.Equals(rdn.Trim(), "O=" & organization, StringComparison.OrdinalIgnoreCase) Then
                Return True
            End If
        Next
        Return False
    End Function

    ''' <summary>
    ''' Hashes the whole file from position 0 and returns it as lowercase hex through
    ''' PrintByteArray.
    ''' </summary>
    Private Function FileMD5(ByVal file_name As String)
        '以方法實體化加密演算服務
        Dim sh = MD5.Create
        '源文件二進制化
        Dim fs As FileStream = File.OpenRead(file_name)
        fs.Position = 0
        '計算文件的二進制值MD5
        '回傳值是加密後的字串
        Dim MD5BinaryCode() As Byte = sh.ComputeHash(fs)
        '將獲取到的字串轉換成16進制的串(不足兩位前面補0)
        Dim MD5String = PrintByteArray(MD5BinaryCode)
        fs.Close()
        '返回加密後的字串
        Return MD5String
    End Function

    ''' <summary>
    ''' Each byte becomes two uppercase hex digits, and the whole string is then lowercased. Bytes
    ''' {&amp;HAB, &amp;H05} give "ab05", and a 16-byte MD5 gives 32 characters.
    ''' </summary>
    Private Function PrintByteArray(ByVal array() As Byte)
        Dim i As Integer
        Dim my_str As String = ""
        For i = 0 To array.Length - 1
            my_str = my_str & (array(i).ToString("X2"))
        Next i
        Return my_str.ToLower()
    End Function


    ''' <summary>
    ''' Takes the first AcceptLanguage entry, for example "zh-TW,en" gives "zh-TW". If that is
    ''' empty, it falls back to the system LANGID. The value is then mapped to a server code such as
    ''' "zh_TW". Any exception, including a value shorter than two characters, gives "en_US".
    ''' </summary>
    Private Function LanguageSetCheck_ForServer() As String
        Dim tmpRe As String = ""
        Try
            Dim iSsysDefultLanguageCode As Integer
            Try
                iLanguageSetForServer = CStr(OpenCurrentUserReg("Software\Microsoft\Internet Explorer\International").GetValue("AcceptLanguage", "")).Split(New [Char]() {","c}).GetValue(0)
                If iLanguageSetForServer = "" Then
                    iSsysDefultLanguageCode = GetSystemDefaultLangID()
                    'es-ES
                    iLanguageSetForServer = Hex(iSsysDefultLanguageCode)
                    If iLanguageSetForServer.Length = 1 Then
                        iLanguageSetForServer = "000" & iLanguageSetForServer
                    ElseIf iLanguageSetForServer.Length = 2 Then
                        iLanguageSetForServer = "00" & iLanguageSetForServer
                    ElseIf iLanguageSetForServer.Length = 3 Then
                        iLanguageSetForServer = "0" & iLanguageSetForServer
                    End If
                    iLanguageSetForServer = CStr(OpenLocalMachineReg("SOFTWARE\Classes\MIME\Database\Rfc1766").GetValue(iLanguageSetForServer, "en-us")).Split(New [Char]() {";"c}).GetValue(0)
                End If
            Catch ex As Exception

            End Try
            '格式化語系代號存回 iLanguageSet
            If iLanguageSetForServer.IndexOf("_") <= 0 Then
                ' The text is lowercased unless it has an underscore after the first character,
                ' because the nested Select Case lists below match only lowercase tags.
                iLanguageSetForServer = iLanguageSetForServer.ToLower(System.Globalization.CultureInfo.InvariantCulture)
            End If
            Select Case iLanguageSetForServer.Substring(0, 2).ToLower(System.Globalization.CultureInfo.InvariantCulture)
                Case "zh" ' chinese
                    ' A Chinese tag not listed here, such as "zh-hant", leaves the value
                    ' unchanged. The same holds for Portuguese tags not listed under "pt".
                    Select Case iLanguageSetForServer
                        Case "zh-tw"
                            iLanguageSetForServer = "zh_TW" 'chinese traditional
                        Case "zh-cn"
                            iLanguageSetForServer = "zh_CN"
                        Case "zh-hk" ' 香港粵語 chinese
                            iLanguageSetForServer = "zh_TW" 'chinese traditional
                        Case "zh-sg" ' 大rt中新加坡 chinese
                            iLanguageSetForServer = "zh_CN"  'chinese
                        Case "zh-mo" 'macao
                            iLanguageSetForServer = "zh_TW"
                    End Select
                Case "en" ' english
                    iLanguageSetForServer = "en_US"
                Case "fr" ' french
                    iLanguageSetForServer = "fr_FR"
                Case "de" ' deutsch  germany (de-de、de-at、de-ch及de-lu) german
                    iLanguageSetForServer = "de_DE"
                Case "es" ' spanish
                    iLanguageSetForServer = "es_ES"
                Case "ru" ' russian
                    iLanguageSetForServer = "ru_RU"
                Case "it" ' italian
                    iLanguageSetForServer = "it_IT"
                Case "ko" ' korean
                    iLanguageSetForServer = "ko_KR"
                Case "ja" ' japanese
                    iLanguageSetForServer = "ja_JP"
                Case "ar" ' arabic
                    iLanguageSetForServer = "ar_AE"
                Case "cs" ' Czech
                    iLanguageSetForServer = "cs_CZ"
                Case "da"
                    iLanguageSetForServer = "da_DK"
                Case "el"
                    iLanguageSetForServer = "el_GR"
                Case "fi"
                    iLanguageSetForServer = "fi_FI"
                Case "hu"
                    iLanguageSetForServer = "hu_HU"
                Case "nl"
                    iLanguageSetForServer = "nl_NL"
                Case "nb"
                    iLanguageSetForServer = "nb_NO"
                Case "no"
                    iLanguageSetForServer = "nb_NO"
                Case "pl"
                    iLanguageSetForServer = "pl_PL"
                Case "pt"
                    Select Case iLanguageSetForServer
                        Case "pt-br"
                            iLanguageSetForServer = "pt_BR"
                        Case "pt"
                            iLanguageSetForServer = "pt_PT"
                        Case "pt-pt"
                            iLanguageSetForServer = "pt_PT"
                    End Select
                Case "sk"
                    iLanguageSetForServer = "sk_SK"
                Case "sv"
                    iLanguageSetForServer = "sv_SE"
                Case "th"
                    iLanguageSetForServer = "th_TH"
                Case "tr"
                    iLanguageSetForServer = "tr_TR"
                Case "vi"
                    iLanguageSetForServer = "vi_VN"
                Case Else
                    iLanguageSetForServer = "en_US"
            End Select
        Catch ex As Exception
            iLanguageSetForServer = "en_US"
        End Try
        Return iLanguageSetForServer
    End Function

    ''' <summary>
    ''' Supplies both %version% and %value1% in the update URL.
    ''' </summary>
    Private Function GetLocalMachineBriveriaWebstorageVersion() As String
        Return Application.ProductVersion
    End Function

    ''' <summary>
    ''' Treats the OS as 64-bit when "ProgramFilesDir (x86)" exists in either the native or the
    ''' Wow6432Node CurrentVersion key. A missing key throws on GetValue and gives False.
    ''' </summary>
    Private ReadOnly Property System_OSPlatformIsX64() As Boolean
        Get
            Try
                Dim val As String = ""
                val = Registry.LocalMachine.OpenSubKey("SOFTWARE\Microsoft\Windows\CurrentVersion", False).GetValue("ProgramFilesDir (x86)", "")
                If val = "" Then
                    val = Registry.LocalMachine.OpenSubKey("SOFTWARE\Wow6432Node\Microsoft\Windows\CurrentVersion", False).GetValue("ProgramFilesDir (x86)", "")
                    If val = "" Then
                        Return False
                    Else
                        Return True
                    End If
                Else
                    Return True
                End If
            Catch ex As Exception
                Return False
            End Try
        End Get
    End Property

    ''' <summary>
    ''' WorkFolder is set only for an existing directory; otherwise its getter falls back to the
    ''' registry PATH. Errors from GetWorkIDInfo are swallowed here but not in OpenCurrentUserReg.
    ''' </summary>
    Public Sub New(ByVal APPath As String)
        If Directory.Exists(APPath) Then
            WorkFolder = APPath
        End If
        Try
            GetWorkIDInfo()
        Catch ex As Exception
        End Try
    End Sub

    Private strProductName As String = ""
    Private strServiceAPFileName As String = ""
    Private strPanelAPFileName As String = ""
    Private strProductURI As String = ""
    Private strProductFullName As String = ""
    Public ReadOnly Property ProductName() As String
        Get
            ' Reading this property stores "YoStore" in strProductName. Later GetWorkIDInfo
            ' lookups then use that name even when no folder matched.
            If strProductName = "" Then
                strProductName = "YoStore"
            End If
            Return strProductName
        End Get
    End Property
    ''' <summary>
    ''' The file-name, URI and full-name properties return fixed defaults until GetWorkIDInfo reads
    ''' a non-empty override from the registry.
    ''' </summary>
    Public ReadOnly Property ServiceAPFileName() As String
        Get
            If strServiceAPFileName = "" Then
                Return "TorviNia.exe"
            Else
                Return strServiceAPFileName
            End If
        End Get
    End Property
    Public ReadOnly Property ServiceAPFileNameWithoutDotEXE() As String
        Get
            If strServiceAPFileName = "" Then
                Return "TorviNia"
            Else
                ' The override is lowercased and every ".exe" is removed, so "Svc.EXE" gives
                ' "svc".
                Return strServiceAPFileName.ToLower.Replace(".exe", "")
            End If
        End Get
    End Property
    Public ReadOnly Property PanelAPFileName() As String
        Get
            If strPanelAPFileName = "" Then
                Return "ElbeRix.exe"
            Else
                Return strPanelAPFileName
            End If
        End Get
    End Property
    Public ReadOnly Property ProductURI() As String
        Get
            If strProductURI = "" Then
                Return "asuscloud://aws.launch/"
            Else
                Return strProductURI
            End If
        End Get
    End Property
    Public ReadOnly Property ProductFullName() As String
        Get
            If strProductFullName = "" Then
                Return "BRIVERIA WebStorage"
            Else
                Return strProductFullName
            End If
        End Get
    End Property
    Private strWorkID As String = ""
    Public ReadOnly Property WorkID() As String
        Get
            Return strWorkID
        End Get
    End Property
    Private strWorkFolder As String = ""
    ''' <summary>
    ''' When empty, the getter reads PATH from the product key, first in the native view and then in
    ''' Wow6432Node, and caches the result without a trailing backslash. Registry failures leave it
    ''' empty. A non-empty value always comes back with one trailing "\". The setter turns Nothing
    ''' into "\".
    ''' </summary>
    Public Property WorkFolder() As String
        Get
            If strWorkFolder = "" Then
                Try
                    strWorkFolder = OpenLocalMachineReg("SOFTWARE\OBSAZA\OmniStore\YoStore").GetValue("PATH", "")
                Catch ex As Exception
                End Try
                Try
                    If strWorkFolder = "" Then
                        strWorkFolder = OpenLocalMachineReg("SOFTWARE\Wow6432Node\OBSAZA\OmniStore\YoStore").GetValue("PATH", "")
                    End If
                Catch ex As Exception
                End Try
                Return strWorkFolder
            Else
                If strWorkFolder.EndsWith("\") Then
                    Return strWorkFolder
                Else
                    Return strWorkFolder & "\"
                End If
            End If
        End Get
        Set(value As String)
            If value IsNot Nothing AndAlso value.EndsWith("\") Then
                strWorkFolder = value
            Else
                strWorkFolder = value & "\"
            End If
        End Set
    End Property
    ''' <summary>
    ''' Each value under the Product key names a product, and its data is an install folder. Folders
    ''' are compared lowercased with a trailing "\", and the last match sets strProductName.
    ''' OpenLocalMachineReg skips path rewriting under the Product key, so these reads use the raw
    ''' paths. If that key is missing, GetValueNames is called on Nothing and throws to the caller.
    ''' </summary>
    Private Sub GetWorkIDInfo()
        Dim strProduct As String = ""
        If String.IsNullOrEmpty(WorkFolder.Trim) = False Then
            Dim AllProducts As String() = OpenLocalMachineReg("SOFTWARE\OBSAZA\OmniStore\Product").GetValueNames()
            If AllProducts IsNot Nothing Then
                If AllProducts.Length > 0 Then
                    Dim tmpCWorkFolder As String = WorkFolder.ToLower(System.Globalization.CultureInfo.CurrentCulture)
                    If tmpCWorkFolder.EndsWith("\") = False Then
                        tmpCWorkFolder = tmpCWorkFolder & "\"
                    End If
                    For Each strProduct In AllProducts
                        Dim tmpReg_WorkFolder As String = OpenLocalMachineReg("SOFTWARE\OBSAZA\OmniStore\Product").GetValue(strProduct, "").ToString.ToLower(System.Globalization.CultureInfo.CurrentCulture)
                        If tmpReg_WorkFolder.EndsWith("\") = False Then
                            tmpReg_WorkFolder = tmpReg_WorkFolder & "\"
                        End If
                        If tmpReg_WorkFolder = tmpCWorkFolder Then
                            strProductName = strProduct
                        End If
                    Next
                End If
            End If
        End If
        ' A value missing from a subkey comes back as "", and the matching property then returns
        ' its default.
        If String.IsNullOrEmpty(strProductName.Trim) = False Then
            strWorkID = OpenLocalMachineReg("SOFTWARE\OBSAZA\OmniStore\Product\WORKID").GetValue(strProductName, "")
            strPanelAPFileName = OpenLocalMachineReg("SOFTWARE\OBSAZA\OmniStore\Product\PNAME").GetValue(strProductName, "")
            strProductFullName = OpenLocalMachineReg("SOFTWARE\OBSAZA\OmniStore\Product\PFNAME").GetValue(strProductName, "")
            strServiceAPFileName = OpenLocalMachineReg("SOFTWARE\OBSAZA\OmniStore\Product\SNAME").GetValue(strProductName, "")
            strProductURI = OpenLocalMachineReg("SOFTWARE\OBSAZA\OmniStore\Product\URI").GetValue(strProductName, "")
        End If
    End Sub

    ''' <summary>
    ''' Rewrites a path only after GetWorkIDInfo has set a service file name. A path that already
    ''' has the product subkey is unchanged. A "\yostore" segment is replaced by the product name.
    ''' Otherwise the product name is inserted after the base. For product "foo",
    ''' "SOFTWARE\OBSAZA\OmniStore\YoStore" becomes "software\obsaza\omnistore\foo". A path outside
    ''' the base comes back lowercased but otherwise unchanged.
    ''' </summary>
    Public Function GetRealProductCurrentUserRegPath(ByVal RegPath As String) As String
        Dim tmpRe As String = RegPath
        Dim tmpNormalRegPath As String = "SOFTWARE\OBSAZA\OmniStore"
        tmpNormalRegPath = tmpNormalRegPath.ToLower
        If String.IsNullOrEmpty(strServiceAPFileName) = False Then
            If RegPath.ToLower.IndexOf(tmpNormalRegPath & "\" & strProductName) >= 0 Then
            ElseIf RegPath.ToLower.IndexOf(tmpNormalRegPath & "\yostore") >= 0 Then
                tmpRe = RegPath.ToLower.Replace(tmpNormalRegPath & "\yostore", tmpNormalRegPath & "\" & strProductName)
            Else
                tmpRe = RegPath.ToLower.Replace(tmpNormalRegPath, tmpNormalRegPath & "\" & strProductName)
            End If
        End If
        Return tmpRe
    End Function

    ''' <summary>
    ''' Reloads product info when any of the three overrides is still empty and a work folder is
    ''' known. The key is always opened read/write through CreateSubKey, which creates it if it is
    ''' absent.
    ''' </summary>
    Public Function OpenCurrentUserReg(ByVal RegPath As String, Optional ByVal CanWrite As Boolean = False) As Microsoft.Win32.RegistryKey
        If String.IsNullOrEmpty(WorkFolder.Trim) = False Then
            If strServiceAPFileName = "" OrElse strPanelAPFileName = "" OrElse strWorkID = "" Then
                GetWorkIDInfo()
            End If
        End If
        RegPath = GetRealProductCurrentUserRegPath(RegPath)
        Return Registry.CurrentUser.CreateSubKey(RegPath, RegistryKeyPermissionCheck.ReadWriteSubTree)
    End Function
    ''' <summary>
    ''' Upper-cases the path and maps it onto the product key unless it lies under the Product tree.
    ''' On a 64-bit OS other than version 6.0, it opens the key under SOFTWARE\WOW6432NODE first.
    ''' Returns Nothing when no view has the key, and callers then fail on GetValue.
    ''' </summary>
    Public Function OpenLocalMachineReg(ByVal RegPath As String, Optional ByVal CanWrite As Boolean = False) As Microsoft.Win32.RegistryKey

        RegPath = RegPath.ToUpper(System.Globalization.CultureInfo.InvariantCulture)
        If RegPath.StartsWith("SOFTWARE\OBSAZA\OmniStore\Product".ToUpper(System.Globalization.CultureInfo.InvariantCulture)) = False Then
            RegPath = GetRealProductCurrentUserRegPath(RegPath)
        End If

        Dim tmpRe As Microsoft.Win32.RegistryKey = Nothing

        Try
            If System_OSPlatformIsX64 Then
                If Environment.OSVersion.Version.Major = 6 AndAlso Environment.OSVersion.Version.Minor = 0 Then
                    Try
                        tmpRe = Registry.LocalMachine.OpenSubKey(RegPath, CanWrite)
                    Catch ex As Exception
                        tmpRe = Nothing
                    End Try
                Else
                    If RegPath.StartsWith("SOFTWARE") Then
                        If RegPath.StartsWith("SOFTWARE\WOW6432NODE\") = False Then
                            If RegPath <> "SOFTWARE" Then
                                If RegPath.Length >= 9 Then
                                    ' 8 + 1 = man NN\a
                                    RegPath = RegPath.Substring(8)
                                    RegPath = "SOFTWARE\WOW6432NODE" & RegPath
                                End If
                            End If
                            Try
                                tmpRe = Registry.LocalMachine.OpenSubKey(RegPath, CanWrite)
                            Catch ex As Exception
                                tmpRe = Nothing
                            End Try
                        End If
                    End If
                End If
            Else
                tmpRe = Registry.LocalMachine.OpenSubKey(RegPath, CanWrite)
            End If
        Catch ex As Exception
        End Try

        ' Fallback: tries the path as it now stands. If the 64-bit branch already redirected it,
        ' that is the WOW path, and the prefix test below skips a second redirect. Otherwise it
        ' tries the WOW6432NODE form.
        If tmpRe Is Nothing Then
            tmpRe = Registry.LocalMachine.OpenSubKey(RegPath, CanWrite)
            If tmpRe Is Nothing Then
                If RegPath.StartsWith("SOFTWARE") Then
                    If RegPath.StartsWith("SOFTWARE\WOW6432NODE\") = False Then
                        If RegPath <> "SOFTWARE" Then
                            If RegPath.Length >= 9 Then
                                ' 8 + 1 = man NN\a
                                RegPath = RegPath.Substring(8)
                                RegPath = "SOFTWARE\WOW6432NODE" & RegPath
                            End If
                        End If
                        Try
                            tmpRe = Registry.LocalMachine.OpenSubKey(RegPath, CanWrite)
                        Catch ex As Exception
                            tmpRe = Nothing
                        End Try
                    End If
                End If
            End If
        End If

        Return tmpRe
    End Function


End Class
End Namespace
