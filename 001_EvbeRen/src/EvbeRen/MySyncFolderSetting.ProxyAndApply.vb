' Handles the proxy, apply, logout, diagnostics, update-check and collaboration controls of a
' sync-folder settings form. Most input events only re-enable the OK button, and nothing is saved
' until OK is clicked. The OK handler writes each setting to PF and decides whether the backup
' service must be stopped: selective-sync edits, a flipped auto-sync box, or a new sync-folder
' path while no scan runs all force it. It stops the service before rules and folders change on
' disk and restarts it at the end. Collaboration buttons open a FormCollaboration dialog and flag
' the backup database for reload when it returns OK.
Imports System.IO
Imports LidorSystems.IntegralUI
Imports LidorSystems.IntegralUI.Containers.Dialogs
Imports weldeBex

Namespace EvbeRen
Partial Public Class MySyncFolderSetting
    Inherits System.Windows.Forms.Form

#Region " Windows Form Designer generated code "

#End Region

#Region "TAB1"


    ''' <summary>
    ''' The four proxy fields are editable only while the manual-proxy option is checked; the
    ''' automatic and disabled options both grey them out. Each proxy radio button calls this on
    ''' CheckedChanged, so the fields follow whichever option ends up checked.
    ''' </summary>
    Private Sub ChangeProxyState()

        If RadioButton_Proxy.Checked Then
            TextBox_ProxyUrl.Enabled = True
            TextBox_ProxyPort.Enabled = True
            TextBox_ProxyUser.Enabled = True
            TextBox_ProxyPWD.Enabled = True
        Else
            TextBox_ProxyUrl.Enabled = False
            TextBox_ProxyPort.Enabled = False
            TextBox_ProxyUser.Enabled = False
            TextBox_ProxyPWD.Enabled = False

        End If

    End Sub

    ''' <summary>
    ''' One of two handlers on this event: this one updates field enablement, and the matching _1
    ''' handler further down marks the form as changed.
    ''' </summary>
    Private Sub RadioButton_AutoProxy_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles RadioButton_AutoProxy.CheckedChanged
        ChangeProxyState()
    End Sub

    Private Sub RadioButton_ProxyDisable_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles RadioButton_ProxyDisable.CheckedChanged
        ChangeProxyState()
    End Sub

    Private Sub RadioButton_Proxy_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles RadioButton_Proxy.CheckedChanged
        ChangeProxyState()
    End Sub
    Private Sub Button_Cancel_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles Button_Cancel.Click
        Me.Close()
    End Sub


    ''' <summary>
    ''' Sends to the recycle bin the local copy of each folder listed by Sync_SelectiveSync_GetRule,
    ''' then deletes the matching folder under the Backup_GetRealAWOPath root and blanks that
    ''' folder's entries in the per-user ini file. In the OK handler it runs right after
    ''' Sync_SelectiveSync_AddRule. Each per-folder step has its own Try, so one failing folder does
    ''' not stop the rest.
    ''' </summary>
    Private Sub RemoveUnSelectiveSyncAwoIniFile()
        Dim spList As ArrayList = PF.Sync_SelectiveSync_GetRule
        Dim i As Integer
        Dim strRealPath As String = PF.MySyncFolderState_MySyncFolderPath
        Try
            If spList.Count > 0 Then
                For i = 0 To spList.Count - 1
                    Try

                        ' Trim(" " & item) turns the list entry into a string and strips
                        ' surrounding spaces; it is appended with no separator added, e.g.
                        ' "D:\Sync\" and " Photos" give "D:\Sync\Photos".
                        If Directory.Exists(strRealPath & Trim(" " & spList(i))) Then

                            ' SendToRecycleBin keeps the removed local data recoverable;
                            ' OnlyErrorDialogs hides progress UI but can still show an error
                            ' dialog.
                            Microsoft.VisualBasic.FileIO.FileSystem.DeleteDirectory(strRealPath & Trim(" " & spList(i)), FileIO.UIOption.OnlyErrorDialogs, FileIO.RecycleOption.SendToRecycleBin)
                        End If
                    Catch ex As Exception
                        ' A failure on one folder is logged at Debug level and the loop continues
                        ' with the next entry.
                        PF.debugLog("MySyncFolderSetting RemoveUnSelectiveSyncAwoIniFile", ex.Message, weldeBex.PublicFunction.LogLevel.Debug)
                    End Try
                Next
            End If
        Catch

        End Try

        'Set AWO ini
        Dim inifile As String
        Dim p_DirException_full As String
        Try
            ' The ini name joins the current user ID with a fixed suffix inside the .awo subfolder
            ' of the resolved root; the same root, without ".awo\", is the base for the per-folder
            ' deletes below.
            inifile = PF.Backup_GetRealAWOPath(strRealPath, False) & ".awo\" & SAPI.NowUserID & "_-10000_info.EEESYNC"
            p_DirException_full = PF.Backup_GetRealAWOPath(strRealPath, False)

            For i = 0 To spList.Count - 1
                Try
                    ' Recursive delete removes the folder and everything under it; a folder that
                    ' does not exist throws, which is only logged.
                    Directory.Delete(p_DirException_full & spList(i), True)
                Catch ex As Exception
                    PF.debugLog("MySyncFolderSetting RemoveUnSelectiveSyncAwoIniFile", ex.Message, weldeBex.PublicFunction.LogLevel.Debug)
                End Try
                Try
                    ' Separate Try blocks keep a failed FOLDER_ID write from skipping the
                    ' PRESENTATION write, which stores -1 for the same trimmed folder name.
                    PF.WritePrivateProfileString("FOLDER_ID", Trim(" " & spList(i)), "", inifile)
                Catch ex As Exception

                End Try
                Try
                    PF.WritePrivateProfileString("PRESENTATION", Trim(" " & spList(i)), "-1", inifile)
                Catch ex As Exception

                End Try
            Next

        Catch
        End Try

    End Sub

    ''' <summary>
    ''' The order of steps matters. Plain values are saved first. needRestartApp is then computed,
    ''' and the service is stopped before the selective-sync rules, folder cleanup and path change,
    ''' so those happen while it is down. The restart waits until all of them are done.
    ''' </summary>
    Private Sub Button_SettingApply_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles Button_OK.Click
        'LANGUAGE
        PF.UserLanguage = ComboBox_LanguageV.Items(ComboBox_Language.SelectedIndex)

        'Proxy State
        If RadioButton_AutoProxy.Checked Then
            PF.UseProxy = "A"
        ElseIf RadioButton_Proxy.Checked Then
            ' Manual proxy with a blank URL falls back to "A" and leaves the stored URL, port,
            ' user and password unchanged.
            If TextBox_ProxyUrl.Text.Trim() = "" Then
                PF.UseProxy = "A"
            Else
                PF.UseProxy = "Y"
                PF.ProxyUrl = TextBox_ProxyUrl.Text
                PF.ProxyPort = TextBox_ProxyPort.Text
                PF.ProxyUID = TextBox_ProxyUser.Text
                PF.ProxyPassword = TextBox_ProxyPWD.Text
            End If
        ElseIf RadioButton_ProxyDisable.Checked Then
            PF.UseProxy = "N"
        End If

        Dim needRestartApp As Boolean = False
        ' IsNumeric is False for a non-numeric item or no selection, which stores 2000; an item
        ' "512" stores 512.
        If IsNumeric(ComboBox_SpeedLimit.SelectedItem) Then
            PF.UploadSpeedInKbps = ComboBox_SpeedLimit.SelectedItem
        Else
            PF.UploadSpeedInKbps = 2000
        End If


        If SelectiveSyncChangeFlag Then
            needRestartApp = True
        End If

        Try
            ' DisableSyncAutomation holds the inverse of the check box (it is written that way
            ' further down), so equality means the user flipped it: stored False with the box now
            ' cleared means auto-sync was just turned off, forcing a restart.
            If PF.DisableSyncAutomation = CheckBox_AutoSync.Checked Then
                needRestartApp = True
            End If

        Catch ex As Exception

        End Try



        ' Paths are compared case-insensitively in the current culture. A changed path forces a
        ' restart only when no scan is running, because during a scan the change is rejected
        ' further down.
        If PF.MySyncFolderState_MySyncFolderPath.ToLower(System.Globalization.CultureInfo.CurrentCulture) = TextBox_MySyncFolderPath.Text.ToLower(System.Globalization.CultureInfo.CurrentCulture) Then


        Else
            If PF.Sync_SyncScanStatus <> PublicFunction.ScanFolderStatus.Running Then
                needRestartApp = True
            End If

        End If




        ' Stopping here, before the rules and folders change, means the service does not run
        ' during those changes.
        If needRestartApp Then
            PF.KillRunningAWSservice()
        End If

        'Sync Control
        If SelectiveSyncChangeFlag Then
            PF.Sync_SelectiveSync_AddRule(SelectiveSyncFolderList)
            PF.Sync_MySyncFolder_ChangeSeq = "" ' need backup scan


            ' The flag is reset and the list dropped so a second OK does not reapply the same
            ' rule; because the list becomes Nothing, any later edit must create a new one.
            RemoveUnSelectiveSyncAwoIniFile()
            SelectiveSyncChangeFlag = False
            Try
                SelectiveSyncFolderList.Clear()
                SelectiveSyncFolderList = Nothing
            Catch ex As Exception

            End Try


            ShowSelectiveSyncStatusText()
        End If

        Try
            ' Turning auto-sync back on (stored disabled, box now checked) also clears
            ' DisableSync; turning it off leaves DisableSync as it is. This must run before
            ' DisableSyncAutomation is overwritten on the next line.
            If PF.DisableSyncAutomation And CheckBox_AutoSync.Checked Then
                PF.DisableSync = False
            End If
            PF.DisableSyncAutomation = Not CheckBox_AutoSync.Checked
        Catch ex As Exception

        End Try

        Try
            PF.ShowMySyncFolderPopUP = CheckBox_ShowPop.Checked
        Catch ex As Exception

        End Try

        Try
            PF.CreateMySyncFolderShortcut = CheckBox_CreateShortcut.Checked
            ' Unchecking removes the existing shortcut at once; checking only stores the flag.
            If Not PF.CreateMySyncFolderShortcut Then
                DeleteMySyncFolderSC()
            End If
        Catch ex As Exception

        End Try

        Try
            ' Stored inverted: a checked box means overlay icons are not hidden.
            PF.HideSyncOverlayIcon = Not CheckBox_ShowOverlayIcon.Checked
        Catch ex As Exception

        End Try


        'MySync Folder Path
        If PF.MySyncFolderState_MySyncFolderPath.ToLower(System.Globalization.CultureInfo.CurrentCulture) = TextBox_MySyncFolderPath.Text.ToLower(System.Globalization.CultureInfo.CurrentCulture) Then


        Else
            ' During a running scan the change is refused and the text box is reset to the stored
            ' path. Otherwise the new path is stored, the service is stopped again (even if
            ' already stopped above), and the aws folder on the system default disk is removed.
            If PF.Sync_SyncScanStatus = PublicFunction.ScanFolderStatus.Running Then
                MsgBox(PF.GetWording("MySync_ChangeMySyncButSyncing", True), , PF.PRODUCT_NAME & " " & AP_Name) 'change mysync path but sync running
                TextBox_MySyncFolderPath.Text = PF.MySyncFolderState_MySyncFolderPath
            Else
                PF.MySyncFolderState_MySyncFolderPath = TextBox_MySyncFolderPath.Text
                'change mysync path
                PF.KillRunningAWSservice()
                Try
                    Directory.Delete(PF.GetSystemDefaultDisk & "aws", True)
                Catch ex As Exception

                End Try
            End If
        End If


        '####### restart backup service #######
        If needRestartApp Then
            ' The reload flag is set before RunBackupService so the restarted service picks up the
            ' changed rules and path.
            PF.Backup_DBNeedReload = True
            PF.RunBackupService(True)
        End If


        ' OK stays disabled until another change handler enables it again.
        ChangeButtonOKToDisabled()
        ' If reading the package limit throws, p_maxbackuppc stays 0 and the form closes; it stays
        ' open only when backup is enabled and the package allows at least one backup PC.
        Dim p_maxbackuppc As Integer = 0
        Try
            p_maxbackuppc = SAPI.Package_maxbackuppc
        Catch

        End Try
        If PF.APP_Function_Backup_Enable And p_maxbackuppc > 0 Then

        Else
            Me.Close()
        End If

    End Sub

    ''' <summary>
    ''' Second handler on this event: refreshes the proxy tab through ProxyTabEnableOP and marks the
    ''' settings as changed.
    ''' </summary>
    Private Sub RadioButton_AutoProxy_CheckedChanged_1(ByVal sender As Object, ByVal e As System.EventArgs) Handles RadioButton_AutoProxy.CheckedChanged
        ProxyTabEnableOP()
        ChangeButtonOKToEnabled()
    End Sub

    Private Sub RadioButton_ProxyDisable_CheckedChanged_1(ByVal sender As Object, ByVal e As System.EventArgs) Handles RadioButton_ProxyDisable.CheckedChanged
        ProxyTabEnableOP()
        ChangeButtonOKToEnabled()
    End Sub

    Private Sub RadioButton_Proxy_CheckedChanged_1(ByVal sender As Object, ByVal e As System.EventArgs) Handles RadioButton_Proxy.CheckedChanged
        ProxyTabEnableOP()
        ChangeButtonOKToEnabled()
    End Sub

    Private Sub LinkLabel_ProxyHelp_LinkClicked(ByVal sender As System.Object, _
    ByVal e As System.Windows.Forms.LinkLabelLinkClickedEventArgs) Handles LinkLabel_ProxyHelp.LinkClicked
        OpenUrl("https://support.example/faq/", False)
    End Sub


    ''' <summary>
    ''' The timer is stopped while TabShowControl refreshes the tabs and started again afterwards,
    ''' so the next interval counts from the end of the refresh.
    ''' </summary>
    Private Sub ShowState_Timer_Tick(ByVal sender As Object, ByVal e As System.EventArgs) Handles Timer_ShowState.Tick
        Timer_ShowState.Stop()

        Dim shareString As String = ""
        TabShowControl()

        Timer_ShowState.Start()
    End Sub

    ''' <summary>
    ''' After confirmation, stored credentials and any home-cloud access code and area are cleared,
    ''' and the aws folder is deleted before the application shuts down. ExitThread and Exit each
    ''' have their own Try, so a failure in the first still lets the second run.
    ''' </summary>
    Private Sub Button_Logout_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles Button_Logout.Click
        If MsgBox(PF.GetWording("Unlink_computer_message", True), MsgBoxStyle.YesNo, PF.GetWording("logout_confirm_title", True)) = MsgBoxResult.Yes Then
            PF.USERID = ""
            PF.userPassword = ""

            If PF.HomeCloud_IsHomeCloud Then
                PF.HomeCloud_Accesscode = ""
                PF.HomeCloud_AreaGuid = ""
            End If
            PF.KillAllProcess_OldVersion("elberix") ' for login compare
            Try
                Directory.Delete(PF.GetSystemDefaultDisk & "aws", True)
            Catch ex As Exception

            End Try

            exitFlag = False 'ok

            Try
                Application.ExitThread()
            Catch ex As Exception

            End Try
            Try
                Application.Exit()
            Catch ex As Exception

            End Try





        End If
    End Sub

    ''' <summary>
    ''' Opens the log folder in Explorer. The explorer path comes from the upper-cased system folder
    ''' with SYSTEM32 replaced, e.g. "C:\Windows\System32" becomes "C:\WINDOWS\explorer.exe". The
    ''' folder is AppData plus ProductFullName plus "\Logs".
    ''' </summary>
    Private Sub LinkLabel_GetLog_LinkClicked(ByVal sender As Object, ByVal e As System.Windows.Forms.LinkLabelLinkClickedEventArgs) Handles LinkLabel_GetLog.LinkClicked

        Dim explorerPathAndFilename As String = ""
        ' Get path of explorer.exe
        explorerPathAndFilename = Environment.GetFolderPath(Environment.SpecialFolder.System)
        explorerPathAndFilename = explorerPathAndFilename.ToUpper.Replace("SYSTEM32", "explorer.exe")

        Dim folderPath As String = ""
        folderPath = Environment.GetFolderPath(Environment.SpecialFolder.ApplicationData)
        ' Guarantees exactly one separator before ProductFullName, whether or not the folder path
        ' already ends with one.
        If (Not folderPath.EndsWith("\")) Then
            folderPath = folderPath + "\"
        End If
        folderPath = folderPath + PF.ProductFullName + "\Logs"


        Dim startInfo As New System.Diagnostics.ProcessStartInfo(explorerPathAndFilename)
        Try
            startInfo.Arguments = " " + folderPath
            startInfo.UseShellExecute = True
            startInfo.Verb = "open"
            Process.Start(startInfo)
        Catch ex As Exception

        End Try

        startInfo = Nothing

    End Sub

    ''' <summary>
    ''' The button is disabled and relabelled while the check runs on the UI thread, then restored.
    ''' Private clients test their gateway URL; other clients pass an empty string to CheckNet.
    ''' </summary>
    Private Sub Button_ConnectionTest_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles Button_ConnectionTest.Click

        Button_ConnectionTest.Enabled = False
        Button_ConnectionTest.Text = PF.GetWording("connecting", True)
        If PF.IsPrivateClient Then
            Dim sg_url As String = PF.RegkeyServiceGatewayURL
            ' An empty registry value falls back to GetPrivateClientSG_Url.
            If sg_url = "" Then
                sg_url = PF.GetPrivateClientSG_Url
            End If
            If sg_url = "" Then
                sg_url = PF.GetPrivateClientSG_Url()
            End If


            If SAPI.CheckNet(sg_url, False) Then
                MsgBox(PF.GetWording("connection_normal", True), MsgBoxStyle.OkOnly, PF.GetPrivateClientName)
            Else
                MsgBox(PF.GetWording("connection_failed__please_try_again_later", True), MsgBoxStyle.OkOnly, PF.GetPrivateClientName)
            End If

        Else

            If SAPI.CheckNet("", False) Then
                MsgBox(PF.GetWording("connection_normal", True), MsgBoxStyle.OkOnly, "BRIVERIA WebStorage")
            Else
                MsgBox(PF.GetWording("connection_failed__please_try_again_later", True), MsgBoxStyle.OkOnly, "BRIVERIA WebStorage")
            End If
        End If
        Button_ConnectionTest.Text = PF.GetWording("connection_test", True)
        Button_ConnectionTest.Enabled = True
    End Sub

    Private Sub Button_SyncNow_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles Button_SyncNow.Click
        PF.debugLog(weldeBex.PublicFunction.debugType.L1Message, "Button_SyncNow_Click !")
        ' The button toggles on its own caption. If it shows the cease wording, the service is
        ' stopped and sync disabled; any other caption starts sync. The comparison relies on
        ' GetWording returning the same text the caption was set from.
        If Button_SyncNow.Text = PF.GetWording("Button_CeaseSync", True) Then 'ceasing
            'need kill aws.exe and comhost exe
            PF.KillRunningAWSservice()
            PF.DisableSync = True
        Else
            Try
                Dim keys As Microsoft.Win32.RegistryKey
                keys = PF.OpenCurrentUserReg("SOFTWARE\OBSAZA\OmniStore\YoStore\" & PF.GetUID & "\ProblemFiles", True)
                ' DeleteSubKey with False does not throw when "sync" is missing;
                ' delete-then-create leaves an empty sync subkey. If any step throws, the rest of
                ' the reset is skipped and sync still starts.
                keys.DeleteSubKey("sync", False)
                keys.CreateSubKey("sync")
                keys.Close()
            Catch ex As Exception

            End Try

            PF.DisableSync = False
            PF.Backup_DBNeedReload = True

            ' The reload flag is set first so the restarted service reloads its database; the
            ' progress bar and file label then show the waiting state.
            PF.RunBackupService(True)


            ProgressBar_NowSync.Value = 0
            Label_SyncNowFileNameL.Text = PF.GetWording("MySync_NowSyncingAction_Waiting", True)
        End If
    End Sub

    Private Sub ComboBox_Language_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles ComboBox_Language.SelectedIndexChanged
        ChangeButtonOKToEnabled()
        ' The new language is saved only on OK; the label warns that a restart is needed for it.
        Label_RebootNeed.Visible = True

    End Sub

    Private Sub CheckBox_AutoSync_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles CheckBox_AutoSync.Click
        ChangeButtonOKToEnabled()
    End Sub


    Private Sub CheckBox_ShowOverlayIcon_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles CheckBox_ShowOverlayIcon.Click
        ChangeButtonOKToEnabled()
    End Sub

    Private Sub CheckBox_ShowPop_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles CheckBox_ShowPop.Click
        ChangeButtonOKToEnabled()
    End Sub

    Private Sub CheckBox_CreateShortcut_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles CheckBox_CreateShortcut.Click
        ChangeButtonOKToEnabled()
    End Sub

    Private Sub TextBox_MySyncFolderPath_TextChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles TextBox_MySyncFolderPath.TextChanged
        ChangeButtonOKToEnabled()
    End Sub

    Private Sub TextBox_ProxyUrl_TextChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles TextBox_ProxyUrl.TextChanged
        ChangeButtonOKToEnabled()
    End Sub

    Private Sub TextBox_ProxyPort_TextChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles TextBox_ProxyPort.TextChanged
        ChangeButtonOKToEnabled()
    End Sub

    Private Sub TextBox_ProxyUser_TextChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles TextBox_ProxyUser.TextChanged
        ChangeButtonOKToEnabled()
    End Sub

    Private Sub TextBox_ProxyPWD_TextChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles TextBox_ProxyPWD.TextChanged
        ChangeButtonOKToEnabled()
    End Sub

    Private Sub RadioButton_SpeedNotLimit_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs)
        ChangeButtonOKToEnabled()
    End Sub

    Private Sub RadioButton_SpeedLimit_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs)
        ChangeButtonOKToEnabled()
    End Sub

    Private Sub NumericUpDown_SpeedInKB_ValueChanged(ByVal sender As Object, ByVal e As System.EventArgs)
        ChangeButtonOKToEnabled()
    End Sub

    Private Sub RadioButton_Archive_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs)
        ChangeButtonOKToEnabled()
    End Sub

    Private Sub RadioButton_ArchiveDisable_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs)
        ChangeButtonOKToEnabled()
    End Sub

    Private Sub Button_BuyNow_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles Button_BuyNow.Click
        Try
            ' Private clients get no upgrade page; for others the URL comes from the URL_Upgrade
            ' wording entry.
            If Not PF.IsPrivateClient Then

                OpenUrl(PF.GetWording("URL_Upgrade", True), True)
            End If

        Catch ex As Exception

        End Try
    End Sub

    Private Sub LinkLabel_BuyNow_LinkClicked(ByVal sender As System.Object, ByVal e As System.Windows.Forms.LinkLabelLinkClickedEventArgs) Handles LinkLabel_BuyNow.LinkClicked
        Try
            If Not PF.IsPrivateClient Then

                OpenUrl(PF.GetWording("URL_Upgrade", True), True)
            End If

        Catch ex As Exception

        End Try
    End Sub


    Private Sub LinkLabel_ProblemFiles_LinkClicked(ByVal sender As Object, ByVal e As System.Windows.Forms.LinkLabelLinkClickedEventArgs) Handles LinkLabel_ProblemFiles.LinkClicked
        Using logF As New LogForm
        ' Gold Plus is detected by a case-insensitive search for "gold plus" in the package
        ' display name; the Using block disposes the log form after its modal dialog closes.
        If SAPI.Package_display.ToLower.IndexOf("gold plus") >= 0 Then
            logF.PackageIsGoldPlus = True
        Else
            logF.PackageIsGoldPlus = False
        End If
        If logF.ShowDialog = Windows.Forms.DialogResult.Yes Then

        End If
        End Using

    End Sub

    Private Sub ChangeButtonOKToEnabled()
        Button_OK.Enabled = True
    End Sub

    Private Sub ChangeButtonOKToDisabled()
        Button_OK.Enabled = False
    End Sub

    Private Sub LinkLabel_ChackUpdate_LinkClicked(ByVal sender As System.Object, ByVal e As System.Windows.Forms.LinkLabelLinkClickedEventArgs) Handles LinkLabel_ChackUpdate.LinkClicked

        ' Every exit path below resets the cursor, including the early exits and the outer Catch.
        Me.Cursor = Cursors.WaitCursor

        Try
            ' A private client with no update server URL leaves silently.
            If PF.IsPrivateClient AndAlso PF.GetPrivateClientUpdateServerUrl = "" Then
                Me.Cursor = Cursors.Default
                Exit Sub
            End If


            ' Uses the last recorded connection status instead of probing now; a False status
            ' shows the failure message and stops.
            Dim connectionStatus As Boolean = PF.get_LastConnectionToWWWStatus()


            If connectionStatus Then

            Else

                MsgBox(PF.GetWording("connection_failed__please_try_again_later"), MsgBoxStyle.OkOnly + MsgBoxStyle.Information, PF.GetWording("Updater_msg_title"))
                Me.Cursor = Cursors.Default
                Exit Sub

            End If

            Dim ud As New UpdateClass(Application.StartupPath)


            Try
                ud.Uid = SAPI.NowUserID
            Catch ex As Exception

            End Try

            ' Private clients point UpdateClass at their own update feed; other clients keep its
            ' default.
            If PF.IsPrivateClient Then
                ud.rss_update_url = PF.GetPrivateClientUpdateServerUrl
            End If

            PF.debugLog("Panel", "Update Url:" & PF.GetPrivateClientUpdateServerUrl, PublicFunction.LogLevel.CurrentStatus)
            If ud.CheckUpdate Then

                ' Message layout: Updater_msg, a line break, the version line with %value%
                ' replaced by UpdateDownloadVersion, a blank line from two CR/LF pairs, then
                ' Updater_Sync_msg.
                Dim upditeText As String = PF.GetWording("Updater_msg") & vbNewLine & PF.GetWording("Updater_msg_version").Replace("%value%", ud.UpdateDownloadVersion) & Chr(13) & Chr(10) & Chr(13) & Chr(10) & PF.GetWording("Updater_Sync_msg")
                Try
                    ' The download link comes from the update feed when it gives one; otherwise
                    ' from the private client's update file URL, or the default download page.
                    If ud.UpdateDownloadUrl.Length > 0 Then
                        ShowMsgDialog(PF.GetWording("Updater_msg_title"), upditeText, Nothing, ud.UpdateDownloadUrl, PF.GetWording("Update_btn_download_now"), "", "")
                    Else
                        If PF.IsPrivateClient Then
                            ShowMsgDialog(PF.GetWording("Updater_msg_title"), upditeText, Nothing, PF.GetPrivateClientUpdateFileUrl, PF.GetWording("Update_btn_download_now"), "", "")
                        Else
                            ShowMsgDialog(PF.GetWording("Updater_msg_title"), upditeText, Nothing, "https://downloads.example/navigate/downloads/menu.jsp?menu=win&fud=2", PF.GetWording("Update_btn_download_now"), "", "")
                        End If

                    End If
                Catch ex As Exception
                End Try


            Else
                MsgBox(PF.GetWording("msg_already_latest version"), MsgBoxStyle.OkOnly + MsgBoxStyle.Information, PF.GetWording("Updater_msg_title"))
            End If

        Catch ex As Exception

        End Try

        Me.Cursor = Cursors.Default
    End Sub
#End Region

    ''' <summary>
    ''' Acts only when an item is selected: opens FormCollaboration in ADD mode with this form's PF
    ''' and SAPI, and flags the backup database for reload only when the dialog returns OK.
    ''' </summary>
    Private Sub Button_Co_Sync_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button_Co_Sync.Click
        If ListView_Collaboration.SelectedItem IsNot Nothing Then
            Dim FC As New weldeBex.FormCollaboration
            FC.PF = PF
            FC.SAPI = SAPI
            FC.StartMode = "ADD"
            If FC.ShowDialog() = Windows.Forms.DialogResult.OK Then
                PF.Backup_DBNeedReload = True
            End If
        End If
    End Sub

    ''' <summary>
    ''' With an item selected, this only flags the backup database for reload.
    ''' </summary>
    Private Sub Button_Co_StopSync_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button_Co_StopSync.Click
        If ListView_Collaboration.SelectedItem IsNot Nothing Then
            Try
                PF.Backup_DBNeedReload = True
            Catch ex As Exception

            End Try

        End If
    End Sub

    ''' <summary>
    ''' Opens FormCollaboration in REMOVE mode regardless of selection; OK flags the backup database
    ''' for reload.
    ''' </summary>
    Private Sub Button_Co_Remove_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button_Co_Remove.Click
        Try
            Dim FC As New weldeBex.FormCollaboration
            FC.PF = PF
            FC.SAPI = SAPI
            FC.StartMode = "REMOVE"
            If FC.ShowDialog() = Windows.Forms.DialogResult.OK Then
                PF.Backup_DBNeedReload = True
            End If

        Catch ex As Exception

        End Try
    End Sub

    Private Sub Button_Co_Reflash_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button_Co_Reflash.Click
        ' Rebuilds the collaboration list from scratch.
        LoadTabCollaboration()
    End Sub

    Private Sub LinkLabel1_LinkClicked(ByVal sender As System.Object, ByVal e As System.Windows.Forms.LinkLabelLinkClickedEventArgs) Handles LinkLabel_Collaboration_LogView.LinkClicked
        Using logF As New LogForm
        If SAPI.Package_display.ToLower.IndexOf("gold plus") >= 0 Then
            logF.PackageIsGoldPlus = True
        Else
            logF.PackageIsGoldPlus = False
        End If
        If logF.ShowDialog = DialogResult.Yes Then

        End If
        End Using
    End Sub

    ''' <summary>
    ''' Losing focus disables all three collaboration buttons, but not to a mouse press on one of
    ''' them, whose click must still fire. Focus and selection events re-evaluate them.
    ''' </summary>
    Private Sub ListView_Collaboration_LostFocus(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ListView_Collaboration.LostFocus
        ' RectangleToScreen turns each button's client area into screen coordinates to compare
        ' with Control.MousePosition; leaving early keeps all three buttons as they were.
        For Each b As Button In {Button_Co_Remove, Button_Co_StopSync, Button_Co_Sync}
            If Control.MouseButtons <> Windows.Forms.MouseButtons.None AndAlso b.RectangleToScreen(b.ClientRectangle).Contains(Control.MousePosition) Then Exit Sub
        Next
        Button_Co_Remove.Enabled = False
        Button_Co_StopSync.Enabled = False
        Button_Co_Sync.Enabled = False
    End Sub

    ''' <summary>
    ''' Re-parses the selected entry and then updates the three buttons; GotFocus below does the
    ''' same, restoring buttons that LostFocus disabled.
    ''' </summary>
    Private Sub ListView_Collaboration_ItemSelectionChanged(ByVal sender As Object, ByVal e As LidorSystems.IntegralUI.ObjectEventArgs) Handles ListView_Collaboration.ItemSelectionChanged
        PaserDataOfCollaborationList()
        Change_Co_Button()
    End Sub

    Private Sub ListView_Collaboration_GotFocus(ByVal sender As Object, ByVal e As System.EventArgs) Handles ListView_Collaboration.GotFocus
        PaserDataOfCollaborationList()
        Change_Co_Button()
    End Sub


End Class
End Namespace
