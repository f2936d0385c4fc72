Namespace EvbeRen
Partial Class AWSNPSetting
    Inherits System.Windows.Forms.Form

    Friend WithEvents TabControl_MySyncFolder As LidorSystems.IntegralUI.Containers.TabControl
    Friend WithEvents FolderBrowserDialog1 As System.Windows.Forms.FolderBrowserDialog
    Friend WithEvents TabPage_Status As LidorSystems.IntegralUI.Containers.TabPage
    Friend WithEvents TabPage_Sync As LidorSystems.IntegralUI.Containers.TabPage
    Friend WithEvents Label_ProxyPWD As System.Windows.Forms.Label
    Friend WithEvents Label_ProxyUID As System.Windows.Forms.Label
    Friend WithEvents Label_ProxyPort As System.Windows.Forms.Label
    Friend WithEvents Label_ProxyUrl As System.Windows.Forms.Label
    Friend WithEvents RadioButton_Proxy As System.Windows.Forms.RadioButton
    Friend WithEvents RadioButton_AutoProxy As System.Windows.Forms.RadioButton
    Friend WithEvents RadioButton_ProxyDisable As System.Windows.Forms.RadioButton
    Friend WithEvents TextBox_ProxyPWD As System.Windows.Forms.TextBox
    Friend WithEvents TextBox_ProxyUser As System.Windows.Forms.TextBox
    Friend WithEvents TextBox_ProxyPort As System.Windows.Forms.TextBox
    Friend WithEvents TextBox_ProxyUrl As System.Windows.Forms.TextBox
    Friend WithEvents LinkLabel_ProxyHelp As System.Windows.Forms.LinkLabel
    Friend WithEvents Button_ConnectionTest As System.Windows.Forms.Button
    Friend WithEvents Label_SpeedLimitKB As System.Windows.Forms.Label
    Friend WithEvents Label_TotalSpace As System.Windows.Forms.Label
    Friend WithEvents Label_UsedSpace As System.Windows.Forms.Label
    Friend WithEvents GroupBox_AccountName As System.Windows.Forms.GroupBox
    Friend WithEvents Button_Logout As System.Windows.Forms.Button
    Friend WithEvents Label_AccountName As System.Windows.Forms.Label
    Friend WithEvents GroupBox_PCInfo As System.Windows.Forms.GroupBox
    Friend WithEvents Label_Version As System.Windows.Forms.Label
    Friend WithEvents Label_PCName As System.Windows.Forms.Label
    Friend WithEvents Label_ExpireDate As System.Windows.Forms.Label
    Friend WithEvents LinkLabel_GetLog As System.Windows.Forms.LinkLabel
    Friend WithEvents GroupBox_SetupProxy As System.Windows.Forms.GroupBox
    Friend WithEvents GroupBox_UploadSpeed As System.Windows.Forms.GroupBox
    Friend WithEvents LinkLabel_ChackUpdate As System.Windows.Forms.LinkLabel
    Friend WithEvents Label_SpeedLimit As System.Windows.Forms.Label
    Friend WithEvents ComboBox_SpeedLimit As System.Windows.Forms.ComboBox
    Friend WithEvents LinkLabel_BuyNow As System.Windows.Forms.LinkLabel
    Friend WithEvents TabPage_General As LidorSystems.IntegralUI.Containers.TabPage
    Friend WithEvents CheckBox_ShowOverlayIcon As LidorSystems.IntegralUI.Controls.CheckBox
    Friend WithEvents GroupBox_Language As System.Windows.Forms.GroupBox
    Friend WithEvents Button_BackupPC As System.Windows.Forms.Button
    Friend WithEvents Label_MaxBackupPC As System.Windows.Forms.Label
    Friend WithEvents Label_NowBackupPC As System.Windows.Forms.Label

    Public Sub New()
        ShowTabInFirstRun = AWSNPSetting.ShowTabKind.General
        loadingSetting = False
        SettingFormWidth = 670
        SettingFormHeight = 550
        GroupD = 15
        LinkLabeHideWording = "Less"
        LinkLabeShowWording = "More"
        bmHomeCloud = New System.Drawing.Bitmap(20, 20)
        imageList_TabIcon = New System.Windows.Forms.ImageList()
        formLoading = True
        last_is_new_user_promote = New System.DateTime(2000, 1, 1)
        LoadNetworkSettingOK = False
        LanguageChange = False
        ShowServiceStateMaxB = 300
        ShowBackupStateMaxB = 300
        ShowMainStateMaxB = 30
        ShowServiceStateMaxS = 2
        ShowBackupStateMaxS = 2
        ShowMainStateMaxS = 1
        ShowServiceStateMax = 10
        ShowBackupStateMax = 10
        ShowMainStateMax = 1
        ShowServiceState_Count = 0
        ShowBackupState_Count = 0
        ShowMainState_Count = 0
        LidorSystems.IntegralUI.Containers.TabControl.License("YOUR-INTEGRALUI-LICENSE-KEY")
        InitializeComponent()
    End Sub

    Friend WithEvents LinkLabel_General_ShowHideAdvSet As System.Windows.Forms.LinkLabel
    Friend WithEvents GroupBox_BackupInfo As System.Windows.Forms.GroupBox
    Friend WithEvents TabPage_Backup As LidorSystems.IntegralUI.Containers.TabPage
    Friend WithEvents Label_BackupStatus As System.Windows.Forms.Label
    Friend WithEvents Label_SyncStauts As System.Windows.Forms.Label
    Friend WithEvents PictureBox_BackupStatus As System.Windows.Forms.PictureBox
    Friend WithEvents PictureBox_SyncStatus As System.Windows.Forms.PictureBox
    Friend WithEvents ListView_LastSyncFile As LidorSystems.IntegralUI.Lists.ListView
    Friend WithEvents LinkLabel_Sync_ShowHideAdvSet As System.Windows.Forms.LinkLabel
    Friend WithEvents GroupBox_AdvSyncSetting As System.Windows.Forms.GroupBox
    Friend WithEvents PictureBox_AdvSyncSettingW As System.Windows.Forms.PictureBox
End Class
End Namespace
