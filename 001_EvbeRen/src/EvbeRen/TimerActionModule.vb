' Keeps a tray-resident sync client's status, login, warnings and background service up to date.
' Most public routines take the tray NotifyIcon by reference and change its icon, tooltip text,
' Tag or balloon tips, or show a dialog. They are written to be called over and over, and their
' log lines name timer ticks. Module fields carry state from one call to the next: cached
' icon-file checks, the last icon shown, once-per-process flags, and timestamps that throttle
' repeated balloons. Login routines get or drop tokens and clear stored credentials on failure.
' LogOut_Action is the shared teardown reached from login failures, token checks and a refused
' EULA.
Option Strict Off
Option Explicit On
Imports System.Threading
Imports LidorSystems.IntegralUI.Containers.TabControl
Imports LidorSystems.IntegralUI.BarCode
Imports System.IO
Imports weldeBex
Imports weldeBex.PublicFunction
Imports weldeBex.ServerAPI
Imports weldeBex.ServerAPI_AAA
Imports MySyncFolderLib.MySyncFolderAPI
Imports System.IO.Compression
Imports System.Net.Http
Imports System.Runtime.InteropServices
Imports System.Deployment.Application
Imports System.Web
Imports LanguageLib.Lang
Imports System.Management
Imports System.Runtime.CompilerServices

