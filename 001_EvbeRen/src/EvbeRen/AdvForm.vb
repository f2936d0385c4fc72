' Shows a server folder tree in a checkable tree view. On load the form creates PF and SAPI if
' they are still Nothing, then starts a timer whose first tick fills the tree one level deep. The
' Adv button refills it two levels deep, and the cancel button restarts the timer to reload it.
' Filling finds the sync folder ID, asks the server for folder-tree XML and turns each entry into
' a node titled with its decoded name. Checking or unchecking a node spreads to its ancestors and
' descendants, and the ChangeMode flag stops the check events that this raises from running the
' spread again.
Imports weldeBex

Namespace EvbeRen
Public Class AdvForm
    Private RootNode As TreeNode
    Private NodeCh1 As TreeNode
    ''' <summary>
    ''' Public so a caller can supply these before Load; Load only creates them when they are still
    ''' Nothing.
    ''' </summary>
    Public PF As PublicFunction
    Public SAPI As ServerAPI
    Private CheckCount As Integer = 0
    Private WithEvents Fill_Timer As Timer
    ''' <summary>
    ''' True while ChangeCheckMode is setting Checked on other nodes, so the AfterCheck events
    ''' raised by those changes are ignored.
    ''' </summary>
    Private ChangeMode As Boolean = False
    Private Sub AdvForm_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Try
            If PF Is Nothing Then
                ' Exceptions are swallowed, so PF can stay Nothing; the next line checks for that
                ' before using it.
                PF = PublicFunction.GetPF(200809170900, Application.StartupPath)
                PF.NowWorkingAP_ForResx = AP_Name
            End If
        Catch ex As Exception
        End Try
        If PF IsNot Nothing Then PF.ChangeFormControlsToSystemDefaultFont(Me)


        Try
            If SAPI Is Nothing Then
                SAPI = ServerAPI.GetServerAPI(PF, "")
            End If
        Catch ex As Exception
        End Try

        ' The first fill runs from the timer's tick, after Load has returned, and not inside Load
        ' itself.
        Fill_Timer = New Timer
        Fill_Timer.Interval = 100
        Fill_Timer.Enabled = True
        Fill_Timer.Start()
    End Sub

    Private Sub Button_Adv_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button_Adv.Click
        FillTreeView(2)
    End Sub

    Private Sub Fill_Timer_Tick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Fill_Timer.Tick
        ' Stopping first makes the timer fire once; the cancel button starts it again to reload at
        ' level 1.
        Fill_Timer.Stop()
        FillTreeView(1)
    End Sub
    Private Sub FillTreeView(ByVal level As Integer)
        Me.Cursor = Cursors.WaitCursor
        Try
            TreeView_SelSync.Nodes.Clear()


            Dim nodeNow As System.Xml.XmlNodeList = Nothing
            Dim nodeEntities As System.Xml.XmlNodeList = Nothing

            Dim TimeStart As Long = 0


            ' When not connected, Token(10) is called before any folder request; its return value
            ' is not kept here.
            If SAPI.IsConnected = False Then
                Dim token As String = SAPI.Token(10)
            End If
            Dim SelSyncDirID As String = ""
            Try
                ' Any failure in the lookup leaves the ID empty, and the check below then ends the
                ' fill with the tree left cleared.
                SelSyncDirID = SAPI.API_Propfind(PF.FolderID_SyncFolder, "MySyncFolder", ServerAPI.FItemType.FolderOnly).FID
            Catch ex As Exception

            End Try

            If Trim(SelSyncDirID & "") = "" Then
                Exit Try
            End If

            Dim xml As String = ""


            ' level sets the depth: 1 from the timer tick, 2 from the Adv button.
            xml = SAPI.API_FolderTree(SelSyncDirID, level)

            Try
                Dim xmlDoc As New System.Xml.XmlDocument
                xmlDoc.LoadXml(xml)
                ' Expected shape is tree/entries/entry, where each entry has folderid, display and
                ' an optional nested entries/entry. A missing folderid or display throws, and the
                ' catch below keeps the nodes built so far.
                Dim nodeTree As System.Xml.XmlNodeList = xmlDoc.SelectNodes("tree")
                If nodeTree.Count = 0 Then
                    Exit Try
                End If
                If nodeTree.Item(0).SelectNodes("entries").Count > 0 Then
                    Dim nodeEntries As System.Xml.XmlNodeList = nodeTree.Item(0).SelectNodes("entries").Item(0).SelectNodes("entry")
                    If nodeEntries.Count > 0 Then
                        Dim FolderID As String = ""
                        Dim Title As String = ""

                        Dim MaitainNode As TreeNode = Nothing
                        Dim MaitainNodeChild1 As TreeNode = Nothing

                        For i As Integer = 0 To nodeEntries.Count - 1
                            FolderID = nodeEntries.Item(i).SelectNodes("folderid").Item(0).InnerText
                            Title = nodeEntries.Item(i).SelectNodes("display").Item(0).InnerText
                            ' display holds Base64 of UTF-8 bytes; for example, "QUJD" becomes
                            ' "ABC".
                            Title = System.Text.UTF8Encoding.UTF8.GetString(System.Convert.FromBase64String(Title))
                            MaitainNode = TreeView_SelSync.Nodes.Add(FolderID, Title)
                            MaitainNode.Tag = FolderID
                            MaitainNode.ToolTipText = ""

                            Dim childnodeEntities As System.Xml.XmlNodeList = nodeEntries.Item(i).SelectNodes("entries")
                            If childnodeEntities.Count > 0 Then
                                ' Counts entries blocks, not child folders, so one block holding
                                ' three entry elements gives the tooltip "1".
                                MaitainNode.ToolTipText = childnodeEntities.Count
                                Dim childnodeEntries As System.Xml.XmlNodeList = childnodeEntities.Item(0).SelectNodes("entry")

                                If childnodeEntries.Count > 0 Then
                                    For j As Integer = 0 To childnodeEntries.Count - 1
                                        FolderID = childnodeEntries.Item(j).SelectNodes("folderid").Item(0).InnerText
                                        Title = childnodeEntries.Item(j).SelectNodes("display").Item(0).InnerText
                                        Title = System.Text.UTF8Encoding.UTF8.GetString(System.Convert.FromBase64String(Title))
                                        MaitainNodeChild1 = MaitainNode.Nodes.Add(FolderID, Title)
                                        MaitainNodeChild1.Tag = FolderID
                                        MaitainNodeChild1.ToolTipText = ""
                                    Next

                                End If
                            Else
                                MaitainNode.ToolTipText = "0"
                            End If

                        Next

                    End If
                End If

            Catch ex As Exception
            End Try



        Catch ex As Exception

        End Try
        Me.Cursor = Cursors.Default
    End Sub


    Private Sub TreeView_SelSync_AfterCheck(ByVal sender As Object, ByVal e As System.Windows.Forms.TreeViewEventArgs) Handles TreeView_SelSync.AfterCheck

        If ChangeMode Then
        Else
            ChangeMode = True
            Try
                ' The upward pass runs first, then the downward pass. Checking a node checks every
                ' ancestor and descendant, and unchecking one also unchecks its ancestors even
                ' when they still have checked siblings.
                ChangeCheckMode(e.Node, True, e.Node.Checked, True)
            Catch ex As Exception

            End Try
            Try
                ChangeCheckMode(e.Node, False, e.Node.Checked, True)
            Catch ex As Exception

            End Try
            ChangeMode = False
        End If

    End Sub

    Private Sub TreeView_SelSync_BeforeCheck(ByVal sender As Object, ByVal e As System.Windows.Forms.TreeViewCancelEventArgs) Handles TreeView_SelSync.BeforeCheck

        ' Cancels the toggle for any node whose Tag is "N". Tags set here are folder IDs, so this
        ' matches only a folder whose ID is "N".
        If e.Node.Tag = "N" Then
            e.Cancel = True
            Exit Sub
        End If

    End Sub

    ''' <summary>
    ''' isFirst is True only for the node that raised the event, because the user has already set
    ''' its Checked. Going up, the recursion reaches the root first and sets nodes on the way back,
    ''' root first. Going down, each node is set after all of its descendants.
    ''' </summary>
    Private Sub ChangeCheckMode(ByVal StartNode As TreeNode, ByVal isUp As Boolean, ByVal CheckIt As Boolean, Optional ByVal isFirst As Boolean = False)
        If isUp Then
            If Not StartNode.Parent Is Nothing Then
                ChangeCheckMode(StartNode.Parent, isUp, CheckIt)
            End If
        Else
            For Each kid As TreeNode In StartNode.Nodes
                ChangeCheckMode(kid, isUp, CheckIt)
            Next
        End If
        If isFirst = False Then
            StartNode.Checked = CheckIt
        End If

    End Sub

    Private Sub Button_Save_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button_Save.Click
        Me.Enabled = False


        Try
        Catch ex As Exception
        End Try


        Me.Enabled = True
    End Sub

    Private Sub Button1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button_cancel.Click
        Fill_Timer.Start()
    End Sub

    Private Function GetXmlFromTreeView(ByVal TV As MyTreeView) As String
        GetXmlFromTreeView = ""
        For Each nd As TreeNode In TV.Nodes



        Next
    End Function
End Class

Public Class MyTreeView : Inherits System.Windows.Forms.TreeView
    Protected Overrides Sub WndProc(ByRef m As System.Windows.Forms.Message)
        ' Messages with code 515 get a zero result and never reach the base TreeView, so it does
        ' not act on them.
        If m.Msg = 515 Then
            m.Result = IntPtr.Zero
        Else
            MyBase.WndProc(m)
        End If
    End Sub
End Class

End Namespace
