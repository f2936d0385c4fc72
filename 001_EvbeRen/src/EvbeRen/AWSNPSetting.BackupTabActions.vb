' Provides the event handlers behind the backup tab and the form's load step: removing excluded
' file types, choosing between continuous and scheduled backup, opening the rule and schedule
' dialogs, and toggling the "more/less settings" links on three tab pages. Each toggle changes
' which group boxes are visible and then calls MoveGroupBoxInPage, which restacks the visible
' boxes vertically. The layout depends on Tag values: numeric tags for basic boxes, "H"-prefixed
' tags for advanced ones, and "HL"/"HLON" on the link label. Settings changes go to PF, and
' several of them are followed by PF.KillRunningAWSservice. Load scales the form by the system
' font rate, selects the starting tab and lays out the pages.
Imports LidorSystems.IntegralUI.Lists

Namespace EvbeRen
Partial Public Class AWSNPSetting
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Rebuilds the exclude list from every item except the selected one, removes that item from
    ''' the list box, then stores the list and calls KillRunningAWSservice. For example, with items
    ''' "tmp", "log", "bak" and "log" selected, the result is "tmp" &amp; split char &amp; "bak". If
    ''' nothing is selected, every item is kept.
    ''' </summary>
    Private Sub Button_FileType_Delete_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles Button_FileType_Delete.Click
        Try
            Dim LcItem As ListBoxItem
            Dim NewExcludeFileType As String = ""

            For Each LcItem In ListBox_FileType.Items
                Try
                    If Not LcItem Is ListBox_FileType.SelectedItem Then
                        ' The separator is added only after the first kept item, so the result
                        ' never starts or ends with the split char.
                        NewExcludeFileType &= IIf(NewExcludeFileType = "", "", PF.Backup_ExcludeFileType_SplitChar) & LcItem.Text
                    End If
                Catch ex As Exception

                End Try
            Next
            ' The string is built in the loop above, before any item is removed, so the saved list
            ' keeps the original order.
            Try
                For Each LcItem In ListBox_FileType.Items
                    Try
                        If LcItem Is ListBox_FileType.SelectedItem Then
                            LcItem.Remove()
                        End If
                    Catch ex As Exception

                    End Try
                Next
            Catch ex As Exception

            End Try
            ' The new list is saved even if a removal failed, because those errors are swallowed
            ' above.
            PF.Backup_ExcludeFileType = NewExcludeFileType
            PF.KillRunningAWSservice()
        Catch ex As Exception

        End Try
    End Sub
    ''' <summary>
    ''' Both radio handlers use the same rule: the schedule button and DisableBackupAutomation both
    ''' follow whether scheduled backup is checked. Continuous backup leaves both False.
    ''' </summary>
    Private Sub RadioButton_ContinousBackup_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles RadioButton_ContinousBackup.Click
        'Set scheduled backup button
        Button_ScheduleBackup.Enabled = RadioButton_ScheduleBackup.Checked
        Try
            ' Choosing scheduled backup sets DisableBackupAutomation to True.
            PF.DisableBackupAutomation = RadioButton_ScheduleBackup.Checked
        Catch ex As Exception

        End Try
    End Sub
    Private Sub RadioButton_ScheduleBackup_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles RadioButton_ScheduleBackup.Click
        'Set scheduled backup button
        Button_ScheduleBackup.Enabled = RadioButton_ScheduleBackup.Checked
        Try
            PF.DisableBackupAutomation = RadioButton_ScheduleBackup.Checked
        Catch ex As Exception

        End Try
    End Sub
    Private Sub Button_BackupRuleSetting_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button_BackupRuleSetting.Click
        ' The button stays disabled while the dialog is open, which blocks a second click from
        ' opening another dialog.
        Button_BackupRuleSetting.Enabled = False
        ' Only a True result from the dialog commits changes: the rule tab is reloaded, backup is
        ' enabled, sync-only mode is turned off, the backup DB is flagged for reload and
        ' KillRunningAWSservice is called.
        If ShowEditBackupRuleForm() = True Then
            LoadTabRule()
            PF.Backup_Enable = True
            PF.SyncOnly = False
            PF.SetBackup_DBNeedReload(True)
            PF.KillRunningAWSservice()
        End If
        Button_BackupRuleSetting.Enabled = True
    End Sub
    Private Sub Button_ScheduleBackup_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button_ScheduleBackup.Click
        'Set scheduled backup time
        Button_ScheduleBackup.Enabled = False
        ' Only when the schedule dialog returns True is the advanced backup tab reloaded to show
        ' the new times.
        If ShowScheduleBackupForm() = True Then
            LoadTabBackupAdvSetting()
        End If
        Button_ScheduleBackup.Enabled = True
    End Sub

    ''' <summary>
    ''' Stacks a page's visible group boxes top to bottom, starting at 12 with a GroupD gap between
    ''' boxes. Boxes tagged "1", "2", … go first, then the show/hide link label 2 pixels lower, then
    ''' boxes tagged "H1", "H2", … starting 40 pixels below the label's top. Hidden boxes take no
    ''' space. For example, a visible box "1" of height 100 is placed at 12, and the next visible
    ''' numbered box at 112 + GroupD.
    ''' </summary>
    Private Sub MoveGroupBoxInPage(ByRef page As Control)
        Dim ctl As Control
        Dim LinkLabelShowHide As LinkLabel = Nothing
        Dim TmpLoc As Long = 0
        Dim TmpGrb As GroupBox
        Dim gbs As ArrayList
        Dim FirstG As Integer
        Dim Group As Integer
        Try
            ' The first LinkLabel whose tag starts with "HL" is used, so both "HL" and "HLON"
            ' match. If link labels exist but none has such a tag, the last one seen is used.
            For Each ctl In page.Controls
                If TypeOf (ctl) Is LinkLabel Then
                    LinkLabelShowHide = ctl
                    If Trim(LinkLabelShowHide.Tag & "").StartsWith("HL") Then
                        Exit For
                    End If
                End If
            Next
            If LinkLabelShowHide Is Nothing Then Exit Sub
            gbs = New ArrayList
            FirstG = 12
            ' Tags are tried in order 1, 2, 3 … up to the control count, which sets the display
            ' order. Only the first group box matching each number is taken.
            For Group = 1 To page.Controls.Count
                Dim IsLoadOK As Boolean = False
                For Each ctl In page.Controls
                    If TypeOf (ctl) Is GroupBox Then
                        TmpGrb = ctl
                        Try
                            If Trim(TmpGrb.Tag & "") = Trim(Group & "") Then
                                IsLoadOK = True
                                If TmpGrb.Visible Then
                                    gbs.Add(TmpGrb)
                                End If
                            End If
                        Catch ex As Exception

                        End Try
                    End If
                    If IsLoadOK Then Exit For
                Next
            Next
            If gbs.Count > 0 Then
                For Group = 0 To gbs.Count - 1
                    CType(gbs(Group), GroupBox).Top = FirstG
                    TmpLoc = CType(gbs(Group), GroupBox).Height
                    FirstG += CType(gbs(Group), GroupBox).Height + GroupD
                Next
                gbs.Clear()
            End If
            ' The two-pixel gap and the 40-pixel offset below set where the advanced section
            ' starts relative to the link label.
            FirstG += 2
            LinkLabelShowHide.Top = FirstG
            TmpLoc = LinkLabelShowHide.Height
            FirstG += 40

            For Group = 1 To page.Controls.Count
                Dim LoadCtrlOk As Boolean = False
                For Each ctl In page.Controls
                    If TypeOf (ctl) Is GroupBox Then
                        TmpGrb = ctl
                        Try
                            ' Advanced boxes are matched as "H" plus the number, for example "H2".
                            If Trim(TmpGrb.Tag & "") = "H" & Group Then
                                LoadCtrlOk = True
                                If TmpGrb.Visible Then
                                    gbs.Add(TmpGrb)
                                End If
                            End If
                        Catch ex As Exception

                        End Try
                    End If
                    If LoadCtrlOk Then Exit For
                Next
            Next
            If gbs.Count > 0 Then
                For Group = 0 To gbs.Count - 1
                    CType(gbs(Group), GroupBox).Top = FirstG
                    TmpLoc = CType(gbs(Group), GroupBox).Height
                    FirstG += CType(gbs(Group), GroupBox).Height + GroupD
                Next
                gbs.Clear()
            End If
            gbs = Nothing
        Catch ex As Exception

        End Try
    End Sub
    Private Sub LinkLabel_General_ShowHideAdvSet_LinkClicked(ByVal sender As System.Object, ByVal e As System.Windows.Forms.LinkLabelLinkClickedEventArgs) Handles LinkLabel_General_ShowHideAdvSet.LinkClicked
        'Show and Hide Advanced Sync Setting 
        If Trim(LinkLabel_General_ShowHideAdvSet.Tag & "") = "HL" Then
            LinkLabel_General_ShowHideAdvSet.Text = LinkLabeHideWording
            LinkLabel_General_ShowHideAdvSet.Tag = "HLON"
            GroupBox_Language.Visible = True
            ' DoEvents between visibility changes lets the form process pending messages before
            ' the next change.
            System.Windows.Forms.Application.DoEvents()
            SetGroupBox_SetupProxy_Visible(True)
            System.Windows.Forms.Application.DoEvents()

            GroupBox_UploadSpeed.Visible = True
            ' GroupBox_Setting is hidden in both branches.
            GroupBox_Setting.Visible = False
            ' The virus warning box appears only when PF reports ransomware detection as True.
            If PF.GetPrivateClientRansomwareDetection = True Then
                GroupBox_VirusWarning.Visible = True
            Else
                GroupBox_VirusWarning.Visible = False
            End If
            System.Windows.Forms.Application.DoEvents()
        Else
            LinkLabel_General_ShowHideAdvSet.Text = LinkLabeShowWording
            LinkLabel_General_ShowHideAdvSet.Tag = "HL"
            GroupBox_UploadSpeed.Visible = False
            SetGroupBox_SetupProxy_Visible(False)
            GroupBox_Language.Visible = False
            GroupBox_Setting.Visible = False
            GroupBox_VirusWarning.Visible = False
            System.Windows.Forms.Application.DoEvents()
        End If
        ' Relayout runs after the visibility changes so that hidden boxes leave no gaps. The
        ' selected page is then assigned back to the tab control.
        With TabControl_MySyncFolder
            Dim pag As System.Windows.Forms.Control = .SelectedPage
            MoveGroupBoxInPage(pag)
            .SelectedPage = pag
        End With
    End Sub
    Private Sub LinkLabel_Sync_ShowHideAdvSet_LinkClicked(ByVal sender As System.Object, ByVal e As System.Windows.Forms.LinkLabelLinkClickedEventArgs) Handles LinkLabel_Sync_ShowHideAdvSet.LinkClicked
        'Show and Hide Advanced Sync Setting 
        If Trim(LinkLabel_Sync_ShowHideAdvSet.Tag & "") = "HL" Then
            LinkLabel_Sync_ShowHideAdvSet.Text = LinkLabeHideWording
            LinkLabel_Sync_ShowHideAdvSet.Tag = "HLON"
            GroupBox_General_SyncSetting.Visible = True
            System.Windows.Forms.Application.DoEvents()
        Else
            LinkLabel_Sync_ShowHideAdvSet.Text = LinkLabeShowWording
            LinkLabel_Sync_ShowHideAdvSet.Tag = "HL"
            GroupBox_General_SyncSetting.Visible = False
            System.Windows.Forms.Application.DoEvents()
        End If
        With TabControl_MySyncFolder
            Dim pag As System.Windows.Forms.Control = .SelectedPage
            MoveGroupBoxInPage(pag)
            .SelectedPage = pag
        End With
    End Sub
    Private Sub LinkLabel_Backup_ShowHideAdvSet_LinkClicked(ByVal sender As System.Object, ByVal e As System.Windows.Forms.LinkLabelLinkClickedEventArgs) Handles LinkLabel_Backup_ShowHideAdvSet.LinkClicked
        'Show and Hide Advanced Sync Setting 
        If Trim(LinkLabel_Backup_ShowHideAdvSet.Tag & "") = "HL" Then
            LinkLabel_Backup_ShowHideAdvSet.Text = LinkLabeHideWording
            LinkLabel_Backup_ShowHideAdvSet.Tag = "HLON"
            GroupBox_BackupNote.Visible = True
            System.Windows.Forms.Application.DoEvents()
            GroupBox_BackupSchedule.Visible = True
            System.Windows.Forms.Application.DoEvents()
            GroupBox_ExcludeFileType.Visible = True
        Else
            LinkLabel_Backup_ShowHideAdvSet.Text = LinkLabeShowWording
            LinkLabel_Backup_ShowHideAdvSet.Tag = "HL"
            GroupBox_ExcludeFileType.Visible = False
            System.Windows.Forms.Application.DoEvents()
            GroupBox_BackupSchedule.Visible = False
            System.Windows.Forms.Application.DoEvents()
            GroupBox_BackupNote.Visible = False
            System.Windows.Forms.Application.DoEvents()
        End If
        With TabControl_MySyncFolder
            Dim pag As System.Windows.Forms.Control = .SelectedPage
            MoveGroupBoxInPage(pag)
            .SelectedPage = pag
        End With
    End Sub

    Private Sub ASUSWSSyncFolder_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        ' The tab control stays disabled and the cursor stays busy until loading ends. Both are
        ' restored after the outer Try, so they run even if loading fails.
        Me.TabControl_MySyncFolder.Enabled = False
        Me.Cursor = Cursors.WaitCursor
        Try
            Try
                ' Size is multiplied by the OS font rate; for example, a width of 600 at rate 1.25
                ' becomes 750.
                Me.Width = SettingFormWidth * PF.GetOperatingSystemFontRate()
                Me.Height = SettingFormHeight * PF.GetOperatingSystemFontRate()
            Catch ex As Exception

            End Try

            LoadFormWording()

            Try
                ' The title icon is loaded only if the file exists in PicResxPath; otherwise the
                ' current icon is kept.
                If System.IO.File.Exists(PF.PicResxPath & "App_Title.ico") Then
                    Dim OKIco As System.Drawing.Icon = New System.Drawing.Icon(PF.PicResxPath & "App_Title.ico")
                    Me.Icon = OKIco
                End If
            Catch ex As Exception

            End Try

            Call PF.ChangeFormControlsToSystemDefaultFont(Me)
            ' Scaling by (1, rate) stretches only heights. The loop below scales every page except
            ' the currently selected one.
            Dim SF As New SizeF(1, PF.GetOperatingSystemFontRate())
            Dim pg As LidorSystems.IntegralUI.Containers.TabPage
            Me.TabControl_MySyncFolder.Scale(SF)
            For Each pg In Me.TabControl_MySyncFolder.Pages
                Try
                    If Not pg Is Me.TabControl_MySyncFolder.SelectedPage Then
                        pg.Scale(SF)
                    End If
                Catch ex As Exception

                End Try
            Next
            ChangeFormControlFontToSystemFortRateOrg(Me)

            ' These two wordings are reused by all three show/hide link handlers.
            LinkLabeHideWording = PF.GetWording("TabPage_LessSetting", True)
            LinkLabeShowWording = PF.GetWording("TabPage_MoreSetting", True)

            Try
                ' Any value not matched here, including an unexpected one, falls back to the
                ' General tab.
                If Me.ShowTabInFirstRun = ShowTabKind.General Then
                    Me.TabControl_MySyncFolder.SelectedPage = Me.TabPage_General
                ElseIf Me.ShowTabInFirstRun = ShowTabKind.Status Then
                    Me.TabControl_MySyncFolder.SelectedPage = Me.TabPage_Status
                ElseIf Me.ShowTabInFirstRun = ShowTabKind.Sync Then
                    Me.TabControl_MySyncFolder.SelectedPage = Me.TabPage_Sync
                ElseIf Me.ShowTabInFirstRun = ShowTabKind.Backup Then
                    Me.TabControl_MySyncFolder.SelectedPage = Me.TabPage_Backup
                Else
                    Me.TabControl_MySyncFolder.SelectedPage = Me.TabPage_General
                End If
            Catch ex As Exception

            End Try

            Try
                ' All three links start with the "more" wording.
                Me.LinkLabel_General_ShowHideAdvSet.Text = LinkLabeShowWording
                Me.LinkLabel_Sync_ShowHideAdvSet.Text = LinkLabeShowWording
                Me.LinkLabel_Backup_ShowHideAdvSet.Text = LinkLabeShowWording
            Catch ex As Exception

            End Try

            LoadTabGeneral()
            Me.Label_PVersion.Text = "v " & PF.ClientVersion
            ' The version label sits 20 pixels above the bottom of the tab control's height.
            Me.Label_PVersion.Top = Me.TabControl_MySyncFolder.Height - 20

            If PF.CreateMySyncFolderShortcut = False Then
                DeleteMySyncFolderSC()
            End If
            ' Toggling TopMost on and then off brings the window to the front without keeping it
            ' above other windows.
            Me.TopMost = True
            Me.TopMost = False
            Try
                Me.Timer_ShowState = New System.Windows.Forms.Timer
                ' The state timer ticks once per second.
                Me.Timer_ShowState.Interval = 1000
                Me.Timer_ShowState.Enabled = True
                Me.Timer_ShowState.Start()
            Catch ex As Exception

            End Try

            Call PF.ChangeFormLabelFontToSystemFort(Me)

            TabShowControl(True)

            Call FormReSizeChangeItemSize()

            ' Layout runs last, after font and size changes have set the final group box heights.
            MoveGroupBoxInPage(Me.TabPage_General)
            MoveGroupBoxInPage(Me.TabPage_Sync)
            MoveGroupBoxInPage(Me.TabPage_Backup)
        Catch ex As Exception
            Try
                ' Any load error is written to the debug log with its message only. The form still
                ' opens.
                PF.debugLog(weldeBex.PublicFunction.debugType.showType_onlyForDebug, "ASUSWSSyncFolder Load Err:" & ex.Message)
            Catch ex2 As Exception

            End Try
        End Try
        Me.Cursor = Cursors.Default
        Try
            Me.TabControl_MySyncFolder.Enabled = True
        Catch ex As Exception

        End Try
        ' formLoading is cleared only at the very end, after the tab control is re-enabled.
        formLoading = False
    End Sub

End Class
End Namespace
