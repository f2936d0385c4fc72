Imports System.IO
Imports System.Security.Cryptography
Imports System.Text
Imports Microsoft.Win32

''' <summary>
''' Members that the other files of 004 (ServerAPI, AsusNatThread, FormCollaboration) call on PF.
''' </summary>
Partial Public Class PublicFunction

#Region "Service identity"
    ''' <summary>The key that signs the Authorization header: the setting ProductKey, "" when unset.</summary>
    Public ReadOnly Property ProductKey() As String
        Get
            Return GetSettingValue("ProductKey", "")
        End Get
    End Property

    ''' <summary>ProductKey repeated to 24 characters and cut there (the Triple DES key length); "" when unset.</summary>
    Public ReadOnly Property ProductKeyLen24() As String
        Get
            Dim k As String = ProductKey
            If k = "" Then Return ""
            While k.Length < 24
                k &= k
            End While
            Return k.Substring(0, 24)
        End Get
    End Property

    ''' <summary>Triple DES (key ProductKeyLen24, ECB, PKCS7) of the UTF-8 text, as Base64; "" when it fails.</summary>
    Public Function TriDESEncode(ByVal inStr As String) As String
        Try
            Using des As New TripleDESCryptoServiceProvider
                des.Key = Encoding.ASCII.GetBytes(ProductKeyLen24)
                des.Mode = CipherMode.ECB
                des.Padding = PaddingMode.PKCS7
                Dim b As Byte() = Encoding.UTF8.GetBytes(inStr)
                Return Convert.ToBase64String(des.CreateEncryptor().TransformFinalBlock(b, 0, b.Length))
            End Using
        Catch ex As Exception
            debugLog2("PublicFunction", "TriDESEncode Error:" & ex.Message, LogLevel.isError)
            Return ""
        End Try
    End Function

    Public ReadOnly Property ServiceAPFileName() As String
        Get
            If String.IsNullOrEmpty(strServiceAPFileName) Then
                Return "TorviNia.exe"
            Else
                Return strServiceAPFileName
            End If
        End Get
    End Property
    Public ReadOnly Property ServiceAPFileNameWithoutDotEXE() As String
        Get
            If String.IsNullOrEmpty(strServiceAPFileName) Then
                Return "TorviNia"
            Else
                Return strServiceAPFileName.ToLower.Replace(".exe", "")
            End If
        End Get
    End Property
#End Region

