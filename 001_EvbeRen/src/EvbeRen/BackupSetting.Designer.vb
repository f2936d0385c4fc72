Namespace EvbeRen
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class BackupSetting
    Inherits System.Windows.Forms.Form

    'Form 覆寫 Dispose 以清除元件清單。
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing AndAlso components IsNot Nothing Then
            components.Dispose()
        End If
        MyBase.Dispose(disposing)
    End Sub

    '為 Windows Form 設計工具的必要項
    Private components As System.ComponentModel.IContainer

    Friend WithEvents TabControl_Backup As LidorSystems.IntegralUI.Containers.TabControl
    Friend WithEvents TabPage_Status As LidorSystems.IntegralUI.Containers.TabPage
    Friend WithEvents TabPage_AdvSetting As LidorSystems.IntegralUI.Containers.TabPage
    Friend WithEvents Label_AB_PV As System.Windows.Forms.Label
    Friend WithEvents ProgressBar_AllBackup As LidorSystems.IntegralUI.Controls.ProgressBar
    Friend WithEvents FolderBrowserDialog1 As System.Windows.Forms.FolderBrowserDialog
    Friend WithEvents Button_OK As System.Windows.Forms.Button
    Friend WithEvents Button_Cancel As System.Windows.Forms.Button
    Friend WithEvents LinkLabel_Help As System.Windows.Forms.LinkLabel
    Friend WithEvents Button_PauseBackup As System.Windows.Forms.Button
    Friend WithEvents Label_SyncNowFileNameL As System.Windows.Forms.Label
    Friend WithEvents TabPage_Rules As LidorSystems.IntegralUI.Containers.TabPage
    Friend WithEvents TabPage_Schedule As LidorSystems.IntegralUI.Containers.TabPage
    Friend WithEvents Label_W As System.Windows.Forms.LinkLabel
    Friend WithEvents Label_NowBackupFile As System.Windows.Forms.Label
    Friend WithEvents Label_Backup_NowState As System.Windows.Forms.Label
    Friend WithEvents Label_NB_BackedUp As System.Windows.Forms.Label
    Friend WithEvents Label_NB_PV As System.Windows.Forms.Label
    Friend WithEvents ProgressBar_NowBackup As LidorSystems.IntegralUI.Controls.ProgressBar
    Friend WithEvents Label_NowBackupFileSize As System.Windows.Forms.Label
    Friend WithEvents Label_AB_BackedUp As System.Windows.Forms.Label
    Friend WithEvents Label_AB_BackedUpV As System.Windows.Forms.Label
    Friend WithEvents Label_AB_PendingV As System.Windows.Forms.Label
    Friend WithEvents Label_AB_Pending As System.Windows.Forms.Label
    Friend WithEvents ListView_Rules As LidorSystems.IntegralUI.Lists.ListView
    Friend WithEvents Button_AddFile As System.Windows.Forms.Button
    Friend WithEvents Button_AddFolder As System.Windows.Forms.Button
    Friend WithEvents Label_RulesTitle As System.Windows.Forms.Label
    Friend WithEvents CheckBox_ShowOverlayIcon As LidorSystems.IntegralUI.Controls.CheckBox
    Friend WithEvents CheckBox_ShowPop_BackupFinish As LidorSystems.IntegralUI.Controls.CheckBox
    Friend WithEvents CheckBox_ShowPop_Schedule As LidorSystems.IntegralUI.Controls.CheckBox
    Friend WithEvents CheckBox_ShowPop_NotBackup As LidorSystems.IntegralUI.Controls.CheckBox
    Friend WithEvents TrackBar_ShowPop_NotBackup As System.Windows.Forms.TrackBar
    Friend WithEvents ListBox_FileType As LidorSystems.IntegralUI.Lists.ListBox
    Friend WithEvents Button_Add As System.Windows.Forms.Button
    Friend WithEvents TextBox_FileType As System.Windows.Forms.TextBox
    Friend WithEvents Label_EnterFileType As System.Windows.Forms.Label
    Friend WithEvents Label_FileType As System.Windows.Forms.Label
    Friend WithEvents RadioButton_ScheduleBackup As System.Windows.Forms.RadioButton
    Friend WithEvents RadioButton_ContinousBackup As System.Windows.Forms.RadioButton
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents ComboBox_To As System.Windows.Forms.ComboBox
    Friend WithEvents ComboBox_From As System.Windows.Forms.ComboBox
    Friend WithEvents Label_Shcedule_To As System.Windows.Forms.Label
    Friend WithEvents Label_Shcedule_From As System.Windows.Forms.Label
    Friend WithEvents ListBox_SelectDays As LidorSystems.IntegralUI.Lists.ListBox
    Friend WithEvents Label_NowSync_PV As System.Windows.Forms.Label
    Friend WithEvents Button_SyncNow As System.Windows.Forms.Button
    Friend WithEvents OpenFileDialog1 As System.Windows.Forms.OpenFileDialog
    Public ShowTabInFirstRun As ShowTabKind
    Private loadingSetting As Boolean
End Class
End Namespace
