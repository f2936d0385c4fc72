Namespace EvbeRen
Partial Class AWSNPSetting
    Inherits System.Windows.Forms.Form

    Friend WithEvents Label_AdvSyncSettingW As Label
    Friend WithEvents Button_SelectiveSync As Button
    Friend WithEvents Label_AdvSyncSetting As Label
    Friend WithEvents GroupBox_SetMySyncFolderPath As GroupBox
    Friend WithEvents GroupBox_General_SyncSetting As GroupBox
    Friend WithEvents CheckBox_ShowPop As LidorSystems.IntegralUI.Controls.CheckBox
    Friend WithEvents CheckBox_AutoSync As LidorSystems.IntegralUI.Controls.CheckBox
    Friend WithEvents ListView_Rules As LidorSystems.IntegralUI.Lists.ListView
    Friend WithEvents LinkLabel_Backup_ShowHideAdvSet As LinkLabel
    Friend WithEvents GroupBox_BackupNote As GroupBox
    Friend WithEvents CheckBox_ShowPop_BackupFinish As LidorSystems.IntegralUI.Controls.CheckBox
    Friend WithEvents CheckBox_ShowPop_Schedule As LidorSystems.IntegralUI.Controls.CheckBox
    Friend WithEvents CheckBox_ShowPop_NotBackup As LidorSystems.IntegralUI.Controls.CheckBox
    Friend WithEvents GroupBox_BackupSchedule As GroupBox
    Friend WithEvents RadioButton_ScheduleBackup As RadioButton
    Friend WithEvents RadioButton_ContinousBackup As RadioButton
    Friend WithEvents GroupBox_ExcludeFileType As GroupBox
    Friend WithEvents Button_ScheduleBackup As Button
    Friend WithEvents ComboBox_ShowPop_NotBackup As ComboBox
    Friend WithEvents Button_FileType_Delete As Button
    Friend WithEvents ListBox_FileType As LidorSystems.IntegralUI.Lists.ListBox
    Friend WithEvents Button_FileType_Add As Button
    Friend WithEvents TextBox_FileType As TextBox
    Friend WithEvents Label_EnterFileType As Label
    Friend WithEvents Label_FileType As Label
    Friend WithEvents GroupBox_Rules As GroupBox
    Friend WithEvents Button_ChangeLanguage As Button
    Friend WithEvents Label_Language As Label
    Friend WithEvents ComboBox_LanguageV As ComboBox
    Friend WithEvents ComboBox_Language As ComboBox
    Friend WithEvents Label_MySyncFolder As Label
    Friend WithEvents Button_ChangeMySyncFolder As Button
    Friend WithEvents Button_BackupRuleSetting As Button
    Friend WithEvents LinkLabel_ProblemFiles As LinkLabel
    Friend WithEvents Label_PVersion As Label
    Friend WithEvents LinkLabel_RestoreSetting As LinkLabel
    Friend WithEvents TabPage_Collaboration As LidorSystems.IntegralUI.Containers.TabPage
    Friend WithEvents GroupBox_Sel_Collaboration As GroupBox
    Friend WithEvents PictureBox1 As PictureBox
    Friend WithEvents Label1 As Label
    Friend WithEvents Button_Sel_Collaboration As Button
    Friend WithEvents Label_Sel_Collaboration As Label
    Friend WithEvents GroupBox_SetPath_Collaboration As GroupBox
    Friend WithEvents Button_Change_Collaboration As Button
    Friend WithEvents Label_Collaboration_Path As Label
    Friend WithEvents TabPage_Team As LidorSystems.IntegralUI.Containers.TabPage
    Friend WithEvents GroupBox_Sel_TeamFolder As GroupBox
    Friend WithEvents PictureBox2 As PictureBox
    Friend WithEvents Label2 As Label
    Friend WithEvents Button_Sel_TeamFolder As Button
    Friend WithEvents Label_Sel_TeamFolder As Label
    Friend WithEvents GroupBox_SetPath_TeamFolder As GroupBox
    Friend WithEvents Button_Change_TeamFolder As Button
    Friend WithEvents Label_TeamFolder_Path As Label
    Friend WithEvents TabPage_Business As LidorSystems.IntegralUI.Containers.TabPage
End Class
End Namespace
