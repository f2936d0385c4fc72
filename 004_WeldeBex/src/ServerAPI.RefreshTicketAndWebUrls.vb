' Requests a refresh ticket from the service gateway and derives the account's web URLs and
' package limits from server data. API_GetRefreshTicket builds a small XML request, posts it and
' parses the status, retrying while CheckTokenByReturnStatus asks for another attempt.
' Get_Info_From_Obtaintoken fills the Package_* fields, userPInfo and several PF account values
' from a server reply. The IsNowPackage* checks read those fields and call API_GetInfo when they
' are empty. The password-page properties build on GetPrivateWebUrl and then append an encoded
' clientInfo block through NavigateUrlAddClientInfo.
Imports SAPI_eCareme
Imports System.Text
Imports System.Xml
Imports System.Web
Imports AWSv4
Imports Newtonsoft.Json

Partial Public Class ServerAPI

    ''' <summary>
    ''' When not blank, and no gateway is passed to GetPrivateWebUrl, this value is used as the
    ''' navigate URL as it stands.
    ''' </summary>
    Public inWebURL As String

    ''' <summary>
    ''' Upper bound of the loop in API_GetRefreshTicket; at zero or less no request is sent and
    ''' inparam is returned with no status set by that method.
    ''' </summary>
    Private ConnToServerReTryMaxTime As Integer


    ''' <summary>
    ''' Sent as deviceMaker in the clientInfo block; if Nothing, the key is appended with an empty
    ''' value.
    ''' </summary>
    Private in_t_manufacturer As String
    Private in_t_productname As String

    ''' <summary>
    ''' Cleared when API_GetRefreshTicket finds no current user id.
    ''' </summary>
    Public Package_InfoHadGet As Boolean
    Public Package_id As String
    Public Package_display As String
    ''' <summary>
    ''' Built from the package display name, e.g. display "Basic" gives "system.Basic.home".
    ''' </summary>
    Public FolderID_TopLeaveID As String
    Public Package_capacity As Long
    Public Package_uploadbandwidth As String
    Public Package_downloadbandwidth As String
    Public Package_upload As String
    Public Package_download As String
    Public Package_concurrentsession As String
    Public Package_maxfilesize As Long
    Public Package_sharegroup As String
    Public Package_hasencryption As String
    Public Package_expire As String
    Public Package_maxbackuppc As String
    Public Package_usedCapacity As Long
    Public Package_freeCapacity As Long
    ''' <summary>
    ''' Read as a string of flag characters: index 3 marks unlimited capacity and index 4 marks
    ''' unlimited time or a free package.
    ''' </summary>
    Public Package_attrs As String
    Public Package_HomeCloud_diskfreespace As String
    Public Package_Create_Public_Share As Boolean
    ''' <summary>
    ''' Holds 1 when the server sent isemailconfirmed "1", otherwise 2; stays unchanged when the
    ''' element is missing.
    ''' </summary>
    Public Package_isemailconfirmed As Integer
    Public Package_Team_MemberType As Type_TeamMemberType
    ''' <summary>
    ''' Accumulates ";name:text" pairs from a server reply; API_GetRefreshTicket resets it before
    ''' parsing each response.
    ''' </summary>
    Public userPInfo As String

    Function API_GetRefreshTicket() As API_GetRefreshTicket_Return
        Dim inparam As New API_GetRefreshTicket_Return
        ' Returns Nothing rather than a status object here, so callers must handle both a Nothing
        ' result and status codes.
        If Me.Token(10) = "" Then
            Return Nothing
        End If
        Dim inXML As String = ""
        Dim outWebData As String = ""

        Dim APIMethodString As String = "API_GetRefreshTicket"
        Dim returnNode As String = "getrefreshticket"

        Dim xmlDoc As XmlDocument
        Dim txmlNode, txmlNodeMain As XmlElement
        Dim xNodes As XmlNodeList

        ' With no user id, the token is dropped and status "-995" is returned before any request
        ' is made.
        If String.IsNullOrEmpty(NowUserID) Then
            Package_InfoHadGet = False
            tokenString = ""
            PF.debugLog2("ServerAPI", APIMethodString & ":NowUserID is null,return!", PublicFunction.LogLevel.Msg)
            inparam.status = "-995"
            inparam.errorMsg = "NowUserID is null,return!"
            Return inparam
        End If


        Try
            Dim retString As String = ""
            Dim nowTime As Integer
            For nowTime = 1 To ConnToServerReTryMaxTime

                retString = ""
                Try
                    xmlDoc = New XmlDocument()
                    ' Disabling the resolver stops the document from fetching external DTDs or
                    ' entities.
                    xmlDoc.XmlResolver = Nothing

                    'Create the root element
                    txmlNodeMain = xmlDoc.CreateElement(returnNode)
                    xmlDoc.AppendChild(txmlNodeMain)

                    ' Produces
                    ' <getrefreshticket><userid>…</userid><token>…</token></getrefreshticket>;
                    ' InnerText escapes any markup characters in the values.
                    txmlNode = xmlDoc.CreateElement("userid", "") : txmlNode.InnerText = NowUserID : txmlNodeMain.AppendChild(txmlNode)
                    txmlNode = xmlDoc.CreateElement("token") : txmlNode.InnerText = tokenString : txmlNodeMain.AppendChild(txmlNode)


                    inXML = xmlDoc.OuterXml


                    ' The request document is released here so the same variable can hold the
                    ' parsed reply.
                    txmlNode = Nothing
                    txmlNodeMain = Nothing
                    xmlDoc = Nothing


                    ' The authorization header is rebuilt on every attempt rather than reused
                    ' across retries.
                    Dim AdditionalHeader As String = makeAuthorizeString()

                    outWebData = postData(Me.ServiceGatewayURL & "/member/getrefreshticket/", inXML, 10, "", True, AdditionalHeader, Nothing).Return_XML


                    userPInfo = ""
                    xmlDoc = New XmlDocument()
                    xmlDoc.XmlResolver = Nothing

                    Try
                        xmlDoc.LoadXml(outWebData)
                        ' Matches only when the reply's root element is named getrefreshticket;
                        ' any other root gives an empty list and the "No XML Root" branch.
                        xNodes = xmlDoc.SelectNodes(returnNode)
                    Catch ex As Exception
                        PF.debugLog2("ServerAPI", APIMethodString & " return xml:" & ex.Message, PublicFunction.LogLevel.isError)
                        xNodes = Nothing
                    End Try
                    If xNodes Is Nothing Then
                        Try
                            ' Pulls a status out of text that failed to parse: it takes 3
                            ' characters after "<status>" and strips "<" and "/", so
                            ' "<status>2</status>" logs "2" and "<status>20</status>" logs "20".
                            ' Any error here is swallowed.
                            PF.debugLog2("ServerAPI", APIMethodString & " Return :" & outWebData.Substring(outWebData.IndexOf("<status>") + 8, 3).Replace("<", "").Replace("/", ""), PublicFunction.LogLevel.isError)
                        Catch ex As Exception
                        End Try
                    ElseIf xNodes.Count = 0 Then
                        PF.debugLog2("ServerAPI", APIMethodString & " No XML Root", PublicFunction.LogLevel.LogLevel_1)
                    Else


                        ' A reply with the right root but no status element is reported as "-998".
                        If xNodes.Item(0).SelectNodes("status").Count = 0 Then
                            PF.debugLog2("ServerAPI", APIMethodString & " No status", PublicFunction.LogLevel.LogLevel_1)
                            inparam.status = "-998"
                        Else
                            retString = xNodes.Item(0).SelectNodes("status").Item(0).InnerText
                            inparam.status = retString
                            If retString = "0" Then
                                Try
                                    ' If refreshticket is missing, the exception is swallowed and
                                    ' timetoliveindays is not read either, while status stays "0".
                                    inparam.refreshticket = xNodes.Item(0).SelectNodes("refreshticket").Item(0).InnerText
                                    inparam.timetoliveindays = xNodes.Item(0).SelectNodes("timetoliveindays").Item(0).InnerText
                                Catch ex As Exception
                                End Try


                            ElseIf retString = "2" Then   '身份認證有誤
                                ' 身份認證有誤，識別token 無效 (有可能是 session逾時，也有可能是 anonymous_user 的 deviceid 被佔用)
                                CheckTokenByReturnStatus(retString, "FirstTry")

                                ' The token is cleared only after CheckTokenByReturnStatus has
                                ' seen the failing status.
                                tokenString = ""

                            ElseIf retString = "20" Then   'userid 和 token 不匹配。這種情況，有可能是您已經有登入了，所以這一次的登入要求不執行 
                                CheckTokenByReturnStatus(retString, "FirstTry")

                                tokenString = ""

                            Else

                            End If
                        End If
                    End If

                Catch ex As Exception
                    ' Any error in one attempt is logged, and the retry decision below still runs
                    ' with the last retString, which is "" if no status was read.
                    PF.debugLog2("ServerAPI", APIMethodString & ":" & ex.Message, PublicFunction.LogLevel.isError)
                End Try

                ' CheckTokenByReturnStatus decides whether to try again: True starts another
                ' attempt and False ends the loop with the current inparam.
                If CheckTokenByReturnStatus(retString, "FirstTry") Then
                    Continue For
                Else
                    Exit For
                End If
            Next
            xNodes = Nothing
            xmlDoc = Nothing

        Catch ex As Exception
            ' Only errors outside the per-attempt Try reach here, and they are reported as "-999".
            inparam.status = "-999"
            inparam.errorMsg = ex.Message
            PF.debugLog2("ServerAPI", APIMethodString & ":" & ex.Message, PublicFunction.LogLevel.isError)
        End Try

        Return inparam

    End Function

    ''' <summary>
    ''' Expects a list whose first node is the reply root. Each field is read in its own Try, so a
    ''' missing element leaves that field at its previous value. The return value becomes True once
    ''' any package child is recorded or a package element exists.
    ''' </summary>
    Private Function Get_Info_From_Obtaintoken(ByVal xNodes As XmlNodeList) As Boolean

        Dim one_package As XmlNode
        Dim one_packageChildNode As XmlNode

        Get_Info_From_Obtaintoken = False

        Try


            ' Flattens the reply into userPInfo: <package><id>7</id></package><status>0</status>
            ' appends ";id:7;status:0", with package children listed in place of the package
            ' itself.
            For Each one_package In xNodes.Item(0).ChildNodes

                If one_package.Name = "package" Then
                    Try
                        For Each one_packageChildNode In one_package.ChildNodes
                            Try
                                userPInfo = userPInfo & ";" & one_packageChildNode.Name & ":" & one_packageChildNode.InnerText
                                Get_Info_From_Obtaintoken = True
                            Catch ex As Exception

                            End Try

                            Try
                                If one_packageChildNode.Name = "maxbackuppc" Then
                                    Backup_MaxBackupPC = one_packageChildNode.InnerText
                                End If
                            Catch ex As Exception

                            End Try
                        Next
                    Catch ex As Exception

                    End Try

                Else
                    userPInfo = userPInfo & ";" & one_package.Name & ":" & one_package.InnerText
                End If

            Next
        Catch ex As Exception

        End Try

        ' This check and the ones after it run outside any Try, so the list passed in must contain
        ' at least one node.
        If xNodes.Item(0).SelectNodes("package").Count > 0 Then
            Dim tNode As XmlNode = xNodes.Item(0).SelectNodes("package").Item(0)
            Get_Info_From_Obtaintoken = True
            Dim xNodes_featurelist As XmlNodeList

            Try
                Package_id = tNode.SelectNodes("id").Item(0).InnerText
            Catch ex As Exception

            End Try
            Try
                Package_display = tNode.SelectNodes("display").Item(0).InnerText
            Catch ex As Exception

            End Try

            Try
                FolderID_TopLeaveID = "system." & tNode.SelectNodes("display").Item(0).InnerText & ".home"
            Catch ex As Exception

            End Try
            Try
                If IsNumeric(tNode.SelectNodes("capacity").Item(0).InnerText) Then
                    ' IsNumeric guards the implicit string-to-Long conversion. Non-numeric text
                    ' gives 0, and a value too large for Long throws, which leaves both this field
                    ' and the PF copy unchanged.
                    Package_capacity = tNode.SelectNodes("capacity").Item(0).InnerText
                Else
                    Package_capacity = 0
                End If
                PF.AccountInfo_capacity = Package_capacity
            Catch ex As Exception

            End Try

            Try
                Package_uploadbandwidth = tNode.SelectNodes("uploadbandwidth").Item(0).InnerText
            Catch ex As Exception

            End Try

            Try
                Package_downloadbandwidth = tNode.SelectNodes("downloadbandwidth").Item(0).InnerText
            Catch ex As Exception

            End Try

            Try
                Package_upload = tNode.SelectNodes("upload").Item(0).InnerText
            Catch ex As Exception

            End Try

            Try
                Package_download = tNode.SelectNodes("download").Item(0).InnerText
            Catch ex As Exception

            End Try

            Try
                Package_concurrentsession = tNode.SelectNodes("concurrentsession").Item(0).InnerText
            Catch ex As Exception

            End Try

            Try
                If IsNumeric(tNode.SelectNodes("maxfilesize").Item(0).InnerText) Then
                    Package_maxfilesize = tNode.SelectNodes("maxfilesize").Item(0).InnerText
                Else
                    Package_maxfilesize = 0
                End If
                PF.AccountInfo_maxfilesize = Package_maxfilesize
            Catch ex As Exception

            End Try

            Try
                Package_sharegroup = tNode.SelectNodes("sharegroup").Item(0).InnerText
            Catch ex As Exception

            End Try

            Try
                Package_hasencryption = tNode.SelectNodes("hasencryption").Item(0).InnerText
            Catch ex As Exception

            End Try

            Try
                Package_expire = tNode.SelectNodes("expire").Item(0).InnerText
                PF.AccountInfo_expire = Package_expire
            Catch ex As Exception

            End Try

            Try
                Package_maxbackuppc = tNode.SelectNodes("maxbackuppc").Item(0).InnerText
            Catch ex As Exception

            End Try

            Try
                xNodes_featurelist = tNode.SelectNodes("featurelist")
                ' Only a feature named Create_Public_Share is used: enable "0" turns it off and
                ' any other value turns it on. If no such feature exists, the earlier value is
                ' kept. A feature missing either attribute ends the loop early.
                For iloopCount As Integer = 0 To xNodes_featurelist.Item(0).SelectNodes("feature").Count - 1

                    If xNodes_featurelist.Item(0).SelectNodes("feature").Item(iloopCount).Attributes("name").Value = "Create_Public_Share" Then
                        If xNodes_featurelist.Item(0).SelectNodes("feature").Item(iloopCount).Attributes("enable").Value = "0" Then
                            Package_Create_Public_Share = False
                        Else
                            Package_Create_Public_Share = True
                        End If
                    End If
                Next

            Catch ex As Exception

            End Try

            If tNode.SelectNodes("packageattrs").Count > 0 Then
                Try
                    Package_attrs = tNode.SelectNodes("packageattrs").Item(0).InnerText
                Catch ex As Exception

                End Try
            End If
        End If

        If xNodes.Item(0).SelectNodes("diskfreespace").Count > 0 Then
            Try
                Package_HomeCloud_diskfreespace = xNodes.Item(0).SelectNodes("diskfreespace").Item(0).InnerText
            Catch ex As Exception

            End Try
        End If

        ' Sharing is disabled only when sharegroup is "0" and public shares are off. A sharegroup
        ' of Nothing compares unequal to "0", so sharing stays enabled.
        If Package_sharegroup = "0" And Package_Create_Public_Share = False Then
            PF.PackageCanShare = False
        Else
            PF.PackageCanShare = True
        End If


        Try
            If IsNumeric(xNodes.Item(0).SelectNodes("accountinfo").Item(0).SelectNodes("usedcapacity").Item(0).InnerText) Then
                Package_usedCapacity = xNodes.Item(0).SelectNodes("accountinfo").Item(0).SelectNodes("usedcapacity").Item(0).InnerText
            Else
                Package_usedCapacity = 0
            End If
            PF.AccountInfo_usedcapacity = Package_usedCapacity
        Catch ex As Exception

        End Try

        Try
            If IsNumeric(xNodes.Item(0).SelectNodes("accountinfo").Item(0).SelectNodes("freecapacity").Item(0).InnerText) Then
                Package_freeCapacity = xNodes.Item(0).SelectNodes("accountinfo").Item(0).SelectNodes("freecapacity").Item(0).InnerText
            Else
                Package_freeCapacity = 0
            End If
            PF.AccountInfo_freecapacity = Package_freeCapacity
        Catch ex As Exception

        End Try

        Try
            If xNodes.Item(0).SelectNodes("isemailconfirmed").Item(0).InnerText = "1" Then
                Package_isemailconfirmed = 1
            Else
                Package_isemailconfirmed = 2
            End If
        Catch ex As Exception

        End Try

        Try
            ' The reset to None makes a reply without teaminfo clear any earlier team role.
            ' isadministrator "1" gives Admin and any other text gives Member.
            Package_Team_MemberType = Type_TeamMemberType.None
            If xNodes.Item(0).SelectNodes("teaminfo").Count > 0 Then
                Try
                    If xNodes.Item(0).SelectNodes("teaminfo").Item(0).SelectNodes("isadministrator").Count > 0 Then
                        If xNodes.Item(0).SelectNodes("teaminfo").Item(0).SelectNodes("isadministrator").Item(0).InnerText = "1" Then
                            Package_Team_MemberType = Type_TeamMemberType.Admin
                        Else
                            Package_Team_MemberType = Type_TeamMemberType.Member
                        End If
                    Else
                        Package_Team_MemberType = Type_TeamMemberType.None
                    End If
                Catch ex As Exception
                    Package_Team_MemberType = Type_TeamMemberType.None
                End Try
            Else
                Package_Team_MemberType = Type_TeamMemberType.None
            End If
        Catch ex As Exception

        End Try

        ' The team folder values in PF are overwritten only when the reply carries them; otherwise
        ' earlier values remain.
        Try
            If xNodes.Item(0).SelectNodes("teamfolderid").Count > 0 Then
                PF.TeamFolder_TeamFolderID = xNodes.Item(0).SelectNodes("teamfolderid").Item(0).InnerText
            End If
        Catch ex As Exception

        End Try

        Try
            If xNodes.Item(0).SelectNodes("teamadmin").Count > 0 Then
                PF.TeamFolder_TeamFolderUserID = xNodes.Item(0).SelectNodes("teamadmin").Item(0).InnerText
            End If
        Catch ex As Exception

        End Try


    End Function

    Public ReadOnly Property GetPrivateWebUrl_PwdChange(inSG As String, uid As String) As String
        Get
            Dim sb As New StringBuilder
            sb.Append(GetPrivateWebUrl(inSG))
            sb.Append("/pwd/change/?uid=")
            sb.Append(System.Web.HttpUtility.UrlEncode(uid))
            Dim i As String = sb.ToString
            i = NavigateUrlAddClientInfo(i)
            sb = Nothing
            Return i
        End Get
    End Property

    Public ReadOnly Property GetPrivateWebUrl_PwdForget(inSG As String, uid As String) As String
        Get
            Dim i As String = ""
            i = GetPrivateWebUrl(inSG) & "/pwd/forget/?uid=" & System.Web.HttpUtility.UrlEncode(uid)
            i = NavigateUrlAddClientInfo(i)
            Return i
        End Get
    End Property

    Public ReadOnly Property GetPrivateWebUrl_PwdExpired(inSG As String, uid As String) As String
        Get
            Dim i As String = ""
            i = GetPrivateWebUrl(inSG) & "/pwd/expired/?uid=" & System.Web.HttpUtility.UrlEncode(uid)
            i = NavigateUrlAddClientInfo(i)
            Return i
        End Get
    End Property

    ''' <summary>
    ''' Appends "&amp;clientInfo=" directly, so inURL must already contain a query string, as the
    ''' three password URLs do with "?uid=". The block is plain "key=value&amp;…" text, UTF-8
    ''' encoded to Base64 and then URL-encoded, because Base64 may contain "+", "/" and "=". On an
    ''' exception the function returns Nothing.
    ''' </summary>
    Private Function NavigateUrlAddClientInfo(inURL) As String
        Try
            Dim sb As New StringBuilder
            sb.Append("sid=")
            sb.Append(PF.SID)
            sb.Append("&")
            sb.Append("osVersion=")
            ' Only major and minor are sent, e.g. version 10.0 gives "osVersion=10.0".
            sb.Append(Convert.ToString(PF.GetWindowsVersion.Major) & "." & Convert.ToString(PF.GetWindowsVersion.Minor))
            sb.Append("&")
            sb.Append("clientVersion=")
            sb.Append(PF.ClientVersion)
            sb.Append("&")
            sb.Append("deviceName=")
            sb.Append(PF.GetMachineName())
            sb.Append("&")
            sb.Append("deviceMaker=")
            sb.Append(in_t_manufacturer)
            sb.Append("&")
            sb.Append("deviceModel=")
            sb.Append(in_t_productname)

            Dim sbURL As New StringBuilder
            sbURL.Append(inURL)
            sbURL.Append("&clientInfo=")
            sbURL.Append(HttpUtility.UrlEncode(Convert.ToBase64String(System.Text.Encoding.UTF8.GetBytes(sb.ToString))))


            Return sbURL.ToString
        Catch ex As Exception

        End Try
    End Function

    ''' <summary>
    ''' 傳入sg 查詢 獨立網頁URL
    ''' </summary>
    ''' <param name="inSG"></param>
    ''' <returns></returns>
    Public ReadOnly Property GetPrivateWebUrl(inSG As String) As String
        Get
            ' Precedence is inSG, then inWebURL, then PF.SAPI_PrivateWebUrl, then a URL derived
            ' from ServiceGatewayURL. Suffix tests are case-insensitive, so "/SG" matches as well.
            Dim i As String = ""
            If String.IsNullOrEmpty(inSG) Then
                If inWebURL.Trim = "" Then
                    If PF.SAPI_PrivateWebUrl.Trim = "" Then
                        If ServiceGatewayURL.ToLower.EndsWith("sg/") Then
                            i = ServiceGatewayURL.Substring(0, ServiceGatewayURL.Length - 3)
                        ElseIf ServiceGatewayURL.ToLower.EndsWith("sgssl/") Then
                            i = ServiceGatewayURL.Substring(0, ServiceGatewayURL.Length - 6)
                        ElseIf ServiceGatewayURL.ToLower.EndsWith("/sgssl") Then
                            i = ServiceGatewayURL.Substring(0, ServiceGatewayURL.Length - 5)
                        ElseIf ServiceGatewayURL.ToLower.EndsWith("/sg") Then
                            i = ServiceGatewayURL.Substring(0, ServiceGatewayURL.Length - 2)
                        Else
                            i = ServiceGatewayURL
                        End If
                        If Not i.EndsWith("/") Then i = i & "/"
                        i = i & "navigate"
                    Else
                        i = PF.SAPI_PrivateWebUrl
                    End If
                Else
                    i = inWebURL
                End If
            Else
                If inSG.ToLower.EndsWith("/sg/") Then
                    i = inSG.Substring(0, inSG.Length - 4) & "/navigate"
                ElseIf inSG.ToLower.EndsWith("/sg") Then
                    i = inSG.Substring(0, inSG.Length - 3) & "/navigate"
                Else
                    i = inSG & "/navigate"
                End If
            End If

            If i.ToLower.StartsWith("http://") Then i = "https" & i.Substring(4)
            If Not i.ToLower.StartsWith("http") Then i = "https://" & i

            Return i

        End Get
    End Property

    ''' <summary>
    ''' Without an expiry date the package info is fetched first. With blank attrs, a package counts
    ''' as free when it expires more than 50 calendar years ahead; otherwise attrs character index 4
    ''' decides, e.g. "00001" gives True. Any exception, such as attrs shorter than 5 characters or
    ''' Nothing, leaves the result False.
    ''' </summary>
    Function IsNowPackageFree() As Boolean
        Dim i As Boolean = False
        Try
            If IsDate(Package_expire) = False Then
                API_GetInfo()
            End If
            If Package_attrs.Trim = "" Then
                If IsDate(Package_expire) Then
                    If DateDiff(DateInterval.Year, Now(), CDate(Package_expire)) > 50 Then
                        i = True
                    Else
                        i = False
                    End If
                Else
                    i = False
                End If
            Else
                If Package_attrs.Substring(4, 1) = "1" Then
                    i = True
                Else
                    i = False
                End If
            End If

        Catch ex As Exception
        End Try
        Return i
    End Function

    ''' <summary>
    ''' Refreshes via API_GetInfo when attrs are empty, and uses character index 3 when attrs exist.
    ''' The fallback compares capacity with 1024000: 1024000/1024 = 1000 gives True, while 1023999
    ''' gives 999.99… and False.
    ''' </summary>
    Function IsNowPackageUnlimited() As Boolean
        Dim i As Boolean = False
        If String.IsNullOrEmpty(Package_attrs) Then
            API_GetInfo()
        End If
        If String.IsNullOrEmpty(Package_attrs) Then
            If IsNumeric(Package_capacity) Then
                If CInt(Package_capacity) / 1024 >= 1000 Then
                    i = True
                End If
            End If
        Else
            If Package_attrs.Substring(3, 1) = "1" Then
                i = True
            Else
                i = False
            End If
        End If

        Return i
    End Function

    ''' <summary>
    ''' Uses the same index-4 flag as IsNowPackageFree. The fallback needs Package_expire to convert
    ''' to a date, and it gives True only when that date is more than 50 calendar years from now.
    ''' </summary>
    Function IsNowPackageTimeUnlimited() As Boolean
        Dim i As Boolean = False

        If String.IsNullOrEmpty(Package_attrs) Then
            API_GetInfo()
        End If
        If String.IsNullOrEmpty(Package_attrs) Then
            If DateDiff(DateInterval.Year, Now(), CDate(Package_expire)) > 50 Then
                i = True
            End If
        Else
            If Package_attrs.Substring(4, 1) = "1" Then
                i = True
            Else
                i = False
            End If
        End If


        Return i

    End Function

End Class
