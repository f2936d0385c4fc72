' Keeps a home-cloud tunnel object up to date and connected by using three self-restarting timers
' that never overlap themselves. GetStatusTimer copies the device id, access code and connection
' state into public fields every half second. OP1Timer carries out reset requests. OP2Timer runs
' the long token and connect routine while API_RequestToken_HomeCloudAPI blocks and polls for its
' result. The connect routine creates BriveriaNatReflection on first use, waits for a connected
' status, sets a loopback gateway URL from the forwarded port list, and then probes that URL with
' CheckNet until it answers.
Option Explicit On
Imports System.Data.SqlClient

Imports System.Timers
Imports System.Threading

Imports System.Net
Imports System.Net.Security
Imports System.Security.Cryptography.X509Certificates
Imports System.IO

''' <summary>
''' Drives the home-cloud tunnel through BriveriaNatReflection from three polling timers. One mirrors
''' profile fields and connection state, one applies reset requests, and one runs token requests.
''' reset and API_RequestToken_HomeCloudAPI only set flags, and the timer threads do the work.
''' </summary>
Public Class AsusNatThread
    ''' <summary>
    ''' Set once in InitAsusNatThreadClass. Every timer handler and CheckNet reads settings and
    ''' writes logs through it, so the timers must not fire before it is assigned.
    ''' </summary>
    Public PF As PublicFunction
    ''' <summary>
    ''' Stays Nothing until the first token request builds it in inAPI_RequestToken_HomeCloudAPI,
    ''' which is why almost every use is guarded by a Nothing check.
    ''' </summary>
    Friend AsusHomeCloudAPI As BriveriaNatReflection
    ''' <summary>
    ''' These hold the credentials last pushed into the tunnel's clientProfile. The next request
    ''' compares against them to decide whether the tunnel must be reset before it reconnects.
    ''' </summary>
    Public LastHomeCloudAPILoginUser As String = ""
    Public LastHomeCloudAPILoginPwd As String = ""
    ''' <summary>
    ''' CheckNet falls back to this URL when it gets no explicit one. Values shorter than 7
    ''' characters or equal to "ERR" are skipped in favour of PF.servicePortalURL.
    ''' </summary>
    Public ServiceGatewayURL As String = ""
    ''' <summary>
    ''' Only GetStatusTimer writes these two fields, copying them every 500 ms, so readers may see
    ''' values up to about half a second old.
    ''' </summary>
    Public clientProfile_deviceid As String = ""
    Public clientProfile_accesscode As String = ""
    ''' <summary>
    ''' Caps the status polling loop at 60 polls of 1000 ms. The blocking
    ''' API_RequestToken_HomeCloudAPI waits twice this long, which leaves time for the later HTTP
    ''' probe.
    ''' </summary>
    Private NatWaitTimeOut As Int32 = 60000

#Region "InitAsusNatThreadClass"
    ''' <summary>
    ''' Call this once before anything else. If inPF is Nothing, a PublicFunction is built from the
    ''' startup path, and then the three timers are started.
    ''' </summary>
    Public Sub InitAsusNatThreadClass(ByRef inPF As PublicFunction, ByVal Application_StartupPath As String)
        '初始化
        Try
            If inPF Is Nothing Then
                PF = PublicFunction.GetPF(200809170900, Application_StartupPath)
            Else
                PF = inPF
            End If
        Catch ex As Exception
        End Try

        '實體化
        '伴隨處理Thread
        Try
            ' AutoReset is False and each handler calls Start again at its end, so the next tick
            ' comes 500 ms after the handler finishes and a slow tunnel call can never run inside
            ' two ticks at once.
            GetStatusTimer = New System.Timers.Timer(500)
            ' 連續Timer設定
            GetStatusTimer.AutoReset = False
            GetStatusTimer.Enabled = True
            ' Timer開始
            GetStatusTimer.Start()
        Catch ex As Exception
        End Try
        Try
            OP1Timer = New System.Timers.Timer(500)
            ' 連續Timer設定
            OP1Timer.AutoReset = False
            OP1Timer.Enabled = True
            ' Timer開始
            OP1Timer.Start()
        Catch ex As Exception
        End Try
        Try
            OP2Timer = New System.Timers.Timer(500)
            ' 連續Timer設定
            OP2Timer.AutoReset = False
            OP2Timer.Enabled = True
            ' Timer開始
            OP2Timer.Start()
        Catch ex As Exception
        End Try
    End Sub
