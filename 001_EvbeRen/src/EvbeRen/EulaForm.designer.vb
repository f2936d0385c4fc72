Namespace EvbeRen
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class EulaForm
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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(EulaForm))
        Me.Label_Step1_Title = New System.Windows.Forms.Label()
        Me.PictureBox_PStep = New System.Windows.Forms.Button()
        Me.PictureBox_NStep = New System.Windows.Forms.Button()
        Me.Panel_Op = New System.Windows.Forms.Panel()
        Me.Label_Version = New System.Windows.Forms.Label()
        Me.Button_Op_Back = New System.Windows.Forms.Button()
        Me.Button_Op_Next = New System.Windows.Forms.Button()
        Me.TabControl_Wizard = New System.Windows.Forms.TabControl()
        Me.TabPage_Eula = New System.Windows.Forms.TabPage()
        Me.Panel1 = New System.Windows.Forms.Panel()
        Me.LinkLabel_EULA = New System.Windows.Forms.LinkLabel()
        Me.CheckBox_I_Agree = New System.Windows.Forms.CheckBox()
        Me.Panel_Op.SuspendLayout()
        Me.TabControl_Wizard.SuspendLayout()
        Me.TabPage_Eula.SuspendLayout()
        Me.Panel1.SuspendLayout()
        Me.SuspendLayout()
        '
        'Label_Step1_Title
        '
        Me.Label_Step1_Title.BackColor = System.Drawing.Color.Transparent
        Me.Label_Step1_Title.Font = New System.Drawing.Font("微軟正黑體", 21.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Pixel, CType(136, Byte))
        Me.Label_Step1_Title.ForeColor = System.Drawing.Color.FromArgb(CType(CType(54, Byte), Integer), CType(CType(75, Byte), Integer), CType(CType(89, Byte), Integer))
        Me.Label_Step1_Title.Location = New System.Drawing.Point(44, 31)
        Me.Label_Step1_Title.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.Label_Step1_Title.Name = "Label_Step1_Title"
        Me.Label_Step1_Title.Size = New System.Drawing.Size(711, 74)
        Me.Label_Step1_Title.TabIndex = 0
        '
        'PictureBox_PStep
        '
        Me.PictureBox_PStep.BackColor = System.Drawing.Color.Transparent
        Me.PictureBox_PStep.BackgroundImage = My.Resources.Resources.btn_gray
        Me.PictureBox_PStep.BackgroundImageLayout = System.Windows.Forms.ImageLayout.Center
        Me.PictureBox_PStep.FlatAppearance.BorderSize = 0
        Me.PictureBox_PStep.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.PictureBox_PStep.Font = New System.Drawing.Font("微軟正黑體", 12.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Pixel, CType(136, Byte))
        Me.PictureBox_PStep.ForeColor = System.Drawing.Color.White
        Me.PictureBox_PStep.Location = New System.Drawing.Point(460, 480)
        Me.PictureBox_PStep.Margin = New System.Windows.Forms.Padding(4)
        Me.PictureBox_PStep.Name = "PictureBox_PStep"
        Me.PictureBox_PStep.Size = New System.Drawing.Size(150, 45)
        Me.PictureBox_PStep.TabIndex = 20
        Me.PictureBox_PStep.Text = "P"
        Me.PictureBox_PStep.UseVisualStyleBackColor = False
        Me.PictureBox_PStep.Visible = False
        '
        'PictureBox_NStep
        '
        Me.PictureBox_NStep.BackColor = System.Drawing.Color.Transparent
        Me.PictureBox_NStep.BackgroundImage = My.Resources.Resources.btn_blue
        Me.PictureBox_NStep.BackgroundImageLayout = System.Windows.Forms.ImageLayout.Center
        Me.PictureBox_NStep.FlatAppearance.BorderSize = 0
        Me.PictureBox_NStep.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.PictureBox_NStep.Font = New System.Drawing.Font("微軟正黑體", 12.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Pixel, CType(136, Byte))
        Me.PictureBox_NStep.ForeColor = System.Drawing.Color.White
        Me.PictureBox_NStep.Location = New System.Drawing.Point(618, 481)
        Me.PictureBox_NStep.Margin = New System.Windows.Forms.Padding(4)
        Me.PictureBox_NStep.Name = "PictureBox_NStep"
        Me.PictureBox_NStep.Size = New System.Drawing.Size(150, 45)
        Me.PictureBox_NStep.TabIndex = 21
        Me.PictureBox_NStep.Text = "N"
        Me.PictureBox_NStep.UseVisualStyleBackColor = False
        Me.PictureBox_NStep.Visible = False
        '
        'Panel_Op
        '
        Me.Panel_Op.Anchor = CType(((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.Panel_Op.BackColor = System.Drawing.Color.FromArgb(CType(CType(35, Byte), Integer), CType(CType(80, Byte), Integer), CType(CType(173, Byte), Integer))
        Me.Panel_Op.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.Panel_Op.Controls.Add(Me.Label_Version)
        Me.Panel_Op.Controls.Add(Me.Button_Op_Back)
        Me.Panel_Op.Controls.Add(Me.Button_Op_Next)
        Me.Panel_Op.ForeColor = System.Drawing.Color.White
        Me.Panel_Op.Location = New System.Drawing.Point(-2, 499)
        Me.Panel_Op.Margin = New System.Windows.Forms.Padding(4)
        Me.Panel_Op.Name = "Panel_Op"
        Me.Panel_Op.Size = New System.Drawing.Size(807, 54)
        Me.Panel_Op.TabIndex = 26
        '
        'Label_Version
        '
        Me.Label_Version.BackColor = System.Drawing.Color.Transparent
        Me.Label_Version.Font = New System.Drawing.Font("新細明體", 12.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Pixel, CType(136, Byte))
        Me.Label_Version.Location = New System.Drawing.Point(16, 18)
        Me.Label_Version.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.Label_Version.Name = "Label_Version"
        Me.Label_Version.Size = New System.Drawing.Size(125, 15)
        Me.Label_Version.TabIndex = 14
        Me.Label_Version.Text = "v 1.0"
        Me.Label_Version.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'Button_Op_Back
        '
        Me.Button_Op_Back.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.Button_Op_Back.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.Button_Op_Back.Font = New System.Drawing.Font("微軟正黑體", 12.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Pixel)
        Me.Button_Op_Back.Location = New System.Drawing.Point(574, 10)
        Me.Button_Op_Back.Margin = New System.Windows.Forms.Padding(4)
        Me.Button_Op_Back.Name = "Button_Op_Back"
        Me.Button_Op_Back.Size = New System.Drawing.Size(105, 31)
        Me.Button_Op_Back.TabIndex = 13
        Me.Button_Op_Back.Text = "B"
        Me.Button_Op_Back.UseVisualStyleBackColor = True
        '
        'Button_Op_Next
        '
        Me.Button_Op_Next.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.Button_Op_Next.Font = New System.Drawing.Font("微軟正黑體", 12.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Pixel)
        Me.Button_Op_Next.Location = New System.Drawing.Point(685, 10)
        Me.Button_Op_Next.Margin = New System.Windows.Forms.Padding(4)
        Me.Button_Op_Next.Name = "Button_Op_Next"
        Me.Button_Op_Next.Size = New System.Drawing.Size(105, 31)
        Me.Button_Op_Next.TabIndex = 12
        Me.Button_Op_Next.Text = "N"
        Me.Button_Op_Next.UseVisualStyleBackColor = True
        '
        'TabControl_Wizard
        '
        Me.TabControl_Wizard.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.TabControl_Wizard.Controls.Add(Me.TabPage_Eula)
        Me.TabControl_Wizard.Location = New System.Drawing.Point(-5, 0)
        Me.TabControl_Wizard.Margin = New System.Windows.Forms.Padding(4)
        Me.TabControl_Wizard.Name = "TabControl_Wizard"
        Me.TabControl_Wizard.SelectedIndex = 0
        Me.TabControl_Wizard.Size = New System.Drawing.Size(812, 552)
        Me.TabControl_Wizard.TabIndex = 28
        '
        'TabPage_Eula
        '
        Me.TabPage_Eula.BackgroundImage = My.Resources.Resources.client_login
        Me.TabPage_Eula.BackgroundImageLayout = System.Windows.Forms.ImageLayout.Stretch
        Me.TabPage_Eula.Controls.Add(Me.Panel1)
        Me.TabPage_Eula.Controls.Add(Me.Label_Step1_Title)
        Me.TabPage_Eula.Location = New System.Drawing.Point(4, 25)
        Me.TabPage_Eula.Margin = New System.Windows.Forms.Padding(4)
        Me.TabPage_Eula.Name = "TabPage_Eula"
        Me.TabPage_Eula.Padding = New System.Windows.Forms.Padding(4)
        Me.TabPage_Eula.Size = New System.Drawing.Size(804, 523)
        Me.TabPage_Eula.TabIndex = 0
        Me.TabPage_Eula.Text = "TabPage_Eula"
        Me.TabPage_Eula.UseVisualStyleBackColor = True
        '
        'Panel1
        '
        Me.Panel1.BackgroundImage = My.Resources.Resources.bg_login
        Me.Panel1.BackgroundImageLayout = System.Windows.Forms.ImageLayout.Stretch
        Me.Panel1.Controls.Add(Me.LinkLabel_EULA)
        Me.Panel1.Controls.Add(Me.CheckBox_I_Agree)
        Me.Panel1.Location = New System.Drawing.Point(408, 0)
        Me.Panel1.Margin = New System.Windows.Forms.Padding(4)
        Me.Panel1.Name = "Panel1"
        Me.Panel1.Size = New System.Drawing.Size(378, 516)
        Me.Panel1.TabIndex = 9
        '
        'LinkLabel_EULA
        '
        Me.LinkLabel_EULA.BackColor = System.Drawing.Color.Transparent
        Me.LinkLabel_EULA.DisabledLinkColor = System.Drawing.Color.FromArgb(CType(CType(224, Byte), Integer), CType(CType(103, Byte), Integer), CType(CType(44, Byte), Integer))
        Me.LinkLabel_EULA.Font = New System.Drawing.Font("微軟正黑體", 13.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Pixel)
        Me.LinkLabel_EULA.ForeColor = System.Drawing.Color.FromArgb(CType(CType(224, Byte), Integer), CType(CType(103, Byte), Integer), CType(CType(44, Byte), Integer))
        Me.LinkLabel_EULA.LinkArea = New System.Windows.Forms.LinkArea(9, 4)
        Me.LinkLabel_EULA.LinkColor = System.Drawing.Color.FromArgb(CType(CType(224, Byte), Integer), CType(CType(103, Byte), Integer), CType(CType(44, Byte), Integer))
        Me.LinkLabel_EULA.Location = New System.Drawing.Point(31, 179)
        Me.LinkLabel_EULA.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.LinkLabel_EULA.Name = "LinkLabel_EULA"
        Me.LinkLabel_EULA.Size = New System.Drawing.Size(334, 318)
        Me.LinkLabel_EULA.TabIndex = 8
        Me.LinkLabel_EULA.TabStop = True
        Me.LinkLabel_EULA.Text = "I agree, EULA..................................................................................."
        Me.LinkLabel_EULA.UseCompatibleTextRendering = True
        Me.LinkLabel_EULA.VisitedLinkColor = System.Drawing.Color.FromArgb(CType(CType(224, Byte), Integer), CType(CType(103, Byte), Integer), CType(CType(44, Byte), Integer))
        '
        'CheckBox_I_Agree
        '
        Me.CheckBox_I_Agree.BackgroundImage = My.Resources.Resources.bg_login
        Me.CheckBox_I_Agree.BackgroundImageLayout = System.Windows.Forms.ImageLayout.Stretch
        Me.CheckBox_I_Agree.Font = New System.Drawing.Font("新細明體", 16.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Pixel, CType(136, Byte))
        Me.CheckBox_I_Agree.ForeColor = System.Drawing.Color.FromArgb(CType(CType(92, Byte), Integer), CType(CType(124, Byte), Integer), CType(CType(140, Byte), Integer))
        Me.CheckBox_I_Agree.Location = New System.Drawing.Point(10, 181)
        Me.CheckBox_I_Agree.Margin = New System.Windows.Forms.Padding(4)
        Me.CheckBox_I_Agree.Name = "CheckBox_I_Agree"
        Me.CheckBox_I_Agree.Size = New System.Drawing.Size(25, 25)
        Me.CheckBox_I_Agree.TabIndex = 7
        Me.CheckBox_I_Agree.UseVisualStyleBackColor = True
        '
        'EulaForm
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(120.0!, 120.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.None
        Me.BackColor = System.Drawing.SystemColors.Control
        Me.BackgroundImage = My.Resources.Resources.bg_login
        Me.BackgroundImageLayout = System.Windows.Forms.ImageLayout.Stretch
        Me.ClientSize = New System.Drawing.Size(802, 551)
        Me.Controls.Add(Me.Panel_Op)
        Me.Controls.Add(Me.TabControl_Wizard)
        Me.Controls.Add(Me.PictureBox_NStep)
        Me.Controls.Add(Me.PictureBox_PStep)
        Me.Font = New System.Drawing.Font("新細明體", 9.0!)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedSingle
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.Margin = New System.Windows.Forms.Padding(4)
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "EulaForm"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "BRIVERIA WebStorage Sync"
        Me.Panel_Op.ResumeLayout(False)
        Me.TabControl_Wizard.ResumeLayout(False)
        Me.TabPage_Eula.ResumeLayout(False)
        Me.Panel1.ResumeLayout(False)
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents Label_Step1_Title As System.Windows.Forms.Label
    Friend WithEvents PictureBox_PStep As System.Windows.Forms.Button
    Friend WithEvents PictureBox_NStep As System.Windows.Forms.Button
    Friend WithEvents Panel_Op As System.Windows.Forms.Panel
    Friend WithEvents Button_Op_Back As System.Windows.Forms.Button
    Friend WithEvents Button_Op_Next As System.Windows.Forms.Button
    Friend WithEvents TabControl_Wizard As System.Windows.Forms.TabControl
    Friend WithEvents TabPage_Eula As System.Windows.Forms.TabPage
    Friend WithEvents CheckBox_I_Agree As System.Windows.Forms.CheckBox
    Friend WithEvents LinkLabel_EULA As System.Windows.Forms.LinkLabel
    Friend WithEvents Panel1 As System.Windows.Forms.Panel
    Friend WithEvents Label_Version As System.Windows.Forms.Label
End Class
End Namespace
