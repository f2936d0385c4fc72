' Wraps several server calls about shared folders and file-system entries. Each public method
' builds a small XML request through its private *_XML builder, posts it to a path under
' InfoRelayURL, parses the XML reply and copies the reply's fields into its result. Most builders
' send the shared etagString as the scrip element, and every reply that carries a scrip overwrites
' etagString, so the next request from any of these methods sends the latest value. Each call is
' repeated up to ConnToServerReTryMaxTime times, with CheckTokenByReturnStatus deciding from the
' last status whether another attempt is made, and a status of "0" counts as success.
Imports System.Text


Imports System.Xml
Imports System.IO
Imports System.Security.AccessControl

Partial Public Class ServerAPI

    ''' <summary>
    ''' Seeds firstTry in API_Propfind, API_GetEntryPath and API_GetEntryInfo, so its value is what
    ''' CheckTokenByReturnStatus sees before the first attempt of each of those calls.
    ''' </summary>
    Private FirstTryString As String

#Region "Sharefolder"
    ''' <summary>
    ''' Fetches the shared folder list and hands back the folder nodes under the reply's
    ''' getsharedfolderlist root. Unlike the other calls here, each attempt is made first and
    ''' CheckTokenByReturnStatus is asked afterwards: True starts another attempt and False ends the
    ''' loop, so result reflects the last attempt made.
    ''' </summary>
    Public Function API_GetSharedFolderList(ByRef FolderNodes As XmlNodeList) As Boolean
        ' result starts False and is set True only by a "0" status. An empty, unparsable or
        ' rootless reply therefore returns False, and FolderNodes is assigned only when the
        ' status is "0".
        Dim result As Boolean = False
        ' Without a token no request is sent and the caller gets False.
        If Token(10) = "" Then
            Return False
        End If
        Dim tmpXMLString As String = ""
        Dim tmpURL As String = ""
        Dim ResultXMLString As String = ""
        Dim rootlist As XmlNodeList = Nothing
        Dim ClassName As String = "API_GetSharedFolderList"
        Dim xmlRootName As String = "getsharedfolderlist"
        Dim xmlDoc As XmlDocument = Nothing
        Try
            Dim firstTry As String = ""
            For iCount As Integer = 1 To ConnToServerReTryMaxTime
                ' Reset on every attempt, so a reply without a status, or one that fails to parse,
                ' leaves firstTry empty for the check at the end of that attempt.
                firstTry = ""
                Try
                    tmpXMLString = API_GetSharedFolderList_XML()
                    tmpURL = InfoRelayURL & "/folder/getsharedfolderlist/"
                    ResultXMLString = postData(tmpURL, tmpXMLString, 10, "", True, "", Nothing).Return_XML

                    xmlDoc = New XmlDocument
                    ' With XmlResolver set to Nothing, LoadXml does not fetch external DTDs or
                    ' entities that the reply may reference.
                    xmlDoc.XmlResolver = Nothing
                    Try
                        xmlDoc.LoadXml(ResultXMLString)
                        ' SelectNodes with a plain name on the document matches only a root
                        ' element of that name, so a reply with another root gives an empty list,
                        ' not Nothing.
                        rootlist = xmlDoc.SelectNodes(xmlRootName)
                    Catch ex As Exception
                        PF.debugLog2("ServerAPI", ClassName + " return xml:" + ex.Message, PublicFunction.LogLevel.isError)
                        ' rootlist is Nothing only when LoadXml threw, which sends control to the
                        ' raw-text status log below.
                        rootlist = Nothing
                    End Try
                    If rootlist Is Nothing Then
                        Try
                            ' Pulls a rough status from the raw text: the three characters after
                            ' "<status>" with "<" and "/" removed. "<status>-5</status>" gives
                            ' "-5<" and then "-5"; "<status>0</status>" gives "0</" and then "0".
                            ' Any exception from Substring, for example on a reply that is too
                            ' short, is swallowed.
                            PF.debugLog2("ServerAPI", ClassName + " Return :" + ResultXMLString.Substring(ResultXMLString.IndexOf("<status>") + 8, 3).Replace("<", "").Replace("/", ""), PublicFunction.LogLevel.isError)
                        Catch ex As Exception

                        End Try

                    Else
                        If rootlist.Count = 0 Then
                            ' Exit Try leaves the inner Try without reading status or scrip, so
                            ' firstTry stays empty and result stays as it was.
                            Exit Try
                        End If
                        If rootlist.Item(0).SelectNodes("status").Count = 0 Then
                            PF.debugLog2("ServerAPI", "API_GetSharedFolderList no status item", PublicFunction.LogLevel.LogLevel_1)
                        Else
                            ' Only the first status element is read; a reply with several uses the
                            ' first.
                            firstTry = rootlist.Item(0).SelectNodes("status").Item(0).InnerText
                            If firstTry = "0" Then
                                ' FolderNodes holds the folder children of the root, which may be
                                ' an empty list when the status is "0" but no folder elements are
                                ' present.
                                FolderNodes = rootlist.Item(0).SelectNodes("folder")
                                result = True
                            Else
                                result = False
                            End If

                        End If
                        ' The scrip is stored whatever the status, so a failing reply still
                        ' refreshes etagString for the next request.
                        If rootlist.Item(0).SelectNodes("scrip").Count = 0 Then
                            PF.debugLog2("ServerAPI", "API_GetSharedFolderList no scrip item", PublicFunction.LogLevel.LogLevel_1)
                        Else
                            etagString = rootlist.Item(0).SelectNodes("scrip").Item(0).InnerText
                        End If

                    End If

                Catch ex As Exception
                    PF.debugLog2("ServerAPI", "API_GetSharedFolderList:" + ex.Message, PublicFunction.LogLevel.isError)
                End Try
                ' The check runs after the attempt here, on the status just received or on "" when
                ' none was read.
                If CheckTokenByReturnStatus(firstTry, "FirstTry") Then
                    Continue For
                Else
                    Exit For
                End If
            Next
            rootlist = Nothing
            xmlDoc = Nothing
        Catch ex As Exception
            ' Only exceptions outside the per-attempt Try reach this point, and they force False
            ' even if an earlier attempt had set result to True.
            result = False
            PF.debugLog2("ServerAPI", "API_GetSharedFolderList:" + ex.Message, PublicFunction.LogLevel.isError)
        Finally
            rootlist = Nothing
            xmlDoc = Nothing
        End Try
        Return result
    End Function
