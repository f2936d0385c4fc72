' Builds the settings window: InitializeComponent creates every control, then places each one by
' fixed coordinates inside its group box, mostly through the SettingsLayout helpers, which name,
' place and size a control from the shared group width. Each helper blanks the control's text, so
' any text must be set after the helper runs. Group boxes get their Tag and starting visibility
' here, and the stacking and the More/Less toggle depend on those values. Dispose releases the
' components container that InitializeComponent creates.
Namespace EvbeRen
Partial Class AWSNPSetting
    Inherits System.Windows.Forms.Form

    'The settings window's control tree: the seven tab pages and their group boxes. Group boxes
    'tagged "1", "2", ... are stacked first and those tagged "H1", "H2", ... under the More/Less
    'link (Tag "HL"), by MoveGroupBoxInPage; the "H" boxes start hidden, as the link starts on More.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        ' Managed parts are released only on an explicit Dispose call, when disposing is True; the
        ' base call comes last, so the form's own resources are freed after its components.
        If disposing AndAlso components IsNot Nothing Then
            components.Dispose()
        End If
        MyBase.Dispose(disposing)
    End Sub

    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Me.TabControl_MySyncFolder = New LidorSystems.IntegralUI.Containers.TabControl()
        Me.TabPage_General = New LidorSystems.IntegralUI.Containers.TabPage()
        Me.TabPage_Status = New LidorSystems.IntegralUI.Containers.TabPage()
        Me.TabPage_Sync = New LidorSystems.IntegralUI.Containers.TabPage()
        Me.TabPage_Backup = New LidorSystems.IntegralUI.Containers.TabPage()
        Me.TabPage_Collaboration = New LidorSystems.IntegralUI.Containers.TabPage()
        Me.TabPage_Team = New LidorSystems.IntegralUI.Containers.TabPage()
        Me.TabPage_Business = New LidorSystems.IntegralUI.Containers.TabPage()
        Me.FolderBrowserDialog1 = New System.Windows.Forms.FolderBrowserDialog()
        Me.Label_PVersion = New System.Windows.Forms.Label()
        'General
        Me.GroupBox_AccountName = New System.Windows.Forms.GroupBox()
        Me.Label_AccountName = New System.Windows.Forms.Label()
        Me.Label_UsedSpace = New System.Windows.Forms.Label()
        Me.Label_TotalSpace = New System.Windows.Forms.Label()
        Me.Label_ExpireDate = New System.Windows.Forms.Label()
        Me.LinkLabel_MoreInfo = New System.Windows.Forms.LinkLabel()
        Me.PictureBox_BuyNow = New System.Windows.Forms.PictureBox()
        Me.LinkLabel_BuyNow = New System.Windows.Forms.LinkLabel()
        Me.Button_Logout = New System.Windows.Forms.Button()
        Me.Button_Chang_Pwd = New System.Windows.Forms.Button()
        Me.GroupBox_BackupInfo = New System.Windows.Forms.GroupBox()
        Me.Label_MaxBackupPC = New System.Windows.Forms.Label()
        Me.Label_NowBackupPC = New System.Windows.Forms.Label()
        Me.Button_BackupPC = New System.Windows.Forms.Button()
        Me.LinkLabel_RestoreSetting = New System.Windows.Forms.LinkLabel()
        Me.GroupBox_PCInfo = New System.Windows.Forms.GroupBox()
        Me.Label_PCName = New System.Windows.Forms.Label()
        Me.Label_Version = New System.Windows.Forms.Label()
        Me.LinkLabel_ChackUpdate = New System.Windows.Forms.LinkLabel()
        Me.LinkLabel_GetLog = New System.Windows.Forms.LinkLabel()
        Me.LinkLabel_General_ShowHideAdvSet = New System.Windows.Forms.LinkLabel()
        Me.GroupBox_Language = New System.Windows.Forms.GroupBox()
        Me.Label_Language = New System.Windows.Forms.Label()
        Me.Button_ChangeLanguage = New System.Windows.Forms.Button()
        Me.ComboBox_Language = New System.Windows.Forms.ComboBox()
        Me.ComboBox_LanguageV = New System.Windows.Forms.ComboBox()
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
        Me.GroupBox_Setting = New System.Windows.Forms.GroupBox()
        Me.CheckBox_AutoRun = New System.Windows.Forms.CheckBox()
        Me.GroupBox_VirusWarning = New System.Windows.Forms.GroupBox()
        Me.LinkLabel_VirusWarning = New System.Windows.Forms.LinkLabel()
        Me.CheckBox_ManyFileDel = New System.Windows.Forms.CheckBox()
        Me.NumericUpDown_ManyFileDel_FileCount = New System.Windows.Forms.NumericUpDown()
        Me.Label_ManyFileDel_Files = New System.Windows.Forms.Label()
        Me.NumericUpDown_ManyFileDel_Secs = New System.Windows.Forms.NumericUpDown()
        Me.Label_ManyFileDel_Secs = New System.Windows.Forms.Label()
        Me.CheckBox_FileExtChange = New System.Windows.Forms.CheckBox()
        Me.Label_FileExtChange = New System.Windows.Forms.Label()
        Me.Button_modify_files_check = New System.Windows.Forms.Button()
        'Status
        Me.PictureBox_SyncStatus = New System.Windows.Forms.PictureBox()
        Me.Label_SyncStauts = New System.Windows.Forms.Label()
        Me.PictureBox_BackupStatus = New System.Windows.Forms.PictureBox()
        Me.Label_BackupStatus = New System.Windows.Forms.Label()
        Me.ListView_LastSyncFile = New LidorSystems.IntegralUI.Lists.ListView()
        Me.LinkLabel_ProblemFiles = New System.Windows.Forms.LinkLabel()
        'Sync
        Me.GroupBox_SetMySyncFolderPath = New System.Windows.Forms.GroupBox()
        Me.Label_MySyncFolder = New System.Windows.Forms.Label()
        Me.Button_ChangeMySyncFolder = New System.Windows.Forms.Button()
        Me.GroupBox_AdvSyncSetting = New System.Windows.Forms.GroupBox()
        Me.Label_AdvSyncSetting = New System.Windows.Forms.Label()
        Me.Button_SelectiveSync = New System.Windows.Forms.Button()
        Me.PictureBox_AdvSyncSettingW = New System.Windows.Forms.PictureBox()
        Me.Label_AdvSyncSettingW = New System.Windows.Forms.Label()
        Me.LinkLabel_Sync_ShowHideAdvSet = New System.Windows.Forms.LinkLabel()
        Me.GroupBox_General_SyncSetting = New System.Windows.Forms.GroupBox()
        Me.CheckBox_AutoSync = New LidorSystems.IntegralUI.Controls.CheckBox()
        Me.CheckBox_ShowPop = New LidorSystems.IntegralUI.Controls.CheckBox()
        Me.CheckBox_ShowOverlayIcon = New LidorSystems.IntegralUI.Controls.CheckBox()
        'Backup
        Me.GroupBox_Rules = New System.Windows.Forms.GroupBox()
        Me.ListView_Rules = New LidorSystems.IntegralUI.Lists.ListView()
        Me.Button_BackupRuleSetting = New System.Windows.Forms.Button()
        Me.LinkLabel_Backup_ShowHideAdvSet = New System.Windows.Forms.LinkLabel()
        Me.GroupBox_BackupNote = New System.Windows.Forms.GroupBox()
        Me.CheckBox_ShowPop_BackupFinish = New LidorSystems.IntegralUI.Controls.CheckBox()
        Me.CheckBox_ShowPop_Schedule = New LidorSystems.IntegralUI.Controls.CheckBox()
        Me.CheckBox_ShowPop_NotBackup = New LidorSystems.IntegralUI.Controls.CheckBox()
        Me.ComboBox_ShowPop_NotBackup = New System.Windows.Forms.ComboBox()
        Me.GroupBox_BackupSchedule = New System.Windows.Forms.GroupBox()
        Me.RadioButton_ContinousBackup = New System.Windows.Forms.RadioButton()
        Me.RadioButton_ScheduleBackup = New System.Windows.Forms.RadioButton()
        Me.Button_ScheduleBackup = New System.Windows.Forms.Button()
        Me.GroupBox_ExcludeFileType = New System.Windows.Forms.GroupBox()
        Me.Label_FileType = New System.Windows.Forms.Label()
        Me.TextBox_FileType = New System.Windows.Forms.TextBox()
        Me.Button_FileType_Add = New System.Windows.Forms.Button()
        Me.Label_EnterFileType = New System.Windows.Forms.Label()
        Me.ListBox_FileType = New LidorSystems.IntegralUI.Lists.ListBox()
        Me.Button_FileType_Delete = New System.Windows.Forms.Button()
        'Collaboration, Team, Business
        Me.GroupBox_SetPath_Collaboration = New System.Windows.Forms.GroupBox()
        Me.Label_Collaboration_Path = New System.Windows.Forms.Label()
        Me.Button_Change_Collaboration = New System.Windows.Forms.Button()
        Me.GroupBox_Sel_Collaboration = New System.Windows.Forms.GroupBox()
        Me.Label_Sel_Collaboration = New System.Windows.Forms.Label()
        Me.Button_Sel_Collaboration = New System.Windows.Forms.Button()
        Me.PictureBox1 = New System.Windows.Forms.PictureBox()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.GroupBox_SetPath_TeamFolder = New System.Windows.Forms.GroupBox()
        Me.Label_TeamFolder_Path = New System.Windows.Forms.Label()
        Me.Button_Change_TeamFolder = New System.Windows.Forms.Button()
        Me.GroupBox_Sel_TeamFolder = New System.Windows.Forms.GroupBox()
        Me.Label_Sel_TeamFolder = New System.Windows.Forms.Label()
        Me.Button_Sel_TeamFolder = New System.Windows.Forms.Button()
        Me.PictureBox2 = New System.Windows.Forms.PictureBox()
        Me.Label2 = New System.Windows.Forms.Label()
        Me.GroupBox_SetPath_BusinessFolder = New System.Windows.Forms.GroupBox()
        Me.Label_BusinessFolder_Path = New System.Windows.Forms.Label()
        Me.Button_Change_BusinessFolder = New System.Windows.Forms.Button()
        Me.GroupBox_Sel_BusinessFolder = New System.Windows.Forms.GroupBox()
        Me.Label_Sel_BusinessFolder = New System.Windows.Forms.Label()
        Me.Button_Sel_BusinessFolder = New System.Windows.Forms.Button()
        Me.PictureBox3 = New System.Windows.Forms.PictureBox()
        Me.Label3 = New System.Windows.Forms.Label()
        Me.GroupBox_Business_Reflash = New System.Windows.Forms.GroupBox()
        Me.Label_Business_Reflash = New System.Windows.Forms.Label()
        Me.Button_Business_Reflash = New System.Windows.Forms.Button()
        Me.SuspendLayout()

        Dim GW As Integer = 612 'group box width; the code sets it to the page width less 40
        Dim TL As System.Windows.Forms.AnchorStyles = System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left
        Dim TR As System.Windows.Forms.AnchorStyles = System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right
        Dim TLR As System.Windows.Forms.AnchorStyles = TL Or System.Windows.Forms.AnchorStyles.Right

        '
        'TabControl_MySyncFolder
        '
        Me.TabControl_MySyncFolder.Anchor = TLR
        Me.TabControl_MySyncFolder.Location = New System.Drawing.Point(0, 0)
        Me.TabControl_MySyncFolder.Name = "TabControl_MySyncFolder"
        Me.TabControl_MySyncFolder.Size = New System.Drawing.Size(654, 510)
        Me.TabControl_MySyncFolder.TabIndex = 0
        Me.TabControl_MySyncFolder.TabStop = False
        Dim page As LidorSystems.IntegralUI.Containers.TabPage
        For Each page In New LidorSystems.IntegralUI.Containers.TabPage() {Me.TabPage_General, Me.TabPage_Status, Me.TabPage_Sync, Me.TabPage_Backup, Me.TabPage_Collaboration, Me.TabPage_Team, Me.TabPage_Business}
            page.BackColor = System.Drawing.Color.White
            page.Size = New System.Drawing.Size(652, 480)
        Next
        'The pages whose "H" group boxes can be shown below the others scroll.
        Me.TabPage_General.AutoScroll = True
        Me.TabPage_Sync.AutoScroll = True
        Me.TabPage_Backup.AutoScroll = True
        Me.TabPage_General.Name = "TabPage_General" : Me.TabPage_General.Text = "General"
        Me.TabPage_Status.Name = "TabPage_Status" : Me.TabPage_Status.Text = "Status"
        Me.TabPage_Sync.Name = "TabPage_Sync" : Me.TabPage_Sync.Text = "Sync"
        Me.TabPage_Backup.Name = "TabPage_Backup" : Me.TabPage_Backup.Text = "Backup"
        Me.TabPage_Collaboration.Name = "TabPage_Collaboration" : Me.TabPage_Collaboration.Text = "Collaboration"
        Me.TabPage_Team.Name = "TabPage_Team" : Me.TabPage_Team.Text = "Team"
        Me.TabPage_Business.Name = "TabPage_Business" : Me.TabPage_Business.Text = "Project space"
        Me.TabControl_MySyncFolder.Pages.AddRange(New Object() {Me.TabPage_General, Me.TabPage_Status, Me.TabPage_Sync, Me.TabPage_Backup, Me.TabPage_Collaboration, Me.TabPage_Team, Me.TabPage_Business})
        Me.TabControl_MySyncFolder.SelectedPage = Me.TabPage_General
        '
        'Label_PVersion (on the form, over the bottom of the tab control; Load and resize set its Top)
        '
        Me.Label_PVersion.Anchor = TR
        Me.Label_PVersion.AutoSize = True
        Me.Label_PVersion.BackColor = System.Drawing.Color.White
        Me.Label_PVersion.Location = New System.Drawing.Point(560, 490)
        Me.Label_PVersion.Name = "Label_PVersion"
        Me.Label_PVersion.Text = "v"

        '
        'TabPage_General
        '
        With Me.GroupBox_AccountName
            .Tag = "1" : .Name = "GroupBox_AccountName" : .Text = "Account"
            .Location = New System.Drawing.Point(20, 12) : .Size = New System.Drawing.Size(GW, 175)
            .Controls.AddRange(New System.Windows.Forms.Control() {Me.Label_AccountName, Me.Label_UsedSpace, Me.Label_TotalSpace, Me.Label_ExpireDate, Me.LinkLabel_MoreInfo, Me.PictureBox_BuyNow, Me.LinkLabel_BuyNow, Me.Button_Logout, Me.Button_Chang_Pwd})
        End With
        SettingsLayout.SetLabel(Me.Label_AccountName, "Label_AccountName", 15, 25)
        SettingsLayout.SetLabel(Me.Label_UsedSpace, "Label_UsedSpace", 15, 50)
        SettingsLayout.SetLabel(Me.Label_TotalSpace, "Label_TotalSpace", 15, 75)
        SettingsLayout.SetLabel(Me.Label_ExpireDate, "Label_ExpireDate", 15, 100)
        Me.Label_ExpireDate.Visible = False ' the window's code only ever hides it
        SettingsLayout.SetLabel(Me.LinkLabel_MoreInfo, "LinkLabel_MoreInfo", 15, 125)
        Me.PictureBox_BuyNow.Location = New System.Drawing.Point(15, 149) : Me.PictureBox_BuyNow.Name = "PictureBox_BuyNow"
        Me.PictureBox_BuyNow.Size = New System.Drawing.Size(16, 16) : Me.PictureBox_BuyNow.TabStop = False
        SettingsLayout.SetLabel(Me.LinkLabel_BuyNow, "LinkLabel_BuyNow", 35, 150)
        SettingsLayout.SetButton(Me.Button_Logout, "Button_Logout", GW - 175, 22, 160, TR)
        SettingsLayout.SetButton(Me.Button_Chang_Pwd, "Button_Chang_Pwd", GW - 175, 58, 160, TR)
        Me.Button_Chang_Pwd.Visible = False

        With Me.GroupBox_BackupInfo
            .Tag = "2" : .Name = "GroupBox_BackupInfo" : .Text = "Backup"
            .Location = New System.Drawing.Point(20, 202) : .Size = New System.Drawing.Size(GW, 130)
            .Controls.AddRange(New System.Windows.Forms.Control() {Me.Label_MaxBackupPC, Me.Label_NowBackupPC, Me.Button_BackupPC, Me.LinkLabel_RestoreSetting})
        End With
        SettingsLayout.SetLabel(Me.Label_MaxBackupPC, "Label_MaxBackupPC", 15, 25)
        SettingsLayout.SetLabel(Me.Label_NowBackupPC, "Label_NowBackupPC", 15, 50)
        SettingsLayout.SetButton(Me.Button_BackupPC, "Button_BackupPC", 15, 72, 160, TL)
        SettingsLayout.SetLabel(Me.LinkLabel_RestoreSetting, "LinkLabel_RestoreSetting", 15, 106)

        With Me.GroupBox_PCInfo
            .Tag = "3" : .Name = "GroupBox_PCInfo" : .Text = ""
            .Location = New System.Drawing.Point(20, 347) : .Size = New System.Drawing.Size(GW, 125)
            .Controls.AddRange(New System.Windows.Forms.Control() {Me.Label_PCName, Me.Label_Version, Me.LinkLabel_ChackUpdate, Me.LinkLabel_GetLog})
        End With
        SettingsLayout.SetLabel(Me.Label_PCName, "Label_PCName", 15, 25)
        SettingsLayout.SetLabel(Me.Label_Version, "Label_Version", 15, 50)
        SettingsLayout.SetLabel(Me.LinkLabel_ChackUpdate, "LinkLabel_ChackUpdate", 15, 75)
        SettingsLayout.SetLabel(Me.LinkLabel_GetLog, "LinkLabel_GetLog", 15, 98)

        SettingsLayout.SetShowHideLink(Me.LinkLabel_General_ShowHideAdvSet, "LinkLabel_General_ShowHideAdvSet", 488)

        With Me.GroupBox_Language
            .Tag = "H1" : .Name = "GroupBox_Language" : .Text = "Language" : .Visible = False
            .Location = New System.Drawing.Point(20, 528) : .Size = New System.Drawing.Size(GW, 65)
            .Controls.AddRange(New System.Windows.Forms.Control() {Me.Label_Language, Me.Button_ChangeLanguage, Me.ComboBox_Language, Me.ComboBox_LanguageV})
        End With
        SettingsLayout.SetLabel(Me.Label_Language, "Label_Language", 15, 30)
        SettingsLayout.SetButton(Me.Button_ChangeLanguage, "Button_ChangeLanguage", GW - 175, 22, 160, TR)
        'The two lists are parallel lookup tables (code and name); the window shows Label_Language.
        SettingsLayout.FillLanguages(Me.ComboBox_Language, Me.ComboBox_LanguageV)
        Me.ComboBox_Language.Visible = False

        With Me.GroupBox_SetupProxy
            .Tag = "H2" : .Name = "GroupBox_SetupProxy" : .Text = "Proxy" : .Visible = False
            .Location = New System.Drawing.Point(20, 608) : .Size = New System.Drawing.Size(GW, 220)
        End With
        SettingsLayout.SetProxyGroup(Me.GroupBox_SetupProxy, Me.RadioButton_AutoProxy, Me.RadioButton_ProxyDisable, Me.RadioButton_Proxy, Me.LinkLabel_ProxyHelp, Me.Label_ProxyUrl, Me.TextBox_ProxyUrl, Me.Label_ProxyPort, Me.TextBox_ProxyPort, Me.Label_ProxyUID, Me.TextBox_ProxyUser, Me.Label_ProxyPWD, Me.TextBox_ProxyPWD, Me.Button_ConnectionTest, GW)

        With Me.GroupBox_UploadSpeed
            .Tag = "H3" : .Name = "GroupBox_UploadSpeed" : .Text = "Upload speed" : .Visible = False
            .Location = New System.Drawing.Point(20, 843) : .Size = New System.Drawing.Size(GW, 85)
        End With
        SettingsLayout.SetSpeedGroup(Me.GroupBox_UploadSpeed, Me.Label_SpeedLimit, Me.ComboBox_SpeedLimit, Me.Label_SpeedLimitKB)

        With Me.GroupBox_Setting
            .Tag = "H4" : .Name = "GroupBox_Setting" : .Text = "" : .Visible = False
            .Location = New System.Drawing.Point(20, 943) : .Size = New System.Drawing.Size(GW, 55)
            .Controls.Add(Me.CheckBox_AutoRun)
        End With
        SettingsLayout.SetLabel(Me.CheckBox_AutoRun, "CheckBox_AutoRun", 20, 22)

        With Me.GroupBox_VirusWarning
            .Tag = "H5" : .Name = "GroupBox_VirusWarning" : .Text = "" : .Visible = False
            .Location = New System.Drawing.Point(20, 1013) : .Size = New System.Drawing.Size(GW, 175)
            .Controls.AddRange(New System.Windows.Forms.Control() {Me.LinkLabel_VirusWarning, Me.CheckBox_ManyFileDel, Me.NumericUpDown_ManyFileDel_FileCount, Me.Label_ManyFileDel_Files, Me.NumericUpDown_ManyFileDel_Secs, Me.Label_ManyFileDel_Secs, Me.CheckBox_FileExtChange, Me.Label_FileExtChange, Me.Button_modify_files_check})
        End With
        'Its links are added by LoadFormWording; the text starts with no link of its own.
        SettingsLayout.SetLabel(Me.LinkLabel_VirusWarning, "LinkLabel_VirusWarning", 15, 25)
        Me.LinkLabel_VirusWarning.LinkArea = New System.Windows.Forms.LinkArea(0, 0)
        SettingsLayout.SetLabel(Me.CheckBox_ManyFileDel, "CheckBox_ManyFileDel", 15, 22)
        Me.NumericUpDown_ManyFileDel_FileCount.Location = New System.Drawing.Point(35, 50)
        Me.NumericUpDown_ManyFileDel_FileCount.Name = "NumericUpDown_ManyFileDel_FileCount"
        Me.NumericUpDown_ManyFileDel_FileCount.Size = New System.Drawing.Size(70, 23)
        Me.NumericUpDown_ManyFileDel_FileCount.Minimum = 1 : Me.NumericUpDown_ManyFileDel_FileCount.Maximum = 100000
        Me.NumericUpDown_ManyFileDel_FileCount.Value = 100
        SettingsLayout.SetLabel(Me.Label_ManyFileDel_Files, "Label_ManyFileDel_Files", 110, 53)
        Me.NumericUpDown_ManyFileDel_Secs.Location = New System.Drawing.Point(235, 50)
        Me.NumericUpDown_ManyFileDel_Secs.Name = "NumericUpDown_ManyFileDel_Secs"
        Me.NumericUpDown_ManyFileDel_Secs.Size = New System.Drawing.Size(70, 23)
        Me.NumericUpDown_ManyFileDel_Secs.Minimum = 1 : Me.NumericUpDown_ManyFileDel_Secs.Maximum = 100000
        Me.NumericUpDown_ManyFileDel_Secs.Value = 100
        SettingsLayout.SetLabel(Me.Label_ManyFileDel_Secs, "Label_ManyFileDel_Secs", 310, 53)
        SettingsLayout.SetLabel(Me.CheckBox_FileExtChange, "CheckBox_FileExtChange", 15, 80)
        SettingsLayout.SetLabel(Me.Label_FileExtChange, "Label_FileExtChange", 35, 105)
        Me.Label_FileExtChange.AutoSize = False : Me.Label_FileExtChange.Size = New System.Drawing.Size(GW - 50, 30)
        SettingsLayout.SetButton(Me.Button_modify_files_check, "Button_modify_files_check", 35, 138, 200, TL)

        Me.TabPage_General.Controls.AddRange(New System.Windows.Forms.Control() {Me.GroupBox_AccountName, Me.GroupBox_BackupInfo, Me.GroupBox_PCInfo, Me.LinkLabel_General_ShowHideAdvSet, Me.GroupBox_Language, Me.GroupBox_SetupProxy, Me.GroupBox_UploadSpeed, Me.GroupBox_Setting, Me.GroupBox_VirusWarning})

        '
        'TabPage_Status
        '
        Me.PictureBox_SyncStatus.BackgroundImageLayout = System.Windows.Forms.ImageLayout.Zoom
        Me.PictureBox_SyncStatus.Location = New System.Drawing.Point(20, 20) : Me.PictureBox_SyncStatus.Name = "PictureBox_SyncStatus"
        Me.PictureBox_SyncStatus.Size = New System.Drawing.Size(24, 24) : Me.PictureBox_SyncStatus.TabStop = False
        SettingsLayout.SetLabel(Me.Label_SyncStauts, "Label_SyncStauts", 55, 24)
        Me.Label_SyncStauts.AutoSize = False : Me.Label_SyncStauts.Size = New System.Drawing.Size(GW - 35, 20)
        Me.PictureBox_BackupStatus.BackgroundImageLayout = System.Windows.Forms.ImageLayout.Zoom
        Me.PictureBox_BackupStatus.Location = New System.Drawing.Point(20, 56) : Me.PictureBox_BackupStatus.Name = "PictureBox_BackupStatus"
        Me.PictureBox_BackupStatus.Size = New System.Drawing.Size(24, 24) : Me.PictureBox_BackupStatus.TabStop = False
        SettingsLayout.SetLabel(Me.Label_BackupStatus, "Label_BackupStatus", 55, 60)
        Me.Label_BackupStatus.AutoSize = False : Me.Label_BackupStatus.Size = New System.Drawing.Size(GW - 35, 20)
        'Columns: kind, name, time, path (ShowRecentFiles); column 1 takes the width left over.
        With Me.ListView_LastSyncFile
            .Name = "ListView_LastSyncFile"
            .Location = New System.Drawing.Point(20, 110) : .Size = New System.Drawing.Size(GW, 300)
            .Columns.AddRange(New Object() {SettingsLayout.NewColumn(90), SettingsLayout.NewColumn(GW - 325), SettingsLayout.NewColumn(140), SettingsLayout.NewColumn(90)})
        End With
        SettingsLayout.SetLabel(Me.LinkLabel_ProblemFiles, "LinkLabel_ProblemFiles", 20, 420)
        Me.LinkLabel_ProblemFiles.AutoSize = False : Me.LinkLabel_ProblemFiles.Size = New System.Drawing.Size(GW, 40)
        Me.TabPage_Status.Controls.AddRange(New System.Windows.Forms.Control() {Me.PictureBox_SyncStatus, Me.Label_SyncStauts, Me.PictureBox_BackupStatus, Me.Label_BackupStatus, Me.ListView_LastSyncFile, Me.LinkLabel_ProblemFiles})

        '
        'TabPage_Sync
        '
        With Me.GroupBox_SetMySyncFolderPath
            .Tag = "1" : .Name = "GroupBox_SetMySyncFolderPath" : .Text = ""
            .Location = New System.Drawing.Point(20, 12) : .Size = New System.Drawing.Size(GW, 70)
            .Controls.AddRange(New System.Windows.Forms.Control() {Me.Label_MySyncFolder, Me.Button_ChangeMySyncFolder})
        End With
        SettingsLayout.SetWideLabel(Me.Label_MySyncFolder, "Label_MySyncFolder", 30, 20, GW)
        SettingsLayout.SetButton(Me.Button_ChangeMySyncFolder, "Button_ChangeMySyncFolder", GW - 175, 22, 160, TR)
        With Me.GroupBox_AdvSyncSetting
            .Tag = "2" : .Name = "GroupBox_AdvSyncSetting" : .Text = ""
            .Location = New System.Drawing.Point(20, 97) : .Size = New System.Drawing.Size(GW, 100)
            .Controls.AddRange(New System.Windows.Forms.Control() {Me.Label_AdvSyncSetting, Me.Button_SelectiveSync, Me.PictureBox_AdvSyncSettingW, Me.Label_AdvSyncSettingW})
        End With
        SettingsLayout.SetWideLabel(Me.Label_AdvSyncSetting, "Label_AdvSyncSetting", 25, 40, GW)
        SettingsLayout.SetButton(Me.Button_SelectiveSync, "Button_SelectiveSync", GW - 175, 22, 160, TR)
        SettingsLayout.SetWarning(Me.PictureBox_AdvSyncSettingW, Me.Label_AdvSyncSettingW, "PictureBox_AdvSyncSettingW", "Label_AdvSyncSettingW", GW)
        SettingsLayout.SetShowHideLink(Me.LinkLabel_Sync_ShowHideAdvSet, "LinkLabel_Sync_ShowHideAdvSet", 214)
        With Me.GroupBox_General_SyncSetting
            .Tag = "H1" : .Name = "GroupBox_General_SyncSetting" : .Text = "" : .Visible = False
            .Location = New System.Drawing.Point(20, 254) : .Size = New System.Drawing.Size(GW, 105)
            .Controls.AddRange(New System.Windows.Forms.Control() {Me.CheckBox_AutoSync, Me.CheckBox_ShowPop, Me.CheckBox_ShowOverlayIcon})
        End With
        SettingsLayout.SetLabel(Me.CheckBox_AutoSync, "CheckBox_AutoSync", 15, 22)
        SettingsLayout.SetLabel(Me.CheckBox_ShowPop, "CheckBox_ShowPop", 15, 48)
        SettingsLayout.SetLabel(Me.CheckBox_ShowOverlayIcon, "CheckBox_ShowOverlayIcon", 15, 74)
        Me.TabPage_Sync.Controls.AddRange(New System.Windows.Forms.Control() {Me.GroupBox_SetMySyncFolderPath, Me.GroupBox_AdvSyncSetting, Me.LinkLabel_Sync_ShowHideAdvSet, Me.GroupBox_General_SyncSetting})

        '
        'TabPage_Backup
        '
        With Me.GroupBox_Rules
            .Tag = "1" : .Name = "GroupBox_Rules" : .Text = ""
            .Location = New System.Drawing.Point(20, 12) : .Size = New System.Drawing.Size(GW, 205)
            .Controls.AddRange(New System.Windows.Forms.Control() {Me.ListView_Rules, Me.Button_BackupRuleSetting})
        End With
        'Columns: path, percentage done (LoadTabRule); column 0 takes the width less 130.
        With Me.ListView_Rules
            .Name = "ListView_Rules"
            .Location = New System.Drawing.Point(10, 22) : .Size = New System.Drawing.Size(GW - 20, 135)
            .Columns.AddRange(New Object() {SettingsLayout.NewColumn(GW - 150), SettingsLayout.NewColumn(110)})
        End With
        SettingsLayout.SetButton(Me.Button_BackupRuleSetting, "Button_BackupRuleSetting", GW - 215, 166, 200, TR)
        SettingsLayout.SetShowHideLink(Me.LinkLabel_Backup_ShowHideAdvSet, "LinkLabel_Backup_ShowHideAdvSet", 234)
        With Me.GroupBox_BackupNote
            .Tag = "H1" : .Name = "GroupBox_BackupNote" : .Text = "" : .Visible = False
            .Location = New System.Drawing.Point(20, 274) : .Size = New System.Drawing.Size(GW, 135)
            .Controls.AddRange(New System.Windows.Forms.Control() {Me.CheckBox_ShowPop_BackupFinish, Me.CheckBox_ShowPop_Schedule, Me.CheckBox_ShowPop_NotBackup, Me.ComboBox_ShowPop_NotBackup})
        End With
        SettingsLayout.SetLabel(Me.CheckBox_ShowPop_BackupFinish, "CheckBox_ShowPop_BackupFinish", 15, 22)
        SettingsLayout.SetLabel(Me.CheckBox_ShowPop_Schedule, "CheckBox_ShowPop_Schedule", 15, 48)
        SettingsLayout.SetLabel(Me.CheckBox_ShowPop_NotBackup, "CheckBox_ShowPop_NotBackup", 15, 74)
        'Days without a backup before the reminder, 1 to 14 (stored in seconds by the code).
        Me.ComboBox_ShowPop_NotBackup.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.ComboBox_ShowPop_NotBackup.Location = New System.Drawing.Point(35, 100) : Me.ComboBox_ShowPop_NotBackup.Name = "ComboBox_ShowPop_NotBackup"
        Me.ComboBox_ShowPop_NotBackup.Size = New System.Drawing.Size(60, 24)
        Me.ComboBox_ShowPop_NotBackup.Items.AddRange(New Object() {"1", "2", "3", "4", "5", "6", "7", "8", "9", "10", "11", "12", "13", "14"})
        With Me.GroupBox_BackupSchedule
            .Tag = "H2" : .Name = "GroupBox_BackupSchedule" : .Text = "" : .Visible = False
            .Location = New System.Drawing.Point(20, 424) : .Size = New System.Drawing.Size(GW, 110)
            .Controls.AddRange(New System.Windows.Forms.Control() {Me.RadioButton_ContinousBackup, Me.RadioButton_ScheduleBackup, Me.Button_ScheduleBackup})
        End With
        SettingsLayout.SetLabel(Me.RadioButton_ContinousBackup, "RadioButton_ContinousBackup", 15, 22)
        SettingsLayout.SetLabel(Me.RadioButton_ScheduleBackup, "RadioButton_ScheduleBackup", 15, 48)
        SettingsLayout.SetButton(Me.Button_ScheduleBackup, "Button_ScheduleBackup", 35, 72, 200, TL)
        With Me.GroupBox_ExcludeFileType
            .Tag = "H3" : .Name = "GroupBox_ExcludeFileType" : .Text = "" : .Visible = False
            .Location = New System.Drawing.Point(20, 549) : .Size = New System.Drawing.Size(GW, 200)
            .Controls.AddRange(New System.Windows.Forms.Control() {Me.Label_FileType, Me.TextBox_FileType, Me.Button_FileType_Add, Me.Label_EnterFileType, Me.ListBox_FileType, Me.Button_FileType_Delete})
        End With
        SettingsLayout.SetLabel(Me.Label_FileType, "Label_FileType", 15, 22)
        SettingsLayout.SetTextBox(Me.TextBox_FileType, "TextBox_FileType", 15, 42)
        Me.TextBox_FileType.Width = 200
        SettingsLayout.SetButton(Me.Button_FileType_Add, "Button_FileType_Add", 225, 40, 100, TL)
        SettingsLayout.SetLabel(Me.Label_EnterFileType, "Label_EnterFileType", 15, 75)
        Me.ListBox_FileType.Location = New System.Drawing.Point(15, 95) : Me.ListBox_FileType.Name = "ListBox_FileType"
        Me.ListBox_FileType.Size = New System.Drawing.Size(200, 95)
        SettingsLayout.SetButton(Me.Button_FileType_Delete, "Button_FileType_Delete", 225, 95, 100, TL)
        Me.TabPage_Backup.Controls.AddRange(New System.Windows.Forms.Control() {Me.GroupBox_Rules, Me.LinkLabel_Backup_ShowHideAdvSet, Me.GroupBox_BackupNote, Me.GroupBox_BackupSchedule, Me.GroupBox_ExcludeFileType})

        '
        'TabPage_Collaboration, TabPage_Team, TabPage_Business: the folder's path and its selective sync
        '
        SettingsLayout.SetFolderPage(Me.TabPage_Collaboration, Me.GroupBox_SetPath_Collaboration, Me.Label_Collaboration_Path, Me.Button_Change_Collaboration, Me.GroupBox_Sel_Collaboration, Me.Label_Sel_Collaboration, Me.Button_Sel_Collaboration, Me.PictureBox1, Me.Label1, GW)
        SettingsLayout.SetFolderPage(Me.TabPage_Team, Me.GroupBox_SetPath_TeamFolder, Me.Label_TeamFolder_Path, Me.Button_Change_TeamFolder, Me.GroupBox_Sel_TeamFolder, Me.Label_Sel_TeamFolder, Me.Button_Sel_TeamFolder, Me.PictureBox2, Me.Label2, GW)
        SettingsLayout.SetFolderPage(Me.TabPage_Business, Me.GroupBox_SetPath_BusinessFolder, Me.Label_BusinessFolder_Path, Me.Button_Change_BusinessFolder, Me.GroupBox_Sel_BusinessFolder, Me.Label_Sel_BusinessFolder, Me.Button_Sel_BusinessFolder, Me.PictureBox3, Me.Label3, GW)
        With Me.GroupBox_Business_Reflash
            .Name = "GroupBox_Business_Reflash" : .Text = ""
            .Location = New System.Drawing.Point(20, 212) : .Size = New System.Drawing.Size(GW, 80)
            .Controls.AddRange(New System.Windows.Forms.Control() {Me.Label_Business_Reflash, Me.Button_Business_Reflash})
        End With
        SettingsLayout.SetWideLabel(Me.Label_Business_Reflash, "Label_Business_Reflash", 25, 40, GW)
        SettingsLayout.SetButton(Me.Button_Business_Reflash, "Button_Business_Reflash", GW - 175, 22, 160, TR)
        Me.TabPage_Business.Controls.Add(Me.GroupBox_Business_Reflash)

        '
        'AWSNPSetting
        '
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.None
        Me.BackColor = System.Drawing.Color.White
        Me.ClientSize = New System.Drawing.Size(654, 511)
        Me.Controls.Add(Me.Label_PVersion)
        Me.Controls.Add(Me.TabControl_MySyncFolder)
        Me.MaximizeBox = False
        Me.Name = "AWSNPSetting"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "Settings"
        Me.ResumeLayout(False)
        Me.PerformLayout()
    End Sub

