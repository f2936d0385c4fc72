' Loads and saves the collaboration, sync and backup tabs of the settings form. Each Load routine
' reads values from PF, fills in defaults for blank paths, and wraps every step in its own Try so
' that one failure does not stop the rest of the tab. Click handlers disable their button while a
' dialog is open and refresh the tab text afterwards. Selective-sync, team and business changes
' are signalled through shared change flags and folder lists, which SaveSelectiveChanges writes to
' PF before stopping the running service.
Imports weldeBex.PublicFunction
Imports LidorSystems.IntegralUI
Imports LidorSystems.IntegralUI.Containers.TabControl
Imports LidorSystems.IntegralUI.Lists
Imports LidorSystems.IntegralUI.Menus

Namespace EvbeRen
Partial Public Class AWSNPSetting
    Inherits Form

    ''' <summary>
    ''' When PF.Collaboration_MyCollaborationPath is blank, a default path is built and stored
    ''' first. The label is filled afterwards, so it shows the new default.
    ''' </summary>
    Private Sub LoadTabCollaboration()

        '取得資料
        Try

            '取得Collaboration資料夾路徑設定
            Dim myCollaborationPath As String = PF.Collaboration_MyCollaborationPath
            ' The default is the system disk, then the product name, then the user ID, then
            ' ShareToMeFolder\ for a private client or CollaborationFolder\ otherwise. If the
            ' stored value is Nothing, Trim throws and the empty Catch leaves the setting as it
            ' was.
            If String.IsNullOrEmpty(myCollaborationPath.Trim) Then
                '為空白表示無此key
                Dim DefaultCollaborationPath As String = ""
                Dim UserName As String = PF.GetUID
                If PF.IsPrivateClient Then
                    DefaultCollaborationPath = PF.GetSystemDefaultDisk & PF.ProductFullName & "\" & UserName & "\ShareToMeFolder\"
                Else
                    DefaultCollaborationPath = PF.GetSystemDefaultDisk & PF.ProductFullName & "\" & UserName & "\CollaborationFolder\"
                End If
                PF.Collaboration_MyCollaborationPath = DefaultCollaborationPath

            End If

        Catch ex As Exception

        End Try

        Try
            Label_Collaboration_Path.Text = PF.Collaboration_MyCollaborationPath
        Catch ex As Exception

        End Try

        '設定 Selective Collaboration 按鈕
        Try
            Dim iCount As Integer = 0
            ' iCount is converted to text where it replaces %value%. For example, 3 rules give the
            ' "finish" wording with 3 in it; zero rules give the plain description.
            iCount = PF.Collaboration_SelectiveCollaboration_GetRule.Count
            If iCount > 0 Then
                Label_Sel_Collaboration.Text = PF.GetWording("collaboration_selective_sync_setting_finish", True).Replace("%value%", iCount)
            Else
                Label_Sel_Collaboration.Text = PF.GetWording("selective_sync_description_collaboration", True)
            End If

        Catch ex As Exception

        End Try

    End Sub

    ''' <summary>
    ''' LoadTabCollaboration runs again only when the dialog returns True. Disabling the button for
    ''' the duration blocks a second click while the dialog is open.
    ''' </summary>
    Private Sub Button_Change_Collaboration_Click(sender As Object, e As EventArgs) Handles Button_Change_Collaboration.Click

        Button_Change_Collaboration.Enabled = False

        Try
            If ShowChangeMyCollaborationForm() Then
                LoadTabCollaboration()
            End If
        Catch ex As Exception

        End Try

        Button_Change_Collaboration.Enabled = True

    End Sub

    ''' <summary>
    ''' The folder list is reloaded before the dialog opens. On confirmation,
    ''' CollaborationChangeFlag is set, and the label and button text are recomputed from the rule
    ''' count.
    ''' </summary>
    Private Sub Button_Sel_Collaboration_Click(sender As Object, e As EventArgs) Handles Button_Sel_Collaboration.Click

        Button_Sel_Collaboration.Enabled = False

        LoadCollaborationFolderList()

        If ShowSelectiveCollaborationForm(CollaborationFolderList) Then
            '設定需要更新
            CollaborationChangeFlag = True

            '設定 Selective Collaboration 按鈕
            Try
                Dim iCount As Integer = 0
                iCount = PF.Collaboration_SelectiveCollaboration_GetRule.Count
                If iCount > 0 Then
                    Label_Sel_Collaboration.Text = PF.GetWording("collaboration_selective_sync_setting_finish", True).Replace("%value%", iCount)
                Else
                    Label_Sel_Collaboration.Text = PF.GetWording("selective_sync_description_collaboration", True)
                End If

            Catch ex As Exception

            End Try

            ' The rule count is read again here. The button shows the settings wording once rules
            ' exist, and "Activate" when there are none.
            Try
                If PF.Collaboration_SelectiveCollaboration_GetRule.Count > 0 Then
                    Button_Sel_Collaboration.Text = PF.GetWording("selective_sync_setting_btn", True)
                Else
                    Button_Sel_Collaboration.Text = PF.GetWording("Activate", True)
                End If

            Catch ex As Exception

            End Try

        End If

        Button_Sel_Collaboration.Enabled = True

    End Sub

    ''' <summary>
    ''' Stretches each check box from its own left edge to the right edge of the sync tab page.
    ''' </summary>
    Private Sub ChangeControlSizeOfPage_Sync()

        CheckBox_ShowPop.Width = TabPage_Sync.Width - CheckBox_ShowPop.Left
        CheckBox_AutoSync.Width = TabPage_Sync.Width - CheckBox_AutoSync.Left
        CheckBox_ShowOverlayIcon.Width = TabPage_Sync.Width - CheckBox_ShowOverlayIcon.Left

    End Sub

    ''' <summary>
    ''' Like the collaboration tab, a blank MySyncFolder path is replaced by the system disk,
    ''' product name and user ID followed by MySyncFolder\. That value is saved before the label
    ''' reads it.
    ''' </summary>
    Private Sub LoadTabSync()

        '取得資料
        Try

            '取得MySyncFolder資料夾路徑設定
            Dim mySync As String = PF.MySyncFolderState_MySyncFolderPath
            If String.IsNullOrEmpty(mySync.Trim) Then
                '為空白表示無此key，
                Dim DefaultMySyncPath As String = ""
                Dim UserName As String = PF.GetUID
                DefaultMySyncPath = PF.GetSystemDefaultDisk & PF.ProductFullName & "\" & UserName & "\MySyncFolder\"
                PF.MySyncFolderState_MySyncFolderPath = DefaultMySyncPath

            End If

        Catch ex As Exception

        End Try

        Try
            Label_MySyncFolder.Text = PF.MySyncFolderState_MySyncFolderPath
        Catch ex As Exception

        End Try

        Try
            ' The check box shows automation as enabled, so the stored disable flag is inverted.
            ' The overlay icon check box below works the same way with its hide flag.
            CheckBox_AutoSync.Checked = Not PF.DisableSyncAutomation
        Catch ex As Exception

        End Try

        Try
            CheckBox_ShowPop.Checked = PF.ShowMySyncFolderPopUP
        Catch ex As Exception

        End Try

        Try
            CheckBox_ShowOverlayIcon.Checked = Not PF.HideSyncOverlayIcon
        Catch ex As Exception

        End Try

        '設定 selective sync 按鈕
        Try
            ShowSelectiveSyncStatusText()
        Catch ex As Exception

        End Try

    End Sub

    ''' <summary>
    ''' SelectiveSyncFolderList is loaded only when it is Nothing, so a list already edited by the
    ''' dialog is counted as it stands.
    ''' </summary>
    Private Sub ShowSelectiveSyncStatusText()

        Dim i As Integer
        Dim CountOfUnSelect As Integer = 0

        '1.取得SelectiveSyncFolderList       
        If SelectiveSyncFolderList Is Nothing Then LoadSelectiveSyncFolderList()

        If SelectiveSyncFolderList IsNot Nothing AndAlso SelectiveSyncFolderList.Count > 0 Then

            For i = 0 To SelectiveSyncFolderList.Count - 1
                ' Each key maps to a value where False means the folder is not selected. Only
                ' those False entries are counted.
                If Not SelectiveSyncFolderList.Item(SelectiveSyncFolderList.GetKey(i)) Then
                    CountOfUnSelect += 1
                End If
            Next

        End If

        ' For example, 5 folders with 2 set to False give the "finish" text with 2, and show the
        ' warning label and picture. A count of 0 restores the description and hides the warning.
        If CountOfUnSelect > 0 Then

            Try
                Label_AdvSyncSetting.Text = PF.GetWording("selective_sync_setting_finish", True).Replace("%value%", CountOfUnSelect)
                Label_AdvSyncSettingW.Text = PF.GetWording("selective sync_alert", True)
                Label_AdvSyncSettingW.Visible = True
                PictureBox_AdvSyncSettingW.Visible = True
            Catch ex As Exception

            End Try

        Else

            Try
                Label_AdvSyncSetting.Text = PF.GetWording("selective_sync_description", True)
                Label_AdvSyncSettingW.Text = ""
                Label_AdvSyncSettingW.Visible = False
                PictureBox_AdvSyncSettingW.Visible = False
            Catch ex As Exception

            End Try
        End If
    End Sub

    ''' <summary>
    ''' The list is reloaded before the dialog opens. SelectiveSyncChangeFlag must be True before
    ''' SaveSelectiveChanges runs, because that routine writes only flagged lists.
    ''' </summary>
    Private Sub Button_SelectiveSync_Click(sender As Object, e As EventArgs) Handles Button_SelectiveSync.Click

        Button_SelectiveSync.Enabled = False

        Try
            LoadSelectiveSyncFolderList()
            If ShowSelectiveSyncForm(SelectiveSyncFolderList) Then
                '設定需要更新
                SelectiveSyncChangeFlag = True
                ' This writes the rules and clears the flag, so the count shown next reflects the
                ' saved list.
                SaveSelectiveChanges()
                '設定 selective sync 按鈕
                ShowSelectiveSyncStatusText()
            End If
        Catch ex As Exception

        End Try

        Button_SelectiveSync.Enabled = True

    End Sub

    ''' <summary>
    ''' Writes what the selective dialogs confirmed (their change flags) to the rules the service
    ''' reads, as the tab texts that follow expect, and stops the running service so that it starts
    ''' again with them. Excluded sync folders leave the local folder and its AWO records.
    ''' </summary>
    Private Sub SaveSelectiveChanges()
        ' Each of the three blocks needs both its flag and its list. Clearing the flag afterwards
        ' means a repeated call does not write or stop the service again. PF.KillRunningAWSservice
        ' can run up to three times when several flags are set.
        If SelectiveSyncChangeFlag AndAlso SelectiveSyncFolderList IsNot Nothing Then
            PF.KillRunningAWSservice()
            PF.Sync_SelectiveSync_AddRule(SelectiveSyncFolderList)
            PF.Sync_MySyncFolder_ChangeSeq = ""
            RemoveUnSelectiveSyncAwoIniFile()
            SelectiveSyncChangeFlag = False
        End If
        If SelectiveTeamChangeFlag AndAlso SelectiveTeamFolderList IsNot Nothing Then
            PF.KillRunningAWSservice()
            ' Saving team folder rules also sets TeamFolder_TeamFolderEnabled to True.
            PF.TeamFolder_TeamFolderEnabled = True
            PF.TeamFolder_SelectiveTeamFolder_AddRule(SelectiveTeamFolderList)
            SelectiveTeamChangeFlag = False
        End If
        If SelectiveBusinessChangeFlag AndAlso SelectiveBusinessFolderList IsNot Nothing Then
            PF.KillRunningAWSservice()
            PF.BusinessFolder_SelectiveBusinessFolder_AddRule(SelectiveBusinessFolderList)
            SelectiveBusinessChangeFlag = False
        End If
    End Sub

    ''' <summary>
    ''' The list view is kept 20 pixels narrower than its group box. The first column gets all but
    ''' 130 pixels, which leaves room for the percentage column. DoEvents lets pending layout
    ''' messages run between steps.
    ''' </summary>
    Private Sub ChangeControlSizeOfPage_Backup()

        ListView_Rules.Width = GroupBox_Rules.Width - 20
        Application.DoEvents()

        Try
            If ListView_Rules.Columns.Count > 0 Then
                ListView_Rules.Columns(0).Width = ListView_Rules.Width - 130
            End If
            Application.DoEvents()
        Catch ex As Exception

        End Try

        CheckBox_ShowPop_BackupFinish.Width = TabPage_Backup.Width - CheckBox_ShowPop_BackupFinish.Left
        CheckBox_ShowPop_Schedule.Width = TabPage_Backup.Width - CheckBox_ShowPop_Schedule.Left
        CheckBox_ShowPop_NotBackup.Width = TabPage_Backup.Width - CheckBox_ShowPop_NotBackup.Left

        Label_EnterFileType.Width = Label_FileType.Width
        Application.DoEvents()
    End Sub

    ''' <summary>
    ''' The rule list is filled first and the advanced settings second. Each routine clears its own
    ''' controls before filling them.
    ''' </summary>
    Private Sub LoadTabBackup()

        '載入規則列表
        LoadTabRule()

        '載入進階設定值
        LoadTabBackupAdvSetting()
        Application.DoEvents()
    End Sub

    Private Sub LoadTabBackupAdvSetting()

        Dim NoBackupDays As Long
        Dim X As String

        Try
            CheckBox_ShowPop_BackupFinish.Checked = PF.ShowBackupPopUP_ItemFinish
        Catch ex As Exception

        End Try

        Try
            CheckBox_ShowPop_NotBackup.Checked = PF.ShowBackupPopUP_NoBackup
        Catch ex As Exception

        End Try

        Try
            CheckBox_ShowPop_Schedule.Checked = PF.ShowBackupPopUP_Schedule
        Catch ex As Exception

        End Try

        Try
            NoBackupDays = PF.ShowBackupPopUP_NoBackupDays
            ' The stored value is divided by 86400, the number of seconds in a day, and rounded.
            ' For example, 604800 becomes 7, and anything under 43200 rounds to 0.
            NoBackupDays = Math.Round(NoBackupDays / 86400)
        Catch ex As Exception
            NoBackupDays = 7
        End Try

        ' Both a zero result and a read failure fall back to 7 days.
        If NoBackupDays = 0 Then NoBackupDays = 7

        Try
            ComboBox_ShowPop_NotBackup.Text = NoBackupDays
        Catch ex As Exception

        End Try

        Try
            ' When automation is disabled, the schedule radio button is selected and the schedule
            ' button is enabled. Otherwise continuous backup is selected.
            RadioButton_ScheduleBackup.Checked = PF.DisableBackupAutomation
            RadioButton_ContinousBackup.Checked = Not PF.DisableBackupAutomation
            RadioButton_ContinousBackup.Checked = Not PF.DisableBackupAutomation
        Catch ex As Exception

        End Try

        Try
            Button_ScheduleBackup.Enabled = PF.DisableBackupAutomation
        Catch ex As Exception

        End Try

        Try
            ListBox_FileType.Items.Clear()
        Catch ex As Exception

        End Try

        Try
            X = PF.Backup_ExcludeFileType

            ' The list is filled only when the stored string holds something besides separators
            ' and spaces. Blank pieces between separators are skipped.
            If X.Replace(PF.Backup_ExcludeFileType_SplitChar, "").Trim() <> "" Then
                Dim XS() As String = X.Split(PF.Backup_ExcludeFileType_SplitChar)

                For Each a As String In XS
                    If a.Trim() <> "" Then

                        ' Entries are normalized to a leading dot and upper case, so "txt" and
                        ' ".Txt" both show as ".TXT". The Add handler compares against this form.
                        If Not a.StartsWith(".") Then a = "." & a
                        a = a.ToUpper
                        Dim itm As ListBoxItem = New ListBoxItem(a)
                        ListBox_FileType.Items.Add(itm)

                    End If
                Next

            End If
        Catch ex As Exception

        End Try

    End Sub

    Private Sub LoadTabRule()

        '清除列表
        Try
            ListView_Rules.Items.Clear()
        Catch ex As Exception

        End Try

        '載入資料夾列表
        Try
            ' Only backup rules are listed. Each value in the SortedList is a path, and rows
            ' follow the list's key order.
            Dim RuleList As SortedList = PF.Backup_GetRuleListFromRuletable(GetRuleList_RuleType.BackupOnlyRule)
            Dim ListViewIt As ListViewItem
            Dim ListViewSubIt1 As ListViewSubItem
            Dim ListViewSubIt As ListViewSubItem

            '將每一個規則加入列表中
            If RuleList.Count > 0 Then

                For iRule = 0 To RuleList.Count - 1
                    Try
                        ' Blank rule values produce no row. The per-rule Try means a failing rule
                        ' drops only its own row.
                        If RuleList.GetByIndex(iRule).ToString.Trim <> "" Then

                            ListViewIt = New ListViewItem()
                            ListViewSubIt1 = New ListViewSubItem()

                            ListViewSubIt1.Text = RuleList.GetByIndex(iRule).ToString
                            Try
                                ' A path that is neither an existing file nor an existing
                                ' directory is shown in red with the "does not exist" prefix. The
                                ' tooltip always keeps the bare path.
                                If Not IO.File.Exists(RuleList.GetByIndex(iRule).ToString) Then
                                    If Not IO.Directory.Exists(RuleList.GetByIndex(iRule).ToString) Then

                                        ListViewSubIt1.NormalStyle.TextColor = Color.Red
                                        ListViewSubIt1.SelectedStyle.TextColor = Color.Red
                                        ListViewSubIt1.Text = "( " & PF.GetWording("Msg_Path_does_not_exist", True) & " ) " & ListViewSubIt1.Text

                                    End If
                                End If

                                ListViewIt.ToolTip = RuleList.GetByIndex(iRule).ToString
                            Catch ex As Exception

                            End Try

                            ' Subitem 0 is the path and subitem 1 is the percentage.
                            ' CheckRuleIsBackup reads them in that order.
                            ListViewIt.SubItems.Add(ListViewSubIt1)

                            ListViewSubIt = New ListViewSubItem()

                            '計算百分比
                            Dim PercentValue As Double = 0

                            Dim Per As Integer = 0

                            Try
                                Dim processedSize As Double = PF.BackupState_RuleProcessedSize(RuleList.GetByIndex(iRule).ToString)
                                Dim totalSize As Double = PF.BackupState_RuleTotalSize(RuleList.GetByIndex(iRule).ToString)
                                If processedSize <= 0 OrElse totalSize <= 0 Then
                                    PercentValue = 0
                                Else
                                    ' The ratio is scaled by 10000, rounded to an integer, then
                                    ' divided by 100 to keep two decimals. For example, 1 of 3
                                    ' bytes gives 3333.33, then 3333, then 33.33.
                                    PercentValue = processedSize * 10000 / totalSize
                                    Per = CInt(PercentValue)
                                    PercentValue = Per
                                    PercentValue = PercentValue / 100
                                End If
                                ' A zero or negative size in either value shows 0. A processed
                                ' size larger than the total is capped at 100.
                                If PercentValue > 100 Then PercentValue = 100

                            Catch ex As Exception

                            End Try

                            ' A complete rule produces exactly "100 %", which is the text
                            ' CheckRuleIsBackup matches.
                            ListViewSubIt.Text = PercentValue & " %"

                            ListViewIt.SubItems.Add(ListViewSubIt)

                            ListView_Rules.Items.Add(ListViewIt)

                            ' Runs only after the row is in the list view, with both subitems
                            ' already added.
                            CheckRuleIsBackup(ListViewIt)

                        End If

                    Catch ex As Exception

                    End Try

                Next

            End If

        Catch ex As Exception

        End Try

    End Sub

    ''' <summary>
    ''' Called by LoadTabRule for each new row. A row whose percentage text is anything other than
    ''' "100 %" leaves the method unchanged.
    ''' </summary>
    Private Sub CheckRuleIsBackup(ByRef it As ListViewItem)

        Try
            it.SubItems(0).StyleFromParent = False
            it.SubItems(1).StyleFromParent = False

            ' The row is the path and its percentage. A rule backed up in full (100 %) turns
            ' green; any other row keeps the colors LoadTabRule gave it.
            If it.SubItems(1).Text.Trim = "100 %" Then
                it.SubItems(0).NormalStyle.TextColor = Color.Green
                it.SubItems(1).NormalStyle.TextColor = Color.Green
                it.SubItems(0).SelectedStyle.TextColor = Color.Green
                it.SubItems(1).SelectedStyle.TextColor = Color.Green
            End If

        Catch ex As Exception

        End Try

    End Sub

    Private Sub Button_FileType_Add_Click(sender As Object, e As EventArgs) Handles Button_FileType_Add.Click

        '檢查是否有內容
        If TextBox_FileType.Text = "" Then
            Exit Sub
        End If

        Dim WordString As String = ""

        ' Input is trimmed and upper-cased, then given a leading dot, matching the form
        ' LoadTabBackupAdvSetting shows. For example, " pdf " becomes ".PDF".
        WordString = TextBox_FileType.Text.Trim.ToUpper

        If Not WordString.StartsWith(".") Then
            WordString = "." & WordString
        End If

        Dim Itm As ListBoxItem
        Try
            ' A type already in the list only clears the text box. Nothing is added or saved and
            ' the service keeps running.
            For Each Itm In ListBox_FileType.Items
                If WordString = Itm.Text.Trim.ToUpper Then
                    TextBox_FileType.Text = ""
                    Exit Sub
                End If
            Next
        Catch ex As Exception

        End Try

        Try
            Dim NewIt As ListBoxItem = New ListBoxItem(WordString)
            Dim iCount As Integer = ListBox_FileType.Items.Add(NewIt)
            NewIt.Checked = True
        Catch ex As Exception

        End Try

        Try
            Dim NewFileType As String = ""

            ' Rebuilds the whole setting from the list items, joined by
            ' PF.Backup_ExcludeFileType_SplitChar with no leading separator. For example, ".TXT"
            ' and ".PDF" are joined with the separator between them.
            For Each Itm In ListBox_FileType.Items
                NewFileType = NewFileType & IIf(NewFileType = "", "", PF.Backup_ExcludeFileType_SplitChar) & Itm.Text
            Next

            PF.Backup_ExcludeFileType = NewFileType

            ' After the new exclusion list is stored, the running service is stopped, the same way
            ' SaveSelectiveChanges does after writing rules.
            PF.KillRunningAWSservice()
        Catch ex As Exception

        End Try

        TextBox_FileType.Text = ""

    End Sub

End Class
End Namespace
