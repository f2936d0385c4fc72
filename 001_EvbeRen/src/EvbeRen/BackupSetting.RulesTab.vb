' Runs the rules tab of the backup settings form, where each list row holds one folder or file
' path to back up. LoadTabRule fills the list from the sorted list that
' PF.Backup_GetRuleListFromRuletable returns. The two add buttons insert rows after checking the
' new path against the rows already there, and the delete cell removes rows. Selection events show
' the detail and delete icons only on the selected row and send clicks on them by the sub-item
' Tag. fn_ApplyBackupRule later writes the list back, and every row is laid out as column 0 detail
' button, 1 path, 2 processed size, 3 total size, 4 delete button.
Imports System.IO
Imports System.Diagnostics

Namespace EvbeRen
Partial Public Class BackupSetting
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Runs when a row becomes selected and puts the detail icon in column 0 and the delete icon in
    ''' column 4 of that row. BeforeSelect removes these images from the previous row, so only the
    ''' current row shows them.
    ''' </summary>
    Private Sub ListView_Rules_AfterSelect(ByVal sender As Object, ByVal e As LidorSystems.IntegralUI.ObjectEventArgs) Handles ListView_Rules.AfterSelect
        Try
            Dim item As LidorSystems.IntegralUI.Lists.ListViewItem = ListView_Rules.SelectedItem

            If item Is Nothing = True Then
                Exit Sub
            End If

            Dim subItem As LidorSystems.IntegralUI.Lists.ListViewSubItem = item.SubItems(0)

            subItem.Image = My.Resources.detail
            ' AfterSubItemSelect compares against these Tag strings to decide whether a click
            ' opens the path or deletes the row.
            subItem.Tag = "detail"

            subItem = item.SubItems(4)

            subItem.Image = My.Resources.delete
            subItem.Tag = "delete"

            ' CheckRuleIsBackup is called again here, as it is for every row that LoadTabRule and
            ' the add buttons create.
            CheckRuleIsBackup(item)
            ListView_Rules.UpdateCurrentView()
        Catch ex As Exception

        End Try
    End Sub

    ''' <summary>
    ''' Handles a click on a cell of the selected row and chooses the action by the cell's Tag.
    ''' "delete" removes the row after confirmation, and "detail" opens the row's path in the shell.
    ''' Any other cell does nothing except clear the sub-item selection at the end.
    ''' </summary>
    Private Sub ListView_Rules_AfterSubItemSelect(ByVal sender As Object, ByVal e As LidorSystems.IntegralUI.ObjectEventArgs) Handles ListView_Rules.AfterSubItemSelect
        Try
            If DirectCast(e.Object, LidorSystems.IntegralUI.Lists.ListViewSubItem).Tag = "delete" Then
                ' The %value% placeholder in the wording is replaced with the column 1 path text.
                ' Any answer other than Yes leaves the row in place.
                If MsgBox(PF.GetWording("Msg_DeleteItem", True).Replace("%value%", DirectCast(ListView_Rules.SelectedItem.SubItems(1), LidorSystems.IntegralUI.Lists.ListBaseSubItem).Text), MsgBoxStyle.YesNo, PF.GetWording("Msg_CancelBackup", True)) <> MsgBoxResult.Yes Then
                    Exit Try
                End If

                ListView_Rules.SelectedItem.Remove()
                ListView_Rules.UpdateCurrentView()

                ' Deleting a row counts as an edit, so the OK button state is updated just as it
                ' is after adding.
                ChangeButtonOKToEnabled()
            ElseIf DirectCast(e.Object, LidorSystems.IntegralUI.Lists.ListViewSubItem).Tag = "detail" Then
                Dim targetRoot As String = ""

                ' The explorer path is built from the system folder. For example,
                ' C:\Windows\System32 becomes C:\WINDOWS\SYSTEM32 after ToUpper, and then
                ' C:\WINDOWS\explorer.exe after the replace.
                targetRoot = System.Environment.GetFolderPath(Environment.SpecialFolder.System)
                targetRoot = targetRoot.ToUpper().Replace("SYSTEM32", "explorer.exe")

                Dim targetDir As System.Diagnostics.ProcessStartInfo = New System.Diagnostics.ProcessStartInfo(targetRoot)

                ' The column 1 text is appended after a space as the argument, so explorer is
                ' asked to open that folder or file path.
                targetDir.Arguments = " " & DirectCast(ListView_Rules.SelectedItem.SubItems(1), LidorSystems.IntegralUI.Lists.ListBaseSubItem).Text

                ' A failure to start the process is ignored, so the form stays usable.
                Try
                    targetDir.UseShellExecute = True
                    targetDir.Verb = "open"

                    System.Diagnostics.Process.Start(targetDir)
                Catch ex As Exception

                End Try

                targetDir = Nothing
            End If

        Catch ex As Exception

        End Try

        ' Runs after either action, so no cell of the list is left selected.
        ListView_Rules.SelectedSubItem = Nothing
    End Sub

    ''' <summary>
    ''' Runs before the selection moves to another row. It clears the icons on the row that is still
    ''' selected, which AfterSelect then sets on the new row. The Tag values stay on the old row.
    ''' </summary>
    Private Sub ListView_Rules_BeforeSelect(ByVal sender As Object, ByVal e As LidorSystems.IntegralUI.ObjectCancelEventArgs) Handles ListView_Rules.BeforeSelect
        Try
            Dim item As LidorSystems.IntegralUI.Lists.ListViewItem = ListView_Rules.SelectedItem

            If item Is Nothing = True Then
                Exit Sub
            End If

            If item Is Nothing = False Then
                Dim subItem As LidorSystems.IntegralUI.Lists.ListViewSubItem = item.SubItems(0)

                subItem.Image = Nothing

                subItem = item.SubItems(4)

                subItem.Image = Nothing
            End If
        Catch ex As Exception

        End Try
    End Sub

    ''' <summary>
    ''' Adds a folder rule from the folder dialog. The path passes a local-disk warning the user can
    ''' override, a rule-type check that rejects it, an existence check, and a root-path check. It
    ''' is then compared with every existing row, so no folder is stored under another folder rule
    ''' and rows already under the new folder are merged into it.
    ''' </summary>
    Private Sub Button_AddFolder_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles Button_AddFolder.Click
        Dim NewFolder As String = ""

        FolderBrowserDialog1.Description = Button_AddFolder.Text
        If FolderBrowserDialog1.ShowDialog() = Windows.Forms.DialogResult.OK Then
            NewFolder = FolderBrowserDialog1.SelectedPath

            ' A path that fails the local-disk check only produces a warning. Pressing OK
            ' continues with the add, and Cancel stops it.
            If PF.Backup_IsLocalDiskPath(NewFolder) = False Then
                If MsgBox(PF.GetWording("Msg_ItemCannotSuccess_Backup", True), MsgBoxStyle.OkCancel, AP_Name) = MsgBoxResult.Cancel Then
                    Exit Sub
                End If
            End If

            ' When isNotInRule reports False, the path is refused outright with a message and no
            ' OK/Cancel choice.
            If PF.CheckPathRuleType(NewFolder).isNotInRule() = False Then
                MsgBox(PF.GetWording("Msg_SyncItemCanNotBackup", True), MsgBoxStyle.OkOnly, AP_Name)
                Exit Sub
            End If

            If System.IO.Directory.Exists(NewFolder) = False Then
                Exit Sub
            End If

            ' Paths of three characters or fewer, such as a drive root like C:\, are silently
            ' rejected.
            If NewFolder.Length <= 3 Then
                Exit Sub
            End If

            Dim sNewFolder As String = NewFolder.ToLower(System.Globalization.CultureInfo.CurrentCulture).Trim()

            ' A trailing backslash is added so prefix tests match whole folder names. For example,
            ' c:\data\ does not match c:\database\.
            If sNewFolder.EndsWith("\") = False Then
                sNewFolder = sNewFolder & "\"
            End If

            Dim bCanAddRule As Boolean = True
            Dim alItemToDel As ArrayList = New ArrayList()

            ' Existing rows are lower-cased with the current culture and compared as strings. A
            ' row whose text no longer names an existing folder or file, such as one shown with
            ' the missing-path prefix, takes no part in the comparison.
            For Each it As LidorSystems.IntegralUI.Lists.ListViewItem In ListView_Rules.Items
                Dim sBackupFromFolder As String = DirectCast(it.SubItems(1), LidorSystems.IntegralUI.Lists.ListBaseSubItem).Text.ToLower(System.Globalization.CultureInfo.CurrentCulture).Trim()

                If System.IO.Directory.Exists(sBackupFromFolder) = True Then
                    If sBackupFromFolder.EndsWith("\") = False Then
                        sBackupFromFolder = sBackupFromFolder & "\"
                    End If

                    ' The new folder lies inside an existing folder rule. For example, new
                    ' c:\data\sub\ under existing c:\data\ means the new rule is not added.
                    If sNewFolder.Length > sBackupFromFolder.Length AndAlso sNewFolder.IndexOf(sBackupFromFolder) = 0 Then
                        bCanAddRule = False
                    End If

                    ' An existing folder lies inside the new one. For example, c:\data\sub\deep\
                    ' under new c:\data\sub\ means that row is removed and covered by the new
                    ' rule.
                    If sBackupFromFolder.Length > sNewFolder.Length AndAlso sBackupFromFolder.IndexOf(sNewFolder) = 0 Then
                        alItemToDel.Add(it)
                    End If

                    If sBackupFromFolder = sNewFolder Then
                        bCanAddRule = False
                    End If
                ElseIf System.IO.File.Exists(sBackupFromFolder) = True Then
                    ' An existing file rule under the new folder, such as c:\data\sub\a.txt, is
                    ' also removed and covered by the new rule.
                    If sBackupFromFolder.IndexOf(sNewFolder) = 0 Then
                        alItemToDel.Add(it)
                    End If
                End If
            Next

            ' Removal is deferred until after the loop, so the Items collection is not changed
            ' while it is being enumerated.
            If alItemToDel.Count > 0 Then
                For i As Integer = 0 To alItemToDel.Count - 1
                    DirectCast(alItemToDel(i), LidorSystems.IntegralUI.Lists.ListViewItem).Remove()
                Next
            End If

            alItemToDel.Clear()
            alItemToDel = Nothing

            ' The row is added to the list first and then gets five sub-items in column order.
            ' Column 1 keeps the path as chosen, not lower-cased.
            If bCanAddRule = True Then
                Dim lvyNewItem As New LidorSystems.IntegralUI.Lists.ListViewItem
                ListView_Rules.Items.Add(lvyNewItem)

                Dim lvsNewSubItem As New LidorSystems.IntegralUI.Lists.ListViewSubItem

                ' The 18x18 buttons host the detail and delete icons that the selection handlers
                ' set.
                Dim btn As New Windows.Forms.Button
                btn.Size = New System.Drawing.Size(18, 18)
                lvsNewSubItem.Control = btn
                lvyNewItem.SubItems.Add(lvsNewSubItem)

                lvsNewSubItem = New LidorSystems.IntegralUI.Lists.ListViewSubItem()
                lvsNewSubItem.Text = NewFolder
                lvyNewItem.SubItems.Add(lvsNewSubItem)

                lvsNewSubItem = New LidorSystems.IntegralUI.Lists.ListViewSubItem()
                ' Both size columns are formatted by PF.SizeStrFromLength, with "0 Byte" passed as
                ' the second argument.
                lvsNewSubItem.Text = PF.SizeStrFromLength(PF.BackupState_RuleProcessedSize(NewFolder), "0 Byte")
                lvyNewItem.SubItems.Add(lvsNewSubItem)

                lvsNewSubItem = New LidorSystems.IntegralUI.Lists.ListViewSubItem()
                lvsNewSubItem.Text = PF.SizeStrFromLength(PF.BackupState_RuleTotalSize(NewFolder), "0 Byte")
                lvyNewItem.SubItems.Add(lvsNewSubItem)


                lvsNewSubItem = New LidorSystems.IntegralUI.Lists.ListViewSubItem()
                Dim btn2 As New Windows.Forms.Button
                btn2.Size = New System.Drawing.Size(18, 18)
                lvsNewSubItem.Control = btn2
                lvyNewItem.SubItems.Add(lvsNewSubItem)

                CheckRuleIsBackup(lvyNewItem)
                ListView_Rules.UpdateCurrentView()

                ChangeButtonOKToEnabled()
            End If

        End If
    End Sub

    ''' <summary>
    ''' Adds a single-file rule from the file dialog, using the same order of checks as the folder
    ''' button. A file inside an existing folder rule, or equal to an existing file rule, is not
    ''' added.
    ''' </summary>
    Private Sub Button_AddFile_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles Button_AddFile.Click
        Dim NewFile As String = ""

        OpenFileDialog1.Multiselect = False
        OpenFileDialog1.Title = Button_AddFile.Text
        OpenFileDialog1.FileName = ""
        If OpenFileDialog1.ShowDialog() = Windows.Forms.DialogResult.OK Then
            NewFile = OpenFileDialog1.FileName

            If PF.Backup_IsLocalDiskPath(NewFile) = False Then
                If MsgBox(PF.GetWording("Msg_ItemCannotSuccess_Backup", True), MsgBoxStyle.OkCancel, AP_Name) = MsgBoxResult.Cancel Then
                    Exit Sub
                End If
            End If

            If PF.CheckPathRuleType(NewFile).isNotInRule() = False Then
                MsgBox(PF.GetWording("Msg_SyncItemCanNotBackup", True), MsgBoxStyle.OkOnly, AP_Name)
                Exit Sub
            End If

            If System.IO.File.Exists(NewFile) = False Then
                Exit Sub
            End If

            If NewFile.Length <= 3 Then
                Exit Sub
            End If

            ' No trailing backslash is added here, because the path names a file.
            Dim sNewFile As String = NewFile.ToLower(System.Globalization.CultureInfo.CurrentCulture).Trim()


            Dim bCanAddRule As Boolean = True
            Dim alItemToDel As ArrayList = New ArrayList()

            For Each it As LidorSystems.IntegralUI.Lists.ListViewItem In ListView_Rules.Items
                Dim sBackupFromFolder As String = DirectCast(it.SubItems(1), LidorSystems.IntegralUI.Lists.ListBaseSubItem).Text.ToLower(System.Globalization.CultureInfo.CurrentCulture).Trim()

                If System.IO.Directory.Exists(sBackupFromFolder) = True Then
                    If sBackupFromFolder.EndsWith("\") = False Then
                        sBackupFromFolder = sBackupFromFolder & "\"
                    End If

                    If sNewFile.Length > sBackupFromFolder.Length AndAlso sNewFile.IndexOf(sBackupFromFolder) = 0 Then
                        bCanAddRule = False
                    End If

                    If sBackupFromFolder.Length > sNewFile.Length Then
                        ' A folder row is removed only when it lies below the new path followed by
                        ' a backslash. This test treats the new path as if it were a folder.
                        If sBackupFromFolder.IndexOf(sNewFile & "\") = 0 Then
                            alItemToDel.Add(it)
                        End If
                    End If
                ElseIf System.IO.File.Exists(sBackupFromFolder) = True Then
                    ' Existing file rules are compared by exact lower-cased text, so adding the
                    ' same file twice is refused.
                    If sBackupFromFolder = sNewFile Then
                        bCanAddRule = False
                    End If
                End If
            Next

            If alItemToDel.Count > 0 Then
                For i As Integer = 0 To alItemToDel.Count - 1
                    DirectCast(alItemToDel(i), LidorSystems.IntegralUI.Lists.ListViewItem).Remove()
                Next
            End If

            alItemToDel.Clear()
            alItemToDel = Nothing


            If bCanAddRule = True Then
                Dim lvyNewItem As New LidorSystems.IntegralUI.Lists.ListViewItem
                ListView_Rules.Items.Add(lvyNewItem)

                Dim lvsNewSubItem As New LidorSystems.IntegralUI.Lists.ListViewSubItem
                Dim btn As New Windows.Forms.Button
                btn.Size = New System.Drawing.Size(18, 18)
                lvsNewSubItem.Control = btn
                lvyNewItem.SubItems.Add(lvsNewSubItem)

                lvsNewSubItem = New LidorSystems.IntegralUI.Lists.ListViewSubItem()
                lvsNewSubItem.Text = NewFile
                lvyNewItem.SubItems.Add(lvsNewSubItem)

                lvsNewSubItem = New LidorSystems.IntegralUI.Lists.ListViewSubItem()
                lvsNewSubItem.Text = PF.SizeStrFromLength(PF.BackupState_RuleProcessedSize(NewFile), "0 Byte")
                lvyNewItem.SubItems.Add(lvsNewSubItem)

                lvsNewSubItem = New LidorSystems.IntegralUI.Lists.ListViewSubItem()
                lvsNewSubItem.Text = PF.SizeStrFromLength(PF.BackupState_RuleTotalSize(NewFile), "0 Byte")
                lvyNewItem.SubItems.Add(lvsNewSubItem)

                lvsNewSubItem = New LidorSystems.IntegralUI.Lists.ListViewSubItem()
                Dim btn2 As New Windows.Forms.Button
                btn2.Size = New System.Drawing.Size(18, 18)
                lvsNewSubItem.Control = btn2
                lvyNewItem.SubItems.Add(lvsNewSubItem)

                CheckRuleIsBackup(lvyNewItem)
                ListView_Rules.UpdateCurrentView()

                ChangeButtonOKToEnabled()
            End If

        End If
    End Sub

    ''' <summary>
    ''' Writes the list back as the stored rules. First, PF.Backup_DelRule is called for every
    ''' non-empty stored path. Next, each list row is passed to PF.Backup_AddRule, and the stored
    ''' entries that row covers are blanked. Finally, each stored path left non-empty, because no
    ''' row covers it any more, goes to PF.Backup_ClearAllSubOIconAWO. Returns True when any delete
    ''' was issued or any add reported True.
    ''' </summary>
    Private Function fn_ApplyBackupRule() As Boolean
        Dim bApplySucess As Boolean

        Try
            Dim sl As SortedList = PF.Backup_GetRuleListFromRuletable()

            Try
                If sl.Count > 0 Then
                    For i As Integer = 0 To sl.Count - 1
                        If sl.GetByIndex(i).ToString().Trim() <> "" Then
                            Dim sPath As String = sl.GetByIndex(i).ToString().Trim()

                            PF.Backup_DelRule(sPath)

                            ' The flag is set as soon as a delete is issued for a non-empty path,
                            ' whatever Backup_DelRule does.
                            bApplySucess = True
                        End If
                    Next
                End If
            Catch ex As Exception

            End Try

            Dim bNeedScanAll As Boolean = False

            Dim iIndex As Integer = 0

            For Each lvyItem As LidorSystems.IntegralUI.Lists.ListViewItem In ListView_Rules.Items


                Dim sBackupFromFolder As String = DirectCast(lvyItem.SubItems(1), LidorSystems.IntegralUI.Lists.ListBaseSubItem).Text.Trim()
                ' Rows built by LoadTabRule hold the raw stored path in ToolTip. That path is used
                ' instead of the column text, which may carry the "does not exist" prefix. Rows
                ' added by the buttons have no ToolTip and use their column text.
                If lvyItem.ToolTip <> "" Then
                    sBackupFromFolder = lvyItem.ToolTip.Trim()
                End If

                Try
                    If PF.Backup_AddRule(sBackupFromFolder) Then
                        bApplySucess = True
                    End If
                Catch ex As Exception

                End Try

                Try
                    For iNum As Integer = 0 To sl.Count - 1
                        Try
                            Dim sFromSl As String = sl.GetByIndex(iNum).ToString().Trim()

                            ' Both sides are lower-cased with the invariant culture and have
                            ' trailing backslashes trimmed before comparing, so D:\Docs\ and
                            ' d:\docs match.
                            Dim sFromSlLower As String = sFromSl.ToLower(System.Globalization.CultureInfo.InvariantCulture).TrimEnd("\"c)
                            Dim sEntryLower As String = sBackupFromFolder.ToLower(System.Globalization.CultureInfo.InvariantCulture).TrimEnd("\"c)

                            ' An entry is blanked when it equals the row's path or lies below it.
                            ' For example, stored d:\docs\old is blanked by row D:\Docs, because
                            ' "d:\docs\old" starts with "d:\docs\".
                            If sFromSlLower = sEntryLower OrElse sFromSlLower.IndexOf(sEntryLower & "\") = 0 Then
                                sl.SetByIndex(iNum, "")
                            End If

                        Catch ex As Exception
                        End Try
                    Next
                Catch ex As Exception
                End Try
            Next


            ' Only stored paths that no current row equals or contains reach this call.
            For i As Integer = 0 To sl.Count - 1
                Try
                    Dim sPath As String = sl.GetByIndex(i).ToString().Trim()
                    If sPath <> "" Then
                        PF.Backup_ClearAllSubOIconAWO(sPath, True)
                    End If
                Catch ex As Exception

                End Try
            Next

        Catch ex As Exception
            ' Errors in the per-row steps are caught locally. Anything else, such as a failure in
            ' this final loop, is logged as a warning, and the flag reached so far is returned.
            PF.debugLog("Panel", "fn_ApplyBackupRule err:" & ex.Message, weldeBex.PublicFunction.LogLevel.WARN)
        End Try

        Return bApplySucess
    End Function

    ''' <summary>
    ''' Rebuilds the list from the stored rule table. Empty entries are skipped, and each row gets
    ''' the same five sub-items the add buttons create. If the list is Nothing or empty, the view is
    ''' left cleared.
    ''' </summary>
    Private Sub LoadTabRule()
        ListView_Rules.Items.Clear()

        Dim sl As SortedList = PF.Backup_GetRuleListFromRuletable()

        Try
            If sl Is Nothing = False Then
                If sl.Count > 0 Then
                    For i As Integer = 0 To sl.Count - 1

                        ' Blank entries are skipped, such as those left by fn_ApplyBackupRule when
                        ' it blanks covered paths.
                        If sl.GetByIndex(i).ToString().Trim() = "" Then
                            Continue For
                        End If

                        Dim lvyNewItem As New LidorSystems.IntegralUI.Lists.ListViewItem
                        Dim lvsNewSubItem As New LidorSystems.IntegralUI.Lists.ListViewSubItem
                        Dim btn As New Windows.Forms.Button
                        btn.Size = New System.Drawing.Size(18, 18)
                        lvsNewSubItem.Control = btn
                        lvyNewItem.SubItems.Add(lvsNewSubItem)

                        lvsNewSubItem = New LidorSystems.IntegralUI.Lists.ListViewSubItem()
                        lvsNewSubItem.Text = sl.GetByIndex(i).ToString()
                        ' A path that is neither an existing file nor an existing folder is shown
                        ' in red with a localized "does not exist" prefix. The row is still
                        ' loaded, so the user can see and delete it.
                        Try
                            If System.IO.File.Exists(sl.GetByIndex(i).ToString()) = True Then

                            ElseIf System.IO.Directory.Exists(sl.GetByIndex(i).ToString()) = True Then

                            Else
                                lvsNewSubItem.NormalStyle.TextColor = System.Drawing.Color.Red
                                lvsNewSubItem.SelectedStyle.TextColor = System.Drawing.Color.Red
                                lvsNewSubItem.Text = "( " + PF.GetWording("Msg_Path_does_not_exist", True) + " ) " & lvsNewSubItem.Text
                            End If

                            ' The unprefixed path is kept in ToolTip, so fn_ApplyBackupRule can
                            ' pass the real path to Backup_AddRule even when the column text is
                            ' prefixed.
                            lvyNewItem.ToolTip = sl.GetByIndex(i).ToString()
                        Catch ex As Exception

                        End Try
                        lvyNewItem.SubItems.Add(lvsNewSubItem)


                        lvsNewSubItem = New LidorSystems.IntegralUI.Lists.ListViewSubItem()
                        lvsNewSubItem.Text = PF.SizeStrFromLength(PF.BackupState_RuleProcessedSize(sl.GetByIndex(i).ToString()), "0 Byte")
                        lvyNewItem.SubItems.Add(lvsNewSubItem)

                        lvsNewSubItem = New LidorSystems.IntegralUI.Lists.ListViewSubItem()
                        lvsNewSubItem.Text = PF.SizeStrFromLength(PF.BackupState_RuleTotalSize(sl.GetByIndex(i).ToString()), "0 Byte")
                        lvyNewItem.SubItems.Add(lvsNewSubItem)

                        lvsNewSubItem = New LidorSystems.IntegralUI.Lists.ListViewSubItem()
                        Dim btn2 As New Windows.Forms.Button
                        btn2.Size = New System.Drawing.Size(18, 18)
                        lvsNewSubItem.Control = btn2
                        lvyNewItem.SubItems.Add(lvsNewSubItem)

                        ' Unlike the add buttons, this code fills the sub-items before the row is
                        ' added to the list.
                        ListView_Rules.Items.Add(lvyNewItem)

                        CheckRuleIsBackup(lvyNewItem)

                    Next
                    Exit Try
                End If
            End If

        Catch ex As Exception
        End Try
    End Sub

    ''' <summary>
    ''' Keeps the two icon columns at fixed widths (0 at 28, 4 at 24) and gives the total-size
    ''' column 3 the remaining width, minus a 10-pixel margin. Column 5 is forced to zero width.
    ''' Each width is set in its own Try, so a missing column does not stop the other settings.
    ''' </summary>
    Private Sub ListView_Rules_ColumnResized(ByVal sender As Object, ByVal e As LidorSystems.IntegralUI.ObjectEventArgs) Handles ListView_Rules.ColumnResized
        Try
            ListView_Rules.Columns(0).Width = 28
        Catch ex As Exception
        End Try

        Try
            ListView_Rules.Columns(4).Width = 24
        Catch ex As Exception
        End Try

        Try
            ' Example: a list 500 wide with columns of 28, 254, 105 and 24 exceeds 421, so column
            ' 3 becomes 500 - 28 - 105 - 254 - 24 - 10 = 79. If the list is not wider, columns 0,
            ' 1, 2 and 4 are reset to their defaults before column 3 is computed by the same
            ' formula.
            If ListView_Rules.Width > ListView_Rules.Columns(0).Width + ListView_Rules.Columns(2).Width + ListView_Rules.Columns(1).Width + ListView_Rules.Columns(4).Width + 10 Then
                ListView_Rules.Columns(3).Width = ListView_Rules.Width - ListView_Rules.Columns(0).Width - ListView_Rules.Columns(2).Width - ListView_Rules.Columns(1).Width - ListView_Rules.Columns(4).Width - 10
            Else
                Try
                    ListView_Rules.Columns(0).Width = 28
                Catch ex As Exception
                End Try

                Try
                    ListView_Rules.Columns(1).Width = 254
                Catch ex As Exception
                End Try

                Try
                    ListView_Rules.Columns(2).Width = 105
                Catch ex As Exception
                End Try

                Try
                    ListView_Rules.Columns(4).Width = 24
                Catch ex As Exception
                End Try

                ListView_Rules.Columns(3).Width = ListView_Rules.Width - ListView_Rules.Columns(0).Width - ListView_Rules.Columns(2).Width - ListView_Rules.Columns(1).Width - ListView_Rules.Columns(4).Width - 10
            End If
        Catch ex As Exception

        End Try

        Try
            ' Column 5 is kept at zero width. The rows built in this file fill only columns 0
            ' through 4.
            ListView_Rules.Columns(5).Width = 0
        Catch ex As Exception

        End Try

    End Sub
End Class
End Namespace