#End Region

#Region "Propfind Other UserFolder 20170329"
    ''' <summary>
    ''' Builds the propfind request body: root propfind with token, scrip, userid, parent, find and
    ''' type children in that order. Any exception is swallowed and the empty myReturnXML is
    ''' returned, so the caller then posts an empty body.
    ''' </summary>
    Private Function API_Propfind_XML(ByVal ParentID As String, ByVal Display As String, ByVal ItemType As FItemType) As String
        Dim myReturnXML As String = ""
        Try
            Dim xmlDoc As XmlDocument = New XmlDocument()
            xmlDoc.XmlResolver = Nothing
            Dim RootXML As XmlElement = xmlDoc.CreateElement("propfind")
            xmlDoc.AppendChild(RootXML)

            Dim NewElement As XmlElement
            NewElement = xmlDoc.CreateElement("token")
            NewElement.InnerText = Me.Token(10)
            RootXML.AppendChild(NewElement)

            ' Passing "" as the namespace URI gives the same unqualified element as the
            ' one-argument CreateElement used for token.
            NewElement = xmlDoc.CreateElement("scrip", "")
            NewElement.InnerText = etagString
            RootXML.AppendChild(NewElement)

            NewElement = xmlDoc.CreateElement("userid", "")
            NewElement.InnerText = Me.NowUserID
            RootXML.AppendChild(NewElement)

            NewElement = xmlDoc.CreateElement("parent", "")
            NewElement.InnerText = ParentID
            RootXML.AppendChild(NewElement)

            NewElement = xmlDoc.CreateElement("find", "")
            ' The display name is sent as Base64 of its UTF-8 bytes, so markup characters and
            ' non-ASCII text travel as plain ASCII; for example "ab" becomes "YWI=".
            NewElement.InnerText = Convert.ToBase64String(UTF8Encoding.UTF8.GetBytes(Display))
            RootXML.AppendChild(NewElement)

            NewElement = xmlDoc.CreateElement("type", "")
            ' Maps FItemType to the server's type strings; a value outside these three leaves the
            ' type element empty.
            If ItemType = FItemType.File Then
                NewElement.InnerText = "system.file"
            ElseIf ItemType = FItemType.Folder Then
                NewElement.InnerText = "system.folder"
            ElseIf ItemType = FItemType.unknown Then
                NewElement.InnerText = "system.unknown"
            End If

            RootXML.AppendChild(NewElement)

            myReturnXML = xmlDoc.OuterXml

        Catch ex As Exception

        End Try
        Return myReturnXML
    End Function
    ''' <summary>
    ''' Looks up the entry named Display under ParentID and returns its type, id, encryption flag,
    ''' times and size. The result starts with FType unknown and status "-999", which is what the
    ''' caller gets when the parent is rejected or the token is empty; after a reply with a status,
    ''' status carries the server's last code.
    ''' </summary>
    Public Function API_Propfind(ByVal ParentID As String, ByVal Display As String, ByVal ItemType As FItemType) As PropfindReturn
        ' The parent id is converted by PF.GetRealFolderID first, so the checks below and the
        ' request both use the converted value.
        ParentID = PF.GetRealFolderID(ParentID)
        Dim myReturn As New PropfindReturn With {.FType = FItemType.unknown, .status = "-999"}
        ' Assigning the function name now makes myReturn the value returned by every later plain
        ' Return and by falling off the end.
        API_Propfind = myReturn
        ' Only numeric ids of -30 or more go on: "-31" is logged and rejected, "-30" and "125"
        ' pass, and "abc" is logged as not numeric and rejected.
        If IsNumeric(ParentID) Then
            If CInt(ParentID) < -30 Then
                PF.debugLog2("InternetAPI", "API_Propfind Error ParentID value error:" + ParentID, PublicFunction.LogLevel.isError)
                Return myReturn
            End If
        Else
            PF.debugLog2("InternetAPI", "API_Propfind Error ParentID is not Numeric:" + ParentID, PublicFunction.LogLevel.isError)
            Return myReturn
        End If

        Dim ClassName As String = "API_Propfind"
        Dim xmlnodename As String = "propfind"
        Dim myPostURL As String = ""
        myPostURL = InfoRelayURL & "/find/propfind/"
        If Token(10) = "" Then
            Return myReturn
        End If
        Dim tmpXMLString As String = ""
        Dim ReturnXML_Up As String = ""
        Dim rootlist As XmlNodeList = Nothing
        Dim xmlDoc As XmlDocument = Nothing
        Dim firstTry As String = FirstTryString
        For iCount As Integer = 1 To ConnToServerReTryMaxTime

            Try
                ' The check runs before each attempt here: when it returns False for the current
                ' firstTry, the pass sends nothing and the loop moves on, so that pass uses up one
                ' of the attempts.
                If CheckTokenByReturnStatus(firstTry, "FirstTry") Then
                    tmpXMLString = API_Propfind_XML(ParentID, Display, ItemType)
                    Try
                        ' A failed post is only logged; on the first attempt ReturnXML_Up is then
                        ' "", LoadXml fails and the inner Catch below logs it.
                        ReturnXML_Up = postData(myPostURL, tmpXMLString, 10, "", True, "", Nothing).Return_XML
                    Catch ex As Exception
                        PF.debugLog2("InternetAPI", ClassName + " Error:" + ex.Message, PublicFunction.LogLevel.isError)
                    End Try
                    xmlDoc = New XmlDocument()
                    xmlDoc.XmlResolver = Nothing
                    Try
                        xmlDoc.LoadXml(ReturnXML_Up)
                        rootlist = xmlDoc.SelectNodes(xmlnodename)
                    Catch ex As Exception
                        PF.debugLog2("ServerAPI", ClassName + " return xml:" + ex.Message, PublicFunction.LogLevel.isError)
                        rootlist = Nothing
                    End Try

                    If rootlist Is Nothing Then
                        Try
                            ' Same raw-text status extraction as in API_GetSharedFolderList,
                            ' reached only when LoadXml threw; an empty reply makes Substring
                            ' throw, which is swallowed.
                            PF.debugLog2("ServerAPI", ClassName + " Return :" + ReturnXML_Up.Substring(ReturnXML_Up.IndexOf("<status>") + 8, 3).Replace("<", "").Replace("/", ""), PublicFunction.LogLevel.isError)
                        Catch ex As Exception

                        End Try
                    Else
                        If rootlist.Count = 0 Then
                            ' An empty firstTry after a missing root is what
                            ' CheckTokenByReturnStatus sees on the next pass.
                            firstTry = ""
                            PF.debugLog2("InternetAPI", ClassName + " No XML Root", PublicFunction.LogLevel.LogLevel_1)
                        Else
                            If rootlist.Item(0).SelectNodes("scrip").Count = 0 Then
                                PF.debugLog2("InternetAPI", ClassName + " no scrip item", PublicFunction.LogLevel.LogLevel_1)
                            Else
                                ' scrip is taken before status is examined, so etagString is
                                ' refreshed even when the status is an error.
                                etagString = rootlist.Item(0).SelectNodes("scrip").Item(0).InnerText
                            End If

                            If rootlist.Item(0).SelectNodes("status").Count = 0 Then
                                firstTry = ""
                                PF.debugLog2("InternetAPI", ClassName + " no status item", PublicFunction.LogLevel.LogLevel_1)
                            Else
                                firstTry = rootlist.Item(0).SelectNodes("status").Item(0).InnerText
                                ' The status is stored even when it is not "0", so the caller sees
                                ' the server's code after the loop ends.
                                myReturn.status = firstTry
                                If firstTry = "0" Then
                                    'type
                                    If rootlist.Item(0).SelectNodes("type").Count > 0 Then
                                        ' The reply's type strings are the same ones
                                        ' API_Propfind_XML sends; anything else, or no type
                                        ' element, gives unknown.
                                        If rootlist.Item(0).SelectNodes("type").Item(0).InnerText = "system.folder" Then
                                            myReturn.FType = FItemType.Folder
                                        ElseIf rootlist.Item(0).SelectNodes("type").Item(0).InnerText = "system.file" Then
                                            myReturn.FType = FItemType.File
                                        Else
                                            myReturn.FType = FItemType.unknown
                                        End If
                                    Else
                                        myReturn.FType = FItemType.unknown
                                    End If
                                    'id
                                    If rootlist.Item(0).SelectNodes("id").Count > 0 Then
                                        ' A missing id gives an empty FID rather than leaving the
                                        ' default.
                                        myReturn.FID = rootlist.Item(0).SelectNodes("id").Item(0).InnerText
                                    Else
                                        myReturn.FID = ""
                                    End If

                                    'isincrypted
                                    If rootlist.Item(0).SelectNodes("isencrypted").Count > 0 Then
                                        ' Only "1" after trimming marks the entry encrypted: " 1 "
                                        ' counts, "true" or "0" do not, and a missing element
                                        ' gives False.
                                        If rootlist.Item(0).SelectNodes("isencrypted").Item(0).InnerText.Trim = "1" Then
                                            myReturn.isencrypted = True
                                        Else
                                            myReturn.isencrypted = False
                                        End If
                                    Else
                                        myReturn.isencrypted = False
                                    End If
                                    'attribute 
                                    If rootlist.Item(0).SelectNodes("attribute").Count > 0 Then
                                        ' Each time value is copied only when its element exists;
                                        ' otherwise the field keeps whatever PropfindReturn starts
                                        ' with.
                                        If rootlist.Item(0).SelectNodes("attribute").Item(0).SelectNodes("creationtime").Count > 0 Then
                                            myReturn.CreationTime = rootlist.Item(0).SelectNodes("attribute").Item(0).SelectNodes("creationtime").Item(0).InnerText
                                        End If
                                        If rootlist.Item(0).SelectNodes("attribute").Item(0).SelectNodes("lastaccesstime").Count > 0 Then
                                            myReturn.LastAccessTime = rootlist.Item(0).SelectNodes("attribute").Item(0).SelectNodes("lastaccesstime").Item(0).InnerText
                                        End If
                                        If rootlist.Item(0).SelectNodes("attribute").Item(0).SelectNodes("lastwritetime").Count > 0 Then
                                            myReturn.LastWriteTime = rootlist.Item(0).SelectNodes("attribute").Item(0).SelectNodes("lastwritetime").Item(0).InnerText
                                        End If
                                    End If
                                    'filesize 
                                    myReturn.FSize = CLng(rootlist.Item(0).SelectNodes("size").Item(0).InnerXml)

                                    API_Propfind = myReturn
                                    ' A "0" reply that parsed fully ends the loop with myReturn as
                                    ' the result.
                                    Exit For
                                Else
                                    ' A non-zero status keeps the loop running; the next pass's
                                    ' CheckTokenByReturnStatus on that status decides whether
                                    ' another request is sent.
                                    API_Propfind = myReturn
                                End If
                            End If
                        End If
                    End If
                    rootlist = Nothing
                    xmlDoc = Nothing
                End If
            Catch ex As Exception
                PF.debugLog2("InternetAPI", ClassName + " Error:" + ex.Message, PublicFunction.LogLevel.isError)
                ' Any exception in the pass empties firstTry, so the next check works on "" rather
                ' than on a stale status.
                firstTry = ""
                API_Propfind = myReturn
            End Try
        Next
        ' Clearing myReturn does not change the result, because the function-name variable already
        ' holds a reference to the same object.
        myReturn = Nothing
        rootlist = Nothing
        xmlDoc = Nothing

    End Function
#End Region

#Region "GetEntryPath"
    ''' <summary>
    ''' Builds the getentrypath request body: root getentrypath with token, scrip, userid and
    ''' entryid set to FID. Any exception is swallowed and "" is returned.
    ''' </summary>
    Private Function API_GetEntryPath_XML(ByVal FID As String) As String
        Dim myReturnXML As String = ""
        Try
            Dim xmlDoc As XmlDocument
            xmlDoc = New XmlDocument()
            xmlDoc.XmlResolver = Nothing
            Dim RootXML As XmlElement = xmlDoc.CreateElement("getentrypath")
            xmlDoc.AppendChild(RootXML)

            Dim NewElement As XmlElement
            NewElement = xmlDoc.CreateElement("token")
            NewElement.InnerText = Me.Token(10)
            RootXML.AppendChild(NewElement)

            NewElement = xmlDoc.CreateElement("scrip", "")
            NewElement.InnerText = etagString
            RootXML.AppendChild(NewElement)

            NewElement = xmlDoc.CreateElement("userid", "")
            NewElement.InnerText = Me.NowUserID
            RootXML.AppendChild(NewElement)

            RootXML.AppendChild(NewElement)
            NewElement = xmlDoc.CreateElement("entryid", "")
            NewElement.InnerText = FID
            RootXML.AppendChild(NewElement)

            myReturnXML = xmlDoc.OuterXml

        Catch ex As Exception

        End Try
        Return myReturnXML
    End Function
    ''' <summary>
    ''' Asks the server for the ancestor id and name of entry FID and returns them in a
    ''' GetEntryPathReturn. When the token is empty the object comes back with its starting values;
    ''' otherwise status holds the last status read, and ancestorid and ancestorname are set only on
    ''' a "0" reply.
    ''' </summary>
    Public Function API_GetEntryPath(ByVal UID As String, ByVal FID As String) As GetEntryPathReturn
        Dim myReturn As New GetEntryPathReturn
        API_GetEntryPath = myReturn
        Dim ClassName As String = "API_GetEntryPath"
        Dim xmlnodename As String = "getentrypath"
        Dim myPostURL As String = ""
        Dim firstTry As String = ""
        myPostURL = InfoRelayURL & "/fsentry/getentrypath/"
        If Token(10) = "" Then
            Return myReturn
        End If
        Dim tmpXMLString As String = ""
        Dim ReturnXML_Up As String = ""
        Dim rootlist As XmlNodeList = Nothing
        Dim xmlDoc As XmlDocument = Nothing

        ' firstTry starts from the shared FirstTryString, so the first pass is gated by the same
        ' check as every later one.
        firstTry = FirstTryString
        For iCount As Integer = 1 To ConnToServerReTryMaxTime
            Try
                If CheckTokenByReturnStatus(firstTry, "FirstTry") Then
                    tmpXMLString = API_GetEntryPath_XML(FID)
                    Try
                        ' When UID is the current user, "" is passed as the sixth postData
                        ' argument; for anyone else the result of makeAuthorizeString() is passed.
                        ' That argument is the only difference between the two branches.
                        If Me.NowUserID = UID Then
                            ReturnXML_Up = postData(myPostURL, tmpXMLString, 10, "", True, "", Nothing).Return_XML
                        Else
                            ReturnXML_Up = postData(myPostURL, tmpXMLString, 10, "", True, makeAuthorizeString(), Nothing).Return_XML
                        End If
                    Catch ex As Exception
                        PF.debugLog2("InternetAPI", ClassName + " Error:" + ex.Message, PublicFunction.LogLevel.isError)
                    End Try
                    xmlDoc = New XmlDocument()
                    xmlDoc.XmlResolver = Nothing
                    ' LoadXml is not wrapped here: an empty or unparsable reply throws into the
                    ' outer Catch, which logs it, clears firstTry and moves to the next pass.
                    xmlDoc.LoadXml(ReturnXML_Up)
                    rootlist = xmlDoc.SelectNodes(xmlnodename)
                    ' A reply with another root element leaves firstTry empty for the next pass's
                    ' check.
                    If rootlist.Count = 0 Then
                        firstTry = ""
                        PF.debugLog2("InternetAPI", ClassName + " No XML Root", PublicFunction.LogLevel.LogLevel_1)
                    Else
                        If rootlist.Item(0).SelectNodes("scrip").Count = 0 Then
                            PF.debugLog2("InternetAPI", ClassName + " no scrip item", PublicFunction.LogLevel.LogLevel_1)
                        Else
                            ' etagString is refreshed from the scrip before the status is looked
                            ' at, for failing replies as well.
                            etagString = rootlist.Item(0).SelectNodes("scrip").Item(0).InnerText
                        End If
                        If rootlist.Item(0).SelectNodes("status").Count = 0 Then
                            firstTry = ""
                            PF.debugLog2("InternetAPI", ClassName + " no status item", PublicFunction.LogLevel.LogLevel_1)
                        Else
                            firstTry = rootlist.Item(0).SelectNodes("status").Item(0).InnerText
                            myReturn.status = firstTry
                            If firstTry = "0" Then
                                ' Each ancestor field falls back to "" when its element is absent,
                                ' so a "0" reply always leaves both set.
                                If rootlist.Item(0).SelectNodes("ancestorid").Count > 0 Then
                                    myReturn.ancestorid = rootlist.Item(0).SelectNodes("ancestorid").Item(0).InnerText
                                Else
                                    myReturn.ancestorid = ""
                                End If
                                If rootlist.Item(0).SelectNodes("ancestorname").Count > 0 Then
                                    myReturn.ancestorname = rootlist.Item(0).SelectNodes("ancestorname").Item(0).InnerText
                                Else
                                    myReturn.ancestorname = ""
                                End If

                                API_GetEntryPath = myReturn
                                ' Success ends the loop; a non-zero status below stores the code
                                ' and leaves the next pass to the check.
                                Exit For
                            Else
                                API_GetEntryPath = myReturn
                            End If
                        End If
                    End If
                    rootlist = Nothing
                    xmlDoc = Nothing
                End If
            Catch ex As Exception
                PF.debugLog2("InternetAPI", ClassName + " Error:" + ex.Message, PublicFunction.LogLevel.isError)
                ' Clearing firstTry after an exception means the next check sees "" instead of the
                ' status from an earlier pass.
                firstTry = ""
                API_GetEntryPath = myReturn
            End Try
        Next
        ' The returned object is still referenced by API_GetEntryPath, so clearing myReturn does
        ' not change the result.
        myReturn = Nothing
        rootlist = Nothing
        xmlDoc = Nothing

    End Function
#End Region

#Region "GetEntryInfo"
    ''' <summary>
    ''' Builds the getentryinfo request body: token, scrip, userid, isfolder and entryid. For a
    ''' folder with FID "42" it gives getentryinfo with isfolder "1" and entryid "42" after the
    ''' token, scrip and userid elements. Any exception is swallowed and "" is returned.
    ''' </summary>
    Private Function API_GetEntryInfo_XML(ByVal FID As String, ByVal ItemType As FItemType) As String
        Dim myReturnXML As String = ""
        Try
            Dim xmlDoc As XmlDocument
            xmlDoc = New XmlDocument()
            xmlDoc.XmlResolver = Nothing
            Dim RootXML As XmlElement = xmlDoc.CreateElement("getentryinfo")
            xmlDoc.AppendChild(RootXML)
            Dim NewElement As XmlElement
            NewElement = xmlDoc.CreateElement("token")
            NewElement.InnerText = Me.Token(10)
            RootXML.AppendChild(NewElement)

            NewElement = xmlDoc.CreateElement("scrip", "")
            NewElement.InnerText = etagString
            RootXML.AppendChild(NewElement)

            NewElement = xmlDoc.CreateElement("userid", "")
            NewElement.InnerText = Me.NowUserID
            RootXML.AppendChild(NewElement)

            NewElement = xmlDoc.CreateElement("isfolder", "")
            ' File sends "0", while Folder and unknown both send "1", so an entry of unknown type
            ' is asked about as a folder.
            If ItemType = FItemType.File Then
                NewElement.InnerText = "0"
            ElseIf ItemType = FItemType.Folder Then
                NewElement.InnerText = "1"
            ElseIf ItemType = FItemType.unknown Then
                NewElement.InnerText = "1"
            End If
            RootXML.AppendChild(NewElement)

            NewElement = xmlDoc.CreateElement("entryid", "")
            NewElement.InnerText = FID
            RootXML.AppendChild(NewElement)

            myReturnXML = xmlDoc.OuterXml

        Catch ex As Exception

        End Try
        Return myReturnXML
    End Function
    ''' <summary>
    ''' Fetches one entry's metadata: type, display name, parent id, backup, infected and hidden
    ''' flags, times, MIME type and size. The result starts empty and is filled only from a reply
    ''' whose status is "0"; for other statuses only status is set.
    ''' </summary>
    Public Function API_GetEntryInfo(ByVal FID As String, ByVal ItemType As FItemType) As GetEntryInfoReturn
        Dim myReturn As New GetEntryInfoReturn
        ' An empty or Nothing FID returns at once with status "-225", FType unknown and PID "",
        ' before the token check and without any request.
        If String.IsNullOrEmpty(FID) Then
            myReturn.FType = FItemType.unknown
            myReturn.PID = ""
            myReturn.status = "-225"
            Return myReturn
        End If
        API_GetEntryInfo = myReturn
        Dim ClassName As String = "API_GetEntryInfo"
        Dim xmlnodename As String = "getentryinfo"
        Dim myPostURL As String = ""
        myPostURL = InfoRelayURL & "/fsentry/getentryinfo/"
        ' With no token the freshly created GetEntryInfoReturn comes back unchanged, so its status
        ' is whatever that type starts with.
        If Token(10) = "" Then
            Return myReturn
        End If
        Dim tmpXMLString As String = ""
        Dim ReturnXML_Up As String = ""
        Dim rootlist As XmlNodeList = Nothing
        Dim xmlDoc As XmlDocument = Nothing
        Dim firstTry As String = FirstTryString
        For iCount As Integer = 1 To ConnToServerReTryMaxTime
            Try
                If CheckTokenByReturnStatus(firstTry, "FirstTry") Then
                    tmpXMLString = API_GetEntryInfo_XML(FID, ItemType)
                    Try
                        ReturnXML_Up = postData(myPostURL, tmpXMLString, 10, "", True, "", Nothing).Return_XML
                    Catch ex As Exception
                        PF.debugLog2("InternetAPI", ClassName + " Error:" + ex.Message, PublicFunction.LogLevel.isError)
                    End Try
                    xmlDoc = New XmlDocument()
                    xmlDoc.XmlResolver = Nothing
                    ' As in API_GetEntryPath, an unparsable reply throws into the outer Catch,
                    ' which clears firstTry and moves on.
                    xmlDoc.LoadXml(ReturnXML_Up)
                    rootlist = xmlDoc.SelectNodes(xmlnodename)
                    If rootlist.Count = 0 Then
                        firstTry = ""
                        PF.debugLog2("InternetAPI", ClassName + " No XML Root", PublicFunction.LogLevel.LogLevel_1)
                    Else
                        If rootlist.Item(0).SelectNodes("scrip").Count = 0 Then
                            PF.debugLog2("InternetAPI", ClassName + " no scrip item", PublicFunction.LogLevel.LogLevel_1)
                        Else
                            ' The scrip is kept before the status is examined, so even an error
                            ' reply updates etagString.
                            etagString = rootlist.Item(0).SelectNodes("scrip").Item(0).InnerText
                        End If
                        If rootlist.Item(0).SelectNodes("status").Count = 0 Then
                            firstTry = ""
                            PF.debugLog2("InternetAPI", ClassName + " no status item", PublicFunction.LogLevel.LogLevel_1)
                        Else
                            firstTry = rootlist.Item(0).SelectNodes("status").Item(0).InnerText
                            myReturn.status = firstTry
                            If firstTry = "0" Then
                                'Type
                                If rootlist.Item(0).SelectNodes("isfolder").Count > 0 Then
                                    If rootlist.Item(0).SelectNodes("isfolder").Item(0).InnerText = "1" Then
                                        myReturn.FType = FItemType.Folder
                                    ElseIf rootlist.Item(0).SelectNodes("isfolder").Item(0).InnerText = "0" Then
                                        myReturn.FType = FItemType.File
                                    Else
                                        myReturn.FType = FItemType.unknown
                                    End If
                                Else
                                    myReturn.FType = FItemType.unknown
                                End If
                                'Display
                                If rootlist.Item(0).SelectNodes("display").Count > 0 Then
                                    ' display and parent fall back to "" when absent, so Display
                                    ' and PID are always set on success.
                                    myReturn.Display = rootlist.Item(0).SelectNodes("display").Item(0).InnerText
                                Else
                                    myReturn.Display = ""
                                End If
                                'PID
                                If rootlist.Item(0).SelectNodes("parent").Count > 0 Then
                                    myReturn.PID = rootlist.Item(0).SelectNodes("parent").Item(0).InnerText
                                Else
                                    myReturn.PID = ""
                                End If
                                'isbackup
                                If rootlist.Item(0).SelectNodes("isbackup").Count > 0 Then
                                    ' isbackup is trimmed before the compare, while isinfected and
                                    ' ishidden below are not; " 1" therefore sets IsBackup but
                                    ' leaves isinfected and IsHidden False.
                                    If rootlist.Item(0).SelectNodes("isbackup").Item(0).InnerText.Trim = "1" Then
                                        myReturn.IsBackup = True
                                    Else
                                        myReturn.IsBackup = False
                                    End If
                                Else
                                    myReturn.IsBackup = False
                                End If
                                'attribute 
                                If rootlist.Item(0).SelectNodes("attribute").Count > 0 Then
                                    ' Times are copied only when their elements exist; otherwise
                                    ' they keep the starting values of GetEntryInfoReturn.
                                    If rootlist.Item(0).SelectNodes("attribute").Item(0).SelectNodes("creationtime").Count > 0 Then
                                        myReturn.CreationTime = rootlist.Item(0).SelectNodes("attribute").Item(0).SelectNodes("creationtime").Item(0).InnerText
                                    End If
                                    If rootlist.Item(0).SelectNodes("attribute").Item(0).SelectNodes("lastaccesstime").Count > 0 Then
                                        myReturn.LastAccessTime = rootlist.Item(0).SelectNodes("attribute").Item(0).SelectNodes("lastaccesstime").Item(0).InnerText
                                    End If
                                    If rootlist.Item(0).SelectNodes("attribute").Item(0).SelectNodes("lastwritetime").Count > 0 Then
                                        myReturn.LastWriteTime = rootlist.Item(0).SelectNodes("attribute").Item(0).SelectNodes("lastwritetime").Item(0).InnerText
                                    End If
                                End If
                                'mimetype 
                                If rootlist.Item(0).SelectNodes("mimetype").Count > 0 Then
                                    ' A missing mimetype gives "".
                                    myReturn.mimetype = rootlist.Item(0).SelectNodes("mimetype").Item(0).InnerText
                                Else
                                    myReturn.mimetype = ""
                                End If
                                'isinfected 
                                If rootlist.Item(0).SelectNodes("isinfected").Count > 0 Then
                                    If rootlist.Item(0).SelectNodes("isinfected").Item(0).InnerText = "1" Then
                                        myReturn.isinfected = True
                                    Else
                                        myReturn.isinfected = False
                                    End If
                                Else
                                    myReturn.isinfected = False
                                End If
                                'filesize  20181004
                                If rootlist.Item(0).SelectNodes("filesize").Count > 0 Then
                                    myReturn.FSize = CLng(rootlist.Item(0).SelectNodes("filesize").Item(0).InnerXml)
                                Else
                                    myReturn.FSize = 0
                                End If
                                'ishidden 
                                If rootlist.Item(0).SelectNodes("ishidden").Count > 0 Then
                                    If rootlist.Item(0).SelectNodes("ishidden").Item(0).InnerText = "1" Then
                                        myReturn.IsHidden = True
                                    Else
                                        myReturn.IsHidden = False
                                    End If
                                Else
                                    myReturn.IsHidden = False
                                End If

                                API_GetEntryInfo = myReturn
                                ' A fully parsed "0" reply ends the loop with myReturn as the
                                ' result.
                                Exit For
                            Else
                                API_GetEntryInfo = myReturn
                            End If
                        End If
                    End If
                    rootlist = Nothing
                    xmlDoc = Nothing
                End If
            Catch ex As Exception
                PF.debugLog2("InternetAPI", ClassName + " Error:" + ex.Message, PublicFunction.LogLevel.isError)
                ' Emptying firstTry makes the next pass's check run on "" after any exception in
                ' this pass.
                firstTry = ""
                API_GetEntryInfo = myReturn
            End Try
        Next
        ' API_GetEntryInfo already holds the same object, so clearing myReturn does not affect
        ' what is returned.
        myReturn = Nothing
        rootlist = Nothing
        xmlDoc = Nothing
    End Function
#End Region

#Region "FulltextSearch"
    ''' <summary>
    ''' Builds the sqlquery request body: token from tokenString, userid, keyword, an optional
    ''' markid, kind, pagesize, offset and an optional ext. Unlike the entry builders it sends no
    ''' scrip. Any exception is swallowed and "" is returned.
    ''' </summary>
    Private Function API_FulltextSqlquery_XML(ByVal Keyword As String, ByVal MarkId As String,
                                              ByVal kind As Integer, ByVal pagesize As Integer, ByVal offset As Integer,
                                              ByVal ext As String) As String
        Dim myReturnXML As String = ""
        Try
            Dim xmlDoc As XmlDocument
            xmlDoc = New XmlDocument()
            xmlDoc.XmlResolver = Nothing
            Dim RootXML As XmlElement = xmlDoc.CreateElement("sqlquery")
            xmlDoc.AppendChild(RootXML)
            Dim NewElement As XmlElement
            NewElement = xmlDoc.CreateElement("token")
            ' The token comes from tokenString, not from Token(10) as in the entry builders above.
            NewElement.InnerText = tokenString
            RootXML.AppendChild(NewElement)

            NewElement = xmlDoc.CreateElement("userid", "")
            NewElement.InnerText = Me.NowUserID
            RootXML.AppendChild(NewElement)

            NewElement = xmlDoc.CreateElement("keyword", "")
            NewElement.InnerText = Keyword
            RootXML.AppendChild(NewElement)

            ' markid is added only for a non-empty MarkId, so the server sees no element at all
            ' rather than an empty one.
            If MarkId <> "" Then
                NewElement = xmlDoc.CreateElement("markid", "")
                NewElement.InnerText = MarkId
                RootXML.AppendChild(NewElement)
            End If

            NewElement = xmlDoc.CreateElement("kind", "")
            ' The Integer parameters are turned into decimal text by implicit conversion, for
            ' example an offset of 40 becomes "40".
            NewElement.InnerText = kind
            RootXML.AppendChild(NewElement)

            NewElement = xmlDoc.CreateElement("pagesize", "")
            NewElement.InnerText = pagesize
            RootXML.AppendChild(NewElement)

            NewElement = xmlDoc.CreateElement("offset", "")
            NewElement.InnerText = offset
            RootXML.AppendChild(NewElement)

            ' ext, like markid, is sent only when non-empty.
            If ext <> "" Then
                NewElement = xmlDoc.CreateElement("ext", "")
                NewElement.InnerText = ext
                RootXML.AppendChild(NewElement)
            End If


            myReturnXML = xmlDoc.OuterXml

        Catch ex As Exception

        End Try
        Return myReturnXML
    End Function

    Public Function API_FulltextSqlquery(ByVal Keyword As String, ByVal MarkId As String,
            ByVal kind As Integer, ByVal pagesize As Integer, ByVal offset As Integer,
            ByVal ext As String, ByRef fileNodes As XmlNodeList, ByRef folderNodes As XmlNodeList) As Boolean

    End Function

    ''' <summary>
    ''' Builds the same body as API_FulltextSqlquery_XML except that the root element is query. With
    ''' Keyword "report", kind 1, pagesize 20, offset 0 and no MarkId or ext, the result is a query
    ''' root holding token, userid, keyword "report", kind "1", pagesize "20" and offset "0". Any
    ''' exception is swallowed and "" is returned.
    ''' </summary>
    Private Function API_FulltextQuery_XML(ByVal Keyword As String, ByVal MarkId As String,
                                              ByVal kind As Integer, ByVal pagesize As Integer, ByVal offset As Integer,
                                              ByVal ext As String) As String
        Dim myReturnXML As String = ""
        Try
            Dim xmlDoc As XmlDocument
            xmlDoc = New XmlDocument()
            xmlDoc.XmlResolver = Nothing
            Dim RootXML As XmlElement = xmlDoc.CreateElement("query")
            xmlDoc.AppendChild(RootXML)
            Dim NewElement As XmlElement
            NewElement = xmlDoc.CreateElement("token")
            ' The token comes from tokenString, the same source the sqlquery builder uses.
            NewElement.InnerText = tokenString
            RootXML.AppendChild(NewElement)

            NewElement = xmlDoc.CreateElement("userid", "")
            NewElement.InnerText = Me.NowUserID
            RootXML.AppendChild(NewElement)

            NewElement = xmlDoc.CreateElement("keyword", "")
            NewElement.InnerText = Keyword
            RootXML.AppendChild(NewElement)

            ' markid and ext are both omitted when empty, so an empty MarkId and ext give a body
            ' with only the six fixed elements.
            If MarkId <> "" Then
                NewElement = xmlDoc.CreateElement("markid", "")
                NewElement.InnerText = MarkId
                RootXML.AppendChild(NewElement)
            End If

            NewElement = xmlDoc.CreateElement("kind", "")
            ' kind, pagesize and offset become decimal text through implicit Integer-to-String
            ' conversion.
            NewElement.InnerText = kind
            RootXML.AppendChild(NewElement)

            NewElement = xmlDoc.CreateElement("pagesize", "")
            NewElement.InnerText = pagesize
            RootXML.AppendChild(NewElement)

            NewElement = xmlDoc.CreateElement("offset", "")
            NewElement.InnerText = offset
            RootXML.AppendChild(NewElement)

            If ext <> "" Then
                NewElement = xmlDoc.CreateElement("ext", "")
                NewElement.InnerText = ext
                RootXML.AppendChild(NewElement)
            End If


            myReturnXML = xmlDoc.OuterXml

        Catch ex As Exception

        End Try
        Return myReturnXML
    End Function
#End Region


End Class