#End Region

#Region "internalAPI"
    ''' <summary>
    ''' Only GetStatusTimer writes this cached copy of the tunnel's ConnectState, so the property
    ''' below never calls into the tunnel itself.
    ''' </summary>
    Private inConnectState As Int32 = 0 '0:not work 1:work 2:status err
    Public ReadOnly Property ConnectState() As Int32
        Get
            ' Reports 0 until the tunnel exists, even if an earlier cached value is still held.
            If AsusHomeCloudAPI Is Nothing Then
                Return 0
            Else
                Return inConnectState
            End If
        End Get
    End Property
    ''' <summary>
    ''' Counts connect attempts that ended still in status 0 after the full wait. Once it reaches 5,
    ''' the next request forces a reset before it reconnects, and the count goes back to 0.
    ''' </summary>
    Private HomeCloudAPI_Status0_60Sec_Count As Int32 = 0
    Private inNowUserID As String = ""
    Private inNowUserPassword As String
    ''' <summary>
    ''' OP1Timer polls this flag and clears it before calling the tunnel's reset, so a request made
    ''' during that call is kept and handled on the next tick.
    ''' </summary>
    Private OP_reset As Boolean = False
    Private OP_API_RequestToken_HomeCloudAPI As Boolean = False
    ''' <summary>
    ''' -1 means a request is pending. The waiting caller loops until OP2Timer stores a result here.
    ''' </summary>
    Private inAPI_RequestToken_HomeCloudAPI_Return As Int32 = 0
    Private inUserOPLogin As Boolean = False
    ''' <summary>
    ''' Keeps the caller's request setup and the worker's result publication from interleaving.
    ''' </summary>
    Private ReadOnly RequestLock As New Object
    Public Sub reset()
        OP_reset = True
    End Sub
    ''' <summary>
    ''' Hands the work to OP2Timer and then blocks. Polls every 300 ms until a result arrives or
    ''' WaitCount goes past 120000 ms, which comes after 401 sleeps, about 120.3 s. A timeout
    ''' returns 0. Otherwise the worker's 0 to 4 code is returned, for example 1 after a successful
    ''' HTTP probe or 3 for an ID or password error.
    ''' </summary>
    Public Function API_RequestToken_HomeCloudAPI(ByVal UserOPLogin As Boolean, ByVal NowUserID As String, ByVal NowUserPassword As String) As Int32
        API_RequestToken_HomeCloudAPI = 0
        Try
            inNowUserID = NowUserID
            inNowUserPassword = NowUserPassword
        Catch ex As Exception
        End Try
        ' Resets the result slot before raising the flag, so a value left over from an earlier run
        ' can never be read as this request's answer.
        SyncLock RequestLock
            inAPI_RequestToken_HomeCloudAPI_Return = -1
            inUserOPLogin = UserOPLogin
            OP_API_RequestToken_HomeCloudAPI = True
        End SyncLock
        Dim WaitCount As Int32 = 0
        Dim wt As Int32 = 300
        While inAPI_RequestToken_HomeCloudAPI_Return = -1
            ' Lets a Windows Forms caller keep pumping messages while it blocks here.
            System.Windows.Forms.Application.DoEvents()
            Threading.Thread.Sleep(wt)
            WaitCount += wt
            If WaitCount > NatWaitTimeOut * 2 Then
                Exit While
            End If
        End While
        If inAPI_RequestToken_HomeCloudAPI_Return = -1 Then
            API_RequestToken_HomeCloudAPI = 0
        Else
            API_RequestToken_HomeCloudAPI = inAPI_RequestToken_HomeCloudAPI_Return
        End If
    End Function
#End Region

