<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class Form_ReSendEmail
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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(Form_ReSendEmail))
        Me.Label_ReSendEmail_Text = New System.Windows.Forms.Label()
        Me.Button_ReSendEmail = New System.Windows.Forms.Button()
        Me.Button_ReSendMailOK = New System.Windows.Forms.Button()
        Me.SuspendLayout()
        '
        'Label_ReSendEmail_Text
        '
        Me.Label_ReSendEmail_Text.Font = New System.Drawing.Font("新細明體", 12.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(136, Byte))
        Me.Label_ReSendEmail_Text.ForeColor = System.Drawing.Color.FromArgb(CType(CType(69, Byte), Integer), CType(CType(119, Byte), Integer), CType(CType(158, Byte), Integer))
        Me.Label_ReSendEmail_Text.Location = New System.Drawing.Point(12, 9)
        Me.Label_ReSendEmail_Text.Name = "Label_ReSendEmail_Text"
        Me.Label_ReSendEmail_Text.Size = New System.Drawing.Size(450, 138)
        Me.Label_ReSendEmail_Text.TabIndex = 16
        Me.Label_ReSendEmail_Text.Text = "Please confirm your WebStorage ID and ensure your email address is spelled correc" & _
    "tly. A verification email will be sent to this email address."
        '
        'Button_ReSendEmail
        '
        Me.Button_ReSendEmail.Location = New System.Drawing.Point(15, 173)
        Me.Button_ReSendEmail.Name = "Button_ReSendEmail"
        Me.Button_ReSendEmail.Size = New System.Drawing.Size(321, 23)
        Me.Button_ReSendEmail.TabIndex = 17
        Me.Button_ReSendEmail.Text = "Re Send eMail"
        Me.Button_ReSendEmail.UseVisualStyleBackColor = True
        '
        'Button_ReSendMailOK
        '
        Me.Button_ReSendMailOK.Location = New System.Drawing.Point(357, 173)
        Me.Button_ReSendMailOK.Name = "Button_ReSendMailOK"
        Me.Button_ReSendMailOK.Size = New System.Drawing.Size(105, 23)
        Me.Button_ReSendMailOK.TabIndex = 18
        Me.Button_ReSendMailOK.Text = "OK"
        Me.Button_ReSendMailOK.UseVisualStyleBackColor = True
        '
        'Form_ReSendEmail
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 12.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(474, 208)
        Me.Controls.Add(Me.Button_ReSendMailOK)
        Me.Controls.Add(Me.Button_ReSendEmail)
        Me.Controls.Add(Me.Label_ReSendEmail_Text)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedSingle
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "Form_ReSendEmail"
        Me.Text = "Please confirm your registration"
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents Label_ReSendEmail_Text As System.Windows.Forms.Label
    Friend WithEvents Button_ReSendEmail As System.Windows.Forms.Button
    Friend WithEvents Button_ReSendMailOK As System.Windows.Forms.Button
End Class
