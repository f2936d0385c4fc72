<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class GoToMoblieWizard
    Inherits System.Windows.Forms.Form

    'Form 覆寫 Dispose 以清除元件清單。
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing AndAlso components IsNot Nothing Then
            components.Dispose()
        End If
        MyBase.Dispose(disposing)
    End Sub

    '為 Windows Form 設計工具的必要項
    Private components As System.ComponentModel.IContainer

    '注意: 以下為 Windows Form 設計工具所需的程序
    '可以使用 Windows Form 設計工具進行修改。
    '請勿使用程式碼編輯器進行修改。
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(GoToMoblieWizard))
        Me.Label_Title = New System.Windows.Forms.Label()
        Me.PictureBox_Next = New System.Windows.Forms.PictureBox()
        Me.PictureBox_Last = New System.Windows.Forms.PictureBox()
        Me.PictureBox_Close = New System.Windows.Forms.PictureBox()
        Me.PictureBox_Title = New System.Windows.Forms.PictureBox()
        Me.FolderBrowserDialog1 = New System.Windows.Forms.FolderBrowserDialog()
        Me.PictureBox_Right = New System.Windows.Forms.PictureBox()
        Me.Panel_Login = New System.Windows.Forms.Panel()
        Me.TextBox_OTP = New System.Windows.Forms.TextBox()
        Me.Label_OTP = New System.Windows.Forms.Label()
        Me.LinkLabel_LoginLock = New System.Windows.Forms.LinkLabel()
        Me.CheckBox_TermsOfUse = New System.Windows.Forms.CheckBox()
        Me.TextBox_ArgeeService = New System.Windows.Forms.TextBox()
        Me.Label_Email = New System.Windows.Forms.Label()
        Me.TextBox_Email = New System.Windows.Forms.TextBox()
        Me.Label_EmailConfirm = New System.Windows.Forms.Label()
        Me.TextBox_EmailConfirm = New System.Windows.Forms.TextBox()
        Me.Label_Password = New System.Windows.Forms.Label()
        Me.TextBox_Password = New System.Windows.Forms.TextBox()
        Me.Label_Username = New System.Windows.Forms.Label()
        Me.TextBox_Username = New System.Windows.Forms.TextBox()
        Me.RadioButton_GetNewAccount = New System.Windows.Forms.RadioButton()
        Me.RadioButton_HadAccount = New System.Windows.Forms.RadioButton()
        Me.Panel_Step2 = New System.Windows.Forms.Panel()
        Me.GroupBox_Android = New System.Windows.Forms.GroupBox()
        Me.Label_Android_title = New System.Windows.Forms.LinkLabel()
        Me.Label_Android2 = New System.Windows.Forms.Label()
        Me.PictureBox_Android_QR = New System.Windows.Forms.PictureBox()
        Me.Label_Android = New System.Windows.Forms.Label()
        Me.PictureBox_Android = New System.Windows.Forms.PictureBox()
        Me.GroupBox_Apple = New System.Windows.Forms.GroupBox()
        Me.Label_Apple2 = New System.Windows.Forms.Label()
        Me.Label_Apple_title = New System.Windows.Forms.LinkLabel()
        Me.Label_Apple = New System.Windows.Forms.Label()
        Me.PictureBox1 = New System.Windows.Forms.PictureBox()
        Me.RichTextBox_Text = New TransparentRichTextBox.TransparentRichTextBox()
        CType(Me.PictureBox_Next, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.PictureBox_Last, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.PictureBox_Close, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.PictureBox_Title, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.PictureBox_Right, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.Panel_Login.SuspendLayout()
        Me.Panel_Step2.SuspendLayout()
        Me.GroupBox_Android.SuspendLayout()
        CType(Me.PictureBox_Android_QR, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.PictureBox_Android, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.GroupBox_Apple.SuspendLayout()
        CType(Me.PictureBox1, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'Label_Title
        '
        Me.Label_Title.BackColor = System.Drawing.Color.Transparent
        Me.Label_Title.Font = New System.Drawing.Font("新細明體", 12.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(136, Byte))
        Me.Label_Title.Location = New System.Drawing.Point(43, 99)
        Me.Label_Title.Name = "Label_Title"
        Me.Label_Title.Size = New System.Drawing.Size(484, 44)
        Me.Label_Title.TabIndex = 68
        Me.Label_Title.Text = "Starting now! Backup a folder from your PC"
        '
        'PictureBox_Next
        '
        Me.PictureBox_Next.BackColor = System.Drawing.Color.Transparent
        Me.PictureBox_Next.Image = My.Resources.Resources.arrow_r
        Me.PictureBox_Next.Location = New System.Drawing.Point(305, 407)
        Me.PictureBox_Next.Name = "PictureBox_Next"
        Me.PictureBox_Next.Size = New System.Drawing.Size(40, 40)
        Me.PictureBox_Next.TabIndex = 69
        Me.PictureBox_Next.TabStop = False
        '
        'PictureBox_Last
        '
        Me.PictureBox_Last.BackColor = System.Drawing.Color.Transparent
        Me.PictureBox_Last.Image = My.Resources.Resources.arrow_l
        Me.PictureBox_Last.Location = New System.Drawing.Point(225, 407)
        Me.PictureBox_Last.Name = "PictureBox_Last"
        Me.PictureBox_Last.Size = New System.Drawing.Size(40, 40)
        Me.PictureBox_Last.TabIndex = 70
        Me.PictureBox_Last.TabStop = False
        '
        'PictureBox_Close
        '
        Me.PictureBox_Close.BackColor = System.Drawing.Color.Transparent
        Me.PictureBox_Close.Enabled = False
        Me.PictureBox_Close.Location = New System.Drawing.Point(761, 3)
        Me.PictureBox_Close.Name = "PictureBox_Close"
        Me.PictureBox_Close.Size = New System.Drawing.Size(35, 35)
        Me.PictureBox_Close.TabIndex = 72
        Me.PictureBox_Close.TabStop = False
        Me.PictureBox_Close.Visible = False
        '
        'PictureBox_Title
        '
        Me.PictureBox_Title.BackColor = System.Drawing.Color.Transparent
        Me.PictureBox_Title.Location = New System.Drawing.Point(0, 0)
        Me.PictureBox_Title.Name = "PictureBox_Title"
        Me.PictureBox_Title.Size = New System.Drawing.Size(800, 40)
        Me.PictureBox_Title.TabIndex = 71
        Me.PictureBox_Title.TabStop = False
        '
        'PictureBox_Right
        '
        Me.PictureBox_Right.BackColor = System.Drawing.Color.Transparent
        Me.PictureBox_Right.Image = My.Resources.Resources.mobileapp_photo
        Me.PictureBox_Right.Location = New System.Drawing.Point(563, 132)
        Me.PictureBox_Right.Name = "PictureBox_Right"
        Me.PictureBox_Right.Size = New System.Drawing.Size(211, 202)
        Me.PictureBox_Right.TabIndex = 75
        Me.PictureBox_Right.TabStop = False
        Me.PictureBox_Right.Visible = False
        '
        'Panel_Login
        '
        Me.Panel_Login.BackColor = System.Drawing.Color.Transparent
        Me.Panel_Login.Controls.Add(Me.TextBox_OTP)
        Me.Panel_Login.Controls.Add(Me.Label_OTP)
        Me.Panel_Login.Controls.Add(Me.LinkLabel_LoginLock)
        Me.Panel_Login.Controls.Add(Me.CheckBox_TermsOfUse)
        Me.Panel_Login.Controls.Add(Me.TextBox_ArgeeService)
        Me.Panel_Login.Controls.Add(Me.Label_Email)
        Me.Panel_Login.Controls.Add(Me.TextBox_Email)
        Me.Panel_Login.Controls.Add(Me.Label_EmailConfirm)
        Me.Panel_Login.Controls.Add(Me.TextBox_EmailConfirm)
        Me.Panel_Login.Controls.Add(Me.Label_Password)
        Me.Panel_Login.Controls.Add(Me.TextBox_Password)
        Me.Panel_Login.Controls.Add(Me.Label_Username)
        Me.Panel_Login.Controls.Add(Me.TextBox_Username)
        Me.Panel_Login.Controls.Add(Me.RadioButton_GetNewAccount)
        Me.Panel_Login.Controls.Add(Me.RadioButton_HadAccount)
        Me.Panel_Login.Location = New System.Drawing.Point(216, 46)
        Me.Panel_Login.Name = "Panel_Login"
        Me.Panel_Login.Size = New System.Drawing.Size(481, 243)
        Me.Panel_Login.TabIndex = 76
        '
        'TextBox_OTP
        '
        Me.TextBox_OTP.Location = New System.Drawing.Point(255, 116)
        Me.TextBox_OTP.MaxLength = 6
        Me.TextBox_OTP.Name = "TextBox_OTP"
        Me.TextBox_OTP.Size = New System.Drawing.Size(194, 22)
        Me.TextBox_OTP.TabIndex = 21
        Me.TextBox_OTP.Visible = False
        '
        'Label_OTP
        '
        Me.Label_OTP.AutoSize = True
        Me.Label_OTP.ForeColor = System.Drawing.Color.Red
        Me.Label_OTP.Location = New System.Drawing.Point(259, 101)
        Me.Label_OTP.Name = "Label_OTP"
        Me.Label_OTP.Size = New System.Drawing.Size(104, 12)
        Me.Label_OTP.TabIndex = 20
        Me.Label_OTP.Text = "請輸入Security code"
        Me.Label_OTP.Visible = False
        '
        'LinkLabel_LoginLock
        '
        Me.LinkLabel_LoginLock.Location = New System.Drawing.Point(344, 57)
        Me.LinkLabel_LoginLock.Name = "LinkLabel_LoginLock"
        Me.LinkLabel_LoginLock.Size = New System.Drawing.Size(101, 12)
        Me.LinkLabel_LoginLock.TabIndex = 19
        Me.LinkLabel_LoginLock.TabStop = True
        Me.LinkLabel_LoginLock.Text = "Login Lock"
        Me.LinkLabel_LoginLock.Visible = False
        '
        'CheckBox_TermsOfUse
        '
        Me.CheckBox_TermsOfUse.AutoSize = True
        Me.CheckBox_TermsOfUse.Location = New System.Drawing.Point(33, 143)
        Me.CheckBox_TermsOfUse.Name = "CheckBox_TermsOfUse"
        Me.CheckBox_TermsOfUse.Size = New System.Drawing.Size(84, 16)
        Me.CheckBox_TermsOfUse.TabIndex = 14
        Me.CheckBox_TermsOfUse.Text = "Terms of use"
        Me.CheckBox_TermsOfUse.UseVisualStyleBackColor = True
        '
        'TextBox_ArgeeService
        '
        Me.TextBox_ArgeeService.Location = New System.Drawing.Point(33, 164)
        Me.TextBox_ArgeeService.Multiline = True
        Me.TextBox_ArgeeService.Name = "TextBox_ArgeeService"
        Me.TextBox_ArgeeService.ReadOnly = True
        Me.TextBox_ArgeeService.ScrollBars = System.Windows.Forms.ScrollBars.Vertical
        Me.TextBox_ArgeeService.Size = New System.Drawing.Size(416, 69)
        Me.TextBox_ArgeeService.TabIndex = 10
        Me.TextBox_ArgeeService.Text = resources.GetString("TextBox_ArgeeService.Text")
        '
        'Label_Email
        '
        Me.Label_Email.AutoSize = True
        Me.Label_Email.Location = New System.Drawing.Point(253, 58)
        Me.Label_Email.Name = "Label_Email"
        Me.Label_Email.Size = New System.Drawing.Size(32, 12)
        Me.Label_Email.TabIndex = 9
        Me.Label_Email.Text = "Email"
        Me.Label_Email.Visible = False
        '
        'TextBox_Email
        '
        Me.TextBox_Email.Location = New System.Drawing.Point(255, 73)
        Me.TextBox_Email.MaxLength = 200
        Me.TextBox_Email.Name = "TextBox_Email"
        Me.TextBox_Email.Size = New System.Drawing.Size(194, 22)
        Me.TextBox_Email.TabIndex = 8
        Me.TextBox_Email.Visible = False
        '
        'Label_EmailConfirm
        '
        Me.Label_EmailConfirm.AutoSize = True
        Me.Label_EmailConfirm.Location = New System.Drawing.Point(253, 101)
        Me.Label_EmailConfirm.Name = "Label_EmailConfirm"
        Me.Label_EmailConfirm.Size = New System.Drawing.Size(75, 12)
        Me.Label_EmailConfirm.TabIndex = 7
        Me.Label_EmailConfirm.Text = "Email Confirm"
        Me.Label_EmailConfirm.Visible = False
        '
        'TextBox_EmailConfirm
        '
        Me.TextBox_EmailConfirm.Location = New System.Drawing.Point(255, 116)
        Me.TextBox_EmailConfirm.MaxLength = 200
        Me.TextBox_EmailConfirm.Name = "TextBox_EmailConfirm"
        Me.TextBox_EmailConfirm.Size = New System.Drawing.Size(194, 22)
        Me.TextBox_EmailConfirm.TabIndex = 6
        Me.TextBox_EmailConfirm.Visible = False
        '
        'Label_Password
        '
        Me.Label_Password.AutoSize = True
        Me.Label_Password.Location = New System.Drawing.Point(31, 100)
        Me.Label_Password.Name = "Label_Password"
        Me.Label_Password.Size = New System.Drawing.Size(48, 12)
        Me.Label_Password.TabIndex = 5
        Me.Label_Password.Text = "Password"
        '
        'TextBox_Password
        '
        Me.TextBox_Password.Location = New System.Drawing.Point(33, 115)
        Me.TextBox_Password.MaxLength = 12
        Me.TextBox_Password.Name = "TextBox_Password"
        Me.TextBox_Password.PasswordChar = Global.Microsoft.VisualBasic.ChrW(42)
        Me.TextBox_Password.Size = New System.Drawing.Size(194, 22)
        Me.TextBox_Password.TabIndex = 4
        '
        'Label_Username
        '
        Me.Label_Username.AutoSize = True
        Me.Label_Username.Location = New System.Drawing.Point(31, 58)
        Me.Label_Username.Name = "Label_Username"
        Me.Label_Username.Size = New System.Drawing.Size(54, 12)
        Me.Label_Username.TabIndex = 3
        Me.Label_Username.Text = "User name"
        '
        'TextBox_Username
        '
        Me.TextBox_Username.Location = New System.Drawing.Point(33, 73)
        Me.TextBox_Username.MaxLength = 16
        Me.TextBox_Username.Name = "TextBox_Username"
        Me.TextBox_Username.Size = New System.Drawing.Size(194, 22)
        Me.TextBox_Username.TabIndex = 2
        '
        'RadioButton_GetNewAccount
        '
        Me.RadioButton_GetNewAccount.BackColor = System.Drawing.Color.Transparent
        Me.RadioButton_GetNewAccount.CheckAlign = System.Drawing.ContentAlignment.TopLeft
        Me.RadioButton_GetNewAccount.Location = New System.Drawing.Point(251, 13)
        Me.RadioButton_GetNewAccount.Name = "RadioButton_GetNewAccount"
        Me.RadioButton_GetNewAccount.Size = New System.Drawing.Size(212, 44)
        Me.RadioButton_GetNewAccount.TabIndex = 1
        Me.RadioButton_GetNewAccount.Text = "Get New Account"
        Me.RadioButton_GetNewAccount.TextAlign = System.Drawing.ContentAlignment.TopLeft
        Me.RadioButton_GetNewAccount.UseVisualStyleBackColor = False
        '
        'RadioButton_HadAccount
        '
        Me.RadioButton_HadAccount.CheckAlign = System.Drawing.ContentAlignment.TopLeft
        Me.RadioButton_HadAccount.Checked = True
        Me.RadioButton_HadAccount.Location = New System.Drawing.Point(33, 13)
        Me.RadioButton_HadAccount.Name = "RadioButton_HadAccount"
        Me.RadioButton_HadAccount.Size = New System.Drawing.Size(212, 42)
        Me.RadioButton_HadAccount.TabIndex = 0
        Me.RadioButton_HadAccount.TabStop = True
        Me.RadioButton_HadAccount.Text = "I already have an account"
        Me.RadioButton_HadAccount.TextAlign = System.Drawing.ContentAlignment.TopLeft
        Me.RadioButton_HadAccount.UseVisualStyleBackColor = True
        '
        'Panel_Step2
        '
        Me.Panel_Step2.BackColor = System.Drawing.Color.Transparent
        Me.Panel_Step2.Controls.Add(Me.GroupBox_Android)
        Me.Panel_Step2.Controls.Add(Me.GroupBox_Apple)
        Me.Panel_Step2.Location = New System.Drawing.Point(46, 146)
        Me.Panel_Step2.Name = "Panel_Step2"
        Me.Panel_Step2.Size = New System.Drawing.Size(481, 234)
        Me.Panel_Step2.TabIndex = 77
        '
        'GroupBox_Android
        '
        Me.GroupBox_Android.Controls.Add(Me.Label_Android_title)
        Me.GroupBox_Android.Controls.Add(Me.Label_Android2)
        Me.GroupBox_Android.Controls.Add(Me.PictureBox_Android_QR)
        Me.GroupBox_Android.Controls.Add(Me.Label_Android)
        Me.GroupBox_Android.Controls.Add(Me.PictureBox_Android)
        Me.GroupBox_Android.Location = New System.Drawing.Point(12, 82)
        Me.GroupBox_Android.Name = "GroupBox_Android"
        Me.GroupBox_Android.Size = New System.Drawing.Size(457, 145)
        Me.GroupBox_Android.TabIndex = 1
        Me.GroupBox_Android.TabStop = False
        '
        'Label_Android_title
        '
        Me.Label_Android_title.AutoSize = True
        Me.Label_Android_title.Location = New System.Drawing.Point(64, 18)
        Me.Label_Android_title.Name = "Label_Android_title"
        Me.Label_Android_title.Size = New System.Drawing.Size(121, 12)
        Me.Label_Android_title.TabIndex = 6
        Me.Label_Android_title.TabStop = True
        Me.Label_Android_title.Text = "WebStorage for Android"
        '
        'Label_Android2
        '
        Me.Label_Android2.Location = New System.Drawing.Point(63, 88)
        Me.Label_Android2.Name = "Label_Android2"
        Me.Label_Android2.Size = New System.Drawing.Size(294, 54)
        Me.Label_Android2.TabIndex = 5
        Me.Label_Android2.Text = "QR Code for the URL of the Android market download page. Note that the white bord" & _
            "er is part of the encoding."
        '
        'PictureBox_Android_QR
        '
        Me.PictureBox_Android_QR.BackgroundImage = My.Resources.Resources.qrcode
        Me.PictureBox_Android_QR.BackgroundImageLayout = System.Windows.Forms.ImageLayout.Stretch
        Me.PictureBox_Android_QR.Location = New System.Drawing.Point(361, 13)
        Me.PictureBox_Android_QR.Name = "PictureBox_Android_QR"
        Me.PictureBox_Android_QR.Size = New System.Drawing.Size(90, 90)
        Me.PictureBox_Android_QR.TabIndex = 3
        Me.PictureBox_Android_QR.TabStop = False
        '
        'Label_Android
        '
        Me.Label_Android.Location = New System.Drawing.Point(63, 36)
        Me.Label_Android.Name = "Label_Android"
        Me.Label_Android.Size = New System.Drawing.Size(294, 48)
        Me.Label_Android.TabIndex = 2
        Me.Label_Android.Text = "You may download it from Android Market or scan the QR code"
        '
        'PictureBox_Android
        '
        Me.PictureBox_Android.BackgroundImage = My.Resources.Resources.android
        Me.PictureBox_Android.Location = New System.Drawing.Point(6, 14)
        Me.PictureBox_Android.Name = "PictureBox_Android"
        Me.PictureBox_Android.Size = New System.Drawing.Size(55, 55)
        Me.PictureBox_Android.TabIndex = 1
        Me.PictureBox_Android.TabStop = False
        '
        'GroupBox_Apple
        '
        Me.GroupBox_Apple.Controls.Add(Me.Label_Apple2)
        Me.GroupBox_Apple.Controls.Add(Me.Label_Apple_title)
        Me.GroupBox_Apple.Controls.Add(Me.Label_Apple)
        Me.GroupBox_Apple.Controls.Add(Me.PictureBox1)
        Me.GroupBox_Apple.Location = New System.Drawing.Point(12, 4)
        Me.GroupBox_Apple.Name = "GroupBox_Apple"
        Me.GroupBox_Apple.Size = New System.Drawing.Size(457, 76)
        Me.GroupBox_Apple.TabIndex = 0
        Me.GroupBox_Apple.TabStop = False
        '
        'Label_Apple2
        '
        Me.Label_Apple2.AutoSize = True
        Me.Label_Apple2.Location = New System.Drawing.Point(64, 57)
        Me.Label_Apple2.Name = "Label_Apple2"
        Me.Label_Apple2.Size = New System.Drawing.Size(178, 12)
        Me.Label_Apple2.TabIndex = 5
        Me.Label_Apple2.Text = "Click to download from iTunes Store"
        Me.Label_Apple2.Visible = False
        '
        'Label_Apple_title
        '
        Me.Label_Apple_title.AutoSize = True
        Me.Label_Apple_title.Location = New System.Drawing.Point(65, 20)
        Me.Label_Apple_title.Name = "Label_Apple_title"
        Me.Label_Apple_title.Size = New System.Drawing.Size(177, 12)
        Me.Label_Apple_title.TabIndex = 4
        Me.Label_Apple_title.TabStop = True
        Me.Label_Apple_title.Text = "WebStorage for iPhone, iPod Touch "
        '
        'Label_Apple
        '
        Me.Label_Apple.AutoSize = True
        Me.Label_Apple.Location = New System.Drawing.Point(64, 39)
        Me.Label_Apple.Name = "Label_Apple"
        Me.Label_Apple.Size = New System.Drawing.Size(99, 12)
        Me.Label_Apple.TabIndex = 2
        Me.Label_Apple.Text = "(compatible to iPad)"
        '
        'PictureBox1
        '
        Me.PictureBox1.BackgroundImage = My.Resources.Resources.iPhone
        Me.PictureBox1.Location = New System.Drawing.Point(6, 14)
        Me.PictureBox1.Name = "PictureBox1"
        Me.PictureBox1.Size = New System.Drawing.Size(55, 55)
        Me.PictureBox1.TabIndex = 1
        Me.PictureBox1.TabStop = False
        '
        'RichTextBox_Text
        '
        Me.RichTextBox_Text.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.RichTextBox_Text.Location = New System.Drawing.Point(535, 407)
        Me.RichTextBox_Text.Name = "RichTextBox_Text"
        Me.RichTextBox_Text.ReadOnly = True
        Me.RichTextBox_Text.ScrollBars = System.Windows.Forms.RichTextBoxScrollBars.None
        Me.RichTextBox_Text.Size = New System.Drawing.Size(483, 223)
        Me.RichTextBox_Text.TabIndex = 83
        Me.RichTextBox_Text.Text = "Text"
        '
        'GoToMoblieWizard
        '
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.None
        Me.BackgroundImage = My.Resources.Resources.guide_step2_bg
        Me.ClientSize = New System.Drawing.Size(574, 450)
        Me.Controls.Add(Me.RichTextBox_Text)
        Me.Controls.Add(Me.Panel_Step2)
        Me.Controls.Add(Me.Panel_Login)
        Me.Controls.Add(Me.PictureBox_Right)
        Me.Controls.Add(Me.PictureBox_Close)
        Me.Controls.Add(Me.PictureBox_Title)
        Me.Controls.Add(Me.PictureBox_Last)
        Me.Controls.Add(Me.PictureBox_Next)
        Me.Controls.Add(Me.Label_Title)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedSingle
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "GoToMoblieWizard"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "Mobile App"
        CType(Me.PictureBox_Next, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.PictureBox_Last, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.PictureBox_Close, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.PictureBox_Title, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.PictureBox_Right, System.ComponentModel.ISupportInitialize).EndInit()
        Me.Panel_Login.ResumeLayout(False)
        Me.Panel_Login.PerformLayout()
        Me.Panel_Step2.ResumeLayout(False)
        Me.GroupBox_Android.ResumeLayout(False)
        Me.GroupBox_Android.PerformLayout()
        CType(Me.PictureBox_Android_QR, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.PictureBox_Android, System.ComponentModel.ISupportInitialize).EndInit()
        Me.GroupBox_Apple.ResumeLayout(False)
        Me.GroupBox_Apple.PerformLayout()
        CType(Me.PictureBox1, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents Label_Title As System.Windows.Forms.Label
    Friend WithEvents PictureBox_Next As System.Windows.Forms.PictureBox
    Friend WithEvents PictureBox_Last As System.Windows.Forms.PictureBox
    Friend WithEvents PictureBox_Close As System.Windows.Forms.PictureBox
    Friend WithEvents PictureBox_Title As System.Windows.Forms.PictureBox
    Friend WithEvents FolderBrowserDialog1 As System.Windows.Forms.FolderBrowserDialog
    Friend WithEvents PictureBox_Right As System.Windows.Forms.PictureBox
    Friend WithEvents Panel_Login As System.Windows.Forms.Panel
    Friend WithEvents TextBox_ArgeeService As System.Windows.Forms.TextBox
    Friend WithEvents Label_Email As System.Windows.Forms.Label
    Friend WithEvents TextBox_Email As System.Windows.Forms.TextBox
    Friend WithEvents Label_EmailConfirm As System.Windows.Forms.Label
    Friend WithEvents TextBox_EmailConfirm As System.Windows.Forms.TextBox
    Friend WithEvents Label_Password As System.Windows.Forms.Label
    Friend WithEvents TextBox_Password As System.Windows.Forms.TextBox
    Friend WithEvents Label_Username As System.Windows.Forms.Label
    Friend WithEvents TextBox_Username As System.Windows.Forms.TextBox
    Friend WithEvents RadioButton_GetNewAccount As System.Windows.Forms.RadioButton
    Friend WithEvents RadioButton_HadAccount As System.Windows.Forms.RadioButton
    Friend WithEvents Panel_Step2 As System.Windows.Forms.Panel
    Friend WithEvents GroupBox_Apple As System.Windows.Forms.GroupBox
    Friend WithEvents PictureBox1 As System.Windows.Forms.PictureBox
    Friend WithEvents GroupBox_Android As System.Windows.Forms.GroupBox
    Friend WithEvents PictureBox_Android_QR As System.Windows.Forms.PictureBox
    Friend WithEvents Label_Android As System.Windows.Forms.Label
    Friend WithEvents PictureBox_Android As System.Windows.Forms.PictureBox
    Friend WithEvents Label_Apple As System.Windows.Forms.Label
    Friend WithEvents Label_Apple_title As System.Windows.Forms.LinkLabel
    Friend WithEvents RichTextBox_Text As TransparentRichTextBox.TransparentRichTextBox
    Friend WithEvents Label_Android2 As System.Windows.Forms.Label
    Friend WithEvents Label_Apple2 As System.Windows.Forms.Label
    Friend WithEvents CheckBox_TermsOfUse As System.Windows.Forms.CheckBox
    Friend WithEvents TextBox_OTP As System.Windows.Forms.TextBox
    Friend WithEvents Label_OTP As System.Windows.Forms.Label
    Friend WithEvents LinkLabel_LoginLock As System.Windows.Forms.LinkLabel
    Friend WithEvents Label_Android_title As System.Windows.Forms.LinkLabel

End Class
