' Builds the settings window's text from the wording table and fills the General tab from stored
' settings, with extra rules for private clients and for package expiry. LoadFormWording sets
' every caption, and it also fills the speed-limit list whose item order
' Change_ComboBox_SpeedLimit_Value depends on. LoadTabGeneral then runs account, language,
' network, auto-run and ransomware loading, each step guarded, while the loadingSetting flag is
' raised. Mouse handlers let the window be dragged by storing the click offset in m_o. On closing,
' the status timer is stopped and released, and once the form has closed it is disposed.
Imports System.Runtime.InteropServices
Imports System.ServiceProcess
Imports ACVsWin
Imports weldeBex
Imports weldeBex.PublicFunction
Imports LidorSystems.IntegralUI
Imports LidorSystems.IntegralUI.Containers.TabControl
Imports LidorSystems.IntegralUI.Lists
Imports LidorSystems.IntegralUI.Lists.ListView
Imports System.Net
Imports Microsoft.Win32
Imports LidorSystems.IntegralUI.Panels

Namespace EvbeRen
Partial Public Class AWSNPSetting
    Inherits Form

    ''' <summary>
    ''' Sets every visible caption from PF.GetWording, so it must run before any code that reads
    ''' item positions, above all the speed list that Change_ComboBox_SpeedLimit_Value selects by
    ''' index.
    ''' </summary>
    Private Sub LoadFormWording()

        Me.Text = PF.ProductUIFullName
        ' The tab captions are set inside their own Try, so a failed cast on one tab page does not
        ' stop the rest of the captions from loading.
        Try

            ' Each tab caption is given two leading spaces before the translated text.
            CType(TabPage_General, LidorSystems.IntegralUI.PageBase).Text = "  " & PF.GetWording("webstorage_info", True)

            CType(TabPage_Status, LidorSystems.IntegralUI.PageBase).Text = "  " & PF.GetWording("TabPage_StatusSetting", True)

            CType(TabPage_Sync, LidorSystems.IntegralUI.PageBase).Text = "  " & PF.GetWording("Form_AdvSetting_ComboBox_ActionLog_V1", True)
            CType(TabPage_Backup, LidorSystems.IntegralUI.PageBase).Text = "  " & PF.GetWording("webstorage_backup", True)
            CType(TabPage_Collaboration, LidorSystems.IntegralUI.PageBase).Text = "  " & PF.GetWording("setting_share", True)
            CType(TabPage_Team, LidorSystems.IntegralUI.PageBase).Text = "  " & PF.GetWording("team", True)
            CType(TabPage_Business, LidorSystems.IntegralUI.PageBase).Text = "  " & PF.GetWording("function_projectspace", True)
        Catch ex As System.Exception
        End Try

        'TabPage_General 通用設定

        GroupBox_Language.Text = PF.GetWording("language", True) '語言設定
        GroupBox_Setting.Text = PF.GetWording("panel_setup", True) 'PC設定
        CheckBox_AutoRun.Text = PF.GetWording("panel_auto_startup", True) '自動執行


        GroupBox_VirusWarning.Text = PF.GetWording("ransomware_detection", True)
        CheckBox_ManyFileDel.Text = PF.GetWording("delete_files_alert", True)
        Label_ManyFileDel_Files.Text = PF.GetWording("alert_file_number", True)
        Label_ManyFileDel_Secs.Text = PF.GetWording("alert_second", True)

        CheckBox_FileExtChange.Text = PF.GetWording("alert_modify_files", True)
        Button_modify_files_check.Text = PF.GetWording("btm_modify_files_check", True)
        Label_FileExtChange.Text = PF.GetWording("alert_modify_files_message", True)

        ' The link covers only the right-hand wording. For example, a 10-character leftPart (with
        ' its trailing space) and a 7-character rightPart give a link starting at 10 with length
        ' 7.
        Dim leftPart As String = PF.GetWording("promote_ransomware", True) & " "
        Dim rightPart As String = PF.GetWording("introurl_ransomware", True)
        ' Existing links are cleared before the text changes, so a second load does not leave old
        ' link ranges behind.
        Me.LinkLabel_VirusWarning.Links.Clear()
        Me.LinkLabel_VirusWarning.Text = leftPart & rightPart
        Me.LinkLabel_VirusWarning.Links.Add(leftPart.Length, rightPart.Length)

        GroupBox_UploadSpeed.Text = PF.GetWording("Form_AdvSetting_TabPage_NetSpeed", True) '傳輸速度
        Label_SpeedLimit.Text = PF.GetWording("panel_bandwidth_usage", True) '頻寬使用
        ' The order of the items matters: index 0 is unlimited, and indexes 1 to 8 are 1500 down
        ' to 10, which is the index table used by Change_ComboBox_SpeedLimit_Value.
        ComboBox_SpeedLimit.Items.Clear()
        ComboBox_SpeedLimit.Items.Add(PF.GetWording("setting_speedunlimited", True)) '無限制

        ComboBox_SpeedLimit.Items.Add("1500") '1500KB/各種設定
        ComboBox_SpeedLimit.Items.Add("1000")
        ComboBox_SpeedLimit.Items.Add("500")
        ComboBox_SpeedLimit.Items.Add("300")
        ComboBox_SpeedLimit.Items.Add("100")
        ComboBox_SpeedLimit.Items.Add("50")
        ComboBox_SpeedLimit.Items.Add("30")
        ComboBox_SpeedLimit.Items.Add("10")

        '-Local
        GroupBox_SetMySyncFolderPath.Text = PF.GetWording("mysyncfolder_location", True) '設定存取路徑
        Button_ChangeMySyncFolder.Text = PF.GetWording("change_settings", True) '變更設定

        'Proxy
        GroupBox_SetupProxy.Text = PF.GetWording("panel_set_proxy", True) '設定代理伺服器
        RadioButton_AutoProxy.Text = PF.GetWording("auto_proxy", True) '自動代理設定 (以系統資訊為主)
        RadioButton_Proxy.Text = PF.GetWording("panel_internal_proxy_on", True) '使用外部 Proxy 設定
        RadioButton_ProxyDisable.Text = PF.GetWording("panel_internal_proxy_off", True) '不使用 Proxy

        Label_ProxyUrl.Text = PF.GetWording("panel_internal_http_proxy", True) 'Internel HTTP Proxy Url :
        Label_ProxyPort.Text = PF.GetWording("panel_internal_proxy_port", True) 'Internel Port :
        Label_ProxyUID.Text = PF.GetWording("Proxies_username", True) 'Proxy login name :
        Label_ProxyPWD.Text = PF.GetWording("Form_register_password", True) '密碼

        'TabPage_Status
        '狀態
        GroupBox_General_SyncSetting.Text = PF.GetWording("notice", True)
        CheckBox_AutoSync.Text = PF.GetWording("MySync_AutoSync", True)
        CheckBox_ShowPop.Text = PF.GetWording("MySync_ShowPopup", True)
        CheckBox_ShowOverlayIcon.Text = PF.GetWording("lb_ShowOverlayIcon", True)

        GroupBox_AdvSyncSetting.Text = PF.GetWording("selective_sync", True)
        Label_AdvSyncSetting.Text = PF.GetWording("selective_sync_description", True)

        Button_SelectiveSync.Text = PF.GetWording("selective_sync_setting_btn", True)

        'TabPage_Infomation
        GroupBox_AccountName.Text = PF.GetWording("TabPage_AccountInfo", True)
        Button_Logout.Text = PF.GetWording("Btn_unlink_from_computer", True)
        Button_Chang_Pwd.Text = PF.GetWording("Button_ChangePassword", True)

        GroupBox_BackupInfo.Text = PF.GetWording("backup_info", True)
        LinkLabel_RestoreSetting.Text = PF.GetWording("Boot_to_new_backup_Msg1", True)
        Button_BackupPC.Text = PF.GetWording("selective_sync_setting_btn", True)
        Label_MaxBackupPC.Text = PF.GetWording("maximum_backup_device", True)


        Label_UsedSpace.Text = PF.GetWording("panel_used_space", True) '已使用容量
        Label_TotalSpace.Text = PF.GetWording("total_sizes_", True) '全部容量
        Label_ExpireDate.Text = PF.GetWording("panel_expiration_data", True) '到期日

        Label_PCName.Text = PF.GetWording("TabPage_AccountInfo_computername", True)
        Label_Version.Text = PF.GetWording("TabPage_AccountInfo_version", True)

        CType(ListView_LastSyncFile.Columns.Item(0), ListBaseColumn).HeaderText = PF.GetWording("status_feature", True) '狀態
        CType(ListView_LastSyncFile.Columns.Item(1), ListBaseColumn).HeaderText = PF.GetWording("systemtray_recent_changes", True) '最近檔案異動
        CType(ListView_LastSyncFile.Columns.Item(2), ListBaseColumn).HeaderText = PF.GetWording("MySync_LastSyncFile_Col2", True) '   檔案路徑
        CType(ListView_LastSyncFile.Columns.Item(3), ListBaseColumn).HeaderText = PF.GetWording("MySync_LastSyncFile_Col3", True) '   同步時間

        ' The two status labels start empty here and are filled in elsewhere.
        Label_BackupStatus.Text = "" '備份狀態
        Label_SyncStauts.Text = "" '同步狀態


        'change language
        Button_ChangeLanguage.Text = PF.GetWording("change_settings", True)


        ' The update-check link is hidden only for a private client that has no update server URL.
        ' In every other case it becomes a single link that spans its whole text.
        If PF.IsPrivateClient AndAlso PF.GetPrivateClientUpdateServerUrl = "" Then
            LinkLabel_ChackUpdate.Visible = False
        Else
            LinkLabel_ChackUpdate.Links.Clear()
            LinkLabel_ChackUpdate.Text = PF.GetWording("present_version_update_check", True)
            LinkLabel_ChackUpdate.Links.Add(0, LinkLabel_ChackUpdate.Text.Length)
        End If

        Button_ConnectionTest.Text = PF.GetWording("connection_test", True)


        LinkLabel_MoreInfo.Links.Clear()
        ' As with the ransomware link, only the text after the space is clickable, starting at
        ' moreStr.Length.
        Dim moreStr As String = PF.GetWording("asuscloud_next_expiration_date", True) & " "
        Dim MoreStr2 As String = PF.GetWording("btn_more_information", True) '更多資訊
        LinkLabel_MoreInfo.Text = moreStr & MoreStr2
        LinkLabel_MoreInfo.Links.Add(moreStr.Length, MoreStr2.Length)

        ' Both Buy Now controls start hidden. Each branch below then decides whether to show them.
        LinkLabel_BuyNow.Visible = False
        PictureBox_BuyNow.Visible = False
        If PF.IsPrivateClient Then
            LinkLabel_BuyNow.Links.Clear()
            LinkLabel_BuyNow.Text = PF.GetWording("Button_BuyNow", True)
            LinkLabel_BuyNow.Links.Add(0, LinkLabel_BuyNow.Text.Length)
            ' For a private client, the Buy Now link and its picture are shown only when the
            ' private-client setting allows it. The expiry date, the more-info link and the proxy
            ' help link are always hidden.
            LinkLabel_BuyNow.Visible = PF.GetPrivateClientShowBuyNow()
            PictureBox_BuyNow.Visible = LinkLabel_BuyNow.Visible

            Label_ExpireDate.Visible = False
            LinkLabel_MoreInfo.Visible = False
            LinkLabel_ProxyHelp.Visible = False

            ' The change-password button is shown only when forgot-password is enabled, the change
            ' URL is not empty, downloading that URL returns some text, and the package source
            ' type is "db" (compared case-insensitively). This block never hides the button, so
            ' otherwise the button keeps the visibility it already had.
            If PF.GetPrivateClientForgotPwdEnable(SAPI.ServiceGatewayURL) Then
                Dim Url As String = SAPI.GetPrivateWebUrl_PwdChange("", SAPI.NowUserID)
                If Url.Length > 0 Then
                    Dim UrlOK As String = ""
                    Try
                        ' Any download failure leaves UrlOK empty, and an empty UrlOK is treated
                        ' the same as an empty page.
                        UrlOK = (New System.Net.WebClient).DownloadString(Url)
                    Catch ex As Exception
                    End Try
                    If UrlOK.Length > 0 Then
                        If SAPI.Package_sourcetype.ToLower = "db" Then
                            Button_Chang_Pwd.Visible = True
                        End If
                    End If
                End If
            End If
        Else

            If SAPI.Package_InfoHadGet Then
                ' Counts whole days from now until the package expiry date. A negative value means
                ' the package has already expired.
                Dim LeftDays As Integer = DateDiff(DateInterval.Day, Date.Now, CDate(SAPI.Package_expire))
                ' From 2 to 15 days left, a renewal notice is shown. With exactly 0 or 1 day left,
                ' or with 30 or more days past expiry, the link stays hidden. Days -1 to -29 show
                ' the expired notice.
                If LeftDays <= 15 And LeftDays > 1 Then
                    Dim url As String = "https://store.example/personal/?vc=c103"
                    LinkLabel_BuyNow.LinkColor = Color.Blue
                    LinkLabel_BuyNow.ActiveLinkColor = Color.Blue
                    LinkLabel_BuyNow.VisitedLinkColor = Color.Blue
                    LinkLabel_BuyNow.Links.Clear()
                    Dim buf As String = PF.GetWording("systemtray_bubble_expire_15", True)
                    ' Every "15" in the wording is replaced by the real day count, and "%" signs
                    ' are removed. For example, with 10 days left, "expires in 15 days" becomes
                    ' "expires in 10 days".
                    buf = buf.Replace("15", LeftDays)
                    buf = buf.Replace("%", "")
                    LinkLabel_BuyNow.Text = buf
                    ' The store URL is stored as the link data over the whole text, so a click
                    ' handler can read it from the link.
                    LinkLabel_BuyNow.Links.Add(0, LinkLabel_BuyNow.Text.Length, url)
                    LinkLabel_BuyNow.Visible = True
                    PictureBox_BuyNow.Visible = True
                ElseIf LeftDays < 0 AndAlso LeftDays > -30 Then
                    Dim url As String = "https://store.example/personal/?vc=c103"
                    LinkLabel_BuyNow.LinkColor = Color.Blue
                    LinkLabel_BuyNow.ActiveLinkColor = Color.Blue
                    LinkLabel_BuyNow.VisitedLinkColor = Color.Blue
                    LinkLabel_BuyNow.Links.Clear()
                    Dim buf As String = PF.GetWording("systemtray_notification_expired", True)
                    buf = buf.Replace("%", "")
                    LinkLabel_BuyNow.Text = buf
                    LinkLabel_BuyNow.Links.Add(0, LinkLabel_BuyNow.Text.Length, url)
                    LinkLabel_BuyNow.Visible = True
                    PictureBox_BuyNow.Visible = True
                Else
                    LinkLabel_BuyNow.Visible = False
                    PictureBox_BuyNow.Visible = False
                End If
            Else
                LinkLabel_BuyNow.Visible = False
                PictureBox_BuyNow.Visible = False
            End If
        End If

        LinkLabel_GetLog.Text = PF.GetWording("TabPage_AccountInfo_getlog", True)

        'BackupRule
        GroupBox_Rules.Text = PF.GetWording("Form_BackupSetup_Entry_Label_Title", True)
        CType(ListView_Rules.Columns.Item(0), ListBaseColumn).HeaderText = PF.GetWording("list_backup_path", True)
        CType(ListView_Rules.Columns.Item(1), ListBaseColumn).HeaderText = PF.GetWording("tab_backup_status", True)
        Button_BackupRuleSetting.Text = PF.GetWording("btn_backup_data_settings", True)

        'Backup Setting.
        GroupBox_BackupNote.Text = PF.GetWording("notice", True)
        CheckBox_ShowPop_BackupFinish.Text = PF.GetWording("lb_ShowPop_BackupFinish", True)
        CheckBox_ShowPop_Schedule.Text = PF.GetWording("lb_ShowPop_Schedule", True)
        CheckBox_ShowPop_NotBackup.Text = PF.GetWording("backup_day_alert", True)

        GroupBox_BackupSchedule.Text = PF.GetWording("TabPage_Schedule", True)
        RadioButton_ContinousBackup.Text = PF.GetWording("RadioButton_ContinousBackup", True)
        RadioButton_ScheduleBackup.Text = PF.GetWording("backup_schedule", True)
        Button_ScheduleBackup.Text = PF.GetWording("btn_backup_schedule", True)

        'Exclude file type.
        GroupBox_ExcludeFileType.Text = PF.GetWording("exclude_backup", True)
        Label_FileType.Text = PF.GetWording("lb_EnterFileType", True)
        Label_EnterFileType.Text = PF.GetWording("already_exclude_backup", True)
        Button_FileType_Add.Text = PF.GetWording("Button_Add", True)
        Button_FileType_Delete.Text = PF.GetWording("delete", True)

        GroupBox_SetPath_Collaboration.Text = PF.GetWording("collaboration_folder_path", True)
        GroupBox_Sel_Collaboration.Text = PF.GetWording("selective_sync", True)
        Label_Sel_Collaboration.Text = PF.GetWording("selective_sync_description_collaboration", True)

        ' The collaboration button reads as a settings button once at least one selective rule
        ' exists. Otherwise it offers activation.
        If PF.Collaboration_SelectiveCollaboration_GetRule.Count > 0 Then
            Button_Sel_Collaboration.Text = PF.GetWording("selective_sync_setting_btn", True)
        Else
            Button_Sel_Collaboration.Text = PF.GetWording("Activate", True)
        End If

        Button_Change_Collaboration.Text = PF.GetWording("change_settings", True)


        'Team Folder UI
        GroupBox_SetPath_TeamFolder.Text = PF.GetWording("team_folder_path", True)
        GroupBox_Sel_TeamFolder.Text = PF.GetWording("selective_sync", True)
        Label_Sel_TeamFolder.Text = PF.GetWording("selective_sync_description_teamfolder", True)

        ' The team-folder button text depends only on whether team folders are enabled.
        If PF.TeamFolder_TeamFolderEnabled Then
            Button_Sel_TeamFolder.Text = PF.GetWording("selective_sync_setting_btn", True)
        Else
            Button_Sel_TeamFolder.Text = PF.GetWording("Activate", True)
        End If

        Button_Change_TeamFolder.Text = PF.GetWording("change_settings", True)

        GroupBox_SetPath_BusinessFolder.Text = PF.GetWording("projectspace_path", True)
        GroupBox_Sel_BusinessFolder.Text = PF.GetWording("selective_sync", True)
        Label_Sel_BusinessFolder.Text = PF.GetWording("selective_sync_preference_description", True)

        ' Private clients always get the settings wording. Other clients get it only when
        ' Show_Business_Tab is set, and otherwise they get Activate.
        If PF.IsPrivateClient Then
            Button_Sel_BusinessFolder.Text = PF.GetWording("selective_sync_setting_btn", True)
        Else
            If Show_Business_Tab Then
                Button_Sel_BusinessFolder.Text = PF.GetWording("selective_sync_setting_btn", True)
            Else
                Button_Sel_BusinessFolder.Text = PF.GetWording("Activate", True)
            End If
        End If

        Button_Change_BusinessFolder.Text = PF.GetWording("change_settings", True)
        Label_Business_Reflash.Text = PF.GetWording("projectspace_refresh_description", True)
        Button_Business_Reflash.Text = PF.GetWording("btn_refresh", True)
    End Sub

    ''' <summary>
    ''' Picks the list entry for a speed in Kbps. A value of 0, or any value of 2000 or more,
    ''' selects unlimited. Values up to 1500 round up to the next listed limit; for example, 250
    ''' falls to the "&lt;= 300" test and selects index 4, which is "300". Values from 1501 to 1999
    ''' select "1500".
    ''' </summary>
    Private Sub Change_ComboBox_SpeedLimit_Value(ByVal inValue As Integer)

        If inValue = 0 Then
            ComboBox_SpeedLimit.SelectedIndex = 0
        ElseIf inValue <= 10 Then
            ComboBox_SpeedLimit.SelectedIndex = 8
        ElseIf inValue <= 30 Then
            ComboBox_SpeedLimit.SelectedIndex = 7
        ElseIf inValue <= 50 Then
            ComboBox_SpeedLimit.SelectedIndex = 6
        ElseIf inValue <= 100 Then
            ComboBox_SpeedLimit.SelectedIndex = 5
        ElseIf inValue <= 300 Then
            ComboBox_SpeedLimit.SelectedIndex = 4
        ElseIf inValue <= 500 Then
            ComboBox_SpeedLimit.SelectedIndex = 3
        ElseIf inValue <= 1000 Then
            ComboBox_SpeedLimit.SelectedIndex = 2
        ElseIf inValue <= 1500 Then
            ComboBox_SpeedLimit.SelectedIndex = 1
        ElseIf inValue < 2000 Then
            ComboBox_SpeedLimit.SelectedIndex = 1
        ElseIf inValue >= 2000 Then
            ComboBox_SpeedLimit.SelectedIndex = 0

        Else
            ComboBox_SpeedLimit.SelectedIndex = 0
        End If
    End Sub

    Private Sub LoadNetworkSetting()

        ' The saved upload speed is turned into a list selection, so this call depends on the
        ' items that LoadFormWording added.
        Change_ComboBox_SpeedLimit_Value(PF.UploadSpeedInKbps)

        LinkLabel_ProxyHelp.Text = PF.GetWording("proxy_setting", True)

        ' "A" and "Y" with a blank proxy URL both select automatic proxy, "Y" with a URL selects a
        ' manual proxy, and "N" disables the proxy. Any other value leaves the radio buttons
        ' unchanged.
        If PF.UseProxy = "A" Then 'A= 自動代理
            RadioButton_AutoProxy.Checked = True
        ElseIf PF.UseProxy = "Y" Then

            If PF.ProxyUrl.Trim = "" Then
                RadioButton_AutoProxy.Checked = True
            Else
                RadioButton_Proxy.Checked = True
            End If

        ElseIf PF.UseProxy = "N" Then
            RadioButton_ProxyDisable.Checked = True
        End If

        ChangeProxyState()

        TextBox_ProxyUrl.Text = PF.ProxyUrl
        TextBox_ProxyPort.Text = PF.ProxyPort
        TextBox_ProxyUser.Text = PF.ProxyUID
        TextBox_ProxyPWD.Text = PF.ProxyPassword

        ' Runs after the radio buttons are set, so the proxy text boxes can be edited only when a
        ' manual proxy is checked.
        ProxyTabEnableOP()
        ' This flag is reached only when every step above completes without throwing.
        ' LoadTabGeneral catches the failure and leaves the flag unset.
        LoadNetworkSettingOK = True

    End Sub

    ''' <summary>
    ''' Enables or disables the four proxy text boxes together, depending only on whether the manual
    ''' proxy radio button is checked.
    ''' </summary>
    Private Sub ProxyTabEnableOP()
        If (RadioButton_Proxy.Checked = True) Then
            TextBox_ProxyPort.Enabled = True
            TextBox_ProxyPWD.Enabled = True
            TextBox_ProxyUrl.Enabled = True
            TextBox_ProxyUser.Enabled = True
        Else
            TextBox_ProxyPort.Enabled = False
            TextBox_ProxyPWD.Enabled = False
            TextBox_ProxyUrl.Enabled = False
            TextBox_ProxyUser.Enabled = False
        End If
    End Sub

    ''' <summary>
    ''' loadingSetting stays raised while the stored values are pushed into the controls. Every step
    ''' has its own Try, so one failing step does not skip the others, and the flag is always
    ''' cleared at the end.
    ''' </summary>
    Private Sub LoadTabGeneral()
        loadingSetting = True
        Try
            LoadAccountInfo()
        Catch ex As Exception

        End Try

        Try
            LoadLanguage() '語言設定
        Catch ex As Exception

        End Try

        Try
            LoadNetworkSetting() '傳輸速度設定
        Catch ex As Exception

        End Try
        Try
            CheckBox_AutoRun.Checked = PF.AP_AutoRunInStart '自動執行
        Catch ex As Exception

        End Try

        'Check ransomware sub function enable.
        Try
            ' Private clients never see the promotion link. When detection is on, the file-count
            ' box is shown but the seconds box and its label stay hidden. When detection is off,
            ' the extension-change box stays visible but disabled.
            If PF.IsPrivateClient Then
                LinkLabel_VirusWarning.Visible = False
                If PF.GetPrivateClientRansomwareDetection Then
                    CheckBox_ManyFileDel.Visible = True
                    NumericUpDown_ManyFileDel_FileCount.Visible = True
                    NumericUpDown_ManyFileDel_Secs.Visible = False
                    CheckBox_FileExtChange.Visible = True
                    Button_modify_files_check.Visible = True
                    Label_ManyFileDel_Files.Visible = True
                    Label_ManyFileDel_Secs.Visible = False
                    Label_FileExtChange.Visible = True
                Else
                    LinkLabel_VirusWarning.Visible = False
                    CheckBox_ManyFileDel.Visible = False
                    NumericUpDown_ManyFileDel_FileCount.Visible = False
                    NumericUpDown_ManyFileDel_Secs.Visible = False
                    CheckBox_FileExtChange.Visible = True
                    Button_modify_files_check.Visible = False
                    CheckBox_FileExtChange.Enabled = False
                    Label_ManyFileDel_Files.Visible = False
                    Label_ManyFileDel_Secs.Visible = False
                    Label_FileExtChange.Visible = True
                End If
            Else
                ' A non-private client whose package includes detection gets only the
                ' extension-change warning. Without detection, the warning is forced to NoCheck
                ' and only the promotion link is shown.
                If SAPI.Package_ransomware_detection Then
                    LinkLabel_VirusWarning.Visible = False
                    CheckBox_ManyFileDel.Visible = False
                    NumericUpDown_ManyFileDel_FileCount.Visible = False
                    NumericUpDown_ManyFileDel_Secs.Visible = False
                    CheckBox_FileExtChange.Visible = True
                    Button_modify_files_check.Visible = True
                    Label_ManyFileDel_Files.Visible = False
                    Label_ManyFileDel_Secs.Visible = False
                    Label_FileExtChange.Visible = True
                Else
                    ' This block runs before the checked states are loaded below, so the forced
                    ' NoCheck value makes the extension-change box load unticked.
                    PF.EventOP_FileExtChangeWarning_Enable = PublicFunction.FileExtChangeWarningrETURN.NoCheck
                    LinkLabel_VirusWarning.Visible = True
                    CheckBox_ManyFileDel.Visible = False
                    NumericUpDown_ManyFileDel_FileCount.Visible = False
                    NumericUpDown_ManyFileDel_Secs.Visible = False
                    CheckBox_FileExtChange.Visible = False
                    Button_modify_files_check.Visible = False
                    Label_ManyFileDel_Files.Visible = False
                    Label_ManyFileDel_Secs.Visible = False
                    Label_FileExtChange.Visible = False
                End If
            End If
        Catch ex As Exception

        End Try

        Try
            ' Loads the stored delete-burst limits into the controls. A stored value outside a
            ' NumericUpDown's range makes the assignment throw, and the Catch then skips the rest
            ' of this block.
            CheckBox_ManyFileDel.Checked = PF.EventOP_TooManyDeleteEvent_Enable
            NumericUpDown_ManyFileDel_FileCount.Value = PF.EventOP_DeletePassInCountLimit
            NumericUpDown_ManyFileDel_Secs.Value = PF.EventOP_DeletePassInSec
            ' Ticked while the warning is on: the box stores Enable, sign-in keeps Check or Normal,
            ' and only NoCheck and Disable mean off.
            CheckBox_FileExtChange.Checked = PF.EventOP_FileExtChangeWarning_Enable <> PublicFunction.FileExtChangeWarningrETURN.NoCheck AndAlso PF.EventOP_FileExtChangeWarning_Enable <> PublicFunction.FileExtChangeWarningrETURN.Disable
        Catch ex As Exception

        End Try

        Try
            ' The three controls are widened so that each reaches the right edge of the General
            ' tab page from wherever it starts.
            CheckBox_ManyFileDel.Width = TabPage_General.Width - CheckBox_ManyFileDel.Left
            CheckBox_FileExtChange.Width = TabPage_General.Width - CheckBox_FileExtChange.Left
            Label_FileExtChange.Width = TabPage_General.Width - Label_FileExtChange.Left
        Catch ex As Exception

        End Try
        '------
        loadingSetting = False

    End Sub

    ''' <summary>
    ''' Shows or hides the proxy group, and ignores any error from doing so.
    ''' </summary>
    Private Sub SetGroupBox_SetupProxy_Visible(ByVal inVisable As Boolean)
        Try
            GroupBox_SetupProxy.Visible = inVisable
        Catch ex As Exception

        End Try
    End Sub

    Private Sub LoadLanguage()
        Dim i As Integer
        ' If no user language is set yet, the language from PF.GetLanguageSet is stored as the
        ' user language before the match below.
        If PF.UserLanguage = "" Then
            Dim strLanguage As String = ""
            strLanguage = PF.GetLanguageSet
            PF.UserLanguage = strLanguage
        End If

        ' ComboBox_LanguageV and ComboBox_Language are read as parallel lists: the language code
        ' at index i in the first matches the display name at index i in the second. The code
        ' match ignores case. If no code matches, Label_Language keeps its current text.
        For i = 0 To ComboBox_LanguageV.Items.Count - 1
            Try
                If CType(ComboBox_LanguageV.Items.Item(i), String).ToLower = PF.UserLanguage.ToLower Then
                    ' Appending "" turns a missing item into an empty string before it is trimmed.
                    Label_Language.Text = Trim(ComboBox_Language.Items.Item(i) & "")
                    Exit For
                End If
            Catch ex As Exception

            End Try
        Next

    End Sub

    ''' <summary>
    ''' Removes the MySyncFolder shortcut from the desktop and from the Links folder. Each deletion
    ''' has its own Try, so a failure on the first still lets the second run.
    ''' </summary>
    Private Sub DeleteMySyncFolderSC()

        Try
            'Desktop
            System.IO.File.Delete(System.Environment.GetFolderPath(System.Environment.SpecialFolder.DesktopDirectory) & "\" & "MySyncFolder.lnk")
        Catch ex As Exception

        End Try
        Try
            ' The Links folder sits beside the Personal (Documents) folder, as the shortcut code builds it.
            System.IO.File.Delete(System.IO.Path.GetDirectoryName(System.Environment.GetFolderPath(System.Environment.SpecialFolder.Personal)) & "\Links\MySyncFolder.lnk")
        Catch ex As Exception

        End Try
    End Sub

    '---- , client mode allow user to move the setting window

    Private Sub AWSNPSetting_MouseDown(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles Me.MouseDown
        ' Stores the negative of the click point, which is the pointer's offset inside the form,
        ' for the move handler to use.
        m_o = New Point(-e.X, -e.Y)
    End Sub

    Private Sub PictureBox_Title_MouseDown(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs)
        m_o = New Point(-e.X, -e.Y)
    End Sub


    ''' <summary>
    ''' While the left button is held, the form's top-left is set to the screen pointer minus the
    ''' stored offset. For example, a click at (40,10) with the pointer at (500,300) on screen
    ''' places the form at (460,290).
    ''' </summary>
    Private Sub AWSNPSetting_MouseMove(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles Me.MouseMove
        Try
            If (e.Button = Windows.Forms.MouseButtons.Left) Then
                Dim p As Point = System.Windows.Forms.Control.MousePosition
                p.Offset(m_o.X, m_o.Y)
                Me.Location = p
            End If
        Catch ex As Exception

        End Try

    End Sub

    ''' <summary>
    ''' Moves the form by the same arithmetic as the form's own move handler, using the offset
    ''' stored by the title picture's mouse-down.
    ''' </summary>
    Private Sub PictureBox_Title_MouseMove(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs)
        Try
            If (e.Button = Windows.Forms.MouseButtons.Left) Then
                Dim p As Point = System.Windows.Forms.Control.MousePosition
                p.Offset(m_o.X, m_o.Y)
                Me.Location = p
            End If
        Catch ex As Exception

        End Try

    End Sub

    'need Try
    Private Sub _FormClosed(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosedEventArgs) Handles _
        Me.FormClosed

        ' Disposes the form once it has closed. Any error during disposal is ignored.
        Try
            Me.Dispose()
        Catch ex As Exception

        End Try

    End Sub

    ''' <summary>
    ''' FormClosing runs before FormClosed. Here the status timer is stopped, disposed and set to
    ''' Nothing, and the Nothing check keeps a repeated close from touching it again.
    ''' </summary>
    Private Sub AWSNPSetting_FormClosing(ByVal sender As Object, ByVal e As FormClosingEventArgs) Handles Me.FormClosing
        Try
            If Timer_ShowState IsNot Nothing Then
                Timer_ShowState.Stop()
                Timer_ShowState.Enabled = False
                Timer_ShowState.Dispose()
                Timer_ShowState = Nothing
            End If
        Catch ex As Exception

        End Try
    End Sub

End Class

End Namespace
