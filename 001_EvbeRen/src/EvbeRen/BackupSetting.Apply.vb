' Applies the backup settings form when OK is clicked, and handles its update-check and upgrade
' links. Applying saves the backup rules, the advanced settings and the schedule in turn. If any
' of them reports a change, the backup database is marked for reload and the backup service is
' restarted once. The rule count decides whether the app backs up or only syncs. The form then
' refreshes its button, tabs and title, and closes unless the backup function is on and the
' package allows backup PCs.
Imports weldeBex
Imports weldeBex.Archive
Imports weldeBex.FileLockDetector
Imports weldeBex.ExcludeFileLib
Imports weldeBex.Backup

Namespace EvbeRen
Partial Public Class BackupSetting
    Inherits System.Windows.Forms.Form


    ''' <summary>
    ''' All three save steps always run, because none of the If blocks exits early. has_change just
    ''' collects their results, so a single reload and service restart covers every change.
    ''' </summary>
    Private Sub Button_SettingApply_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles Button_OK.Click
        Dim has_change As Boolean = False

        If fn_ApplyBackupRule() Then
            PF.debugLog("Panel", "Rule change and Save.", PublicFunction.LogLevel.Debug_Level_5)
            has_change = True
            
            PF.debugLog("Panel", "Rule count:" & PF.Backup_GetRuleListFromRuletable.Count , PublicFunction.LogLevel.Debug_Level_5)
            ' This only runs when the rule step reports a change. One or more rules turns backup
            ' on; zero rules, for example after deleting the last one, turns backup off and sets
            ' sync-only mode.
            If PF.Backup_GetRuleListFromRuletable.Count > 0 Then
                PF.Backup_Enable = True
                PF.SyncOnly = False
            Else
                PF.Backup_Enable = False
                PF.SyncOnly = True
            End If
        End If

        If fn_SaveAdvSetting() Then
            has_change = True
        End If

        If fn_SaveSchedule() Then
            has_change = True
        End If

        If has_change Then
            ' The reload flag is set before RunBackupService so the restarted service picks up the
            ' newly saved data.
            PF.Backup_DBNeedReload = True
            PF.RunBackupService(True)
        End If

        ChangeButtonOKToDisabled()
        ShowHideTab()

        If PF.Backup_GetRuleListFromRuletable.Count > 0 Then
            Label_RulesTitle.Text = PF.GetWording("TabPage_BackedUpItems_Title", True)
        Else
            Label_RulesTitle.Text = PF.GetWording("backup rules_null", True)
        End If


        'check package maxbackuppc
        Dim maxbackuppc As Integer = 0
        ' If reading the package limit throws, maxbackuppc stays 0, and the check below then
        ' closes the form.
        Try
            maxbackuppc = SAPI.Package_maxbackuppc
        Catch ex As Exception
            'nth
        End Try

        ' The form stays open only when both conditions hold. A limit of 0, or the backup function
        ' being off, closes it even after a successful save.
        If Not (PF.APP_Function_Backup_Enable And maxbackuppc > 0) Then
            Me.Close()
        End If
    End Sub

    Private Sub ChangeButtonOKToEnabled()
        Button_OK.Enabled = True
    End Sub
    Private Sub ChangeButtonOKToDisabled()
        Button_OK.Enabled = False
    End Sub


    Private Sub LinkLabel_ChackUpdate_LinkClicked(ByVal sender As System.Object, ByVal e As System.Windows.Forms.LinkLabelLinkClickedEventArgs)
        Dim link_area As LinkArea
        Me.Cursor = System.Windows.Forms.Cursors.WaitCursor
        Try
            ' A private client with no update server URL leaves silently, without any message.
            If PF.IsPrivateClient AndAlso PF.GetPrivateClientUpdateServerUrl = "" Then
                Me.Cursor = System.Windows.Forms.Cursors.Default
                Exit Sub
            End If

            If Not PF.LastConnectionToWWWStatus("") Then
                MsgBox(PF.GetWording("connection_failed__please_try_again_later", True), MsgBoxStyle.OkOnly, PF.GetWording("Updater_msg_title", True))
                Me.Cursor = System.Windows.Forms.Cursors.Default
                Exit Sub
            End If

            Dim uc As New UpdateClass(Windows.Forms.Application.StartupPath)
            Try
                ' A failure to get the user ID is ignored, and the update check goes ahead without
                ' a Uid.
                uc.Uid = SAPI.NowUserID
            Catch ex As Exception
                'nth
            End Try
            If PF.IsPrivateClient Then
                uc.rss_update_url = PF.GetPrivateClientUpdateServerUrl
            End If
            PF.debugLog("Panel", "Update Url:" & PF.GetPrivateClientUpdateServerUrl, PublicFunction.LogLevel.Debug_Level_5)
            If uc.CheckUpdate Then
                Dim msg As String = PF.GetWording("Updater_msg", True) &
                                    vbCrLf & PF.GetWording("Updater_msg_version", True).Replace("%value%", uc.UpdateDownloadVersion) &
                                    vbCrLf & vbCrLf & PF.GetWording("Updater_Sync_msg", True)
                Try
                    ' The download URL is chosen in order: the URL from the update check, else the
                    ' private client file URL, else the upgrade wording URL with the encoded web
                    ' auth string appended. link_area is passed at its default value.
                    If uc.UpdateDownloadUrl.Length > 0 Then
                        ShowMsgDialog(PF.GetWording("Updater_msg_title", True), msg,
                                      link_area, uc.UpdateDownloadUrl, PF.GetWording("Update_btn_download_now", True), "", "")
                    ElseIf PF.IsPrivateClient Then
                        ShowMsgDialog(PF.GetWording("Updater_msg_title", True), msg,
                                      link_area, PF.GetPrivateClientUpdateFileUrl, PF.GetWording("Update_btn_download_now", True), "", "")
                    Else
                        ShowMsgDialog(PF.GetWording("Updater_msg_title", True), msg,
                                      link_area, PF.GetWording("URL_Upgrade2", True) & PF.GetWebAuthenStringUrlEncode, PF.GetWording("Update_btn_download_now", True), "", "")
                    End If
                Catch ex As Exception
                End Try
            Else
                MsgBox(PF.GetWording("msg_already_latest version", True), MsgBoxStyle.OkOnly, PF.GetWording("Updater_msg_title", True))
            End If
        Catch ex As Exception
            'nth
        End Try
        Me.Cursor = System.Windows.Forms.Cursors.Default
    End Sub

    Private Sub Label_W_LinkClicked(ByVal sender As System.Object, ByVal e As System.Windows.Forms.LinkLabelLinkClickedEventArgs) Handles Label_W.LinkClicked
        ' The Tag picks the action: "LOG" opens the log dialog modally, and any other value opens
        ' the upgrade URL through the shell.
        If Label_W.Tag = "LOG" Then
            Using lf As New LogForm
            ' The package text is lowercased, so "Gold Plus" matches anywhere in it, in any case.
            If SAPI.Package_display.ToLower.IndexOf("gold plus") >= 0 Then
                lf.PackageIsGoldPlus = True
            Else
                lf.PackageIsGoldPlus = False
            End If
            If lf.ShowDialog = System.Windows.Forms.DialogResult.Yes Then
                'no action
            End If
            End Using

        Else
            Try
                System.Diagnostics.Process.Start(PF.GetWording("URL_Upgrade2", True) & PF.GetWebAuthenStringUrlEncode)
            Catch ex As Exception

            End Try
        End If
    End Sub
End Class
End Namespace
