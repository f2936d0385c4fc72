' Adds machine-identity lookups, LAN discovery of home cloud boxes, home cloud sign-in with NAT
' setup, and a health report post to the ServerAPI class. Discovery opens one UDP client per local
' address and broadcasts a request packet. An asynchronous receive callback collects responders
' into a shared list under a lock. The list is then copied, the loopback address is added when the
' local box configuration names the same area, and the clients are closed. Sign-in creates or
' reuses the NAT reflection object, polls its reConnect status for up to a minute, turns the
' reported port pairs into a local HTTPS URL, waits for that URL to answer, and then keeps the
' access code and device id. Resets go through a throttle, and most steps log and swallow their
' exceptions instead of passing them to the caller.
Imports System
Imports System.ComponentModel
Imports System.Data
Imports System.Drawing
Imports System.Linq
Imports System.Text
Imports System.Threading.Thread
Imports System.Windows.Forms
Imports INIFile
Imports log4net
Imports Microsoft.VisualBasic
Imports System.IO
Imports System.Web
Imports System.Net
Imports System.Net.Sockets
Imports System.Runtime.InteropServices
Imports System.Data.SqlClient


Imports MD5.CalcMD5
Imports AWSv4
Imports System.Threading
Imports System.Management


Partial Public Class ServerAPI

    ''' <summary>
    ''' Access code copied from the reflection object's client profile at the end of a sign-in; it
    ''' keeps its previous value when reading it throws.
    ''' </summary>
    Public BriveriaHomeCloudAPI_clientProfile_accesscode As String
    ''' <summary>
    ''' Device id from the same client profile, stored under an area-guid name once the NAT URL
    ''' answers.
    ''' </summary>
    Dim BriveriaHomeCloudAPI_clientProfile_AreaGuid As String
    ''' <summary>
    ''' Local port that the NAT mapping assigned for HTTPS, set together with PF.HomeCloud_SSL_Port.
    ''' </summary>
    Dim HomeCloud_LastNatPort As String

    ''' <summary>
    ''' Cached result of PF.GetPC_ID. An empty value means it has not been fetched yet or the last
    ''' fetch failed.
    ''' </summary>
    Dim PCID As String
    Dim PCID2 As String
    ''' <summary>
    ''' Used both as the local bind port of every sending client and as the broadcast destination
    ''' port.
    ''' </summary>
    Dim port_S As Integer
    ''' <summary>
    ''' Text copy of the last broadcast packet, so the receive callback can recognize its own echoed
    ''' broadcast.
    ''' </summary>
    Dim sendData As String
    ''' <summary>
    ''' One UdpClient per host address, indexed like the Dns AddressList. The sender, the receive
    ''' callback and the cleanup all share this array.
    ''' </summary>
    Dim sendingClient() As System.Net.Sockets.UdpClient
    ''' <summary>
    ''' Running text trace of sends and replies, appended by the receive callback under the list
    ''' lock.
    ''' </summary>
    Dim UdpBroadcast_GetInfo As String
    ''' <summary>
    ''' Area guid of the last broadcast; the HomeBox.cfg check compares against it.
    ''' </summary>
    Dim aregGuid As String
    ''' <summary>
    ''' Addresses of responding servers. Each discovery run replaces this list, and the receive
    ''' callback writes to it under SyncLock.
    ''' </summary>
    Dim UdpBroadcast_ServerList As ArrayList


#Region "Get PCID"
    ''' <summary>
    ''' Lazily fetches and caches the id. In VB a Nothing string compares equal to an empty one, so
    ''' both the first call and any call after a failed fetch go to PF again.
    ''' </summary>
    Public Function GetPC_ID() As String

        If PCID = "" Then
            Try
                PCID = PF.GetPC_ID()
            Catch ex As Exception
                PF.debugLog2("PublicModule", "Get PCID Error:" & ex.Message, PublicFunction.LogLevel.Msg)
                ' Resetting to empty keeps the cache marked as unfilled, so the next call retries.
                PCID = ""

            End Try

        End If

        Return PCID
    End Function

    ''' <summary>
    ''' Same cache-and-retry pattern as GetPC_ID, with its own field so the two ids are fetched and
    ''' retried independently.
    ''' </summary>
    Public Function GetPC_ID2() As String


        If PCID2 = "" Then
            Try
                PCID2 = PF.GetPC_ID2()
            Catch ex As Exception
                PF.debugLog2("PublicModule", "Get PCID2 Error:" & ex.Message, PublicFunction.LogLevel.Msg)
                PCID2 = ""


            End Try
        End If

        Return PCID2
    End Function
#End Region

