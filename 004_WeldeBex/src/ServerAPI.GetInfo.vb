' Fetches the signed-in member's account and package details from the service gateway and copies
' them into shared fields of ServerAPI and the PF object. Separately, it asks the service portal
' whether a privilege feature is enabled. API_GetInfo builds a small getinfo XML request from
' NowUserID, tokenString and the current time, then posts it. On status 0 it walks the reply to
' fill quota, bandwidth, feature, account-type and team fields, plus a flattened userPInfo string.
' Most field reads sit in their own empty Try, so a missing element leaves that field at its
' earlier value instead of stopping the parse. API_isHasprivilegeEnabled does not touch that state
' and only returns a Boolean.
Imports System.Xml
Imports System.Security.Cryptography
Imports log4net
Partial Public Class ServerAPI

    ''' <summary>
    ''' Set from the third character of Package_attrs after a status 0 reply. A letter that is not
    ''' mapped, such as "t", leaves the value from the previous call in place.
    ''' </summary>
    Public Package_UserGroup As Enum_Package_UserGroup
    ''' <summary>
    ''' Taken from accountinfo/activateddate when an accountinfo element exists, otherwise from a
    ''' top-level activateddate. The text is converted to Date implicitly, so text that cannot be
    ''' parsed leaves the old value.
    ''' </summary>
    Public Package_activateddate As Date
    ''' <summary>
    ''' Only overwritten when the reply carries a sourcetype element, so it keeps the previous
    ''' account's value otherwise.
    ''' </summary>
    Public Package_sourcetype As String
    ''' <summary>
    ''' True only when a feature named ransomware_detection (in any letter case) has enable="1". If
    ''' the feature is absent, the earlier value stays.
    ''' </summary>
    Public Package_ransomware_detection As Boolean
    ''' <summary>
    ''' True when the third character of Package_attrs is "p", "b" or "t", and False for any other
    ''' letter.
    ''' </summary>
    Dim Package_isBusinessAccount As Boolean


    ''' <summary>
    ''' Time of the last call that returned status 0. It starts at the Date default, so the first
    ''' call is never throttled. Failed calls do not update it, so they can be retried at once.
    ''' </summary>
    Dim last_API_GetInfo_Call As Date
    ''' <summary>
    ''' Returns the status text from the reply: "0" on success or when throttled, other codes as the
    ''' server sent them, and "" when there is no user, no status could be read, or an outer
    ''' exception occurred. Field updates happen as side effects only on status 0.
    ''' </summary>
    Public Function API_GetInfo() As String
        Dim o_Return As String = ""
        Dim soap As String = ""
        Dim response As String = ""
        Dim NodeList As XmlNodeList
        Dim xroot As XmlElement
        Dim doc As XmlDocument
        Dim child As XmlElement
        Dim FunName As String = "API_GetInfo"
        ' The request goes to the gateway's member/getinfo path. The reply is expected to have a
        ' root element of the same name, getinfo.
        Dim ServiceURL As String = ServiceGatewayURL & "/member/getinfo/"
        Dim RootName As String = "getinfo"
        Dim targetroot As String = RootName

        ' Without a user id there is nothing to ask for. The info flag and token are cleared so
        ' that later code does not rely on a previous session's data.
        If String.IsNullOrEmpty(NowUserID) Then '200411
            Package_InfoHadGet = False
            tokenString = ""
            PF.debugLog2("ServerAPI", "API_GetInfo:NowUserID is null,return!", PublicFunction.LogLevel.Msg)
            Return ""
        End If

        Try
            Dim tmp_statuscode As String = ""
            ' Each pass makes one request. The loop only continues when CheckTokenByReturnStatus
            ' at the bottom returns True for this pass's status, and stops otherwise.
            For n As Integer = 1 To ConnToServerReTryMaxTime
                tmp_statuscode = ""
                ' If a status 0 reply arrived less than five seconds ago, "0" is returned without
                ' contacting the server. A pass that succeeds and is then retried ends here on the
                ' next pass.
                If DateDiff(DateInterval.Second, last_API_GetInfo_Call, Now) < 5 Then
                    'prevent frequent call
                    o_Return = "0"
                    Return o_Return
                End If

                Try
                    doc = New XmlDocument()

                    ' With no resolver, the XmlDocument will not fetch external DTDs or entities.
                    ' The same is done before loading the reply.
                    doc.XmlResolver = Nothing
                    xroot = doc.CreateElement(RootName)
                    doc.AppendChild(xroot)

                    ' The request body looks like
                    ' <getinfo><userid>…</userid><token>…</token><time>…</time></getinfo>.
                    child = doc.CreateElement("userid", "")
                    child.InnerText = NowUserID
                    xroot.AppendChild(child)

                    child = doc.CreateElement("token")
                    child.InnerText = tokenString
                    xroot.AppendChild(child)

                    child = doc.CreateElement("time", "")
                    ' Now is assigned to a string property, so it is converted with the current
                    ' culture's date format.
                    child.InnerText = Now
                    xroot.AppendChild(child)

                    soap = doc.OuterXml

                    ' The references are released so that doc can be reused below for parsing the
                    ' reply.
                    child = Nothing
                    xroot = Nothing
                    doc = Nothing

                    ' Only the Return_XML part of postData's result is used. The remaining
                    ' arguments are passed unchanged for every attempt.
                    response = postData(ServiceURL, soap, 10, "", True, "", Nothing).Return_XML

                    '20210128 userPInfo
                    userPInfo = ""

                    doc = New XmlDocument()

                    '20211007 dotnet 4.7.2
                    doc.XmlResolver = Nothing
                    Try
                        ' A reply that is not well-formed XML, including an empty one, throws
                        ' here. It is logged, and NodeList is set to Nothing to take the fallback
                        ' logging path.
                        doc.LoadXml(response)
                        ' Selecting "getinfo" from the document node matches only a root element
                        ' with exactly that lowercase name. Any other root gives an empty list
                        ' rather than Nothing.
                        NodeList = doc.SelectNodes(targetroot)
                    Catch ex As Exception
                        PF.debugLog2("ServerAPI", FunName & " return xml:" & ex.Message, PublicFunction.LogLevel.isError)
                        NodeList = Nothing
                    End Try
                    If NodeList Is Nothing Then
                        Try
                            ' Tries to pull a status out of the raw text. The start is
                            ' IndexOf("<status>") + 8, the length of the tag. Three characters are
                            ' taken, then "<" and "/" are removed. For example,
                            ' "<status>20</status>" yields "20</" → "20", and "0</" → "0". If the
                            ' text is too short, the empty Catch ignores it.
                            PF.debugLog2("ServerAPI", FunName & " Return :" & response.Substring(response.IndexOf("<status>") + 8, 3).Replace("<", "").Replace("/", ""), PublicFunction.LogLevel.isError)
                        Catch ex As Exception

                        End Try
                    Else
                        If NodeList.Count = 0 Then
                            PF.debugLog2("ServerAPI", "API_GetInfo No XML Root", PublicFunction.LogLevel.LogLevel_1)
                        Else
                            ' With no status element, the reply is treated as a failed fetch.
                            ' o_Return keeps whatever it held before, which is "" on the first
                            ' pass.
                            If NodeList.Item(0).SelectNodes("status").Count = 0 Then
                                Package_InfoHadGet = False
                                PF.debugLog2("ServerAPI", "API_GetInfo No status", PublicFunction.LogLevel.LogLevel_1)
                            Else
                                tmp_statuscode = NodeList.Item(0).SelectNodes("status").Item(0).InnerText
                                o_Return = tmp_statuscode
                                ' Only status 0 updates the throttle time and the account fields.
                                ' Every other code leaves those fields untouched.
                                If tmp_statuscode = "0" Then
                                    last_API_GetInfo_Call = Now

                                    Package_InfoHadGet = True
                                    ' This read is outside any inner Try. If package or display is
                                    ' missing, the exception reaches the per-attempt Catch, and
                                    ' all field reads below it are skipped for this reply.
                                    PF.FolderID_TopLeaveID = "system." & NodeList.Item(0).SelectNodes("package").Item(0).SelectNodes("display").Item(0).InnerText & ".home"

                                    '20210128 userPInfo
                                    Dim mn As XmlNode
                                    Dim mn1 As XmlNode
                                    Try
                                        ' Builds userPInfo as ";name:text" pairs. Children of
                                        ' package are flattened in, and other top-level elements
                                        ' are added directly. For example,
                                        ' <status>0</status><package><id>5</id></package> gives
                                        ' ";status:0;id:5".
                                        For Each mn In NodeList.Item(0).ChildNodes
                                            If mn.Name = "package" Then
                                                For Each mn1 In mn.ChildNodes
                                                    Try
                                                        userPInfo &= ";" & mn1.Name & ":" & mn1.InnerText
                                                    Catch ex As Exception

                                                    End Try

                                                    Try
                                                        If mn1.Name = "maxbackuppc" Then
                                                            ' The maxbackuppc value is copied into
                                                            ' Backup_MaxBackupPC here while flattening. It is
                                                            ' copied again into Package_maxbackuppc further
                                                            ' down.
                                                            Backup_MaxBackupPC = mn1.InnerText
                                                        End If
                                                    Catch ex As Exception

                                                    End Try

                                                Next
                                            Else
                                                userPInfo &= ";" & mn.Name & ":" & mn.InnerText
                                            End If
                                        Next
                                    Catch ex As Exception

                                    End Try
                                    ' Everything in this block reads from the first package
                                    ' element. Each value is guarded separately, so one missing
                                    ' child does not block the rest.
                                    If NodeList.Item(0).SelectNodes("package").Count > 0 Then
                                        mn = NodeList.Item(0).SelectNodes("package").Item(0)

                                        Try
                                            Package_id = mn.SelectNodes("id").Item(0).InnerText
                                        Catch ex As Exception

                                        End Try
                                        Try
                                            Package_display = mn.SelectNodes("display").Item(0).InnerText
                                        Catch ex As Exception

                                        End Try
                                        Try
                                            ' This sets the class's own FolderID_TopLeaveID to the
                                            ' same "system.<display>.home" form already given to
                                            ' PF above.
                                            FolderID_TopLeaveID = "system." & mn.SelectNodes("display").Item(0).InnerText & ".home"
                                        Catch ex As Exception

                                        End Try


                                        '20220217
                                        Try
                                            ' A value that is not numeric, such as an empty
                                            ' string, becomes 0. A missing capacity element throws
                                            ' instead, leaving both Package_capacity and
                                            ' PF.AccountInfo_capacity unchanged.
                                            If (IsNumeric(mn.SelectNodes("capacity").Item(0).InnerText)) Then
                                                Package_capacity = (mn.SelectNodes("capacity").Item(0).InnerText)
                                            Else
                                                Package_capacity = 0
                                            End If
                                            PF.AccountInfo_capacity = Package_capacity
                                        Catch ex As Exception

                                        End Try

                                        Try
                                            Package_uploadbandwidth = mn.SelectNodes("uploadbandwidth").Item(0).InnerText
                                        Catch ex As Exception

                                        End Try
                                        Try
                                            Package_downloadbandwidth = mn.SelectNodes("downloadbandwidth").Item(0).InnerText
                                        Catch ex As Exception

                                        End Try
                                        Try
                                            Package_upload = mn.SelectNodes("upload").Item(0).InnerText
                                        Catch ex As Exception

                                        End Try
                                        Try
                                            Package_download = mn.SelectNodes("download").Item(0).InnerText
                                        Catch ex As Exception

                                        End Try
                                        Try
                                            Package_concurrentsession = mn.SelectNodes("concurrentsession").Item(0).InnerText
                                        Catch ex As Exception

                                        End Try


                                        '20220217
                                        Try
                                            ' This follows the same rule as capacity. A
                                            ' non-numeric value gives 0, and a missing element
                                            ' leaves the old values in both places.
                                            If (IsNumeric(mn.SelectNodes("maxfilesize").Item(0).InnerText)) Then
                                                Package_maxfilesize = (mn.SelectNodes("maxfilesize").Item(0).InnerText)
                                            Else
                                                Package_maxfilesize = 0
                                            End If
                                            PF.AccountInfo_maxfilesize = Package_maxfilesize
                                        Catch ex As Exception

                                        End Try

                                        Try
                                            Package_sharegroup = mn.SelectNodes("sharegroup").Item(0).InnerText
                                        Catch ex As Exception

                                        End Try
                                        Try
                                            Package_hasencryption = mn.SelectNodes("hasencryption").Item(0).InnerText
                                        Catch ex As Exception

                                        End Try
                                        Try
                                            ' Package_expire is copied to PF only if the read
                                            ' succeeds, so the two stay in step.
                                            Package_expire = mn.SelectNodes("expire").Item(0).InnerText
                                            PF.AccountInfo_expire = Package_expire
                                        Catch ex As Exception

                                        End Try
                                        Try
                                            Package_maxbackuppc = mn.SelectNodes("maxbackuppc").Item(0).InnerText
                                        Catch ex As Exception

                                        End Try

                                        Try
                                            Dim nds As XmlNodeList = mn.SelectNodes("featurelist")
                                            ' Every feature element under the first featurelist is
                                            ' checked against two names. A feature with no name or
                                            ' enable attribute throws inside its own Try and is
                                            ' skipped.
                                            For n2 As Integer = 0 To nds.Item(0).SelectNodes("feature").Count - 1
                                                Try
                                                    ' The name must match exactly, including case. Any
                                                    ' enable value other than "0" counts as allowed, so
                                                    ' a missing or odd value is read as True.
                                                    If nds.Item(0).SelectNodes("feature").Item(n2).Attributes("name").Value = "Create_Public_Share" Then
                                                        If nds.Item(0).SelectNodes("feature").Item(n2).Attributes("enable").Value = "0" Then
                                                            Package_Create_Public_Share = False
                                                        Else
                                                            Package_Create_Public_Share = True
                                                        End If
                                                    End If
                                                Catch ex As Exception

                                                End Try
                                                '20210108
                                                Try
                                                    ' Unlike the share feature, the name here is
                                                    ' lowercased before comparing, and only enable="1"
                                                    ' turns the flag on.
                                                    If nds.Item(0).SelectNodes("feature").Item(n2).Attributes("name").Value.ToLower = "ransomware_detection" Then
                                                        If nds.Item(0).SelectNodes("feature").Item(n2).Attributes("enable").Value = "1" Then
                                                            Package_ransomware_detection = True
                                                        Else
                                                            Package_ransomware_detection = False
                                                        End If
                                                    End If
                                                Catch ex As Exception

                                                End Try
                                            Next
                                        Catch ex As Exception

                                        End Try

                                        If mn.SelectNodes("packageattrs").Count > 0 Then
                                            Try
                                                Package_attrs = mn.SelectNodes("packageattrs").Item(0).InnerText
                                            Catch ex As Exception

                                            End Try
                                        End If

                                    End If

                                    If NodeList.Item(0).SelectNodes("diskfreespace").Count > 0 Then
                                        Try
                                            Package_HomeCloud_diskfreespace = NodeList.Item(0).SelectNodes("diskfreespace").Item(0).InnerText
                                        Catch ex As Exception

                                        End Try
                                    End If

                                    If NodeList.Item(0).SelectNodes("sourcetype").Count > 0 Then
                                        Try
                                            Package_sourcetype = NodeList.Item(0).SelectNodes("sourcetype").Item(0).InnerText
                                        Catch ex As Exception

                                        End Try
                                    End If


                                    ' Sharing is turned off only when both conditions hold:
                                    ' sharegroup is "0" and public shares are disallowed. Either
                                    ' one alone keeps PF.PackageCanShare True. And evaluates both
                                    ' sides, so this works even when Package_sharegroup is
                                    ' Nothing.
                                    If Package_sharegroup = "0" And Package_Create_Public_Share = False Then
                                        PF.PackageCanShare = False
                                    Else
                                        PF.PackageCanShare = True
                                    End If

                                    '20220217
                                    Try
                                        ' The same numeric-or-zero rule applies to used and free
                                        ' capacity. These values are read from the root element,
                                        ' not from package.
                                        If (IsNumeric(NodeList.Item(0).SelectNodes("usedcapacity").Item(0).InnerText)) Then
                                            Package_usedCapacity = NodeList.Item(0).SelectNodes("usedcapacity").Item(0).InnerText
                                        Else
                                            Package_usedCapacity = 0
                                        End If
                                        PF.AccountInfo_usedcapacity = Package_usedCapacity
                                    Catch ex As Exception

                                    End Try
                                    Try
                                        If (IsNumeric(NodeList.Item(0).SelectNodes("freecapacity").Item(0).InnerText)) Then
                                            Package_freeCapacity = (NodeList.Item(0).SelectNodes("freecapacity").Item(0).InnerText)
                                        Else
                                            Package_freeCapacity = 0
                                        End If
                                        PF.AccountInfo_freecapacity = Package_freeCapacity
                                    Catch ex As Exception

                                    End Try

                                    Try
                                        ' Any value other than "1" gives 2. A missing element
                                        ' throws and leaves the previous value.
                                        If NodeList.Item(0).SelectNodes("isemailconfirmed").Item(0).InnerText = "1" Then
                                            Package_isemailconfirmed = 1
                                        Else
                                            Package_isemailconfirmed = 2
                                        End If
                                    Catch ex As Exception

                                    End Try
                                    ' This line is not guarded by its own Try. If Package_attrs
                                    ' has fewer than three characters, the exception ends
                                    ' processing of this reply, and the team, activation-date and
                                    ' team-folder reads below are skipped. For example, "xxB…"
                                    ' lowercases to "b", which maps to Business.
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
                                    ' "t" marks a team account. Only for "t" is teaminfo consulted
                                    ' to decide whether the user is an administrator.
                                    If Package_attrs.ToLower.Substring(2, 1) = "p" Then
                                        Package_isBusinessAccount = True
                                    ElseIf Package_attrs.ToLower.Substring(2, 1) = "b" Then
                                        Package_isBusinessAccount = True
                                    ElseIf Package_attrs.ToLower.Substring(2, 1) = "t" Then
                                        Package_isBusinessAccount = True
                                        Try
                                            ' The member type is reset first, so a missing or
                                            ' malformed teaminfo gives None rather than the
                                            ' previous account's role.
                                            Package_Team_MemberType = Type_TeamMemberType.None

                                            If NodeList.Item(0).SelectNodes("teaminfo").Count > 0 Then
                                                '20190903
                                                Try
                                                    ' isadministrator "1" gives Admin, and any other
                                                    ' value gives Member. When there is no
                                                    ' isadministrator element, the result is None.
                                                    If NodeList.Item(0).SelectNodes("teaminfo").Item(0).SelectNodes("isadministrator").Count > 0 Then
                                                        If NodeList.Item(0).SelectNodes("teaminfo").Item(0).SelectNodes("isadministrator").Item(0).InnerText = "1" Then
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
                                        Package_isBusinessAccount = False
                                    End If

                                    '20201104
                                    Try
                                        If NodeList.Item(0).SelectNodes("accountinfo").Count > 0 Then
                                            ' When an accountinfo element exists but has no
                                            ' activateddate, the access throws. In that case the
                                            ' top-level fallback is not tried.
                                            Package_activateddate = NodeList.Item(0).SelectNodes("accountinfo").Item(0).SelectNodes("activateddate").Item(0).InnerText
                                        Else
                                            Package_activateddate = NodeList.Item(0).SelectNodes("activateddate").Item(0).InnerText
                                        End If
                                    Catch ex As Exception
                                    End Try

                                    '20220202
                                    Try
                                        If NodeList.Item(0).SelectNodes("teamfolderid").Count > 0 Then
                                            ' The team folder id and team admin are copied to PF
                                            ' only when present. An absent element keeps the
                                            ' earlier value.
                                            PF.TeamFolder_TeamFolderID = NodeList.Item(0).SelectNodes("teamfolderid").Item(0).InnerText
                                        End If
                                    Catch ex As Exception
                                    End Try

                                    '20220202
                                    Try
                                        If NodeList.Item(0).SelectNodes("teamadmin").Count > 0 Then
                                            PF.TeamFolder_TeamFolderUserID = NodeList.Item(0).SelectNodes("teamadmin").Item(0).InnerText
                                        End If
                                    Catch ex As Exception
                                    End Try


                                ElseIf tmp_statuscode = "2" Then
                                    ' Status 2 and status 20 are handled the same way here. The
                                    ' token is cleared after CheckTokenByReturnStatus has seen it,
                                    ' and the same status is passed to that function again at the
                                    ' bottom of the loop.
                                    CheckTokenByReturnStatus(tmp_statuscode, "FirstTry")
                                    Package_InfoHadGet = False
                                    tokenString = ""
                                ElseIf tmp_statuscode = "20" Then 'expired
                                    CheckTokenByReturnStatus(tmp_statuscode, "FirstTry")
                                    Package_InfoHadGet = False
                                    tokenString = ""
                                Else
                                    ' Any other non-zero status only clears the info flag. The
                                    ' code is still returned to the caller through o_Return.
                                    Package_InfoHadGet = False
                                End If
                            End If
                        End If
                    End If
                Catch ex As Exception
                    ' Any error in building, posting or parsing ends this attempt without changing
                    ' o_Return. The retry decision below still runs.
                    PF.debugLog2("ServerAPI", "API_GetInfo:" & ex.Message, PublicFunction.LogLevel.isError)
                End Try
                ' tmp_statuscode is "" when no status could be read, so the retry decision also
                ' covers parse and network failures. A True result starts another pass, up to
                ' ConnToServerReTryMaxTime passes.
                If CheckTokenByReturnStatus(tmp_statuscode, "FirstTry") = True Then
                Else
                    Exit For
                End If

            Next
            NodeList = Nothing
            doc = Nothing
        Catch ex As Exception
            o_Return = ""
            PF.debugLog2("ServerAPI", "API_GetInfo:" & ex.Message, PublicFunction.LogLevel.isError)
        End Try
        ' If every pass runs without an early return, this is the status from the last pass.
        Return o_Return
    End Function

    ''' <summary>
    ''' Asks the service portal whether a privilege feature is enabled. Returns True only for a
    ''' well-formed reply whose status is "0" and whose enable element is "1". Every other case
    ''' returns False.
    ''' </summary>
    Public Function API_isHasprivilegeEnabled() As Boolean
        Dim o_Ret As Boolean = False
        Dim soap As String = ""
        Dim response As String = ""
        Dim NodeList As XmlNodeList
        Dim FunName As String = "API_isHasprivilegeEnabled"
        Dim RootName As String = "ishasprivilegeenabled"
        Dim targetroot As String = RootName

        ' The whole reply is lowercased before parsing. This makes tag names and values
        ' case-insensitive, and means the root must read "ishasprivilegeenabled" after
        ' lowercasing.
        response = PF.SimplyGet(PF.servicePortalURL & "/member/ishasprivilegeenabled/")
        response = response.ToLower

        Dim doc1 As New XmlDocument()
        doc1.XmlResolver = Nothing

        ' An empty reply is not returned early. It falls through to LoadXml, which throws, and the
        ' result stays False.
        If response = "" Then
            o_Ret = False
        End If

        Try
            doc1.LoadXml(response)
            NodeList = doc1.SelectNodes(targetroot)
        Catch ex As Exception
            PF.debugLog2("ServerAPI", FunName & " return xml:" & ex.Message, PublicFunction.LogLevel.isError)
            NodeList = Nothing
        End Try
        If NodeList Is Nothing Then
            Try
                ' Uses the same three-character status extraction as API_GetInfo, only for
                ' logging. The returned value is unaffected.
                PF.debugLog2("ServerAPI", FunName & " Return :" & response.Substring(response.IndexOf("<status>") + 8, 3).Replace("<", "").Replace("/", ""), PublicFunction.LogLevel.isError)
            Catch ex As Exception

            End Try
        Else
            If NodeList.Count = 0 Then
                PF.debugLog2("ServerAPI", FunName & " No XML Root", PublicFunction.LogLevel.LogLevel_1)
                o_Ret = False
            Else
                Try
                    If NodeList.Item(0).SelectNodes("status").Count = 0 Then
                        PF.debugLog2("ServerAPI", FunName & " No status", PublicFunction.LogLevel.LogLevel_1)
                        o_Ret = False
                    Else
                        Dim tmp_statuscode As String = NodeList.Item(0).SelectNodes("status").Item(0).InnerText
                        PF.debugLog2("ServerAPI", FunName & " status:" & tmp_statuscode, PublicFunction.LogLevel.Msg)
                        If tmp_statuscode = "0" Then
                            ' If the status is "0" but there is no enable element, this access
                            ' throws. The Catch logs it, and o_Ret stays False.
                            If NodeList.Item(0).SelectNodes("enable").Item(0).InnerText = "1" Then
                                o_Ret = True
                            Else
                                o_Ret = False
                            End If
                        Else
                            o_Ret = False
                        End If
                    End If

                Catch ex As Exception
                    PF.debugLog2("ServerAPI", FunName & " XML Err:" & ex.Message, PublicFunction.LogLevel.LogLevel_1)
                End Try
            End If
        End If

        Return o_Ret
    End Function


End Class
