Namespace EvbeRen
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()>
Partial Class MsgDialog
    Inherits Windows.Forms.Form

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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(MsgDialog))
        Me.Label_Msg = New System.Windows.Forms.Label()
        Me.Button_OK = New System.Windows.Forms.Button()
        Me.Button_Cancel = New System.Windows.Forms.Button()
        Me.SuspendLayout()
        '
        'Label_Msg
        '
        Me.Label_Msg.BackColor = System.Drawing.Color.Transparent
        Me.Label_Msg.Location = New System.Drawing.Point(15, 14)
        Me.Label_Msg.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.Label_Msg.Name = "Label_Msg"
        Me.Label_Msg.Size = New System.Drawing.Size(430, 209)
        Me.Label_Msg.TabIndex = 2
        Me.Label_Msg.Text = "............................."
        '
        'Button_OK
        '
        Me.Button_OK.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.Button_OK.AutoSize = True
        Me.Button_OK.BackColor = System.Drawing.Color.FromArgb(CType(CType(35, Byte), Integer), CType(CType(80, Byte), Integer), CType(CType(173, Byte), Integer))
        Me.Button_OK.BackgroundImageLayout = System.Windows.Forms.ImageLayout.Stretch
        Me.Button_OK.FlatAppearance.BorderSize = 0
        Me.Button_OK.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.Button_OK.ForeColor = System.Drawing.Color.White
        Me.Button_OK.Location = New System.Drawing.Point(184, 226)
        Me.Button_OK.Margin = New System.Windows.Forms.Padding(4)
        Me.Button_OK.Name = "Button_OK"
        Me.Button_OK.Size = New System.Drawing.Size(261, 54)
        Me.Button_OK.TabIndex = 12
        Me.Button_OK.Text = "OK"
        Me.Button_OK.UseVisualStyleBackColor = False
        '
        'Button_Cancel
        '
        Me.Button_Cancel.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.Button_Cancel.AutoSize = True
        Me.Button_Cancel.BackColor = System.Drawing.Color.FromArgb(CType(CType(35, Byte), Integer), CType(CType(80, Byte), Integer), CType(CType(173, Byte), Integer))
        Me.Button_Cancel.BackgroundImageLayout = System.Windows.Forms.ImageLayout.Stretch
        Me.Button_Cancel.FlatAppearance.BorderSize = 0
        Me.Button_Cancel.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.Button_Cancel.ForeColor = System.Drawing.Color.White
        Me.Button_Cancel.Location = New System.Drawing.Point(18, 226)
        Me.Button_Cancel.Margin = New System.Windows.Forms.Padding(4)
        Me.Button_Cancel.Name = "Button_Cancel"
        Me.Button_Cancel.Size = New System.Drawing.Size(159, 54)
        Me.Button_Cancel.TabIndex = 11
        Me.Button_Cancel.Text = "Cancel"
        Me.Button_Cancel.UseVisualStyleBackColor = False
        Me.Button_Cancel.Visible = False
        '
        'MsgDialog
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(120.0!, 120.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.None
        Me.BackColor = System.Drawing.Color.White
        Me.BackgroundImageLayout = System.Windows.Forms.ImageLayout.Stretch
        Me.ClientSize = New System.Drawing.Size(460, 295)
        Me.Controls.Add(Me.Button_OK)
        Me.Controls.Add(Me.Button_Cancel)
        Me.Controls.Add(Me.Label_Msg)
        Me.Font = New System.Drawing.Font("新細明體", 9.0!)
        Me.ForeColor = System.Drawing.Color.White
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedSingle
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.Margin = New System.Windows.Forms.Padding(4)
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "MsgDialog"
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.Manual
        Me.Text = "MsgDialog"
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub

    Friend WithEvents Label_Msg As Label
    Friend WithEvents Button_OK As Button
    Friend WithEvents Button_Cancel As Button
End Class
End Namespace
