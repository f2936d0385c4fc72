' Shows a checklist dialog with one root node standing for "all" and one child node per folder
' named in FolderList, where each entry's Boolean value is that folder's checked state. The caller
' sets the label strings and FolderList before showing the form, and Load builds the tree from
' them. While the user clicks, AfterCheck keeps the root and its children consistent. OK copies
' each child's state back into FolderList, and Cancel leaves the list untouched.
Namespace EvbeRen
Public Class SelectiveBusinessForm

    Public strFormTitle As String = ""
    Public strFormText As String = ""
    Public strButtonOK As String = ""
    Public strButtonCancel As String = ""
    Public strRB_SelAll As String = ""
    Public strRB_SelSync As String = ""

    ''' <summary>
    ''' Keys are read as text before the first colon. Several keys with the same prefix share one
    ''' node: for "A:1"=True and "A:2"=False, node A ends False because the later sorted key
    ''' overwrites Checked, and OK then writes that state to both keys.
    ''' </summary>
    Public FolderList As SortedList

    Private PNode As TreeNode

    Private Sub SelectiveBusinessForm_FormClosing(sender As Object, e As FormClosingEventArgs) Handles Me.FormClosing
    End Sub

    ''' <summary>
    ''' Stays True until Load finishes, so the check changes made while building the tree do not
    ''' trigger propagation in AfterCheck.
    ''' </summary>
    Private NodeIniting As Boolean = True
    Private Sub SelectiveBusinessForm_Load(sender As Object, e As EventArgs) Handles Me.Load
        'Initializing Environment
        'Patch: Change form to system default font
        If IO.File.Exists(PF.PicResxPath & "App_Title.ico") Then Me.Icon = PF.FileToIconResx(PF.PicResxPath & "App_Title.ico")
        PF.ChangeFormControlsToSystemDefaultFont(Me)
        ChangeFormControlFontToSystemFortRateOrg(Me)

        Me.Text = strFormTitle
        Me.Label_SelectiveSyncTitle.Text = strFormText
        Me.Button_SelectiveSyncOK.Text = strButtonOK
        Me.Button_SelectiveSyncCancel.Text = strButtonCancel

        Me.TreeView_SelectiveSync.Nodes.Clear()
        ' Without a list there is nothing to show, so the dialog closes right after loading.
        If FolderList Is Nothing Then
            Me.Close()
        Else
            PNode = Me.TreeView_SelectiveSync.Nodes.Add(strRB_SelAll)
            Dim CNodes As TreeNodeCollection = PNode.Nodes
            PNode.Checked = True
            loadSelSyncRule()
            TreeView_SelectiveSync.ExpandAll()
        End If

        NodeIniting = False
    End Sub
    ''' <summary>
    ''' Adds or reuses one child per key prefix under the root, then sets the root to checked only
    ''' when all its children are checked.
    ''' </summary>
    Private Sub loadSelSyncRule()
        Dim i As Integer
        Dim CNodes As TreeNodeCollection = PNode.Nodes
        If FolderList.Count > 0 Then
            For i = 0 To FolderList.Count - 1
                Try
                    Dim key As String = FolderList.GetKey(i)
                    Dim keyary = key.Split(":")
                    ' Children are added with the prefix as their key, so this lookup finds a node
                    ' already created for an earlier key with the same prefix.
                    Dim fNode As TreeNode = CNodes.Item(keyary(0))
                    Dim Node As TreeNode
                    If fNode IsNot Nothing Then
                        Node = fNode
                    Else
                        Node = CNodes.Add(keyary(0), keyary(0))
                    End If
                    ' Tag "1" marks a folder node, and AfterCheck pushes such a node's state down
                    ' to its own children.
                    Node.Tag = "1"
                    ' The Try around each entry means a key or value that fails to convert skips
                    ' only that entry.
                    Node.Checked = FolderList.Item(FolderList.GetKey(i))
                Catch ex As Exception
                End Try
            Next
        Else
            PNode.Checked = True
        End If
        ' With no children the loop finds nothing unchecked, so the root stays checked.
        Dim uchk As Boolean = False
        Dim node0 As TreeNode
        For Each node0 In CNodes
            Try
                If node0.Checked = False Then uchk = True
            Catch ex As Exception
            End Try
        Next
        If uchk = True Then
            PNode.Checked = False
        Else
            PNode.Checked = True
        End If
    End Sub

    Private Sub Button_SelectiveSyncOK_Click(sender As Object, e As EventArgs) Handles Button_SelectiveSyncOK.Click
        If FolderList Is Nothing Then
        Else
            Try
                Dim CNodes As TreeNodeCollection = PNode.Nodes
                For Each Node As TreeNode In CNodes
                    Try
                        ' Writes to every key whose text before the first colon is the folder name.
                        For i As Integer = 0 To FolderList.Count - 1
                            If CStr(FolderList.GetKey(i)).Split(":"c)(0) = Node.Text Then FolderList.SetByIndex(i, Node.Checked)
                        Next
                    Catch ex As Exception
                    End Try
                Next
            Catch ex As Exception
            End Try
        End If
        ' Returns OK even when FolderList is Nothing and nothing was written.
        Me.DialogResult = DialogResult.OK
    End Sub
    Private Sub Button_SelectiveSyncCancel_Click(sender As Object, e As EventArgs) Handles Button_SelectiveSyncCancel.Click
        Me.DialogResult = DialogResult.Cancel
    End Sub
    ''' <summary>
    ''' Setting Checked inside the handler raises AfterCheck again, so nested calls return at once
    ''' and the outer call does all of the propagation itself.
    ''' </summary>
    Private NodeOPing As Boolean = False
    Private Sub TreeView_SelectiveSync_AfterCheck(sender As Object, e As TreeViewEventArgs) Handles TreeView_SelectiveSync.AfterCheck
        If NodeIniting Then Exit Sub
        If NodeOPing Then Exit Sub
        NodeOPing = True
        Try
            If e.Node.Tag = "1" Then
                Try
                    For Each Node As TreeNode In e.Node.Nodes
                        If Node.Checked <> e.Node.Checked Then Node.Checked = e.Node.Checked
                    Next
                Catch ex As Exception
                End Try
            ElseIf e.Node.Tag = "2" Then
                ' Within this branch PNode is a local holding the changed node's parent, not the
                ' root field.
                Dim PNode = e.Node.Parent
                Dim CanP As Boolean = True
                Dim CanU As Boolean = True
                Try
                    For Each Node As TreeNode In PNode.Nodes
                        If Node.Checked Then
                            CanU = False
                        Else
                            CanP = False
                        End If
                    Next
                Catch ex As Exception
                End Try
                If CanP Then PNode.Checked = True
                If CanU Then PNode.Checked = False
            End If
        Catch ex As Exception
        End Try
        Try
            ' Toggling the root copies its state to every child. Unchecking a child clears the
            ' root. Checking a child checks the root only when no sibling is left unchecked: with
            ' three folders and two already checked, checking the third checks the root.
            If e.Node Is PNode Then
                If PNode Is Nothing Then
                ElseIf PNode.Checked = True Then
                    For Each Node As TreeNode In PNode.Nodes
                        Try
                            Node.Checked = True
                        Catch ex As Exception
                        End Try
                    Next
                Else
                    For Each Node As TreeNode In PNode.Nodes
                        Try
                            Node.Checked = False
                        Catch ex As Exception
                        End Try
                    Next
                End If
            Else
                If PNode Is Nothing Then
                ElseIf e.Node.Checked = False Then
                    PNode.Checked = False
                Else
                    Dim CNodes As TreeNodeCollection = PNode.Nodes
                    Dim uchk As Boolean = False
                    For Each CNode As TreeNode In CNodes
                        Try
                            If CNode.Checked = False Then uchk = True
                        Catch ex As Exception
                        End Try
                    Next
                    If uchk = False Then PNode.Checked = True
                End If
            End If
        Catch ex As Exception
        End Try
        ' Each step above catches its own exceptions, so the guard is always cleared here.
        NodeOPing = False
    End Sub

    Private Sub TreeView_SelectiveSync_AfterCollapse(sender As Object, e As TreeViewEventArgs) Handles TreeView_SelectiveSync.AfterCollapse
        Try
            ' The root is expanded again straight after any collapse, so the folder list always
            ' stays visible.
            If e.Node Is PNode Then PNode.Expand()
        Catch ex As Exception
        End Try
    End Sub

End Class
End Namespace
