' Refreshes the tabs of a settings form for a sync folder and handles its buttons, window
' dragging, list column sizing and closing. LoadTabState reads sync status and size values from PF
' and picks one of three layouts: paused, idle or in progress. In the idle layout it tallies the
' values under a per-user registry key into a summary link. It then lists up to ten recent files
' and starts a one-second timer that the method creates on its first call. MouseDown stores a drag
' offset in m_o, which both MouseMove handlers use, and LoadTabGeneral holds loadingSetting True
' while it fills the controls.
Imports System.Drawing
Imports System.IO
Imports System.Management
Imports System.Runtime.InteropServices
Imports System.Text
Imports weldeBex.PublicFunction
Imports System.Threading

Namespace EvbeRen
Partial Public Class MySyncFolderSetting
    Inherits System.Windows.Forms.Form


    ''' <summary>
    ''' --------------------LoadTabState------------------------
    ''' </summary>
    ''' <remarks></remarks>

    Private Sub LoadTabState()

        ' The timer is created only once, on the first call. It is started at the end of every
        ' call, even when the body below throws.
        If Timer_ReloadSatae Is Nothing Then
            Timer_ReloadSatae = New System.Windows.Forms.Timer
            Timer_ReloadSatae.Interval = 1000
            Timer_ReloadSatae.Enabled = True
        End If

        Try
            Dim filesandsize As String = PF.GetWording("FilesAndSize", True)

            Dim llp As Long = 0

            '-------------Sync Now file Start------------------------


            If PF.DisableSync = True Then

                LinkLabel_ProblemFiles.Visible = False


                ProgressBar_NowSync.Value = 100
                Label_NowSync_PV.Text = "100 %"
                Label_SyncNowFileNameL.Text = PF.GetWording("pause_sync", True)
                Label_SyncNowFileName.Text = ""

                If PF.DisableSyncAutomation = True Then
                    Button_SyncNow.Text = PF.GetWording("Button_SyncNow", True)
                    Label_Sync10min.Text = PF.GetWording("MySync_NowSyncingAction_ManualSyncEnable", True)
                    Button_SyncNow.Visible = True
                    Label_Sync10min.Visible = True
                Else
                    Button_SyncNow.Visible = False
                    Label_Sync10min.Visible = False
                End If


            Else

                ' Both status values at 0 selects the idle layout. Any other combination falls
                ' through to the live-progress layout further down.
                If PF.Sync_SyncEventStatus = 0 And PF.Sync_SyncScanStatus = 0 Then

                    ProgressBar_NowSync.Value = 100
                    Label_NowSync_PV.Text = "100 %"
                    Label_SyncNowFileNameL.Text = PF.GetWording("MySync_guide_step3_info2", True)
                    Label_SyncNowFileName.Text = ""


                    If PF.DisableSyncAutomation = True Then
                        Button_SyncNow.Text = PF.GetWording("Button_SyncNow", True)
                        Label_Sync10min.Text = PF.GetWording("MySync_NowSyncingAction_ManualSyncEnable", True)
                        Button_SyncNow.Visible = True
                        Label_Sync10min.Visible = True
                    Else
                        Button_SyncNow.Visible = False
                        Label_Sync10min.Visible = False
                    End If


                    ' The key path includes PF.GetUID, so each user id has its own set of values.
                    ' The key is closed further down only when it opened and is not Nothing.
                    Dim regProblemFile As Microsoft.Win32.RegistryKey = PF.OpenCurrentUserReg("SOFTWARE\OBSAZA\OmniStore\YoStore\" & PF.GetUID & "\ProblemFiles\Sync", False)
                    If Not (regProblemFile Is Nothing) Then
                        If regProblemFile.ValueCount > 0 Then
                            Dim problemcount As Long = 0
                            Dim notProblemcount As Long = 0
                            Try


                                Dim sKeyNames As String()
                                sKeyNames = regProblemFile.GetValueNames()

                                Dim sKeyName As String = ""
                                If Not sKeyNames Is Nothing Then
                                    For Each sKeyName In sKeyNames
                                        Try
                                            Dim item As New ListViewItem
                                            ' Each registry value is a string whose fields are
                                            ' split on the character with code 2. Fields 0 and 2
                                            ' are read in their own guarded blocks, so a short
                                            ' value just leaves them empty. Field 1 is read
                                            ' without a guard, so a value that lacks it sends the
                                            ' entry to the outer catch, and that entry is counted
                                            ' in neither tally.
                                            Dim tmps As String = ""
                                            Try
                                                tmps = CStr(regProblemFile.GetValue(sKeyName)).Split(Chr(2)).GetValue(0)

                                            Catch ex As Exception

                                            End Try
                                            Dim tmperr As String = ""
                                            Try
                                                tmperr = CStr(regProblemFile.GetValue(sKeyName)).Split(Chr(2)).GetValue(2)
                                                tmperr = tmperr.Trim()
                                            Catch ex As Exception

                                            End Try

                                            item.Text = CStr(regProblemFile.GetValue(sKeyName)).Split(Chr(2)).GetValue(1)
                                            item.SubItems.Add(PF.GetNameFromPath(sKeyName))
                                            If PF.GetParentPathFromPath(sKeyName) = "" Then
                                                item.SubItems.Add(sKeyName)
                                            Else
                                                item.SubItems.Add(PF.GetParentPathFromPath(sKeyName))

                                            End If

                                            ' Only the exact trimmed codes -20, -10, -30 and 221
                                            ' count as problems. Any other field 2, including an
                                            ' empty one, counts as not-a-problem. Exit Try leaves
                                            ' only the inner Try, so the DoEvents check below
                                            ' still runs.
                                            If tmperr = "-20" Then
                                                problemcount = problemcount + 1
                                                Exit Try
                                            ElseIf tmperr = "-10" Then
                                                problemcount = problemcount + 1
                                                Exit Try
                                            ElseIf tmperr = "-30" Then
                                                problemcount = problemcount + 1
                                                Exit Try
                                            ElseIf tmperr = "221" Then
                                                problemcount = problemcount + 1
                                                Exit Try

                                            Else
                                                notProblemcount = notProblemcount + 1
                                            End If

                                        Catch ex As Exception

                                        End Try

                                        ' Once more than 15 entries have been tallied, each later
                                        ' entry pumps the message queue so the form keeps painting
                                        ' during a long enumeration.
                                        If problemcount + notProblemcount > 15 Then
                                            System.Windows.Forms.Application.DoEvents()
                                        End If
                                    Next
                                End If

                            Catch ex As Exception
                            End Try

                            LinkLabel_ProblemFiles.Links.Clear()

                            Dim strProbleFile As String = ""

                            Dim StrLength As Integer = 0

                            If problemcount > 0 Then
                                ' %value2% is filled with the key's total value count, not with
                                ' problemcount.
                                strProbleFile = PF.GetWording("Form_status_syncfinish_someunsuccess", True).Replace("%value1%", PF.Sync_LastSyncTime)
                                strProbleFile = strProbleFile.Replace("%value2%", regProblemFile.ValueCount)
                                StrLength = strProbleFile.Length
                                strProbleFile = strProbleFile & PF.GetWording("Form_status_syncfinish_viewdetail", True)
                                LinkLabel_ProblemFiles.Text = strProbleFile
                                ' Only the appended view-detail text becomes the clickable link.
                                ' For example, a 40-character summary followed by a 12-character
                                ' suffix gives a link that starts at 40 with length 12.
                                LinkLabel_ProblemFiles.Links.Add(StrLength, strProbleFile.Length - StrLength)
                                LinkLabel_ProblemFiles.Visible = True
                            Else
                                ' With no problem entries but some other entries, a plain count
                                ' message is shown without a link. With neither, the label is
                                ' emptied and hidden.
                                If notProblemcount > 0 Then
                                    LinkLabel_ProblemFiles.Text = PF.GetWording("File_log_general_sync", True).Replace("%value%", notProblemcount)
                                    LinkLabel_ProblemFiles.Visible = True

                                Else
                                    LinkLabel_ProblemFiles.Text = ""

                                    LinkLabel_ProblemFiles.Visible = False
                                End If
                            End If

                        Else
                            LinkLabel_ProblemFiles.Visible = False
                        End If
                        regProblemFile.Close()
                    Else
                        LinkLabel_ProblemFiles.Visible = False
                    End If

                Else
                    LinkLabel_ProblemFiles.Visible = False

                    If PF.DisableSyncAutomation = True Then
                        Button_SyncNow.Text = PF.GetWording("Button_CeaseSync", True)
                        Label_Sync10min.Text = PF.GetWording("MySync_NowSyncingAction_ManualSyncEnable", True)
                        Button_SyncNow.Visible = True
                        Label_Sync10min.Visible = True
                    Else
                        Button_SyncNow.Visible = False

                        Label_Sync10min.Visible = False
                    End If

                    llp = 0

                    ' A total size of 0 or less skips the percentage and shows the indexing layout
                    ' at 0 %.
                    llp = PF.MySyncFolderState_OnProcessingMySyncFolderFileSize
                    Try
                        If llp > 0 Then
                            ' The percentage is processed × 100 / total, rounded by CLng. For
                            ' example, 250 of 1000 gives 25000 / 1000 = 25. A failed division
                            ' leaves 0.
                            Dim ttt As Double = PF.MySyncFolderState_OnProcessingMySyncFolderFileProcessedSize * 100
                            Try

                                llp = CLng(ttt / llp)


                            Catch ex As Exception
                                llp = 0
                            End Try
                            Try

                                ' The text is capped at 100 %, but the bar gets llp unchanged. If
                                ' the bar rejects the value, the empty catch leaves the bar as it
                                ' was.
                                If llp >= 100 Then
                                    Label_NowSync_PV.Text = "100 %"
                                Else
                                    Label_NowSync_PV.Text = llp & " %"
                                End If
                                ProgressBar_NowSync.Value = llp

                            Catch ex As Exception

                            End Try

                            Try
                                ' Only "download" and "upload" show the file name and the progress
                                ' controls. An empty value or any other value shows the indexing
                                ' message and hides the progress.
                                Select Case PF.MySyncFolderState_OnProcessingMySyncFolderFile_isUpload
                                    Case ""
                                        Label_SyncNowFileName.Text = ""
                                        Label_SyncNowFileNameL.Text = PF.GetWording("building_index__please_wait", True)
                                        ProgressBar_NowSync.Visible = False
                                        Label_NowSync_PV.Visible = False
                                    Case "download"
                                        Label_SyncNowFileName.Text = PF.GetNameFromPath(PF.MySyncFolderState_OnProcessingMySyncFolderFile)
                                        Label_SyncNowFileNameL.Text = PF.GetWording("MySync_NowSyncingAction_Download", True)
                                        ProgressBar_NowSync.Visible = True
                                        Label_NowSync_PV.Visible = True
                                    Case "upload"
                                        Label_SyncNowFileName.Text = PF.GetNameFromPath(PF.MySyncFolderState_OnProcessingMySyncFolderFile)
                                        Label_SyncNowFileNameL.Text = PF.GetWording("MySync_NowSyncingAction_Upload", True)
                                        ProgressBar_NowSync.Visible = True
                                        Label_NowSync_PV.Visible = True
                                    Case Else

                                        Label_SyncNowFileName.Text = ""
                                        Label_SyncNowFileNameL.Text = PF.GetWording("building_index__please_wait", True)
                                        ProgressBar_NowSync.Visible = False
                                        Label_NowSync_PV.Visible = False
                                End Select
                            Catch ex As Exception

                            End Try
                        Else
                            Label_SyncNowFileName.Text = ""
                            Label_SyncNowFileNameL.Text = PF.GetWording("building_index__please_wait", True)
                            ProgressBar_NowSync.Visible = False
                            Label_NowSync_PV.Visible = False
                            Label_NowSync_PV.Text = "0 %"
                            ProgressBar_NowSync.Value = 0
                        End If
                    Catch ex As Exception
                        Label_SyncNowFileName.Text = ""
                        Label_SyncNowFileNameL.Text = PF.GetWording("building_index__please_wait", True)
                        ProgressBar_NowSync.Visible = False
                        Label_NowSync_PV.Visible = False
                    End Try

                End If

            End If

            '-------------Sync Now file End------------------------

            '--------Last Sync Files------------
            ListView_LastSyncFile.Items.Clear()
            ' At most ten entries are shown. With 25 entries, filecount is 9 (indexes 0–9). With 3
            ' entries, indexes 0–2 are shown. With an empty list the range is 0 To -1, so nothing
            ' is added.
            Dim filearraylist As ArrayList = PF.MySyncFolderState_RecentSyncFiles
            Dim filecount As Integer = 0

            If filearraylist.Count > 10 Then
                filecount = 9
            Else
                filecount = filearraylist.Count - 1
            End If
            For i As Integer = 0 To filecount

                Try
                    ' Each entry splits on "|" into at least three fields. Shorter entries are
                    ' skipped without any message.
                    Dim tmpfile() As String = filearraylist(i).Split("|")
                    If tmpfile.Length >= 3 Then

                        Dim itm As New LidorSystems.IntegralUI.Lists.ListViewItem

                        Dim subitm1 As New LidorSystems.IntegralUI.Lists.ListViewSubItem
                        subitm1.Text = tmpfile(0)
                        itm.SubItems.Add(subitm1)

                        Dim subitm2 As New LidorSystems.IntegralUI.Lists.ListViewSubItem
                        subitm2.Text = tmpfile(1)
                        itm.SubItems.Add(subitm2)

                        Dim subitm3 As New LidorSystems.IntegralUI.Lists.ListViewSubItem
                        Try
                            ' The third field is read as Base64 of UTF-8 text. If it is not valid
                            ' Base64, the raw field is shown instead.
                            subitm3.Text = Encoding.UTF8.GetString(Convert.FromBase64String(tmpfile(2)))
                        Catch ex As Exception
                            subitm3.Text = tmpfile(2)
                        End Try

                        itm.SubItems.Add(subitm3)
                        ListView_LastSyncFile.Items.Add(itm)

                    End If
                Catch ex As Exception

                End Try


            Next

        Catch ex As Exception

        End Try

        Timer_ReloadSatae.Start()
    End Sub

    Private Sub LoadTabAdvSetting()

        Me.TextBox_MySyncFolderPath.Text = PF.MySyncFolderState_MySyncFolderPath


        ' The path text box is filled before the selective-sync status text is refreshed.
        LoadSelectSyncSetting()
    End Sub
    Private Sub LoadSelectSyncSetting()

        ShowSelectiveSyncStatusText()
    End Sub
    Private Sub LoadTabGeneral()
        ' loadingSetting stays True while the combo boxes and check boxes are set from PF, and is
        ' cleared at the end.
        loadingSetting = True
        Dim a As Integer = ComboBox_LanguageV.Items.Count

        ' Walks indexes from last to first (a − i for i = 1..a, so 3 items give 2, 1, 0). RemoveAt
        ' then never shifts an index the loop has yet to visit. The same index is removed from
        ' both combo boxes so their entries stay aligned.
        For i As Integer = 1 To a
            If File.Exists(PF.WorkFolder & "Language\" & ComboBox_LanguageV.Items.Item(a - i) & ".resx") Then

            Else
                ComboBox_LanguageV.Items.RemoveAt(a - i)

                ComboBox_Language.Items.RemoveAt(a - i)
            End If

        Next
        ' An empty PF.UserLanguage is filled from PF.GetLanguageSet and stored back before
        ' matching.
        If PF.UserLanguage = "" Then
            Dim tempStr As String = ""
            tempStr = PF.GetLanguageSet

            PF.UserLanguage = tempStr

        End If

        ' The match ignores case and selects the same index in both combo boxes. If no entry
        ' matches, both selections and the reboot label are left as they were.
        For i As Integer = 0 To ComboBox_LanguageV.Items.Count - 1
            Try
                If CStr(ComboBox_LanguageV.Items(i)).ToLower() = PF.UserLanguage.ToLower() Then

                    ComboBox_Language.SelectedIndex = i
                    ComboBox_LanguageV.SelectedIndex = i
                    Label_RebootNeed.Visible = False
                    Exit For
                Else
                End If
            Catch ex As Exception

            End Try
        Next
        Try
            CheckBox_AutoSync.Checked = Not PF.DisableSyncAutomation

            CheckBox_ShowPop.Checked = PF.ShowMySyncFolderPopUP
            CheckBox_CreateShortcut.Checked = PF.CreateMySyncFolderShortcut
            CheckBox_ShowOverlayIcon.Checked = Not PF.HideSyncOverlayIcon
        Catch ex As Exception

        End Try

        ' When the shortcut option is off, any existing shortcuts are deleted each time this tab
        ' loads.
        If CheckBox_CreateShortcut.Checked = True Then


        Else

            DeleteMySyncFolderSC()
        End If
        loadingSetting = False
    End Sub
    Private Sub Button_Browse_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button_Browse.Click
        Dim str1 As String = ""
        ' If the dialog is cancelled, str1 stays empty, fails Directory.Exists, and the handler
        ' exits.
        If FolderBrowserDialog1.ShowDialog = Windows.Forms.DialogResult.OK Then

            str1 = FolderBrowserDialog1.SelectedPath
        End If
        If Not Directory.Exists(str1) Then
            Exit Sub
        ElseIf str1.Length <= 3 Then
            Exit Sub
        Else

            ' A folder for which PF.Backup_IsInRule returns True is refused with a message, and
            ' the text box is left unchanged.
            If PF.Backup_IsInRule(str1, False) = True Then

                MsgBox(PF.GetWording("Form_backup_notsync", True), MsgBoxStyle.OkOnly, PF.PRODUCT_NAME & " " & AP_Name)
                Exit Sub
            End If

            Me.TextBox_MySyncFolderPath.Text = str1
            ChangeButtonOKToEnabled()

        End If
    End Sub
    Private Sub Button_Apply2_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        ' The change is refused while PF.Sync_SyncScanStatus is 1.
        If PF.Sync_SyncScanStatus = 1 Then
            MsgBox(PF.GetWording("MySync_ChangeMySyncButSyncing", True), MsgBoxStyle.OkOnly, PF.PRODUCT_NAME & " " & AP_Name)
            Exit Sub
        End If

        ' The new path is stored before PF.RunBackupService is called, and the reload flag is set
        ' after it.
        PF.MySyncFolderState_MySyncFolderPath = Me.TextBox_MySyncFolderPath.Text
        PF.RunBackupService(True)
        PF.Backup_DBNeedReload = True
    End Sub
    Private Sub DeleteMySyncFolderSC()
        ' Each shortcut is deleted in its own Try, so a failure on the desktop file does not skip
        ' the second file.
        Try
            File.Delete(Environment.GetFolderPath(Environment.SpecialFolder.DesktopDirectory) & "\MySyncFolder.lnk")
        Catch ex As Exception

        End Try
        Try
            ' The Links folder is taken as the sibling of Documents. For example,
            ' <profile>\Documents gives <profile>\Links\MySyncFolder.lnk.
            File.Delete(Path.GetDirectoryName(Environment.GetFolderPath(Environment.SpecialFolder.MyDocuments)) & "\Links\MySyncFolder.lnk")
        Catch ex As Exception

        End Try

    End Sub

    Private Sub MySyncFolderSetting_MouseDown(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles MyBase.MouseDown
        ' The press point within the form, negated, is the offset MouseMove adds to the cursor.
        m_o = New Point(-e.X, -e.Y)
    End Sub

    ''' <summary>
    ''' The new location is the screen cursor plus the stored offset. For example, a press at (40,
    ''' 10) in the form with the cursor at (500, 300) puts the form at (460, 290).
    ''' </summary>
    Private Sub MySyncFolderSetting_MouseMove(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles MyBase.MouseMove
        Try
            If (e.Button = MouseButtons.Left) Then
                Dim loc As Point = Control.MousePosition
                loc.Offset(m_o.X, m_o.Y)
                Me.Location = loc
            End If
        Catch ex As Exception

        End Try
    End Sub

    ''' <summary>
    ''' Uses the same offset m_o as the form's own handler.
    ''' </summary>
    Private Sub PictureBox_Title_MouseMove(ByVal sender As System.Object, ByVal e As System.Windows.Forms.MouseEventArgs)
        Try
            If e.Button = Windows.Forms.MouseButtons.Left Then
                Dim loc As Point = Control.MousePosition
                loc.Offset(m_o.X, m_o.Y)
                Me.Location = loc
            End If
        Catch ex As Exception

        End Try
    End Sub


    Private Sub _FormClosed(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosedEventArgs) Handles MyBase.FormClosed
        Try
            Me.Dispose()
        Catch ex As Exception

        End Try
    End Sub

    ''' <summary>
    ''' Each timer is stopped under its own guard, so a failure with the first timer does not leave
    ''' the second one running.
    ''' </summary>
    Private Sub MySyncFolderSetting_FormClosing(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosingEventArgs) Handles MyBase.FormClosing
        Try
            If Not Timer_ReloadSatae Is Nothing Then Timer_ReloadSatae.Stop()

        Catch ex As Exception

        End Try
        Try
            If Not Timer_ShowState Is Nothing Then Timer_ShowState.Stop()

        Catch ex As Exception

        End Try
    End Sub

    Private Sub PictureBox_Close_MouseLeave(ByVal sender As Object, ByVal e As System.EventArgs)
        Dim Backimage As String = ""

        Dim colorPic As PictureBox = Nothing


        Dim tmpimage As Image


        If File.Exists(Backimage) Then
            tmpimage = Image.FromFile(Backimage)

        End If
    End Sub

    ''' <summary>
    ''' Column 2 takes the width left over after columns 0 and 1 and a 6-pixel margin. For example,
    ''' 600 − 275 − 135 − 6 = 184.
    ''' </summary>
    Private Sub ListView_LastSyncFile_ColumnResized(ByVal sender As System.Object, ByVal e As LidorSystems.IntegralUI.ObjectEventArgs) Handles ListView_LastSyncFile.ColumnResized
        Try


            If ListView_LastSyncFile.Width > ListView_LastSyncFile.Columns(0).Width + ListView_LastSyncFile.Columns(1).Width + 6 Then
                ListView_LastSyncFile.Columns(2).Width = ListView_LastSyncFile.Width - ListView_LastSyncFile.Columns(0).Width - ListView_LastSyncFile.Columns(1).Width - 6
            Else
                ' When columns 0 and 1 leave no room, they are reset to 275 and 135 before column
                ' 2 is recomputed.
                Try
                    ListView_LastSyncFile.Columns(0).Width = 275
                Catch ex As Exception

                End Try
                Try
                    ListView_LastSyncFile.Columns(1).Width = 135
                Catch ex As Exception

                End Try

                ListView_LastSyncFile.Columns(2).Width = ListView_LastSyncFile.Width - ListView_LastSyncFile.Columns(0).Width - ListView_LastSyncFile.Columns(1).Width - 6

            End If
        Catch ex As Exception

        End Try
        Try
            ' Column 3 is set to width 0 on every resize, so it never becomes visible.
            ListView_LastSyncFile.Columns(3).Width = 0
        Catch ex As Exception

        End Try
    End Sub


    Private Sub LoadTabAccount()

        ' SAPI.API_GetInfo is called before any SAPI package field below is read.
        SAPI.API_GetInfo()

        Dim tmpStr As String = ""
        tmpStr = PF.USERID
        Try
            ' The second colon-separated field of PF.USERID goes through
            ' PF.EcaremeAES_StringDecrypt twice, first with PF.GetPC_ID as the second argument. If
            ' any step throws, the label shows the raw PF.USERID.
            tmpStr = PF.EcaremeAES_StringDecrypt(PF.EcaremeAES_StringDecrypt(DirectCast(tmpStr, String).Split(Chr(58)).GetValue(1), PF.GetPC_ID), "")
        Catch ex As Exception

        End Try

        Label_AccountName.Text = PF.GetWording("Form_AdvSetting_Label_ProxyUID", True) & " " & tmpStr


        If IsNumeric(SAPI.Package_usedCapacity) = True Then
            ' The capacity values are scaled by 1024 × 1024 before formatting. For example, 2048
            ' becomes 2,147,483,648. A non-numeric value leaves only the caption.
            Label_UsedSpace.Text = PF.GetWording("panel_used_space", True) & " " & PF.SizeStrFromLength(SAPI.Package_usedCapacity * 1024 * 1024, "0 Byte")
        Else

            Label_UsedSpace.Text = PF.GetWording("panel_used_space", True) & " "
        End If
        If IsNumeric(SAPI.Package_capacity) = True Then
            ' The unlimited flag takes precedence over the numeric capacity.
            If SAPI.IsNowPackageUnlimited Then
                Label_TotalSpace.Text = PF.GetWording("total_sizes_", True) & " " & PF.GetWording("Unlimited", True)
            Else
                Label_TotalSpace.Text = PF.GetWording("total_sizes_", True) & " " & PF.SizeStrFromLength(SAPI.Package_capacity * 1024 * 1024, "0 Byte")
            End If
        Else
            Label_TotalSpace.Text = PF.GetWording("total_sizes_", True) & " "
        End If
        Try
            If IsDate(SAPI.Package_expire) Then

                ' DateDiff counts calendar-year boundaries. An expiry more than 50 of them ahead
                ' hides the label, and otherwise the date is shown as yyyy/MM/dd.
                If DateDiff(DateInterval.Year, Now, CDate(SAPI.Package_expire)) > 50 Then
                    Label_ExpireDate.Visible = False
                Else
                    Label_ExpireDate.Visible = True

                    Label_ExpireDate.Text = PF.GetWording("panel_expiration_data", True) & " " & Format(CDate(SAPI.Package_expire), "yyyy/MM/dd")
                End If
            Else
                Label_ExpireDate.Visible = True
                Label_ExpireDate.Text = PF.GetWording("panel_expiration_data", True) & " " & Format(CDate(SAPI.Package_expire), "yyyy/MM/dd")
            End If
        Catch ex As Exception

        End Try


        ' An empty nickname falls back to the machine name.
        If PF.Backup_ComputerNickname = "" Then
            Label_PCName.Text = PF.GetWording("TabPage_AccountInfo_computername", True) & " " & My.Computer.Name
        Else
            Label_PCName.Text = PF.GetWording("TabPage_AccountInfo_computername", True) & " " & PF.Backup_ComputerNickname
        End If
        Label_Version.Text = PF.GetWording("TabPage_AccountInfo_version", True) & " " & PF.ClientVersion

    End Sub

End Class
End Namespace
