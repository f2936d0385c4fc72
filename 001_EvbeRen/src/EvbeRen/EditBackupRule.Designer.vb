Imports LidorSystems

Namespace EvbeRen
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()>
Partial Class EditBackupRule
    Inherits System.Windows.Forms.Form

    'Form 覆寫 Dispose 以清除元件清單。
    <System.Diagnostics.DebuggerNonUserCode()>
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
    <System.Diagnostics.DebuggerStepThrough()>
    Private Sub InitializeComponent()
        Dim ListViewColorStyle2 As IntegralUI.Lists.Style.ListViewColorStyle = New IntegralUI.Lists.Style.ListViewColorStyle()
        Dim ListViewColumn4 As IntegralUI.Lists.ListViewColumn = New IntegralUI.Lists.ListViewColumn()
        Dim ListColumnColorStyle3 As IntegralUI.Lists.Style.ListColumnColorStyle = New IntegralUI.Lists.Style.ListColumnColorStyle()
        Dim ListColumnColorStyle4 As IntegralUI.Lists.Style.ListColumnColorStyle = New IntegralUI.Lists.Style.ListColumnColorStyle()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(EditBackupRule))
        Me.Label_EditBackupRule = New System.Windows.Forms.Label()
        Me.Button_Cancel = New System.Windows.Forms.Button()
        Me.Button_OK = New System.Windows.Forms.Button()
        Me.ListView_Rules = New IntegralUI.Lists.ListView()
        Me.Button_Delete = New System.Windows.Forms.Button()
        Me.Button_Add = New System.Windows.Forms.Button()
        Me.FolderBrowserDialog1 = New System.Windows.Forms.FolderBrowserDialog()
        Me.OpenFileDialog1 = New System.Windows.Forms.OpenFileDialog()
        CType(Me.ListView_Rules, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'Label_EditBackupRule
        '
        Me.Label_EditBackupRule.Font = New System.Drawing.Font("微軟正黑體", 12.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Pixel)
        Me.Label_EditBackupRule.ForeColor = System.Drawing.Color.Black
        Me.Label_EditBackupRule.Location = New System.Drawing.Point(32, 11)
        Me.Label_EditBackupRule.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.Label_EditBackupRule.Name = "Label_EditBackupRule"
        Me.Label_EditBackupRule.Size = New System.Drawing.Size(656, 54)
        Me.Label_EditBackupRule.TabIndex = 75
        Me.Label_EditBackupRule.Text = "您可以依照個人的喜好，來決定使用介面所顯示的語言。......"
        '
        'Button_Cancel
        '
        Me.Button_Cancel.BackColor = System.Drawing.Color.FromArgb(CType(CType(35, Byte), Integer), CType(CType(80, Byte), Integer), CType(CType(173, Byte), Integer))
        Me.Button_Cancel.BackgroundImageLayout = System.Windows.Forms.ImageLayout.Center
        Me.Button_Cancel.FlatAppearance.BorderSize = 0
        Me.Button_Cancel.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.Button_Cancel.Font = New System.Drawing.Font("微軟正黑體", 12.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Pixel)
        Me.Button_Cancel.ForeColor = System.Drawing.Color.White
        Me.Button_Cancel.Location = New System.Drawing.Point(444, 381)
        Me.Button_Cancel.Margin = New System.Windows.Forms.Padding(4)
        Me.Button_Cancel.Name = "Button_Cancel"
        Me.Button_Cancel.Size = New System.Drawing.Size(130, 38)
        Me.Button_Cancel.TabIndex = 74
        Me.Button_Cancel.Text = "Cancel"
        Me.Button_Cancel.UseVisualStyleBackColor = False
        '
        'Button_OK
        '
        Me.Button_OK.BackColor = System.Drawing.Color.FromArgb(CType(CType(35, Byte), Integer), CType(CType(80, Byte), Integer), CType(CType(173, Byte), Integer))
        Me.Button_OK.BackgroundImageLayout = System.Windows.Forms.ImageLayout.Center
        Me.Button_OK.FlatAppearance.BorderSize = 0
        Me.Button_OK.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.Button_OK.Font = New System.Drawing.Font("微軟正黑體", 12.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Pixel)
        Me.Button_OK.ForeColor = System.Drawing.Color.White
        Me.Button_OK.Location = New System.Drawing.Point(580, 381)
        Me.Button_OK.Margin = New System.Windows.Forms.Padding(4)
        Me.Button_OK.Name = "Button_OK"
        Me.Button_OK.Size = New System.Drawing.Size(130, 38)
        Me.Button_OK.TabIndex = 73
        Me.Button_OK.Text = "OK"
        Me.Button_OK.UseVisualStyleBackColor = False
        '
        'ListView_Rules
        '
        ListViewColorStyle2.BorderColor = System.Drawing.Color.FromArgb(CType(CType(204, Byte), Integer), CType(CType(204, Byte), Integer), CType(CType(204, Byte), Integer))
        ListViewColorStyle2.FixedBorderColor = System.Drawing.Color.FromArgb(CType(CType(204, Byte), Integer), CType(CType(204, Byte), Integer), CType(CType(204, Byte), Integer))
        Me.ListView_Rules.ColorStyle = ListViewColorStyle2
        ListViewColumn4.HeaderText = "Backed up rules"
        ListViewColumn4.Width = 514
        Me.ListView_Rules.Columns.AddRange(New Object() {ListViewColumn4})
        Me.ListView_Rules.ContentPanel.BackColor = System.Drawing.Color.Transparent
        Me.ListView_Rules.ContentPanel.Location = New System.Drawing.Point(3, 3)
        Me.ListView_Rules.ContentPanel.Margin = New System.Windows.Forms.Padding(5)
        Me.ListView_Rules.ContentPanel.Name = ""
        Me.ListView_Rules.ContentPanel.Size = New System.Drawing.Size(646, 220)
        Me.ListView_Rules.ContentPanel.TabIndex = 3
        Me.ListView_Rules.ContentPanel.TabStop = False
        Me.ListView_Rules.Cursor = System.Windows.Forms.Cursors.Default
        Me.ListView_Rules.Footer = False
        Me.ListView_Rules.Location = New System.Drawing.Point(36, 84)
        Me.ListView_Rules.Margin = New System.Windows.Forms.Padding(4)
        Me.ListView_Rules.Name = "ListView_Rules"
        ListColumnColorStyle3.HeaderColor = System.Drawing.Color.FromArgb(CType(CType(227, Byte), Integer), CType(CType(235, Byte), Integer), CType(CType(235, Byte), Integer))
        ListColumnColorStyle3.HeaderFadeColor = System.Drawing.Color.FromArgb(CType(CType(227, Byte), Integer), CType(CType(235, Byte), Integer), CType(CType(235, Byte), Integer))
        ListColumnColorStyle3.HeaderTextColor = System.Drawing.Color.FromArgb(CType(CType(51, Byte), Integer), CType(CType(51, Byte), Integer), CType(CType(51, Byte), Integer))
        Me.ListView_Rules.NormalColumnStyle = ListColumnColorStyle3
        ListColumnColorStyle4.HeaderColor = System.Drawing.Color.FromArgb(CType(CType(227, Byte), Integer), CType(CType(235, Byte), Integer), CType(CType(235, Byte), Integer))
        ListColumnColorStyle4.HeaderFadeColor = System.Drawing.Color.FromArgb(CType(CType(227, Byte), Integer), CType(CType(235, Byte), Integer), CType(CType(235, Byte), Integer))
        ListColumnColorStyle4.HeaderTextColor = System.Drawing.Color.FromArgb(CType(CType(51, Byte), Integer), CType(CType(51, Byte), Integer), CType(CType(51, Byte), Integer))
        Me.ListView_Rules.SelectedColumnStyle = ListColumnColorStyle4
        Me.ListView_Rules.Size = New System.Drawing.Size(652, 226)
        Me.ListView_Rules.TabIndex = 78
        '
        'Button_Delete
        '
        Me.Button_Delete.BackColor = System.Drawing.Color.FromArgb(CType(CType(35, Byte), Integer), CType(CType(80, Byte), Integer), CType(CType(173, Byte), Integer))
        Me.Button_Delete.Enabled = False
        Me.Button_Delete.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.Button_Delete.Font = New System.Drawing.Font("微軟正黑體", 12.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Pixel)
        Me.Button_Delete.ForeColor = System.Drawing.Color.White
        Me.Button_Delete.Location = New System.Drawing.Point(39, 314)
        Me.Button_Delete.Margin = New System.Windows.Forms.Padding(4)
        Me.Button_Delete.Name = "Button_Delete"
        Me.Button_Delete.Size = New System.Drawing.Size(316, 32)
        Me.Button_Delete.TabIndex = 77
        Me.Button_Delete.Text = "Delete"
        Me.Button_Delete.UseVisualStyleBackColor = False
        '
        'Button_Add
        '
        Me.Button_Add.BackColor = System.Drawing.Color.FromArgb(CType(CType(35, Byte), Integer), CType(CType(80, Byte), Integer), CType(CType(173, Byte), Integer))
        Me.Button_Add.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.Button_Add.Font = New System.Drawing.Font("微軟正黑體", 12.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Pixel)
        Me.Button_Add.ForeColor = System.Drawing.Color.White
        Me.Button_Add.Location = New System.Drawing.Point(366, 314)
        Me.Button_Add.Margin = New System.Windows.Forms.Padding(4)
        Me.Button_Add.Name = "Button_Add"
        Me.Button_Add.Size = New System.Drawing.Size(316, 32)
        Me.Button_Add.TabIndex = 76
        Me.Button_Add.Text = "Add"
        Me.Button_Add.UseVisualStyleBackColor = False
        '
        'OpenFileDialog1
        '
        Me.OpenFileDialog1.FileName = "OpenFileDialog1"
        '
        'EditBackupRule
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(120.0!, 120.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.None
        Me.BackColor = System.Drawing.Color.White
        Me.ClientSize = New System.Drawing.Size(729, 440)
        Me.Controls.Add(Me.ListView_Rules)
        Me.Controls.Add(Me.Button_Delete)
        Me.Controls.Add(Me.Button_Add)
        Me.Controls.Add(Me.Label_EditBackupRule)
        Me.Controls.Add(Me.Button_Cancel)
        Me.Controls.Add(Me.Button_OK)
        Me.Font = New System.Drawing.Font("新細明體", 9.0!)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.Margin = New System.Windows.Forms.Padding(4)
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "EditBackupRule"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "BRIVERIA WebStorage Sync"
        CType(Me.ListView_Rules, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)

    End Sub

    Friend WithEvents Label_EditBackupRule As Label
    Friend WithEvents Button_Cancel As Button
    Friend WithEvents Button_OK As Button
    Friend WithEvents ListView_Rules As IntegralUI.Lists.ListView
    Friend WithEvents Button_Delete As Button
    Friend WithEvents Button_Add As Button
    Friend WithEvents FolderBrowserDialog1 As FolderBrowserDialog
    Friend WithEvents OpenFileDialog1 As OpenFileDialog
End Class
End Namespace
