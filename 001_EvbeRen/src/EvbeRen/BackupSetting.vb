' Loads the backup settings form: it applies localized wording, icon and fonts, opens the tab
' chosen by ShowTabInFirstRun, marks the backup wizard as run, and fills the Status, Rules,
' Advanced and Schedule pages in that order. It then enables or disables those pages according to
' whether SAPI reports a connection. If the PC limit is exceeded, a warning with the maximum PC
' count is put in Label_W. Most steps sit in Try blocks that swallow exceptions, so a failing step
' leaves the form still loading.
Imports ACCECLib.CacheStructDef
Imports ACCOREStartup.Utils
Imports weldeBex
Imports System.IO
Imports LidorSystems.IntegralUI.Lists
Imports ACCEModuleImp
Imports LidorSystems.IntegralUI.Trees
Imports ACCESettingLib
Imports ACCESettingLib.LitConfig
Imports ACVsWin.errTable
Imports System.Threading
Imports Microsoft.Win32

Namespace EvbeRen
Partial Public Class BackupSetting
    Inherits System.Windows.Forms.Form

    Public Sub New()
        ' Runs before InitializeComponent, so the license is registered before any tab control is
        ' created.
        LidorSystems.IntegralUI.Containers.TabControl.License("XXXX-XXXX-XXXX-XXXX-XXXX-XXXX-XXXX-XXXX")
        InitializeComponent()
    End Sub

    Private WithEvents ReloadSataeTimer As System.Windows.Forms.Timer
    Private WithEvents AccountInfoTimer As System.Windows.Forms.Timer

    ''' <summary>
    ''' Cleared the first time a load finds the backup PC limit exceeded.
    ''' </summary>
    Public RunOnecMsgbox_Pcoverlimit As Boolean = True
    Public Enum ShowTabKind
        Status
        Rules
        Advanced
        Schedule
    End Enum

    Private Sub BackupSetting_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        LoadFormWording()

        If (IO.File.Exists(PF.PicResxPath & "App_Title.ico") = True) Then
            Me.Icon = PF.FileToIconResx(PF.PicResxPath & "App_Title.ico")
        End If

        PF.ChangeFormControlsToSystemDefaultFont(Me)
        ChangeFormControlFontToSystemFortRateOrg(Me)

        ' Any value outside the four enum cases falls back to the Status page, the same as Status
        ' itself.
        If (ShowTabInFirstRun = ShowTabKind.Status) Then
            TabControl_Backup.SelectedPage = TabPage_Status
        ElseIf (ShowTabInFirstRun = ShowTabKind.Rules) Then
            TabControl_Backup.SelectedPage = TabPage_Rules
        ElseIf (ShowTabInFirstRun = ShowTabKind.Advanced) Then
            TabControl_Backup.SelectedPage = TabPage_AdvSetting
        ElseIf (ShowTabInFirstRun = ShowTabKind.Schedule) Then
            TabControl_Backup.SelectedPage = TabPage_Schedule
        Else
            TabControl_Backup.SelectedPage = TabPage_Status
        End If

        Try
            PF.SetFunctionWizardHadRun("BackupSetting", "Backup", "", True)
            PF.IsAgreeService = True '#1471 (因為首選項已刪除, 所以設定為true, 未同意系統會自己處理)
        Catch ex As Exception
        End Try

        LoadTabState()
        LoadTabRule()
        LoadTabAdvSetting()
        LoadTabSchedule()

        ' Setting TopMost on and then off brings the form to the front once without keeping it
        ' above other windows.
        Me.TopMost = True
        Me.TopMost = False

        Button_OK.Text = PF.GetWording("FormFileShare_Button_OK", True)
        Button_Cancel.Text = PF.GetWording("Button_Cancel", True)

        PF.ChangeFormLabelFontToSystemFort(Me)

        TabShowControl()

        ShowHideTab()

        ChangeButtonOKToDisabled()

        Try
            Dim str_Backup_PcOverLimit As String
            If (PF.Backup_BackupPcOverLimit = True) Then
                Label_W.Links.Clear()
                str_Backup_PcOverLimit = ""

                ' The wording holds a %value% placeholder that becomes SAPI.Backup_MaxBackupPC
                ' after two line breaks; if the replacement throws, the placeholder text is shown
                ' unchanged.
                str_Backup_PcOverLimit = vbCrLf & vbCrLf & PF.GetWording("Form_BackupSetup_Fail_2_TransparentRichTextBox_Msg1", True) '%value%
                Try
                    str_Backup_PcOverLimit = str_Backup_PcOverLimit.Replace("%value%", SAPI.Backup_MaxBackupPC)
                Catch ex As Exception
                End Try

                Label_W.Text = str_Backup_PcOverLimit
                Label_W.Tag = ""

                If (RunOnecMsgbox_Pcoverlimit = True) Then
                    RunOnecMsgbox_Pcoverlimit = False
                End If
            End If
        Catch ex As Exception
        End Try
    End Sub

    ''' <summary>
    ''' Enables all four pages only while SAPI is connected, otherwise disables them all.
    ''' </summary>
    Private Sub TabShowControl()
        Try
            If (SAPI.IsConnected()) Then
                TabPage_Status.Enabled = True
                TabPage_Rules.Enabled = True
                TabPage_AdvSetting.Enabled = True
                TabPage_Schedule.Enabled = True

                Try
                    ' Package info is refetched when the capacity is zero or not numeric, so "0"
                    ' or an empty value both call API_GetInfo, while "500" skips it.
                    If (IsNumeric(SAPI.Package_capacity)) Then
                        If (SAPI.Package_capacity = 0) Then
                            SAPI.API_GetInfo()
                        End If
                    Else
                        SAPI.API_GetInfo()
                    End If
                Catch ex As Exception
                End Try
            Else
                TabPage_Status.Enabled = False
                TabPage_Rules.Enabled = False
                TabPage_AdvSetting.Enabled = False
                TabPage_Schedule.Enabled = False
            End If
        Catch ex As Exception
        End Try
    End Sub

End Class
End Namespace
