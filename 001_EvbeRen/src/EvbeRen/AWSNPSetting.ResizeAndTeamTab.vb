' Keeps the settings form's layout in step with its size and reacts to tab switches, and fills in
' the team-folder tab. A resize enforces a minimum form size, stretches the tab control and every
' page's group boxes, then lays out only the currently selected page. A tab switch reruns that
' layout, focuses a control on the new page, picks the backup and service refresh limits through
' the shared ShowBackupStateMax and ShowServiceStateMax fields, and loads that page's settings.
' The team tab shows a path that falls back to a default when blank, and a selective-sync summary
' counted from SelectiveTeamFolderList.
Namespace EvbeRen
Partial Public Class AWSNPSetting
    Inherits System.Windows.Forms.Form

    Private WithEvents Timer_ShowState As System.Windows.Forms.Timer

    Private Sub AWSNPSetting_Resize(sender As Object, e As EventArgs) Handles Me.Resize
        FormReSizeChangeItemSize()
    End Sub

    Private Sub FormReSizeChangeItemSize()
        Dim index As Integer = 0
        Dim ctl_control As Windows.Forms.Control
        Dim ctl_groupbox As Windows.Forms.GroupBox

        ' The minimum is compared unscaled but applied scaled by the font rate. With a minimum of
        ' 600 and a rate of 1.25, a 500-wide form becomes 750, while a 700-wide form is left as it
        ' is. Setting Width raises Resize again, which re-enters this method; that second pass
        ' changes nothing once the width is at least the minimum.
        If (Me.Width < SettingFormWidth) Then Me.Width = SettingFormWidth * PF.GetOperatingSystemFontRate()
        If (Me.Height < SettingFormHeight) Then Me.Height = SettingFormHeight * PF.GetOperatingSystemFontRate()
        ' Leaves 40 pixels below the tab control and keeps the version label 20 pixels above its
        ' bottom edge.
        TabControl_MySyncFolder.Height = Me.Height - 40
        Label_PVersion.Top = TabControl_MySyncFolder.Height - 20

        ' Only GroupBoxes placed directly on a page are widened, to the page width minus 40. Other
        ' controls, and group boxes nested inside containers, keep their width.
        For index = 0 To TabControl_MySyncFolder.Pages.Count - 1
            For Each ctl_control In TabControl_MySyncFolder.Pages(index).Controls
                If (TypeOf (ctl_control) Is GroupBox) Then
                    ctl_groupbox = ctl_control
                    ctl_groupbox.Width = TabControl_MySyncFolder.Pages(index).Width - 40
                End If
            Next
        Next

        ' Only the selected page gets its own layout, so the other pages are laid out when they
        ' are selected, because the page-change handler calls this method. The General page has no
        ' extra layout step.
        If (TabControl_MySyncFolder.SelectedPage Is TabPage_General) Then
        ElseIf (TabControl_MySyncFolder.SelectedPage Is TabPage_Status) Then
            ChangeControlSizeOfPage_Status()
        ElseIf (TabControl_MySyncFolder.SelectedPage Is TabPage_Sync) Then
            ChangeControlSizeOfPage_Sync()
        ElseIf (TabControl_MySyncFolder.SelectedPage Is TabPage_Backup) Then
            ChangeControlSizeOfPage_Backup()
        ElseIf (TabControl_MySyncFolder.SelectedPage Is TabPage_Collaboration) Then
            ChangeControlSizeOfPage_Collaboration()
        ElseIf (TabControl_MySyncFolder.SelectedPage Is TabPage_Team) Then
            ChangeControlSizeOfPage_TeamFolder()
        ElseIf (TabControl_MySyncFolder.SelectedPage Is TabPage_Business) Then
            ChangeControlSizeOfPage_BusinessFolder()

        End If
    End Sub

    ''' <summary>
    ''' The steps run in a fixed order: layout, focus, refresh limits, then loading the page's
    ''' settings. Each risky step sits in its own Try, so a failure in one is discarded and the
    ''' remaining steps still run.
    ''' </summary>
    Private Sub TabControl_MySyncFolder_SelectedPageChanged(sender As Object, e As LidorSystems.IntegralUI.ObjectEventArgs) Handles TabControl_MySyncFolder.SelectedPageChanged
        Dim page_backup As LidorSystems.IntegralUI.Containers.TabPage

        Try
            FormReSizeChangeItemSize()
        Catch ex As Exception

        End Try

        ' If reading SelectedPage throws, page_backup stays Nothing, no branch below matches, and
        ' nothing is focused or loaded.
        page_backup = Nothing

        Try
            page_backup = TabControl_MySyncFolder.SelectedPage
        Catch ex As Exception

        End Try

        ' The General, Sync, Collaboration, Team and Business pages switch both limits to their B
        ' values. Status and Backup each switch their own limit to the S value. The Status page
        ' loads no settings here.
        If (page_backup Is TabPage_General) Then
            Try
                LinkLabel_General_ShowHideAdvSet.Focus()
            Catch ex As Exception

            End Try
            TabPage_Reflash_OFF()

            Try
                LoadTabGeneral()
            Catch ex As Exception

            End Try
        ElseIf (page_backup Is TabPage_Status) Then
            Try
                ListView_LastSyncFile.Focus()
            Catch ex As Exception

            End Try
            TabPageServiceState_Reflash_ON()
        ElseIf (page_backup Is TabPage_Sync) Then
            Try
                LinkLabel_Sync_ShowHideAdvSet.Focus()
            Catch ex As Exception

            End Try
            TabPage_Reflash_OFF()

            Try
                LoadTabSync()
            Catch ex As Exception

            End Try
        ElseIf (page_backup Is TabPage_Backup) Then
            Try
                LinkLabel_Backup_ShowHideAdvSet.Focus()
            Catch ex As Exception

            End Try
            TabPageBackup_Reflash_ON()
            Try
                LoadTabBackup()
            Catch ex As Exception

            End Try
        ElseIf (page_backup Is TabPage_Collaboration) Then
            TabPage_Reflash_OFF()

            Try
                LoadTabCollaboration()
            Catch ex As Exception

            End Try
        ElseIf (page_backup Is TabPage_Team) Then

            TabPage_Reflash_OFF()
            Try
                LoadTabTeamFolder()
            Catch ex As Exception

            End Try
        ElseIf (page_backup Is TabPage_Business) Then

            TabPage_Reflash_OFF()
            Try
                LoadTabBusinessFolder()
            Catch ex As Exception

            End Try
        End If
    End Sub

    ''' <summary>
    ''' Sets both limits to their B values. The two _ON variants below each swap exactly one limit
    ''' to its S value.
    ''' </summary>
    Private Sub TabPage_Reflash_OFF()
        Try
            ShowBackupStateMax = ShowBackupStateMaxB
            ShowServiceStateMax = ShowServiceStateMaxB
        Catch ex As Exception

        End Try
    End Sub

    Private Sub TabPageBackup_Reflash_ON()
        Try
            ShowBackupStateMax = ShowBackupStateMaxS
            ShowServiceStateMax = ShowServiceStateMaxB
        Catch ex As Exception

        End Try
    End Sub

    Private Sub TabPageServiceState_Reflash_ON()
        Try
            ShowBackupStateMax = ShowBackupStateMaxB
            ShowServiceStateMax = ShowServiceStateMaxS
        Catch ex As Exception

        End Try
    End Sub

    Private Sub ChangeControlSizeOfPage_Status()
        Dim width As Integer

        ListView_LastSyncFile.Width = TabPage_Status.Width - 40

        ' Lets pending window messages run before the column is sized, and again after it.
        Application.DoEvents()

        Try
            If (ListView_LastSyncFile.Columns.Count > 0) Then
                ' The second column takes whatever width the other columns leave, 325 pixels less
                ' than the list. For example, a page 600 wide gives a list 560 wide and a column
                ' 235 wide.
                width = ListView_LastSyncFile.Width - 325
                ListView_LastSyncFile.Columns(1).Width = width
            End If
            Application.DoEvents()

        Catch ex As Exception

        End Try

        ' The list fills the page down to 50 pixels from its bottom, and the problem-files link
        ' sits 10 pixels below the list.
        ListView_LastSyncFile.Height = TabPage_Status.Height - ListView_LastSyncFile.Top - 50
        LinkLabel_ProblemFiles.Top = ListView_LastSyncFile.Top + ListView_LastSyncFile.Height + 10

        LinkLabel_ProblemFiles.Width = TabPage_Status.Width - 40

        Label_SyncStauts.Width = TabPage_Status.Width - 40
        Label_BackupStatus.Width = TabPage_Status.Width - 40
    End Sub

    ''' <summary>
    ''' Does nothing; the team page has no size-dependent layout.
    ''' </summary>
    Private Sub ChangeControlSizeOfPage_TeamFolder()

    End Sub

    Private Sub LoadTabTeamFolder()
        Dim path As String = ""

        Try
            path = PF.TeamFolder_TeamFolderPath

            ' An empty or whitespace-only path is replaced with the default path and written back
            ' to PF.TeamFolder_TeamFolderPath, so the label below and later reads see the default.
            If String.IsNullOrEmpty(path.Trim()) Then
                Dim sys_drive As String = ""
                sys_drive = PF.GetPrivateClientLocalTeamDefaultPath()
                PF.TeamFolder_TeamFolderPath = sys_drive
            End If
        Catch ex As Exception

        End Try

        Try
            Label_TeamFolder_Path.Text = PF.TeamFolder_TeamFolderPath
        Catch ex As Exception

        End Try

        Try
            ' This is the same text choice Button_Sel_TeamFolder_Click makes after a change. The
            ' enabled case shows a count of the selected folders instead of the generic
            ' description.
            If (PF.TeamFolder_TeamFolderEnabled) Then
                Button_Sel_TeamFolder.Text = PF.GetWording("selective_sync_setting_btn", True)
                ShowSelectiveTeamStatusText()
            Else
                Button_Sel_TeamFolder.Text = PF.GetWording("Activate", True)
                Label_Sel_TeamFolder.Text = PF.GetWording("selective_sync_description_teamfolder", True)
            End If

            ' The button is usable only when SAPI.IsConnected returns true.
            Button_Sel_TeamFolder.Enabled = SAPI.IsConnected()
        Catch ex As Exception

        End Try
    End Sub

    Private Sub Button_Change_TeamFolder_Click(sender As Object, e As EventArgs) Handles Button_Change_TeamFolder.Click
        ' The button is disabled while the dialog is open so it can't be clicked again. It is
        ' re-enabled afterwards even if something throws, because the exception is caught before
        ' that line.
        Button_Change_TeamFolder.Enabled = False
        Try
            If (ShowChangeTeamFolderForm()) Then
                LoadTabTeamFolder()
            End If
        Catch ex As Exception
        End Try
        Button_Change_TeamFolder.Enabled = True
    End Sub

    Private Sub Button_Sel_TeamFolder_Click(sender As Object, e As EventArgs) Handles Button_Sel_TeamFolder.Click
        Button_Sel_TeamFolder.Enabled = False

        Try
            ' The list is reloaded and replaced with an empty SortedList if none was loaded, so
            ' the dialog always receives a non-Nothing list.
            LoadSelectiveTeamFolderList()
            If (SelectiveTeamFolderList Is Nothing) Then
                SelectiveTeamFolderList = New SortedList()
            End If

            If (ShowSelectiveTeamFolderForm(SelectiveTeamFolderList)) Then
                ' The flag is set before SaveSelectiveChanges runs. Nothing is saved when the
                ' dialog returns False.
                SelectiveTeamChangeFlag = True
                SaveSelectiveChanges()

                If (PF.TeamFolder_TeamFolderEnabled) Then
                    Button_Sel_TeamFolder.Text = PF.GetWording("selective_sync_setting_btn", True)
                    ShowSelectiveTeamStatusText()
                Else
                    Button_Sel_TeamFolder.Text = PF.GetWording("Activate", True)
                    Label_Sel_TeamFolder.Text = PF.GetWording("selective_sync_description_teamfolder", True)
                End If
            End If
        Catch ex As Exception

        End Try
        Button_Sel_TeamFolder.Enabled = True
    End Sub

    Private Sub ShowSelectiveTeamStatusText()
        Dim index As Integer = 0
        Dim count As Integer = 0
        Dim desc As String = ""

        ' The list is reloaded on every call, so the count reflects the latest saved selections,
        ' not a copy held by the caller.
        Call LoadSelectiveTeamFolderList()
        If (Not SelectiveTeamFolderList Is Nothing) Then
            If (SelectiveTeamFolderList.Count > 0) Then
                For index = 0 To SelectiveTeamFolderList.Count - 1
                    ' Counts entries whose value converts to True. For example, three folders with
                    ' two marked True give a count of 2, which replaces %value% in the
                    ' finished-setting text.
                    If (CBool(SelectiveTeamFolderList.Item(SelectiveTeamFolderList.GetKey(index)))) Then
                        count += 1
                    End If
                Next
            End If
        End If

        ' A missing list, an empty list or one with no True entries all give a count of 0, which
        ' shows the generic preference description.
        If (count > 0) Then
            Try
                desc = PF.GetWording("teamfolder_selective_sync_setting_finish", True).Replace("%value%", CStr(count))
                Label_Sel_TeamFolder.Text = desc
            Catch ex As Exception

            End Try
        Else
            Try
                desc = PF.GetWording("selective_sync_preference_description", True)
                Label_Sel_TeamFolder.Text = desc
            Catch ex As Exception

            End Try
        End If
    End Sub

    ''' <summary>
    ''' Does nothing; the collaboration page has no size-dependent layout.
    ''' </summary>
    Private Sub ChangeControlSizeOfPage_Collaboration()

    End Sub


End Class
End Namespace
