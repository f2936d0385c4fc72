' Backs the advanced-settings and schedule tabs of a partial settings form, copying values between
' PF and the controls. LoadTabAdvSetting and LoadTabSchedule fill the controls from PF, the change
' handlers pass each edit on to ChangeButtonOKToEnabled, and fn_SaveAdvSetting and fn_SaveSchedule
' write the controls back to PF and return True when any stored value differed. The schedule keeps
' days as list positions 1 to 7, and a start time plus a duration in hours stored as a stop time.
' fn_SaveSchedule must save the start time before the stop time, because the stop time is computed
' from the stored start.
Namespace EvbeRen
Partial Public Class BackupSetting
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Add filetype to ListBox_FileType
    ''' </summary>
    Private Sub Button_Add_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button_Add.Click
        ' Blank input is ignored. A duplicate is matched after trimming and ignoring case, so
        ' ".TMP " matches an existing ".tmp"; a match only clears the text box and adds nothing.
        If TextBox_FileType.Text = "" Then
            Exit Sub
        End If
        Try
            For Each itm As LidorSystems.IntegralUI.Lists.ListBoxItem In ListBox_FileType.Items
                If TextBox_FileType.Text.Trim.ToLower = itm.Text.Trim.ToLower Then
                    TextBox_FileType.Text = ""
                    Exit Sub
                End If
            Next
        Catch ex As Exception

        End Try

        Try
            Dim i As Integer
            ' The new entry keeps the text as typed, untrimmed, and is checked at once so that
            ' fn_SaveAdvSetting will include it in the excluded types.
            Dim itm As New LidorSystems.IntegralUI.Lists.ListBoxItem(TextBox_FileType.Text)
            i = ListBox_FileType.Items.Add(itm)
            itm.Checked = True
        Catch ex As Exception

        End Try

        ChangeButtonOKToEnabled()

    End Sub
    Private Sub CheckBox_ShowOverlayIcon_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles CheckBox_ShowOverlayIcon.CheckedChanged
        ChangeButtonOKToEnabled()
    End Sub
    Private Sub CheckBox_ShowPop_BackupFinish_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles CheckBox_ShowPop_BackupFinish.CheckedChanged
        ChangeButtonOKToEnabled()
    End Sub
    Private Sub CheckBox_ShowPop_Schedule_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles CheckBox_ShowPop_Schedule.CheckedChanged
        ChangeButtonOKToEnabled()
    End Sub
    Private Sub CheckBox_ShowPop_NotBackup_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles CheckBox_ShowPop_NotBackup.CheckedChanged
        ChangeButtonOKToEnabled()

    End Sub
    Private Sub ListBox_FileType_AfterCheck(ByVal sender As System.Object, ByVal e As LidorSystems.IntegralUI.ObjectEventArgs) Handles ListBox_FileType.AfterCheck
        ChangeButtonOKToEnabled()
    End Sub
    Private Sub TrackBar_ShowPop_NotBackup_ValueChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles TrackBar_ShowPop_NotBackup.ValueChanged
        Try
            ' The wording template is fetched again each time, so the "%value%" placeholder is
            ' still there to replace; replacing it in the checkbox's current text would fail after
            ' the first change.
            CheckBox_ShowPop_NotBackup.Text = PF.GetWording("lb_ShowPop_NotBackup", True).Replace("%value%", TrackBar_ShowPop_NotBackup.Value)
            ChangeButtonOKToEnabled()
        Catch ex As Exception

        End Try
    End Sub
    ''' <summary>
    ''' Each setting is compared and saved in its own Try block, so an error in one leaves the
    ''' others to be saved. The result is True when at least one stored value was replaced.
    ''' </summary>
    Private Function fn_SaveAdvSetting() As Boolean
        Dim isChanged = False
        Try
            'ExcludeFileType
            Dim value As String = ""
            For Each itm As LidorSystems.IntegralUI.Lists.ListBoxItem In ListBox_FileType.Items
                If itm.Checked Then
                    ' Only checked entries are joined, separated by
                    ' PF.Backup_ExcludeFileType_SplitChar, so unchecking an entry drops it from
                    ' the saved list. For example, checked ".tmp" and ".bak" give ".tmp" +
                    ' separator + ".bak".
                    value = value & IIf(value = "", "", PF.Backup_ExcludeFileType_SplitChar) & itm.Text
                    Debug.Print(itm.Text)
                End If
            Next

            Debug.Print("CurrentValue = " + PF.Backup_ExcludeFileType + "Newvalue" + value)
            If PF.Backup_ExcludeFileType <> value Then
                isChanged = True
                PF.Backup_ExcludeFileType = value
            End If
        Catch ex As Exception

        End Try
        'HideBackupOverlayIcon
        Try
            ' The checkbox shows the reverse of the stored flag, so it is negated both when
            ' comparing and when saving.
            If PF.HideBackupOverlayIcon <> (Not CheckBox_ShowOverlayIcon.Checked) Then
                isChanged = True
                PF.HideBackupOverlayIcon = Not CheckBox_ShowOverlayIcon.Checked
            End If
        Catch ex As Exception

        End Try
        'ShowBackupPopUP_ItemFinish
        Try
            If PF.ShowBackupPopUP_ItemFinish <> CheckBox_ShowPop_BackupFinish.Checked Then
                isChanged = True
                PF.ShowBackupPopUP_ItemFinish = CheckBox_ShowPop_BackupFinish.Checked
            End If
        Catch ex As Exception

        End Try
        'ShowBackupPopUP_Schedule
        Try
            If PF.ShowBackupPopUP_Schedule <> CheckBox_ShowPop_Schedule.Checked Then
                isChanged = True
                PF.ShowBackupPopUP_Schedule = CheckBox_ShowPop_Schedule.Checked
            End If
        Catch ex As Exception

        End Try
        'ShowBackupPopUP_NoBackup
        Try
            If PF.ShowBackupPopUP_NoBackup <> CheckBox_ShowPop_NotBackup.Checked Then
                isChanged = True
                PF.ShowBackupPopUP_NoBackup = CheckBox_ShowPop_NotBackup.Checked
            End If
        Catch ex As Exception

        End Try
        'ShowBackupPopUP_NoBackupDays
        Try
            ' The track bar holds days, but the value is stored in seconds; for example, 3 days
            ' becomes 3 × 86400 = 259200.
            If PF.ShowBackupPopUP_NoBackupDays <> (TrackBar_ShowPop_NotBackup.Value * 24 * 60 * 60) Then
                isChanged = True
                PF.ShowBackupPopUP_NoBackupDays = TrackBar_ShowPop_NotBackup.Value * 24 * 60 * 60
            End If
        Catch ex As Exception

        End Try

        Return isChanged
    End Function
    ''' <summary>
    ''' Loads the stored values into the advanced tab's controls. The days value and the file-type
    ''' list are rebuilt from PF on every call, so any unsaved edits are lost.
    ''' </summary>
    Private Sub LoadTabAdvSetting()
        CheckBox_ShowOverlayIcon.Checked = Not PF.HideBackupOverlayIcon
        CheckBox_ShowPop_BackupFinish.Checked = PF.ShowBackupPopUP_ItemFinish
        CheckBox_ShowPop_NotBackup.Checked = PF.ShowBackupPopUP_NoBackup
        CheckBox_ShowPop_Schedule.Checked = PF.ShowBackupPopUP_Schedule

        Dim value As Long = PF.ShowBackupPopUP_NoBackupDays
        Try
            ' Converts stored seconds back to days; for example, 604800 gives 7. The division
            ' yields a Double, which is rounded on assignment to the Long.
            value = value / (24 * 60 * 60)
        Catch ex As Exception
            value = 7
        End Try
        ' Zero (nothing stored yet) and a failed conversion both fall back to 7 days.
        If value = 0 Then value = 7
        TrackBar_ShowPop_NotBackup.Value = value
        CheckBox_ShowPop_NotBackup.Text = CheckBox_ShowPop_NotBackup.Text.Replace("%value%", TrackBar_ShowPop_NotBackup.Value)


        'ExcludeFileType
        ListBox_FileType.Items.Clear()
        Dim ExcludeFileType As String = PF.Backup_ExcludeFileType

        ' A value made only of separators and spaces counts as empty, so the list stays empty.
        If ExcludeFileType.Replace(PF.Backup_ExcludeFileType_SplitChar, "").Trim = "" Then
        Else
            Dim filetype() As String = ExcludeFileType.Split(PF.Backup_ExcludeFileType_SplitChar)
            For Each item As String In filetype
                ' Empty pieces, such as those from a trailing or doubled separator, are skipped so
                ' no blank entries appear.
                If item.Trim = "" Then
                    Continue For
                End If
                Dim itm As New LidorSystems.IntegralUI.Lists.ListBoxItem(item)
                ListBox_FileType.Items.Add(itm)
                itm.Checked = True
            Next
        End If
        TextBox_FileType.Text = ""

    End Sub
    ''' <summary>
    ''' Both radio handlers check the schedule radio itself, so the outcome is the same whichever of
    ''' the pair raised the event. Leaving schedule mode also clears the checked days.
    ''' </summary>
    Private Sub RadioButton_ContinousBackup_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles RadioButton_ContinousBackup.CheckedChanged
        If PF Is Nothing Then
            Exit Sub
        End If
        If RadioButton_ScheduleBackup.Checked Then
            ListBox_SelectDays.Enabled = True
            ListBox_SelectDays.ColorStyle.BackColor = System.Drawing.Color.Transparent
            ComboBox_From.Enabled = True
            ComboBox_To.Enabled = True
        Else
            ListBox_SelectDays.Enabled = False
            ListBox_SelectDays.ColorStyle.BackColor = System.Drawing.Color.Silver
            ListBox_SelectDays.CheckedItems.Clear()
            ComboBox_From.Enabled = False
            ComboBox_To.Enabled = False
        End If
        ChangeButtonOKToEnabled()

    End Sub

    Private Sub RadioButton_ScheduleBackup_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles RadioButton_ScheduleBackup.CheckedChanged
        If PF Is Nothing Then
            Exit Sub
        End If
        If RadioButton_ScheduleBackup.Checked Then
            ListBox_SelectDays.Enabled = True
            ListBox_SelectDays.ColorStyle.BackColor = System.Drawing.Color.Transparent
            ComboBox_From.Enabled = True
            ComboBox_To.Enabled = True
        Else
            ListBox_SelectDays.Enabled = False
            ListBox_SelectDays.ColorStyle.BackColor = System.Drawing.Color.Silver
            ListBox_SelectDays.CheckedItems.Clear()
            ComboBox_From.Enabled = False
            ComboBox_To.Enabled = False
        End If
        ChangeButtonOKToEnabled()
    End Sub
    ''' <summary>
    ''' Sets the radio pair and the enabled state of the day, start and duration controls from
    ''' PF.DisableBackupAutomation, where True means schedule mode. Changing a radio's Checked value
    ''' also raises the radio handlers. In continuous mode those handlers clear the checked days.
    ''' </summary>
    Private Sub ChangeScheduleEnable()
        If PF Is Nothing Then
            Exit Sub
        End If
        Try
            If PF.DisableBackupAutomation Then
                Me.RadioButton_ScheduleBackup.Checked = True
                ListBox_SelectDays.Enabled = True
                ListBox_SelectDays.ColorStyle.BackColor = System.Drawing.Color.Transparent
                ComboBox_From.Enabled = True
                ComboBox_To.Enabled = True
            Else
                Me.RadioButton_ContinousBackup.Checked = True
                ListBox_SelectDays.Enabled = False
                ListBox_SelectDays.ColorStyle.BackColor = System.Drawing.Color.Silver
                ComboBox_From.Enabled = False
                ComboBox_To.Enabled = False
            End If
        Catch ex As Exception

        End Try
    End Sub
    Private Sub ListBox_SelectDays_DoubleClick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ListBox_SelectDays.DoubleClick
        If ListBox_SelectDays.SelectedItem IsNot Nothing Then
            ' Double-clicking a day toggles its check state, in addition to clicking its check
            ' box.
            ListBox_SelectDays.SelectedItem.Checked = Not ListBox_SelectDays.SelectedItem.Checked
        End If
    End Sub
    ''' <summary>
    ''' Returns True when at least one day is checked. fn_SaveSchedule uses this to detect a
    ''' schedule with no days.
    ''' </summary>
    Private Function CheckScheduleApply() As Boolean
        Dim isChecked As Boolean = False
        For i As Integer = 0 To ListBox_SelectDays.Items.Count - 1
            If ListBox_SelectDays.Items(i).Checked Then
                isChecked = True
            End If
        Next
        If isChecked Then
            Return True
        Else
            Return False
        End If
    End Function
    Private Function fn_SaveSchedule() As Boolean
        Dim isChanged = False
        Try
            ' The chosen mode is stored directly. It is not included in the returned change flag.
            PF.DisableBackupAutomation = Me.RadioButton_ScheduleBackup.Checked
        Catch ex As Exception

        End Try

        '  Schedule_BackupDay
        If RadioButton_ScheduleBackup.Checked Then
            ' Schedule mode with no day checked is treated as every day, so all seven items are
            ' checked before they are saved.
            If CheckScheduleApply() = False Then
                Try
                    For i As Integer = 0 To ListBox_SelectDays.Items.Count - 1
                        ListBox_SelectDays.Items(i).Checked = True
                    Next
                Catch ex As Exception

                End Try
            End If
        End If


        Try
            Dim value As String = ""
            Try
                For i As Integer = 0 To ListBox_SelectDays.Items.Count - 1
                    If ListBox_SelectDays.Items(i).Checked Then
                        ' Days are saved as 1-based list positions joined by commas; for example,
                        ' checking the first and third items gives "1,3". LoadTabSchedule reads
                        ' the same format back.
                        value = value & IIf(value = "", "", ",") & CStr(i + 1)
                    End If
                Next
            Catch ex As Exception

            End Try
            'Schedule_Day 1..7
            If PF.Schedule_BackupDay <> value Then
                isChanged = True
            End If
            PF.Schedule_BackupDay = value
        Catch ex As Exception

        End Try

        Try
            ' The start time is saved as shown only if both parts around ":" are numeric;
            ' otherwise "00:00" is stored. Text without a ":" makes GetValue(1) throw, and the
            ' Catch then skips saving the start time.
            If IsNumeric(ComboBox_From.Text.Split(":").GetValue(0)) And IsNumeric(ComboBox_From.Text.Split(":").GetValue(1)) Then
                If PF.Schedule_BackupStartTime <> ComboBox_From.Text Then
                    isChanged = True
                End If
                PF.Schedule_BackupStartTime = ComboBox_From.Text
            Else
                If PF.Schedule_BackupStartTime <> "00:00" Then
                    isChanged = True
                End If
                PF.Schedule_BackupStartTime = "00:00"
            End If
        Catch ex As Exception

        End Try
        Try
            If IsNumeric(ComboBox_To.Text) Then
                ' The stop hour is the start hour plus the duration, wrapped past midnight. For
                ' example, start "22:00" with duration "05" gives 27, which becomes 3 and is
                ' stored as "03:00". Duration "24" gives the start hour again, which
                ' LoadTabSchedule reads back as 24. Minutes are always stored as ":00".
                Dim value As Integer = CInt(PF.Schedule_BackupStartTime.Substring(0, 2)) + CInt(ComboBox_To.Text)
                If value >= 24 Then
                    value = value - 24
                End If
                If value < 10 Then
                    If PF.Schedule_BackupStopTime <> "0" + CStr(value) + ":00" Then
                        isChanged = True
                    End If
                    PF.Schedule_BackupStopTime = "0" + CStr(value) + ":00"
                Else
                    If PF.Schedule_BackupStopTime <> CStr(value) + ":00" Then
                        isChanged = True
                    End If
                    PF.Schedule_BackupStopTime = CStr(value) + ":00"
                End If
            Else
                ' A non-numeric duration stores a stop time equal to the start time, which is the
                ' same encoding as a 24-hour duration.
                If PF.Schedule_BackupStopTime <> PF.Schedule_BackupStartTime Then
                    isChanged = True
                End If
                PF.Schedule_BackupStopTime = PF.Schedule_BackupStartTime
            End If
        Catch ex As Exception

        End Try

        Return isChanged
    End Function

    Private Sub ComboBox_From_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ComboBox_From.SelectedIndexChanged
        ChangeButtonOKToEnabled()
    End Sub
    Private Sub ComboBox_To_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ComboBox_To.SelectedIndexChanged
        ChangeButtonOKToEnabled()
    End Sub
    Private Sub ListBox_SelectDays_AfterCheck(ByVal sender As System.Object, ByVal e As LidorSystems.IntegralUI.ObjectEventArgs) Handles ListBox_SelectDays.AfterCheck
        ChangeButtonOKToEnabled()
    End Sub
    ''' <summary>
    ''' Any text that is not one of the list entries is reset to "00:00". Setting Text raises this
    ''' handler again, and it then finds the reset value in the list.
    ''' </summary>
    Private Sub ComboBox_From_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ComboBox_From.TextChanged
        Dim isValud As Boolean = False
        Dim str As String = ""
        For Each str In ComboBox_From.Items
            If ComboBox_From.Text = str Then isValud = True
        Next
        If isValud = False Then
            ComboBox_From.Text = "00:00"
        End If
    End Sub
    Private Sub ComboBox_To_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ComboBox_To.TextChanged
        Dim isValud As Boolean = False
        Dim str As String = ""
        For Each str In ComboBox_To.Items
            If ComboBox_To.Text = str Then isValud = True
        Next
        If isValud = False Then
            ' For the duration box, any text that is not one of the list entries falls back to
            ' "24", the full-day duration.
            ComboBox_To.Text = "24"
        End If
    End Sub
    ''' <summary>
    ''' The seven day items must be created before the stored day list is applied, because day
    ''' numbers are used as item positions. ChangeScheduleEnable runs last so that the mode and
    ''' enabled states match what was loaded.
    ''' </summary>
    Private Sub LoadTabSchedule()
        ListBox_SelectDays.Items.Clear()
        Dim itm As LidorSystems.IntegralUI.Lists.ListBoxItem
        itm = New LidorSystems.IntegralUI.Lists.ListBoxItem(PF.GetWording("Schedule_Day1", True))
        ListBox_SelectDays.Items.Add(itm)
        itm = New LidorSystems.IntegralUI.Lists.ListBoxItem(PF.GetWording("Schedule_Day2", True))
        ListBox_SelectDays.Items.Add(itm)
        itm = New LidorSystems.IntegralUI.Lists.ListBoxItem(PF.GetWording("Schedule_Day3", True))
        ListBox_SelectDays.Items.Add(itm)
        itm = New LidorSystems.IntegralUI.Lists.ListBoxItem(PF.GetWording("Schedule_Day4", True))
        ListBox_SelectDays.Items.Add(itm)
        itm = New LidorSystems.IntegralUI.Lists.ListBoxItem(PF.GetWording("Schedule_Day5", True))
        ListBox_SelectDays.Items.Add(itm)
        itm = New LidorSystems.IntegralUI.Lists.ListBoxItem(PF.GetWording("Schedule_Day6", True))
        ListBox_SelectDays.Items.Add(itm)
        itm = New LidorSystems.IntegralUI.Lists.ListBoxItem(PF.GetWording("Schedule_Day7", True))
        ListBox_SelectDays.Items.Add(itm)


        Dim i As Integer
        Dim Schedule_BackupDay = PF.Schedule_BackupDay

        Dim BackupDays() As String = (Schedule_BackupDay).Split(",")
        Try
            If BackupDays.Length > 0 Then
                For i = 0 To BackupDays.Length - 1
                    Try

                        ' Each number N checks item N − 1, so "1,3" checks the first and third
                        ' items. Non-numeric pieces are skipped, and an out-of-range number throws
                        ' inside the inner Try, which skips only that piece.
                        If IsNumeric(BackupDays(i)) Then
                            ListBox_SelectDays.Items(CInt(BackupDays(i)) - 1).Checked = True
                        End If
                    Catch ex As Exception
                    End Try
                Next
            Else
                For i = 0 To ListBox_SelectDays.Items.Count - 1
                    ListBox_SelectDays.Items(i).Checked = False
                Next
            End If
            ' Clears the selection so that a double-click does not act on a leftover selection.
            ListBox_SelectDays.SelectedItem = Nothing
        Catch ex As Exception

        End Try
        Try
            ComboBox_From.Text = PF.Schedule_BackupStartTime
            ' Equal start and stop times mean a 24-hour window, matching how fn_SaveSchedule
            ' stores a duration of 24.
            If PF.Schedule_BackupStartTime = PF.Schedule_BackupStopTime Then
                ComboBox_To.Text = "24"
                Exit Try
            End If
            ' Comparing zero-padded "HH:MM" strings gives the same order as comparing the times. A
            ' start later than the stop means the window crosses midnight; for example, 22:00 to
            ' 03:00 gives 3 + 24 − 22 = 5, shown as "05".
            If PF.Schedule_BackupStartTime > PF.Schedule_BackupStopTime Then
                Dim value As Integer = CInt(PF.Schedule_BackupStopTime.Substring(0, 2)) + 24 - CInt(PF.Schedule_BackupStartTime.Substring(0, 2))
                ComboBox_To.Text = IIf(value > 9, CStr(value), "0" + CStr(value))
                Exit Try
            End If

            ' Same-day window: 08:00 to 17:00 gives 17 − 8 = 9, padded to "09" so that it matches
            ' the two-digit duration entries.
            Dim value2 As Integer = CInt(PF.Schedule_BackupStopTime.Substring(0, 2)) - CInt(PF.Schedule_BackupStartTime.Substring(0, 2))
            ComboBox_To.Text = IIf(value2 > 9, CStr(value2), "0" + CStr(value2))
        Catch ex As Exception

        End Try


        ChangeScheduleEnable()
    End Sub
    ''' <summary>
    ''' Disposes the form after it has closed, so each use of the settings form needs a new
    ''' instance.
    ''' </summary>
    Private Sub _FormClosed(ByVal sender As System.Object, ByVal e As System.Windows.Forms.FormClosedEventArgs) Handles Me.FormClosed
        Try
            Me.Dispose()
        Catch ex As Exception

        End Try
    End Sub
    ''' <summary>
    ''' Stops both timers before the form closes, so their ticks no longer fire. Each stop has its
    ''' own Try block, so a failure in the first does not skip the second.
    ''' </summary>
    Private Sub BackupSetting_FormClosing(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosingEventArgs) Handles Me.FormClosing
        Try
            If ReloadSataeTimer IsNot Nothing Then
                ReloadSataeTimer.Stop()
            End If
        Catch ex As Exception
        End Try
        Try
            If AccountInfoTimer IsNot Nothing Then
                AccountInfoTimer.Stop()
            End If
        Catch ex As Exception
        End Try

    End Sub

    ''' <summary>
    ''' Closes without calling either save function, so edits that were not applied are discarded.
    ''' </summary>
    Private Sub Button_Cancel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button_Cancel.Click
        Me.Close()
    End Sub
    ''' <summary>
    ''' Sets the enabled state of the status, advanced and schedule tabs from the number of rules
    ''' PF.Backup_GetRuleListFromRuletable returns. The same state is applied whether that count is
    ''' zero or not.
    ''' </summary>
    Private Sub ShowHideTab()
        If PF.Backup_GetRuleListFromRuletable.Count > 0 Then
            TabPage_Status.Enabled = True
            TabPage_AdvSetting.Enabled = True
            TabPage_Schedule.Enabled = True
        Else
            TabPage_Status.Enabled = True
            TabPage_AdvSetting.Enabled = True
            TabPage_Schedule.Enabled = True
        End If
    End Sub

End Class
End Namespace
