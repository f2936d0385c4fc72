' Keeps the status side of a settings form current. It shows a sync icon and caption built from
' shared state in PF and SAPI, merges several recent-file lists into one list with the newest
' entries first, and counts problem files recorded under the current user's registry key so a
' summary link can be shown. It also decides which tabs are visible and enabled. A tick handler
' runs the tab refresh on a counter whose interval doubles up to a cap, and runs two other
' refreshes on their own fixed counters. ShowRecentFiles reads the tabs' Visible flags, so it only
' lists a category once TabShowControl has shown that category's tab.
Imports System.Management
Imports Microsoft.VisualBasic.FileIO

Imports LidorSystems.IntegralUI
Imports LidorSystems.IntegralUI.Containers
Imports LidorSystems.IntegralUI.Lists
Imports weldeBex

Namespace EvbeRen
Partial Public Class AWSNPSetting
    Inherits System.Windows.Forms.Form

#Region "Main Form Control and Coding"

    ''' <summary>
    ''' Signature with no arguments, named for the notification raised at the end of
    ''' Button_Logout_Click; handlers get no data and must read any state they need themselves.
    ''' </summary>
    Public Delegate Sub Event_LogOutEventHandler()

    ''' <summary>
    ''' Picks the icon and caption in order of priority: offline, then paused, then idle (event
    ''' status 0), then busy. When idle, a scan status other than 0 or 2 leaves both controls as
    ''' they were. Every exception is swallowed, so on failure the label keeps its previous text.
    ''' </summary>
    Private Sub ShowSyncStatus()
        Try
            If SAPI.IsConnected Then
                If PF.DisableSync Then
                    PictureBox_SyncStatus.BackgroundImage = My.Resources.complete3
                    Label_SyncStauts.Text = PF.GetWording("pause_sync")
                Else
                    If PF.Sync_SyncEventStatus = 0 Then
                        If PF.Sync_SyncScanStatus = 0 Then
                            If PF.Sync_First_Run_Status >= 2 Then
                                PictureBox_SyncStatus.BackgroundImage = My.Resources.complete3
                                Label_SyncStauts.Text = PF.GetWording("webstorage_status_synced")
                            Else
                                PictureBox_SyncStatus.BackgroundImage = My.Resources.ing3
                                Label_SyncStauts.Text = PF.GetWording("MySync_guide_step3_info3")
                            End If
                        ElseIf PF.Sync_SyncScanStatus = 2 Then
                            ' Raising the first-run status to 3 makes the ">= 2" test above pass
                            ' on later calls, so once scan status returns to 0 the caption stays
                            ' "synced" and does not go back to the first-run guide text.
                            PF.Sync_First_Run_Status = 3
                            PictureBox_SyncStatus.BackgroundImage = My.Resources.complete3
                            Label_SyncStauts.Text = PF.GetWording("webstorage_status_synced")
                        End If
                    Else
                        PictureBox_SyncStatus.BackgroundImage = My.Resources.ing3
                        '------------------------------------------------------------------------
                        Dim nownumber As Long = 0
                        Dim msgstr As String = ""
                        Dim firmstr As String = ""
                        ' Total size of the file being processed. Zero or less skips the
                        ' percentage and shows the generic wording.
                        nownumber = PF.MySyncFolderState_OnProcessingMySyncFolderFileSize
                        Try
                            '2017-10-16----------------------------------------------
                            If nownumber > 0 Then
                                Dim m_Item1 As Double
                                ' Multiplying before dividing gives a whole percent. For example,
                                ' 250 of 1000 bytes gives 25000 / 1000 = 25. Assigning the Double
                                ' result to the Long rounds it, so 333 of 1000 shows 33.
                                m_Item1 = PF.MySyncFolderState_OnProcessingMySyncFolderFileProcessedSize * 100
                                Try
                                    nownumber = m_Item1 / nownumber
                                Catch ex As Exception
                                    nownumber = 0
                                End Try
                                Try
                                    ' Shows 100 % whenever processed size reaches or passes the
                                    ' total, so the text never goes above 100.
                                    If nownumber >= 100 Then
                                        firmstr = "100 %  "
                                    Else
                                        firmstr = nownumber & " %  "
                                    End If
                                Catch ex As Exception
                                End Try
                                Try
                                    ' The direction text picks the caption. An empty or unknown
                                    ' value falls back to the general wording. If building the
                                    ' caption throws, msgstr stays empty and the label is cleared
                                    ' below.
                                    Select Case PF.MySyncFolderState_OnProcessingMySyncFolderFile_isUpload
                                        Case ""
                                            msgstr = PF.GetHadSyncDownWording()
                                        Case "download"
                                            msgstr = PF.GetWording("MySync_NowSyncingAction_Download") & "  "
                                            msgstr = msgstr & PF.GetNameFromPath(PF.MySyncFolderState_OnProcessingMySyncFolderFile)
                                            msgstr = msgstr & " ... " & firmstr
                                        Case "upload"
                                            msgstr = PF.GetWording("MySync_NowSyncingAction_Upload") & "  "
                                            msgstr = msgstr & PF.GetNameFromPath(PF.MySyncFolderState_OnProcessingMySyncFolderFile)
                                            msgstr = msgstr & " ... " & firmstr
                                        Case Else
                                            msgstr = PF.GetHadSyncDownWording()
                                    End Select
                                Catch ex As Exception

                                End Try
                            Else
                                msgstr = PF.GetHadSyncDownWording()
                            End If
                        Catch ex As Exception
                            msgstr = PF.GetHadSyncDownWording()
                        End Try
                        ' Written even when msgstr is empty, so a failed build blanks the caption
                        ' rather than keeping stale progress text.
                        Label_SyncStauts.Text = msgstr
                    End If
                End If
            Else
                PictureBox_SyncStatus.BackgroundImage = My.Resources.complete3
                Label_SyncStauts.Text = ""
            End If
        Catch ex As Exception
        End Try
    End Sub

    ''' <summary>
    ''' Rebuilds the list from scratch. Each of five categories gives up to ten "|"-separated
    ''' records, and only records whose second field is a date are kept. They go into a SortedList
    ''' keyed by date ticks and are then added newest first. The first category is always read. The
    ''' other four are read only while their tab is visible.
    ''' </summary>
    Private Sub ShowRecentFiles()
        ListView_LastSyncFile.Items.Clear()
        '2023-03-29 add show backup---------------------------------------------------
        Dim tmparr As ArrayList
        ' Holds the last index to read, not a count. An empty list gives -1, so the inner loop
        ' does not run.
        Dim Listcount As Integer '2014-03-25 fix create, just one file count0 then throw exception 
        Dim SortList As SortedList
        Dim checkValue As Integer
        Dim byType As Integer = 0

        Dim checkArr() As String
        ' Upper bound 4 means five labels. Their order must match the byType branches below,
        ' because byType is the position in this array.
        Dim itemType(4) As String
        itemType(0) = PF.GetWording("Form_AdvSetting_ComboBox_ActionLog_V1")
        itemType(1) = PF.GetWording("webstorage_backup")
        itemType(2) = PF.GetWording("overall_collaboration")
        itemType(3) = PF.GetWording("team")
        itemType(4) = PF.GetWording("function_projectspace")
        checkValue = 0
        SortList = New SortedList
        byType = 0
        ' byType goes up by one at the end of each pass, so it tracks the index of Typeval.
        ' Reordering itemType without changing the branches would show the wrong label for each
        ' category.
        For Each Typeval As String In itemType
            tmparr = Nothing
            If byType = 0 Then
                tmparr = PF.MySyncFolderState_RecentSyncFiles
            ElseIf byType = 1 AndAlso TabPage_Backup.Visible Then
                tmparr = PF.MySyncFolderState_RecentBackupFiles
            ElseIf byType = 2 AndAlso TabPage_Collaboration.Visible Then
                tmparr = PF.CollaborationState_RecentCollaborationFiles
            ElseIf byType = 3 AndAlso TabPage_Team.Visible Then
                tmparr = PF.TeamFolderState_RecentTeamFiles
            ElseIf byType = 4 AndAlso TabPage_Business.Visible Then
                tmparr = PF.Business_RecentBusinessFiles
            End If
            If tmparr IsNot Nothing Then
                ' Caps each category at ten entries (indices 0 to 9). A list of exactly ten also
                ' reads 0 to 9 through the other branch.
                If tmparr.Count > 10 Then
                    Listcount = 9
                Else
                    Listcount = tmparr.Count - 1
                End If
                For i2 As Integer = 0 To Listcount
                    ' Counts every record tried in every category. Adding it to the ticks keeps
                    ' records with the same timestamp as separate keys, and the later record sorts
                    ' later: two entries at tick T with counters 4 and 5 get keys T+4 and T+5.
                    checkValue += 1
                    Try
                        ' Expected fields are a text shown in the list, a date, and a Base64 text.
                        ' Records with fewer than three fields are skipped without adding
                        ' anything.
                        checkArr = tmparr(i2).Split("|")
                        If checkArr.Length >= 3 Then
                            Dim Item1 As New ListViewItem
                            ' Columns are filled in a fixed order: category label, first field,
                            ' date text, then decoded third field.
                            Dim subtypeItem As New ListViewSubItem
                            subtypeItem.Text = Typeval
                            Item1.SubItems.Add(subtypeItem)

                            Dim subItem1 As New ListViewSubItem
                            subItem1.Text = checkArr(0)
                            Item1.SubItems.Add(subItem1)

                            Dim subItem2 As New ListViewSubItem
                            subItem2.Text = checkArr(1)
                            Item1.SubItems.Add(subItem2)

                            Dim subItem3 As New ListViewSubItem
                            Try
                                ' The third field is decoded as Base64 and then read as UTF-8.
                                ' Text that is not valid Base64 throws, and the raw text is shown
                                ' instead.
                                subItem3.Text = System.Text.Encoding.UTF8.GetString(Convert.FromBase64String(checkArr(2)))
                            Catch ex As Exception
                                subItem3.Text = checkArr(2)
                            End Try
                            Item1.SubItems.Add(subItem3)

                            ' Entries whose second field does not parse as a date are built but
                            ' never added, so they do not appear.
                            If IsDate(checkArr(1)) Then
                                SortList.Add(CDate(checkArr(1)).Ticks + checkValue, Item1)
                            End If
                        End If
                    Catch ex As Exception
                        'throw file name 
                    End Try
                Next
            End If
            byType += 1
        Next

        If SortList.Count > 0 Then
            For i As Integer = 0 To SortList.Count - 1
                ' SortedList keeps keys in ascending order, so reading from the end adds the
                ' newest first. Keys 100, 200 and 300 are added as 300, 200, 100.
                ListView_LastSyncFile.Items.Add(SortList.GetByIndex(SortList.Count - 1 - i))
            Next
            SortList.Clear()
        End If
        SortList = Nothing
    End Sub

    ''' <summary>
    ''' Disabled while the link is rebuilt and re-enabled at the end, even after an error. Problem
    ''' entries are read from three registry subkeys. Each value is split on Chr(2): field 0 is the
    ''' file name and field 2 is a code. Listed codes add to the first count and all other codes add
    ''' to the second, with each name counted once.
    ''' </summary>
    Private Sub ShowLogViewLink()
        LinkLabel_ProblemFiles.Enabled = False
        Try
            '2015-03-12
            Dim ProblemFilesCount As Long = 0
            Dim ProblemFilesCount2 As Long = 0
            Dim ProblemFilesName As New ArrayList
            Dim rKey As Microsoft.Win32.RegistryKey
            Dim pArr() As String = {"Sync", "SyncS", "Backup"}
            For Each str1 As String In pArr
                ' The subkey path includes the user id and the category name. A missing key
                ' returns Nothing and that category is skipped.
                rKey = PF.OpenCurrentUserReg("SOFTWARE\OBSAZA\OmniStore\YoStore\" & PF.GetUID & "\ProblemFiles\" & str1, False)
                If rKey IsNot Nothing Then
                    If rKey.ValueCount > 0 Then
                        Try
                            Dim rValNames() As String
                            rValNames = rKey.GetValueNames()
                            Dim rValName As String = ""
                            If rValNames IsNot Nothing Then
                                For Each rValName In rValNames
                                    Try
                                        Dim PFName As String = ""
                                        Try
                                            ' If the value cannot be read or split, PFName stays
                                            ' empty. The empty name then takes part in
                                            ' de-duplication like any other name, so only the
                                            ' first such entry is counted.
                                            PFName = rKey.GetValue(rValName).ToString.Split(Chr(2)).GetValue(0)
                                        Catch ex2 As Exception
                                        End Try
                                        ' De-duplication spans all three subkeys in the order of
                                        ' pArr. A file recorded under both Sync and Backup is
                                        ' counted once, using the code from its Sync entry.
                                        If ProblemFilesName.Contains(PFName) = False Then
                                            ProblemFilesName.Add(PFName)

                                            Dim pType As String = ""
                                            Try
                                                ' A value with fewer than three fields throws here.
                                                ' pType stays empty, and the entry falls through to
                                                ' the second count.
                                                pType = rKey.GetValue(rValName).ToString.Split(Chr(2)).GetValue(2)
                                                pType = pType.Trim
                                            Catch ex2 As Exception
                                            End Try
                                            ' Only the part before the first colon is compared, so
                                            ' "-20:detail" matches "-20".
                                            pType = pType.Split(":")(0)
                                            If pType = "-20" Then
                                                ProblemFilesCount += 1
                                                '2020-08-14 handle -11/-12/-30/-33
                                            ElseIf pType = "-10" Then
                                                ProblemFilesCount += 1
                                            ElseIf pType = "-11" Then
                                                ProblemFilesCount += 1
                                            ElseIf pType = "-12" Then
                                                ProblemFilesCount += 1
                                                '2019-12-18-------------------------------
                                            ElseIf pType = "-30" Then
                                                ProblemFilesCount += 1
                                            ElseIf pType = "-33" Then
                                                ProblemFilesCount += 1
                                            ElseIf pType = "221" Then
                                                ProblemFilesCount += 1
                                            ElseIf pType = "-221" Then
                                                ProblemFilesCount += 1
                                                '2020-08-14 handle -11/-12/-30/-33 -----------------------
                                            ElseIf pType = "-100" Then
                                                ProblemFilesCount += 1
                                            ElseIf pType = "-400" Then
                                                ProblemFilesCount += 1
                                            ElseIf pType = "242" Then
                                                ProblemFilesCount += 1
                                            ElseIf pType = "-550D" Then
                                                ProblemFilesCount += 1
                                            ElseIf pType = "-550U" Then
                                                ProblemFilesCount += 1
                                            ElseIf pType = "-551D" Then
                                                ProblemFilesCount += 1
                                            ElseIf pType = "-551U" Then
                                                ProblemFilesCount += 1
                                            ElseIf pType = "-552U" Then
                                                ProblemFilesCount += 1
                                            ElseIf pType = "-553U" Then
                                                ProblemFilesCount += 1
                                            ElseIf pType = "-600" Then
                                                ProblemFilesCount += 1
                                            ElseIf pType = "-601" Then
                                                ProblemFilesCount += 1
                                                '2021-09-05
                                            Else
                                                ' Anything not in the list above, including an empty
                                                ' code, counts toward the secondary total only.
                                                ProblemFilesCount2 += 1
                                            End If
                                        End If
                                    Catch ex As Exception
                                    End Try
                                Next
                            End If
                        Catch ex As Exception
                        End Try
                    End If
                End If
                ' Each subkey is closed whether or not its values could be read, before the next
                ' category opens a new one.
                If rKey IsNot Nothing Then rKey.Close()
                rKey = Nothing
            Next
            ProblemFilesName.Clear()
            ProblemFilesName = Nothing

            Dim str As String = ""
            Dim strstart As Long = 0
            LinkLabel_ProblemFiles.Links.Clear()
            ' At least one listed code shows the full message with the last sync time and the sum
            ' of both counts. Only the appended "view detail" text becomes the clickable area: a
            ' 40-character base text followed by 10 more characters gives a link starting at 40
            ' with length 10.
            If ProblemFilesCount > 0 Then
                str = PF.GetWording("Form_status_syncfinish_someunsuccess").Replace("%value1%", PF.Sync_LastSyncTime)
                str = str.Replace("%value2%", ProblemFilesCount + ProblemFilesCount2)
                strstart = str.Length
                str &= PF.GetWording("Form_status_syncfinish_viewdetail")
                LinkLabel_ProblemFiles.Text = str
                LinkLabel_ProblemFiles.Links.Add(strstart, str.Length - strstart)
                LinkLabel_ProblemFiles.Visible = True
            ElseIf ProblemFilesCount2 > 0 Then
                LinkLabel_ProblemFiles.Text = PF.GetWording("File_log_general_sync").Replace("%value%", ProblemFilesCount2)
                LinkLabel_ProblemFiles.Visible = True
            Else
                LinkLabel_ProblemFiles.Text = ""
                LinkLabel_ProblemFiles.Visible = False
            End If
        Catch ex As Exception
        End Try
        LinkLabel_ProblemFiles.Enabled = True
    End Sub

    ''' <summary>
    ''' Stops the timer while the refreshes run and restarts it at the end, so the next interval
    ''' starts only after this work is done. Each refresh is wrapped separately so one failure does
    ''' not skip the others.
    ''' </summary>
    Private Sub ShowState_Timer_Tick(sender As Object, e As EventArgs) Handles Timer_ShowState.Tick
        PF.debugLog2("Panel", "ShowState_Timer_Tick")
        Try : Timer_ShowState.Stop() : Catch ex As Exception : End Try
        ' The three counters count ticks independently, and each fires when it reaches its own
        ' limit.
        ShowMainState_Count += 1 : ShowBackupState_Count += 1 : ShowServiceState_Count += 1
        If ShowMainState_Count >= ShowMainStateMax Then
            ShowMainState_Count = 0
            ' The gap between tab refreshes doubles after each refresh until it reaches
            ' ShowMainStateMaxB. If it started at 1 with a cap of 8, refreshes would come after 1,
            ' 2, 4, 8, 8, ... ticks.
            ShowMainStateMax = ShowMainStateMax * 2
            If ShowMainStateMax > ShowMainStateMaxB Then ShowMainStateMax = ShowMainStateMaxB
            Try : TabShowControl(False) : Catch ex As Exception : End Try
        End If
        If ShowBackupState_Count >= ShowBackupStateMax Then
            ShowBackupState_Count = 0
            Try : LoadTabRule() : Catch ex As Exception : End Try
        End If
        If ShowServiceState_Count >= ShowServiceStateMax Then
            ShowServiceState_Count = 0
            Try : ShowServiceStatus() : Catch ex As Exception : End Try
        End If
        Try : Timer_ShowState.Start() : Catch ex As Exception : End Try
    End Sub

    ''' <summary>
    ''' Works out one flag per tab, then applies them together. The parameter also resets the
    ''' General page group boxes to their collapsed layout. The timer passes False, so its regular
    ''' refreshes leave that layout as the user set it.
    ''' </summary>
    Private Sub TabShowControl(ByVal GeneralControlShowHidOP As Boolean)
        Dim SHOWTAB_Sync As Boolean = False
        Dim SHOWTAB_Status As Boolean = False
        Dim SHOWTAB_Team As Boolean = False
        Dim SHOWTAB_Backup As Boolean = False
        Dim ShowServiceControl As Boolean = False
        Dim ShowJobControl As Boolean = False
        Dim ShowCollaborationControl As Boolean = False
        Dim maxpc As Integer
        Try
            ' With no user id only General is shown. The method still continues, and the Sync flag
            ' stays False, so a later apply keeps Sync hidden.
            If PF.USERID_Is_Null Then
                TabPage_General.Enabled = True : TabPage_General.Visible = True
                TabPage_Sync.Visible = False : TabPage_Status.Visible = False : TabPage_Team.Visible = False : TabPage_Backup.Visible = False : TabPage_Business.Visible = False : TabPage_Collaboration.Visible = False
            Else
                SHOWTAB_Sync = True
            End If
        Catch ex As Exception
        End Try
        Try
            If SAPI.IsConnected Then
                SHOWTAB_Status = True
            Else
                ' Offline switches to the not-online layout and returns at once. The backup status
                ' controls and list position below are not touched.
                TabPage_ShowStatus_NotOnLine(GeneralControlShowHidOP)
                Exit Sub
            End If
        Catch ex As Exception
        End Try
        maxpc = 0
        Try
            Try
                maxpc = SAPI.Package_maxbackuppc
            Catch ex As Exception
            End Try
            ' The backup info box needs both the feature flag and a positive maximum backup PC
            ' count from the package.
            If PF.APP_Function_Backup_Enable AndAlso maxpc > 0 Then
                SHOWTAB_Backup = True
                ShowJobControl = True
            Else
                SHOWTAB_Backup = False
                ShowJobControl = False
            End If
            ' The Backup tab's visibility is then set only by whether its wizard has run. The
            ' feature and package test above affects ShowJobControl alone.
            If PF.CheckFunctionWizardHadRun(RegKey_Name, "Backup", "") Then
                SHOWTAB_Backup = True
            Else
                SHOWTAB_Backup = False
            End If
        Catch ex As Exception
        End Try
        Try
            Try
                ' On a private client the Team tab needs the team setting and a non-zero member
                ' type. If reading the member type throws, the flag stays False. Other clients
                ' start with True.
                If PF.IsPrivateClient Then
                    If PF.GetPrivateClientTeamEnable Then
                        Try
                            If SAPI.Package_Team_MemberType = 0 Then
                                SHOWTAB_Team = False
                            Else
                                SHOWTAB_Team = True
                            End If
                        Catch ex As Exception
                        End Try
                    Else
                        SHOWTAB_Team = False
                    End If
                Else
                    SHOWTAB_Team = True
                End If
            Catch ex As Exception
            End Try
            If SHOWTAB_Team Then
                '2023-08-02 TEAM TAB 
                If GetTeamFolderCount() > 0 Then
                    SHOWTAB_Team = True
                Else
                    SHOWTAB_Team = False
                End If
            End If
        Catch ex As Exception
            SHOWTAB_Team = False
        End Try

        Try
            Try
                ' The business tab needs Show_Business_Tab. A private client also needs the
                ' project-space setting enabled.
                If PF.IsPrivateClient Then
                    ShowServiceControl = False
                    If PF.GetPrivateClientProjectSpaceEnable Then
                        If Show_Business_Tab Then
                            ShowServiceControl = True
                        Else
                            ShowServiceControl = False
                        End If
                    Else
                        ShowServiceControl = False
                    End If
                Else
                    If Show_Business_Tab Then
                        ShowServiceControl = True
                    Else
                        ShowServiceControl = False
                    End If
                End If
            Catch ex As Exception
            End Try
        Catch ex As Exception
            ShowServiceControl = False
        End Try
        '2022-01-15 for GetPrivateClientProjectSpaceEnable() @ private cloud
        Try
            ' Collaboration is always shown on other clients. A private client needs its
            ' collaboration setting.
            If PF.IsPrivateClient Then
                If PF.GetPrivateClientCollaborationEnable Then
                    ShowCollaborationControl = True
                Else
                    ShowCollaborationControl = False
                End If
            Else
                ShowCollaborationControl = True
            End If
        Catch ex As Exception
        End Try
        Try
            ' Flags are applied only after package info has been fetched. Until then the
            ' not-online layout is used, even while connected.
            If SAPI.Package_InfoHadGet Then
                TabPage_General.Enabled = True : TabPage_General.Visible = True
                TabPage_Sync.Visible = SHOWTAB_Sync
                TabPage_Status.Visible = SHOWTAB_Status
                TabPage_Team.Visible = SHOWTAB_Team
                TabPage_Backup.Visible = SHOWTAB_Backup
                TabPage_Business.Visible = ShowServiceControl
                TabPage_Collaboration.Visible = ShowCollaborationControl
                TabPage_Sync.Enabled = SHOWTAB_Sync
                TabPage_Status.Enabled = SHOWTAB_Status
                TabPage_Team.Enabled = SHOWTAB_Team
                TabPage_Backup.Enabled = SHOWTAB_Backup
                TabPage_Business.Enabled = ShowServiceControl
                TabPage_Collaboration.Enabled = ShowCollaborationControl
                ' Collapses the General page to the account box, plus the backup info box when
                ' backup jobs are allowed, and hides the advanced setting groups.
                If GeneralControlShowHidOP Then
                    GroupBox_AccountName.Visible = True
                    GroupBox_BackupInfo.Visible = ShowJobControl
                    LinkLabel_General_ShowHideAdvSet.Text = LinkLabeShowWording
                    GroupBox_Language.Visible = False
                    SetGroupBox_SetupProxy_Visible(False)
                    GroupBox_UploadSpeed.Visible = False
                    GroupBox_Setting.Visible = False
                End If
            Else
                TabPage_ShowStatus_NotOnLine(GeneralControlShowHidOP)
            End If
        Catch ex As Exception
        End Try
        Try
            If SHOWTAB_Backup Then
                PictureBox_BackupStatus.Visible = True
                Label_BackupStatus.Visible = True
                ' The recent-file list sits 30 pixels below the lower status picture: the backup
                ' one when shown, otherwise the sync one.
                ListView_LastSyncFile.Top = PictureBox_BackupStatus.Top + PictureBox_BackupStatus.Height + 30
            Else
                PictureBox_BackupStatus.Visible = False
                Label_BackupStatus.Visible = False
                ListView_LastSyncFile.Top = PictureBox_SyncStatus.Top + PictureBox_SyncStatus.Height + 30
            End If
        Catch ex As Exception
        End Try
    End Sub

    ''' <summary>
    ''' Selects the General tab before hiding the others, so the hidden tabs are not left selected.
    ''' When asked, it also expands the advanced setting groups and hides the account and backup
    ''' boxes.
    ''' </summary>
    Private Sub TabPage_ShowStatus_NotOnLine(ByVal GeneralControlShowHidOP As Boolean)
        '2020-02-20 if No Info, append TabPage_General
        Try
            TabControl_MySyncFolder.SelectedPage = TabPage_General
            TabPage_General.Enabled = True
            TabPage_Backup.Visible = False
            TabPage_Business.Visible = False
            TabPage_Collaboration.Visible = False
            TabPage_Status.Visible = False
            TabPage_Sync.Visible = False
            TabPage_Team.Visible = False
            If GeneralControlShowHidOP Then
                GroupBox_AccountName.Visible = False
                GroupBox_BackupInfo.Visible = False
                LinkLabel_General_ShowHideAdvSet.Text = LinkLabeHideWording
                LinkLabel_General_ShowHideAdvSet.Tag = "HLON"
                GroupBox_Language.Visible = True
                SetGroupBox_SetupProxy_Visible(True)
                GroupBox_UploadSpeed.Visible = True
                GroupBox_Setting.Visible = False
            End If
        Catch ex As Exception
        End Try
    End Sub

    Private Sub Button_ChangPwd_Click(sender As Object, e As EventArgs) Handles Button_Chang_Pwd.Click
        ' Opens the password-change page built from the service gateway URL and the current user
        ' id.
        OpenUrl(SAPI.GetPrivateWebUrl_PwdChange(SAPI.ServiceGatewayURL, SAPI.NowUserID), False)
    End Sub

    Private Sub Button_Logout_Click(sender As Object, e As EventArgs) Handles Button_Logout.Click
        ' Any answer other than Yes cancels, and nothing is changed.
        If MsgBox(PF.GetWording("Unlink_computer_message"), MsgBoxStyle.YesNo, PF.GetWording("logout_confirm_title")) <> MsgBoxResult.Yes Then Return
        ' Logs out first, then resets exitFlag and sends the analytics event. The event is raised
        ' last, so handlers run only after the logout steps have finished.
        LogOut_Action()
        exitFlag = False
        SAPI.GA_SendEvent(ServerAPI.GA_EventAction.Ga_EventAction_LogOut)
        RaiseEvent Event_LogOut()
    End Sub


#End Region

End Class
End Namespace