#Region "GetStatus獨立執行緒"
#Region "GetStatusTimer & GetStatusTimer_Elapsed 循環處理計時器宣告與處理Sub"
    Private WithEvents GetStatusTimer As System.Timers.Timer
    ''' <summary>
    ''' Each piece is copied in its own Try, so a failure reading one property still lets the others
    ''' refresh.
    ''' </summary>
    Private Sub GetStatusTimer_Elapsed(ByVal sender As Object, ByVal e As System.Timers.ElapsedEventArgs) Handles GetStatusTimer.Elapsed
        If AsusHomeCloudAPI Is Nothing Then

        Else
            Try
                clientProfile_deviceid = AsusHomeCloudAPI.clientProfile.deviceid
            Catch ex As Exception
            End Try
            Try
                clientProfile_accesscode = AsusHomeCloudAPI.clientProfile.accesscode
            Catch ex As Exception
            End Try
            Try
                inConnectState = AsusHomeCloudAPI.ConnectState
            Catch ex As Exception
            End Try
        End If
        GetStatusTimer.Start()
    End Sub
#End Region
#Region "OP1Timer & OP1Timer_Elapsed 循環處理計時器宣告與處理Sub"
    Private WithEvents OP1Timer As System.Timers.Timer
    ''' <summary>
    ''' Does nothing until the tunnel exists. A reset requested before then stays flagged and is
    ''' applied on the first tick after the tunnel is created.
    ''' </summary>
    Private Sub OP1Timer_Elapsed(ByVal sender As Object, ByVal e As System.Timers.ElapsedEventArgs) Handles OP1Timer.Elapsed
        If AsusHomeCloudAPI Is Nothing Then

        Else
            Try
                If OP_reset Then
                    PF.debugLog(PublicFunction.debugType.Log_Info, "OP1Timer_Elapsed OP_reset true!")
                    OP_reset = False
                    AsusHomeCloudAPI.reset()
                End If
            Catch ex As Exception
            End Try
        End If

        OP1Timer.Start()
    End Sub
#End Region
#End Region

#Region "OP2Timer & OP2Timer_Elapsed 循環處理計時器宣告與處理Sub"
    Private WithEvents OP2Timer As System.Timers.Timer
    ''' <summary>
    ''' Unlike the other handlers, this one runs even when the tunnel is Nothing, because the
    ''' routine it calls is the one that creates the tunnel.
    ''' </summary>
    Private Sub OP2Timer_Elapsed(ByVal sender As Object, ByVal e As System.Timers.ElapsedEventArgs) Handles OP2Timer.Elapsed
        Try
            If OP_API_RequestToken_HomeCloudAPI Then
                PF.debugLog(PublicFunction.debugType.Log_Info, "OP2Timer_Elapsed OP_API_RequestToken_HomeCloudAPI true!")
                ' The flag is cleared before the long routine runs, so a new request that arrives
                ' meanwhile sets it again and is picked up on a later tick.
                OP_API_RequestToken_HomeCloudAPI = False
                inAPI_RequestToken_HomeCloudAPI_Return = -1
                Dim rtn As Int32 = inAPI_RequestToken_HomeCloudAPI(inUserOPLogin)
                SyncLock RequestLock
                    ' If a newer request raised the flag during this run, this result is dropped
                    ' and the slot stays at -1, so that caller waits for the next run's answer.
                    If Not OP_API_RequestToken_HomeCloudAPI Then
                        inAPI_RequestToken_HomeCloudAPI_Return = rtn
                    End If
                End SyncLock
            End If
        Catch ex As Exception
        End Try

        OP2Timer.Start()
    End Sub
#End Region

