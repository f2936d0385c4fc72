' Wraps the server's folder and file operations (create, rename, move and remove) as calls that
' each post an XML request to a path under InfoRelayURL and read an XML reply. Each public method
' validates its arguments and stops early when Token(10) returns an empty string. It then loops up
' to ConnToServerReTryMaxTime times: it rebuilds the request with its private builder, posts it,
' parses the reply's root element, and passes the parsed status to CheckTokenByReturnStatus,
' stopping once that returns False. The builders read the shared tokenString, etagString and
' NowUserID, and each reply with a scrip element overwrites etagString, so every request sends the
' scrip from the latest reply. Status "0" means success.
Option Explicit On
Option Strict On

Imports System.Net.WebRequestMethods
Imports System.Reflection.Emit
Imports System.Security
Imports System.Text
Imports System.Xml
Imports log4net.Core
Imports Microsoft.Win32
Imports Newtonsoft.Json

Partial Public Class ServerAPI

#Region "Const & Variable"

#End Region


#Region "Folder"


    ''' <summary>
    ''' 產生新資料夾
    ''' </summary>
    ''' <param name="FolderParentID"></param>
    ''' <param name="FolderName"></param>
    ''' <param name="isencrypted"></param>
    ''' <param name="FolderDateInfo"></param>
    ''' <param name="issharing"></param>
    ''' <returns></returns>
    Public Function API_createFolder(FolderParentID As String, FolderName As String, isencrypted As Boolean, FolderDateInfo As String, issharing As Boolean) As String
        ' The empty string is the failure result, returned for rejected input, when Token(10) is
        ' empty, or when no pass of the loop ever assigns a value.
        API_createFolder = ""

        ' The parent id is replaced by PF.GetRealFolderID's result before validation, so both the
        ' numeric check and the request use the mapped value rather than the caller's.
        FolderParentID = PF.GetRealFolderID(FolderParentID)

        ' Rejects an empty name, one longer than PF.MaxFileFolderNameLen, a non-numeric parent,
        ' and, for unencrypted folders only, a name that IsNameIllegal flags. Or and And do not
        ' short-circuit, so IsNameIllegal is still called for encrypted names and its result is
        ' ignored. The length test uses the untrimmed name, unlike the rename calls, and counts
        ' UTF-16 characters of the raw name.
        If FolderName.Length > PF.MaxFileFolderNameLen Or FolderName.Length = 0 Or (Not isencrypted And IsNameIllegal(FolderName)) Or Not IsNumeric(FolderParentID) Then
            Return ""
        End If

        ' No request is sent when Token(10) returns an empty string.
        If Token(10) = "" Then
            Return ""
        End If


        Dim resultMsg As String = ""
        Dim objXMLresponse As XmlDocument
        Dim nodeReturn As XmlNodeList
        ' Holds the value to return. It is the id text on status "0" and "E" plus the status
        ' otherwise. Because it is not reset on each pass, a later pass that parses nothing keeps
        ' an earlier pass's value.
        Dim strErrorCode As String = ""

        Dim Xml_info As String = ""


        Try


            Dim LastStatus As String = ""

            ' When ConnToServerReTryMaxTime is below 1 the body never runs and the empty string
            ' set above is returned.
            For RetryCount As Integer = 1 To ConnToServerReTryMaxTime

                ' Cleared on each pass, so a pass that fails or finds no status element hands ""
                ' to CheckTokenByReturnStatus instead of a stale status.
                LastStatus = ""


                Try

                    ' The request is rebuilt on every pass, so a retry carries the tokenString and
                    ' etagString current at that moment, including a scrip taken from the previous
                    ' reply.
                    Xml_info = API_createFolder_XML(FolderParentID, FolderName, isencrypted, FolderDateInfo, issharing)

                    resultMsg = postData(InfoRelayURL + "/folder/create/", Xml_info, 10, "", True, "", Nothing).Return_XML

                    objXMLresponse = New XmlDocument
                    ' With XmlResolver set to Nothing, the parser does not fetch external DTDs or
                    ' entities that the reply names.
                    objXMLresponse.XmlResolver = Nothing
                    objXMLresponse.LoadXml(resultMsg)

                    '取回nodelist放到xmllist變數裡
                    nodeReturn = objXMLresponse.SelectNodes("create")

                    ' The reply root must be create. Otherwise neither the result nor etagString
                    ' is updated here, although the assignment after this block still copies
                    ' strErrorCode.
                    If nodeReturn.Count <> 0 Then
                        If nodeReturn.Item(0).SelectNodes("status").Count = 0 Then
                            PF.debugLog2("ServerAPI", "API_createFolder no status item", PublicFunction.LogLevel.LogLevel_1)
                        Else
                            LastStatus = nodeReturn.Item(0).SelectNodes("status").Item(0).InnerText

                            ' Example: a reply holding status 0 and id 123 yields "123", while
                            ' status 7 yields "E7".
                            If LastStatus = "0" Then
                                strErrorCode = nodeReturn.Item(0).SelectNodes("id").Item(0).InnerText
                            Else
                                strErrorCode = "E" + nodeReturn.Item(0).SelectNodes("status").Item(0).InnerText
                            End If

                        End If

                        If nodeReturn.Item(0).SelectNodes("scrip").Count = 0 Then
                            PF.debugLog2("ServerAPI", "API_createFolder no scrip item", PublicFunction.LogLevel.LogLevel_1)
                        Else
                            ' The reply's scrip replaces the shared etagString, which every
                            ' builder in this file sends in its next request. A reply without
                            ' scrip leaves the old value in place.
                            etagString = nodeReturn.Item(0).SelectNodes("scrip").Item(0).InnerText
                        End If
                    End If


                    ' Runs even when the reply had no create root, so the result becomes whatever
                    ' strErrorCode already held from this pass or an earlier one.
                    API_createFolder = strErrorCode

                Catch ex As Exception
                    ' A failed post, an unparsable reply or a missing element ends only this pass.
                    ' LastStatus stays "" and the check below decides whether to try again.
                    PF.debugLog2("ServerAPI", "API_createFolder:" & ex.Message, PublicFunction.LogLevel.isError)

                End Try

                ' The loop ends as soon as CheckTokenByReturnStatus returns False for this pass's
                ' status, which may be "". Only a True result leads to another attempt.
                If Not CheckTokenByReturnStatus(LastStatus, "FirstTry") Then
                    Exit For
                End If


            Next

            nodeReturn = Nothing
            objXMLresponse = Nothing


        Catch ex As Exception
            PF.debugLog2("ServerAPI", "API_createFolder:" & ex.Message, PublicFunction.LogLevel.isError)
            ' The result is cleared only when no id or error code was captured before the failure.
            If strErrorCode = "" Then
                API_createFolder = ""
            End If

        Finally

            ' Clearing is repeated in Finally so the references are also dropped on the exception
            ' path.
            nodeReturn = Nothing
            objXMLresponse = Nothing

        End Try


    End Function


    ''' <summary>
    ''' xml producer for API_RenameFolder
    ''' </summary>
    ''' <param name="infolderID"></param>
    ''' <param name="NewName"></param>
    ''' <returns></returns>
    Private Function API_RenameFolder_XML(infolderID As String, NewName As String, isencrypted As Boolean, issharing As Boolean) As String
        ' Returns "" if building throws, because the empty Catch drops the exception. The caller
        ' then posts that empty body.
        API_RenameFolder_XML = ""

        Try

            Dim Xml_Out As New XmlDocument
            Xml_Out.XmlResolver = Nothing

            '產生Doc最Root的Node
            Dim tmpCUrCharElement As XmlElement = Xml_Out.CreateElement("rename")
            ' The root element names the action, and the caller reads the reply back under the
            ' same root name.
            Xml_Out.AppendChild(tmpCUrCharElement)

            tmpCUrCharElement = Xml_Out.CreateElement("token")
            tmpCUrCharElement.InnerText = tokenString
            Xml_Out.DocumentElement.AppendChild(tmpCUrCharElement)

            ' The scrip element carries etagString, the value most recently returned in any reply
            ' handled in this file.
            tmpCUrCharElement = Xml_Out.CreateElement("scrip", "")
            tmpCUrCharElement.InnerText = etagString
            Xml_Out.DocumentElement.AppendChild(tmpCUrCharElement)

            tmpCUrCharElement = Xml_Out.CreateElement("userid", "")
            tmpCUrCharElement.InnerText = NowUserID
            Xml_Out.DocumentElement.AppendChild(tmpCUrCharElement)

            tmpCUrCharElement = Xml_Out.CreateElement("id", "")
            tmpCUrCharElement.InnerText = infolderID
            Xml_Out.DocumentElement.AppendChild(tmpCUrCharElement)


            tmpCUrCharElement = Xml_Out.CreateElement("display", "")
            ' The new name is sent as Base64 of its UTF-8 bytes, so any characters pass through
            ' the XML unchanged. For example "ab" becomes "YWI=".
            tmpCUrCharElement.InnerText = Convert.ToBase64String(Encoding.UTF8.GetBytes(NewName))
            Xml_Out.DocumentElement.AppendChild(tmpCUrCharElement)

            ' Both flags are written as "1" or "0", not as True or False.
            tmpCUrCharElement = Xml_Out.CreateElement("issharing", "")
            If issharing Then
                tmpCUrCharElement.InnerText = "1"
            Else
                tmpCUrCharElement.InnerText = "0"
            End If
            Xml_Out.DocumentElement.AppendChild(tmpCUrCharElement)

            tmpCUrCharElement = Xml_Out.CreateElement("isencrypted", "")
            If isencrypted Then
                tmpCUrCharElement.InnerText = "1"
            Else
                tmpCUrCharElement.InnerText = "0"
            End If
            Xml_Out.DocumentElement.AppendChild(tmpCUrCharElement)

            ' OuterXml serialises the whole document with no XML declaration, because none was
            ' added.
            API_RenameFolder_XML = Xml_Out.OuterXml

        Catch ex As Exception

        End Try

    End Function

    Public Function API_RenameFolder(infolderID As String, NewName As String, isencrypted As Boolean, issharing As Boolean) As Boolean

        ' Starts True, so a pass whose reply lacks a rename root or a status element leaves True
        ' in place. Only a parsed non-"0" status or an outer failure makes it False.
        API_RenameFolder = True


        ' Trims the name before the empty test, so a name of only spaces is rejected here. The
        ' illegal-name test applies only when the folder is not encrypted.
        If NewName.Length > PF.MaxFileFolderNameLen Or NewName.Trim.Length = 0 Or (Not isencrypted And IsNameIllegal(NewName)) Then
            Return False
        End If


        If Token(10) = "" Then
            Return False
        End If


        Dim resultMsg As String = ""
        Dim objXMLresponse As XmlDocument
        Dim nodeReturn As XmlNodeList

        Dim Xml_info As String = ""


        Try


            Dim LastStatus As String = ""

            ' Uses the same retry pattern as folder creation: rebuild, post, parse, then let
            ' CheckTokenByReturnStatus decide whether to repeat.
            For RetryCount As Integer = 1 To ConnToServerReTryMaxTime

                LastStatus = ""

                Try

                    Xml_info = API_RenameFolder_XML(infolderID, NewName, isencrypted, issharing)

                    resultMsg = postData(InfoRelayURL + "/folder/rename/", Xml_info, 10, "", True, "", Nothing).Return_XML

                    objXMLresponse = New XmlDocument
                    objXMLresponse.XmlResolver = Nothing
                    objXMLresponse.LoadXml(resultMsg)

                    '取回nodelist放到xmllist變數裡
                    nodeReturn = objXMLresponse.SelectNodes("rename")

                    ' Exit Try jumps past the Catch to the retry check with LastStatus still
                    ' empty.
                    If nodeReturn.Count = 0 Then
                        Exit Try
                    End If
                    If nodeReturn.Item(0).SelectNodes("status").Count = 0 Then
                        PF.debugLog2("ServerAPI", "API_RenameFolder no status item", PublicFunction.LogLevel.LogLevel_1)
                    Else
                        LastStatus = nodeReturn.Item(0).SelectNodes("status").Item(0).InnerText
                        ' The result reflects the latest parsed status. If a retry happens, a
                        ' non-"0" status on the first pass followed by "0" on the next returns
                        ' True.
                        If LastStatus = "0" Then
                            API_RenameFolder = True
                        Else
                            API_RenameFolder = False
                        End If
                    End If

                    If nodeReturn.Item(0).SelectNodes("scrip").Count = 0 Then
                        PF.debugLog2("ServerAPI", "API_RenameFolder no scrip item", PublicFunction.LogLevel.LogLevel_1)
                    Else
                        etagString = nodeReturn.Item(0).SelectNodes("scrip").Item(0).InnerText
                    End If

                Catch ex As Exception
                    PF.debugLog2("ServerAPI", "API_RenameFolder:" & ex.Message, PublicFunction.LogLevel.isError)
                End Try

                If Not CheckTokenByReturnStatus(LastStatus, "FirstTry") Then
                    Exit For
                End If


            Next


            nodeReturn = Nothing
            objXMLresponse = Nothing


        Catch ex As Exception
            PF.debugLog2("ServerAPI", "API_RenameFolder:" & ex.Message, PublicFunction.LogLevel.isError)
            API_RenameFolder = False

        Finally

            nodeReturn = Nothing
            objXMLresponse = Nothing

        End Try

    End Function

    ''' <summary>
    ''' xml producer for API_MoveFolder
    ''' </summary>
    ''' <param name="FolderID"></param>
    ''' <param name="ParentID"></param>
    ''' <returns></returns>
    Private Function API_MoveFolder_XML(FolderID As String, ParentID As String) As String
        ' Builds the move request: a move root holding token, scrip, userid, the folder id and the
        ' target parent id, all as plain text. It returns "" if building throws.
        API_MoveFolder_XML = ""

        Try

            Dim Xml_Out As New XmlDocument
            Xml_Out.XmlResolver = Nothing

            '產生Doc最Root的Node
            Dim tmpCUrCharElement As XmlElement = Xml_Out.CreateElement("move")
            Xml_Out.AppendChild(tmpCUrCharElement)

            tmpCUrCharElement = Xml_Out.CreateElement("token")
            tmpCUrCharElement.InnerText = tokenString
            Xml_Out.DocumentElement.AppendChild(tmpCUrCharElement)

            tmpCUrCharElement = Xml_Out.CreateElement("scrip", "")
            tmpCUrCharElement.InnerText = etagString
            Xml_Out.DocumentElement.AppendChild(tmpCUrCharElement)

            tmpCUrCharElement = Xml_Out.CreateElement("userid", "")
            tmpCUrCharElement.InnerText = NowUserID
            Xml_Out.DocumentElement.AppendChild(tmpCUrCharElement)

            tmpCUrCharElement = Xml_Out.CreateElement("id", "")
            tmpCUrCharElement.InnerText = FolderID
            Xml_Out.DocumentElement.AppendChild(tmpCUrCharElement)

            tmpCUrCharElement = Xml_Out.CreateElement("parent", "")
            ' The parent is sent exactly as given. API_MoveFolder passes the value already mapped
            ' by PF.GetRealFolderID.
            tmpCUrCharElement.InnerText = ParentID
            Xml_Out.DocumentElement.AppendChild(tmpCUrCharElement)

            API_MoveFolder_XML = Xml_Out.OuterXml

        Catch ex As Exception

        End Try

    End Function

    Public Function API_MoveFolder(FolderID As String, ParentID As String) As Boolean

        ' The target is mapped before the checks, so the comparison with FolderID uses the mapped
        ' id.
        ParentID = PF.GetRealFolderID(ParentID)

        ' Refuses to move a folder into itself and refuses a non-numeric target. Example: FolderID
        ' "42" with a ParentID that maps to "42" returns False without contacting the server.
        ' FolderID itself is not validated.
        If FolderID = ParentID Or Not IsNumeric(ParentID) Then
            Return False
        End If

        ' Unlike the rename-folder and remove calls, this starts False, so a reply that is
        ' unreadable on every pass reports failure.
        API_MoveFolder = False

        If Token(10) = "" Then
            Return False
        End If


        Dim resultMsg As String = ""
        Dim objXMLresponse As XmlDocument
        Dim nodeReturn As XmlNodeList

        Dim Xml_info As String = ""

        Try

            Dim LastStatus As String = ""

            For RetryCount As Integer = 1 To ConnToServerReTryMaxTime

                LastStatus = ""

                Try

                    Xml_info = API_MoveFolder_XML(FolderID, ParentID)

                    resultMsg = postData(InfoRelayURL + "/folder/move/", Xml_info, 10, "", True, "", Nothing).Return_XML

                    objXMLresponse = New XmlDocument
                    objXMLresponse.XmlResolver = Nothing
                    objXMLresponse.LoadXml(resultMsg)

                    '取回nodelist放到xmllist變數裡
                    nodeReturn = objXMLresponse.SelectNodes("move")

                    ' A reply without a move root leaves the result and etagString unchanged for
                    ' this pass.
                    If nodeReturn.Count = 0 Then
                        Exit Try
                    End If
                    If nodeReturn.Item(0).SelectNodes("status").Count = 0 Then
                        PF.debugLog2("ServerAPI", "API_MoveFolder no status item", PublicFunction.LogLevel.LogLevel_1)
                    Else
                        LastStatus = nodeReturn.Item(0).SelectNodes("status").Item(0).InnerText

                        If LastStatus = "0" Then
                            API_MoveFolder = True
                        Else
                            API_MoveFolder = False
                        End If

                    End If

                    If nodeReturn.Item(0).SelectNodes("scrip").Count = 0 Then
                        PF.debugLog2("ServerAPI", "API_MoveFolder no scrip item", PublicFunction.LogLevel.LogLevel_1)
                    Else
                        ' As in the other calls, the scrip is stored even when the status signals
                        ' failure.
                        etagString = nodeReturn.Item(0).SelectNodes("scrip").Item(0).InnerText
                    End If

                Catch ex As Exception
                    PF.debugLog2("ServerAPI", "API_MoveFolder:" & ex.Message, PublicFunction.LogLevel.isError)
                End Try


                If Not CheckTokenByReturnStatus(LastStatus, "FirstTry") Then
                    Exit For
                End If


            Next


            nodeReturn = Nothing
            objXMLresponse = Nothing


        Catch ex As Exception
            PF.debugLog2("ServerAPI", "API_MoveFolder:" & ex.Message, PublicFunction.LogLevel.isError)
            API_MoveFolder = False

        Finally

            nodeReturn = Nothing
            objXMLresponse = Nothing

        End Try

    End Function


    ''' <summary>
    ''' xml producer for API_RemoveFolder
    ''' </summary>
    ''' <param name="folderID"></param>
    ''' <param name="OnlyKillChild"></param>
    ''' <returns></returns>
    Private Function API_RemoveFolder_XML(folderID As String, OnlyKillChild As Boolean, Optional isBackup As Boolean = False) As String
        ' Returns "" if building throws. The optional flags only add or change elements; they
        ' never remove the fixed ones.
        API_RemoveFolder_XML = ""

        Try

            Dim Xml_Out As New XmlDocument
            Xml_Out.XmlResolver = Nothing

            '產生Doc最Root的Node
            Dim tmpCUrCharElement As XmlElement = Xml_Out.CreateElement("remove")
            Xml_Out.AppendChild(tmpCUrCharElement)

            tmpCUrCharElement = Xml_Out.CreateElement("token")
            tmpCUrCharElement.InnerText = tokenString
            Xml_Out.DocumentElement.AppendChild(tmpCUrCharElement)

            tmpCUrCharElement = Xml_Out.CreateElement("scrip", "")
            tmpCUrCharElement.InnerText = etagString
            Xml_Out.DocumentElement.AppendChild(tmpCUrCharElement)

            tmpCUrCharElement = Xml_Out.CreateElement("userid", "")
            tmpCUrCharElement.InnerText = NowUserID
            Xml_Out.DocumentElement.AppendChild(tmpCUrCharElement)

            ' For a backup removal, a computerseq element holding a fixed marker is inserted
            ' before id. Otherwise the element is left out entirely rather than sent empty.
            If isBackup Then
                tmpCUrCharElement = Xml_Out.CreateElement("computerseq", "")
                tmpCUrCharElement.InnerText = "my.backup.override"
                Xml_Out.DocumentElement.AppendChild(tmpCUrCharElement)
            End If

            tmpCUrCharElement = Xml_Out.CreateElement("id", "")
            tmpCUrCharElement.InnerText = folderID
            Xml_Out.DocumentElement.AppendChild(tmpCUrCharElement)

            ' ischildonly is sent on every folder removal, as "1" when OnlyKillChild is set and
            ' "0" otherwise.
            tmpCUrCharElement = Xml_Out.CreateElement("ischildonly", "")
            If OnlyKillChild Then
                tmpCUrCharElement.InnerText = "1"
            Else
                tmpCUrCharElement.InnerText = "0"
            End If
            Xml_Out.DocumentElement.AppendChild(tmpCUrCharElement)

            API_RemoveFolder_XML = Xml_Out.OuterXml

        Catch ex As Exception

        End Try

    End Function

    Public Function API_RemoveFolder(folderID As String, Optional OnlyKillChild As Boolean = False, Optional isBackup As Boolean = False) As Boolean

        ' Starts True. Status "0" sets it True, any other parsed status sets it False, and an
        ' unreadable or rootless reply keeps the value from earlier passes.
        API_RemoveFolder = True


        If Token(10) = "" Then
            Return False
        End If


        Dim resultMsg As String = ""
        Dim objXMLresponse As XmlDocument
        Dim nodeReturn As XmlNodeList

        Dim Xml_info As String = ""


        Try

            Dim LastStatus As String = ""

            For RetryCount As Integer = 1 To ConnToServerReTryMaxTime

                LastStatus = ""

                Try


                    ' The isBackup flag is forwarded so that each retry's request carries the same
                    ' computerseq element.
                    Xml_info = API_RemoveFolder_XML(folderID, OnlyKillChild, isBackup)

                    resultMsg = postData(InfoRelayURL + "/folder/remove/", Xml_info, 10, "", True, "", Nothing).Return_XML


                    objXMLresponse = New XmlDocument
                    objXMLresponse.XmlResolver = Nothing

                    ' Parsing is guarded separately here, so a malformed reply gets a status hint
                    ' in the log, not just the parser's message.
                    Try
                        objXMLresponse.LoadXml(resultMsg)
                        nodeReturn = objXMLresponse.SelectNodes("remove")
                    Catch ex As Exception
                        PF.debugLog2("ServerAPI", "API_RemoveFolder return xml:" & ex.Message, PublicFunction.LogLevel.isError)
                        nodeReturn = Nothing
                    End Try

                    If nodeReturn Is Nothing Then

                        Try
                            ' Takes up to three characters after the first status tag and strips
                            ' "<" and "/". For a reply containing <status>12</status> it logs
                            ' "12". If Substring throws, the empty Catch drops the log line.
                            PF.debugLog2("ServerAPI", "API_RemoveFolder Return :" & resultMsg.Substring(resultMsg.IndexOf("<status>") + 8, 3).Replace("<", "").Replace("/", ""), PublicFunction.LogLevel.isError)

                        Catch ex As Exception

                        End Try

                        ' Leaving through Exit Try keeps LastStatus empty, so the retry check
                        ' still runs for this pass.
                        Exit Try

                    End If

                    '取回nodelist放到xmllist變數裡
                    If nodeReturn.Count = 0 Then
                        Exit Try
                    End If
                    If nodeReturn.Item(0).SelectNodes("status").Count = 0 Then
                        PF.debugLog2("ServerAPI", "API_RemoveFolder no status item", PublicFunction.LogLevel.LogLevel_1)
                    Else
                        LastStatus = nodeReturn.Item(0).SelectNodes("status").Item(0).InnerText
                        If LastStatus = "0" Then
                            API_RemoveFolder = True
                        Else
                            API_RemoveFolder = False
                        End If
                    End If

                    If nodeReturn.Item(0).SelectNodes("scrip").Count = 0 Then
                        PF.debugLog2("ServerAPI", "API_RemoveFolder no scrip item", PublicFunction.LogLevel.LogLevel_1)
                    Else
                        ' Stored before the retry check, so a repeated request sends this new
                        ' scrip.
                        etagString = nodeReturn.Item(0).SelectNodes("scrip").Item(0).InnerText
                    End If

                Catch ex As Exception
                    PF.debugLog2("ServerAPI", "API_RemoveFolder:" & ex.Message, PublicFunction.LogLevel.isError)
                End Try


                ' The outer block here has only Finally, so an exception escaping the loop, such
                ' as one from CheckTokenByReturnStatus, reaches the caller instead of being turned
                ' into False.
                If Not CheckTokenByReturnStatus(LastStatus, "FirstTry") Then
                    Exit For
                End If


            Next

            nodeReturn = Nothing
            objXMLresponse = Nothing

        Finally

            nodeReturn = Nothing
            objXMLresponse = Nothing

        End Try

    End Function

#End Region


#Region "檔案動作"

    ''' <summary>
    ''' Builds the file rename request with the same layout as the folder version but without an
    ''' issharing element. It returns "" if building throws.
    ''' </summary>
    Private Function API_RenameFile_XML(fileID As String, NewName As String, isencrypted As Boolean) As String
        API_RenameFile_XML = ""

        Try

            Dim Xml_Out As New XmlDocument
            Xml_Out.XmlResolver = Nothing

            '產生Doc最Root的Node
            Dim tmpCUrCharElement As XmlElement = Xml_Out.CreateElement("rename")
            Xml_Out.AppendChild(tmpCUrCharElement)

            tmpCUrCharElement = Xml_Out.CreateElement("token")
            tmpCUrCharElement.InnerText = tokenString
            Xml_Out.DocumentElement.AppendChild(tmpCUrCharElement)

            tmpCUrCharElement = Xml_Out.CreateElement("scrip", "")
            tmpCUrCharElement.InnerText = etagString
            Xml_Out.DocumentElement.AppendChild(tmpCUrCharElement)


            tmpCUrCharElement = Xml_Out.CreateElement("userid", "")
            tmpCUrCharElement.InnerText = NowUserID
            Xml_Out.DocumentElement.AppendChild(tmpCUrCharElement)

            tmpCUrCharElement = Xml_Out.CreateElement("id", "")
            tmpCUrCharElement.InnerText = fileID
            Xml_Out.DocumentElement.AppendChild(tmpCUrCharElement)


            tmpCUrCharElement = Xml_Out.CreateElement("display", "")
            ' File names are encoded the same way as folder names, as Base64 of their UTF-8 bytes.
            tmpCUrCharElement.InnerText = Convert.ToBase64String(Encoding.UTF8.GetBytes(NewName))
            Xml_Out.DocumentElement.AppendChild(tmpCUrCharElement)

            tmpCUrCharElement = Xml_Out.CreateElement("isencrypted", "")
            If isencrypted Then
                tmpCUrCharElement.InnerText = "1"
            Else
                tmpCUrCharElement.InnerText = "0"
            End If
            Xml_Out.DocumentElement.AppendChild(tmpCUrCharElement)

            API_RenameFile_XML = Xml_Out.OuterXml

        Catch ex As Exception

        End Try

    End Function

    ''' <summary>
    ''' The result is never initialised, so it starts as False. Replies that never yield a status
    ''' leave False, whereas the folder rename starts True.
    ''' </summary>
    Public Function API_RenameFile(fileID As String, NewName As String, isencrypted As Boolean) As Boolean

        ' Uses the same name rules as folder rename with the terms in a different order. And still
        ' evaluates IsNameIllegal for encrypted names.
        If NewName.Length > PF.MaxFileFolderNameLen Or NewName.Trim.Length = 0 Or (IsNameIllegal(NewName) And Not isencrypted) Then
            Return False
        End If

        If Token(10) = "" Then
            Return False
        End If


        Dim resultMsg As String = ""
        ' This instance is replaced on every pass before it is used.
        Dim objXMLresponse As New XmlDocument
        objXMLresponse.XmlResolver = Nothing
        Dim nodeReturn As XmlNodeList

        Dim Xml_info As String = ""


        Try

            Dim LastStatus As String = ""

            For RetryCount As Integer = 1 To ConnToServerReTryMaxTime

                LastStatus = ""

                Try

                    Xml_info = API_RenameFile_XML(fileID, NewName, isencrypted)

                    resultMsg = postData(InfoRelayURL + "/file/rename/", Xml_info, 10, "", True, "", Nothing).Return_XML

                    objXMLresponse = New XmlDocument
                    objXMLresponse.XmlResolver = Nothing
                    objXMLresponse.LoadXml(resultMsg)

                    '取回nodelist放到xmllist變數裡
                    nodeReturn = objXMLresponse.SelectNodes("rename")

                    If nodeReturn.Count = 0 Then
                        ' A reply without a rename root changes neither the result nor etagString.
                        Exit Try
                    End If
                    If nodeReturn.Item(0).SelectNodes("status").Count = 0 Then
                        PF.debugLog2("ServerAPI", "API_RenameFile no status item", PublicFunction.LogLevel.LogLevel_1)
                    Else
                        LastStatus = nodeReturn.Item(0).SelectNodes("status").Item(0).InnerText
                        If LastStatus = "0" Then
                            API_RenameFile = True
                        Else
                            API_RenameFile = False
                        End If
                    End If

                    If nodeReturn.Item(0).SelectNodes("scrip").Count = 0 Then
                        PF.debugLog2("ServerAPI", "API_RenameFile no scrip item", PublicFunction.LogLevel.LogLevel_1)
                    Else
                        ' The updated scrip is sent by the next request any method here builds.
                        etagString = nodeReturn.Item(0).SelectNodes("scrip").Item(0).InnerText
                    End If

                Catch ex As Exception
                    PF.debugLog2("ServerAPI", "API_RenameFile:" & ex.Message, PublicFunction.LogLevel.isError)
                End Try

                If Not CheckTokenByReturnStatus(LastStatus, "FirstTry") Then
                    Exit For
                End If

            Next

            nodeReturn = Nothing
            objXMLresponse = Nothing

        Catch ex As Exception
            API_RenameFile = False
            PF.debugLog2("ServerAPI", "API_RenameFile:" & ex.Message, PublicFunction.LogLevel.isError)

        Finally

            nodeReturn = Nothing
            objXMLresponse = Nothing

        End Try

    End Function


    ''' <summary>
    ''' Builds the file move request: root move, then token, scrip, userid, the file id and the new
    ''' parent id. It returns "" if building throws.
    ''' </summary>
    Private Function API_MoveFile_XML(FileID As String, NewParentID As String) As String
        API_MoveFile_XML = ""

        Try

            Dim Xml_Out As New XmlDocument
            Xml_Out.XmlResolver = Nothing

            '產生Doc最Root的Node
            Dim tmpCUrCharElement As XmlElement = Xml_Out.CreateElement("move")
            Xml_Out.AppendChild(tmpCUrCharElement)

            tmpCUrCharElement = Xml_Out.CreateElement("token")
            tmpCUrCharElement.InnerText = tokenString
            Xml_Out.DocumentElement.AppendChild(tmpCUrCharElement)

            tmpCUrCharElement = Xml_Out.CreateElement("scrip", "")
            tmpCUrCharElement.InnerText = etagString
            Xml_Out.DocumentElement.AppendChild(tmpCUrCharElement)

            tmpCUrCharElement = Xml_Out.CreateElement("userid", "")
            tmpCUrCharElement.InnerText = NowUserID
            Xml_Out.DocumentElement.AppendChild(tmpCUrCharElement)

            tmpCUrCharElement = Xml_Out.CreateElement("id", "")
            tmpCUrCharElement.InnerText = FileID
            Xml_Out.DocumentElement.AppendChild(tmpCUrCharElement)

            tmpCUrCharElement = Xml_Out.CreateElement("parent", "")
            tmpCUrCharElement.InnerText = NewParentID
            Xml_Out.DocumentElement.AppendChild(tmpCUrCharElement)

            API_MoveFile_XML = Xml_Out.OuterXml

        Catch ex As Exception

        End Try

    End Function

    ''' <summary>
    ''' Like API_RenameFile, the result starts as False, so only a parsed status "0" can make it
    ''' True.
    ''' </summary>
    Public Function API_MoveFile(FileID As String, NewParentID As String) As Boolean

        ' Only the target is validated, as a number after mapping. FileID is passed through as
        ' given.
        NewParentID = PF.GetRealFolderID(NewParentID)

        If Not IsNumeric(NewParentID) Then
            Return False
        End If

        If Token(10) = "" Then
            Return False
        End If


        Dim resultMsg As String = ""
        Dim objXMLresponse As New XmlDocument
        objXMLresponse.XmlResolver = Nothing
        Dim nodeReturn As XmlNodeList

        Dim Xml_info As String = ""


        Try

            Dim LastStatus As String = ""

            For RetryCount As Integer = 1 To ConnToServerReTryMaxTime

                LastStatus = ""

                Try

                    Xml_info = API_MoveFile_XML(FileID, NewParentID)

                    resultMsg = postData(InfoRelayURL + "/file/move/", Xml_info, 10, "", True, "", Nothing).Return_XML

                    objXMLresponse = New XmlDocument
                    objXMLresponse.XmlResolver = Nothing
                    objXMLresponse.LoadXml(resultMsg)

                    '取回nodelist放到xmllist變數裡
                    nodeReturn = objXMLresponse.SelectNodes("move")

                    If nodeReturn.Count = 0 Then
                        Exit Try
                    End If
                    If nodeReturn.Item(0).SelectNodes("status").Count = 0 Then
                        PF.debugLog2("ServerAPI", "API_MoveFile no status item", PublicFunction.LogLevel.LogLevel_1)
                    Else
                        ' The status is compared as text, so only the exact string "0" counts as
                        ' success.
                        LastStatus = nodeReturn.Item(0).SelectNodes("status").Item(0).InnerText
                        If LastStatus = "0" Then
                            API_MoveFile = True
                        Else
                            API_MoveFile = False
                        End If
                    End If

                    If nodeReturn.Item(0).SelectNodes("scrip").Count = 0 Then
                        PF.debugLog2("ServerAPI", "API_MoveFile no scrip item", PublicFunction.LogLevel.LogLevel_1)
                    Else
                        etagString = nodeReturn.Item(0).SelectNodes("scrip").Item(0).InnerText
                    End If

                Catch ex As Exception
                    PF.debugLog2("ServerAPI", "API_MoveFile:" & ex.Message, PublicFunction.LogLevel.isError)
                End Try

                If Not CheckTokenByReturnStatus(LastStatus, "FirstTry") Then
                    Exit For
                End If


            Next

            nodeReturn = Nothing
            objXMLresponse = Nothing


        Catch ex As Exception
            PF.debugLog2("ServerAPI", "API_MoveFile:" & ex.Message, PublicFunction.LogLevel.isError)
            API_MoveFile = False

        Finally

            nodeReturn = Nothing
            objXMLresponse = Nothing

        End Try

    End Function

    ''' <summary>
    ''' The optional backup marker goes before id, as in the folder remove request. There is no
    ''' ischildonly element for files.
    ''' </summary>
    Private Function API_RemoveFile_XML(fileID As String, Optional isBackup As Boolean = False) As String
        API_RemoveFile_XML = ""

        Try

            Dim Xml_Out As New XmlDocument
            Xml_Out.XmlResolver = Nothing

            '產生Doc最Root的Node
            Dim tmpCUrCharElement As XmlElement = Xml_Out.CreateElement("remove")
            Xml_Out.AppendChild(tmpCUrCharElement)

            tmpCUrCharElement = Xml_Out.CreateElement("token")
            tmpCUrCharElement.InnerText = tokenString
            Xml_Out.DocumentElement.AppendChild(tmpCUrCharElement)

            tmpCUrCharElement = Xml_Out.CreateElement("scrip", "")
            tmpCUrCharElement.InnerText = etagString
            Xml_Out.DocumentElement.AppendChild(tmpCUrCharElement)

            tmpCUrCharElement = Xml_Out.CreateElement("userid", "")
            tmpCUrCharElement.InnerText = NowUserID
            Xml_Out.DocumentElement.AppendChild(tmpCUrCharElement)

            If isBackup Then
                tmpCUrCharElement = Xml_Out.CreateElement("computerseq", "")
                tmpCUrCharElement.InnerText = "my.backup.override"
                Xml_Out.DocumentElement.AppendChild(tmpCUrCharElement)
            End If

            tmpCUrCharElement = Xml_Out.CreateElement("id", "")
            tmpCUrCharElement.InnerText = fileID
            Xml_Out.DocumentElement.AppendChild(tmpCUrCharElement)


            API_RemoveFile_XML = Xml_Out.OuterXml

        Catch ex As Exception

        End Try

    End Function

    Public Function API_RemoveFile(fileID As String, Optional isBackup As Boolean = False) As Boolean

        ' Starts True like the folder remove, so replies with no remove root or no status leave
        ' True. Only a non-"0" status or an outer failure gives False.
        API_RemoveFile = True

        If Token(10) = "" Then
            Return False
        End If


        Dim resultMsg As String = ""
        Dim objXMLresponse As XmlDocument
        Dim nodeReturn As XmlNodeList

        Dim Xml_info As String = ""


        Try

            Dim LastStatus As String = ""

            For RetryCount As Integer = 1 To ConnToServerReTryMaxTime

                LastStatus = ""

                Try
                    Xml_info = API_RemoveFile_XML(fileID, isBackup)

                    resultMsg = postData(InfoRelayURL + "/file/remove/", Xml_info, 10, "", True, "", Nothing).Return_XML


                    objXMLresponse = New XmlDocument
                    objXMLresponse.XmlResolver = Nothing

                    ' Unlike the folder remove, a malformed reply has no separate guard. LoadXml
                    ' throws to this pass's Catch, which logs the parser's message and goes on to
                    ' the retry check.
                    objXMLresponse.LoadXml(resultMsg)

                    nodeReturn = objXMLresponse.SelectNodes("remove")

                    '取回nodelist放到xmllist變數裡
                    If nodeReturn.Count = 0 Then
                        Exit Try
                    End If
                    If nodeReturn.Item(0).SelectNodes("status").Count = 0 Then
                        PF.debugLog2("ServerAPI", "API_RemoveFile no status item", PublicFunction.LogLevel.LogLevel_1)
                    Else
                        LastStatus = nodeReturn.Item(0).SelectNodes("status").Item(0).InnerText
                        If LastStatus = "0" Then
                            API_RemoveFile = True
                        Else
                            API_RemoveFile = False
                        End If
                    End If

                    If nodeReturn.Item(0).SelectNodes("scrip").Count = 0 Then
                        PF.debugLog2("ServerAPI", "API_RemoveFile no scrip item", PublicFunction.LogLevel.LogLevel_1)
                    Else
                        ' The scrip is taken from the reply whatever the status was.
                        etagString = nodeReturn.Item(0).SelectNodes("scrip").Item(0).InnerText
                    End If

                Catch ex As Exception
                    PF.debugLog2("ServerAPI", "API_RemoveFile:" & ex.Message, PublicFunction.LogLevel.isError)
                End Try

                ' Stops the loop once CheckTokenByReturnStatus returns False for this pass's
                ' status.
                If Not CheckTokenByReturnStatus(LastStatus, "FirstTry") Then
                    Exit For
                End If


            Next

            nodeReturn = Nothing
            objXMLresponse = Nothing

        Catch ex As Exception
            ' Reached only by exceptions raised outside the inner Try, such as one from
            ' CheckTokenByReturnStatus.
            API_RemoveFile = False
            PF.debugLog2("ServerAPI", "API_RemoveFile:" & ex.Message, PublicFunction.LogLevel.isError)

        Finally

            nodeReturn = Nothing
            objXMLresponse = Nothing

        End Try

    End Function


#End Region


End Class
