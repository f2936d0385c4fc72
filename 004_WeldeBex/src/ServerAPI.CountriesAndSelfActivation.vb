' Wraps four calls to the service portal: the country list with age limits, the contact list, a
' check on whether this machine can self-activate, and self-activation itself. Each call builds a
' request body, sends it through postData to a path under PF.servicePortalURL, and parses the
' reply into a result object or into the shared contact list. The country list request is an empty
' JSON object, and the other three requests are XML. Both self-activation calls read machine
' details from PF.SelfActivationInfo, a semicolon-separated list of key:value pairs, after waiting
' briefly for a registry value to appear. API_SelfActivation leaves returned auto-account
' credentials in AutoAccountUserID and AutoAccountUserPassword, and
' UserAgree_CopyAutoAccountToSAPI then moves them into NowUserID and NowUserPassword, so it only
' has an effect after an activation that returned them.
Option Strict Off
Option Explicit On

Imports System.IO
Imports System.Text
Imports System.Xml
Imports Newtonsoft.Json

Partial Public Class ServerAPI

    ''' <summary>
    ''' Raised by API_SelfActivation when a well-formed reply carries a status other than "0" or
    ''' "2"; handlers run synchronously before that method logs and returns.
    ''' </summary>
    Public Event NeedConfigProxy As NeedConfigProxyEventHandler

    ''' <summary>
    ''' Written only by API_IsSelfactivatable, in the gift-box branch where the model is neither a
    ''' motherboard nor matched by PF.IsModelOutGitBox; the other branches write a local variable of
    ''' the same name.
    ''' </summary>
    Dim hi_productname As String

    ''' <summary>
    ''' Filled by API_SelfActivation when the returned user id starts with "@", and emptied again by
    ''' UserAgree_CopyAutoAccountToSAPI once copied.
    ''' </summary>
    Public AutoAccountUserID As String
    Public AutoAccountUserPassword As String

    '測試自動註冊帳號
    Dim TestAutoAccount As Boolean

    ''' <summary>
    ''' Shared by every instance. API_GetContactList creates or clears and refills it only on status
    ''' "0", and returns it unchanged otherwise, which can be Nothing if no earlier call succeeded.
    ''' </summary>
    Friend Shared contact As SortedList

    ''' <summary>
    ''' Returns a result whose ListOfCountry is never Nothing; it maps each country_alpha2 code to
    ''' its agelimit text, while status and errorMsg are copied from top-level scalar properties. An
    ''' empty reply returns the empty list with status unset.
    ''' </summary>
    Public Function API_GetCountryInfoList() As GetCountryInfoList_Return
        Dim ReturnValue As GetCountryInfoList_Return = New GetCountryInfoList_Return
        ReturnValue.ListOfCountry = New SortedList

        Dim SendData As String = ""
        Dim ReturnData As String = ""
        Try
            Dim sb As New StringBuilder()
            Dim sw As New StringWriter(sb)

            ' The writer emits an empty object; if this step throws, SendData stays empty and the
            ' request is still sent.
            Using writer As JsonTextWriter = New JsonTextWriter(sw)
                writer.Formatting = Newtonsoft.Json.Formatting.Indented
                writer.WriteStartObject()
                writer.WriteEndObject()
            End Using

            SendData = sb.ToString

        Catch ex As Exception

        End Try
        Try
            ' Unlike the XML calls below, this request carries the string from makeAuthorizeString
            ' and an empty Hashtable.
            ReturnData = postData(PF.servicePortalURL & "/system/listcountryinfo/", SendData, 10, "", True, makeAuthorizeString(), New Hashtable).Return_XML

            If String.IsNullOrEmpty(ReturnData) Then
                Return ReturnValue
            End If

            ' Json解碼
            Try
                Dim reader As JsonTextReader = New JsonTextReader(New StringReader(ReturnData))
                Dim tmp_name As String = ""
                Dim tmp_value As String = ""

                ' Walks tokens by hand: at each property name the next token decides the path, so
                ' an array is read as country entries and any other token is taken as a scalar
                ' value for status or errorMsg.
                While (reader.Read())
                    If reader.TokenType = JsonToken.PropertyName Then

                        tmp_name = CStr(reader.Value)
                        reader.Read()
                        If reader.TokenType = JsonToken.StartArray Then
                            reader.Read()

                            Dim country_alpha2 As String = ""
                            Dim agelimit As String = ""
                            ' Tokens inside the array are read one at a time across object
                            ' boundaries, so the fields of each object are seen in sequence.
                            ' Example: [{"country_alpha2":"TW","agelimit":"13"}] adds TW→13 when
                            ' the agelimit value is read.
                            While reader.TokenType <> JsonToken.EndArray
                                If reader.TokenType = JsonToken.PropertyName Then

                                    tmp_name = CStr(reader.Value)
                                    reader.Read()
                                    tmp_value = CStr(reader.Value)
                                End If

                                If tmp_name = "country_alpha2" Then
                                    country_alpha2 = tmp_value
                                ElseIf tmp_name = "agelimit" Then
                                    agelimit = tmp_value
                                End If

                                ' A pair is added only once both parts are non-empty, then both
                                ' are reset. A code from an object that lacks agelimit is kept
                                ' until the next code overwrites it. A duplicate code makes
                                ' SortedList.Add throw, which ends parsing with the entries added
                                ' so far kept.
                                If String.IsNullOrEmpty(country_alpha2) Or String.IsNullOrEmpty(agelimit) Then
                                Else
                                    ReturnValue.ListOfCountry.Add(country_alpha2, agelimit)
                                    country_alpha2 = ""
                                    agelimit = ""
                                End If


                                ' Resetting the name after each step stops tokens that are not
                                ' property names, such as StartObject, from being matched against
                                ' the previous name.
                                reader.Read()
                                tmp_name = ""
                                tmp_value = ""
                            End While

                        Else
                            tmp_value = CStr(reader.Value)

                            If tmp_name = "status" Then
                                ReturnValue.status = tmp_value
                            ElseIf tmp_name = "errorMsg" Then
                                ReturnValue.ErrMessage = tmp_value

                            End If
                        End If
                    End If
                    ' Prevents a stale name from pairing with a later value token outside the
                    ' array.
                    tmp_name = ""
                    tmp_value = ""
                End While
            Catch ex As Exception
                ' A JSON error is only logged; whatever was parsed before it is still returned.
                PF.debugLog2("ServerAPI", "API_GetCountryInfoList json:" & ex.Message, PublicFunction.LogLevel.isError)
            End Try


        Catch ex As Exception
            PF.debugLog2("ServerAPI", "API_GetCountryInfoList:" & ex.Message, PublicFunction.LogLevel.isError)
        End Try

        Return ReturnValue
    End Function

    ''' <summary>
    ''' Posts userid, NowUserPassword, service "1" and the current time as XML, with no
    ''' authorization string. On status "0" it rebuilds the shared contact list, and in every other
    ''' case it returns the list as it was.
    ''' </summary>
    Public Function API_GetContactList() As SortedList
        Dim SendData As String = ""
        Dim ReturnData As String = ""

        Dim xmllnode As XmlNodeList = Nothing
        Dim xmldoc2 As XmlDocument = Nothing
        Try
            xmldoc2 = New XmlDocument
            xmldoc2.XmlResolver = Nothing
            Dim root As XmlElement = xmldoc2.CreateElement("getcontactlist")
            xmldoc2.AppendChild(root)

            Dim subele As XmlElement = xmldoc2.CreateElement("userid")
            subele.InnerText = NowUserID
            root.AppendChild(subele)

            subele = xmldoc2.CreateElement("hashpwd")
            subele.InnerText = NowUserPassword
            root.AppendChild(subele)

            subele = xmldoc2.CreateElement("service")
            subele.InnerText = "1"
            root.AppendChild(subele)

            subele = xmldoc2.CreateElement("time")
            ' Under Option Strict Off the date is turned into text with the current culture's
            ' format.
            subele.InnerText = Now()
            root.AppendChild(subele)

            SendData = xmldoc2.OuterXml
            subele = Nothing
            root = Nothing
            xmldoc2 = Nothing

            ReturnData = postData(PF.servicePortalURL & "/member/getcontactlist/", SendData, 10, "", True, "", Nothing).Return_XML

            xmldoc2 = New XmlDocument
            xmldoc2.XmlResolver = Nothing

            ' A reply that is not valid XML throws into the outer handler, so the previous contact
            ' list is returned.
            xmldoc2.LoadXml(ReturnData)
            xmllnode = xmldoc2.SelectNodes("getcontactlist")
            If xmllnode.Count = 0 Then
                'not xml
                PF.debugLog2("ServerAPI", "API_GetContactList No XML Root", PublicFunction.LogLevel.LogLevel_1)
                Return contact
            End If

            If xmllnode.Item(0).SelectNodes("status").Count = 0 Then
                PF.debugLog2("ServerAPI", "API_GetContactList No status", PublicFunction.LogLevel.LogLevel_1)
                Return contact
            End If
            Dim Tstatus As String = xmllnode.Item(0).SelectNodes("status").Item(0).InnerText
            PF.debugLog2("ServerAPI", "API_GetContactList status:" & Tstatus, PublicFunction.LogLevel.Msg)

            Dim i As Integer
            ' Any status other than "0" leaves the shared list untouched.
            If Tstatus = "0" Then
                'Success
                xmllnode = xmllnode.Item(0).SelectNodes("contact")

                ' The list is cleared before refilling, so an exception partway through leaves
                ' only the contacts added before it. Causes include a contact missing a child
                ' element or a repeated userid. That partial list is still returned after logging.
                If contact Is Nothing Then
                    contact = New SortedList
                Else
                    contact.Clear()
                End If

                Dim la As String = ""
                Dim lvb As String = ""

                For i = 0 To xmllnode.Count - 1
                    la = xmllnode.Item(i).SelectNodes("userid").Item(0).InnerText

                    lvb = ""
                    ' Each value packs three fields into one string; a contact with email a@b,
                    ' status 1 and gateway g is stored as "email:a@b;status:1;servicegateway:g"
                    ' under its userid key.
                    lvb = lvb & "email:" & xmllnode.Item(i).SelectNodes("email").Item(0).InnerText
                    lvb = lvb & ";status:" & xmllnode.Item(i).SelectNodes("status").Item(0).InnerText
                    lvb = lvb & ";servicegateway:" & xmllnode.Item(i).SelectNodes("servicegateway").Item(0).InnerText

                    contact.Add(la, lvb)

                Next
            End If
        Catch ex As Exception
            PF.debugLog2("ServerAPI", "API_GetContactList:" & ex.Message, PublicFunction.LogLevel.isError)
        End Try

        xmllnode = Nothing
        xmldoc2 = Nothing
        Return contact
    End Function

    ''' <summary>
    ''' Each credential is moved only when non-empty and then cleared, so calling this before an
    ''' activation that returned credentials, or a second time, leaves NowUserID and NowUserPassword
    ''' unchanged.
    ''' </summary>
    Public Sub UserAgree_CopyAutoAccountToSAPI()
        If AutoAccountUserID <> "" Then
            NowUserID = AutoAccountUserID
            AutoAccountUserID = ""
        End If

        If AutoAccountUserPassword <> "" Then
            NowUserPassword = AutoAccountUserPassword
            AutoAccountUserPassword = ""
        End If
    End Sub

    ''' <summary>
    ''' ReturnState starts at 999. It becomes -999 on an exception, -998 when the reply is not XML
    ''' and contains no "999", -997 when the root element is missing, and otherwise the server's
    ''' status. A reply without a status element keeps 999.
    ''' </summary>
    Public Function API_IsSelfactivatable() As IsSelfactivatable_Return
        TestAutoAccount = False
        Dim ReturnValue As IsSelfactivatable_Return = New IsSelfactivatable_Return
        ReturnValue.ReturnState = 999

        Dim SendData As String = ""
        Dim ReturnData As String = ""
        Dim xmllnode As XmlNodeList = Nothing
        Dim xmldoc2 As XmlDocument = Nothing

        Try
            Dim xl_info As String = PF.SelfActivationInfo
            Dim WaitTiime As Integer = 0

            ' The registry key is opened with CreateSubKey, so it is created when missing. The
            ' loop checks SINFO at most four times with a one-second sleep after each of the first
            ' three misses (about three seconds in all) and refreshes xl_info each time. It then
            ' continues even if SINFO is still empty.
            While Microsoft.Win32.Registry.CurrentUser.CreateSubKey(PF.GetRealProductCurrentUserRegPath("SOFTWARE\OBSAZA\OmniStore\YoStore"), Microsoft.Win32.RegistryKeyPermissionCheck.ReadWriteSubTree).GetValue("SINFO", "") = ""
                WaitTiime = WaitTiime + 1
                If WaitTiime > 3 Then Exit While
                System.Threading.Thread.Sleep(1000)
                xl_info = PF.SelfActivationInfo
            End While

            ' Each entry is split on ":" and only the text between the first and any second colon
            ' is kept as the value. An empty xl_info yields one empty entry, so every field stays
            ' empty. A known key with no colon throws on GetValue(1) and ends in the -999 path.
            Dim str() As String = xl_info.Split(";"c)
            Dim X As Integer

            Dim manufacturer As String = ""
            Dim productname As String = ""
            Dim machineid As String = ""
            Dim uuid As String = ""
            Dim mac As String = ""

            For X = 0 To str.Length - 1
                If str(X).Split(":"c).GetValue(0) = "manufacturer" Then
                    manufacturer = str(X).Split(":"c).GetValue(1)
                ElseIf str(X).Split(":"c).GetValue(0) = "productname" Then
                    productname = str(X).Split(":"c).GetValue(1)
                ElseIf str(X).Split(":"c).GetValue(0) = "machineid" Then
                    machineid = str(X).Split(":"c).GetValue(1)
                ElseIf str(X).Split(":"c).GetValue(0) = "mac" Then
                    mac = str(X).Split(":"c).GetValue(1)
                ElseIf str(X).Split(":"c).GetValue(0) = "uuid" Then
                    uuid = str(X).Split(":"c).GetValue(1)
                End If
            Next

            xmldoc2 = New XmlDocument
            xmldoc2.XmlResolver = Nothing
            Dim root As XmlElement
            Dim subele As XmlElement

            Dim provisionele As XmlElement

            Dim clienttypeele As XmlElement
            Dim clientversionele As XmlElement
            root = xmldoc2.CreateElement("isselfactivatable")
            xmldoc2.AppendChild(root)

            subele = xmldoc2.CreateElement("service")
            If TestAutoAccount Then
                subele.InnerText = "2"
            Else
                subele.InnerText = "1"
            End If
            subele.InnerText = "1"

            root.AppendChild(subele)


            '放入Provision
            provisionele = xmldoc2.CreateElement("provision")
            root.AppendChild(provisionele)

            clienttypeele = xmldoc2.CreateElement("clienttype")
            clienttypeele.InnerText = "0"
            provisionele.AppendChild(clienttypeele)

            clientversionele = xmldoc2.CreateElement("clientversion")
            If TestAutoAccount Then
                clientversionele.InnerText = "2.0.0.0"
            Else
                clientversionele.InnerText = PF.ClientVersion
            End If
            clientversionele.InnerText = PF.ClientVersion

            provisionele.AppendChild(clientversionele)

            '製造商
            clientversionele = xmldoc2.CreateElement("manufacturer")

            If TestAutoAccount Then
                clientversionele.InnerText = "ASUSCLOUD"
            Else
                clientversionele.InnerText = manufacturer
            End If

            provisionele.AppendChild(clientversionele)

            '主機板MODEL
            clientversionele = xmldoc2.CreateElement("productname")

            If TestAutoAccount Then
                clientversionele.InnerText = "SPTEST"
            Else
                Dim hi_productname As String = ""

                ' The productname element gets the parsed model name in the gift-box case and in
                ' the motherboard case. It is sent empty otherwise.
                Dim IsModelMotherboard As PublicFunction.BriveriaModel = PF.CheckBriveriaModel()
                If PF.IsGiftBox Then
                    If IsModelMotherboard = PublicFunction.BriveriaModel.BRIVERIA_MODEL_Motherboard Then
                        PF.debugLog2("ServerAPI", "API_IsSelfactivatable - GiftBox BRIVERIA_MODEL_Motherboard", PublicFunction.LogLevel.Msg)
                        hi_productname = productname
                    Else
                        If PF.IsModelOutGitBox() Then
                            'NB or Unlimited
                            PF.debugLog2("ServerAPI", "API_IsSelfactivatable - GiftBox Model 500GB or Unlimited", PublicFunction.LogLevel.Msg)
                            hi_productname = productname
                        Else
                            hi_productname = productname
                            PF.debugLog2("ServerAPI", "API_IsSelfactivatable - GiftBox", PublicFunction.LogLevel.Msg)
                            Me.hi_productname = productname
                        End If
                    End If

                Else

                    If IsModelMotherboard = PublicFunction.BriveriaModel.BRIVERIA_MODEL_Motherboard Then
                        PF.debugLog2("ServerAPI", "API_IsSelfactivatable - asuswebstorage", PublicFunction.LogLevel.Msg)
                        hi_productname = productname
                    Else
                        'NB
                        PF.debugLog2("ServerAPI", "API_IsSelfactivatable - asuswebstorage -none", PublicFunction.LogLevel.Msg)
                    End If
                End If

                clientversionele.InnerText = hi_productname
            End If

            provisionele.AppendChild(clientversionele)

            '序號
            clientversionele = xmldoc2.CreateElement("machineid")

            If TestAutoAccount Then
                clientversionele.InnerText = "G7N0CJ00H1622A0"
            Else
                clientversionele.InnerText = machineid
            End If

            provisionele.AppendChild(clientversionele)

            clientversionele = xmldoc2.CreateElement("uuid")

            If TestAutoAccount Then
                clientversionele.InnerText = "09642206780134567841"
            Else
                clientversionele.InnerText = uuid
            End If

            provisionele.AppendChild(clientversionele)

            clientversionele = xmldoc2.CreateElement("mac")
            clientversionele.InnerText = mac

            provisionele.AppendChild(clientversionele)

            SendData = xmldoc2.OuterXml
            subele = Nothing
            root = Nothing
            provisionele = Nothing
            xmldoc2 = Nothing

            ' Posted with no authorization string, and the reply text is read from Return_XML.
            ReturnData = postData(PF.servicePortalURL & "/member/isselfactivatable/", SendData, 10, "", False, "", Nothing).Return_XML

            xmldoc2 = New XmlDocument
            xmldoc2.XmlResolver = Nothing

            Try
                ' Parse errors are caught here rather than in the outer handler, so the raw reply
                ' can still be inspected below.
                xmldoc2.LoadXml(ReturnData)
                xmllnode = xmldoc2.SelectNodes("isselfactivatable")
            Catch ex As Exception
                xmllnode = Nothing
                PF.debugLog2("ServerAPI", "API_IsSelfactivatable Return xml:" & ex.Message, PublicFunction.LogLevel.isError)
            End Try

            If xmllnode Is Nothing Then
                ' Logs up to three characters after "<status>" with "<" and "/" removed;
                ' "<status>5</status>" yields "5</", logged as "5". If fewer than three characters
                ' follow, Substring throws and the error is ignored.
                If ReturnData.IndexOf("<status>") >= 0 Then
                    Try
                        PF.debugLog2("ServerAPI", "API_IsSelfactivatable Return :" & ReturnData.Substring(ReturnData.IndexOf("<status>") + 8, 3).Replace("<", "").Replace("/", ""), PublicFunction.LogLevel.isError)
                    Catch ex As Exception

                    End Try
                End If
                ' For a reply that cannot be parsed, any "999" anywhere in the text gives 999;
                ' otherwise -998. PF.SelfActivationInfo is cleared on this path only.
                If ReturnData.IndexOf("999") >= 0 Then
                    ReturnValue.ReturnState = 999
                Else
                    ReturnValue.ReturnState = -998
                End If

                PF.SelfActivationInfo = ""
                Return ReturnValue
            End If

            If xmllnode.Count = 0 Then
                ReturnValue.ReturnState = -997
                'not xml
                PF.debugLog2("ServerAPI", "API_IsSelfactivatable No XML Root", PublicFunction.LogLevel.LogLevel_1)
                Return ReturnValue
            End If

            ' Returning here keeps the initial 999.
            If xmllnode.Item(0).SelectNodes("status").Count = 0 Then
                PF.debugLog2("ServerAPI", "API_IsSelfactivatable No status", PublicFunction.LogLevel.LogLevel_1)

                Return ReturnValue
            End If

            Dim Tstatus As String = xmllnode.Item(0).SelectNodes("status").Item(0).InnerText
            PF.debugLog2("ServerAPI", "API_IsSelfactivatable status:" & Tstatus, PublicFunction.LogLevel.Msg)

            Try
                ' Under Option Strict Off the status text is converted on assignment; if
                ' ReturnState cannot take it, the error is ignored and 999 remains.
                ReturnValue.ReturnState = Tstatus
            Catch ex As Exception

            End Try

            ' On success the three package fields are read in separate handlers, so a missing
            ' element leaves only that field unset.
            If Tstatus = "0" Then
                Try
                    ReturnValue.packagename = xmllnode.Item(0).SelectNodes("packagename").Item(0).InnerText
                Catch ex As Exception

                End Try
                Try
                    ReturnValue.capacity = xmllnode.Item(0).SelectNodes("capacity").Item(0).InnerText
                Catch ex As Exception

                End Try
                Try
                    ReturnValue.duration = xmllnode.Item(0).SelectNodes("duration").Item(0).InnerText
                Catch ex As Exception

                End Try
            ElseIf Tstatus = "2" Then '未註冊無法領取開箱cloud product
                ReturnValue.ReturnState = 2
            Else
                ReturnValue.ReturnState = Tstatus
            End If

        Catch ex As Exception
            ' Any other failure, including a bad key:value entry or a registry error, yields -999.
            ReturnValue.ReturnState = -999
            PF.debugLog2("ServerAPI", "API_IsSelfactivatable:" & ex.Message, PublicFunction.LogLevel.isError)
        End Try

        xmllnode = Nothing
        xmldoc2 = Nothing
        Return ReturnValue
    End Function

    ''' <summary>
    ''' Uses its own codes, distinct from API_IsSelfactivatable. 0 means the initial state or an
    ''' unrecognised status (after raising NeedConfigProxy). 1 means a new "@" account and 2 an
    ''' existing account with a service gateway. 3 means a reply that is not XML or an exception, 4
    ''' server status "2", and 5 a missing root. The result is then forced to 4 unless
    ''' PF.EnableZeroStep is set.
    ''' </summary>
    Public Function API_SelfActivation() As SelfActivation_Return
        TestAutoAccount = False
        Dim ReturnValue As SelfActivation_Return = New SelfActivation_Return
        ReturnValue.ReturnState = 0

        Dim SendData As String = ""
        Dim ReturnData As String = ""
        Dim xmllnode As XmlNodeList = Nothing
        Dim xmldoc2 As XmlDocument = Nothing

        Try
            Dim xl_info As String = PF.SelfActivationInfo
            Dim WaitTiime As Integer = 0

            While Microsoft.Win32.Registry.CurrentUser.CreateSubKey(PF.GetRealProductCurrentUserRegPath("SOFTWARE\OBSAZA\OmniStore\YoStore"), Microsoft.Win32.RegistryKeyPermissionCheck.ReadWriteSubTree).GetValue("SINFO", "") = ""
                WaitTiime = WaitTiime + 1
                If WaitTiime > 3 Then Exit While
                System.Threading.Thread.Sleep(1000)
                xl_info = PF.SelfActivationInfo
            End While

            Dim str() As String = xl_info.Split(";"c)
            Dim X As Integer

            Dim manufacturer As String = ""
            Dim productname As String = ""
            Dim machineid As String = ""
            Dim uuid As String = ""
            Dim mac As String = ""

            For X = 0 To str.Length - 1
                If str(X).Split(":"c).GetValue(0) = "manufacturer" Then
                    manufacturer = str(X).Split(":"c).GetValue(1)
                ElseIf str(X).Split(":"c).GetValue(0) = "productname" Then
                    productname = str(X).Split(":"c).GetValue(1)
                ElseIf str(X).Split(":"c).GetValue(0) = "machineid" Then
                    machineid = str(X).Split(":"c).GetValue(1)
                ElseIf str(X).Split(":"c).GetValue(0) = "mac" Then
                    mac = str(X).Split(":"c).GetValue(1)
                ElseIf str(X).Split(":"c).GetValue(0) = "uuid" Then
                    uuid = str(X).Split(":"c).GetValue(1)
                End If
            Next

            xmldoc2 = New XmlDocument
            xmldoc2.XmlResolver = Nothing
            Dim root As XmlElement
            Dim subele As XmlElement

            Dim provisionele As XmlElement

            Dim clienttypeele As XmlElement
            Dim clientversionele As XmlElement

            root = xmldoc2.CreateElement("selfactivation")
            xmldoc2.AppendChild(root)

            subele = xmldoc2.CreateElement("language")
            subele.InnerText = PF.LanguageSetForServer
            root.AppendChild(subele)

            subele = xmldoc2.CreateElement("service")
            subele.InnerText = "1"
            root.AppendChild(subele)

            subele = xmldoc2.CreateElement("time")
            ' The time is sent as a tick count, unlike the contact list request, which sends
            ' formatted date text.
            subele.InnerText = Now.Ticks
            root.AppendChild(subele)

            '放入Provision
            provisionele = xmldoc2.CreateElement("provision")
            root.AppendChild(provisionele)

            clienttypeele = xmldoc2.CreateElement("clienttype")
            clienttypeele.InnerText = "0"
            provisionele.AppendChild(clienttypeele)

            clientversionele = xmldoc2.CreateElement("clientversion")
            clientversionele.InnerText = PF.ClientVersion
            provisionele.AppendChild(clientversionele)

            '製造商
            clientversionele = xmldoc2.CreateElement("manufacturer")

            If TestAutoAccount Then
                clientversionele.InnerText = "BRIVERIATeK Computer INC."
            Else
                clientversionele.InnerText = manufacturer
            End If

            provisionele.AppendChild(clientversionele)

            '主機板MODEL
            clientversionele = xmldoc2.CreateElement("productname")

            If TestAutoAccount Then
                clientversionele.InnerText = "X580VD"
            Else
                clientversionele.InnerText = productname
            End If


            provisionele.AppendChild(clientversionele)

            '序號
            clientversionele = xmldoc2.CreateElement("machineid")

            If TestAutoAccount Then
                clientversionele.InnerText = "90OAS09B111122367"
            Else
                clientversionele.InnerText = machineid
            End If

            provisionele.AppendChild(clientversionele)

            clientversionele = xmldoc2.CreateElement("uuid")

            If TestAutoAccount Then
                clientversionele.InnerText = "09642206780134567839"
            Else
                clientversionele.InnerText = uuid
            End If

            provisionele.AppendChild(clientversionele)

            clientversionele = xmldoc2.CreateElement("mac")
            clientversionele.InnerText = mac

            provisionele.AppendChild(clientversionele)

            SendData = xmldoc2.OuterXml
            subele = Nothing
            root = Nothing
            provisionele = Nothing
            xmldoc2 = Nothing

            ' Sent the same way as the isselfactivatable request, to the selfactivation path.
            ReturnData = postData(PF.servicePortalURL & "/member/selfactivation/", SendData, 10, "", False, "", Nothing).Return_XML

            xmldoc2 = New XmlDocument
            xmldoc2.XmlResolver = Nothing
            Try
                xmldoc2.LoadXml(ReturnData)
                xmllnode = xmldoc2.SelectNodes("selfactivation")
            Catch ex As Exception
                xmllnode = Nothing
                PF.debugLog2("ServerAPI", "API_SelfActivation Return xml:" & ex.Message, PublicFunction.LogLevel.isError)
            End Try

            If xmllnode Is Nothing Then
                If ReturnData.IndexOf("<status>") >= 0 Then
                    Try
                        PF.debugLog2("ServerAPI", "API_SelfActivation Return :" & ReturnData.Substring(ReturnData.IndexOf("<status>") + 8, 3).Replace("<", "").Replace("/", ""), PublicFunction.LogLevel.isError)
                    Catch ex As Exception

                    End Try
                End If
                ' A reply that cannot be parsed gives 3 here, and PF.SelfActivationInfo is
                ' cleared.
                If ReturnData.IndexOf("999") >= 0 Then
                    ReturnValue.ReturnState = 3
                Else
                    ReturnValue.ReturnState = 3
                End If

                PF.SelfActivationInfo = ""
            ElseIf xmllnode.Count = 0 Then
                ReturnValue.ReturnState = 5
                'not xml
                PF.debugLog2("ServerAPI", "API_SelfActivation No XML Root", PublicFunction.LogLevel.LogLevel_1)
            ElseIf xmllnode.Item(0).SelectNodes("status").Count = 0 Then
                ' A reply without a status element leaves ReturnState at 0 and raises no event.
                PF.debugLog2("ServerAPI", "API_SelfActivation No status", PublicFunction.LogLevel.LogLevel_1)
            Else
                Dim Tstatus As String = xmllnode.Item(0).SelectNodes("status").Item(0).InnerText
                PF.debugLog2("ServerAPI", "API_SelfActivation status:" & Tstatus, PublicFunction.LogLevel.Msg)
                If Tstatus = "0" Then
                    ' A user id starting with "@" marks a newly created automatic account; its id
                    ' and password are kept on this object for UserAgree_CopyAutoAccountToSAPI and
                    ' also returned. An empty or missing userid element throws here and ends with
                    ' 3.
                    If xmllnode.Item(0).SelectNodes("userid").Item(0).InnerText.Substring(0, 1) = "@" Then
                        ReturnValue.ReturnState = 1
                        AutoAccountUserID = xmllnode.Item(0).SelectNodes("userid").Item(0).InnerText
                        AutoAccountUserPassword = xmllnode.Item(0).SelectNodes("userpwd").Item(0).InnerText

                        ReturnValue.Userid = AutoAccountUserID
                        ReturnValue.UserPwd = AutoAccountUserPassword
                    Else
                        ReturnValue.ReturnState = 2
                        ServiceGatewayURL = "http://" & xmllnode.Item(0).SelectNodes("servicegateway").Item(0).InnerText
                        PF.RegkeyServiceGatewayURL = ServiceGatewayURL
                    End If
                ElseIf Tstatus = "2" Then '未註冊無法領取開箱cloud product
                    ReturnValue.ReturnState = 4
                Else
                    ReturnValue.ReturnState = 0
                    ' State 0 together with this event is the only outcome for an unrecognised
                    ' server status.
                    RaiseEvent NeedConfigProxy()
                    PF.debugLog2("ServerAPI", "API_SelfActivation status: " & xmllnode.Item(0).SelectNodes("status").Item(0).InnerText, PublicFunction.LogLevel.LogLevel_1)
                End If
                PF.debugLog2("ServerAPI", "API_SelfActivation ReturnState:" & ReturnValue.ReturnState, PublicFunction.LogLevel.Msg)
            End If

        Catch ex As Exception
            ReturnValue.ReturnState = 3
            PF.debugLog2("ServerAPI", "API_SelfActivation:" & ex.Message, PublicFunction.LogLevel.isError)
        End Try

        ' When EnableZeroStep is off, every earlier outcome is replaced by 4. Credentials already
        ' stored in AutoAccountUserID and AutoAccountUserPassword remain set.
        If PF.EnableZeroStep Then
        Else
            ReturnValue.ReturnState = 4
        End If

        xmllnode = Nothing
        xmldoc2 = Nothing
        Return ReturnValue
    End Function

End Class