#Region "API_RequestToken_HomeCloudAPI"
    ''' <summary>
    ''' Steps PF.HomeCloud_NAT_Status from "0" to "4" as it goes: idle, started, running, polled,
    ''' and HTTP verified. When HomeCloud is off, it returns 0 and leaves the status at "0".
    ''' </summary>
    Private Function inAPI_RequestToken_HomeCloudAPI(ByVal UserOPLogin As Boolean) As Int32
        inAPI_RequestToken_HomeCloudAPI = 0
        PF.HomeCloud_NAT_Status = "0"
        If PF.HomeCloud_IsHomeCloud Then
            Try
                PF.HomeCloud_NAT_Status = "1"
                inAPI_RequestToken_HomeCloudAPI = 0
                Dim needRunAsusNat As Boolean = False
                ' A changed user, a changed password or an explicit user login each reset an
                ' existing tunnel before reconnecting. If the tunnel is Nothing, only the log line
                ' is written.
                If Not LastHomeCloudAPILoginUser = inNowUserID Then
                    If AsusHomeCloudAPI Is Nothing Then

                    Else
                        AsusHomeCloudAPI.reset()
                    End If
                    PF.debugLog(PublicFunction.debugType.Log_Info, "AsusHomeCloudAPI.reset 3")
                Else
                    If Not LastHomeCloudAPILoginPwd = inNowUserPassword Then
                        If AsusHomeCloudAPI Is Nothing Then

                        Else
                            AsusHomeCloudAPI.reset()
                        End If
                        PF.debugLog(PublicFunction.debugType.Log_Info, "AsusHomeCloudAPI.reset 4")
                    Else
                        If UserOPLogin Then
                            If AsusHomeCloudAPI Is Nothing Then

                            Else
                                AsusHomeCloudAPI.reset()
                            End If
                            PF.debugLog(PublicFunction.debugType.Log_Info, "AsusHomeCloudAPI.reset 5")
                        End If
                    End If
                End If
                ' Only an explicit user login pushes new credentials into an existing profile. A
                ' change detected above without UserOPLogin resets the tunnel but keeps the old
                ' credentials.
                If ((UserOPLogin)) Then
                    If AsusHomeCloudAPI Is Nothing Then

                    Else
                        AsusHomeCloudAPI.clientProfile.asusid = inNowUserID
                        AsusHomeCloudAPI.clientProfile.password = inNowUserPassword
                        LastHomeCloudAPILoginUser = inNowUserID
                        LastHomeCloudAPILoginPwd = inNowUserPassword
                    End If
                End If
                needRunAsusNat = True
                If needRunAsusNat Then
                    '開始
                    PF.debugLog(PublicFunction.debugType.Log_Info, "API_RequestToken_HomeCloudAPI AsusHomeCloudAPI needRunAsusNat!")
                    PF.HomeCloud_NAT_Status = "2"
                    Try
                        Dim rstatus As Int32 = 0
                        ' On first creation, the Last* fields are recorded before the constructor
                        ' gets the same credentials, so the next request sees no change and does
                        ' not reset.
                        If AsusHomeCloudAPI Is Nothing Then
                            '第一次建立物件後執行
                            LastHomeCloudAPILoginUser = inNowUserID
                            LastHomeCloudAPILoginPwd = inNowUserPassword
                            AsusHomeCloudAPI = New BriveriaNatReflection(inNowUserID, inNowUserPassword, Not PF.HomeCloud_IsShowCommandLine, True, PF.SID, PF.ProductKey, PF)
                            PF.debugLog(PublicFunction.debugType.Log_Info, "AsusHomeCloudAPI new! (nothing)")
                        Else
                            ' This first reConnect result decides whether to reset first: status 2
                            ' resets, status 3 pushes the current credentials and resets, and
                            ' status 0 resets after five earlier timeouts.
                            rstatus = AsusHomeCloudAPI_reConnect()
                            If rstatus = 2 Then
                                '第N+1次建立物件後執行
                                PF.debugLog(PublicFunction.debugType.Log_Info, "AsusHomeCloudAPI reset! (2)")
                                If AsusHomeCloudAPI Is Nothing Then

                                Else
                                    AsusHomeCloudAPI.reset()
                                End If
                            ElseIf rstatus = 3 Then
                                Try
                                    AsusHomeCloudAPI.clientProfile.asusid = inNowUserID
                                    AsusHomeCloudAPI.clientProfile.password = inNowUserPassword
                                    LastHomeCloudAPILoginUser = inNowUserID
                                    LastHomeCloudAPILoginPwd = inNowUserPassword
                                Catch ex As Exception
                                End Try
                                PF.debugLog(PublicFunction.debugType.Log_Info, "AsusHomeCloudAPI reset! (3)")
                                If AsusHomeCloudAPI Is Nothing Then

                                Else
                                    AsusHomeCloudAPI.reset()
                                End If
                            ElseIf rstatus = 0 And HomeCloudAPI_Status0_60Sec_Count >= 5 Then
                                HomeCloudAPI_Status0_60Sec_Count = 0
                                PF.debugLog(PublicFunction.debugType.Log_Info, "AsusHomeCloudAPI reset! (0)")
                                If AsusHomeCloudAPI Is Nothing Then

                                Else
                                    AsusHomeCloudAPI.reset()
                                End If
                            End If
                        End If
                        Try
                            ' Called again after any reset so the tunnel reports a fresh status
                            ' before polling starts.
                            rstatus = AsusHomeCloudAPI_reConnect()
                            PF.debugLog(PublicFunction.debugType.Log_Info, "AsusHomeCloudAPI call reConnect! rstatus : " & CStr(rstatus))
                        Catch ex As Exception
                            PF.debugLog(PublicFunction.debugType.Log_Error, "API_RequestToken_HomeCloudAPI AsusHomeCloudAPI status check err1:" + ex.Message)
                        End Try
                        PF.HomeCloud_NAT_Status = "3"
                        'Status:1=Connected 2=ServerOffLine 3=IDorPasswordError 4=DeivceFull 0=Process
                        Dim waitIndex As Int32 = 0
                        Dim waitStep As Int32 = 1000
                        ' Polls once a second, up to 60 times. Status 1 ends the loop. Statuses 2,
                        ' 3 and 4 reset the tunnel and return that code at once. Status 0 keeps
                        ' waiting.
                        While waitIndex * waitStep < NatWaitTimeOut
                            Try
                                rstatus = AsusHomeCloudAPI_reConnect()
                                If rstatus = 0 Then
                                    '執行中
                                ElseIf rstatus = 1 Then
                                    'OK
                                    HomeCloudAPI_Status0_60Sec_Count = 0
                                    PF.debugLog(PublicFunction.debugType.Log_Info, "AsusHomeCloudAPI Nat OK!")
                                    Exit While
                                ElseIf rstatus = 2 Then
                                    'ServerOffLine
                                    HomeCloudAPI_Status0_60Sec_Count = 0
                                    PF.debugLog(PublicFunction.debugType.Log_Info, "AsusHomeCloudAPI in status Server offline")
                                    If AsusHomeCloudAPI Is Nothing Then

                                    Else
                                        AsusHomeCloudAPI.reset()
                                    End If
                                    inAPI_RequestToken_HomeCloudAPI = 2
                                    Exit Function
                                ElseIf rstatus = 3 Then
                                    'IDorPasswordError
                                    HomeCloudAPI_Status0_60Sec_Count = 0
                                    PF.debugLog(PublicFunction.debugType.Log_Info, "AsusHomeCloudAPI in status ID or Password Error!")
                                    If AsusHomeCloudAPI Is Nothing Then

                                    Else
                                        AsusHomeCloudAPI.reset()
                                    End If
                                    inAPI_RequestToken_HomeCloudAPI = 3
                                    Exit Function
                                ElseIf rstatus = 4 Then
                                    'LimitNAT
                                    PF.debugLog(PublicFunction.debugType.Log_Info, "AsusHomeCloudAPI in status limit NAT!")
                                    ' Unlike statuses 1 to 3, status 4 leaves the timeout counter
                                    ' unchanged.
                                    If AsusHomeCloudAPI Is Nothing Then

                                    Else
                                        AsusHomeCloudAPI.reset()
                                    End If
                                    inAPI_RequestToken_HomeCloudAPI = 4
                                    Exit Function
                                End If
                                Thread.Sleep(waitStep)
                            Catch ex As Exception
                                PF.debugLog(PublicFunction.debugType.Log_Error, "API_RequestToken_HomeCloudAPI AsusHomeCloudAPI status check err:" + ex.Message)
                                Try
                                    If AsusHomeCloudAPI Is Nothing Then

                                    Else
                                        AsusHomeCloudAPI.reset()
                                    End If
                                    PF.debugLog(PublicFunction.debugType.Log_Info, "AsusHomeCloudAPI.reset 7")
                                Catch ex1 As Exception

                                End Try
                                ' Any exception while polling resets the tunnel and reports 0, the
                                ' same code the caller gets on a timeout.
                                inAPI_RequestToken_HomeCloudAPI = 0
                                Exit Function
                            End Try
                            waitIndex += 1
                        End While
                        Try
                            PF.debugLog(PublicFunction.debugType.Log_Info, "AsusHomeCloudAPI ConnectState:" & CStr(AsusHomeCloudAPI.ConnectState))
                        Catch ex As Exception
                        End Try
                        ' rstatus still 0 here means all 60 polls saw status 0. Each such run adds
                        ' to the counter that forces a reset on a later request.
                        If rstatus = 0 Then
                            PF.debugLog(PublicFunction.debugType.Log_Error, "API_RequestToken_HomeCloudAPI AsusHomeCloudAPI status 0 over 60 sec")
                            HomeCloudAPI_Status0_60Sec_Count += 1
                            inAPI_RequestToken_HomeCloudAPI = 0
                            Exit Function
                        End If
                        If AsusHomeCloudAPI Is Nothing Then
                            PF.debugLog(PublicFunction.debugType.Log_Error, "API_RequestToken_HomeCloudAPI AsusHomeCloudAPI is nothing")
                            inAPI_RequestToken_HomeCloudAPI = 0
                            Exit Function
                        End If

                        Dim str() As String = Nothing
                        'asusnatPort=5000,443;5001,5443;5002,54443;
                        Try
                            str = AsusHomeCloudAPI.asusnatPort.Split(";"c)
                        Catch ex As Exception
                            PF.debugLog(PublicFunction.debugType.Log_Error, "API_RequestToken_HomeCloudAPI get asusnatPort error:" + ex.Message)
                        End Try
                        Dim ap() As String
                        Try
                            For i As Int32 = 0 To str.Length - 1
                                ap = str(i).Split(","c)
                                If ap(1) = "50443" Then
                                    PF.PrivateClientUserInputSG_Url = "https://127.0.0.1:" + ap(0).Trim + "/sg/"
                                    PF.HomeCloud_SSL_Port = ap(0).Trim
                                    ' ServicePointManager's callback applies process-wide, so from
                                    ' this point it decides certificate acceptance for every
                                    ' HttpWebRequest in the process.
                                    ServicePointManager.ServerCertificateValidationCallback = AddressOf AcceptLocalCertificate
                                    Exit For
                                End If
                                If ap(1) = "443" Then
                                    PF.PrivateClientUserInputSG_Url = "https://127.0.0.1:" + ap(0).Trim + "/sg/"
                                    PF.HomeCloud_SSL_Port = ap(0).Trim
                                    ServicePointManager.ServerCertificateValidationCallback = AddressOf AcceptLocalCertificate
                                    Exit For
                                End If
                            Next
                        Catch ex As Exception
                            PF.debugLog(PublicFunction.debugType.Log_Error, "API_RequestToken_HomeCloudAPI asusnatPort to url error:" + ex.Message)
                        End Try
                        Dim devicename As String = ""
                        Try
                            devicename = AsusHomeCloudAPI.clientProfile.devicename
                        Catch ex As Exception
                            PF.debugLog(PublicFunction.debugType.Log_Error, "API_RequestToken_HomeCloudAPI get devicename error:" + ex.Message)
                        End Try
                        ' A blank device name leaves the existing RemoteDrive_Name unchanged.
                        If devicename.Trim.Length > 0 Then
                            PF.RemoteDrive_Name = devicename
                        End If

                        '停止與刪除AWS Service
                        PF.KillRunningAWSservice()
                    Catch ex As Exception
                        PF.debugLog(PublicFunction.debugType.Log_Error, "API_RequestToken_HomeCloudAPI AsusHomeCloudAPI err1:" + ex.Message)

                    End Try
                End If

                '再測試NAT HTTP是否OK
                Dim wt As Int32 = 0
                ' Runs even if the connect block above failed. It probes
                ' PF.PrivateClientUserInputSG_Url once a second and gives up after 61 failed
                ' checks and sleeps, about 61 s, returning 0. Only a successful probe reaches the
                ' success code 1.
                Do While True
                    If CheckNet(PF.PrivateClientUserInputSG_Url) Then
                        Exit Do
                    End If
                    wt += 1
                    Thread.Sleep(1000)
                    If wt > 60 Then
                        PF.debugLog(PublicFunction.debugType.Log_Error, "TheNameOfThisFunction &  Nat port not OK in 60 sec")
                        inAPI_RequestToken_HomeCloudAPI = 0
                        Exit Function
                    End If
                Loop
                inAPI_RequestToken_HomeCloudAPI = 1
                PF.HomeCloud_NAT_Status = "4"
            Catch ex As Exception

            End Try
        End If
    End Function
    ''' <summary>
    ''' Returns -1 when there is no tunnel. If reConnect throws, control falls off the end and the
    ''' function returns Int32's default of 0, so callers treat the error as "still in progress".
    ''' </summary>
    Private Function AsusHomeCloudAPI_reConnect() As Int32
        If AsusHomeCloudAPI Is Nothing Then
            Return -1
        End If
        Try
            Return AsusHomeCloudAPI.reConnect()
        Catch ex As Exception
            PF.debugLog(PublicFunction.debugType.Log_Error, "AsusHomeCloudAPI.reConnect() Err:" + ex.Message)
        End Try
    End Function
    Private Shared Function AcceptLocalCertificate(ByVal sender As Object, ByVal certificate As X509Certificate, ByVal chain As X509Chain, ByVal sslPolicyErrors As SslPolicyErrors) As Boolean
        '本機NAT通道的憑證不符合127.0.0.1，只對本機位址略過驗證
        If sslPolicyErrors = SslPolicyErrors.None Then
            Return True
        End If
        Dim request As HttpWebRequest = TryCast(sender, HttpWebRequest)
        Return request IsNot Nothing AndAlso request.RequestUri IsNot Nothing AndAlso request.RequestUri.IsLoopback
    End Function
