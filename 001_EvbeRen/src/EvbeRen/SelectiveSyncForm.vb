' Shows a dialog where the user ticks which folders to sync, using caption strings and a
' FolderList of folder name to Boolean that the caller sets before showing it. Load builds a tree
' with one root node for the select-all caption and one child per list key, then closes the form
' if no list was given. AfterCheck keeps root and children in step, guarded by two flags. OK
' writes each child's tick back into the same FolderList and returns DialogResult.OK; Cancel
' returns without writing.
Imports System.IO
Imports weldeBex.PublicFunction

Namespace EvbeRen
Public Class SelectiveSyncForm

    Public strFormTitle As String = ""
    Public strFormText As String = ""
    Public strButtonOK As String = ""
    Public strButtonCancel As String = ""
    Public strRB_SelAll As String = ""
    Public strRB_SelSync As String = ""

    ''' <summary>
    ''' Keys are the folder names shown as child nodes; values are read as Booleans for their
    ''' initial ticks.
    ''' </summary>
    Public FolderList As SortedList

    Dim PNode As TreeNode
    ''' <summary>
    ''' Stays True until Load ends, so the Checked values set while building the tree skip the
    ''' cascading logic in AfterCheck.
    ''' </summary>
    Dim NodeIniting As Boolean = True
    ''' <summary>
    ''' Setting Checked inside AfterCheck raises AfterCheck again; this flag makes those nested
    ''' calls return at once.
    ''' </summary>
    Dim NodeOPing As Boolean = False

    Private Sub SelectiveSyncForm_FormClosing(sender As Object, e As FormClosingEventArgs) Handles MyBase.FormClosing

    End Sub

    Private Sub SelectiveSyncForm_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        If File.Exists(PF.PicResxPath & "App_Title.ico") Then Me.Icon = PF.FileToIconResx(PF.PicResxPath & "App_Title.ico")

        Call PF.ChangeFormControlsToSystemDefaultFont(Me)
        Call ChangeFormControlFontToSystemFortRateOrg(Me)

        Dim i As Integer

        Me.Text = Me.strFormTitle
        Me.Label_SelectiveSyncTitle.Text = Me.strFormText
        Me.Button_SelectiveSyncOK.Text = Me.strButtonOK
        Me.Button_SelectiveSyncCancel.Text = Me.strButtonCancel

        If Me.FolderList Is Nothing Then
            Call PF.debugLog2("SelectiveSyncForm_Load", "FolderList Is Nothing", LogLevel.Normal)
            Me.Close()
        Else

            Me.TreeView_SelectiveSync.Nodes.Clear()
            PNode = Me.TreeView_SelectiveSync.Nodes.Add(Me.strRB_SelAll)
            With PNode.Nodes
                PNode.Checked = True
                ' The root starts ticked and is unticked if any value is False, so {A:True,
                ' B:False} gives an unticked root, A ticked and B unticked. An empty list leaves a
                ' ticked root with no children.
                If Me.FolderList.Count > 0 Then

                    For i = 0 To Me.FolderList.Count - 1
                        If Not CBool(Me.FolderList.Item(Me.FolderList.GetKey(i))) Then
                            PNode.Checked = False
                        End If
                    Next
                    For i = 0 To Me.FolderList.Count - 1
                        Dim childNode As TreeNode = .Add(Me.FolderList.GetKey(i))
                        ' The Object value from the list is converted to Boolean here.
                        childNode.Checked = Me.FolderList.Item(Me.FolderList.GetKey(i))
                    Next
                Else
                    PNode.Checked = True
                End If

            End With

            Me.TreeView_SelectiveSync.ExpandAll()

        End If


        NodeIniting = False


    End Sub

    Private Sub Button_SelectiveSyncOK_Click(sender As Object, e As EventArgs) Handles Button_SelectiveSyncOK.Click
        Try
            For Each childNode As TreeNode In Me.PNode.Nodes
                Try
                    ' Child text is the list key, so each assignment replaces the existing entry
                    ' for that folder.
                    Me.FolderList.Item(childNode.Text) = childNode.Checked
                Catch ex As Exception

                End Try
            Next
        Catch ex As Exception

        End Try

        Me.DialogResult = DialogResult.OK
    End Sub

    Private Sub Button_SelectiveSyncCancel_Click(sender As Object, e As EventArgs) Handles Button_SelectiveSyncCancel.Click
        Me.DialogResult = DialogResult.Cancel
    End Sub

    Private Sub TreeView_SelectiveSync_AfterCheck(sender As Object, e As TreeViewEventArgs) Handles TreeView_SelectiveSync.AfterCheck
        If NodeIniting Then Return
        If NodeOPing Then Return
        NodeOPing = True
        Try

            If e.Node Is PNode Then
                If PNode Is Nothing Then Exit Try
                ' Toggling the root pushes the same state onto every child.
                If PNode.Checked Then
                    For Each b As TreeNode In PNode.Nodes
                        Try
                            b.Checked = True
                        Catch ex As Exception

                        End Try
                    Next
                Else
                    For Each b As TreeNode In PNode.Nodes
                        Try
                            b.Checked = False
                        Catch ex As Exception

                        End Try
                    Next
                End If
            Else
                If PNode Is Nothing Then Exit Try
                ' Unticking any child unticks the root. Ticking a child re-ticks the root only
                ' when no child is left unticked; isAllC is set as soon as one unticked child is
                ' found.
                If Not e.Node.Checked Then
                    PNode.Checked = False
                Else
                    Dim isAllC As Boolean = False
                    For Each b As TreeNode In PNode.Nodes
                        Try
                            If Not b.Checked Then isAllC = True
                        Catch ex As Exception

                        End Try

                    Next
                    If Not isAllC Then PNode.Checked = True
                End If
            End If

        Catch ex As Exception

        End Try
        ' Reset after the Try, so a caught exception still leaves later checks working.
        NodeOPing = False
    End Sub

    Private Sub TreeView_SelectiveSync_AfterCollapse(sender As Object, e As TreeViewEventArgs) Handles TreeView_SelectiveSync.AfterCollapse

        Try
            ' A collapse of the root is undone at once, so the folder list stays visible.
            If e.Node Is PNode Then
                PNode.Expand()
            End If
        Catch ex As Exception

        End Try

    End Sub
End Class
End Namespace
