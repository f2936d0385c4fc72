' Builds XML requests for three server calls (summing a folder's size, reading the user's service
' state, and listing access-control entries), posts them with postData, and parses the XML replies
' into return objects. Each public API method runs the same loop: build the request with its _XML
' helper, post it, and load the reply with no XML resolver. It then selects the root element named
' after the call, reads status and fields, and lets CheckTokenByReturnStatus decide whether to go
' round again, up to ConnToServerReTryMaxTime times. The folder-size call reads the shared
' tokenString and etagString fields and writes etagString back from each reply. The ACL listing
' can sign its request with an HMAC-SHA1 authorization string from makeAuthorizeString, and it
' condenses the parsed entries into an MD5 digest so callers can tell when settings change.
Imports System.Web
Imports System.Text.RegularExpressions
Imports System.Security.Cryptography
Imports System.Text
Imports System.Xml

Partial Public Class ServerAPI

#Region "Private Variable"
#End Region


#Region "API SumFolderSize"
    ''' <summary>
    ''' Returns the sumfoldersize request as one XML string with token, scrip, userid and folderid
    ''' children, filled from the shared tokenString, etagString and NowUserID fields plus the
    ''' argument; any exception while building leaves the result as an empty string.
    ''' </summary>
    Private Function API_SumFolderSize_XML(ByVal folderid As String) As String
        Dim retXML = ""
        Dim xmlDoc As XmlDocument, rootNode As XmlElement, newNode As XmlElement

        Try
            xmlDoc = New XmlDocument
            ' Clearing the resolver stops the document from fetching external resources; every
            ' XmlDocument in this class is given the same setting before use.
            xmlDoc.XmlResolver = Nothing

            rootNode = xmlDoc.CreateElement("sumfoldersize")
            xmlDoc.AppendChild(rootNode)

            newNode = xmlDoc.CreateElement("token") : newNode.InnerText = tokenString : rootNode.AppendChild(newNode)
            ' The scrip element carries etagString, which API_SumFolderSize replaces with the
            ' reply's scrip after each exchange that returns one.
            newNode = xmlDoc.CreateElement("scrip", "") : newNode.InnerText = etagString : rootNode.AppendChild(newNode)
            newNode = xmlDoc.CreateElement("userid", "") : newNode.InnerText = NowUserID : rootNode.AppendChild(newNode)
            newNode = xmlDoc.CreateElement("folderid", "") : newNode.InnerText = folderid : rootNode.AppendChild(newNode)

            ' The document has no XML declaration, so OuterXml yields text starting directly at
            ' the sumfoldersize element.
            retXML = xmlDoc.OuterXml
        Catch ex As Exception
        Finally
            newNode = Nothing
            rootNode = Nothing
            xmlDoc = Nothing
        End Try

        Return retXML
    End Function

    ''' <summary>
    ''' Posts a sumfoldersize request for the folder and fills a SumFolderSizeReturn with status,
    ''' file count, folder count and size; when tokenString is empty it leaves through Exit
    ''' Function, returning the function's default value instead of returnValue and never contacting
    ''' the server.
    ''' </summary>
    Public Function API_SumFolderSize(ByVal folderid As String) As SumFolderSizeReturn
        ' The folder ID passed in is replaced by whatever PF.GetRealFolderID maps it to before it
        ' is put into the request.
        folderid = PF.GetRealFolderID(folderid)

        Dim returnValue As New SumFolderSizeReturn

        If Token = "" Then
        End If

        ' An empty scrip is replaced with a fixed starting value so the request always carries a
        ' non-empty one.
        If etagString = "" Then
            etagString = "system.new"
        End If

        If tokenString = "" Then
            Exit Function
        End If

        ' functionName must match the reply's root element for SelectNodes to find it; APIName
        ' only labels log lines.
        Dim APIName As String = "API_SumFolderSize"
        Dim functionName As String = "sumfoldersize"

        Dim input As String = ""
        Dim output As String = ""

        Dim retNode As XmlNodeList = Nothing
        Dim retDoc As XmlDocument = Nothing

        Try
            Dim status As String = ""

            ' Each pass rebuilds the request, so a scrip taken from the previous reply is sent on
            ' the next try; clearing status first means a pass that fails before reading status
            ' hands an empty status to CheckTokenByReturnStatus.
            For i As Integer = 1 To ConnToServerReTryMaxTime
                status = ""
                Try
                    input = API_SumFolderSize_XML(folderid)
                    ' The timeout argument here is 3 * 60 = 180, while the other two calls in this
                    ' file pass 10.
                    output = postData(InfoRelayURL & "/fsentry/sumfoldersize/", input, 3 * 60, "", True, "", Nothing).Return_XML

                    retDoc = New XmlDocument
                    retDoc.XmlResolver = Nothing

                    Try
                        retDoc.LoadXml(output)
                        ' A bare name in SelectNodes on the document only matches the root
                        ' element, so the list holds zero or one node.
                        retNode = retDoc.SelectNodes(functionName)
                    Catch ex1 As Exception
                        PF.debugLog2("ServerAPI", APIName & " return xml:" & ex1.Message, PublicFunction.LogLevel.isError)
                        retNode = Nothing
                    End Try

                    If retNode Is Nothing Then
                        Try
                            ' When the reply is not valid XML, this logs the three characters
                            ' after the first <status> tag with < and / removed, so a reply
                            ' containing <status>12</status> logs 12 and <status>0</status> logs
                            ' 0; any Substring failure is swallowed.
                            PF.debugLog2("ServerAPI", APIName & " Return :" & output.Substring(output.IndexOf("<status>") + 8, 3).Replace("<", "").Replace("/", ""), PublicFunction.LogLevel.isError)
                        Catch ex4 As Exception
                        End Try
                        ' Exit Try leaves only the inner Try block, so control still reaches the
                        ' token check below with an empty status.
                        Exit Try
                    End If

                    If retNode.Count = 0 Then Exit Try

                    ' A reply without a status element is logged, but its scrip is still read
                    ' further down.
                    If retNode.Item(0).SelectNodes("status").Count = 0 Then
                        PF.debugLog2("ServerAPI", "API_sumfoldersize:no status item", PublicFunction.LogLevel.LogLevel_1)
                    Else
                        status = retNode.Item(0).SelectNodes("status").Item(0).InnerText
                        returnValue.status = status

                        ' Counts are copied only when status is 0 and each text passes IsNumeric,
                        ' otherwise that field keeps its earlier value; a missing filecount,
                        ' foldercount or size element throws, and the inner handler then skips the
                        ' scrip update for that pass.
                        If status = "0" Then
                            If IsNumeric(retNode.Item(0).SelectNodes("filecount").Item(0).InnerText) Then returnValue.filecount = retNode.Item(0).SelectNodes("filecount").Item(0).InnerText
                            If IsNumeric(retNode.Item(0).SelectNodes("foldercount").Item(0).InnerText) Then returnValue.foldercount = retNode.Item(0).SelectNodes("foldercount").Item(0).InnerText
                            If IsNumeric(retNode.Item(0).SelectNodes("size").Item(0).InnerText) Then returnValue.size = retNode.Item(0).SelectNodes("size").Item(0).InnerText
                        Else
                            ' Any non-zero status zeroes the three counts, so callers never see
                            ' values left over from an earlier pass.
                            returnValue.filecount = 0
                            returnValue.foldercount = 0
                            returnValue.size = 0
                        End If
                    End If

                    If retNode.Item(0).SelectNodes("scrip").Count = 0 Then
                        PF.debugLog2("ServerAPI", "API_sumfoldersize:no scrip item", PublicFunction.LogLevel.LogLevel_1)
                        Exit Try
                    End If

                    ' The new scrip replaces the shared etagString, which the next request built
                    ' by API_SumFolderSize_XML sends back.
                    etagString = retNode.Item(0).SelectNodes("scrip").Item(0).InnerText

                Catch ex As Exception
                    PF.debugLog2("ServerAPI", "API_sumfoldersize:" & ex.Message, PublicFunction.LogLevel.isError)
                End Try

                ' When CheckTokenByReturnStatus returns False the loop stops and the values parsed
                ' in the last pass are returned.
                If Not CheckTokenByReturnStatus(status, "FirstTry") Then
                    Exit For
                End If
            Next

            retNode = Nothing
            retDoc = Nothing
        Catch ex As Exception
            ' Exceptions inside each pass are caught by the inner handler, so this one only sees
            ' failures outside it; it marks the result -999 with zeroed counts.
            returnValue.status = "-999"
            returnValue.filecount = 0
            returnValue.foldercount = 0
            returnValue.size = 0

            PF.debugLog2("ServerAPI", "API_sumfoldersize:" & ex.Message, PublicFunction.LogLevel.isError)
        Finally
            retNode = Nothing
            retDoc = Nothing
        End Try

        Return returnValue
    End Function
#End Region

#Region "API getuserstate"
    ''' <summary>
    ''' Returns the getuserstate request with the user ID, a fixed serviceid of 1, and the current
    ''' local time in ticks.
    ''' </summary>
    Private Function API_GetUserState_XML() As String
        Dim retXML = ""
        Dim xmlDoc As XmlDocument, rootNode As XmlElement, newNode As XmlElement

        Try
            xmlDoc = New XmlDocument
            xmlDoc.XmlResolver = Nothing

            rootNode = xmlDoc.CreateElement("getuserstate")
            xmlDoc.AppendChild(rootNode)

            newNode = xmlDoc.CreateElement("userid", "") : newNode.InnerText = NowUserID : rootNode.AppendChild(newNode)
            newNode = xmlDoc.CreateElement("serviceid", "") : newNode.InnerText = "1" : rootNode.AppendChild(newNode)
            ' Now.Ticks is a Long, so assigning it to InnerText converts it to its decimal string.
            newNode = xmlDoc.CreateElement("time", "") : newNode.InnerText = Now.Ticks : rootNode.AppendChild(newNode)

            retXML = xmlDoc.OuterXml
        Catch ex As Exception
        Finally
            newNode = Nothing
            rootNode = Nothing
            xmlDoc = Nothing
        End Try

        Return retXML
    End Function

    ''' <summary>
    ''' Asks the service gateway for the user's state and copies status, plus service 1's user state
    ''' and extension start and end times, into a GetUserStateReturn. Its string fields start empty
    ''' so that missing elements leave them as empty strings rather than Nothing.
    ''' </summary>
    Public Function API_GetUserState() As GetUserStateReturn
        Dim returnValue As New GetUserStateReturn
        returnValue.extensionendtime = ""
        returnValue.extensionstarttime = ""
        returnValue.serviceid = ""
        returnValue.userstate = ""
        returnValue.state = ""

        Dim APIName As String = "API_GetUserState"
        Dim functionName As String = "getuserstate"

        Dim input As String = ""
        Dim output As String = ""

        Dim retNode As XmlNodeList = Nothing
        Dim retDoc As XmlDocument = Nothing

        Try
            Dim status As String = ""

            For i As Integer = 1 To ConnToServerReTryMaxTime
                status = ""
                Try
                    input = API_GetUserState_XML()
                    ' Unlike the other calls here, this one goes to ServiceGatewayURL and sends no
                    ' token, only the user ID.
                    output = postData(ServiceGatewayURL & "/member/getuserstate/", input, 10, "", True, "", Nothing).Return_XML

                    retDoc = New XmlDocument
                    retDoc.XmlResolver = Nothing

                    Try
                        retDoc.LoadXml(output)
                        retNode = retDoc.SelectNodes(functionName)
                    Catch ex1 As Exception
                        PF.debugLog2("ServerAPI", APIName & " return xml:" & ex1.Message, PublicFunction.LogLevel.isError)
                        retNode = Nothing
                    End Try

                    If retNode Is Nothing Then
                        Try
                            PF.debugLog2("ServerAPI", APIName & " Return :" & output.Substring(output.IndexOf("<status>") + 8, 3).Replace("<", "").Replace("/", ""), PublicFunction.LogLevel.isError)
                        Catch ex4 As Exception
                        End Try
                        Exit Try
                    End If

                    If retNode.Count = 0 Then Exit Try

                    ' Without a status element the pass ends, and the empty status goes to
                    ' CheckTokenByReturnStatus.
                    If retNode.Item(0).SelectNodes("status").Count = 0 Then
                        Exit Try
                    End If

                    status = retNode.Item(0).SelectNodes("status").Item(0).InnerText
                    returnValue.state = status

                    ' Only the first servicestate element is read. serviceid is stored whatever
                    ' its value, but the user state and times are copied only when it trims to 1,
                    ' so a reply with serviceid 2 yields serviceid 2 with the other three fields
                    ' empty.
                    If status = "0" Then
                        If (retNode.Item(0).SelectNodes("servicestate").Count > 0) Then
                            If (retNode.Item(0).SelectNodes("servicestate").Item(0).SelectNodes("serviceid").Count > 0) Then
                                returnValue.serviceid = retNode.Item(0).SelectNodes("servicestate").Item(0).SelectNodes("serviceid").Item(0).InnerText.Trim()
                                If (retNode.Item(0).SelectNodes("servicestate").Item(0).SelectNodes("serviceid").Item(0).InnerText.Trim() = "1") Then
                                    If (retNode.Item(0).SelectNodes("servicestate").Item(0).SelectNodes("userstate").Count > 0) Then
                                        returnValue.userstate = retNode.Item(0).SelectNodes("servicestate").Item(0).SelectNodes("userstate").Item(0).InnerText.Trim()
                                    Else

                                    End If

                                    If (retNode.Item(0).SelectNodes("servicestate").Item(0).SelectNodes("extensionstarttime").Count > 0) Then
                                        returnValue.extensionstarttime = retNode.Item(0).SelectNodes("servicestate").Item(0).SelectNodes("extensionstarttime").Item(0).InnerText.Trim()
                                    End If
                                    If (retNode.Item(0).SelectNodes("servicestate").Item(0).SelectNodes("extensionendtime").Count > 0) Then
                                        returnValue.extensionendtime = retNode.Item(0).SelectNodes("servicestate").Item(0).SelectNodes("extensionendtime").Item(0).InnerText.Trim()
                                    End If
                                Else

                                End If
                            Else

                            End If
                        Else

                        End If
                    Else

                    End If

                Catch ex As Exception
                    PF.debugLog2("ServerAPI", "API_GetUserState:" & ex.Message, PublicFunction.LogLevel.isError)
                End Try

                If Not CheckTokenByReturnStatus(status, "FirstTry") Then
                    Exit For
                End If
            Next

            retNode = Nothing
            retDoc = Nothing
        Catch ex As Exception

        Finally
            retNode = Nothing
            retDoc = Nothing
        End Try

        Return returnValue
    End Function
