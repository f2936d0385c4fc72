' Keeps an invisible form alive to host the tray icon and drive the program's background work. On
' first show it gets the server API, signs the user in by dialog or silently, may run the
' first-run wizard, then starts seven timers whose handlers call routines with the shared icon.
' Most handlers stop their own timer and restart it when done, so a slow call or modal dialog
' never overlaps the next tick. A balloon click is routed by the icon's Tag, which is set just
' before each balloon is shown.
Imports System.Windows.Forms

Namespace EvbeRen
''' <summary>
''' The hidden tray form that MainClass.Main shows. It owns the tray icon, signs in (LoginForm
''' when no credentials are stored, else SilentLogin), and runs TimerActionModule's routines on
''' their timers until exitFlag turns False.
''' </summary>
Public Class MySyncFolderLoader
    Inherits Form

    ''' <summary>Shared, so TimerActionModule's MySyncFolderLoader.NotifyIcon_Panel is the icon Main's loader shows.</summary>
    Public Shared NotifyIcon_Panel As NotifyIcon
    Private WithEvents Menu_Setting As New ToolStripMenuItem("Settings")
    Private WithEvents Menu_Exit As New ToolStripMenuItem("Exit")
    ''' <summary>
    ''' Intervals are in milliseconds: 1000 is one second, 10000 ten seconds, 60000 one minute.
    ''' </summary>
    Private WithEvents Timer_UserPasswordCheck As New Timer With {.Interval = 1000}
    Private WithEvents Timer_SystemTray As New Timer With {.Interval = 1000}
    Private WithEvents Timer_Balloon As New Timer With {.Interval = 60000}
    Private WithEvents Timer_RunAWSServiceS As New Timer With {.Interval = 10000}
    Private WithEvents Timer_LoginNote As New Timer With {.Interval = 60000}
    Private WithEvents BackupPCOverCount_Timer As New Timer With {.Interval = 60000}
    ''' <summary>First check a minute after start, then once a day.</summary>
    Private WithEvents Timer_UpdateCheck As New Timer With {.Interval = 60000}
    ''' <summary>
    ''' Set only by the silent sign-in in the Shown handler, and read by the MFA login step and the
    ''' OTP balloon click.
    ''' </summary>
    Private LastRTR As RequestToken_Return
    ''' <summary>
    ''' Kept so that only one settings window is open at a time. ShowSetting makes a new one only
    ''' after this one is disposed.
    ''' </summary>
    Private SettingForm As AWSNPSetting

    Public Sub New()
        ' A borderless, 1x1, fully transparent form kept out of the taskbar shows nothing when it
        ' opens, and Shown hides it at once.
        ShowInTaskbar = False
        FormBorderStyle = FormBorderStyle.None
        Size = New Drawing.Size(1, 1)
        Opacity = 0
        NotifyIcon_Panel = New NotifyIcon With {.ContextMenuStrip = New ContextMenuStrip, .Icon = Drawing.SystemIcons.Application}
        NotifyIcon_Panel.ContextMenuStrip.Items.AddRange({Menu_Setting, Menu_Exit})
        AddHandler NotifyIcon_Panel.BalloonTipClicked, AddressOf NotifyIcon_Panel_BalloonTipClicked
        ' Double-clicking the icon opens settings on the General tab, the same as the Settings
        ' menu item.
        AddHandler NotifyIcon_Panel.DoubleClick, AddressOf Menu_Setting_Click
    End Sub

    Private Sub MySyncFolderLoader_Shown(sender As Object, e As EventArgs) Handles Me.Shown
        Hide()
        ' Set before any sign-in, because ShowWizard checks SAPI.IsConnected.
        SAPI = ServerAPI.GetServerAPI(PF, False, "")
        NotifyIcon_Panel.Visible = True
        SystemTaryUI_2(NotifyIcon_Panel)
        If PF.USERID_Is_Null OrElse PF.userPassword_Is_Null Then
            ' Cancelling the first login ends the program before any timer has started, so none of
            ' the periodic routines ever runs.
            If Not ShowLogin(LoginForm.LoginStepType.None) Then
                ExitApp()
                Return
            End If
        Else
            LastRTR = SilentLogin(NotifyIcon_Panel)
        End If
        ShowWizard()
        SystemTaryUI_2(NotifyIcon_Panel)
        ' The timers start only after sign-in and the wizard have finished.
        For Each t In {Timer_UserPasswordCheck, Timer_SystemTray, Timer_Balloon, Timer_RunAWSServiceS, Timer_LoginNote, BackupPCOverCount_Timer, Timer_UpdateCheck}
            t.Start()
        Next
    End Sub

    ''' <summary>Shows LoginForm modally at a step; True when the user signed in.</summary>
    Private Function ShowLogin(ByVal inStep As LoginForm.LoginStepType) As Boolean
        ' Using disposes the dialog after it closes. Only DialogResult.OK counts as a successful
        ' sign-in.
        Using lf As New LoginForm
            lf.OpenShowStepType = inStep
            ' Only the MFA step is handed the stored token result.
            If inStep = LoginForm.LoginStepType.MFA Then lf.SET_RTR(LastRTR)
            ShowLogin = (lf.ShowDialog() = DialogResult.OK)
        End Using
        SystemTaryUI_2(NotifyIcon_Panel)
    End Function

    ''' <summary>
    ''' The first-run wizard for a signed-in user who has not finished it (or, after it, only its
    ''' ransomware page); finished, both are marked run. RunAWSServiceS starts the engine only then.
    ''' A refused silent sign-in leaves no one signed in, so no wizard.
    ''' </summary>
    Private Sub ShowWizard()
        ' Returns early when no user is set, the server is not connected, or both wizard flags are
        ' set. If only one flag is set, the wizard still shows.
        If PF.USERID_Is_Null OrElse Not SAPI.IsConnected() OrElse (PF.CheckFunctionWizardHadRun(RegKey_Name, AP_Name, "") AndAlso PF.CheckFunctionWizardHadRun(RegKey_Name, "ransomware_detection", "")) Then Return
        Using w As New WizardForm
            ' Cancelling leaves both flags unset, so the wizard is offered again after a later
            ' sign-in from settings.
            If w.ShowDialog() <> DialogResult.OK Then Return
        End Using
        PF.SetFunctionWizardHadRun(RegKey_Name, AP_Name, "", True)
        PF.SetFunctionWizardHadRun(RegKey_Name, "ransomware_detection", "", True)
    End Sub

    Private Sub ExitApp()
        NotifyIcon_Panel.Visible = False
        ' Only the icon is hidden and the flag cleared. The form is not closed here.
        exitFlag = False
    End Sub

    Private Sub Timer_UserPasswordCheck_Tick(sender As Object, e As EventArgs) Handles Timer_UserPasswordCheck.Tick
        ' Stopped while the check and any login dialog run, so later ticks cannot stack more
        ' dialogs.
        Timer_UserPasswordCheck.Stop()
        If UserPasswordCheck() Then ShowLogin(LoginForm.LoginStepType.None)
        Timer_UserPasswordCheck.Start()
    End Sub

    Private Sub Timer_SystemTray_Tick(sender As Object, e As EventArgs) Handles Timer_SystemTray.Tick
        SystemTaryUI_2(NotifyIcon_Panel)
    End Sub

    ''' <summary>Each balloon stays 60 seconds, so the checks that may show one run once a minute, one balloon a tick.</summary>
    Private Sub Timer_Balloon_Tick(sender As Object, e As EventArgs) Handles Timer_Balloon.Tick
        Timer_Balloon.Stop()
        Try
            ' When SystemTaryUI returns True, every other check is skipped for this tick.
            If Not SystemTaryUI(NotifyIcon_Panel) Then
                Status1300Check(NotifyIcon_Panel)
                EulaCheck(NotifyIcon_Panel)
                If Update_AclFolder_Right(False) Then PF.KillRunningAWSservice()
                Shows_Selective_sync_reminder(NotifyIcon_Panel)
                ProjectSpace_NotEnough_Popup(NotifyIcon_Panel)
                Dim spaceMsg As String = CheckStatus_For_Package()
                Dim leftDays As Integer = CheckStatus_For_PackageExpire()
                ' The space message takes priority over the expiry notice. Its empty Tag makes a
                ' click on it do nothing.
                If spaceMsg <> "" Then
                    NotifyIcon_Panel.Tag = ""
                    NotifyIcon_Panel.ShowBalloonTip(60000, GetShowBalloonTipTitle, spaceMsg, ToolTipIcon.Warning)
                ElseIf leftDays <= 30 Then
                    NotifyIcon_Panel.Tag = "https://store.example/personal/?vc=c103"
                    ' For leftDays = 7, every "15" in the wording becomes "7". Any "%" is removed
                    ' before the balloon is shown.
                    Dim buf As String = If(leftDays > 0, PF.GetWording("systemtray_bubble_expire_15", True).Replace("15", leftDays), PF.GetWording("systemtray_notification_expired", True))
                    NotifyIcon_Panel.ShowBalloonTip(60000, GetShowBalloonTipTitle, buf.Replace("%", ""), ToolTipIcon.Info)
                End If
            End If
        Catch ex As Exception
            PF.debugLog2("Loader", "Timer_Balloon_Tick error:" & ex.Message, PublicFunction.LogLevel.PC_Panel_UI)
        End Try
        Timer_Balloon.Start()
    End Sub

    Private Sub Timer_RunAWSServiceS_Tick(sender As Object, e As EventArgs) Handles Timer_RunAWSServiceS.Tick
        Timer_RunAWSServiceS.Stop()
        RunAWSServiceS(NotifyIcon_Panel)
        Timer_RunAWSServiceS.Start()
    End Sub

    Private Sub Timer_LoginNote_Tick(sender As Object, e As EventArgs) Handles Timer_LoginNote.Tick
        Timer_LoginNote.Stop()
        Dim note As String = LoginNote()
        ' Once a note is shown the timer stays stopped, so at most one login note ever appears.
        If note <> "" Then
            NotifyIcon_Panel.Tag = ""
            NotifyIcon_Panel.ShowBalloonTip(60000, GetShowBalloonTipTitle, note, ToolTipIcon.Info)
        Else
            Timer_LoginNote.Start()
        End If
    End Sub

    Private Sub BackupPCOverCount_Timer_Tick(sender As Object, e As EventArgs) Handles BackupPCOverCount_Timer.Tick
        BackupPCOverCount_Timer.Stop()
        BackupPCOverCount(NotifyIcon_Panel)
        BackupPCOverCount_Timer.Start()
    End Sub

    Private Sub Timer_UpdateCheck_Tick(sender As Object, e As EventArgs) Handles Timer_UpdateCheck.Tick
        Timer_UpdateCheck.Stop()
        ' The interval changes before the restart, so only the first check comes after one minute.
        ' After that it runs every 24*3600*1000 = 86,400,000 ms, which is one day.
        Timer_UpdateCheck.Interval = 24 * 3600 * 1000
        Try
            UpdateCheck(NotifyIcon_Panel)
            UpdateCheck_Ransomware(NotifyIcon_Panel)
        Catch ex As Exception
            PF.debugLog2("Loader", "Timer_UpdateCheck_Tick error:" & ex.Message, PublicFunction.LogLevel.PC_Panel_UI)
        End Try
        Timer_UpdateCheck.Start()
    End Sub

    ''' <summary>Routes a balloon click by the Tag TimerActionModule set with it.</summary>
    Private Sub NotifyIcon_Panel_BalloonTipClicked(sender As Object, e As EventArgs)
        ' Appending "" turns a Nothing Tag into an empty string. That falls to Case Else, and a
        ' click on such a balloon does nothing.
        Dim tag As String = NotifyIcon_Panel.Tag & ""
        Select Case tag
            Case "OTP"
                ' An empty validateid selects the OTP step, and any other value selects MFA.
                ShowLogin(If(String.IsNullOrEmpty(LastRTR.validateid), LoginForm.LoginStepType.OTP, LoginForm.LoginStepType.MFA))
            Case "agree_to_use284"
                ShowLogin(LoginForm.LoginStepType.ConsentTerms)
            Case "agree_to_use285"
                ShowLogin(LoginForm.LoginStepType.PrivacyPolicy)
            Case "NeedResetPassword"
                ShowLogin(LoginForm.LoginStepType.None)
            Case "SelectiveSync"
                ShowSetting(AWSNPSetting.ShowTabKind.Sync)
            Case "BackupPcOverLimit"
                ShowRemoveBackupPCForm()
            Case Else
                ' Tags beginning with "http", such as the renewal page set with the expiry
                ' balloon, are opened with OpenUrl.
                If tag.StartsWith("http") Then OpenUrl(tag)
        End Select
    End Sub

    Private Sub ShowSetting(ByVal inTab As AWSNPSetting.ShowTabKind)
        ' An open window is only brought forward and keeps its current tab, so inTab applies only
        ' to a newly created window.
        If SettingForm IsNot Nothing AndAlso Not SettingForm.IsDisposed Then
            SettingForm.Activate()
            Return
        End If
        SettingForm = New AWSNPSetting With {.ShowTabInFirstRun = inTab}
        ' Each new window gets the logout handler, because the previous window's handler went away
        ' with it.
        AddHandler SettingForm.Event_LogOut, AddressOf Setting_LogOut
        SettingForm.Show()
    End Sub

    ''' <summary>After logout from the settings window the user signs in again, or the program ends.</summary>
    Private Sub Setting_LogOut()
        If ShowLogin(LoginForm.LoginStepType.None) Then
            ' The settings window's logout ended MainClass.Main's loop; signed in again, it goes on.
            exitFlag = True
            NotifyIcon_Panel.Visible = True
            ShowWizard()
        Else
            ' Declining to sign in again after logout ends the program.
            ExitApp()
        End If
    End Sub

    Private Sub Menu_Setting_Click(sender As Object, e As EventArgs) Handles Menu_Setting.Click
        ShowSetting(AWSNPSetting.ShowTabKind.General)
    End Sub

    Private Sub Menu_Exit_Click(sender As Object, e As EventArgs) Handles Menu_Exit.Click
        ExitApp()
    End Sub
End Class
End Namespace
