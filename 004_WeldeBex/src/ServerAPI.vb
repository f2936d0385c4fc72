' Obtains authentication tokens for the client and keeps a home-cloud connection alive. All
' API_RequestToken4 overloads and API_RequestToken_FromXML lead to one Friend worker. It picks a
' credential source (a token XML passed in, an SSO return held in settings, explicit user id and
' password, or saved encrypted credentials), decrypts saved values and hands them to
' API_RequestToken4_ReTry. The worker shares state with the rest of the class through tokenString,
' NowUserID and NowUserPassword, and with settings held on the shared PublicFunction instance. A
' self-stopping timer watches the home-cloud link and, after failed checks, resets it and clears
' tokenString so a new token must be requested.
Imports System.Runtime.CompilerServices
Imports System.Security.Cryptography
Imports System.Threading
Imports System.Xml
Imports eCareme_Comm
Imports eCareme_Comm.AES
Imports weldeBex.PublicClass
Imports Microsoft.Win32
Imports Newtonsoft.Json
Partial Public Class ServerAPI
    Friend BriveriaHomeCloudAPI As BriveriaNatReflection
    ''' <summary>
    ''' Token from the last successful credential-based request; the timer handler clears it
    ''' whenever it resets the home-cloud connection.
    ''' </summary>
    Private tokenString As String
    Private Shared PF As PublicFunction
    ''' <summary>
    ''' Counts failed network probes; the timer resets the connection once it goes above 1 and then
    ''' starts again from 0.
    ''' </summary>
    Private HomeBoxCheckNe_count As Integer
    Private IsUseClientLoadbalance As Boolean
    ''' <summary>
    ''' WithEvents lets the Handles clause below bind the Elapsed handler; that handler stops and
    ''' restarts this timer itself.
    ''' </summary>
    Private WithEvents HomeBoxCheckNet_Timer As System.Timers.Timer

    ''' <summary>
    ''' Start of the current window of double decryption failures. It holds DateTime's default value
    ''' until the first such failure, so the first comparison exceeds an hour and opens a new
    ''' window.
    ''' </summary>
    Dim FirstAESDecodeFail_Time As DateTime
    ''' <summary>
    ''' Each tick runs with the timer stopped, so ticks cannot overlap. The timer is restarted only
    ''' when no reset happened; after a reset, or when the first condition fails, it stays off until
    ''' other code starts it.
    ''' </summary>
    Private Sub HomeBoxCheckNet_Timer_Elapsed(sender As Object, e As Timers.ElapsedEventArgs) Handles HomeBoxCheckNet_Timer.Elapsed
        HomeBoxCheckNet_Timer.Enabled = False
        HomeBoxCheckNet_Timer.Stop()
        Dim needBreak As Boolean = False

        ' Checks only when home cloud is in use, NAT status is "4" and access is not local; with
        ' VB's And all three operands are evaluated.
        If PF.HomeCloud_IsHomeCloud And PF.HomeCloud_NAT_Status = "4" And PF.HomeCloud_IsLocalAccess = False Then

            Dim briveriaReconnReturn As Integer = 0
            ' A thrown reconnect is treated like a failed one (0), which leads to the immediate
            ' reset branch.
            Try

                briveriaReconnReturn = BriveriaHomeCloudAPI_reConnect()

            Catch ex As Exception
                PF.debugLog(PublicFunction.debugType.Log_Error, "HomeBoxCheckNet_Timer BriveriaHomeCloudAPI ConnectState err:" & ex.Message)
                briveriaReconnReturn = 0
            End Try

            If briveriaReconnReturn = 1 Then

                ' Reconnect returned 1, so the user-entered gateway URL is probed. Example: the
                ' first failed probe raises the count to 1 and the timer restarts; the second
                ' makes it 2, which is above 1, so the link is reset. A successful probe leaves
                ' the count as it is.
                If CheckNet(PF.PrivateClientUserInputSG_Url, False) = False Then
                    HomeBoxCheckNe_count = HomeBoxCheckNe_count + 1
                    Try
                        If HomeBoxCheckNe_count > 1 Then

                            HomeBoxCheckNe_count = 0
                            ' After a reset the NAT status is set back to "0", so the condition at
                            ' the top no longer passes until the status is "4" again.
                            BriveriaHomeCloudAPI_Reset(True)
                            PF.debugLog(PublicFunction.debugType.Log_Info, "BriveriaHomeCloudAPI.reset 1")
                            tokenString = ""
                            PF.HomeCloud_NAT_Status = "0"

                            needBreak = True

                        End If

                    Catch ex As Exception

                    End Try
                End If
            Else
                ' Any reconnect result other than 1 resets at once, without waiting for a second
                ' failed probe.
                HomeBoxCheckNe_count = 0

                BriveriaHomeCloudAPI_Reset(False)
                PF.debugLog(PublicFunction.debugType.Log_Info, "BriveriaHomeCloudAPI.reset 2")
                tokenString = ""
                PF.HomeCloud_NAT_Status = "0"

                needBreak = True

            End If

            ' After a reset the timer is left stopped.
            If needBreak Then

            Else
                HomeBoxCheckNet_Timer.Enabled = True
                HomeBoxCheckNet_Timer.Start()
            End If
        End If
    End Sub


    ''' <summary>
    ''' With no arguments the worker falls back to the session credentials, the saved possibly
    ''' encrypted credentials, or a stored SSO return.
    ''' </summary>
    Public Function API_RequestToken4() As RequestToken_Return
        Return API_RequestToken4("", "", "", "", False, "")
    End Function
    ''' <summary>
    ''' Same as the empty overload, but a refresh tick is passed through to the retry call.
    ''' </summary>
    Public Function API_RequestToken4(reflashTick As String) As RequestToken_Return
        Return API_RequestToken4("", "", "", "", False, "", reflashTick)
    End Function

    ''' <summary>
    ''' Requests a token from supplied XML, then calls API_GetInfo. If that does not return "0"
    ''' while an SSO return is stored, the stored SSO return and both password copies are cleared
    ''' and the result is marked with status "2".
    ''' </summary>
    Public Function API_RequestToken_FromXML(inRequestTokenXML As String) As RequestToken_Return
        Dim TokenReturn As RequestToken_Return = API_RequestToken4("", "", "", inRequestTokenXML, False)

        If API_GetInfo() <> "0" Then
            If Not String.IsNullOrEmpty(PF.OpenID_RequestReturn) Then
                PF.OpenID_RequestReturn = "" : PF.userPassword = "" : NowUserPassword = ""
                TokenReturn = Nothing : TokenReturn.status = "2"
            End If
        End If

        Return TokenReturn
    End Function
    ''' <summary>
    ''' Plain user id and password; UserOPLogin is False, so a status "2" result gets no second
    ''' attempt.
    ''' </summary>
    Public Function API_RequestToken4(inUID As String, inPWD As String) As RequestToken_Return

        Return API_RequestToken4(inUID, inPWD, "", "", False, "")


    End Function
    Public Function API_RequestToken4(inUID As String, inPWD As String, UserOPLogin As Boolean) As RequestToken_Return

        Return API_RequestToken4(inUID, inPWD, "", "", UserOPLogin, "")


    End Function
    ''' <summary>
    ''' Passing an OTP or captcha value also switches UserOPLogin on, and the worker marks the login
    ''' as an OTP login.
    ''' </summary>
    Public Function API_RequestToken4(inUID As String, inPWD As String, inOtpOrCaptcha As String) As RequestToken_Return

        Return API_RequestToken4(inUID, inPWD, inOtpOrCaptcha, "", True, "")

    End Function
    ''' <summary>
    ''' Adds a validate id, which is passed unchanged to the retry call.
    ''' </summary>
    Public Function API_RequestToken4(inUID As String, inPWD As String, inOtpOrCaptcha As String, validateid As String) As RequestToken_Return

        Return API_RequestToken4(inUID, inPWD, inOtpOrCaptcha, "", True, validateid)


    End Function
    Public ReadOnly Property UseClientLoadbalance As Boolean
        Get
            Return IsUseClientLoadbalance
        End Get
    End Property
    ''' <summary>
    ''' Worker behind every overload. A result status of "0" means success. This method sets
    ''' RequestToken_Status only for local failures (decrypt failure, missing credentials,
    ''' exception), and those paths jump to theEnd and skip the success handling. A non-empty
    ''' inRequestTokenXML, passed in or taken from the stored SSO return, bypasses the credential
    ''' lookup.
    ''' </summary>
    Friend Function API_RequestToken4(inUID As String, inPWD As String, inOTP As String, inRequestTokenXML As String, UserOPLogin As Boolean, Optional validateid As String = "", Optional ReflashTick As String = "") As RequestToken_Return
        ' The OTP flag is set first so it reflects this call even when the call fails early.
        If String.IsNullOrEmpty(inOTP) Then
            PF.IsOTPLogin = False
        Else
            PF.IsOTPLogin = True
        End If

        ' Until a request has succeeded once (the flag is set True near the end), both gateway URL
        ' settings are cleared before requesting.
        If PF.NewGDPRCheck = False Then
            PF.RegkeyServiceGatewayURL = ""
            ServiceGatewayURL = ""
        End If


        ' Starts as None; server outcomes come back in the status field rather than here.
        Dim TokenReturn As New RequestToken_Return
        TokenReturn.RequestToken_Status = RequestTokenStatus.None
        Dim DebugThisName As String = "API_RequestToken4"
        Dim PC_PID As String = "aaa"

        Dim ReturnData As String = ""

        Dim CheckStr_tokenString As String = ""


        Dim TokenXMLList As System.Xml.XmlNodeList = Nothing
        Dim refshtokenXMLList As System.Xml.XmlNodeList = Nothing
        Dim xmlDoc As System.Xml.XmlDocument
        Dim xmlNode As System.Xml.XmlElement
        Dim xmlTokenNode As System.Xml.XmlElement

        ' VB's And binds tighter than Or, so this reads (OpenID URL set Or (SAML shown And SAML
        ' login)) And no XML given.
        If (PF.GetPrivateClient_OpenIDUrl.Trim.Length > 0 Or PF.GetPrivateClient_ShowSAML And PF.SSO_LoginInSAML) And String.IsNullOrEmpty(inRequestTokenXML) Then

            ' The stored SSO return may be "Encrypt:<data>" or "Encrypt2:<data>". The data is
            ' decrypted twice, first keyed by GetPC_ID or GetPC_ID2, then with an empty key
            ' argument. A value without either prefix is used as it is.
            Dim regkeytoken As String = PF.OpenID_RequestReturn
            Try
                If regkeytoken.Split(":")(0) = "Encrypt" Then

                    regkeytoken = PF.EcaremeAES_StringDecrypt(PF.EcaremeAES_StringDecrypt(regkeytoken.Split(":")(1), PF.GetPC_ID), "")

                End If
                If regkeytoken.Split(":")(0) = "Encrypt2" Then

                    regkeytoken = PF.EcaremeAES_StringDecrypt(PF.EcaremeAES_StringDecrypt(regkeytoken.Split(":")(1), PF.GetPC_ID2), "")

                End If

            Catch ex As Exception
                ' Any failure, including a missing stored value, leaves the token empty, so the
                ' credential path below is taken instead.
                PF.debugLog(PublicFunction.debugType.Log_Error, DebugThisName & " SSO token decrypt ERR:" & ex.Message)
                regkeytoken = ""
            End Try


            If regkeytoken.Length > 0 Then
                inRequestTokenXML = regkeytoken
            End If

        End If
        ' For SAML logins the user-entered gateway URL, when present, becomes the gateway setting,
        ' and Sync_First_Run_Status is set to 2.
        If PF.GetPrivateClient_ShowSAML And PF.SSO_LoginInSAML Then
            If Not String.IsNullOrEmpty(PF.PrivateClientUserInputSG_Url) Then
                PF.RegkeyServiceGatewayURL = PF.PrivateClientUserInputSG_Url
            End If
            PF.Sync_First_Run_Status = 2
        End If
        Try
            If String.IsNullOrEmpty(inRequestTokenXML) Then
                Dim haveException As Boolean = False

                ' Private clients with a configured suffix get it appended when the id has no "@"
                ' after its first character. For example, "user" becomes "user" followed by the
                ' suffix, while an id that starts with "@" is still suffixed. A Nothing id throws
                ' here and ends in RequestToken_Error.
                If inUID.Trim.Length > 0 Then

                    If PF.IsPrivateClient Then
                        If PF.GetPrivateClientUserIdSuffix.Length > 0 Then
                            If (inUID.IndexOf("@") > 0) Then

                            Else
                                inUID = inUID & PF.GetPrivateClientUserIdSuffix
                            End If
                        End If
                    End If

                End If

                ' Saved credentials are loaded only when both the input and the session fields are
                ' incomplete; when both session fields are set, they are used in place of the
                ' input.
                If String.IsNullOrEmpty(inUID) Or String.IsNullOrEmpty(inPWD) Then
                    PF.debugLog2("ServerAPI", "inUID or inPWD null", PublicFunction.LogLevel.Msg)
                    If String.IsNullOrEmpty(NowUserID) Or String.IsNullOrEmpty(NowUserPassword) Then
                        PF.debugLog2("ServerAPI", "NowUID or NowPWD null ,Get From save data", PublicFunction.LogLevel.Msg)
                        inUID = PF.USERID
                        inPWD = PF.userPassword

                        Try
                            Dim AES_PC_ID_Hash As String = ""
                            Dim AES_PC_ID_Hash2 As String = ""
                            ' Only saved values with an "Encrypt:" or "Encrypt2:" prefix are
                            ' decrypted and copied into the session fields. Otherwise those fields
                            ' keep what they held, which usually leads to No_UID_Or_PWD below.
                            If inUID.StartsWith("Encrypt:") Or inPWD.StartsWith("Encrypt:") Or inUID.StartsWith("Encrypt2:") Or inPWD.StartsWith("Encrypt2:") Then

                                AES_PC_ID_Hash = GetPC_ID()
                                AES_PC_ID_Hash2 = GetPC_ID2()

                                ' Only an MD5 hash of the id is logged.
                                PF.debugLog2("ServerAPI", "PID_H:" & PF.MD5(AES_PC_ID_Hash).ToLower, PublicFunction.LogLevel.Msg)


                                ' Only the GetPC_ID result is checked for blank; a blank result
                                ' stops with Regkey_UID_Or_PWD_Decrypt_Fail.
                                If AES_PC_ID_Hash.Trim = "" Then
                                    PF.debugLog2("ServerAPI", "PC_ID get fail!!", PublicFunction.LogLevel.isError)
                                    TokenReturn.RequestToken_Status = RequestTokenStatus.Regkey_UID_Or_PWD_Decrypt_Fail
                                    GoTo theEnd

                                Else


                                    ' The prefix picks the key: "Encrypt" uses the GetPC_ID value
                                    ' and "Encrypt2" the GetPC_ID2 value. The text after the first
                                    ' colon is the cipher text, decrypted with that key and then
                                    ' with an empty key argument.
                                    Dim uidEncMode As String = inUID.Split(":")(0)
                                    Dim pwdEncMode As String

                                    If uidEncMode = "Encrypt" Or uidEncMode = "Encrypt2" Then

                                        If inUID.Split(":").Length > 1 Then
                                            If Not String.IsNullOrEmpty(inUID.Split(":")(1)) Then

                                                Try

                                                    Dim AES_UserID As String = inUID.Split(":")(1)
                                                    If uidEncMode = "Encrypt" Then
                                                        inUID = PF.EcaremeAES_StringDecrypt(PF.EcaremeAES_StringDecrypt(AES_UserID, AES_PC_ID_Hash), "")
                                                    End If
                                                    If uidEncMode = "Encrypt2" Then
                                                        inUID = PF.EcaremeAES_StringDecrypt(PF.EcaremeAES_StringDecrypt(AES_UserID, AES_PC_ID_Hash2), "")
                                                    End If

                                                    ' An empty result is tried again after the self-test
                                                    ' loop below.
                                                    If inUID = "" Then
                                                        Dim ErrCount As Integer = 0
                                                        ' Waits for the decryption routine to turn a fixed
                                                        ' cipher text into "test". ErrCount reaches 11 on
                                                        ' the eleventh failed check, after about 11 seconds
                                                        ' of sleeping, and haveException is set. The id is
                                                        ' decrypted once more either way.
                                                        Do Until PF.EcaremeAES_StringDecrypt("pReqLZ9Qfs0UQpb6yijnag==", "") = "test"


                                                            ErrCount = ErrCount + 1
                                                            Thread.Sleep(1000)
                                                            If ErrCount > 10 Then
                                                                PF.debugLog2("ServerAPI", "AES Decrypt test fail(UID)!", PublicFunction.LogLevel.isError)

                                                                haveException = True
                                                                Exit Do
                                                            End If

                                                        Loop


                                                        If uidEncMode = "Encrypt" Then
                                                            inUID = PF.EcaremeAES_StringDecrypt(PF.EcaremeAES_StringDecrypt(AES_UserID, AES_PC_ID_Hash), "")
                                                        End If
                                                        If uidEncMode = "Encrypt2" Then
                                                            inUID = PF.EcaremeAES_StringDecrypt(PF.EcaremeAES_StringDecrypt(AES_UserID, AES_PC_ID_Hash2), "")
                                                        End If

                                                        ' A still-empty result becomes a sentinel, so the
                                                        ' checks further down can tell a decrypt failure
                                                        ' from a missing id.
                                                        If inUID = "" Then
                                                            PF.debugLog2("ServerAPI", "UserID Decrypt fail!", PublicFunction.LogLevel.Msg)
                                                            inUID = "User_Name_Decrypt_Fail"
                                                        End If
                                                    End If
                                                Catch ex As Exception
                                                    PF.debugLog2("ServerAPI", "UserID Decrypt fail!", PublicFunction.LogLevel.isError)
                                                    inUID = "User_Name_Decrypt_Fail"
                                                End Try

                                            Else
                                                ' A prefix with nothing after it counts as no id,
                                                ' which later yields No_UID_Or_PWD.
                                                PF.debugLog2("ServerAPI", "UserID SD null 1!", PublicFunction.LogLevel.isError)
                                                inUID = ""
                                            End If
                                        Else
                                            PF.debugLog2("ServerAPI", "UserID SD null 2!", PublicFunction.LogLevel.isError)
                                            inUID = ""
                                        End If

                                    End If
                                    ' The password goes through the same steps as the id, with its
                                    ' own prefix, sentinel and retry counter.
                                    pwdEncMode = inPWD.Split(":")(0)

                                    If pwdEncMode = "Encrypt" Or pwdEncMode = "Encrypt2" Then

                                        If inPWD.Split(":").Length > 1 Then
                                            If Not String.IsNullOrEmpty(inPWD.Split(":")(1)) Then

                                                Try

                                                    Dim AES_UserPassword As String = inPWD.Split(":")(1)
                                                    If pwdEncMode = "Encrypt" Then
                                                        inPWD = PF.EcaremeAES_StringDecrypt(PF.EcaremeAES_StringDecrypt(AES_UserPassword, AES_PC_ID_Hash), "")
                                                    End If

                                                    If pwdEncMode = "Encrypt2" Then
                                                        inPWD = PF.EcaremeAES_StringDecrypt(PF.EcaremeAES_StringDecrypt(AES_UserPassword, AES_PC_ID_Hash2), "")
                                                    End If

                                                    If inPWD = "" Then
                                                        Dim ErrCount2 As Integer = 0
                                                        Do Until PF.EcaremeAES_StringDecrypt("pReqLZ9Qfs0UQpb6yijnag==", "") = "test"

                                                            ErrCount2 = ErrCount2 + 1
                                                            Thread.Sleep(1000)
                                                            If ErrCount2 > 10 Then
                                                                PF.debugLog2("ServerAPI", "AES Decrypt test fail(PWD)!", PublicFunction.LogLevel.isError)
                                                                haveException = True
                                                                Exit Do
                                                            End If

                                                        Loop
                                                        If pwdEncMode = "Encrypt" Then
                                                            inPWD = PF.EcaremeAES_StringDecrypt(PF.EcaremeAES_StringDecrypt(AES_UserPassword, AES_PC_ID_Hash), "")
                                                        End If
                                                        If pwdEncMode = "Encrypt2" Then
                                                            inPWD = PF.EcaremeAES_StringDecrypt(PF.EcaremeAES_StringDecrypt(AES_UserPassword, AES_PC_ID_Hash2), "")
                                                        End If

                                                        If inPWD = "" Then
                                                            PF.debugLog2("ServerAPI", "UserPassword Decrypt fail!", PublicFunction.LogLevel.Msg)
                                                            inPWD = "User_Password_Decrypt_Fail"
                                                        End If
                                                    End If
                                                Catch ex As Exception
                                                    PF.debugLog2("ServerAPI", "UserPassword Decrypt fail!", PublicFunction.LogLevel.isError)
                                                    inPWD = "User_Password_Decrypt_Fail"
                                                End Try
                                            Else
                                                PF.debugLog2("ServerAPI", "UserPassword SD null 1!", PublicFunction.LogLevel.isError)
                                                inPWD = ""
                                            End If
                                        Else
                                            PF.debugLog2("ServerAPI", "UserPassword SD null 2!", PublicFunction.LogLevel.isError)
                                            inPWD = ""
                                        End If

                                    End If

                                    ' A final self-test guards the session fields. If the routine
                                    ' still cannot decrypt, nothing is stored and the call ends
                                    ' with Regkey_UID_Or_PWD_Decrypt_Fail.
                                    If PF.EcaremeAES_StringDecrypt("pReqLZ9Qfs0UQpb6yijnag==", "") = "test" Then

                                    Else
                                        PF.debugLog2("ServerAPI", "AES Decrypt test fail!", PublicFunction.LogLevel.isError)

                                        TokenReturn.RequestToken_Status = RequestTokenStatus.Regkey_UID_Or_PWD_Decrypt_Fail
                                        GoTo theEnd
                                    End If

                                    ' The decrypted values, or sentinels, become the session
                                    ' credentials for this call and later ones.
                                    NowUserID = inUID
                                    NowUserPassword = inPWD

                                End If
                            End If

                            PF.debugLog2("ServerAPI", "userID:" & NowUserID, PublicFunction.LogLevel.Msg)

                        Catch ex As Exception
                            ' Errors here are only logged; the checks below then choose the status
                            ' from the session fields.
                            PF.debugLog(PublicFunction.debugType.Log_Error, DebugThisName & " Get UID PWD ERR:" & ex.Message)

                        End Try
                    Else
                        PF.debugLog2("ServerAPI", "NowUID, NowPWD not null", PublicFunction.LogLevel.Msg)
                    End If
                    ' Sentinels in the session fields mean decryption failed; every branch below
                    ' ends with Regkey_UID_Or_PWD_Decrypt_Fail.
                    If NowUserID = "User_Name_Decrypt_Fail" Or NowUserPassword = "User_Password_Decrypt_Fail" Then

                        ' If the self-test loop ran out, the call ends here without clearing the
                        ' saved credentials.
                        If haveException Then
                            PF.debugLog(PublicFunction.debugType.Log_Error, "UID PWD Decrypt Error:AES_inError_Mode")

                            TokenReturn.RequestToken_Status = RequestTokenStatus.Regkey_UID_Or_PWD_Decrypt_Fail
                            GoTo theEnd
                        End If

                        ' When both fail, saved values are wiped only after the failures persist.
                        ' Example: a first failure at 0 s opens the window; a failure at 200 s
                        ' clears only the session fields; one at 400 s (over 300) clears the saved
                        ' id, password and home-cloud access code; one at 4000 s (over 3600) opens
                        ' a new window and again clears only the session fields.
                        If NowUserID = "User_Name_Decrypt_Fail" And NowUserPassword = "User_Password_Decrypt_Fail" Then

                            If DateDiff(DateInterval.Second, FirstAESDecodeFail_Time, Now) > 3600 Then
                                FirstAESDecodeFail_Time = Now
                            End If

                            If DateDiff(DateInterval.Second, FirstAESDecodeFail_Time, Now) > 5 * 60 Then

                                If NowUserID = "User_Name_Decrypt_Fail" Then
                                    PF.debugLog(PublicFunction.debugType.Log_Error, DebugThisName & " Both-User_Name_Decrypt_Fail over 300sec,clear UID !")

                                    PF.USERID = ""
                                    NowUserID = ""
                                End If
                                If NowUserPassword = "User_Password_Decrypt_Fail" Then
                                    PF.debugLog(PublicFunction.debugType.Log_Error, DebugThisName & " Both-User_Password_Decrypt_Fail over 300sec,clear PWD !")

                                    PF.userPassword = ""
                                    If PF.HomeCloud_IsHomeCloud Then
                                        PF.HomeCloud_Accesscode = ""
                                    End If
                                    NowUserPassword = ""
                                End If
                            Else
                                NowUserID = ""
                                NowUserPassword = ""
                            End If

                        Else

                            ' When only one fails, its saved value is cleared at once, with no
                            ' waiting window.
                            If NowUserID = "User_Name_Decrypt_Fail" Then
                                PF.debugLog(PublicFunction.debugType.Log_Error, DebugThisName & " Only User_Name_Decrypt_Fail clear UID!")

                                PF.USERID = ""
                                NowUserID = ""
                            ElseIf NowUserPassword = "User_Password_Decrypt_Fail" Then
                                PF.debugLog(PublicFunction.debugType.Log_Error, DebugThisName & " Only User_Password_Decrypt_Fail clear PWD!")

                                PF.userPassword = ""
                                If PF.HomeCloud_IsHomeCloud Then
                                    PF.HomeCloud_Accesscode = ""
                                End If
                                NowUserPassword = ""
                            End If
                        End If

                        PF.debugLog(PublicFunction.debugType.Log_Error, "UID PWD Decrypt Error")
                        TokenReturn.RequestToken_Status = RequestTokenStatus.Regkey_UID_Or_PWD_Decrypt_Fail
                        GoTo theEnd

                    ElseIf String.IsNullOrEmpty(NowUserID) Or String.IsNullOrEmpty(NowUserPassword) Then
                        ' A session field is still empty after the fallback, for example because
                        ' saved values were empty or had no prefix.
                        If String.IsNullOrEmpty(NowUserID) Then
                            PF.debugLog(PublicFunction.debugType.Log_Error, DebugThisName & " User_Name_NULL,fail read from reg !")
                        End If
                        If String.IsNullOrEmpty(NowUserPassword) Then
                            PF.debugLog(PublicFunction.debugType.Log_Error, DebugThisName & " User_Password_NULL,fail read from reg !")
                        End If

                        PF.debugLog(PublicFunction.debugType.Log_Error, "UID PWD null")
                        TokenReturn.RequestToken_Status = RequestTokenStatus.No_UID_Or_PWD
                        GoTo theEnd

                    End If
                Else
                    ' Explicit input, after any suffix, replaces the session credentials.
                    NowUserID = inUID
                    NowUserPassword = inPWD
                End If

                PF.debugLog2("ServerAPI", "API_RequestToken4_ReTry userID:" & NowUserID, PublicFunction.LogLevel.Msg)
                ' tokenString is updated only from this first attempt.
                TokenReturn = API_RequestToken4_ReTry(NowUserID, NowUserPassword, inOTP, inRequestTokenXML, False, UserOPLogin, validateid, ReflashTick)

                If TokenReturn.status = "0" Then
                    tokenString = TokenReturn.token
                End If

                ' For OTP and user-operated logins, status "2" triggers one more attempt. The
                ' gateway URL setting is cleared first unless this is an OpenID2 login.
                If UserOPLogin Then
                    If TokenReturn.status = "2" Then

                        If PF.OpenID2_UserLoginOpenId = False Then

                            PF.RegkeyServiceGatewayURL = ""

                        End If

                        TokenReturn = API_RequestToken4_ReTry(NowUserID, NowUserPassword, inOTP, inRequestTokenXML, False, UserOPLogin, validateid, ReflashTick)


                    End If
                End If


            Else

                ' On the XML path the retry call gets the token XML with whatever the session
                ' fields hold, and tokenString is not updated.
                TokenReturn = API_RequestToken4_ReTry(NowUserID, NowUserPassword, inOTP, inRequestTokenXML, False, UserOPLogin, validateid, ReflashTick)


            End If

        Catch ex As Exception

            PF.debugLog(PublicFunction.debugType.Log_Error, "API_RequestToken4:" & ex.Message)
            ' The status is set on whatever result was held when the exception was thrown.
            TokenReturn.RequestToken_Status = RequestTokenStatus.RequestToken_Error

        End Try

        ' Success handling runs only for status "0" and never on the GoTo paths, which also skip
        ' the end log.
        If TokenReturn.status = "0" Then

            Dim RefreshTicket As String = PF.OpenID2_RequestReflashToekn

            Dim AES_Mode2_PID As String = PF.GetPC_ID2


            Dim AES_Mode2_userID As String = PF.EcaremeAES_StringDecrypt(PF.EcaremeAES_StringDecrypt(RefreshTicket.Replace("Encrypt2:", ""), AES_Mode2_PID), "")

            ' For OpenID2 logins a new refresh ticket is fetched: one call plus up to three
            ' retries, with ErrCount stopping the loop once it reaches 3.
            If PF.OpenID2_UserLoginOpenId Then

                Dim ReturnValue As API_GetRefreshTicket_Return = API_GetRefreshTicket()
                Dim ErrCount As Integer = 0
                Do Until ReturnValue.status = "0"

                    ReturnValue = API_GetRefreshTicket()
                    ErrCount = ErrCount + 1
                    If ErrCount > 2 Then
                        Exit Do
                    End If
                Loop
                If ReturnValue.status = "0" Then
                    ' Stored as "Encrypt2:" plus the ticket encrypted with an empty key argument
                    ' and then with the GetPC_ID2 value. This is the reverse of the two-step
                    ' decryption used when the ticket is read.
                    PF.OpenID2_RequestReflashToekn = "Encrypt2:" & PF.EcaremeAES_StringEncrypt(PF.EcaremeAES_StringEncrypt(ReturnValue.refreshticket, ""), AES_Mode2_PID)

                End If

            End If
            ' The token is kept as LastToken only for OTP or captcha logins.
            If String.IsNullOrEmpty(inOTP) = False Then

                PF.LastToken = TokenReturn.token
            End If

            ' Marks that a request has succeeded, so later calls no longer clear the gateway URL
            ' settings at the start.
            PF.NewGDPRCheck = True

        End If

        PF.debugLog(PublicFunction.debugType.Log_Info, "API_RequestToken4 End")


' Early failures jump here and return the status set just before the jump.
theEnd:


        Return TokenReturn

    End Function

End Class
