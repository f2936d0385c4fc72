' Fills a backup settings form with localized captions and keeps its status tab current from
' backup state held in PF. LoadFormWording sets the starting texts once. LoadTabState runs on a
' timer: it refreshes PF's counters, writes overall and per-file progress to labels and bars, then
' chooses one notice for Label_W, which may come from problem-file entries in the current user's
' registry. The tick handler stops the timer before each refresh and LoadTabState restarts it at
' the end, so one refresh never overlaps another. CheckRuleIsBackup colours a rule row according
' to its size columns.
Imports LidorSystems.IntegralUI

Namespace EvbeRen
Partial Public Class BackupSetting
    Inherits System.Windows.Forms.Form

#Region "Loading"
    ''' <summary>
    ''' Sets the starting captions, with True passed to GetWording throughout, and puts every
    ''' counter at zero so nothing stale shows before the first timer refresh.
    ''' </summary>
    Private Sub LoadFormWording()
        Me.Text = PF.GetWording("Form_BackupSetup_Entry_Label_Title", True)

        ' Tab captions get two leading spaces of padding before the localized text.
        Me.TabPage_Status.Text = "  " & PF.GetWording("TabPage_Status", True)
        Me.TabPage_Rules.Text = "  " & PF.GetWording("BackedUpItems_Column_Rules", True)

        Me.TabPage_AdvSetting.Text = "  " & PF.GetWording("TabPage_AdvancedSetting", True)
        Me.TabPage_Schedule.Text = "  " & PF.GetWording("TabPage_Schedule", True)
        Me.Label_AB_PV.Text = "0%"
        Me.Label_SyncNowFileNameL.Text = ""

        Me.CheckBox_ShowOverlayIcon.Text = PF.GetWording("lb_ShowOverlayIcon", True)


        Me.TabPage_Status.ToolTip = PF.GetWording("TabPage_Status", True)

        Me.Label_AB_BackedUp.Text = PF.GetWording("lb_BackedUp", True)
        Me.Label_AB_Pending.Text = PF.GetWording("lb_Pending", True)
        ' The value labels stay hidden, because LoadTabState writes the counts straight into
        ' Label_AB_BackedUp and Label_AB_Pending instead.
        Me.Label_AB_BackedUpV.Visible = False
        Me.Label_AB_BackedUpV.Text = PF.GetWording("FilesAndSize", True) _
        .Replace("%value1", "0").Replace("%value2", "0")
        Me.Label_AB_PendingV.Visible = False
        Me.Label_AB_PendingV.Text = PF.GetWording("FilesAndSize", True) _
        .Replace("%value1", "0").Replace("%value2", "0")

        Me.Label_NB_BackedUp.Text = PF.GetWording("lb_BackedUpNow", True)
        Me.Label_NowBackupFile.Text = ""
        Me.Label_Backup_NowState.Text = ""

        Me.Label_AB_PV.Text = "0 %"
        Me.Label_NB_PV.Text = "0 %"

        ' The rules title depends on whether the rule table holds at least one rule; with an empty
        ' table it falls back to the "backup rules_null" wording.
        If PF.Backup_GetRuleListFromRuletable.Count > 0 Then
            Me.Label_RulesTitle.Text = PF.GetWording("TabPage_BackedUpItems_Title", True)
        Else
            Me.Label_RulesTitle.Text = PF.GetWording("backup rules_null", True)
        End If


        ' Headers are set from column index 1 onward, so column 0 keeps the text it was given in
        ' the designer.
        Me.ListView_Rules.Columns.Item(1).HeaderText = PF.GetWording("BackedUpItems_Column_Rules", True)
        Me.ListView_Rules.Columns.Item(2).HeaderText = PF.GetWording("BackedUpItems_Column_BackupSize", True)
        Me.ListView_Rules.Columns.Item(3).HeaderText = PF.GetWording("BackedUpItems_Column3_totalsize", True)
        Me.Button_AddFolder.Text = PF.GetWording("Button_AddFolder", True)
        Me.Button_AddFile.Text = PF.GetWording("Button_AddFile", True)


        Me.TabPage_AdvSetting.ToolTip = PF.GetWording("TabPage_AdvSetting", True)

        Me.CheckBox_ShowOverlayIcon.Text = PF.GetWording("lb_ShowOverlayIcon", True)
        Me.CheckBox_ShowPop_BackupFinish.Text = PF.GetWording("lb_ShowPop_BackupFinish", True)
        Me.CheckBox_ShowPop_Schedule.Text = PF.GetWording("lb_ShowPop_Schedule", True)
        Me.CheckBox_ShowPop_NotBackup.Text = PF.GetWording("lb_ShowPop_NotBackup", True)
        Me.Label_FileType.Text = PF.GetWording("lb_ExcludedFileType", True)
        Me.Label_EnterFileType.Text = PF.GetWording("lb_ExcludedFileType", True)
        Me.Button_Add.Text = PF.GetWording("Button_Add", True)
        Me.Label_EnterFileType.Text = PF.GetWording("lb_EnterFileType", True)

        Me.TabPage_Schedule.ToolTip = PF.GetWording("TabPage_Schedule", True)
        Me.RadioButton_ContinousBackup.Text = PF.GetWording("RadioButton_ContinousBackup", True)
        Me.RadioButton_ScheduleBackup.Text = PF.GetWording("RadioButton_ScheduleBackup", True)
        Me.Label_Shcedule_From.Text = PF.GetWording("lb_Shcedule_From", True)
        Me.Label_Shcedule_To.Text = PF.GetWording("lb_Shcedule_To", True)

    End Sub

