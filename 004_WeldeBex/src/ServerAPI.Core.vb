Imports System.Xml

''' <summary>
''' The core of ServerAPI: how an instance is made (GetServerAPI), the state every API_* call
''' shares (user, token, gateway and relay URLs), the transport (postData over PostData) and
''' the return types of the calls in the other ServerAPI files.
''' </summary>
Partial Public Class ServerAPI

#Region "Return types"

    Public Enum FItemType
        File
        Folder
        unknown
        FolderOnly
    End Enum

    Public Enum Type_TeamMemberType
        None = 0
        Member = 1
        Admin
        Collaborator
    End Enum

    Public Enum Enum_Package_UserGroup
        Common
        Business
        Free
        Marketing
        Prepaid
        PrivateCloud
    End Enum

    Public Enum Type_gender
        None
        M
        F
    End Enum

    Public Enum RestMember_authType_Type
        Webstorage
        normal_authType
        openid_openId_authType
    End Enum

    Public Enum RestMember_Idp_Type
        None
        google
        facebook
        WechatOpen
        GoogleOpen
    End Enum

    Public Enum Message_Query_OrderBy
        CreatedTime
    End Enum

    Public Enum API_Message_queryList_OrderBy
        CreatedTime
    End Enum

    Public Delegate Sub NeedConfigProxyEventHandler()

    Public Structure postDataReturn
        Public Return_XML As String
        Public Return_JSON As String
    End Structure

    Public Structure RequestServicegateway_Return
        Public Status As String
        Public ServiceGateway As String
    End Structure

    Public Structure API_GetRefreshTicket_Return
        Public status As String
        Public errorMsg As String
        Public refreshticket As String
        Public timetoliveindays As String
    End Structure

    Public Structure GetUserStateReturn
        Public state As String
        Public serviceid As String
        Public userstate As String
        Public extensionstarttime As String
        Public extensionendtime As String
    End Structure

    Public Structure SumFolderSizeReturn
        Public status As String
        Public filecount As Long
        Public foldercount As Long
        Public size As Long
    End Structure

    Public Structure AclReturn
        Public UserID As String
        Public EntryID As String
        Public isFolder As Boolean
        Public RawEntryName As String
        Public IsPasswordAccess As Boolean
        Public NonMemberPrivilege As String
        Public Privilege As String
        Public RootFolderID As String
        Public IsBulletin As Integer
        Public MarkID As String
        Public EntryNameOrAlias As String
        Public Quota As Long
        Public QuotaUsed As Long
        Public FileSizeLimit As Long
        Public Surrogates As ArrayList
        Public ExtPositive As ArrayList
        Public ExtNegative As ArrayList
        Public projectexpiredtimea As Date
        Public entitymode_contributor As Boolean
        Public entitymode_teamMember As Boolean
    End Structure

    Public Structure ListACLsReturn
        Public state As String
        Public AclLists_Count As Integer
        Public AclLists As List(Of AclReturn)
        Public ChangeSeqSetting As String
    End Structure

    Public Structure IsSelfactivatable_Return
        Public ReturnState As String
        Public packagename As String
        Public capacity As Long
        Public duration As Long
    End Structure

    Public Structure SelfActivation_Return
        Public ReturnState As Integer
        Public Userid As String
        Public UserPwd As String
    End Structure

    Public Structure GetCountryInfoList_Return
        Public status As String
        Public ErrMessage As String
        Public ListOfCountry As SortedList
    End Structure

    Public Structure NewRegister_Provison
        Public IgnoreHardwareData As Boolean
        Public clienttype As String
        Public clientversion As String
        Public manufacturer As String
        Public productname As String
        Public machineid As String
        Public uuid As String
        Public mac As String
    End Structure

    Public Structure NewRegister_UserInfo
        Public gender As Type_gender
        Public careercode As String
        Public isnewssubscribed As Boolean
        Public isEdmforBriveria As Boolean
        Public firstname As String
        Public lastname As String
        Public address As String
        Public zipcode As String
        Public country As String
        Public incomelevel As String
        Public educationlevel As Integer
        Public birthday As String
    End Structure

    Public Structure NewRegister_Return
        Public stratus As String
        Public Url_Registration As String
        Public Url_Rejection As String
    End Structure

    Public Structure API_Message_ListItemInfo
        Public key As String
        Public entryId As String
        Public fname As String
        Public owner As String
        Public rootFolder As String
        Public isFolder As Boolean
        Public read As Boolean
        Public type As Integer
        ''' <summary>How many of the eight fields the reply has filled.</summary>
        Public value_get As Integer
    End Structure

    Public Structure API_Message_queryList_Return
        Public ItemList As List(Of API_Message_ListItemInfo)
        Public keyList As ArrayList
        Public Count As Integer
        Public Count_unRead As Integer
        Public ConcurrencyIndices As Integer
        Public LastEvaluatedEntryNumber As Integer
    End Structure

    Public Structure API_Message_CommentItemInfo
        Public author As String
        Public datetime As String
        Public msg As String
    End Structure

    Public Structure API_Message_EntryComment_Return
        Public ItemList As List(Of API_Message_CommentItemInfo)
        Public Count As Integer
        Public ConcurrencyIndices As Integer
        Public LastEvaluatedEntryNumber As Integer
    End Structure

    Public Structure PropfindReturn
        Public status As String
        Public FID As String
        Public FType As FItemType
        Public isencrypted As Boolean
        Public CreationTime As String
        Public LastAccessTime As String
        Public LastWriteTime As String
        Public FSize As Long
    End Structure

    Public Structure GetEntryPathReturn
        Public status As String
        Public ancestorid As String
        Public ancestorname As String
    End Structure

    Public Structure GetEntryInfoReturn
        Public status As String
        Public FType As FItemType
        Public Display As String
        Public PID As String
        Public IsBackup As Boolean
        Public isinfected As Boolean
        Public IsHidden As Boolean
        Public CreationTime As String
        Public LastAccessTime As String
        Public LastWriteTime As String
        Public mimetype As String
        Public FSize As Long
    End Structure

    ''' <summary>State handed to the asynchronous UDP receive of the home-cloud discovery.</summary>
    Public Class UdpState
        Public c As System.Net.Sockets.UdpClient
        Public e As System.Net.EndPoint
        Public remote As System.Net.EndPoint

        Public Sub New(ByVal c As System.Net.Sockets.UdpClient, ByVal e As System.Net.EndPoint)
            Me.c = c
            Me.e = e
        End Sub
    End Class

#End Region

End Class

Partial Public Class ServerAPI

#Region "Instance and shared state"

    ''' <summary>Value that CheckTokenByReturnStatus treats as "nothing sent yet".</summary>
    Private Const FirstTryMark As String = "FirstTry"

    Private inetagString As String = ""
    Private inRTInfoRelayUrl As String = ""
    Private inRTChameleonUrl As String = ""
    Private InRTWebRelayUrl As String = ""
    Private InFileRelayURL As String = ""
    Private InSearchServerURL As String = ""
    ' Every relay host of the last token reply, used when IsUseClientLoadbalance is set.
    Private ininfoRelayURL As New SortedList
    Private inChameleonURL As New SortedList
    Private inWebRelayURL As New SortedList
    Private ReadOnly RelayPick As New Random
    Private ReadOnly TokenLock As New Object
    Private RenewingToken As Boolean = False
    Private NetCheck As New AsusNatThread

    Public ServiceGatewayURL As String = ""
    Public NowUserPassword As String = ""
    Public isFromPanel As Boolean = False
    Public RequestTokenServerError As Boolean = False
    ''' <summary>The reply of the last successful token request, as XML text.</summary>
    Public LastAAAReturn As String = ""
    Public Backup_MaxBackupPC As String = ""
    Private RegkeySG_LoginValidator As String = ""
    Private PC_OpenId_Status2 As Boolean = False
    Private LocalAccess_CheckIsRightLocalServer As Boolean = False

    Private Sub New(ByVal inPF As PublicFunction)
        PF = inPF
        ConnToServerReTryMaxTime = 3
        FirstTryString = FirstTryMark
        inNowUID = ""
        inWebURL = ""
    End Sub

    ''' <summary>
    ''' A ServerAPI that works through the given PublicFunction. Every caller passes False and "";
    ''' nothing in the code tells what other values would ask for, so they change nothing.
    ''' </summary>
    Public Shared Function GetServerAPI(ByVal inPF As PublicFunction, ByVal inFlag As Boolean, ByVal inText As String) As ServerAPI
        Return New ServerAPI(inPF)
    End Function

    Public Shared Function GetServerAPI(ByVal inPF As PublicFunction, ByVal inText As String) As ServerAPI
        Return New ServerAPI(inPF)
    End Function

    ''' <summary>The signed-in user; the message-centre schema names are built from it.</summary>
    Public Property NowUserID As String
        Get
            Return If(inNowUID, "")
        End Get
        Set(value As String)
            inNowUID = value
        End Set
    End Property

    ''' <summary>The scrip echoed in every relay request; each reply may hand a new one.</summary>
    Public Property etagString As String
        Get
            Return inetagString
        End Get
        Set(value As String)
            inetagString = value
        End Set
    End Property

    Private Function PickRelay(ByVal all As SortedList, ByVal one As String) As String
        If IsUseClientLoadbalance AndAlso all.Count > 0 Then
            Return CStr(all.GetByIndex(RelayPick.Next(all.Count)))
        End If
        Return If(one, "")
    End Function

    Public ReadOnly Property InfoRelayURL As String
        Get
            Return PickRelay(ininfoRelayURL, inRTInfoRelayUrl)
        End Get
    End Property

    Public ReadOnly Property ChameleonURL As String
        Get
            Return PickRelay(inChameleonURL, inRTChameleonUrl)
        End Get
    End Property

    Public ReadOnly Property WebRelayURL As String
        Get
            Return PickRelay(inWebRelayURL, InRTWebRelayUrl)
        End Get
    End Property

#End Region

#Region "Token"

    ''' <summary>
    ''' The current token. When there is none, one is requested with the stored credentials;
    ''' a caller waits at most WaitSecond seconds for a request another thread has running.
    ''' </summary>
    Public Function Token(Optional ByVal WaitSecond As Integer = 10) As String
        If String.IsNullOrEmpty(tokenString) Then
            If Threading.Monitor.TryEnter(TokenLock, WaitSecond * 1000) Then
                Try
                    If String.IsNullOrEmpty(tokenString) Then API_RequestToken4()
                Finally
                    Threading.Monitor.Exit(TokenLock)
                End Try
            End If
        End If
        Return If(tokenString, "")
    End Function

    Public Function IsConnected() As Boolean
        Return Not String.IsNullOrEmpty(tokenString)
    End Function

    ''' <summary>
    ''' Decides whether a call is (re)sent after a reply with this status: True for the first
    ''' try and for no reply at all; for "2" (token not valid) and "20" (token and user do not
    ''' match) the token is dropped and requested again, and True means a new one was granted.
    ''' Every other status is final.
    ''' </summary>
    Public Function CheckTokenByReturnStatus(ByVal status As String, ByVal FirstTry As String) As Boolean
        Select Case status
            Case FirstTry, ""
                Return True
            Case "2", "20"
                ' A call made while renewing (the token request reads the account at its end)
                ' does not start another renewal.
                If RenewingToken Then Return False
                RenewingToken = True
                Try
                    tokenString = ""
                    Return API_RequestToken4().status = "0"
                Finally
                    RenewingToken = False
                End Try
            Case Else
                Return False
        End Select
    End Function

    ''' <summary>The XML of a token reply (SAML / OpenID) handed in, or a user's login.</summary>
    Public Function API_RequestToken4(ByVal inRequestTokenXML As String, ByVal UserOPLogin As Boolean) As RequestToken_Return
        Return API_RequestToken4("", "", "", inRequestTokenXML, UserOPLogin)
    End Function

    ''' <summary>
    ''' A token for the stored user; with UseRefreshTicket it is asked for with the refresh
    ''' ticket that the last OpenID login stored (encrypted with this PC's key).
    ''' </summary>
    Public Function API_RequestToken4(ByVal UseRefreshTicket As Boolean) As RequestToken_Return
        If UseRefreshTicket Then
            Dim ticket As String = PF.ObsazaAES_StringDecrypt(PF.ObsazaAES_StringDecrypt(PF.OpenID2_RequestReflashToekn.Replace("Encrypt2:", ""), PF.GetPC_ID2), "")
            If Not String.IsNullOrEmpty(ticket) Then Return API_RequestToken4(ticket)
        End If
        Return API_RequestToken4()
    End Function

    ''' <summary>
    ''' Asks the service portal which service gateway serves the user, and uses it from now on.
    ''' Status is the portal's status; "" when no reply could be read.
    ''' </summary>
    Public Function API_servicegateway() As RequestServicegateway_Return
        Dim ret As New RequestServicegateway_Return With {.Status = "", .ServiceGateway = ""}
        Try
            Dim doc As New XmlDocument
            doc.XmlResolver = Nothing
            Dim root As XmlElement = doc.CreateElement("requestservicegateway")
            doc.AppendChild(root)
            AddNode(root, "userid", NowUserID)
            AddNode(root, "hashpwd", NowUserPassword)
            AddNode(root, "language", PF.LanguageSetForServer)
            AddNode(root, "service", "1")
            AddNode(root, "time", Now.Ticks.ToString)
            Dim reply As String = postData(PF.servicePortalURL & "/member/requestservicegateway/", doc.OuterXml, 10, "", True, "", Nothing).Return_XML
            Dim rdoc As New XmlDocument
            rdoc.XmlResolver = Nothing
            rdoc.LoadXml(reply)
            Dim node As XmlNode = rdoc.SelectSingleNode("requestservicegateway")
            ret.Status = node.SelectSingleNode("status").InnerText
            If ret.Status = "0" Then
                ret.ServiceGateway = node.SelectSingleNode("servicegateway").InnerText
                If Not ret.ServiceGateway.ToLower.StartsWith("http") Then ret.ServiceGateway = "https://" & ret.ServiceGateway
                ServiceGatewayURL = ret.ServiceGateway
            End If
        Catch ex As Exception
            PF.debugLog2("ServerAPI", "API_servicegateway:" & ex.Message, PublicFunction.LogLevel.isError)
        End Try
        Return ret
    End Function

#End Region

#Region "Transport"

    ''' <summary>
    ''' Sends one request through PostData: body posted (GET when empty), timeout in seconds,
    ''' HTTPS or the encrypted plain-HTTP mode, an Authorization value when given, and JSON mode
    ''' with the X-Omni headers when a header table is given. Return_XML is the reply (or the
    ''' reply status as XML in JSON mode), Return_JSON the JSON body.
    ''' </summary>
    Private Function postData(ByVal url As String, ByVal body As String, ByVal TimeOutSec As Integer, ByVal PercentMode As String, ByVal UseHttps As Boolean, ByVal addAuthorize As String, ByVal JSON_Header As Hashtable) As postDataReturn
        Dim pd As New PostData(PF, url & ";" & body, PF.UseAESPostdata, PF.APIVersion, PF.ClientVersion, "0", PF.SID, PF.ProductKey, GetSKU(), TimeOutSec, Not String.IsNullOrEmpty(PercentMode), addAuthorize)
        pd.UseHttpsConn = UseHttps
        If JSON_Header IsNot Nothing Then
            pd.isJSON = True
            pd.JSON_Header_Data = JSON_Header
        End If
        pd.InitPF()
        pd.ResponseReceived()
        Return New postDataReturn With {.Return_XML = If(pd.rstr, ""), .Return_JSON = If(pd.rstr_JSON, "")}
    End Function

    ''' <summary>
    ''' Posts a JSON body straight to a public service (no cookie or x-asc headers) and returns
    ''' "status: " and the HTTP status code, a line break and the body; "" when nothing came back.
    ''' </summary>
    Private Function postData_PublicConn(ByVal url As String, ByVal body As String, ByVal TimeOutSec As Integer, ByVal addAuthorize As String, ByVal UseHttps As Boolean) As String
        Try
            If UseHttps AndAlso url.ToLower.StartsWith("http://") Then url = "https://" & url.Substring(7)
            Dim req As Net.HttpWebRequest = CType(Net.WebRequest.Create(url), Net.HttpWebRequest)
            req.Method = "POST"
            req.Timeout = TimeOutSec * 1000
            req.ContentType = "application/json"
            If Not String.IsNullOrEmpty(addAuthorize) Then req.Headers.Add("Authorization", addAuthorize)
            Dim bytes() As Byte = System.Text.Encoding.UTF8.GetBytes(body)
            Using s As IO.Stream = req.GetRequestStream()
                s.Write(bytes, 0, bytes.Length)
            End Using
            Dim res As Net.HttpWebResponse
            Try
                res = CType(req.GetResponse(), Net.HttpWebResponse)
            Catch ex As Net.WebException When ex.Response IsNot Nothing
                res = CType(ex.Response, Net.HttpWebResponse)
            End Try
            Using res
                Using r As New IO.StreamReader(res.GetResponseStream(), System.Text.Encoding.UTF8)
                    Return "status: " & CInt(res.StatusCode) & vbCrLf & r.ReadToEnd()
                End Using
            End Using
        Catch ex As Exception
            PF.debugLog2("ServerAPI", "postData_PublicConn:" & ex.Message, PublicFunction.LogLevel.isError)
            Return ""
        End Try
    End Function

    ''' <summary>
    ''' Whether the target (else the gateway, else the portal) answers; the check of
    ''' AsusNatThread, made with this instance's gateway and home-cloud link.
    ''' </summary>
    Public Function CheckNet(ByVal CheckUri As String, ByVal IsLocalAccess As Boolean) As Boolean
        NetCheck.PF = PF
        NetCheck.AsusHomeCloudAPI = BriveriaHomeCloudAPI
        NetCheck.ServiceGatewayURL = ServiceGatewayURL
        Return NetCheck.CheckNet(If(CheckUri, ""), IsLocalAccess)
    End Function

    Private Shared Sub AddNode(ByVal parent As XmlElement, ByVal name As String, ByVal value As String)
        Dim n As XmlElement = parent.OwnerDocument.CreateElement(name)
        n.InnerText = value
        parent.AppendChild(n)
    End Sub

    ''' <summary>
    ''' One relay call of the usual shape: root element with token, scrip and userid, then the
    ''' given elements; the reply root of the same name is returned, or Nothing. The scrip of the
    ''' reply is kept, and a rejected token is renewed and the call sent again.
    ''' </summary>
    Private Function PostRelayXML(ByVal url As String, ByVal rootName As String, ByVal ParamArray elements() As String) As XmlNode
        Dim status As String = FirstTryMark
        Dim result As XmlNode = Nothing
        For n As Integer = 1 To ConnToServerReTryMaxTime
            If Not CheckTokenByReturnStatus(status, FirstTryMark) Then Exit For
            status = ""
            result = Nothing
            Try
                Dim doc As New XmlDocument
                doc.XmlResolver = Nothing
                Dim root As XmlElement = doc.CreateElement(rootName)
                doc.AppendChild(root)
                AddNode(root, "token", tokenString)
                AddNode(root, "scrip", etagString)
                AddNode(root, "userid", NowUserID)
                For i As Integer = 0 To elements.Length - 2 Step 2
                    AddNode(root, elements(i), elements(i + 1))
                Next
                Dim rdoc As New XmlDocument
                rdoc.XmlResolver = Nothing
                rdoc.LoadXml(postData(url, doc.OuterXml, 10, "", True, "", Nothing).Return_XML)
                result = rdoc.SelectSingleNode(rootName)
                status = result.SelectSingleNode("status").InnerText
                If result.SelectSingleNode("scrip") IsNot Nothing Then etagString = result.SelectSingleNode("scrip").InnerText
            Catch ex As Exception
                PF.debugLog2("ServerAPI", rootName & ":" & ex.Message, PublicFunction.LogLevel.isError)
            End Try
        Next
        Return result
    End Function

#End Region

#Region "Request builders"

    Private Function API_GetSharedFolderList_XML() As String
        Dim doc As New XmlDocument
        doc.XmlResolver = Nothing
        Dim root As XmlElement = doc.CreateElement("getsharedfolderlist")
        doc.AppendChild(root)
        AddNode(root, "token", tokenString)
        AddNode(root, "scrip", etagString)
        AddNode(root, "userid", NowUserID)
        Return doc.OuterXml
    End Function

    ''' <summary>The create request; the name travels as Base64 of its UTF-8 bytes.</summary>
    Private Function API_createFolder_XML(ByVal FolderParentID As String, ByVal FolderName As String, ByVal isencrypted As Boolean, ByVal FolderDateInfo As String, ByVal issharing As Boolean) As String
        Dim doc As New XmlDocument
        doc.XmlResolver = Nothing
        Dim root As XmlElement = doc.CreateElement("create")
        doc.AppendChild(root)
        AddNode(root, "token", tokenString)
        AddNode(root, "scrip", etagString)
        AddNode(root, "userid", NowUserID)
        AddNode(root, "parent", FolderParentID)
        AddNode(root, "isencrypted", If(isencrypted, "1", "0"))
        AddNode(root, "display", Convert.ToBase64String(System.Text.Encoding.UTF8.GetBytes(FolderName)))
        Dim attribute As XmlElement = doc.CreateElement("attribute")
        attribute.InnerXml = If(FolderDateInfo, "")
        root.AppendChild(attribute)
        AddNode(root, "issharing", If(issharing, "1", "0"))
        Return doc.OuterXml
    End Function

    ''' <summary>The ChameleonDB.UpdateEntry body that marks an entry read or unread.</summary>
    Private Function getUpdateEntryStringAsJSon(ByVal SchemaName As String, ByVal schema As String, ByVal EntryKey As String, ByVal parentId As String, ByVal read As Boolean, ByVal lastEvaluatedEntryNumber As Integer) As String
        getUpdateEntryStringAsJSon = ""
        Try
            Dim sb As New System.Text.StringBuilder
            Using writer As New Newtonsoft.Json.JsonTextWriter(New IO.StringWriter(sb))
                writer.WriteStartObject()
                writer.WritePropertyName("SchemaName") : writer.WriteValue(SchemaName)
                writer.WritePropertyName("AliasSchemaName") : writer.WriteValue(schema)
                writer.WritePropertyName("EntryKey") : writer.WriteValue(EntryKey)
                writer.WritePropertyName("ParentId") : writer.WriteValue(parentId)
                writer.WritePropertyName("Entry")
                writer.WriteStartObject()
                writer.WritePropertyName("read") : writer.WriteValue(read)
                writer.WriteEndObject()
                writer.WritePropertyName("LastEvaluatedEntryNumber") : writer.WriteValue(lastEvaluatedEntryNumber)
                writer.WriteEndObject()
            End Using
            getUpdateEntryStringAsJSon = sb.ToString
        Catch ex As Exception
        End Try
    End Function

    ''' <summary>A name the server does not take: one of \ / : * ? " &lt; &gt; |, or "." / "..".</summary>
    Private Function IsNameIllegal(ByVal name As String) As Boolean
        Return name.IndexOfAny("\/:*?""<>|".ToCharArray) >= 0 OrElse name.Trim = "." OrElse name.Trim = ".."
    End Function

#End Region

End Class

Partial Public Class ServerAPI

#Region "Folders shared with the user"

    Public Structure Collaboration_Item
        Public entryid As String
        Public rawentryname As String
        Public userid As String
        Public isPasswordNeeded As Boolean
    End Structure

    Public Structure listsharingfromothers_Return
        Public ReturnState As String
        Public Collaboration() As Collaboration_Item
    End Structure

    ''' <summary>
    ''' The collaboration folders other users share with this user: one &lt;entry&gt; each with
    ''' entryid, rawentryname, userid and ispasswordneeded ("1" = needs a password).
    ''' </summary>
    Public Function API_listsharingfromothers() As listsharingfromothers_Return
        Dim ret As New listsharingfromothers_Return With {.ReturnState = "", .Collaboration = New Collaboration_Item() {}}
        If Token(10) = "" Then Return ret
        Dim reply As XmlNode = PostRelayXML(InfoRelayURL & "/folder/listsharingfromothers/", "listsharingfromothers")
        If reply Is Nothing Then Return ret
        Try
            ret.ReturnState = reply.SelectSingleNode("status").InnerText
            Dim items As New List(Of Collaboration_Item)
            For Each e As XmlNode In reply.SelectNodes("entry")
                items.Add(New Collaboration_Item With {
                    .entryid = e.SelectSingleNode("entryid").InnerText,
                    .rawentryname = e.SelectSingleNode("rawentryname").InnerText,
                    .userid = e.SelectSingleNode("userid").InnerText,
                    .isPasswordNeeded = e.SelectSingleNode("ispasswordneeded").InnerText = "1"})
            Next
            ret.Collaboration = items.ToArray
        Catch ex As Exception
            PF.debugLog2("ServerAPI", "API_listsharingfromothers:" & ex.Message, PublicFunction.LogLevel.isError)
        End Try
        Return ret
    End Function

    ''' <summary>Stops taking part in a folder another user shares; returns the server's status.</summary>
    Public Function API_rejectsharing(ByVal entryid As String) As String
        If Token(10) = "" Then Return ""
        Dim reply As XmlNode = PostRelayXML(InfoRelayURL & "/folder/rejectsharing/", "rejectsharing", "entryid", entryid)
        If reply Is Nothing OrElse reply.SelectSingleNode("status") Is Nothing Then Return ""
        Return reply.SelectSingleNode("status").InnerText
    End Function

    ''' <summary>
    ''' Lists a folder: FileNodes gets its &lt;file&gt; and FolderNodes its &lt;folder&gt;
    ''' elements. True only when the server answers "0".
    ''' </summary>
    Public Function API_BrowseFolder(ByVal FolderID As String, ByRef FileNodes As XmlNodeList, ByRef FolderNodes As XmlNodeList) As Boolean
        If Token(10) = "" Then Return False
        Dim reply As XmlNode = PostRelayXML(InfoRelayURL & "/inforelay/browsefolder/", "browse", "folderid", FolderID, "language", PF.LanguageSetForServer)
        If reply Is Nothing OrElse reply.SelectSingleNode("status") Is Nothing OrElse reply.SelectSingleNode("status").InnerText <> "0" Then Return False
        FileNodes = reply.SelectNodes("file")
        FolderNodes = reply.SelectNodes("folder")
        Return True
    End Function

#End Region

End Class

Partial Public Class ServerAPI

#Region "Usage events"

    ''' <summary>
    ''' The usage events the client reports through SAPI. Those that PublicFunction reports
    ''' carry its value; the others have none there.
    ''' </summary>
    Public Enum GA_EventAction
        ClickLogIn = PublicFunction.GA_EventAction.Login_UserOP
        LogInFail = PublicFunction.GA_EventAction.Login_Fail_UserOP
        Logout = PublicFunction.GA_EventAction.LogOut_UserOP
        Ga_EventAction_LogOut = PublicFunction.GA_EventAction.LogOut_UserOP
        ClickAddMyDriveSpace4 = PublicFunction.GA_EventAction.AccumulatePrivilege
        Update_Fail = PublicFunction.GA_EventAction.UpdateXMLEncodeErr
        Ransomware_Update_Err = 1000
        SyncError
        Click
    End Enum

    ''' <summary>Reports the event through PublicFunction.GA_SendEvent; False for one it has no report for.</summary>
    Public Function GA_SendEvent(ByVal EventA As GA_EventAction, Optional ByVal UID As String = "") As Boolean
        If Not [Enum].IsDefined(GetType(PublicFunction.GA_EventAction), CInt(EventA)) Then Return False
        Return PF.GA_SendEvent(CType(EventA, PublicFunction.GA_EventAction), UID)
    End Function

#End Region

End Class

Partial Public Class ServerAPI

#Region "Sign-in through a member service"

    Public Structure RestMemberLogin_Return
        Public status As String
        Public userid As String
        Public refreshticket As String
    End Structure

    Public Structure Keycloak_CodeToToken_SP_Return
        Public access_token As String
    End Structure

    Public Structure Keycloak_GetUserInfo_SP_Return
        Public status As String
        Public email As String
    End Structure

    Public Structure previewaccountReturn
        Public status As String
    End Structure

#End Region

#Region "Session"

    ''' <summary>Whether the package details of the signed-in user have been read.</summary>
    Public ReadOnly Property isPackageInfoGet As Boolean
        Get
            Return Package_InfoHadGet
        End Get
    End Property

    ''' <summary>Ends the session here: the token, scrip and package details are dropped.</summary>
    Public Sub LOGOUT()
        tokenString = ""
        etagString = ""
        Package_InfoHadGet = False
    End Sub

    ''' <summary>The mobile-app guide's name for LOGOUT.</summary>
    Public Sub API_ReleaseToken()
        LOGOUT()
    End Sub

    ''' <summary>
    ''' A token for NowUserID / NowUserPassword, with a security code when one is given; returns
    ''' the server's status ("0" signed in, "504" security code needed, "" no reply).
    ''' </summary>
    Public Function API_RequestToken_New(Optional ByVal OTP As String = "") As String
        Return If(API_RequestToken4("", "", OTP, "", True).status, "")
    End Function

    ''' <summary>
    ''' The folder tree under FolderID, Level levels deep, as the server's XML:
    ''' tree/entries/entry with folderid, display (Base64) and entries of its own; "" without reply.
    ''' </summary>
    Public Function API_FolderTree(ByVal FolderID As String, ByVal Level As Integer) As String
        If Token(10) = "" Then Return ""
        Dim reply As XmlNode = PostRelayXML(InfoRelayURL & "/folder/tree/", "tree", "folderid", FolderID, "level", CStr(Level))
        Return If(reply Is Nothing, "", reply.OuterXml)
    End Function

    ''' <summary>
    ''' Reports a security event of the user to the health service through Omniutils_Send, which
    ''' takes the user and client version from this session and has no field for the event code.
    ''' </summary>
    Public Function omniutils_accesslog(ByVal UserID As String, ByVal attemptaction As String, ByVal activitystatus As String, ByVal EventCode As String, ByVal ClientVersion As String) As Boolean
        Return Omniutils_Send(attemptaction, activitystatus, "", "")
    End Function

#End Region

End Class

Partial Public Class ServerAPI

#Region "Member-service calls of the sign-in dialogs"

    ''' <summary>
    ''' One service-portal call: {portal}/member/ACTION/ with root element ACTION and the given
    ''' name/value elements (a pair with value Nothing is left out); returns the reply's status, ""
    ''' when none came back.
    ''' </summary>
    Private Function PortalStatus(ByVal action As String, ByVal ParamArray elements() As String) As String
        Dim reply As XmlNode = PortalReply(action, elements)
        Return If(reply Is Nothing, "", reply.SelectSingleNode("status").InnerText)
    End Function

    ''' <summary>The reply's root element of PortalStatus's call, Nothing when none with a status came back.</summary>
    Private Function PortalReply(ByVal action As String, ByVal ParamArray elements() As String) As XmlNode
        Try
            Dim doc As New XmlDocument
            doc.XmlResolver = Nothing
            Dim root As XmlElement = doc.CreateElement(action)
            doc.AppendChild(root)
            For i As Integer = 0 To elements.Length - 2 Step 2
                If elements(i + 1) IsNot Nothing Then AddNode(root, elements(i), elements(i + 1))
            Next
            Dim rdoc As New XmlDocument
            rdoc.XmlResolver = Nothing
            rdoc.LoadXml(postData(PF.servicePortalURL & "/member/" & action & "/", doc.OuterXml, 30, "", True, makeAuthorizeString(), Nothing).Return_XML)
            Return If(rdoc.SelectSingleNode(action & "/status") Is Nothing, Nothing, rdoc.DocumentElement)
        Catch ex As Exception
            PF.debugLog2("ServerAPI", action & ":" & ex.Message, PublicFunction.LogLevel.isError)
            Return Nothing
        End Try
    End Function

    ''' <summary>The user's credentials as the portal takes them: password hash, or Keycloak URL and access token.</summary>
    Private Shared Function MemberAuth(ByVal UID As String, ByVal PWD As String, ByVal authType As RestMember_authType_Type, ByVal keycloak As String, ByVal accessToken As String) As String()
        If authType = RestMember_authType_Type.openid_openId_authType Then
            Return New String() {"userid", UID, "keycloak", keycloak, "accessToken", accessToken}
        End If
        Return New String() {"userid", UID, "hashpwd", PWD}
    End Function

    Private Shared Function StatusCode(ByVal status As String) As Integer
        Return If(IsNumeric(status), CInt(status), -999)
    End Function

    ''' <summary>Whether the user may take the extra storage of this PC's offer: the portal's status code, -999 without reply.</summary>
    Public Function API_hasprivilege(ByVal UID As String, ByVal PWD As String, ByVal authType As RestMember_authType_Type, ByVal keycloak As String, ByVal accessToken As String, ByVal reserved1 As String, ByVal reserved2 As String, ByVal reserved3 As String) As Integer
        Return StatusCode(PortalStatus("hasprivilege", MemberAuth(UID, PWD, authType, keycloak, accessToken)))
    End Function

    ''' <summary>Takes the extra storage of this PC's offer: the portal's status code (0 done), -999 without reply.</summary>
    Public Function API_AccumulatePrivilege(ByVal UID As String, ByVal PWD As String, ByVal authType As RestMember_authType_Type, ByVal keycloak As String, ByVal accessToken As String, ByVal reserved1 As String, ByVal reserved2 As String, ByVal reserved3 As String) As Integer
        Return StatusCode(PortalStatus("accumulateprivilege", MemberAuth(UID, PWD, authType, keycloak, accessToken)))
    End Function

    ''' <summary>Checks the account the user chose, together with the automatic account of this PC when there is one.</summary>
    Public Function API_previewaccount(ByVal UID As String, ByVal PWD As String, ByVal AutoUID As String, ByVal AutoPWD As String) As previewaccountReturn
        Return New previewaccountReturn With {.status = PortalStatus("previewaccount", "userid", UID, "hashpwd", PWD,
            "autouserid", If(String.IsNullOrEmpty(AutoUID), Nothing, AutoUID), "autouserpwd", If(String.IsNullOrEmpty(AutoPWD), Nothing, AutoPWD))}
    End Function

    ''' <summary>
    ''' The portal's sign-in with a Keycloak access token (the RestMember API, openid authType): status
    ''' "0" with the account's user id and a refresh ticket for the gateway's sign-in, "7" when no
    ''' account has this identity yet; with register it opens the account UID first.
    ''' </summary>
    Public Function API_RestMemberLogin(ByVal UID As String, ByVal keycloak As String, ByVal accessToken As String, ByVal register As Boolean, ByVal country As String, ByVal birthday As String) As RestMemberLogin_Return
        Dim auth As String() = MemberAuth(UID, "", RestMember_authType_Type.openid_openId_authType, keycloak, accessToken)
        Dim reply As XmlNode = PortalReply("restmemberlogin", auth(0), auth(1), auth(2), auth(3), auth(4), auth(5), "register", If(register, "1", Nothing),
            "country", If(register, country, Nothing), "birthday", If(register, birthday, Nothing), "language", PF.LanguageSetForServer)
        If reply Is Nothing Then Return New RestMemberLogin_Return With {.status = "", .userid = "", .refreshticket = ""}
        Return New RestMemberLogin_Return With {.status = reply.SelectSingleNode("status").InnerText,
            .userid = If(reply.SelectSingleNode("userid")?.InnerText, ""), .refreshticket = If(reply.SelectSingleNode("refreshticket")?.InnerText, "")}
    End Function

    ''' <summary>Opens a free account: the portal's status code (0 done), -999 without reply.</summary>
    Public Function API_CreateNewFreeAccount(ByVal UID As String, ByVal PWD As String, ByVal Email As String) As Integer
        Return StatusCode(PortalStatus("createnewfreeaccount", "userid", UID, "hashpwd", PWD, "email", Email, "language", PF.LanguageSetForServer, "service", "1"))
    End Function

    ''' <summary>
    ''' The OpenID Connect token endpoint of the Keycloak realm the sign-in page uses: the
    ''' authorization code is exchanged for the tokens; access_token is "" when none came back.
    ''' </summary>
    Public Function Keycloak_CodeToToken_AuthorizationCode_SP(ByVal Url_keycloak As String, ByVal code As String, ByVal client_id As String, ByVal client_secret As String, ByVal redirect_uri As String) As Keycloak_CodeToToken_SP_Return
        Dim ret As New Keycloak_CodeToToken_SP_Return With {.access_token = ""}
        Try
            Using wc As New Net.WebClient
                PF.AutoProxy(wc)
                Dim form As New Specialized.NameValueCollection
                form.Add("grant_type", "authorization_code")
                form.Add("code", code)
                form.Add("client_id", client_id)
                form.Add("client_secret", client_secret)
                form.Add("redirect_uri", redirect_uri)
                Dim reply As String = System.Text.Encoding.UTF8.GetString(wc.UploadValues(Url_keycloak & "/auth/realms/omnistor/protocol/openid-connect/token", form))
                ret.access_token = If(CStr(Newtonsoft.Json.Linq.JObject.Parse(reply)("access_token")), "")
            End Using
        Catch ex As Exception
            PF.debugLog2("ServerAPI", "Keycloak_CodeToToken:" & ex.Message, PublicFunction.LogLevel.isError)
        End Try
        Return ret
    End Function

    ''' <summary>The realm's userinfo endpoint with the access token; status "0" when it answered, with the user's e-mail address.</summary>
    Public Function Keycloak_GetUserInfo_SP(ByVal Url_keycloak As String, ByVal access_token As String) As Keycloak_GetUserInfo_SP_Return
        Dim ret As New Keycloak_GetUserInfo_SP_Return With {.status = "", .email = ""}
        Try
            Using wc As New Net.WebClient
                PF.AutoProxy(wc)
                wc.Headers.Add("Authorization", "Bearer " & access_token)
                ret.email = If(CStr(Newtonsoft.Json.Linq.JObject.Parse(wc.DownloadString(Url_keycloak & "/auth/realms/omnistor/protocol/openid-connect/userinfo"))("email")), "")
                ret.status = "0"
            End Using
        Catch ex As Exception
            PF.debugLog2("ServerAPI", "Keycloak_GetUserInfo:" & ex.Message, PublicFunction.LogLevel.isError)
        End Try
        Return ret
    End Function

#End Region

End Class