End Class

''' <summary>Layout steps shared by the settings windows' InitializeComponent (AWSNPSetting, MySyncFolderSetting).</summary>
Friend NotInheritable Class SettingsLayout

    ''' <summary>
    ''' Columns carry only a width. With GW at 612, the recent-files columns sum to 90+287+140+90 =
    ''' 607, five short of the list's width, and the rules columns sum to 462+110 = 572 in a
    ''' 592-wide list.
    ''' </summary>
    Friend Shared Function NewColumn(ByVal width As Integer) As LidorSystems.IntegralUI.Lists.ListViewColumn
        Dim col As New LidorSystems.IntegralUI.Lists.ListViewColumn()
        col.Width = width
        Return col
    End Function

    ''' <summary>
    ''' Sets the name and position and clears Text, so any text a caller wants must be assigned
    ''' after this call. Labels, link labels, check boxes and radio buttons derived from the
    ''' System.Windows.Forms Label or ButtonBase classes size to their text; other controls keep
    ''' their size.
    ''' </summary>
    Friend Shared Sub SetLabel(ByVal ctl As System.Windows.Forms.Control, ByVal name As String, ByVal x As Integer, ByVal y As Integer)
        ctl.Name = name
        ctl.Location = New System.Drawing.Point(x, y)
        ctl.Text = ""
        If TypeOf ctl Is System.Windows.Forms.Label Then
            CType(ctl, System.Windows.Forms.Label).AutoSize = True
        ElseIf TypeOf ctl Is System.Windows.Forms.ButtonBase Then
            CType(ctl, System.Windows.Forms.ButtonBase).AutoSize = True
        End If
    End Sub

    'A label that wraps, beside the buttons on the right of its group box.
    Friend Shared Sub SetWideLabel(ByVal lbl As System.Windows.Forms.Label, ByVal name As String, ByVal y As Integer, ByVal height As Integer, ByVal groupWidth As Integer)
        ' SetLabel turns AutoSize on, so it is turned off again before the fixed Size is set, or
        ' the size would not hold. With a 612 group, the label runs from x 15 to 427, ten pixels
        ' short of the buttons at groupWidth - 175 = 437.
        SetLabel(lbl, name, 15, y)
        lbl.AutoSize = False
        lbl.AutoEllipsis = True
        lbl.Anchor = System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left Or System.Windows.Forms.AnchorStyles.Right
        lbl.Size = New System.Drawing.Size(groupWidth - 200, height)
    End Sub

    ''' <summary>
    ''' Every button is 29 high, and the anchor decides whether it follows the right edge when its
    ''' group box widens. A button at groupWidth - 175 with width 160 ends 15 pixels inside the
    ''' right edge.
    ''' </summary>
    Friend Shared Sub SetButton(ByVal btn As System.Windows.Forms.Button, ByVal name As String, ByVal x As Integer, ByVal y As Integer, ByVal width As Integer, ByVal anchor As System.Windows.Forms.AnchorStyles)
        btn.Name = name
        btn.Anchor = anchor
        btn.Location = New System.Drawing.Point(x, y)
        btn.Size = New System.Drawing.Size(width, 29)
        btn.UseVisualStyleBackColor = True
    End Sub

    ''' <summary>
    ''' Every box is 230 by 23; a caller wanting another width sets it afterwards, as the file-type
    ''' box does with 200.
    ''' </summary>
    Friend Shared Sub SetTextBox(ByVal box As System.Windows.Forms.TextBox, ByVal name As String, ByVal x As Integer, ByVal y As Integer)
        box.Name = name
        box.Location = New System.Drawing.Point(x, y)
        box.Size = New System.Drawing.Size(230, 23)
    End Sub

    'The More/Less link of a page: Tag "HL" while the "H" group boxes are hidden.
    Friend Shared Sub SetShowHideLink(ByVal link As System.Windows.Forms.LinkLabel, ByVal name As String, ByVal y As Integer)
        ' The text is set after SetLabel, which blanks it, and the Tag records the link's starting
        ' More state.
        SetLabel(link, name, 20, y)
        link.Tag = "HL"
        link.Text = "More"
    End Sub

    'A warning sign and its text under a selective-sync description, shown by the code when needed.
    Friend Shared Sub SetWarning(ByVal pic As System.Windows.Forms.PictureBox, ByVal lbl As System.Windows.Forms.Label, ByVal picName As String, ByVal lblName As String, ByVal groupWidth As Integer)
        ' Both parts start hidden and sit at y 72, below a wide label at y 25 that is 40 high and
        ' so ends at 65.
        pic.Name = picName
        pic.Location = New System.Drawing.Point(15, 72)
        pic.Size = New System.Drawing.Size(16, 16)
        pic.TabStop = False
        pic.Visible = False
        SetLabel(lbl, lblName, 35, 73)
        lbl.Visible = False
    End Sub

    ''' <summary>
    ''' Lays out one folder page: the path box at y 12 and the selective-sync box 15 pixels below it
    ''' at 97. Neither box gets a Tag, so neither takes part in the tag-based stacking. Each
    ''' control's own Name is passed back to the helpers, so the names stay as they already were.
    ''' </summary>
    Friend Shared Sub SetFolderPage(ByVal page As LidorSystems.IntegralUI.Containers.TabPage, ByVal pathBox As System.Windows.Forms.GroupBox, ByVal pathLabel As System.Windows.Forms.Label, ByVal changeButton As System.Windows.Forms.Button, ByVal selBox As System.Windows.Forms.GroupBox, ByVal selLabel As System.Windows.Forms.Label, ByVal selButton As System.Windows.Forms.Button, ByVal warnPic As System.Windows.Forms.PictureBox, ByVal warnLabel As System.Windows.Forms.Label, ByVal groupWidth As Integer)
        pathBox.Location = New System.Drawing.Point(20, 12)
        pathBox.Size = New System.Drawing.Size(groupWidth, 70)
        pathBox.Controls.AddRange(New System.Windows.Forms.Control() {pathLabel, changeButton})
        SetWideLabel(pathLabel, pathLabel.Name, 30, 20, groupWidth)
        SetButton(changeButton, changeButton.Name, groupWidth - 175, 22, 160, System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right)
        selBox.Location = New System.Drawing.Point(20, 97)
        selBox.Size = New System.Drawing.Size(groupWidth, 100)
        selBox.Controls.AddRange(New System.Windows.Forms.Control() {selLabel, selButton, warnPic, warnLabel})
        SetWideLabel(selLabel, selLabel.Name, 25, 40, groupWidth)
        SetButton(selButton, selButton.Name, groupWidth - 175, 22, 160, System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right)
        SetWarning(warnPic, warnLabel, warnPic.Name, warnLabel.Name, groupWidth)
        page.Controls.AddRange(New System.Windows.Forms.Control() {pathBox, selBox})
    End Sub
    'The parallel language lists: the shown names and, hidden, their codes at the same indexes.
    Friend Shared Sub FillLanguages(ByVal names As System.Windows.Forms.ComboBox, ByVal codes As System.Windows.Forms.ComboBox)
        ' The two lists hold eleven entries each and are matched by index only, such as Japanese
        ' at index 4 with ja-jp, so a language must be added to both lists at the same position.
        names.Name = "ComboBox_Language"
        names.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        names.Items.AddRange(New Object() {"English", "French  (Français)", "German (Deutsch)", "Italian (Italiano)", "Japanese (日本語)", "Korean  (한국의)", "Portuguese (Português)", "Russian (Pусский)", "Simplify Chinese  (简体中文)", "Spanish (Español)", "Traditional Chinese (繁體中文)"})
        codes.Name = "ComboBox_LanguageV"
        codes.Visible = False
        codes.Items.AddRange(New Object() {"en-us", "fr-fr", "de-de", "it-it", "ja-jp", "ko-kr", "pt-pt", "ru-ru", "zh-cn", "es-es", "zh-tw"})
    End Sub

    'Proxy choice (automatic, none, manual with address, port, user and password) and the connection test.
    Friend Shared Sub SetProxyGroup(ByVal group As System.Windows.Forms.GroupBox, ByVal autoProxy As System.Windows.Forms.RadioButton, ByVal noProxy As System.Windows.Forms.RadioButton, ByVal manualProxy As System.Windows.Forms.RadioButton, ByVal help As System.Windows.Forms.LinkLabel, ByVal urlLabel As System.Windows.Forms.Label, ByVal url As System.Windows.Forms.TextBox, ByVal portLabel As System.Windows.Forms.Label, ByVal port As System.Windows.Forms.TextBox, ByVal userLabel As System.Windows.Forms.Label, ByVal user As System.Windows.Forms.TextBox, ByVal pwdLabel As System.Windows.Forms.Label, ByVal pwd As System.Windows.Forms.TextBox, ByVal test As System.Windows.Forms.Button, ByVal groupWidth As Integer)
        ' The controls are added to the group before they are placed, so their coordinates are
        ' relative to the group box. The address and user fields sit in a left column at x 47 and
        ' end at 277, before the right column's labels at 324. Only the password box masks its
        ' input.
        group.Controls.AddRange(New System.Windows.Forms.Control() {autoProxy, noProxy, manualProxy, help, urlLabel, url, portLabel, port, userLabel, user, pwdLabel, pwd, test})
        SetLabel(autoProxy, "RadioButton_AutoProxy", 24, 22)
        SetLabel(noProxy, "RadioButton_ProxyDisable", 24, 46)
        SetLabel(manualProxy, "RadioButton_Proxy", 24, 70)
        SetLabel(help, "LinkLabel_ProxyHelp", 41, 93)
        SetLabel(urlLabel, "Label_ProxyUrl", 45, 114)
        SetTextBox(url, "TextBox_ProxyUrl", 47, 132)
        SetLabel(portLabel, "Label_ProxyPort", 324, 114)
        SetTextBox(port, "TextBox_ProxyPort", 326, 132)
        SetLabel(userLabel, "Label_ProxyUID", 45, 162)
        SetTextBox(user, "TextBox_ProxyUser", 47, 180)
        SetLabel(pwdLabel, "Label_ProxyPWD", 324, 162)
        SetTextBox(pwd, "TextBox_ProxyPWD", 326, 180)
        pwd.UseSystemPasswordChar = True
        ' The test button is 180 wide at groupWidth - 195, so it ends 15 pixels inside the edge,
        ' like the other right-side buttons.
        SetButton(test, "Button_ConnectionTest", groupWidth - 195, 22, 180, System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right)
    End Sub

    'Upload speed limit: the list of presets that the code fills, in KB/s.
    Friend Shared Sub SetSpeedGroup(ByVal group As System.Windows.Forms.GroupBox, ByVal label As System.Windows.Forms.Label, ByVal speed As System.Windows.Forms.ComboBox, ByVal unit As System.Windows.Forms.Label)
        ' SetLabel blanks the unit label, so its KB/s text is set last. The speed box is a
        ' drop-down list, so only the listed presets can be chosen.
        group.Controls.AddRange(New System.Windows.Forms.Control() {label, speed, unit})
        SetLabel(label, "Label_SpeedLimit", 21, 27)
        speed.Name = "ComboBox_SpeedLimit"
        speed.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        speed.Location = New System.Drawing.Point(22, 49)
        speed.Size = New System.Drawing.Size(121, 24)
        SetLabel(unit, "Label_SpeedLimitKB", 148, 53)
        unit.Text = "KB/s"
    End Sub
End Class
End Namespace