#End Region

#Region "Tab"

    ''' <summary>
    ''' Changing tabs triggers nothing here; the status tab refreshes only from the timer.
    ''' </summary>
    Private Sub TabControl_Backup_SelectedPageChanged(ByVal sender As Object, ByVal e As ObjectEventArgs) Handles TabControl_Backup.SelectedPageChanged
    End Sub

#Region "LoadTabState"
    ''' <summary>
    ''' Stopping first keeps ticks from stacking up while LoadTabState runs, since it can pump
    ''' messages through DoEvents; LoadTabState starts the timer again as its last step.
    ''' </summary>
    Private Sub ReloadSataeTimer_Tick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ReloadSataeTimer.Tick
        ReloadSataeTimer.Stop()
        Call LoadTabState()
    End Sub

    ''' <summary>
    ''' Reads PF state in a fixed order (counts, overall percent, per-file progress, notice) and
    ''' writes it to the status controls. Each section has its own empty Catch, so a failure leaves
    ''' that section's controls as they were and the refresh goes on.
    ''' </summary>
    Private Sub LoadTabState()
        ' Assigning the WithEvents field hooks up ReloadSataeTimer_Tick through its Handles
        ' clause, so a timer created here still drives later refreshes.
        If ReloadSataeTimer Is Nothing Then
            ReloadSataeTimer = New System.Windows.Forms.Timer()
            ReloadSataeTimer.Interval = 1000
            ReloadSataeTimer.Enabled = True
        End If

        ' The counters must be recounted before anything below reads them, or the labels would
        ' show the previous cycle's numbers.
        Call PF.CountBackupAndSync()

        '*********Status Tab  Left ************
        Dim vBackupPercent As Long
        Dim vTmpStr As String
        'All Backup
        Try
            '< 檔案數  >
            vTmpStr = PF.GetWording("FilesAndSize", True)
            ' The processed count and the sizes are turned into text by the implicit conversion in
            ' Replace.
            vTmpStr = vTmpStr.Replace("%value1%", PF.Backup_ProcessedFiles)
            Me.Label_AB_BackedUp.Text = PF.GetWording("lb_BackedUp", True) _
                & vTmpStr.Replace("%value2%", PF.SizeStrFromLength(PF.Info_BackupFinishSize, "0 Byte"))
            vTmpStr = PF.GetWording("FilesAndSize", True)
            ' Pending files are total minus processed; for example, 120 total and 45 processed
            ' shows 75 pending.
            vTmpStr = vTmpStr.Replace("%value1%", PF.Backup_TotalFiles - PF.Backup_ProcessedFiles)
            Me.Label_AB_Pending.Text = PF.GetWording("lb_Pending", True) _
                & vTmpStr.Replace("%value2%", PF.SizeStrFromLength(PF.Info_BackupWaitSize, "0 Byte"))
        Catch ex As Exception
        End Try

        '***** * BackupState_BackupScanStatus ; 0 表示已掃完

        vBackupPercent = 0
        ' The percentage comes straight from PF, and the progress bar is set to it below.
        vBackupPercent = PF.Info_BackupPercent

        Try
            If vBackupPercent > 0 Then
                Try
                    ' A value of 100 is held at 99 while bytes are still waiting, so the bar never
                    ' looks complete early; for example, 100 with 2048 bytes waiting shows "99 %".
                    ' A value outside the bar's range throws and is swallowed after the label has
                    ' already changed.
                    If vBackupPercent = 100 And PF.Info_BackupWaitSize > 0 Then
                        vBackupPercent = 99
                    End If
                    Me.Label_AB_PV.Text = vBackupPercent & " %"
                    Me.ProgressBar_AllBackup.Value = vBackupPercent
                Catch ex As Exception
                End Try
            Else
                Me.Label_AB_PV.Text = "0 %"
                Me.ProgressBar_AllBackup.Value = 0
            End If
        Catch ex As Exception
        End Try


        '*****  * BuInfo_BackupWaitSize + BuInfo_BackupFinishSize=0 顯示 0% 

        Try
            ' When no bytes are counted on either side, this forces 0 % and overrides anything set
            ' above.
            If PF.Info_BackupWaitSize + PF.Info_BackupFinishSize = 0 Then
                Me.Label_AB_PV.Text = "0 %"
                Me.ProgressBar_AllBackup.Value = 0
            End If
        Catch ex As Exception
        End Try



        'Now Backup
        'Backup_Enable 1開機 0 關機

        If PF.Backup_Enable = True Then
            ' Both statuses at 0 means nothing is being scanned or processed, so both bars show
            ' 100 and the current-file labels are cleared; the empty file name then hides the
            ' per-file controls at the end.
            If PF.BackupState_BackupScanStatus = 0 And PF.BackupState_BackupEventStatus = 0 Then
                Me.Label_AB_PV.Text = "100 %"
                Me.ProgressBar_AllBackup.Value = 100
                Me.Label_NB_PV.Text = "100 %"
                Me.ProgressBar_NowBackup.Value = 100
                Me.Label_Backup_NowState.Text = ""
                Me.Label_NowBackupFile.Text = ""


                Me.Label_NB_BackedUp.Text = PF.GetWording("", True)
                Me.Label_NowBackupFileSize.Text = ""

            Else
                ' While work is in progress the button offers to pause.
                Me.Button_PauseBackup.Text = PF.GetWording("Backup_status_pause", True)
                '*****  *當今日計算時 = 距離完成日 或 > 7天 顯示超過7天
                Dim vEstimatedFinishPercent As Double

                Dim ii As Integer


                Dim vEstimatedFinishMessage As String = PF.GetWording("Backup_EstimatedTime", True)

                Try
                    ' Hours left until the finish time decide the wording. Under 24 hours (past
                    ' times included) gives "< 1", over 168 gives "7 <", and anything between
                    ' gives whole days. CInt rounds half to even, so 36 h becomes 2 and 60 h also
                    ' becomes 2. If the finish time can't be parsed, the Catch leaves the message
                    ' empty.
                    ii = DateDiff(DateInterval.Hour, Now, CDate(PF.Info_BackupWillFinishTime))

                    If ii < 24 Then
                        vEstimatedFinishPercent = DateDiff(DateInterval.Minute, Now, CDate(PF.Info_BackupWillFinishTime)) * 100

                        vEstimatedFinishPercent = vEstimatedFinishPercent / (24 * 60)

                        Dim tmpp As String = vEstimatedFinishPercent


                        If tmpp.Length >= 3 Then
                            tmpp = tmpp.Substring(0, 3)
                        End If


                        vEstimatedFinishMessage = vEstimatedFinishMessage.Replace("%value%", "< 1")

                    ElseIf ii > 7 * 24 Then
                        '大於一週
                        vEstimatedFinishMessage = vEstimatedFinishMessage.Replace("%value%", "7 <")

                    Else
                        vEstimatedFinishMessage = vEstimatedFinishMessage.Replace("%value%", CInt(ii / 24))

                    End If

                Catch ex As Exception
                    vEstimatedFinishMessage = ""
                End Try

                Try
                    ' The finish estimate and the name of the file being processed are shown
                    ' together; an empty name means no file is in progress.
                    Me.Label_Backup_NowState.Text = vEstimatedFinishMessage
                    '*****  * 此時 NowBackupFile 顯示中
                    Me.Label_NowBackupFile.Text = PF.GetNameFromPath(PF.BackupState_OnProcessingBackupFile)
                    ' With no current file, the size and heading labels are cleared, so no size is
                    ' shown without a file name.
                    If Me.Label_NowBackupFile.Text = "" Then
                        Me.Label_NB_BackedUp.Text = ""
                        Me.Label_NowBackupFileSize.Text = ""
                    Else
                        Me.Label_NB_BackedUp.Text = PF.GetWording("lb_BackedUpNow", True)
                        Me.Label_NowBackupFileSize.Text = PF.SizeStrFromLength(PF.BackupState_OnProcessingBackupFileProcessedSize, "0 Byte") _
                            & " / " & PF.SizeStrFromLength(PF.BackupState_OnProcessingBackupFileSize, "0 Byte")
                    End If

                Catch ex As Exception
                End Try

                Dim vNowBackupPercent As Integer = 0
                Try
                    ' Percent of the current file done; for example, 3 MB of 12 MB gives 25. A
                    ' zero file size makes the Double division give NaN or Infinity, CInt throws,
                    ' and the value falls back to 0.
                    vNowBackupPercent = CInt((PF.BackupState_OnProcessingBackupFileProcessedSize * 100) / PF.BackupState_OnProcessingBackupFileSize)
                Catch ex As Exception
                    vNowBackupPercent = 0
                End Try
                Try
                    ' A value outside the bar's range throws here, and both the bar and the label
                    ' keep their previous values.
                    Me.ProgressBar_NowBackup.Value = vNowBackupPercent
                    Me.Label_NB_PV.Text = vNowBackupPercent & " %"
                Catch ex As Exception
                End Try

            End If
        Else
            ' Backup is off: the per-file heading is cleared in both branches, and the size label
            ' is cleared only when no file name is shown.
            If Me.Label_NowBackupFile.Text = "" Then
                Me.Label_NB_BackedUp.Text = ""
                Me.Label_NowBackupFileSize.Text = ""
            Else
                Me.Label_NB_BackedUp.Text = ""
            End If
            Me.Button_PauseBackup.Text = PF.GetWording("Backup_status_restart", True)

            '*******  備份中止 百分比停止,狀態不變
            '格式 : 自上次備份已過了n分鐘 : %value1%, 自上次備份後尚有檔案m個 : % value2%，還有 % value3% 的檔案需要備份
            'Backup_LastRun,  %value1%=秒換成分 . %value2% = BuInfo_BackupWaitFiles ,  =筆數檔案還沒備份, %value3% = size

            Dim vLastRunInfo As String
            ' The template is filled with minutes since the last run, the number of waiting files
            ' and the waiting size; any failure blanks the whole line.
            vLastRunInfo = PF.GetWording("Backup_LastRun", True)

            Try


                Dim vLastBackupCountDown As Long
                vLastBackupCountDown = PF.BackupState_NoBackupCountDown '上次備份已過了N秒
                ' Under 60 seconds shows 0 minutes. Otherwise CInt rounds half to even, so 90 s
                ' shows 2 and 150 s also shows 2.
                If vLastBackupCountDown < 60 Then
                    vLastRunInfo = vLastRunInfo.Replace("%value1%", "0")
                Else
                    Dim tntmp As String
                    tntmp = CInt(vLastBackupCountDown / 60)
                    vLastRunInfo = vLastRunInfo.Replace("%value1%", tntmp)
                End If
                vLastRunInfo = vLastRunInfo.Replace("%value2%", PF.Info_BackupWaitFiles)
                vLastRunInfo = vLastRunInfo.Replace("%value3%", PF.SizeStrFromLength(PF.Info_BackupWaitSize, "0 Byte"))
            Catch ex As Exception
                vLastRunInfo = ""
            End Try

            Me.Label_Backup_NowState.Text = vLastRunInfo


        End If

        '* All Backup  & Now Backup 都在Scan 或訊息處理時 顯示正在處理中
        Try
            ' Both bars at 0 means scanning or event handling hasn't produced progress yet, so the
            ' heading switches to the processing wording. The idle branch above sets both bars to
            ' 100, so this never fires there.
            If ProgressBar_AllBackup.Value = 0 And ProgressBar_NowBackup.Value = 0 Then
                Me.Label_NB_BackedUp.Text = PF.GetWording("backup.processing", True)
            End If
        Catch ex As Exception
        End Try

        '**************After finish ****************
        If PF.PC226 Or PF.EXP226 Then
            ' Only the first matching case sets Label_W, checked in this order: the 226 flags, too
            ' many PCs, first run, then rule-based problem reporting. In the 226 case backup is
            ' switched off in PF and the current file cleared, which hides the per-file controls
            ' below.
            Try
                Me.Label_W.Links.Clear()
                Me.Label_W.Text = PF.GetWording("Msg_NS_Status226", True)

                PF.Backup_Enable = False
                Me.Label_NowBackupFile.Text = ""
            Catch ex As Exception
            End Try
        ElseIf PF.Backup_BackupPcOverLimit = True Then
            Try
                Me.Label_W.Links.Clear()
                Dim tmpstr As String = ""
                tmpstr = vbCrLf & vbCrLf & PF.GetWording("Form_BackupSetup_Fail_2_TransparentRichTextBox_Msg1", True)
                Try
                    ' If the maximum PC count can't be filled in, the placeholder stays in the
                    ' text.
                    tmpstr = tmpstr.Replace("%value%", SAPI.Backup_MaxBackupPC)
                Catch ex As Exception

                End Try

                Me.Label_W.Text = tmpstr
                Me.Label_W.Tag = ""
                If RunOnecMsgbox_Pcoverlimit = True Then
                    RunOnecMsgbox_Pcoverlimit = False
                End If


            Catch ex As Exception
            End Try


        ElseIf PF.Backup_FirstRun < 1 Then
            Try
                Me.Label_W.Links.Clear()
                ' The guide shows once; setting FirstRun to 1 sends the next tick to the final
                ' branch, which removes the guide text when it finds it.
                Me.Label_W.Text = PF.GetWording("Backup_status_guide", True)
                Me.Label_W.Tag = ""
                PF.Backup_FirstRun = 1


            Catch ex As Exception
            End Try
        Else
            '*****  * 有資料，全部 放文件信息
            If PF.Backup_GetRuleListFromRuletable.Count = 0 Then
                ' With no rules there is nothing to report, so the notice is cleared and first-run
                ' is marked done.
                Try
                    Me.Label_W.Links.Clear()
                    Me.Label_W.Text = ""
                    Me.Label_W.Tag = ""
                    PF.Backup_FirstRun = 1
                Catch ex As Exception
                End Try
            Else
                Try
                    If Me.Label_W.Text = PF.GetWording("Backup_status_guide", True) Then

                        Me.Label_W.Links.Clear()
                        Me.Label_W.Text = ""
                        Me.Label_W.Tag = ""
                    End If
                Catch ex As Exception

                End Try

                Dim tkey As Microsoft.Win32.RegistryKey = Nothing
                Try
                    ' Opens the per-user problem-files key for the current UID; the Finally block
                    ' below closes it on every path.
                    tkey = PF.OpenCurrentUserReg("SOFTWARE\OBSAZA\OmniStore\YoStore\" & PF.GetUID & "\ProblemFiles\Backup", False)
                    If Not tkey Is Nothing Then
                        ' Problem entries are reported only when the key has values and both
                        ' statuses are 0. In any other case the Else clears the notice, even while
                        ' entries exist but a backup is still running.
                        If tkey.ValueCount > 0 And (PF.BackupState_BackupScanStatus = 0 And PF.BackupState_BackupEventStatus = 0) Then
                            If tkey.ValueCount > 0 Then
                                Dim vCannotListCount As Long = 0
                                Dim vCanListCount As Long = 0
                                Try
                                    Const DEL_STR As String = Chr(2)
                                    ' Each value name is a path, and its data is a string split on
                                    ' Chr(2): field 0 is an error text, field 1 the item text and
                                    ' field 2 an error code. A missing field throws and is caught,
                                    ' leaving that part empty.
                                    Dim vKeyNames() As String = tkey.GetValueNames()
                                    Dim vKeyName As String = ""
                                    Dim ErrCode As String
                                    Dim ErrStr As String


                                    If (Not vKeyNames Is Nothing) Then
                                        For Each vKeyName In vKeyNames

                                            Try
                                                Dim it As New System.Windows.Forms.ListViewItem
                                                ErrStr = ""
                                                Try
                                                    ErrStr = CType(tkey.GetValue(vKeyName), String).Split(CType(DEL_STR, Char)).GetValue(0)
                                                Catch ex As Exception
                                                End Try
                                                ErrCode = ""
                                                Try
                                                    ErrCode = CType(tkey.GetValue(vKeyName), String).Split(CType(DEL_STR, Char)).GetValue(2)
                                                    ErrCode = ErrCode.Trim
                                                Catch ex As Exception
                                                End Try


                                                it.Text = CType(tkey.GetValue(vKeyName), String).Split(CType(DEL_STR, Char)).GetValue(1)
                                                it.SubItems.Add(PF.GetNameFromPath(vKeyName))
                                                ' A value name with no parent path uses the whole
                                                ' name as the location.
                                                If PF.GetParentPathFromPath(vKeyName) = "" Then
                                                    it.SubItems.Add(vKeyName)

                                                Else
                                                    it.SubItems.Add(PF.GetParentPathFromPath(vKeyName))
                                                End If

                                                ' Codes -20, -10, -30 and 221 count as entries that
                                                ' can't be listed; any other code, an empty one
                                                ' included, counts as listable. If reading field 1
                                                ' throws, the entry is counted in neither group.
                                                If ErrCode = "-20" Then
                                                    vCannotListCount += 1
                                                ElseIf ErrCode = "-10" Then
                                                    vCannotListCount += 1
                                                ElseIf ErrCode = "-30" Then
                                                    vCannotListCount += 1
                                                ElseIf ErrCode = "221" Then
                                                    vCannotListCount += 1
                                                Else
                                                    vCanListCount += 1
                                                End If


                                            Catch ex As Exception

                                            End Try

                                            ' Once more than 15 entries are counted, each further
                                            ' entry pumps messages so the form stays responsive;
                                            ' the stopped timer keeps this from re-entering
                                            ' LoadTabState.
                                            If vCannotListCount + vCanListCount > 15 Then
                                                Application.DoEvents()
                                            End If
                                        Next
                                    End If
                                Catch ex As Exception
                                End Try

                                Me.Label_W.Links.Clear()
                                Dim vStr4 As String = ""
                                Dim vStartIndex As Integer = 0
                                ' Any unlistable entry adds a detail link after the message, with
                                ' Tag "LOG" marking it. The link starts at the old text length and
                                ' covers only the appended wording; a 40-character message plus 12
                                ' characters of link text gives a link at (40, 12). %value2% is
                                ' the total value count, not only the failures.
                                If vCannotListCount > 0 Then
                                    vStr4 = PF.GetWording("Form_status_backupfinish_someunsuccess", True).Replace("%value1%", PF.Sync_LastSyncTime)
                                    vStr4 = vStr4.Replace("%value2%", tkey.ValueCount)
                                    vStartIndex = vStr4.Length
                                    vStr4 = vStr4 & PF.GetWording("Form_status_syncfinish_viewdetail", True)
                                    Me.Label_W.Text = vStr4
                                    Me.Label_W.Tag = "LOG"
                                    Me.Label_W.Links.Add(vStartIndex, vStr4.Length - vStartIndex)
                                    Me.Label_W.Visible = True

                                ElseIf vCanListCount > 0 Then
                                    vStr4 = PF.GetWording("Form_status_backupfinish_someunsuccess", True).Replace("%value1%", PF.Sync_LastSyncTime)
                                    vStr4 = vStr4.Replace("%value2%", tkey.ValueCount)
                                    Me.Label_W.Text = vStr4
                                    Me.Label_W.Visible = True
                                End If
                            End If
                        End If
                    Else

                        Me.Label_W.Links.Clear()

                        ' 關閉同步時，要配合開啟同步再進行
                        If Me.Label_W.Text = PF.GetWording("Msg_NS_Status226", True) Then

                            ' Backup is switched back on only if Label_W still shows the 226
                            ' message set in the first branch, since that branch is what switched
                            ' it off.
                            PF.Backup_Enable = True
                        End If

                        Me.Label_W.Text = ""

                    End If
                Catch ex As Exception
                Finally
                    ' Closing here releases the registry handle whether the listing succeeded,
                    ' threw or was skipped.
                    If Not tkey Is Nothing Then
                        tkey.Close()
                    End If
                End Try
            End If
        End If

        Try
            ' Whether the per-file controls are visible depends only on whether a current file
            ' name is shown, so every branch above that clears the name also hides them.
            If Me.Label_NowBackupFile.Text = "" Then
                Me.Label_NowBackupFileSize.Visible = False
                Me.Label_NB_PV.Visible = False
                Me.ProgressBar_NowBackup.Visible = False
                Me.Label_NB_BackedUp.Visible = False

            Else
                Me.Label_NowBackupFileSize.Visible = True
                Me.Label_NB_PV.Visible = True
                Me.ProgressBar_NowBackup.Visible = True
                Me.Label_NB_BackedUp.Visible = True
            End If
        Catch ex As Exception
        End Try

        ' Restarting here, at the very end, means the next refresh starts one interval after this
        ' one finishes, never while it is running.
        Me.ReloadSataeTimer.Start()
    End Sub
#End Region

#End Region

#Region "Rule"


    ''' <summary>
    ''' Subitems 1 to 3 get their own style. The row turns green when column 2 equals column 3 and
    ''' the value isn't a zero; a value starting with "0" but not "0." counts as zero. So "0
    ''' Byte"/"0 Byte" stays black, "0.5 KB"/"0.5 KB" and "12 MB"/"12 MB" turn green, and any
    ''' mismatch stays black. Normal and selected colours are set to match.
    ''' </summary>
    Private Sub CheckRuleIsBackup(ByRef it As LidorSystems.IntegralUI.Lists.ListViewItem)
        it.SubItems.Item(1).StyleFromParent = False
        it.SubItems.Item(2).StyleFromParent = False
        it.SubItems.Item(3).StyleFromParent = False
        If it.SubItems.Item(2).Text = it.SubItems.Item(3).Text Then
            If it.SubItems.Item(2).Text.Trim.StartsWith("0") And Not it.SubItems.Item(2).Text.Trim.StartsWith("0.") Then
                it.SubItems.Item(1).NormalStyle.TextColor = System.Drawing.Color.Black
                it.SubItems.Item(2).NormalStyle.TextColor = System.Drawing.Color.Black
                it.SubItems.Item(3).NormalStyle.TextColor = System.Drawing.Color.Black
                it.SubItems.Item(1).SelectedStyle.TextColor = System.Drawing.Color.Black
                it.SubItems.Item(2).SelectedStyle.TextColor = System.Drawing.Color.Black
                it.SubItems.Item(3).SelectedStyle.TextColor = System.Drawing.Color.Black

            Else
                it.SubItems.Item(1).NormalStyle.TextColor = System.Drawing.Color.Green
                it.SubItems.Item(2).NormalStyle.TextColor = System.Drawing.Color.Green
                it.SubItems.Item(3).NormalStyle.TextColor = System.Drawing.Color.Green
                it.SubItems.Item(1).SelectedStyle.TextColor = System.Drawing.Color.Green
                it.SubItems.Item(2).SelectedStyle.TextColor = System.Drawing.Color.Green
                it.SubItems.Item(3).SelectedStyle.TextColor = System.Drawing.Color.Green
            End If

        Else

            it.SubItems.Item(1).NormalStyle.TextColor = System.Drawing.Color.Black
            it.SubItems.Item(2).NormalStyle.TextColor = System.Drawing.Color.Black
            it.SubItems.Item(3).NormalStyle.TextColor = System.Drawing.Color.Black
            it.SubItems.Item(1).SelectedStyle.TextColor = System.Drawing.Color.Black
            it.SubItems.Item(2).SelectedStyle.TextColor = System.Drawing.Color.Black
            it.SubItems.Item(3).SelectedStyle.TextColor = System.Drawing.Color.Black
        End If
    End Sub


#End Region
End Class
End Namespace
