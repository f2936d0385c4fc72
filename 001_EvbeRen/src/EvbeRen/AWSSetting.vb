' A three-tab settings window (general, network, account) that copies stored preferences into its
' controls, lets the user edit them, and writes them back when OK is pressed. Load fills the
' wording, picks the first page from ShowTabInFirstRun, then fills the account, general and
' network tabs in that order. After that it starts a 100 ms timer that keeps calling
' TabShowControl, so tab availability follows SAPI.IsConnected while the form is open. Most edit
' handlers turn the OK button on through ChangeButtonOKToEnabled, while Load and the apply handler
' turn it off. The window can also be dragged by its body, and it offers logout, update check, log
' folder, connection test, backup device and restore actions.
Imports weldeBex
Imports weldeBex.PublicFunction
Imports LidorSystems.IntegralUI
Imports System.Management
Imports System.Threading.Thread
Imports System.IO

Namespace EvbeRen
Public Class AWSSetting
    ''' <summary>
    ''' Chooses which page Load selects first; Load falls back to General for any value not matched.
    ''' </summary>
    Enum ShowTabKind
        General
        Network
        Account
    End Enum
    ''' <summary>
    ''' Read once in Load to pick the selected page; because it is Public, a caller can set it
    ''' before the form is shown.
    ''' </summary>
    Public ShowTabInFirstRun As ShowTabKind = ShowTabKind.Account
    ''' <summary>
    ''' Set True for the whole run of LoadTabGeneral and reset to False at its end.
    ''' </summary>
    Private loadingSetting As Boolean = False
    ''' <summary>
    ''' Declared WithEvents so the Handles clause on ShowState_Timer_Tick attaches as soon as Load
    ''' assigns a new Timer here.
    ''' </summary>
    Private WithEvents Timer_ShowState As System.Windows.Forms.Timer

    ''' <summary>
    ''' The negated mouse-press position inside the form, stored by AWSSetting_MouseDown and added
    ''' to the cursor's screen position while dragging.
    ''' </summary>
    Private m_o As System.Drawing.Point
    Private LanguageChange As Boolean = False

    Sub New()
        ' The tab-control license call comes before InitializeComponent, which is where the
        ' designer builds TabControl_MySyncFolder.
        LidorSystems.IntegralUI.Containers.TabControl.License("XXXX-XXXX-XXXX-XXXX-XXXX-XXXX-XXXX-XXXX")
        InitializeComponent()
        ' MouseDown is wired here by AddHandler rather than by a Handles clause; it supplies m_o
        ' for the MouseMove drag handlers.
        AddHandler Me.MouseDown, AddressOf AWSSetting_MouseDown
    End Sub

