' Event handlers for the settings form's general, sync, backup and business-folder controls. Each
' one either writes a control's new state into a PF setting, opens a web page or helper program,
' or shows a modal form and reloads the affected tab when that form returns True. Most handlers
' wrap their work in Try blocks with empty Catch clauses, so a failure simply leaves the UI
' unchanged and shows no message. Buttons that open modal forms are disabled until the form
' closes, and slow operations show the wait cursor. The delete-warning and file-extension handlers
' skip all writes while loadingSetting or formLoading is True, and several handlers call
' PF.RunBackupService(True) after each write.
Imports weldeBex
Imports Microsoft.Win32
Imports System.Security.Permissions

Namespace EvbeRen
Partial Public Class AWSNPSetting
    Inherits System.Windows.Forms.Form


    ''' <summary>
    ''' Four tab identifiers whose underlying Integer values follow declaration order, so General is
    ''' 0 and Backup is 3.
    ''' </summary>
    Public Enum ShowTabKind
        General
        Status
        Sync
        Backup
    End Enum

    ''' <summary>
    ''' Opens the per-user log folder in Windows Explorer. Explorer's path is derived from the
    ''' system folder, and the log path from the roaming application-data folder. Any failure to
    ''' start the process is swallowed.
    ''' </summary>
    Private Sub LinkLabel_GetLog_LinkClicked(sender As Object, e As LinkLabelLinkClickedEventArgs) Handles LinkLabel_GetLog.LinkClicked

        Dim explorer As String = ""
        explorer = Environment.GetFolderPath(Environment.SpecialFolder.System)
        ' The system folder path is upper-cased so that the replace matches regardless of its
        ' casing. For example, C:\Windows\System32 becomes C:\WINDOWS\SYSTEM32 and then
        ' C:\WINDOWS\explorer.exe.
        explorer = explorer.ToUpper.Replace("SYSTEM32", "explorer.exe")

        Dim startPath As String = ""
        startPath = Environment.GetFolderPath(Environment.SpecialFolder.ApplicationData)
        ' The separator is added only when it is missing, so the result is always
        ' AppData\<ProductFullName>\Logs with exactly one backslash between the parts.
        If Not startPath.EndsWith("\") Then startPath &= "\"
        startPath &= PF.ProductFullName & "\Logs"

        Dim start As New ProcessStartInfo(explorer)
        Try
            ' The folder path is passed as Explorer's only argument, which makes Explorer open
            ' that folder.
            start.Arguments = " " & startPath
            start.UseShellExecute = True
            start.Verb = "open"
            Process.Start(start)
        Catch ex As Exception

        End Try

        start = Nothing

    End Sub

    ''' <summary>
    ''' The URL comes from the clicked link's LinkData. Nothing happens for a private client, and
    ''' errors from OpenUrl are swallowed.
    ''' </summary>
    Private Sub LinkLabel_BuyNow_LinkClicked(sender As Object, e As LinkLabelLinkClickedEventArgs) Handles LinkLabel_BuyNow.LinkClicked
        Try

            If PF.IsPrivateClient = False Then
                OpenUrl(e.Link.LinkData, True)
            End If
        Catch ex As Exception

        End Try
    End Sub

    ''' <summary>
    ''' Manual update check. It exits quietly when a private client has no update server, and shows
    ''' a message when the last connection check failed. Otherwise it runs UpdateClass.CheckUpdate
    ''' and reports the result with a dialog or message box. The wait cursor is reset on every exit
    ''' path, including the early returns.
    ''' </summary>
    Private Sub LinkLabel_ChackUpdate_LinkClicked(sender As Object, e As LinkLabelLinkClickedEventArgs) Handles LinkLabel_ChackUpdate.LinkClicked
        Me.Cursor = Cursors.WaitCursor

        Try
            ' A private client with an empty update-server URL has nowhere to check, so the method
            ' returns with no message at all.
            If PF.IsPrivateClient Then
                If PF.GetPrivateClientUpdateServerUrl = "" Then
                    Me.Cursor = Cursors.Default
                    Exit Sub
                End If
            End If


            If PF.LastConnectionToWWWStatus("") = False Then
                MsgBox(PF.GetWording("connection_failed__please_try_again_later"), MsgBoxStyle.OkOnly, PF.GetWording("Updater_msg_title"))
                Me.Cursor = Cursors.Default
                Exit Sub
            End If

            Dim UpClass As New UpdateClass(Application.StartupPath)
            UpClass.UpdateByUser = True
            Dim ReturnStatus As UpdateClass.CheckUpdate_Return
            ' If the user ID can't be read, the exception is swallowed and the check goes ahead
            ' without setting Uid.
            Try
                UpClass.Uid = SAPI.NowUserID
            Catch ex As Exception
            End Try

            ' Private clients replace the default feed address with their own server before
            ' CheckUpdate runs, so the value logged below is the address actually used.
            If PF.IsPrivateClient Then
                UpClass.rss_update_url = PF.GetPrivateClientUpdateServerUrl
            End If
            ReturnStatus = UpClass.CheckUpdate()

            If ReturnStatus = UpdateClass.CheckUpdate_Return.HadNewVersion Then
                Dim msg As String = ""
                msg = PF.GetWording("Updater_msg") & vbCrLf & PF.GetWording("Updater_msg_version").Replace("%value%", UpClass.UpdateDownloadVersion) & vbCrLf & vbCrLf & PF.GetWording("Updater_Sync_msg")
                Try
                    ' flag_HadNewVersion and url_HadNewVersion are set only when UpdateClass
                    ' supplied a download URL. The two fallback branches below show the dialog but
                    ' leave those fields untouched.
                    If UpClass.UpdateDownloadUrl.Length > 0 Then
                        flag_HadNewVersion = True
                        url_HadNewVersion = UpClass.UpdateDownloadUrl
                        ShowMsgDialog_Update(PF.GetWording("Updater_msg_title"), msg, Nothing, UpClass.UpdateDownloadUrl, PF.GetWording("Update_btn_download_now"), "", "")
                    Else
                        ' Without a download URL from the check, a private client is pointed at
                        ' its configured update file, and any other client at the fixed download
                        ' page.
                        If PF.IsPrivateClient Then

                            ShowMsgDialog_Update(PF.GetWording("Updater_msg_title"), msg, Nothing, PF.GetPrivateClientUpdateFileUrl, PF.GetWording("Update_btn_download_now"), "", "")

                        Else

                            ShowMsgDialog_Update(PF.GetWording("Updater_msg_title"), msg, Nothing, "https://www.storage-vendor.example/navigate/downloads/menu.jsp?menu=win&fud=2", PF.GetWording("Update_btn_download_now"), "", "")

                        End If
                    End If
                Catch ex As Exception

                End Try
            ElseIf ReturnStatus = UpdateClass.CheckUpdate_Return.AlreadyLatestVersion Then
                MsgBox(PF.GetWording("msg_already_latest version"), MsgBoxStyle.OkOnly, PF.GetWording("Updater_msg_title"))
            ElseIf ReturnStatus = UpdateClass.CheckUpdate_Return.HadError Then
                MsgBox(PF.GetWording("Msg_neterror_checkconn"), MsgBoxStyle.OkOnly, PF.GetWording("Updater_msg_title"))
            End If
            ' This log line runs after every outcome, including return values that show no
            ' message.
            PF.debugLog2("Panel", "Update Url:" & UpClass.rss_update_url, 5)
        Catch ex As Exception

        End Try
        Me.Cursor = Cursors.Default

    End Sub

    ''' <summary>
    ''' Backup button. While a PC backup is already running, the button offers the remove-PC form.
    ''' Otherwise it first checks the server's device limit, then enables backup either through the
    ''' setup wizard or directly. The button stays disabled until all of this finishes.
    ''' </summary>
    Private Sub Button_BackupPC_Click(sender As Object, e As EventArgs) Handles Button_BackupPC.Click

        Button_BackupPC.Enabled = False

        ' The status is read once up front, but only the not-yet-backing-up branch uses it.
        Dim APStatus As BackupPCStatus = CheckBackupPCStatus("AWSNPSetting Button_BackupPC_Click 2")
        If PF.Backup_PCIsBackuping Then
            ' After the user confirms the removal form, the status is queried again so the label
            ' shows the device count after the change.
            If ShowRemoveBackupPCForm() Then
                Dim tmpBackupPCStatus As BackupPCStatus = CheckBackupPCStatus("AWSNPSetting Button_BackupPC_Click 1")
                Try
                    ' When NowBackupPCStatus is True the label shows the current device count;
                    ' otherwise it falls back to the cached-info wording.
                    If tmpBackupPCStatus.NowBackupPCStatus Then
                        Label_NowBackupPC.Text = PF.GetWording("current_backup_device") & " " & tmpBackupPCStatus.NowBackupPCCount
                    Else
                        Label_NowBackupPC.Text = PF.GetWording("current_backup_device") & " " & PF.GetWording("backup_info_cache")
                    End If
                Catch ex As Exception

                End Try
            End If


        Else
            Dim CanDo As Boolean = True
            Try
                If APStatus.BackupPcOverLimite Then


                    ' Because AndAlso short-circuits, the removal form is shown only when the
                    ' device limit is exceeded and the server has no entry with this PC's ID or
                    ' name. Declining that form is the only way CanDo becomes False.
                    If APStatus.HadSameIDOnServer = False AndAlso APStatus.HadSameNameOnServer = False AndAlso ShowRemoveBackupPCForm() = False Then
                        CanDo = False
                    End If
                End If
            Catch ex As Exception

            End Try


            If CanDo Then
                ' When the wizard applies, its OK result triggers the same enable steps as the
                ' no-wizard branch below. Any other result changes nothing except the tab
                ' visibility check that follows.
                If PF.GetPrivateClientShowBackupOOBE() Then
                    Dim wizardform As WizardBackupForm = Nothing
                    Try
                        wizardform = New WizardBackupForm()
                        Dim ret As DialogResult = wizardform.ShowDialog()
                        If ret = System.Windows.Forms.DialogResult.OK Then

                            ' The wizard-run mark is written before the settings change, and the
                            ' visibility check below reads that same mark.
                            PF.SetFunctionWizardHadRun(RegKey_Name, "Backup", "", True)

                            Dim tmpBackupPCStatus As BackupPCStatus = CheckBackupPCStatus("AWSNPSetting Button_BackupPC_Click")
                            Try
                                If tmpBackupPCStatus.NowBackupPCStatus Then
                                    Label_NowBackupPC.Text = PF.GetWording("current_backup_device") & " " & tmpBackupPCStatus.NowBackupPCCount
                                Else
                                    Label_NowBackupPC.Text = PF.GetWording("current_backup_device") & " " & PF.GetWording("backup_info_cache")
                                End If
                            Catch ex As Exception

                            End Try
                            LoadTabRule()
                            PF.Backup_Enable = True
                            PF.SyncOnly = False
                            PF.SetBackup_DBNeedReload(True)
                            PF.KillRunningAWSservice()


                        End If
                        ' This check runs whether or not the wizard returned OK. If the mark was
                        ' written in an earlier run, a cancelled wizard still leaves the Backup
                        ' tab shown and the button labelled as settings.
                        If PF.CheckFunctionWizardHadRun(RegKey_Name, "Backup", "") Then
                            Button_BackupPC.Text = PF.GetWording("selective_sync_setting_btn")
                            TabPage_Backup.Enabled = True
                            TabPage_Backup.Visible = True
                            MoveGroupBoxInPage(Me.TabPage_Backup)
                        Else
                            Button_BackupPC.Text = PF.GetWording("open_backup")
                            TabPage_Backup.Enabled = False
                            TabPage_Backup.Visible = False

                        End If
                    Catch ex As Exception

                    End Try


                Else
                    ' Without the wizard, backup is enabled at once. The Backup tab's visibility
                    ' and the button text are not updated in this branch.
                    Try
                        PF.SetFunctionWizardHadRun(RegKey_Name, "Backup", "", True)
                        Dim tmpBackupPCStatus As BackupPCStatus = CheckBackupPCStatus("AWSNPSetting Button_BackupPC_Click")
                        Try
                            If tmpBackupPCStatus.NowBackupPCStatus Then
                                Label_NowBackupPC.Text = PF.GetWording("current_backup_device") & " " & tmpBackupPCStatus.NowBackupPCCount
                            Else
                                Label_NowBackupPC.Text = PF.GetWording("current_backup_device") & " " & PF.GetWording("backup_info_cache")
                            End If
                        Catch ex As Exception

                        End Try
                        LoadTabRule()
                        PF.Backup_Enable = True
                        PF.SyncOnly = False
                        PF.SetBackup_DBNeedReload(True)
                        PF.KillRunningAWSservice()
                    Catch ex As Exception

                    End Try

                End If

            End If
        End If

        Button_BackupPC.Enabled = True


    End Sub

    ''' <summary>
    ''' Reloads the UI wording only when the language form reports a change. The button is disabled
    ''' so a second form can't be opened while the first is showing.
    ''' </summary>
    Private Sub Button_ChangeLanguage_Click(sender As Object, e As EventArgs) Handles Button_ChangeLanguage.Click

        Button_ChangeLanguage.Enabled = False
        If ShowChangeLanguageForm() Then
            LoadLanguage()
        End If
        Button_ChangeLanguage.Enabled = True

    End Sub

    ''' <summary>
    ''' The sync tab is rebuilt only when the folder form returns True.
    ''' </summary>
    Private Sub Button_ChangeMySyncFolder_Click(sender As Object, e As EventArgs) Handles Button_ChangeMySyncFolder.Click

        Button_ChangeMySyncFolder.Enabled = False
        If ShowChangeMySyncFolderForm() Then
            LoadTabSync()

        End If
        Button_ChangeMySyncFolder.Enabled = True

    End Sub
    ''' <summary>
    ''' Click fires after the CheckBox has toggled, so Checked already holds the new state. When
    ''' automation was disabled and is now being switched on, DisableSync is cleared first, so the
    ''' checkbox always ends with both flags saying sync may run.
    ''' </summary>
    Private Sub CheckBox_AutoSync_Click(sender As Object, e As EventArgs) Handles CheckBox_AutoSync.Click

        Try
            If PF.DisableSyncAutomation Then
                If CheckBox_AutoSync.Checked Then
                    PF.DisableSync = False
                End If
            End If
            PF.DisableSyncAutomation = Not CheckBox_AutoSync.Checked
            PF.RunBackupService(True)
        Catch ex As Exception

        End Try

    End Sub

    ''' <summary>
    ''' Click handlers, unlike the CheckedChanged handlers further down, run only on user
    ''' interaction, so populating the form doesn't write these settings back.
    ''' </summary>
    Private Sub CheckBox_ShowPop_Click(sender As Object, e As EventArgs) Handles CheckBox_ShowPop.Click
        Try
            PF.ShowMySyncFolderPopUP() = CheckBox_ShowPop.Checked
        Catch ex As Exception

        End Try
    End Sub

    Private Sub CheckBox_ShowOverlayIcon_Click(sender As Object, e As EventArgs) Handles CheckBox_ShowOverlayIcon.Click
        Try
            ' The setting is stored inverted: a checked box means the overlay icon is not hidden.
            PF.HideSyncOverlayIcon = Not CheckBox_ShowOverlayIcon.Checked
        Catch ex As Exception

        End Try
    End Sub

    ''' <summary>
    ''' For a non-private client, Tag "1" and Tag "2" open web pages and return. Any other tag, and
    ''' every private client, launches the restorer program from the work folder.
    ''' </summary>
    Private Sub LinkLabel_RestoreSetting_LinkClicked(sender As Object, e As LinkLabelLinkClickedEventArgs) Handles LinkLabel_RestoreSetting.LinkClicked

        If PF.IsPrivateClient = False Then
            If LinkLabel_RestoreSetting.Tag = "1" Then
                OpenUrl("https://business.storage-vendor.example/auto-backup_creator_hd/?utm_source=2B_HP&utm_medium=header&utm_campaign=auto-backup_creator")
                Exit Sub
            ElseIf LinkLabel_RestoreSetting.Tag = "2" Then
                OpenUrl("https://support.storage-vendor.example/hc/zh-tw/articles/7296686958873-%E9%96%8B%E5%A7%8B%E5%82%99%E4%BB%BD%E6%88%96%E5%8F%96%E5%9B%9E%E6%AA%94%E6%A1%88")
                Exit Sub
            End If

        End If


        Dim arrProcess() As Process = Nothing
        Try
            arrProcess = Process.GetProcessesByName("ASUSWSDownloader")
        Catch ex As Exception
        End Try

        ' The restorer is started only if no process with that name is already running, which
        ' avoids a second instance.
        If (arrProcess.Length > 0) = False Then


            Dim start As New ProcessStartInfo(PF.WorkFolder & "AWS Restorer\ASUSWSDownloader.exe")
            Try
                start.UseShellExecute = True
                start.Verb = "open"
                Process.Start(start)
            Catch ex As Exception

            End Try

            start = Nothing
        End If

    End Sub

    ''' <summary>
    ''' The checkbox state is stored directly as the item-finished popup setting.
    ''' </summary>
    Private Sub CheckBox_ShowPop_BackupFinish_Click(sender As Object, e As EventArgs) Handles CheckBox_ShowPop_BackupFinish.Click
        Try
            PF.ShowBackupPopUP_ItemFinish() = CheckBox_ShowPop_BackupFinish.Checked
        Catch ex As Exception

        End Try
    End Sub

    Private Sub CheckBox_ShowPop_Schedule_Click(sender As Object, e As EventArgs) Handles CheckBox_ShowPop_Schedule.Click
        Try
            PF.ShowBackupPopUP_Schedule() = CheckBox_ShowPop_Schedule.Checked
        Catch ex As Exception

        End Try
    End Sub

    Private Sub CheckBox_ShowPop_NotBackup_Click(sender As Object, e As EventArgs) Handles CheckBox_ShowPop_NotBackup.Click
        Try
            PF.ShowBackupPopUP_NoBackup() = CheckBox_ShowPop_NotBackup.Checked
        Catch ex As Exception

        End Try

    End Sub

    ''' <summary>
    ''' The combo text is a number of days, stored as seconds. For example, "3" becomes 3 × 24 × 60
    ''' × 60 = 259200. Any non-numeric text falls back to 7 days, which is 604800.
    ''' </summary>
    Private Sub ComboBox_ShowPop_NotBackup_SelectedIndexChanged(sender As Object, e As EventArgs) Handles ComboBox_ShowPop_NotBackup.SelectedIndexChanged
        Try

            Dim tmpVal As String = ComboBox_ShowPop_NotBackup.Text
            If IsNumeric(tmpVal) = False Then
                tmpVal = "7"
            End If
            PF.ShowBackupPopUP_NoBackupDays() = CInt(tmpVal) * 24 * 60 * 60
        Catch ex As Exception

        End Try
    End Sub

    Private Sub LinkLabel_ProblemFiles_LinkClicked(sender As Object, e As LinkLabelLinkClickedEventArgs) Handles LinkLabel_ProblemFiles.LinkClicked

        Try
            ' The log form receives the same PF instance as this form. The Using block disposes it
            ' once the modal dialog closes.
            Using f As New LogForm
            f.PF = PF
            Dim result As DialogResult = f.ShowDialog()
            If (result = System.Windows.Forms.DialogResult.Yes) Then

            End If
            End Using
        Catch ex As Exception

        End Try

    End Sub

    ''' <summary>
    ''' Business_RuleChangeSeq is blanked before the folder list is reloaded, and the cursor is
    ''' reset even if the reload throws.
    ''' </summary>
    Private Sub Button_Business_Reflash_Click(sender As Object, e As EventArgs) Handles Button_Business_Reflash.Click
        Me.Cursor = Cursors.WaitCursor
        PF.Business_RuleChangeSeq = ""
        Try
            LoadSelectiveBusinessFolderList()
        Catch ex As Exception

        End Try
        Me.Cursor = Cursors.Default

    End Sub

    Private Sub Button_Change_BusinessFolder_Click(sender As Object, e As EventArgs) Handles Button_Change_BusinessFolder.Click

        Button_Change_BusinessFolder.Enabled = False
        Try
            If ShowChangeBusinessFolderForm() Then
                LoadTabBusinessFolder()

            End If
        Catch ex As Exception

        End Try
        Button_Change_BusinessFolder.Enabled = True
    End Sub

    ''' <summary>
    ''' Loads the business folder list, lets the user edit it in a modal form and saves the changes.
    ''' The button text and status label are then refreshed according to Show_Business_Tab.
    ''' </summary>
    Private Sub Button_Sel_BusinessFolder_Click(sender As Object, e As EventArgs) Handles Button_Sel_BusinessFolder.Click

        Button_Sel_BusinessFolder.Enabled = False

        Me.Cursor = Cursors.WaitCursor
        Try
            LoadSelectiveBusinessFolderList()
            ' An empty SortedList is substituted so the selection form never receives Nothing.
            If SelectiveBusinessFolderList Is Nothing Then SelectiveBusinessFolderList = New SortedList

            ' The cursor is restored before the modal form opens so the wait cursor isn't shown
            ' over the dialog. It is reset again after the Try in case an exception skipped this
            ' line.
            Me.Cursor = Cursors.Default
            If ShowSelectiveBusinessFolderForm(SelectiveBusinessFolderList) Then
                ' SelectiveBusinessChangeFlag is set before SaveSelectiveChanges runs.
                SelectiveBusinessChangeFlag = True
                SaveSelectiveChanges()
                If Show_Business_Tab Then
                    Button_Sel_BusinessFolder.Text = PF.GetWording("selective_sync_setting_btn")
                    ShowSelectiveBusinessStatusText()
                Else
                    Button_Sel_BusinessFolder.Text = PF.GetWording("Activate")
                    Label_Sel_BusinessFolder.Text = PF.GetWording("selective_sync_preference_description")
                End If

            End If
        Catch ex As Exception

        End Try
        Me.Cursor = Cursors.Default
        Button_Sel_BusinessFolder.Enabled = True
    End Sub

    Private Sub ChangeControlSizeOfPage_BusinessFolder()

    End Sub

    ''' <summary>
    ''' Falls back to the private-client default business folder when the stored path is blank or
    ''' whitespace, then shows the path and the selective-sync status. Each step has its own Try, so
    ''' a failure in one still lets the later ones run.
    ''' </summary>
    Private Sub LoadTabBusinessFolder()

        Try
            Dim tmp As String = PF.Business_BusinessFolderPath
            If String.IsNullOrEmpty(tmp.Trim) Then
                Dim LocalBusinessFolderPath As String = ""
                LocalBusinessFolderPath = PF.GetPrivateClientLocalBusinessDefaultPath
                PF.Business_BusinessFolderPath = LocalBusinessFolderPath
            End If

        Catch ex As Exception

        End Try
        Try
            Label_BusinessFolder_Path.Text = PF.Business_BusinessFolderPath
        Catch ex As Exception

        End Try
        Try
            If Show_Business_Tab Then
                Button_Sel_BusinessFolder.Text = PF.GetWording("selective_sync_setting_btn")
                ShowSelectiveBusinessStatusText()
            Else
                Button_Sel_BusinessFolder.Text = PF.GetWording("Activate")
                Label_Sel_BusinessFolder.Text = PF.GetWording("selective_sync_preference_description")
            End If

        Catch ex As Exception
        End Try

    End Sub

    ''' <summary>
    ''' Reloads the business folder list and counts the entries whose value is True. A list that is
    ''' Nothing, empty, or has nothing checked gives a count of 0 and the generic description.
    ''' </summary>
    Private Sub ShowSelectiveBusinessStatusText()

        Dim i As Integer
        Dim CheckedCount As Integer = 0

        LoadSelectiveBusinessFolderList()
        If SelectiveBusinessFolderList IsNot Nothing Then
            If SelectiveBusinessFolderList.Count > 0 Then
                For i = 0 To SelectiveBusinessFolderList.Count - 1
                    ' Entries are read by index through GetKey, so they are visited in sorted key
                    ' order. Each value must convert with CBool.
                    If CBool(SelectiveBusinessFolderList(SelectiveBusinessFolderList.GetKey(i))) Then
                        CheckedCount += 1
                    End If
                Next
            End If
        End If

        If CheckedCount > 0 Then
            Try
                ' For example, the values {A: True, B: False, C: True} give CheckedCount = 2, so
                ' "%value%" in the finished wording becomes "2".
                Label_Sel_BusinessFolder.Text = PF.GetWording("projectspace_selective_sync_setting_finish").Replace("%value%", CheckedCount)
            Catch ex As Exception

            End Try
        Else
            Try
                Label_Sel_BusinessFolder.Text = PF.GetWording("selective_sync_preference_description")


            Catch ex As Exception

            End Try
        End If

    End Sub

    Private Sub LinkLabel_MoreInfo_LinkClicked(sender As Object, e As LinkLabelLinkClickedEventArgs) Handles LinkLabel_MoreInfo.LinkClicked

        Try

            ' The history page opens only for non-private clients.
            If PF.IsPrivateClient = False Then
                OpenUrl("https://service.storage-vendor.example/history/", True)
            End If

        Catch ex As Exception

        End Try


    End Sub

    ''' <summary>
    ''' This handler has no loading guard, so every change to Checked, including one made in code,
    ''' writes AP_AutoRunInStart.
    ''' </summary>
    Private Sub CheckBox_AutoRun_CheckedChanged(sender As Object, e As EventArgs) Handles CheckBox_AutoRun.CheckedChanged

        If CheckBox_AutoRun.Checked Then
            PF.AP_AutoRunInStart = True
        Else
            PF.AP_AutoRunInStart = False
        End If

    End Sub

    ''' <summary>
    ''' Turning the warning on or off also saves the current count and seconds values, so all three
    ''' settings are stored together even when only the checkbox changed.
    ''' </summary>
    Private Sub CheckBox_ManyFileDel_CheckedChanged(sender As Object, e As EventArgs) Handles CheckBox_ManyFileDel.CheckedChanged

        ' While either flag is True, the handler returns before any setting is written or the
        ' service is called.
        If loadingSetting = True OrElse formLoading = True Then
            Exit Sub
        End If
        Try
            PF.EventOP_TooManyDeleteEvent_Enable() = CheckBox_ManyFileDel.Checked
            PF.EventOP_DeletePassInCountLimit() = Convert.ToInt32(NumericUpDown_ManyFileDel_FileCount.Value)
            PF.EventOP_DeletePassInSec() = Convert.ToInt32(NumericUpDown_ManyFileDel_Secs.Value)
            PF.RunBackupService(True)
        Catch ex As Exception
        End Try

    End Sub

    Private Sub NumericUpDown_ManyFileDel_FileCount_ValueChanged(sender As Object, e As EventArgs) Handles NumericUpDown_ManyFileDel_FileCount.ValueChanged

        If loadingSetting = True OrElse formLoading = True Then
            Exit Sub
        End If
        Try
            ' The decimal spinner value is converted to Int32, which rounds any fractional value
            ' to the nearest whole number.
            PF.EventOP_DeletePassInCountLimit() = Convert.ToInt32(NumericUpDown_ManyFileDel_FileCount.Value)
            PF.RunBackupService(True)
        Catch ex As Exception
        End Try

    End Sub

    Private Sub NumericUpDown_ManyFileDel_Secs_ValueChanged(sender As Object, e As EventArgs) Handles NumericUpDown_ManyFileDel_Secs.ValueChanged

        If loadingSetting = True OrElse formLoading = True Then
            Exit Sub
        End If

        Try
            PF.EventOP_DeletePassInSec() = Convert.ToInt32(NumericUpDown_ManyFileDel_Secs.Value)
            PF.RunBackupService(True)
        Catch ex As Exception
        End Try

    End Sub

    Private Sub CheckBox_FileExtChange_CheckedChanged(sender As Object, e As EventArgs) Handles CheckBox_FileExtChange.CheckedChanged

        If loadingSetting = True OrElse formLoading = True Then
            Exit Sub
        End If

        Try
            ' The checkbox maps to the two values of FileExtChangeWarningrETURN: checked gives
            ' Enable and unchecked gives Disable.
            If CheckBox_FileExtChange.Checked Then
                PF.EventOP_FileExtChangeWarning_Enable() = PublicFunction.FileExtChangeWarningrETURN.Enable
            Else
                PF.EventOP_FileExtChangeWarning_Enable() = PublicFunction.FileExtChangeWarningrETURN.Disable
            End If
            PF.RunBackupService(True)
        Catch ex As Exception
        End Try

    End Sub

    Private Sub LinkLabel_VirusWarning_LinkClicked(sender As Object, e As LinkLabelLinkClickedEventArgs) Handles LinkLabel_VirusWarning.LinkClicked
        ' Unlike the other web links, this page opens for private clients too.
        OpenUrl("https://store.storage-vendor.example/personal/ransomware_detection", True)
    End Sub
    ''' <summary>
    ''' Moving focus to the parent when the pointer leaves means the combo box no longer holds
    ''' keyboard or wheel input.
    ''' </summary>
    Private Sub ComboBox_SpeedLimit_MouseLeave(sender As Object, e As EventArgs) Handles ComboBox_SpeedLimit.MouseLeave
        ComboBox_SpeedLimit.Parent.Focus()
    End Sub

    ''' <summary>
    ''' Starts the ransomware check with no NotifyIcon passed in.
    ''' </summary>
    Private Sub Button_modify_files_check_Click(sender As Object, e As EventArgs) Handles Button_modify_files_check.Click
        Dim notify As NotifyIcon = Nothing
        UpdateCheck_Ransomware(notify)
    End Sub

End Class
End Namespace