#End Region

#Region "API_ListACLs"

    ''' <summary>
    ''' Returns the listacls request with token, taken from Me.Token rather than tokenString, and
    ''' userid; clientset and authorities are added only when non-empty, and when a clientset is
    ''' given API_ListACLs puts the signed authorization string in the authorities slot.
    ''' </summary>
    Private Function API_ListACLs_XML(ByVal clientset As String, ByVal authorities As String) As String
        Dim retXML = ""
        Dim xmlDoc As XmlDocument, rootNode As XmlElement, newNode As XmlElement

        Try
            xmlDoc = New XmlDocument
            xmlDoc.XmlResolver = Nothing

            rootNode = xmlDoc.CreateElement("listacls")
            xmlDoc.AppendChild(rootNode)

            newNode = xmlDoc.CreateElement("token", "") : newNode.InnerText = Me.Token : rootNode.AppendChild(newNode)
            newNode = xmlDoc.CreateElement("userid", "") : newNode.InnerText = NowUserID : rootNode.AppendChild(newNode)
            If Not String.IsNullOrEmpty(clientset) Then
                newNode = xmlDoc.CreateElement("clientset", "") : newNode.InnerText = clientset : rootNode.AppendChild(newNode)
            End If

            If Not String.IsNullOrEmpty(authorities) Then
                newNode = xmlDoc.CreateElement("authorities", "") : newNode.InnerText = authorities : rootNode.AppendChild(newNode)
            End If

            retXML = xmlDoc.OuterXml
        Catch ex As Exception
        Finally
            newNode = Nothing
            rootNode = Nothing
            xmlDoc = Nothing
        End Try

        Return retXML
    End Function

    ''' <summary>
    ''' Builds an authorization string signed with PF.ProductKey, using the current Unix time in
    ''' milliseconds as both timestamp and nonce.
    ''' </summary>
    Public Function makeAuthorizeString() As String
        Dim signature_method = "HMAC-SHA1"
        Dim timestamp As String = Convert.ToString(GetTimestamp(System.DateTime.Now))
        Dim nonce As String = timestamp
        Dim strNonce As New System.Text.StringBuilder
        ' The signed base string has its keys in alphabetical order, with the nonce equal to the
        ' timestamp. For a timestamp of 1500000000000 it reads
        ' nonce=1500000000000&signature_method=HMAC-SHA1&timestamp=1500000000000. After encoding
        ' it becomes
        ' nonce%3D1500000000000%26signature_method%3DHMAC-SHA1%26timestamp%3D1500000000000.
        strNonce.Append("nonce=").Append(nonce).Append("&signature_method=").Append(signature_method).Append("&timestamp=").Append(timestamp)
        ' The URL-encoded base string is what gets signed, and doHMacSH1 returns the signature
        ' already Base64- and URL-encoded.
        Dim strNonce64 As String = UrlEncodeUpperCase(strNonce.ToString())
        Dim ss As String = doHMacSH1(strNonce64, PF.ProductKey)

        Dim AuthorizeStr As New System.Text.StringBuilder
        AuthorizeStr.Append("signature_method=""").Append(signature_method).Append(""",")
        AuthorizeStr.Append("timestamp=""").Append(timestamp).Append(""",")
        AuthorizeStr.Append("nonce=""").Append(nonce).Append(""",")
        AuthorizeStr.Append("signature=""").Append(ss).Append("""")
        ' Quotes are inserted and then all stripped, so the result reads
        ' signature_method=HMAC-SHA1,timestamp=T,nonce=T,signature=S with T the same number twice.
        Return AuthorizeStr.ToString.Replace("""", "")
    End Function

    ''' <summary>
    ''' Works like the parameterless overload, except that the caller supplies the signing key and
    ''' the timestamp; times replaces the computed current time and also serves as the nonce.
    ''' </summary>
    Public Function makeAuthorizeString(ByVal ProductKey As String, ByVal times As String) As String
        Dim signature_method = "HMAC-SHA1"
        Dim timestamp As String = Convert.ToString(GetTimestamp(System.DateTime.Now))
        timestamp = times
        Dim nonce As String = timestamp
        Dim strNonce As New System.Text.StringBuilder
        strNonce.Append("nonce=").Append(nonce).Append("&signature_method=").Append(signature_method).Append("&timestamp=").Append(timestamp)
        Dim strNonce64 As String = UrlEncodeUpperCase(strNonce.ToString())
        Dim ss As String = doHMacSH1(strNonce64, ProductKey)

        Dim AuthorizeStr As New System.Text.StringBuilder
        AuthorizeStr.Append("signature_method=""").Append(signature_method).Append(""",")
        AuthorizeStr.Append("timestamp=""").Append(timestamp).Append(""",")
        AuthorizeStr.Append("nonce=""").Append(nonce).Append(""",")
        AuthorizeStr.Append("signature=""").Append(ss).Append("""")
        Return AuthorizeStr.ToString.Replace("""", "")
    End Function

    ''' <summary>
    ''' Converts a local DateTime to Unix time in milliseconds, returned as a Double with no
    ''' fractional part.
    ''' </summary>
    Public Function GetTimestamp(ByVal now As System.DateTime) As Double
        Dim hours = TimeZone.CurrentTimeZone.GetUtcOffset(System.DateTime.Now).TotalHours
        Dim startTime As New DateTime(1970, 1, 1)
        ' Milliseconds between the given local time, less the zone's UTC offset, and 1970-01-01,
        ' i.e. Unix time in milliseconds. For example, 1970-01-02 00:00:00 in UTC gives 86400000.
        Dim diff = now.Subtract(startTime).TotalMilliseconds - hours * 3600000
        ' Convert.ToInt64 rounds to the nearest whole millisecond, with ties to even, before the
        ' value is widened back to Double.
        diff = Convert.ToInt64(diff)
        Return diff
    End Function

    ''' <summary>
    ''' Signs input with HMAC-SHA1 under the UTF-8 bytes of key, Base64-encodes the 20-byte hash
    ''' into 28 characters, then URL-encodes that so +, / and = become %2B, %2F and %3D.
    ''' </summary>
    Public Function doHMacSH1(ByVal input As String, ByVal key As String) As String
        Dim sb As String = ""

        Dim keyByte As Byte() = Encoding.UTF8.GetBytes(key)

        Dim hmacsh1 As HMACSHA1 = New HMACSHA1(keyByte)

        Dim inputByte As Byte() = hmacsh1.ComputeHash(Encoding.UTF8.GetBytes(input))
        Dim str = Convert.ToBase64String(inputByte)
        sb = UrlEncodeUpperCase(str)

        Return sb
    End Function

    ''' <summary>
    ''' HttpUtility.UrlEncode writes escapes in lowercase hex and spaces as +; the regex uppercases
    ''' each %xx escape, so a=b becomes a%3Db instead of a%3db, and the signature base string and
    ''' signature come out in uppercase-escape form.
    ''' </summary>
    Function UrlEncodeUpperCase(value As String) As String
        Dim str As String = ""
        value = HttpUtility.UrlEncode(value)
        Dim eva As New MatchEvaluator(AddressOf reMatchEvaluator)
        str = Regex.Replace(value, "(%[0-9a-f][0-9a-f])", eva)
        Return str
    End Function

    ''' <summary>
    ''' Match evaluator for UrlEncodeUpperCase; it returns the matched escape in uppercase.
    ''' </summary>
    Private Function reMatchEvaluator(ByVal match As Match) As String
        Return match.ToString.ToUpper
    End Function

    ''' <summary>
    ''' Lists the user's ACL entries into a ListACLsReturn that starts at state -999 with an empty
    ''' list. Each entry becomes an AclReturn, and selected values are concatenated in a fixed order
    ''' and hashed with PF.MD5 into ChangeSeqSetting, so a change in any contributing field changes
    ''' the digest.
    ''' </summary>
    Public Function API_ListACLs(ByVal clientset As String, ByVal authorities As String) As ListACLsReturn
        Dim returnValue As New ListACLsReturn
        returnValue.state = "-999"
        returnValue.AclLists_Count = 0
        returnValue.AclLists = New List(Of AclReturn)

        Dim APIName As String = "API_ListACLs"
        Dim functionName As String = "listacls"

        Dim input As String = ""
        Dim output As String = ""

        Dim retNode As XmlNodeList = Nothing
        Dim retDoc As XmlDocument = Nothing

        Try
            Dim status As String = ""

            For i As Integer = 1 To ConnToServerReTryMaxTime
                status = ""

                Try
                    ' With no clientset, the caller's authorities go into the XML and postData
                    ' gets an empty authorization; with one, a fresh authorization string is made
                    ' each pass and sent both inside the XML and as a postData argument.
                    If String.IsNullOrEmpty(clientset) Then
                        input = API_ListACLs_XML(clientset, authorities)
                        output = postData(InfoRelayURL & "/groupawareentry/listacls/", input, 10, "", True, "", Nothing).Return_XML
                    Else
                        Dim authorizestr As String = ""
                        authorizestr = makeAuthorizeString()
                        input = API_ListACLs_XML(clientset, authorizestr)
                        output = postData(InfoRelayURL & "/groupawareentry/listacls/", input, 10, "", True, authorizestr, Nothing).Return_XML
                    End If

                    retDoc = New XmlDocument
                    retDoc.XmlResolver = Nothing

                    Try
                        retDoc.LoadXml(output)
                        retNode = retDoc.SelectNodes(functionName)
                    Catch ex1 As Exception
                        retNode = Nothing
                    End Try

                    If retNode Is Nothing Then
                        Try
                            PF.debugLog2("ServerAPI", APIName & " Return :" & output.Substring(output.IndexOf("<status>") + 8, 3).Replace("<", "").Replace("/", ""), PublicFunction.LogLevel.isError)
                        Catch ex4 As Exception
                        End Try
                        Exit Try
                    End If

                    If retNode.Count = 0 Then Exit Try

                    If retNode.Item(0).SelectNodes("status").Count = 0 Then
                        Exit Try
                    End If

                    status = retNode.Item(0).SelectNodes("status").Item(0).InnerText
                    returnValue.state = status

                    ' A non-zero status or a reply with no entry elements resets the list to
                    ' empty; ChangeSeqSetting is set only when at least one entry element exists.
                    If status = "0" Then
                        If (retNode.Item(0).SelectNodes("entry").Count > 0) Then
                            Dim Count As Integer
                            ' ChangeSeq collects the contributing text of every entry in document
                            ' order, for the single digest computed after the loop.
                            Dim ChangeSeq As New System.Text.StringBuilder()

                            For Count = 0 To retNode.Item(0).SelectNodes("entry").Count - 1
                                ' A missing required element (userid, entryid, isfolder,
                                ' rawentryname, ispasswordaccess, rootfolderid or isbulletin)
                                ' throws, which drops that entry and logs its index while keeping
                                ' whatever text was already appended to ChangeSeq for it.
                                Try
                                    Dim tmp As New AclReturn

                                    tmp.Surrogates = New ArrayList
                                    tmp.ExtPositive = New ArrayList
                                    tmp.ExtNegative = New ArrayList

                                    tmp.UserID = retNode.Item(0).SelectNodes("entry").Item(Count).SelectNodes("userid").Item(0).InnerText
                                    ChangeSeq.Append(tmp.UserID)
                                    tmp.EntryID = retNode.Item(0).SelectNodes("entry").Item(Count).SelectNodes("entryid").Item(0).InnerText
                                    ChangeSeq.Append(tmp.EntryID)
                                    ' A flag is True only for the exact text 1; any other text,
                                    ' including true or empty, gives False.
                                    tmp.isFolder = IIf(retNode.Item(0).SelectNodes("entry").Item(Count).SelectNodes("isfolder").Item(0).InnerText = "1", True, False)

                                    tmp.RawEntryName = retNode.Item(0).SelectNodes("entry").Item(Count).SelectNodes("rawentryname").Item(0).InnerText

                                    ChangeSeq.Append(tmp.RawEntryName)
                                    tmp.IsPasswordAccess = IIf(retNode.Item(0).SelectNodes("entry").Item(Count).SelectNodes("ispasswordaccess").Item(0).InnerText = "1", True, False)
                                    ' The Boolean is appended as True or False, whereas isFolder
                                    ' is never appended, so a change to isfolder alone leaves the
                                    ' digest unchanged.
                                    ChangeSeq.Append(tmp.IsPasswordAccess.ToString)
                                    Try
                                        tmp.NonMemberPrivilege = retNode.Item(0).SelectNodes("entry").Item(Count).SelectNodes("nonmemberprivilege").Item(0).InnerText
                                        ChangeSeq.Append(tmp.NonMemberPrivilege)
                                    Catch ex As Exception
                                    End Try
                                    ' A missing privilege element sets Privilege to the text FF,
                                    ' and that text is still appended to ChangeSeq.
                                    Try
                                        tmp.Privilege = retNode.Item(0).SelectNodes("entry").Item(Count).SelectNodes("privilege").Item(0).InnerText
                                    Catch ex As Exception
                                        tmp.Privilege = "FF"
                                    End Try
                                    ChangeSeq.Append(tmp.Privilege)
                                    tmp.RootFolderID = retNode.Item(0).SelectNodes("entry").Item(Count).SelectNodes("rootfolderid").Item(0).InnerText
                                    ChangeSeq.Append(tmp.RootFolderID)
                                    tmp.IsBulletin = retNode.Item(0).SelectNodes("entry").Item(Count).SelectNodes("isbulletin").Item(0).InnerText
                                    ChangeSeq.Append(tmp.IsBulletin)
                                    ' A missing markid leaves MarkID at the value AclReturn starts
                                    ' with, and that value is appended all the same.
                                    Try
                                        tmp.MarkID = retNode.Item(0).SelectNodes("entry").Item(Count).SelectNodes("markid").Item(0).InnerText
                                    Catch ex As Exception
                                    End Try
                                    ChangeSeq.Append(tmp.MarkID)

                                    ' The alias is used when present and non-empty; otherwise the
                                    ' raw entry name is used, so an empty alias element also gives
                                    ' the raw name.
                                    Try
                                        tmp.EntryNameOrAlias = retNode.Item(0).SelectNodes("entry").Item(Count).SelectNodes("alias").Item(0).InnerText
                                    Catch ex As Exception
                                        tmp.EntryNameOrAlias = tmp.RawEntryName
                                    End Try

                                    If String.IsNullOrEmpty(tmp.EntryNameOrAlias) Then
                                        tmp.EntryNameOrAlias = tmp.RawEntryName
                                    End If
                                    ChangeSeq.Append(tmp.EntryNameOrAlias)

                                    ' Quota is appended only when it is read successfully; used is
                                    ' never appended, so usage changes alone do not change the
                                    ' digest.
                                    Try
                                        tmp.Quota = retNode.Item(0).SelectNodes("entry").Item(Count).SelectNodes("quota").Item(0).InnerText
                                        ChangeSeq.Append(tmp.Quota.ToString)
                                    Catch ex As Exception
                                        tmp.Quota = 0
                                    End Try
                                    Try
                                        tmp.QuotaUsed = retNode.Item(0).SelectNodes("entry").Item(Count).SelectNodes("used").Item(0).InnerText
                                    Catch ex As Exception
                                        tmp.QuotaUsed = 0
                                    End Try
                                    ' Every surrogates element of the entry is collected in order,
                                    ' with each text also appended to ChangeSeq.
                                    Try
                                        Dim surrogates As XmlNodeList = retNode.Item(0).SelectNodes("entry").Item(Count).SelectNodes("surrogates")
                                        If surrogates.Count > 0 Then
                                            For Each tmpSurrogates As XmlNode In surrogates
                                                tmp.Surrogates.Add(tmpSurrogates.InnerText)
                                                ChangeSeq.Append(tmpSurrogates.InnerText)
                                            Next
                                        End If
                                    Catch ex As Exception
                                    End Try
                                    Try
                                        tmp.FileSizeLimit = retNode.Item(0).SelectNodes("entry").Item(Count).SelectNodes("filesizelimit").Item(0).InnerText
                                        ChangeSeq.Append(tmp.FileSizeLimit.ToString)
                                    Catch ex As Exception
                                        tmp.FileSizeLimit = 0
                                    End Try

                                    ' Each bind element puts its fileext into ExtPositive when
                                    ' ispositive is 1 and into ExtNegative otherwise, appending 1
                                    ' or 0 and then the extension, so binds (1, txt) and (0, exe)
                                    ' add 1txt0exe. A malformed bind ends the loop for that entry
                                    ' but keeps the binds already added.
                                    Try
                                        Dim extbind As XmlNodeList = retNode.Item(0).SelectNodes("entry").Item(Count).SelectNodes("bind")
                                        If extbind.Count > 0 Then
                                            For Each extitem As XmlNode In extbind
                                                If extitem.SelectNodes("ispositive").Item(0).InnerText = "1" Then
                                                    tmp.ExtPositive.Add(extitem.SelectNodes("fileext").Item(0).InnerText)
                                                    ChangeSeq.Append("1")
                                                Else
                                                    tmp.ExtNegative.Add(extitem.SelectNodes("fileext").Item(0).InnerText)
                                                    ChangeSeq.Append("0")
                                                End If
                                                ChangeSeq.Append(extitem.SelectNodes("fileext").Item(0).InnerText)
                                            Next
                                        End If
                                    Catch ex As Exception
                                    End Try
                                    ' The expiry text is parsed by CDate under the current
                                    ' culture; when it is missing or unparsable, a fixed default
                                    ' date is used and nothing is appended.
                                    Try
                                        Dim strexp As String = retNode.Item(0).SelectNodes("entry").Item(Count).SelectNodes("projectexpiredtime").Item(0).InnerText
                                        tmp.projectexpiredtimea = CDate(strexp)
                                        ChangeSeq.Append(strexp)
                                    Catch ex As Exception
                                        tmp.projectexpiredtimea = CDate("2050/01/01 00:00:00")
                                    End Try

                                    ' AclLists_Count grows with each Add and is reset together
                                    ' with the list, so it always equals AclLists.Count.
                                    returnValue.AclLists.Add(tmp)
                                    returnValue.AclLists_Count = returnValue.AclLists_Count + 1
                                Catch ex As Exception
                                    PF.debugLog2("ServerAPI", "API_ListACLs:Get NO." & CStr(Count) & " entry Error:" & ex.Message, PublicFunction.LogLevel.isError)
                                End Try
                            Next
                            ' The digest covers all appended text, including the partial text of
                            ' entries that were dropped.
                            returnValue.ChangeSeqSetting = PF.MD5(ChangeSeq.ToString)
                        Else
                            returnValue.AclLists_Count = 0
                            returnValue.AclLists = New List(Of AclReturn)
                        End If
                    Else
                        returnValue.AclLists_Count = 0
                        returnValue.AclLists = New List(Of AclReturn)
                    End If
                Catch ex As Exception
                    PF.debugLog2("ServerAPI", "API_ListACLs 1:" & ex.Message, PublicFunction.LogLevel.isError)
                End Try

                ' When CheckTokenByReturnStatus returns False the loop stops and the entries
                ' parsed so far are returned.
                If Not CheckTokenByReturnStatus(status, "FirstTry") Then
                    Exit For
                End If
            Next

            retNode = Nothing
            retDoc = Nothing
        Catch ex As Exception
            PF.debugLog2("ServerAPI", "API_ListACLs 2:" & ex.Message, PublicFunction.LogLevel.isError)
        Finally
            retNode = Nothing
            retDoc = Nothing
        End Try

        Return returnValue
    End Function
#End Region

#Region "GetSKU"

    ''' <summary>
    ''' 取得SKU代碼
    ''' </summary>
    Public Function GetSKU() As String
        ' Returns PF.GetSKU's result unchanged.
        Return PF.GetSKU()
    End Function

    ''' <summary>
    ''' Passes DMIFilePath unchanged to PF.GetSkuNumber and returns its result.
    ''' </summary>
    Public Function GetSkuNumber(ByVal DMIFilePath As String) As String
        Return PF.GetSkuNumber(DMIFilePath)
    End Function

#End Region

End Class
