' Sends message-center and web-notification requests to a remote entry store and turns the replies
' into results. Each public method builds a JSON body with one of the private get...StringAsJSon
' builders. It adds target-operation, client-set and token headers, then posts to ChameleonURL &
' "/chameleon/" through postData. Every public method retries up to ConnToServerReTryMaxTime times
' and stops at the first attempt it counts as a success. Exceptions go to PF.debugLog2 and are not
' rethrown. Write calls count success when the reply contains SUCCESS. The two query calls stream
' the JSON reply token by token and rebuild items from flat key/value pairs.
Imports AWSv4
Imports System.Windows.Forms
Imports Newtonsoft.Json
Imports System.Text
Imports System.Web

Partial Public Class ServerAPI
    ''=====================================================================
    '訊息中心

    Public Function API_Message_changeHadRead(ByVal parentId As String, ByVal item As API_Message_ListItemInfo, ByVal HadReaad As Boolean) As Boolean
        ' Stays False unless an attempt's reply contains SUCCESS, so a caller sees False on
        ' network errors and on server refusals alike.
        API_Message_changeHadRead = False

        ' The schema name is per user: with inNowUID = "u7" it becomes "message_to_u7_notify".
        Dim schemaName = "message_to_${userId}_notify"
        schemaName = schemaName.Replace("${userId}", inNowUID)
        ' The entry key joins id, folder flag and type with underscores. For example, entryId
        ' "a1", isFolder True and type 3 give "a1_1_3", so a file and a folder sharing an id get
        ' distinct keys.
        Dim EntryKey As String = item.entryId & "_" & IIf(item.isFolder, "1", "0") & "_" & item.type

        ' HadReaad is passed through as the value to write under the message_center schema. The
        ' body is built once and reused unchanged by every retry.
        Dim qstring = getUpdateEntryStringAsJSon("message_center", schemaName, EntryKey, parentId, HadReaad, -1000)
        ' The three headers select the update operation, the message client set and the current
        ' session token. The other public methods send the same three, changing only the
        ' operation.
        Dim Hash00 As Hashtable = New Hashtable
        Hash00.Add("X-Omni-Target", "ChameleonDB.UpdateEntry")
        Hash00.Add("X-Omni-Clientset", "messageservice")
        Hash00.Add("X-Omni-Token", tokenString)

        Dim RRR As postDataReturn
        Dim Xel As Xml.XmlNodeList
        Dim xDoc As Xml.XmlDocument

        Try
            Dim tmpReturn As String = ""
            ' Each pass gets a fresh RetrunValue, so an earlier failed attempt never counts as
            ' success. When the loop runs out, the result is left False.
            For RetryCount = 1 To ConnToServerReTryMaxTime
                tmpReturn = ""
                Dim RetrunValue As Boolean = False
                Try
                    Try
                        ' A 10-second timeout is passed on each attempt. A thrown postData is
                        ' logged here, and the success test below then runs against RRR as it
                        ' stands.
                        RRR = postData(Me.ChameleonURL & "/chameleon/", qstring, 10, "", True, makeAuthorizeString, Hash00)
                    Catch e As Exception
                        PF.debugLog2("ServerAPI", "API_Message_changeHadRead:" & e.Message, PublicFunction.LogLevel.isError)
                    End Try
                    Dim tmpStruct As New API_Message_ListItemInfo

                    ' Success is a plain substring test on the reply text, not a parse of a status
                    ' field.
                    If RRR.Return_JSON.IndexOf("SUCCESS") >= 0 Then
                        RetrunValue = True
                    Else
                    End If
                Catch e As Exception
                    PF.debugLog2("ServerAPI", "API_Message_changeHadRead:" & e.Message, PublicFunction.LogLevel.isError)
                End Try
                ' The first successful attempt sets the result and leaves the loop, so no further
                ' requests are sent.
                If RetrunValue = True Then
                    API_Message_changeHadRead = True : Exit For
                End If

            Next
            Xel = Nothing
            xDoc = Nothing
        Catch ex As Exception
            PF.debugLog2("ServerAPI", "API_Message_changeHadRead:" & ex.Message, PublicFunction.LogLevel.isError)
            API_Message_changeHadRead = False
        Finally
            Xel = Nothing
            xDoc = Nothing
        End Try

    End Function

    ''' <summary>
    ''' Reads one page of the user's message list and returns its items, unread count and paging
    ''' values. The query body is built, posted with retries, and the reply is walked with a
    ''' JsonTextReader. The last seen property name is paired with the next value, and a list item
    ''' is emitted once all eight of its fields have arrived. The caller passes
    ''' LastEvaluatedEntryNumber from one result back in to get the next page.
    ''' </summary>
    Public Function API_Message_queryList(ByVal schemaName As String, ByVal schema As String, ByVal limit As Integer, ByVal orderBy As API_Message_queryList_OrderBy, ByVal descendant As Boolean, ByVal lastEvaluatedEntryNumber As Integer) As API_Message_queryList_Return

        ' The result and both lists are created before any check, so callers always get non-null
        ' lists, even when offline or when every attempt fails.
        API_Message_queryList = New API_Message_queryList_Return
        API_Message_queryList.ItemList = New List(Of API_Message_ListItemInfo)
        API_Message_queryList.keyList = New ArrayList

        ' With no connection the empty result is returned without sending anything.
        If Not IsConnected() Then
            Exit Function
        End If
        ' The body is built once and reused by every retry.
        Dim qstring = getQueryStringAsJSon(schemaName, schema, limit, Message_Query_OrderBy.CreatedTime, descendant, lastEvaluatedEntryNumber)


        Dim Hash00 As Hashtable = New Hashtable
        Hash00.Add("X-Omni-Target", "ChameleonDB.Query")
        Hash00.Add("X-Omni-Clientset", "messageservice")
        Hash00.Add("X-Omni-Token", tokenString)

        Dim RRR As postDataReturn
        Dim Xel As Xml.XmlNodeList
        Dim xDoc As Xml.XmlDocument

        Try
            Dim tmpReturn As String = ""
            For RetryCount = 1 To ConnToServerReTryMaxTime
                tmpReturn = ""
                Dim RetrunValue As Boolean = False
                Try
                    Try
                        RRR = postData(Me.ChameleonURL & "/chameleon/", qstring, 10, "", True, makeAuthorizeString, Hash00)
                    Catch e As Exception
                        PF.debugLog2("ServerAPI", "API_Message_queryList:" & e.Message, PublicFunction.LogLevel.isError)
                    End Try
                    Dim tmpStruct As New API_Message_ListItemInfo
                    ' An empty reply counts as a failed attempt and triggers a retry. Any
                    ' non-empty reply counts as success, whatever it contains.
                    If RRR.Return_JSON = "" Then

                    Else
                        ' The reply is treated as a flat stream of name/value pairs, so nesting
                        ' depth is ignored. A field is matched by its name wherever it appears.
                        Dim mJsonTextReader As New JsonTextReader(New System.IO.StringReader(RRR.Return_JSON))
                        RetrunValue = True

                        Dim tmpKey As String = ""
                        Dim tmpValue As String = ""
                        ' A PropertyName token stores the key. The next non-name token supplies
                        ' the value, which becomes a string through implicit conversion, so true
                        ' arrives as "True" and 5 as "5". Continue Do skips the reset at the
                        ' bottom, which keeps a key alive past a StartObject token until a value
                        ' or a new name appears.
                        Do While mJsonTextReader.Read
                            If mJsonTextReader.TokenType = JsonToken.PropertyName Then
                                tmpKey = mJsonTextReader.Value
                            Else
                                ' Tokens that arrive with no pending key, such as the outer
                                ' braces, are skipped.
                                If tmpKey = "" Then Continue Do
                                tmpValue = mJsonTextReader.Value
                            End If
                            ' A field whose value is empty or null is skipped entirely. It is not
                            ' stored and does not add to value_get.
                            If tmpKey = "" Or tmpValue = "" Then
                                Continue Do
                            End If
                            ' Count, ConcurrencyIndices and LastEvaluatedEntryNumber are paging
                            ' values at the result level. CInt throws on a non-numeric value,
                            ' which the catch below logs, ending that attempt.
                            If tmpKey = "Count" Then
                                API_Message_queryList.Count = CInt(tmpValue)
                            ElseIf tmpKey = "ConcurrencyIndices" Then
                                API_Message_queryList.ConcurrencyIndices = CInt(tmpValue)
                            ElseIf tmpKey = "LastEvaluatedEntryNumber" Then
                                API_Message_queryList.LastEvaluatedEntryNumber = CInt(tmpValue)
                            ElseIf tmpKey = "key" Then
                                ' Each recognised item field bumps value_get. The item is complete
                                ' once eight increments have been made, one per field from key to
                                ' type.
                                tmpStruct.key = tmpValue
                                tmpStruct.value_get += 1
                            ElseIf tmpKey = "entryId" Then
                                tmpStruct.entryId = tmpValue
                                tmpStruct.value_get += 1
                            ElseIf tmpKey = "fname" Then
                                tmpStruct.fname = HttpUtility.UrlDecode(tmpValue)
                                tmpStruct.value_get += 1
                            ElseIf tmpKey = "isFolder" Then
                                ' Boolean fields compare the lower-cased text with "true", so a
                                ' JSON true (converted to "True") and the string "true" both give
                                ' True.
                                tmpStruct.isFolder = (tmpValue.ToLower = "true")
                                tmpStruct.value_get += 1
                            ElseIf tmpKey = "owner" Then
                                tmpStruct.owner = tmpValue
                                tmpStruct.value_get += 1
                            ElseIf tmpKey = "read" Then
                                tmpStruct.read = (tmpValue.ToLower = "true")
                                tmpStruct.value_get += 1
                            ElseIf tmpKey = "rootFolder" Then
                                tmpStruct.rootFolder = tmpValue
                                tmpStruct.value_get += 1
                            ElseIf tmpKey = "type" Then
                                tmpStruct.type = CInt(tmpValue)
                                tmpStruct.value_get += 1

                            End If
                            ' Example: after key, entryId, fname, isFolder, owner, read,
                            ' rootFolder and type have each arrived once, value_get is 8 and the
                            ' item is emitted. The test is an exact count, so a repeated field
                            ' pushes the counter past 8 and that item is never emitted.
                            If Not String.IsNullOrEmpty(tmpStruct.key) And tmpStruct.value_get = 8 Then
                                ' keyList drops items whose key was already seen in this reply.
                                ' Only items that are kept are counted toward Count_unRead.
                                If Not API_Message_queryList.keyList.Contains(tmpStruct.key) Then
                                    API_Message_queryList.ItemList.Add(tmpStruct)
                                    API_Message_queryList.keyList.Add(tmpStruct.key)
                                    If tmpStruct.read = False Then
                                        API_Message_queryList.Count_unRead += 1
                                    End If
                                End If
                                ' A new item is started whether or not the finished one was kept,
                                ' so a duplicate never leaks fields into the next item.
                                tmpStruct = New API_Message_ListItemInfo
                            End If
                            tmpKey = ""
                            tmpValue = ""
                        Loop
                    End If
                Catch e As Exception
                    PF.debugLog2("ServerAPI", "API_Message_queryList:" & e.Message, PublicFunction.LogLevel.isError)
                End Try
                ' Parsing ends the loop as soon as a non-empty reply has been read, even if no
                ' items were found in it.
                If RetrunValue = True Then
                    Exit For
                End If

            Next
            Xel = Nothing
            xDoc = Nothing
        Catch ex As Exception
            ' Only an exception outside the per-attempt handler reaches here. It zeroes Count but
            ' keeps any items already gathered.
            PF.debugLog2("ServerAPI", "API_Message_queryList:" & ex.Message, PublicFunction.LogLevel.isError)
            API_Message_queryList.Count = 0
        Finally
            Xel = Nothing
            xDoc = Nothing
        End Try
    End Function

    ''' <summary>
    ''' Asks the server to create an entry schema with the given name and key field. Returns True
    ''' when an attempt's reply contains SUCCESS.
    ''' </summary>
    Public Function API_Message_CreateSchema(ByVal schemaName As String, ByVal EntryKeyName As String) As Boolean
        API_Message_CreateSchema = False
        Dim qstring = getCreateSchemaStringAsJSon(schemaName, EntryKeyName)
        Dim Hash00 As Hashtable = New Hashtable
        Hash00.Add("X-Omni-Target", "ChameleonDB.CreateEntrySchema")
        Hash00.Add("X-Omni-Clientset", "messageservice")
        Hash00.Add("X-Omni-Token", tokenString)

        Dim RRR As postDataReturn
        Dim Xel As Xml.XmlNodeList
        Dim xDoc As Xml.XmlDocument

        Try
            Dim tmpReturn As String = ""
            ' Same retry pattern as the other write calls: up to ConnToServerReTryMaxTime posts,
            ' stopping at the first SUCCESS.
            For RetryCount = 1 To ConnToServerReTryMaxTime
                tmpReturn = ""
                Dim RetrunValue As Boolean = False
                Try
                    Try
                        RRR = postData(Me.ChameleonURL & "/chameleon/", qstring, 10, "", True, makeAuthorizeString, Hash00)
                    Catch e As Exception
                        PF.debugLog2("ServerAPI", "API_Message_CreateSchema:" & e.Message, PublicFunction.LogLevel.isError)
                    End Try
                    Dim tmpStruct As New API_Message_ListItemInfo
                    If RRR.Return_JSON.IndexOf("SUCCESS") >= 0 Then
                        RetrunValue = True
                    Else
                    End If
                Catch e As Exception
                    PF.debugLog2("ServerAPI", "API_Message_CreateSchema:" & e.Message, PublicFunction.LogLevel.isError)
                End Try
                If RetrunValue = True Then
                    API_Message_CreateSchema = True : Exit For
                End If

            Next
            Xel = Nothing
            xDoc = Nothing
        Catch ex As Exception
            PF.debugLog2("ServerAPI", "API_Message_CreateSchema:" & ex.Message, PublicFunction.LogLevel.isError)
            API_Message_CreateSchema = False
        Finally
            Xel = Nothing
            xDoc = Nothing
        End Try
    End Function
    ''' <summary>
    ''' Produces {"SchemaName":..., "EntryKeyName":...} as indented JSON. On any exception it
    ''' returns the empty string, and the caller then posts that.
    ''' </summary>
    Private Function getCreateSchemaStringAsJSon(ByVal SchemaName As String, ByVal EntryKeyName As String) As String
        getCreateSchemaStringAsJSon = ""
        Try
            Dim sb As New StringBuilder
            Dim sw As New System.IO.StringWriter(sb)
            ' The writer writes into sb through sw, so sb is read only after the Using block has
            ' closed the writer and flushed the text.
            Using writer As New JsonTextWriter(sw)
                writer.Formatting = Formatting.Indented

                ' {
                writer.WriteStartObject()
                writer.WritePropertyName("SchemaName")
                writer.WriteValue(SchemaName)
                writer.WritePropertyName("EntryKeyName")
                writer.WriteValue(EntryKeyName)

                ' }
                writer.WriteEndObject()
            End Using
            ' Example: "s1" and "k" give an object with those two properties, in that order.
            getCreateSchemaStringAsJSon = sb.ToString()
        Catch e As Exception

        End Try
    End Function
    ''' <summary>
    ''' Puts a web-notification entry built from a caller-chosen alias schema and up to three
    ''' free-form key/value pairs. Returns True on the first attempt whose reply has SUCCESS in the
    ''' JSON text or a status of 0 in the XML text.
    ''' </summary>
    Public Function API_Message_PutNewWebNotificationEntry(ByVal Aliasschema As String, ByVal uid_coupontype As String, ByVal Key1 As String, ByVal Value1 As String _
                                                           , ByVal Key2 As String, ByVal Value2 As String, ByVal Key3 As String, ByVal Value3 As String _
                                                           , ByVal startday As String, ByVal lastday As String) As Boolean
        API_Message_PutNewWebNotificationEntry = False
        ' The alias schema and uid_coupontype are lower-cased before they go into the body. The
        ' key/value pairs and day strings are passed as given.
        Dim qstring = getNewWebNotificationEntrStringAsJSon("web_notification", Aliasschema.ToLower, uid_coupontype.ToLower, Key1, Value1, Key2, Value2, Key3, Value3, startday, lastday)
        Dim Hash00 As Hashtable = New Hashtable
        Hash00.Add("X-Omni-Target", "ChameleonDB.PutEntry")
        Hash00.Add("X-Omni-Clientset", "messageservice")
        Hash00.Add("X-Omni-Token", tokenString)

        Dim RRR As postDataReturn
        Dim Xel As Xml.XmlNodeList
        Dim xDoc As Xml.XmlDocument

        Try
            Dim tmpReturn As String = ""
            For RetryCount = 1 To ConnToServerReTryMaxTime
                tmpReturn = ""
                Dim RetrunValue As Boolean = False
                Try
                    Try
                        RRR = postData(Me.ChameleonURL & "/chameleon/", qstring, 10, "", True, makeAuthorizeString, Hash00)
                    Catch e As Exception
                        PF.debugLog2("ServerAPI", "API_Message_PutNewWebNotificationEntry:" & e.Message, PublicFunction.LogLevel.isError)
                    End Try
                    Dim tmpStruct As New API_Message_ListItemInfo
                    ' This call, unlike the others, also accepts an XML reply containing
                    ' <status>0</status>, matched without regard to case.
                    If RRR.Return_JSON.IndexOf("SUCCESS") >= 0 Or RRR.Return_XML.ToLower.IndexOf("<status>0</status>") >= 0 Then
                        RetrunValue = True
                    Else
                    End If
                Catch e As Exception
                    PF.debugLog2("ServerAPI", "API_Message_PutNewWebNotificationEntry:" & e.Message, PublicFunction.LogLevel.isError)
                End Try
                If RetrunValue = True Then
                    API_Message_PutNewWebNotificationEntry = True : Exit For
                End If

            Next
            Xel = Nothing
            xDoc = Nothing
        Catch ex As Exception
            PF.debugLog2("ServerAPI", "API_Message_PutNewWebNotificationEntry:" & ex.Message, PublicFunction.LogLevel.isError)
            API_Message_PutNewWebNotificationEntry = False
        Finally
            Xel = Nothing
            xDoc = Nothing
        End Try
    End Function
    ''' <summary>
    ''' Builds {"SchemaName", "AliasSchemaName", "Entry":{...}} as indented JSON. The entry always
    ''' holds uid_coupontype, and each other field is added only when its guard passes. On any
    ''' exception it returns the empty string.
    ''' </summary>
    Private Function getNewWebNotificationEntrStringAsJSon(ByVal SchemaName As String, ByVal schema As String, ByVal uid_coupontype As String _
                                                           , ByVal Key1 As String, ByVal Value1 As String, ByVal Key2 As String, ByVal Value2 As String, ByVal Key3 As String _
                                                           , ByVal Value3 As String, ByVal startday As String, ByVal lastday As String) As String
        getNewWebNotificationEntrStringAsJSon = ""
        Try
            Dim sb As New StringBuilder
            Dim sw As New System.IO.StringWriter(sb)
            Using writer As New JsonTextWriter(sw)
                writer.Formatting = Formatting.Indented

                ' {
                writer.WriteStartObject()
                writer.WritePropertyName("SchemaName")
                writer.WriteValue(SchemaName)
                writer.WritePropertyName("AliasSchemaName")
                writer.WriteValue(schema)

                writer.WritePropertyName("Entry")
                writer.WriteStartObject()

                writer.WritePropertyName("uid_coupontype")
                writer.WriteValue(uid_coupontype)
                ' A pair is written only when its key is non-empty. The value is written even if
                ' it is empty or Nothing, so a key with no value appears in the entry with an
                ' empty or null value.
                If Not String.IsNullOrEmpty(Key1) Then
                    writer.WritePropertyName(Key1)
                    writer.WriteValue(Value1)
                End If
                If Not String.IsNullOrEmpty(Key2) Then
                    writer.WritePropertyName(Key2)
                    writer.WriteValue(Value2)
                End If
                If Not String.IsNullOrEmpty(Key3) Then
                    writer.WritePropertyName(Key3)
                    writer.WriteValue(Value3)
                End If

                ' Days are written only when IsDate accepts the text, and they keep their original
                ' text rather than a reformatted date. Example: "2024/1/5" is written as is, while
                ' "soon" is dropped.
                If IsDate(startday) Then
                    writer.WritePropertyName("startday")
                    writer.WriteValue(startday)
                End If
                If IsDate(lastday) Then
                    writer.WritePropertyName("lastday")
                    writer.WriteValue(lastday)
                End If

                ' }
                writer.WriteEndObject()
            End Using
            ' If a key repeats an earlier property name, the writer emits both, and the JSON then
            ' has a duplicate property.
            getNewWebNotificationEntrStringAsJSon = sb.ToString()
        Catch e As Exception

        End Try
    End Function
    ''' <summary>
    ''' Sends one user a coupon-type web notification with up to three wordings, three parameters
    ''' and a date. Returns True on the first attempt whose reply contains SUCCESS.
    ''' </summary>
    Public Function API_Message_PutWebNotificationEntry(ByVal MessageToUser As String, ByVal CouponType As String, ByVal wording01 As String, ByVal wording02 As String _
                                                        , ByVal wording03 As String, ByVal param01 As String, ByVal param02 As String, ByVal param03 As String, ByVal lastday As Date) As Boolean
        API_Message_PutWebNotificationEntry = False

        ' Example: MessageToUser "U1" and CouponType "Gift" give the alias
        ' "notification_to_U1_Gift", which is not lower-cased. The same inputs give the entry key
        ' "u1_gift", which is lower-cased on the next lines.
        Dim schemaName = "notification_to_${userId}_" & CouponType
        schemaName = schemaName.Replace("${userId}", MessageToUser)
        Dim schema As String = MessageToUser & "_" & CouponType
        ' The arguments shift roles here. "web_notification" becomes SchemaName, the
        ' notification_to_ name becomes the alias, and the user_coupon text becomes
        ' uid_coupontype.
        Dim qstring = getWebNotificationEntrStringAsJSon("web_notification", schemaName, schema.ToLower, wording01, wording02 _
                                                         , wording03, param01, param02, param03, lastday)
        Dim Hash00 As Hashtable = New Hashtable
        Hash00.Add("X-Omni-Target", "ChameleonDB.PutEntry")
        Hash00.Add("X-Omni-Clientset", "messageservice")
        Hash00.Add("X-Omni-Token", tokenString)

        Dim RRR As postDataReturn
        Dim Xel As Xml.XmlNodeList
        Dim xDoc As Xml.XmlDocument

        Try
            Dim tmpReturn As String = ""
            For RetryCount = 1 To ConnToServerReTryMaxTime
                tmpReturn = ""
                Dim RetrunValue As Boolean = False
                Try
                    Try
                        RRR = postData(Me.ChameleonURL & "/chameleon/", qstring, 10, "", True, makeAuthorizeString, Hash00)
                    Catch e As Exception
                        PF.debugLog2("ServerAPI", "API_Message_PutWebNotificationEntry:" & e.Message, PublicFunction.LogLevel.isError)
                    End Try
                    Dim tmpStruct As New API_Message_ListItemInfo
                    If RRR.Return_JSON.IndexOf("SUCCESS") >= 0 Then
                        RetrunValue = True
                    Else
                    End If
                Catch e As Exception
                    PF.debugLog2("ServerAPI", "API_Message_PutWebNotificationEntry:" & e.Message, PublicFunction.LogLevel.isError)
                End Try
                If RetrunValue = True Then
                    API_Message_PutWebNotificationEntry = True : Exit For
                End If

            Next
            Xel = Nothing
            xDoc = Nothing
        Catch ex As Exception
            PF.debugLog2("ServerAPI", "API_Message_PutWebNotificationEntry:" & ex.Message, PublicFunction.LogLevel.isError)
            API_Message_PutWebNotificationEntry = False
        Finally
            Xel = Nothing
            xDoc = Nothing
        End Try
    End Function
    ''' <summary>
    ''' Builds the body in the order Entry object, AliasSchemaName, SchemaName. The property order
    ''' therefore differs from the other builders, though the names match. On any exception it
    ''' returns the empty string.
    ''' </summary>
    Private Function getWebNotificationEntrStringAsJSon(ByVal SchemaName As String, ByVal schema As String, ByVal uid_coupontype As String, ByVal wording01 As String, ByVal wording02 As String _
                                                        , ByVal wording03 As String, ByVal param01 As String, ByVal param02 As String, ByVal param03 As String, ByVal lastday As Date) As String
        getWebNotificationEntrStringAsJSon = ""
        Try
            Dim sb As New StringBuilder
            Dim sw As New System.IO.StringWriter(sb)
            Using writer As New JsonTextWriter(sw)
                writer.Formatting = Formatting.Indented

                ' {
                writer.WriteStartObject()

                writer.WritePropertyName("Entry")
                writer.WriteStartObject()

                ' The entry always carries uid_coupontype, wording01 and datetime. The other
                ' wording and the param fields appear only when non-empty.
                writer.WritePropertyName("uid_coupontype")
                writer.WriteValue(uid_coupontype)

                writer.WritePropertyName("wording01")
                writer.WriteValue(wording01)
                If Not String.IsNullOrEmpty(wording02) Then
                    writer.WritePropertyName("wording02")
                    writer.WriteValue(wording02)
                End If
                If Not String.IsNullOrEmpty(wording03) Then
                    writer.WritePropertyName("wording03")
                    writer.WriteValue(wording03)
                End If
                If Not String.IsNullOrEmpty(param01) Then
                    writer.WritePropertyName("param01")
                    writer.WriteValue(param01)
                End If
                If Not String.IsNullOrEmpty(param02) Then
                    writer.WritePropertyName("param02")
                    writer.WriteValue(param02)
                End If
                If Not String.IsNullOrEmpty(param03) Then
                    writer.WritePropertyName("param03")
                    writer.WriteValue(param03)
                End If
                writer.WritePropertyName("datetime")
                ' Only the date part is sent. In a .NET format string "/" is the current culture's
                ' date separator, so the text depends on the machine's culture settings.
                writer.WriteValue(lastday.ToString("yyyy/MM/dd"))
                ' }
                writer.WriteEndObject()

                ' These top-level properties come after the closed Entry object, so they sit
                ' beside it and not inside it.
                writer.WritePropertyName("AliasSchemaName")
                writer.WriteValue(schema)

                writer.WritePropertyName("SchemaName")
                writer.WriteValue(SchemaName)

                ' }
                writer.WriteEndObject()
            End Using
            ' The result is taken only after the Using block has flushed the writer into sb.
            getWebNotificationEntrStringAsJSon = sb.ToString()
        Catch e As Exception

        End Try
    End Function
    ''' <summary>
    ''' Reads one page of comments on a shared entry. A comment is emitted each time author,
    ''' datetime and msg are all non-empty. Unlike the message list, this method does not check
    ''' IsConnected first and does not drop duplicate comments.
    ''' </summary>
    Public Function API_Message_EntryComment(ByVal entryId As String, ByVal isFolder As Boolean, ByVal ownerId As String, ByVal limit As Integer, ByVal orderBy As String, ByVal descendant As Boolean, ByVal lastEvaluatedEntryNumber As Integer) As API_Message_EntryComment_Return
        API_Message_EntryComment = New API_Message_EntryComment_Return
        API_Message_EntryComment.ItemList = New List(Of API_Message_CommentItemInfo)

        ' Example: entryId "e9", isFolder False and ownerId "u2" give
        ' "cmt_by_e9_type_0_for_u2_collaboration".
        Dim schemaName = "cmt_by_${entryId}_type_${isFolder}_for_${ownerId}_collaboration"

        schemaName = schemaName.Replace("${entryId}", entryId)
        If isFolder Then
            schemaName = schemaName.Replace("${isFolder}", "1")
        Else
            schemaName = schemaName.Replace("${isFolder}", "0")
        End If
        schemaName = schemaName.Replace("${ownerId}", ownerId)

        ' The orderBy text is handed to a builder whose parameter is the Message_Query_OrderBy
        ' enum. Visual Basic converts it at run time, and text that does not convert raises an
        ' exception, which the outer catch logs.
        Dim qstring = getQueryStringAsJSon("comment_of_collaboration_entry", schemaName, limit, orderBy, descendant, lastEvaluatedEntryNumber)

        Dim Hash00 As Hashtable = New Hashtable
        Hash00.Add("X-Omni-Target", "ChameleonDB.Query")
        Hash00.Add("X-Omni-Clientset", "messageservice")
        Hash00.Add("X-Omni-Token", tokenString)

        Dim RRR As postDataReturn
        Dim Xel As Xml.XmlNodeList
        Dim xDoc As Xml.XmlDocument

        Try
            Dim tmpReturn As String = ""
            For RetryCount = 1 To ConnToServerReTryMaxTime
                tmpReturn = ""
                Dim RetrunValue As Boolean = False
                Try
                    Try
                        RRR = postData(Me.ChameleonURL & "/chameleon/", qstring, 10, "", True, makeAuthorizeString, Hash00)
                    Catch e As Exception
                        PF.debugLog2("ServerAPI", "API_Message_EntryComment:" & e.Message, PublicFunction.LogLevel.isError)
                    End Try
                    Dim tmpStruct As New API_Message_CommentItemInfo
                    If RRR.Return_JSON = "" Then

                    Else
                        Dim mJsonTextReader As New JsonTextReader(New System.IO.StringReader(RRR.Return_JSON))
                        RetrunValue = True

                        Dim tmpKey As String = ""
                        Dim tmpValue As String = ""
                        ' The name/value pairing works as in the message-list parser: a key
                        ' persists until a non-empty value or a new name replaces it, and empty
                        ' values are skipped.
                        Do While mJsonTextReader.Read
                            If mJsonTextReader.TokenType = JsonToken.PropertyName Then
                                tmpKey = mJsonTextReader.Value
                            Else
                                If tmpKey = "" Then Continue Do
                                tmpValue = mJsonTextReader.Value
                            End If
                            If tmpKey = "" Or tmpValue = "" Then
                                Continue Do
                            End If
                            ' The three paging fields are read wherever they appear in the reply.
                            ' CInt throws on non-numeric text, which ends that attempt.
                            If tmpKey = "Count" Then
                                API_Message_EntryComment.Count = CInt(tmpValue)
                            ElseIf tmpKey = "ConcurrencyIndices" Then
                                API_Message_EntryComment.ConcurrencyIndices = CInt(tmpValue)
                            ElseIf tmpKey = "LastEvaluatedEntryNumber" Then
                                API_Message_EntryComment.LastEvaluatedEntryNumber = CInt(tmpValue)
                            Else
                                ' Unknown keys are ignored, so extra fields on a comment neither
                                ' block nor delay its completion.
                                If tmpKey = "author" Then
                                    tmpStruct.author = tmpValue
                                ElseIf tmpKey = "datetime" Then
                                    tmpStruct.datetime = tmpValue
                                ElseIf tmpKey = "msg" Then
                                    tmpStruct.msg = tmpValue
                                End If
                            End If
                            ' A comment is added as soon as all three fields are filled, and then
                            ' a new one is started. If a comment lacks one field, the missing
                            ' field is filled from the next comment's data.
                            If Not String.IsNullOrEmpty(tmpStruct.author) And Not String.IsNullOrEmpty(tmpStruct.datetime) And Not String.IsNullOrEmpty(tmpStruct.msg) Then
                                API_Message_EntryComment.ItemList.Add(tmpStruct)
                                tmpStruct = New API_Message_CommentItemInfo
                            End If
                            tmpKey = ""
                            tmpValue = ""
                        Loop
                    End If
                Catch e As Exception
                    PF.debugLog2("ServerAPI", "API_Message_EntryComment:" & e.Message, PublicFunction.LogLevel.isError)
                End Try
                ' A non-empty reply ends the retries even if it contained no comments.
                If RetrunValue = True Then
                    Exit For
                End If

            Next
            Xel = Nothing
            xDoc = Nothing
        Catch ex As Exception
            PF.debugLog2("ServerAPI", "API_Message_EntryComment:" & ex.Message, PublicFunction.LogLevel.isError)
            API_Message_EntryComment.Count = 0
        Finally
            Xel = Nothing
            xDoc = Nothing
        End Try
    End Function

    ''' <summary>
    ''' Builds the query body with schema, alias, page size, order, direction and the paging
    ''' position. Limit and LastEvaluatedEntryNumber are written as JSON numbers and Descendant as a
    ''' JSON boolean. On any exception it returns the empty string.
    ''' </summary>
    Private Function getQueryStringAsJSon(ByVal SchemaName As String, ByVal schema As String, ByVal limit As Integer, ByVal orderBy As Message_Query_OrderBy, ByVal descendant As Boolean, ByVal lastEvaluatedEntryNumber As Integer) As String
        getQueryStringAsJSon = ""
        Try
            Dim sb As New StringBuilder
            Dim sw As New System.IO.StringWriter(sb)
            Using writer As New JsonTextWriter(sw)
                writer.Formatting = Formatting.Indented

                ' {
                writer.WriteStartObject()
                writer.WritePropertyName("SchemaName")
                writer.WriteValue(SchemaName)
                writer.WritePropertyName("AliasSchemaName")
                writer.WriteValue(schema)

                writer.WritePropertyName("Limit")
                writer.WriteValue(limit)

                writer.WritePropertyName("OrderBy")
                ' The enum is sent by member name, so CreatedTime is written as "CreatedTime". A
                ' value with no named member gives a null name, which WriteValue writes as JSON
                ' null.
                writer.WriteValue([Enum].GetName(GetType(Message_Query_OrderBy), orderBy))

                writer.WritePropertyName("Descendant")
                writer.WriteValue(descendant)

                writer.WritePropertyName("LastEvaluatedEntryNumber")
                writer.WriteValue(lastEvaluatedEntryNumber)


                ' }
                writer.WriteEndObject()
            End Using
            ' Both query methods call this builder, so a change to its property names affects both
            ' of them.
            getQueryStringAsJSon = sb.ToString()
        Catch e As Exception

        End Try
    End Function

End Class
