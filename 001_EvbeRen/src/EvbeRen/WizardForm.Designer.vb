Namespace EvbeRen
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class WizardForm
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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(WizardForm))
        Me.Label_NewAccountInfo_text = New System.Windows.Forms.Label()
        Me.Label_NewAccountInfo_Title = New System.Windows.Forms.Label()
        Me.Label_ChangeMySyncFolder_Sel = New System.Windows.Forms.Label()
        Me.Label_Step2_Des2 = New System.Windows.Forms.Label()
        Me.TextBox_UserSelect = New System.Windows.Forms.TextBox()
        Me.PictureBox_ChangeMySyncFolder = New System.Windows.Forms.PictureBox()
        Me.Label_Step2_Des1 = New System.Windows.Forms.Label()
        Me.Button_UserSelect = New System.Windows.Forms.Button()
        Me.PictureBox_PStep = New System.Windows.Forms.Button()
        Me.PictureBox_NStep = New System.Windows.Forms.Button()
        Me.Label_PageCount = New System.Windows.Forms.Label()
        Me.PictureBox_ShareEasy = New System.Windows.Forms.PictureBox()
        Me.Label_ShareEasy_Title = New System.Windows.Forms.Label()
        Me.Label_ShareEasy_Text = New System.Windows.Forms.Label()
        Me.LinkLabel_AccessAnyWhere = New System.Windows.Forms.LinkLabel()
        Me.PictureBox_AccessAnyWhere = New System.Windows.Forms.PictureBox()
        Me.Label_AccessAnyWhere_Title = New System.Windows.Forms.Label()
        Me.PictureBox_NotiIcon = New System.Windows.Forms.PictureBox()
        Me.Label_NotiIcon_Title = New System.Windows.Forms.Label()
        Me.Label_NotiIcon_text = New System.Windows.Forms.Label()
        Me.Panel_Op = New System.Windows.Forms.Panel()
        Me.Button_Op_OK = New System.Windows.Forms.Button()
        Me.Button_Op_Back = New System.Windows.Forms.Button()
        Me.Button_Op_Next = New System.Windows.Forms.Button()
        Me.PictureBox_WhatIsSync = New System.Windows.Forms.PictureBox()
        Me.Label_WhatIsSync_Title = New System.Windows.Forms.Label()
        Me.Label_WhatIsSync_Text = New System.Windows.Forms.Label()
        Me.TabControl_Wizard = New System.Windows.Forms.TabControl()
        Me.TabPage_NewAccountInfo = New System.Windows.Forms.TabPage()
        Me.TabPage_ChangeMySyncFolder = New System.Windows.Forms.TabPage()
        Me.TabPage_ShareEasy = New System.Windows.Forms.TabPage()
        Me.TabPage_AccessAnyWhere = New System.Windows.Forms.TabPage()
        Me.TabPage_NotiIcon = New System.Windows.Forms.TabPage()
        Me.TabPage_WhatIsSync = New System.Windows.Forms.TabPage()
        Me.TabPage_SelectSync = New System.Windows.Forms.TabPage()
        Me.Button_SelectSync = New System.Windows.Forms.Button()
        Me.Label_SelectSunc_Text1 = New System.Windows.Forms.Label()
        Me.PictureBox_SelectSync = New System.Windows.Forms.PictureBox()
        Me.Label_SelectSunc_Title = New System.Windows.Forms.Label()
        Me.Label_SelectSunc_Text = New System.Windows.Forms.Label()
        Me.TabPage_Omnistor_1 = New System.Windows.Forms.TabPage()
        Me.PictureBox_omnistor_1 = New System.Windows.Forms.PictureBox()
        Me.Label_Omnistor_1_Title = New System.Windows.Forms.Label()
        Me.Label_Omnistor_1_Des = New System.Windows.Forms.Label()
        Me.TabPage_Omnistor_2 = New System.Windows.Forms.TabPage()
        Me.Label_Omnistor_2_selSyncFolder = New System.Windows.Forms.Label()
        Me.Button_omnistor_2_selSyncFolder = New System.Windows.Forms.Button()
        Me.TextBox_omnistor_2_selSyncFolder = New System.Windows.Forms.TextBox()
        Me.PictureBox_omnistor_2 = New System.Windows.Forms.PictureBox()
        Me.Label_Omnistor_2_Title = New System.Windows.Forms.Label()
        Me.TabPage_aransomware = New System.Windows.Forms.TabPage()
        Me.PictureBox_Aransomware = New System.Windows.Forms.PictureBox()
        Me.Label_Aransomware_Title = New System.Windows.Forms.Label()
        Me.Label_Aransomware_Text = New System.Windows.Forms.Label()
        CType(Me.PictureBox_ChangeMySyncFolder, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.PictureBox_ShareEasy, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.PictureBox_AccessAnyWhere, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.PictureBox_NotiIcon, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.Panel_Op.SuspendLayout()
        CType(Me.PictureBox_WhatIsSync, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.TabControl_Wizard.SuspendLayout()
        Me.TabPage_NewAccountInfo.SuspendLayout()
        Me.TabPage_ChangeMySyncFolder.SuspendLayout()
        Me.TabPage_ShareEasy.SuspendLayout()
        Me.TabPage_AccessAnyWhere.SuspendLayout()
        Me.TabPage_NotiIcon.SuspendLayout()
        Me.TabPage_WhatIsSync.SuspendLayout()
        Me.TabPage_SelectSync.SuspendLayout()
        CType(Me.PictureBox_SelectSync, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.TabPage_Omnistor_1.SuspendLayout()
        CType(Me.PictureBox_omnistor_1, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.TabPage_Omnistor_2.SuspendLayout()
        CType(Me.PictureBox_omnistor_2, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.TabPage_aransomware.SuspendLayout()
        CType(Me.PictureBox_Aransomware, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'Label_NewAccountInfo_text
        '
        Me.Label_NewAccountInfo_text.BackColor = System.Drawing.Color.Transparent
        Me.Label_NewAccountInfo_text.Font = New System.Drawing.Font("微軟正黑體", 13.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Pixel, CType(136, Byte))
        Me.Label_NewAccountInfo_text.ForeColor = System.Drawing.Color.FromArgb(CType(CType(54, Byte), Integer), CType(CType(75, Byte), Integer), CType(CType(89, Byte), Integer))
        Me.Label_NewAccountInfo_text.Location = New System.Drawing.Point(30, 105)
        Me.Label_NewAccountInfo_text.Name = "Label_NewAccountInfo_text"
        Me.Label_NewAccountInfo_text.Size = New System.Drawing.Size(577, 117)
        Me.Label_NewAccountInfo_text.TabIndex = 2
        Me.Label_NewAccountInfo_text.Text = "Welcome to BRIVERIA WebStorage , XXXXX!  Once you have registered as BRIVERIA WebStorage " & _
    "member, you are granted to a wide range of services from productivies to entertai" & _
    "nment."
        '
        'Label_NewAccountInfo_Title
        '
        Me.Label_NewAccountInfo_Title.BackColor = System.Drawing.Color.Transparent
        Me.Label_NewAccountInfo_Title.Font = New System.Drawing.Font("微軟正黑體", 21.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Pixel, CType(136, Byte))
        Me.Label_NewAccountInfo_Title.ForeColor = System.Drawing.Color.FromArgb(CType(CType(35, Byte), Integer), CType(CType(80, Byte), Integer), CType(CType(173, Byte), Integer))
        Me.Label_NewAccountInfo_Title.Location = New System.Drawing.Point(25, 35)
        Me.Label_NewAccountInfo_Title.Name = "Label_NewAccountInfo_Title"
        Me.Label_NewAccountInfo_Title.Size = New System.Drawing.Size(582, 60)
        Me.Label_NewAccountInfo_Title.TabIndex = 0
        Me.Label_NewAccountInfo_Title.Text = "Welcome to BRIVERIA WebStorage"
        '
        'Label_ChangeMySyncFolder_Sel
        '
        Me.Label_ChangeMySyncFolder_Sel.AutoSize = True
        Me.Label_ChangeMySyncFolder_Sel.BackColor = System.Drawing.Color.Transparent
        Me.Label_ChangeMySyncFolder_Sel.Font = New System.Drawing.Font("新細明體", 13.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Pixel, CType(136, Byte))
        Me.Label_ChangeMySyncFolder_Sel.ForeColor = System.Drawing.Color.FromArgb(CType(CType(35, Byte), Integer), CType(CType(80, Byte), Integer), CType(CType(173, Byte), Integer))
        Me.Label_ChangeMySyncFolder_Sel.Location = New System.Drawing.Point(29, 366)
        Me.Label_ChangeMySyncFolder_Sel.Name = "Label_ChangeMySyncFolder_Sel"
        Me.Label_ChangeMySyncFolder_Sel.Size = New System.Drawing.Size(133, 13)
        Me.Label_ChangeMySyncFolder_Sel.TabIndex = 35
        Me.Label_ChangeMySyncFolder_Sel.Text = "Set MySyncFolder ...."
        '
        'Label_Step2_Des2
        '
        Me.Label_Step2_Des2.BackColor = System.Drawing.Color.Transparent
        Me.Label_Step2_Des2.Font = New System.Drawing.Font("微軟正黑體", 13.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Pixel, CType(136, Byte))
        Me.Label_Step2_Des2.ForeColor = System.Drawing.Color.FromArgb(CType(CType(54, Byte), Integer), CType(CType(75, Byte), Integer), CType(CType(89, Byte), Integer))
        Me.Label_Step2_Des2.Location = New System.Drawing.Point(27, 276)
        Me.Label_Step2_Des2.Name = "Label_Step2_Des2"
        Me.Label_Step2_Des2.Size = New System.Drawing.Size(580, 82)
        Me.Label_Step2_Des2.TabIndex = 34
        Me.Label_Step2_Des2.Text = "Everything you drag into MySyncFolder will automatically sync up to all your devi" & _
    "ces and allows you to get it anytime, anywhere."
        '
        'TextBox_UserSelect
        '
        Me.TextBox_UserSelect.Font = New System.Drawing.Font("微軟正黑體", 12.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Pixel, CType(136, Byte))
        Me.TextBox_UserSelect.Location = New System.Drawing.Point(30, 392)
        Me.TextBox_UserSelect.Margin = New System.Windows.Forms.Padding(3, 4, 3, 4)
        Me.TextBox_UserSelect.Name = "TextBox_UserSelect"
        Me.TextBox_UserSelect.ReadOnly = True
        Me.TextBox_UserSelect.Size = New System.Drawing.Size(448, 23)
        Me.TextBox_UserSelect.TabIndex = 33
        '
        'PictureBox_ChangeMySyncFolder
        '
        Me.PictureBox_ChangeMySyncFolder.BackColor = System.Drawing.Color.Transparent
        Me.PictureBox_ChangeMySyncFolder.BackgroundImage = My.Resources.Resources.pic_07
        Me.PictureBox_ChangeMySyncFolder.BackgroundImageLayout = System.Windows.Forms.ImageLayout.Zoom
        Me.PictureBox_ChangeMySyncFolder.Location = New System.Drawing.Point(30, 100)
        Me.PictureBox_ChangeMySyncFolder.Margin = New System.Windows.Forms.Padding(3, 4, 3, 4)
        Me.PictureBox_ChangeMySyncFolder.Name = "PictureBox_ChangeMySyncFolder"
        Me.PictureBox_ChangeMySyncFolder.Size = New System.Drawing.Size(577, 165)
        Me.PictureBox_ChangeMySyncFolder.TabIndex = 32
        Me.PictureBox_ChangeMySyncFolder.TabStop = False
        '
        'Label_Step2_Des1
        '
        Me.Label_Step2_Des1.BackColor = System.Drawing.Color.Transparent
        Me.Label_Step2_Des1.Font = New System.Drawing.Font("微軟正黑體", 21.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Pixel, CType(136, Byte))
        Me.Label_Step2_Des1.ForeColor = System.Drawing.Color.FromArgb(CType(CType(35, Byte), Integer), CType(CType(80, Byte), Integer), CType(CType(173, Byte), Integer))
        Me.Label_Step2_Des1.Location = New System.Drawing.Point(25, 35)
        Me.Label_Step2_Des1.Name = "Label_Step2_Des1"
        Me.Label_Step2_Des1.Size = New System.Drawing.Size(582, 53)
        Me.Label_Step2_Des1.TabIndex = 30
        Me.Label_Step2_Des1.Text = "WebStorage File Transfer"
        '
        'Button_UserSelect
        '
        Me.Button_UserSelect.BackColor = System.Drawing.Color.FromArgb(CType(CType(35, Byte), Integer), CType(CType(80, Byte), Integer), CType(CType(173, Byte), Integer))
        Me.Button_UserSelect.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.Button_UserSelect.Font = New System.Drawing.Font("微軟正黑體", 12.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Pixel, CType(136, Byte))
        Me.Button_UserSelect.ForeColor = System.Drawing.Color.White
        Me.Button_UserSelect.Location = New System.Drawing.Point(484, 388)
        Me.Button_UserSelect.Margin = New System.Windows.Forms.Padding(3, 4, 3, 4)
        Me.Button_UserSelect.Name = "Button_UserSelect"
        Me.Button_UserSelect.Size = New System.Drawing.Size(133, 29)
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
        Me.PictureBox_PStep.Location = New System.Drawing.Point(429, 512)
        Me.PictureBox_PStep.Margin = New System.Windows.Forms.Padding(3, 4, 3, 4)
        Me.PictureBox_PStep.Name = "PictureBox_PStep"
        Me.PictureBox_PStep.Size = New System.Drawing.Size(140, 48)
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
        Me.PictureBox_NStep.Location = New System.Drawing.Point(576, 513)
        Me.PictureBox_NStep.Margin = New System.Windows.Forms.Padding(3, 4, 3, 4)
        Me.PictureBox_NStep.Name = "PictureBox_NStep"
        Me.PictureBox_NStep.Size = New System.Drawing.Size(140, 48)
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
        Me.Label_PageCount.Location = New System.Drawing.Point(16, 20)
        Me.Label_PageCount.Name = "Label_PageCount"
        Me.Label_PageCount.Size = New System.Drawing.Size(20, 12)
        Me.Label_PageCount.TabIndex = 22
        Me.Label_PageCount.Text = "1/1"
        '
        'PictureBox_ShareEasy
        '
        Me.PictureBox_ShareEasy.BackColor = System.Drawing.Color.Transparent
        Me.PictureBox_ShareEasy.Image = My.Resources.Resources.pic_02
        Me.PictureBox_ShareEasy.Location = New System.Drawing.Point(30, 100)
        Me.PictureBox_ShareEasy.Margin = New System.Windows.Forms.Padding(3, 4, 3, 4)
        Me.PictureBox_ShareEasy.Name = "PictureBox_ShareEasy"
        Me.PictureBox_ShareEasy.Size = New System.Drawing.Size(577, 165)
        Me.PictureBox_ShareEasy.SizeMode = System.Windows.Forms.PictureBoxSizeMode.Zoom
        Me.PictureBox_ShareEasy.TabIndex = 2
        Me.PictureBox_ShareEasy.TabStop = False
        '
        'Label_ShareEasy_Title
        '
        Me.Label_ShareEasy_Title.BackColor = System.Drawing.Color.Transparent
        Me.Label_ShareEasy_Title.Font = New System.Drawing.Font("微軟正黑體", 21.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Pixel)
        Me.Label_ShareEasy_Title.ForeColor = System.Drawing.Color.FromArgb(CType(CType(35, Byte), Integer), CType(CType(80, Byte), Integer), CType(CType(173, Byte), Integer))
        Me.Label_ShareEasy_Title.Location = New System.Drawing.Point(25, 35)
        Me.Label_ShareEasy_Title.Name = "Label_ShareEasy_Title"
        Me.Label_ShareEasy_Title.Size = New System.Drawing.Size(582, 53)
        Me.Label_ShareEasy_Title.TabIndex = 0
        Me.Label_ShareEasy_Title.Text = "Sharing ................."
        '
        'Label_ShareEasy_Text
        '
        Me.Label_ShareEasy_Text.BackColor = System.Drawing.Color.Transparent
        Me.Label_ShareEasy_Text.Font = New System.Drawing.Font("微軟正黑體", 13.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Pixel)
        Me.Label_ShareEasy_Text.ForeColor = System.Drawing.Color.FromArgb(CType(CType(54, Byte), Integer), CType(CType(75, Byte), Integer), CType(CType(89, Byte), Integer))
        Me.Label_ShareEasy_Text.Location = New System.Drawing.Point(27, 276)
        Me.Label_ShareEasy_Text.Name = "Label_ShareEasy_Text"
        Me.Label_ShareEasy_Text.Size = New System.Drawing.Size(580, 111)
        Me.Label_ShareEasy_Text.TabIndex = 1
        Me.Label_ShareEasy_Text.Text = "Just onr click............"
        '
        'LinkLabel_AccessAnyWhere
        '
        Me.LinkLabel_AccessAnyWhere.BackColor = System.Drawing.Color.Transparent
        Me.LinkLabel_AccessAnyWhere.DisabledLinkColor = System.Drawing.Color.FromArgb(CType(CType(54, Byte), Integer), CType(CType(75, Byte), Integer), CType(CType(89, Byte), Integer))
        Me.LinkLabel_AccessAnyWhere.Font = New System.Drawing.Font("微軟正黑體", 13.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Pixel)
        Me.LinkLabel_AccessAnyWhere.ForeColor = System.Drawing.Color.FromArgb(CType(CType(54, Byte), Integer), CType(CType(75, Byte), Integer), CType(CType(89, Byte), Integer))
        Me.LinkLabel_AccessAnyWhere.LinkArea = New System.Windows.Forms.LinkArea(62, 18)
        Me.LinkLabel_AccessAnyWhere.LinkColor = System.Drawing.Color.FromArgb(CType(CType(54, Byte), Integer), CType(CType(75, Byte), Integer), CType(CType(89, Byte), Integer))
        Me.LinkLabel_AccessAnyWhere.Location = New System.Drawing.Point(27, 276)
        Me.LinkLabel_AccessAnyWhere.Name = "LinkLabel_AccessAnyWhere"
        Me.LinkLabel_AccessAnyWhere.Size = New System.Drawing.Size(577, 115)
        Me.LinkLabel_AccessAnyWhere.TabIndex = 3
        Me.LinkLabel_AccessAnyWhere.TabStop = True
        Me.LinkLabel_AccessAnyWhere.Text = "Access your files with other prople's computer, just login to www.cloudsync.example." & _
    " Ther................"
        Me.LinkLabel_AccessAnyWhere.UseCompatibleTextRendering = True
        Me.LinkLabel_AccessAnyWhere.VisitedLinkColor = System.Drawing.Color.FromArgb(CType(CType(69, Byte), Integer), CType(CType(119, Byte), Integer), CType(CType(158, Byte), Integer))
        '
        'PictureBox_AccessAnyWhere
        '
        Me.PictureBox_AccessAnyWhere.BackColor = System.Drawing.Color.Transparent
        Me.PictureBox_AccessAnyWhere.Image = My.Resources.Resources.pic_03
        Me.PictureBox_AccessAnyWhere.Location = New System.Drawing.Point(30, 100)
        Me.PictureBox_AccessAnyWhere.Margin = New System.Windows.Forms.Padding(3, 4, 3, 4)
        Me.PictureBox_AccessAnyWhere.Name = "PictureBox_AccessAnyWhere"
        Me.PictureBox_AccessAnyWhere.Size = New System.Drawing.Size(577, 165)
        Me.PictureBox_AccessAnyWhere.SizeMode = System.Windows.Forms.PictureBoxSizeMode.Zoom
        Me.PictureBox_AccessAnyWhere.TabIndex = 2
        Me.PictureBox_AccessAnyWhere.TabStop = False
        '
        'Label_AccessAnyWhere_Title
        '
        Me.Label_AccessAnyWhere_Title.BackColor = System.Drawing.Color.Transparent
        Me.Label_AccessAnyWhere_Title.Font = New System.Drawing.Font("微軟正黑體", 21.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Pixel)
        Me.Label_AccessAnyWhere_Title.ForeColor = System.Drawing.Color.FromArgb(CType(CType(35, Byte), Integer), CType(CType(80, Byte), Integer), CType(CType(173, Byte), Integer))
        Me.Label_AccessAnyWhere_Title.Location = New System.Drawing.Point(25, 35)
        Me.Label_AccessAnyWhere_Title.Name = "Label_AccessAnyWhere_Title"
        Me.Label_AccessAnyWhere_Title.Size = New System.Drawing.Size(582, 53)
        Me.Label_AccessAnyWhere_Title.TabIndex = 0
        Me.Label_AccessAnyWhere_Title.Text = "Access your files  ................."
        '
        'PictureBox_NotiIcon
        '
        Me.PictureBox_NotiIcon.BackColor = System.Drawing.Color.Transparent
        Me.PictureBox_NotiIcon.Image = My.Resources.Resources.pic_04
        Me.PictureBox_NotiIcon.Location = New System.Drawing.Point(30, 100)
        Me.PictureBox_NotiIcon.Margin = New System.Windows.Forms.Padding(3, 4, 3, 4)
        Me.PictureBox_NotiIcon.Name = "PictureBox_NotiIcon"
        Me.PictureBox_NotiIcon.Size = New System.Drawing.Size(577, 165)
        Me.PictureBox_NotiIcon.SizeMode = System.Windows.Forms.PictureBoxSizeMode.Zoom
        Me.PictureBox_NotiIcon.TabIndex = 2
        Me.PictureBox_NotiIcon.TabStop = False
        '
        'Label_NotiIcon_Title
        '
        Me.Label_NotiIcon_Title.BackColor = System.Drawing.Color.Transparent
        Me.Label_NotiIcon_Title.Font = New System.Drawing.Font("微軟正黑體", 21.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Pixel)
        Me.Label_NotiIcon_Title.ForeColor = System.Drawing.Color.FromArgb(CType(CType(35, Byte), Integer), CType(CType(80, Byte), Integer), CType(CType(173, Byte), Integer))
        Me.Label_NotiIcon_Title.Location = New System.Drawing.Point(25, 35)
        Me.Label_NotiIcon_Title.Name = "Label_NotiIcon_Title"
        Me.Label_NotiIcon_Title.Size = New System.Drawing.Size(582, 53)
        Me.Label_NotiIcon_Title.TabIndex = 0
        Me.Label_NotiIcon_Title.Text = "The notification ar ................."
        '
        'Label_NotiIcon_text
        '
        Me.Label_NotiIcon_text.BackColor = System.Drawing.Color.Transparent
        Me.Label_NotiIcon_text.Font = New System.Drawing.Font("微軟正黑體", 13.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Pixel)
        Me.Label_NotiIcon_text.ForeColor = System.Drawing.Color.FromArgb(CType(CType(54, Byte), Integer), CType(CType(75, Byte), Integer), CType(CType(89, Byte), Integer))
        Me.Label_NotiIcon_text.Location = New System.Drawing.Point(27, 276)
        Me.Label_NotiIcon_text.Name = "Label_NotiIcon_text"
        Me.Label_NotiIcon_text.Size = New System.Drawing.Size(580, 114)
        Me.Label_NotiIcon_text.TabIndex = 1
        Me.Label_NotiIcon_text.Text = "You may find the location of WebStorage notification area icon near the other sys" & _
    "tem default icon..........." & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & "Click the icon to open MySyncFolder quickly, access WebStorag" & _
    "........." & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10)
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
        Me.Panel_Op.Location = New System.Drawing.Point(-2, 410)
        Me.Panel_Op.Margin = New System.Windows.Forms.Padding(3, 4, 3, 4)
        Me.Panel_Op.Name = "Panel_Op"
        Me.Panel_Op.Size = New System.Drawing.Size(647, 44)
        Me.Panel_Op.TabIndex = 26
        '
        'Button_Op_OK
        '
        Me.Button_Op_OK.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.Button_Op_OK.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.Button_Op_OK.Font = New System.Drawing.Font("微軟正黑體", 12.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Pixel)
        Me.Button_Op_OK.ForeColor = System.Drawing.Color.White
        Me.Button_Op_OK.Location = New System.Drawing.Point(544, 7)
        Me.Button_Op_OK.Margin = New System.Windows.Forms.Padding(3, 4, 3, 4)
        Me.Button_Op_OK.Name = "Button_Op_OK"
        Me.Button_Op_OK.Size = New System.Drawing.Size(91, 26)
        Me.Button_Op_OK.TabIndex = 23
        Me.Button_Op_OK.Text = "O"
        Me.Button_Op_OK.UseVisualStyleBackColor = True
        Me.Button_Op_OK.Visible = False
        '
        'Button_Op_Back
        '
        Me.Button_Op_Back.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.Button_Op_Back.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.Button_Op_Back.Font = New System.Drawing.Font("微軟正黑體", 12.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Pixel)
        Me.Button_Op_Back.ForeColor = System.Drawing.Color.White
        Me.Button_Op_Back.Location = New System.Drawing.Point(442, 7)
        Me.Button_Op_Back.Margin = New System.Windows.Forms.Padding(3, 4, 3, 4)
        Me.Button_Op_Back.Name = "Button_Op_Back"
        Me.Button_Op_Back.Size = New System.Drawing.Size(91, 26)
        Me.Button_Op_Back.TabIndex = 13
        Me.Button_Op_Back.Text = "B"
        Me.Button_Op_Back.UseVisualStyleBackColor = True
        '
        'Button_Op_Next
        '
        Me.Button_Op_Next.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.Button_Op_Next.Font = New System.Drawing.Font("微軟正黑體", 12.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Pixel)
        Me.Button_Op_Next.Location = New System.Drawing.Point(544, 7)
        Me.Button_Op_Next.Margin = New System.Windows.Forms.Padding(3, 4, 3, 4)
        Me.Button_Op_Next.Name = "Button_Op_Next"
        Me.Button_Op_Next.Size = New System.Drawing.Size(91, 26)
        Me.Button_Op_Next.TabIndex = 12
        Me.Button_Op_Next.Text = "N"
        Me.Button_Op_Next.UseVisualStyleBackColor = True
        '
        'PictureBox_WhatIsSync
        '
        Me.PictureBox_WhatIsSync.BackColor = System.Drawing.Color.Transparent
        Me.PictureBox_WhatIsSync.Image = My.Resources.Resources.pic_08
        Me.PictureBox_WhatIsSync.Location = New System.Drawing.Point(30, 100)
        Me.PictureBox_WhatIsSync.Margin = New System.Windows.Forms.Padding(3, 4, 3, 4)
        Me.PictureBox_WhatIsSync.Name = "PictureBox_WhatIsSync"
        Me.PictureBox_WhatIsSync.Size = New System.Drawing.Size(577, 165)
        Me.PictureBox_WhatIsSync.SizeMode = System.Windows.Forms.PictureBoxSizeMode.Zoom
        Me.PictureBox_WhatIsSync.TabIndex = 2
        Me.PictureBox_WhatIsSync.TabStop = False
        '
        'Label_WhatIsSync_Title
        '
        Me.Label_WhatIsSync_Title.BackColor = System.Drawing.Color.Transparent
        Me.Label_WhatIsSync_Title.Font = New System.Drawing.Font("微軟正黑體", 21.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Pixel)
        Me.Label_WhatIsSync_Title.ForeColor = System.Drawing.Color.FromArgb(CType(CType(35, Byte), Integer), CType(CType(80, Byte), Integer), CType(CType(173, Byte), Integer))
        Me.Label_WhatIsSync_Title.Location = New System.Drawing.Point(25, 35)
        Me.Label_WhatIsSync_Title.Name = "Label_WhatIsSync_Title"
        Me.Label_WhatIsSync_Title.Size = New System.Drawing.Size(582, 53)
        Me.Label_WhatIsSync_Title.TabIndex = 0
        Me.Label_WhatIsSync_Title.Text = "Drag to sync....."
        '
        'Label_WhatIsSync_Text
        '
        Me.Label_WhatIsSync_Text.BackColor = System.Drawing.Color.Transparent
        Me.Label_WhatIsSync_Text.Font = New System.Drawing.Font("微軟正黑體", 13.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Pixel)
        Me.Label_WhatIsSync_Text.ForeColor = System.Drawing.Color.FromArgb(CType(CType(54, Byte), Integer), CType(CType(75, Byte), Integer), CType(CType(89, Byte), Integer))
        Me.Label_WhatIsSync_Text.Location = New System.Drawing.Point(27, 276)
        Me.Label_WhatIsSync_Text.Name = "Label_WhatIsSync_Text"
        Me.Label_WhatIsSync_Text.Size = New System.Drawing.Size(581, 109)
        Me.Label_WhatIsSync_Text.TabIndex = 1
        Me.Label_WhatIsSync_Text.Text = "Everything you drag into MySyncFolder will automatically............"
        '
        'TabControl_Wizard
        '
        Me.TabControl_Wizard.Controls.Add(Me.TabPage_NewAccountInfo)
        Me.TabControl_Wizard.Controls.Add(Me.TabPage_ChangeMySyncFolder)
        Me.TabControl_Wizard.Controls.Add(Me.TabPage_ShareEasy)
        Me.TabControl_Wizard.Controls.Add(Me.TabPage_AccessAnyWhere)
        Me.TabControl_Wizard.Controls.Add(Me.TabPage_NotiIcon)
        Me.TabControl_Wizard.Controls.Add(Me.TabPage_WhatIsSync)
        Me.TabControl_Wizard.Controls.Add(Me.TabPage_SelectSync)
        Me.TabControl_Wizard.Controls.Add(Me.TabPage_Omnistor_1)
        Me.TabControl_Wizard.Controls.Add(Me.TabPage_Omnistor_2)
        Me.TabControl_Wizard.Controls.Add(Me.TabPage_aransomware)
        Me.TabControl_Wizard.Location = New System.Drawing.Point(-1, -3)
        Me.TabControl_Wizard.Margin = New System.Windows.Forms.Padding(3, 4, 3, 4)
        Me.TabControl_Wizard.Name = "TabControl_Wizard"
        Me.TabControl_Wizard.SelectedIndex = 0
        Me.TabControl_Wizard.Size = New System.Drawing.Size(647, 457)
        Me.TabControl_Wizard.TabIndex = 28
        '
        'TabPage_NewAccountInfo
        '
        Me.TabPage_NewAccountInfo.BackgroundImage = My.Resources.Resources.bg_login
        Me.TabPage_NewAccountInfo.BackgroundImageLayout = System.Windows.Forms.ImageLayout.Stretch
        Me.TabPage_NewAccountInfo.Controls.Add(Me.Label_NewAccountInfo_text)
        Me.TabPage_NewAccountInfo.Controls.Add(Me.Label_NewAccountInfo_Title)
        Me.TabPage_NewAccountInfo.Location = New System.Drawing.Point(4, 22)
        Me.TabPage_NewAccountInfo.Margin = New System.Windows.Forms.Padding(3, 4, 3, 4)
        Me.TabPage_NewAccountInfo.Name = "TabPage_NewAccountInfo"
        Me.TabPage_NewAccountInfo.Padding = New System.Windows.Forms.Padding(3, 4, 3, 4)
        Me.TabPage_NewAccountInfo.Size = New System.Drawing.Size(639, 431)
        Me.TabPage_NewAccountInfo.TabIndex = 0
        Me.TabPage_NewAccountInfo.Text = "AccountInfo"
        Me.TabPage_NewAccountInfo.UseVisualStyleBackColor = True
        '
        'TabPage_ChangeMySyncFolder
        '
        Me.TabPage_ChangeMySyncFolder.BackgroundImage = My.Resources.Resources.bg_login
        Me.TabPage_ChangeMySyncFolder.BackgroundImageLayout = System.Windows.Forms.ImageLayout.Stretch
        Me.TabPage_ChangeMySyncFolder.Controls.Add(Me.Label_ChangeMySyncFolder_Sel)
        Me.TabPage_ChangeMySyncFolder.Controls.Add(Me.PictureBox_ChangeMySyncFolder)
        Me.TabPage_ChangeMySyncFolder.Controls.Add(Me.Label_Step2_Des2)
        Me.TabPage_ChangeMySyncFolder.Controls.Add(Me.Button_UserSelect)
        Me.TabPage_ChangeMySyncFolder.Controls.Add(Me.TextBox_UserSelect)
        Me.TabPage_ChangeMySyncFolder.Controls.Add(Me.Label_Step2_Des1)
        Me.TabPage_ChangeMySyncFolder.Location = New System.Drawing.Point(4, 22)
        Me.TabPage_ChangeMySyncFolder.Margin = New System.Windows.Forms.Padding(3, 4, 3, 4)
        Me.TabPage_ChangeMySyncFolder.Name = "TabPage_ChangeMySyncFolder"
        Me.TabPage_ChangeMySyncFolder.Padding = New System.Windows.Forms.Padding(3, 4, 3, 4)
        Me.TabPage_ChangeMySyncFolder.Size = New System.Drawing.Size(639, 431)
        Me.TabPage_ChangeMySyncFolder.TabIndex = 1
        Me.TabPage_ChangeMySyncFolder.Text = "ChSyncFolder"
        Me.TabPage_ChangeMySyncFolder.UseVisualStyleBackColor = True
        '
        'TabPage_ShareEasy
        '
        Me.TabPage_ShareEasy.BackgroundImage = My.Resources.Resources.bg_login
        Me.TabPage_ShareEasy.BackgroundImageLayout = System.Windows.Forms.ImageLayout.Stretch
        Me.TabPage_ShareEasy.Controls.Add(Me.PictureBox_ShareEasy)
        Me.TabPage_ShareEasy.Controls.Add(Me.Label_ShareEasy_Title)
        Me.TabPage_ShareEasy.Controls.Add(Me.Label_ShareEasy_Text)
        Me.TabPage_ShareEasy.Location = New System.Drawing.Point(4, 22)
        Me.TabPage_ShareEasy.Margin = New System.Windows.Forms.Padding(3, 4, 3, 4)
        Me.TabPage_ShareEasy.Name = "TabPage_ShareEasy"
        Me.TabPage_ShareEasy.Size = New System.Drawing.Size(639, 431)
        Me.TabPage_ShareEasy.TabIndex = 2
        Me.TabPage_ShareEasy.Text = "ShareEasy"
        Me.TabPage_ShareEasy.UseVisualStyleBackColor = True
        '
        'TabPage_AccessAnyWhere
        '
        Me.TabPage_AccessAnyWhere.BackgroundImage = My.Resources.Resources.bg_login
        Me.TabPage_AccessAnyWhere.BackgroundImageLayout = System.Windows.Forms.ImageLayout.Stretch
        Me.TabPage_AccessAnyWhere.Controls.Add(Me.LinkLabel_AccessAnyWhere)
        Me.TabPage_AccessAnyWhere.Controls.Add(Me.PictureBox_AccessAnyWhere)
        Me.TabPage_AccessAnyWhere.Controls.Add(Me.Label_AccessAnyWhere_Title)
        Me.TabPage_AccessAnyWhere.Location = New System.Drawing.Point(4, 22)
        Me.TabPage_AccessAnyWhere.Margin = New System.Windows.Forms.Padding(3, 4, 3, 4)
        Me.TabPage_AccessAnyWhere.Name = "TabPage_AccessAnyWhere"
        Me.TabPage_AccessAnyWhere.Size = New System.Drawing.Size(639, 431)
        Me.TabPage_AccessAnyWhere.TabIndex = 3
        Me.TabPage_AccessAnyWhere.Text = "AccessAny"
        Me.TabPage_AccessAnyWhere.UseVisualStyleBackColor = True
        '
        'TabPage_NotiIcon
        '
        Me.TabPage_NotiIcon.BackColor = System.Drawing.Color.Transparent
        Me.TabPage_NotiIcon.BackgroundImage = My.Resources.Resources.bg_login
        Me.TabPage_NotiIcon.BackgroundImageLayout = System.Windows.Forms.ImageLayout.Stretch
        Me.TabPage_NotiIcon.Controls.Add(Me.PictureBox_NotiIcon)
        Me.TabPage_NotiIcon.Controls.Add(Me.Label_NotiIcon_Title)
        Me.TabPage_NotiIcon.Controls.Add(Me.Label_NotiIcon_text)
        Me.TabPage_NotiIcon.Location = New System.Drawing.Point(4, 22)
        Me.TabPage_NotiIcon.Margin = New System.Windows.Forms.Padding(3, 4, 3, 4)
        Me.TabPage_NotiIcon.Name = "TabPage_NotiIcon"
        Me.TabPage_NotiIcon.Size = New System.Drawing.Size(639, 431)
        Me.TabPage_NotiIcon.TabIndex = 4
        Me.TabPage_NotiIcon.Text = "NotiIcon"
        '
        'TabPage_WhatIsSync
        '
        Me.TabPage_WhatIsSync.BackColor = System.Drawing.Color.Transparent
        Me.TabPage_WhatIsSync.BackgroundImage = My.Resources.Resources.bg_login
        Me.TabPage_WhatIsSync.BackgroundImageLayout = System.Windows.Forms.ImageLayout.Stretch
        Me.TabPage_WhatIsSync.Controls.Add(Me.PictureBox_WhatIsSync)
        Me.TabPage_WhatIsSync.Controls.Add(Me.Label_WhatIsSync_Title)
        Me.TabPage_WhatIsSync.Controls.Add(Me.Label_WhatIsSync_Text)
        Me.TabPage_WhatIsSync.Location = New System.Drawing.Point(4, 22)
        Me.TabPage_WhatIsSync.Margin = New System.Windows.Forms.Padding(3, 4, 3, 4)
        Me.TabPage_WhatIsSync.Name = "TabPage_WhatIsSync"
        Me.TabPage_WhatIsSync.Size = New System.Drawing.Size(639, 431)
        Me.TabPage_WhatIsSync.TabIndex = 5
        Me.TabPage_WhatIsSync.Text = "WhatIsSync"
        '
        'TabPage_SelectSync
        '
        Me.TabPage_SelectSync.BackgroundImage = My.Resources.Resources.bg_login
        Me.TabPage_SelectSync.BackgroundImageLayout = System.Windows.Forms.ImageLayout.Stretch
        Me.TabPage_SelectSync.Controls.Add(Me.Button_SelectSync)
        Me.TabPage_SelectSync.Controls.Add(Me.Label_SelectSunc_Text1)
        Me.TabPage_SelectSync.Controls.Add(Me.PictureBox_SelectSync)
        Me.TabPage_SelectSync.Controls.Add(Me.Label_SelectSunc_Title)
        Me.TabPage_SelectSync.Controls.Add(Me.Label_SelectSunc_Text)
        Me.TabPage_SelectSync.Location = New System.Drawing.Point(4, 22)
        Me.TabPage_SelectSync.Margin = New System.Windows.Forms.Padding(3, 4, 3, 4)
        Me.TabPage_SelectSync.Name = "TabPage_SelectSync"
        Me.TabPage_SelectSync.Size = New System.Drawing.Size(639, 431)
        Me.TabPage_SelectSync.TabIndex = 6
        Me.TabPage_SelectSync.Text = "SelSync"
        '
        'Button_SelectSync
        '
        Me.Button_SelectSync.BackColor = System.Drawing.Color.FromArgb(CType(CType(35, Byte), Integer), CType(CType(80, Byte), Integer), CType(CType(173, Byte), Integer))
        Me.Button_SelectSync.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.Button_SelectSync.Font = New System.Drawing.Font("微軟正黑體", 12.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Pixel, CType(136, Byte))
        Me.Button_SelectSync.ForeColor = System.Drawing.Color.White
        Me.Button_SelectSync.Location = New System.Drawing.Point(475, 366)
        Me.Button_SelectSync.Margin = New System.Windows.Forms.Padding(3, 4, 3, 4)
        Me.Button_SelectSync.Name = "Button_SelectSync"
        Me.Button_SelectSync.Size = New System.Drawing.Size(140, 29)
        Me.Button_SelectSync.TabIndex = 30
        Me.Button_SelectSync.Text = "選擇性..."
        Me.Button_SelectSync.UseVisualStyleBackColor = False
        '
        'Label_SelectSunc_Text1
        '
        Me.Label_SelectSunc_Text1.BackColor = System.Drawing.Color.Transparent
        Me.Label_SelectSunc_Text1.Font = New System.Drawing.Font("微軟正黑體", 13.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Pixel)
        Me.Label_SelectSunc_Text1.ForeColor = System.Drawing.Color.FromArgb(CType(CType(54, Byte), Integer), CType(CType(75, Byte), Integer), CType(CType(89, Byte), Integer))
        Me.Label_SelectSunc_Text1.Location = New System.Drawing.Point(27, 350)
        Me.Label_SelectSunc_Text1.Name = "Label_SelectSunc_Text1"
        Me.Label_SelectSunc_Text1.Size = New System.Drawing.Size(442, 45)
        Me.Label_SelectSunc_Text1.TabIndex = 6
        Me.Label_SelectSunc_Text1.Text = "WebStorage已使用空間："
        '
        'PictureBox_SelectSync
        '
        Me.PictureBox_SelectSync.BackColor = System.Drawing.Color.Transparent
        Me.PictureBox_SelectSync.Image = My.Resources.Resources.SelectiveSync
        Me.PictureBox_SelectSync.Location = New System.Drawing.Point(30, 100)
        Me.PictureBox_SelectSync.Margin = New System.Windows.Forms.Padding(3, 4, 3, 4)
        Me.PictureBox_SelectSync.Name = "PictureBox_SelectSync"
        Me.PictureBox_SelectSync.Size = New System.Drawing.Size(577, 165)
        Me.PictureBox_SelectSync.SizeMode = System.Windows.Forms.PictureBoxSizeMode.Zoom
        Me.PictureBox_SelectSync.TabIndex = 5
        Me.PictureBox_SelectSync.TabStop = False
        '
        'Label_SelectSunc_Title
        '
        Me.Label_SelectSunc_Title.BackColor = System.Drawing.Color.Transparent
        Me.Label_SelectSunc_Title.Font = New System.Drawing.Font("微軟正黑體", 21.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Pixel)
        Me.Label_SelectSunc_Title.ForeColor = System.Drawing.Color.FromArgb(CType(CType(35, Byte), Integer), CType(CType(80, Byte), Integer), CType(CType(173, Byte), Integer))
        Me.Label_SelectSunc_Title.Location = New System.Drawing.Point(25, 35)
        Me.Label_SelectSunc_Title.Name = "Label_SelectSunc_Title"
        Me.Label_SelectSunc_Title.Size = New System.Drawing.Size(582, 53)
        Me.Label_SelectSunc_Title.TabIndex = 3
        Me.Label_SelectSunc_Title.Text = "Select sync"
        '
        'Label_SelectSunc_Text
        '
        Me.Label_SelectSunc_Text.BackColor = System.Drawing.Color.Transparent
        Me.Label_SelectSunc_Text.Font = New System.Drawing.Font("微軟正黑體", 13.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Pixel)
        Me.Label_SelectSunc_Text.ForeColor = System.Drawing.Color.FromArgb(CType(CType(54, Byte), Integer), CType(CType(75, Byte), Integer), CType(CType(89, Byte), Integer))
        Me.Label_SelectSunc_Text.Location = New System.Drawing.Point(27, 276)
        Me.Label_SelectSunc_Text.Name = "Label_SelectSunc_Text"
        Me.Label_SelectSunc_Text.Size = New System.Drawing.Size(581, 66)
        Me.Label_SelectSunc_Text.TabIndex = 4
        Me.Label_SelectSunc_Text.Text = "Select sync............"
        '
        'TabPage_Omnistor_1
        '
        Me.TabPage_Omnistor_1.BackColor = System.Drawing.SystemColors.Control
        Me.TabPage_Omnistor_1.BackgroundImage = My.Resources.Resources.bg_login
        Me.TabPage_Omnistor_1.BackgroundImageLayout = System.Windows.Forms.ImageLayout.Stretch
        Me.TabPage_Omnistor_1.Controls.Add(Me.PictureBox_omnistor_1)
        Me.TabPage_Omnistor_1.Controls.Add(Me.Label_Omnistor_1_Title)
        Me.TabPage_Omnistor_1.Controls.Add(Me.Label_Omnistor_1_Des)
        Me.TabPage_Omnistor_1.Location = New System.Drawing.Point(4, 22)
        Me.TabPage_Omnistor_1.Margin = New System.Windows.Forms.Padding(3, 4, 3, 4)
        Me.TabPage_Omnistor_1.Name = "TabPage_Omnistor_1"
        Me.TabPage_Omnistor_1.Size = New System.Drawing.Size(639, 431)
        Me.TabPage_Omnistor_1.TabIndex = 7
        Me.TabPage_Omnistor_1.Text = "Omnistor_OOBE1"
        '
        'PictureBox_omnistor_1
        '
        Me.PictureBox_omnistor_1.BackColor = System.Drawing.Color.Transparent
        Me.PictureBox_omnistor_1.Image = My.Resources.Resources.omnistorlogin_login
        Me.PictureBox_omnistor_1.Location = New System.Drawing.Point(30, 100)
        Me.PictureBox_omnistor_1.Margin = New System.Windows.Forms.Padding(3, 4, 3, 4)
        Me.PictureBox_omnistor_1.Name = "PictureBox_omnistor_1"
        Me.PictureBox_omnistor_1.Size = New System.Drawing.Size(577, 165)
        Me.PictureBox_omnistor_1.SizeMode = System.Windows.Forms.PictureBoxSizeMode.Zoom
        Me.PictureBox_omnistor_1.TabIndex = 5
        Me.PictureBox_omnistor_1.TabStop = False
        '
        'Label_Omnistor_1_Title
        '
        Me.Label_Omnistor_1_Title.BackColor = System.Drawing.Color.Transparent
        Me.Label_Omnistor_1_Title.Font = New System.Drawing.Font("微軟正黑體", 21.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Pixel)
        Me.Label_Omnistor_1_Title.ForeColor = System.Drawing.Color.FromArgb(CType(CType(54, Byte), Integer), CType(CType(75, Byte), Integer), CType(CType(89, Byte), Integer))
        Me.Label_Omnistor_1_Title.Location = New System.Drawing.Point(26, 276)
        Me.Label_Omnistor_1_Title.Name = "Label_Omnistor_1_Title"
        Me.Label_Omnistor_1_Title.Size = New System.Drawing.Size(582, 53)
        Me.Label_Omnistor_1_Title.TabIndex = 3
        Me.Label_Omnistor_1_Title.Text = "Omnistor 1 ................."
        Me.Label_Omnistor_1_Title.TextAlign = System.Drawing.ContentAlignment.TopCenter
        '
        'Label_Omnistor_1_Des
        '
        Me.Label_Omnistor_1_Des.BackColor = System.Drawing.Color.Transparent
        Me.Label_Omnistor_1_Des.Font = New System.Drawing.Font("微軟正黑體", 13.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Pixel)
        Me.Label_Omnistor_1_Des.ForeColor = System.Drawing.Color.FromArgb(CType(CType(54, Byte), Integer), CType(CType(75, Byte), Integer), CType(CType(89, Byte), Integer))
        Me.Label_Omnistor_1_Des.Location = New System.Drawing.Point(28, 338)
        Me.Label_Omnistor_1_Des.Name = "Label_Omnistor_1_Des"
        Me.Label_Omnistor_1_Des.Size = New System.Drawing.Size(580, 50)
        Me.Label_Omnistor_1_Des.TabIndex = 4
        Me.Label_Omnistor_1_Des.Text = "Omnistor 1............"
        Me.Label_Omnistor_1_Des.TextAlign = System.Drawing.ContentAlignment.TopCenter
        '
        'TabPage_Omnistor_2
        '
        Me.TabPage_Omnistor_2.BackColor = System.Drawing.SystemColors.Control
        Me.TabPage_Omnistor_2.BackgroundImage = My.Resources.Resources.bg_login
        Me.TabPage_Omnistor_2.BackgroundImageLayout = System.Windows.Forms.ImageLayout.Stretch
        Me.TabPage_Omnistor_2.Controls.Add(Me.Label_Omnistor_2_selSyncFolder)
        Me.TabPage_Omnistor_2.Controls.Add(Me.Button_omnistor_2_selSyncFolder)
        Me.TabPage_Omnistor_2.Controls.Add(Me.TextBox_omnistor_2_selSyncFolder)
        Me.TabPage_Omnistor_2.Controls.Add(Me.PictureBox_omnistor_2)
        Me.TabPage_Omnistor_2.Controls.Add(Me.Label_Omnistor_2_Title)
        Me.TabPage_Omnistor_2.Location = New System.Drawing.Point(4, 22)
        Me.TabPage_Omnistor_2.Margin = New System.Windows.Forms.Padding(3, 4, 3, 4)
        Me.TabPage_Omnistor_2.Name = "TabPage_Omnistor_2"
        Me.TabPage_Omnistor_2.Size = New System.Drawing.Size(639, 431)
        Me.TabPage_Omnistor_2.TabIndex = 8
        Me.TabPage_Omnistor_2.Text = "Omnistor_OOBE2"
        '
        'Label_Omnistor_2_selSyncFolder
        '
        Me.Label_Omnistor_2_selSyncFolder.AutoSize = True
        Me.Label_Omnistor_2_selSyncFolder.BackColor = System.Drawing.Color.Transparent
        Me.Label_Omnistor_2_selSyncFolder.Font = New System.Drawing.Font("新細明體", 13.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Pixel, CType(136, Byte))
        Me.Label_Omnistor_2_selSyncFolder.ForeColor = System.Drawing.Color.FromArgb(CType(CType(35, Byte), Integer), CType(CType(80, Byte), Integer), CType(CType(173, Byte), Integer))
        Me.Label_Omnistor_2_selSyncFolder.Location = New System.Drawing.Point(27, 302)
        Me.Label_Omnistor_2_selSyncFolder.Name = "Label_Omnistor_2_selSyncFolder"
        Me.Label_Omnistor_2_selSyncFolder.Size = New System.Drawing.Size(133, 13)
        Me.Label_Omnistor_2_selSyncFolder.TabIndex = 38
        Me.Label_Omnistor_2_selSyncFolder.Text = "Set MySyncFolder ...."
        '
        'Button_omnistor_2_selSyncFolder
        '
        Me.Button_omnistor_2_selSyncFolder.BackColor = System.Drawing.Color.FromArgb(CType(CType(35, Byte), Integer), CType(CType(80, Byte), Integer), CType(CType(173, Byte), Integer))
        Me.Button_omnistor_2_selSyncFolder.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.Button_omnistor_2_selSyncFolder.Font = New System.Drawing.Font("微軟正黑體", 12.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Pixel, CType(136, Byte))
        Me.Button_omnistor_2_selSyncFolder.ForeColor = System.Drawing.Color.White
        Me.Button_omnistor_2_selSyncFolder.Location = New System.Drawing.Point(482, 323)
        Me.Button_omnistor_2_selSyncFolder.Margin = New System.Windows.Forms.Padding(3, 4, 3, 4)
        Me.Button_omnistor_2_selSyncFolder.Name = "Button_omnistor_2_selSyncFolder"
        Me.Button_omnistor_2_selSyncFolder.Size = New System.Drawing.Size(133, 29)
        Me.Button_omnistor_2_selSyncFolder.TabIndex = 36
        Me.Button_omnistor_2_selSyncFolder.Text = "Browse..."
        Me.Button_omnistor_2_selSyncFolder.UseVisualStyleBackColor = False
        '
        'TextBox_omnistor_2_selSyncFolder
        '
        Me.TextBox_omnistor_2_selSyncFolder.Font = New System.Drawing.Font("微軟正黑體", 12.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Pixel, CType(136, Byte))
        Me.TextBox_omnistor_2_selSyncFolder.Location = New System.Drawing.Point(29, 327)
        Me.TextBox_omnistor_2_selSyncFolder.Margin = New System.Windows.Forms.Padding(3, 4, 3, 4)
        Me.TextBox_omnistor_2_selSyncFolder.Name = "TextBox_omnistor_2_selSyncFolder"
        Me.TextBox_omnistor_2_selSyncFolder.ReadOnly = True
        Me.TextBox_omnistor_2_selSyncFolder.Size = New System.Drawing.Size(448, 23)
        Me.TextBox_omnistor_2_selSyncFolder.TabIndex = 37
        '
        'PictureBox_omnistor_2
        '
        Me.PictureBox_omnistor_2.BackColor = System.Drawing.Color.Transparent
        Me.PictureBox_omnistor_2.Image = My.Resources.Resources.oobe_omnistor_sync
        Me.PictureBox_omnistor_2.Location = New System.Drawing.Point(30, 100)
        Me.PictureBox_omnistor_2.Margin = New System.Windows.Forms.Padding(3, 4, 3, 4)
        Me.PictureBox_omnistor_2.Name = "PictureBox_omnistor_2"
        Me.PictureBox_omnistor_2.Size = New System.Drawing.Size(577, 198)
        Me.PictureBox_omnistor_2.SizeMode = System.Windows.Forms.PictureBoxSizeMode.Zoom
        Me.PictureBox_omnistor_2.TabIndex = 5
        Me.PictureBox_omnistor_2.TabStop = False
        '
        'Label_Omnistor_2_Title
        '
        Me.Label_Omnistor_2_Title.BackColor = System.Drawing.Color.Transparent
        Me.Label_Omnistor_2_Title.Font = New System.Drawing.Font("微軟正黑體", 21.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Pixel)
        Me.Label_Omnistor_2_Title.ForeColor = System.Drawing.Color.FromArgb(CType(CType(54, Byte), Integer), CType(CType(75, Byte), Integer), CType(CType(89, Byte), Integer))
        Me.Label_Omnistor_2_Title.Location = New System.Drawing.Point(25, 35)
        Me.Label_Omnistor_2_Title.Name = "Label_Omnistor_2_Title"
        Me.Label_Omnistor_2_Title.Size = New System.Drawing.Size(582, 53)
        Me.Label_Omnistor_2_Title.TabIndex = 3
        Me.Label_Omnistor_2_Title.Text = "Omnistor 2 ................."
        '
        'TabPage_aransomware
        '
        Me.TabPage_aransomware.BackColor = System.Drawing.SystemColors.Control
        Me.TabPage_aransomware.BackgroundImage = My.Resources.Resources.bg_login
        Me.TabPage_aransomware.BackgroundImageLayout = System.Windows.Forms.ImageLayout.Stretch
        Me.TabPage_aransomware.Controls.Add(Me.PictureBox_Aransomware)
        Me.TabPage_aransomware.Controls.Add(Me.Label_Aransomware_Title)
        Me.TabPage_aransomware.Controls.Add(Me.Label_Aransomware_Text)
        Me.TabPage_aransomware.Location = New System.Drawing.Point(4, 22)
        Me.TabPage_aransomware.Margin = New System.Windows.Forms.Padding(3, 4, 3, 4)
        Me.TabPage_aransomware.Name = "TabPage_aransomware"
        Me.TabPage_aransomware.Size = New System.Drawing.Size(639, 431)
        Me.TabPage_aransomware.TabIndex = 9
        Me.TabPage_aransomware.Text = "Aransomware"
        '
        'PictureBox_Aransomware
        '
        Me.PictureBox_Aransomware.BackColor = System.Drawing.Color.Transparent
        Me.PictureBox_Aransomware.Image = My.Resources.Resources.ransomware_detection_oobe_v2
        Me.PictureBox_Aransomware.Location = New System.Drawing.Point(30, 100)
        Me.PictureBox_Aransomware.Margin = New System.Windows.Forms.Padding(3, 4, 3, 4)
        Me.PictureBox_Aransomware.Name = "PictureBox_Aransomware"
        Me.PictureBox_Aransomware.Size = New System.Drawing.Size(577, 165)
        Me.PictureBox_Aransomware.SizeMode = System.Windows.Forms.PictureBoxSizeMode.Zoom
        Me.PictureBox_Aransomware.TabIndex = 5
        Me.PictureBox_Aransomware.TabStop = False
        '
        'Label_Aransomware_Title
        '
        Me.Label_Aransomware_Title.BackColor = System.Drawing.Color.Transparent
        Me.Label_Aransomware_Title.Font = New System.Drawing.Font("微軟正黑體", 21.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Pixel)
        Me.Label_Aransomware_Title.ForeColor = System.Drawing.Color.FromArgb(CType(CType(35, Byte), Integer), CType(CType(80, Byte), Integer), CType(CType(173, Byte), Integer))
        Me.Label_Aransomware_Title.Location = New System.Drawing.Point(25, 35)
        Me.Label_Aransomware_Title.Name = "Label_Aransomware_Title"
        Me.Label_Aransomware_Title.Size = New System.Drawing.Size(582, 53)
        Me.Label_Aransomware_Title.TabIndex = 3
        Me.Label_Aransomware_Title.Text = "開啟「勒索病毒偵測」...."
        '
        'Label_Aransomware_Text
        '
        Me.Label_Aransomware_Text.BackColor = System.Drawing.Color.Transparent
        Me.Label_Aransomware_Text.Font = New System.Drawing.Font("微軟正黑體", 13.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Pixel)
        Me.Label_Aransomware_Text.ForeColor = System.Drawing.Color.FromArgb(CType(CType(54, Byte), Integer), CType(CType(75, Byte), Integer), CType(CType(89, Byte), Integer))
        Me.Label_Aransomware_Text.Location = New System.Drawing.Point(27, 276)
        Me.Label_Aransomware_Text.Name = "Label_Aransomware_Text"
        Me.Label_Aransomware_Text.Size = New System.Drawing.Size(581, 109)
        Me.Label_Aransomware_Text.TabIndex = 4
        Me.Label_Aransomware_Text.Text = "您可以在系統通知區點............"
        '
        'WizardForm
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(96.0!, 96.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Dpi
        Me.AutoSizeMode = System.Windows.Forms.AutoSizeMode.GrowAndShrink
        Me.BackColor = System.Drawing.Color.White
        Me.BackgroundImage = My.Resources.Resources.bg_login
        Me.BackgroundImageLayout = System.Windows.Forms.ImageLayout.Stretch
        Me.ClientSize = New System.Drawing.Size(644, 454)
        Me.Controls.Add(Me.Panel_Op)
        Me.Controls.Add(Me.TabControl_Wizard)
        Me.Controls.Add(Me.PictureBox_NStep)
        Me.Controls.Add(Me.PictureBox_PStep)
        Me.Font = New System.Drawing.Font("新細明體", 9.0!)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedSingle
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.Margin = New System.Windows.Forms.Padding(3, 4, 3, 4)
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "WizardForm"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "BRIVERIA WebStorage Sync"
        CType(Me.PictureBox_ChangeMySyncFolder, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.PictureBox_ShareEasy, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.PictureBox_AccessAnyWhere, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.PictureBox_NotiIcon, System.ComponentModel.ISupportInitialize).EndInit()
        Me.Panel_Op.ResumeLayout(False)
        Me.Panel_Op.PerformLayout()
        CType(Me.PictureBox_WhatIsSync, System.ComponentModel.ISupportInitialize).EndInit()
        Me.TabControl_Wizard.ResumeLayout(False)
        Me.TabPage_NewAccountInfo.ResumeLayout(False)
        Me.TabPage_ChangeMySyncFolder.ResumeLayout(False)
        Me.TabPage_ChangeMySyncFolder.PerformLayout()
        Me.TabPage_ShareEasy.ResumeLayout(False)
        Me.TabPage_AccessAnyWhere.ResumeLayout(False)
        Me.TabPage_NotiIcon.ResumeLayout(False)
        Me.TabPage_WhatIsSync.ResumeLayout(False)
        Me.TabPage_SelectSync.ResumeLayout(False)
        CType(Me.PictureBox_SelectSync, System.ComponentModel.ISupportInitialize).EndInit()
        Me.TabPage_Omnistor_1.ResumeLayout(False)
        CType(Me.PictureBox_omnistor_1, System.ComponentModel.ISupportInitialize).EndInit()
        Me.TabPage_Omnistor_2.ResumeLayout(False)
        Me.TabPage_Omnistor_2.PerformLayout()
        CType(Me.PictureBox_omnistor_2, System.ComponentModel.ISupportInitialize).EndInit()
        Me.TabPage_aransomware.ResumeLayout(False)
        CType(Me.PictureBox_Aransomware, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents Label_NewAccountInfo_text As System.Windows.Forms.Label
    Friend WithEvents Label_NewAccountInfo_Title As System.Windows.Forms.Label
    Friend WithEvents Button_UserSelect As System.Windows.Forms.Button
    Friend WithEvents PictureBox_ChangeMySyncFolder As System.Windows.Forms.PictureBox
    Friend WithEvents Label_Step2_Des1 As System.Windows.Forms.Label
    Friend WithEvents TextBox_UserSelect As System.Windows.Forms.TextBox
    Friend WithEvents Label_Step2_Des2 As System.Windows.Forms.Label
    Friend WithEvents PictureBox_PStep As System.Windows.Forms.Button
    Friend WithEvents PictureBox_NStep As System.Windows.Forms.Button
    Friend WithEvents Label_PageCount As System.Windows.Forms.Label
    Friend WithEvents Label_ChangeMySyncFolder_Sel As System.Windows.Forms.Label
    Friend WithEvents PictureBox_ShareEasy As System.Windows.Forms.PictureBox
    Friend WithEvents Label_ShareEasy_Title As System.Windows.Forms.Label
    Friend WithEvents Label_ShareEasy_Text As System.Windows.Forms.Label
    Friend WithEvents PictureBox_AccessAnyWhere As System.Windows.Forms.PictureBox
    Friend WithEvents Label_AccessAnyWhere_Title As System.Windows.Forms.Label
    Friend WithEvents LinkLabel_AccessAnyWhere As System.Windows.Forms.LinkLabel
    Friend WithEvents PictureBox_NotiIcon As System.Windows.Forms.PictureBox
    Friend WithEvents Label_NotiIcon_Title As System.Windows.Forms.Label
    Friend WithEvents Label_NotiIcon_text As System.Windows.Forms.Label
    Friend WithEvents Panel_Op As System.Windows.Forms.Panel
    Friend WithEvents Button_Op_Back As System.Windows.Forms.Button
    Friend WithEvents Button_Op_Next As System.Windows.Forms.Button
    Friend WithEvents Button_Op_OK As System.Windows.Forms.Button
    Friend WithEvents PictureBox_WhatIsSync As System.Windows.Forms.PictureBox
    Friend WithEvents Label_WhatIsSync_Title As System.Windows.Forms.Label
    Friend WithEvents Label_WhatIsSync_Text As System.Windows.Forms.Label
    Friend WithEvents TabControl_Wizard As System.Windows.Forms.TabControl
    Friend WithEvents TabPage_NewAccountInfo As System.Windows.Forms.TabPage
    Friend WithEvents TabPage_ChangeMySyncFolder As System.Windows.Forms.TabPage
    Friend WithEvents TabPage_ShareEasy As System.Windows.Forms.TabPage
    Friend WithEvents TabPage_AccessAnyWhere As System.Windows.Forms.TabPage
    Friend WithEvents TabPage_NotiIcon As System.Windows.Forms.TabPage
    Friend WithEvents TabPage_WhatIsSync As System.Windows.Forms.TabPage
    Friend WithEvents TabPage_SelectSync As System.Windows.Forms.TabPage
    Friend WithEvents PictureBox_SelectSync As System.Windows.Forms.PictureBox
    Friend WithEvents Label_SelectSunc_Title As System.Windows.Forms.Label
    Friend WithEvents Label_SelectSunc_Text As System.Windows.Forms.Label
    Friend WithEvents Button_SelectSync As System.Windows.Forms.Button
    Friend WithEvents Label_SelectSunc_Text1 As System.Windows.Forms.Label
    Friend WithEvents TabPage_Omnistor_1 As System.Windows.Forms.TabPage
    Friend WithEvents TabPage_Omnistor_2 As System.Windows.Forms.TabPage
    Friend WithEvents PictureBox_omnistor_1 As System.Windows.Forms.PictureBox
    Friend WithEvents Label_Omnistor_1_Title As System.Windows.Forms.Label
    Friend WithEvents Label_Omnistor_1_Des As System.Windows.Forms.Label
    Friend WithEvents PictureBox_omnistor_2 As System.Windows.Forms.PictureBox
    Friend WithEvents Label_Omnistor_2_Title As System.Windows.Forms.Label
    Friend WithEvents Label_Omnistor_2_selSyncFolder As System.Windows.Forms.Label
    Friend WithEvents Button_omnistor_2_selSyncFolder As System.Windows.Forms.Button
    Friend WithEvents TextBox_omnistor_2_selSyncFolder As System.Windows.Forms.TextBox
    Friend WithEvents TabPage_aransomware As System.Windows.Forms.TabPage
    Friend WithEvents PictureBox_Aransomware As System.Windows.Forms.PictureBox
    Friend WithEvents Label_Aransomware_Title As System.Windows.Forms.Label
    Friend WithEvents Label_Aransomware_Text As System.Windows.Forms.Label
End Class
End Namespace
