' Shows the files recorded under the ProblemFiles registry key for the current UID, one row per
' file with its reason and a suggested approach, and lets the user restart syncing. Load sets the
' localised captions, keeps the restart button disabled and starts a 100 ms timer. The first tick
' stops that timer, reads the Sync, SyncS and Backup subkeys in that order, fills the list, shows
' a count of entries whose code it does not recognise, and only then enables the button. The
' restart handler empties the Sync subkey, clears DisableSync, asks for a backup database reload,
' runs the backup service and closes the form with OK.
Imports LidorSystems.IntegralUI
Imports Microsoft.Win32
Namespace EvbeRen
Public Class LogForm
    ''' <summary>Set by the settings windows from the package; nothing reads it.</summary>
    Public Shared PackageIsGoldPlus As Boolean
    ''' <summary>
    ''' Used throughout for wording lookups, registry access and path helpers; it must be assigned
    ''' before the form loads, because Load calls it at once.
    ''' </summary>
    Public PF As weldeBex.PublicFunction
    ''' <summary>
    ''' Created in Load and fires only once, because the tick handler stops it before doing any
    ''' work.
    ''' </summary>
    Private WithEvents t1 As Timer
    Private Sub LogForm_Load(sender As Object, e As EventArgs) Handles Me.Load
        Me.Text = PF.GetWording("file_tracking_details", True)
        ListView1.Items.Clear()
        ListView1.Columns(0).Text = PF.GetWording("MySync_LastSyncFile_Col2", True)
        ListView1.Columns(1).Text = PF.GetWording("mysync_unseccess_col2", True)
        ListView1.Columns(2).Text = PF.GetWording("PropTab_Location", True)
        ListView1.Columns(3).Text = PF.GetWording("mysync_unseccess_col4", True)
        ListView1.Columns(4).Text = PF.GetWording("form_column_recom_approach", True)
        Label_W.Text = PF.GetWording("form_restart_sync_remind", True)
        Me.Button_SyncNow.Text = PF.GetWording("Btn_restart_sync", True)
        If System.IO.File.Exists(PF.PicResxPath + "App_Title.ico") = True Then
            Me.Icon = PF.FileToIconResx(PF.PicResxPath + "App_Title.ico")
        End If
        PF.ChangeFormControlsToSystemDefaultFont(Me)
        ChangeFormControlFontToSystemFortRateOrg(Me)
        ' The button stays off until the tick has finished filling the list, so a restart cannot
        ' start while rows are still being added.
        Button_SyncNow.Enabled = False
        ' Delaying the registry scan to a timer lets the form appear before the possibly long fill
        ' runs.
        t1 = New Timer
        t1.Interval = 100
        t1.Enabled = True
        t1.Start()
    End Sub

    Private Sub Button_SyncNow_Click(sender As Object, e As EventArgs) Handles Button_SyncNow.Click
        PF.debugLog(weldeBex.PublicFunction.debugType.message, "Button_SyncNow_Click !")
        Dim Key As RegistryKey = Nothing
        Try
            ' The key is opened writable because a subkey is deleted and created under it.
            Key = PF.OpenCurrentUserReg("SOFTWARE\OBSAZA\OmniStore\YoStore\" & PF.GetUID & "\ProblemFiles", True)
            ' With False, a missing subkey raises no error. Registry names ignore case, so this is
            ' the same Sync subkey the tick reads first. SyncS and Backup are left untouched.
            Key.DeleteSubKey("sync", False)
            Key.CreateSubKey("sync")
        Catch ex As Exception

        Finally
            If Not Key Is Nothing Then Key.Close()
        End Try
        PF.DisableSync = False
        PF.SetBackup_DBNeedReload(True)
        PF.RunBackupService(True)
        Me.DialogResult = DialogResult.OK
        Me.Close()
    End Sub


    Private Sub t1_Tick(sender As Object, e As EventArgs) Handles t1.Tick
        ' Stopping first keeps the scan to a single run, even when DoEvents below handles pending
        ' messages.
        t1.Stop()
        Dim Key As RegistryKey = Nothing
        ' Counts every value visited across all three subkeys, including skipped ones, and is
        ' never reset between subkeys.
        Dim Findex As Integer = 0
        Label_Error.Visible = False
        ' Counts listed files whose code matches none of the branches below; the total is shown in
        ' Label_Error after the scan.
        Dim uploding_count As Integer = 0
        ' Shared by all three subkeys, so a path already taken from Sync is not listed again from
        ' SyncS or Backup.
        Dim li_FilePath As New ArrayList

        ' Pass 1 reads Sync, pass 2 reads SyncS and pass 3 reads Backup; the same Key variable is
        ' reused and closed at the end of each pass.
        For r As Int32 = 1 To 3
            If r = 1 Then
                Key = PF.OpenCurrentUserReg("SOFTWARE\OBSAZA\OmniStore\YoStore\" & PF.GetUID & "\ProblemFiles\Sync", False)
            ElseIf r = 2 Then
                Key = PF.OpenCurrentUserReg("SOFTWARE\OBSAZA\OmniStore\YoStore\" & PF.GetUID & "\ProblemFiles\SyncS", False)
            ElseIf r = 3 Then
                Key = PF.OpenCurrentUserReg("SOFTWARE\OBSAZA\OmniStore\YoStore\" & PF.GetUID & "\ProblemFiles\Backup", False)
            End If
            If Not Key Is Nothing Then
                If Key.ValueCount > 0 Then
                    Dim ValueKey As String() = Key.GetValueNames()
                    If Not ValueKey Is Nothing Then
                        For Each Item As String In ValueKey
                            Findex += 1
                            Try
                                Dim NewItem As New ListViewItem
                                Dim value As String = ""
                                Try
                                    ' Each value holds fields split by Chr(2): field 0 is the file
                                    ' path, field 1 is the text of the first column, and field 2
                                    ' is a "code:number" pair. For example, "C:\d\a.txt", Chr(2),
                                    ' "x", Chr(2), "-221:5242880" gives path C:\d\a.txt, code -221
                                    ' and number 5242880.
                                    value = CType(Key.GetValue(Item), String).Split(Chr(2)).GetValue(0)
                                Catch ex As Exception

                                End Try
                                ' If the split above failed, value stays "". Only the first such
                                ' entry gets past this check, and later failed entries are
                                ' skipped.
                                If li_FilePath.Contains(value) = False Then
                                    li_FilePath.Add(value)
                                    Dim solution As String = ""
                                    Try
                                        solution = CType(Key.GetValue(Item), String).Split(Chr(2)).GetValue(2)
                                        solution = solution.Trim
                                    Catch ex As Exception

                                    End Try
                                    ' This throws when the value has fewer than two fields. The
                                    ' outer Catch then drops the row, but the path has already
                                    ' been recorded above.
                                    NewItem.Text = CType(Key.GetValue(Item), String).Split(Chr(2)).GetValue(1)

                                    NewItem.SubItems.Add(PF.GetNameFromPath(value))
                                    ' A path with no parent folder is shown whole in the location
                                    ' column.
                                    If PF.GetParentPathFromPath(value) = "" Then
                                        NewItem.SubItems.Add(value)
                                    Else
                                        NewItem.SubItems.Add(PF.GetParentPathFromPath(value))
                                    End If
                                    Dim is_exist As Boolean = False

                                    ' is_exist is true when a row already shows the same name and
                                    ' location; only the "221" branch acts on it.
                                    For Each Item2 As ListViewItem In ListView1.Items
                                        If Item2.SubItems(1).Text = NewItem.SubItems(1).Text Then
                                            If Item2.SubItems(2).Text = NewItem.SubItems(2).Text Then
                                                is_exist = True
                                            End If
                                        End If
                                    Next
                                    ' An empty solution splits to a single "", which matches no
                                    ' branch below and so is counted in uploding_count.
                                    Dim temp() As String = solution.Split(":")
                                    Dim szie As Integer = 0
                                    Try
                                        ' When there is no number after the colon, indexing
                                        ' temp(1) throws and szie stays 0.
                                        If IsNumeric(temp(1)) Then
                                            ' The number is divided by 1024 twice, so 5242880
                                            ' gives 5. The Double result is rounded when stored,
                                            ' so 1572864 (1.5) becomes 2.
                                            szie = (CInt(temp(1)) / 1024) / 1024
                                        End If
                                    Catch ex As Exception

                                    End Try
                                    If temp(0) = "-20" Then
                                        NewItem.SubItems.Add(PF.GetWording("File_log_reason1", True))
                                        NewItem.SubItems.Add(PF.GetWording("File_log_solution1", True))
                                        ListView1.Items.Add(NewItem)
                                    ElseIf temp(0) = "-10" Or temp(0) = "-12" Then
                                        NewItem.SubItems.Add(PF.GetWording("File_log_reason4", True))
                                        NewItem.SubItems.Add(PF.GetWording("File_log_solution4", True))
                                        ListView1.Items.Add(NewItem)
                                    ElseIf temp(0) = "-11" Then
                                        NewItem.SubItems.Add(PF.GetWording("Insufficient_system _space", True))
                                        NewItem.SubItems.Add(PF.GetWording("check_system_space", True))
                                        ListView1.Items.Add(NewItem)
                                    ElseIf temp(0) = "-30" Then

                                        NewItem.SubItems.Add(PF.GetWording("File_log_reason2", True))
                                        NewItem.SubItems.Add(PF.GetWording("File_log_solution2", True))
                                        ListView1.Items.Add(NewItem)
                                    ElseIf temp(0) = "-33" Then
                                        NewItem.SubItems.Add(PF.GetWording("FileSystem_FirendFolderReadOnly", True))
                                        NewItem.SubItems.Add(PF.GetWording("Check_file_is_not_in_use", True))
                                        ListView1.Items.Add(NewItem)
                                    ElseIf temp(0) = "-221" Then
                                        NewItem.SubItems.Add(PF.GetWording("dialog_upload_limitation_msg_size", True).Replace("%value%", szie))
                                        NewItem.SubItems.Add(PF.GetWording("", True))
                                        ListView1.Items.Add(NewItem)
                                    ElseIf temp(0) = "-100" Then
                                        NewItem.SubItems.Add(PF.GetWording("dialog_upload_limitation_msg_filetype", True))
                                        NewItem.SubItems.Add(PF.GetWording("", True))
                                        ListView1.Items.Add(NewItem)
                                    ElseIf temp(0) = "221" Then
                                        NewItem.SubItems.Add(PF.GetWording("File_log_reason6", True))
                                        NewItem.SubItems.Add(PF.GetWording("Normal_CurrentPackage2", True))
                                        ' Rows with this code are added only if no row with the
                                        ' same name and location is already listed.
                                        If is_exist Then
                                        Else
                                            ListView1.Items.Add(NewItem)
                                        End If
                                    ElseIf temp(0) = "-400" Then
                                        NewItem.SubItems.Add(PF.GetWording("filetypes_limited_alert", True))
                                        NewItem.SubItems.Add(PF.GetWording("", True))
                                        ListView1.Items.Add(NewItem)


                                    ElseIf temp(0) = "242" Then
                                        Dim path As String = PF.CheckPathRuleType(value).RulePath
                                        Dim quota As String = ""
                                        Dim host_name As String = ""
                                        Try
                                            ' The ACL list is searched only when its state is "0".
                                            ' An entry matches when its name or alias equals the
                                            ' file name, ignoring case under the current UI
                                            ' culture, and when several match, the last one wins.
                                            If projectspace_ListACLs_Return.state = "0" Then
                                                For Each i As weldeBex.ServerAPI.AclReturn In projectspace_ListACLs_Return.AclLists
                                                    If i.EntryNameOrAlias.ToLower(System.Globalization.CultureInfo.CurrentUICulture) = PF.GetNameFromPath(value).ToLower(System.Globalization.CultureInfo.CurrentUICulture) Then
                                                        ' Quota is divided by 1024 three times and kept as
                                                        ' text, so 5368709120 becomes "5".
                                                        quota = i.Quota / 1024 / 1024 / 1024
                                                        host_name = i.UserID
                                                    End If
                                                Next
                                            End If
                                        Catch ex As Exception

                                        End Try
                                        NewItem.SubItems.Add(PF.GetWording("ProjectSpace_NotEnough", True).Replace("%value%", quota))
                                        NewItem.SubItems.Add(PF.GetWording("ProjectSpace_NotEnough_ConactAdmin", True).Replace("%value%", host_name))
                                        ListView1.Items.Add(NewItem)
                                    ElseIf temp(0) = "-550D" Then
                                        NewItem.SubItems.Add(PF.GetWording("virus_file_prohibit_download", True))
                                        NewItem.SubItems.Add(PF.GetWording("contact_admin", True))
                                        ListView1.Items.Add(NewItem)
                                    ElseIf temp(0) = "-550U" Then
                                        NewItem.SubItems.Add(PF.GetWording("virus_file_prohibit_upload", True))
                                        NewItem.SubItems.Add(PF.GetWording("contact_admin", True))
                                        ListView1.Items.Add(NewItem)
                                    ElseIf temp(0) = "-551D" Then
                                        NewItem.SubItems.Add(PF.GetWording("risk_file_prohibit_download", True))
                                        NewItem.SubItems.Add(PF.GetWording("contact_admin", True))
                                        ListView1.Items.Add(NewItem)
                                    ElseIf temp(0) = "-551U" Then
                                        NewItem.SubItems.Add(PF.GetWording("risk_file_prohibit_upload", True))
                                        NewItem.SubItems.Add(PF.GetWording("contact_admin", True))
                                        ListView1.Items.Add(NewItem)
                                    ElseIf temp(0) = "-552U" Or temp(0) = "-553U" Then
                                        NewItem.SubItems.Add(PF.GetWording("scan_error_upload", True))
                                        NewItem.SubItems.Add(PF.GetWording("contact_admin", True))
                                        ListView1.Items.Add(NewItem)
                                    ElseIf temp(0) = "-600" Then
                                        NewItem.SubItems.Add(PF.GetWording("function_delete_files_message", True))
                                        NewItem.SubItems.Add(PF.GetWording("advice_ransomware", True))
                                        ListView1.Items.Add(NewItem)
                                    ElseIf temp(0) = "-601" Then
                                        NewItem.SubItems.Add(PF.GetWording("Sync_status_file_extension_error", True))
                                        NewItem.SubItems.Add(PF.GetWording("advice_ransomware", True))
                                        ListView1.Items.Add(NewItem)
                                    Else
                                        uploding_count += 1
                                    End If
                                End If
                            Catch ex As Exception
                            End Try
                            ' Once more than 15 values have been read, pending UI messages are
                            ' handled after each one so the window stays responsive.
                            If Findex > 15 Then Application.DoEvents()
                        Next
                    End If
                End If
            End If
            If Not Key Is Nothing Then Key.Close()
        Next
        ' The label stays hidden when every listed file had a recognised code.
        If uploding_count > 0 Then
            Label_Error.Text = PF.GetWording("File_log_general_sync", True).Replace("%value%", uploding_count)
            Label_Error.Visible = True
        End If
        Button_SyncNow.Enabled = True
    End Sub


    Private Sub ListView1_Click(sender As Object, e As EventArgs) Handles ListView1.Click
        Try
            ' Shows the location column of the first selected row. A click with nothing selected
            ' throws, and the error is ignored.
            MsgBox(ListView1.Items(ListView1.SelectedIndices(0)).SubItems(2).Text)

        Catch ex As Exception

        End Try
    End Sub
End Class
End Namespace