#Region "Load 身分驗證 2008.10.30"

    ''' <summary>
    ''' Load order matters: wording first, fonts next, then the per-tab loaders, then the timer, and
    ''' finally OK is disabled. Programmatic changes made by the loaders raise change events that
    ''' enable OK, so disabling it last leaves the form unchanged-looking.
    ''' </summary>
    Private Sub ASUSWSSyncFolder_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load

        LoadFormWording()

        ' The icon is replaced only when the file exists; otherwise the designer's icon stays.
        Dim pathIco As String = PF.PicResxPath & "App_Title.ico"
        If File.Exists(pathIco) Then
            Dim ico As New Icon(pathIco)
            Me.Icon = ico
        End If


        PF.ChangeFormControlsToSystemDefaultFont(Me)
        ChangeFormControlFontToSystemFortRateOrg(Me)

        ' Only the three enum values select a specific page; the Else branch keeps General as the
        ' default.
        If ShowTabInFirstRun = ShowTabKind.General Then
            TabControl_MySyncFolder.SelectedPage = TabPage_General
        ElseIf ShowTabInFirstRun = ShowTabKind.Account Then
            TabControl_MySyncFolder.SelectedPage = TabPage_Account
        ElseIf ShowTabInFirstRun = ShowTabKind.Network Then
            TabControl_MySyncFolder.SelectedPage = TabPage_Network
        Else
            TabControl_MySyncFolder.SelectedPage = TabPage_General
        End If

        ' LoadTabAccount calls SAPI.API_GetInfo before reading the package values, so account
        ' labels show freshly fetched data.
        LoadTabAccount()
        LoadTabGeneral()
        LoadTabNetwork()
        ' When the shortcut preference is off, any existing shortcut files are removed;
        ' LoadTabGeneral does the same check against the checkbox just before this.
        If PF.CreateMySyncFolderShortcut = True Then
        Else
            DeleteMySyncFolderSC()
        End If


        ' Setting TopMost on and straight off raises the window above others without leaving it
        ' pinned on top.
        Me.TopMost = True
        Me.TopMost = False

        ' A Windows Forms timer ticks on the UI thread; each tick runs TabShowControl, which stops
        ' and restarts the timer around its work.
        Try
            Timer_ShowState = New System.Windows.Forms.Timer()
            Timer_ShowState.Interval = 100
            Timer_ShowState.Enabled = True
            Timer_ShowState.Start()

        Catch ex As Exception

        End Try

        Me.Button_OK.Text = PF.GetWording("FormFileShare_Button_OK", True)
        Me.Button_Cancel.Text = PF.GetWording("Button_Cancel", True)
        PF.ChangeFormLabelFontToSystemFort(Me)

        ' Applies the connected/disconnected tab state right away instead of waiting for the first
        ' 100 ms tick.
        TabShowControl()

        ' Setting ComboBox_SpeedLimit.SelectedIndex and the proxy text boxes during load raised
        ' their change handlers, which enabled OK; this resets it.
        ChangeButtonOKToDisabled()
    End Sub

    ''' <summary>
    ''' While connected, all three pages are enabled and package info is refreshed if needed. While
    ''' disconnected, only the Network page stays enabled, leaving proxy and speed settings
    ''' editable. Any exception is swallowed, so tab state simply stays as it was.
    ''' </summary>
    Private Sub TabShowControl()
        Try
            If SAPI.IsConnected = True Then
                Me.TabPage_General.Enabled = True
                Me.TabPage_Account.Enabled = True
                Me.TabPage_Network.Enabled = True
                Try
                    ' Because the timer calls this every 100 ms, SAPI.API_GetInfo is repeated on
                    ' each tick until Package_capacity reads as a nonzero number. Example: a
                    ' non-numeric capacity, or a capacity of 0, triggers a fetch.
                    If IsNumeric(SAPI.Package_capacity) Then
                        If SAPI.Package_capacity = 0 Then
                            SAPI.API_GetInfo()
                        End If
                    Else
                        SAPI.API_GetInfo()
                    End If

                Catch ex As Exception

                End Try


                Exit Sub
            Else
                Me.TabPage_General.Enabled = False
                Me.TabPage_Account.Enabled = False
                Me.TabPage_Network.Enabled = True
            End If

        Catch ex As Exception

        End Try
    End Sub

    ''' <summary>
    ''' Fills every caption from PF.GetWording keys and rebuilds the speed list; it also decides
    ''' which link labels are visible for private and public clients.
    ''' </summary>
    Private Sub LoadFormWording()
        Me.Text = PF.GetWording("TabPage_GeneralSetting", True)
        ' Two leading spaces pad each tab caption.
        Me.TabPage_General.Text = "  " & PF.GetWording("TabPage_GeneralSetting", True)
        Me.TabPage_Account.Text = "  " & PF.GetWording("TabPage_AccountInfo", True)
        Me.TabPage_Network.Text = "  " & PF.GetWording("TabPage_NetworkSetting", True)



        Me.GroupBox_Language.Text = PF.GetWording("language", True)

        Me.GroupBox_UploadSpeed.Text = PF.GetWording("panel_set_internet_usage", True)
        Me.Label_SpeedLimit.Text = PF.GetWording("panel_bandwidth_usage", True)
        ' The item order is fixed: index 0 is the unlimited wording, and indexes 1 to 8 are 1500
        ' down to 10. Change_ComboBox_SpeedLimit_Value and the apply handler both rely on this
        ' order.
        Me.ComboBox_SpeedLimit.Items.Clear()
        Me.ComboBox_SpeedLimit.Items.Add(PF.GetWording("setting_speedunlimited", True))
        Me.ComboBox_SpeedLimit.Items.Add("1500")
        Me.ComboBox_SpeedLimit.Items.Add("1000")
        Me.ComboBox_SpeedLimit.Items.Add("500")
        Me.ComboBox_SpeedLimit.Items.Add("300")
        Me.ComboBox_SpeedLimit.Items.Add("100")
        Me.ComboBox_SpeedLimit.Items.Add("50")
        Me.ComboBox_SpeedLimit.Items.Add("30")
        Me.ComboBox_SpeedLimit.Items.Add("10")

        Me.GroupBox_SetupProxy.Text = PF.GetWording("panel_set_proxy", True)
        Me.RadioButton_AutoProxy.Text = PF.GetWording("auto_proxy", True)
        Me.RadioButton_Proxy.Text = PF.GetWording("panel_internal_proxy_on", True)
        Me.RadioButton_ProxyDisable.Text = PF.GetWording("panel_internal_proxy_off", True)
        Me.Label_ProxyUrl.Text = PF.GetWording("panel_internal_http_proxy", True)
        Me.Label_ProxyPort.Text = PF.GetWording("panel_internal_proxy_port", True)
        Me.Label_ProxyUID.Text = PF.GetWording("Proxies_username", True)
        Me.Label_ProxyPWD.Text = PF.GetWording("Form_register_password", True)


        Me.CheckBox_ShowOverlayIcon.Text = PF.GetWording("lb_ShowOverlayIcon", True)
        Me.CheckBox_CreateShortcut.Text = PF.GetWording("MySync_CreateShortcut", True)

        Me.Label_RebootNeed.Text = PF.GetWording("panel_restart_your_computer", True)

        Me.GroupBox_AccountName.Text = PF.GetWording("TabPage_AccountInfo", True)
        Me.Button_Logout.Text = PF.GetWording("Btn_unlink_from_computer", True)

        Me.Button_BackupPC.Text = PF.GetWording("remove_backup_pc", True)
        Me.Button_Restorer.Text = PF.GetWording("restore_setting_window", True)

        Me.ToolTip_BackupPC.SetToolTip(Me.Button_BackupPC, Me.Button_BackupPC.Text)
        Me.ToolTip_Restorer.SetToolTip(Me.Button_Restorer, Me.Button_Restorer.Text)
        Me.Label_MaxBackupPC.Text = PF.GetWording("maximum_backup_device", True)
        Me.Label_UsedSpace.Text = PF.GetWording("panel_used_space", True)
        Me.Label_TotalSpace.Text = PF.GetWording("total_sizes_", True)
        Me.Label_ExpireDate.Text = PF.GetWording("panel_expiration_data", True)
        Me.Label_PCName.Text = PF.GetWording("TabPage_AccountInfo_computername", True)
        Me.Label_Version.Text = PF.GetWording("TabPage_AccountInfo_version", True)

        Me.GroupBox_General_SyncSetting.Text = PF.GetWording("selective sync_preference_general", True)

        ' For a private client with no update server URL the update link is hidden; otherwise the
        ' whole caption becomes a single clickable link.
        If PF.IsPrivateClient = True And PF.GetPrivateClientUpdateServerUrl = "" Then
            Me.LinkLabel_ChackUpdate.Visible = False
        Else
            Me.LinkLabel_ChackUpdate.Links.Clear()
            Me.LinkLabel_ChackUpdate.Text = PF.GetWording("present_version_update_check", True)
            Me.LinkLabel_ChackUpdate.Links.Add(0, LinkLabel_ChackUpdate.Text.Length)
        End If

        Me.Button_ConnectionTest.Text = PF.GetWording("connection_test", True)

        ' A private client takes Buy Now and expiry-date visibility from PF settings and hides the
        ' proxy help link.
        If PF.IsPrivateClient Then
            Me.LinkLabel_BuyNow.Links.Clear()
            Me.LinkLabel_BuyNow.Text = PF.GetWording("Button_BuyNow", True)
            Me.LinkLabel_BuyNow.Links.Add(0, LinkLabel_BuyNow.Text.Length)
            Me.LinkLabel_BuyNow.Visible = PF.GetPrivateClientShowBuyNow
            Me.Label_ExpireDate.Visible = PF.GetPrivateClientShowExpireDate

            Me.LinkLabel_ProxyHelp.Visible = False
        Else
            Me.LinkLabel_BuyNow.Links.Clear()
            Me.LinkLabel_BuyNow.Text = PF.GetWording("Button_BuyNow", True)
            Me.LinkLabel_BuyNow.Links.Add(0, LinkLabel_BuyNow.Text.Length)
            Me.LinkLabel_BuyNow.Visible = True
        End If


        ' Runs after the block above and replaces its LinkLabel_BuyNow.Visible value in both
        ' branches. Collaborators get False; every other member type gets True.
        If SAPI.Package_Team_MemberType = ServerAPI.Type_TeamMemberType.Collaborator Then
            Me.LinkLabel_BuyNow.Visible = False
        Else
            Me.LinkLabel_BuyNow.Visible = True
        End If
        Me.LinkLabel_GetLog.Text = PF.GetWording("TabPage_AccountInfo_getlog", True)
    End Sub

