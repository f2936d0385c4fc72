' Shows a dialog for editing the list of backup rule paths and writes the edited list back when OK
' is pressed. Load fills the list from the stored backup rules. The Add and Delete buttons change
' only the on-screen list. fn_ApplyBackupRule then passes every previously stored path to
' PF.Backup_DelRule and every listed path to PF.Backup_AddRule. Old paths that are not equal to or
' under any new path are finally passed to PF.Backup_ClearAllSubOIconAWO.
Imports System.IO
Imports System.Collections.Generic
Imports System.IO.File
Imports System.IO.Directory
Imports System.Globalization
Imports weldeBex
Imports LidorSystems

Namespace EvbeRen
Public Class EditBackupRule

#Region "Varibles"

    ''' <summary>
    ''' The caller must set these text fields before the form loads, because the Load handler copies
    ''' them into the title, label and OK/Cancel buttons.
    ''' </summary>
    Public strFormTitle As String = ""
    Public strFormText As String = ""
    Public strFormText2 As String = ""
    Public strButtonOK As String = ""
    Public strButtonCancel As String = ""

#End Region

    ''' <summary>
    ''' Sets up the icon, fonts and captions, then fills the list. LoadTabRule runs last so the
    ''' column header already has its caption when rows are added.
    ''' </summary>
    Private Sub EditBackupRule_Load(sender As Object, e As EventArgs) Handles MyBase.Load

        If File.Exists(PF.PicResxPath & "App_Title.ico") = True Then
            Me.Icon = PF.FileToIconResx(PF.PicResxPath & "App_Title.ico")
        End If

        PF.ChangeFormControlsToSystemDefaultFont(Me)
        ChangeFormControlFontToSystemFortRateOrg(Me)

        Me.Text = strFormTitle
        Me.Label_EditBackupRule.Text = strFormText

        Me.ListView_Rules.Columns(0).HeaderText = PF.GetWording("list_backup_path", True)

        Me.Button_Add.Text = PF.GetWording("Button_Add", True)
        Me.Button_Delete.Text = PF.GetWording("cancel_backup", True)
        Me.Button_OK.Text = strButtonOK
        Me.Button_Cancel.Text = strButtonCancel

        LoadTabRule()
    End Sub

    Private Sub Button_Cancel_Click(sender As Object, e As EventArgs) Handles Button_Cancel.Click
        Me.DialogResult = DialogResult.Cancel
    End Sub

    ''' <summary>
    ''' DialogResult is set only when applying succeeds, so a failed apply leaves the modal dialog
    ''' open.
    ''' </summary>
    Private Sub Button_OK_Click(sender As Object, e As EventArgs) Handles Button_OK.Click
        If fn_ApplyBackupRule() = True Then Me.DialogResult = DialogResult.OK
    End Sub

    ''' <summary>
    ''' Returns True once the outer Try finishes. Errors on single paths are swallowed inside, so
    ''' they do not make it return False.
    ''' </summary>
    Private Function fn_ApplyBackupRule() As Boolean

        fn_ApplyBackupRule = False

        Try

            ' This snapshot of the old rules is read before they are deleted. It is reused further
            ' down to find old paths that no new rule covers.
            Dim list_path As Collections.SortedList = PF.Backup_GetRuleListFromRuletable(PublicFunction.GetRuleList_RuleType.BackupRule)
            Try
                ' 先刪除所有的
                If list_path.Count > 0 Then
                    For ij As Integer = 0 To list_path.Count - 1
                        If list_path.GetByIndex(ij).ToString.Trim <> "" Then
                            Dim test_path As String = list_path.GetByIndex(ij).ToString.Trim
                            PF.Backup_DelRule(test_path)

                            Try
                                PF.MirrorFileOP_ClearFolderOverlayIcon(test_path)
                            Catch ex As Exception

                            End Try

                            Try
                                PF.Backup_ReflashExplorer(test_path, True)
                            Catch ex As Exception

                            End Try

                        End If
                    Next
                End If
            Catch ex As Exception

            End Try

            ' New rules are taken from the list items as they stand after the user's Add and
            ' Delete edits.
            For Each oitem As IntegralUI.Lists.ListViewItem In Me.ListView_Rules.Items
                Dim strPath As String = oitem.SubItems(0).Text.Trim
                ' Rows loaded from storage keep their raw path in ToolTip, because their text may
                ' carry a "does not exist" prefix. Rows added in this session have no ToolTip and
                ' use their text.
                If oitem.ToolTip <> "" Then strPath = oitem.ToolTip.Trim
                Try
                    PF.Backup_AddRule(strPath)


                Catch ex As Exception

                End Try

                Try
                    PF.MirrorFileOP_AddFolderOverlayIcon(strPath)
                Catch ex As Exception

                End Try

                Try
                    PF.Backup_ReflashExplorer(strPath, True)
                Catch ex As Exception

                End Try

                Try
                    ' Blanks each old path that equals the new rule or lies under it, so only
                    ' uncovered old paths survive to the final loop.
                    Dim m_count As Integer = list_path.Count - 1
                    Dim j As Integer = 0
                    While (j <= m_count)
                        Try
                            Dim str_TestPath As String = list_path.GetByIndex(j).ToString.Trim

                            Dim str_TestLower As String = str_TestPath.ToLower(CultureInfo.InvariantCulture)
                            Dim str_RuleLower As String = strPath.ToLower(CultureInfo.InvariantCulture)
                            ' Appending one backslash after trimming keeps sibling names apart.
                            ' With rule C:\Data, old path c:\data\sub gives IndexOf("c:\data\") =
                            ' 0 and is blanked, while c:\database does not match.
                            If str_TestLower = str_RuleLower OrElse str_TestLower.IndexOf(str_RuleLower.TrimEnd("\"c) & "\") = 0 Then
                                list_path.SetByIndex(j, "")
                            End If
                        Catch ex As Exception

                        End Try

                        j = j + 1
                    End While
                Catch ex As Exception

                End Try

            Next

            ' Entries still non-blank are old rules that no new rule equals or contains.
            For ik As Integer = 0 To list_path.Count - 1
                Try
                    Dim test_path As String = list_path.GetByIndex(ik).ToString.Trim
                    If test_path <> "" Then
                        PF.Backup_ClearAllSubOIconAWO(test_path, True)
                    End If
                Catch ex As Exception

                End Try
            Next

            fn_ApplyBackupRule = True
        Catch ex As Exception
            PF.debugLog2("Panel", "fn_ApplyBackupRule err:" & ex.Message, PublicFunction.LogLevel.Error)
        End Try
    End Function

    ''' <summary>
    ''' Delete is enabled only while a row is selected, which matches the guard in
    ''' Button_Delete_Click.
    ''' </summary>
    Private Sub ListView_Rules_ItemSelectionChanged(sender As Object, e As IntegralUI.ObjectEventArgs) Handles ListView_Rules.ItemSelectionChanged
        If ListView_Rules.SelectedItem Is Nothing Then
            Me.Button_Delete.Enabled = False
        Else
            Me.Button_Delete.Enabled = True
        End If
    End Sub

    Private Sub Button_Add_Click(sender As Object, e As EventArgs) Handles Button_Add.Click
        Dim sel_path As String = ""

        ' Lets the user pick either a file or a folder, limited to the file system, starting at
        ' the Desktop.
        Dim osels As New FolderBrowserDialogEx With {
            .Description = Me.Button_Add.Text,
            .ShowNewFolderButton = False,
            .ShowBothFilesAndFolders = True,
            .ShowEditBox = False,
            .DontIncludeNetworkFoldersBelowDomainLevel = True,
            .SelectedPath = "",
            .ShowFullPathInEditBox = False,
            .OnlyFileSystem = True,
            .ReturnShortCut = False,
            .RootFolder = Environment.SpecialFolder.Desktop
        }
        Dim ret As DialogResult = osels.ShowDialog
        If ret = DialogResult.OK Then

            sel_path = osels.SelectedPath
        Else
            Exit Sub
        End If

        ' A path that is not a local disk gets a warning. OK goes on with adding it and Cancel
        ' aborts.
        If PF.Backup_IsLocalDiskPath(sel_path) = False Then
            Dim ret2 As MsgBoxResult = MsgBox(PF.GetWording("Msg_ItemCannotSuccess_Backup", True), MsgBoxStyle.OkCancel, Me.Button_Add.Text)
            If ret2 = MsgBoxResult.Cancel Then
                Exit Sub
            End If
        End If

        Dim nSelType As PublicFunction.RuleType = PF.CheckPathRuleType(sel_path)

        ' A path whose rule type reports isNotInRule = False is refused as a repeat.
        If nSelType.isNotInRule = False Then
            MsgBox(PF.GetWording("path_repeat", True), MsgBoxStyle.OkOnly, Me.Button_Add.Text)
            Exit Sub
        End If

        ' Paths of three characters or fewer, such as a drive root like "C:\", are never added.
        If sel_path.Length <= 3 Then
            Exit Sub
        End If

        ' Only paths that currently exist are compared and added; anything else is silently
        ' ignored.
        If Directory.Exists(sel_path) = True OrElse File.Exists(sel_path) = True Then
            ' The path is lowercased, and folders get a trailing backslash, so that prefix tests
            ' match whole folder names only.
            Dim compare_path As String = sel_path.ToLower(CultureInfo.CurrentCulture).Trim
            If Directory.Exists(sel_path) = True Then
                If compare_path.EndsWith("\") = False Then
                    compare_path = compare_path & "\"
                End If
            End If
            Dim bdoadd As Boolean = True
            Dim deletesublist As New ArrayList
            ' Rows whose text is not an existing file or folder, such as those with the
            ' missing-path prefix, take neither branch and do not affect the comparison.
            For Each itemx As IntegralUI.Lists.ListViewItem In Me.ListView_Rules.Items
                Dim checkPath As String = itemx.SubItems(0).Text.ToLower(CultureInfo.CurrentCulture).Trim
                If Directory.Exists(checkPath) = True Then
                    If checkPath.EndsWith("\") = False Then
                        checkPath = checkPath & "\"
                    End If

                    ' 如果新增的目錄 比較長
                    If compare_path.Length > checkPath.Length Then
                        If compare_path.IndexOf(checkPath) = 0 Then
                            ' 完全排斥
                            bdoadd = False
                        End If
                    ElseIf checkPath.Length > compare_path.Length Then
                        ' 怕是 新增目錄 為 既有rule 的 rootpath or filepath
                        ' -->COMPARE_PATH IS IN RULE ROOT 
                        ' OR file matched
                        If checkPath = compare_path Then
                            bdoadd = False

                        Else
                            ' If an existing folder lies under the new path, the existing row is
                            ' queued for removal, because the new rule covers it. Example: new
                            ' c:\data\ and existing c:\data\sub\.
                            If checkPath.IndexOf(compare_path) = 0 Then
                                deletesublist.Add(itemx)
                            End If
                        End If
                    Else
                        ' 怕是 新增 file 為既有 ROOT目錄 -> 排斥
                        ' 除非 根目錄 就是新增的 FILENAME( hashcode collision !!?!?!)
                        If checkPath = compare_path Then
                            bdoadd = False
                        End If
                    End If
                ElseIf File.Exists(checkPath) = True Then
                    If File.Exists(compare_path) = True Then
                        If checkPath = compare_path Then
                            bdoadd = False
                        End If
                    Else
                        ' An existing file rule that lies under a new folder is replaced by the
                        ' new rule.
                        If checkPath.IndexOf(compare_path) = 0 Then
                            deletesublist.Add(itemx)
                        End If
                    End If
                End If
            Next

            ' Rows are removed only after the loop, so the Items collection is not changed while
            ' For Each is walking it.
            If deletesublist.Count > 0 Then
                For i As Integer = 0 To deletesublist.Count - 1
                    Dim oitem As IntegralUI.Lists.ListViewItem = deletesublist(i)
                    oitem.Remove()
                Next
            End If

            deletesublist.Clear()
            deletesublist = Nothing

            ' The new row stores the original-case path, not the lowercased comparison string.
            If bdoadd = True Then
                Dim oitem_add As New IntegralUI.Lists.ListViewItem
                Me.ListView_Rules.Items.Add(oitem_add)
                Dim osubitem As New IntegralUI.Lists.ListViewSubItem With {
                            .Text = sel_path
                        }
                oitem_add.SubItems.Add(osubitem)
                Me.ListView_Rules.UpdateCurrentView()

            End If
        End If
    End Sub

    ''' <summary>
    ''' Asks for confirmation using the row text in place of %name%. Removing the row changes only
    ''' the list; stored rules change only when OK applies.
    ''' </summary>
    Private Sub Button_Delete_Click(sender As Object, e As EventArgs) Handles Button_Delete.Click
        If ListView_Rules.SelectedItem Is Nothing Then Exit Sub
        Dim obj As IntegralUI.Lists.ListViewItem = ListView_Rules.SelectedItem
        Dim ret2 As MsgBoxResult = MsgBox(PF.GetWording("backup_devices_removed", True).Replace("%name%", obj.SubItems(0).Text), MsgBoxStyle.YesNo, PF.GetWording("Msg_CancelBackup", True))
        If ret2 = MsgBoxResult.Yes Then
            obj.Remove()
            Me.ListView_Rules.UpdateCurrentView()
        End If
    End Sub

    ''' <summary>
    ''' Rebuilds the list from the stored backup rules and skips blank entries.
    ''' </summary>
    Private Sub LoadTabRule()
        Me.ListView_Rules.Items.Clear()
        Dim list_path As Collections.SortedList = PF.Backup_GetRuleListFromRuletable(PublicFunction.GetRuleList_RuleType.BackupRule)

        Try
            If list_path.Count > 0 Then
                For j As Integer = 0 To list_path.Count - 1
                    If list_path.GetByIndex(j).ToString.Trim <> "" Then
                        Dim oitem_add As New IntegralUI.Lists.ListViewItem
                        Dim osubitem As New IntegralUI.Lists.ListViewSubItem With {
                            .Text = list_path.GetByIndex(j).ToString
                        }

                        Try
                            ' A stored path that is neither an existing file nor an existing
                            ' folder is shown in red in both normal and selected styles, with the
                            ' missing-path wording prepended.
                            If File.Exists(list_path.GetByIndex(j).ToString) = False AndAlso Directory.Exists(list_path.GetByIndex(j).ToString) = False Then

                                Dim ocook0 As IntegralUI.Style.ControlColorStyle = osubitem.NormalStyle
                                ocook0.TextColor = Color.Red
                                Dim ocook = osubitem.SelectedStyle
                                ocook.TextColor = Color.Red
                                osubitem.Text = "( " & PF.GetWording("Msg_Path_does_not_exist", True) & " ) " & osubitem.Text

                            End If
                            ' The unprefixed path is kept in ToolTip so that fn_ApplyBackupRule
                            ' can restore the exact stored path.
                            oitem_add.ToolTip = list_path.GetByIndex(j).ToString
                        Catch ex As Exception

                        End Try


                        oitem_add.SubItems.Add(osubitem)
                        Me.ListView_Rules.Items.Add(oitem_add)
                    End If
                Next
            End If
        Catch ex As Exception

        End Try
    End Sub
End Class
End Namespace
