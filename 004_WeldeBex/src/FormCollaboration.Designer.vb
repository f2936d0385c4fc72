<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class FormCollaboration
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
        Me.Panel_Op = New System.Windows.Forms.Panel()
        Me.Button_Op_Back = New System.Windows.Forms.Button()
        Me.Button_Op_Next = New System.Windows.Forms.Button()
        Me.Label_PageCount = New System.Windows.Forms.Label()
        Me.ListBox_Collaboration_Add = New System.Windows.Forms.ListBox()
        Me.Label_Collaboration_Add_text = New System.Windows.Forms.Label()
        Me.Label_Collaboration_Add_Title = New System.Windows.Forms.Label()
        Me.TabControl_Collaboration = New System.Windows.Forms.TabControl()
        Me.TabPage_Help = New System.Windows.Forms.TabPage()
        Me.Label_Collaboration_Help_Title = New System.Windows.Forms.Label()
        Me.Label_Collaboration_Help_Text = New System.Windows.Forms.Label()
        Me.TabPage_Select_Collaboration = New System.Windows.Forms.TabPage()
        Me.TabPage_Select_Local = New System.Windows.Forms.TabPage()
        Me.Button__Sel_Local_Browse = New System.Windows.Forms.Button()
        Me.TextBox_Sel_Local_Path = New System.Windows.Forms.TextBox()
        Me.Label_Sel_Local_Title = New System.Windows.Forms.Label()
        Me.Label_Sel_Local_Text = New System.Windows.Forms.Label()
        Me.TabPage_Remove = New System.Windows.Forms.TabPage()
        Me.Label_Collaboration_Remove_Title = New System.Windows.Forms.Label()
        Me.Label_Collaboration_Remove_Text = New System.Windows.Forms.Label()
        Me.TabPage_PWD = New System.Windows.Forms.TabPage()
        Me.TextBox_Collaboration_Pwd = New System.Windows.Forms.TextBox()
        Me.Label_Collaboration_Pwd_Title = New System.Windows.Forms.Label()
        Me.Label_Collaboration_Pwd_Text = New System.Windows.Forms.Label()
        Me.FolderBrowserDialog1 = New System.Windows.Forms.FolderBrowserDialog()
        Me.Label_Collaboration_Pwdl_Text = New System.Windows.Forms.Label()
        Me.CheckBox_Collaboration_Remove_Text = New System.Windows.Forms.CheckBox()
        Me.Label_Sel_Local_Text1 = New System.Windows.Forms.Label()
        Me.Panel_Op.SuspendLayout()
        Me.TabControl_Collaboration.SuspendLayout()
        Me.TabPage_Help.SuspendLayout()
        Me.TabPage_Select_Collaboration.SuspendLayout()
        Me.TabPage_Select_Local.SuspendLayout()
        Me.TabPage_Remove.SuspendLayout()
        Me.TabPage_PWD.SuspendLayout()
        Me.SuspendLayout()
        '
        'Panel_Op
        '
        Me.Panel_Op.BackColor = System.Drawing.SystemColors.Control
        Me.Panel_Op.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.Panel_Op.Controls.Add(Me.Button_Op_Back)
        Me.Panel_Op.Controls.Add(Me.Button_Op_Next)
        Me.Panel_Op.Controls.Add(Me.Label_PageCount)
        Me.Panel_Op.Location = New System.Drawing.Point(-2, 399)
        Me.Panel_Op.Name = "Panel_Op"
        Me.Panel_Op.Size = New System.Drawing.Size(646, 44)
        Me.Panel_Op.TabIndex = 27
        '
        'Button_Op_Back
        '
        Me.Button_Op_Back.Location = New System.Drawing.Point(459, 8)
        Me.Button_Op_Back.Name = "Button_Op_Back"
        Me.Button_Op_Back.Size = New System.Drawing.Size(84, 25)
        Me.Button_Op_Back.TabIndex = 13
        Me.Button_Op_Back.Text = "B"
        Me.Button_Op_Back.UseVisualStyleBackColor = True
        '
        'Button_Op_Next
        '
        Me.Button_Op_Next.Location = New System.Drawing.Point(548, 8)
        Me.Button_Op_Next.Name = "Button_Op_Next"
        Me.Button_Op_Next.Size = New System.Drawing.Size(84, 25)
        Me.Button_Op_Next.TabIndex = 12
        Me.Button_Op_Next.Text = "N"
        Me.Button_Op_Next.UseVisualStyleBackColor = True
        '
        'Label_PageCount
        '
        Me.Label_PageCount.AutoSize = True
        Me.Label_PageCount.BackColor = System.Drawing.Color.Transparent
        Me.Label_PageCount.Location = New System.Drawing.Point(14, 15)
        Me.Label_PageCount.Name = "Label_PageCount"
        Me.Label_PageCount.Size = New System.Drawing.Size(20, 12)
        Me.Label_PageCount.TabIndex = 22
        Me.Label_PageCount.Text = "1/1"
        '
        'ListBox_Collaboration_Add
        '
        Me.ListBox_Collaboration_Add.FormattingEnabled = True
        Me.ListBox_Collaboration_Add.ItemHeight = 12
        Me.ListBox_Collaboration_Add.Location = New System.Drawing.Point(17, 231)
        Me.ListBox_Collaboration_Add.Name = "ListBox_Collaboration_Add"
        Me.ListBox_Collaboration_Add.Size = New System.Drawing.Size(604, 124)
        Me.ListBox_Collaboration_Add.TabIndex = 28
        '
        'Label_Collaboration_Add_text
        '
        Me.Label_Collaboration_Add_text.BackColor = System.Drawing.Color.Transparent
        Me.Label_Collaboration_Add_text.Font = New System.Drawing.Font("微軟正黑體", 13.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Pixel, CType(136, Byte))
        Me.Label_Collaboration_Add_text.ForeColor = System.Drawing.Color.FromArgb(CType(CType(69, Byte), Integer), CType(CType(119, Byte), Integer), CType(CType(158, Byte), Integer))
        Me.Label_Collaboration_Add_text.Location = New System.Drawing.Point(14, 121)
        Me.Label_Collaboration_Add_text.Name = "Label_Collaboration_Add_text"
        Me.Label_Collaboration_Add_text.Size = New System.Drawing.Size(607, 75)
        Me.Label_Collaboration_Add_text.TabIndex = 29
        Me.Label_Collaboration_Add_text.Text = "Welcome to BRIVERIA WebStorage , XXXXX!  Once you have registered as BRIVERIA WebStorage " & _
    "member, you are granted to a wide range of services from productivies to enterta" & _
    "inment."
        '
        'Label_Collaboration_Add_Title
        '
        Me.Label_Collaboration_Add_Title.BackColor = System.Drawing.Color.Transparent
        Me.Label_Collaboration_Add_Title.Font = New System.Drawing.Font("微軟正黑體", 21.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Pixel, CType(136, Byte))
        Me.Label_Collaboration_Add_Title.ForeColor = System.Drawing.Color.FromArgb(CType(CType(54, Byte), Integer), CType(CType(75, Byte), Integer), CType(CType(89, Byte), Integer))
        Me.Label_Collaboration_Add_Title.Location = New System.Drawing.Point(12, 13)
        Me.Label_Collaboration_Add_Title.Name = "Label_Collaboration_Add_Title"
        Me.Label_Collaboration_Add_Title.Size = New System.Drawing.Size(609, 94)
        Me.Label_Collaboration_Add_Title.TabIndex = 30
        Me.Label_Collaboration_Add_Title.Text = "協同合作資料夾請選擇......."
        '
        'TabControl_Collaboration
        '
        Me.TabControl_Collaboration.Controls.Add(Me.TabPage_Help)
        Me.TabControl_Collaboration.Controls.Add(Me.TabPage_Select_Collaboration)
        Me.TabControl_Collaboration.Controls.Add(Me.TabPage_Select_Local)
        Me.TabControl_Collaboration.Controls.Add(Me.TabPage_Remove)
        Me.TabControl_Collaboration.Controls.Add(Me.TabPage_PWD)
        Me.TabControl_Collaboration.ItemSize = New System.Drawing.Size(48, 0)
        Me.TabControl_Collaboration.Location = New System.Drawing.Point(0, 0)
        Me.TabControl_Collaboration.Margin = New System.Windows.Forms.Padding(0)
        Me.TabControl_Collaboration.Multiline = True
        Me.TabControl_Collaboration.Name = "TabControl_Collaboration"
        Me.TabControl_Collaboration.SelectedIndex = 0
        Me.TabControl_Collaboration.Size = New System.Drawing.Size(646, 422)
        Me.TabControl_Collaboration.TabIndex = 31
        '
        'TabPage_Help
        '
        Me.TabPage_Help.BackgroundImage = Global.WeldeBex.My.Resources.Resources.bg_login
        Me.TabPage_Help.Controls.Add(Me.Label_Collaboration_Help_Title)
        Me.TabPage_Help.Controls.Add(Me.Label_Collaboration_Help_Text)
        Me.TabPage_Help.Location = New System.Drawing.Point(4, 22)
        Me.TabPage_Help.Name = "TabPage_Help"
        Me.TabPage_Help.Padding = New System.Windows.Forms.Padding(3)
        Me.TabPage_Help.Size = New System.Drawing.Size(638, 396)
        Me.TabPage_Help.TabIndex = 1
        Me.TabPage_Help.Text = "Help"
        Me.TabPage_Help.UseVisualStyleBackColor = True
        '
        'Label_Collaboration_Help_Title
        '
        Me.Label_Collaboration_Help_Title.BackColor = System.Drawing.Color.Transparent
        Me.Label_Collaboration_Help_Title.Font = New System.Drawing.Font("微軟正黑體", 21.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Pixel, CType(136, Byte))
        Me.Label_Collaboration_Help_Title.ForeColor = System.Drawing.Color.FromArgb(CType(CType(54, Byte), Integer), CType(CType(75, Byte), Integer), CType(CType(89, Byte), Integer))
        Me.Label_Collaboration_Help_Title.Location = New System.Drawing.Point(12, 13)
        Me.Label_Collaboration_Help_Title.Name = "Label_Collaboration_Help_Title"
        Me.Label_Collaboration_Help_Title.Size = New System.Drawing.Size(609, 94)
        Me.Label_Collaboration_Help_Title.TabIndex = 32
        Me.Label_Collaboration_Help_Title.Text = "協同合作資料夾請選擇.......說明"
        '
        'Label_Collaboration_Help_Text
        '
        Me.Label_Collaboration_Help_Text.BackColor = System.Drawing.Color.Transparent
        Me.Label_Collaboration_Help_Text.Font = New System.Drawing.Font("微軟正黑體", 13.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Pixel, CType(136, Byte))
        Me.Label_Collaboration_Help_Text.ForeColor = System.Drawing.Color.FromArgb(CType(CType(69, Byte), Integer), CType(CType(119, Byte), Integer), CType(CType(158, Byte), Integer))
        Me.Label_Collaboration_Help_Text.Location = New System.Drawing.Point(14, 121)
        Me.Label_Collaboration_Help_Text.Name = "Label_Collaboration_Help_Text"
        Me.Label_Collaboration_Help_Text.Size = New System.Drawing.Size(607, 253)
        Me.Label_Collaboration_Help_Text.TabIndex = 31
        Me.Label_Collaboration_Help_Text.Text = "Welcome to BRIVERIA WebStorage , XXXXX!  Once you have registered as BRIVERIA WebStorage " & _
    "member, you are granted to a wide range of services from productivies to enterta" & _
    "inment."
        '
        'TabPage_Select_Collaboration
        '
        Me.TabPage_Select_Collaboration.BackgroundImage = Global.WeldeBex.My.Resources.Resources.bg_login
        Me.TabPage_Select_Collaboration.Controls.Add(Me.Label_Collaboration_Add_Title)
        Me.TabPage_Select_Collaboration.Controls.Add(Me.ListBox_Collaboration_Add)
        Me.TabPage_Select_Collaboration.Controls.Add(Me.Label_Collaboration_Add_text)
        Me.TabPage_Select_Collaboration.Location = New System.Drawing.Point(4, 22)
        Me.TabPage_Select_Collaboration.Margin = New System.Windows.Forms.Padding(0)
        Me.TabPage_Select_Collaboration.Name = "TabPage_Select_Collaboration"
        Me.TabPage_Select_Collaboration.Size = New System.Drawing.Size(638, 396)
        Me.TabPage_Select_Collaboration.TabIndex = 0
        Me.TabPage_Select_Collaboration.Text = "Select Co"
        Me.TabPage_Select_Collaboration.UseVisualStyleBackColor = True
        '
        'TabPage_Select_Local
        '
        Me.TabPage_Select_Local.BackgroundImage = Global.WeldeBex.My.Resources.Resources.bg_login
        Me.TabPage_Select_Local.Controls.Add(Me.Label_Sel_Local_Text1)
        Me.TabPage_Select_Local.Controls.Add(Me.Button__Sel_Local_Browse)
        Me.TabPage_Select_Local.Controls.Add(Me.TextBox_Sel_Local_Path)
        Me.TabPage_Select_Local.Controls.Add(Me.Label_Sel_Local_Title)
        Me.TabPage_Select_Local.Controls.Add(Me.Label_Sel_Local_Text)
        Me.TabPage_Select_Local.Location = New System.Drawing.Point(4, 22)
        Me.TabPage_Select_Local.Name = "TabPage_Select_Local"
        Me.TabPage_Select_Local.Size = New System.Drawing.Size(638, 396)
        Me.TabPage_Select_Local.TabIndex = 3
        Me.TabPage_Select_Local.Text = "Select local"
        Me.TabPage_Select_Local.UseVisualStyleBackColor = True
        '
        'Button__Sel_Local_Browse
        '
        Me.Button__Sel_Local_Browse.Location = New System.Drawing.Point(481, 213)
        Me.Button__Sel_Local_Browse.Name = "Button__Sel_Local_Browse"
        Me.Button__Sel_Local_Browse.Size = New System.Drawing.Size(140, 30)
        Me.Button__Sel_Local_Browse.TabIndex = 39
        Me.Button__Sel_Local_Browse.Text = "Browse"
        Me.Button__Sel_Local_Browse.UseVisualStyleBackColor = True
        '
        'TextBox_Sel_Local_Path
        '
        Me.TextBox_Sel_Local_Path.ForeColor = System.Drawing.Color.FromArgb(CType(CType(108, Byte), Integer), CType(CType(108, Byte), Integer), CType(CType(108, Byte), Integer))
        Me.TextBox_Sel_Local_Path.Location = New System.Drawing.Point(21, 218)
        Me.TextBox_Sel_Local_Path.Name = "TextBox_Sel_Local_Path"
        Me.TextBox_Sel_Local_Path.ReadOnly = True
        Me.TextBox_Sel_Local_Path.Size = New System.Drawing.Size(458, 22)
        Me.TextBox_Sel_Local_Path.TabIndex = 38
        '
        'Label_Sel_Local_Title
        '
        Me.Label_Sel_Local_Title.BackColor = System.Drawing.Color.Transparent
        Me.Label_Sel_Local_Title.Font = New System.Drawing.Font("微軟正黑體", 21.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Pixel, CType(136, Byte))
        Me.Label_Sel_Local_Title.ForeColor = System.Drawing.Color.FromArgb(CType(CType(54, Byte), Integer), CType(CType(75, Byte), Integer), CType(CType(89, Byte), Integer))
        Me.Label_Sel_Local_Title.Location = New System.Drawing.Point(12, 13)
        Me.Label_Sel_Local_Title.Name = "Label_Sel_Local_Title"
        Me.Label_Sel_Local_Title.Size = New System.Drawing.Size(609, 94)
        Me.Label_Sel_Local_Title.TabIndex = 32
        Me.Label_Sel_Local_Title.Text = "協同合作資料夾請選擇......."
        '
        'Label_Sel_Local_Text
        '
        Me.Label_Sel_Local_Text.BackColor = System.Drawing.Color.Transparent
        Me.Label_Sel_Local_Text.Font = New System.Drawing.Font("微軟正黑體", 13.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Pixel, CType(136, Byte))
        Me.Label_Sel_Local_Text.ForeColor = System.Drawing.Color.FromArgb(CType(CType(69, Byte), Integer), CType(CType(119, Byte), Integer), CType(CType(158, Byte), Integer))
        Me.Label_Sel_Local_Text.Location = New System.Drawing.Point(14, 121)
        Me.Label_Sel_Local_Text.Name = "Label_Sel_Local_Text"
        Me.Label_Sel_Local_Text.Size = New System.Drawing.Size(607, 75)
        Me.Label_Sel_Local_Text.TabIndex = 31
        Me.Label_Sel_Local_Text.Text = "Welcome to BRIVERIA WebStorage , XXXXX!  Once you have registered as BRIVERIA WebStorage " & _
    "member, you are granted to a wide range of services from productivies to enterta" & _
    "inment."
        '
        'TabPage_Remove
        '
        Me.TabPage_Remove.BackgroundImage = Global.WeldeBex.My.Resources.Resources.bg_login
        Me.TabPage_Remove.Controls.Add(Me.CheckBox_Collaboration_Remove_Text)
        Me.TabPage_Remove.Controls.Add(Me.Label_Collaboration_Remove_Title)
        Me.TabPage_Remove.Controls.Add(Me.Label_Collaboration_Remove_Text)
        Me.TabPage_Remove.Location = New System.Drawing.Point(4, 22)
        Me.TabPage_Remove.Name = "TabPage_Remove"
        Me.TabPage_Remove.Size = New System.Drawing.Size(638, 396)
        Me.TabPage_Remove.TabIndex = 2
        Me.TabPage_Remove.Text = "Remove"
        Me.TabPage_Remove.UseVisualStyleBackColor = True
        '
        'Label_Collaboration_Remove_Title
        '
        Me.Label_Collaboration_Remove_Title.BackColor = System.Drawing.Color.Transparent
        Me.Label_Collaboration_Remove_Title.Font = New System.Drawing.Font("微軟正黑體", 21.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Pixel, CType(136, Byte))
        Me.Label_Collaboration_Remove_Title.ForeColor = System.Drawing.Color.FromArgb(CType(CType(54, Byte), Integer), CType(CType(75, Byte), Integer), CType(CType(89, Byte), Integer))
        Me.Label_Collaboration_Remove_Title.Location = New System.Drawing.Point(12, 13)
        Me.Label_Collaboration_Remove_Title.Name = "Label_Collaboration_Remove_Title"
        Me.Label_Collaboration_Remove_Title.Size = New System.Drawing.Size(609, 94)
        Me.Label_Collaboration_Remove_Title.TabIndex = 34
        Me.Label_Collaboration_Remove_Title.Text = "協同合作資料夾請選擇....... 移除"
        '
        'Label_Collaboration_Remove_Text
        '
        Me.Label_Collaboration_Remove_Text.BackColor = System.Drawing.Color.Transparent
        Me.Label_Collaboration_Remove_Text.Font = New System.Drawing.Font("微軟正黑體", 13.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Pixel, CType(136, Byte))
        Me.Label_Collaboration_Remove_Text.ForeColor = System.Drawing.Color.FromArgb(CType(CType(69, Byte), Integer), CType(CType(119, Byte), Integer), CType(CType(158, Byte), Integer))
        Me.Label_Collaboration_Remove_Text.Location = New System.Drawing.Point(14, 121)
        Me.Label_Collaboration_Remove_Text.Name = "Label_Collaboration_Remove_Text"
        Me.Label_Collaboration_Remove_Text.Size = New System.Drawing.Size(607, 182)
        Me.Label_Collaboration_Remove_Text.TabIndex = 33
        Me.Label_Collaboration_Remove_Text.Text = "Welcome to BRIVERIA WebStorage , XXXXX!  Once you have registered as BRIVERIA WebStorage " & _
    "member, you are granted to a wide range of services from productivies to enterta" & _
    "inment."
        '
        'TabPage_PWD
        '
        Me.TabPage_PWD.BackgroundImage = Global.WeldeBex.My.Resources.Resources.bg_login
        Me.TabPage_PWD.Controls.Add(Me.Label_Collaboration_Pwdl_Text)
        Me.TabPage_PWD.Controls.Add(Me.TextBox_Collaboration_Pwd)
        Me.TabPage_PWD.Controls.Add(Me.Label_Collaboration_Pwd_Title)
        Me.TabPage_PWD.Controls.Add(Me.Label_Collaboration_Pwd_Text)
        Me.TabPage_PWD.Location = New System.Drawing.Point(4, 22)
        Me.TabPage_PWD.Name = "TabPage_PWD"
        Me.TabPage_PWD.Size = New System.Drawing.Size(638, 396)
        Me.TabPage_PWD.TabIndex = 4
        Me.TabPage_PWD.Text = "Pwd"
        Me.TabPage_PWD.UseVisualStyleBackColor = True
        '
        'TextBox_Collaboration_Pwd
        '
        Me.TextBox_Collaboration_Pwd.Location = New System.Drawing.Point(17, 231)
        Me.TextBox_Collaboration_Pwd.Name = "TextBox_Collaboration_Pwd"
        Me.TextBox_Collaboration_Pwd.Size = New System.Drawing.Size(290, 22)
        Me.TextBox_Collaboration_Pwd.TabIndex = 33
        '
        'Label_Collaboration_Pwd_Title
        '
        Me.Label_Collaboration_Pwd_Title.BackColor = System.Drawing.Color.Transparent
        Me.Label_Collaboration_Pwd_Title.Font = New System.Drawing.Font("微軟正黑體", 21.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Pixel, CType(136, Byte))
        Me.Label_Collaboration_Pwd_Title.ForeColor = System.Drawing.Color.FromArgb(CType(CType(54, Byte), Integer), CType(CType(75, Byte), Integer), CType(CType(89, Byte), Integer))
        Me.Label_Collaboration_Pwd_Title.Location = New System.Drawing.Point(12, 13)
        Me.Label_Collaboration_Pwd_Title.Name = "Label_Collaboration_Pwd_Title"
        Me.Label_Collaboration_Pwd_Title.Size = New System.Drawing.Size(609, 94)
        Me.Label_Collaboration_Pwd_Title.TabIndex = 32
        Me.Label_Collaboration_Pwd_Title.Text = "協同合作資料夾請選擇......."
        '
        'Label_Collaboration_Pwd_Text
        '
        Me.Label_Collaboration_Pwd_Text.BackColor = System.Drawing.Color.Transparent
        Me.Label_Collaboration_Pwd_Text.Font = New System.Drawing.Font("微軟正黑體", 13.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Pixel, CType(136, Byte))
        Me.Label_Collaboration_Pwd_Text.ForeColor = System.Drawing.Color.FromArgb(CType(CType(69, Byte), Integer), CType(CType(119, Byte), Integer), CType(CType(158, Byte), Integer))
        Me.Label_Collaboration_Pwd_Text.Location = New System.Drawing.Point(14, 121)
        Me.Label_Collaboration_Pwd_Text.Name = "Label_Collaboration_Pwd_Text"
        Me.Label_Collaboration_Pwd_Text.Size = New System.Drawing.Size(607, 75)
        Me.Label_Collaboration_Pwd_Text.TabIndex = 31
        Me.Label_Collaboration_Pwd_Text.Text = "Welcome to BRIVERIA WebStorage , XXXXX!  Once you have registered as BRIVERIA WebStorage " & _
    "member, you are granted to a wide range of services from productivies to enterta" & _
    "inment."
        '
        'Label_Collaboration_Pwdl_Text
        '
        Me.Label_Collaboration_Pwdl_Text.BackColor = System.Drawing.Color.Transparent
        Me.Label_Collaboration_Pwdl_Text.Font = New System.Drawing.Font("微軟正黑體", 13.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Pixel, CType(136, Byte))
        Me.Label_Collaboration_Pwdl_Text.ForeColor = System.Drawing.Color.FromArgb(CType(CType(69, Byte), Integer), CType(CType(119, Byte), Integer), CType(CType(158, Byte), Integer))
        Me.Label_Collaboration_Pwdl_Text.Location = New System.Drawing.Point(19, 205)
        Me.Label_Collaboration_Pwdl_Text.Name = "Label_Collaboration_Pwdl_Text"
        Me.Label_Collaboration_Pwdl_Text.Size = New System.Drawing.Size(511, 23)
        Me.Label_Collaboration_Pwdl_Text.TabIndex = 34
        Me.Label_Collaboration_Pwdl_Text.Text = "PWD"
        '
        'CheckBox_Collaboration_Remove_Text
        '
        Me.CheckBox_Collaboration_Remove_Text.Location = New System.Drawing.Point(17, 328)
        Me.CheckBox_Collaboration_Remove_Text.Name = "CheckBox_Collaboration_Remove_Text"
        Me.CheckBox_Collaboration_Remove_Text.Size = New System.Drawing.Size(610, 43)
        Me.CheckBox_Collaboration_Remove_Text.TabIndex = 35
        Me.CheckBox_Collaboration_Remove_Text.Text = "Ask"
        Me.CheckBox_Collaboration_Remove_Text.UseVisualStyleBackColor = True
        '
        'Label_Sel_Local_Text1
        '
        Me.Label_Sel_Local_Text1.BackColor = System.Drawing.Color.Transparent
        Me.Label_Sel_Local_Text1.Font = New System.Drawing.Font("微軟正黑體", 13.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Pixel, CType(136, Byte))
        Me.Label_Sel_Local_Text1.ForeColor = System.Drawing.Color.FromArgb(CType(CType(69, Byte), Integer), CType(CType(119, Byte), Integer), CType(CType(158, Byte), Integer))
        Me.Label_Sel_Local_Text1.Location = New System.Drawing.Point(14, 263)
        Me.Label_Sel_Local_Text1.Name = "Label_Sel_Local_Text1"
        Me.Label_Sel_Local_Text1.Size = New System.Drawing.Size(607, 103)
        Me.Label_Sel_Local_Text1.TabIndex = 40
        Me.Label_Sel_Local_Text1.Text = "Welcome to BRIVERIA WebStorage , XXXXX!  Once you have registered as BRIVERIA WebStorage " & _
    "member, you are granted to a wide range of services from productivies to enterta" & _
    "inment."
        '
        'FormCollaboration
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 12.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.BackgroundImage = Global.WeldeBex.My.Resources.Resources.bg_login
        Me.ClientSize = New System.Drawing.Size(642, 441)
        Me.Controls.Add(Me.Panel_Op)
        Me.Controls.Add(Me.TabControl_Collaboration)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedSingle
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "FormCollaboration"
        Me.Text = "FormCollaboration"
        Me.Panel_Op.ResumeLayout(False)
        Me.Panel_Op.PerformLayout()
        Me.TabControl_Collaboration.ResumeLayout(False)
        Me.TabPage_Help.ResumeLayout(False)
        Me.TabPage_Select_Collaboration.ResumeLayout(False)
        Me.TabPage_Select_Local.ResumeLayout(False)
        Me.TabPage_Select_Local.PerformLayout()
        Me.TabPage_Remove.ResumeLayout(False)
        Me.TabPage_PWD.ResumeLayout(False)
        Me.TabPage_PWD.PerformLayout()
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents Panel_Op As System.Windows.Forms.Panel
    Friend WithEvents Button_Op_Back As System.Windows.Forms.Button
    Friend WithEvents Button_Op_Next As System.Windows.Forms.Button
    Friend WithEvents Label_PageCount As System.Windows.Forms.Label
    Friend WithEvents ListBox_Collaboration_Add As System.Windows.Forms.ListBox
    Friend WithEvents Label_Collaboration_Add_text As System.Windows.Forms.Label
    Friend WithEvents Label_Collaboration_Add_Title As System.Windows.Forms.Label
    Friend WithEvents TabControl_Collaboration As System.Windows.Forms.TabControl
    Friend WithEvents TabPage_Select_Collaboration As System.Windows.Forms.TabPage
    Friend WithEvents TabPage_Help As System.Windows.Forms.TabPage
    Friend WithEvents Label_Collaboration_Help_Title As System.Windows.Forms.Label
    Friend WithEvents Label_Collaboration_Help_Text As System.Windows.Forms.Label
    Friend WithEvents TabPage_Remove As System.Windows.Forms.TabPage
    Friend WithEvents Label_Collaboration_Remove_Title As System.Windows.Forms.Label
    Friend WithEvents Label_Collaboration_Remove_Text As System.Windows.Forms.Label
    Friend WithEvents TabPage_Select_Local As System.Windows.Forms.TabPage
    Friend WithEvents Label_Sel_Local_Title As System.Windows.Forms.Label
    Friend WithEvents Label_Sel_Local_Text As System.Windows.Forms.Label
    Friend WithEvents Button__Sel_Local_Browse As System.Windows.Forms.Button
    Friend WithEvents TextBox_Sel_Local_Path As System.Windows.Forms.TextBox
    Friend WithEvents TabPage_PWD As System.Windows.Forms.TabPage
    Friend WithEvents TextBox_Collaboration_Pwd As System.Windows.Forms.TextBox
    Friend WithEvents Label_Collaboration_Pwd_Title As System.Windows.Forms.Label
    Friend WithEvents Label_Collaboration_Pwd_Text As System.Windows.Forms.Label
    Friend WithEvents FolderBrowserDialog1 As System.Windows.Forms.FolderBrowserDialog
    Friend WithEvents Label_Collaboration_Pwdl_Text As System.Windows.Forms.Label
    Friend WithEvents CheckBox_Collaboration_Remove_Text As System.Windows.Forms.CheckBox
    Friend WithEvents Label_Sel_Local_Text1 As System.Windows.Forms.Label
End Class