#Region "app folder"
    ''' <summary>
    ''' These pass straight through to PF on every call, with no caching, unlike the PCID lookups.
    ''' </summary>
    Public Function GetBIOS_SN() As String
        Return PF.GetBIOS_SN
    End Function
    Public Function GetProd_Info() As String
        Return PF.GetProd_Info
    End Function


#End Region

#Region "UDP可開啟連線AWS ,UDP 廣播方法"
    Public Function UdpBroadcast_GetLocalHomeCloudServer(inAregGuid As String, Optional WaitSec As Integer = 3) As ArrayList
        ' A new list for each run drops responders from earlier runs. It must exist before the
        ' sockets start receiving, because the callback locks on it.
        UdpBroadcast_ServerList = New ArrayList()
        UdpBroadcast_InitializeSender()
        UdpBroadcast_Send(inAregGuid)
        Dim ops As ArrayList
        For i As Integer = 0 To 10 * WaitSec
            System.Threading.Thread.Sleep(100)
            System.Windows.Forms.Application.DoEvents()
        Next
        ' Copied under the same lock the callback uses, since replies can still arrive until the
        ' clients are closed below.
        SyncLock UdpBroadcast_ServerList
            If UdpBroadcast_ServerList.Count > 0 Then
                ops = New ArrayList(UdpBroadcast_ServerList)
            Else
                ops = New ArrayList()
            End If
        End SyncLock

        Try
            ' Checks whether this machine hosts a box for the requested area. Each line containing
            ' areaguid= has that text removed and is compared with the guid set by
            ' UdpBroadcast_Send. A missing or unreadable file leaves the list as it is.
            Dim sFilepath As String = PF.GetRealPath("%programdata%/BRIVERIA/HomeCloud/HomeBox.cfg")
            If (File.Exists(sFilepath)) Then

                Try
                    Using g_oStream As New StreamReader(sFilepath)
                        Dim s As String
                        s = g_oStream.ReadLine
                        While s IsNot Nothing
                            If s.IndexOf("areaguid=") >= 0 Then
                                s = s.Replace("areaguid=", "")
                                ' Example: the line areaguid=abc matches only when the requested
                                ' guid is exactly abc; any other text on the line stays in s and
                                ' prevents a match.
                                If s = aregGuid Then
                                    ops.Add("127.0.0.1")
                                End If
                            End If
                            s = g_oStream.ReadLine
                        End While

                    End Using

                Catch ex As Exception

                End Try
            End If
        Catch ex As Exception

        End Try


        ' Clients are closed only after the config check. Replies landing before this go into the
        ' list that was already copied and are not returned.
        UdpBroadcast_StopAndClear()
        Return ops

    End Function
    ''' <summary>
    ''' Closes every client. Each close has its own Try, so one failure, including on a Nothing
    ''' slot, does not stop the rest. Assigning Nothing to the loop variable does not change the
    ''' array entry.
    ''' </summary>
    Private Sub UdpBroadcast_StopAndClear()
        Try


            For Each Item As UdpClient In sendingClient
                Try
                    Item.Close()
                    Item = Nothing
                Catch ex As Exception

                End Try

            Next
        Catch ex As Exception

        End Try
    End Sub
    ''' <summary>
    ''' Creates one broadcast-enabled UdpClient per address returned for the host name. It starts an
    ''' asynchronous receive on each, passing a UdpState with the client and its endpoint to the
    ''' callback.
    ''' </summary>
    Private Sub UdpBroadcast_InitializeSender()
        Try


            Dim cnt As Integer = Dns.GetHostEntry(Dns.GetHostName).AddressList.Length

            Try


                ' ReDim takes an upper bound, so the array gets cnt + 1 slots. The last slot is
                ' never filled and stays Nothing; the loops over sendingClient absorb the
                ' resulting exceptions in their Try blocks.
                ReDim sendingClient(cnt)
            Catch ex As Exception
            End Try

            For i As Integer = 0 To cnt - 1


                Try
                    ' An address that cannot be bound is skipped and its slot stays Nothing, while
                    ' the other addresses still get clients.
                    Dim ipadres As IPAddress = Dns.GetHostEntry(Dns.GetHostName).AddressList(i)
                    Dim localEndpoint As IPEndPoint = New IPEndPoint(ipadres, Me.port_S)
                    sendingClient(i) = New UdpClient(localEndpoint)
                    sendingClient(i).EnableBroadcast = True
                    Dim state As UdpState = New UdpState(sendingClient(i), localEndpoint)

                    sendingClient(i).BeginReceive(AddressOf UdpBroadcast_recv, state)


                Catch ex As Exception
                End Try
            Next
        Catch ex As Exception

        End Try

    End Sub
    ''' <summary>
    ''' Must run after UdpBroadcast_InitializeSender, since it sends through the clients in
    ''' sendingClient. Builds the packet byte by byte: the ASCII header plus one byte, then eight
    ''' two-byte pairs whose second byte is the zero delimiter, then eight zero bytes, then the
    ''' ASCII payload.
    ''' </summary>
    Sub UdpBroadcast_Send(inAregGuid As String)
        aregGuid = inAregGuid
        '解析封包，Server 可回應的UDP 封包資料樣貌為： 
        '1.	'BRIVERIACloud' + Command + Parameter + DELIM 
        'Command 'HomeBoxGetHost'，Parameter 為區網IP 

        '欄位名稱	              欄位type	   欄位大小	  說明	                      Offset
        'Header	            string	        9	    BRIVERIACloud header，固定為 “‘BRIVERIACloud’+delimiter”。	 0
        'Command Type	        ShortInteger	1	    封包所帶指令，參考 Command Reference。	9
        'Command Offset	    ShortInteger	1	    為 “爲 Command 的 Offset + delimiter”。	11, 14, 22
        'Command 長度	        ShortInteger	1	    為 “爲 Command 的長度。	12, 15, 23
        'Parameter Offset	ShortInteger	1	    為 “爲 Parameter 的 Offset + delimiter”。	13, 18, 26
        'Parameter 長度	    ShortInteger	1	    為 “爲 Parameter 的長度 (max length = 128)。	14, 19, 27
        'Delimiter	        Char	        1	    分隔符號，取值為 0。	10, 17, 25
        'Parameter 1	    String	        128	    帶 Parameter 資訊，例如 areaguid。	Parameter1 Offset
        'Parameter 2	    String	        128	    帶 Parameter 資訊，例如 areaguid。	Parameter2 Offset
        'Parameter 3	    String	        Variant	帶 Parameter 資訊，例如 areaguid。	Parameter3 Offset
        'Delimiter Result	Char	        1	    分隔符號，取值為 ‘\n’。	Length – 1

        Dim CommandOffset As Int32 = 0

        Dim Parameter1Offset As Int32 = 0

        Dim Parameter2Offset As Int32 = 0

        Dim Parameter3Offset As Int32 = 0

        ' Trace of the lengths: the header and its extra byte end at 14 bytes. The pairs start at
        ' indices 14, 16, 18, 20, 22, 24 and 26, so Parameter1Offset is 14, CommandOffset 16,
        ' Parameter2Offset 20 and Parameter3Offset 24. After the eight zero bytes the payload
        ' starts at index 36.
        Dim thisbytes As Byte() = System.Text.Encoding.ASCII.GetBytes("BRIVERIACloud")
        Array.Resize(thisbytes, thisbytes.Length + 1)
        thisbytes(thisbytes.Length - 1) = 19

        Array.Resize(thisbytes, thisbytes.Length + 2)
        thisbytes(thisbytes.Length - 2) = 30
        Parameter1Offset = thisbytes.Length - 2
        thisbytes(thisbytes.Length - 1) = 0 'c_delimiter

        Array.Resize(thisbytes, thisbytes.Length + 2)
        thisbytes(thisbytes.Length - 2) = 32
        CommandOffset = thisbytes.Length - 2
        thisbytes(thisbytes.Length - 1) = 0 'c_delimiter

        Array.Resize(thisbytes, thisbytes.Length + 2)
        thisbytes(thisbytes.Length - 2) = 7
        thisbytes(thisbytes.Length - 1) = 0 'c_delimiter

        Array.Resize(thisbytes, thisbytes.Length + 2)
        thisbytes(thisbytes.Length - 2) = 39
        Parameter2Offset = thisbytes.Length - 2
        thisbytes(thisbytes.Length - 1) = 0 'c_delimiter

        Array.Resize(thisbytes, thisbytes.Length + 2)
        thisbytes(thisbytes.Length - 2) = 7
        thisbytes(thisbytes.Length - 1) = 0 'c_delimiter


        Array.Resize(thisbytes, thisbytes.Length + 2)
        thisbytes(thisbytes.Length - 2) = 46
        Parameter3Offset = thisbytes.Length - 2
        thisbytes(thisbytes.Length - 1) = 0 'c_delimiter

        Array.Resize(thisbytes, thisbytes.Length + 2)
        ' The guid length goes into a single byte, so aregGuid must not be Nothing here.
        thisbytes(thisbytes.Length - 2) = aregGuid.Length
        thisbytes(thisbytes.Length - 1) = 0 'c_delimiter

        Array.Resize(thisbytes, thisbytes.Length + 8)
        Dim tmpDatas As Integer = thisbytes.Length
        ' The payload is the command text, the area guid and a fixed 30-digit tail, all in ASCII.
        Dim tmpbyte As Byte() = System.Text.Encoding.ASCII.GetBytes("HomeBoxGetHost" & aregGuid & "123456789012345678901234567890")
        Array.Resize(thisbytes, thisbytes.Length + tmpbyte.Length)
        Array.Copy(tmpbyte, 0, thisbytes, tmpDatas, tmpbyte.Length)
        ' Back-fills the placeholder slots once the payload position is known. Example with a
        ' 36-character guid: the payload starts at 36, so CommandOffset gets 36, Parameter2Offset
        ' 43 and Parameter3Offset 50. Parameter1Offset gets the total length, 36 + 14 + 36 + 30 =
        ' 116. Each value goes into one byte, so a total above 255 raises an overflow exception
        ' out of this method.
        thisbytes(CommandOffset) = tmpDatas
        thisbytes(Parameter2Offset) = (tmpDatas + 7)
        thisbytes(Parameter3Offset) = (tmpDatas + 14)
        thisbytes(Parameter1Offset) = thisbytes.Length

        ' Kept as text so UdpBroadcast_recv can compare each received packet with the one sent.
        SendData = System.Text.Encoding.ASCII.GetString(thisbytes)
        ' Sends to the limited broadcast address on port_S from every client. A failing client,
        ' such as the unfilled Nothing slot, only clears the local result flag, and that flag is
        ' not reported.
        For Each Item As UdpClient In sendingClient

            Dim result As Boolean = True
            Dim ip As New IPEndPoint(IPAddress.Broadcast, Me.port_S)
            Try
                Item.Send(thisbytes, thisbytes.Length, ip)

            Catch ex As Exception
                result = False
            End Try
        Next
    End Sub
    ''' <summary>
    ''' Receive callback shared by all clients. It does not know which client completed, so it calls
    ''' EndReceive with the same async result on every client. Only the owning client succeeds; the
    ''' others throw and are skipped. The successful client gets a new BeginReceive before parsing,
    ''' so it keeps listening for further replies.
    ''' </summary>
    Private Sub UdpBroadcast_recv(ByVal res As IAsyncResult)

        Dim c As UdpClient = CType(res.AsyncState, UdpState).c
        Dim e As IPEndPoint = CType(res.AsyncState, UdpState).e
        Dim remote As IPEndPoint = CType(res.AsyncState, UdpState).remote

        Dim recv As Byte()
        Dim recvstr As String = ""

        For Each UDs As UdpClient In sendingClient
            recvstr = ""
            Try
                ' EndReceive fills remote with the sender's endpoint, which is recorded below as
                ' the responder address.
                recv = UDs.EndReceive(res, remote)
                Dim state As UdpState = New UdpState(UDs, UDs.Client.LocalEndPoint)

                UDs.BeginReceive(AddressOf UdpBroadcast_recv, state)
                recvstr = System.Text.Encoding.ASCII.GetString(recv)
                SyncLock Me.UdpBroadcast_ServerList
                ' The sending host also receives its own broadcast. A packet identical to the one
                ' sent is logged as Send and not treated as a server.
                If Me.SendData = recvstr Then
                    Me.UdpBroadcast_GetInfo &= vbNewLine & "Send"
                Else
                    ' A reply counts as a server only if it starts with the header text and
                    ' contains Success after the start. Nothing removes duplicates, so an address
                    ' that replies more than once is added more than once.
                    If recvstr.IndexOf("BRIVERIACloud") = 0 And recvstr.IndexOf("Success") > 0 Then
                        Me.UdpBroadcast_GetInfo &= vbNewLine & remote.Address.ToString & "(" & recvstr.Length & ")"
                        Me.UdpBroadcast_ServerList.Add(remote.Address.ToString)
                    End If

                End If
                End SyncLock


            Catch ex As Exception
            End Try
        Next
    End Sub
#End Region



#Region "API Path"

    ''' <summary>
    ''' Returns False when no user is signed in or package info has not been fetched yet. An
    ''' exception also ends in False, the default Boolean value of a property that falls through.
    ''' </summary>
    Public ReadOnly Property Business_IsBusinessAccount() As Boolean
        Get
            Try


                If String.IsNullOrEmpty(NowUserID) Then
                    Return False
                End If

                If Me.Package_InfoHadGet Then
                    Return Package_isBusinessAccount

                Else
                    Return False
                End If
            Catch ex As Exception

            End Try


        End Get

    End Property

    ''' <summary>
    ''' Credentials behind the current reflection object. They are compared with NowUserID and
    ''' NowUserPassword to detect a changed login.
    ''' </summary>
    Public LastHomeCloudAPILoginUser As String
    Public LastHomeCloudAPILoginPwd As String
    ''' <summary>
    ''' Counts sign-ins whose NAT status stayed 0 for the whole wait. Status 1, -1, 2 or 3 clears
    ''' it; 4 and 5 leave it as is.
    ''' </summary>
    Private HomeCloudAPI_Status0_60Sec_Count As Integer


    ''' <summary>
    ''' Signs in to the home cloud and sets up the NAT tunnel, with PF.HomeCloud_NAT_Status moving
    ''' from 0 to 4 as it goes. Returns 1 on success, 0 on timeout or failure, or the last
    ''' reflection status when polling ended on another code. The check timer is stopped first and
    ''' is recreated only when execution reaches the end of the function. Every Exit Function path,
    ''' including the not-a-home-cloud one, leaves HomeBoxCheckNet_Timer as Nothing.
    ''' </summary>
    Private Function API_RequestToken_HomeCloudAPI(UserOPLogin As Boolean, inUID As String, inPWD As String) As Integer
        API_RequestToken_HomeCloudAPI = 0

        PF.HomeCloud_NAT_Status = "0"
        If Not PF.HomeCloud_IsHomeCloud Then
            Exit Function
        End If

        If HomeBoxCheckNet_Timer IsNot Nothing Then
            HomeBoxCheckNet_Timer.Stop()
            HomeBoxCheckNet_Timer.Enabled = False
            HomeBoxCheckNet_Timer = Nothing
        End If

        Try
            PF.HomeCloud_NAT_Status = "1"

            API_RequestToken_HomeCloudAPI = 0
            '20180822 增加加密不同,要再NAT
            Dim Encode As Boolean = False

            ' A change of user or password since the last sign-in discards the existing reflection
            ' object, and an explicit user sign-in always does. Discarding it forces a new object
            ' to be built below.
            If (LastHomeCloudAPILoginUser <> NowUserID Or LastHomeCloudAPILoginPwd <> NowUserPassword) Then
                BriveriaHomeCloudAPI_Reset(True)
                PF.debugLog(PublicFunction.debugType.Log_Info, "BriveriaHomeCloudAPI.reset" & " 3,4")
                BriveriaHomeCloudAPI = Nothing
            End If
            If UserOPLogin Then
                BriveriaHomeCloudAPI_Reset(True)
                PF.debugLog(PublicFunction.debugType.Log_Info, "BriveriaHomeCloudAPI.reset" & " 5")
                BriveriaHomeCloudAPI = Nothing
            End If
            ' Encode is always True here, so the NAT branch below always runs.
            Encode = True
            If Encode Then
                Dim RC As Integer


                PF.debugLog(PublicFunction.debugType.Log_Info, "API_RequestToken_HomeCloudAPI BriveriaHomeCloudAPI needRunBriveriaNat! " & (BriveriaHomeCloudAPI Is Nothing) & " - " & inUID)
                PF.HomeCloud_NAT_Status = "2"

                Try
                    RC = 0

                    ' A new object takes the given credentials and falls back to the current ones
                    ' when these are empty. An existing object only receives non-empty new
                    ' credentials before reconnecting.
                    If BriveriaHomeCloudAPI Is Nothing Then
                        If Not String.IsNullOrEmpty(inUID) Then NowUserID = inUID
                        If Not String.IsNullOrEmpty(inPWD) Then NowUserPassword = inPWD
                        LastHomeCloudAPILoginUser = NowUserID
                        LastHomeCloudAPILoginPwd = NowUserPassword
                        BriveriaHomeCloudAPI = New BriveriaNatReflection(NowUserID, NowUserPassword, Not PF.HomeCloud_IsShowCommandLine, True, PF.SID, PF.ProductKey, PF)
                        PF.debugLog(PublicFunction.debugType.Log_Info, "BriveriaHomeCloudAPI new! (nothing)")
                    Else
                        If Not String.IsNullOrEmpty(inUID) Then
                            BriveriaHomeCloudAPI.inNowUserID = inUID
                            LastHomeCloudAPILoginUser = inUID
                        End If
                        If Not String.IsNullOrEmpty(inPWD) Then
                            BriveriaHomeCloudAPI.inNowUserPassword = inPWD
                            LastHomeCloudAPILoginPwd = inPWD
                        End If
                    End If


                    Try
                        RC = BriveriaHomeCloudAPI_reConnect()
                        PF.debugLog(PublicFunction.debugType.Log_Info, "BriveriaHomeCloudAPI call reConnect! rstatus : " & RC)
                    Catch ex As Exception
                        PF.debugLog(PublicFunction.debugType.Log_Error, "API_RequestToken_HomeCloudAPI BriveriaHomeCloudAPI status check err1:" & ex.Message)
                    End Try
                    PF.HomeCloud_NAT_Status = "3"
                    Dim HomeCloudNATMaxWaitSec As Integer = 0
                    Dim HomeCloudNATWaitSecStep As Integer = 1000
                    ' Polls at most 60 passes of 1000 ms. Status 0, and any value not listed,
                    ' means still connecting: the pass sleeps, pumps UI events and calls reConnect
                    ' again. Statuses 1, -1, 2, 3, 4 and 5 end the wait; 2, 4 and 5 also request a
                    ' throttled reset.
                    While HomeCloudNATMaxWaitSec * HomeCloudNATWaitSecStep < 60000

                        Try

                            Select Case RC
                                Case 0

                                Case 1

                                    HomeCloudAPI_Status0_60Sec_Count = 0

                                    '這邊要啟動NAT

                                    PF.debugLog(PublicFunction.debugType.Log_Info, "BriveriaHomeCloudAPI Nat OK!")

                                    Exit While
                                Case -1
                                    HomeCloudAPI_Status0_60Sec_Count = 0
                                    PF.debugLog(PublicFunction.debugType.Log_Info, "BriveriaHomeCloudAPI Nat Err! init Reflection error!")

                                    Exit While
                                Case 2
                                    'Server offline
                                    HomeCloudAPI_Status0_60Sec_Count = 0

                                    PF.debugLog(PublicFunction.debugType.Log_Info, "BriveriaHomeCloudAPI in status Server offline")
                                    BriveriaHomeCloudAPI_Reset()
                                    Exit While
                                Case 3
                                    HomeCloudAPI_Status0_60Sec_Count = 0
                                    PF.debugLog(PublicFunction.debugType.Log_Info, "BriveriaHomeCloudAPI in status ID or Password Error!")
                                    Exit While
                                Case 4
                                    'Connect Limit 90
                                    PF.debugLog(PublicFunction.debugType.Log_Info, "BriveriaHomeCloudAPI in status limit NAT!")
                                    BriveriaHomeCloudAPI_Reset()
                                    Exit While
                                Case 5
                                    PF.debugLog(PublicFunction.debugType.Log_Info, "BriveriaHomeCloudAPI in status listprofile NO SERVER!")
                                    BriveriaHomeCloudAPI_Reset()
                                    Exit While
                            End Select

                            System.Threading.Thread.Sleep(HomeCloudNATWaitSecStep)
                            Application.DoEvents()
                        Catch ex As Exception
                            ' Any unexpected error while polling forces a reset and ends the wait,
                            ' with RC left at its last value.
                            PF.debugLog(PublicFunction.debugType.Log_Error, "API_RequestToken_HomeCloudAPI BriveriaHomeCloudAPI status check err:" & ex.Message)
                            Try
                                BriveriaHomeCloudAPI_Reset(True)
                                PF.debugLog(PublicFunction.debugType.Log_Info, "BriveriaHomeCloudAPI.reset" & " 7")
                            Catch ex_2 As Exception
                            End Try
                            Exit While
                        End Try
                        RC = BriveriaHomeCloudAPI_reConnect()
                        HomeCloudNATMaxWaitSec += 1

                    End While

                    ' Handles failures. -1 means no usable reflection object and returns 0 at
                    ' once, without SendLoginfinish. Every other status calls SendLoginfinish
                    ' first. A 0 still pending after 60 s returns 0 and increments the counter;
                    ' any other code is returned as is.
                    If RC <> 1 Then
                        If RC = -1 Then
                            API_RequestToken_HomeCloudAPI = 0
                            Exit Function
                        End If

                        BriveriaHomeCloudAPI_SendLoginfinish()
                        If RC = 0 Then
                            PF.debugLog(PublicFunction.debugType.Log_Error, "API_RequestToken_HomeCloudAPI BriveriaHomeCloudAPI status 0 over 60 sec")
                            HomeCloudAPI_Status0_60Sec_Count += 1

                            API_RequestToken_HomeCloudAPI = 0
                            Exit Function
                        End If

                        API_RequestToken_HomeCloudAPI = RC
                        Exit Function

                    End If

                    ' Called once more after success without storing the result, so the logged
                    ' ConnectState is the status from the loop.
                    BriveriaHomeCloudAPI_reConnect()
                    Try
                        PF.debugLog(PublicFunction.debugType.Log_Info, "BriveriaHomeCloudAPI ConnectState:" & RC)
                    Catch ex As Exception

                    End Try
                    If BriveriaHomeCloudAPI Is Nothing Then
                        PF.debugLog(PublicFunction.debugType.Log_Error, "API_RequestToken_HomeCloudAPI BriveriaHomeCloudAPI is nothing")
                        API_RequestToken_HomeCloudAPI = 0
                        Exit Function

                    End If

                    ''讀取AsusHomeCloudAPI capabilities.json發現流程 start
                    Dim asusnatport As String() = Nothing
                    Try
                        asusnatport = BriveriaHomeCloudAPI.asusnatPort.Split(";")
                    Catch ex As Exception
                        PF.debugLog(PublicFunction.debugType.Log_Error, "API_RequestToken_HomeCloudAPI get asusnatPort error:" & ex.Message)
                    End Try

                    Try
                        For i As Integer = 0 To asusnatport.Length - 1
                            Dim portdata As String() = asusnatport(i).Split(",")
                            If portdata(1) = "50443" Then

                                PF.PrivateClientUserInputSG_Url = "https://" & "127.0.0.1" & ":" & portdata(0).Trim & "/sg/"
                                PF.HomeCloud_SSL_Port = portdata(0).Trim
                                HomeCloud_LastNatPort = PF.HomeCloud_SSL_Port

                                PF.SetPassSslError(PF.PrivateClientUserInputSG_Url.Replace("/sg/", ""))
                                Exit For
                            ElseIf portdata(1) = "443" Then
                                PF.PrivateClientUserInputSG_Url = "https://" & "127.0.0.1" & ":" & portdata(0).Trim & "/sg/"
                                PF.HomeCloud_SSL_Port = portdata(0).Trim
                                HomeCloud_LastNatPort = PF.HomeCloud_SSL_Port

                                PF.SetPassSslError(PF.PrivateClientUserInputSG_Url.Replace("/sg/", ""))
                                Exit For

                            End If

                        Next
                    Catch ex As Exception
                        PF.debugLog(PublicFunction.debugType.Log_Error, "API_RequestToken_HomeCloudAPI asusnatPort to url error:" & ex.Message)
                    End Try

                    ''讀取AsusHomeCloudAPI capabilities.json發現流程 end

                    Dim usernatpcName As String = ""
                    Try
                        usernatpcName = BriveriaHomeCloudAPI.clientProfile.devicename
                    Catch ex As Exception
                        PF.debugLog(PublicFunction.debugType.Log_Error, "API_RequestToken_HomeCloudAPI get devicename error:" & ex.Message)
                    End Try
                    ' A non-empty device name from the profile becomes both the remote drive name
                    ' and the server device name; otherwise both keep their earlier values.
                    If usernatpcName.Trim.Length > 0 Then
                        PF.RemoteDrive_Name = usernatpcName
                        PF.HomeCloud_ServerDeviceName = usernatpcName
                    End If

                    PF.KillRunningAWSservice()

                Catch ex As Exception
                    PF.debugLog(PublicFunction.debugType.Log_Error, "API_RequestToken_HomeCloudAPI BriveriaHomeCloudAPI err1:" & ex.Message)
                End Try

            End If


            ' This wait runs even when the NAT branch logged an error, so it tests whatever URL PF
            ' currently holds. It polls CheckNet once a second and returns 0 after 61 failed
            ' checks.
            Dim HomeCloud_NATWaitSec As Integer = 0
            While CheckNet(PF.PrivateClientUserInputSG_Url, False) = False
                HomeCloud_NATWaitSec += 1
                System.Threading.Thread.Sleep(1000)
                Application.DoEvents()
                If HomeCloud_NATWaitSec > 60 Then
                    PF.debugLog(PublicFunction.debugType.Log_Error, "TheNameOfThisFunction &  Nat port not OK in 60 sec")
                    API_RequestToken_HomeCloudAPI = 0

                    Exit Function
                End If
            End While



            ' Profile values are copied only after the URL answers. A failure to read either value
            ' is logged and leaves that field's previous value.
            Try
                BriveriaHomeCloudAPI_clientProfile_accesscode = BriveriaHomeCloudAPI.clientProfile.accesscode
            Catch ex As Exception
                PF.debugLog(PublicFunction.debugType.Log_Error, "API_RequestToken_HomeCloudAPI get accesscode  err:" & ex.Message)
            End Try

            Try
                BriveriaHomeCloudAPI_clientProfile_AreaGuid = BriveriaHomeCloudAPI.clientProfile.deviceid
            Catch ex As Exception
                PF.debugLog(PublicFunction.debugType.Log_Error, "API_RequestToken_HomeCloudAPI get deviceid  err:" & ex.Message)
            End Try

            API_RequestToken_HomeCloudAPI = 1
            PF.HomeCloud_NAT_Status = "4"
        Catch ex As Exception

        End Try
        ' Reached after success or after an exception in the block above. A fresh 10-second timer
        ' replaces the one stopped at the start.
        HomeBoxCheckNet_Timer = New System.Timers.Timer(10000)

        HomeBoxCheckNet_Timer.Enabled = True
        HomeBoxCheckNet_Timer.Start()
    End Function

    Private LastBriveriaHomeCloudAPI_Reset_time As Date
    Private LastBriveriaHomeCloudAPI_Reset_status As Integer


    ''' <summary>
    ''' Returns -1 for a missing reflection object, which the sign-in loop treats as final. An
    ''' exception from reConnect is logged and the function returns the default 0, which the loop
    ''' reads as still connecting.
    ''' </summary>
    Public Function BriveriaHomeCloudAPI_reConnect() As Integer
        If BriveriaHomeCloudAPI Is Nothing Then
            BriveriaHomeCloudAPI_reConnect = -1
            Exit Function
        End If

        Try

            BriveriaHomeCloudAPI_reConnect = BriveriaHomeCloudAPI.reConnect()
        Catch ex As Exception
            PF.debugLog(PublicFunction.debugType.Log_Error, "BriveriaHomeCloudAPI.reConnect() Err:" & ex.Message)
        End Try


    End Function
    ''' <summary>
    ''' Does nothing when there is no reflection object.
    ''' </summary>
    Public Sub BriveriaHomeCloudAPI_SendLoginfinish()
        If BriveriaHomeCloudAPI Is Nothing Then
            Exit Sub
        End If

        BriveriaHomeCloudAPI.SendLoginfinish()
    End Sub
    ''' <summary>
    ''' Resets the reflection object when forced, or when its ConnectState is 2, 4 or 5. Unforced
    ''' resets are throttled: the same state as the last reset is skipped until more than 600 s have
    ''' passed. Example: state 4 reset at t is skipped at t+300 and done again at t+601, while a
    ''' switch to state 5 resets at once. The stored time starts at the Date default, so the first
    ''' unforced reset is never throttled.
    ''' </summary>
    Public Sub BriveriaHomeCloudAPI_Reset(Optional ResetIt As Boolean = False)
        If BriveriaHomeCloudAPI Is Nothing Then
            Exit Sub
        End If

        If ResetIt Or BriveriaHomeCloudAPI.ConnectState = 2 Or BriveriaHomeCloudAPI.ConnectState = 4 Or BriveriaHomeCloudAPI.ConnectState = 5 Then
            If ResetIt Or LastBriveriaHomeCloudAPI_Reset_status <> BriveriaHomeCloudAPI.ConnectState Or DateDiff(DateInterval.Second, LastBriveriaHomeCloudAPI_Reset_time, Now) > 600 Then
                LastBriveriaHomeCloudAPI_Reset_time = Now
                LastBriveriaHomeCloudAPI_Reset_status = BriveriaHomeCloudAPI.ConnectState
                PF.debugLog(PublicFunction.debugType.Log_Info, "BriveriaHomeCloudAPI Reset")
                BriveriaHomeCloudAPI.reset()
                PF.HomeCloud_NAT_Status = "0"
            End If
        End If

    End Sub

    ''' <summary>
    ''' Posts a client health record. Returns True only when the response text contains status: 200;
    ''' an empty response, any other text, or an exception gives False.
    ''' </summary>
    Public Function Omniutils_Send(attemptaction As String, activitystatus As String, lastCommandTime As String, serviceIP As String) As Boolean
        Omniutils_Send = False

        Dim Omni_hostname = ""
        Dim Omni_date = ""
        Dim Omni_productName = ""
        Dim Omni_version = ""
        Dim Omni_versionCode = "2001"
        Dim Omni_username = ""
        Dim Omni_OSVersion = ""
        '           "lastLoginTime": "2022-01-11 17:41:27",
        Dim Omni_lastLoginTime = ""

        Dim Omni_networkStatus = ""
        Dim Omni_TUTKStatus = ""
        Dim Omni_modelname = ""

        ' The JSON body is built by hand with short keys. Every value, including the caller's
        ' arguments, is appended as it is with no escaping, and r, n, tu and m are always empty
        ' strings.
        Dim stringData As New Text.StringBuilder

        Try

            Omni_hostname = "https://omniutils.example/omniutils"
            Omni_date = Date.Now.ToString("yyyy-MM-dd HH:mm:ss")
            Omni_productName = PF.GetProd_Name_Info
            Omni_version = PF.ClientVersion
            Omni_username = NowUserID
            ' Major and minor version numbers joined by a space, for example 10 0.
            Omni_OSVersion = PF.GetWindowsVersion().Major & " " & PF.GetWindowsVersion().Minor
            ' The t field is the local time at sending, in yyyy-MM-dd HH:mm:ss form, not a stored
            ' login time.
            Omni_lastLoginTime = Date.Now.ToString("yyyy-MM-dd HH:mm:ss")

            stringData.Append("{")
            stringData.Append("""p"":""")
            stringData.Append(Omni_productName)
            stringData.Append(""",")
            stringData.Append("""v"":""")
            stringData.Append(Omni_version)
            stringData.Append(""",")
            stringData.Append("""c"":""")
            stringData.Append(Omni_versionCode)
            stringData.Append(""",")
            stringData.Append("""a"":""")
            stringData.Append(attemptaction)
            stringData.Append(""",")
            stringData.Append("""u"":""")
            stringData.Append(Omni_username)
            stringData.Append(""",")
            stringData.Append("""h"":""")
            stringData.Append(serviceIP)
            stringData.Append(""",")
            stringData.Append("""r"":""")
            stringData.Append("")
            stringData.Append(""",")
            stringData.Append("""e"":""")
            stringData.Append(activitystatus)
            stringData.Append(""",")
            stringData.Append("""osv"":""")
            stringData.Append(Omni_OSVersion)
            stringData.Append(""",")
            stringData.Append("""t"":""")
            stringData.Append(Omni_lastLoginTime)
            stringData.Append(""",")
            stringData.Append("""et"":""")
            stringData.Append(lastCommandTime)
            stringData.Append(""",")
            stringData.Append("""n"":""")
            stringData.Append(Omni_networkStatus)
            stringData.Append(""",")
            stringData.Append("""tu"":""")
            stringData.Append(Omni_TUTKStatus)
            stringData.Append(""",")
            stringData.Append("""m"":""")
            stringData.Append(Omni_modelname)
            stringData.Append("""")
            stringData.Append("}")

            Dim xxx As String = ""
            Try
                Dim res As String = ""
                PF.debugLog(PublicFunction.debugType.Log_Info, "omniutils send:" & stringData.ToString)
                PF.debugLog(PublicFunction.debugType.Log_Info, "omniutils url:" & Omni_hostname & "/gatherClientHealthState/")

                Dim aws_auth As String = ""

                ' A new authorization string is made for every send and passed with the body to
                ' postData_PublicConn.
                aws_auth = makeAuthorizeString()


                xxx = postData_PublicConn(Omni_hostname & "/gatherClientHealthState/", stringData.ToString, 10, aws_auth, True)
                PF.debugLog(PublicFunction.debugType.Log_Info, "omniutils rec:" & xxx)

                If xxx = "" Then
                    Omniutils_Send = False
                Else

                    res = xxx
                    If res IsNot Nothing AndAlso res.Contains("status: 200") Then
                        Omniutils_Send = True
                    Else
                        Omniutils_Send = False
                    End If

                End If
            Catch ex As Exception
                PF.debugLog(PublicFunction.debugType.Log_Error, "omniutils err1:" & ex.Message)
            End Try


        Catch ex As Exception
            PF.debugLog(PublicFunction.debugType.Log_Error, "omniutils err2:" & ex.Message)
        End Try

    End Function


#End Region

#Region "api checknet"

#End Region

End Class
