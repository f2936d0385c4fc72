Namespace EvbeRen
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class RemoveBackupPCForm
    Inherits System.Windows.Forms.Form

    'Form 覆寫 Dispose 以清除元件清單。
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        Try
            If disposing AndAlso components IsNot Nothing Then
                components.Dispose()
            End If
        Finally
            MyBase.Dispose(disposing)
        End Try
    End Sub

    '為 Windows Form 設計工具的必要項
    Private components As System.ComponentModel.IContainer

    '注意: 以下為 Windows Form 設計工具所需的程序
    '可以使用 Windows Form 設計工具進行修改。
    '請不要使用程式碼編輯器進行修改。
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Dim TreeNode2 As System.Windows.Forms.TreeNode = New System.Windows.Forms.TreeNode("Node1")
        Dim TreeNode3 As System.Windows.Forms.TreeNode = New System.Windows.Forms.TreeNode("Node2")
        Dim TreeNode4 As System.Windows.Forms.TreeNode = New System.Windows.Forms.TreeNode("Node3")
        Dim TreeNode5 As System.Windows.Forms.TreeNode = New System.Windows.Forms.TreeNode("Node0", New System.Windows.Forms.TreeNode() {TreeNode2, TreeNode3, TreeNode4})
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(RemoveBackupPCForm))
        Me.Label_RemoveBackupPCTitle = New System.Windows.Forms.Label()
        Me.Button_RemoveBackupPCCancel = New System.Windows.Forms.Button()
        Me.Button_RemoveBackupPCOK = New System.Windows.Forms.Button()
        Me.TreeView_RemoveBackupPC = New System.Windows.Forms.TreeView()
        Me.ImageList1 = New System.Windows.Forms.ImageList(Me.components)
        Me.SuspendLayout()
        '
        'Label_RemoveBackupPCTitle
        '
        Me.Label_RemoveBackupPCTitle.Font = New System.Drawing.Font("微軟正黑體", 12.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Pixel)
        Me.Label_RemoveBackupPCTitle.ForeColor = System.Drawing.SystemColors.ControlText
        Me.Label_RemoveBackupPCTitle.Location = New System.Drawing.Point(12, 14)
        Me.Label_RemoveBackupPCTitle.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.Label_RemoveBackupPCTitle.Name = "Label_RemoveBackupPCTitle"
        Me.Label_RemoveBackupPCTitle.Size = New System.Drawing.Size(420, 230)
        Me.Label_RemoveBackupPCTitle.TabIndex = 75
        Me.Label_RemoveBackupPCTitle.Text = "The number of PCs to back up has been over the upper limit." & Global.Microsoft.VisualBasic.ChrW(10) & "The backup servic" &
    "e supports only up to %value% PCs." & Global.Microsoft.VisualBasic.ChrW(10) & "Please delete an existed backup PC from Drive " &
    "before creating a new one."
        '
        'Button_RemoveBackupPCCancel
        '
        Me.Button_RemoveBackupPCCancel.BackColor = System.Drawing.Color.FromArgb(CType(CType(35, Byte), Integer), CType(CType(80, Byte), Integer), CType(CType(173, Byte), Integer))
        Me.Button_RemoveBackupPCCancel.BackgroundImageLayout = System.Windows.Forms.ImageLayout.Center
        Me.Button_RemoveBackupPCCancel.FlatAppearance.BorderSize = 0
        Me.Button_RemoveBackupPCCancel.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.Button_RemoveBackupPCCancel.Font = New System.Drawing.Font("微軟正黑體", 12.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Pixel)
        Me.Button_RemoveBackupPCCancel.ForeColor = System.Drawing.Color.White
        Me.Button_RemoveBackupPCCancel.Location = New System.Drawing.Point(15, 666)
        Me.Button_RemoveBackupPCCancel.Margin = New System.Windows.Forms.Padding(4, 5, 4, 5)
        Me.Button_RemoveBackupPCCancel.Name = "Button_RemoveBackupPCCancel"
        Me.Button_RemoveBackupPCCancel.Size = New System.Drawing.Size(202, 50)
        Me.Button_RemoveBackupPCCancel.TabIndex = 74
        Me.Button_RemoveBackupPCCancel.Text = "Cancel"
        Me.Button_RemoveBackupPCCancel.UseVisualStyleBackColor = False
        '
        'Button_RemoveBackupPCOK
        '
        Me.Button_RemoveBackupPCOK.BackColor = System.Drawing.Color.FromArgb(CType(CType(35, Byte), Integer), CType(CType(80, Byte), Integer), CType(CType(173, Byte), Integer))
        Me.Button_RemoveBackupPCOK.BackgroundImageLayout = System.Windows.Forms.ImageLayout.Center
        Me.Button_RemoveBackupPCOK.FlatAppearance.BorderSize = 0
        Me.Button_RemoveBackupPCOK.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.Button_RemoveBackupPCOK.Font = New System.Drawing.Font("微軟正黑體", 12.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Pixel)
        Me.Button_RemoveBackupPCOK.ForeColor = System.Drawing.Color.White
        Me.Button_RemoveBackupPCOK.Location = New System.Drawing.Point(222, 666)
        Me.Button_RemoveBackupPCOK.Margin = New System.Windows.Forms.Padding(4, 5, 4, 5)
        Me.Button_RemoveBackupPCOK.Name = "Button_RemoveBackupPCOK"
        Me.Button_RemoveBackupPCOK.Size = New System.Drawing.Size(202, 50)
        Me.Button_RemoveBackupPCOK.TabIndex = 73
        Me.Button_RemoveBackupPCOK.Text = "OK"
        Me.Button_RemoveBackupPCOK.UseVisualStyleBackColor = False
        '
        'TreeView_RemoveBackupPC
        '
        Me.TreeView_RemoveBackupPC.Font = New System.Drawing.Font("微軟正黑體", 12.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Pixel)
        Me.TreeView_RemoveBackupPC.FullRowSelect = True
        Me.TreeView_RemoveBackupPC.HideSelection = False
        Me.TreeView_RemoveBackupPC.ImageIndex = 0
        Me.TreeView_RemoveBackupPC.ImageList = Me.ImageList1
        Me.TreeView_RemoveBackupPC.Location = New System.Drawing.Point(9, 256)
        Me.TreeView_RemoveBackupPC.Margin = New System.Windows.Forms.Padding(4, 5, 4, 5)
        Me.TreeView_RemoveBackupPC.Name = "TreeView_RemoveBackupPC"
        TreeNode2.Name = "Node1"
        TreeNode2.Text = "Node1"
        TreeNode3.Name = "Node2"
        TreeNode3.Text = "Node2"
        TreeNode4.Name = "Node3"
        TreeNode4.Text = "Node3"
        TreeNode5.Name = "Node0"
        TreeNode5.Text = "Node0"
        Me.TreeView_RemoveBackupPC.Nodes.AddRange(New System.Windows.Forms.TreeNode() {TreeNode5})
        Me.TreeView_RemoveBackupPC.SelectedImageIndex = 0
        Me.TreeView_RemoveBackupPC.Size = New System.Drawing.Size(423, 398)
        Me.TreeView_RemoveBackupPC.TabIndex = 72
        '
        'ImageList1
        '
        Me.ImageList1.ImageStream = CType(resources.GetObject("ImageList1.ImageStream"), System.Windows.Forms.ImageListStreamer)
        Me.ImageList1.TransparentColor = System.Drawing.Color.Transparent
        Me.ImageList1.Images.SetKeyName(0, "system.backup.root.computer.ico")
        '
        'RemoveBackupPCForm
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(120.0!, 120.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.None
        Me.BackColor = System.Drawing.Color.White
        Me.ClientSize = New System.Drawing.Size(441, 729)
        Me.Controls.Add(Me.Label_RemoveBackupPCTitle)
        Me.Controls.Add(Me.Button_RemoveBackupPCCancel)
        Me.Controls.Add(Me.Button_RemoveBackupPCOK)
        Me.Controls.Add(Me.TreeView_RemoveBackupPC)
        Me.Font = New System.Drawing.Font("新細明體", 9.0!)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.Margin = New System.Windows.Forms.Padding(4, 5, 4, 5)
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "RemoveBackupPCForm"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "BRIVERIA WebStorage Sync"
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents Label_RemoveBackupPCTitle As Label
    Friend WithEvents Button_RemoveBackupPCCancel As Button
    Friend WithEvents Button_RemoveBackupPCOK As Button
    Friend WithEvents TreeView_RemoveBackupPC As TreeView
    Friend WithEvents ImageList1 As ImageList
End Class
End Namespace
