Namespace EvbeRen
Public Class SelectiveTeamForm
    ''' <summary>
    ''' The six strings are display texts the caller must set before the form loads. Load copies the
    ''' first four onto the title, label and buttons, and uses strRB_SelAll as the root node's text.
    ''' </summary>
    Public strFormTitle As String = ""
    Public strFormText As String = ""
    Public strButtonOK As String = ""
    Public strButtonCancel As String = ""
    Public strRB_SelAll As String = ""
    Public strRB_SelSync As String = ""

    Private Sub SelectiveTeamForm_FormClosing(sender As Object, e As FormClosingEventArgs) Handles Me.FormClosing

    End Sub


    ''' <summary>
    ''' FolderList maps each folder-name key to a value read through CBool as its checked state.
    ''' Load reads it, and OK writes the checks back into the same list, so the caller sees the
    ''' result there.
    ''' </summary>
    Public FolderList As System.Collections.SortedList
    ''' <summary>
    ''' The single root node; every folder node is one of its direct children.
    ''' </summary>
    Private PNode As System.Windows.Forms.TreeNode
    ''' <summary>
    ''' While NodeIniting is True, AfterCheck ignores the checks Load sets; NodeOPing stops
    ''' AfterCheck from reacting to checks it sets itself.
    ''' </summary>
    Private NodeIniting As Boolean = True
    Private NodeOPing As Boolean = False
    Private Sub SelectiveTeamForm_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        If IO.File.Exists(PF.PicResxPath & "App_Title.ico") Then
            Me.Icon = PF.FileToIconResx(PF.PicResxPath & "App_Title.ico")
        End If

        PF.ChangeFormControlsToSystemDefaultFont(Me)
        ChangeFormControlFontToSystemFortRateOrg(Me)

        Me.Text = strFormTitle
        Label_SelectiveSyncTitle.Text = strFormText
        Button_SelectiveSyncOK.Text = strButtonOK
        Button_SelectiveSyncCancel.Text = strButtonCancel

        ' With no list the form closes at once, and OK or AfterCheck later find PNode still
        ' Nothing.
        If FolderList Is Nothing Then
            Me.Close()
        Else
            TreeView_SelectiveSync.Nodes.Clear()
            PNode = TreeView_SelectiveSync.Nodes.Add(strRB_SelAll)
            Dim PNodeChilds = PNode.Nodes
            PNode.Checked = True

            If FolderList.Count > 0 Then
                For i As Integer = 0 To FolderList.Count - 1
                    If CBool(FolderList(FolderList.GetKey(i))) = True Then Continue For
                Next
                ' Children follow the SortedList's key order, so folders appear sorted by key; a
                ' value of True or 1 checks its node, False or 0 leaves it unchecked.
                For i As Integer = 0 To FolderList.Count - 1
                    Dim PSub As System.Windows.Forms.TreeNode = PNodeChilds.Add(FolderList.GetKey(i))
                    PSub.Checked = CBool(FolderList(FolderList.GetKey(i)))
                Next
            Else
                PNode.Checked = True
            End If

            ' The root ends checked only if every child is checked, e.g. three folders with one
            ' False leave it unchecked; with no folders it stays checked.
            Dim hasUnselect As Boolean = False
            For Each Subitem As System.Windows.Forms.TreeNode In PNodeChilds
                Try
                    If Subitem.Checked = False Then hasUnselect = True
                Catch ex As Exception
                End Try
            Next
            If hasUnselect Then
                PNode.Checked = False
            Else
                PNode.Checked = True
            End If

            TreeView_SelectiveSync.ExpandAll()
        End If
        ' Cleared only after the tree is built, so the AfterCheck events raised above were
        ' skipped.
        NodeIniting = False
    End Sub

    Private Sub Button_SelectiveSyncOK_Click(sender As Object, e As EventArgs) Handles Button_SelectiveSyncOK.Click
        Try
            ' Each child's text is its original key, so this overwrites the matching entry; if
            ' PNode is Nothing the outer Try swallows the error and OK is still returned.
            Dim PNodeChilds = PNode.Nodes
            For Each Subitem As System.Windows.Forms.TreeNode In PNodeChilds
                Try
                    FolderList(Subitem.Text) = Subitem.Checked
                Catch ex As Exception
                End Try
            Next
        Catch ex As Exception

        End Try
        Me.DialogResult = System.Windows.Forms.DialogResult.OK
    End Sub

    Private Sub Button_SelectiveSyncCancel_Click(sender As Object, e As EventArgs) Handles Button_SelectiveSyncCancel.Click
        Me.DialogResult = System.Windows.Forms.DialogResult.Cancel
    End Sub

    ''' <summary>
    ''' Keeps the root's check consistent with its children after any user change.
    ''' </summary>
    Private Sub TreeView_SelectiveSync_AfterCheck(sender As Object, e As TreeViewEventArgs) Handles TreeView_SelectiveSync.AfterCheck
        If NodeIniting Then Exit Sub
        If NodeOPing Then Exit Sub

        ' Set before touching other nodes so their own AfterCheck events return at once instead of
        ' recursing back here.
        NodeOPing = True
        Try
            ' Checking or unchecking the root pushes the same state to every child.
            If e.Node Is PNode Then '是ROOT
                If PNode Is Nothing Then
                ElseIf PNode.Checked Then
                    For Each Subitem As System.Windows.Forms.TreeNode In PNode.Nodes
                        Try
                            Subitem.Checked = True
                        Catch ex As Exception
                        End Try
                    Next
                Else
                    For Each Subitem As System.Windows.Forms.TreeNode In PNode.Nodes
                        Try
                            Subitem.Checked = False
                        Catch ex As Exception
                        End Try
                    Next
                End If
            Else
                ' Unchecking any child clears the root; checking a child sets the root only when
                ' no child remains unchecked, e.g. checking the last of three unchecked folders.
                If PNode Is Nothing Then
                ElseIf e.Node.Checked = False Then
                    PNode.Checked = False
                Else
                    Dim PNodeChilds = PNode.Nodes
                    Dim hasUnselect As Boolean = False
                    For Each Subitem As System.Windows.Forms.TreeNode In PNodeChilds
                        Try
                            If Subitem.Checked = False Then hasUnselect = True
                        Catch ex As Exception
                        End Try
                    Next
                    If hasUnselect = False Then PNode.Checked = True
                End If
            End If
        Catch ex As Exception
        End Try
        ' Reached even after an error because the Catch swallows it, so later clicks are not
        ' blocked.
        NodeOPing = False
    End Sub

    Private Sub TreeView_SelectiveSync_AfterCollapse(sender As Object, e As TreeViewEventArgs) Handles TreeView_SelectiveSync.AfterCollapse
        Try
            ' Re-expanding on collapse keeps the root from hiding the folder list.
            If e.Node Is PNode Then PNode.Expand()
        Catch ex As Exception
        End Try
    End Sub
End Class


End Namespace
