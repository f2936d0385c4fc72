Namespace EvbeRen
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class AdvForm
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
        Me.TabControl1 = New System.Windows.Forms.TabControl()
        Me.TabPage_SelSync = New System.Windows.Forms.TabPage()
        Me.Button_cancel = New System.Windows.Forms.Button()
        Me.Button_Adv = New System.Windows.Forms.Button()
        Me.TreeView_SelSync = New EvbeRen.MyTreeView()
        Me.Button_Save = New System.Windows.Forms.Button()
        Me.TabControl1.SuspendLayout()
        Me.TabPage_SelSync.SuspendLayout()
        Me.SuspendLayout()
        '
        'TabControl1
        '
        Me.TabControl1.Controls.Add(Me.TabPage_SelSync)
        Me.TabControl1.Font = New System.Drawing.Font("新細明體", 12.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(136, Byte))
        Me.TabControl1.Location = New System.Drawing.Point(1, 2)
        Me.TabControl1.Name = "TabControl1"
        Me.TabControl1.SelectedIndex = 0
        Me.TabControl1.Size = New System.Drawing.Size(622, 454)
        Me.TabControl1.TabIndex = 0
        '
        'TabPage_SelSync
        '
        Me.TabPage_SelSync.Controls.Add(Me.Button_cancel)
        Me.TabPage_SelSync.Controls.Add(Me.Button_Adv)
        Me.TabPage_SelSync.Controls.Add(Me.TreeView_SelSync)
        Me.TabPage_SelSync.Controls.Add(Me.Button_Save)
        Me.TabPage_SelSync.Location = New System.Drawing.Point(4, 26)
        Me.TabPage_SelSync.Name = "TabPage_SelSync"
        Me.TabPage_SelSync.Padding = New System.Windows.Forms.Padding(3)
        Me.TabPage_SelSync.Size = New System.Drawing.Size(614, 424)
        Me.TabPage_SelSync.TabIndex = 0
        Me.TabPage_SelSync.Text = "Select Sync"
        Me.TabPage_SelSync.UseVisualStyleBackColor = True
        '
        'Button_cancel
        '
        Me.Button_cancel.Location = New System.Drawing.Point(425, 389)
        Me.Button_cancel.Name = "Button_cancel"
        Me.Button_cancel.Size = New System.Drawing.Size(83, 29)
        Me.Button_cancel.TabIndex = 4
        Me.Button_cancel.Text = "Cancel"
        Me.Button_cancel.UseVisualStyleBackColor = True
        '
        'Button_Adv
        '
        Me.Button_Adv.Location = New System.Drawing.Point(22, 389)
        Me.Button_Adv.Name = "Button_Adv"
        Me.Button_Adv.Size = New System.Drawing.Size(83, 29)
        Me.Button_Adv.TabIndex = 3
        Me.Button_Adv.Text = "Adv"
        Me.Button_Adv.UseVisualStyleBackColor = True
        '
        'TreeView_SelSync
        '
        Me.TreeView_SelSync.CheckBoxes = True
        Me.TreeView_SelSync.Location = New System.Drawing.Point(22, 19)
        Me.TreeView_SelSync.Name = "TreeView_SelSync"
        Me.TreeView_SelSync.Size = New System.Drawing.Size(575, 364)
        Me.TreeView_SelSync.TabIndex = 2
        '
        'Button_Save
        '
        Me.Button_Save.Location = New System.Drawing.Point(514, 389)
        Me.Button_Save.Name = "Button_Save"
        Me.Button_Save.Size = New System.Drawing.Size(83, 29)
        Me.Button_Save.TabIndex = 1
        Me.Button_Save.Text = "Save"
        Me.Button_Save.UseVisualStyleBackColor = True
        '
        'AdvForm
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 12.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(625, 459)
        Me.Controls.Add(Me.TabControl1)
        Me.Name = "AdvForm"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "AdvForm"
        Me.TabControl1.ResumeLayout(False)
        Me.TabPage_SelSync.ResumeLayout(False)
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents TabControl1 As System.Windows.Forms.TabControl
    Friend WithEvents TabPage_SelSync As System.Windows.Forms.TabPage
    Friend WithEvents Button_Save As System.Windows.Forms.Button
    Friend WithEvents TreeView_SelSync As EvbeRen.MyTreeView
    Friend WithEvents Button_Adv As System.Windows.Forms.Button
    Friend WithEvents Button_cancel As System.Windows.Forms.Button
End Class
End Namespace