#End Region

#Region "CheckNet 和 ServiceGatewayURL 必須一樣 一定要可以用瀏覽器 正常能打開!"
    ''' <summary>
    ''' Holds the last URL that was logged, so repeated probes of the same URL log it only once.
    ''' </summary>
    Private Lastpinguri As String = ""
    ''' <summary>
    ''' Returns True only when a GET to the chosen URL returns a body that is not blank after Trim.
    ''' Every failure path, including exceptions, returns False.
    ''' </summary>
    Public Function CheckNet(Optional ByVal CheckUri As String = "", Optional ByVal IsLocalAccess As Boolean = False) As Boolean
        Dim rCheckNet As Boolean = False
        Dim pinguri As String = ""
        Try
            If PF.HomeCloud_IsHomeCloud Then
                ' In HomeCloud mode without IsLocalAccess, tunnel states 0 and 2 fail at once and
                ' other states go on to the HTTP check. If this block throws, the error is logged
                ' and the probe still runs.
                If Not IsLocalAccess Then
                    If AsusHomeCloudAPI Is Nothing Then
                        PF.debugLog(PublicFunction.debugType.Log_Error, "CheckNet - HomeCloud AsusHomeCloudAPI null!")
                        Return False
                    Else
                        If AsusHomeCloudAPI.ConnectState = 2 Then
                            PF.debugLog(PublicFunction.debugType.Log_Error, "CheckNet - HomeCloud AsusHomeCloudAPI status 2!")
                            Return False
                        ElseIf AsusHomeCloudAPI.ConnectState = 0 Then
                            PF.debugLog(PublicFunction.debugType.Log_Error, "CheckNet - HomeCloud AsusHomeCloudAPI status 0!")
                            Return False
                        ElseIf AsusHomeCloudAPI.ConnectState = 1 Then

                        End If
                    End If
                End If

            End If
        Catch ex As Exception
            PF.debugLog(PublicFunction.debugType.Log_Error, "CheckNet AsusHomeCloudAPI err:" + ex.Message)
        End Try
        '方式1：最完美判斷 但跑出防火牆AP還是可能是pass
        Dim mygs As ShellApi
        Try
            mygs = New ShellApi
            ' URL choice: CheckUri if it is longer than 10 characters, otherwise
            ' ServiceGatewayURL, otherwise PF.servicePortalURL. Each branch first requires
            ' My.Computer.Network.IsAvailable.
            If CheckUri.Length > 10 Then
                If My.Computer.Network.IsAvailable Then
                    pinguri = CheckUri
                Else
                    Return False
                End If
            Else
                If ServiceGatewayURL.Length < 7 Or ServiceGatewayURL = "ERR" Then '避免url是"ERR"
                    '20120925 OK 但使用後端IP當Host防火牆會直接當作惡意而封鎖 決議使用Service Portal
                    If PF.servicePortalURL = "" Then
                        PF.debugLog(PublicFunction.debugType.Log_Error, "CheckNet - servicePortalURL null!")
                        Return False
                    Else
                        If My.Computer.Network.IsAvailable Then
                            pinguri = PF.servicePortalURL
                        Else
                            Return False
                        End If
                    End If
                Else
                    If My.Computer.Network.IsAvailable Then
                        pinguri = ServiceGatewayURL
                    Else
                        Return False
                    End If
                End If
            End If
            pinguri = pinguri.ToLower().Replace("http://", "https://")
            If Not String.IsNullOrEmpty(pinguri) Then
                If (Not pinguri.StartsWith("http")) Then
                    pinguri = "https://" & pinguri
                End If
            End If
            If Lastpinguri = pinguri Then
                '不變時不輸出
            Else
                PF.debugLog(PublicFunction.debugType.Log_Info, "CheckNet :" + pinguri)
                Lastpinguri = pinguri
            End If

            ' Or evaluates both sides, so IsConnectedToInternet is always called. HomeCloud mode
            ' lets the probe run even when that call reports no connection.
            If mygs.IsConnectedToInternet() Or PF.HomeCloud_IsHomeCloud Then
                Try
                    Dim myReader As StreamReader = Nothing
                    Dim myWebRequest As WebRequest = WebRequest.Create(pinguri)
                    myWebRequest.Method = "GET"
                    '20130131 因應代理伺服器
                    If PF.OpenCurrentUserReg("SOFTWARE\OBSAZA\OmniStore\YoStore", False).GetValue("UseProxy", "A") = "N" Then
                        myWebRequest.Proxy = Nothing
                    ElseIf PF.OpenCurrentUserReg("SOFTWARE\OBSAZA\OmniStore\YoStore", False).GetValue("UseProxy", "A") = "A" Then
                        PF.AutoProxy(myWebRequest)
                    Else
                        Dim myProxyUrl As String = CStr(PF.OpenCurrentUserReg("SOFTWARE\OBSAZA\OmniStore\YoStore", False).GetValue("ProxyUrl", ""))
                        Dim myProxyPort As String = CStr(PF.OpenCurrentUserReg("SOFTWARE\OBSAZA\OmniStore\YoStore", False).GetValue("ProxyPort", ""))
                        Dim myProxyUID As String = CStr(PF.OpenCurrentUserReg("SOFTWARE\OBSAZA\OmniStore\YoStore", False).GetValue("ProxyUID", ""))
                        Dim myProxyPassword As String = CStr(PF.OpenCurrentUserReg("SOFTWARE\OBSAZA\OmniStore\YoStore", False).GetValue("ProxyPassword", ""))
                        If myProxyUrl = "" Then
                            '無代理設定時設定為null
                            myWebRequest.Proxy = Nothing
                        Else
                            Dim myProxy As WebProxy
                            ' A port that is not numeric is ignored, and the proxy is built from
                            ' the URL alone. Credentials are attached only when a user id is set.
                            If myProxyPort = "" Then
                                myProxy = New WebProxy(myProxyUrl)
                            ElseIf IsNumeric(myProxyPort) Then
                                myProxy = New WebProxy(myProxyUrl, CInt(myProxyPort))
                            Else
                                myProxy = New WebProxy(myProxyUrl)
                            End If
                            If myProxyUID = "" Then

                            Else
                                myProxy.Credentials = New NetworkCredential(myProxyUID, myProxyPassword)
                            End If
                            myWebRequest.Proxy = myProxy
                        End If
                    End If
                    ' The body is decoded as ASCII. Only whether any text is left after trimming
                    ' matters, not what it says.
                    myReader = New StreamReader(myWebRequest.GetResponse.GetResponseStream, New System.Text.ASCIIEncoding)
                    Dim myrtnstr As String = ""
                    myrtnstr = myReader.ReadToEnd
                    myReader.Close()
                    myrtnstr = myrtnstr.Trim
                    If myrtnstr.Length > 0 Then
                        rCheckNet = True
                    Else
                        PF.debugLog(PublicFunction.debugType.Log_Error, "CheckNet - Get " + pinguri + " false!")
                        rCheckNet = False
                    End If
                Catch ex As Exception
                    PF.debugLog(PublicFunction.debugType.Log_Error, "CheckNet - Get Err:" + ex.Message)
                End Try
            Else
                PF.debugLog(PublicFunction.debugType.Log_Error, "CheckNet - InternetGetConnectedState false!")
                rCheckNet = False
            End If
            mygs = Nothing
        Catch ex As Exception
        End Try
        ' Stays False when the GET throws, because that inner catch only logs.
        Return rCheckNet
    End Function
#End Region

End Class