Namespace EvbeRen
Module TimerActionModule
    Private TokenWatcher As FileSystemWatcher
    ''' <summary>
    ''' Two-state latch read by UserPasswordCheck: 0 until both user ID and password have been seen,
    ''' then 1 until the password disappears.
    ''' </summary>
    Private UserPasswordCheckFlag As Integer = 0
    ''' <summary>
    ''' Each Icon_*_Exist field is a tri-state cache: 0 means not checked yet, 1 means the icon file
    ''' exists under PicResxPath, and -1 means it is missing. So each file is probed at most once
    ''' per process.
    ''' </summary>
    Private Icon_newMsg_ico_Exist As Integer = 0
    Private Icon_nologin_ico_Exist As Integer = 0
    Private Icon_nowifi_ico_Exist As Integer = 0
    Private Icon_done_ico_Exist As Integer = 0
    Private Icon_uploading_ico_Exist As Integer = 0
    ''' <summary>
    ''' Name of the icon last put on the tray. It is compared before each change so the icon is not
    ''' reloaded from disk on every call; in several branches the tooltip text is refreshed only
    ''' when this changes.
    ''' </summary>
    Private lastIcon As String = ""
    ''' <summary>
    ''' Set while sync is paused or running so that API_GetInfo runs once on the next idle call of
    ''' SystemTaryUI_2. It is cleared after that call whether it succeeds or throws.
    ''' </summary>
    Private NeedGetAccountInfo As Boolean = True
    ''' <summary>
    ''' Keeps each ransomware or mass-delete warning to one balloon per episode; SystemTaryUI resets
    ''' it once the status returns to Normal.
    ''' </summary>
    Private Ransomware_Warning_Had_Show As Boolean = False
    Private PC_OpenId_Status2_int As Integer = 300
    ''' <summary>
    ''' Starts 310 seconds (300 + 10) before the module is initialised, so a 300-second interval
    ''' measured from here has already elapsed at startup.
    ''' </summary>
    Private PC_OpenId_Status2_ShowTime As Date = DateAdd(DateInterval.Second, 0 - PC_OpenId_Status2_int - 10, Now)
    ''' <summary>
    ''' True only until the first ransomware status read in SystemTaryUI, which uses that read to
    ''' tell a state that existed at startup from one that appears later.
    ''' </summary>
    Private VirusWarning_FirstTime As Boolean = True
    ''' <summary>
    ''' Set to 1970 so that the first 24-hour check in Status1300Check passes at once.
    ''' </summary>
    Private Status1300CheckPopupTime As Date = New Date(1970, 1, 1)
    ''' <summary>
    ''' Once set, ProjectSpace_NotEnough_Popup shows nothing more for the rest of the process.
    ''' </summary>
    Private Storage_SpaceRunOff_isG_hadSHow As Boolean = False
    Private TokenWatcher_InitOK As Boolean = False
    ''' <summary>
    ''' Limits PrivateClient_LoginFailHandle to one call per process from SilentLogin.
    ''' </summary>
    Private SilentLoginFailNotify As Boolean = False
    ''' <summary>
    ''' Counts private-client login failures across calls; nothing in this module resets it. It
    ''' drives the forced logout once it exceeds 3 and the growing sleep after each failure.
    ''' </summary>
    Private AD_LoginFail_Count As Integer = 0

    ''' <summary>
    ''' Public so other code can read or reset it; Shows_Selective_sync_reminder sets it once the
    ''' reminder balloon has been shown.
    ''' </summary>
    Public Had_Shows_Selective_sync_reminder As Boolean = False
    ''' <summary>
    ''' Both update checkers are replaced with new instances on every UpdateCheck or
    ''' UpdateCheck_Ransomware call. UpdateRansomwareDownloadAsync uses the ransomware instance to
    ''' verify the downloaded file.
    ''' </summary>
    Public updateChecker_Ransomware As New UpdateRansomwareClass(Application.StartupPath)
    Public updateChecker As New UpdateClass(Application.StartupPath)
    ''' <summary>
    ''' The year 2100 keeps the absolute DateDiff against Now far above the 60-minute and 60-second
    ''' windows, so the first "folder not found" or password balloon always shows.
    ''' </summary>
    Private Last_SyncFolder_Path_Not_Found_Time As Date = New Date(2100, 1, 1)
    Private Last_Password_Err_Time As Date = New Date(2100, 1, 1)
    ''' <summary>
    ''' The year 2000 places the last expiry reminder far in the past, so the first 24-hour gate in
    ''' CheckStatus_For_PackageExpire passes.
    ''' </summary>
    Private lastBubble_After30DayExpire As Date = New Date(2000, 1, 1)
    ''' <summary>
    ''' Set first in LogOut_Action so that OnTokenFail ignores token-file events raised during or
    ''' after logout.
    ''' </summary>
    Private Logout_Flag As Boolean = False

    ''' <summary>
    ''' Result of Business_GetBusinessRuleList: whether the ACL list call returned state "0",
    ''' whether the rule change sequence differs from the stored one, and the raw list result, which
    ''' is Nothing when the call was not made.
    ''' </summary>
    Public Structure GetBusinessRuleList_Return
        Public API_ListACLs_OK As Boolean
        Public NeedReStart As Boolean
        Public lar As ServerAPI.ListACLsReturn
    End Structure

    ''' <summary>
    ''' Returns True exactly once on each transition from "ID and password present" to "ID present,
    ''' password empty", so the caller can prompt for login. At startup with no password it stays
    ''' False, because the latch never reached 1. Example: with both set, one call moves the flag to
    ''' 1. After the password is cleared, the next call returns True and resets the flag to 0, and
    ''' later calls return False until a password appears again.
    ''' </summary>
    Public Function UserPasswordCheck() As Boolean
        UserPasswordCheck = False
        If PF.DebugShowAll = True Then PF.debugLog(debugType.TimerAction, "Timer_UserPasswordCheck start!")
        If PF.DebugShowAll = True Then PF.debugLog(debugType.TimerAction, "Timer_UserPasswordCheck UserPasswordCheckFlag:" & UserPasswordCheckFlag)
        Try
            If UserPasswordCheckFlag = 0 Then
                If PF.USERID_Is_Null = False AndAlso PF.userPassword_Is_Null = False Then
                    If PF.DebugShowAll = True Then PF.debugLog(debugType.TimerAction, "Timer_UserPasswordCheck set UserPasswordCheckFlag 1")
                    UserPasswordCheckFlag = 1
                End If
            End If
            If UserPasswordCheckFlag = 1 Then
                ' This needs the user ID to still be present; a full logout that also clears the
                ' ID never reports True here.
                If PF.USERID_Is_Null = False AndAlso PF.userPassword_Is_Null = True Then
                    If PF.DebugShowAll = True Then PF.debugLog(debugType.TimerAction, "Timer_UserPasswordCheck UserPasswordCheckFlag 0,userPassword_Is_Null, show login")
                    UserPasswordCheckFlag = 0
                    UserPasswordCheck = True
                End If
            End If
        Catch ex As Exception
            If PF.DebugShowAll = True Then PF.debugLog(debugType.TimerAction, "Timer_UserPasswordCheck ERR:" & ex.Message)
        End Try
        If PF.DebugShowAll = True Then PF.debugLog(debugType.TimerAction, "Timer_UserPasswordCheck end!")
    End Function

    ''' <summary>
    ''' Picks one tray state in priority order: new message center message, then not logged in, then
    ''' no internet, then (if the API is connected) paused, idle or syncing, and otherwise offline.
    ''' A message center message hides every other state. Any exception is swallowed, so a failing
    ''' status read leaves the icon unchanged.
    ''' </summary>
    Public Sub SystemTaryUI_2(ByRef NotifyIcon_Panel As System.Windows.Forms.NotifyIcon)
        ' The icon checks run before the state logic, so each branch knows whether to load the
        ' .ico file from PicResxPath or fall back to the embedded My.Resources icon.
        If Icon_nologin_ico_Exist = 0 Then
            If IO.File.Exists(PF.PicResxPath & "Icon_nologin.ico") = True Then
                Icon_nologin_ico_Exist = 1
            Else
                Icon_nologin_ico_Exist = -1
            End If
        End If
        If Icon_nowifi_ico_Exist = 0 Then
            If IO.File.Exists(PF.PicResxPath & "Icon_nowifi.ico") = True Then
                Icon_nowifi_ico_Exist = 1
            Else
                Icon_nowifi_ico_Exist = -1
            End If
        End If
        If Icon_done_ico_Exist = 0 Then
            If IO.File.Exists(PF.PicResxPath & "Icon_done.ico") = True Then
                Icon_done_ico_Exist = 1
            Else
                Icon_done_ico_Exist = -1
            End If
        End If
        If Icon_uploading_ico_Exist = 0 Then
            If IO.File.Exists(PF.PicResxPath & "Icon_uploading.ico") = True Then
                Icon_uploading_ico_Exist = 1
            Else
                Icon_uploading_ico_Exist = -1
            End If
        End If
        If Icon_newMsg_ico_Exist = 0 Then
            If IO.File.Exists(PF.PicResxPath & "Icon_newmsg.ico") = True Then
                Icon_newMsg_ico_Exist = 1
            Else
                Icon_newMsg_ico_Exist = -1
            End If
        End If

        Try
            Dim haveNewMsg_Show As Boolean = False
            'Have new Msg
            If PF.GetPrivateClient_HasMsgCenter = True Then
                If MsgCenter_HadNewMsg() = True Then
                    ' The new-message branch is the only one with no embedded fallback icon. If
                    ' Icon_newmsg.ico is missing, only lastIcon and the tooltip change.
                    If lastIcon <> "Icon_newmsg" Then
                        If Icon_newMsg_ico_Exist = 1 Then
                            NotifyIcon_Panel.Icon = PF.FileToIconResx(PF.PicResxPath & "Icon_newmsg.ico")
                        End If
                        lastIcon = "Icon_newmsg"
                        NotifyIcon_Panel.Text = PF.GetWording("", True)
                    End If
                    haveNewMsg_Show = True
                End If
            End If

            If haveNewMsg_Show = False Then
                'No Login
                If PF.USERID_Is_Null = True OrElse PF.userPassword_Is_Null = True Then
                    If lastIcon <> "Icon_nologin" Then
                        If Icon_nologin_ico_Exist = 1 Then
                            NotifyIcon_Panel.Icon = PF.FileToIconResx(PF.PicResxPath & "Icon_nologin.ico")
                        Else
                            NotifyIcon_Panel.Icon = My.Resources.Icon_nologin
                        End If
                        lastIcon = "Icon_nologin"
                        NotifyIcon_Panel.Text = PF.GetWording("systemtray_not_login", True)
                    End If
                Else
                    'No WiFi
                    If PF.LastConnectionToWWWStatus("") = False Then
                        If lastIcon <> "Icon_nowifi" Then
                            If Icon_nowifi_ico_Exist = 1 Then
                                NotifyIcon_Panel.Icon = PF.FileToIconResx(PF.PicResxPath & "Icon_nowifi.ico")
                            Else
                                NotifyIcon_Panel.Icon = My.Resources.Icon_nowifi
                            End If
                            lastIcon = "Icon_nowifi"
                            NotifyIcon_Panel.Text = PF.GetWording("FormNotConnection_Title", True)
                        End If
                        Exit Sub
                    End If

                    If SAPI.IsConnected() = True Then
                        'Pause Sync
                        If PF.DisableSync = True Then
                            NeedGetAccountInfo = True
                            If lastIcon <> "Icon_nowifi" Then
                                If Icon_nowifi_ico_Exist = 1 Then
                                    NotifyIcon_Panel.Icon = PF.FileToIconResx(PF.PicResxPath & "Icon_nowifi.ico")
                                Else
                                    NotifyIcon_Panel.Icon = My.Resources.Icon_nowifi
                                End If
                                lastIcon = "Icon_nowifi"
                            End If
                            If PF.DisableSyncAutomation = True Then
                                NotifyIcon_Panel.Text = PF.GetWording("dialog_stop", True)
                            Else
                                NotifyIcon_Panel.Text = PF.GetWording("preference_sync_status_paused", True)
                            End If

                        ElseIf PF.Sync_SyncEventStatus = 0 AndAlso PF.Sync_SyncScanStatus = 0 Then
                            'Connected
                            If PF.Sync_SyncScanStatus = 0 Then
                                ' Sync_First_Run_Status works as a small state machine with the
                                ' syncing branch below. Syncing moves it to 2 (or from 3 to 4),
                                ' and the first idle call seen at 2 or above stores 3 and shows
                                ' the done icon. While it is still below 2, idle shows the
                                ' uploading icon with the step3_info3 wording.
                                If PF.Sync_First_Run_Status >= 2 Then
                                    PF.Sync_First_Run_Status = 3
                                    If lastIcon <> "Icon_done" Then
                                        If Icon_done_ico_Exist = 1 Then
                                            NotifyIcon_Panel.Icon = PF.FileToIconResx(PF.PicResxPath & "Icon_done.ico")
                                        Else
                                            NotifyIcon_Panel.Icon = My.Resources.Icon_done
                                        End If
                                        lastIcon = "Icon_done"
                                    End If
                                    NotifyIcon_Panel.Text = PF.GetWording("MySync_guide_step3_info2", True)
                                Else
                                    'HadSyncDownDAta and not running
                                    If lastIcon <> "Icon_uploading" Then
                                        If Icon_uploading_ico_Exist = 1 Then
                                            NotifyIcon_Panel.Icon = PF.FileToIconResx(PF.PicResxPath & "Icon_uploading.ico")
                                        Else
                                            NotifyIcon_Panel.Icon = My.Resources.Icon_uploading
                                        End If
                                        lastIcon = "Icon_uploading"
                                    End If
                                    NotifyIcon_Panel.Text = PF.GetWording("MySync_guide_step3_info3", True)
                                End If
                            ElseIf PF.Sync_SyncScanStatus = 2 Then
                                PF.Sync_First_Run_Status = 3
                                If lastIcon <> "Icon_done" Then
                                    If Icon_done_ico_Exist = 1 Then
                                        NotifyIcon_Panel.Icon = PF.FileToIconResx(PF.PicResxPath & "Icon_done.ico")
                                    Else
                                        NotifyIcon_Panel.Icon = My.Resources.Icon_done
                                    End If
                                    lastIcon = "Icon_done"
                                End If
                                NotifyIcon_Panel.Text = PF.GetWording("MySync_guide_step3_info2", True)
                            End If

                            '取得Account資訊(狀態)
                            Try
                                ' The account info is fetched once per return to idle rather than
                                ' on every call; NeedGetAccountInfo is raised again by the paused
                                ' and syncing branches.
                                If NeedGetAccountInfo = True Then
                                    SAPI.API_GetInfo()
                                    NeedGetAccountInfo = False
                                End If
                            Catch ex As Exception
                                NeedGetAccountInfo = False
                            End Try


                        Else
                            'Syncing
                            NeedGetAccountInfo = True
                            ' Any value below 2 becomes 2 and 3 becomes 4. Values 2 and 4 stay as
                            ' they are, so the idle branch above can treat 2 or more as "a sync
                            ' has run".
                            If PF.Sync_First_Run_Status < 2 Then
                                PF.Sync_First_Run_Status = 2
                            ElseIf PF.Sync_First_Run_Status = 3 Then
                                PF.Sync_First_Run_Status = 4
                            End If
                            ' With no file in progress, the tooltip falls back to the
                            ' GetHadSyncDownWording text. Otherwise a percentage and, when known,
                            ' the direction and file name are shown.
                            If PF.MySyncFolderState_OnProcessingMySyncFolderFile.Trim = "" Then
                                NotifyIcon_Panel.Text = PF.GetHadSyncDownWording(False)
                            Else

                                Dim showPercent As Long = 0
                                Try
                                    showPercent = PF.MySyncFolderState_OnProcessingMySyncFolderFileSize
                                    If showPercent > 0 Then
                                        Try
                                            ' The percentage is processed bytes times 100 over
                                            ' total size, stored in a Long through implicit
                                            ' conversion. Example: 50 of 200 gives 25, and 1 of 3
                                            ' gives 33.33, stored as 33. A zero or missing size
                                            ' skips this and uses the fallback wording.
                                            showPercent = (PF.MySyncFolderState_OnProcessingMySyncFolderFileProcessedSize * 100) / CDbl(showPercent)
                                        Catch ex As Exception
                                            showPercent = 0
                                        End Try
                                        Try
                                            NotifyIcon_Panel.Text = showPercent & " %"
                                        Catch ex As Exception
                                        End Try

                                        Try
                                            ' 63 is the most text NotifyIcon.Text accepts on .NET
                                            ' Framework. Longer text throws, and the surrounding
                                            ' Try would then leave only the earlier percent-only
                                            ' text.
                                            Dim maxlength As Integer = 63
                                            Dim updown As String = PF.MySyncFolderState_OnProcessingMySyncFolderFile_isUpload
                                            Select Case updown
                                                Case ""
                                                    NotifyIcon_Panel.Text = PF.GetHadSyncDownWording(False)
                                                Case "download"
                                                    Dim showMsg As String = ""
                                                    showMsg = "↓ " & PF.GetNameFromPath(PF.MySyncFolderState_OnProcessingMySyncFolderFile)
                                                    Dim percentText As String = " " & showPercent & " %"
                                                    ' Worked case: an 80-character file name gives
                                                    ' showMsg of 82 characters with the "↓ " prefix, and
                                                    ' " 25 %" is 5, so 87 > 63. The first 63 - 5 - 8 =
                                                    ' 50 characters are kept, then "...", then the 5
                                                    ' characters at index 76 to 80, giving 58 + 5 = 63
                                                    ' in total.
                                                    If showMsg.Length + percentText.Length > maxlength Then
                                                        ' Long names keep the start and the last few
                                                        ' characters around "...", sized so the name and
                                                        ' the percent together fit in maxlength, with
                                                        ' 5 characters from near the end.
                                                        showMsg = showMsg.Substring(0, maxlength - percentText.Length - 8) & "..." & showMsg.Substring(showMsg.Length - 6, 5)
                                                    End If
                                                    NotifyIcon_Panel.Text = showMsg & percentText
                                                Case "upload"
                                                    Dim showMsg As String = ""
                                                    showMsg = "↑ " & PF.GetNameFromPath(PF.MySyncFolderState_OnProcessingMySyncFolderFile)
                                                    Dim percentText As String = " " & showPercent & " %"
                                                    If showMsg.Length + percentText.Length > maxlength Then
                                                        showMsg = showMsg.Substring(0, maxlength - percentText.Length - 8) & "..." & showMsg.Substring(showMsg.Length - 6, 5)
                                                    End If
                                                    NotifyIcon_Panel.Text = showMsg & percentText
                                                Case Else
                                                    NotifyIcon_Panel.Text = PF.GetHadSyncDownWording(False)
                                            End Select

                                        Catch ex As Exception
                                        End Try
                                    Else
                                        NotifyIcon_Panel.Text = PF.GetHadSyncDownWording(False)
                                    End If
                                Catch ex As Exception
                                    NotifyIcon_Panel.Text = PF.GetHadSyncDownWording(False)
                                End Try
                            End If
                            ' The uploading icon is set after the tooltip, so it shows during sync
                            ' whichever tooltip path ran.
                            If lastIcon <> "Icon_uploading" Then
                                If Icon_uploading_ico_Exist = 1 Then
                                    NotifyIcon_Panel.Icon = PF.FileToIconResx(PF.PicResxPath & "Icon_uploading.ico")
                                Else
                                    NotifyIcon_Panel.Icon = My.Resources.Icon_uploading
                                End If
                                lastIcon = "Icon_uploading"
                            End If
                        End If
                    Else
                        If lastIcon <> "Icon_nowifi" Then
                            If Icon_nowifi_ico_Exist = 1 Then
                                NotifyIcon_Panel.Icon = PF.FileToIconResx(PF.PicResxPath & "Icon_nowifi.ico")
                            Else
                                NotifyIcon_Panel.Icon = My.Resources.Icon_nowifi
                            End If
                            lastIcon = "Icon_nowifi"
                            NotifyIcon_Panel.Text = PF.GetWording("FormNotConnection_Title", True)
                        End If
                    End If
                End If
            End If

        Catch ex As Exception
        End Try

    End Sub

    ''' <summary>
    ''' Shows at most one kind of balloon per call and returns True when it has shown one, in
    ''' priority order: package file-size limit notice, then a queued pop-window message, then
    ''' ransomware or mass-delete warnings. The first two exit at once, so a queued message waits
    ''' while the package notice applies.
    ''' </summary>
    Public Function SystemTaryUI(ByRef NotifyIcon_Panel As System.Windows.Forms.NotifyIcon) As Boolean
        SystemTaryUI = False
        Try

            If SAPI.IsConnected() = True Then
                ' For private clients Tag is cleared; otherwise Tag holds a store link. In both
                ' cases the balloon text includes Package_maxfilesize followed by " MB".
                If PF.PC221 = True Then
                    Dim state12Msg As String = ""
                    state12Msg = PF.GetWording("Normal_CurrentPackage1", True).Replace("%value%", SAPI.Package_maxfilesize) & " MB" & vbCrLf _
                               & PF.GetWording("Normal_CurrentPackage2", True)
                    If PF.IsPrivateClient = True Then
                        NotifyIcon_Panel.Tag = ""
                        NotifyIcon_Panel.ShowBalloonTip(60000, GetShowBalloonTipTitle, state12Msg, System.Windows.Forms.ToolTipIcon.Info)
                    Else
                        NotifyIcon_Panel.Tag = "https://store.syncdrive.example/personal/?vc=c104"
                        NotifyIcon_Panel.ShowBalloonTip(60000, GetShowBalloonTipTitle, state12Msg, System.Windows.Forms.ToolTipIcon.Info)
                    End If
                    SystemTaryUI = True
                    Exit Function
                End If
            End If
        Catch ex As Exception
        End Try

        '弹窗 Pop Windows
        Try
            Dim Msg_ As String = ""
            ' PopNewPopWindows is read once per call. A non-empty message has its literal "/n"
            ' markers turned into real line breaks before it is shown.
            Msg_ = PF.PopNewPopWindows
            If Not String.IsNullOrEmpty(Msg_) Then
                NotifyIcon_Panel.Tag = ""
                Msg_ = Msg_.Replace("/n", vbNewLine)
                NotifyIcon_Panel.ShowBalloonTip(60000, GetShowBalloonTipTitle, Msg_, System.Windows.Forms.ToolTipIcon.Info)
                SystemTaryUI = True
                Exit Function
            End If
        Catch ex As Exception
        End Try

        '勒索病毒檢測
        Try
            ' The ransomware status is checked last, so it is evaluated only when neither the
            ' package notice nor a queued message fired.
            Dim inStatus As TooManyDeleteEvent_Status = PF.EventOP_TooManyDeleteEvent
            Dim inStatus_FirstTish As Boolean = False
            ' On the very first call, a non-Normal status is marked as already present at startup.
            ' That stops the server access log below from being sent for it. A file-extension
            ' warning present at startup is also treated as already shown, so its balloon never
            ' appears; a mass-delete warning present at startup still shows its balloon, but sends
            ' no log.
            If VirusWarning_FirstTime = True Then
                If inStatus <> TooManyDeleteEvent_Status.Normal Then
                    inStatus_FirstTish = True
                    If inStatus = TooManyDeleteEvent_Status.FileExtChangeWarning_Warning Then Ransomware_Warning_Had_Show = True
                End If
                VirusWarning_FirstTime = False
            End If
            ' A mass-delete warning turns sync off and calls KillRunningAWSservice before the
            ' balloon, so syncing stays stopped until DisableSync is cleared elsewhere.
            If inStatus = TooManyDeleteEvent_Status.TooManyDeleteEvent_Warning Then
                If Ransomware_Warning_Had_Show = False Then
                    PF.DisableSync = True
                    PF.KillRunningAWSservice()
                    Ransomware_Warning_Had_Show = True
                    NotifyIcon_Panel.ShowBalloonTip(60000, GetShowBalloonTipTitle, PF.GetWording("remind_delete_files", True), System.Windows.Forms.ToolTipIcon.Warning)
                    ' The access log is sent only when the file-extension warning feature is in
                    ' its Normal state and the event was not already present at startup. The third
                    ' argument is "2" for mass delete and "1" for an extension change below.
                    If PF.EventOP_FileExtChangeWarning_Enable = FileExtChangeWarningrETURN.Normal AndAlso inStatus_FirstTish = False Then
                        SAPI.omniutils_accesslog(SAPI.NowUserID, "DOA_attack_alert", "2", "10052", PF.ClientVersion)
                    End If
                    SystemTaryUI = True
                End If
            ElseIf inStatus = TooManyDeleteEvent_Status.FileExtChangeWarning_Warning Then
                If Ransomware_Warning_Had_Show = False Then
                    Ransomware_Warning_Had_Show = True
                    NotifyIcon_Panel.ShowBalloonTip(60000, GetShowBalloonTipTitle, PF.GetWording("panel_modify_files", True), System.Windows.Forms.ToolTipIcon.Warning)

                    'save log to server
                    If PF.EventOP_FileExtChangeWarning_Enable = FileExtChangeWarningrETURN.Normal AndAlso inStatus_FirstTish = False Then
                        SAPI.omniutils_accesslog(SAPI.NowUserID, "DOA_attack_alert", "1", "10052", PF.ClientVersion)
                    End If
                    SystemTaryUI = True
                End If
            Else
                ' Resetting on any other status lets the next mass-delete or extension-change
                ' episode warn again.
                Ransomware_Warning_Had_Show = False
            End If
        Catch ex As Exception
        End Try
    End Function

    ''' <summary>
    ''' When the running ClientVersion matches the version the server marks as needing an update,
    ''' this shows an error dialog at most once every 24 hours, clears the stored and session
    ''' passwords, logs out and calls KillRunningAWSservice. The dialog's link is the private update
    ''' file URL if one is set. Otherwise it is a fixed support page when the user typed the gateway
    ''' URL, or the private web URL built from ServiceGatewayURL. Public clients get a fixed
    ''' download page.
    ''' </summary>
    Public Sub Status1300Check(ByRef NotifyIcon_Panel As System.Windows.Forms.NotifyIcon)
        Dim PC_Client_Need_Update As String = PF.PC_Client_Need_Update
        If Not String.IsNullOrEmpty(PC_Client_Need_Update) Then
            If PF.ClientVersion = PC_Client_Need_Update Then
                If DateDiff(DateInterval.Hour, Status1300CheckPopupTime, Now) >= 24 Then
                    Status1300CheckPopupTime = Now

                    If PF.IsPrivateClient Then
                        If String.IsNullOrEmpty(PF.GetPrivateClientUpdateFileUrl) Then
                            If PF.GetPrivateClientSG_Url_InputByUser() Then
                                ShowNewPopupDialog("", PF.GetWording("SG_Err_1300", True), "", -1, "https://www.cloudhelpdesk.example/support.html", False)
                            Else
                                ShowNewPopupDialog("", PF.GetWording("SG_Err_1300", True), "", -1, SAPI.GetPrivateWebUrl(SAPI.ServiceGatewayURL), False)
                            End If
                        Else
                            ShowNewPopupDialog("", PF.GetWording("SG_Err_1300", True), "", -1, PF.GetPrivateClientUpdateFileUrl, False)
                        End If
                    Else
                        ShowNewPopupDialog("", PF.GetWording("SG_Error_1300", True), "", -1, "https://personal.syncdrive.example/download", False)
                    End If
                    ' The passwords are cleared before LOGOUT, so the next UserPasswordCheck or
                    ' SilentLogin sees no password and does not sign in again on its own.
                    PF.userPassword = ""
                    SAPI.NowUserPassword = ""

                    SAPI.LOGOUT()
                    PF.KillRunningAWSservice()
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' Shows the project-space-full dialog once per process. It depends on
    ''' projectspace_ListACLs_Return, which Business_GetBusinessRuleList fills, having state "0" and
    ''' at least one ACL entry. Before that list is fetched, the state check fails and nothing is
    ''' shown.
    ''' </summary>
    Public Sub ProjectSpace_NotEnough_Popup(ByRef NotifyIcon_Panel As System.Windows.Forms.NotifyIcon)
        If Storage_SpaceRunOff_isG_hadSHow = True Then Exit Sub
        Try
            If projectspace_ListACLs_Return.state = "0" Then
                If projectspace_ListACLs_Return.AclLists.Count > 0 Then
                    If PF.Storage_SpaceRunOff_isG = True Then
                        Dim state12Msg As String = ""
                        state12Msg = PF.GetWording("ProjectSpace_NotEnough_1", True)
                        ShowNewPopupDialog("", state12Msg, "PSNotEnough", -1, "logview", False)
                        Storage_SpaceRunOff_isG_hadSHow = True
                    End If
                End If
            End If
        Catch ex As Exception
        End Try
    End Sub

    ''' <summary>
    ''' Acts only on file events whose path ends in ltinfo.dat, ignoring case, and asks for a new
    ''' token with API_RequestToken4(True) unless a logout has begun.
    ''' </summary>
    Private Sub OnTokenFail(ByVal source As Object, ByVal e As FileSystemEventArgs)
        If Logout_Flag = True Then Exit Sub
        If e.FullPath.ToLower.EndsWith("ltinfo.dat") Then
            PF.debugLog2("Panel", "OnTokenFail path:" & e.FullPath, LogLevel.PC_Panel_Info)
            SAPI.API_RequestToken4(True)
        End If
    End Sub

    Public Sub TokenWatcher_Init()
    End Sub

    ''' <summary>
    ''' Tries to restore a session without user input when the API is not connected and both user ID
    ''' and password are stored. It picks the token request by NATT_LoginMode, then handles the
    ''' result status: "0" loads account info, "2" clears credentials according to the mode, "7"
    ''' logs out, "20"/"22" clear the password, and "999" is ignored. Any other status goes to the
    ''' private-client or agreement handling. It returns the token result; a default
    ''' RequestToken_Return comes back when no request was made.
    ''' </summary>
    Public Function SilentLogin(ByRef NotifyIcon_Panel As System.Windows.Forms.NotifyIcon) As RequestToken_Return
        TokenWatcher_Init()

        ' One-time gateway probe, run only for login modes outside the four listed, when general
        ' connectivity checks out and a stored gateway URL exists. HadCheckSGExist is set first,
        ' so it runs once even if the probe below fails. If the stored gateway cannot be reached
        ' in SG_URL_Rem mode, the in-memory URL is cleared, and the stored one too unless
        ' Get_SG_URL_Rem is set.
        If PF.NATT_LoginMode <> NATT_Login_Mode.Normal AndAlso PF.NATT_LoginMode <> NATT_Login_Mode.KeyCloak_Token AndAlso PF.NATT_LoginMode <> NATT_Login_Mode.NatExp_Login AndAlso PF.NATT_LoginMode <> NATT_Login_Mode.KeyCloak_Login AndAlso PF.HadCheckSGExist = False AndAlso SAPI.CheckNet("", "", 5) = True AndAlso String.IsNullOrEmpty(PF.RegkeyServiceGatewayURL) = False Then
            PF.HadCheckSGExist = True
            If SAPI.CheckNet(PF.RegkeyServiceGatewayURL, "", 5) = False AndAlso PF.NATT_LoginMode = NATT_Login_Mode.SG_URL_Rem Then
                If PF.Get_SG_URL_Rem = False Then
                    PF.RegkeyServiceGatewayURL = ""
                End If
                SAPI.ServiceGatewayURL = ""
            End If
        End If

        Dim fn_return As New RequestToken_Return
        Try
            If SAPI.IsConnected() = False Then
                Dim KeyPCID_ As String = PF.GetPC_ID2()
                If PF.USERID_Is_Null = False AndAlso PF.userPassword_Is_Null = False Then
                    SAPI.isFromPanel = True
                    If PF.NATT_LoginMode = NATT_Login_Mode.SG_URL OrElse PF.NATT_LoginMode = NATT_Login_Mode.SG_URL_Rem OrElse PF.NATT_LoginMode = NATT_Login_Mode.KeyCloak_Login Then
                        ' The stored ticket loses its "Encrypt2:" prefix and is decrypted twice,
                        ' first with the PC ID key, then with an empty key. An empty result means
                        ' the refresh ticket is unusable: KeyCloak_Login then fakes status "2" to
                        ' force a fresh login, and the other SG modes request a token without it.
                        Dim GlobalPCID As String = PF.EcaremeAES_StringDecrypt(PF.EcaremeAES_StringDecrypt(PF.NATT_RegReflashTicket.Replace("Encrypt2:", ""), KeyPCID_), "")
                        If String.IsNullOrEmpty(GlobalPCID) Then
                            'Reflash Ticket Faile
                            If PF.NATT_LoginMode = NATT_Login_Mode.KeyCloak_Login Then
                                fn_return.status = "2"
                            Else
                                fn_return = SAPI.API_RequestToken4()
                            End If
                        Else
                            fn_return = SAPI.API_RequestToken4(True)
                        End If
                    ElseIf PF.NATT_LoginMode = NATT_Login_Mode.Normal Then
                        ' Normal mode prefers LastAAAReturn and falls back to LastAAAReturnP, then
                        ' uses the same prefix removal and double decryption as above.
                        Dim GlobalPCID As String = PF.LastAAAReturn
                        If String.IsNullOrEmpty(GlobalPCID) Then GlobalPCID = PF.LastAAAReturnP
                        GlobalPCID = PF.EcaremeAES_StringDecrypt(PF.EcaremeAES_StringDecrypt(GlobalPCID.Replace("Encrypt2:", ""), KeyPCID_), "")
                        fn_return = SAPI.API_RequestToken4(GlobalPCID, False)
                    Else
                        Dim NATT_RequestTokenReturn As String = PF.NATT_RequestTokenReturn
                        Dim GlobalPCID As String = PF.EcaremeAES_StringDecrypt(PF.EcaremeAES_StringDecrypt(NATT_RequestTokenReturn.Replace("Encrypt2:", ""), KeyPCID_), "")
                        fn_return = SAPI.API_RequestToken4(GlobalPCID, False)
                    End If

                    ' The MFA test comes right after success and before status "2", so an MFA
                    ' step-up result never reaches the credential clearing below.
                    If fn_return.status = "0" Then
                        TokenWatcher_Init()
                        SystemTaryUI_2(NotifyIcon_Panel)
                        Dim GetInfoS As String = SAPI.API_GetInfo()
                        If GetInfoS = "0" Then
                            PF.debugLog2("Panel", "SilentLogin API_GetInfo OK!", LogLevel.PC_Panel_Info)
                            ' For public clients whose package info was fetched, the package's
                            ' ransomware detection flag decides the file-extension warning. When
                            ' detection is on, a pending Check state is promoted to Normal; when
                            ' it is off, the feature is set to disable.
                            If PF.IsPrivateClient = False AndAlso SAPI.isPackageInfoGet = True Then
                                If SAPI.Package_ransomware_detection = True Then
                                    If PF.EventOP_FileExtChangeWarning_Enable = FileExtChangeWarningrETURN.Check Then
                                        PF.EventOP_FileExtChangeWarning_Enable = FileExtChangeWarningrETURN.Normal
                                    End If
                                Else
                                    PF.EventOP_FileExtChangeWarning_Enable = FileExtChangeWarningrETURN.disable
                                End If
                            End If
                        ElseIf GetInfoS = "2" Then
                            PF.debugLog2("Panel", "SilentLogin API_GetInfo Status 2", LogLevel.PC_Panel_UI)
                            PF.RegkeyServiceGatewayURL = ""
                            PF.userPassword = ""
                            SystemTaryUI_2(NotifyIcon_Panel)
                        Else
                            PF.debugLog2("Panel", "SilentLogin API_GetInfo Status " & GetInfoS, LogLevel.PC_Panel_UI)
                        End If
                    ElseIf fn_return.RequestToken_Status = RequestTokenStatus.AAA_MFA_check Then
                        'Step up with TOTP
                        NotifyIcon_Panel.Tag = "OTP"
                        NotifyIcon_Panel.ShowBalloonTip(60000, GetShowBalloonTipTitle, PF.GetWording("otp.entersecucode", True), System.Windows.Forms.ToolTipIcon.Warning)
                    ElseIf fn_return.status = "2" Then
                        ' In the SG modes, a gateway connection error keeps the stored credentials
                        ' so a later call can retry. KeyCloak clears all its tokens and tickets.
                        ' Any other mode also falls back to Normal login mode.
                        If PF.NATT_LoginMode = NATT_Login_Mode.SG_URL Then
                            If fn_return.RequestToken_Status <> RequestTokenStatus.SG_Connection_Err Then
                                PF.RegkeyServiceGatewayURL = ""
                                PF.userPassword = ""
                            End If
                        ElseIf PF.NATT_LoginMode = NATT_Login_Mode.SG_URL_Rem Then
                            If fn_return.RequestToken_Status <> RequestTokenStatus.SG_Connection_Err Then
                                PF.userPassword = ""
                            End If
                        ElseIf PF.NATT_LoginMode = NATT_Login_Mode.KeyCloak_Login Then
                            PF.RegkeyServiceGatewayURL = ""
                            PF.NATT_KeyCloakLoginReturn = ""
                            PF.NATT_LastToken = ""
                            PF.NATT_RegReflashTicket = ""
                            PF.userPassword = ""
                        Else
                            PF.RegkeyServiceGatewayURL = ""
                            PF.userPassword = ""
                            PF.NATT_LoginMode = NATT_Login_Mode.Normal
                        End If
                        SystemTaryUI_2(NotifyIcon_Panel)
                    ElseIf fn_return.status = "7" Then
                        LogOut_Action()
                        PF.debugLog2("Panel", "SilentLogin status 7, AUTHENTICATION_FAIL_ACCOUNT_NOT_FOUND", LogLevel.PC_Panel_UI)
                    ElseIf fn_return.status = "20" OrElse fn_return.status = "22" Then
                        PF.userPassword = ""
                        PF.debugLog2("Panel", "SilentLogin status " & fn_return.status, LogLevel.PC_Panel_UI)
                    Else
                        ' Status "999" is left with no user-facing action.
                        If fn_return.status = "999" Then
                        Else
                            ' Private clients without an EULA step route failures through
                            ' PrivateClient_LoginFailHandle only once per process. Everyone else
                            ' gets a balloon only for statuses 284 and 285, each with its own Tag.
                            If PF.IsPrivateClient = True AndAlso PF.GetPrivateClientEulaEnable() = False Then
                                If SilentLoginFailNotify = False Then
                                    PrivateClient_LoginFailHandle(fn_return, NotifyIcon_Panel)
                                    SilentLoginFailNotify = True
                                End If
                            Else
                                If fn_return.status = "284" Then
                                    NotifyIcon_Panel.Tag = "agree_to_use284"
                                    showPopupMsg(PF.GetWording("agree_to_use", True), NotifyIcon_Panel)
                                End If

                                If fn_return.status = "285" Then
                                    NotifyIcon_Panel.Tag = "agree_to_use285"
                                    showPopupMsg(PF.GetWording("agree_to_privacy", True), NotifyIcon_Panel)
                                End If
                            End If
                        End If
                    End If
                End If
            End If
        Catch ex As Exception
        End Try

        SilentLogin = fn_return
    End Function

    ''' <summary>
    ''' Maps a private-client token failure to a balloon or popup. Statuses 41 and 42 log out at
    ''' once and set Tag to NeedResetPassword. The format, empty, length and AD errors count a
    ''' failure and mark a forced logout, which happens only once the running count passes 3. The
    ''' deleted-account, wrong-password and second-expiry cases count a failure, show their message
    ''' only after the third one, and then sleep.
    ''' </summary>
    Private Sub PrivateClient_LoginFailHandle(ByVal RTR As RequestToken_Return, ByRef NotifyIcon_Panel As System.Windows.Forms.NotifyIcon)
        Dim Force_Logout As Boolean = False
        If PF.IsPrivateClient = True Then
            If RTR.RequestToken_Status = RequestTokenStatus.AAA_Error_Status_41 Then
                PF.userPassword = ""
                SAPI.NowUserPassword = ""
                SAPI.LOGOUT()
                PF.KillRunningAWSservice()
                NotifyIcon_Panel.Tag = "NeedResetPassword"
                NotifyIcon_Panel.ShowBalloonTip(60000, GetShowBalloonTipTitle, PF.GetWording("reset_password_message", True), System.Windows.Forms.ToolTipIcon.Warning)
            ElseIf RTR.RequestToken_Status = RequestTokenStatus.AAA_Error_Status_42 Then
                PF.userPassword = ""
                SAPI.NowUserPassword = ""
                SAPI.LOGOUT()
                PF.KillRunningAWSservice()
                NotifyIcon_Panel.Tag = "NeedResetPassword"
                NotifyIcon_Panel.ShowBalloonTip(60000, GetShowBalloonTipTitle, PF.GetWording("password_message_expired", True), System.Windows.Forms.ToolTipIcon.Warning)
            ElseIf RTR.RequestToken_Status = RequestTokenStatus.LoginFail_NOEnterYet Then
                AD_LoginFail_Count += 1
                showPopupMsg(PF.GetWording("ldp_msg3", True), NotifyIcon_Panel)
                Force_Logout = True
            ElseIf RTR.RequestToken_Status = RequestTokenStatus.LoginFail_Username_format OrElse RTR.RequestToken_Status = RequestTokenStatus.LoginFail_Username_short Then
                AD_LoginFail_Count += 1
                showPopupMsg(PF.GetWording("ldp_msg1", True), NotifyIcon_Panel)
                Force_Logout = True
            ElseIf RTR.RequestToken_Status = RequestTokenStatus.LoginFail_General Then
                AD_LoginFail_Count += 1
                showPopupMsg(PF.GetWording("general_login_fail", True), NotifyIcon_Panel)
                Force_Logout = True
            ElseIf RTR.RequestToken_Status = RequestTokenStatus.LoginFail_BinduserFail Then
                AD_LoginFail_Count += 1
                showPopupMsg(PF.GetWording("ad_error_message1", True), NotifyIcon_Panel)
                Force_Logout = True
            ElseIf RTR.RequestToken_Status = RequestTokenStatus.LoginFail_BinduserFail2 Then
                AD_LoginFail_Count += 1
                showPopupMsg(PF.GetWording("ad_error_message2", True), NotifyIcon_Panel)
                Force_Logout = True
            ElseIf RTR.RequestToken_Status = RequestTokenStatus.LoginFail_PasswordExpired Then
                AD_LoginFail_Count += 1
                showPopupMsg(PF.GetWording("ad_error_message3", True), NotifyIcon_Panel)
                Force_Logout = True
            ElseIf RTR.RequestToken_Status = RequestTokenStatus.LoginFail_PasswordEmpty Then
                AD_LoginFail_Count += 1
                showPopupMsg(PF.GetWording("ad_error_message4", True), NotifyIcon_Panel)
                Force_Logout = True
            ElseIf RTR.RequestToken_Status = RequestTokenStatus.LoginFail_PasswordFormatError_s Then
                AD_LoginFail_Count += 1
                showPopupMsg(PF.GetWording("ad_error_message5", True), NotifyIcon_Panel)
                Force_Logout = True
            ElseIf RTR.RequestToken_Status = RequestTokenStatus.LoginFail_PasswordForm Then
                AD_LoginFail_Count += 1
                showPopupMsg(PF.GetWording("ad_error_message6", True), NotifyIcon_Panel)
                Force_Logout = True
            ElseIf RTR.RequestToken_Status = RequestTokenStatus.LoginFail_PasswordLengthError Then
                AD_LoginFail_Count += 1
                showPopupMsg(PF.GetWording("ad_error_message7", True), NotifyIcon_Panel)
                Force_Logout = True
            ElseIf RTR.RequestToken_Status = RequestTokenStatus.LoginFail_PasswordTooLong Then
                AD_LoginFail_Count += 1
                showPopupMsg(PF.GetWording("ad_error_message8", True), NotifyIcon_Panel)
                Force_Logout = True
            ElseIf RTR.RequestToken_Status = RequestTokenStatus.LoginFail_PasswordTooShort Then
                AD_LoginFail_Count += 1
                showPopupMsg(PF.GetWording("ad_error_message9", True), NotifyIcon_Panel)
                Force_Logout = True
            ElseIf RTR.RequestToken_Status = RequestTokenStatus.LoginFail_Del Then
                AD_LoginFail_Count += 1
                If AD_LoginFail_Count > 3 Then
                    showPopupMsg(PF.GetWording("ad_error_message10", True), NotifyIcon_Panel)
                End If
                ' The pause is count × 200 sleeps of 100 ms, i.e. count × 20 seconds, and it
                ' blocks the calling thread. Example: the 4th counted failure shows the message
                ' and waits 80 seconds.
                Dim AD_LoginFail_Count_f As Integer = AD_LoginFail_Count * 200
                For I = 1 To AD_LoginFail_Count_f
                    Thread.Sleep(100)
                Next
            ElseIf RTR.RequestToken_Status = RequestTokenStatus.LoginFail_PasswordErr Then
                AD_LoginFail_Count += 1
                If AD_LoginFail_Count > 3 Then
                    showPopupMsg(PF.GetWording("ad_error_message11", True), NotifyIcon_Panel)
                End If
                Dim AD_LoginFail_Count_f As Integer = AD_LoginFail_Count * 200
                For I = 1 To AD_LoginFail_Count_f
                    Thread.Sleep(100)
                Next
            ElseIf RTR.RequestToken_Status = RequestTokenStatus.LoginFail_PasswordExpired2 Then
                AD_LoginFail_Count += 1
                If AD_LoginFail_Count > 3 Then
                    showPopupMsg(PF.GetWording("ad_error_message12", True), NotifyIcon_Panel)
                End If
                Dim AD_LoginFail_Count_f As Integer = AD_LoginFail_Count * 200
                For I = 1 To AD_LoginFail_Count_f
                    Thread.Sleep(100)
                Next
            Else
                ' An unrecognised status shows the general message but does not add to
                ' AD_LoginFail_Count.
                showPopupMsg(PF.GetWording("general_login_fail", True), NotifyIcon_Panel)
            End If
        End If
        ' Only the cases that set Force_Logout can reach this. Unlike the 41/42 path, this also
        ' clears SAPI.NowUserID.
        If AD_LoginFail_Count > 3 AndAlso Force_Logout Then
            PF.userPassword = ""
            SAPI.NowUserID = ""
            SAPI.NowUserPassword = ""
            SAPI.LOGOUT()
        End If
    End Sub

    Private Sub showPopupMsg(ByVal inMsgn As String, ByRef NotifyIcon_Panel As System.Windows.Forms.NotifyIcon)
        NotifyIcon_Panel.ShowBalloonTip(60000, GetShowBalloonTipTitle, inMsgn, System.Windows.Forms.ToolTipIcon.Info)
    End Sub

    ''' <summary>
    ''' Suggests selective sync once per process, when the account's used storage exceeds free space
    ''' on the sync folder's drive. It is skipped when no user is logged in or when any entry of
    ''' SelectiveSyncFolderList is False. A missing or empty list counts as "nothing deselected
    ''' yet".
    ''' </summary>
    Public Sub Shows_Selective_sync_reminder(ByRef NotifyIcon_Panel As System.Windows.Forms.NotifyIcon)
        '檢查第一次Selective_sync
        If Had_Shows_Selective_sync_reminder = True Then Exit Sub
        Dim i As Integer

        Try
            If PF.USERID_Is_Null = True Then
                Exit Sub
            End If
        Catch ex As Exception
            Exit Sub
        End Try

        ' oldLoadOk stays True if the list load throws, so an unreadable list does not block the
        ' reminder.
        Dim oldLoadOk As Boolean = True
        Try
            If SelectiveSyncFolderList Is Nothing Then LoadSelectiveSyncFolderList()
            If SelectiveSyncFolderList Is Nothing Then
                oldLoadOk = True
            ElseIf SelectiveSyncFolderList.Count > 0 Then
                For i = 0 To SelectiveSyncFolderList.Count - 1
                    If Not SelectiveSyncFolderList.Item(SelectiveSyncFolderList.GetKey(i)) Then
                        oldLoadOk = False
                    End If
                Next
            Else
                oldLoadOk = True
            End If
        Catch ex As Exception
        End Try

        Try
            If oldLoadOk = True Then
                'check Selective_sync
                Dim mDiskFree As Long = 0
                ' The drive letter is the first character of the sync folder path, defaulting to
                ' "C" when the path is empty or missing.
                Dim SyncFolder_Root_Disk As String = "C"
                Try
                    SyncFolder_Root_Disk = PF.MySyncFolderState_MySyncFolderPath.Substring(0, 1).ToUpper
                Catch ex As Exception
                    SyncFolder_Root_Disk = "C"
                End Try
                Try
                    Dim iDrive As Integer
                    ' The free space comes from the last fixed drive whose name starts with that
                    ' letter. If nothing matches, or the match reports 0 free bytes, the first
                    ' fixed drive is used instead.
                    For iDrive = 0 To My.Computer.FileSystem.Drives.Count - 1
                        If My.Computer.FileSystem.Drives(iDrive).DriveType = DriveType.Fixed Then
                            If My.Computer.FileSystem.Drives(iDrive).Name.StartsWith(SyncFolder_Root_Disk) = True Then
                                mDiskFree = My.Computer.FileSystem.Drives(iDrive).AvailableFreeSpace
                            End If
                        End If
                    Next
                    If mDiskFree = 0 Then
                        For iDrive = 0 To My.Computer.FileSystem.Drives.Count - 1
                            If My.Computer.FileSystem.Drives(iDrive).DriveType = DriveType.Fixed Then
                                mDiskFree = My.Computer.FileSystem.Drives(iDrive).AvailableFreeSpace
                                Exit For
                            End If
                        Next
                    End If
                Catch ex As Exception
                End Try
                ' Package_usedCapacity is scaled by 1024 × 1024 before it is compared with
                ' AvailableFreeSpace in bytes. Example: 2048 becomes 2,147,483,648, so the
                ' reminder fires when less than that is free.
                If SAPI.Package_usedCapacity * 1024 * 1024 > mDiskFree Then
                    Had_Shows_Selective_sync_reminder = True
                    NotifyIcon_Panel.Tag = "SelectiveSync"

                    NotifyIcon_Panel.ShowBalloonTip(60000, GetShowBalloonTipTitle, PF.GetWording("OOBE_selective_sync_reminder", True), System.Windows.Forms.ToolTipIcon.Info)
                End If
            End If
        Catch ex As Exception
        End Try
    End Sub

    ''' <summary>
    ''' Fetches the project-space ACL list when connected and Show_Business_Tab is set. On state "0"
    ''' it stores the list in projectspace_ListACLs_Return and reports success. NeedReStart is set
    ''' when the stored list's ChangeSeqSetting differs from Business_RuleChangeSeq.
    ''' </summary>
    Public Function Business_GetBusinessRuleList() As GetBusinessRuleList_Return
        Dim fn_return As New GetBusinessRuleList_Return
        fn_return.API_ListACLs_OK = False
        fn_return.NeedReStart = False
        fn_return.lar = Nothing
        If SAPI.IsConnected() = False Then
            Return fn_return
        End If

        If Show_Business_Tab = True Then
            Try
                fn_return.lar = SAPI.API_ListACLs("projectspace", "")
                If fn_return.lar.state = "0" Then
                    fn_return.API_ListACLs_OK = True
                    projectspace_ListACLs_Return = fn_return.lar

                    PF.SetBusiness_IsBusinessAccount(Show_Business_Tab)
                ElseIf fn_return.lar.state.StartsWith("-") OrElse fn_return.lar.state = "999" Then
                    ' Negative states and "999" do not overwrite the stored list, so the sequence
                    ' check below compares against the last list that was stored.
                    PF.debugLog2("Panel", "Business_GetBusinessRileList err1 state:" & fn_return.lar.state, LogLevel.PC_Panel_UI)
                    PF.SetBusiness_IsBusinessAccount(Show_Business_Tab)
                Else
                    ' Any other state is stored, so ProjectSpace_NotEnough_Popup sees the failure
                    ' state. The method then returns without the sequence check.
                    projectspace_ListACLs_Return = fn_return.lar
                    PF.debugLog2("Panel", "Business_GetBusinessRileList err2 state:" & fn_return.lar.state, LogLevel.PC_Panel_UI)
                    PF.SetBusiness_IsBusinessAccount(Show_Business_Tab)
                    Return fn_return
                End If
            Catch ex As Exception
                PF.debugLog2("Panel", "Business_GetBusinessRileList err3:" & ex.Message, LogLevel.PC_Panel_UI)
                Return fn_return
            End Try

            'Check Change Seq
            If projectspace_ListACLs_Return.ChangeSeqSetting <> PF.Business_RuleChangeSeq Then
                fn_return.NeedReStart = True
            End If
        End If
        Return fn_return
    End Function

    ''' <summary>
    ''' Runs only when the service login status is "F". After the first token request it loops while
    ''' the API is not connected. A status "2" result calls SAPI.Token(15), logs out and stops.
    ''' Otherwise it retries, sleeping 3 seconds after each failed attempt.
    ''' </summary>
    Private Sub CheckTokenBeforeRunService()
        Try
            If PF.NATT_ServiceLoginStatus = "F" Then
                PF.debugLog2("Panel", "CheckTokenBeforeRunService F!", LogLevel.PC_Panel_UI)
                Dim fn_return As RequestToken_Return = SAPI.API_RequestToken4(True)
                Dim claRetryCount As Integer = 0
                Do While SAPI.IsConnected = False
                    If fn_return.status = "2" Then
                        SAPI.Token(15)
                        LogOut_Action()
                        Exit Do
                    Else
                        fn_return = SAPI.API_RequestToken4(True)
                        If SAPI.IsConnected = False Then Thread.Sleep(3000)
                        claRetryCount += 1
                        ' The counter rises after each retry and the loop leaves once it passes 3,
                        ' so there are at most 4 retries after the first request, 5 requests in
                        ' all.
                        If claRetryCount > 3 Then
                            Exit Do
                        End If
                    End If
                Loop
            End If
        Catch ex As Exception
            PF.debugLog2("Panel", "CheckTokenBeforeRunService ERR:" & ex.Message, LogLevel.PC_Panel_UI)
        End Try
    End Sub

    ''' <summary>
    ''' Checks the token first, then handles a pending full scan, then password problems, and
    ''' otherwise starts the background service if it is not running. A password reset or timeout
    ''' calls KillRunningAWSservice on every call, but its balloon is throttled to one per 60
    ''' seconds through Last_Password_Err_Time, which both branches share.
    ''' </summary>
    Public Sub RunAWSServiceS(ByRef NotifyIcon_Panel As System.Windows.Forms.NotifyIcon)
        CheckTokenBeforeRunService()
        ' The full-scan flag is cleared before Update_AclFolder_Right runs, so a scan request is
        ' used once even if the update throws.
        If PF.AWSService_FullScanStart = True Then
            PF.AWSService_FullScanStart = False
            Dim needStopservice As Boolean = False
            Try
                needStopservice = Update_AclFolder_Right(False)
            Catch ex As Exception
            End Try
            If needStopservice = True Then
                PF.KillRunningAWSservice()
            End If
        End If

        If PF.PC_Need_Reset_Password = True Then
            PF.debugLog2("Panel", "Timer_RunAWSServiceS Get status 22 !", LogLevel.PC_Panel_UI)
            PF.KillRunningAWSservice()
            NotifyIcon_Panel.Tag = "NeedResetPassword"
            ' The empty Then branch means a balloon was shown less than 60 seconds ago, so this
            ' call shows nothing.
            If Math.Abs(DateDiff(DateInterval.Second, Now, Last_Password_Err_Time)) < 60 Then
            Else
                If PF.IsPrivateClient = True Then
                    NotifyIcon_Panel.ShowBalloonTip(60000, GetShowBalloonTipTitle, PF.GetWording("reset_password_message", True), System.Windows.Forms.ToolTipIcon.Warning)
                Else
                    NotifyIcon_Panel.ShowBalloonTip(60000, GetShowBalloonTipTitle, PF.GetWording("LDAP_error_code_1532", True), System.Windows.Forms.ToolTipIcon.Warning)
                End If
                Last_Password_Err_Time = Now
            End If
        ElseIf PF.PC_Password_Timeout = True Then
            PF.debugLog2("Panel", "Timer_RunAWSServiceS Get status 20 !", LogLevel.PC_Panel_UI)
            PF.KillRunningAWSservice()
            NotifyIcon_Panel.Tag = "NeedResetPassword"
            If Math.Abs(DateDiff(DateInterval.Second, Now, Last_Password_Err_Time)) < 60 Then
            Else
                If PF.IsPrivateClient = True Then
                    NotifyIcon_Panel.ShowBalloonTip(60000, GetShowBalloonTipTitle, PF.GetWording("password_message_expired", True), System.Windows.Forms.ToolTipIcon.Warning)
                Else
                    NotifyIcon_Panel.ShowBalloonTip(60000, GetShowBalloonTipTitle, PF.GetWording("LDAP_error_code_1532", True), System.Windows.Forms.ToolTipIcon.Warning)
                End If
                Last_Password_Err_Time = Now
            End If
        Else
            If SAPI.IsConnected() = True Then
                Dim processAry() As Process = Nothing
                processAry = Process.GetProcessesByName(PF.ServiceAPFileNameWithoutDotEXE)
                Try
                    ' When team folders are enabled but no team folder ID is known yet, the list
                    ' is loaded. If an ID appears, every running service process is killed,
                    ' waiting up to 10 s each, and the list is read again until none remain.
                    ' processAry is then empty, so the start check below restarts the service in
                    ' this same call with the new ID.
                    If PF.TeamFolder_TeamFolderEnabled Then
                        If PF.TeamFolder_TeamFolderID = "" Then
                            LoadSelectiveTeamFolderList()
                            If Not String.IsNullOrEmpty(PF.TeamFolder_TeamFolderID) Then
                                Do While processAry.Length > 0
                                    processAry(0).Kill()
                                    processAry(0).WaitForExit(10000)
                                    processAry = Process.GetProcessesByName(PF.ServiceAPFileNameWithoutDotEXE)
                                Loop
                            End If
                        End If
                    End If
                Catch ex As Exception
                    PF.debugLog2("Panel", "Timer_RunAWSServiceS err1:" & ex.Message, LogLevel.PC_Panel_UI)
                End Try
                Try
                    ' The service is started only if no process by that name is running, both
                    ' credentials are stored, the setup wizard has run, and sync is not disabled.
                    If processAry.Length <= 0 AndAlso PF.USERID_Is_Null = False AndAlso PF.userPassword_Is_Null = False AndAlso PF.CheckFunctionWizardHadRun(RegKey_Name, AP_Name, "") = True AndAlso PF.DisableSync = False Then
                        If Directory.Exists(PF.MySyncFolderState_MySyncFolderPath) = True Then
                            If PF.IsPrivateClient Then
                                Dim Running_SG_Url As String = PF.RegkeyServiceGatewayURL
                                If Running_SG_Url = "" Then
                                    Running_SG_Url = PF.GetPrivateClientSG_Url
                                End If
                                If Running_SG_Url = "" Then
                                    Running_SG_Url = PF.GetPrivateClientSG_Url
                                End If
                                ' Private clients test reachability of the gateway URL, falling
                                ' back to GetPrivateClientSG_Url. Public clients use the default
                                ' check. KillRunningAWSservice is called right before
                                ' RunBackupService in both cases.
                                If PF.IsConnectionToWWW(Running_SG_Url) Then
                                    PF.KillRunningAWSservice()
                                    PF.RunBackupService(True)
                                End If
                            Else
                                If PF.IsConnectionToWWW("") = True Then
                                    PF.KillRunningAWSservice()
                                    PF.RunBackupService(True)
                                End If
                            End If
                        Else
                            PF.debugLog2("Panel", "Folder not Exists MySyncFolderPath:" & PF.MySyncFolderState_MySyncFolderPath, LogLevel.PC_Panel_UI)
                            ' A missing sync folder is logged on every call, but its balloon shows
                            ' at most once per 60 minutes.
                            If Math.Abs(DateDiff(DateInterval.Minute, Now, Last_SyncFolder_Path_Not_Found_Time)) < 60 Then
                            Else
                                NotifyIcon_Panel.ShowBalloonTip(60000, GetShowBalloonTipTitle, PF.GetWording("msg_path_not_found", True), System.Windows.Forms.ToolTipIcon.Info)
                                Last_SyncFolder_Path_Not_Found_Time = Now
                            End If
                        End If
                    End If
                Catch ex As Exception
                    PF.debugLog2("Panel", "Timer_RunAWSServiceS err2:" & ex.Message, LogLevel.PC_Panel_UI)
                End Try
            End If
        End If
    End Sub


    ''' <summary>
    ''' Returns days left on the package when 30 or fewer, or the sentinel 100000 when no reminder
    ''' is due. Private clients, packages with no parseable expiry date, and calls within 24 hours
    ''' of the last reminder always get 100000.
    ''' </summary>
    Public Function CheckStatus_For_PackageExpire() As Integer
        CheckStatus_For_PackageExpire = 100000
        Try
            If PF.IsPrivateClient = True Then
                Exit Function
            End If
            ' Account info is refreshed before the days are computed, so a renewal made on the
            ' server is seen before a reminder is issued.
            If SAPI.Package_InfoHadGet = True AndAlso IsDate(SAPI.Package_expire) = True Then
                If DateDiff(DateInterval.Minute, lastBubble_After30DayExpire, Now) < (60 * 24) Then Exit Function
                If SAPI.IsConnected() = True Then
                    If PF.IsConnectionToWWW("") = True Then
                        SAPI.API_GetInfo()
                    End If
                End If
                Dim PackageExpireTime As Integer = 0
                Dim state4Remind As String = "30"
                ' DateDiff by Day from now to the expiry date. Example: an expiry 12 days ahead
                ' returns 12, and one 3 days past returns -3; both count as due.
                PackageExpireTime = DateDiff(DateInterval.Day, Now, CType(SAPI.Package_expire, Date))

                If PackageExpireTime > 0 Then
                    state4Remind = PackageExpireTime
                Else
                    state4Remind = "0"
                End If

                ' The 24-hour throttle is reset only when a reminder is returned, so checks above
                ' 30 days run again on every call.
                If PackageExpireTime <= 30 Then
                    CheckStatus_For_PackageExpire = PackageExpireTime
                    lastBubble_After30DayExpire = Now
                End If
            End If
        Catch ex As Exception
            PF.debugLog2("Panel", "CheckStatus_For_PackageExpire err : " & ex.Message, LogLevel.PC_Panel_UI)
        End Try
    End Function

    ''' <summary>
    ''' Returns the insufficient-space wording with every "%" removed when a public client's free
    ''' capacity is zero or less; otherwise it returns an empty string. Packages whose capacity
    ''' divided by 1024 reaches 1000 are skipped; for example, a capacity of 1,024,000 gives exactly
    ''' 1000.
    ''' </summary>
    Public Function CheckStatus_For_Package() As String
        CheckStatus_For_Package = ""
        If SAPI.IsConnected() = False Then Exit Function

        If SAPI.Package_InfoHadGet = False Then Exit Function

        If CInt(SAPI.Package_capacity) / 1024 >= 1000 Then Exit Function

        If SAPI.Package_freeCapacity <= 0 AndAlso PF.IsPrivateClient = False Then
            Dim state5Remind As String = ""
            state5Remind = PF.GetWording("systemtray_notification_insufficient_space", True).Replace("%", "")

            CheckStatus_For_Package = state5Remind
        End If

    End Function


    ''' <summary>
    ''' Builds a sign-in reminder naming the free space the user could activate. It returns an empty
    ''' string for private clients, when reminders are suppressed, or when a user ID or password is
    ''' stored. A cached answer is preferred over calling API_IsSelfactivatable.
    ''' </summary>
    Public Function LoginNote() As String
        LoginNote = ""
        Dim fn_return As String = ""

        If PF.IsPrivateClient = True Then Return ""
        If PF.DontDisplayReminder = True Then Return ""

        Try
            If PF.USERID_Is_Null = True AndAlso PF.userPassword_Is_Null = True Then
                Dim IsSelfactivatable_ As ServerAPI.IsSelfactivatable_Return = Nothing
                Dim IsSelfactivatable_s As String = PF.IsSelfactivatable_Return
                IsSelfactivatable_.ReturnState = ""
                IsSelfactivatable_.packagename = ""
                IsSelfactivatable_.capacity = 0
                IsSelfactivatable_.duration = 0
                Dim IsSelfactivatable_FromReg As Boolean = False
                ' The cached value decrypts to "state;packagename;capacity;duration". Each field
                ' is parsed in its own Try, so a short or malformed cache leaves the missing
                ' fields at their defaults instead of failing.
                If IsSelfactivatable_s.Length > 0 Then
                    IsSelfactivatable_s = PF.EcaremeAES_StringDecrypt(IsSelfactivatable_s, "")
                    Dim strArray() = IsSelfactivatable_s.Split(";")
                    For Si = 0 To 3
                        Try
                            If Si = 0 Then
                                IsSelfactivatable_.ReturnState = strArray(Si)
                            ElseIf Si = 1 Then
                                IsSelfactivatable_.packagename = strArray(Si)
                            ElseIf Si = 2 Then
                                IsSelfactivatable_.capacity = CLng(strArray(Si))
                            ElseIf Si = 3 Then
                                IsSelfactivatable_.duration = CLng(strArray(Si))
                            End If
                        Catch ex As Exception
                        End Try
                    Next
                    IsSelfactivatable_FromReg = True
                Else
                    IsSelfactivatable_ = SAPI.API_IsSelfactivatable()
                End If

                ' Only states "0" and "2" are cached, and only when they came from the API, so a
                ' cached answer is never rewritten. Other states stay uncached and are queried
                ' again on the next call.
                If IsSelfactivatable_.ReturnState = "0" Then
                    IsSelfactivatable_s = IsSelfactivatable_.ReturnState & ";" & IsSelfactivatable_.packagename & ";" & IsSelfactivatable_.capacity & ";" & IsSelfactivatable_.duration
                    If IsSelfactivatable_FromReg = False Then
                        PF.IsSelfactivatable_Return = PF.EcaremeAES_StringEncrypt(IsSelfactivatable_s, "")
                    End If
                    If IsNumeric(IsSelfactivatable_.capacity) = True Then
                        If IsSelfactivatable_.capacity > 0 Then
                            fn_return = PF.GetWording("asusdevice_webstorage_space_alert", True)
                            ' Capacities under 1024 display as "1". Larger ones are divided by
                            ' 1024 and rounded to one decimal: 5300 becomes 5.1757, then 51.757 ×
                            ' 10 rounds to 52, shown as 5.2.
                            If IsSelfactivatable_.capacity / (1024) < 1 Then
                                fn_return = fn_return.Replace("%value%", "1")
                            Else
                                Dim sizeGB As Double = 0
                                Try
                                    sizeGB = CDbl(IsSelfactivatable_.capacity)
                                    sizeGB = CInt(sizeGB / (1024) * 10)
                                    sizeGB = CDbl(sizeGB / 10)
                                Catch ex As Exception
                                End Try
                                fn_return = fn_return.Replace("%value%", sizeGB)
                            End If
                        Else
                            fn_return = ""
                        End If
                    Else
                        fn_return = ""
                    End If
                ElseIf IsSelfactivatable_.ReturnState = "2" Then
                    IsSelfactivatable_s = IsSelfactivatable_.ReturnState & ";" & IsSelfactivatable_.packagename & ";" & IsSelfactivatable_.capacity & ";" & IsSelfactivatable_.duration
                    If IsSelfactivatable_FromReg = False Then
                        PF.IsSelfactivatable_Return = PF.EcaremeAES_StringEncrypt(IsSelfactivatable_s, "")
                    End If
                    fn_return = ""
                Else
                    fn_return = ""
                End If
                If PF.DontDisplayReminder = False Then
                    LoginNote = fn_return
                End If
            End If
        Catch ex As Exception
            PF.debugLog2("Loader", "Timer_LoginNote_Tick error:" & ex.Message, LogLevel.PC_Panel_UI)
        End Try
    End Function

    ''' <summary>
    ''' Warns with the BackupPcOverLimit Tag when the backup-PC limit is already flagged. Otherwise
    ''' it asks CheckBackupPCStatus and warns only if this PC's backup status is on, the account is
    ''' over the limit, and the server has no PC with the same ID or name.
    ''' </summary>
    Public Sub BackupPCOverCount(ByRef NotifyIcon_Panel As System.Windows.Forms.NotifyIcon)
        'if Over BackuoPCLimit.
        Try
            If PF.Backup_BackupPcOverLimit = True Then
                Dim state5Remind As String = ""
                state5Remind = PF.GetWording("Form_BackupSetup_Fail_2_TransparentRichTextBox_Msg1", True).Replace("%value%", SAPI.Package_maxbackuppc)
                NotifyIcon_Panel.Tag = "BackupPcOverLimit"
                NotifyIcon_Panel.ShowBalloonTip(60000, GetShowBalloonTipTitle, state5Remind, System.Windows.Forms.ToolTipIcon.Warning)
            Else
                Dim ckStatus = CheckBackupPCStatus("MySyncFolderLoader BackupPCOverCount_Timer_Tick 1")
                If ckStatus.NowBackupPCStatus = True Then
                    If ckStatus.BackupPcOverLimite = True AndAlso ckStatus.HadSameIDOnServer = False AndAlso ckStatus.HadSameNameOnServer = False Then
                        Dim state5Remind As String = ""
                        state5Remind = PF.GetWording("Form_BackupSetup_Fail_2_TransparentRichTextBox_Msg1", True).Replace("%value%", SAPI.Package_maxbackuppc)
                        NotifyIcon_Panel.Tag = "BackupPcOverLimit"
                        NotifyIcon_Panel.ShowBalloonTip(60000, GetShowBalloonTipTitle, state5Remind, System.Windows.Forms.ToolTipIcon.Warning)
                    End If
                End If
            End If
        Catch ex As Exception
        End Try
    End Sub

    ''' <summary>
    ''' When CheckEula reports a newer EULA for the signed-in user, EulaForm is shown modally. Only
    ''' a Yes result stores the new version; any other result logs out and exits the application.
    ''' Nothing happens when no user is signed in.
    ''' </summary>
    Public Sub EulaCheck(ByRef NotifyIcon_Panel As System.Windows.Forms.NotifyIcon)
        Try
            If String.IsNullOrEmpty(SAPI.NowUserID) Then Exit Sub
            Dim fn_return As PublicFunction.CheckEulaReturn = PF.CheckEula(SAPI.NowUserID)
            If fn_return.HadNewEula = True Then
                Dim EulaF As New EulaForm
                If EulaF.ShowDialog() = Windows.Forms.DialogResult.Yes Then
                    PF.EulaVersion = fn_return.NewEulaVersion
                Else
                    LogOut()
                End If
            End If
        Catch ex As Exception
        End Try
    End Sub

    ''' <summary>
    ''' Runs the full logout teardown, then ends the message loop and the application. Each exit
    ''' call has its own Try so a failure in one does not skip the other.
    ''' </summary>
    Private Sub LogOut()
        LogOut_Action()
        Try
            Application.ExitThread()
        Catch ex As Exception
        End Try
        Try
            Application.Exit()
        Catch ex As Exception
        End Try
    End Sub

    ''' <summary>
    ''' Shared logout teardown: it marks the logout, calls KillRunningAWSservice, removes the
    ''' Explorer shortcuts, clears overlay icon data, runs LogOut_HandleAction and forgets the
    ''' gateway URL unless it is to be remembered. It also deletes the local mirror folder unless
    ''' settings keep it, sends a logout event and hides the tray icon.
    ''' </summary>
    Public Sub LogOut_Action()
        Logout_Flag = True
        PF.KillRunningAWSservice()
        Try
            PF.DeleteExplorerShortcut2()
        Catch ex As Exception
        End Try
        Try
            PF.DeleteExplorerShortcut()
        Catch ex As Exception
        End Try

        PF.OverlayIcon_ClearRegOverlayIconData_This()
        PF.OverlayIconClearAll = True
        PF.LogOut_HandleAction(True, True, True, True)
        ' A gateway URL the user typed is always cleared from the session. Its stored copy
        ' survives only when Get_SG_URL_Rem is set.
        If PF.GetPrivateClientSG_Url_InputByUser() = True Then
            If PF.Get_SG_URL_Rem = False Then
                PF.RegkeyServiceGatewayURL = ""
            End If
            PF.PrivateClientUserInputSG_Url = ""
        End If

        'Remove Mirror
        If PF.IsPrivateClient Then
            ' Private clients delete only the WorkID subfolder under "aws" on the system default
            ' disk, and only when neither the client setting nor the registry setting keeps the
            ' mirror. Public clients delete the whole "aws" folder unless the registry setting
            ' keeps it.
            If PF.GetPrivateClientLogoutNotClearMirror() = False AndAlso PF.GetRegLogoutNotClearMirror() = False Then
                Try
                    Directory.Delete(PF.GetSystemDefaultDisk() & "aws\" & PF.WorkID, True)
                Catch ex As Exception
                End Try
            End If
        Else
            If PF.GetRegLogoutNotClearMirror() = False Then
                Try
                    Directory.Delete(PF.GetSystemDefaultDisk() & "aws", True)
                Catch ex As Exception
                End Try
            End If
        End If
        If PF.Get_SG_URL_Rem = False Then
            PF.RegkeyServiceGatewayURL = ""
        End If
        SAPI.GA_SendEvent(ServerAPI.GA_EventAction.Logout, "")
        Try
            ' The tray icon is hidden through MySyncFolderLoader's own NotifyIcon_Panel, not a
            ' parameter, so this teardown works for callers that have no icon reference.
            MySyncFolderLoader.NotifyIcon_Panel.Visible = False
        Catch ex As Exception
        End Try
    End Sub

    ''' <summary>
    ''' Checks for a newer ransomware list for the current user and, when a download URL exists,
    ''' waits for the download to finish. On success it stores the version as VersionR in the
    ''' current user's registry, then calls KillRunningAWSservice and RunBackupService so the
    ''' service picks up the new list. Exceptions are logged and passed on to the caller.
    ''' </summary>
    Public Sub UpdateCheck_Ransomware(ByRef NotifyIcon_Panel As System.Windows.Forms.NotifyIcon)
        PF.debugLog2("Panel", "UpdateCheck_Ransomware Start!", LogLevel.PC_Panel_Info)
        Try
            updateChecker_Ransomware = New UpdateRansomwareClass(Application.StartupPath)
            updateChecker_Ransomware.Uid = SAPI.NowUserID

            Dim UpdateFn As UpdateRansomwareClass.CheckUpdate_Return = updateChecker_Ransomware.CheckUpdate()

            If UpdateFn.status = UpdateRansomwareClass.CheckUpdate_status.HadNewVersion Then
                PF.debugLog2("Panel", "UpdateCheck_Ransomware HadNewVersion!", LogLevel.PC_Panel_Info)
                If UpdateFn.UpdateDownloadUrl.Length > 0 Then
                    ' .Result blocks this call until the download task completes.
                    If UpdateRansomwareDownloadAsync(UpdateFn).Result = True Then
                        Dim mySubkey As Microsoft.Win32.RegistryKey = PF.OpenCurrentUserReg("SOFTWARE\ECAREME\OmniStore\YoStore", False)
                        mySubkey.SetValue("VersionR", UpdateFn.UpdateDownloadVersion)
                        mySubkey.Close()
                        PF.debugLog2("Panel", "UpdateCheck_Ransomware OK! restart sync service", LogLevel.PC_Panel_Info)
                        PF.KillRunningAWSservice()
                        PF.RunBackupService(True)
                    Else
                        PF.debugLog2("Panel", "UpdateCheck_Ransomware Fail!", LogLevel.PC_Panel_Info)
                    End If
                End If
            ElseIf UpdateFn.status = UpdateRansomwareClass.CheckUpdate_status.AlreadyLatestVersion Then
                PF.debugLog2("Panel", "UpdateCheck_Ransomware AlreadyLatestVersion!", LogLevel.PC_Panel_Info)
            End If
        Catch ex As Exception
            PF.debugLog2("Panel", "UpdateCheck_Ransomware fail:" & ex.Message, LogLevel.PC_Panel_Info)
            Throw ex
        End Try
        PF.debugLog2("Panel", "UpdateCheck_Ransomware End!", LogLevel.PC_Panel_Info)
    End Sub

    ''' <summary>
    ''' Downloads the ransomware list to RansomwareList.txt under the application-data folder for
    ''' ProductFullName and verifies it with CheckFileIsRightWithUpdateInfo. It then writes an
    ''' encrypted copy to CheckList.dat beside it. It returns True only when CheckList.dat has been
    ''' written; a failed download or check shows a message box or deletes the temp file and returns
    ''' False.
    ''' </summary>
    Private Async Function UpdateRansomwareDownloadAsync(updateR As UpdateRansomwareClass.CheckUpdate_Return) As Task(Of Boolean)
        Dim NeedUpdate As Boolean = True
        Dim RansomwareList_Temp_Path As String = ""
        Dim CheckList_Temp_Path As String = ""
        Dim StartUpPath As String
        Dim RansomwareList_TempErr As Exception = Nothing
        Dim DeleteRansomwareList_TempErr As Exception = Nothing
        Dim DownloadFileErr As Exception = Nothing

        Try
            StartUpPath = System.Environment.GetFolderPath(System.Environment.SpecialFolder.ApplicationData) & "\" & PF.ProductFullName & "\"
            RansomwareList_Temp_Path = StartUpPath & "RansomwareList.txt"
            CheckList_Temp_Path = StartUpPath & "CheckList.dat"
        Catch ex As Exception
            RansomwareList_TempErr = ex
            PF.debugLog2("Panel", "UpdateRansomwareDownload build download path Err:" & RansomwareList_TempErr.Message, LogLevel.PC_Panel_UI)
        End Try

        ' Removing any earlier temp file first means the existence check below reflects only this
        ' download.
        Try
            If File.Exists(RansomwareList_Temp_Path) = True Then
                File.Delete(RansomwareList_Temp_Path)
            End If
        Catch ex As Exception
            DeleteRansomwareList_TempErr = ex
            PF.debugLog2("Panel", "UpdateRansomwareDownload del RansomwareList_Temp_Path Err:" & DeleteRansomwareList_TempErr.Message, LogLevel.PC_Panel_UI)
        End Try

        'Update RansomwareList
        Try
            ' The HttpClient uses the proxy handler from GetHttpClientHandler_Proxy and a
            ' 10-second timeout, which covers the request up to the response headers because
            ' ResponseHeadersRead is used.
            Dim handler As HttpClientHandler = PF.GetHttpClientHandler_Proxy()
            Using client As New HttpClient(handler)
                Try
                    client.Timeout = New TimeSpan(0, 0, 10)
                    Using response As HttpResponseMessage = client.GetAsync(updateR.UpdateDownloadUrl, HttpCompletionOption.ResponseHeadersRead).Result
                        response.EnsureSuccessStatusCode()
                        Using responseStream As Stream = Await response.Content.ReadAsStreamAsync
                            Using localFile As New FileStream(RansomwareList_Temp_Path, FileMode.Create, FileAccess.Write, FileShare.None, 8192, True)
                                ' The copy is polled every 100 ms while DoEvents keeps the UI
                                ' responsive. A faulted or cancelled copy leaves the loop and may
                                ' leave a partial file behind.
                                Dim copyTask As Task = responseStream.CopyToAsync(localFile)
                                Do While copyTask.Status <> TaskStatus.RanToCompletion
                                    Thread.Sleep(100)
                                    Application.DoEvents()
                                    If copyTask.IsFaulted = True Or copyTask.IsCanceled = True Then
                                        Exit Do
                                    End If
                                Loop
                            End Using
                        End Using
                    End Using
                Catch ex As Exception
                    ' A download failure caught here leaves NeedUpdate True. The existence and
                    ' signature checks below reject a missing or partial file.
                    DownloadFileErr = ex
                    PF.debugLog2("UpdateRansomwareDownload DownloadFile Err: ", DownloadFileErr.Message, LogLevel.PC_Panel_UI)
                End Try
            End Using
        Catch ex As Exception
            RansomwareList_TempErr = ex
            NeedUpdate = False
            PF.debugLog2("Panel", "UpdateRansomwareDownload DownloadFile Err:" & RansomwareList_TempErr.Message, LogLevel.PC_Panel_UI)
        End Try
        Try
            If File.Exists(RansomwareList_Temp_Path) = False Then
                MsgBox(PF.GetWording("connection_failed__please_try_again_later", True), vbOKOnly, PF.ProductFullName)
                PF.debugLog("UpdateRansomwareDownload File download fail, file not exist!", LogLevel.PC_Panel_UI)
                NeedUpdate = False
            Else
                ' A file that fails the check is deleted and reported with a Ransomware_Update_Err
                ' event, so it never reaches CheckList.dat.
                If updateChecker_Ransomware.CheckFileIsRightWithUpdateInfo(RansomwareList_Temp_Path, updateR, True) = True Then
                    PF.debugLog("UpdateRansomwareDownload File download OK, file File Chck OK!", LogLevel.PC_Panel_Info)
                Else
                    PF.debugLog("UpdateRansomwareDownload File download sign Error, pass run!", LogLevel.PC_Panel_UI)
                    SAPI.GA_SendEvent(ServerAPI.GA_EventAction.Ransomware_Update_Err, "")
                    File.Delete(RansomwareList_Temp_Path)
                    PF.debugLog("UpdateRansomwareDownload File download sign Error, delete file!", LogLevel.PC_Panel_Info)
                    NeedUpdate = False
                End If
            End If
        Catch ex As Exception
            DeleteRansomwareList_TempErr = ex
            NeedUpdate = False
        End Try
        If NeedUpdate = False Then Return False
        Try
            Dim RansomwareListContent As String = ""
            Dim CheckListContent As String = ""
            ' The temp file reaches this point only if it exists and passed the signature check.
            ' Any earlier failure has already returned False.
            RansomwareListContent = File.ReadAllText(RansomwareList_Temp_Path)
            ' Empty content or an empty encryption result both leave CheckListContent empty, which
            ' makes the function return False without touching the existing CheckList.dat.
            If String.IsNullOrEmpty(RansomwareListContent) Then
                PF.debugLog("UpdateRansomwareDownload Read temp file Error !", LogLevel.PC_Panel_UI)
            Else
                CheckListContent = PF.EcaremeAES_StringEncrypt(RansomwareListContent, "")
            End If
            If String.IsNullOrEmpty(CheckListContent) Then
                NeedUpdate = False
                PF.debugLog("UpdateRansomwareDownload encode file Error !", LogLevel.PC_Panel_UI)
            Else
                If File.Exists(CheckList_Temp_Path) = True Then
                    File.Delete(CheckList_Temp_Path)
                End If
                ' The old CheckList.dat is deleted only once the new encrypted content is ready,
                ' so a failed read or encryption keeps the previous list.
                File.WriteAllText(CheckList_Temp_Path, CheckListContent)
                NeedUpdate = True
            End If
        Catch ex As Exception
            NeedUpdate = False
            PF.debugLog("UpdateRansomwareDownload encode and copy file Error, delete file!" & ex.Message, LogLevel.PC_Panel_Info)
        End Try

        Return NeedUpdate
    End Function

    ''' <summary>
    ''' Checks for a client update. Private clients check only when an update server URL is
    ''' configured; they get a balloon with the download URL in Tag for a new version, or an
    ''' "already latest" balloon. Public clients have the decision made from UpdateDownloadVersion,
    ''' with the CheckUpdate result ignored; a new version sets flag_HadNewVersion and
    ''' url_HadNewVersion and shows a popup dialog. Every exception is caught and logged by the
    ''' outer Catch.
    ''' </summary>
    Public Sub UpdateCheck(ByRef NotifyIcon_Panel As System.Windows.Forms.NotifyIcon)

        Try
            If PF.IsPrivateClient = True Then
                If PF.GetPrivateClientUpdateServerUrl = "" Then
                    Exit Sub
                End If
            End If
            If PF.IsPrivateClient = True Then
                Try
                    updateChecker = New UpdateClass(Application.StartupPath)
                    updateChecker.Uid = SAPI.NowUserID
                    updateChecker.rss_update_url = PF.GetPrivateClientUpdateServerUrl
                    PF.debugLog2("Panel", "Update Url:" & PF.GetPrivateClientUpdateServerUrl, LogLevel.PC_Panel_Info)
                    Dim UpdateFn As UpdateClass.CheckUpdate_Return = updateChecker.CheckUpdate()
                    If UpdateFn = UpdateClass.CheckUpdate_Return.HadNewVersion Then

                        Dim UpdateMSG As String = ""
                        UpdateMSG = PF.GetWording("Updater_msg", True) & vbNewLine & (PF.GetWording("Updater_msg_version", True)).Replace("%value%", updateChecker.UpdateDownloadVersion) & vbNewLine & vbNewLine & PF.GetWording("Updater_Sync_msg", True)
                        If updateChecker.UpdateDownloadUrl.Length > 0 Then
                            NotifyIcon_Panel.Tag = updateChecker.UpdateDownloadUrl
                        Else
                            ' When the update feed gives no download URL, Tag falls back to the
                            ' private client's update file URL.
                            NotifyIcon_Panel.Tag = PF.GetPrivateClientUpdateFileUrl
                        End If
                        NotifyIcon_Panel.ShowBalloonTip(60000, PF.GetWording("Updater_msg_title", True), UpdateMSG, System.Windows.Forms.ToolTipIcon.Info)
                    ElseIf UpdateFn = UpdateClass.CheckUpdate_Return.AlreadyLatestVersion Then
                        NotifyIcon_Panel.ShowBalloonTip(60000, PF.GetPrivateClientName, (PF.GetWording("msg_already_latest version", True)), System.Windows.Forms.ToolTipIcon.Info)
                    End If
                Catch ex As Exception
                    PF.debugLog2("Panel", "Update fail:" & ex.Message, LogLevel.PC_Panel_Info)
                    ' This rethrow lands in the outer Catch of this method, so callers never see
                    ' it; it only produces the outer log line.
                    Throw ex
                End Try
            Else
                updateChecker = New UpdateClass(Application.StartupPath)
                updateChecker.Uid = SAPI.NowUserID

                updateChecker.CheckUpdate()

                ' A non-empty UpdateDownloadVersion after CheckUpdate is taken as "a newer version
                ' exists". When no download URL is given, url_HadNewVersion falls back to a fixed
                ' downloads page.
                If updateChecker.UpdateDownloadVersion.Length > 0 Then
                    Dim UpdateMSG As String = ""
                    UpdateMSG = PF.GetWording("Updater_msg", True) & vbNewLine & (PF.GetWording("Updater_msg_version", True)).Replace("%value%", updateChecker.UpdateDownloadVersion) & vbNewLine & vbNewLine & PF.GetWording("Updater_Sync_msg", True)
                    flag_HadNewVersion = True
                    If updateChecker.UpdateDownloadUrl.Length > 0 Then
                        url_HadNewVersion = updateChecker.UpdateDownloadUrl
                    Else
                        url_HadNewVersion = "https://www.syncdrive.example/navigate/a/#/index/downloads"
                    End If
                    Try
                        ShowNewPopupDialog(PF.GetWording("Updater_msg_title", True), UpdateMSG, "NotUpdateCheck", 60, "isupdate", True)
                    Catch ex As Exception
                        Throw ex
                    End Try

                Else
                    ' When no newer version is found, the public client shows an "already latest"
                    ' balloon under a fixed title.
                    NotifyIcon_Panel.ShowBalloonTip(60000, "BRIVERIA WebStorage", (PF.GetWording("msg_already_latest version", True)), System.Windows.Forms.ToolTipIcon.Info)
                End If
            End If
        Catch ex As Exception
            PF.debugLog2("Panel", "Timer_UpdateCheck_Tick Err:" & ex.Message, LogLevel.PC_Panel_UI)
        End Try
    End Sub

End Module
End Namespace
