Namespace EvbeRen
Partial Class MySyncFolderSetting
    Inherits System.Windows.Forms.Form

    Friend WithEvents TabControl_MySyncFolder As LidorSystems.IntegralUI.Containers.TabControl
    Friend WithEvents TabPage_Status As LidorSystems.IntegralUI.Containers.TabPage
    Friend WithEvents TabPage_AdvSetting As LidorSystems.IntegralUI.Containers.TabPage
    Friend WithEvents Label_NowSync_PV As System.Windows.Forms.Label
    Friend WithEvents ProgressBar_NowSync As LidorSystems.IntegralUI.Controls.ProgressBar
    Friend WithEvents FolderBrowserDialog1 As System.Windows.Forms.FolderBrowserDialog
    Friend WithEvents Label_SyncNowFileName As System.Windows.Forms.Label
    Friend WithEvents ListView_LastSyncFile As LidorSystems.IntegralUI.Lists.ListView
    Friend WithEvents TabPage_Account As LidorSystems.IntegralUI.Containers.TabPage
    Friend WithEvents Button_OK As System.Windows.Forms.Button
    Friend WithEvents TabPage_Network As LidorSystems.IntegralUI.Containers.TabPage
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
    Friend WithEvents Label_SetMySyncFolderW As System.Windows.Forms.Label
    Friend WithEvents Button_Browse As System.Windows.Forms.Button
    Friend WithEvents TextBox_MySyncFolderPath As System.Windows.Forms.TextBox
    Friend WithEvents Button_Cancel As System.Windows.Forms.Button
    Friend WithEvents LinkLabel_Help As System.Windows.Forms.LinkLabel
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
    Friend WithEvents Button_SyncNow As System.Windows.Forms.Button
    Friend WithEvents Button_BuyNow As System.Windows.Forms.Button
    Friend WithEvents Label_Sync10min As System.Windows.Forms.Label
    Friend WithEvents Label_SyncNowFileNameL As System.Windows.Forms.Label
    Friend WithEvents LinkLabel_ProblemFiles As System.Windows.Forms.LinkLabel
    Friend WithEvents LinkLabel_ChackUpdate As System.Windows.Forms.LinkLabel
    Friend WithEvents Label_SpeedLimit As System.Windows.Forms.Label
    Friend WithEvents ComboBox_SpeedLimit As System.Windows.Forms.ComboBox
    Friend WithEvents TabPage_Collaboration As LidorSystems.IntegralUI.Containers.TabPage
    Friend WithEvents Label_Collaboration As System.Windows.Forms.Label
    Friend WithEvents Button_Co_Remove As System.Windows.Forms.Button
    Friend WithEvents Button_Co_StopSync As System.Windows.Forms.Button
    Friend WithEvents ListView_Collaboration As LidorSystems.IntegralUI.Lists.ListView
    Friend WithEvents Button_Co_Sync As System.Windows.Forms.Button
    Friend WithEvents LinkLabel_Collaboration_LogView As System.Windows.Forms.LinkLabel
    Friend WithEvents Button_Co_Reflash As System.Windows.Forms.Button
    Friend WithEvents LinkLabel_BuyNow As System.Windows.Forms.LinkLabel
    Friend WithEvents TabPage_General As LidorSystems.IntegralUI.Containers.TabPage
    Friend WithEvents GroupBox_AdvSyncSetting As System.Windows.Forms.GroupBox
    Friend WithEvents GroupBox_SetMySyncFolderPath As System.Windows.Forms.GroupBox
End Class
End Namespace
