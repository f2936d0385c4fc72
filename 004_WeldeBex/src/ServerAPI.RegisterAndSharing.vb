' Builds XML request bodies for member registration, resending the registration email, changing
' login details and setting a folder's sharing ACL, posts each with postData, and reads the status
' element from a reply whose root name matches the request root. A further method queries a
' message table over a JSON endpoint and parses the reply token by token. Each XML method follows
' the same steps: build a document, serialise it with OuterXml, post it, load the reply into a
' fresh XmlDocument and read its children. The sharing call and the message query retry up to
' ConnToServerReTryMaxTime times. Instance state is shared across calls: each sharing reply's
' scrip value replaces etagString so the next request sends it back, and inNowUID names the
' queried message table.
Imports System.IO
Imports System.Text
Imports System.Web
Imports log4net
Imports Newtonsoft.Json

Partial Public Class ServerAPI
    ''' <summary>
    ''' User identifier substituted for the ${userId} placeholder when API_Message_queryList builds
    ''' its table name; for example, a value of 42 gives message_to_42_notify.
    ''' </summary>
    Private inNowUID As String

    ''' <summary>
    ''' Sends a newregister request and returns the reply's status in stratus, plus the registration
    ''' and rejection URIs when the status is 0. Optional fields are added only when they carry a
    ''' value. Nothing is thrown: any exception is logged and the partly filled result is returned,
    ''' so stratus stays empty when no status was read.
    ''' </summary>
    Public Function API_NewRegister(ByVal HardwareData As NewRegister_Provison, ByVal language As String, ByVal Email As String, ByVal Password As String, ByVal UserInfo As NewRegister_UserInfo, Optional service As String = "1", Optional referralactionuri As String = "", Optional activationcode As String = "") As NewRegister_Return
        Dim Result As New NewRegister_Return
        Result.stratus = ""
        Dim Fun As String = "API_NewRegister"
        Dim Action As String = "newregister"
        Dim XML_SendString As String = ""
        Dim XML_ReturnString As String = ""

        PF.debugLog2("ServerAPI", Fun & " IgnoreHardwareData:" & HardwareData.IgnoreHardwareData, PublicFunction.LogLevel.Msg)
        Try
            Dim txXML As New Xml.XmlDocument
            ' Setting XmlResolver to Nothing stops the document from resolving external resources;
            ' every XmlDocument in this file is created the same way, including the ones that load
            ' server replies.
            txXML.XmlResolver = Nothing
            Dim RDT As Xml.XmlElement = txXML.CreateElement(Action)
            txXML.AppendChild(RDT)

            'New normal Node
            Dim Nn As Xml.XmlElement
            Dim Nn_T As Xml.XmlElement

            ' Whitespace-only values count as absent, but a non-blank value is sent untrimmed.
            If referralactionuri.Trim.Length > 0 Then
                Nn = txXML.CreateElement("referralactionuri", "")
                Nn.InnerText = referralactionuri
                RDT.AppendChild(Nn)
            End If

            If activationcode.Trim.Length > 0 Then
                Nn = txXML.CreateElement("activationcode", "")
                Nn.InnerText = activationcode
                RDT.AppendChild(Nn)
            End If

            Nn = txXML.CreateElement("language", "")
            Nn.InnerText = language
            RDT.AppendChild(Nn)

            Nn = txXML.CreateElement("service", "")
            Nn.InnerText = service
            RDT.AppendChild(Nn)

            Nn = txXML.CreateElement("time", "")
            ' Local clock time in a fixed 24-hour, zero-padded layout, so 2:05:09 pm renders as
            ' 14:05:09 after the year/month/day part.
            Nn.InnerText = Format(Now(), "yyyy/MM/dd HH:mm:ss")
            RDT.AppendChild(Nn)

            ' Both branches build the same provision element with the same seven children; only
            ' the ignorehardwaredata text (1 or 0) differs, and the same flag later chooses the
            ' fifth postData argument.
            If HardwareData.IgnoreHardwareData = True Then
                Nn = txXML.CreateElement("ignorehardwaredata", "")
                Nn.InnerText = "1"
                RDT.AppendChild(Nn)
                Nn = txXML.CreateElement("provision", "")
                RDT.AppendChild(Nn)
                Nn_T = txXML.CreateElement("clienttype", "")
                Nn_T.InnerText = HardwareData.clienttype
                Nn.AppendChild(Nn_T)
                Nn_T = txXML.CreateElement("clientversion", "")
                Nn_T.InnerText = HardwareData.clientversion
                Nn.AppendChild(Nn_T)
                Nn_T = txXML.CreateElement("manufacturer", "")
                Nn_T.InnerText = HardwareData.manufacturer
                Nn.AppendChild(Nn_T)
                Nn_T = txXML.CreateElement("productname", "")
                Nn_T.InnerText = HardwareData.productname
                Nn.AppendChild(Nn_T)
                Nn_T = txXML.CreateElement("machineid", "")
                Nn_T.InnerText = HardwareData.machineid
                Nn.AppendChild(Nn_T)
                Nn_T = txXML.CreateElement("uuid", "")
                Nn_T.InnerText = HardwareData.uuid
                Nn.AppendChild(Nn_T)
                Nn_T = txXML.CreateElement("mac", "")
                Nn_T.InnerText = HardwareData.mac
                Nn.AppendChild(Nn_T)
            Else
                Nn = txXML.CreateElement("ignorehardwaredata", "")
                Nn.InnerText = "0"
                RDT.AppendChild(Nn)
                Nn = txXML.CreateElement("provision", "")
                RDT.AppendChild(Nn)
                Nn_T = txXML.CreateElement("clienttype", "")
                Nn_T.InnerText = HardwareData.clienttype
                Nn.AppendChild(Nn_T)
                Nn_T = txXML.CreateElement("clientversion", "")
                Nn_T.InnerText = HardwareData.clientversion
                Nn.AppendChild(Nn_T)
                Nn_T = txXML.CreateElement("manufacturer", "")
                Nn_T.InnerText = HardwareData.manufacturer
                Nn.AppendChild(Nn_T)
                Nn_T = txXML.CreateElement("productname", "")
                Nn_T.InnerText = HardwareData.productname
                Nn.AppendChild(Nn_T)
                Nn_T = txXML.CreateElement("machineid", "")
                Nn_T.InnerText = HardwareData.machineid
                Nn.AppendChild(Nn_T)
                Nn_T = txXML.CreateElement("uuid", "")
                Nn_T.InnerText = HardwareData.uuid
                Nn.AppendChild(Nn_T)
                Nn_T = txXML.CreateElement("mac", "")
                Nn_T.InnerText = HardwareData.mac
                Nn.AppendChild(Nn_T)
            End If

            ' The password is sent exactly as passed in, under the hashpwd name; no hashing
            ' happens in this method.
            Nn = txXML.CreateElement("hashpwd", "")
            Nn.InnerText = Password
            RDT.AppendChild(Nn)

            Nn = txXML.CreateElement("email", "")
            Nn.InnerText = Email
            RDT.AppendChild(Nn)

            ' The email address doubles as the userid element, so both carry the same text.
            Nn = txXML.CreateElement("userid", "")
            Nn.InnerText = Email
            RDT.AppendChild(Nn)

            ' The element is created for any value other than None but appended only for M or F,
            ' so any other enum value sends no gender.
            If UserInfo.gender <> Type_gender.None Then
                Nn = txXML.CreateElement("gender", "")
                If UserInfo.gender = Type_gender.M Then
                    Nn.InnerText = "M"
                    RDT.AppendChild(Nn)
                ElseIf UserInfo.gender = Type_gender.F Then
                    Nn.InnerText = "F"
                    RDT.AppendChild(Nn)
                End If
            End If

            If UserInfo.careercode <> "" Then
                Nn = txXML.CreateElement("careercode", "")
                Nn.InnerText = UserInfo.careercode
                RDT.AppendChild(Nn)
            End If

            ' Both subscription flags are sent on every request as 1 or 0, unlike the text fields,
            ' which are skipped when empty.
            Nn = txXML.CreateElement("isnewssubscribed", "")
            If UserInfo.isnewssubscribed = True Then
                Nn.InnerText = "1"
            Else
                Nn.InnerText = "0"
            End If
            RDT.AppendChild(Nn)

            ' Element edmforasus takes its value from isEdmforBriveria.
            Nn = txXML.CreateElement("edmforasus", "")
            If UserInfo.isEdmforBriveria = True Then
                Nn.InnerText = "1"
            Else
                Nn.InnerText = "0"
            End If
            RDT.AppendChild(Nn)

            If UserInfo.firstname <> "" Then
                Nn = txXML.CreateElement("firstname", "")
                Nn.InnerText = UserInfo.firstname
                RDT.AppendChild(Nn)
            End If

            If UserInfo.lastname <> "" Then
                Nn = txXML.CreateElement("lastname", "")
                Nn.InnerText = UserInfo.lastname
                RDT.AppendChild(Nn)
            End If

            If UserInfo.address <> "" Then
                Nn = txXML.CreateElement("address", "")
                Nn.InnerText = UserInfo.address
                RDT.AppendChild(Nn)
            End If

            If UserInfo.zipcode <> "" Then
                Nn = txXML.CreateElement("zipcode", "")
                Nn.InnerText = UserInfo.zipcode
                RDT.AppendChild(Nn)

            End If

            If UserInfo.country <> "" Then
                Nn = txXML.CreateElement("country", "")
                Nn.InnerText = UserInfo.country
                RDT.AppendChild(Nn)
            End If


            If UserInfo.incomelevel <> "" Then
                Nn = txXML.CreateElement("incomelevel", "")
                Nn.InnerText = UserInfo.incomelevel
                RDT.AppendChild(Nn)
            End If

            ' Only positive education levels are sent; the number becomes text when assigned to
            ' InnerText.
            If UserInfo.educationlevel > 0 Then
                Nn = txXML.CreateElement("educationlevel", "")
                Nn.InnerText = UserInfo.educationlevel
                RDT.AppendChild(Nn)
            End If


            If UserInfo.birthday <> "" Then
                Nn = txXML.CreateElement("birthday", "")
                Nn.InnerText = UserInfo.birthday
                RDT.AppendChild(Nn)
            End If

            ' The request text is captured before posting; txXML is then reused for the reply.
            XML_SendString = txXML.OuterXml
            Nn = Nothing
            RDT = Nothing
            txXML = Nothing

            ' The two calls differ only in the fifth postData argument, which follows
            ' IgnoreHardwareData; both pass 30 as the third argument and makeAuthorizeString for
            ' authorisation.
            If HardwareData.IgnoreHardwareData = True Then
                XML_ReturnString = postData(PF.servicePortalURL & "/member/newregister/", XML_SendString, 30, "", True, makeAuthorizeString, Nothing).Return_XML
            Else
                XML_ReturnString = postData(PF.servicePortalURL & "/member/newregister/", XML_SendString, 30, "", False, makeAuthorizeString, Nothing).Return_XML
            End If

            Dim nlist As Xml.XmlNodeList
            txXML = New Xml.XmlDocument
            txXML.XmlResolver = Nothing
            ' LoadXml throws on an empty or malformed reply, which lands in the Catch and leaves
            ' stratus empty.
            txXML.LoadXml(XML_ReturnString)

            ' SelectNodes with the action name matches the document element only when the reply
            ' root is named newregister; any other root gives zero nodes.
            nlist = txXML.SelectNodes(Action)
            If nlist.Count = 0 Then
                PF.debugLog2("ServerAPI", Fun & " No XML Root", PublicFunction.LogLevel.LogLevel_1)
            Else
                If nlist.Item(0).SelectNodes("status").Count = 0 Then
                    PF.debugLog2("ServerAPI", Fun & " No status", PublicFunction.LogLevel.LogLevel_1)
                Else
                    Dim status As String = nlist.Item(0).SelectNodes("status").Item(0).InnerText
                    PF.debugLog2("ServerAPI", Fun & " status:" & status, PublicFunction.LogLevel.Msg)
                    Result.stratus = status
                    ' The URIs are read only on status 0, and a missing element on that status
                    ' yields an empty string; on any other status they keep their default values.
                    If status = "0" Then
                        If nlist.Item(0).SelectNodes("registrationuri").Count > 0 Then
                            Result.Url_Registration = nlist.Item(0).SelectNodes("registrationuri").Item(0).InnerText
                        Else
                            Result.Url_Registration = ""
                        End If


                        If nlist.Item(0).SelectNodes("rejectionuri").Count > 0 Then
                            Result.Url_Rejection = nlist.Item(0).SelectNodes("rejectionuri").Item(0).InnerText
                        Else
                            Result.Url_Rejection = ""
                        End If
                    End If
                End If
            End If

        Catch ex As Exception
            PF.debugLog2("ServerAPI", Fun & " ERR:" & ex.Message, PublicFunction.LogLevel.isError)
        End Try
        Return Result
    End Function

    ''' <summary>
    ''' Asks the server to resend the registration email and returns the reply's status text. It
    ''' returns an empty string when posting, parsing or the status lookup fails, and such
    ''' exceptions are swallowed without a log entry.
    ''' </summary>
    Public Function API_ResendRegistrationEmail(ByVal InEmail As String, ByVal authType As RestMember_authType_Type, ByVal keycloak As String, ByVal accessToken As String) As String
        Dim Result As String = ""
        Dim Fun As String = "API_ResendRegistrationEmail"
        Dim Action As String = "resendregistrationemail"
        Dim XML_SendString As String = ""
        Dim XML_ReturnString As String = ""

        Try
            Dim txXML As New Xml.XmlDocument
            txXML.XmlResolver = Nothing
            Dim RDT As Xml.XmlElement = txXML.CreateElement(Action)
            txXML.AppendChild(RDT)

            Dim Nn As Xml.XmlElement = txXML.CreateElement("email", "")
            Nn.InnerText = InEmail
            RDT.AppendChild(Nn)

            Nn = txXML.CreateElement("hashpwd", "")
            Nn.InnerText = NowUserPassword
            RDT.AppendChild(Nn)

            ' Webstorage authentication adds the stored password; any other authType adds the
            ' keycloak value and the access token.
            If authType = RestMember_authType_Type.Webstorage Then
                Nn = txXML.CreateElement("hashpwd", "")
                Nn.InnerText = NowUserPassword
                RDT.AppendChild(Nn)
            Else
                Nn = txXML.CreateElement("keycloak", "")
                Nn.InnerText = keycloak
                RDT.AppendChild(Nn)

                Nn = txXML.CreateElement("accessToken", "")
                Nn.InnerText = accessToken
                RDT.AppendChild(Nn)
            End If

            XML_SendString = txXML.OuterXml
            Nn = Nothing
            RDT = Nothing
            txXML = Nothing

            ' Unlike registration, this call passes an empty authorisation string, with True as
            ' the fifth argument and 30 as the third.
            XML_ReturnString = postData(PF.servicePortalURL & "/member/resendregistrationemail/", XML_SendString, 30, "", True, "", Nothing).Return_XML

            txXML = New Xml.XmlDocument
            txXML.XmlResolver = Nothing
            txXML.LoadXml(XML_ReturnString)
            Dim nlist As Xml.XmlNodeList
            nlist = txXML.SelectNodes(Action)
            If nlist.Count = 0 Then
                PF.debugLog2("ServerAPI", Fun & " No XML Root", PublicFunction.LogLevel.LogLevel_1)
            Else
                If nlist.Item(0).SelectNodes("status").Count = 0 Then
                    PF.debugLog2("ServerAPI", Fun & " No status", PublicFunction.LogLevel.LogLevel_1)
                Else
                    Dim status As String = nlist.Item(0).SelectNodes("status").Item(0).InnerText
                    PF.debugLog2("ServerAPI", Fun & " status:" & status, PublicFunction.LogLevel.Msg)
                    ' Any status text, success or not, is returned to the caller unchanged.
                    Result = status
                End If
            End If

        Catch ex As Exception

        End Try

        Return Result
    End Function

    ''' <summary>
    ''' Changes the current user's id, password and email. It returns 0 on success, the server
    ''' status on failure, status:message when the reply includes a message, or 999 when no status
    ''' could be read.
    ''' </summary>
    Public Function API_UpdateLogin(ByVal NewId As String, ByVal NewPwd As String, ByVal NewEmail As String) As String
        ' 999 is the fallback returned when posting, parsing or decoding fails before a status is
        ' assigned.
        Dim myReturnStatus As String = "999"
        Const Action As String = "updatelogin"
        Dim XML_SendString As String = ""
        Dim XML_ReturnString As String = ""
        Dim nlist As Xml.XmlNodeList
        Dim txXML As Xml.XmlDocument

        Try
            txXML = New Xml.XmlDocument
            txXML.XmlResolver = Nothing
            Dim RDT As Xml.XmlElement = txXML.CreateElement(Action)
            txXML.AppendChild(RDT)
            Dim DocNode As Xml.XmlElement

            DocNode = txXML.CreateElement("userid", "")
            ' The request authenticates with the stored current user id and password, and the new
            ' values travel alongside them.
            DocNode.InnerText = NowUserID
            RDT.AppendChild(DocNode)

            DocNode = txXML.CreateElement("hashpwd", "")
            DocNode.InnerText = NowUserPassword
            RDT.AppendChild(DocNode)

            DocNode = txXML.CreateElement("newid", "")
            DocNode.InnerText = NewId
            RDT.AppendChild(DocNode)

            DocNode = txXML.CreateElement("newpwd", "")
            DocNode.InnerText = NewPwd
            RDT.AppendChild(DocNode)

            DocNode = txXML.CreateElement("newmail", "")
            DocNode.InnerText = NewEmail
            RDT.AppendChild(DocNode)

            DocNode = txXML.CreateElement("language", "")
            DocNode.InnerText = PF.LanguageSetForServer
            RDT.AppendChild(DocNode)

            DocNode = txXML.CreateElement("service", "")
            DocNode.InnerText = "1"
            RDT.AppendChild(DocNode)

            DocNode = txXML.CreateElement("time", "")
            ' Unlike the registration request, the time element here is the local clock's tick
            ' count as a number, not a formatted date.
            DocNode.InnerText = Now.Ticks
            RDT.AppendChild(DocNode)

            XML_SendString = txXML.OuterXml
            DocNode = Nothing
            RDT = Nothing
            txXML = Nothing

            ' Passes 180 as the third argument, compared with 30 in the other member calls, and
            ' False as the fifth.
            XML_ReturnString = postData(PF.servicePortalURL & "/member/updatelogin/", XML_SendString, 180, "", False, "", Nothing).Return_XML

            txXML = New Xml.XmlDocument
            txXML.XmlResolver = Nothing
            txXML.LoadXml(XML_ReturnString)

            nlist = txXML.SelectNodes(Action)
            If nlist.Count = 0 Then
                PF.debugLog2("ServerAPI", "API_UpdateLogin No XML Root", PublicFunction.LogLevel.LogLevel_1)
            Else
                If nlist.Item(0).SelectNodes("status").Count = 0 Then
                    PF.debugLog2("ServerAPI", "API_UpdateLogin No status", PublicFunction.LogLevel.LogLevel_1)
                Else
                    Dim status As String = nlist.Item(0).SelectNodes("status").Item(0).InnerText
                    PF.debugLog2("ServerAPI", "API_UpdateLogin status:" & status, PublicFunction.LogLevel.Msg)
                    If status = "0" Then
                        myReturnStatus = status
                    Else
                        If nlist.Item(0).SelectNodes("message").Count > 0 Then
                            Dim MSG As String = nlist.Item(0).SelectNodes("message").Item(0).InnerText
                            ' The message element holds Base64 of UTF-8 text and is decoded before
                            ' joining, so status 3 with a message decoding to Busy returns 3:Busy.
                            ' If the Base64 is invalid, FromBase64String throws before
                            ' myReturnStatus changes, so 999 is returned.
                            MSG = Encoding.UTF8.GetString(Convert.FromBase64String(MSG))
                            myReturnStatus = status
                            myReturnStatus &= ":" & MSG
                        Else
                            myReturnStatus = status
                        End If
                    End If
                End If
            End If

        Catch ex As Exception
            PF.debugLog2("ServerAPI", "API_UpdateLogin:" & ex.Message, PublicFunction.LogLevel.isError)
        End Try
        nlist = Nothing
        txXML = Nothing

        Return myReturnStatus
    End Function

    ''' <summary>
    ''' Builds the setsharingacl request from tokenString, etagString (sent as scrip), the current
    ''' user id, the folder id and one contact element per semicolon-separated entry. It returns an
    ''' empty string if building fails.
    ''' </summary>
    Private Function API_SetSharingACL_XML(ByVal FolderID As String, ByVal contactList As String) As String
        Dim STR As String = ""
        Dim txXML As Xml.XmlDocument
        Dim RDT As Xml.XmlElement
        Dim Nn As Xml.XmlElement
        Try
            txXML = New Xml.XmlDocument
            txXML.XmlResolver = Nothing
            RDT = txXML.CreateElement("setsharingacl")
            txXML.AppendChild(RDT)
            Nn = txXML.CreateElement("token")
            Nn.InnerText = tokenString
            RDT.AppendChild(Nn)

            Nn = txXML.CreateElement("scrip", "")
            Nn.InnerText = Me.etagString
            RDT.AppendChild(Nn)

            Nn = txXML.CreateElement("userid", "")
            Nn.InnerText = NowUserID
            RDT.AppendChild(Nn)

            Nn = txXML.CreateElement("folder", "")
            Nn.InnerText = FolderID
            RDT.AppendChild(Nn)

            Dim cli As Integer
            ' Split keeps empty entries: a;b gives two contacts, an empty list gives one empty
            ' contact, and a trailing semicolon adds an empty last contact.
            Dim cvList() As String = contactList.Split(";")
            For cli = 0 To cvList.Length - 1
                Nn = txXML.CreateElement("contact", "")
                Nn.InnerText = cvList.GetValue(cli)
                RDT.AppendChild(Nn)
            Next
            STR = txXML.OuterXml
        Catch ex As Exception
        Finally
            Nn = Nothing
            RDT = Nothing
            txXML = Nothing
        End Try
        Return STR
    End Function

    ''' <summary>
    ''' Replaces a folder's sharing ACL and returns True only when the reply status is 0. Without a
    ''' token it returns False and posts nothing. Each attempt rebuilds the request, so it carries
    ''' the scrip value stored by the previous attempt.
    ''' </summary>
    Public Function API_SetSharingACL(ByVal FolderID As String, ByVal contactList As String) As Boolean
        ' The caller's id is mapped through GetRealFolderID once, and the mapped id is used in
        ' every attempt.
        FolderID = PF.GetRealFolderID(FolderID)
        Dim myReturn As Boolean = True
        ' An empty Token(10) result skips the request and returns False.
        If Me.Token(10) = "" Then
            myReturn = False
        Else
            Dim XML_SendString As String = ""
            Dim XML_ReturnString As String = ""
            Dim nlist As Xml.XmlNodeList
            Dim txXML As Xml.XmlDocument

            Try
                Dim status As String = ""
                Dim i As Integer
                For i = 1 To ConnToServerReTryMaxTime
                    status = ""
                    ' Resetting these at the start of each attempt keeps an earlier attempt's
                    ' result from carrying over.
                    myReturn = False
                    XML_ReturnString = ""
                    Try
                        ' The request is rebuilt on each attempt because the previous reply may
                        ' have replaced etagString.
                        XML_SendString = API_SetSharingACL_XML(FolderID, contactList)

                        ' A failed post is only logged; the empty reply then makes LoadXml throw
                        ' into the enclosing handler, leaving status empty for the token check.
                        Try
                            XML_ReturnString = postData(InfoRelayURL & "/folder/setsharingacl/", XML_SendString, 10, "", True, "", Nothing).Return_XML
                        Catch ex As Exception
                            PF.debugLog2("ServerAPI", "API_SetSharingACL:" & ex.Message, PublicFunction.LogLevel.isError)
                        End Try
                        txXML = New Xml.XmlDocument
                        txXML.XmlResolver = Nothing
                        txXML.LoadXml(XML_ReturnString)

                        nlist = txXML.SelectNodes("setsharingacl")
                        If nlist.Count = 0 Then
                            PF.debugLog2("ServerAPI", "API_SetSharingACL No XML Root", PublicFunction.LogLevel.LogLevel_1)
                        Else
                            If nlist.Item(0).SelectNodes("status").Count = 0 Then
                                PF.debugLog2("ServerAPI", "API_SetSharingACL no status item", PublicFunction.LogLevel.LogLevel_1)
                            Else
                                status = nlist.Item(0).SelectNodes("status").Item(0).InnerText
                                If status = "0" Then
                                    myReturn = True
                                Else
                                    myReturn = False
                                End If
                            End If
                            ' The scrip value is stored whenever the reply root is present, even
                            ' when status is missing or non-zero, so the next request echoes the
                            ' server's latest value.
                            If nlist.Item(0).SelectNodes("scrip").Count = 0 Then
                                PF.debugLog2("ServerAPI", "API_SetSharingACL no scrip item", PublicFunction.LogLevel.LogLevel_1)
                            Else
                                Me.etagString = nlist.Item(0).SelectNodes("scrip").Item(0).InnerText
                            End If
                        End If
                    Catch ex As Exception
                        PF.debugLog2("ServerAPI", "API_SetSharingACL:" & ex.Message, PublicFunction.LogLevel.isError)
                    End Try
                    ' The loop repeats only while CheckTokenByReturnStatus returns True for this
                    ' status. A False result ends the retries, and after ConnToServerReTryMaxTime
                    ' attempts the last myReturn is kept.
                    If CheckTokenByReturnStatus(status, "FirstTry") = True Then
                    Else
                        Exit For
                    End If
                Next
                nlist = Nothing
                txXML = Nothing
            Catch ex As Exception
                PF.debugLog2("ServerAPI", "API_SetSharingACL:" & ex.Message, PublicFunction.LogLevel.isError)
                myReturn = False
            Finally
                nlist = Nothing
                txXML = Nothing
            End Try
        End If
        Return myReturn
    End Function

    ''' <summary>
    ''' Queries one page of the user's message notification table and returns the parsed items,
    ''' their keys, the unread count and the paging values from the reply. When not connected it
    ''' returns an empty result without posting.
    ''' </summary>
    Public Function API_Message_queryList(ByVal limit As Integer, ByVal orderBy As Message_Query_OrderBy, ByVal descendant As Boolean, ByVal lastEvaluatedEntryNumber As Integer) As API_Message_queryList_Return
        Dim Result As New API_Message_queryList_Return
        ' Both lists are created before the connection check, so callers get non-null collections
        ' even on the early return.
        Result.ItemList = New List(Of API_Message_ListItemInfo)
        Result.keyList = New ArrayList
        If Me.IsConnected = False Then
            Return Result
        End If
        ' The placeholder is literal text replaced by inNowUID; the resulting name is passed with
        ' message_center to getQueryStringAsJSon, which produces the JSON body.
        Dim tableName As String = "message_to_${userId}_notify"
        tableName = tableName.Replace("${userId}", inNowUID)
        Dim jsonString As String = Me.getQueryStringAsJSon("message_center", tableName, limit, orderBy, descendant, lastEvaluatedEntryNumber)

        ' These headers go with every attempt: the target operation, the client set and the
        ' current token.
        Dim pHeader As New Hashtable
        pHeader.Add("X-Omni-Target", "ChameleonDB.Query")
        pHeader.Add("X-Omni-Clientset", "messageservice")
        pHeader.Add("X-Omni-Token", Me.tokenString)

        Dim myResult As postDataReturn
        Dim nlist As Xml.XmlNodeList
        Dim txXML As Xml.XmlDocument
        Try
            Dim status As String = ""
            Dim i As Integer
            For i = 1 To ConnToServerReTryMaxTime
                status = ""
                ' checkSuccess decides whether to retry. It turns True only once a non-empty JSON
                ' reply is about to be parsed, so an empty reply or a failure before that point
                ' leads to another attempt, while a parse error after it ends the loop with
                ' whatever was collected.
                Dim checkSuccess As Boolean = False
                Try
                    Try
                        myResult = postData(ChameleonURL & "/chameleon/", jsonString, 10, "", True, makeAuthorizeString, pHeader)
                    Catch ex As Exception
                        PF.debugLog2("ServerAPI", "API_Message_queryList:" & ex.Message, PublicFunction.LogLevel.isError)
                    End Try

                    Dim eachItem As New weldeBex.ServerAPI.API_Message_ListItemInfo

                    ' Exit Try skips parsing and leaves checkSuccess False, so the loop tries
                    ' again.
                    If myResult.Return_JSON = "" Then
                        Exit Try
                    End If

                    Dim reader As New JsonTextReader(New System.IO.StringReader(myResult.Return_JSON))
                    checkSuccess = True
                    Dim name As String = ""
                    Dim value As String = ""
                    ' The reader walks tokens without tracking nesting. A PropertyName sets name
                    ' and the next token sets value; tokens without a value, such as StartObject,
                    ' leave value empty, so name waits for the first scalar. Once both are set,
                    ' the pair is handled and both are cleared.
                    While reader.Read()
                        If reader.TokenType = JsonToken.PropertyName Then
                            name = reader.Value
                        ElseIf name <> "" Then
                            value = reader.Value
                        End If

                        ' Example: Count followed by the number 5 gives value 5 and sets
                        ' Result.Count. A JSON false becomes the text False, which is why the
                        ' boolean comparisons lowercase it.
                        If name <> "" And value <> "" Then
                            If name = "Count" Then
                                Result.Count = value
                            ElseIf name = "ConcurrencyIndices" Then
                                Result.ConcurrencyIndices = CInt(value)
                            ElseIf name = "LastEvaluatedEntryNumber" Then
                                Result.LastEvaluatedEntryNumber = CInt(value)
                            ElseIf name = "key" Then
                                eachItem.key = value
                                ' value_get counts recognised item properties; eight property
                                ' names feed it.
                                eachItem.value_get += 1
                            ElseIf name = "entryId" Then
                                eachItem.entryId = value
                                eachItem.value_get += 1
                            ElseIf name = "fname" Then
                                ' File names arrive URL-encoded and are decoded here, so a%20b
                                ' becomes a b.
                                eachItem.fname = HttpUtility.UrlDecode(value)
                                eachItem.value_get += 1
                            ElseIf name = "isFolder" Then
                                eachItem.isFolder = (value.ToLower = "true")
                                eachItem.value_get += 1
                            ElseIf name = "owner" Then
                                eachItem.owner = value
                                eachItem.value_get += 1
                            ElseIf name = "read" Then
                                eachItem.read = (value.ToLower = "true")
                                eachItem.value_get += 1
                            ElseIf name = "rootFolder" Then
                                eachItem.rootFolder = value
                                eachItem.value_get += 1
                            ElseIf name = "type" Then
                                eachItem.type = CInt(value)
                                eachItem.value_get += 1
                            End If

                            ' An item is complete once it has a key and eight counted properties.
                            ' An item whose key is already in keyList is dropped, and in both
                            ' cases a fresh item starts collecting. For example, a complete item
                            ' with read false adds one to Count_unRead.
                            If (Not String.IsNullOrEmpty(eachItem.key) And eachItem.value_get = 8) Then
                                If Not Result.keyList.Contains(eachItem.key) Then
                                    Result.ItemList.Add(eachItem)
                                    Result.keyList.Add(eachItem.key)
                                    If eachItem.read = False Then
                                        Result.Count_unRead += 1
                                    End If
                                End If
                                eachItem = New weldeBex.ServerAPI.API_Message_ListItemInfo
                            End If
                            name = ""
                            value = ""
                        End If
                    End While
                Catch ex As Exception
                    PF.debugLog2("ServerAPI", "API_Message_queryList:" & ex.Message, PublicFunction.LogLevel.isError)
                End Try
                ' Retries only when parsing never started; otherwise the first parsed reply ends
                ' the loop.
                If checkSuccess = False Then
                    Continue For
                Else
                    Exit For
                End If
            Next
            nlist = Nothing
            txXML = Nothing
        Catch ex As Exception
            PF.debugLog2("ServerAPI", "API_Message_queryList:" & ex.Message, PublicFunction.LogLevel.isError)
            ' An exception outside the per-attempt handler resets Count to 0 but keeps any items
            ' already added.
            Result.Count = 0
        Finally
            nlist = Nothing
            txXML = Nothing
        End Try
        Return Result
    End Function


End Class