#Region "Login and account state (set by ServerAPI)"
    Public LoginFlag As Boolean = False
    Public IsOTPLogin As Boolean = False
    Public NewGDPRCheck As Boolean = False
    Public PC_Password_Timeout As Boolean = False
    Public PC_Need_Reset_Password As Boolean = False
    Public PackageCanShare As Boolean = False
    Public AccountInfo_capacity As Long
    Public AccountInfo_usedcapacity As Long
    Public AccountInfo_maxfilesize As Long
    Public AccountInfo_freecapacity As Long
    Public AccountInfo_expire As String = ""
    Public RemoteDrive_Name As String = ""
    ''' <summary>The program (AP_Name) whose forms are being worded.</summary>
    Public NowWorkingAP_ForResx As String = ""
#End Region

#Region "Helpers"
    ''' <summary>The url with its port set to Port: https://a.b:443/x with "8443" gives https://a.b:8443/x.</summary>
    Public Function ReplacePortInUrl(ByVal Url As String, ByVal Port As String) As String
        If String.IsNullOrEmpty(Port) OrElse Not IsNumeric(Port) Then Return Url
        Dim hostStart As Integer = Url.IndexOf("://")
        hostStart = If(hostStart < 0, 0, hostStart + 3)
        Dim hostEnd As Integer = Url.IndexOf("/", hostStart)
        If hostEnd < 0 Then hostEnd = Url.Length
        Dim host As String = Url.Substring(hostStart, hostEnd - hostStart)
        If host.Contains(":") Then host = host.Substring(0, host.IndexOf(":"))
        Return Url.Substring(0, hostStart) & host & ":" & Port & Url.Substring(hostEnd)
    End Function

    ''' <summary>
    ''' The folder id the server is asked about. The callers pass ids the server gave, and nothing in
    ''' the program maps one id to another, so the id goes out as it came, without spaces.
    ''' </summary>
    Public Function GetRealFolderID(ByVal FolderID As String) As String
        Return Trim(FolderID & "")
    End Function

    ''' <summary>
    ''' Plain stand-in: the HomeCloud remote drive is a Windows drive mapping made by the device's
    ''' own program, which is not to be had here. The call is logged and nothing is mapped.
    ''' </summary>
    Public Sub HomeCloud_RunRemoteDrive(ByVal UserID As String, ByVal UserPWD As String, ByVal Token As String, ByVal SG_Url As String, ByVal InfoRelay As String, ByVal WebRelay As String)
        debugLog2("PublicFunction", "HomeCloud_RunRemoteDrive: no remote drive program here (" & SG_Url & ")", LogLevel.Msg)
    End Sub

    ''' <summary>Stops the running sync engine (ServiceAPFileName), so it starts again with the new settings.</summary>
    Public Sub KillRunningAWSservice()
        Try
            For Each p As Process In Process.GetProcessesByName(ServiceAPFileNameWithoutDotEXE)
                Try
                    p.Kill()
                Catch ex As Exception
                    debugLog2("PublicFunction", "KillRunningAWSservice Error:" & ex.Message, LogLevel.isError)
                End Try
            Next
        Catch ex As Exception
            debugLog2("PublicFunction", "KillRunningAWSservice Error:" & ex.Message, LogLevel.isError)
        End Try
    End Sub

    ''' <summary>The "name:" part of GetProd_Info.</summary>
    Public Function GetProd_Name_Info() As String
        Return ProdInfoPart("name")
    End Function

    ''' <summary>The "sku:" part of GetProd_Info.</summary>
    Public Function GetSKU() As String
        Return ProdInfoPart("sku")
    End Function

    ''' <summary>The "SKU Number:" line of a DMI dump file; GetSKU when the file has none.</summary>
    Public Function GetSkuNumber(ByVal DMIFilePath As String) As String
        Try
            If File.Exists(DMIFilePath) Then
                For Each l As String In File.ReadAllLines(DMIFilePath)
                    If l.Trim.StartsWith("SKU Number:", StringComparison.OrdinalIgnoreCase) Then Return l.Substring(l.IndexOf(":") + 1).Trim
                Next
            End If
        Catch ex As Exception
            debugLog2("PublicFunction", "GetSkuNumber Error:" & ex.Message, LogLevel.isError)
        End Try
        Return GetSKU()
    End Function

    Private Function ProdInfoPart(ByVal Name As String) As String
        For Each part As String In GetProd_Info().Split(";"c)
            If part.StartsWith(Name & ":") Then Return part.Substring(Name.Length + 1)
        Next
        Return ""
    End Function

    ''' <summary>A bundled Briveria machine: one whose model CheckBriveriaModel recognises.</summary>
    Public ReadOnly Property IsGiftBox() As Boolean
        Get
            Dim m As BriveriaModel = CheckBriveriaModel()
            Return m <> BriveriaModel.BRIVERIA_MODEL_UnKnown AndAlso m <> BriveriaModel.BRIVERIA_MODEL_Error
        End Get
    End Property
    Public Function SimplyGet(ByVal url As String) As String
        Dim objWebClient As New System.Net.WebClient
        Dim encoder As New Text.UTF8Encoding
        Dim webproxy As System.Net.WebProxy

        Dim proxyurl As String = ""
        Dim proxyport As String = ""
        Dim proxyusername As String = ""
        Dim proxypassword As String = ""

        webproxy = Nothing

        ' UseProxy "N" means no proxy and "A" (also the default when the value is missing)
        ' means the system proxy. Any other value uses the
        ' ProxyUrl/ProxyPort/ProxyUID/ProxyPassword settings.
        If Not (Registry.CurrentUser.OpenSubKey("SOFTWARE\OBSAZA\OmniStore\YoStore").GetValue("UseProxy", "A") = "N") Then
            If (Registry.CurrentUser.OpenSubKey("SOFTWARE\OBSAZA\OmniStore\YoStore").GetValue("UseProxy", "A") = "A") Then
                AutoProxy(objWebClient)
            Else
                proxyurl = CType(Registry.CurrentUser.OpenSubKey("SOFTWARE\OBSAZA\OmniStore\YoStore").GetValue("ProxyUrl", ""), String)
                proxyport = CType(Registry.CurrentUser.OpenSubKey("SOFTWARE\OBSAZA\OmniStore\YoStore").GetValue("ProxyPort", ""), String)
                proxyusername = CType(Registry.CurrentUser.OpenSubKey("SOFTWARE\OBSAZA\OmniStore\YoStore").GetValue("ProxyUID", ""), String)
                proxypassword = CType(Registry.CurrentUser.OpenSubKey("SOFTWARE\OBSAZA\OmniStore\YoStore").GetValue("ProxyPassword", ""), String)

                webproxy = New System.Net.WebProxy

                If webproxy Is Nothing Then
                    objWebClient.Proxy = Nothing
                Else
                    If proxyurl = "" Then
                        objWebClient.Proxy = Nothing
                    Else
                        ' A missing or non-numeric port falls back to the URL-only WebProxy
                        ' constructor.
                        If proxyport = "" Then
                            webproxy = New System.Net.WebProxy(proxyurl)
                        ElseIf IsNumeric(proxyport) Then
                            webproxy = New System.Net.WebProxy(proxyurl, CInt(proxyport))
                        Else
                            webproxy = New System.Net.WebProxy(proxyurl)
                        End If

                        ' Credentials are attached only when a user name is set. An empty
                        ' password is allowed.
                        If proxyusername <> "" Then
                            webproxy.Credentials = New System.Net.NetworkCredential(proxyusername, proxypassword)
                        End If

                        objWebClient.Proxy = webproxy
                    End If
                End If

            End If
        Else
            objWebClient.Proxy = Nothing
            webproxy = Nothing
        End If

        Try
            Dim st As System.IO.Stream
            st = objWebClient.OpenRead(url)

            Dim sr As New System.IO.StreamReader(st, encoder)
            Dim sb As New Text.StringBuilder
            Dim sLine As String = ""

            'Readin buffer
            sLine = sr.ReadLine
            sb.Append(sLine)
            ' Reading stops at the first empty or whitespace-only line. Lines are concatenated
            ' without separators.
            Do While Trim$(sLine & "").Length > 0
                'Write data to buffer
                sLine = sr.ReadLine
                sb.Append(sLine)
            Loop
            st.Close()
            SimplyGet = sb.ToString
        Catch ex As Exception
            SimplyGet = ""
        End Try

    End Function
#End Region

End Class