#End Region

#Region " Tab 一般設定 "


    ''' <summary>
    ''' Picks the smallest listed value that is not below inValue. 0 maps to unlimited (index 0),
    ''' and values of 2000 and above also map to unlimited. Example: 200 passes the &lt;=300 test
    ''' and selects index 4 ("300"); 1700 falls under 2000 and selects index 1 ("1500"); 2000
    ''' selects index 0. Values of 10 or less, including negatives, select index 8.
    ''' </summary>
    Private Sub Change_ComboBox_SpeedLimit_Value(ByVal inValue As Integer)
        If inValue = 0 Then
            Me.ComboBox_SpeedLimit.SelectedIndex = 0
        ElseIf inValue <= 10 Then
            Me.ComboBox_SpeedLimit.SelectedIndex = 8
        ElseIf inValue <= 30 Then
            Me.ComboBox_SpeedLimit.SelectedIndex = 7
        ElseIf inValue <= 50 Then
            Me.ComboBox_SpeedLimit.SelectedIndex = 6
        ElseIf inValue <= 100 Then
            Me.ComboBox_SpeedLimit.SelectedIndex = 5
        ElseIf inValue <= 300 Then
            Me.ComboBox_SpeedLimit.SelectedIndex = 4
        ElseIf inValue <= 500 Then
            Me.ComboBox_SpeedLimit.SelectedIndex = 3
        ElseIf inValue <= 1000 Then
            Me.ComboBox_SpeedLimit.SelectedIndex = 2
        ElseIf inValue <= 1500 Then
            Me.ComboBox_SpeedLimit.SelectedIndex = 1
        ElseIf inValue < 2000 Then
            Me.ComboBox_SpeedLimit.SelectedIndex = 1
        ElseIf inValue >= 2000 Then
            Me.ComboBox_SpeedLimit.SelectedIndex = 0
        Else
            Me.ComboBox_SpeedLimit.SelectedIndex = 0
        End If
    End Sub

    ''' <summary>
    ''' This handler also fires when LoadTabNetwork sets the index, which is why Load disables OK
    ''' afterwards.
    ''' </summary>
    Private Sub ComboBox_SpeedLimit_SelectedIndexChanged(sender As System.Object, e As System.EventArgs) Handles ComboBox_SpeedLimit.SelectedIndexChanged
        ChangeButtonOKToEnabled()
    End Sub

#Region "Tab Network"
    ''' <summary>
    ''' Restores the speed and proxy choices. The stored UseProxy codes are "A" (automatic), "Y"
    ''' (manual) and "N" (disabled).
    ''' </summary>
    Private Sub LoadTabNetwork()
        Change_ComboBox_SpeedLimit_Value(PF.UploadSpeedInKbps)
        Me.LinkLabel_ProxyHelp.Text = PF.GetWording("proxy_setting", True)

        If PF.UseProxy = "A" Then
            Me.RadioButton_AutoProxy.Checked = True
        ElseIf PF.UseProxy = "Y" Then
            ' A manual proxy stored with a blank URL is shown as automatic. This mirrors the apply
            ' handler, which saves "A" in that case.
            If PF.ProxyUrl.Trim = "" Then
                Me.RadioButton_AutoProxy.Checked = True
            Else
                Me.RadioButton_Proxy.Checked = True
            End If
        ElseIf PF.UseProxy = "N" Then
            Me.RadioButton_ProxyDisable.Checked = True
        End If
        ' Any UseProxy value other than the three codes leaves the radio buttons as the designer
        ' set them; the text-box enabling then follows whichever one is checked.
        ChangeProxyState()
        ' Filling the text boxes raises their TextChanged handlers and enables OK; Load disables
        ' it again at the end.
        Me.TextBox_ProxyUrl.Text = PF.ProxyUrl
        Me.TextBox_ProxyPort.Text = PF.ProxyPort
        Me.TextBox_ProxyUser.Text = PF.ProxyUID
        Me.TextBox_ProxyPWD.Text = PF.ProxyPassword

        ProxyTabEnableOP()
    End Sub

    ''' <summary>
    ''' Enables the four manual-proxy text boxes only while RadioButton_Proxy is checked;
    ''' ChangeProxyState applies the same rule.
    ''' </summary>
    Private Sub ProxyTabEnableOP()
        If RadioButton_Proxy.Checked = True Then
            Me.TextBox_ProxyPort.Enabled = True
            Me.TextBox_ProxyPWD.Enabled = True
            Me.TextBox_ProxyUrl.Enabled = True
            Me.TextBox_ProxyUser.Enabled = True

        Else
            Me.TextBox_ProxyPort.Enabled = False
            Me.TextBox_ProxyPWD.Enabled = False
            Me.TextBox_ProxyUrl.Enabled = False
            Me.TextBox_ProxyUser.Enabled = False

        End If

    End Sub
#End Region

