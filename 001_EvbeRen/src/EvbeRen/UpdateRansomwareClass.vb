' Checks a remote RSS feed for a new ransomware extension list package, checks a downloaded file
' against the metadata that feed returned, and resolves per-product registry paths. CheckUpdate
' fills the feed URL with the Uid and a version read from the current user's product key. It reads
' the proxy mode, fetches the feed with a 10-second timeout, and parses each item's link text into
' an inner update document carrying a download URL, size and MD5. CheckFileIsRightWithUpdateInfo
' takes that result and the downloaded file's path and requires the signature, size and hash
' checks to pass. All registry access goes through OpenCurrentUserReg and OpenLocalMachineReg,
' which rewrite paths to the product name that GetWorkIDInfo finds by matching the work folder
' against registered products.
Imports System.ComponentModel
Imports System.Web
Imports System.Runtime.InteropServices
Imports System.Xml
Imports System.IO
Imports Microsoft.Win32
Imports System.Xml.XPath
Imports System.Net.Http
Imports System.Security
Imports System.Globalization

Namespace EvbeRen
Public Class UpdateRansomwareClass

    ''' <summary>
    ''' URL template for the feed. CheckUpdate writes the substituted URL back into this field, so a
    ''' later call finds no %aid% or %version% placeholders and reuses the values from the first
    ''' call.
    ''' </summary>
    Public rss_update_url As String = "https://update.example/gus/AWS/vfe/?id=%aid%&v=%version%"
    ''' <summary>
    ''' Substituted for %aid% in the feed URL. Left empty, the id query parameter is sent with no
    ''' value.
    ''' </summary>
    Public Uid As String = ""

    Public Declare Function GetSystemDefaultLangID Lib "kernel32" () As Short
    <DllImport("kernel32.dll", SetLastError:=True, CallingConvention:=CallingConvention.ThisCall)>
    Private Shared Function IsWow64Process(ByVal hProcess As Long, ByRef Wow64Process As Boolean) As Long
    End Function

    ''' <summary>
    ''' Raw body of the last successful feed response. CheckUpdate treats an empty or
    ''' whitespace-only body as "already latest" rather than as an error.
    ''' </summary>
    Private restr As String = ""

    ''' <summary>
    ''' Explicit proxy settings, filled by CheckUpdate only when the UseProxy mode is neither "N"
    ''' nor "A".
    ''' </summary>
    Private proxyURI As String = ""
    Private proxyPORT As String = ""
    Private proxyUID As String = ""
    Private proxyPWD As String = ""
    ''' <summary>
    ''' Cleared when the mode is "N", when no proxy URL is stored, or when reading the settings
    ''' throws.
    ''' </summary>
    Private proxyEnable As Boolean = False

    ''' <summary>
    ''' Upper-cased UseProxy mode letter. "N" disables the proxy, "A" enables it without reading an
    ''' address, and any other value enables it and reads the explicit settings.
    ''' </summary>
    Private useProxy As String = ""

    ''' <summary>
    ''' When True, CheckUpdate appends "&amp;r=1" to the feed URL.
    ''' </summary>
    Public UpdateByUser As Boolean = False

    ''' <summary>
    ''' Holds the language code produced by LanguageSetCheck_ForServer, such as "en_US" or "zh_TW".
    ''' </summary>
    Private iLanguageSetForServer As String = ""

    ''' <summary>
    ''' Result of CheckUpdate. UpdateCheck_Yes is set True only together with HadNewVersion. The
    ''' size and MD5 are raw feed text, and CheckFileIsRightWithUpdateInfo validates them later.
    ''' </summary>
    Public Structure CheckUpdate_Return
        Public Dim status As CheckUpdate_status
        Public Dim UpdateDownloadUrl As String
        Public Dim UpdateDownloadSize As String
        Public Dim UpdateDownloadMD5 As String

        ''' <summary>
        ''' Taken from the item's guid element.
        ''' </summary>
        Public UpdateDownloadVersion As String
        Public Dim UpdateCheck_Yes As Boolean
    End Structure

    Enum CheckUpdate_status
        HadNewVersion
        AlreadyLatestVersion
        HadError
    End Enum

    ''' <summary>
    ''' Runs in stages: build the URL, read proxy settings, download, parse the outer RSS, then
    ''' parse each item's inner update document. A failing stage returns early with HadError; proxy
    ''' errors are the exception and only disable the proxy. Status starts as AlreadyLatestVersion
    ''' and becomes HadNewVersion only when a download URL was found.
    ''' </summary>
    Function CheckUpdate() As CheckUpdate_Return

        Dim FUNCreturn As New CheckUpdate_Return
        FUNCreturn.status = CheckUpdate_status.AlreadyLatestVersion

        Try

            If rss_update_url.ToLower.StartsWith("http://") Then
                rss_update_url = "https://" & rss_update_url.Substring(7)
            End If
            rss_update_url = rss_update_url.Replace("%aid%", Uid)
            rss_update_url = rss_update_url.Replace("%version%", OpenCurrentUserReg("SOFTWARE\ECAREME\OmniStore\YoStore").GetValue("VersionR", "1.0.0.0"))
            If Me.UpdateByUser Then
                ' The EndsWith guard stops "&r=1" from being appended again, because the URL field
                ' keeps its value between calls.
                If Not (rss_update_url.EndsWith("&r=1")) Then
                    rss_update_url = rss_update_url & "&r=1"
                End If
            End If

        Catch ex As Exception
            FUNCreturn.UpdateCheck_Yes = False
            FUNCreturn.status = CheckUpdate_status.HadError
            Return FUNCreturn
        End Try


        Try
            ' A failure here is not fatal: the catch below only disables the proxy, and the update
            ' check goes on.
            useProxy = OpenCurrentUserReg("SOFTWARE\ECAREME\OmniStore\YoStore").GetValue("UseProxy", "N")
            useProxy = useProxy.ToUpper(CultureInfo.CurrentCulture)
            If useProxy = "N" Then
                proxyEnable = False
            ElseIf useProxy = "A" Then
                proxyEnable = True
            Else
                proxyEnable = True
                proxyURI = OpenCurrentUserReg("SOFTWARE\ECAREME\OmniStore\YoStore").GetValue("ProxyUrl", "")
                proxyPORT = OpenCurrentUserReg("SOFTWARE\ECAREME\OmniStore\YoStore").GetValue("ProxyPort", "")
                proxyUID = OpenCurrentUserReg("SOFTWARE\ECAREME\OmniStore\YoStore").GetValue("ProxyUID", "")
                proxyPWD = OpenCurrentUserReg("SOFTWARE\ECAREME\OmniStore\YoStore").GetValue("ProxyPassword", "")
                ' A proxy mode without a stored URL falls back to no proxy.
                If proxyURI = "" Then proxyEnable = False
            End If
        Catch ex As Exception
            FUNCreturn.UpdateCheck_Yes = False
            proxyEnable = False
        End Try

        Try
            Dim httpclienthandlerN472 As New HttpClientHandler
            httpclienthandlerN472 = PF.GetHttpClientHandler_Proxy()
            Using httpclientN472 As New Net.Http.HttpClient(httpclienthandlerN472)
                ' A timeout or connection failure surfaces through .Result as an exception and
                ' returns HadError. A non-success status code throws nothing and leaves restr as
                ' it was.
                httpclientN472.Timeout = TimeSpan.FromSeconds(10)
                Dim response As Net.Http.HttpResponseMessage = httpclientN472.GetAsync(rss_update_url).Result
                If response.IsSuccessStatusCode Then
                    restr = response.Content.ReadAsStringAsync.Result
                End If
            End Using
        Catch ex As Exception
            PF.debugLog("Update Ransomware link conn err:" & ex.Message, weldeBex.PublicFunction.LogLevel.Lv1_ErrorMustDo)
            FUNCreturn.status = CheckUpdate_status.HadError
            Return FUNCreturn
        End Try

        ' An empty body means the server offers no update, so this returns AlreadyLatestVersion
        ' rather than HadError.
        If String.IsNullOrEmpty(restr.Trim) Then
            PF.debugLog("Update Ransomware link XML null: Already Latest Version", weldeBex.PublicFunction.LogLevel.Lv5_TestLogShow)
            FUNCreturn.status = CheckUpdate_status.AlreadyLatestVersion
            Return FUNCreturn
        End If

        Dim doc As New XmlDocument
        ' With no resolver set, the parser fetches no external DTDs or entities named in the
        ' server's XML.
        doc.XmlResolver = Nothing

        Try
            doc.LoadXml(restr)
        Catch ex As Exception
            PF.debugLog("Update Ransomware link XML err1:" & ex.Message, weldeBex.PublicFunction.LogLevel.Lv1_ErrorMustDo)
            FUNCreturn.status = CheckUpdate_status.HadError
            Return FUNCreturn
        End Try

        Dim strDescription As String = ""
        Dim BuildVS As String = ""
        Dim OnInstall As String = ""
        Dim items As XmlNodeList = Nothing
        Try
            ' Expects rss/channel/item. If any level is missing, items stays Nothing, the loop is
            ' skipped, no URL is set, and the result is AlreadyLatestVersion.
            Dim xx As XmlNodeList = doc.SelectNodes("rss")
            If xx.Count > 0 Then
                If xx.Item(0).SelectSingleNode("channel") IsNot Nothing Then
                    items = xx.Item(0).SelectSingleNode("channel").SelectNodes("item")
                End If
            End If
            If items IsNot Nothing AndAlso items.Count > 0 Then
                ' Each item overwrites the result fields, so the last item wins. A field absent
                ' from a later item keeps the earlier item's value.
                For Each node As XmlNode In items

                    Dim downloadStr As String = ""

                    Try

                        If Not (node.SelectSingleNode("link") Is Nothing) Then
                            ' The link text goes through PF.DecryptString, and the outcome is
                            ' parsed below as the inner update document.
                            downloadStr = PF.DecryptString(node.SelectSingleNode("link").InnerText, System.Text.Encoding.ASCII.GetString(System.Convert.FromBase64String("")), False)

                        End If
                        ' An item whose link yields nothing aborts the whole check with HadError
                        ' after sending an event through SAPI.GA_SendEvent. Later items are not
                        ' tried.
                        If String.IsNullOrEmpty(downloadStr) Then
                            PF.debugLog("Update Ransomware XML encode Info Error, pass update! null decode string", weldeBex.PublicFunction.LogLevel.Lv1_ErrorMustDo)
                            SAPI.GA_SendEvent(weldeBex.ServerAPI.GA_EventAction.Click, "")
                            FUNCreturn.status = CheckUpdate_status.HadError
                            Return FUNCreturn
                        End If
                    Catch ex As Exception
                        PF.debugLog("Update Ransomware XML encode Info Error, pass update!" & ex.Message, weldeBex.PublicFunction.LogLevel.Lv1_ErrorMustDo)
                        SAPI.GA_SendEvent(weldeBex.ServerAPI.GA_EventAction.Click, "")
                        FUNCreturn.status = CheckUpdate_status.HadError
                        Return FUNCreturn
                    End Try


                    Dim downloaddoc As New XmlDocument
                    downloaddoc.XmlResolver = Nothing
                    Try
                        ' The inner document is expected to look like
                        ' <update><client_uri/><size/><md5/></update>. Each child is optional, and
                        ' a missing one leaves its field unchanged.
                        downloaddoc.LoadXml(downloadStr)
                        If Not (downloaddoc.SelectSingleNode("update") Is Nothing) Then
                            If Not (downloaddoc.SelectSingleNode("update").SelectSingleNode("client_uri") Is Nothing) Then
                                FUNCreturn.UpdateDownloadUrl = downloaddoc.SelectSingleNode("update").SelectSingleNode("client_uri").InnerText
                            End If
                            If Not (downloaddoc.SelectSingleNode("update").SelectSingleNode("size") Is Nothing) Then
                                FUNCreturn.UpdateDownloadSize = downloaddoc.SelectSingleNode("update").SelectSingleNode("size").InnerText
                            End If
                            If Not (downloaddoc.SelectSingleNode("update").SelectSingleNode("md5") Is Nothing) Then
                                FUNCreturn.UpdateDownloadMD5 = downloaddoc.SelectSingleNode("update").SelectSingleNode("md5").InnerText
                            End If
                        End If
                        PF.debugLog("Update Ransomware file URL:" & FUNCreturn.UpdateDownloadUrl, weldeBex.PublicFunction.LogLevel.Lv5_TestLogShow)
                    Catch ex As Exception
                        PF.debugLog("Update Ransomware XML Error, pass update!" & ex.Message, weldeBex.PublicFunction.LogLevel.Lv1_ErrorMustDo)
                        FUNCreturn.status = CheckUpdate_status.HadError
                        Return FUNCreturn
                    End Try


                    ' The item's guid becomes the reported version string.
                    If Not (node.SelectSingleNode("guid") Is Nothing) Then
                        FUNCreturn.UpdateDownloadVersion = node.SelectSingleNode("guid").InnerText
                    End If


                    ' Only the last item's description survives the loop.
                    If Not (node.SelectSingleNode("description") Is Nothing) Then
                        strDescription = node.SelectSingleNode("description").InnerText
                    End If


                Next
            End If

            doc = Nothing
            Try
                Dim docstrDescription As New XmlDocument
                docstrDescription.XmlResolver = Nothing
                ' Wrapping the description in <root> lets text with several top-level elements, or
                ' plain text, parse as one document. For example, a description of <oninstall
                ' run="x"/> yields OnInstall = "x" from the first attribute. Parse failures here
                ' are swallowed.
                docstrDescription.LoadXml("<root>" & strDescription & "</root>")
                BuildVS = "Had new Ransomware EXT List!"
                If Not (docstrDescription.SelectSingleNode("root") Is Nothing) Then
                    If Not (docstrDescription.SelectSingleNode("root").SelectSingleNode("oninstall") Is Nothing) Then
                        If docstrDescription.SelectSingleNode("root").SelectSingleNode("oninstall").Attributes.Count > 0 Then
                            OnInstall = docstrDescription.SelectSingleNode("root").SelectSingleNode("oninstall").Attributes(0).Value
                        End If
                    End If
                End If
                docstrDescription = Nothing
            Catch ex As Exception

            End Try


        Catch ex As Exception
            PF.debugLog("Update Ransomware link XML err2:" & ex.Message, weldeBex.PublicFunction.LogLevel.Lv1_ErrorMustDo)
            FUNCreturn.status = CheckUpdate_status.HadError
            Return FUNCreturn
        End Try

        ' Reaching here without a download URL, including when the feed had no items, means there
        ' is nothing to install.
        If String.IsNullOrEmpty(FUNCreturn.UpdateDownloadUrl) Then
            ' it is latest version!
            FUNCreturn.status = CheckUpdate_status.AlreadyLatestVersion
            Return FUNCreturn
        End If
        FUNCreturn.UpdateCheck_Yes = True
        FUNCreturn.status = CheckUpdate_status.HadNewVersion
        Return FUNCreturn
    End Function


    ''' <summary>
    ''' All checks run without short-circuiting, so every failure is logged, and any single failure
    ''' makes the result False. The size check is skipped when the size is not numeric, and the MD5
    ''' check is skipped when the MD5 is empty. With passX509 True and neither value present, the
    ''' result is True.
    ''' </summary>
    Function CheckFileIsRightWithUpdateInfo(ByVal NewFIlePath As String, ByVal updateInfo As CheckUpdate_Return, Optional ByVal passX509 As Boolean = False) As Boolean

        Dim FUNCreturn As Boolean = True

        If passX509 = False Then
            ' An empty organization makes CheckDownloadFileX509 match against its built-in
            ' organization name.
            If CheckDownloadFileX509(NewFIlePath, "") = True Then
                PF.debugLog("CheckFileIsRightWithUpdateInfo Ransomware:file Sign check OK!", weldeBex.PublicFunction.LogLevel.Lv5_TestLogShow)
            Else
                PF.debugLog("CheckFileIsRightWithUpdateInfo Ransomware:X509 not match", weldeBex.PublicFunction.LogLevel.Lv5_TestLogShow)
                FUNCreturn = False
            End If
        End If

        If IsNumeric(updateInfo.UpdateDownloadSize) Then
            ' For a size of "1048576", only a file of exactly 1,048,576 bytes passes.
            If (New FileInfo(NewFIlePath)).Length = CInt(updateInfo.UpdateDownloadSize) Then
                PF.debugLog("CheckFileIsRightWithUpdateInfo Ransomware:Size Check OK!", weldeBex.PublicFunction.LogLevel.Lv5_TestLogShow)
            Else
                PF.debugLog("CheckFileIsRightWithUpdateInfo Ransomware:Size Check Fail!", weldeBex.PublicFunction.LogLevel.Lv1_ErrorMustDo)
                FUNCreturn = False
            End If
        Else
            PF.debugLog("CheckFileIsRightWithUpdateInfo Ransomware:No Size Info", weldeBex.PublicFunction.LogLevel.Lv5_TestLogShow)
            ' no size check
        End If

        If Not (String.IsNullOrEmpty(updateInfo.UpdateDownloadMD5)) Then
            ' FileMD5 yields 32 lowercase hex characters, so the feed's md5 value is compared
            ' against that form.
            If FileMD5(NewFIlePath) = updateInfo.UpdateDownloadMD5 Then
                PF.debugLog("CheckFileIsRightWithUpdateInfo Ransomware:MD5 Check OK!", weldeBex.PublicFunction.LogLevel.Lv5_TestLogShow)
            Else
                PF.debugLog("CheckFileIsRightWithUpdateInfo Ransomware:MD5 Check Fail!", weldeBex.PublicFunction.LogLevel.Lv1_ErrorMustDo)
                FUNCreturn = False
            End If
        Else
            PF.debugLog("CheckFileIsRightWithUpdateInfo Ransomware:No MD5 Info", weldeBex.PublicFunction.LogLevel.Lv5_TestLogShow)
            ' no md5 check
        End If

        Return FUNCreturn
    End Function


    ''' <summary>
    ''' Returns True only when the file exists, carries an Authenticode signer certificate, that
    ''' certificate's chain builds under online revocation checking that excludes the root, and its
    ''' subject organization matches.
    ''' </summary>
    Private Function CheckDownloadFileX509(ByVal filePath As String, ByVal CheckOName As String) As Boolean
        Dim FUNcreturn As Boolean = False

        If IO.File.Exists(filePath) = False Then
            Return FUNcreturn
        End If

        Dim cert As Cryptography.X509Certificates.X509Certificate2
        Try
            ' CreateFromSignedFile throws for an unsigned file, and the catch turns that into a
            ' False result.
            Dim TC As Cryptography.X509Certificates.X509Certificate = Cryptography.X509Certificates.X509Certificate.CreateFromSignedFile(filePath)
            cert = New Cryptography.X509Certificates.X509Certificate2(TC)
            cert.Verify()
        Catch ex As Exception
            PF.debugLog("Update Ransomware File download sign Error, No digital signature found!" & ex.Message, weldeBex.PublicFunction.LogLevel.Lv1_ErrorMustDo)
            Return FUNcreturn
        End Try

        Dim DoCVs As Boolean = False
        Dim xchain = New Cryptography.X509Certificates.X509Chain
        ' Revocation is checked online for every certificate in the chain except the root.
        xchain.ChainPolicy.RevocationFlag = Cryptography.X509Certificates.X509RevocationFlag.ExcludeRoot
        xchain.ChainPolicy.RevocationMode = Cryptography.X509Certificates.X509RevocationMode.Online
        xchain.ChainPolicy.UrlRetrievalTimeout = New TimeSpan(0)
        xchain.ChainPolicy.VerificationFlags = Cryptography.X509Certificates.X509VerificationFlags.NoFlag

        ' A chain that fails to build leaves the result False and logs nothing further.
        DoCVs = xchain.Build(cert)

        If DoCVs Then
            ' An empty CheckOName selects the built-in organization name.
            If String.IsNullOrEmpty(CheckOName) Then
                If SubjectHasOrganization(cert, "BRIVERIA Cloud Corporation") Then
                    FUNcreturn = True
                End If
            Else
                If SubjectHasOrganization(cert, CheckOName) Then
                    FUNcreturn = True
                End If
            End If
            If FUNcreturn Then
                PF.debugLog("CheckDownloadFileX509 Ransomware OK !", weldeBex.PublicFunction.LogLevel.Lv5_TestLogShow)
            Else
                PF.debugLog("CheckDownloadFileX509 Ransomware Error, not right sign!", weldeBex.PublicFunction.LogLevel.Lv1_ErrorMustDo)
            End If
        End If
        Return FUNcreturn
    End Function

    ''' <summary>
    ''' UseNewLines puts each RDN of the subject on its own line. Lines starting with "O=" are
    ''' compared case-insensitively after surrounding quotes are stripped, so O="Name, Inc." is
    ''' compared as Name, Inc. Any matching O entry returns True.
    ''' </summary>
    Private Function SubjectHasOrganization(ByVal cert As Cryptography.X509Certificates.X509Certificate2, ByVal organization As String) As Boolean
        Dim decoded As String = cert.SubjectName.Decode(Cryptography.X509Certificates.X500DistinguishedNameFlags.UseNewLines)
        For Each line As String In decoded.Split(New String() {vbCrLf, vbLf}, StringSplitOptions.RemoveEmptyEntries)
            Dim part As String = line.Trim()
            If part.StartsWith("O=", StringComparison.OrdinalIgnoreCase) Then
                Dim value As String = part.Substring(2).Trim()
                If value.Length >= 2 AndAlso value.StartsWith("""") AndAlso value.EndsWith("""") Then
                    value = value.Substring(1, value.Length - 2)
                End If
                If String.Equals(value, organization, StringComparison.OrdinalIgnoreCase) Then
                    Return True
                End If
            End If
        Next
        Return False
    End Function

    ''' <summary>
    ''' Hashes the whole file from the start and returns the digest as lowercase hex via
    ''' PrintByteArray.
    ''' </summary>
    Private Function FileMD5(ByVal file_name As String)
        Dim md5 = System.Security.Cryptography.MD5.Create()
        Dim stream As System.IO.FileStream = System.IO.File.OpenRead(file_name)
        stream.Position = 0
        Dim hash() As System.Byte = md5.ComputeHash(stream)
        Dim returnthash = PrintByteArray(hash)
        stream.Close()
        Return returnthash
    End Function
    ''' <summary>
    ''' Formats each byte as two hex digits, then lowercases the result. For example, bytes {0x0A,
    ''' 0xFF} become "0aff".
    ''' </summary>
    Private Function PrintByteArray(ByVal array() As Byte)
        Dim myString As String = ""
        For i As Integer = 0 To array.Length - 1
            myString += array(i).ToString("X2")
        Next
        Return myString.ToLower
    End Function

    ''' <summary>
    ''' Produces a language code of the form "xx_YY". It tries the first entry of the user's
    ''' AcceptLanguage value, then the system default LANGID looked up in the MIME Rfc1766 database,
    ''' and maps the result by its two-letter prefix. Unknown prefixes and any exception give
    ''' "en_US".
    ''' </summary>
    Private Function LanguageSetCheck_ForServer() As String

        Dim FUNCreturn As String = ""
        Try
            Try
                ' Only the first entry is kept, so "en-US,en;q=0.5" becomes "en-US".
                iLanguageSetForServer = CStr(CStr(OpenCurrentUserReg("Software\Microsoft\Internet Explorer\International").GetValue("AcceptLanguage", "")).Split(",").GetValue(0))
                If iLanguageSetForServer = "" Then
                    ' The LANGID is turned into a four-digit hex value name. For example, 0x409
                    ' gives Hex "409", which is padded to "0409".
                    Dim lcid As Integer = GetSystemDefaultLangID()
                    iLanguageSetForServer = Hex(lcid)
                    If iLanguageSetForServer.Length = 1 Then iLanguageSetForServer = "000" & iLanguageSetForServer
                    If iLanguageSetForServer.Length = 2 Then iLanguageSetForServer = "00" & iLanguageSetForServer
                    If iLanguageSetForServer.Length = 3 Then iLanguageSetForServer = "0" & iLanguageSetForServer
                    ' The database value is split at ";" and its first part is taken as the
                    ' language tag. A missing value defaults to "en-us".
                    iLanguageSetForServer = CStr(CStr(OpenLocalMachineReg("SOFTWARE\Classes\MIME\Database\Rfc1766").GetValue(iLanguageSetForServer, "en-us")).Split(";").GetValue(0))
                End If
            Catch ex As Exception

            End Try
            ' A code that already contains an underscore keeps its case. It then matches none of
            ' the zh or pt comparisons and is returned unchanged unless its prefix maps to a fixed
            ' code.
            If Not (iLanguageSetForServer.IndexOf("_") > 0) Then
                iLanguageSetForServer = iLanguageSetForServer.ToLower(CultureInfo.InvariantCulture)
            End If
            ' A value shorter than two characters makes Substring throw, and the outer catch
            ' returns "en_US".
            Select Case iLanguageSetForServer.Substring(0, 2).ToLower(CultureInfo.InvariantCulture)
                Case "zh"
                    ' Chinese
                    If iLanguageSetForServer = "zh-tw" Then
                        iLanguageSetForServer = "zh_TW"
                    ElseIf iLanguageSetForServer = "zh-cn" Then
                        iLanguageSetForServer = "zh_CN"
                    ElseIf iLanguageSetForServer = "zh-hk" Then
                        iLanguageSetForServer = "zh_TW"
                    ElseIf iLanguageSetForServer = "zh-sg" Then
                        iLanguageSetForServer = "zh_CN"
                    ElseIf iLanguageSetForServer = "zh-mo" Then
                        iLanguageSetForServer = "zh_TW"
                    End If
                Case "en"
                    iLanguageSetForServer = "en_US"
                Case "fr"
                    iLanguageSetForServer = "fr_FR"
                Case "de"
                    iLanguageSetForServer = "de_DE"
                Case "es"
                    iLanguageSetForServer = "es_ES"
                Case "ru"
                    iLanguageSetForServer = "ru_RU"
                Case "it"
                    iLanguageSetForServer = "it_IT"

                Case "ko"
                    iLanguageSetForServer = "ko_KR"
                Case "ja"
                    iLanguageSetForServer = "ja_JP"
                Case "ar"
                    iLanguageSetForServer = "ar_AE"
                Case "cs"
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
                    ' if Portuguese Brasil
                    If iLanguageSetForServer = "pt-br" Then
                        iLanguageSetForServer = "pt_BR"
                    ElseIf iLanguageSetForServer = "pt" Then
                        iLanguageSetForServer = "pt_PT"
                    ElseIf iLanguageSetForServer = "pt-pt" Then
                        iLanguageSetForServer = "pt_PT"
                    End If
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
            Return iLanguageSetForServer
        Catch GLSe As Exception
            iLanguageSetForServer = "en_US"
            Return iLanguageSetForServer
        End Try
    End Function
    Private Function GetLocalMachineBriveriaWebstorageVersion() As String
        ' Reports the Windows Forms product version of the running application.
        Return System.Windows.Forms.Application.ProductVersion
    End Function

    Private HadGetOP6432 As Boolean = False
    Private OPIs64 As Boolean = False
    ''' <summary>
    ''' Treats the OS as 64-bit when a "ProgramFilesDir (x86)" value exists under CurrentVersion or
    ''' its Wow6432Node copy. It rereads the registry on every access, and any exception, such as a
    ''' missing key, yields False.
    ''' </summary>
    Private ReadOnly Property System_OSPlatformIsX64() As Boolean
        Get
            Try
                Dim strT As String = ""
                strT = CStr(Registry.LocalMachine.OpenSubKey("SOFTWARE\Microsoft\Windows\CurrentVersion", False).GetValue("ProgramFilesDir (x86)", ""))
                If strT = "" Then
                    strT = CStr(Registry.LocalMachine.OpenSubKey("SOFTWARE\Wow6432Node\Microsoft\Windows\CurrentVersion", False).GetValue("ProgramFilesDir (x86)", ""))
                    If strT = "" Then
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

#Region "Product/Work Setting"

    ''' <summary>
    ''' Takes the given folder as WorkFolder only if it exists; otherwise WorkFolder later falls
    ''' back to the registered PATH. Errors from GetWorkIDInfo are swallowed, so construction always
    ''' succeeds.
    ''' </summary>
    Public Sub New(APPath As String)
        If IO.Directory.Exists(APPath) Then
            WorkFolder = APPath
        End If
        Try
            GetWorkIDInfo()
        Catch ex As Exception

        End Try
    End Sub
    Private strProductName As String = ""
    Public ReadOnly Property ProductName As String
        Get
            ' Reading this property stores the default name in strProductName. That value is then
            ' also what GetWorkIDInfo and the path rewriting use.
            If strProductName = "" Then
                strProductName = "YoStore"
            End If
            Return strProductName
        End Get
    End Property
    Private strServiceAPFileName As String = ""
    Public ReadOnly Property ServiceAPFileName As String
        Get
            If strServiceAPFileName = "" Then
                Return "TorviNia.exe"
            Else
                Return strServiceAPFileName
            End If
        End Get
    End Property
    ''' <summary>
    ''' Lowercases before removing ".exe", so "Svc.EXE" becomes "svc".
    ''' </summary>
    Public ReadOnly Property ServiceAPFileNameWithoutDotEXE As String
        Get
            If strServiceAPFileName = "" Then
                Return "TorviNia"
            Else
                Return strServiceAPFileName.ToLower.Replace(".exe", "")
            End If
        End Get
    End Property
    Private strPanelAPFileName As String = ""
    Public ReadOnly Property PanelAPFileName As String
        Get
            If strPanelAPFileName = "" Then
                Return "ElbeRix.exe"
            Else
                Return strPanelAPFileName
            End If
        End Get
    End Property
    Private strProductURI As String = ""
    Public ReadOnly Property ProductURI As String
        Get
            If strProductURI = "" Then
                Return "asuscloud://aws.launch/"
            Else
                Return strProductURI
            End If
        End Get
    End Property
    Private strProductFullName As String = ""
    Public ReadOnly Property ProductFullName As String
        Get
            If strProductFullName = "" Then
                Return "BRIVERIA WebStorage"
            Else
                Return strProductFullName
            End If
        End Get
    End Property
    Private strWorkID As String = ""
    Public ReadOnly Property WorkID As String
        Get
            Return strWorkID
        End Get
    End Property
    Private strWorkFolder As String = ""
    ''' <summary>
    ''' When no folder is set, the getter reads PATH from the product key, then from its Wow6432Node
    ''' copy. That first read returns the value without a trailing backslash; later reads append
    ''' one. The setter always stores a trailing backslash, so Nothing is stored as "\".
    ''' </summary>
    Public Property WorkFolder As String
        Get
            If strWorkFolder = "" Then
                Try
                    ' If the key does not open, the call throws, and the catch leaves the folder
                    ' empty for the next attempt.
                    strWorkFolder = OpenLocalMachineReg("SOFTWARE\ECAREME\OmniStore\YoStore").GetValue("PATH", "")
                Catch ex As Exception
                End Try
                Try
                    If strWorkFolder = "" Then
                        strWorkFolder = OpenLocalMachineReg("SOFTWARE\Wow6432Node\ECAREME\OmniStore\YoStore").GetValue("PATH", "")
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
        Set(ByVal value As String)
            If value IsNot Nothing AndAlso value.EndsWith("\") Then
                strWorkFolder = value
            Else
                strWorkFolder = value & "\"
            End If
        End Set
    End Property

    ''' <summary>
    ''' Finds which registered product owns the work folder: each value under the Product key maps a
    ''' product name to a folder path. Paths are compared lowercased with a trailing backslash, and
    ''' the last match wins. It then loads that product's work id, file names, full name and URI
    ''' from the per-product subkeys.
    ''' </summary>
    Private Sub GetWorkIDInfo()
        '### potential bug: if use the same folder with two different apps (webstorage & privatevault)
        Dim fuckname As String = ""
        If Not String.IsNullOrEmpty(Me.WorkFolder.Trim) Then
            ' Product paths are exempt from rewriting in OpenLocalMachineReg, so this reads the
            ' shared key. If the key is missing, the call throws.
            Dim regsapnname As String() = OpenLocalMachineReg("SOFTWARE\ECAREME\OmniStore\Product").GetValueNames
            If regsapnname IsNot Nothing Then
                If regsapnname.Length > 0 Then
                    Dim mywk As String = Me.WorkFolder.ToLower(CultureInfo.CurrentCulture)
                    If Not (mywk.EndsWith("\")) Then
                        mywk = mywk & "\"
                    End If
                    For Each wksapn As String In regsapnname
                        fuckname = wksapn
                        Dim mywkcurper As String = OpenLocalMachineReg("SOFTWARE\ECAREME\OmniStore\Product").GetValue(wksapn, "").ToString.ToLower(CultureInfo.CurrentCulture)
                        If Not (mywkcurper.EndsWith("\")) Then
                            mywkcurper = mywkcurper & "\"

                        End If
                        If mywkcurper = mywk Then
                            strProductName = wksapn
                        End If
                    Next
                End If
            End If
        End If
        ' Without a matching product, and with no earlier default stored by ProductName, the
        ' identity fields keep their current values.
        If String.IsNullOrEmpty(strProductName.Trim) Then Exit Sub
        strWorkID = OpenLocalMachineReg("SOFTWARE\ECAREME\OmniStore\Product\WORKID").GetValue(strProductName, "")
        strPanelAPFileName = OpenLocalMachineReg("SOFTWARE\ECAREME\OmniStore\Product\PNAME").GetValue(strProductName, "")
        strProductFullName = OpenLocalMachineReg("SOFTWARE\ECAREME\OmniStore\Product\PFNAME").GetValue(strProductName, "")
        strServiceAPFileName = OpenLocalMachineReg("SOFTWARE\ECAREME\OmniStore\Product\SNAME").GetValue(strProductName, "")
        strProductURI = OpenLocalMachineReg("SOFTWARE\ECAREME\OmniStore\Product\URI").GetValue(strProductName, "")
    End Sub

    ''' <summary>
    ''' Rewrites a path under the suite key so that it points at this product's subkey. This happens
    ''' only after GetWorkIDInfo has set a service file name. A path already naming the product is
    ''' kept; a path naming the default product segment has that segment replaced; any other path
    ''' gets the product name inserted after the suite key. Rewritten paths come back lowercased.
    ''' </summary>
    Public Function GetRealProductCurrentUserRegPath(ByVal RegPath As String) As String
        Dim FUNCreturn As String = RegPath

        Dim currentecaremepath As String = "SOFTWARE\ECAREME\OmniStore"
        currentecaremepath = currentecaremepath.ToLower
        If Not (String.IsNullOrEmpty(strServiceAPFileName)) Then
            If Not (RegPath.ToLower.IndexOf(currentecaremepath & "\" & strProductName) < 0) Then
                ' now reg path is real path
            ElseIf Not (RegPath.ToLower.IndexOf(currentecaremepath & "\yostore") < 0) Then
                FUNCreturn = RegPath.ToLower.Replace(currentecaremepath & "\yostore", currentecaremepath & "\" & strProductName)
            Else
                FUNCreturn = RegPath.ToLower.Replace(currentecaremepath, currentecaremepath & "\" & strProductName)
            End If
        End If
        Return FUNCreturn
    End Function

    ''' <summary>
    ''' Reloads the product identity whenever a file name or the work id is still empty, then
    ''' rewrites the path. CreateSubKey creates the key if needed and always opens it read-write,
    ''' whatever CanWrite says.
    ''' </summary>
    Public Function OpenCurrentUserReg(ByVal RegPath As String, Optional ByVal CanWrite As Boolean = False) As RegistryKey
        If Not (String.IsNullOrEmpty(Me.WorkFolder.Trim)) Then
            If (String.IsNullOrEmpty(strServiceAPFileName) OrElse String.IsNullOrEmpty(strPanelAPFileName)) OrElse (strWorkID = "") Then
                ' get the workfolder
                '   it auto load the regkey to workfolder
                GetWorkIDInfo()
            End If
        End If

        RegPath = GetRealProductCurrentUserRegPath(RegPath)

        Return Registry.CurrentUser.CreateSubKey(RegPath, RegistryKeyPermissionCheck.ReadWriteSubTree)
    End Function
    ''' <summary>
    ''' Opens a machine-wide key, mapping SOFTWARE paths into WOW6432NODE on 64-bit systems other
    ''' than OS version 6.0. If nothing opens, it retries the path as given and then the mapped
    ''' form. It returns Nothing when every attempt fails.
    ''' </summary>
    Public Function OpenLocalMachineReg(ByVal RegPath As String, Optional ByVal CanWrite As Boolean = False) As RegistryKey

        RegPath = RegPath.ToUpper(CultureInfo.InvariantCulture)
        ' Product registration paths are shared by all products, so they skip the per-product
        ' rewrite.
        If Not (RegPath.StartsWith("SOFTWARE\ECAREME\OmniStore\Product".ToUpper(CultureInfo.InvariantCulture))) Then
            RegPath = GetRealProductCurrentUserRegPath(RegPath)
        End If

        Dim FuncReturn As RegistryKey = Nothing
        Try
            If System_OSPlatformIsX64() Then
                If Environment.OSVersion.Version.Major = 6 AndAlso Environment.OSVersion.Version.Minor = 0 Then
                    Try
                        FuncReturn = Registry.LocalMachine.OpenSubKey(RegPath, CanWrite)
                    Catch ex As Exception
                        FuncReturn = Nothing
                    End Try
                Else
                    If RegPath.StartsWith("SOFTWARE") AndAlso Not (RegPath.StartsWith("SOFTWARE\WOW6432NODE\")) Then
                        ' "SOFTWARE\ABC" becomes "\ABC" after Substring(8) and then
                        ' "SOFTWARE\WOW6432NODE\ABC". A bare "SOFTWARE" or a shorter path is not
                        ' mapped.
                        If Not (RegPath = "SOFTWARE") AndAlso Not (RegPath.Length < 9) Then
                            RegPath = RegPath.Substring(8)
                            RegPath = "SOFTWARE\WOW6432NODE" & RegPath
                        End If
                        Try
                            FuncReturn = Registry.LocalMachine.OpenSubKey(RegPath, CanWrite)
                        Catch ex As Exception
                            FuncReturn = Nothing
                        End Try
                    End If
                End If
            Else
                FuncReturn = Registry.LocalMachine.OpenSubKey(RegPath, CanWrite)
            End If
        Catch ex As Exception

        End Try
        ' This fallback also covers an exception in the platform check, and the case where a
        ' non-SOFTWARE path on a 64-bit system was never opened.
        If FuncReturn Is Nothing Then
            FuncReturn = Registry.LocalMachine.OpenSubKey(RegPath, CanWrite)
            If FuncReturn Is Nothing Then
                If RegPath.StartsWith("SOFTWARE") AndAlso Not (RegPath.StartsWith("SOFTWARE\WOW6432NODE\")) Then
                    If Not (RegPath = "SOFTWARE") AndAlso Not (RegPath.Length < 9) Then
                        RegPath = RegPath.Substring(8)
                        RegPath = "SOFTWARE\WOW6432NODE" & RegPath
                    End If
                    Try
                        FuncReturn = Registry.LocalMachine.OpenSubKey(RegPath, CanWrite)
                    Catch ex As Exception
                        FuncReturn = Nothing
                    End Try
                End If
            End If

        End If
        Return FuncReturn

    End Function
#End Region


End Class
End Namespace
