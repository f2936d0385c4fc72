' Fills the account and network parts of a settings form and reacts to their controls.
' LoadAccountInfo reads package quota, expiry and backup-device counts from SAPI and PF and sets
' label text, visibility and the backup button's position and wording. The proxy radio buttons and
' text boxes copy their values into PF and derive the PF.UseProxy flag. Those writes are skipped
' until LoadNetworkSettingOK is true, so the loading code must set that flag only after the
' controls are filled. Other handlers run a connection test, store the upload speed limit, remove
' deselected sync folders and show live backup progress.
Imports System.IO
Imports weldeBex.PublicFunction
Imports ACVsWin
Imports System.Security.Cryptography
Namespace EvbeRen
Partial Public Class AWSNPSetting
    Inherits System.Windows.Forms.Form

#Disable Warning BC42105 ' 由於函式不會傳回值，因此函式的傳回值無法用於運算式中
#Disable Warning BC42105 ' 由於函式不會傳回值，因此函式的傳回值無法用於運算式中
#Disable Warning BC42105 ' 由於函式不會傳回值，因此函式的傳回值無法用於運算式中
#Disable Warning BC42105 ' 由於函式不會傳回值，因此函式的傳回值無法用於運算式中
#Disable Warning BC42105 ' 由於函式不會傳回值，因此函式的傳回值無法用於運算式中
#Disable Warning BC42105 ' 由於函式不會傳回值，因此函式的傳回值無法用於運算式中
#Disable Warning BC42105 ' 由於函式不會傳回值，因此函式的傳回值無法用於運算式中
#Disable Warning BC42105 ' 由於函式不會傳回值，因此函式的傳回值無法用於運算式中
#Disable Warning BC42105 ' 由於函式不會傳回值，因此函式的傳回值無法用於運算式中
#Disable Warning BC42105 ' 由於函式不會傳回值，因此函式的傳回值無法用於運算式中
    ''' <summary>
    ''' Backup controls are shown only when Package_maxbackuppc is numeric and greater than zero. In
    ''' every other case the max label, the current label, the backup button and the restore link
    ''' are all hidden.
    ''' </summary>
    Private Sub LoadAccountInfo()
        ' --- Account info ---
        Dim UID As String = PF.GetUID
        Label_AccountName.Text = PF.GetWording("Form_AdvSetting_Label_ProxyUID", True) & " " & UID

        ' BCPS2 is assigned only inside the branch that requires a positive numeric device limit.
        ' The restore-link block further down reads it only under that same test.
        Dim BCPS2 As BackupPCStatus

        ' --- PC backup info ---
        If IsNumeric(SAPI.Package_maxbackuppc) Then
            If CInt(SAPI.Package_maxbackuppc) > 0 Then
                Label_MaxBackupPC.Visible = True
                Label_NowBackupPC.Visible = True
                Button_BackupPC.Visible = True

                Label_MaxBackupPC.Text = PF.GetWording("maximum_backup_device", True) & " " & SAPI.Package_maxbackuppc

                Dim BCPS As BackupPCStatus = PublicModule.CheckBackupPCStatus("AWSNPSetting LoadAccountInfo 1")

                Try
                    ' A successful status check shows the live count and caches it in
                    ' PF.Backup_LastBackupPCCount. A failed check shows the cached count, or a
                    ' cache wording while the cache still holds -1. Example: a success that
                    ' returns 3 followed by a failure shows 3.
                    If BCPS.NowBackupPCStatus Then
                        Label_NowBackupPC.Text = PF.GetWording("current_backup_device", True) & " " & BCPS.NowBackupPCCount
                        PF.Backup_LastBackupPCCount = BCPS.NowBackupPCCount

                    Else
                        If PF.Backup_LastBackupPCCount = -1 Then
                            Label_NowBackupPC.Text = PF.GetWording("current_backup_device", True) & " " & PF.GetWording("backup_info_cache", True)
                            PF.Backup_LastBackupPCCount = -1
                        Else
                            Label_NowBackupPC.Text = PF.GetWording("current_backup_device", True) & " " & PF.Backup_LastBackupPCCount
                        End If

                    End If
                Catch ex As Exception
                End Try

                ' A second, separate status query runs here. Its count decides both whether the
                ' restore link is shown and where the backup button is placed.
                BCPS2 = PublicModule.CheckBackupPCStatus("AWSNPSetting LoadAccountInfo 2")


                If BCPS2.NowBackupPCCount > 0 Then
                    If PF.IsPrivateClient Then
                        LinkLabel_RestoreSetting.Visible = False
                    Else
                        LinkLabel_RestoreSetting.Visible = True
                    End If

                    ' With at least one device, the button sits directly under the current-count
                    ' label.
                    Button_BackupPC.Top = Label_NowBackupPC.Top + Label_NowBackupPC.Height
                Else
                    LinkLabel_RestoreSetting.Visible = False

                    ' With no devices, the button moves down by half the gap between the link and
                    ' the button. Example: a label at top 100 with height 20, a link at 160 and a
                    ' button at 120 gives 120 + (160 - 120) / 2 = 140.
                    Button_BackupPC.Top = CInt(Label_NowBackupPC.Top + Label_NowBackupPC.Height + ((LinkLabel_RestoreSetting.Top - Button_BackupPC.Top) / 2))
                End If

                ' The button offers setup once the backup wizard has run for this registry key,
                ' and otherwise offers to open backup.
                If PF.CheckFunctionWizardHadRun(ProductNames.RegKey_Name, "Backup", "") Then
                    Button_BackupPC.Text = PF.GetWording("panel_setup", True)
                Else
                    Button_BackupPC.Text = PF.GetWording("open_backup", True)
                End If
            Else
                Label_MaxBackupPC.Visible = False
                Button_BackupPC.Visible = False
                Label_NowBackupPC.Visible = False
                LinkLabel_RestoreSetting.Visible = False
            End If
        Else
            Label_MaxBackupPC.Visible = False
            Button_BackupPC.Visible = False
            Label_NowBackupPC.Visible = False
            LinkLabel_RestoreSetting.Visible = False
        End If

        ' For clients that are not private, the restore link is always shown. Its Tag is "2" when
        ' at least one backup device exists and "1" in every other case, including a zero or
        ' non-numeric limit.
        If Not PF.IsPrivateClient Then
            LinkLabel_RestoreSetting.Links.Clear()

            If IsNumeric(SAPI.Package_maxbackuppc) Then
                If CInt(SAPI.Package_maxbackuppc) > 0 Then
                    If BCPS2.NowBackupPCCount > 0 Then
                        LinkLabel_RestoreSetting.Text = PF.GetWording("Boot_to_new_backup_Msg2", True)
                        LinkLabel_RestoreSetting.Tag = "2"
                        LinkLabel_RestoreSetting.Visible = True
                    Else
                        LinkLabel_RestoreSetting.Text = PF.GetWording("Boot_to_new_backup_Msg1", True)
                        LinkLabel_RestoreSetting.Tag = "1"
                        LinkLabel_RestoreSetting.Visible = True
                    End If
                Else

                    LinkLabel_RestoreSetting.Text = PF.GetWording("Boot_to_new_backup_Msg1", True)
                    LinkLabel_RestoreSetting.Tag = "1"
                    LinkLabel_RestoreSetting.Visible = True
                End If
            Else
                LinkLabel_RestoreSetting.Text = PF.GetWording("Boot_to_new_backup_Msg1", True)
                LinkLabel_RestoreSetting.Tag = "1"
                LinkLabel_RestoreSetting.Visible = True
            End If

            ' Links were cleared above, so after the text changes exactly one link covers the
            ' whole new text.
            LinkLabel_RestoreSetting.Links.Add(0, LinkLabel_RestoreSetting.Text.Length)
        End If

        ' Capacities are multiplied by 1024 twice before formatting, so these SAPI values are
        ' treated as megabytes and converted to bytes.
        If SAPI.IsNowPackageUnlimited Then

            Label_TotalSpace.Text = PF.GetWording("total_sizes_", True) & " " & PF.GetWording("Unlimited", True)

            If IsNumeric(SAPI.Package_usedCapacity) Then
                Label_UsedSpace.Text = PF.GetWording("panel_used_space", True) & " " & PF.SizeStrFromLength(SAPI.Package_usedCapacity * 1024 * 1024, "0 GB")
            Else
                Label_UsedSpace.Text = PF.GetWording("panel_used_space", True) & " "
            End If
        Else
            If IsNumeric(SAPI.Package_capacity) Then
                ' If privateclient and flag is settings, not show this
                If PF.IsPrivateClient AndAlso PF.GetPrivateClientNoTotalSpaceInfo Then
                    Label_TotalSpace.Text = ""
                    If IsNumeric(SAPI.Package_usedCapacity) Then
                        Label_UsedSpace.Text = PF.GetWording("panel_used_space", True) & " " & PF.SizeStrFromLength(SAPI.Package_usedCapacity * 1024 * 1024, "0 GB")
                    Else
                        Label_UsedSpace.Text = PF.GetWording("panel_used_space", True) & " "
                    End If
                Else
                    Label_TotalSpace.Text = PF.GetWording("total_sizes_", True) & " " & PF.SizeStrFromLength(SAPI.Package_capacity * 1024 * 1024, "0 Byte")

                    If IsNumeric(SAPI.Package_usedCapacity) Then
                        If SAPI.Package_usedCapacity > 0 Then
                            Dim p_str As String = "0%"
                            Try
                                ' The percentage is used divided by capacity, shown with two
                                ' decimals. Any non-zero ratio below 0.01% is raised to 0.01% so
                                ' that small usage never reads as zero. Example: 1 MB used of
                                ' 50000 gives 0.002%, which is shown as 0.01%. A conversion
                                ' failure keeps "0%".
                                Dim ratio As Double = CDbl(SAPI.Package_usedCapacity) / CDbl(SAPI.Package_capacity)
                                p_str = Format(ratio, "0.00%")
                                If ratio * 100 < 0.01 Then
                                    p_str = "0.01%"
                                End If
                            Catch ex As Exception

                            End Try

                            Label_UsedSpace.Text = PF.GetWording("panel_used_space", True) & " " & PF.SizeStrFromLength(SAPI.Package_usedCapacity * 1024 * 1024, "0 GB") & "(" & p_str & ")"
                        Else
                            Label_UsedSpace.Text = PF.GetWording("panel_used_space", True) & " " & PF.SizeStrFromLength(SAPI.Package_usedCapacity * 1024 * 1024, "0 GB") & "(0%)"
                        End If
                    Else
                        Label_UsedSpace.Text = PF.GetWording("panel_used_space", True) & " "
                    End If

                End If
            Else
                Label_TotalSpace.Text = PF.GetWording("total_sizes_", True) & " "
                If IsNumeric(SAPI.Package_usedCapacity) Then
                    Label_UsedSpace.Text = PF.GetWording("panel_used_space", True) & " " & PF.SizeStrFromLength(SAPI.Package_usedCapacity * 1024 * 1024, "0 GB")
                Else
                    Label_UsedSpace.Text = PF.GetWording("panel_used_space", True) & " "
                End If
            End If
        End If

        Try
            ' Expiry is considered only for packages that are not time-unlimited. A date more than
            ' 50 years ahead is treated as needing no display. Business accounts always hide the
            ' label, and any exception in this block is swallowed.
            If Not SAPI.IsNowPackageTimeUnlimited Then
                If IsDate(SAPI.Package_expire) Then
                    If DateDiff(DateInterval.Year, Now, CDate(SAPI.Package_expire)) > 50 Then
                        ' Dont need to show
                        Label_ExpireDate.Visible = False
                    Else
                        Label_ExpireDate.Visible = False


                        Label_ExpireDate.Text = PF.GetWording("asuscloud_next_expiration_date", True) & " " & Format(CDate(SAPI.Package_expire), "yyyy/MM/dd")

                    End If
                Else
                    Label_ExpireDate.Visible = False

                    Label_ExpireDate.Text = PF.GetWording("asuscloud_next_expiration_date", True) & " " & Format(CDate(SAPI.Package_expire), "yyyy/MM/dd")

                End If
            End If


            If SAPI.Business_IsBusinessAccount = True Then
                Label_ExpireDate.Visible = False
            End If
        Catch ex As Exception

        End Try



        ' --- PC Name ---
        If PF.Backup_ComputerNickname = "" Then
            ' With no nickname set, the machine name is shown instead.
            Label_PCName.Text = PF.GetWording("TabPage_AccountInfo_computername", True) & " " & My.Computer.Name
        Else
            Label_PCName.Text = PF.GetWording("TabPage_AccountInfo_computername", True) & " " & PF.Backup_ComputerNickname
        End If


        ' --- Version ---
        Label_Version.Text = PF.GetWording("TabPage_AccountInfo_version", True) & " " & PF.ClientVersion
    End Sub

    ''' <summary>
    ''' The manual proxy fields are editable only while the manual proxy option is selected.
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
    ''' Switching options raises CheckedChanged on both the radio being unchecked and the one being
    ''' checked, so this pair runs twice per switch. Both runs read the same final radio state, so
    ''' the saved flag ends up the same.
    ''' </summary>
    Private Sub RadioButton_AutoProxy_CheckedChanged(sender As Object, e As EventArgs) Handles RadioButton_AutoProxy.CheckedChanged
        ChangeProxyState()
        SaveSetting_Proxy()
    End Sub

    Private Sub RadioButton_ProxyDisable_CheckedChanged(sender As Object, e As EventArgs) Handles RadioButton_ProxyDisable.CheckedChanged
        ChangeProxyState()
        SaveSetting_Proxy()
    End Sub

    Private Sub RadioButton_Proxy_CheckedChanged(sender As Object, e As EventArgs) Handles RadioButton_Proxy.CheckedChanged
        ChangeProxyState()
        SaveSetting_Proxy()
    End Sub

    ''' <summary>
    ''' Any change in one box copies all four proxy fields into PF, so PF always holds a matching
    ''' set. The guard stops these writes while the boxes are being filled during load.
    ''' </summary>
    Private Sub TextBox_ProxyUrl_TextChanged(sender As Object, e As EventArgs) Handles TextBox_ProxyUrl.TextChanged
        If LoadNetworkSettingOK = False Then
            Exit Sub
        End If
        PF.ProxyUrl = TextBox_ProxyUrl.Text
        PF.ProxyPort = TextBox_ProxyPort.Text
        PF.ProxyUID = TextBox_ProxyUser.Text
        PF.ProxyPassword = TextBox_ProxyPWD.Text

        SaveSetting_Proxy()
    End Sub

    Private Sub TextBox_ProxyPort_TextChanged(sender As Object, e As EventArgs) Handles TextBox_ProxyPort.TextChanged
        If LoadNetworkSettingOK = False Then
            Exit Sub
        End If
        PF.ProxyUrl = TextBox_ProxyUrl.Text
        PF.ProxyPort = TextBox_ProxyPort.Text
        PF.ProxyUID = TextBox_ProxyUser.Text
        PF.ProxyPassword = TextBox_ProxyPWD.Text

        SaveSetting_Proxy()
    End Sub

    Private Sub TextBox_ProxyUser_TextChanged(sender As Object, e As EventArgs) Handles TextBox_ProxyUser.TextChanged
        If LoadNetworkSettingOK = False Then
            Exit Sub
        End If
        PF.ProxyUrl = TextBox_ProxyUrl.Text
        PF.ProxyPort = TextBox_ProxyPort.Text
        PF.ProxyUID = TextBox_ProxyUser.Text
        PF.ProxyPassword = TextBox_ProxyPWD.Text

        SaveSetting_Proxy()
    End Sub

    Private Sub TextBox_ProxyPWD_TextChanged(sender As Object, e As EventArgs) Handles TextBox_ProxyPWD.TextChanged
        If LoadNetworkSettingOK = False Then
            Exit Sub
        End If
        PF.ProxyUrl = TextBox_ProxyUrl.Text
        PF.ProxyPort = TextBox_ProxyPort.Text
        PF.ProxyUID = TextBox_ProxyUser.Text
        PF.ProxyPassword = TextBox_ProxyPWD.Text

        SaveSetting_Proxy()
    End Sub


    ''' <summary>
    ''' UseProxy becomes "A" for automatic and "N" for disabled. Manual proxy gives "Y" only when
    ''' the URL is not blank; a blank or whitespace URL falls back to "A". If no radio is checked,
    ''' the flag is left unchanged.
    ''' </summary>
    Private Sub SaveSetting_Proxy()
        If LoadNetworkSettingOK = False Then
            Exit Sub
        End If
        If PF Is Nothing Then
            Exit Sub
        End If
        If RadioButton_AutoProxy.Checked Then
            PF.UseProxy = "A"
        ElseIf RadioButton_Proxy.Checked Then
            If TextBox_ProxyUrl.Text.Trim = "" Then
                PF.UseProxy = "A"
            Else
                PF.UseProxy = "Y"
            End If
        ElseIf RadioButton_ProxyDisable.Checked = True Then
            PF.UseProxy = "N"
        End If
    End Sub

    ''' <summary>
    ''' The test runs synchronously on the UI thread, so the form waits until IsConnectionToWWW
    ''' returns. The button is disabled and relabelled meanwhile, then restored at the end.
    ''' </summary>
    Private Sub Button_ConnectionTest_Click(sender As Object, e As EventArgs) Handles Button_ConnectionTest.Click
        Button_ConnectionTest.Enabled = False
        Button_ConnectionTest.Text = PF.GetWording("connecting", True)


        If PF.IsPrivateClient Then
            ' A private client tests its service gateway URL from the registry and falls back to
            ' the configured gateway URL. Other clients pass an empty string.
            Dim ServerURL As String = PF.RegkeyServiceGatewayURL
            If ServerURL = "" Then ServerURL = PF.GetPrivateClientSG_Url
            If ServerURL = "" Then ServerURL = PF.GetPrivateClientSG_Url

            If PF.IsConnectionToWWW(ServerURL) Then
                MsgBox(PF.GetWording("connection_normal", True), vbOKOnly, PF.GetPrivateClientName)
            Else
                ' A failure while a proxy is in use shows a different message from a plain
                ' failure.
                If PF.IsProxy Then
                    MsgBox(PF.GetWording("Msg_NotConnection2", True), vbOKOnly, PF.GetPrivateClientName)
                Else
                    MsgBox(PF.GetWording("connection_failed__please_try_again_later", True), vbOKOnly, PF.GetPrivateClientName)
                End If
            End If
        Else
            If PF.IsConnectionToWWW("") Then
                MsgBox(PF.GetWording("connection_normal", True), vbOKOnly, "BRIVERIA WebStorage")
            Else
                If PF.IsProxy Then
                    MsgBox(PF.GetWording("Msg_NotConnection2", True), vbOKOnly, "BRIVERIA WebStorage")
                Else
                    MsgBox(PF.GetWording("connection_failed__please_try_again_later", True), vbOKOnly, "BRIVERIA WebStorage")
                End If
            End If
        End If

        Button_ConnectionTest.Text = PF.GetWording("connection_test", True)
        Button_ConnectionTest.Enabled = True
    End Sub

    ''' <summary>
    ''' Any exception raised while saving the speed limit is swallowed.
    ''' </summary>
    Private Sub ComboBox_SpeedLimit_SelectedIndexChanged(sender As Object, e As EventArgs) Handles ComboBox_SpeedLimit.SelectedIndexChanged
        Try
            SaveSetting_SpeedLimit()
        Catch ex As Exception

        End Try
    End Sub

    ''' <summary>
    ''' A non-numeric selection, such as no selection at all, stores 2000 Kbps.
    ''' </summary>
    Private Sub SaveSetting_SpeedLimit()
        If IsNumeric(ComboBox_SpeedLimit.SelectedItem) Then
            PF.UploadSpeedInKbps = CInt(ComboBox_SpeedLimit.SelectedItem)
        Else
            PF.UploadSpeedInKbps = 2000
        End If
    End Sub


    Private Sub Button_Cancel_Click(sender As Object, e As EventArgs)

        Me.Close()
    End Sub

    ''' <summary>
    ''' Each entry from the selective-sync rule list is handled in four steps. Its local folder is
    ''' sent to the recycle bin, and the matching folder under the AWO path is deleted. In the
    ''' user's info file, its FOLDER_ID value is cleared and its PRESENTATION value is set to -1.
    ''' </summary>
    Private Sub RemoveUnSelectiveSyncAwoIniFile()

        Dim unSelectiveSyncList As ArrayList = PF.Sync_SelectiveSync_GetRule()
        Dim SyncLocalFolder As String = PF.MySyncFolderState_MySyncFolderPath

        Dim i As Integer



        ' Every step has its own Try, so one failing folder does not stop the rest. A Nothing list
        ' fails on Count and is caught by the outer Try.
        Try
            If unSelectiveSyncList.Count > 0 Then
                For i = 0 To unSelectiveSyncList.Count - 1

                    Try
                        ' Paths are joined by plain concatenation, so the base path and the
                        ' entries must already carry their separators. Trim(" " & entry) turns
                        ' each item into a trimmed string.
                        Microsoft.VisualBasic.FileIO.FileSystem.DeleteDirectory(SyncLocalFolder & Trim(" " & unSelectiveSyncList(i)), FileIO.UIOption.OnlyErrorDialogs, FileIO.RecycleOption.SendToRecycleBin)
                    Catch ex As Exception
                        PF.debugLog2("AWSNPSetting RemoveUnSelectiveSyncAwoIniFile", ex.Message, weldeBex.PublicFunction.LogLevel.normal)
                    End Try

                Next

            End If

        Catch ex As Exception

        End Try


        Try
            ' The info file sits in the .awo subfolder and is named after the current user ID.
            Dim awo_info_file As String = PF.Backup_GetRealAWOPath(SyncLocalFolder, False) & ".awo\" & SAPI.NowUserID & "_-10000_info.EEESYNC"
            Dim awoInfoFolder As String = PF.Backup_GetRealAWOPath(SyncLocalFolder, False)
            For i = 0 To unSelectiveSyncList.Count - 1
                Try
                    Directory.Delete(awoInfoFolder & unSelectiveSyncList(i), True)
                Catch ex As Exception
                    PF.debugLog2("AWSNPSetting RemoveUnSelectiveSyncAwoIniFile", ex.Message, weldeBex.PublicFunction.LogLevel.normal)
                End Try

                Try
                    WritePrivateProfileString("FOLDER_ID", Trim(" " & unSelectiveSyncList(i)), "", awo_info_file)
                Catch ex As Exception
                End Try
                Try
                    WritePrivateProfileString("PRESENTATION", Trim(" " & unSelectiveSyncList(i)), "-1", awo_info_file)
                Catch ex As Exception
                End Try
            Next
        Catch ex As Exception

        End Try

    End Sub

    ''' <summary>
    ''' The overlay-icon setting is stored as the inverse of the checkbox. The form closes only when
    ''' backup is disabled or the package allows no backup device. An unparseable device limit
    ''' counts as 0, which also closes the form.
    ''' </summary>
    Private Sub Button_SettingApply_Click(sender As Object, e As EventArgs)


        Try
            PF.HideSyncOverlayIcon = (CheckBox_ShowOverlayIcon.Checked = False)
        Catch ex As Exception
            'do nothing
        End Try

        Dim MaxBackupPC As Integer = 0
        Try
            MaxBackupPC = CInt(SAPI.Package_maxbackuppc)
        Catch ex As Exception
        End Try


        If PF.APP_Function_Backup_Enable = False OrElse MaxBackupPC <= 0 Then
            Me.Close()
        End If
    End Sub

    ''' <summary>
    ''' These handlers share the radio events with the ones above, so every switch also runs
    ''' ProxyTabEnableOP.
    ''' </summary>
    Private Sub RadioButton_AutoProxy_CheckedChanged_1(sender As Object, e As EventArgs) Handles RadioButton_AutoProxy.CheckedChanged

        ProxyTabEnableOP()

    End Sub

    Private Sub RadioButton_ProxyDisable_CheckedChanged_1(sender As Object, e As EventArgs) Handles RadioButton_ProxyDisable.CheckedChanged
        ProxyTabEnableOP()
    End Sub

    Private Sub RadioButton_Proxy_CheckedChanged_1(sender As Object, e As EventArgs) Handles RadioButton_Proxy.CheckedChanged
        ProxyTabEnableOP()
    End Sub

    Private Sub LinkLabel_ProxyHelp_LinkClicked(sender As Object, e As LinkLabelLinkClickedEventArgs) Handles LinkLabel_ProxyHelp.LinkClicked

        OpenUrl("https://support.cloudstore.example/faq/", False)

    End Sub

    ''' <summary>
    ''' Sync and backup status are refreshed first. The log-view link is then shown when backup scan
    ''' and event are both idle. It is also shown when the sync event is idle and the sync scan is
    ''' idle or running. Because one Try wraps everything, an exception skips the remaining steps,
    ''' including recent files.
    ''' </summary>
    Private Sub ShowServiceStatus()

        Try
            ShowSyncStatus()

            ShowBackupStatus()

            If (PF.BackupState_BackupScanStatus = weldeBex.PublicFunction.BackupStatus.none AndAlso PF.BackupState_BackupEventStatus = weldeBex.PublicFunction.BackupStatus.none) OrElse _
                (PF.Sync_SyncEventStatus = weldeBex.PublicFunction.SyncStatus.none AndAlso _
                (PF.Sync_SyncScanStatus = weldeBex.PublicFunction.SyncStatus.none Or PF.Sync_SyncScanStatus = weldeBex.PublicFunction.SyncStatus.Running)) Then
                '顯示Log View連結
                ShowLogViewLink()
            End If

            ShowRecentFiles()

        Catch ex As Exception

        End Try

    End Sub


    ''' <summary>
    ''' A disconnected service shows the complete image with blank text. When connected, the label
    ''' shows paused if backup is disabled, done if both backup states are none, and upload progress
    ''' otherwise.
    ''' </summary>
    Private Sub ShowBackupStatus()

        Try
            If SAPI.IsConnected Then
                If Not PF.Backup_Enable Then
                    PictureBox_BackupStatus.BackgroundImage = My.Resources.complete3
                    Label_BackupStatus.Text = PF.GetWording("Backup_BackupIsPaused", True)
                Else
                    If PF.BackupState_BackupScanStatus = weldeBex.PublicFunction.BackupStatus.none AndAlso PF.BackupState_BackupEventStatus = weldeBex.PublicFunction.BackupStatus.none Then
                        PictureBox_BackupStatus.BackgroundImage = My.Resources.complete3
                        Label_BackupStatus.Text = PF.GetWording("webstorage_status_backedup", True)
                    Else

                        PictureBox_BackupStatus.BackgroundImage = My.Resources.ing3

                        Dim pb As Long = 0
                        Dim uploading_text As String = ""
                        Dim percent_of_pb As String = ""


                        pb = PF.BackupState_OnProcessingBackupFileSize
                        Try
                            If pb > 0 Then
                                ' Progress is processed size times 100 divided by the file size,
                                ' rounded by CLng and capped at "100 %". Example: 50 bytes
                                ' processed of 200 gives "25 %  ".
                                Dim tbv As Double = PF.BackupState_OnProcessingBackupFileProcessedSize * 100
                                Try
                                    pb = CLng(tbv / pb)
                                Catch ex As Exception
                                    pb = 0
                                End Try

                                Try
                                    If pb >= 100 Then
                                        percent_of_pb = "100 %  "
                                    Else
                                        percent_of_pb = pb & " %  "
                                    End If
                                Catch ex As Exception
                                End Try


                                Try
                                    uploading_text = ""
                                    Dim now_sync_path As String = PF.BackupState_OnProcessingBackupFile
                                    ' Upload text is built only when the current file still exists
                                    ' on disk. Otherwise, or when no size is known, the generic
                                    ' wording from GetHadSyncDownWording is shown.
                                    If Not String.IsNullOrEmpty(now_sync_path) Then
                                        If File.Exists(now_sync_path) Then
                                            uploading_text = PF.GetWording("MyBackup_NowSyncingAction_Upload", True) & "  "
                                            uploading_text &= PF.GetNameFromPath(PF.BackupState_OnProcessingBackupFile)
                                            uploading_text &= " ... " & percent_of_pb
                                        End If
                                    End If

                                    If String.IsNullOrEmpty(uploading_text) Then
                                        uploading_text = PF.GetHadSyncDownWording(True)
                                    End If
                                Catch ex As Exception
                                End Try
                            Else
                                uploading_text = PF.GetHadSyncDownWording(True)
                            End If

                        Catch ex As Exception
                            uploading_text = PF.GetHadSyncDownWording(True)
                        End Try

                        Label_BackupStatus.Text = uploading_text
                    End If

                End If
            Else
                PictureBox_BackupStatus.BackgroundImage = My.Resources.complete3
                Label_BackupStatus.Text = ""
            End If
        Catch ex As Exception

        End Try

    End Sub

End Class
End Namespace
