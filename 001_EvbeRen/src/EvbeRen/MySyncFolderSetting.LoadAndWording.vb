' Builds the preferences window for the sync folder. On load it fills each label from the wording
' lookup, picks the opening tab and fills each tab from the stored settings. It then shows or
' hides tabs and group boxes according to the feature flags, the backup package limit and the
' connection state reported by SAPI. Every step of the load runs on the UI thread. The OK button
' is disabled only once the controls are filled, and the status tab is reloaded by a timer that
' pauses itself during each reload.
Imports System
Imports System.Windows.Forms
Imports LidorSystems.IntegralUI
Imports weldeBex
Imports System.IO

Namespace EvbeRen
Partial Public Class MySyncFolderSetting
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Tab that Load selects when the window first opens; callers set it before the form is shown.
    ''' </summary>
    Public ShowTabInFirstRun As ShowTabKind = ShowTabKind.Status

    Private loadingSetting As Boolean = False
    Private LanguageChange As Boolean = False

    Private WithEvents Timer_ShowState As Windows.Forms.Timer
    Dim Sel_Co_Lpath As String = "" ' 紀錄目前選的 code 前一定路徑
    Dim Sel_Co_EId As String = ""  ' 紀錄目前選的 code  server上的ext id
    Dim Sel_Co_UID As String = ""  ' 紀錄目前選的 code  User ID
    Dim Sel_Co_CName As String = ""  ' 紀錄目前選的 code  Client Name
    Dim Sel_Co_PWD As String = ""  ' 紀錄目前選的 code  encrypt password
    Dim Sel_Co_isStop As Boolean = False  ' 紀錄目前選的 code  是 stop(SyncState=9) or 正在同步

    ''' <summary>
    ''' The IntegralUI tab control license is registered before InitializeComponent creates the
    ''' designer controls.
    ''' </summary>
    Public Sub New()
        LidorSystems.IntegralUI.Containers.TabControl.License("YOUR-INTEGRALUI-LICENSE-KEY")
        InitializeComponent()
    End Sub

    ''' <summary>
    ''' Order matters here: wording is loaded before the font changes so that the final texts get
    ''' the new fonts, and ChangeButtonOKToDisabled runs last. Filling the tabs fires change
    ''' handlers such as ComboBox_SpeedLimit_SelectedIndexChanged, which enable OK. Disabling it at
    ''' the end means the window opens with nothing marked as changed.
    ''' </summary>
    Private Sub ASUSWSSyncFolder_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        LoadFormWording()
        ' The icon is replaced only when the file exists in the picture resource folder; otherwise
        ' the designer icon stays.
        If File.Exists(PF.PicResxPath & "App_Title.ico") Then
            Me.Icon = PF.FileToIconResx(PF.PicResxPath & "App_Title.ico")
        End If

        PF.ChangeFormControlsToSystemDefaultFont(Me)
        PublicModule.ChangeFormControlFontToSystemFortRateOrg(Me)


        ' ShowTabKind.General opens TabPage_General, and any unlisted kind opens the status page.
        If Me.ShowTabInFirstRun = ShowTabKind.Status Then
            TabControl_MySyncFolder.SelectedPage = TabPage_Status
        ElseIf Me.ShowTabInFirstRun = ShowTabKind.General Then
            TabControl_MySyncFolder.SelectedPage = TabPage_General
        ElseIf Me.ShowTabInFirstRun = ShowTabKind.Advanced Then
            TabControl_MySyncFolder.SelectedPage = TabPage_AdvSetting
        ElseIf Me.ShowTabInFirstRun = ShowTabKind.Proxy Then
            TabControl_MySyncFolder.SelectedPage = TabPage_Network
        Else
            TabControl_MySyncFolder.SelectedPage = TabPage_Status
        End If

        ' Each loader copies the stored settings into its own tab's controls; LoadTabNetwork below
        ' is one of them.
        LoadTabAccount()
        LoadTabGeneral()
        LoadTabNetwork()
        LoadTabAdvSetting()
        Call LoadTabState()
        LoadTabCollaboration()

        ' TabShowControl at the end of Load applies the same selective sync visibility rule again.
        If PF.GetPrivateClientSelectiveSync Then
            GroupBox_AdvSyncSetting.Visible = True
        Else
            GroupBox_AdvSyncSetting.Visible = False
        End If

        If PF.APP_Function_Collaboration_Enable Then
            TabPage_Collaboration.Visible = True
        Else
            TabPage_Collaboration.Visible = False
        End If

        ' A failed read of the package limit is swallowed and leaves 0, which selects the
        ' non-backup layout below.
        Dim backupenable As Integer = 0
        Try
            backupenable = PublicModule.SAPI.Package_maxbackuppc
        Catch ex As Exception
        End Try

        ' Example: with backup enabled and a backup PC limit of 2, the language box and the
        ' account and network tabs are hidden, and the sync settings box moves up into the
        ' language box's place.
        If PF.APP_Function_Backup_Enable And backupenable > 0 Then
            GroupBox_Language.Visible = False
            GroupBox_General_SyncSetting.Top = GroupBox_Language.Top
            TabPage_Account.Visible = False
            TabPage_Network.Visible = False
        Else
            GroupBox_Language.Visible = True
            ' In the non-backup layout the sync settings box sits 7 pixels below the language box.
            GroupBox_General_SyncSetting.Top = GroupBox_Language.Top + GroupBox_Language.Height + 7
            TabPage_Account.Visible = True
            TabPage_Network.Visible = True
        End If

        ' When the setting is True nothing happens; when it is off, any existing shortcut is
        ' removed each time the window loads.
        If PF.CreateMySyncFolderShortcut = True Then
        Else
            DeleteMySyncFolderSC()      ' 呼叫時 就刪掉 shortcut
        End If

        ' Setting TopMost and clearing it at once raises the window to the front without leaving
        ' it above other windows.
        Me.TopMost = True
        Me.TopMost = False

        ' The status timer ticks every 100 ms, and any failure while creating it is swallowed so
        ' the window still opens.
        Try
            Timer_ShowState = New Timer()
            Timer_ShowState.Interval = 100
            Timer_ShowState.Enabled = True
            Timer_ShowState.Start()
        Catch ex As Exception
        End Try

        ' These button texts are set after the earlier font change, so the label font pass that
        ' follows is what restyles them.
        Button_OK.Text = PF.GetWording("FormFileShare_Button_OK", True)
        Button_Cancel.Text = PF.GetWording("Button_Cancel", True)
        PF.ChangeFormLabelFontToSystemFort(Me)

        TabShowControl()

        ChangeButtonOKToDisabled()
    End Sub

    ''' <summary>
    ''' While SAPI reports a connection, every tab is enabled and package info is refreshed when
    ''' needed. Offline, the network tab is the only one left enabled. Every exception is swallowed,
    ''' so a failing call leaves the tabs in whatever state they had reached.
    ''' </summary>
    Private Sub TabShowControl()
        Try
            If SAPI.IsConnected Then

                TabPage_General.Enabled = True
                TabPage_Account.Enabled = True
                TabPage_AdvSetting.Enabled = True
                TabPage_Network.Enabled = True
                TabPage_Status.Enabled = True
                TabPage_Collaboration.Enabled = True
                TabPage_AdvSetting.Enabled = True

                Try
                    ' Package info is fetched again when the capacity is not numeric or equals 0;
                    ' for example 0 triggers API_GetInfo and 500 skips it.
                    If IsNumeric(SAPI.Package_capacity) Then
                        If SAPI.Package_capacity = 0 Then
                            SAPI.API_GetInfo()
                        End If
                    Else
                        SAPI.API_GetInfo()
                    End If
                Catch ex As Exception
                End Try

                Try
                    If PF.GetPrivateClientSelectiveSync Then
                        GroupBox_AdvSyncSetting.Visible = True
                    Else
                        GroupBox_AdvSyncSetting.Visible = False
                    End If
                Catch ex As Exception
                End Try

            Else
                'offline
                TabPage_General.Enabled = False
                TabPage_Account.Enabled = False
                TabPage_AdvSetting.Enabled = False
                ' Offline, the network tab is the only tab left enabled.
                TabPage_Network.Enabled = True
                TabPage_Status.Enabled = False
                TabPage_Collaboration.Enabled = False
                TabPage_AdvSetting.Enabled = False

                If PF.GetPrivateClientSelectiveSync Then
                    GroupBox_AdvSyncSetting.Visible = True
                Else
                    GroupBox_AdvSyncSetting.Visible = False
                End If
            End If
        Catch ex As Exception
        End Try
    End Sub

