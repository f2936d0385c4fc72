Namespace EvbeRen
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class SelectiveTeamForm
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

    '注意:  以下為 Windows Form 設計工具所需的程序
    '可以使用 Windows Form 設計工具進行修改。
    '請不要使用程式碼編輯器進行修改。
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Dim TreeNode1 As System.Windows.Forms.TreeNode = New System.Windows.Forms.TreeNode("Node1")
        Dim TreeNode2 As System.Windows.Forms.TreeNode = New System.Windows.Forms.TreeNode("Node2")
        Dim TreeNode3 As System.Windows.Forms.TreeNode = New System.Windows.Forms.TreeNode("Node3")
        Dim TreeNode4 As System.Windows.Forms.TreeNode = New System.Windows.Forms.TreeNode("Node0", New System.Windows.Forms.TreeNode() {TreeNode1, TreeNode2, TreeNode3})
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(SelectiveTeamForm))
        Me.Label_SelectiveSyncTitle = New System.Windows.Forms.Label()
        Me.Button_SelectiveSyncCancel = New System.Windows.Forms.Button()
        Me.Button_SelectiveSyncOK = New System.Windows.Forms.Button()
        Me.TreeView_SelectiveSync = New System.Windows.Forms.TreeView()
        Me.SuspendLayout()
        '
        'Label_SelectiveSyncTitle
        '
        Me.Label_SelectiveSyncTitle.Font = New System.Drawing.Font("微軟正黑體", 12.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Pixel)
        Me.Label_SelectiveSyncTitle.ForeColor = System.Drawing.SystemColors.ControlText
        Me.Label_SelectiveSyncTitle.Location = New System.Drawing.Point(11, 10)
        Me.Label_SelectiveSyncTitle.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.Label_SelectiveSyncTitle.Name = "Label_SelectiveSyncTitle"
        Me.Label_SelectiveSyncTitle.Size = New System.Drawing.Size(650, 140)
        Me.Label_SelectiveSyncTitle.TabIndex = 75
        Me.Label_SelectiveSyncTitle.Text = "relocating MySyncFolder requires ALL items complete syncing to web server. It wil" &
    "l takes a while to completion. "
        '
        'Button_SelectiveSyncCancel
        '
        Me.Button_SelectiveSyncCancel.BackColor = System.Drawing.Color.FromArgb(CType(CType(35, Byte), Integer), CType(CType(80, Byte), Integer), CType(CType(173, Byte), Integer))
        Me.Button_SelectiveSyncCancel.BackgroundImageLayout = System.Windows.Forms.ImageLayout.Center
        Me.Button_SelectiveSyncCancel.FlatAppearance.BorderSize = 0
        Me.Button_SelectiveSyncCancel.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.Button_SelectiveSyncCancel.Font = New System.Drawing.Font("微軟正黑體", 12.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Pixel)
        Me.Button_SelectiveSyncCancel.ForeColor = System.Drawing.Color.White
        Me.Button_SelectiveSyncCancel.Location = New System.Drawing.Point(161, 498)
        Me.Button_SelectiveSyncCancel.Margin = New System.Windows.Forms.Padding(4)
        Me.Button_SelectiveSyncCancel.Name = "Button_SelectiveSyncCancel"
        Me.Button_SelectiveSyncCancel.Size = New System.Drawing.Size(174, 38)
        Me.Button_SelectiveSyncCancel.TabIndex = 74
        Me.Button_SelectiveSyncCancel.Text = "Cancel"
        Me.Button_SelectiveSyncCancel.UseVisualStyleBackColor = False
        '
        'Button_SelectiveSyncOK
        '
        Me.Button_SelectiveSyncOK.BackColor = System.Drawing.Color.FromArgb(CType(CType(35, Byte), Integer), CType(CType(80, Byte), Integer), CType(CType(173, Byte), Integer))
        Me.Button_SelectiveSyncOK.BackgroundImageLayout = System.Windows.Forms.ImageLayout.Center
        Me.Button_SelectiveSyncOK.FlatAppearance.BorderSize = 0
        Me.Button_SelectiveSyncOK.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.Button_SelectiveSyncOK.Font = New System.Drawing.Font("微軟正黑體", 12.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Pixel)
        Me.Button_SelectiveSyncOK.ForeColor = System.Drawing.Color.White
        Me.Button_SelectiveSyncOK.Location = New System.Drawing.Point(340, 498)
        Me.Button_SelectiveSyncOK.Margin = New System.Windows.Forms.Padding(4)
        Me.Button_SelectiveSyncOK.Name = "Button_SelectiveSyncOK"
        Me.Button_SelectiveSyncOK.Size = New System.Drawing.Size(174, 38)
        Me.Button_SelectiveSyncOK.TabIndex = 73
        Me.Button_SelectiveSyncOK.Text = "OK"
        Me.Button_SelectiveSyncOK.UseVisualStyleBackColor = False
        '
        'TreeView_SelectiveSync
        '
        Me.TreeView_SelectiveSync.CheckBoxes = True
        Me.TreeView_SelectiveSync.Font = New System.Drawing.Font("微軟正黑體", 12.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Pixel)
        Me.TreeView_SelectiveSync.Location = New System.Drawing.Point(18, 160)
        Me.TreeView_SelectiveSync.Margin = New System.Windows.Forms.Padding(4)
        Me.TreeView_SelectiveSync.Name = "TreeView_SelectiveSync"
        TreeNode1.Name = "Node1"
        TreeNode1.Text = "Node1"
        TreeNode2.Name = "Node2"
        TreeNode2.Text = "Node2"
        TreeNode3.Name = "Node3"
        TreeNode3.Text = "Node3"
        TreeNode4.Name = "Node0"
        TreeNode4.Text = "Node0"
        Me.TreeView_SelectiveSync.Nodes.AddRange(New System.Windows.Forms.TreeNode() {TreeNode4})
        Me.TreeView_SelectiveSync.Size = New System.Drawing.Size(636, 330)
        Me.TreeView_SelectiveSync.TabIndex = 72
        '
        'SelectiveTeamForm
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(120.0!, 120.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.None
        Me.BackColor = System.Drawing.Color.White
        Me.ClientSize = New System.Drawing.Size(676, 546)
        Me.Controls.Add(Me.Label_SelectiveSyncTitle)
        Me.Controls.Add(Me.Button_SelectiveSyncCancel)
        Me.Controls.Add(Me.Button_SelectiveSyncOK)
        Me.Controls.Add(Me.TreeView_SelectiveSync)
        Me.Font = New System.Drawing.Font("新細明體", 9.0!)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.Margin = New System.Windows.Forms.Padding(4)
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "SelectiveTeamForm"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "BRIVERIA WebStorage Sync"
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents Label_SelectiveSyncTitle As Label
    Friend WithEvents Button_SelectiveSyncCancel As Button
    Friend WithEvents Button_SelectiveSyncOK As Button
    Friend WithEvents TreeView_SelectiveSync As TreeView
End Class
End Namespace
