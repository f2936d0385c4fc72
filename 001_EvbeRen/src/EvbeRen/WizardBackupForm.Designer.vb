Namespace EvbeRen
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()>
Partial Class WizardBackupForm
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
		Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(WizardBackupForm))
		Me.Label_Step1_text = New System.Windows.Forms.Label()
		Me.Label_Step1_Title = New System.Windows.Forms.Label()
		Me.Label_SelectBackup_Sel = New System.Windows.Forms.Label()
		Me.Label_Step2_Des2 = New System.Windows.Forms.Label()
		Me.TextBox_UserSelect = New System.Windows.Forms.TextBox()
		Me.Label_Step2_Des1 = New System.Windows.Forms.Label()
		Me.Button_UserSelect = New System.Windows.Forms.Button()
		Me.PictureBox_PStep = New System.Windows.Forms.Button()
		Me.PictureBox_NStep = New System.Windows.Forms.Button()
		Me.Label_PageCount = New System.Windows.Forms.Label()
		Me.Label_Step3_Title = New System.Windows.Forms.Label()
		Me.Label_Step3_Text = New System.Windows.Forms.Label()
		Me.Panel_Op = New System.Windows.Forms.Panel()
		Me.Button_Op_OK = New System.Windows.Forms.Button()
		Me.Button_Op_Back = New System.Windows.Forms.Button()
		Me.Button_Op_Next = New System.Windows.Forms.Button()
		Me.TabControl_Wizard = New System.Windows.Forms.TabControl()
		Me.TabPage_PcOverLimit = New System.Windows.Forms.TabPage()
		Me.TabPage_SelectBackup = New System.Windows.Forms.TabPage()
		Me.Label_Step2_Des3 = New System.Windows.Forms.Label()
		Me.TabPage_ViewBackup = New System.Windows.Forms.TabPage()
		Me.Panel_Op.SuspendLayout()
		Me.TabControl_Wizard.SuspendLayout()
		Me.TabPage_PcOverLimit.SuspendLayout()
		Me.TabPage_SelectBackup.SuspendLayout()
		Me.TabPage_ViewBackup.SuspendLayout()
		Me.SuspendLayout()
		'
		'Label_Step1_text
		'
		Me.Label_Step1_text.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
		Me.Label_Step1_text.BackColor = System.Drawing.Color.Transparent
		Me.Label_Step1_text.Font = New System.Drawing.Font("微軟正黑體", 13.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Pixel, CType(136, Byte))
		Me.Label_Step1_text.ForeColor = System.Drawing.Color.FromArgb(CType(CType(54, Byte), Integer), CType(CType(75, Byte), Integer), CType(CType(89, Byte), Integer))
		Me.Label_Step1_text.Location = New System.Drawing.Point(56, 156)
		Me.Label_Step1_text.Margin = New System.Windows.Forms.Padding(5, 0, 5, 0)
		Me.Label_Step1_text.Name = "Label_Step1_text"
		Me.Label_Step1_text.Size = New System.Drawing.Size(682, 211)
		Me.Label_Step1_text.TabIndex = 2
		Me.Label_Step1_text.Text = "備份電腦上限為%value%台。您可以先移除再新增其他備份電腦。......"
		'
		'Label_Step1_Title
		'
		Me.Label_Step1_Title.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
		Me.Label_Step1_Title.BackColor = System.Drawing.Color.Transparent
		Me.Label_Step1_Title.Font = New System.Drawing.Font("微軟正黑體", 21.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Pixel, CType(136, Byte))
		Me.Label_Step1_Title.ForeColor = System.Drawing.Color.FromArgb(CType(CType(35, Byte), Integer), CType(CType(80, Byte), Integer), CType(CType(173, Byte), Integer))
		Me.Label_Step1_Title.Location = New System.Drawing.Point(55, 39)
		Me.Label_Step1_Title.Margin = New System.Windows.Forms.Padding(5, 0, 5, 0)
		Me.Label_Step1_Title.Name = "Label_Step1_Title"
		Me.Label_Step1_Title.Size = New System.Drawing.Size(683, 92)
		Me.Label_Step1_Title.TabIndex = 0
		Me.Label_Step1_Title.Text = "您的備份電腦數量已超過上限！...."
		'
		'Label_SelectBackup_Sel
		'
		Me.Label_SelectBackup_Sel.AutoSize = True
		Me.Label_SelectBackup_Sel.BackColor = System.Drawing.Color.Transparent
		Me.Label_SelectBackup_Sel.Font = New System.Drawing.Font("新細明體", 13.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Pixel, CType(136, Byte))
		Me.Label_SelectBackup_Sel.ForeColor = System.Drawing.Color.FromArgb(CType(CType(11, Byte), Integer), CType(CType(151, Byte), Integer), CType(CType(215, Byte), Integer))
		Me.Label_SelectBackup_Sel.Location = New System.Drawing.Point(68, 313)
		Me.Label_SelectBackup_Sel.Margin = New System.Windows.Forms.Padding(5, 0, 5, 0)
		Me.Label_SelectBackup_Sel.Name = "Label_SelectBackup_Sel"
		Me.Label_SelectBackup_Sel.Size = New System.Drawing.Size(157, 13)
		Me.Label_SelectBackup_Sel.TabIndex = 35
		Me.Label_SelectBackup_Sel.Text = "請選擇要備份的資料......"
		'
		'Label_Step2_Des2
		'
		Me.Label_Step2_Des2.BackColor = System.Drawing.Color.Transparent
		Me.Label_Step2_Des2.Font = New System.Drawing.Font("微軟正黑體", 13.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Pixel, CType(136, Byte))
		Me.Label_Step2_Des2.ForeColor = System.Drawing.Color.FromArgb(CType(CType(54, Byte), Integer), CType(CType(75, Byte), Integer), CType(CType(89, Byte), Integer))
		Me.Label_Step2_Des2.Location = New System.Drawing.Point(62, 158)
		Me.Label_Step2_Des2.Margin = New System.Windows.Forms.Padding(5, 0, 5, 0)
		Me.Label_Step2_Des2.Name = "Label_Step2_Des2"
		Me.Label_Step2_Des2.Size = New System.Drawing.Size(671, 133)
		Me.Label_Step2_Des2.TabIndex = 34
		Me.Label_Step2_Des2.Text = "備份功能除了幫您將重要的資料備份在雲端上，還會自動保存您每次編輯過的版本。當您電腦發生意外時方便取回所有重要資料。......"
		'
		'TextBox_UserSelect
		'
		Me.TextBox_UserSelect.Font = New System.Drawing.Font("微軟正黑體", 12.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Pixel, CType(136, Byte))
		Me.TextBox_UserSelect.Location = New System.Drawing.Point(69, 352)
		Me.TextBox_UserSelect.Margin = New System.Windows.Forms.Padding(5, 5, 5, 5)
		Me.TextBox_UserSelect.Name = "TextBox_UserSelect"
		Me.TextBox_UserSelect.ReadOnly = True
		Me.TextBox_UserSelect.Size = New System.Drawing.Size(518, 23)
		Me.TextBox_UserSelect.TabIndex = 33
		'
		'Label_Step2_Des1
		'
		Me.Label_Step2_Des1.BackColor = System.Drawing.Color.Transparent
		Me.Label_Step2_Des1.Font = New System.Drawing.Font("微軟正黑體", 21.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Pixel, CType(136, Byte))
		Me.Label_Step2_Des1.ForeColor = System.Drawing.Color.FromArgb(CType(CType(35, Byte), Integer), CType(CType(80, Byte), Integer), CType(CType(173, Byte), Integer))
		Me.Label_Step2_Des1.Location = New System.Drawing.Point(55, 39)
		Me.Label_Step2_Des1.Margin = New System.Windows.Forms.Padding(5, 0, 5, 0)
		Me.Label_Step2_Des1.Name = "Label_Step2_Des1"
		Me.Label_Step2_Des1.Size = New System.Drawing.Size(678, 82)
		Me.Label_Step2_Des1.TabIndex = 30
		Me.Label_Step2_Des1.Text = "歡迎使用WebStorage備份功能...."
		'
		'Button_UserSelect
		'
		Me.Button_UserSelect.BackColor = System.Drawing.Color.FromArgb(CType(CType(35, Byte), Integer), CType(CType(80, Byte), Integer), CType(CType(173, Byte), Integer))
		Me.Button_UserSelect.FlatStyle = System.Windows.Forms.FlatStyle.Flat
		Me.Button_UserSelect.Font = New System.Drawing.Font("微軟正黑體", 12.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Pixel, CType(136, Byte))
		Me.Button_UserSelect.ForeColor = System.Drawing.Color.White
		Me.Button_UserSelect.Location = New System.Drawing.Point(589, 347)
		Me.Button_UserSelect.Margin = New System.Windows.Forms.Padding(5, 5, 5, 5)
		Me.Button_UserSelect.Name = "Button_UserSelect"
		Me.Button_UserSelect.Size = New System.Drawing.Size(184, 36)
		Me.Button_UserSelect.TabIndex = 29
		Me.Button_UserSelect.Text = "Browse..."
		Me.Button_UserSelect.UseVisualStyleBackColor = False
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
		Me.PictureBox_PStep.Location = New System.Drawing.Point(575, 600)
		Me.PictureBox_PStep.Margin = New System.Windows.Forms.Padding(5, 5, 5, 5)
		Me.PictureBox_PStep.Name = "PictureBox_PStep"
		Me.PictureBox_PStep.Size = New System.Drawing.Size(188, 56)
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
		Me.PictureBox_NStep.Location = New System.Drawing.Point(772, 601)
		Me.PictureBox_NStep.Margin = New System.Windows.Forms.Padding(5, 5, 5, 5)
		Me.PictureBox_NStep.Name = "PictureBox_NStep"
		Me.PictureBox_NStep.Size = New System.Drawing.Size(188, 56)
		Me.PictureBox_NStep.TabIndex = 21
		Me.PictureBox_NStep.Text = "N"
		Me.PictureBox_NStep.UseVisualStyleBackColor = False
		Me.PictureBox_NStep.Visible = False
		'
		'Label_PageCount
		'
		Me.Label_PageCount.AutoSize = True
		Me.Label_PageCount.BackColor = System.Drawing.Color.Transparent
		Me.Label_PageCount.Font = New System.Drawing.Font("新細明體", 12.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Pixel)
		Me.Label_PageCount.Location = New System.Drawing.Point(22, 24)
		Me.Label_PageCount.Margin = New System.Windows.Forms.Padding(5, 0, 5, 0)
		Me.Label_PageCount.Name = "Label_PageCount"
		Me.Label_PageCount.Size = New System.Drawing.Size(22, 13)
		Me.Label_PageCount.TabIndex = 22
		Me.Label_PageCount.Text = "1/1"
		'
		'Label_Step3_Title
		'
		Me.Label_Step3_Title.BackColor = System.Drawing.Color.Transparent
		Me.Label_Step3_Title.Font = New System.Drawing.Font("微軟正黑體", 21.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Pixel)
		Me.Label_Step3_Title.ForeColor = System.Drawing.Color.FromArgb(CType(CType(35, Byte), Integer), CType(CType(80, Byte), Integer), CType(CType(173, Byte), Integer))
		Me.Label_Step3_Title.Location = New System.Drawing.Point(55, 39)
		Me.Label_Step3_Title.Margin = New System.Windows.Forms.Padding(5, 0, 5, 0)
		Me.Label_Step3_Title.Name = "Label_Step3_Title"
		Me.Label_Step3_Title.Size = New System.Drawing.Size(660, 81)
		Me.Label_Step3_Title.TabIndex = 0
		Me.Label_Step3_Title.Text = "查看已備份資料.........."
		'
		'Label_Step3_Text
		'
		Me.Label_Step3_Text.BackColor = System.Drawing.Color.Transparent
		Me.Label_Step3_Text.Font = New System.Drawing.Font("微軟正黑體", 13.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Pixel)
		Me.Label_Step3_Text.ForeColor = System.Drawing.Color.FromArgb(CType(CType(54, Byte), Integer), CType(CType(75, Byte), Integer), CType(CType(89, Byte), Integer))
		Me.Label_Step3_Text.Location = New System.Drawing.Point(60, 156)
		Me.Label_Step3_Text.Margin = New System.Windows.Forms.Padding(5, 0, 5, 0)
		Me.Label_Step3_Text.Name = "Label_Step3_Text"
		Me.Label_Step3_Text.Size = New System.Drawing.Size(655, 287)
		Me.Label_Step3_Text.TabIndex = 1
		Me.Label_Step3_Text.Text = "您可以從下列平台下載ASUS WebStorage，進入『已備份項目』查看您已備份的資料........"
		'
		'Panel_Op
		'
		Me.Panel_Op.Anchor = CType(((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
		Me.Panel_Op.BackColor = System.Drawing.Color.FromArgb(CType(CType(35, Byte), Integer), CType(CType(80, Byte), Integer), CType(CType(173, Byte), Integer))
		Me.Panel_Op.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
		Me.Panel_Op.Controls.Add(Me.Button_Op_OK)
		Me.Panel_Op.Controls.Add(Me.Button_Op_Back)
		Me.Panel_Op.Controls.Add(Me.Button_Op_Next)
		Me.Panel_Op.Controls.Add(Me.Label_PageCount)
		Me.Panel_Op.ForeColor = System.Drawing.Color.White
		Me.Panel_Op.Location = New System.Drawing.Point(-2, 503)
		Me.Panel_Op.Margin = New System.Windows.Forms.Padding(5, 5, 5, 5)
		Me.Panel_Op.Name = "Panel_Op"
		Me.Panel_Op.Size = New System.Drawing.Size(811, 67)
		Me.Panel_Op.TabIndex = 26
		'
		'Button_Op_OK
		'
		Me.Button_Op_OK.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
		Me.Button_Op_OK.FlatStyle = System.Windows.Forms.FlatStyle.Flat
		Me.Button_Op_OK.Font = New System.Drawing.Font("微軟正黑體", 12.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Pixel)
		Me.Button_Op_OK.Location = New System.Drawing.Point(658, 12)
		Me.Button_Op_OK.Margin = New System.Windows.Forms.Padding(5, 5, 5, 5)
		Me.Button_Op_OK.Name = "Button_Op_OK"
		Me.Button_Op_OK.Size = New System.Drawing.Size(131, 39)
		Me.Button_Op_OK.TabIndex = 23
		Me.Button_Op_OK.Text = "O"
		Me.Button_Op_OK.UseVisualStyleBackColor = True
		'
		'Button_Op_Back
		'
		Me.Button_Op_Back.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
		Me.Button_Op_Back.FlatStyle = System.Windows.Forms.FlatStyle.Flat
		Me.Button_Op_Back.Font = New System.Drawing.Font("微軟正黑體", 12.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Pixel)
		Me.Button_Op_Back.Location = New System.Drawing.Point(521, 12)
		Me.Button_Op_Back.Margin = New System.Windows.Forms.Padding(5, 5, 5, 5)
		Me.Button_Op_Back.Name = "Button_Op_Back"
		Me.Button_Op_Back.Size = New System.Drawing.Size(131, 39)
		Me.Button_Op_Back.TabIndex = 13
		Me.Button_Op_Back.Text = "B"
		Me.Button_Op_Back.UseVisualStyleBackColor = True
		'
		'Button_Op_Next
		'
		Me.Button_Op_Next.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
		Me.Button_Op_Next.FlatStyle = System.Windows.Forms.FlatStyle.Flat
		Me.Button_Op_Next.Font = New System.Drawing.Font("微軟正黑體", 12.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Pixel)
		Me.Button_Op_Next.Location = New System.Drawing.Point(659, 12)
		Me.Button_Op_Next.Margin = New System.Windows.Forms.Padding(5, 5, 5, 5)
		Me.Button_Op_Next.Name = "Button_Op_Next"
		Me.Button_Op_Next.Size = New System.Drawing.Size(131, 39)
		Me.Button_Op_Next.TabIndex = 12
		Me.Button_Op_Next.Text = "N"
		Me.Button_Op_Next.UseVisualStyleBackColor = True
		'
		'TabControl_Wizard
		'
		Me.TabControl_Wizard.Controls.Add(Me.TabPage_PcOverLimit)
		Me.TabControl_Wizard.Controls.Add(Me.TabPage_SelectBackup)
		Me.TabControl_Wizard.Controls.Add(Me.TabPage_ViewBackup)
		Me.TabControl_Wizard.Location = New System.Drawing.Point(-1, 0)
		Me.TabControl_Wizard.Margin = New System.Windows.Forms.Padding(5, 5, 5, 5)
		Me.TabControl_Wizard.Name = "TabControl_Wizard"
		Me.TabControl_Wizard.SelectedIndex = 0
		Me.TabControl_Wizard.Size = New System.Drawing.Size(811, 570)
		Me.TabControl_Wizard.TabIndex = 28
		'
		'TabPage_PcOverLimit
		'
		Me.TabPage_PcOverLimit.BackgroundImage = My.Resources.Resources.bg_login
		Me.TabPage_PcOverLimit.BackgroundImageLayout = System.Windows.Forms.ImageLayout.Stretch
		Me.TabPage_PcOverLimit.Controls.Add(Me.Label_Step1_text)
		Me.TabPage_PcOverLimit.Controls.Add(Me.Label_Step1_Title)
		Me.TabPage_PcOverLimit.Location = New System.Drawing.Point(4, 25)
		Me.TabPage_PcOverLimit.Margin = New System.Windows.Forms.Padding(5, 5, 5, 5)
		Me.TabPage_PcOverLimit.Name = "TabPage_PcOverLimit"
		Me.TabPage_PcOverLimit.Padding = New System.Windows.Forms.Padding(5, 5, 5, 5)
		Me.TabPage_PcOverLimit.Size = New System.Drawing.Size(803, 541)
		Me.TabPage_PcOverLimit.TabIndex = 0
		Me.TabPage_PcOverLimit.Text = "TabPage_OverMax"
		Me.TabPage_PcOverLimit.UseVisualStyleBackColor = True
		'
		'TabPage_SelectBackup
		'
		Me.TabPage_SelectBackup.BackgroundImage = My.Resources.Resources.bg_login
		Me.TabPage_SelectBackup.BackgroundImageLayout = System.Windows.Forms.ImageLayout.Stretch
		Me.TabPage_SelectBackup.Controls.Add(Me.Label_Step2_Des3)
		Me.TabPage_SelectBackup.Controls.Add(Me.Label_SelectBackup_Sel)
		Me.TabPage_SelectBackup.Controls.Add(Me.Label_Step2_Des2)
		Me.TabPage_SelectBackup.Controls.Add(Me.Button_UserSelect)
		Me.TabPage_SelectBackup.Controls.Add(Me.TextBox_UserSelect)
		Me.TabPage_SelectBackup.Controls.Add(Me.Label_Step2_Des1)
		Me.TabPage_SelectBackup.Location = New System.Drawing.Point(4, 25)
		Me.TabPage_SelectBackup.Margin = New System.Windows.Forms.Padding(5, 5, 5, 5)
		Me.TabPage_SelectBackup.Name = "TabPage_SelectBackup"
		Me.TabPage_SelectBackup.Padding = New System.Windows.Forms.Padding(5, 5, 5, 5)
		Me.TabPage_SelectBackup.Size = New System.Drawing.Size(803, 541)
		Me.TabPage_SelectBackup.TabIndex = 1
		Me.TabPage_SelectBackup.Text = "TabPage_SelBackup"
		Me.TabPage_SelectBackup.UseVisualStyleBackColor = True
		'
		'Label_Step2_Des3
		'
		Me.Label_Step2_Des3.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
		Me.Label_Step2_Des3.BackColor = System.Drawing.Color.Transparent
		Me.Label_Step2_Des3.Font = New System.Drawing.Font("微軟正黑體", 13.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Pixel, CType(136, Byte))
		Me.Label_Step2_Des3.ForeColor = System.Drawing.Color.FromArgb(CType(CType(54, Byte), Integer), CType(CType(75, Byte), Integer), CType(CType(89, Byte), Integer))
		Me.Label_Step2_Des3.Location = New System.Drawing.Point(62, 399)
		Me.Label_Step2_Des3.Margin = New System.Windows.Forms.Padding(5, 0, 5, 0)
		Me.Label_Step2_Des3.Name = "Label_Step2_Des3"
		Me.Label_Step2_Des3.Size = New System.Drawing.Size(671, 74)
		Me.Label_Step2_Des3.TabIndex = 36
		Me.Label_Step2_Des3.Text = "備份功能除了幫您將重要的資料備份在雲端上，還會自動保存您每次編輯過的版本。當您電腦發生意外時方便取回所有重要資料。......"
		'
		'TabPage_ViewBackup
		'
		Me.TabPage_ViewBackup.BackgroundImage = My.Resources.Resources.bg_login
		Me.TabPage_ViewBackup.BackgroundImageLayout = System.Windows.Forms.ImageLayout.Stretch
		Me.TabPage_ViewBackup.Controls.Add(Me.Label_Step3_Title)
		Me.TabPage_ViewBackup.Controls.Add(Me.Label_Step3_Text)
		Me.TabPage_ViewBackup.Location = New System.Drawing.Point(4, 25)
		Me.TabPage_ViewBackup.Margin = New System.Windows.Forms.Padding(5, 5, 5, 5)
		Me.TabPage_ViewBackup.Name = "TabPage_ViewBackup"
		Me.TabPage_ViewBackup.Size = New System.Drawing.Size(803, 541)
		Me.TabPage_ViewBackup.TabIndex = 2
		Me.TabPage_ViewBackup.Text = "TabPage_ViewBackup"
		Me.TabPage_ViewBackup.UseVisualStyleBackColor = True
		'
		'WizardBackupForm
		'
		Me.AutoScaleDimensions = New System.Drawing.SizeF(120.0!, 120.0!)
		Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Dpi
		Me.AutoSizeMode = System.Windows.Forms.AutoSizeMode.GrowAndShrink
		Me.BackColor = System.Drawing.Color.White
		Me.BackgroundImage = My.Resources.Resources.bg_login
		Me.BackgroundImageLayout = System.Windows.Forms.ImageLayout.Stretch
		Me.ClientSize = New System.Drawing.Size(805, 568)
		Me.Controls.Add(Me.Panel_Op)
		Me.Controls.Add(Me.TabControl_Wizard)
		Me.Controls.Add(Me.PictureBox_NStep)
		Me.Controls.Add(Me.PictureBox_PStep)
		Me.Font = New System.Drawing.Font("新細明體", 9.0!)
		Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedSingle
		Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
		Me.Margin = New System.Windows.Forms.Padding(5, 5, 5, 5)
		Me.MaximizeBox = False
		Me.MinimizeBox = False
		Me.Name = "WizardBackupForm"
		Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
		Me.Text = "BRIVERIA WebStorage Sync"
		Me.Panel_Op.ResumeLayout(False)
		Me.Panel_Op.PerformLayout()
		Me.TabControl_Wizard.ResumeLayout(False)
		Me.TabPage_PcOverLimit.ResumeLayout(False)
		Me.TabPage_SelectBackup.ResumeLayout(False)
		Me.TabPage_SelectBackup.PerformLayout()
		Me.TabPage_ViewBackup.ResumeLayout(False)
		Me.ResumeLayout(False)

	End Sub
    Friend WithEvents Label_Step1_text As Label
    Friend WithEvents Label_Step1_Title As Label
    Friend WithEvents Button_UserSelect As Button
    Friend WithEvents Label_Step2_Des1 As Label
    Friend WithEvents TextBox_UserSelect As TextBox
    Friend WithEvents Label_Step2_Des2 As Label
    Friend WithEvents PictureBox_PStep As Button
    Friend WithEvents PictureBox_NStep As Button
    Friend WithEvents Label_PageCount As Label
    Friend WithEvents Label_SelectBackup_Sel As Label
    Friend WithEvents Label_Step3_Title As Label
    Friend WithEvents Label_Step3_Text As Label
    Friend WithEvents Panel_Op As Panel
    Friend WithEvents Button_Op_Back As Button
    Friend WithEvents Button_Op_Next As Button
    Friend WithEvents Button_Op_OK As Button
    Friend WithEvents TabControl_Wizard As TabControl
    Friend WithEvents TabPage_PcOverLimit As TabPage
    Friend WithEvents TabPage_SelectBackup As TabPage
    Friend WithEvents TabPage_ViewBackup As TabPage
    Friend WithEvents Label_Step2_Des3 As Label
End Class
End Namespace