#Region "Load Wording"
    ''' <summary>
    ''' Sets every visible text from the wording table. It also fills the speed limit list and
    ''' resolves the default sync folder path when none is stored. The window title uses the same
    ''' backup test as Load.
    ''' </summary>
    Private Sub LoadFormWording()
        Dim backupenable As Integer = 0
        Try
            backupenable = PublicModule.SAPI.Package_maxbackuppc
        Catch ex As Exception
        End Try

        If PF.APP_Function_Backup_Enable And backupenable > 0 Then
            Me.Text = PF.GetWording("Form_SyncSetting_Label_Title", True)
        Else
            Me.Text = PF.GetWording("Form_title_webstorage_preferences", True)
        End If

        ' Tab captions are prefixed with two spaces before the localized text.
        TabPage_General.Text = "  " & PF.GetWording("TabPage_GeneralSetting", True)
        TabPage_Status.Text = "  " & PF.GetWording("TabPage_StatusSetting", True)
        TabPage_Account.Text = "  " & PF.GetWording("TabPage_AccountInfo", True)
        TabPage_AdvSetting.Text = "  " & PF.GetWording("TabPage_AdvancedSetting", True)
        TabPage_Network.Text = "  " & PF.GetWording("TabPage_NetworkSetting", True)
        TabPage_AdvSetting.Text = "  " & PF.GetWording("TabPage_AdvancedSetting", True)
        GroupBox_Language.Text = PF.GetWording("language", True)

        ' The live progress labels start at 0% with no file name until the status tab is loaded.
        Label_NowSync_PV.Text = "0%"
        Label_SyncNowFileNameL.Text = ""
        Label_SyncNowFileName.Text = ""

        ListView_LastSyncFile.Columns(0).HeaderText = PF.GetWording("MySync_LastSyncFile_Col1", True)
        ListView_LastSyncFile.Columns(1).HeaderText = PF.GetWording("MySync_LastSyncFile_Col2", True)
        ListView_LastSyncFile.Columns(2).HeaderText = PF.GetWording("MySync_LastSyncFile_Col3", True)

        GroupBox_UploadSpeed.Text = PF.GetWording("panel_set_internet_usage", True)
        Label_SpeedLimit.Text = PF.GetWording("panel_bandwidth_usage", True)   '"Upload Speed Limit   KByte/sec"

        ' The item order is fixed: index 0 is unlimited and indexes 1 to 8 run from 1500 down to
        ' 10. Change_ComboBox_SpeedLimit_Value selects by these indexes.
        ComboBox_SpeedLimit.Items.Clear()
        ComboBox_SpeedLimit.Items.Add(PF.GetWording("setting_speedunlimited", True))
        ComboBox_SpeedLimit.Items.Add("1500")
        ComboBox_SpeedLimit.Items.Add("1000")
        ComboBox_SpeedLimit.Items.Add("500")
        ComboBox_SpeedLimit.Items.Add("300")
        ComboBox_SpeedLimit.Items.Add("100")
        ComboBox_SpeedLimit.Items.Add("50")
        ComboBox_SpeedLimit.Items.Add("30")
        ComboBox_SpeedLimit.Items.Add("10")

        Label_Sync10min.Text = PF.GetWording("MySync_SetMySyncFolderNote_ScanTime", True)

        GroupBox_SetupProxy.Text = PF.GetWording("panel_set_proxy", True)
        RadioButton_AutoProxy.Text = PF.GetWording("auto_proxy", True)
        RadioButton_Proxy.Text = PF.GetWording("panel_internal_proxy_on", True)
        RadioButton_ProxyDisable.Text = PF.GetWording("panel_internal_proxy_off", True)
        Label_ProxyUrl.Text = PF.GetWording("panel_internal_http_proxy", True)
        Label_ProxyPort.Text = PF.GetWording("panel_internal_proxy_port", True)
        Label_ProxyUID.Text = PF.GetWording("Proxies_username", True)
        Label_ProxyPWD.Text = PF.GetWording("Form_register_password", True)

        CheckBox_AutoSync.Text = PF.GetWording("MySync_AutoSync", True)
        CheckBox_ShowOverlayIcon.Text = PF.GetWording("lb_ShowOverlayIcon", True)
        CheckBox_ShowPop.Text = PF.GetWording("MySync_ShowPopup", True)
        CheckBox_CreateShortcut.Text = PF.GetWording("MySync_CreateShortcut", True)
        Label_RebootNeed.Text = PF.GetWording("panel_restart_your_computer", True)

        GroupBox_AccountName.Text = PF.GetWording("TabPage_AccountInfo", True)
        Button_Logout.Text = PF.GetWording("Btn_unlink_from_computer", True)
        Label_UsedSpace.Text = PF.GetWording("panel_used_space", True)
        Label_TotalSpace.Text = PF.GetWording("total_sizes_", True)
        Label_ExpireDate.Text = PF.GetWording("panel_expiration_data", True)
        Label_PCName.Text = PF.GetWording("TabPage_AccountInfo_computername", True)

        Label_Version.Text = PF.GetWording("TabPage_AccountInfo_version", True)

        GroupBox_General_SyncSetting.Text = PF.GetWording("selective sync_preference_general", True)
        GroupBox_AdvSyncSetting.Text = PF.GetWording("selective sync_preference_advanced", True)
        Label_AdvSyncSetting.Text = PF.GetWording("selective_sync_preference_description", True)
        Button_SelectiveSync.Text = PF.GetWording("selective_sync_setting_btn", True)

        ShowSelectiveSyncStatusText()

        ' Private clients with no update server URL get no update link. Otherwise the link area
        ' covers the whole localized text, so a click anywhere on it counts.
        If PF.IsPrivateClient And PF.GetPrivateClientUpdateServerUrl = "" Then
            LinkLabel_ChackUpdate.Visible = False
        Else
            LinkLabel_ChackUpdate.Links.Clear()
            LinkLabel_ChackUpdate.Text = PF.GetWording("present_version_update_check", True)
            LinkLabel_ChackUpdate.Links.Add(0, LinkLabel_ChackUpdate.Text.Length)
        End If


        Button_ConnectionTest.Text = PF.GetWording("connection_test", True)

        ' When no path is stored, a default is built from the system disk, the product name and
        ' the user id plus MySyncFolder. That default is written back to the setting, so later
        ' loads take the first branch.
        Dim mpath As String = PF.MySyncFolderState_MySyncFolderPath
        If mpath.Trim <> "" Then
            TextBox_MySyncFolderPath.Text = mpath
        Else
            Dim p As String = ""
            Dim uid As String = PF.USERID
            ' Split on a user id with no colon returns the whole string at index 0, so only a
            ' value starting with "Encrypt:" takes the decrypt case.
            Select Case uid.Split(":").GetValue(0)
                Case "Encrypt"
                    Try
                        ' The text after the colon is decrypted in two passes, the first keyed by
                        ' the PC id. If either pass throws, the raw USERID, prefix included, goes
                        ' into the path.
                        uid = PF.EcaremeAES_StringDecrypt(PF.EcaremeAES_StringDecrypt(uid.Split(":").GetValue(1), PF.GetPC_ID()), "")
                    Catch ex As Exception
                    End Try
            End Select
            p = PF.GetSystemDefaultDisk() & PF.ProductFullName & "\" & uid & "\MySyncFolder\"
            TextBox_MySyncFolderPath.Text = p
            PF.MySyncFolderState_MySyncFolderPath = p
        End If

        GroupBox_SetMySyncFolderPath.Text = PF.GetWording("MySync_SetMySyncFolderPath", True)
        Button_Browse.Text = PF.GetWording("Button_Browse", True)
        Label_SetMySyncFolderW.Text = PF.GetWording("MySync_ChangeMySyncPathW", True)

        ' For private clients the Buy Now link and the expiry label follow the private client
        ' settings, and the proxy help link is hidden.
        If PF.IsPrivateClient Then
            LinkLabel_BuyNow.Links.Clear()
            LinkLabel_BuyNow.Text = PF.GetWording("Button_BuyNow", True)
            LinkLabel_BuyNow.Links.Add(0, LinkLabel_BuyNow.Text.Length)

            LinkLabel_BuyNow.Visible = PF.GetPrivateClientShowBuyNow()
            Label_ExpireDate.Visible = PF.GetPrivateClientShowExpireDate()
            LinkLabel_ProxyHelp.Visible = False
        Else
            LinkLabel_BuyNow.Links.Clear()
            LinkLabel_BuyNow.Text = PF.GetWording("Button_BuyNow", True)
            LinkLabel_BuyNow.Links.Add(0, LinkLabel_BuyNow.Text.Length)
            LinkLabel_BuyNow.Visible = True
        End If

        ' This check runs last, so the team member type alone decides whether the Buy Now link is
        ' shown. Type 1 hides it and any other value shows it, overriding the private client
        ' choice above.
        If SAPI.Package_Team_MemberType = 1 Then    'Type_TeamMemberType.Member
            LinkLabel_BuyNow.Visible = False
        Else
            LinkLabel_BuyNow.Visible = True
        End If

        LinkLabel_GetLog.Text = PF.GetWording("TabPage_AccountInfo_getlog", True)

    End Sub
#End Region


#Region "Tab General Setting"


    ''' <summary>
    ''' Maps a speed in KB/s to the smallest list option at or above it. For example, 200 selects
    ''' index 4 (300) and 1700 selects index 1 (1500). 0, or 2000 and above, selects unlimited at
    ''' index 0. A negative value falls into the first range and selects index 8 (10).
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

    ''' <summary>
    ''' Every index change enables OK, including changes made in code while the tab loads; Load
    ''' disables OK again afterwards.
    ''' </summary>
    Private Sub ComboBox_SpeedLimit_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles ComboBox_SpeedLimit.SelectedIndexChanged
        ChangeButtonOKToEnabled()
    End Sub

#End Region

#Region "tab page status setting"

    Private WithEvents Timer_ReloadSatae As Windows.Forms.Timer

    Private Sub TabControl_Backup_SelectedPageChanged(ByVal sender As System.Object, ByVal e As LidorSystems.IntegralUI.ObjectEventArgs) Handles TabControl_MySyncFolder.SelectedPageChanged
    End Sub

    ''' <summary>
    ''' The timer is stopped for the reload and then started again, so the next reload comes a full
    ''' interval after this one finishes, however long LoadTabState takes.
    ''' </summary>
    Private Sub ReloadSataeTimer_Tick(ByVal sender As Object, ByVal e As System.EventArgs) Handles Timer_ReloadSatae.Tick
        ' 停掉timer 開始載入資料
        Timer_ReloadSatae.Stop()

        LoadTabState()

        ' 載入完重新開始計數
        Timer_ReloadSatae.Start()
    End Sub

    ''' <summary>
    ''' Flags the backup database for reloading and shows the waiting state with an empty progress
    ''' bar until the next status update.
    ''' </summary>
    Private Sub PictureBox_SyncNow_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        PF.Backup_DBNeedReload = True

        ProgressBar_NowSync.Value = 0
        Label_SyncNowFileNameL.Text = PF.GetWording("MySync_NowSyncingAction_Waiting", True)
    End Sub

#End Region

#Region "Tab Network Preference Setting"

    ''' <summary>
    ''' A UseProxy value of "A" selects automatic proxy. "Y" selects a manual proxy only when a
    ''' proxy URL is stored, and falls back to automatic otherwise. "N" disables the proxy, and any
    ''' other value leaves the radio buttons as designed. The stored values fill the text boxes
    ''' whatever mode is chosen.
    ''' </summary>
    Private Sub LoadTabNetwork()
        Change_ComboBox_SpeedLimit_Value(PF.UploadSpeedInKbps)
        LinkLabel_ProxyHelp.Text = PF.GetWording("proxy_setting", True)

        If PF.UseProxy = "A" Then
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

        ' This runs after the radio buttons are set, so the proxy fields' enabled state matches
        ' the chosen mode.
        ProxyTabEnableOP()
    End Sub

    ''' <summary>
    ''' The proxy address, port and credential boxes are editable only while the manual proxy option
    ''' is checked.
    ''' </summary>
    Private Sub ProxyTabEnableOP()
        If RadioButton_Proxy.Checked = True Then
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

#End Region

    Private SelectiveSyncChangeFlag As Boolean = False


End Class
End Namespace
