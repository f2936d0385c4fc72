' Lets the user choose which folders shared by other users stay synced on this machine. Load
' builds a two-level tree: a root labelled with strRB_SelAll, and one child per folder entry in
' FolderList that the current user does not own. Each child is tagged with its AclReturn.
' AfterCheck keeps the root and the children consistent, using NodeIniting and NodeOPing to ignore
' programmatic checks. On OK, localSettingFolderList is rebuilt from the checked children, and the
' local folders of unchecked children are sent to the recycle bin while sync is disabled. The
' caller must assign the text fields and both lists before showing the form.
Imports weldeBex

Namespace EvbeRen
Public Class SelectiveCollaborationForm
    ''' <summary>
    ''' Caption strings that the caller assigns before showing the form; Load copies them onto the
    ''' title, label and buttons.
    ''' </summary>
    Public strFormTitle As String = ""
    Public strFormText As String = ""
    Public strButtonOK As String = ""
    Public strButtonCancel As String = ""

    ''' <summary>
    ''' Text of the root node that stands for all folders.
    ''' </summary>
    Public strRB_SelAll As String = ""
    Public strRB_SelSync As String = ""
    ''' <summary>
    ''' Entries offered for selection; only folder entries owned by someone other than the current
    ''' user become nodes. If it is Nothing, Load closes the form before building the tree.
    ''' </summary>
    Public FolderList As List(Of ServerAPI.AclReturn)
    ''' <summary>
    ''' Saved selection, matched by EntryID in Load. The OK handler clears and refills this same
    ''' list instance, so a caller holding the reference sees the new selection.
    ''' </summary>
    Public localSettingFolderList As List(Of ServerAPI.AclReturn)

    ''' <summary>
    ''' Root node of the tree; its Nodes collection holds one child per offered folder and is read
    ''' by every handler.
    ''' </summary>
    Private PNode As TreeNode

    ''' <summary>
    ''' True until Load has finished building the tree, so the Checked assignments made during the
    ''' build do not trigger propagation in AfterCheck.
    ''' </summary>
    Private NodeIniting As Boolean = True
    Private NodeOPing As Boolean = False '單節點check onoff sync時不處理
    Private Sub SelectiveCollaborationForm_FormClosing(sender As Object, e As FormClosingEventArgs) Handles MyBase.FormClosing
    End Sub

    Private Sub SelectiveCollaborationForm_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        ' The icon is applied only when the file is present; otherwise the default icon stays.
        If System.IO.File.Exists(PF.PicResxPath & "App_Title.ico") Then Me.Icon = PF.FileToIconResx(PF.PicResxPath & "App_Title.ico")
        PF.ChangeFormControlsToSystemDefaultFont(Me)
        ChangeFormControlFontToSystemFortRateOrg(Me)

        Me.Text = strFormTitle
        Label_SelectiveSyncTitle.Text = strFormText
        Button_SelectiveSyncOK.Text = strButtonOK
        Button_SelectiveSyncCancel.Text = strButtonCancel
        ' Without a folder list there is nothing to show, so the form closes and the init flag is
        ' cleared first.
        If Me.FolderList Is Nothing Then
            Me.Close()
            NodeIniting = False
            Exit Sub
        End If
        Me.TreeView_SelectiveSync.Nodes.Clear()

        Dim FNode As TreeNodeCollection
        PNode = TreeView_SelectiveSync.Nodes.Add(strRB_SelAll)
        FNode = PNode.Nodes
        PNode.Checked = True
        ' This root state is provisional; it is recomputed from the children once they are added.
        If Me.localSettingFolderList.Count > 0 Then PNode.Checked = False

        If Me.localSettingFolderList.Count <= 0 Then
            PNode.Checked = True
        End If

        Dim LoopCount As Integer
        Dim TmpNode As TreeNode
        ' The owner check is trimmed and case-insensitive; when no user ID is set, PF.TempUID is
        ' used instead.
        Dim NowUserID = SAPI.NowUserID.Trim.ToLower
        If NowUserID = "" Then NowUserID = PF.TempUID.Trim.ToLower()

        If FolderList.Count > 0 Then
            For LoopCount = 0 To FolderList.Count - 1

                If FolderList(LoopCount).UserID.Trim.ToLower <> NowUserID Then
                    If FolderList(LoopCount).isFolder Then
                        ' The node text comes from Collaboration_GetLoaclCollaborationFolderName;
                        ' the OK handler reuses that text as the local folder name and as the
                        ' saved alias.
                        TmpNode = FNode.Add(Collaboration_GetLoaclCollaborationFolderName(FolderList(LoopCount).EntryNameOrAlias, FolderList(LoopCount).RawEntryName, FolderList(LoopCount).UserID))
                        TmpNode.Tag = FolderList(LoopCount)

                        ' A child is checked when any saved entry has the same EntryID, e.g. saved
                        ' IDs A and C with folders A, B, C checks A and C, leaves B unchecked, and
                        ' later leaves the root unchecked.
                        For LoopCountLocal = 0 To Me.localSettingFolderList.Count - 1
                            If Me.localSettingFolderList(LoopCountLocal).EntryID = FolderList(LoopCount).EntryID Then TmpNode.Checked = True
                        Next

                        If Me.localSettingFolderList.Count = 0 Then
                            TmpNode.Checked = True
                        End If
                    End If
                End If
            Next
            ' The root ends checked only when every child is checked. With no saved selection
            ' every child is checked, so the root is checked too.
            ' With no shared folders from others, the root is checked.
            Dim ChangeChildFlag As Boolean = False
            For Each cNode As TreeNode In FNode
                Try
                    If cNode.Checked = False Then
                        ChangeChildFlag = True
                    End If
                Catch ex As Exception
                    Dim x As Exception = ex
                End Try
            Next
            If ChangeChildFlag = True Then
                PNode.Checked = False
            Else
                PNode.Checked = True
            End If
        Else
            PNode.Checked = True
        End If

        ' Clearing NodeIniting only after the tree is complete means user clicks from here on
        ' propagate through AfterCheck.
        TreeView_SelectiveSync.ExpandAll()
        NodeIniting = False
    End Sub

    Private Sub Button_SelectiveSyncOK_Click(sender As Object, e As EventArgs) Handles Button_SelectiveSyncOK.Click
        Dim FNode As TreeNodeCollection = Nothing
        ' The list is rebuilt only from the tree's checked children, so entries that were never
        ' shown (own folders, non-folder entries) are not kept.
        localSettingFolderList.Clear()
        Try
            FNode = PNode.Nodes
        Catch ex As Exception

        End Try

        ' The running sync service is stopped and sync disabled before any local folder is
        ' deleted; sync is re-enabled after the loop.
        PF.KillRunningAWSservice()
        PF.DisableSync = True

        For Each tnd As TreeNode In FNode
            If tnd.Checked Then

                Dim aclAPI As ServerAPI.AclReturn
                ' A fresh AclReturn is filled one field at a time, each in its own Try, so a
                ' failing field is logged and the remaining fields are still copied.
                Dim tmpACL As New ServerAPI.AclReturn
                aclAPI = tnd.Tag

                Try
                    tmpACL.UserID = aclAPI.UserID
                Catch ex As Exception
                    PF.debugLog2("SelectiveCollaborationForm", "Button_SelectiveSyncOK_Click1:" & ex.Message, PublicFunction.LogLevel.Normal)
                End Try

                Try
                    tmpACL.EntryID = aclAPI.EntryID
                Catch ex As Exception
                    PF.debugLog2("SelectiveCollaborationForm", "Button_SelectiveSyncOK_Click2:" & ex.Message, PublicFunction.LogLevel.Normal)
                End Try

                Try
                    tmpACL.isFolder = aclAPI.isFolder
                Catch ex As Exception
                    PF.debugLog2("SelectiveCollaborationForm", "Button_SelectiveSyncOK_Click3:" & ex.Message, PublicFunction.LogLevel.Normal)
                End Try

                Try
                    tmpACL.RawEntryName = aclAPI.RawEntryName
                Catch ex As Exception
                    PF.debugLog2("SelectiveCollaborationForm", "Button_SelectiveSyncOK_Click4:" & ex.Message, PublicFunction.LogLevel.Normal)
                End Try

                Try
                    tmpACL.IsPasswordAccess = aclAPI.IsPasswordAccess
                Catch ex As Exception
                    PF.debugLog2("SelectiveCollaborationForm", "Button_SelectiveSyncOK_Click5:" & ex.Message, PublicFunction.LogLevel.Normal)
                End Try

                Try
                    tmpACL.NonMemberPrivilege = aclAPI.NonMemberPrivilege
                Catch ex As Exception
                    PF.debugLog2("SelectiveCollaborationForm", "Button_SelectiveSyncOK_Click6:" & ex.Message, PublicFunction.LogLevel.Normal)
                End Try

                Try
                    tmpACL.Privilege = aclAPI.Privilege
                Catch ex As Exception
                    PF.debugLog2("SelectiveCollaborationForm", "Button_SelectiveSyncOK_Click7:" & ex.Message, PublicFunction.LogLevel.Normal)
                End Try

                Try
                    tmpACL.RootFolderID = aclAPI.RootFolderID
                Catch ex As Exception
                    PF.debugLog2("SelectiveCollaborationForm", "Button_SelectiveSyncOK_Click8:" & ex.Message, PublicFunction.LogLevel.Normal)
                End Try

                Try
                    tmpACL.IsBulletin = aclAPI.IsBulletin
                Catch ex As Exception
                    PF.debugLog2("SelectiveCollaborationForm", "Button_SelectiveSyncOK_Click9:" & ex.Message, PublicFunction.LogLevel.Normal)
                End Try

                Try
                    tmpACL.MarkID = aclAPI.MarkID
                Catch ex As Exception
                    PF.debugLog2("SelectiveCollaborationForm", "Button_SelectiveSyncOK_Click10:" & ex.Message, PublicFunction.LogLevel.Normal)
                End Try

                Try
                    ' The alias is taken from the node text rather than from the tag, so it
                    ' matches the local folder name built in Load.
                    tmpACL.EntryNameOrAlias = tnd.Text
                Catch ex As Exception
                    PF.debugLog2("SelectiveCollaborationForm", "Button_SelectiveSyncOK_Click11:" & ex.Message, PublicFunction.LogLevel.Normal)
                End Try

                Try
                    tmpACL.entitymode_contributor = aclAPI.entitymode_contributor
                Catch ex As Exception
                    PF.debugLog2("SelectiveCollaborationForm", "Button_SelectiveSyncOK_Click12:" & ex.Message, PublicFunction.LogLevel.Normal)
                End Try

                Try
                    tmpACL.entitymode_teamMember = aclAPI.entitymode_teamMember
                Catch ex As Exception
                    PF.debugLog2("SelectiveCollaborationForm", "Button_SelectiveSyncOK_Click13:" & ex.Message, PublicFunction.LogLevel.Normal)
                End Try

                Try
                    localSettingFolderList.Add(tmpACL)
                Catch ex As Exception
                    PF.debugLog2("SelectiveCollaborationForm", "Button_SelectiveSyncOK_Click12:" & ex.Message, PublicFunction.LogLevel.Normal)
                End Try
            Else

                '要刪除
                Dim TmpCSFPath2 = ""
                ' The path is a plain concatenation with no separator added, so it names the
                ' folder created for this node text under the main collaboration path.
                TmpCSFPath2 = PF.GetMainCollaborationPath & tnd.Text

                Try
                    Dim di As IO.DirectoryInfo = New IO.DirectoryInfo(TmpCSFPath2)
                    ' Resetting attributes to Normal clears flags such as read-only that could
                    ' block the deletion below.
                    di.Attributes = IO.FileAttributes.Normal
                    di = Nothing
                Catch ex As Exception

                End Try

                Try
                    ' Clears the stored sync change sequence for this folder.
                    PF.set_Sync_ChangeSeq_ByPath(tnd.Text, "")
                Catch ex As Exception

                End Try

                ' Set only when the folder existed. It is set before the delete, so the overlay
                ' icon is cleared even if the deletion throws.
                Dim KillAWSSyncOK As Boolean = False
                Try
                    Try
                        If IO.Directory.Exists(TmpCSFPath2) Then
                            KillAWSSyncOK = True
                            ' The folder goes to the recycle bin, and a dialog is shown only on
                            ' error.
                            FileIO.FileSystem.DeleteDirectory(TmpCSFPath2, FileIO.UIOption.OnlyErrorDialogs, FileIO.RecycleOption.SendToRecycleBin)
                        End If
                    Catch ex As Exception
                        PF.debugLog2("SelectiveCollaborationForm SelectiveSyncOK click", ex.Message, PublicFunction.LogLevel.Normal)
                    End Try
                Catch ex As Exception

                End Try

                Try
                    If KillAWSSyncOK Then
                        PF.MirrorFileOP_ClearFolderOverlayIcon(TmpCSFPath2)
                    End If
                Catch ex As Exception

                End Try
            End If
        Next

        PF.DisableSync = False

        ' Setting DialogResult closes the modal form and signals the caller to read
        ' localSettingFolderList.
        Me.DialogResult = DialogResult.OK
    End Sub

    Private Sub Button_SelectiveSyncCancel_Click(sender As Object, e As EventArgs) Handles Button_SelectiveSyncCancel.Click
        ' Cancel leaves localSettingFolderList and the local folders untouched.
        Me.DialogResult = DialogResult.Cancel
    End Sub

    Private Sub TreeView_SelectiveSync_AfterCheck(sender As Object, e As TreeViewEventArgs) Handles TreeView_SelectiveSync.AfterCheck
        '連動checkbox
        If NodeIniting = True Then Exit Sub
        If NodeOPing = True Then Exit Sub
        ' Setting Checked inside this handler raises AfterCheck again; while NodeOPing is True
        ' those nested calls return at once, so only the user's click drives propagation.
        NodeOPing = True

        Try
            If e.Node Is PNode Then
                '父目錄異動
                If PNode Is Nothing Then
                Else
                    ' A change on the root is copied to every child.
                    If PNode.Checked = True Then
                        Dim FNode As TreeNodeCollection
                        FNode = PNode.Nodes
                        For Each cNode As TreeNode In FNode
                            Try
                                cNode.Checked = True
                            Catch ex As Exception

                            End Try
                        Next
                    Else
                        Dim FNode As TreeNodeCollection
                        FNode = PNode.Nodes
                        For Each cNode As TreeNode In FNode
                            Try
                                cNode.Checked = False
                            Catch ex As Exception

                            End Try
                        Next
                    End If
                End If
            Else
                '子目錄異動
                If PNode Is Nothing Then
                Else
                    ' Unchecking any child unchecks the root. Checking a child re-checks the root
                    ' only when all children are checked; e.g. with three children, two checked,
                    ' checking the third checks the root.
                    If e.Node.Checked = False Then
                        PNode.Checked = False
                    Else
                        Dim FNode As TreeNodeCollection
                        FNode = PNode.Nodes
                        Dim ChangeChildFlag As Boolean = False
                        For Each cNode As TreeNode In FNode
                            Try
                                If cNode.Checked = False Then
                                    ChangeChildFlag = True
                                End If
                            Catch ex As Exception
                            End Try
                        Next
                        If ChangeChildFlag = False Then
                            PNode.Checked = True
                        End If
                    End If
                End If
            End If
        Catch ex As Exception

        End Try

        NodeOPing = False
    End Sub

    Private Sub TreeView_SelectiveSync_AfterCollapse(sender As Object, e As TreeViewEventArgs) Handles TreeView_SelectiveSync.AfterCollapse
        '收合後自動展開
        Try
            ' The root is expanded again whenever it collapses, so the child list always stays
            ' visible.
            If e.Node Is PNode Then
                PNode.Expand()
            End If
        Catch ex As Exception

        End Try

    End Sub
End Class
End Namespace