#Region "Tab General"


    ''' <summary>
    ''' Prunes the language list, picks the saved language, and loads the shortcut and overlay
    ''' checkboxes.
    ''' </summary>
    Private Sub LoadTabGeneral()
        '檢查資料夾
        loadingSetting = True


        Dim loc As Integer
        ' ComboBox_LanguageV holds language codes and ComboBox_Language holds their display names
        ' at the same indexes, so both lists lose the same index together. The loop walks from the
        ' end so RemoveAt does not shift entries not yet checked. Example: with 5 items, loc 1 to
        ' 5 visits indexes 4, 3, 2, 1, 0.
        Dim NowCount As Integer = ComboBox_LanguageV.Items.Count

        For loc = 1 To NowCount
            ' A language stays only if WorkFolder & "Language\" & code & ".resx" exists.
            If File.Exists(PF.WorkFolder & "Language\" & ComboBox_LanguageV.Items(NowCount - loc) & ".resx") = False Then
                ComboBox_LanguageV.Items.RemoveAt(NowCount - loc)
                ComboBox_Language.Items.RemoveAt(NowCount - loc)
            End If
        Next

        '檢查語言
        If PF.UserLanguage = "" Then
            ' With no saved language, PF.GetLanguageSet supplies one and it is stored back into
            ' PF.UserLanguage.
            Dim tmpLan As String = ""
            tmpLan = PF.GetLanguageSet
            PF.UserLanguage = tmpLan
        End If

        For loc = 0 To ComboBox_LanguageV.Items.Count - 1
            Try
                ' Matching is case-insensitive. Setting ComboBox_Language.SelectedIndex raises its
                ' handler, which shows Label_RebootNeed, so the next lines hide the label again.
                ' If no code matches, nothing is selected and the label is not hidden here.
                If CStr(ComboBox_LanguageV.Items(loc)).ToLower = PF.UserLanguage.ToLower Then
                    ComboBox_Language.SelectedIndex = loc
                    ComboBox_LanguageV.SelectedIndex = loc
                    Me.Label_RebootNeed.Visible = False
                    Exit For
                End If
            Catch ex As Exception

            End Try
        Next

        Try
            ' Setting Checked in code does not raise Click, so these assignments do not enable OK
            ' through the Click handlers.
            Me.CheckBox_CreateShortcut.Checked = PF.CreateMySyncFolderShortcut
            Me.CheckBox_ShowOverlayIcon.Checked = Not PF.HideSyncOverlayIcon
        Catch ex As Exception

        End Try
        ' Removes the shortcut files whenever the loaded preference is off.
        If CheckBox_CreateShortcut.Checked = True Then
        Else
            DeleteMySyncFolderSC()
        End If
        loadingSetting = False
    End Sub

    ''' <summary>
    ''' Removes the shortcut from the desktop and from the Links folder beside Personal. Each delete
    ''' has its own Try, so a failure on one still attempts the other. File.Delete does not throw
    ''' when the file is absent.
    ''' </summary>
    Private Sub DeleteMySyncFolderSC()
        Try
            System.IO.File.Delete(Environment.GetFolderPath(Environment.SpecialFolder.DesktopDirectory) & "\" & "MySyncFolder.lnk")
        Catch ex As Exception

        End Try
        Try
            System.IO.File.Delete(Path.GetDirectoryName(Environment.GetFolderPath(Environment.SpecialFolder.Personal)) & "\Links\" & "MySyncFolder.lnk")
        Catch ex As Exception

        End Try
    End Sub

#End Region

#Region "調整執行時的位置"
    ''' <summary>
    ''' The matching handler for the drag code in AWSSetting_MouseMove; it is attached in New.
    ''' </summary>
    Private Sub AWSSetting_MouseDown(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs)
        ' The negated press position within the form; MouseMove adds it to the cursor position.
        m_o = New Point(-e.X, -e.Y)
    End Sub

    ''' <summary>
    ''' Dragging with the left button keeps the pressed point under the cursor. Example: a press at
    ''' (30,10) stores m_o as (-30,-10); with the cursor at screen (500,400) the form moves to
    ''' (470,390). Exceptions are swallowed, so a failed move leaves the form where it was.
    ''' </summary>
    Private Sub AWSSetting_MouseMove(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles Me.MouseMove
        Try
            If e.Button = Windows.Forms.MouseButtons.Left Then
                Dim p As Drawing.Point = MousePosition
                p.Offset(m_o.X, m_o.Y)
                Me.Location = p
            End If
        Catch ex As Exception

        End Try
    End Sub
    ''' <summary>
    ''' Same drag computation, relying on the m_o value set by the form's MouseDown; this method has
    ''' no Handles clause.
    ''' </summary>
    Private Sub PictureBox_Title_MouseMove(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs)
        Try
            If e.Button = Windows.Forms.MouseButtons.Left Then
                Dim p As Drawing.Point = MousePosition
                p.Offset(m_o.X, m_o.Y)
                Me.Location = p
            End If
        Catch ex As Exception

        End Try
    End Sub
    ''' <summary>
    ''' Disposes the form after it closes; any exception from Dispose is ignored.
    ''' </summary>
    Private Sub _FormClosed(ByVal sender As System.Object, ByVal e As System.Windows.Forms.FormClosedEventArgs) Handles Me.FormClosed
        Try
            Me.Dispose()
        Catch ex As Exception

        End Try
    End Sub
    ''' <summary>
    ''' Stops the status timer first, so no further tick calls TabShowControl while the form is
    ''' going away.
    ''' </summary>
    Private Sub AWSSetting_FormClosing(sender As Object, e As System.Windows.Forms.FormClosingEventArgs) Handles Me.FormClosing
        Try
            If Not Timer_ShowState Is Nothing Then
                Timer_ShowState.Stop()
            End If

        Catch ex As Exception

        End Try
    End Sub
#End Region

#End Region

#Region " Tab 帳號資訊 "


    Private Sub PictureBox_Close_MouseLeave(ByVal sender As Object, ByVal e As System.EventArgs)
        Dim spath As String = ""
        Dim s As PictureBox = Nothing
        If File.Exists(spath) Then
            Dim image As System.Drawing.Image = System.Drawing.Image.FromFile(spath)
        End If

    End Sub

    ''' <summary>
    ''' Refreshes package data through SAPI.API_GetInfo, then builds each account label by joining a
    ''' wording key, a space and a value.
    ''' </summary>
    Private Sub LoadTabAccount()

        SAPI.API_GetInfo()

        Dim showname As String = PF.USERID
        Try
            ' USERID is split on ':' and the second part is decrypted twice, the inner pass keyed
            ' with PF.GetPC_ID. If there is no second part or a decryption throws, the Catch keeps
            ' the raw USERID for display.
            showname = PF.EcaremeAES_StringDecrypt(PF.EcaremeAES_StringDecrypt(showname.Split(":"c).GetValue(1), PF.GetPC_ID), "")
        Catch ex As Exception

        End Try

        Me.Label_AccountName.Text = PF.GetWording("Form_AdvSetting_Label_ProxyUID", True) & " " & showname

        ' The backup-device rows appear only when Package_maxbackuppc is numeric and greater than
        ' 0; otherwise the label, count and button are all hidden.
        If IsNumeric(SAPI.Package_maxbackuppc) Then
            If CInt(SAPI.Package_maxbackuppc) > 0 Then
                Me.Label_MaxBackupPC.Visible = True
                Me.Label_NowBackupPC.Visible = True
                Me.Button_BackupPC.Visible = True

                Me.Label_MaxBackupPC.Text = PF.GetWording("maximum_backup_device", True) & " " & SAPI.Package_maxbackuppc
                ' CheckBackupPCStatus is called twice, once for the text and once for the test,
                ' each time with its own caller tag string.
                Me.Label_NowBackupPC.Text = PF.GetWording("current_backup_device", True) & " " & CheckBackupPCStatus("AWSSetting LoadTabAccount 1").NowBackupPCCount

                ' The restore button is shown when at least one backup device exists; this method
                ' never hides it.
                If CheckBackupPCStatus("AWSSetting LoadTabAccount 2").NowBackupPCCount > 0 Then
                    Me.Button_Restorer.Visible = True
                End If

            Else
                Me.Label_MaxBackupPC.Visible = False
                Me.Button_BackupPC.Visible = False
                Me.Label_NowBackupPC.Visible = False

            End If
        Else
            Me.Label_MaxBackupPC.Visible = False
            Me.Button_BackupPC.Visible = False
            Me.Label_NowBackupPC.Visible = False

        End If

        If IsNumeric(SAPI.Package_usedCapacity) Then


            ' The used capacity is scaled by 1024*1024 before formatting. Example: 5 becomes
            ' 5242880. "0 Byte" is passed as the second argument, and a non-numeric value leaves
            ' only the caption and a space.
            Me.Label_UsedSpace.Text = PF.GetWording("panel_used_space", True) & " " & PF.SizeStrFromLength(SAPI.Package_usedCapacity * 1024 * 1024, "0 Byte")
        Else
            Me.Label_UsedSpace.Text = PF.GetWording("panel_used_space", True) & " "
        End If

        If IsNumeric(SAPI.Package_capacity) Then
            ' The unlimited wording takes priority over the numeric total whenever
            ' SAPI.IsNowPackageUnlimited is True.
            If SAPI.IsNowPackageUnlimited = True Then
                Me.Label_TotalSpace.Text = PF.GetWording("total_sizes_", True) & " " & PF.GetWording("Unlimited", True)
            Else
                Me.Label_TotalSpace.Text = PF.GetWording("total_sizes_", True) & " " & PF.SizeStrFromLength(SAPI.Package_capacity * 1024 * 1024, "0 Byte")
            End If
        Else
            Me.Label_TotalSpace.Text = PF.GetWording("total_sizes_", True) & " "
        End If

        Try
            If IsDate(SAPI.Package_expire) Then
                ' DateDiff by year counts calendar-year boundaries between now and the expiry.
                ' More than 50 of them hides the label; otherwise the date is shown as yyyy/MM/dd.
                If DateDiff(DateInterval.Year, Now, CDate(SAPI.Package_expire)) > 50 Then
                    Me.Label_ExpireDate.Visible = False
                Else
                    Me.Label_ExpireDate.Visible = True
                    Me.Label_ExpireDate.Text = PF.GetWording("panel_expiration_data", True) & " " & Format(CDate(SAPI.Package_expire), "yyyy/MM/dd")
                End If
            Else
                ' If Package_expire is not a date, the label is made visible and then CDate
                ' throws. The Catch leaves the label's earlier text in place.
                Me.Label_ExpireDate.Visible = True
                Me.Label_ExpireDate.Text = PF.GetWording("panel_expiration_data", True) & " " & Format(CDate(SAPI.Package_expire), "yyyy/MM/dd")
            End If

        Catch ex As Exception

        End Try

        ' Shows the backup nickname when one is set; otherwise it uses the machine name.
        If PF.Backup_ComputerNickname = "" Then
            Me.Label_PCName.Text = PF.GetWording("TabPage_AccountInfo_computername", True) & " " & My.Computer.Name
        Else
            Me.Label_PCName.Text = PF.GetWording("TabPage_AccountInfo_computername", True) & " " & PF.Backup_ComputerNickname
        End If
        Me.Label_Version.Text = PF.GetWording("TabPage_AccountInfo_version", True) & " " & PF.ClientVersion

    End Sub

#End Region

#Region " Tab Proxy "

    ''' <summary>
    ''' Enables the manual-proxy fields only while RadioButton_Proxy is checked; each of the three
    ''' radio buttons calls this when its state changes.
    ''' </summary>
    Private Sub ChangeProxyState()
        If RadioButton_Proxy.Checked = True Then
            Me.TextBox_ProxyUrl.Enabled = True
            Me.TextBox_ProxyPort.Enabled = True
            Me.TextBox_ProxyUser.Enabled = True
            Me.TextBox_ProxyPWD.Enabled = True
        Else
            Me.TextBox_ProxyUrl.Enabled = False
            Me.TextBox_ProxyPort.Enabled = False
            Me.TextBox_ProxyUser.Enabled = False
            Me.TextBox_ProxyPWD.Enabled = False
        End If

    End Sub

    Private Sub RadioButton_AutoProxy_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles RadioButton_AutoProxy.CheckedChanged
        ChangeProxyState()
    End Sub

    Private Sub RadioButton_ProxyDisable_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles RadioButton_ProxyDisable.CheckedChanged
        ChangeProxyState()
    End Sub

    Private Sub RadioButton_Proxy_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles RadioButton_Proxy.CheckedChanged
        ChangeProxyState()
    End Sub

    ''' <summary>
    ''' Closes without writing anything to PF. Closing runs FormClosing, which stops the timer, and
    ''' then FormClosed, which disposes the form.
    ''' </summary>
    Private Sub Button_Cancel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button_Cancel.Click
        Me.Close()
    End Sub

#End Region

#Region " OK 按下後 "

    ''' <summary>
    ''' For each entry returned by PF.Sync_SelectiveSync_GetRule, this sends the matching folder
    ''' under the sync root to the Recycle Bin. It then deletes the same name under the resolved
    ''' path and updates that entry's keys in the info file. Every delete and write has its own Try,
    ''' so one failure does not stop the rest.
    ''' </summary>
    Private Sub RemoveUnSelectiveSyncAwoIniFile()
        Dim UnSync As ArrayList = PF.Sync_SelectiveSync_GetRule
        Dim loc As Integer
        Dim RootDirectory As String = PF.MySyncFolderState_MySyncFolderPath
        Try
            If UnSync.Count > 0 Then
                For loc = 0 To UnSync.Count - 1
                    Try
                        ' Trim(" " & entry) turns the entry into a trimmed string; no separator is
                        ' inserted between RootDirectory and the entry.
                        Microsoft.VisualBasic.FileIO.FileSystem.DeleteDirectory(RootDirectory & Trim(" " & UnSync(loc)), Microsoft.VisualBasic.FileIO.UIOption.OnlyErrorDialogs, Microsoft.VisualBasic.FileIO.RecycleOption.SendToRecycleBin)
                    Catch ex As Exception
                        PF.debugLog("AWSSetting RemoveUnSelectiveSyncAwoIniFile", ex.Message, LogLevel.Error)
                    End Try
                Next
            End If
        Catch ex As Exception

        End Try
        Try
            ' The info file path is the resolved path, then ".awo\", then SAPI.NowUserID, then
            ' "_-10000_info.EEESYNC".
            Dim AwoConfigfile As String = PF.Backup_GetRealAWOPath(RootDirectory, False) & ".awo\" & SAPI.NowUserID & "_-10000_info.EEESYNC"
            Dim RealRootDirectory As String = PF.Backup_GetRealAWOPath(RootDirectory, False)

            For loc = 0 To UnSync.Count - 1
                Try
                    ' Unlike the first loop, this is a permanent recursive delete, not a move to
                    ' the Recycle Bin.
                    Directory.Delete(RealRootDirectory & UnSync(loc), True)
                Catch ex As Exception
                    PF.debugLog("AWSSetting RemoveUnSelectiveSyncAwoIniFile", ex.Message, LogLevel.Error)
                End Try

                Try
                    ' Writes an empty FOLDER_ID value and a PRESENTATION value of "-1" under the
                    ' entry's name as the key.
                    PublicFunction.WritePrivateProfileString("FOLDER_ID", Trim(" " & UnSync(loc)), "", AwoConfigfile)
                Catch ex As Exception

                End Try
                Try
                    PublicFunction.WritePrivateProfileString("PRESENTATION", Trim(" " & UnSync(loc)), "-1", AwoConfigfile)
                Catch ex As Exception

                End Try

            Next
        Catch ex As Exception

        End Try

    End Sub

    ''' <summary>
    ''' Writes every tab's values back to PF, then turns OK off. The form closes unless backup is
    ''' enabled and the package allows at least one backup device.
    ''' </summary>
    Private Sub Button_SettingApply_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button_OK.Click
        '一般設定中的值
        If ComboBox_Language.SelectedIndex >= 0 Then
            ' The selected display index is used as an index into ComboBox_LanguageV, the parallel
            ' list of codes.
            PF.UserLanguage = ComboBox_LanguageV.Items(ComboBox_Language.SelectedIndex)
        End If


        ' Choosing manual proxy with a blank URL is saved as "A", matching how LoadTabNetwork
        ' displays it. The URL, port, user and password are written only in the "Y" case, so the
        ' other choices keep the previously stored values.
        If RadioButton_AutoProxy.Checked = True Then
            PF.UseProxy = "A"
        ElseIf RadioButton_Proxy.Checked = True Then
            If Me.TextBox_ProxyUrl.Text.Trim = "" Then
                PF.UseProxy = "A"
            Else
                PF.UseProxy = "Y"
                PF.ProxyUrl = Me.TextBox_ProxyUrl.Text
                PF.ProxyPort = Me.TextBox_ProxyPort.Text
                PF.ProxyUID = Me.TextBox_ProxyUser.Text
                PF.ProxyPassword = Me.TextBox_ProxyPWD.Text
            End If

        ElseIf RadioButton_ProxyDisable.Checked = True Then
            PF.UseProxy = "N"
        End If

        Dim nowElbeRixException As Integer

        Dim needReStartService As Boolean = False


        ' The unlimited wording is not numeric, and neither is a missing selection, so both are
        ' saved as 2000. Change_ComboBox_SpeedLimit_Value later maps 2000 back to index 0.
        If IsNumeric(Me.ComboBox_SpeedLimit.SelectedItem) Then
            PF.UploadSpeedInKbps = CInt(Me.ComboBox_SpeedLimit.SelectedItem)
        Else
            PF.UploadSpeedInKbps = 2000
        End If


        If needReStartService = True Then
            PF.KillRunningAWSservice()
        End If

        Try
            ' The preference is stored first, and the shortcut files are then deleted if it is
            ' off.
            PF.CreateMySyncFolderShortcut = Me.CheckBox_CreateShortcut.Checked
            If PF.CreateMySyncFolderShortcut = True Then
            Else
                DeleteMySyncFolderSC()

            End If
        Catch ex As Exception

        End Try


        Try
            ' The checkbox means "show", so the stored value is its inverse.
            PF.HideSyncOverlayIcon = Not Me.CheckBox_ShowOverlayIcon.Checked
        Catch ex As Exception

        End Try

        If needReStartService Then
            PF.Backup_DBNeedReload = True
            PF.RunBackupService(True)
        End If
        ChangeButtonOKToDisabled()

        ' A non-numeric Package_maxbackuppc makes CInt throw; the value then stays 0, and the form
        ' closes below.
        nowElbeRixException = 0
        Try
            nowElbeRixException = CInt(SAPI.Package_maxbackuppc)
        Catch ex As Exception

        End Try


        If PF.APP_Function_Backup_Enable = True And nowElbeRixException > 0 Then

        Else
            Me.Close()
        End If

    End Sub


#End Region

#Region " Proxy 選項 "

    ''' <summary>
    ''' A second CheckedChanged handler for the same radio button; it re-applies the text-box
    ''' enabling and turns OK on.
    ''' </summary>
    Private Sub RadioButton_AutoProxy_CheckedChanged_1(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles RadioButton_AutoProxy.CheckedChanged
        ProxyTabEnableOP()
        ChangeButtonOKToEnabled()
    End Sub

    Private Sub RadioButton_ProxyDisable_CheckedChanged_1(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles RadioButton_ProxyDisable.CheckedChanged
        ProxyTabEnableOP()
        ChangeButtonOKToEnabled()
    End Sub

    Private Sub RadioButton_Proxy_CheckedChanged_1(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles RadioButton_Proxy.CheckedChanged
        ProxyTabEnableOP()
        ChangeButtonOKToEnabled()
    End Sub

    Private Sub LinkLabel_ProxyHelp_LinkClicked(ByVal sender As System.Object, ByVal e As System.Windows.Forms.LinkLabelLinkClickedEventArgs) Handles LinkLabel_ProxyHelp.LinkClicked
        PublicModule.OpenUrl("https://help.example/faq/", False)
    End Sub

#End Region

    ''' <summary>
    ''' Stopping before the work and restarting after it measures the 100 ms from when
    ''' TabShowControl finishes. Example: if SAPI.API_GetInfo takes two seconds, the next run comes
    ''' 100 ms after it returns rather than queueing ticks.
    ''' </summary>
    Private Sub ShowState_Timer_Tick(ByVal sender As Object, ByVal e As System.EventArgs) Handles Timer_ShowState.Tick
        Timer_ShowState.Stop()
        Dim tmp__Text_ConnectionStateToLoginServer As String = ""

        TabShowControl()
        Timer_ShowState.Start()
    End Sub

    ''' <summary>
    ''' After a Yes answer, this clears the stored user ID and password, plus the HomeCloud codes
    ''' when that mode is on. It then ends processes named "elberix", deletes the "aws" folder on
    ''' the system default disk, and exits the application. Each risky step has its own Try, so the
    ''' later steps still run if one fails.
    ''' </summary>
    Private Sub Button_Logout_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button_Logout.Click
        If MsgBox(PF.GetWording("Unlink_computer_message", True), MsgBoxStyle.YesNo, PF.GetWording("logout_confirm_title", True)) = MsgBoxResult.Yes Then
            PF.USERID = ""
            PF.userPassword = ""
            If PF.HomeCloud_IsHomeCloud Then
                PF.HomeCloud_Accesscode = ""
                PF.HomeCloud_AreaGuid = ""
            End If

            PF.KillAllProcess_OldVersion("elberix")

            Try
                ' GetSystemDefaultDisk is joined directly to "aws" with no separator added, and
                ' the folder is deleted recursively.
                Directory.Delete(PF.GetSystemDefaultDisk & "aws", True)
            Catch ex As Exception

            End Try

            exitFlag = False
            Try
                ' ExitThread ends the message loop on this thread, and Application.Exit then
                ' closes the application's remaining windows.
                Application.ExitThread()
            Catch ex As Exception

            End Try

            Try
                Application.Exit()
            Catch ex As Exception

            End Try

        End If

    End Sub

    ''' <summary>
    ''' Opens the application's log folder in Explorer.
    ''' </summary>
    Private Sub LinkLabel_GetLog_LinkClicked(ByVal sender As System.Object, ByVal e As System.Windows.Forms.LinkLabelLinkClickedEventArgs) Handles LinkLabel_GetLog.LinkClicked
        Dim explorer As String = ""
        explorer = Environment.GetFolderPath(Environment.SpecialFolder.System)
        ' The Explorer path comes from the System folder by upper-casing it and replacing
        ' SYSTEM32. Example: C:\Windows\System32 becomes C:\WINDOWS\explorer.exe.
        explorer = explorer.ToUpper.Replace("SYSTEM32", "explorer.exe")

        Dim dir As String = ""
        dir = Environment.GetFolderPath(Environment.SpecialFolder.ApplicationData)
        If dir.EndsWith("\") = False Then
            dir = dir & "\"
        End If
        ' Builds ApplicationData, then a backslash, then PF.ProductFullName, then "\Logs", adding
        ' the backslash only when it is missing.
        dir = dir & PF.ProductFullName & "\Logs"

        Dim CmdStartinfo As New ProcessStartInfo(explorer)
        Try
            CmdStartinfo.Arguments = " " & dir
            CmdStartinfo.UseShellExecute = True
            CmdStartinfo.Verb = "open"
            System.Diagnostics.Process.Start(CmdStartinfo)
        Catch ex As Exception

        End Try
        CmdStartinfo = Nothing
    End Sub

    ''' <summary>
    ''' The button is disabled and its caption shows the connecting wording until the result message
    ''' is dismissed, because MsgBox blocks until then.
    ''' </summary>
    Private Sub Button_ConnectionTest_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button_ConnectionTest.Click
        Me.Button_ConnectionTest.Enabled = False
        Me.Button_ConnectionTest.Text = PF.GetWording("connecting", True)

        If PF.IsPrivateClient Then
            ' A private client tests its registry gateway URL and falls back to the private
            ' service-gateway URL when that is empty. Public clients test with an empty string.
            Dim get2url As String = PF.RegkeyServiceGatewayURL
            If get2url = "" Then
                get2url = PF.GetPrivateClientSG_Url
            End If
            If get2url = "" Then
                get2url = PF.GetPrivateClientSG_Url
            End If

            If PF.IsConnectionToWWW(get2url) Then
                MsgBox(PF.GetWording("connection_normal", True), MsgBoxStyle.OkOnly, PF.GetPrivateClientName)
            Else
                MsgBox(PF.GetWording("connection_failed__please_try_again_later", True), MsgBoxStyle.OkOnly, PF.GetPrivateClientName)
            End If

        Else
            If PF.IsConnectionToWWW("") Then
                MsgBox(PF.GetWording("connection_normal", True), MsgBoxStyle.OkOnly, "BRIVERIA WebStorage")
            Else
                MsgBox(PF.GetWording("connection_failed__please_try_again_later", True), MsgBoxStyle.OkOnly, "BRIVERIA WebStorage")
            End If
        End If
        Me.Button_ConnectionTest.Text = PF.GetWording("connection_test", True)
        Me.Button_ConnectionTest.Enabled = True
    End Sub

    ''' <summary>
    ''' A new language applies only after a restart, so the restart notice is shown and OK is
    ''' enabled.
    ''' </summary>
    Private Sub ComboBox_Language_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ComboBox_Language.SelectedIndexChanged
        ChangeButtonOKToEnabled()
        Me.Label_RebootNeed.Visible = True
    End Sub

    Private Sub CheckBox_AutoSync_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        ChangeButtonOKToEnabled()
    End Sub

    Private Sub CheckBox_ShowOverlayIcon_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles CheckBox_ShowOverlayIcon.Click
        ChangeButtonOKToEnabled()
    End Sub

    Private Sub CheckBox_ShowPop_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        ChangeButtonOKToEnabled()
    End Sub

    Private Sub CheckBox_CreateShortcut_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles CheckBox_CreateShortcut.Click
        ChangeButtonOKToEnabled()
    End Sub


    Private Sub TextBox_ProxyUrl_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles TextBox_ProxyUrl.TextChanged
        ChangeButtonOKToEnabled()
    End Sub

    Private Sub TextBox_ProxyPort_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles TextBox_ProxyPort.TextChanged
        ChangeButtonOKToEnabled()
    End Sub

    Private Sub TextBox_ProxyUser_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles TextBox_ProxyUser.TextChanged
        ChangeButtonOKToEnabled()
    End Sub

    Private Sub TextBox_ProxyPWD_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles TextBox_ProxyPWD.TextChanged
        ChangeButtonOKToEnabled()
    End Sub

    Private Sub RadioButton_SpeedNotLimit_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs)
        ChangeButtonOKToEnabled()
    End Sub

    Private Sub RadioButton_SpeedLimit_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs)
        ChangeButtonOKToEnabled()
    End Sub

    Private Sub NumericUpDown_SpeedInKB_ValueChanged(ByVal sender As System.Object, ByVal e As System.EventArgs)
        ChangeButtonOKToEnabled()
    End Sub

    Private Sub RadioButton_Archive_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs)
        ChangeButtonOKToEnabled()
    End Sub

    Private Sub RadioButton_ArchiveDisable_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs)
        ChangeButtonOKToEnabled()
    End Sub


    ''' <summary>
    ''' Only public clients open the upgrade page; its URL comes from the wording key "URL_Upgrade".
    ''' Both the button and the link use this same rule.
    ''' </summary>
    Private Sub Button_BuyNow_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button_BuyNow.Click
        Try
            If PF.IsPrivateClient = False Then
                OpenUrl(PF.GetWording("URL_Upgrade", True), True)
            End If
        Catch ex As Exception

        End Try
    End Sub

    Private Sub LinkLabel_BuyNow_LinkClicked(ByVal sender As System.Object, ByVal e As System.Windows.Forms.LinkLabelLinkClickedEventArgs) Handles LinkLabel_BuyNow.LinkClicked
        Try
            If PF.IsPrivateClient = False Then
                OpenUrl(PF.GetWording("URL_Upgrade", True), True)
            End If
        Catch ex As Exception

        End Try
    End Sub

    ''' <summary>
    ''' Tells the log form whether Package_display contains "gold plus", ignoring case; the dialog
    ''' result is not used.
    ''' </summary>
    Private Sub LinkLabel_ProblemFiles_LinkClicked(ByVal sender As System.Object, ByVal e As System.Windows.Forms.LinkLabelLinkClickedEventArgs)
        Dim f1 As New LogForm()
        If SAPI.Package_display.ToLower.IndexOf("gold plus") >= 0 Then
            f1.PackageIsGoldPlus = True
        Else
            f1.PackageIsGoldPlus = False
        End If
        If f1.ShowDialog() = Windows.Forms.DialogResult.Yes Then
        End If
    End Sub


    ''' <summary>
    ''' The only place in this form that turns OK on; the edit handlers all route through here.
    ''' </summary>
    Private Sub ChangeButtonOKToEnabled()
        Me.Button_OK.Enabled = True
    End Sub

    Private Sub ChangeButtonOKToDisabled()
        Me.Button_OK.Enabled = False
    End Sub

    ''' <summary>
    ''' Shows a wait cursor while checking for updates. Each early Exit Sub resets the cursor
    ''' itself, because it returns before the final reset line.
    ''' </summary>
    Private Sub LinkLabel_ChackUpdate_LinkClicked(sender As System.Object, e As System.Windows.Forms.LinkLabelLinkClickedEventArgs) Handles LinkLabel_ChackUpdate.LinkClicked
        ' Never assigned, so ShowMsgDialog always receives a default LinkArea.
        Dim msgLinkArea As LinkArea
        Me.Cursor = System.Windows.Forms.Cursors.WaitCursor
        Try

            If PF.IsPrivateClient Then
                If PF.GetPrivateClientUpdateServerUrl = "" Then
                    Me.Cursor = Cursors.Default
                    Exit Sub
                End If
            End If

            ' Uses the last recorded connection status rather than a new probe; when it is False,
            ' the user sees the failure message and nothing more happens.
            If PF.LastConnectionToWWWStatus("") Then

            Else
                MsgBox(PF.GetWording("connection_failed__please_try_again_later", True), MsgBoxStyle.OkOnly, PF.GetWording("Updater_msg_title", True))

                Me.Cursor = Cursors.Default
                Exit Sub
            End If

            Dim Updater As New UpdateClass(Application.StartupPath)
            Try
                Updater.Uid = SAPI.NowUserID

            Catch ex As Exception

            End Try

            If PF.IsPrivateClient Then
                ' A private client redirects the updater to its own feed URL before CheckUpdate
                ' runs.
                Updater.rss_update_url = PF.GetPrivateClientUpdateServerUrl
            End If

            PF.debugLog("Panel", "Update Url:" & PF.GetPrivateClientUpdateServerUrl, LogLevel.Information)

            If Updater.CheckUpdate() = UpdateClass.CheckUpdate_Return.HadNewVersion Then
                Dim msgTxt = PF.GetWording("Updater_msg", True) & vbCrLf & PF.GetWording("Updater_msg_version", True).Replace("%value%", Updater.UpdateDownloadVersion) & vbCrLf & vbCrLf & _
                                PF.GetWording("Updater_Sync_msg", True)

                Try
                    ' The download target is the updater's URL when it is non-empty. Otherwise a
                    ' private client uses its configured update file, and a public client uses a
                    ' fixed download page.
                    If Updater.UpdateDownloadUrl.Length > 0 Then
                        ShowMsgDialog(PF.GetWording("Updater_msg_title", True), msgTxt, msgLinkArea, Updater.UpdateDownloadUrl, PF.GetWording("Update_btn_download_now", True), "", "")
                    Else
                        If PF.IsPrivateClient Then
                            ShowMsgDialog(PF.GetWording("Updater_msg_title", True), msgTxt, msgLinkArea, PF.GetPrivateClientUpdateFileUrl, PF.GetWording("Update_btn_download_now", True), "", "")
                        Else
                            ShowMsgDialog(PF.GetWording("Updater_msg_title", True), msgTxt, msgLinkArea, "https://downloads.example/navigate/downloads/menu.jsp?menu=win&fud=2", PF.GetWording("Update_btn_download_now", True), "", "")
                        End If
                    End If
                Catch ex As Exception

                End Try

            Else
                MsgBox(PF.GetWording("msg_already_latest version", True), MsgBoxStyle.OkOnly, PF.GetWording("Updater_msg_title", True))

            End If
        Catch ex As Exception

        End Try

        Me.Cursor = System.Windows.Forms.Cursors.Default
    End Sub

    ''' <summary>
    ''' The backup-device count is refreshed only when ShowRemoveBackupPCForm returns True.
    ''' </summary>
    Private Sub Button_BackupPC_Click(sender As System.Object, e As System.EventArgs) Handles Button_BackupPC.Click
        If ShowRemoveBackupPCForm() Then
            Try
                Me.Label_NowBackupPC.Text = PF.GetWording("current_backup_device", True) & " " & CheckBackupPCStatus("AWSSetting Button_BackupPC_Click").NowBackupPCCount
            Catch ex As Exception

            End Try

        End If
    End Sub

    Private Sub Button_Restorer_Click(sender As System.Object, e As System.EventArgs) Handles Button_Restorer.Click
        Dim runningProcess() As System.Diagnostics.Process = Nothing
        Try
            ' A running downloader process blocks a second launch; the method returns without
            ' starting another.
            runningProcess = System.Diagnostics.Process.GetProcessesByName("ASUSWSDownloader")
        Catch ex As Exception

        End Try

        If runningProcess.Length > 0 Then
            Exit Sub
        End If

        ' Starts the restorer executable from the work folder through the shell; a failed start is
        ' swallowed.
        Dim CmdStartinfo As New ProcessStartInfo(PF.WorkFolder & "AWS Restorer\ASUSWSDownloader.exe")
        Try
            CmdStartinfo.UseShellExecute = True
            CmdStartinfo.Verb = "open"
            System.Diagnostics.Process.Start(CmdStartinfo)
        Catch ex As Exception

        End Try
        CmdStartinfo = Nothing
    End Sub
End Class

End Namespace
