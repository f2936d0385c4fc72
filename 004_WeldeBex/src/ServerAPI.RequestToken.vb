' Requests a login token from the storage service and applies the reply to shared client state.
' API_RequestToken4_ReTry either takes a reply XML the caller already holds, or builds an XML
' request from the credentials and posts it. Before posting it checks the network, picks a
' service-gateway URL and may call API_servicegateway. The reply's status decides the outcome:
' status 0 stores the token, the user ID, the server addresses, package details and re-encrypted
' credentials in ServerAPI and PF fields, while other statuses map to RequestTokenStatus values
' and clear saved credentials as each case needs. When a token is held at the end, API_GetInfo is
' called unless the home-cloud reply already supplied that information.
Imports System.Security.Cryptography.X509Certificates
Imports System.Net.Security
Imports System.Xml
Imports System.Management
Imports ECARERegAPI
Imports Newtonsoft.Json.Linq

Imports Newtonsoft.Json
Imports System.Web


Partial Public Class ServerAPI


    ''' <summary>
    ''' Returns a RequestToken_Return whose RequestToken_Status starts as None, and some early exits
    ''' return it unchanged. An empty inRequestTokenXML selects the path that builds and posts a
    ''' request. A non-empty one skips all network work and parses that XML as if it were the server
    ''' reply. refalshTick, when given, replaces the password fields in the request, and validateid
    ''' carries back a captcha answer. UserOPLogin changes how statuses 508 and 1533 are handled.
    ''' </summary>
    Public Function API_RequestToken4_ReTry(inUID As String, inPWD As String, inOTP As String, inRequestTokenXML As String, isLocalAccessLogin As Boolean, UserOPLogin As Boolean, Optional validateid As String = "", Optional refalshTick As String = "") As RequestToken_Return
        Dim current As New RequestToken_Return
        current.RequestToken_Status = RequestTokenStatus.None
        Dim requesttokenRequestXML As String = "API_RequestToken4"
        ' The same element name is the root of the request built here and the root selected in
        ' every reply, including a reply passed in through inRequestTokenXML.
        Dim requesttokentRootNode As String = "aaa"

        Dim request_postXML As String = ""
        Dim request_returnXML As String = ""
        Dim RequestToken_Response_Xml As XmlNodeList = Nothing
        Dim RequestToken_Status_Xml As XmlNodeList = Nothing
        Dim requesttoken_OneLine As XmlElement

        Dim root_OneLine As XmlElement
        Dim doc As XmlDocument = Nothing

        Dim nowUserToken As String = ""
        Dim currentUserID As String = ""
        ' checkUID becomes the value later encrypted into PF.userPassword. It is the password for
        ' ordinary logins, "OPENID2" when a refresh ticket is used and "OPENID_PWD" when a reply
        ' XML is passed in.
        Dim checkUID As String = ""
        Dim previousUserID As String = ""

        Dim hasReturnXml As Boolean = False
        ' Cleared only when a home-cloud reply yields the info through Get_Info_From_Obtaintoken;
        ' that makes the closing block skip API_GetInfo.
        Dim DoGetinfo As Boolean = True
        ' Holds the reply text that becomes LastAAAReturn on success. For status 508 outside a
        ' user login it is replaced by the earlier LastAAAReturn.
        Dim request_LastAAAReturn As String = ""
        ' Choosing the URL and posting happen only on this branch. With a reply XML passed in,
        ' execution goes straight to parsing.
        If String.IsNullOrEmpty(inRequestTokenXML) Then
            ' checkuri is only the address handed to CheckNet; the URL the request is posted to is
            ' chosen separately into ServiceGatewayURL below. For a private client the resx URL
            ' wins over the configured one, and either overrides a user-entered URL.
            Dim checkuri As String = ""
            If PF.GetPrivateClientSG_Url_InputByUser() Then
                checkuri = PF.PrivateClientUserInputSG_Url
            End If
            If PF.IsPrivateClient Then
                If PF.GetPrivateClientSG_Url_InputByResx.Length > 0 Then
                    checkuri = PF.GetPrivateClientSG_Url_InputByResx()
                Else
                    If PF.GetPrivateClientSG_Url.Length > 0 Then
                        checkuri = PF.GetPrivateClientSG_Url
                    End If
                End If
            End If
            PF.debugLog(PublicFunction.debugType.Log_Info, "API_RequestToken4_ReTry - checkuri:" & checkuri)
            ' IndexOf > 0 finds the public host only after the scheme, so a match at position 0
            ' would not count. Such addresses are checked against the fixed portal address
            ' instead.
            If checkuri.IndexOf("www.asuswebstorage.com") > 0 Then
                checkuri = "https://syncportal01.asuswebstorage.com"
            End If
            ' Without a network, No_Network is returned before any stored state is touched.
            If CheckNet(checkuri, isLocalAccessLogin) = True Then
                PF.debugLog(PublicFunction.debugType.Log_Info, "RequestToken_4 - network ok!")
            Else
                PF.debugLog(PublicFunction.debugType.Log_Error, "RequestToken_4 - No network!")
                current.RequestToken_Status = RequestTokenStatus.No_Network
                Return current
            End If
            ' ServiceGatewayURL is emptied before the choice below, so a branch that assigns an
            ' empty setting leaves it empty.
            ServiceGatewayURL = ""
            previousUserID = NowUserID

            ' Gateway URL priority: an OpenID URL setting uses the configured private-client URL,
            ' and failing that the resx URL is used. Next a home-cloud user's entered URL is
            ' taken. Otherwise API_servicegateway is asked, unless the user entered a URL without
            ' the public host, which is then used directly.
            If PF.GetPrivateClient_OpenIDUrl.Trim.Length > 0 Then
                ServiceGatewayURL = PF.GetPrivateClientSG_Url
            Else
                If PF.GetPrivateClientSG_Url_InputByResx.Length > 0 Then
                    ServiceGatewayURL = PF.GetPrivateClientSG_Url_InputByResx()
                Else
                    If PF.HomeCloud_IsHomeCloud Then
                        ServiceGatewayURL = PF.PrivateClientUserInputSG_Url
                        PF.debugLog2("ServerAPI", "IsHomeCloud User Input ServiceGatewayURL:" & ServiceGatewayURL, PublicFunction.LogLevel.Msg)
                    Else
                        ' Or does not short-circuit here, so both operands are evaluated. The
                        ' service gateway is queried when no user URL is set or when the entered
                        ' URL contains the public host.
                        If Not PF.GetPrivateClientSG_Url_InputByUser() Or PF.PrivateClientUserInputSG_Url.IndexOf("www.asuswebstorage.com") > 0 Then
                            Dim requestservicegatewayRS As RequestServicegateway_Return = API_servicegateway()
                            ' Status "0" falls through without returning and leaves
                            ' ServiceGatewayURL as it stands after API_servicegateway. Every other
                            ' numeric status ends the call in this block after being copied into
                            ' current.status.
                            If IsNumeric(requestservicegatewayRS.Status) Then
                                If requestservicegatewayRS.Status <> "0" Then
                                    current.status = requestservicegatewayRS.Status
                                    ' A private client without EULA checking lets statuses
                                    ' beginning with "-", and "999", fall through to the cases
                                    ' below. Any other non-zero status, "2" included, clears the
                                    ' password and in-memory credentials and returns
                                    ' GetServicegateway_Error at once, so the status "2" cleanup
                                    ' below is not reached for such clients.
                                    If PF.IsPrivateClient And Not PF.GetPrivateClientEulaEnable Then
                                        'PrivateClient Not Check EULA,Not Show ResultStatus
                                        If requestservicegatewayRS.Status.StartsWith("-") Or requestservicegatewayRS.Status = "999" Then
                                        Else
                                            PF.userPassword = ""
                                            NowUserID = ""
                                            NowUserPassword = ""
                                            current.RequestToken_Status = RequestTokenStatus.GetServicegateway_Error
                                            Return current
                                        End If
                                    End If
                                    PF.debugLog2("ServerAPI", "API_RequestToken4_ReTry LastRequestservicegatewayRS status " & requestservicegatewayRS.Status, PublicFunction.LogLevel.Msg)
                                    ' Status "2" wipes saved login data unless a home-cloud user
                                    ' is logging in to the correct local server, whose local
                                    ' password is kept. Either way GetServicegateway_LoginFail is
                                    ' returned.
                                    If requestservicegatewayRS.Status = "2" Then
                                        If PF.HomeCloud_IsHomeCloud And LocalAccess_CheckIsRightLocalServer And isLocalAccessLogin Then
                                            'do nothing,not reset ls password
                                        Else
                                            ServiceGatewayURL = ""
                                            If PF.IsPrivateClient Then
                                                ' OpenID or SAML private clients have every stored
                                                ' identity item cleared, including the saved OpenID
                                                ' reply; other private clients keep them.
                                                ' Non-private clients instead lose the saved gateway
                                                ' URL, unless this is an OpenID2 login, and the
                                                ' user-entered URL.
                                                If PF.GetPrivateClient_OpenIDUrl.Length > 0 Or (PF.GetPrivateClient_ShowSAML And Not String.IsNullOrEmpty(PF.OpenID_RequestReturn)) Then
                                                    PF.USERID = ""
                                                    PF.OpenID_RequestReturn = ""
                                                    PF.TempUID = ""
                                                    PF.TempEncryptUID = ""
                                                    PF.LastToken = ""
                                                    PF.userPassword = ""
                                                End If
                                            Else
                                                If Not PF.OpenID2_UserLoginOpenId Then
                                                    PF.RegkeyServiceGatewayURL = ""
                                                End If
                                                PF.PrivateClientUserInputSG_Url = ""
                                            End If
                                            If PF.HomeCloud_IsHomeCloud Then
                                                PF.HomeCloud_Accesscode = ""
                                            End If
                                            PF.userPassword = ""
                                            NowUserID = ""
                                            NowUserPassword = ""
                                        End If
                                        current.RequestToken_Status = RequestTokenStatus.GetServicegateway_LoginFail
                                        Return current
                                    Else
                                        'maybe:7,401
                                        If requestservicegatewayRS.Status = "252" Then
                                            ' Status 252 clears the gateway URL and the in-memory
                                            ' credentials and returns WaitCheckEmail.
                                            ServiceGatewayURL = ""
                                            NowUserID = ""
                                            NowUserPassword = ""
                                            current.RequestToken_Status = RequestTokenStatus.WaitCheckEmail
                                            Return current
                                            'wait check email
                                        ElseIf requestservicegatewayRS.Status = "284" Then
                                            ' Statuses 284 and 285 return without clearing
                                            ' anything, so the gateway URL and the credentials
                                            ' stay in place for a later attempt.
                                            PF.debugLog2("ServerAPI", "API_RequestToken4_ReTry LastRequestservicegatewayRS status 284,Consent Terms Not Updated", PublicFunction.LogLevel.Msg)
                                            current.RequestToken_Status = RequestTokenStatus.ConsentTermsNotUpdated
                                            Return current
                                        ElseIf requestservicegatewayRS.Status = "285" Then
                                            PF.debugLog2("ServerAPI", "API_RequestToken4_ReTry LastRequestservicegatewayRS status 285,PrivacyPolicy Not Updated", PublicFunction.LogLevel.Msg)
                                            current.RequestToken_Status = RequestTokenStatus.PrivacyPolicyNotUpdated
                                            Return current
                                        Else
                                            ' Any other numeric status clears only
                                            ' ServiceGatewayURL and returns
                                            ' GetServicegateway_Error, keeping the stored
                                            ' credentials.
                                            ServiceGatewayURL = ""
                                            'missing param
                                            'suspend
                                            current.RequestToken_Status = RequestTokenStatus.GetServicegateway_Error
                                            Return current
                                        End If
                                    End If
                                End If
                            Else
                                ' A non-numeric status is either empty, reported as
                                ' GetServicegateway_null with credentials kept, or other text,
                                ' which clears the in-memory user ID and password and returns
                                ' GetServicegateway_Error.
                                If requestservicegatewayRS.Status = "" Then
                                    PF.debugLog2("ServerAPI", "API_RequestToken4_ReTry LastRequestservicegatewayRS is null!", PublicFunction.LogLevel.Msg)
                                    current.RequestToken_Status = RequestTokenStatus.GetServicegateway_null
                                    Return current
                                Else
                                    NowUserID = ""
                                    NowUserPassword = ""
                                    current.RequestToken_Status = RequestTokenStatus.GetServicegateway_Error
                                    Return current
                                End If
                            End If
                            PF.debugLog2("ServerAPI", "ServiceGatewayURL:" & ServiceGatewayURL, PublicFunction.LogLevel.Msg)
                        Else
                            ServiceGatewayURL = PF.PrivateClientUserInputSG_Url
                            PF.debugLog2("ServerAPI", "User Input ServiceGatewayURL:" & ServiceGatewayURL, PublicFunction.LogLevel.Msg)
                        End If
                    End If
                End If
            End If
            ' Builds the request XML. An exception here, such as a Nothing inOTP or validateid
            ' whose Trim throws, leaves request_postXML empty. Nothing is then posted, loading the
            ' empty reply fails, and the call ends as RequestToken_Error.
            Try
                doc = New XmlDocument
                ' With XmlResolver set to Nothing, the document does not fetch external DTDs or
                ' entities while loading.
                doc.XmlResolver = Nothing
                Dim canRequestToken As Boolean = True
                ' Empty arguments fall back to NowUserID and NowUserPassword, which the success
                ' branch sets after a status-0 reply, so a retry may pass empty credentials. With
                ' neither source available the call returns status None and posts nothing.
                If String.IsNullOrEmpty(NowUserID) Then
                    If String.IsNullOrEmpty(inUID) Then
                        PF.debugLog2("ServerAPI", "API_RequestToken4_ReTry AAA inUID is null 1", PublicFunction.LogLevel.Msg)
                        Return current
                    End If
                Else
                    If String.IsNullOrEmpty(inUID) Then
                        inUID = NowUserID
                        PF.debugLog2("ServerAPI", "API_RequestToken4_ReTry AAA inUID is null ,inUID=NowUserID", PublicFunction.LogLevel.Msg)
                    End If
                End If
                If String.IsNullOrEmpty(NowUserPassword) Then
                    If String.IsNullOrEmpty(inPWD) Then
                        PF.debugLog2("ServerAPI", "API_RequestToken4_ReTry AAA inPWD is null 1", PublicFunction.LogLevel.Msg)
                        Return current
                    End If
                Else
                    If String.IsNullOrEmpty(inPWD) Then
                        inPWD = NowUserPassword
                        PF.debugLog2("ServerAPI", "API_RequestToken4_ReTry AAA inUID is null ,inPWD=NowUserPassword", PublicFunction.LogLevel.Msg)
                    End If
                End If
                root_OneLine = doc.CreateElement(requesttokentRootNode)
                doc.AppendChild(root_OneLine)
                requesttoken_OneLine = doc.CreateElement("userid", "")
                requesttoken_OneLine.InnerText = inUID
                ' currentUserID is what gets encrypted into PF.USERID on success. The
                ' passed-in-reply path overwrites it with the reply's userid.
                currentUserID = inUID
                root_OneLine.AppendChild(requesttoken_OneLine)
                ' With a refresh ticket neither hashpwd nor symmetrypwd is sent. Instead isverbos
                ' is "true", and checkUID becomes the fixed marker "OPENID2" rather than a
                ' password.
                If Not String.IsNullOrEmpty(refalshTick) Then
                    requesttoken_OneLine = doc.CreateElement("refreshticket", "")
                    requesttoken_OneLine.InnerText = refalshTick
                    root_OneLine.AppendChild(requesttoken_OneLine)
                    requesttoken_OneLine = doc.CreateElement("isverbos", "")
                    requesttoken_OneLine.InnerText = "true"
                    root_OneLine.AppendChild(requesttoken_OneLine)
                    checkUID = "OPENID2"
                Else
                    ' Only non-private clients send the password as hashpwd. Both kinds send the
                    ' value PF.TriDESEncode returns for it as symmetrypwd.
                    If PF.IsPrivateClient Then
                    Else
                        'NonPrivateClient send hashpwd
                        requesttoken_OneLine = doc.CreateElement("hashpwd", "")
                        requesttoken_OneLine.InnerText = inPWD
                        root_OneLine.AppendChild(requesttoken_OneLine)
                    End If
                    checkUID = inPWD
                    requesttoken_OneLine = doc.CreateElement("symmetrypwd", "")
                    requesttoken_OneLine.InnerText = PF.TriDESEncode(inPWD)
                    root_OneLine.AppendChild(requesttoken_OneLine)
                End If
                ' progkey and isswitchassigned "0" go into every request, whichever credential
                ' branch was taken.
                requesttoken_OneLine = doc.CreateElement("progkey", "")
                requesttoken_OneLine.InnerText = PF.ProductKeyLen24
                root_OneLine.AppendChild(requesttoken_OneLine)

                requesttoken_OneLine = doc.CreateElement("isswitchassigned", "")
                requesttoken_OneLine.InnerText = "0"
                root_OneLine.AppendChild(requesttoken_OneLine)

                ' PF.LastToken carries a prefix naming its layout. "Encrypt:" data is unwrapped
                ' with GetPC_ID as the first key and "Encrypt2:" data with GetPC_ID2, each
                ' followed by a second ObsazaAES_StringDecrypt with an empty key; this mirrors the
                ' encryption done on success. Example: "Encrypt2:abc" lowercases to "encrypt2",
                ' fails the first test and has "abc" decoded by the second. Any other text is sent
                ' unchanged.
                nowUserToken = PF.LastToken
                If nowUserToken.ToLower.Split(":").GetValue(0) = "encrypt" Then
                    nowUserToken = PF.ObsazaAES_StringDecrypt(PF.ObsazaAES_StringDecrypt(nowUserToken.Split(":").GetValue(1), GetPC_ID), "")
                End If
                If nowUserToken.ToLower.Split(":").GetValue(0) = "encrypt2" Then
                    nowUserToken = PF.ObsazaAES_StringDecrypt(PF.ObsazaAES_StringDecrypt(nowUserToken.Split(":").GetValue(1), GetPC_ID2), "")
                End If
                ' The token element is sent only when a token is held; blank or whitespace-only
                ' values are left out.
                If Not nowUserToken.Trim = "" Then
                    requesttoken_OneLine = doc.CreateElement("token", "")
                    requesttoken_OneLine.InnerText = nowUserToken
                    root_OneLine.AppendChild(requesttoken_OneLine)
                End If
                If inOTP.Trim.Length > 0 Then
                    requesttoken_OneLine = doc.CreateElement("auxpassword", "")
                    requesttoken_OneLine.InnerText = inOTP
                    root_OneLine.AppendChild(requesttoken_OneLine)
                End If
                ' A validateid goes out together with auxpasswordtype "CAPTCHA". The
                ' current.validateid returned with Need_Captcha_Before can be passed back here.
                If validateid.Trim.Length > 0 Then
                    requesttoken_OneLine = doc.CreateElement("validateid", "")
                    requesttoken_OneLine.InnerText = validateid
                    root_OneLine.AppendChild(requesttoken_OneLine)
                    requesttoken_OneLine = doc.CreateElement("auxpasswordtype", "")
                    requesttoken_OneLine.InnerText = "CAPTCHA"
                    root_OneLine.AppendChild(requesttoken_OneLine)
                End If

                ' Now is turned into text by implicit Date-to-String conversion, so the format
                ' follows the current culture.
                requesttoken_OneLine = doc.CreateElement("time", "")
                requesttoken_OneLine.InnerText = Now
                root_OneLine.AppendChild(requesttoken_OneLine)

                ' brand and authdomain are added only when the private-client settings are
                ' non-empty.
                If PF.GetPrivateClientBrand.Length > 0 Then 'Privateclientbrand
                    requesttoken_OneLine = doc.CreateElement("brand", "")
                    requesttoken_OneLine.InnerText = PF.GetPrivateClientBrand
                    root_OneLine.AppendChild(requesttoken_OneLine)
                End If
                If PF.GetPrivateClientAuthdomain.Length > 0 Then
                    requesttoken_OneLine = doc.CreateElement("authdomain", "")
                    requesttoken_OneLine.InnerText = PF.GetPrivateClientAuthdomain
                    root_OneLine.AppendChild(requesttoken_OneLine)
                End If

                request_postXML = doc.OuterXml

                requesttoken_OneLine = Nothing
                root_OneLine = Nothing
                doc = Nothing
            Catch objException As Exception
                PF.debugLog2("ServerAPI", "RequestToken_4 Create requesttoken XML Err:" & objException.Message, PublicFunction.LogLevel.isError)
            End Try
            ' Saves the gateway URL to PF.RegkeyServiceGatewayURL. Without a user-entered URL it
            ' is saved only when it starts with "http", so an empty lookup result is not stored.
            ' With a user-entered URL it is always saved, and an entered URL containing the public
            ' host is replaced by the resolved one.
            If Not PF.GetPrivateClientSG_Url_InputByUser() Then
                If ServiceGatewayURL.ToLower.StartsWith("http") Then
                    PF.RegkeyServiceGatewayURL = ServiceGatewayURL
                End If
            Else
                PF.RegkeyServiceGatewayURL = ServiceGatewayURL
                If PF.PrivateClientUserInputSG_Url.IndexOf("www.asuswebstorage.com") > 0 Then 'Private client will use asuswebstorage.com
                    PF.PrivateClientUserInputSG_Url = ServiceGatewayURL
                End If
            End If
            ' An empty request means building the XML failed; no post is attempted and
            ' request_returnXML stays empty.
            If request_postXML = "" Then
            Else
                Dim ReGW As String = ""
                'start post REST API
                Try
                    ' RequestTokenServerError reflects only whether the latest post returned an
                    ' empty reply, and it is reset before each attempt.
                    RequestTokenServerError = False
                    ' Home-cloud logins post to /member/obtaintoken/ with a header string from
                    ' makeAuthorizeString; all others post to /member/requesttoken/ with an empty
                    ' one.
                    If PF.HomeCloud_IsHomeCloud Then
                        Dim postheadstring As String = ""
                        postheadstring = makeAuthorizeString()
                        request_returnXML = postData(ServiceGatewayURL & "/member/obtaintoken/", request_postXML, 10, "", True, postheadstring, Nothing).Return_XML
                        PF.debugLog(PublicFunction.debugType.Log_Info, "Requesttoken4_RT:" & ServiceGatewayURL & "/member/obtaintoken/")
                    Else
                        request_returnXML = postData(ServiceGatewayURL & "/member/requesttoken/", request_postXML, 10, "", True, "", Nothing).Return_XML
                    End If

                    If request_returnXML = "" Then
                        RequestTokenServerError = True
                    End If
                    request_LastAAAReturn = request_returnXML
                Catch ex As Exception
                    PF.debugLog(PublicFunction.debugType.Log_Error, "Requesttoken Error 1:" & ex.Message)
                    ' When the post throws, the old URL is remembered and API_servicegateway is
                    ' called again without reading its result. The request is resent once, and
                    ' only when ServiceGatewayURL differs afterwards. The resend always targets
                    ' /member/requesttoken/ without a header, and it sits outside any Try in this
                    ' function.
                    ReGW = ServiceGatewayURL
                    API_servicegateway() 'Force set New SGURL
                End Try
                If Not ReGW = "" Then
                    If Not ReGW = ServiceGatewayURL Then
                        RequestTokenServerError = False
                        request_returnXML = postData(ServiceGatewayURL & "/member/requesttoken/", request_postXML, 10, "", True, "", Nothing).Return_XML
                        If request_returnXML = "" Then
                            RequestTokenServerError = True
                        End If
                        request_LastAAAReturn = request_returnXML
                    End If
                End If

                ' userPInfo is reset only on this posting path. When a reply XML is passed in, the
                ' package entries below are appended to whatever it already holds.
                userPInfo = ""

            End If
        End If
        ' Loads the reply into doc. If loading fails, the failure is logged and doc stays an empty
        ' document, which makes the status lookup below throw.
        Try
            doc = New XmlDocument
            doc.XmlResolver = Nothing
            If Not String.IsNullOrEmpty(inRequestTokenXML) Then
                If PF.DebugShowAll Then
                    PF.debugLog2("ServerAPI", "RequestToken_4 inRequestTokenXML length:" & inRequestTokenXML.Length, PublicFunction.LogLevel.Msg)
                End If
                ' A passed-in reply takes ServiceGatewayURL from the private-client setting, and
                ' its userid becomes NowUserID and inUID. A missing userid element leaves both
                ' empty.
                ServiceGatewayURL = PF.GetPrivateClientSG_Url
                checkUID = "OPENID_PWD"
                doc.LoadXml(inRequestTokenXML)
                request_returnXML = inRequestTokenXML
                RequestToken_Response_Xml = doc.SelectNodes(requesttokentRootNode)
                Try
                    currentUserID = RequestToken_Response_Xml.Item(0).SelectNodes("userid").Item(0).InnerText
                Catch ex As Exception
                End Try
                NowUserID = currentUserID
                inUID = currentUserID
            Else
                doc.LoadXml(request_returnXML)
            End If

            request_LastAAAReturn = request_returnXML
        Catch objException As Exception
            If Not String.IsNullOrEmpty(inRequestTokenXML) Then request_returnXML = inRequestTokenXML
            request_LastAAAReturn = request_returnXML
            PF.debugLog2("ServerAPI", "RequestToken_4 LoadXml:" & objException.Message, PublicFunction.LogLevel.isError)
        End Try

        ' Parsing happens only when there is reply text or a passed-in reply; otherwise the result
        ' is RequestToken_Error.
        If request_returnXML.Length > 0 Or Not String.IsNullOrEmpty(inRequestTokenXML) Then
            ' A reply starting with the "ToYoStoreServerError:" marker is reported as No_Network
            ' without parsing.
            If request_returnXML.IndexOf("ToYoStoreServerError:") = 0 Then
                current.RequestToken_Status = RequestTokenStatus.No_Network
            Else
                RequestToken_Response_Xml = Nothing
                If request_returnXML.Trim.Length > 0 Then
                    hasReturnXml = True
                End If
                ' The status element is taken from under the root element when the root exists,
                ' else from the document top. If neither exists the lookup finds no node and
                ' InnerText throws. The outer Catch then reports RequestToken_Error, which is also
                ' the outcome for a reply that is not XML.
                Try
                    Dim tmpstatus As String
                    Try
                        RequestToken_Response_Xml = doc.SelectNodes(requesttokentRootNode)
                    Catch ex As Exception
                        current.RequestToken_Status = RequestTokenStatus.RequestToken_Fail
                        PF.debugLog2("ServerAPI", "RequestToken_4 requesttoken return xml:" & ex.Message, PublicFunction.LogLevel.isError)
                        RequestToken_Response_Xml = Nothing
                    End Try
                    If RequestToken_Response_Xml Is Nothing Then
                        Try
                            ' Logging only: takes the three characters after "<status>", which is
                            ' 8 characters long, and strips "<" and "/". Example:
                            ' "<status>2</status>" yields "2</", then "2"; "<status>508</status>"
                            ' yields "508". Any failure is ignored.
                            PF.debugLog2("ServerAPI", "RequestToken_4 requesttoken Return :" & request_returnXML.Substring(request_returnXML.IndexOf("<status>") + 8, 3).Replace("<", "").Replace("/", ""), PublicFunction.LogLevel.isError)
                        Catch ex As Exception
                        End Try
                    ElseIf RequestToken_Response_Xml.Count = 0 Then
                        RequestToken_Status_Xml = doc.SelectNodes("status")
                    Else
                        RequestToken_Status_Xml = RequestToken_Response_Xml.Item(0).SelectNodes("status")
                    End If
                    tmpstatus = RequestToken_Status_Xml.Item(0).InnerText
                    PF.debugLog2("ServerAPI", "RequestToken_4:" & tmpstatus, PublicFunction.LogLevel.Msg)
                    ' For status 508 outside a user-driven login, the reply saved in LastAAAReturn
                    ' is parsed instead and its status replaces tmpstatus. If that reply has
                    ' status 0, the success branch runs with its token. An empty or status-less
                    ' saved reply throws and ends in RequestToken_Error.
                    If tmpstatus = "508" And UserOPLogin = False Then
                        doc.LoadXml(LastAAAReturn)
                        Try
                            RequestToken_Response_Xml = doc.SelectNodes(requesttokentRootNode)
                        Catch ex As Exception
                        End Try

                        If RequestToken_Response_Xml Is Nothing Then
                        ElseIf RequestToken_Response_Xml.Count = 0 Then
                            RequestToken_Status_Xml = doc.SelectNodes("status")
                        Else
                            RequestToken_Status_Xml = RequestToken_Response_Xml.Item(0).SelectNodes("status")
                        End If
                        tmpstatus = RequestToken_Status_Xml.Item(0).InnerText
                        request_LastAAAReturn = LastAAAReturn
                    End If
                    ' On success NowUserID, NowUserPassword and LastAAAReturn are set first, so
                    ' they stay set even if a later step throws. A reply without a token element
                    ' throws at the token read, and the call then reports RequestToken_Error with
                    ' these values already stored.
                    If tmpstatus = "0" Then
                        NowUserID = inUID
                        NowUserPassword = inPWD
                        LastAAAReturn = request_LastAAAReturn
                        ' When the saved gateway URL equals RegkeySG_LoginValidator,
                        ' inRequestTokenXML is kept in PF.OpenID_RequestReturn with the same
                        ' "Encrypt2:" wrapping used for the token. On the posting path
                        ' inRequestTokenXML is empty, and that empty value is what gets wrapped.
                        If RegkeySG_LoginValidator = PF.RegkeyServiceGatewayURL Then
                            Dim validatorKey As String = GetPC_ID2()
                            PF.OpenID_RequestReturn = "Encrypt2:" & PF.ObsazaAES_StringEncrypt(PF.ObsazaAES_StringEncrypt(inRequestTokenXML, ""), validatorKey)
                        End If
                        current.status = RequestToken_Status_Xml.Item(0).InnerText
                        current.RequestToken_Status = RequestTokenStatus.OK
                        tokenString = RequestToken_Response_Xml.Item(0).SelectNodes("token").Item(0).InnerText

                        ' PF.LoginFlag is raised before the server addresses and package data are
                        ' read, so it stays True even when those reads fail.
                        PF.LoginFlag = True
                        If Not String.IsNullOrEmpty(inRequestTokenXML) Then
                            currentUserID = RequestToken_Response_Xml.Item(0).SelectNodes("userid").Item(0).InnerText
                        End If
                        current.token = tokenString
                        ' inetagString keeps the digits of Now.Ticks after the tenth. Example:
                        ' Ticks 638400000012345678 (18 digits) gives "12345678".
                        inetagString = Now.Ticks.ToString.Substring(10)
                        Dim i As Integer
                        Try
                            Try
                                inRTInfoRelayUrl = "https://" & RequestToken_Response_Xml.Item(0).SelectNodes("inforelay").Item(0).InnerText
                                If PF.HomeCloud_IsHomeCloud Then
                                    If PF.HomeCloud_IsLocalAccess Then
                                        inRTInfoRelayUrl = PF.ReplacePortInUrl(inRTInfoRelayUrl, PF.HomeCloud_Local_SSL_Port)
                                    Else
                                        inRTInfoRelayUrl = PF.ReplacePortInUrl(inRTInfoRelayUrl, PF.HomeCloud_SSL_Port)
                                    End If
                                End If
                            Catch ex As Exception
                            End Try
                            ' With client load balancing the list is cleared and rebuilt from
                            ' every inforelay element, using the same prefix and port rules. Each
                            ' address is both item and key. An exception stops the loop and keeps
                            ' the entries already added.
                            If IsUseClientLoadbalance Then
                                ininfoRelayURL.Clear()
                                If PF.DebugShowAll Then
                                    PF.debugLog2("ServerAPI", "RequestToken_4 ininfoRelayURL count" & RequestToken_Response_Xml.Item(0).SelectNodes("inforelay").Count, PublicFunction.LogLevel.Msg)
                                End If
                                For i = 0 To RequestToken_Response_Xml.Item(0).SelectNodes("inforelay").Count - 1
                                    Dim tempStr As String = "https://" & RequestToken_Response_Xml.Item(0).SelectNodes("inforelay").Item(i).InnerText
                                    If PF.HomeCloud_IsHomeCloud Then
                                        If PF.HomeCloud_IsLocalAccess Then
                                            tempStr = PF.ReplacePortInUrl(tempStr, PF.HomeCloud_Local_SSL_Port)
                                        Else
                                            tempStr = PF.ReplacePortInUrl(tempStr, PF.HomeCloud_SSL_Port)
                                        End If
                                    End If
                                    If PF.DebugShowAll Then
                                        PF.debugLog2("ServerAPI", "RequestToken_4 ininfoRelayURL striru:" & tempStr, PublicFunction.LogLevel.Msg)
                                    End If

                                    ininfoRelayURL.Add(tempStr, tempStr)
                                Next
                            End If
                        Catch ex As Exception
                        End Try
                        Try
                            Try
                                inRTChameleonUrl = "https://" & RequestToken_Response_Xml.Item(0).SelectNodes("chameleondb").Item(0).InnerText
                                If PF.HomeCloud_IsHomeCloud Then
                                    If PF.HomeCloud_IsLocalAccess Then
                                        inRTChameleonUrl = PF.ReplacePortInUrl(inRTChameleonUrl, PF.HomeCloud_Local_SSL_Port)
                                    Else
                                        inRTChameleonUrl = PF.ReplacePortInUrl(inRTChameleonUrl, PF.HomeCloud_SSL_Port)
                                    End If
                                End If
                            Catch ex As Exception
                            End Try
                            ' chameleondb addresses follow the same steps into inRTChameleonUrl
                            ' and, under load balancing, inChameleonURL.
                            If IsUseClientLoadbalance Then
                                inChameleonURL.Clear()
                                If PF.DebugShowAll Then
                                    PF.debugLog2("ServerAPI", "RequestToken_4 inChameleonURL count" & RequestToken_Response_Xml.Item(0).SelectNodes("chameleondb").Count, PublicFunction.LogLevel.Msg)
                                End If
                                For i = 0 To RequestToken_Response_Xml.Item(0).SelectNodes("chameleondb").Count - 1
                                    Dim tempStr As String = "https://" & RequestToken_Response_Xml.Item(0).SelectNodes("chameleondb").Item(i).InnerText
                                    If PF.HomeCloud_IsHomeCloud Then
                                        If PF.HomeCloud_IsLocalAccess Then
                                            tempStr = PF.ReplacePortInUrl(tempStr, PF.HomeCloud_Local_SSL_Port)
                                        Else
                                            tempStr = PF.ReplacePortInUrl(tempStr, PF.HomeCloud_SSL_Port)
                                        End If
                                    End If
                                    If PF.DebugShowAll Then
                                        PF.debugLog2("ServerAPI", "RequestToken_4 chameleon striru:" & tempStr, PublicFunction.LogLevel.Msg)
                                    End If

                                    inChameleonURL.Add(tempStr, tempStr)
                                Next
                            End If
                        Catch ex As Exception
                        End Try
                        ' filerelay and searchserver each give a single address and have no
                        ' load-balanced list.
                        Try
                            inFileRelayURL = "https://" & RequestToken_Response_Xml.Item(0).SelectNodes("filerelay").Item(0).InnerText
                            If PF.HomeCloud_IsHomeCloud Then
                                If PF.HomeCloud_IsLocalAccess Then
                                    InFileRelayURL = PF.ReplacePortInUrl(InFileRelayURL, PF.HomeCloud_Local_SSL_Port)
                                Else
                                    InFileRelayURL = PF.ReplacePortInUrl(InFileRelayURL, PF.HomeCloud_SSL_Port)
                                End If
                            End If
                        Catch ex As Exception
                        End Try
                        Try
                            inSearchServerURL = "https://" & RequestToken_Response_Xml.Item(0).SelectNodes("searchserver").Item(0).InnerText
                            If PF.HomeCloud_IsHomeCloud Then
                                If PF.HomeCloud_IsLocalAccess Then
                                    InSearchServerURL = PF.ReplacePortInUrl(InSearchServerURL, PF.HomeCloud_Local_SSL_Port)
                                Else
                                    InSearchServerURL = PF.ReplacePortInUrl(InSearchServerURL, PF.HomeCloud_SSL_Port)
                                End If
                            End If
                        Catch ex As Exception
                        End Try
                        Try
                            Try
                                inRTWebRelayUrl = "https://" & RequestToken_Response_Xml.Item(0).SelectNodes("webrelay").Item(0).InnerText
                                If PF.HomeCloud_IsHomeCloud Then
                                    If PF.HomeCloud_IsLocalAccess Then
                                        InRTWebRelayUrl = PF.ReplacePortInUrl(InRTWebRelayUrl, PF.HomeCloud_Local_SSL_Port)
                                    Else
                                        InRTWebRelayUrl = PF.ReplacePortInUrl(InRTWebRelayUrl, PF.HomeCloud_SSL_Port)
                                    End If
                                End If
                            Catch ex As Exception
                            End Try
                            ' The webrelay list is rebuilt by the same steps as the other lists,
                            ' without the debug logging.
                            If IsUseClientLoadbalance Then
                                inWebRelayURL.Clear()
                                For i = 0 To RequestToken_Response_Xml.Item(0).SelectNodes("webrelay").Count - 1
                                    Dim tempStr As String = "https://" & RequestToken_Response_Xml.Item(0).SelectNodes("webrelay").Item(i).InnerText
                                    If PF.HomeCloud_IsHomeCloud Then
                                        If PF.HomeCloud_IsLocalAccess Then
                                            tempStr = PF.ReplacePortInUrl(tempStr, PF.HomeCloud_Local_SSL_Port)
                                        Else
                                            tempStr = PF.ReplacePortInUrl(tempStr, PF.HomeCloud_SSL_Port)
                                        End If
                                    End If
                                    inWebRelayURL.Add(tempStr, tempStr)
                                Next
                            End If
                        Catch ex As Exception
                        End Try

                        'set navigate url
                        Try
                            ' A reply without navigate empties PF.PrivateClientNavigate_Url rather
                            ' than keeping the earlier value.
                            PF.PrivateClientNavigate_Url = RequestToken_Response_Xml.Item(0).SelectNodes("navigate").Item(0).InnerText
                        Catch ex As Exception
                            PF.PrivateClientNavigate_Url = ""
                        End Try
                        ' userPInfo collects package fields as ";name:value" pairs in a fixed
                        ' order. Example: id 5 and display "Basic" give ";id:5;display:Basic"
                        ' followed by the rest. The first missing field throws, keeping the pairs
                        ' before it and skipping those after.
                        Try
                            userPInfo = userPInfo & ";id:" & RequestToken_Response_Xml.Item(0).SelectNodes("package").Item(0).SelectNodes("id").Item(0).InnerText
                            userPInfo = userPInfo & ";display:" & RequestToken_Response_Xml.Item(0).SelectNodes("package").Item(0).SelectNodes("display").Item(0).InnerText
                            userPInfo = userPInfo & ";capacity:" & RequestToken_Response_Xml.Item(0).SelectNodes("package").Item(0).SelectNodes("capacity").Item(0).InnerText
                            userPInfo = userPInfo & ";uploadbandwidth:" & RequestToken_Response_Xml.Item(0).SelectNodes("package").Item(0).SelectNodes("uploadbandwidth").Item(0).InnerText
                            userPInfo = userPInfo & ";downloadbandwidth:" & RequestToken_Response_Xml.Item(0).SelectNodes("package").Item(0).SelectNodes("downloadbandwidth").Item(0).InnerText
                            userPInfo = userPInfo & ";upload:" & RequestToken_Response_Xml.Item(0).SelectNodes("package").Item(0).SelectNodes("upload").Item(0).InnerText
                            userPInfo = userPInfo & ";download:" & RequestToken_Response_Xml.Item(0).SelectNodes("package").Item(0).SelectNodes("download").Item(0).InnerText
                            userPInfo = userPInfo & ";concurrentsession:" & RequestToken_Response_Xml.Item(0).SelectNodes("package").Item(0).SelectNodes("concurrentsession").Item(0).InnerText
                            userPInfo = userPInfo & ";maxfilesize:" & RequestToken_Response_Xml.Item(0).SelectNodes("package").Item(0).SelectNodes("maxfilesize").Item(0).InnerText
                            userPInfo = userPInfo & ";sharegroup:" & RequestToken_Response_Xml.Item(0).SelectNodes("package").Item(0).SelectNodes("sharegroup").Item(0).InnerText
                            userPInfo = userPInfo & ";hasencryption:" & RequestToken_Response_Xml.Item(0).SelectNodes("package").Item(0).SelectNodes("hasencryption").Item(0).InnerText
                            userPInfo = userPInfo & ";expire:" & RequestToken_Response_Xml.Item(0).SelectNodes("package").Item(0).SelectNodes("expire").Item(0).InnerText
                        Catch ex As Exception
                            PF.debugLog(PublicFunction.debugType.Log_Error, "Requesttoken Error userPInfo 1:" & ex.Message)
                        End Try
                        ' Package_attrs is replaced only when packageattrs exists; otherwise the
                        ' earlier value is reused. Its third character (index 2, case-insensitive)
                        ' picks the group and the business flag: "b" and "p" set both, "c", "f",
                        ' "m" and "r" set the group with business false, and "t" marks a business
                        ' team account without touching the group. Example: "xxb" gives Business
                        ' and true. A value shorter than three characters throws, which also skips
                        ' the team folder reads.
                        Try
                            Dim TestIsPackageattrsExist As Integer = 0
                            TestIsPackageattrsExist = RequestToken_Response_Xml.Item(0).SelectNodes("package").Item(0).SelectNodes("packageattrs").Count
                            If TestIsPackageattrsExist > 0 Then
                                Try
                                    Package_attrs = RequestToken_Response_Xml.Item(0).SelectNodes("package").Item(0).SelectNodes("packageattrs").Item(0).InnerText
                                Catch ex As Exception
                                End Try
                            End If
                            If Package_attrs.ToLower.Substring(2, 1) = "b" Then
                                Package_UserGroup = Enum_Package_UserGroup.Business
                            ElseIf Package_attrs.ToLower.Substring(2, 1) = "c" Then
                                Package_UserGroup = Enum_Package_UserGroup.Common
                            ElseIf Package_attrs.ToLower.Substring(2, 1) = "f" Then
                                Package_UserGroup = Enum_Package_UserGroup.Free
                            ElseIf Package_attrs.ToLower.Substring(2, 1) = "m" Then
                                Package_UserGroup = Enum_Package_UserGroup.Marketing
                            ElseIf Package_attrs.ToLower.Substring(2, 1) = "r" Then
                                Package_UserGroup = Enum_Package_UserGroup.Prepaid
                            ElseIf Package_attrs.ToLower.Substring(2, 1) = "p" Then
                                Package_UserGroup = Enum_Package_UserGroup.PrivateCloud
                            End If
                            If Package_attrs.ToLower.Substring(2, 1) = "p" Then
                                Package_isBusinessAccount = True
                            ElseIf Package_attrs.ToLower.Substring(2, 1) = "b" Then
                                Package_isBusinessAccount = True
                            ElseIf Package_attrs.ToLower.Substring(2, 1) = "t" Then
                                Package_isBusinessAccount = True
                                ' The team member type is Admin when isadministrator is "1" and
                                ' Member for any other value. When there is no teaminfo or no
                                ' isadministrator it is None.
                                Try
                                    Package_Team_MemberType = Type_TeamMemberType.None
                                    Dim HasTeamInfo As Integer = 0
                                    HasTeamInfo = RequestToken_Response_Xml.Item(0).SelectNodes("teaminfo").Count
                                    If HasTeamInfo > 0 Then
                                        Try
                                            Dim HasAdministratorInfo As Integer = RequestToken_Response_Xml.Item(0).SelectNodes("teaminfo").Item(0).SelectNodes("isadministrator").Count
                                            If HasAdministratorInfo > 0 Then
                                                If RequestToken_Response_Xml.Item(0).SelectNodes("teaminfo").Item(0).SelectNodes("isadministrator").Item(0).InnerText = "1" Then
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
                            Else
                                'not Business Account
                                Package_isBusinessAccount = False
                            End If
                            ' teamfolderid and teamadmin are copied into PF only when present;
                            ' otherwise the earlier PF values remain.
                            Try
                                Dim HasTeamFolderInfo As Integer = 0
                                HasTeamFolderInfo = RequestToken_Response_Xml.Item(0).SelectNodes("teamfolderid").Count
                                If HasTeamFolderInfo > 0 Then
                                    PF.TeamFolder_TeamFolderID = RequestToken_Response_Xml.Item(0).SelectNodes("teamfolderid").Item(0).InnerText
                                End If
                            Catch ex As Exception
                            End Try
                            Try
                                Dim HasTeamAdminInfo As Integer = 0
                                HasTeamAdminInfo = RequestToken_Response_Xml.Item(0).SelectNodes("teamadmin").Count
                                If HasTeamAdminInfo > 0 Then
                                    PF.TeamFolder_TeamFolderUserID = RequestToken_Response_Xml.Item(0).SelectNodes("teamadmin").Item(0).InnerText
                                End If
                            Catch ex As Exception
                            End Try
                        Catch ex As Exception
                        End Try
                        'BRIVERIA_WEBSTORAGE-6534
                        Try
                            ' activateddate comes from accountinfo when that element exists,
                            ' otherwise from directly under the root.
                            Dim HasAccountInfo As Integer = 0
                            HasAccountInfo = RequestToken_Response_Xml.Item(0).SelectNodes("accountinfo").Count
                            If (HasAccountInfo > 0) Then
                                Package_activateddate = RequestToken_Response_Xml.Item(0).SelectNodes("accountinfo").Item(0).SelectNodes("activateddate").Item(0).InnerText
                            Else
                                'fix bug for server api response PACKAGEID is from activateddate not accountinfo/activateddate.
                                Package_activateddate = RequestToken_Response_Xml.Item(0).SelectNodes("activateddate").Item(0).InnerText
                            End If
                        Catch ex As Exception
                        End Try
                        'BRIVERIA_WEBSTORAGE-261
                        Try
                            ' FolderID_TopLeaveID is built from the package display name: display
                            ' "Basic" gives "system.Basic.home". A non-numeric capacity becomes 0.
                            current.Package_Name = RequestToken_Response_Xml.Item(0).SelectNodes("package").Item(0).SelectNodes("display").Item(0).InnerText
                            FolderID_TopLeaveID = "system." & RequestToken_Response_Xml.Item(0).SelectNodes("package").Item(0).SelectNodes("display").Item(0).InnerText & ".home"
                            If IsNumeric(RequestToken_Response_Xml.Item(0).SelectNodes("package").Item(0).SelectNodes("capacity").Item(0).InnerText) Then
                                current.Package_capacity = RequestToken_Response_Xml.Item(0).SelectNodes("package").Item(0).SelectNodes("capacity").Item(0).InnerText
                            Else
                                current.Package_capacity = 0
                            End If
                            current.Package_ExpireDate = RequestToken_Response_Xml.Item(0).SelectNodes("package").Item(0).SelectNodes("expire").Item(0).InnerText
                        Catch ex As Exception
                            PF.debugLog(PublicFunction.debugType.Log_Error, "Requesttoken Error userPInfo 2:" & ex.Message)
                        End Try
                        ' maxbackuppc is read twice, once for userPInfo and once for
                        ' Backup_MaxBackupPC, each under its own Try so one failure does not hide
                        ' the other.
                        Try
                            userPInfo = userPInfo & ";maxbackuppc:" & RequestToken_Response_Xml.Item(0).SelectNodes("package").Item(0).SelectNodes("maxbackuppc").Item(0).InnerText
                        Catch ex As Exception
                            PF.debugLog(PublicFunction.debugType.Log_Error, "Requesttoken Error userPInfo:" & ex.Message)
                        End Try
                        'BRIVERIA_WEBSTORAGE-230
                        Try
                            Backup_MaxBackupPC = RequestToken_Response_Xml.Item(0).SelectNodes("package").Item(0).SelectNodes("maxbackuppc").Item(0).InnerText
                        Catch ex As Exception
                            PF.debugLog(PublicFunction.debugType.Log_Error, "Requesttoken Error Backup_MaxBackupPC:" & ex.Message)
                        End Try
                        ' For home-cloud logins, when Get_Info_From_Obtaintoken returns True,
                        ' DoGetinfo is cleared and the closing API_GetInfo call is skipped.
                        If PF.HomeCloud_IsHomeCloud Then
                            If Get_Info_From_Obtaintoken(RequestToken_Response_Xml) Then
                                PF.debugLog(PublicFunction.debugType.Log_Info, "RequestToken_4 Get_Info_From_Obtaintoken OK!")
                                DoGetinfo = False
                            End If

                        End If
                        ' The token, user ID and checkUID are each passed through
                        ' ObsazaAES_StringEncrypt twice, first with an empty key and then with
                        ' GetPC_ID2, behind the "Encrypt2:" prefix. This is the layout the token
                        ' decoding before posting expects. Only the PF.MD5 value of the first PC
                        ' ID is logged.
                        Dim PCIDstring As String = GetPC_ID()
                        Dim encKey2 As String = GetPC_ID2()
                        PF.debugLog2("ServerAPI", "PID_H:" & PF.MD5(PCIDstring).ToLower, PublicFunction.LogLevel.Msg)

                        Dim nowTokenString As String = ""
                        Dim nowUIDstring As String = ""
                        Dim nowpasswordstring As String = ""
                        Dim hcAccesscode As String = ""
                        Dim hcAreaguiID As String = ""
                        nowTokenString = "Encrypt2:" & PF.ObsazaAES_StringEncrypt(PF.ObsazaAES_StringEncrypt(tokenString, ""), encKey2)
                        nowUIDstring = "Encrypt2:" & PF.ObsazaAES_StringEncrypt(PF.ObsazaAES_StringEncrypt(currentUserID, ""), encKey2)
                        nowpasswordstring = "Encrypt2:" & PF.ObsazaAES_StringEncrypt(PF.ObsazaAES_StringEncrypt(checkUID, ""), encKey2)
                        ' The home-cloud access code and device ID get the same wrapping. The
                        ' device ID is stored only when non-empty, and a failure there is logged
                        ' without stopping the login.
                        If PF.HomeCloud_IsHomeCloud Then
                            hcAccesscode = "Encrypt2:" & PF.ObsazaAES_StringEncrypt(PF.ObsazaAES_StringEncrypt(BriveriaHomeCloudAPI_clientProfile_accesscode, ""), encKey2)
                            PF.HomeCloud_Accesscode = hcAccesscode
                            Try
                                If BriveriaHomeCloudAPI.clientProfile.deviceid.Length > 0 Then
                                    BriveriaHomeCloudAPI_clientProfile_AreaGuid = BriveriaHomeCloudAPI.clientProfile.deviceid
                                    hcAreaguiID = "Encrypt2:" & PF.ObsazaAES_StringEncrypt(PF.ObsazaAES_StringEncrypt(BriveriaHomeCloudAPI_clientProfile_AreaGuid, ""), encKey2)
                                    PF.HomeCloud_AreaGuid = hcAreaguiID
                                End If
                            Catch ex As Exception
                                PF.debugLog(PublicFunction.debugType.Log_Error, "API_RequestToken4_ReTry BriveriaHomeCloudAPI BriveriaHomeCloudAPI_clientProfile_AreaGuid err:" & ex.Message)
                            End Try
                        End If
                        ' When an OpenID URL is set or SAML is shown, PC_OpenId_Status2 is cleared
                        ' and the passed-in reply is saved, wrapped, in PF.OpenID_RequestReturn.
                        If PF.GetPrivateClient_OpenIDUrl.Length > 0 Or PF.GetPrivateClient_ShowSAML Then 'OpenID
                            PC_OpenId_Status2 = False
                            PF.OpenID_RequestReturn = "Encrypt2:" & PF.ObsazaAES_StringEncrypt(PF.ObsazaAES_StringEncrypt(inRequestTokenXML, ""), encKey2)
                        End If
                        ' PF.TempUID keeps the plain user ID, while PF.USERID and
                        ' PF.TempEncryptUID both get the wrapped form. PF.userPassword holds the
                        ' wrapped checkUID, which is not always a password.
                        PF.TempUID = currentUserID
                        PF.TempEncryptUID = nowUIDstring
                        PF.LastToken = nowTokenString
                        PF.userPassword = nowpasswordstring
                        PF.USERID = nowUIDstring
                        If Package_isBusinessAccount Then
                            PF.Business_RegAccountIsBusiness = True
                        Else
                            PF.Business_RegAccountIsBusiness = False
                        End If
                        ' Only home-cloud logins from the panel pass the token to
                        ' PF.HomeCloud_RunRemoteDrive. Under load balancing it also gets
                        ' InfoRelayURL and WebRelayURL; otherwise it gets the single addresses
                        ' read above.
                        If PF.HomeCloud_IsHomeCloud Then
                            If isFromPanel Then
                                If IsUseClientLoadbalance Then
                                    PF.HomeCloud_RunRemoteDrive(currentUserID, checkUID, tokenString, ServiceGatewayURL, InfoRelayURL, WebRelayURL)
                                Else
                                    PF.HomeCloud_RunRemoteDrive(currentUserID, checkUID, tokenString, ServiceGatewayURL, inRTInfoRelayUrl, InRTWebRelayUrl)
                                End If
                            End If
                        End If
                    Else
                        ' On failure tokenString is cleared, which also skips the closing
                        ' API_GetInfo call. PF.LastToken is dropped only if a stored token had
                        ' been sent, and current.status receives the raw status for every failure
                        ' code.
                        PF.LoginFlag = False
                        Try
                            If Not nowUserToken.Trim = "" Then
                                PF.LastToken = ""
                            End If
                        Catch ex As Exception
                        End Try
                        tokenString = ""
                        PF.debugLog_Error(PublicFunction.Log_Error_Type.LoginFail, "RequestToken status -" & tmpstatus)
                        ' Status 2 clears saved login data like the gateway's status-2 branch,
                        ' with the same home-cloud local-server exception. Here NowUserID and
                        ' NowUserPassword are kept and PF.LastToken is cleared as well.
                        If tmpstatus = "2" Then
                            current.RequestToken_Status = RequestTokenStatus.RequestToken_LoginFail
                            If PF.HomeCloud_IsHomeCloud And LocalAccess_CheckIsRightLocalServer And isLocalAccessLogin Then
                                'do nothing,not reset ls password
                            Else
                                If PF.IsPrivateClient Then
                                    If PF.GetPrivateClient_OpenIDUrl.Length > 0 Or (PF.GetPrivateClient_ShowSAML And Not String.IsNullOrEmpty(PF.OpenID_RequestReturn)) Then
                                        PF.USERID = ""
                                        PF.OpenID_RequestReturn = ""
                                        PF.TempUID = ""
                                        PF.TempEncryptUID = ""
                                        PF.LastToken = ""
                                        PF.userPassword = ""
                                    End If
                                Else
                                    If Not PF.OpenID2_UserLoginOpenId Then
                                        PF.RegkeyServiceGatewayURL = ""
                                    End If
                                    PF.PrivateClientUserInputSG_Url = ""
                                End If
                                PF.userPassword = ""
                                If PF.HomeCloud_IsHomeCloud Then
                                    PF.HomeCloud_Accesscode = ""
                                End If
                                PF.LastToken = ""
                            End If
                        Else
                            ' Statuses 22 and 20 both clear the password and token, raise a PF
                            ' flag and make the same PF call. For non-private clients, 22 keeps
                            ' the saved gateway URL during an OpenID2 login, whereas 20 clears it
                            ' in every case.
                            If tmpstatus = "22" Then
                                current.RequestToken_Status = RequestTokenStatus.PasswordNeedReset
                                If Not PF.IsPrivateClient Then
                                    If Not PF.OpenID2_UserLoginOpenId Then
                                        PF.RegkeyServiceGatewayURL = ""
                                    End If
                                    PF.PrivateClientUserInputSG_Url = ""
                                End If
                                PF.userPassword = ""
                                PF.LastToken = ""
                                PF.PC_Need_Reset_Password = True
                                PF.KillRunningAWSservice()
                            ElseIf tmpstatus = "20" Then
                                current.RequestToken_Status = RequestTokenStatus.PasswordTimeout
                                If Not PF.IsPrivateClient Then
                                    PF.RegkeyServiceGatewayURL = ""
                                    PF.PrivateClientUserInputSG_Url = ""
                                End If
                                PF.userPassword = ""
                                PF.LastToken = ""
                                PF.PC_Password_Timeout = True
                                PF.KillRunningAWSservice()
                            ElseIf tmpstatus = "252" Then
                                ' Statuses 252, 504 and 505 only set their result and clear
                                ' PF.LastToken.
                                current.RequestToken_Status = RequestTokenStatus.WaitCheckEmail
                                PF.LastToken = ""
                            ElseIf tmpstatus = "504" Then
                                current.RequestToken_Status = RequestTokenStatus.Need_OTP
                                PF.LastToken = ""
                            ElseIf tmpstatus = "505" Then
                                current.RequestToken_Status = RequestTokenStatus.RequestToken_OTPLock
                                PF.LastToken = ""
                            ElseIf tmpstatus = "508" Then
                                ' Status 508 asks for a captcha, whose URL comes from
                                ' auxpasswordurl, or from captchaURL when that is empty. Without a
                                ' validateid the raw URL is returned with Need_Captcha. With one,
                                ' the URL is URL-decoded and the validateid appended after "&"
                                ' when "?" appears past position 0, else after "?". Example:
                                ' "p%3Fa%3D1" with validateid V becomes "p?a=1&validateid=V".
                                Dim captchaValidateId As String = ""
                                Dim auxpasswordurl As String = ""
                                Try
                                    captchaValidateId = RequestToken_Response_Xml.Item(0).SelectNodes("validateid").Item(0).InnerText
                                Catch ex As Exception
                                End Try
                                Try
                                    auxpasswordurl = RequestToken_Response_Xml.Item(0).SelectNodes("auxpasswordurl").Item(0).InnerText
                                Catch ex As Exception
                                End Try
                                If String.IsNullOrEmpty(auxpasswordurl) Then
                                    Try
                                        auxpasswordurl = RequestToken_Response_Xml.Item(0).SelectNodes("captchaURL").Item(0).InnerText
                                    Catch ex As Exception
                                    End Try
                                End If
                                current.Captcha_Url = auxpasswordurl
                                If String.IsNullOrEmpty(captchaValidateId) Then
                                    current.RequestToken_Status = RequestTokenStatus.Need_Captcha
                                    PF.LastToken = ""
                                Else
                                    current.RequestToken_Status = RequestTokenStatus.Need_Captcha_Before
                                    current.Captcha_Url = System.Web.HttpUtility.UrlDecode(auxpasswordurl)
                                    If current.Captcha_Url.IndexOf("?") > 0 Then
                                        current.Captcha_Url = current.Captcha_Url & "&validateid=" & captchaValidateId
                                    Else
                                        current.Captcha_Url = current.Captcha_Url & "?validateid=" & captchaValidateId
                                    End If
                                    current.validateid = captchaValidateId
                                    PF.LastToken = ""
                                End If
                            Else
                                ' Private clients map each listed code to its own status; "7"
                                ' shares PrivateStatus1525 and "1526" shares PrivateStatus152e. An
                                ' unlisted code leaves RequestToken_Status at None, while
                                ' non-private clients get RequestToken_Fail for any code not
                                ' handled above.
                                If PF.IsPrivateClient Then
                                    'PrivateClient
                                    If tmpstatus = "7" Then
                                        current.RequestToken_Status = RequestTokenStatus.PrivateStatus1525 'Failed(temporary)
                                    ElseIf tmpstatus = "411" Then
                                        current.RequestToken_Status = RequestTokenStatus.PrivateStatus411
                                    ElseIf tmpstatus = "412" Then
                                        current.RequestToken_Status = RequestTokenStatus.PrivateStatus412
                                    ElseIf tmpstatus = "1525" Then
                                        current.RequestToken_Status = RequestTokenStatus.PrivateStatus1525 'Failed(temporary)
                                    ElseIf tmpstatus = "152e" Then
                                        current.RequestToken_Status = RequestTokenStatus.PrivateStatus152e
                                    ElseIf tmpstatus = "1526" Then
                                        current.RequestToken_Status = RequestTokenStatus.PrivateStatus152e
                                    ElseIf tmpstatus = "1530" Then
                                        current.RequestToken_Status = RequestTokenStatus.PrivateStatus1530
                                    ElseIf tmpstatus = "1531" Then
                                        current.RequestToken_Status = RequestTokenStatus.PrivateStatus1531
                                    ElseIf tmpstatus = "1532" Then
                                        current.RequestToken_Status = RequestTokenStatus.PrivateStatus1532
                                    ElseIf tmpstatus = "1533" Then
                                        ' Status 1533 clears every credential and exits the
                                        ' application unless the user started this login.
                                        PF.userPassword = ""
                                        NowUserID = ""
                                        NowUserPassword = ""
                                        PF.LastToken = ""
                                        current.RequestToken_Status = RequestTokenStatus.PrivateStatus1533
                                        If Not UserOPLogin Then
                                            Application.Exit()
                                        End If
                                    ElseIf tmpstatus = "1701" Then
                                        current.RequestToken_Status = RequestTokenStatus.PrivateStatus1701 'Failed(temporary)
                                    ElseIf tmpstatus = "1773" Then
                                        current.RequestToken_Status = RequestTokenStatus.PrivateStatus1773 'Max backup disk reached
                                    ElseIf tmpstatus = "1775" Then
                                        current.RequestToken_Status = RequestTokenStatus.PrivateStatus1775 'Invalid backup name
                                    ElseIf tmpstatus = "4901" Then
                                        current.RequestToken_Status = RequestTokenStatus.PrivateStatus4901 'Failed
                                    ElseIf tmpstatus = "4902" Then
                                        current.RequestToken_Status = RequestTokenStatus.PrivateStatus4902 'not authorized
                                    ElseIf tmpstatus = "9999" Then
                                        current.RequestToken_Status = RequestTokenStatus.PrivateStatus9999 'failed connecting
                                    ElseIf tmpstatus = "290" Then
                                        current.RequestToken_Status = RequestTokenStatus.PrivateStatus290 'not accept EULA
                                    ElseIf tmpstatus = "501" Then
                                        current.RequestToken_Status = RequestTokenStatus.PrivateStatus501 'Incorrect Authcode
                                    End If
                                Else
                                    current.RequestToken_Status = RequestTokenStatus.RequestToken_Fail
                                End If
                            End If
                        End If
                        current.status = tmpstatus
                    End If

                Catch objException As Exception
                    current.RequestToken_Status = RequestTokenStatus.RequestToken_Error
                    PF.debugLog2("ServerAPI", "RequestToken_4 6: " & objException.Message, PublicFunction.LogLevel.isError)
                End Try
            End If
        Else
            ' Reached when posting produced no reply text and no reply was passed in.
            current.RequestToken_Status = RequestTokenStatus.RequestToken_Error
        End If
        RequestToken_Response_Xml = Nothing
        doc = Nothing

        ' Runs whenever tokenString is non-empty. tokenString is a field and is cleared only on
        ' the failure-status branch, so after an exception or a RequestToken_Error it may still
        ' hold an earlier token and this block still runs. Early returns skip it.
        If Not tokenString = "" Then
            LastAAAReturn = request_LastAAAReturn
            If DoGetinfo Then
                API_GetInfo()
            End If
        End If

        Return current
    End Function

End Class
