Namespace EvbeRen
Partial Public Class MySyncFolderSetting
    Inherits System.Windows.Forms.Form

    'The preferences window's control tree: the Status, General, Account, Advanced, Network and
    'Collaboration pages, with OK, Cancel and Help below them.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Me.TabControl_MySyncFolder = New LidorSystems.IntegralUI.Containers.TabControl()
        Me.TabPage_Status = New LidorSystems.IntegralUI.Containers.TabPage()
        Me.TabPage_General = New LidorSystems.IntegralUI.Containers.TabPage()
        Me.TabPage_Account = New LidorSystems.IntegralUI.Containers.TabPage()
        Me.TabPage_AdvSetting = New LidorSystems.IntegralUI.Containers.TabPage()
        Me.TabPage_Network = New LidorSystems.IntegralUI.Containers.TabPage()
        Me.TabPage_Collaboration = New LidorSystems.IntegralUI.Containers.TabPage()
        Me.FolderBrowserDialog1 = New System.Windows.Forms.FolderBrowserDialog()
        Me.Button_OK = New System.Windows.Forms.Button()
        Me.Button_Cancel = New System.Windows.Forms.Button()
        Me.LinkLabel_Help = New System.Windows.Forms.LinkLabel()
        'Status
        Me.Label_SyncNowFileNameL = New System.Windows.Forms.Label()
        Me.Label_SyncNowFileName = New System.Windows.Forms.Label()
        Me.ProgressBar_NowSync = New LidorSystems.IntegralUI.Controls.ProgressBar()
        Me.Label_NowSync_PV = New System.Windows.Forms.Label()
        Me.Button_SyncNow = New System.Windows.Forms.Button()
        Me.Label_Sync10min = New System.Windows.Forms.Label()
        Me.ListView_LastSyncFile = New LidorSystems.IntegralUI.Lists.ListView()
        Me.LinkLabel_ProblemFiles = New System.Windows.Forms.LinkLabel()
        'General
        Me.GroupBox_Language = New System.Windows.Forms.GroupBox()
        Me.ComboBox_Language = New System.Windows.Forms.ComboBox()
        Me.ComboBox_LanguageV = New System.Windows.Forms.ComboBox()
        Me.Label_RebootNeed = New System.Windows.Forms.Label()
        Me.GroupBox_General_SyncSetting = New System.Windows.Forms.GroupBox()
        Me.CheckBox_AutoSync = New LidorSystems.IntegralUI.Controls.CheckBox()
        Me.CheckBox_ShowPop = New LidorSystems.IntegralUI.Controls.CheckBox()
        Me.CheckBox_ShowOverlayIcon = New LidorSystems.IntegralUI.Controls.CheckBox()
        Me.CheckBox_CreateShortcut = New LidorSystems.IntegralUI.Controls.CheckBox()
        'Account
        Me.GroupBox_AccountName = New System.Windows.Forms.GroupBox()
        Me.Label_AccountName = New System.Windows.Forms.Label()
        Me.Label_UsedSpace = New System.Windows.Forms.Label()
        Me.Label_TotalSpace = New System.Windows.Forms.Label()
        Me.Label_ExpireDate = New System.Windows.Forms.Label()
        Me.LinkLabel_BuyNow = New System.Windows.Forms.LinkLabel()
        Me.Button_Logout = New System.Windows.Forms.Button()
        Me.Button_BuyNow = New System.Windows.Forms.Button()
        Me.GroupBox_PCInfo = New System.Windows.Forms.GroupBox()
        Me.Label_PCName = New System.Windows.Forms.Label()
        Me.Label_Version = New System.Windows.Forms.Label()
        Me.LinkLabel_ChackUpdate = New System.Windows.Forms.LinkLabel()
        Me.LinkLabel_GetLog = New System.Windows.Forms.LinkLabel()
        'Advanced
        Me.GroupBox_SetMySyncFolderPath = New System.Windows.Forms.GroupBox()
        Me.TextBox_MySyncFolderPath = New System.Windows.Forms.TextBox()
        Me.Button_Browse = New System.Windows.Forms.Button()
        Me.Label_SetMySyncFolderW = New System.Windows.Forms.Label()
        Me.GroupBox_AdvSyncSetting = New System.Windows.Forms.GroupBox()
        Me.Label_AdvSyncSetting = New System.Windows.Forms.Label()
        Me.Button_SelectiveSync = New System.Windows.Forms.Button()
        Me.PictureBox_AdvSyncSettingW = New System.Windows.Forms.PictureBox()
        Me.Label_AdvSyncSettingW = New System.Windows.Forms.Label()
        'Network
        Me.GroupBox_SetupProxy = New System.Windows.Forms.GroupBox()
        Me.RadioButton_AutoProxy = New System.Windows.Forms.RadioButton()
        Me.RadioButton_ProxyDisable = New System.Windows.Forms.RadioButton()
        Me.RadioButton_Proxy = New System.Windows.Forms.RadioButton()
        Me.LinkLabel_ProxyHelp = New System.Windows.Forms.LinkLabel()
        Me.Label_ProxyUrl = New System.Windows.Forms.Label()
        Me.TextBox_ProxyUrl = New System.Windows.Forms.TextBox()
        Me.Label_ProxyPort = New System.Windows.Forms.Label()
        Me.TextBox_ProxyPort = New System.Windows.Forms.TextBox()
        Me.Label_ProxyUID = New System.Windows.Forms.Label()
        Me.TextBox_ProxyUser = New System.Windows.Forms.TextBox()
        Me.Label_ProxyPWD = New System.Windows.Forms.Label()
        Me.TextBox_ProxyPWD = New System.Windows.Forms.TextBox()
        Me.Button_ConnectionTest = New System.Windows.Forms.Button()
        Me.GroupBox_UploadSpeed = New System.Windows.Forms.GroupBox()
        Me.Label_SpeedLimit = New System.Windows.Forms.Label()
        Me.ComboBox_SpeedLimit = New System.Windows.Forms.ComboBox()
        Me.Label_SpeedLimitKB = New System.Windows.Forms.Label()
        'Collaboration
        Me.Label_Collaboration = New System.Windows.Forms.Label()
        Me.ListView_Collaboration = New LidorSystems.IntegralUI.Lists.ListView()
        Me.Button_Co_Sync = New System.Windows.Forms.Button()
        Me.Button_Co_StopSync = New System.Windows.Forms.Button()
        Me.Button_Co_Remove = New System.Windows.Forms.Button()
        Me.Button_Co_Reflash = New System.Windows.Forms.Button()
        Me.LinkLabel_Collaboration_LogView = New System.Windows.Forms.LinkLabel()
        Me.SuspendLayout()

        Dim GW As Integer = 580
        Dim TL As System.Windows.Forms.AnchorStyles = System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left
        Dim TR As System.Windows.Forms.AnchorStyles = System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right

        '
        'TabControl_MySyncFolder
        '
        Me.TabControl_MySyncFolder.Location = New System.Drawing.Point(5, 9)
        Me.TabControl_MySyncFolder.Name = "TabControl_MySyncFolder"
        Me.TabControl_MySyncFolder.Size = New System.Drawing.Size(633, 369)
        Me.TabControl_MySyncFolder.TabIndex = 0
        Me.TabControl_MySyncFolder.TabStop = False
        Dim page As LidorSystems.IntegralUI.Containers.TabPage
        For Each page In New LidorSystems.IntegralUI.Containers.TabPage() {Me.TabPage_Status, Me.TabPage_General, Me.TabPage_Account, Me.TabPage_AdvSetting, Me.TabPage_Network, Me.TabPage_Collaboration}
            page.BackColor = System.Drawing.Color.White
            page.Size = New System.Drawing.Size(631, 338)
        Next
        Me.TabPage_Status.Name = "TabPage_Status" : Me.TabPage_Status.Text = "Status"
        Me.TabPage_General.Name = "TabPage_General" : Me.TabPage_General.Text = "General"
        Me.TabPage_Account.Name = "TabPage_Account" : Me.TabPage_Account.Text = "Account"
        Me.TabPage_AdvSetting.Name = "TabPage_AdvSetting" : Me.TabPage_AdvSetting.Text = "Advanced"
        Me.TabPage_Network.Name = "TabPage_Network" : Me.TabPage_Network.Text = "Network"
        Me.TabPage_Collaboration.Name = "TabPage_Collaboration" : Me.TabPage_Collaboration.Text = "Collaboration"
        Me.TabControl_MySyncFolder.Pages.AddRange(New Object() {Me.TabPage_Status, Me.TabPage_General, Me.TabPage_Account, Me.TabPage_AdvSetting, Me.TabPage_Network, Me.TabPage_Collaboration})
        Me.TabControl_MySyncFolder.SelectedPage = Me.TabPage_Status

        '
        'TabPage_Status
        '
        SettingsLayout.SetLabel(Me.Label_SyncNowFileNameL, "Label_SyncNowFileNameL", 25, 15)
        SettingsLayout.SetLabel(Me.Label_SyncNowFileName, "Label_SyncNowFileName", 25, 35)
        Me.Label_SyncNowFileName.AutoSize = False : Me.Label_SyncNowFileName.AutoEllipsis = True
        Me.Label_SyncNowFileName.Size = New System.Drawing.Size(GW, 18)
        Me.ProgressBar_NowSync.Location = New System.Drawing.Point(25, 58) : Me.ProgressBar_NowSync.Name = "ProgressBar_NowSync"
        Me.ProgressBar_NowSync.Size = New System.Drawing.Size(GW - 60, 18)
        SettingsLayout.SetLabel(Me.Label_NowSync_PV, "Label_NowSync_PV", GW - 25, 59)
        SettingsLayout.SetButton(Me.Button_SyncNow, "Button_SyncNow", 25, 85, 160, TL)
        SettingsLayout.SetLabel(Me.Label_Sync10min, "Label_Sync10min", 195, 92)
        'Columns: name, time, path; the code keeps column 2 at the width left over.
        With Me.ListView_LastSyncFile
            .Name = "ListView_LastSyncFile"
            .Location = New System.Drawing.Point(25, 125) : .Size = New System.Drawing.Size(GW, 170)
            .Columns.AddRange(New Object() {SettingsLayout.NewColumn(275), SettingsLayout.NewColumn(135), SettingsLayout.NewColumn(GW - 416)})
        End With
        SettingsLayout.SetLabel(Me.LinkLabel_ProblemFiles, "LinkLabel_ProblemFiles", 25, 305)
        Me.TabPage_Status.Controls.AddRange(New System.Windows.Forms.Control() {Me.Label_SyncNowFileNameL, Me.Label_SyncNowFileName, Me.ProgressBar_NowSync, Me.Label_NowSync_PV, Me.Button_SyncNow, Me.Label_Sync10min, Me.ListView_LastSyncFile, Me.LinkLabel_ProblemFiles})

        '
        'TabPage_General
        '
        With Me.GroupBox_Language
            .Name = "GroupBox_Language" : .Text = ""
            .Location = New System.Drawing.Point(25, 12) : .Size = New System.Drawing.Size(GW, 92)
            .Controls.AddRange(New System.Windows.Forms.Control() {Me.ComboBox_Language, Me.ComboBox_LanguageV, Me.Label_RebootNeed})
        End With
        'Parallel lists: the shown language names and, hidden, their codes.
        SettingsLayout.FillLanguages(Me.ComboBox_Language, Me.ComboBox_LanguageV)
        Me.ComboBox_Language.Location = New System.Drawing.Point(24, 32)
        Me.ComboBox_Language.Size = New System.Drawing.Size(220, 24)
        SettingsLayout.SetLabel(Me.Label_RebootNeed, "Label_RebootNeed", 250, 35)
        With Me.GroupBox_General_SyncSetting
            .Name = "GroupBox_General_SyncSetting" : .Text = ""
            .Location = New System.Drawing.Point(25, 111) : .Size = New System.Drawing.Size(GW, 135)
            .Controls.AddRange(New System.Windows.Forms.Control() {Me.CheckBox_AutoSync, Me.CheckBox_ShowPop, Me.CheckBox_ShowOverlayIcon, Me.CheckBox_CreateShortcut})
        End With
        SettingsLayout.SetLabel(Me.CheckBox_AutoSync, "CheckBox_AutoSync", 14, 25)
        SettingsLayout.SetLabel(Me.CheckBox_ShowPop, "CheckBox_ShowPop", 14, 50)
        SettingsLayout.SetLabel(Me.CheckBox_ShowOverlayIcon, "CheckBox_ShowOverlayIcon", 14, 75)
        SettingsLayout.SetLabel(Me.CheckBox_CreateShortcut, "CheckBox_CreateShortcut", 14, 100)
        Me.TabPage_General.Controls.AddRange(New System.Windows.Forms.Control() {Me.GroupBox_Language, Me.GroupBox_General_SyncSetting})

        '
        'TabPage_Account
        '
        With Me.GroupBox_AccountName
            .Name = "GroupBox_AccountName" : .Text = ""
            .Location = New System.Drawing.Point(25, 12) : .Size = New System.Drawing.Size(GW, 190)
            .Controls.AddRange(New System.Windows.Forms.Control() {Me.Label_AccountName, Me.Label_UsedSpace, Me.Label_TotalSpace, Me.Label_ExpireDate, Me.LinkLabel_BuyNow, Me.Button_Logout, Me.Button_BuyNow})
        End With
        SettingsLayout.SetLabel(Me.Label_AccountName, "Label_AccountName", 22, 29)
        SettingsLayout.SetLabel(Me.Label_UsedSpace, "Label_UsedSpace", 22, 55)
        SettingsLayout.SetLabel(Me.Label_TotalSpace, "Label_TotalSpace", 22, 80)
        SettingsLayout.SetLabel(Me.Label_ExpireDate, "Label_ExpireDate", 22, 105)
        SettingsLayout.SetLabel(Me.LinkLabel_BuyNow, "LinkLabel_BuyNow", 22, 130)
        SettingsLayout.SetButton(Me.Button_Logout, "Button_Logout", GW - 152, 24, 140, TR)
        SettingsLayout.SetButton(Me.Button_BuyNow, "Button_BuyNow", GW - 152, 60, 140, TR)
        Me.Button_BuyNow.Text = "Buy Now"
        With Me.GroupBox_PCInfo
            .Name = "GroupBox_PCInfo" : .Text = ""
            .Location = New System.Drawing.Point(25, 210) : .Size = New System.Drawing.Size(GW, 116)
            .Controls.AddRange(New System.Windows.Forms.Control() {Me.Label_PCName, Me.Label_Version, Me.LinkLabel_ChackUpdate, Me.LinkLabel_GetLog})
        End With
        SettingsLayout.SetLabel(Me.Label_PCName, "Label_PCName", 22, 21)
        SettingsLayout.SetLabel(Me.Label_Version, "Label_Version", 22, 44)
        SettingsLayout.SetLabel(Me.LinkLabel_ChackUpdate, "LinkLabel_ChackUpdate", 23, 67)
        SettingsLayout.SetLabel(Me.LinkLabel_GetLog, "LinkLabel_GetLog", 23, 91)
        Me.TabPage_Account.Controls.AddRange(New System.Windows.Forms.Control() {Me.GroupBox_AccountName, Me.GroupBox_PCInfo})

        '
        'TabPage_AdvSetting
        '
        With Me.GroupBox_SetMySyncFolderPath
            .Name = "GroupBox_SetMySyncFolderPath" : .Text = ""
            .Location = New System.Drawing.Point(25, 12) : .Size = New System.Drawing.Size(GW, 110)
            .Controls.AddRange(New System.Windows.Forms.Control() {Me.TextBox_MySyncFolderPath, Me.Button_Browse, Me.Label_SetMySyncFolderW})
        End With
        SettingsLayout.SetTextBox(Me.TextBox_MySyncFolderPath, "TextBox_MySyncFolderPath", 15, 30)
        Me.TextBox_MySyncFolderPath.Width = GW - 190
        SettingsLayout.SetButton(Me.Button_Browse, "Button_Browse", GW - 165, 27, 150, TR)
        SettingsLayout.SetWideLabel(Me.Label_SetMySyncFolderW, "Label_SetMySyncFolderW", 62, 40, GW)
        With Me.GroupBox_AdvSyncSetting
            .Name = "GroupBox_AdvSyncSetting" : .Text = ""
            .Location = New System.Drawing.Point(25, 130) : .Size = New System.Drawing.Size(GW, 100)
            .Controls.AddRange(New System.Windows.Forms.Control() {Me.Label_AdvSyncSetting, Me.Button_SelectiveSync, Me.PictureBox_AdvSyncSettingW, Me.Label_AdvSyncSettingW})
        End With
        SettingsLayout.SetWideLabel(Me.Label_AdvSyncSetting, "Label_AdvSyncSetting", 25, 40, GW)
        SettingsLayout.SetButton(Me.Button_SelectiveSync, "Button_SelectiveSync", GW - 165, 22, 150, TR)
        SettingsLayout.SetWarning(Me.PictureBox_AdvSyncSettingW, Me.Label_AdvSyncSettingW, "PictureBox_AdvSyncSettingW", "Label_AdvSyncSettingW", GW)
        Me.TabPage_AdvSetting.Controls.AddRange(New System.Windows.Forms.Control() {Me.GroupBox_SetMySyncFolderPath, Me.GroupBox_AdvSyncSetting})

        '
        'TabPage_Network
        '
        With Me.GroupBox_SetupProxy
            .Name = "GroupBox_SetupProxy" : .Text = ""
            .Location = New System.Drawing.Point(25, 11) : .Size = New System.Drawing.Size(GW, 217)
        End With
        SettingsLayout.SetProxyGroup(Me.GroupBox_SetupProxy, Me.RadioButton_AutoProxy, Me.RadioButton_ProxyDisable, Me.RadioButton_Proxy, Me.LinkLabel_ProxyHelp, Me.Label_ProxyUrl, Me.TextBox_ProxyUrl, Me.Label_ProxyPort, Me.TextBox_ProxyPort, Me.Label_ProxyUID, Me.TextBox_ProxyUser, Me.Label_ProxyPWD, Me.TextBox_ProxyPWD, Me.Button_ConnectionTest, GW)
        With Me.GroupBox_UploadSpeed
            .Name = "GroupBox_UploadSpeed" : .Text = ""
            .Location = New System.Drawing.Point(25, 234) : .Size = New System.Drawing.Size(GW, 90)
        End With
        SettingsLayout.SetSpeedGroup(Me.GroupBox_UploadSpeed, Me.Label_SpeedLimit, Me.ComboBox_SpeedLimit, Me.Label_SpeedLimitKB)
        Me.TabPage_Network.Controls.AddRange(New System.Windows.Forms.Control() {Me.GroupBox_SetupProxy, Me.GroupBox_UploadSpeed})

        '
        'TabPage_Collaboration
        '
        SettingsLayout.SetLabel(Me.Label_Collaboration, "Label_Collaboration", 25, 15)
        'Columns: folder and owner, local path, last sync time, state icon (LoadTabCollaboration).
        With Me.ListView_Collaboration
            .Name = "ListView_Collaboration"
            .Location = New System.Drawing.Point(25, 40) : .Size = New System.Drawing.Size(GW, 210)
            .Columns.AddRange(New Object() {SettingsLayout.NewColumn(170), SettingsLayout.NewColumn(220), SettingsLayout.NewColumn(130), SettingsLayout.NewColumn(GW - 526)})
        End With
        SettingsLayout.SetButton(Me.Button_Co_Sync, "Button_Co_Sync", 25, 260, 110, TL)
        Me.Button_Co_Sync.Text = "Sync"
        SettingsLayout.SetButton(Me.Button_Co_StopSync, "Button_Co_StopSync", 145, 260, 110, TL)
        Me.Button_Co_StopSync.Text = "Stop"
        SettingsLayout.SetButton(Me.Button_Co_Remove, "Button_Co_Remove", 265, 260, 110, TL)
        Me.Button_Co_Remove.Text = "Remove"
        SettingsLayout.SetButton(Me.Button_Co_Reflash, "Button_Co_Reflash", 385, 260, 110, TL)
        Me.Button_Co_Reflash.Text = "Refresh"
        SettingsLayout.SetLabel(Me.LinkLabel_Collaboration_LogView, "LinkLabel_Collaboration_LogView", 25, 300)
        Me.TabPage_Collaboration.Controls.AddRange(New System.Windows.Forms.Control() {Me.Label_Collaboration, Me.ListView_Collaboration, Me.Button_Co_Sync, Me.Button_Co_StopSync, Me.Button_Co_Remove, Me.Button_Co_Reflash, Me.LinkLabel_Collaboration_LogView})

        '
        'Buttons below the pages
        '
        SettingsLayout.SetLabel(Me.LinkLabel_Help, "LinkLabel_Help", 28, 400)
        Me.LinkLabel_Help.Text = "Help"
        SettingsLayout.SetButton(Me.Button_Cancel, "Button_Cancel", 332, 395, 140, TL)
        Me.Button_Cancel.Text = "Cancel"
        SettingsLayout.SetButton(Me.Button_OK, "Button_OK", 478, 395, 140, TL)
        Me.Button_OK.Text = "OK"

        '
        'MySyncFolderSetting
        '
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.None
        Me.ClientSize = New System.Drawing.Size(644, 441)
        Me.Controls.AddRange(New System.Windows.Forms.Control() {Me.LinkLabel_Help, Me.Button_Cancel, Me.Button_OK, Me.TabControl_MySyncFolder})
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedSingle
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "MySyncFolderSetting"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "Preferences"
        Me.ResumeLayout(False)
        Me.PerformLayout()
    End Sub

End Class
End Namespace
