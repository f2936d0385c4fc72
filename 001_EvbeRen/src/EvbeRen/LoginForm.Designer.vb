Imports ACVsWin
Imports System.Windows.Forms

Namespace EvbeRen
    Partial Class LoginForm
        Inherits System.Windows.Forms.Form

        Private components As System.ComponentModel.IContainer

        <System.Diagnostics.DebuggerStepThrough()>
        Private Sub InitializeComponent()
            components = New System.ComponentModel.Container()
            Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(LoginForm))
            Label_Login_Title = New System.Windows.Forms.Label()
            Panel_Login = New System.Windows.Forms.Panel()
            Button_Login_Google = New System.Windows.Forms.Button()
            ImageList1 = New System.Windows.Forms.ImageList(components)
            TextBox_Password = New ACVsWin.uTextBox()
            TextBox_ID = New ACVsWin.uTextBox()
            Panel_Login_Bar2 = New System.Windows.Forms.Panel()
            Panel_Login_Bar1 = New System.Windows.Forms.Panel()
            Button_Login_FB = New System.Windows.Forms.Button()
            Label_LoginCaptcha = New System.Windows.Forms.Label()
            PictureBox_LoginCaptcha = New System.Windows.Forms.PictureBox()
            TextBox_LoginCaptcha = New System.Windows.Forms.TextBox()
            LinkLabel_Login_ForgotPwd = New System.Windows.Forms.LinkLabel()
            Button_OpenIDLogin = New System.Windows.Forms.Button()
            Button_Login_Back = New System.Windows.Forms.Button()
            Label_LoginPassword = New System.Windows.Forms.Label()
            Label_LoginASUSID = New System.Windows.Forms.Label()
            LinkLabel_ForgotPWD = New System.Windows.Forms.LinkLabel()
            Button_Login = New System.Windows.Forms.Button()
            Label_Login_OR = New System.Windows.Forms.Label()
            Label_Version = New System.Windows.Forms.Label()
            Panel_OTP = New System.Windows.Forms.Panel()
            Label_OPT_Lock = New System.Windows.Forms.Label()
            PictureBox_OTPHelp = New System.Windows.Forms.PictureBox()
            LinkLabel_Unlock = New System.Windows.Forms.LinkLabel()
            Label_ReEnter = New System.Windows.Forms.Label()
            Label_OTP_Enter = New System.Windows.Forms.Label()
            Button_OTP = New System.Windows.Forms.Button()
            TextBox_OTP = New System.Windows.Forms.TextBox()
            Label_OTP_Title = New System.Windows.Forms.Label()
            Panel_Captcha = New System.Windows.Forms.Panel()
            Label_Captcha_PWD = New System.Windows.Forms.Label()
            TextBox_Captcha_PWD = New System.Windows.Forms.TextBox()
            Label_WatYouSee = New System.Windows.Forms.Label()
            PictureBox_Captcha = New System.Windows.Forms.PictureBox()
            Label_Captcha_text = New System.Windows.Forms.Label()
            Button_Captcha = New System.Windows.Forms.Button()
            TextBox_Captcha = New System.Windows.Forms.TextBox()
            Label_Captcha_Title = New System.Windows.Forms.Label()
            Panel_CreateAccount = New System.Windows.Forms.Panel()
            CheckBox_I_Agree_BRIVERIA = New System.Windows.Forms.CheckBox()
            LinkLabel_EULA_BRIVERIA = New System.Windows.Forms.LinkLabel()
            Label_STEP1 = New System.Windows.Forms.Label()
            Label_CreateAccount_Des = New System.Windows.Forms.Label()
            PictureBox_AWSID_Help = New System.Windows.Forms.PictureBox()
            TextBox_New_PWDC = New ACVsWin.uTextBox()
            TextBox_New_PWD = New ACVsWin.uTextBox()
            TextBox_New_ID = New ACVsWin.uTextBox()
            Label_CreateAccount_ASUSID_E = New System.Windows.Forms.Label()
            Label_CreateAccount_CPassword_E = New System.Windows.Forms.Label()
            Label_CreateAccount_Password_E = New System.Windows.Forms.Label()
            Button_Back = New System.Windows.Forms.Button()
            Label_CreateAccount_CPassword = New System.Windows.Forms.Label()
            Label_CreateAccount_Password = New System.Windows.Forms.Label()
            Label_CreateAccount_ASUSID = New System.Windows.Forms.Label()
            CheckBox_I_Agree = New System.Windows.Forms.CheckBox()
            LinkLabel_EULA = New System.Windows.Forms.LinkLabel()
            Button_CreateAccount = New System.Windows.Forms.Button()
            Label_CreateAccount_Title = New System.Windows.Forms.Label()
            PictureBox_ID_Err = New System.Windows.Forms.PictureBox()
            PictureBox_CPWD_Err = New System.Windows.Forms.PictureBox()
            PictureBox_PWD_Err = New System.Windows.Forms.PictureBox()
            Panel_OOBE1 = New System.Windows.Forms.Panel()
            Label_ForBRIVERIA_text2 = New System.Windows.Forms.Label()
            PictureBox_ForBRIVERIA_Device = New System.Windows.Forms.PictureBox()
            Label_ForBRIVERIA_Title = New System.Windows.Forms.Label()
            Label_ForBRIVERIA_text1 = New System.Windows.Forms.Label()
            Button_StartAWS = New System.Windows.Forms.Button()
            Panel_ForBRIVERIA = New System.Windows.Forms.Panel()
            Panel_BeforeLogin = New System.Windows.Forms.Panel()
            Button_Google_Login = New System.Windows.Forms.Button()
            Panel_Wait_OpenID_Login = New System.Windows.Forms.Panel()
            ProgressBar_Openid = New System.Windows.Forms.ProgressBar()
            PictureBox_Wait_OpenID_Login = New System.Windows.Forms.PictureBox()
            Button_Wait_OpenID_Login_Cancel = New System.Windows.Forms.Button()
            Label_Wait_OpenID_Login = New System.Windows.Forms.Label()
            Button_FB_Login = New System.Windows.Forms.Button()
            Button_BeforeLogin_Next = New System.Windows.Forms.Button()
            Button_BeforeLogin_Back = New System.Windows.Forms.Button()
            Label_BeforeLogin = New System.Windows.Forms.Label()
            Panel_NotHave = New System.Windows.Forms.Panel()
            RadioButton_NotHave = New System.Windows.Forms.RadioButton()
            Panel_HadID = New System.Windows.Forms.Panel()
            RadioButton_HadID = New System.Windows.Forms.RadioButton()
            Panel_Op = New System.Windows.Forms.Panel()
            Button_Op_Back = New System.Windows.Forms.Button()
            Button_Op_Next = New System.Windows.Forms.Button()
            ToolTip1 = New System.Windows.Forms.ToolTip(components)
            TabControl_Login = New System.Windows.Forms.TabControl()
            TabPage_Start = New System.Windows.Forms.TabPage()
            TabPage_RegOrLogin = New System.Windows.Forms.TabPage()
            TabPage_InputSG = New System.Windows.Forms.TabPage()
            Panel_InputSG = New System.Windows.Forms.Panel()
            CheckBox_InputSG_RemSG = New System.Windows.Forms.CheckBox()
            Label_InputSG_Title = New System.Windows.Forms.Label()
            Button_InputSG_Next = New System.Windows.Forms.Button()
            TextBox_InputSG_SGurl = New System.Windows.Forms.TextBox()
            Label_InputSG_SGurl = New System.Windows.Forms.Label()
            LinkLabel_InputSG_GoToSSO = New System.Windows.Forms.LinkLabel()
            TabPage_Login = New System.Windows.Forms.TabPage()
            TabPage_Reg = New System.Windows.Forms.TabPage()
            TabPage_OTP = New System.Windows.Forms.TabPage()
            TabPage_Captcha = New System.Windows.Forms.TabPage()
            TabPage_OpenIdLogin = New System.Windows.Forms.TabPage()
            WebBrowser_OpenID = New System.Windows.Forms.WebBrowser()
            TabPage_SAML = New System.Windows.Forms.TabPage()
            Panel1 = New System.Windows.Forms.Panel()
            CheckBox_SAML_URL_REM = New System.Windows.Forms.CheckBox()
            Label_SAML_Login_Title = New System.Windows.Forms.Label()
            Button_SSO_BACK = New System.Windows.Forms.Button()
            TextBox_SAML_Login_SSO = New System.Windows.Forms.TextBox()
            Button_SSO_GO = New System.Windows.Forms.Button()
            Label_SAML_Login_L1 = New System.Windows.Forms.Label()
            TabPage_CountryYears = New System.Windows.Forms.TabPage()
            Panel_CountryYears = New System.Windows.Forms.Panel()
            Button_Reg_Google = New System.Windows.Forms.Button()
            Panel_Reg_Bar2 = New System.Windows.Forms.Panel()
            Panel_Reg_Bar1 = New System.Windows.Forms.Panel()
            Button_Reg_FB = New System.Windows.Forms.Button()
            Label2 = New System.Windows.Forms.Label()
            DateTimePicker_CountryYears_Years = New System.Windows.Forms.DateTimePicker()
            ComboBox_CountryYears_Country = New System.Windows.Forms.ComboBox()
            Label_CountryYears_Des2 = New System.Windows.Forms.Label()
            Button_CountryYears_Back = New System.Windows.Forms.Button()
            Label_CountryYears_Years = New System.Windows.Forms.Label()
            Label_CountryYears_Country = New System.Windows.Forms.Label()
            Label_CountryYears_Des = New System.Windows.Forms.Label()
            Button_CountryYears_Next = New System.Windows.Forms.Button()
            Label_CountryYears_Title = New System.Windows.Forms.Label()
            Label_Reg_OR = New System.Windows.Forms.Label()
            TabPage_EDM = New System.Windows.Forms.TabPage()
            Panel2 = New System.Windows.Forms.Panel()
            Label_EDM_Briveria = New System.Windows.Forms.Label()
            Label_EDM_Asuscloud = New System.Windows.Forms.Label()
            CheckBox_EDM_Briveria = New System.Windows.Forms.CheckBox()
            CheckBox_EDM_Asuscloud = New System.Windows.Forms.CheckBox()
            Label_EDM_DES1 = New System.Windows.Forms.Label()
            UTextBox_EDM_Email = New ACVsWin.uTextBox()
            Label1 = New System.Windows.Forms.Label()
            Button_EDM_BACK = New System.Windows.Forms.Button()
            Label_EDM_Email = New System.Windows.Forms.Label()
            Label_EDM_Des = New System.Windows.Forms.Label()
            Button_EDM_NEXT = New System.Windows.Forms.Button()
            Label_EDM_Title = New System.Windows.Forms.Label()
            TabPage_ConsentTerms = New System.Windows.Forms.TabPage()
            Panel3 = New System.Windows.Forms.Panel()
            Button_ConsentTerms_BACK = New System.Windows.Forms.Button()
            Label_ConsentTerms_Des = New System.Windows.Forms.Label()
            Button_ConsentTerms_NEXT = New System.Windows.Forms.Button()
            Label_ConsentTerms_Title = New System.Windows.Forms.Label()
            TabPage_ForgotPwd = New System.Windows.Forms.TabPage()
            Panel_FgetPWD = New System.Windows.Forms.Panel()
            Button_ForgotPassword_BACK = New System.Windows.Forms.Button()
            Label_FPwd_Des = New System.Windows.Forms.Label()
            Button_ForgotPassword_GO = New System.Windows.Forms.Button()
            Label_FPwd_Title = New System.Windows.Forms.Label()
            TextBox_FPwd_SGUrl = New System.Windows.Forms.TextBox()
            Label_FPwd_SGUrl = New System.Windows.Forms.Label()
            TabPage_OpenId_Reg = New System.Windows.Forms.TabPage()
            Panel4 = New System.Windows.Forms.Panel()
            Button_OpenIdReg_Back = New System.Windows.Forms.Button()
            Button_OpenIdReg_Next = New System.Windows.Forms.Button()
            Label_OpenIdReg_title = New System.Windows.Forms.Label()
            Label_OpenIdReg_Userid = New System.Windows.Forms.Label()
            Label_OpenIdReg_UID = New System.Windows.Forms.Label()
            PictureBox_OpenIDREG_Tip_Email = New System.Windows.Forms.PictureBox()
            DateTimePicker_OpenIdReg_Years = New System.Windows.Forms.DateTimePicker()
            LinkLabel_OpenIdReg_EULA = New System.Windows.Forms.LinkLabel()
            ComboBox1_OpenIdReg_Country = New System.Windows.Forms.ComboBox()
            CheckBox_OpenIdReg_EULA = New System.Windows.Forms.CheckBox()
            Label_OpenIdReg_Years = New System.Windows.Forms.Label()
            Label_OpenIdReg_Email = New System.Windows.Forms.Label()
            Label_OpenIdReg_Country = New System.Windows.Forms.Label()
            UTextBox_OpenIdReg_Userid = New ACVsWin.uTextBox()
            PictureBox_OpenIdReg_EMAILERR = New System.Windows.Forms.PictureBox()
            TabPage_MFA = New System.Windows.Forms.TabPage()
            Panel5 = New System.Windows.Forms.Panel()
            Button_MFA_Cancel = New System.Windows.Forms.Button()
            Label_MFA_Text = New System.Windows.Forms.Label()
            Button_MFA_OK = New System.Windows.Forms.Button()
            Label_MFA_Title = New System.Windows.Forms.Label()
            TabPage_MFA2 = New System.Windows.Forms.TabPage()
            Panel6 = New System.Windows.Forms.Panel()
            LinkLabel_MFA2_NoEmail = New System.Windows.Forms.LinkLabel()
            Label_MFA2_Text2 = New System.Windows.Forms.Label()
            TextBox_MFA2_onetimeTicket = New System.Windows.Forms.TextBox()
            Label_MFA2_TimeCount = New System.Windows.Forms.Label()
            Button_MFA2_Cancel = New System.Windows.Forms.Button()
            Label_MFA2_Text1 = New System.Windows.Forms.Label()
            Button_MFA2_OK = New System.Windows.Forms.Button()
            Label_MFA2_Title = New System.Windows.Forms.Label()
            Timer_OPENID = New System.Windows.Forms.Timer(components)
            Timer_OPENID_CheckServer = New System.Windows.Forms.Timer(components)
            Timer_MFA2_TimeCount = New System.Windows.Forms.Timer(components)
            Panel_Login.SuspendLayout()
            CType(PictureBox_LoginCaptcha, System.ComponentModel.ISupportInitialize).BeginInit()
            Panel_OTP.SuspendLayout()
            CType(PictureBox_OTPHelp, System.ComponentModel.ISupportInitialize).BeginInit()
            Panel_Captcha.SuspendLayout()
            CType(PictureBox_Captcha, System.ComponentModel.ISupportInitialize).BeginInit()
            Panel_CreateAccount.SuspendLayout()
            CType(PictureBox_AWSID_Help, System.ComponentModel.ISupportInitialize).BeginInit()
            CType(PictureBox_ID_Err, System.ComponentModel.ISupportInitialize).BeginInit()
            CType(PictureBox_CPWD_Err, System.ComponentModel.ISupportInitialize).BeginInit()
            CType(PictureBox_PWD_Err, System.ComponentModel.ISupportInitialize).BeginInit()
            Panel_OOBE1.SuspendLayout()
            CType(PictureBox_ForBRIVERIA_Device, System.ComponentModel.ISupportInitialize).BeginInit()
            Panel_ForBRIVERIA.SuspendLayout()
            Panel_BeforeLogin.SuspendLayout()
            Panel_Wait_OpenID_Login.SuspendLayout()
            CType(PictureBox_Wait_OpenID_Login, System.ComponentModel.ISupportInitialize).BeginInit()
            Panel_NotHave.SuspendLayout()
            Panel_HadID.SuspendLayout()
            Panel_Op.SuspendLayout()
            TabControl_Login.SuspendLayout()
            TabPage_Start.SuspendLayout()
            TabPage_RegOrLogin.SuspendLayout()
            TabPage_InputSG.SuspendLayout()
            Panel_InputSG.SuspendLayout()
            TabPage_Login.SuspendLayout()
            TabPage_Reg.SuspendLayout()
            TabPage_OTP.SuspendLayout()
            TabPage_Captcha.SuspendLayout()
            TabPage_OpenIdLogin.SuspendLayout()
            TabPage_SAML.SuspendLayout()
            Panel1.SuspendLayout()
            TabPage_CountryYears.SuspendLayout()
            Panel_CountryYears.SuspendLayout()
            TabPage_EDM.SuspendLayout()
            Panel2.SuspendLayout()
            TabPage_ConsentTerms.SuspendLayout()
            Panel3.SuspendLayout()
            TabPage_ForgotPwd.SuspendLayout()
            Panel_FgetPWD.SuspendLayout()
            TabPage_OpenId_Reg.SuspendLayout()
            Panel4.SuspendLayout()
            CType(PictureBox_OpenIDREG_Tip_Email, System.ComponentModel.ISupportInitialize).BeginInit()
            CType(PictureBox_OpenIdReg_EMAILERR, System.ComponentModel.ISupportInitialize).BeginInit()
            TabPage_MFA.SuspendLayout()
            Panel5.SuspendLayout()
            TabPage_MFA2.SuspendLayout()
            Panel6.SuspendLayout()
            Me.SuspendLayout()
            '
            'Label_Login_Title
            '
            Label_Login_Title.Font = New System.Drawing.Font("微軟正黑體", 21.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Pixel)
            Label_Login_Title.ForeColor = System.Drawing.Color.FromArgb(35, 80, 173)
            Label_Login_Title.Location = New System.Drawing.Point(20, 25)
            Label_Login_Title.Margin = New System.Windows.Forms.Padding(2, 0, 2, 0)
            Label_Login_Title.Name = "Label_Login_Title"
            Label_Login_Title.Size = New System.Drawing.Size(601, 52)
            Label_Login_Title.TabIndex = 0
            Label_Login_Title.Text = "Welcome to BRIVERIA WebStorage"
            '
            'Panel_Login
            '
            Panel_Login.Anchor = System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left Or System.Windows.Forms.AnchorStyles.Right
            Panel_Login.BackColor = System.Drawing.Color.Transparent
            Panel_Login.BackgroundImageLayout = System.Windows.Forms.ImageLayout.Stretch
            Panel_Login.Controls.Add(Button_Login_Google)
            Panel_Login.Controls.Add(TextBox_Password)
            Panel_Login.Controls.Add(TextBox_ID)
            Panel_Login.Controls.Add(Panel_Login_Bar2)
            Panel_Login.Controls.Add(Panel_Login_Bar1)
            Panel_Login.Controls.Add(Button_Login_FB)
            Panel_Login.Controls.Add(Label_LoginCaptcha)
            Panel_Login.Controls.Add(PictureBox_LoginCaptcha)
            Panel_Login.Controls.Add(TextBox_LoginCaptcha)
            Panel_Login.Controls.Add(LinkLabel_Login_ForgotPwd)
            Panel_Login.Controls.Add(Button_OpenIDLogin)
            Panel_Login.Controls.Add(Button_Login_Back)
            Panel_Login.Controls.Add(Label_LoginPassword)
            Panel_Login.Controls.Add(Label_LoginASUSID)
            Panel_Login.Controls.Add(LinkLabel_ForgotPWD)
            Panel_Login.Controls.Add(Button_Login)
            Panel_Login.Controls.Add(Label_Login_Title)
            Panel_Login.Controls.Add(Label_Login_OR)
            Panel_Login.Location = New System.Drawing.Point(0, 0)
            Panel_Login.Margin = New System.Windows.Forms.Padding(2)
            Panel_Login.Name = "Panel_Login"
            Panel_Login.Size = New System.Drawing.Size(641, 432)
            Panel_Login.TabIndex = 5
            Panel_Login.Visible = False
            '
            'Button_Login_Google
            '
            Button_Login_Google.AutoSize = True
            Button_Login_Google.BackgroundImageLayout = System.Windows.Forms.ImageLayout.Center
            Button_Login_Google.FlatAppearance.BorderColor = System.Drawing.Color.FromArgb(204, 204, 204)
            Button_Login_Google.FlatAppearance.BorderSize = 2
            Button_Login_Google.FlatStyle = System.Windows.Forms.FlatStyle.Flat
            Button_Login_Google.Font = New System.Drawing.Font("微軟正黑體", 16.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Pixel)
            Button_Login_Google.ForeColor = System.Drawing.Color.White
            Button_Login_Google.ImageKey = "google.png"
            Button_Login_Google.ImageList = ImageList1
            Button_Login_Google.Location = New System.Drawing.Point(295, 81)
            Button_Login_Google.Margin = New System.Windows.Forms.Padding(2)
            Button_Login_Google.Name = "Button_Login_Google"
            Button_Login_Google.Size = New System.Drawing.Size(298, 42)
            Button_Login_Google.TabIndex = 27
            Button_Login_Google.UseVisualStyleBackColor = False
            '
            'ImageList1
            '
            ImageList1.ImageStream = CType(resources.GetObject("ImageList1.ImageStream"), System.Windows.Forms.ImageListStreamer)
            ImageList1.TransparentColor = System.Drawing.Color.Transparent
            ImageList1.Images.SetKeyName(0, "google.png")
            ImageList1.Images.SetKeyName(1, "fb.png")
            '
            'TextBox_Password
            '
            TextBox_Password.BackColor = System.Drawing.SystemColors.Window
            TextBox_Password.Font = New System.Drawing.Font("微軟正黑體", 16.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Pixel)
            TextBox_Password.Location = New System.Drawing.Point(295, 248)
            TextBox_Password.Margin = New System.Windows.Forms.Padding(2)
            TextBox_Password.Name = "TextBox_Password"
            TextBox_Password.Size = New System.Drawing.Size(298, 29)
            TextBox_Password.TabIndex = 35
            TextBox_Password.TipColor = System.Drawing.Color.FromArgb(183, 183, 183)
            TextBox_Password.TipFont = New System.Drawing.Font("微軟正黑體", 16.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Pixel)
            TextBox_Password.TipText = ""
            TextBox_Password.UseSystemPasswordChar = True
            '
            'TextBox_ID
            '
            TextBox_ID.BackColor = System.Drawing.SystemColors.Window
            TextBox_ID.Font = New System.Drawing.Font("微軟正黑體", 16.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Pixel)
            TextBox_ID.Location = New System.Drawing.Point(295, 189)
            TextBox_ID.Margin = New System.Windows.Forms.Padding(2)
            TextBox_ID.Name = "TextBox_ID"
            TextBox_ID.Size = New System.Drawing.Size(298, 29)
            TextBox_ID.TabIndex = 34
            TextBox_ID.TipColor = System.Drawing.Color.FromArgb(183, 183, 183)
            TextBox_ID.TipFont = New System.Drawing.Font("微軟正黑體", 16.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Pixel)
            TextBox_ID.TipText = ""
            '
            'Panel_Login_Bar2
            '
            Panel_Login_Bar2.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
            Panel_Login_Bar2.Location = New System.Drawing.Point(501, 142)
            Panel_Login_Bar2.Margin = New System.Windows.Forms.Padding(2)
            Panel_Login_Bar2.Name = "Panel_Login_Bar2"
            Panel_Login_Bar2.Size = New System.Drawing.Size(91, 2)
            Panel_Login_Bar2.TabIndex = 33
            '
            'Panel_Login_Bar1
            '
            Panel_Login_Bar1.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
            Panel_Login_Bar1.Location = New System.Drawing.Point(295, 142)
            Panel_Login_Bar1.Margin = New System.Windows.Forms.Padding(2)
            Panel_Login_Bar1.Name = "Panel_Login_Bar1"
            Panel_Login_Bar1.Size = New System.Drawing.Size(91, 2)
            Panel_Login_Bar1.TabIndex = 30
            '
            'Button_Login_FB
            '
            Button_Login_FB.AutoSize = True
            Button_Login_FB.BackgroundImageLayout = System.Windows.Forms.ImageLayout.Zoom
            Button_Login_FB.FlatAppearance.BorderColor = System.Drawing.Color.FromArgb(204, 204, 204)
            Button_Login_FB.FlatAppearance.BorderSize = 2
            Button_Login_FB.FlatStyle = System.Windows.Forms.FlatStyle.Flat
            Button_Login_FB.Font = New System.Drawing.Font("微軟正黑體", 16.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Pixel)
            Button_Login_FB.ForeColor = System.Drawing.Color.White
            Button_Login_FB.ImageKey = "fb.png"
            Button_Login_FB.ImageList = ImageList1
            Button_Login_FB.Location = New System.Drawing.Point(458, 81)
            Button_Login_FB.Margin = New System.Windows.Forms.Padding(2)
            Button_Login_FB.Name = "Button_Login_FB"
            Button_Login_FB.Size = New System.Drawing.Size(134, 42)
            Button_Login_FB.TabIndex = 28
            Button_Login_FB.UseVisualStyleBackColor = False
            Button_Login_FB.Visible = False
            '
            'Label_LoginCaptcha
            '
            Label_LoginCaptcha.AutoSize = True
            Label_LoginCaptcha.Font = New System.Drawing.Font("微軟正黑體", 16.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Pixel)
            Label_LoginCaptcha.ForeColor = System.Drawing.Color.FromArgb(69, 119, 158)
            Label_LoginCaptcha.Location = New System.Drawing.Point(296, 328)
            Label_LoginCaptcha.Margin = New System.Windows.Forms.Padding(2, 0, 2, 0)
            Label_LoginCaptcha.Name = "Label_LoginCaptcha"
            Label_LoginCaptcha.Size = New System.Drawing.Size(84, 21)
            Label_LoginCaptcha.TabIndex = 22
            Label_LoginCaptcha.Text = "Password"
            Label_LoginCaptcha.Visible = False
            '
            'PictureBox_LoginCaptcha
            '
            PictureBox_LoginCaptcha.BackgroundImageLayout = System.Windows.Forms.ImageLayout.Stretch
            PictureBox_LoginCaptcha.ImageLocation = ""
            PictureBox_LoginCaptcha.Location = New System.Drawing.Point(449, 328)
            PictureBox_LoginCaptcha.Margin = New System.Windows.Forms.Padding(2)
            PictureBox_LoginCaptcha.Name = "PictureBox_LoginCaptcha"
            PictureBox_LoginCaptcha.Size = New System.Drawing.Size(142, 50)
            PictureBox_LoginCaptcha.SizeMode = System.Windows.Forms.PictureBoxSizeMode.StretchImage
            PictureBox_LoginCaptcha.TabIndex = 21
            PictureBox_LoginCaptcha.TabStop = False
            PictureBox_LoginCaptcha.Visible = False
            '
            'TextBox_LoginCaptcha
            '
            TextBox_LoginCaptcha.Font = New System.Drawing.Font("微軟正黑體", 16.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Pixel, CType(136, Byte))
            TextBox_LoginCaptcha.Location = New System.Drawing.Point(295, 355)
            TextBox_LoginCaptcha.Margin = New System.Windows.Forms.Padding(2)
            TextBox_LoginCaptcha.Name = "TextBox_LoginCaptcha"
            TextBox_LoginCaptcha.Size = New System.Drawing.Size(148, 29)
            TextBox_LoginCaptcha.TabIndex = 20
            TextBox_LoginCaptcha.Visible = False
            '
            'LinkLabel_Login_ForgotPwd
            '
            LinkLabel_Login_ForgotPwd.ActiveLinkColor = System.Drawing.Color.FromArgb(11, 151, 215)
            LinkLabel_Login_ForgotPwd.Font = New System.Drawing.Font("微軟正黑體", 13.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Pixel)
            LinkLabel_Login_ForgotPwd.ForeColor = System.Drawing.Color.FromArgb(11, 151, 215)
            LinkLabel_Login_ForgotPwd.LinkColor = System.Drawing.Color.FromArgb(11, 151, 215)
            LinkLabel_Login_ForgotPwd.Location = New System.Drawing.Point(298, 305)
            LinkLabel_Login_ForgotPwd.Margin = New System.Windows.Forms.Padding(2, 0, 2, 0)
            LinkLabel_Login_ForgotPwd.Name = "LinkLabel_Login_ForgotPwd"
            LinkLabel_Login_ForgotPwd.Size = New System.Drawing.Size(294, 18)
            LinkLabel_Login_ForgotPwd.TabIndex = 19
            LinkLabel_Login_ForgotPwd.TabStop = True
            LinkLabel_Login_ForgotPwd.Text = "Forgot Pwd"
            LinkLabel_Login_ForgotPwd.TextAlign = System.Drawing.ContentAlignment.MiddleRight
            LinkLabel_Login_ForgotPwd.Visible = False
            LinkLabel_Login_ForgotPwd.VisitedLinkColor = System.Drawing.Color.FromArgb(11, 151, 215)
            '
            'Button_OpenIDLogin
            '
            Button_OpenIDLogin.Anchor = System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right
            Button_OpenIDLogin.AutoSize = True
            Button_OpenIDLogin.BackgroundImage = CType(resources.GetObject("Button_OpenIDLogin.BackgroundImage"), System.Drawing.Image)
            Button_OpenIDLogin.BackgroundImageLayout = System.Windows.Forms.ImageLayout.Stretch
            Button_OpenIDLogin.FlatAppearance.BorderSize = 0
            Button_OpenIDLogin.FlatStyle = System.Windows.Forms.FlatStyle.Flat
            Button_OpenIDLogin.Font = New System.Drawing.Font("微軟正黑體", 16.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Pixel)
            Button_OpenIDLogin.ForeColor = System.Drawing.Color.White
            Button_OpenIDLogin.Location = New System.Drawing.Point(329, 202)
            Button_OpenIDLogin.Margin = New System.Windows.Forms.Padding(2)
            Button_OpenIDLogin.Name = "Button_OpenIDLogin"
            Button_OpenIDLogin.Size = New System.Drawing.Size(236, 56)
            Button_OpenIDLogin.TabIndex = 15
            Button_OpenIDLogin.Text = "Login"
            Button_OpenIDLogin.UseVisualStyleBackColor = False
            '
            'Button_Login_Back
            '
            Button_Login_Back.Anchor = System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right
            Button_Login_Back.AutoSize = True
            Button_Login_Back.BackgroundImage = CType(resources.GetObject("Button_Login_Back.BackgroundImage"), System.Drawing.Image)
            Button_Login_Back.BackgroundImageLayout = System.Windows.Forms.ImageLayout.Stretch
            Button_Login_Back.FlatAppearance.BorderSize = 0
            Button_Login_Back.FlatStyle = System.Windows.Forms.FlatStyle.Flat
            Button_Login_Back.Font = New System.Drawing.Font("微軟正黑體", 16.0!, System.Drawing.FontStyle.Bold)
            Button_Login_Back.ForeColor = System.Drawing.Color.White
            Button_Login_Back.Location = New System.Drawing.Point(289, 370)
            Button_Login_Back.Margin = New System.Windows.Forms.Padding(2)
            Button_Login_Back.Name = "Button_Login_Back"
            Button_Login_Back.Size = New System.Drawing.Size(120, 56)
            Button_Login_Back.TabIndex = 12
            Button_Login_Back.Text = "B"
            Button_Login_Back.UseVisualStyleBackColor = False
            '
            'Label_LoginPassword
            '
            Label_LoginPassword.AutoSize = True
            Label_LoginPassword.Font = New System.Drawing.Font("微軟正黑體", 16.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Pixel)
            Label_LoginPassword.ForeColor = System.Drawing.Color.FromArgb(69, 119, 158)
            Label_LoginPassword.Location = New System.Drawing.Point(296, 222)
            Label_LoginPassword.Margin = New System.Windows.Forms.Padding(2, 0, 2, 0)
            Label_LoginPassword.Name = "Label_LoginPassword"
            Label_LoginPassword.Size = New System.Drawing.Size(84, 21)
            Label_LoginPassword.TabIndex = 8
            Label_LoginPassword.Text = "Password"
            '
            'Label_LoginASUSID
            '
            Label_LoginASUSID.AutoSize = True
            Label_LoginASUSID.Font = New System.Drawing.Font("微軟正黑體", 16.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Pixel)
            Label_LoginASUSID.ForeColor = System.Drawing.Color.FromArgb(69, 119, 158)
            Label_LoginASUSID.Location = New System.Drawing.Point(296, 162)
            Label_LoginASUSID.Margin = New System.Windows.Forms.Padding(2, 0, 2, 0)
            Label_LoginASUSID.Name = "Label_LoginASUSID"
            Label_LoginASUSID.Size = New System.Drawing.Size(73, 21)
            Label_LoginASUSID.TabIndex = 7
            Label_LoginASUSID.Text = "BRIVERIA ID"
            '
            'LinkLabel_ForgotPWD
            '
            LinkLabel_ForgotPWD.AutoSize = True
            LinkLabel_ForgotPWD.Font = New System.Drawing.Font("微軟正黑體", 13.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Pixel)
            LinkLabel_ForgotPWD.ForeColor = System.Drawing.Color.FromArgb(224, 103, 44)
            LinkLabel_ForgotPWD.LinkColor = System.Drawing.Color.FromArgb(224, 103, 44)
            LinkLabel_ForgotPWD.Location = New System.Drawing.Point(298, 285)
            LinkLabel_ForgotPWD.Margin = New System.Windows.Forms.Padding(2, 0, 2, 0)
            LinkLabel_ForgotPWD.Name = "LinkLabel_ForgotPWD"
            LinkLabel_ForgotPWD.Size = New System.Drawing.Size(135, 17)
            LinkLabel_ForgotPWD.TabIndex = 4
            LinkLabel_ForgotPWD.TabStop = True
            LinkLabel_ForgotPWD.Text = "Have problem log in?"
            LinkLabel_ForgotPWD.VisitedLinkColor = System.Drawing.Color.FromArgb(224, 103, 44)
            '
            'Button_Login
            '
            Button_Login.Anchor = System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right
            Button_Login.AutoSize = True
            Button_Login.BackgroundImage = CType(resources.GetObject("Button_Login.BackgroundImage"), System.Drawing.Image)
            Button_Login.BackgroundImageLayout = System.Windows.Forms.ImageLayout.Stretch
            Button_Login.FlatAppearance.BorderSize = 0
            Button_Login.FlatStyle = System.Windows.Forms.FlatStyle.Flat
            Button_Login.Font = New System.Drawing.Font("微軟正黑體", 16.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Pixel)
            Button_Login.ForeColor = System.Drawing.Color.White
            Button_Login.Location = New System.Drawing.Point(471, 381)
            Button_Login.Margin = New System.Windows.Forms.Padding(2)
            Button_Login.Name = "Button_Login"
            Button_Login.Size = New System.Drawing.Size(120, 39)
            Button_Login.TabIndex = 4
            Button_Login.Text = "Login"
            Button_Login.UseVisualStyleBackColor = False
            '
            'Label_Login_OR
            '
            Label_Login_OR.Anchor = System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left Or System.Windows.Forms.AnchorStyles.Right
            Label_Login_OR.Font = New System.Drawing.Font("微軟正黑體", 9.0!)
            Label_Login_OR.Location = New System.Drawing.Point(295, 136)
            Label_Login_OR.Margin = New System.Windows.Forms.Padding(2, 0, 2, 0)
            Label_Login_OR.Name = "Label_Login_OR"
            Label_Login_OR.Size = New System.Drawing.Size(296, 18)
            Label_Login_OR.TabIndex = 32
            Label_Login_OR.Text = "OR"
            Label_Login_OR.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
            '
            'Label_Version
            '
            Label_Version.BackColor = System.Drawing.Color.Transparent
            Label_Version.Font = New System.Drawing.Font("新細明體", 12.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Pixel, CType(136, Byte))
            Label_Version.Location = New System.Drawing.Point(12, 12)
            Label_Version.Margin = New System.Windows.Forms.Padding(2, 0, 2, 0)
            Label_Version.Name = "Label_Version"
            Label_Version.Size = New System.Drawing.Size(200, 20)
            Label_Version.TabIndex = 11
            Label_Version.Text = "v 1.0"
            Label_Version.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
            '
            'Panel_OTP
            '
            Panel_OTP.Anchor = System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left Or System.Windows.Forms.AnchorStyles.Right
            Panel_OTP.BackColor = System.Drawing.Color.Transparent
            Panel_OTP.BackgroundImageLayout = System.Windows.Forms.ImageLayout.Stretch
            Panel_OTP.Controls.Add(Label_OPT_Lock)
            Panel_OTP.Controls.Add(PictureBox_OTPHelp)
            Panel_OTP.Controls.Add(LinkLabel_Unlock)
            Panel_OTP.Controls.Add(Label_ReEnter)
            Panel_OTP.Controls.Add(Label_OTP_Enter)
            Panel_OTP.Controls.Add(Button_OTP)
            Panel_OTP.Controls.Add(TextBox_OTP)
            Panel_OTP.Controls.Add(Label_OTP_Title)
            Panel_OTP.Location = New System.Drawing.Point(0, 0)
            Panel_OTP.Margin = New System.Windows.Forms.Padding(2)
            Panel_OTP.Name = "Panel_OTP"
            Panel_OTP.Size = New System.Drawing.Size(641, 432)
            Panel_OTP.TabIndex = 6
            Panel_OTP.Visible = False
            '
            'Label_OPT_Lock
            '
            Label_OPT_Lock.Font = New System.Drawing.Font("新細明體", 12.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Pixel)
            Label_OPT_Lock.ForeColor = System.Drawing.Color.FromArgb(178, 77, 82)
            Label_OPT_Lock.Location = New System.Drawing.Point(295, 192)
            Label_OPT_Lock.Margin = New System.Windows.Forms.Padding(2, 0, 2, 0)
            Label_OPT_Lock.Name = "Label_OPT_Lock"
            Label_OPT_Lock.Size = New System.Drawing.Size(298, 21)
            Label_OPT_Lock.TabIndex = 8
            Label_OPT_Lock.Text = "您的帳號目前為封鎖狀態"
            Label_OPT_Lock.TextAlign = System.Drawing.ContentAlignment.MiddleRight
            Label_OPT_Lock.Visible = False
            '
            'PictureBox_OTPHelp
            '
            PictureBox_OTPHelp.Image = CType(resources.GetObject("PictureBox_OTPHelp.Image"), System.Drawing.Image)
            PictureBox_OTPHelp.Location = New System.Drawing.Point(298, 81)
            PictureBox_OTPHelp.Margin = New System.Windows.Forms.Padding(2)
            PictureBox_OTPHelp.Name = "PictureBox_OTPHelp"
            PictureBox_OTPHelp.Size = New System.Drawing.Size(24, 28)
            PictureBox_OTPHelp.TabIndex = 7
            PictureBox_OTPHelp.TabStop = False
            '
            'LinkLabel_Unlock
            '
            LinkLabel_Unlock.Font = New System.Drawing.Font("新細明體", 12.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Pixel)
            LinkLabel_Unlock.LinkColor = System.Drawing.Color.FromArgb(92, 124, 140)
            LinkLabel_Unlock.Location = New System.Drawing.Point(296, 214)
            LinkLabel_Unlock.Margin = New System.Windows.Forms.Padding(2, 0, 2, 0)
            LinkLabel_Unlock.Name = "LinkLabel_Unlock"
            LinkLabel_Unlock.Size = New System.Drawing.Size(298, 22)
            LinkLabel_Unlock.TabIndex = 6
            LinkLabel_Unlock.TabStop = True
            LinkLabel_Unlock.Text = "Click here to unlock"
            LinkLabel_Unlock.TextAlign = System.Drawing.ContentAlignment.MiddleRight
            LinkLabel_Unlock.Visible = False
            LinkLabel_Unlock.VisitedLinkColor = System.Drawing.Color.FromArgb(92, 124, 140)
            '
            'Label_ReEnter
            '
            Label_ReEnter.Font = New System.Drawing.Font("新細明體", 12.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Pixel)
            Label_ReEnter.ForeColor = System.Drawing.Color.FromArgb(178, 77, 82)
            Label_ReEnter.Location = New System.Drawing.Point(296, 165)
            Label_ReEnter.Margin = New System.Windows.Forms.Padding(2, 0, 2, 0)
            Label_ReEnter.Name = "Label_ReEnter"
            Label_ReEnter.Size = New System.Drawing.Size(298, 21)
            Label_ReEnter.TabIndex = 5
            Label_ReEnter.Text = "Please enter security code"
            Label_ReEnter.TextAlign = System.Drawing.ContentAlignment.MiddleRight
            Label_ReEnter.Visible = False
            '
            'Label_OTP_Enter
            '
            Label_OTP_Enter.AutoSize = True
            Label_OTP_Enter.Font = New System.Drawing.Font("新細明體", 12.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Pixel)
            Label_OTP_Enter.ForeColor = System.Drawing.Color.FromArgb(69, 119, 158)
            Label_OTP_Enter.Location = New System.Drawing.Point(328, 89)
            Label_OTP_Enter.Margin = New System.Windows.Forms.Padding(2, 0, 2, 0)
            Label_OTP_Enter.Name = "Label_OTP_Enter"
            Label_OTP_Enter.Size = New System.Drawing.Size(128, 13)
            Label_OTP_Enter.TabIndex = 4
            Label_OTP_Enter.Text = "Please enter security code"
            '
            'Button_OTP
            '
            Button_OTP.Anchor = System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right
            Button_OTP.FlatAppearance.BorderSize = 0
            Button_OTP.FlatStyle = System.Windows.Forms.FlatStyle.Flat
            Button_OTP.ForeColor = System.Drawing.Color.White
            Button_OTP.Image = CType(resources.GetObject("Button_OTP.Image"), System.Drawing.Image)
            Button_OTP.Location = New System.Drawing.Point(468, 352)
            Button_OTP.Margin = New System.Windows.Forms.Padding(2)
            Button_OTP.Name = "Button_OTP"
            Button_OTP.Size = New System.Drawing.Size(120, 41)
            Button_OTP.TabIndex = 1
            Button_OTP.Text = "Continus"
            Button_OTP.UseVisualStyleBackColor = True
            '
            'TextBox_OTP
            '
            TextBox_OTP.Font = New System.Drawing.Font("微軟正黑體", 16.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Pixel, CType(136, Byte))
            TextBox_OTP.Location = New System.Drawing.Point(296, 114)
            TextBox_OTP.Margin = New System.Windows.Forms.Padding(2)
            TextBox_OTP.MaxLength = 25
            TextBox_OTP.Name = "TextBox_OTP"
            TextBox_OTP.Size = New System.Drawing.Size(296, 29)
            TextBox_OTP.TabIndex = 3
            '
            'Label_OTP_Title
            '
            Label_OTP_Title.Font = New System.Drawing.Font("微軟正黑體", 21.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Pixel)
            Label_OTP_Title.ForeColor = System.Drawing.Color.FromArgb(35, 80, 173)
            Label_OTP_Title.Location = New System.Drawing.Point(20, 28)
            Label_OTP_Title.Margin = New System.Windows.Forms.Padding(2, 0, 2, 0)
            Label_OTP_Title.Name = "Label_OTP_Title"
            Label_OTP_Title.Size = New System.Drawing.Size(612, 52)
            Label_OTP_Title.TabIndex = 0
            Label_OTP_Title.Text = "One Time Password(OTP) Authenticationy"
            '
            'Panel_Captcha
            '
            Panel_Captcha.Anchor = System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left Or System.Windows.Forms.AnchorStyles.Right
            Panel_Captcha.BackColor = System.Drawing.Color.Transparent
            Panel_Captcha.BackgroundImageLayout = System.Windows.Forms.ImageLayout.Stretch
            Panel_Captcha.Controls.Add(Label_Captcha_PWD)
            Panel_Captcha.Controls.Add(TextBox_Captcha_PWD)
            Panel_Captcha.Controls.Add(Label_WatYouSee)
            Panel_Captcha.Controls.Add(PictureBox_Captcha)
            Panel_Captcha.Controls.Add(Label_Captcha_text)
            Panel_Captcha.Controls.Add(Button_Captcha)
            Panel_Captcha.Controls.Add(TextBox_Captcha)
            Panel_Captcha.Controls.Add(Label_Captcha_Title)
            Panel_Captcha.Location = New System.Drawing.Point(0, 0)
            Panel_Captcha.Margin = New System.Windows.Forms.Padding(2)
            Panel_Captcha.Name = "Panel_Captcha"
            Panel_Captcha.Size = New System.Drawing.Size(641, 432)
            Panel_Captcha.TabIndex = 7
            Panel_Captcha.Visible = False
            '
            'Label_Captcha_PWD
            '
            Label_Captcha_PWD.AutoSize = True
            Label_Captcha_PWD.Font = New System.Drawing.Font("微軟正黑體", 16.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Pixel)
            Label_Captcha_PWD.ForeColor = System.Drawing.Color.FromArgb(69, 119, 158)
            Label_Captcha_PWD.Location = New System.Drawing.Point(300, 268)
            Label_Captcha_PWD.Margin = New System.Windows.Forms.Padding(2, 0, 2, 0)
            Label_Captcha_PWD.Name = "Label_Captcha_PWD"
            Label_Captcha_PWD.Size = New System.Drawing.Size(84, 21)
            Label_Captcha_PWD.TabIndex = 10
            Label_Captcha_PWD.Text = "Password"
            '
            'TextBox_Captcha_PWD
            '
            TextBox_Captcha_PWD.Font = New System.Drawing.Font("微軟正黑體", 16.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Pixel)
            TextBox_Captcha_PWD.Location = New System.Drawing.Point(299, 295)
            TextBox_Captcha_PWD.Margin = New System.Windows.Forms.Padding(2)
            TextBox_Captcha_PWD.MaxLength = 25
            TextBox_Captcha_PWD.Name = "TextBox_Captcha_PWD"
            TextBox_Captcha_PWD.PasswordChar = "*"c
            TextBox_Captcha_PWD.Size = New System.Drawing.Size(296, 29)
            TextBox_Captcha_PWD.TabIndex = 9
            '
            'Label_WatYouSee
            '
            Label_WatYouSee.Font = New System.Drawing.Font("微軟正黑體", 12.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Pixel, CType(136, Byte))
            Label_WatYouSee.ForeColor = System.Drawing.SystemColors.GradientActiveCaption
            Label_WatYouSee.Location = New System.Drawing.Point(298, 260)
            Label_WatYouSee.Margin = New System.Windows.Forms.Padding(2, 0, 2, 0)
            Label_WatYouSee.Name = "Label_WatYouSee"
            Label_WatYouSee.Size = New System.Drawing.Size(299, 62)
            Label_WatYouSee.TabIndex = 6
            Label_WatYouSee.Text = "What you see?"
            Label_WatYouSee.Visible = False
            '
            'PictureBox_Captcha
            '
            PictureBox_Captcha.BackgroundImageLayout = System.Windows.Forms.ImageLayout.Stretch
            PictureBox_Captcha.Location = New System.Drawing.Point(304, 156)
            PictureBox_Captcha.Margin = New System.Windows.Forms.Padding(2)
            PictureBox_Captcha.Name = "PictureBox_Captcha"
            PictureBox_Captcha.Size = New System.Drawing.Size(289, 70)
            PictureBox_Captcha.SizeMode = System.Windows.Forms.PictureBoxSizeMode.StretchImage
            PictureBox_Captcha.TabIndex = 5
            PictureBox_Captcha.TabStop = False
            '
            'Label_Captcha_text
            '
            Label_Captcha_text.Font = New System.Drawing.Font("微軟正黑體", 7.0!)
            Label_Captcha_text.ForeColor = System.Drawing.Color.FromArgb(69, 119, 158)
            Label_Captcha_text.Location = New System.Drawing.Point(296, 90)
            Label_Captcha_text.Margin = New System.Windows.Forms.Padding(2, 0, 2, 0)
            Label_Captcha_text.Name = "Label_Captcha_text"
            Label_Captcha_text.Size = New System.Drawing.Size(299, 62)
            Label_Captcha_text.TabIndex = 4
            Label_Captcha_text.Text = "Enter the letters as they are shown in the image below. If you are unable to read/ Please try to reflash ot."
            '
            'Button_Captcha
            '
            Button_Captcha.Anchor = System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right
            Button_Captcha.AutoSize = True
            Button_Captcha.FlatAppearance.BorderSize = 0
            Button_Captcha.FlatStyle = System.Windows.Forms.FlatStyle.Flat
            Button_Captcha.ForeColor = System.Drawing.Color.White
            Button_Captcha.Image = CType(resources.GetObject("Button_Captcha.Image"), System.Drawing.Image)
            Button_Captcha.Location = New System.Drawing.Point(436, 339)
            Button_Captcha.Margin = New System.Windows.Forms.Padding(2)
            Button_Captcha.Name = "Button_Captcha"
            Button_Captcha.Size = New System.Drawing.Size(155, 58)
            Button_Captcha.TabIndex = 1
            Button_Captcha.Text = "Continus"
            Button_Captcha.UseVisualStyleBackColor = True
            '
            'TextBox_Captcha
            '
            TextBox_Captcha.Font = New System.Drawing.Font("微軟正黑體", 16.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Pixel, CType(136, Byte))
            TextBox_Captcha.Location = New System.Drawing.Point(299, 229)
            TextBox_Captcha.Margin = New System.Windows.Forms.Padding(2)
            TextBox_Captcha.Name = "TextBox_Captcha"
            TextBox_Captcha.Size = New System.Drawing.Size(296, 29)
            TextBox_Captcha.TabIndex = 3
            '
            'Label_Captcha_Title
            '
            Label_Captcha_Title.Font = New System.Drawing.Font("微軟正黑體", 21.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Pixel)
            Label_Captcha_Title.ForeColor = System.Drawing.Color.FromArgb(35, 80, 173)
            Label_Captcha_Title.Location = New System.Drawing.Point(20, 28)
            Label_Captcha_Title.Margin = New System.Windows.Forms.Padding(2, 0, 2, 0)
            Label_Captcha_Title.Name = "Label_Captcha_Title"
            Label_Captcha_Title.Size = New System.Drawing.Size(578, 52)
            Label_Captcha_Title.TabIndex = 0
            Label_Captcha_Title.Text = "Secutity check"
            '
            'Panel_CreateAccount
            '
            Panel_CreateAccount.Anchor = System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left Or System.Windows.Forms.AnchorStyles.Right
            Panel_CreateAccount.BackColor = System.Drawing.Color.Transparent
            Panel_CreateAccount.BackgroundImageLayout = System.Windows.Forms.ImageLayout.Stretch
            Panel_CreateAccount.Controls.Add(CheckBox_I_Agree_BRIVERIA)
            Panel_CreateAccount.Controls.Add(LinkLabel_EULA_BRIVERIA)
            Panel_CreateAccount.Controls.Add(Label_STEP1)
            Panel_CreateAccount.Controls.Add(Label_CreateAccount_Des)
            Panel_CreateAccount.Controls.Add(PictureBox_AWSID_Help)
            Panel_CreateAccount.Controls.Add(TextBox_New_PWDC)
            Panel_CreateAccount.Controls.Add(TextBox_New_PWD)
            Panel_CreateAccount.Controls.Add(TextBox_New_ID)
            Panel_CreateAccount.Controls.Add(Label_CreateAccount_ASUSID_E)
            Panel_CreateAccount.Controls.Add(Label_CreateAccount_CPassword_E)
            Panel_CreateAccount.Controls.Add(Label_CreateAccount_Password_E)
            Panel_CreateAccount.Controls.Add(Button_Back)
            Panel_CreateAccount.Controls.Add(Label_CreateAccount_CPassword)
            Panel_CreateAccount.Controls.Add(Label_CreateAccount_Password)
            Panel_CreateAccount.Controls.Add(Label_CreateAccount_ASUSID)
            Panel_CreateAccount.Controls.Add(CheckBox_I_Agree)
            Panel_CreateAccount.Controls.Add(LinkLabel_EULA)
            Panel_CreateAccount.Controls.Add(Button_CreateAccount)
            Panel_CreateAccount.Controls.Add(Label_CreateAccount_Title)
            Panel_CreateAccount.Controls.Add(PictureBox_ID_Err)
            Panel_CreateAccount.Controls.Add(PictureBox_CPWD_Err)
            Panel_CreateAccount.Controls.Add(PictureBox_PWD_Err)
            Panel_CreateAccount.Location = New System.Drawing.Point(0, 0)
            Panel_CreateAccount.Margin = New System.Windows.Forms.Padding(2)
            Panel_CreateAccount.Name = "Panel_CreateAccount"
            Panel_CreateAccount.Size = New System.Drawing.Size(641, 432)
            Panel_CreateAccount.TabIndex = 8
            Panel_CreateAccount.Visible = False
            '
            'CheckBox_I_Agree_BRIVERIA
            '
            CheckBox_I_Agree_BRIVERIA.AutoSize = True
            CheckBox_I_Agree_BRIVERIA.ForeColor = System.Drawing.Color.FromArgb(92, 124, 140)
            CheckBox_I_Agree_BRIVERIA.Location = New System.Drawing.Point(312, 348)
            CheckBox_I_Agree_BRIVERIA.Margin = New System.Windows.Forms.Padding(2)
            CheckBox_I_Agree_BRIVERIA.Name = "CheckBox_I_Agree_BRIVERIA"
            CheckBox_I_Agree_BRIVERIA.Size = New System.Drawing.Size(18, 17)
            CheckBox_I_Agree_BRIVERIA.TabIndex = 26
            CheckBox_I_Agree_BRIVERIA.UseVisualStyleBackColor = True
            '
            'LinkLabel_EULA_BRIVERIA
            '
            LinkLabel_EULA_BRIVERIA.DisabledLinkColor = System.Drawing.Color.FromArgb(224, 103, 44)
            LinkLabel_EULA_BRIVERIA.Font = New System.Drawing.Font("微軟正黑體", 12.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Pixel)
            LinkLabel_EULA_BRIVERIA.ForeColor = System.Drawing.Color.FromArgb(224, 103, 44)
            LinkLabel_EULA_BRIVERIA.LinkArea = New System.Windows.Forms.LinkArea(9, 4)
            LinkLabel_EULA_BRIVERIA.LinkColor = System.Drawing.Color.FromArgb(224, 103, 44)
            LinkLabel_EULA_BRIVERIA.Location = New System.Drawing.Point(329, 346)
            LinkLabel_EULA_BRIVERIA.Margin = New System.Windows.Forms.Padding(2, 0, 2, 0)
            LinkLabel_EULA_BRIVERIA.Name = "LinkLabel_EULA_BRIVERIA"
            LinkLabel_EULA_BRIVERIA.Size = New System.Drawing.Size(278, 49)
            LinkLabel_EULA_BRIVERIA.TabIndex = 27
            LinkLabel_EULA_BRIVERIA.TabStop = True
            LinkLabel_EULA_BRIVERIA.Text = "I agree, EULA..................................................................................."
            LinkLabel_EULA_BRIVERIA.UseCompatibleTextRendering = True
            LinkLabel_EULA_BRIVERIA.VisitedLinkColor = System.Drawing.Color.FromArgb(224, 103, 44)
            '
            'Label_STEP1
            '
            Label_STEP1.Font = New System.Drawing.Font("微軟正黑體", 24.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Pixel)
            Label_STEP1.ForeColor = System.Drawing.Color.FromArgb(42, 42, 42)
            Label_STEP1.Location = New System.Drawing.Point(99, 265)
            Label_STEP1.Margin = New System.Windows.Forms.Padding(2, 0, 2, 0)
            Label_STEP1.Name = "Label_STEP1"
            Label_STEP1.Size = New System.Drawing.Size(100, 40)
            Label_STEP1.TabIndex = 25
            Label_STEP1.Text = "Step"
            Label_STEP1.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
            Label_STEP1.Visible = False
            '
            'Label_CreateAccount_Des
            '
            Label_CreateAccount_Des.Font = New System.Drawing.Font("微軟正黑體", 16.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Pixel)
            Label_CreateAccount_Des.ForeColor = System.Drawing.Color.FromArgb(42, 42, 42)
            Label_CreateAccount_Des.Location = New System.Drawing.Point(296, 76)
            Label_CreateAccount_Des.Margin = New System.Windows.Forms.Padding(2, 0, 2, 0)
            Label_CreateAccount_Des.Name = "Label_CreateAccount_Des"
            Label_CreateAccount_Des.Size = New System.Drawing.Size(306, 40)
            Label_CreateAccount_Des.TabIndex = 24
            Label_CreateAccount_Des.Text = "_說明"
            '
            'PictureBox_AWSID_Help
            '
            PictureBox_AWSID_Help.BackgroundImage = My.Resources.Resources.btn_help
            PictureBox_AWSID_Help.BackgroundImageLayout = System.Windows.Forms.ImageLayout.Stretch
            PictureBox_AWSID_Help.Location = New System.Drawing.Point(585, 120)
            PictureBox_AWSID_Help.Margin = New System.Windows.Forms.Padding(2)
            PictureBox_AWSID_Help.Name = "PictureBox_AWSID_Help"
            PictureBox_AWSID_Help.Size = New System.Drawing.Size(24, 25)
            PictureBox_AWSID_Help.TabIndex = 22
            PictureBox_AWSID_Help.TabStop = False
            '
            'TextBox_New_PWDC
            '
            TextBox_New_PWDC.Font = New System.Drawing.Font("微軟正黑體", 16.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Pixel)
            TextBox_New_PWDC.Location = New System.Drawing.Point(311, 260)
            TextBox_New_PWDC.Margin = New System.Windows.Forms.Padding(2)
            TextBox_New_PWDC.MaxLength = 25
            TextBox_New_PWDC.Name = "TextBox_New_PWDC"
            TextBox_New_PWDC.PasswordChar = "*"c
            TextBox_New_PWDC.Size = New System.Drawing.Size(298, 29)
            TextBox_New_PWDC.TabIndex = 3
            TextBox_New_PWDC.TipColor = System.Drawing.Color.FromArgb(183, 183, 183)
            TextBox_New_PWDC.TipFont = New System.Drawing.Font("微軟正黑體", 16.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Pixel)
            TextBox_New_PWDC.TipText = ""
            '
            'TextBox_New_PWD
            '
            TextBox_New_PWD.Font = New System.Drawing.Font("微軟正黑體", 16.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Pixel)
            TextBox_New_PWD.Location = New System.Drawing.Point(311, 201)
            TextBox_New_PWD.Margin = New System.Windows.Forms.Padding(2)
            TextBox_New_PWD.MaxLength = 25
            TextBox_New_PWD.Name = "TextBox_New_PWD"
            TextBox_New_PWD.PasswordChar = "*"c
            TextBox_New_PWD.Size = New System.Drawing.Size(298, 29)
            TextBox_New_PWD.TabIndex = 2
            TextBox_New_PWD.TipColor = System.Drawing.Color.FromArgb(183, 183, 183)
            TextBox_New_PWD.TipFont = New System.Drawing.Font("微軟正黑體", 16.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Pixel)
            TextBox_New_PWD.TipText = ""
            '
            'TextBox_New_ID
            '
            TextBox_New_ID.BackColor = System.Drawing.SystemColors.Window
            TextBox_New_ID.Font = New System.Drawing.Font("微軟正黑體", 16.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Pixel)
            TextBox_New_ID.Location = New System.Drawing.Point(311, 146)
            TextBox_New_ID.Margin = New System.Windows.Forms.Padding(2)
            TextBox_New_ID.Name = "TextBox_New_ID"
            TextBox_New_ID.Size = New System.Drawing.Size(298, 29)
            TextBox_New_ID.TabIndex = 1
            TextBox_New_ID.TipColor = System.Drawing.Color.FromArgb(183, 183, 183)
            TextBox_New_ID.TipFont = New System.Drawing.Font("微軟正黑體", 16.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Pixel)
            TextBox_New_ID.TipText = ""
            '
            'Label_CreateAccount_ASUSID_E
            '
            Label_CreateAccount_ASUSID_E.AutoSize = True
            Label_CreateAccount_ASUSID_E.Font = New System.Drawing.Font("新細明體", 11.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Pixel, CType(136, Byte))
            Label_CreateAccount_ASUSID_E.ForeColor = System.Drawing.Color.FromArgb(92, 124, 140)
            Label_CreateAccount_ASUSID_E.Location = New System.Drawing.Point(61, 129)
            Label_CreateAccount_ASUSID_E.Margin = New System.Windows.Forms.Padding(2, 0, 2, 0)
            Label_CreateAccount_ASUSID_E.Name = "Label_CreateAccount_ASUSID_E"
            Label_CreateAccount_ASUSID_E.Size = New System.Drawing.Size(0, 12)
            Label_CreateAccount_ASUSID_E.TabIndex = 14
            Label_CreateAccount_ASUSID_E.Visible = False
            '
            'Label_CreateAccount_CPassword_E
            '
            Label_CreateAccount_CPassword_E.AutoSize = True
            Label_CreateAccount_CPassword_E.Font = New System.Drawing.Font("新細明體", 11.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Pixel, CType(136, Byte))
            Label_CreateAccount_CPassword_E.ForeColor = System.Drawing.Color.FromArgb(92, 124, 140)
            Label_CreateAccount_CPassword_E.Location = New System.Drawing.Point(61, 242)
            Label_CreateAccount_CPassword_E.Margin = New System.Windows.Forms.Padding(2, 0, 2, 0)
            Label_CreateAccount_CPassword_E.Name = "Label_CreateAccount_CPassword_E"
            Label_CreateAccount_CPassword_E.Size = New System.Drawing.Size(0, 12)
            Label_CreateAccount_CPassword_E.TabIndex = 13
            Label_CreateAccount_CPassword_E.Visible = False
            '
            'Label_CreateAccount_Password_E
            '
            Label_CreateAccount_Password_E.AutoSize = True
            Label_CreateAccount_Password_E.Font = New System.Drawing.Font("新細明體", 11.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Pixel, CType(136, Byte))
            Label_CreateAccount_Password_E.ForeColor = System.Drawing.Color.FromArgb(92, 124, 140)
            Label_CreateAccount_Password_E.Location = New System.Drawing.Point(61, 186)
            Label_CreateAccount_Password_E.Margin = New System.Windows.Forms.Padding(2, 0, 2, 0)
            Label_CreateAccount_Password_E.Name = "Label_CreateAccount_Password_E"
            Label_CreateAccount_Password_E.Size = New System.Drawing.Size(0, 12)
            Label_CreateAccount_Password_E.TabIndex = 12
            Label_CreateAccount_Password_E.Visible = False
            '
            'Button_Back
            '
            Button_Back.BackgroundImage = CType(resources.GetObject("Button_Back.BackgroundImage"), System.Drawing.Image)
            Button_Back.BackgroundImageLayout = System.Windows.Forms.ImageLayout.Stretch
            Button_Back.FlatAppearance.BorderSize = 0
            Button_Back.FlatStyle = System.Windows.Forms.FlatStyle.Flat
            Button_Back.Font = New System.Drawing.Font("微軟正黑體", 16.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Pixel)
            Button_Back.ForeColor = System.Drawing.Color.White
            Button_Back.Location = New System.Drawing.Point(340, 382)
            Button_Back.Margin = New System.Windows.Forms.Padding(2)
            Button_Back.Name = "Button_Back"
            Button_Back.Size = New System.Drawing.Size(121, 39)
            Button_Back.TabIndex = 11
            Button_Back.Text = "Back"
            Button_Back.UseVisualStyleBackColor = True
            '
            'Label_CreateAccount_CPassword
            '
            Label_CreateAccount_CPassword.AutoSize = True
            Label_CreateAccount_CPassword.Font = New System.Drawing.Font("微軟正黑體", 16.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Pixel)
            Label_CreateAccount_CPassword.ForeColor = System.Drawing.Color.FromArgb(69, 119, 158)
            Label_CreateAccount_CPassword.Location = New System.Drawing.Point(311, 236)
            Label_CreateAccount_CPassword.Margin = New System.Windows.Forms.Padding(2, 0, 2, 0)
            Label_CreateAccount_CPassword.Name = "Label_CreateAccount_CPassword"
            Label_CreateAccount_CPassword.Size = New System.Drawing.Size(150, 21)
            Label_CreateAccount_CPassword.TabIndex = 10
            Label_CreateAccount_CPassword.Text = "Confirm Password"
            '
            'Label_CreateAccount_Password
            '
            Label_CreateAccount_Password.AutoSize = True
            Label_CreateAccount_Password.Font = New System.Drawing.Font("微軟正黑體", 16.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Pixel)
            Label_CreateAccount_Password.ForeColor = System.Drawing.Color.FromArgb(69, 119, 158)
            Label_CreateAccount_Password.Location = New System.Drawing.Point(311, 179)
            Label_CreateAccount_Password.Margin = New System.Windows.Forms.Padding(2, 0, 2, 0)
            Label_CreateAccount_Password.Name = "Label_CreateAccount_Password"
            Label_CreateAccount_Password.Size = New System.Drawing.Size(84, 21)
            Label_CreateAccount_Password.TabIndex = 9
            Label_CreateAccount_Password.Text = "Password"
            '
            'Label_CreateAccount_ASUSID
            '
            Label_CreateAccount_ASUSID.AutoSize = True
            Label_CreateAccount_ASUSID.Font = New System.Drawing.Font("微軟正黑體", 16.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Pixel)
            Label_CreateAccount_ASUSID.ForeColor = System.Drawing.Color.FromArgb(69, 119, 158)
            Label_CreateAccount_ASUSID.Location = New System.Drawing.Point(315, 122)
            Label_CreateAccount_ASUSID.Margin = New System.Windows.Forms.Padding(2, 0, 2, 0)
            Label_CreateAccount_ASUSID.Name = "Label_CreateAccount_ASUSID"
            Label_CreateAccount_ASUSID.Size = New System.Drawing.Size(73, 21)
            Label_CreateAccount_ASUSID.TabIndex = 8
            Label_CreateAccount_ASUSID.Text = "BRIVERIA ID"
            '
            'CheckBox_I_Agree
            '
            CheckBox_I_Agree.AutoSize = True
            CheckBox_I_Agree.ForeColor = System.Drawing.Color.FromArgb(92, 124, 140)
            CheckBox_I_Agree.Location = New System.Drawing.Point(312, 296)
            CheckBox_I_Agree.Margin = New System.Windows.Forms.Padding(2)
            CheckBox_I_Agree.Name = "CheckBox_I_Agree"
            CheckBox_I_Agree.Size = New System.Drawing.Size(18, 17)
            CheckBox_I_Agree.TabIndex = 4
            CheckBox_I_Agree.UseVisualStyleBackColor = True
            '
            'LinkLabel_EULA
            '
            LinkLabel_EULA.DisabledLinkColor = System.Drawing.Color.FromArgb(224, 103, 44)
            LinkLabel_EULA.Font = New System.Drawing.Font("微軟正黑體", 12.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Pixel)
            LinkLabel_EULA.ForeColor = System.Drawing.Color.FromArgb(224, 103, 44)
            LinkLabel_EULA.LinkArea = New System.Windows.Forms.LinkArea(9, 4)
            LinkLabel_EULA.LinkColor = System.Drawing.Color.FromArgb(224, 103, 44)
            LinkLabel_EULA.Location = New System.Drawing.Point(329, 294)
            LinkLabel_EULA.Margin = New System.Windows.Forms.Padding(2, 0, 2, 0)
            LinkLabel_EULA.Name = "LinkLabel_EULA"
            LinkLabel_EULA.Size = New System.Drawing.Size(278, 49)
            LinkLabel_EULA.TabIndex = 6
            LinkLabel_EULA.TabStop = True
            LinkLabel_EULA.Text = "I agree, EULA..................................................................................."
            LinkLabel_EULA.UseCompatibleTextRendering = True
            LinkLabel_EULA.VisitedLinkColor = System.Drawing.Color.FromArgb(224, 103, 44)
            '
            'Button_CreateAccount
            '
            Button_CreateAccount.Anchor = System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right
            Button_CreateAccount.AutoSize = True
            Button_CreateAccount.BackgroundImage = CType(resources.GetObject("Button_CreateAccount.BackgroundImage"), System.Drawing.Image)
            Button_CreateAccount.BackgroundImageLayout = System.Windows.Forms.ImageLayout.Stretch
            Button_CreateAccount.FlatAppearance.BorderSize = 0
            Button_CreateAccount.FlatStyle = System.Windows.Forms.FlatStyle.Flat
            Button_CreateAccount.Font = New System.Drawing.Font("微軟正黑體", 16.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Pixel)
            Button_CreateAccount.ForeColor = System.Drawing.Color.White
            Button_CreateAccount.Location = New System.Drawing.Point(471, 382)
            Button_CreateAccount.Margin = New System.Windows.Forms.Padding(2)
            Button_CreateAccount.Name = "Button_CreateAccount"
            Button_CreateAccount.Size = New System.Drawing.Size(131, 39)
            Button_CreateAccount.TabIndex = 5
            Button_CreateAccount.Text = "Submit"
            Button_CreateAccount.UseVisualStyleBackColor = True
            '
            'Label_CreateAccount_Title
            '
            Label_CreateAccount_Title.Font = New System.Drawing.Font("微軟正黑體", 21.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Pixel)
            Label_CreateAccount_Title.ForeColor = System.Drawing.Color.FromArgb(35, 80, 173)
            Label_CreateAccount_Title.Location = New System.Drawing.Point(20, 25)
            Label_CreateAccount_Title.Margin = New System.Windows.Forms.Padding(2, 0, 2, 0)
            Label_CreateAccount_Title.Name = "Label_CreateAccount_Title"
            Label_CreateAccount_Title.Size = New System.Drawing.Size(594, 51)
            Label_CreateAccount_Title.TabIndex = 0
            Label_CreateAccount_Title.Text = "Welcome to BRIVERIA WebStorage"
            '
            'PictureBox_ID_Err
            '
            PictureBox_ID_Err.BackgroundImage = My.Resources.Resources.ico_err
            PictureBox_ID_Err.BackgroundImageLayout = System.Windows.Forms.ImageLayout.Stretch
            PictureBox_ID_Err.Location = New System.Drawing.Point(292, 119)
            PictureBox_ID_Err.Margin = New System.Windows.Forms.Padding(2)
            PictureBox_ID_Err.Name = "PictureBox_ID_Err"
            PictureBox_ID_Err.Size = New System.Drawing.Size(29, 28)
            PictureBox_ID_Err.TabIndex = 16
            PictureBox_ID_Err.TabStop = False
            PictureBox_ID_Err.Visible = False
            '
            'PictureBox_CPWD_Err
            '
            PictureBox_CPWD_Err.BackgroundImage = My.Resources.Resources.ico_err
            PictureBox_CPWD_Err.BackgroundImageLayout = System.Windows.Forms.ImageLayout.Stretch
            PictureBox_CPWD_Err.Location = New System.Drawing.Point(292, 232)
            PictureBox_CPWD_Err.Margin = New System.Windows.Forms.Padding(2)
            PictureBox_CPWD_Err.Name = "PictureBox_CPWD_Err"
            PictureBox_CPWD_Err.Size = New System.Drawing.Size(29, 28)
            PictureBox_CPWD_Err.TabIndex = 18
            PictureBox_CPWD_Err.TabStop = False
            PictureBox_CPWD_Err.Visible = False
            '
            'PictureBox_PWD_Err
            '
            PictureBox_PWD_Err.BackgroundImage = My.Resources.Resources.ico_err
            PictureBox_PWD_Err.BackgroundImageLayout = System.Windows.Forms.ImageLayout.Stretch
            PictureBox_PWD_Err.Location = New System.Drawing.Point(292, 176)
            PictureBox_PWD_Err.Margin = New System.Windows.Forms.Padding(2)
            PictureBox_PWD_Err.Name = "PictureBox_PWD_Err"
            PictureBox_PWD_Err.Size = New System.Drawing.Size(29, 28)
            PictureBox_PWD_Err.TabIndex = 17
            PictureBox_PWD_Err.TabStop = False
            PictureBox_PWD_Err.Visible = False
            '
            'Panel_OOBE1
            '
            Panel_OOBE1.Anchor = System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left Or System.Windows.Forms.AnchorStyles.Right
            Panel_OOBE1.BackColor = System.Drawing.Color.Transparent
            Panel_OOBE1.BackgroundImageLayout = System.Windows.Forms.ImageLayout.Stretch
            Panel_OOBE1.Controls.Add(Label_ForBRIVERIA_text2)
            Panel_OOBE1.Controls.Add(PictureBox_ForBRIVERIA_Device)
            Panel_OOBE1.Controls.Add(Label_ForBRIVERIA_Title)
            Panel_OOBE1.Controls.Add(Label_ForBRIVERIA_text1)
            Panel_OOBE1.Location = New System.Drawing.Point(0, 0)
            Panel_OOBE1.Margin = New System.Windows.Forms.Padding(2)
            Panel_OOBE1.Name = "Panel_OOBE1"
            Panel_OOBE1.Size = New System.Drawing.Size(702, 412)
            Panel_OOBE1.TabIndex = 10
            '
            'Label_ForBRIVERIA_text2
            '
            Label_ForBRIVERIA_text2.Anchor = System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left Or System.Windows.Forms.AnchorStyles.Right
            Label_ForBRIVERIA_text2.AutoEllipsis = True
            Label_ForBRIVERIA_text2.Font = New System.Drawing.Font("微軟正黑體", 18.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Pixel, CType(136, Byte))
            Label_ForBRIVERIA_text2.ForeColor = System.Drawing.Color.FromArgb(54, 75, 89)
            Label_ForBRIVERIA_text2.Location = New System.Drawing.Point(0, 329)
            Label_ForBRIVERIA_text2.Margin = New System.Windows.Forms.Padding(2, 0, 2, 0)
            Label_ForBRIVERIA_text2.Name = "Label_ForBRIVERIA_text2"
            Label_ForBRIVERIA_text2.Size = New System.Drawing.Size(674, 79)
            Label_ForBRIVERIA_text2.TabIndex = 3
            Label_ForBRIVERIA_text2.Text = "Better accessibility gives you better productivity!"
            Label_ForBRIVERIA_text2.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
            '
            'PictureBox_ForBRIVERIA_Device
            '
            PictureBox_ForBRIVERIA_Device.Anchor = System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left Or System.Windows.Forms.AnchorStyles.Right
            PictureBox_ForBRIVERIA_Device.BackgroundImageLayout = System.Windows.Forms.ImageLayout.Zoom
            PictureBox_ForBRIVERIA_Device.Location = New System.Drawing.Point(0, 102)
            PictureBox_ForBRIVERIA_Device.Margin = New System.Windows.Forms.Padding(2)
            PictureBox_ForBRIVERIA_Device.Name = "PictureBox_ForBRIVERIA_Device"
            PictureBox_ForBRIVERIA_Device.Size = New System.Drawing.Size(671, 178)
            PictureBox_ForBRIVERIA_Device.TabIndex = 0
            PictureBox_ForBRIVERIA_Device.TabStop = False
            '
            'Label_ForBRIVERIA_Title
            '
            Label_ForBRIVERIA_Title.Font = New System.Drawing.Font("微軟正黑體", 21.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Pixel)
            Label_ForBRIVERIA_Title.ForeColor = System.Drawing.Color.FromArgb(35, 80, 173)
            Label_ForBRIVERIA_Title.Location = New System.Drawing.Point(20, 25)
            Label_ForBRIVERIA_Title.Margin = New System.Windows.Forms.Padding(2, 0, 2, 0)
            Label_ForBRIVERIA_Title.Name = "Label_ForBRIVERIA_Title"
            Label_ForBRIVERIA_Title.Size = New System.Drawing.Size(605, 32)
            Label_ForBRIVERIA_Title.TabIndex = 1
            Label_ForBRIVERIA_Title.Text = "WebStroage connecting your digital life"
            '
            'Label_ForBRIVERIA_text1
            '
            Label_ForBRIVERIA_text1.AutoSize = True
            Label_ForBRIVERIA_text1.Font = New System.Drawing.Font("微軟正黑體", 13.0!, System.Drawing.FontStyle.Italic, System.Drawing.GraphicsUnit.Pixel)
            Label_ForBRIVERIA_text1.ForeColor = System.Drawing.Color.FromArgb(48, 137, 196)
            Label_ForBRIVERIA_text1.Location = New System.Drawing.Point(21, 66)
            Label_ForBRIVERIA_text1.Margin = New System.Windows.Forms.Padding(2, 0, 2, 0)
            Label_ForBRIVERIA_text1.Name = "Label_ForBRIVERIA_text1"
            Label_ForBRIVERIA_text1.Size = New System.Drawing.Size(252, 17)
            Label_ForBRIVERIA_text1.TabIndex = 2
            Label_ForBRIVERIA_text1.Text = "Make data accessable anytime.anywhere"
            Label_ForBRIVERIA_text1.Visible = False
            '
            'Button_StartAWS
            '
            Button_StartAWS.Anchor = System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right
            Button_StartAWS.AutoSize = True
            Button_StartAWS.BackgroundImage = CType(resources.GetObject("Button_StartAWS.BackgroundImage"), System.Drawing.Image)
            Button_StartAWS.BackgroundImageLayout = System.Windows.Forms.ImageLayout.Stretch
            Button_StartAWS.FlatAppearance.BorderSize = 0
            Button_StartAWS.FlatStyle = System.Windows.Forms.FlatStyle.Flat
            Button_StartAWS.Font = New System.Drawing.Font("微軟正黑體", 16.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Pixel, CType(136, Byte))
            Button_StartAWS.ForeColor = System.Drawing.Color.White
            Button_StartAWS.Location = New System.Drawing.Point(475, 380)
            Button_StartAWS.Margin = New System.Windows.Forms.Padding(2)
            Button_StartAWS.Name = "Button_StartAWS"
            Button_StartAWS.Size = New System.Drawing.Size(140, 42)
            Button_StartAWS.TabIndex = 5
            Button_StartAWS.Text = "Next"
            Button_StartAWS.UseVisualStyleBackColor = False
            Button_StartAWS.Visible = False
            '
            'Panel_ForBRIVERIA
            '
            Panel_ForBRIVERIA.BackColor = System.Drawing.Color.Transparent
            Panel_ForBRIVERIA.Controls.Add(Panel_OOBE1)
            Panel_ForBRIVERIA.Controls.Add(Button_StartAWS)
            Panel_ForBRIVERIA.Location = New System.Drawing.Point(0, 0)
            Panel_ForBRIVERIA.Margin = New System.Windows.Forms.Padding(2)
            Panel_ForBRIVERIA.Name = "Panel_ForBRIVERIA"
            Panel_ForBRIVERIA.Size = New System.Drawing.Size(674, 440)
            Panel_ForBRIVERIA.TabIndex = 11
            Panel_ForBRIVERIA.Visible = False
            '
            'Panel_BeforeLogin
            '
            Panel_BeforeLogin.BackColor = System.Drawing.Color.Transparent
            Panel_BeforeLogin.BackgroundImageLayout = System.Windows.Forms.ImageLayout.Stretch
            Panel_BeforeLogin.Controls.Add(Button_Google_Login)
            Panel_BeforeLogin.Controls.Add(Panel_Wait_OpenID_Login)
            Panel_BeforeLogin.Controls.Add(Button_FB_Login)
            Panel_BeforeLogin.Controls.Add(Button_BeforeLogin_Next)
            Panel_BeforeLogin.Controls.Add(Button_BeforeLogin_Back)
            Panel_BeforeLogin.Controls.Add(Label_BeforeLogin)
            Panel_BeforeLogin.Controls.Add(Panel_NotHave)
            Panel_BeforeLogin.Controls.Add(Panel_HadID)
            Panel_BeforeLogin.Location = New System.Drawing.Point(0, 0)
            Panel_BeforeLogin.Margin = New System.Windows.Forms.Padding(2)
            Panel_BeforeLogin.Name = "Panel_BeforeLogin"
            Panel_BeforeLogin.Size = New System.Drawing.Size(644, 432)
            Panel_BeforeLogin.TabIndex = 15
            Panel_BeforeLogin.Visible = False
            '
            'Button_Google_Login
            '
            Button_Google_Login.Anchor = System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right
            Button_Google_Login.AutoSize = True
            Button_Google_Login.BackgroundImage = My.Resources.Resources.google_3x
            Button_Google_Login.BackgroundImageLayout = System.Windows.Forms.ImageLayout.Zoom
            Button_Google_Login.FlatAppearance.BorderColor = System.Drawing.Color.FromArgb(204, 204, 204)
            Button_Google_Login.FlatAppearance.BorderSize = 2
            Button_Google_Login.FlatStyle = System.Windows.Forms.FlatStyle.Flat
            Button_Google_Login.Font = New System.Drawing.Font("微軟正黑體", 16.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Pixel)
            Button_Google_Login.ForeColor = System.Drawing.Color.White
            Button_Google_Login.Location = New System.Drawing.Point(314, 89)
            Button_Google_Login.Margin = New System.Windows.Forms.Padding(2)
            Button_Google_Login.Name = "Button_Google_Login"
            Button_Google_Login.Size = New System.Drawing.Size(289, 40)
            Button_Google_Login.TabIndex = 25
            Button_Google_Login.UseVisualStyleBackColor = False
            Button_Google_Login.Visible = False
            '
            'Panel_Wait_OpenID_Login
            '
            Panel_Wait_OpenID_Login.BackColor = System.Drawing.Color.White
            Panel_Wait_OpenID_Login.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
            Panel_Wait_OpenID_Login.Controls.Add(ProgressBar_Openid)
            Panel_Wait_OpenID_Login.Controls.Add(PictureBox_Wait_OpenID_Login)
            Panel_Wait_OpenID_Login.Controls.Add(Button_Wait_OpenID_Login_Cancel)
            Panel_Wait_OpenID_Login.Controls.Add(Label_Wait_OpenID_Login)
            Panel_Wait_OpenID_Login.Location = New System.Drawing.Point(160, 116)
            Panel_Wait_OpenID_Login.Margin = New System.Windows.Forms.Padding(2)
            Panel_Wait_OpenID_Login.Name = "Panel_Wait_OpenID_Login"
            Panel_Wait_OpenID_Login.Size = New System.Drawing.Size(304, 184)
            Panel_Wait_OpenID_Login.TabIndex = 30
            Panel_Wait_OpenID_Login.Visible = False
            '
            'ProgressBar_Openid
            '
            ProgressBar_Openid.Location = New System.Drawing.Point(122, 98)
            ProgressBar_Openid.Margin = New System.Windows.Forms.Padding(2)
            ProgressBar_Openid.Maximum = 10
            ProgressBar_Openid.Name = "ProgressBar_Openid"
            ProgressBar_Openid.Size = New System.Drawing.Size(51, 10)
            ProgressBar_Openid.Step = 1
            ProgressBar_Openid.Style = System.Windows.Forms.ProgressBarStyle.Continuous
            ProgressBar_Openid.TabIndex = 3
            ProgressBar_Openid.Value = 1
            '
            'PictureBox_Wait_OpenID_Login
            '
            PictureBox_Wait_OpenID_Login.BackgroundImage = My.Resources.Resources.google_3x
            PictureBox_Wait_OpenID_Login.BackgroundImageLayout = System.Windows.Forms.ImageLayout.Zoom
            PictureBox_Wait_OpenID_Login.Location = New System.Drawing.Point(122, 31)
            PictureBox_Wait_OpenID_Login.Margin = New System.Windows.Forms.Padding(2)
            PictureBox_Wait_OpenID_Login.Name = "PictureBox_Wait_OpenID_Login"
            PictureBox_Wait_OpenID_Login.Size = New System.Drawing.Size(51, 46)
            PictureBox_Wait_OpenID_Login.TabIndex = 2
            PictureBox_Wait_OpenID_Login.TabStop = False
            '
            'Button_Wait_OpenID_Login_Cancel
            '
            Button_Wait_OpenID_Login_Cancel.FlatStyle = System.Windows.Forms.FlatStyle.Popup
            Button_Wait_OpenID_Login_Cancel.Location = New System.Drawing.Point(79, 135)
            Button_Wait_OpenID_Login_Cancel.Margin = New System.Windows.Forms.Padding(2)
            Button_Wait_OpenID_Login_Cancel.Name = "Button_Wait_OpenID_Login_Cancel"
            Button_Wait_OpenID_Login_Cancel.Size = New System.Drawing.Size(138, 22)
            Button_Wait_OpenID_Login_Cancel.TabIndex = 1
            Button_Wait_OpenID_Login_Cancel.Text = "Cancel"
            Button_Wait_OpenID_Login_Cancel.UseVisualStyleBackColor = True
            '
            'Label_Wait_OpenID_Login
            '
            Label_Wait_OpenID_Login.Location = New System.Drawing.Point(20, 88)
            Label_Wait_OpenID_Login.Margin = New System.Windows.Forms.Padding(2, 0, 2, 0)
            Label_Wait_OpenID_Login.Name = "Label_Wait_OpenID_Login"
            Label_Wait_OpenID_Login.Size = New System.Drawing.Size(262, 42)
            Label_Wait_OpenID_Login.TabIndex = 4
            Label_Wait_OpenID_Login.Text = "Openid_Time out"
            Label_Wait_OpenID_Login.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
            '
            'Button_FB_Login
            '
            Button_FB_Login.Anchor = System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right
            Button_FB_Login.AutoSize = True
            Button_FB_Login.BackgroundImage = My.Resources.Resources.fb_3x
            Button_FB_Login.BackgroundImageLayout = System.Windows.Forms.ImageLayout.Zoom
            Button_FB_Login.FlatAppearance.BorderColor = System.Drawing.Color.FromArgb(204, 204, 204)
            Button_FB_Login.FlatAppearance.BorderSize = 2
            Button_FB_Login.FlatStyle = System.Windows.Forms.FlatStyle.Flat
            Button_FB_Login.Font = New System.Drawing.Font("微軟正黑體", 16.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Pixel)
            Button_FB_Login.ForeColor = System.Drawing.Color.White
            Button_FB_Login.Location = New System.Drawing.Point(470, 89)
            Button_FB_Login.Margin = New System.Windows.Forms.Padding(2)
            Button_FB_Login.Name = "Button_FB_Login"
            Button_FB_Login.Size = New System.Drawing.Size(128, 40)
            Button_FB_Login.TabIndex = 26
            Button_FB_Login.UseVisualStyleBackColor = False
            Button_FB_Login.Visible = False
            '
            'Button_BeforeLogin_Next
            '
            Button_BeforeLogin_Next.Location = New System.Drawing.Point(385, 341)
            Button_BeforeLogin_Next.Margin = New System.Windows.Forms.Padding(2)
            Button_BeforeLogin_Next.Name = "Button_BeforeLogin_Next"
            Button_BeforeLogin_Next.Size = New System.Drawing.Size(75, 22)
            Button_BeforeLogin_Next.TabIndex = 18
            Button_BeforeLogin_Next.Text = "Next"
            Button_BeforeLogin_Next.UseVisualStyleBackColor = True
            Button_BeforeLogin_Next.Visible = False
            '
            'Button_BeforeLogin_Back
            '
            Button_BeforeLogin_Back.Location = New System.Drawing.Point(292, 341)
            Button_BeforeLogin_Back.Margin = New System.Windows.Forms.Padding(2)
            Button_BeforeLogin_Back.Name = "Button_BeforeLogin_Back"
            Button_BeforeLogin_Back.Size = New System.Drawing.Size(75, 22)
            Button_BeforeLogin_Back.TabIndex = 17
            Button_BeforeLogin_Back.Text = "Back"
            Button_BeforeLogin_Back.UseVisualStyleBackColor = True
            Button_BeforeLogin_Back.Visible = False
            '
            'Label_BeforeLogin
            '
            Label_BeforeLogin.Font = New System.Drawing.Font("微軟正黑體", 21.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Pixel)
            Label_BeforeLogin.ForeColor = System.Drawing.Color.FromArgb(35, 80, 173)
            Label_BeforeLogin.Location = New System.Drawing.Point(20, 25)
            Label_BeforeLogin.Margin = New System.Windows.Forms.Padding(2, 0, 2, 0)
            Label_BeforeLogin.Name = "Label_BeforeLogin"
            Label_BeforeLogin.Size = New System.Drawing.Size(605, 32)
            Label_BeforeLogin.TabIndex = 16
            Label_BeforeLogin.Text = "Welcome ...."
            '
            'Panel_NotHave
            '
            Panel_NotHave.BackgroundImageLayout = System.Windows.Forms.ImageLayout.Stretch
            Panel_NotHave.Controls.Add(RadioButton_NotHave)
            Panel_NotHave.Font = New System.Drawing.Font("新細明體", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Pixel)
            Panel_NotHave.Location = New System.Drawing.Point(292, 221)
            Panel_NotHave.Margin = New System.Windows.Forms.Padding(2)
            Panel_NotHave.Name = "Panel_NotHave"
            Panel_NotHave.Size = New System.Drawing.Size(341, 74)
            Panel_NotHave.TabIndex = 15
            '
            'RadioButton_NotHave
            '
            RadioButton_NotHave.AutoSize = True
            RadioButton_NotHave.Font = New System.Drawing.Font("微軟正黑體", 13.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Pixel, CType(136, Byte))
            RadioButton_NotHave.ForeColor = System.Drawing.Color.FromArgb(76, 139, 226)
            RadioButton_NotHave.Location = New System.Drawing.Point(25, 28)
            RadioButton_NotHave.Margin = New System.Windows.Forms.Padding(2)
            RadioButton_NotHave.Name = "RadioButton_NotHave"
            RadioButton_NotHave.Size = New System.Drawing.Size(78, 21)
            RadioButton_NotHave.TabIndex = 0
            RadioButton_NotHave.TabStop = True
            RadioButton_NotHave.Text = "I don't..."
            RadioButton_NotHave.UseVisualStyleBackColor = True
            '
            'Panel_HadID
            '
            Panel_HadID.BackgroundImage = CType(resources.GetObject("Panel_HadID.BackgroundImage"), System.Drawing.Image)
            Panel_HadID.BackgroundImageLayout = System.Windows.Forms.ImageLayout.Stretch
            Panel_HadID.Controls.Add(RadioButton_HadID)
            Panel_HadID.Font = New System.Drawing.Font("新細明體", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Pixel)
            Panel_HadID.Location = New System.Drawing.Point(292, 132)
            Panel_HadID.Margin = New System.Windows.Forms.Padding(2)
            Panel_HadID.Name = "Panel_HadID"
            Panel_HadID.Size = New System.Drawing.Size(341, 74)
            Panel_HadID.TabIndex = 14
            '
            'RadioButton_HadID
            '
            RadioButton_HadID.AutoSize = True
            RadioButton_HadID.Checked = True
            RadioButton_HadID.Font = New System.Drawing.Font("微軟正黑體", 13.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Pixel, CType(136, Byte))
            RadioButton_HadID.ForeColor = System.Drawing.Color.FromArgb(62, 114, 186)
            RadioButton_HadID.Location = New System.Drawing.Point(25, 28)
            RadioButton_HadID.Margin = New System.Windows.Forms.Padding(2)
            RadioButton_HadID.Name = "RadioButton_HadID"
            RadioButton_HadID.Size = New System.Drawing.Size(90, 21)
            RadioButton_HadID.TabIndex = 0
            RadioButton_HadID.TabStop = True
            RadioButton_HadID.Text = "I already..."
            RadioButton_HadID.UseVisualStyleBackColor = True
            '
            'Panel_Op
            '
            Panel_Op.Anchor = System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left Or System.Windows.Forms.AnchorStyles.Right
            Panel_Op.BackColor = System.Drawing.Color.FromArgb(35, 80, 173)
            Panel_Op.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
            Panel_Op.Controls.Add(Button_Op_Back)
            Panel_Op.Controls.Add(Button_Op_Next)
            Panel_Op.Controls.Add(Label_Version)
            Panel_Op.ForeColor = System.Drawing.Color.White
            Panel_Op.Location = New System.Drawing.Point(-1, 474)
            Panel_Op.Margin = New System.Windows.Forms.Padding(2)
            Panel_Op.Name = "Panel_Op"
            Panel_Op.Size = New System.Drawing.Size(680, 44)
            Panel_Op.TabIndex = 16
            '
            'Button_Op_Back
            '
            Button_Op_Back.Anchor = System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right
            Button_Op_Back.AutoSize = True
            Button_Op_Back.FlatStyle = System.Windows.Forms.FlatStyle.Flat
            Button_Op_Back.Font = New System.Drawing.Font("微軟正黑體", 12.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Pixel)
            Button_Op_Back.Location = New System.Drawing.Point(475, 8)
            Button_Op_Back.Margin = New System.Windows.Forms.Padding(2)
            Button_Op_Back.Name = "Button_Op_Back"
            Button_Op_Back.Size = New System.Drawing.Size(91, 28)
            Button_Op_Back.TabIndex = 13
            Button_Op_Back.UseVisualStyleBackColor = True
            Button_Op_Back.Visible = False
            '
            'Button_Op_Next
            '
            Button_Op_Next.Anchor = System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right
            Button_Op_Next.FlatStyle = System.Windows.Forms.FlatStyle.Flat
            Button_Op_Next.Font = New System.Drawing.Font("微軟正黑體", 12.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Pixel)
            Button_Op_Next.Location = New System.Drawing.Point(576, 8)
            Button_Op_Next.Margin = New System.Windows.Forms.Padding(2)
            Button_Op_Next.Name = "Button_Op_Next"
            Button_Op_Next.Size = New System.Drawing.Size(91, 28)
            Button_Op_Next.TabIndex = 12
            Button_Op_Next.UseVisualStyleBackColor = True
            Button_Op_Next.Visible = False
            '
            'TabControl_Login
            '
            TabControl_Login.Controls.Add(TabPage_Start)
            TabControl_Login.Controls.Add(TabPage_RegOrLogin)
            TabControl_Login.Controls.Add(TabPage_InputSG)
            TabControl_Login.Controls.Add(TabPage_Login)
            TabControl_Login.Controls.Add(TabPage_Reg)
            TabControl_Login.Controls.Add(TabPage_OTP)
            TabControl_Login.Controls.Add(TabPage_Captcha)
            TabControl_Login.Controls.Add(TabPage_OpenIdLogin)
            TabControl_Login.Controls.Add(TabPage_SAML)
            TabControl_Login.Controls.Add(TabPage_CountryYears)
            TabControl_Login.Controls.Add(TabPage_EDM)
            TabControl_Login.Controls.Add(TabPage_ConsentTerms)
            TabControl_Login.Controls.Add(TabPage_ForgotPwd)
            TabControl_Login.Controls.Add(TabPage_OpenId_Reg)
            TabControl_Login.Controls.Add(TabPage_MFA)
            TabControl_Login.Controls.Add(TabPage_MFA2)
            TabControl_Login.Location = New System.Drawing.Point(-1, -1)
            TabControl_Login.Margin = New System.Windows.Forms.Padding(2)
            TabControl_Login.Name = "TabControl_Login"
            TabControl_Login.SelectedIndex = 0
            TabControl_Login.Size = New System.Drawing.Size(686, 520)
            TabControl_Login.TabIndex = 17
            '
            'TabPage_Start
            '
            TabPage_Start.BackgroundImage = My.Resources.Resources.client_login
            TabPage_Start.BackgroundImageLayout = System.Windows.Forms.ImageLayout.Stretch
            TabPage_Start.Controls.Add(Panel_ForBRIVERIA)
            TabPage_Start.Location = New System.Drawing.Point(4, 25)
            TabPage_Start.Margin = New System.Windows.Forms.Padding(2)
            TabPage_Start.Name = "TabPage_Start"
            TabPage_Start.Padding = New System.Windows.Forms.Padding(2)
            TabPage_Start.Size = New System.Drawing.Size(678, 491)
            TabPage_Start.TabIndex = 0
            TabPage_Start.Tag = "ForBRIVERIA"
            TabPage_Start.Text = "Start"
            TabPage_Start.UseVisualStyleBackColor = True
            '
            'TabPage_RegOrLogin
            '
            TabPage_RegOrLogin.BackgroundImage = My.Resources.Resources.client_login
            TabPage_RegOrLogin.BackgroundImageLayout = System.Windows.Forms.ImageLayout.Stretch
            TabPage_RegOrLogin.Controls.Add(Panel_BeforeLogin)
            TabPage_RegOrLogin.Location = New System.Drawing.Point(4, 25)
            TabPage_RegOrLogin.Margin = New System.Windows.Forms.Padding(2)
            TabPage_RegOrLogin.Name = "TabPage_RegOrLogin"
            TabPage_RegOrLogin.Padding = New System.Windows.Forms.Padding(2)
            TabPage_RegOrLogin.Size = New System.Drawing.Size(678, 491)
            TabPage_RegOrLogin.TabIndex = 1
            TabPage_RegOrLogin.Tag = "BeforeLogin"
            TabPage_RegOrLogin.Text = "RegLogin"
            TabPage_RegOrLogin.UseVisualStyleBackColor = True
            '
            'TabPage_InputSG
            '
            TabPage_InputSG.BackgroundImage = My.Resources.Resources.client_login
            TabPage_InputSG.BackgroundImageLayout = System.Windows.Forms.ImageLayout.Stretch
            TabPage_InputSG.Controls.Add(Panel_InputSG)
            TabPage_InputSG.Location = New System.Drawing.Point(4, 25)
            TabPage_InputSG.Margin = New System.Windows.Forms.Padding(2)
            TabPage_InputSG.Name = "TabPage_InputSG"
            TabPage_InputSG.Size = New System.Drawing.Size(678, 491)
            TabPage_InputSG.TabIndex = 16
            TabPage_InputSG.Tag = "InputSG"
            TabPage_InputSG.Text = "InputSG"
            TabPage_InputSG.UseVisualStyleBackColor = True
            '
            'Panel_InputSG
            '
            Panel_InputSG.Anchor = System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left Or System.Windows.Forms.AnchorStyles.Right
            Panel_InputSG.BackColor = System.Drawing.Color.Transparent
            Panel_InputSG.BackgroundImageLayout = System.Windows.Forms.ImageLayout.Stretch
            Panel_InputSG.Controls.Add(CheckBox_InputSG_RemSG)
            Panel_InputSG.Controls.Add(Label_InputSG_Title)
            Panel_InputSG.Controls.Add(Button_InputSG_Next)
            Panel_InputSG.Controls.Add(TextBox_InputSG_SGurl)
            Panel_InputSG.Controls.Add(Label_InputSG_SGurl)
            Panel_InputSG.Controls.Add(LinkLabel_InputSG_GoToSSO)
            Panel_InputSG.Location = New System.Drawing.Point(0, 0)
            Panel_InputSG.Margin = New System.Windows.Forms.Padding(2)
            Panel_InputSG.Name = "Panel_InputSG"
            Panel_InputSG.Size = New System.Drawing.Size(648, 412)
            Panel_InputSG.TabIndex = 24
            '
            'CheckBox_InputSG_RemSG
            '
            CheckBox_InputSG_RemSG.AutoSize = True
            CheckBox_InputSG_RemSG.ForeColor = System.Drawing.Color.FromArgb(92, 124, 140)
            CheckBox_InputSG_RemSG.Location = New System.Drawing.Point(294, 262)
            CheckBox_InputSG_RemSG.Margin = New System.Windows.Forms.Padding(2)
            CheckBox_InputSG_RemSG.Name = "CheckBox_InputSG_RemSG"
            CheckBox_InputSG_RemSG.Size = New System.Drawing.Size(78, 19)
            CheckBox_InputSG_RemSG.TabIndex = 24
            CheckBox_InputSG_RemSG.Text = "REM IT"
            CheckBox_InputSG_RemSG.UseVisualStyleBackColor = True
            '
            'Label_InputSG_Title
            '
            Label_InputSG_Title.Font = New System.Drawing.Font("微軟正黑體", 21.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Pixel)
            Label_InputSG_Title.ForeColor = System.Drawing.Color.FromArgb(35, 80, 173)
            Label_InputSG_Title.Location = New System.Drawing.Point(20, 25)
            Label_InputSG_Title.Margin = New System.Windows.Forms.Padding(2, 0, 2, 0)
            Label_InputSG_Title.Name = "Label_InputSG_Title"
            Label_InputSG_Title.Size = New System.Drawing.Size(601, 52)
            Label_InputSG_Title.TabIndex = 22
            Label_InputSG_Title.Text = "Welcome to BRIVERIA WebStorage"
            '
            'Button_InputSG_Next
            '
            Button_InputSG_Next.Anchor = System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right
            Button_InputSG_Next.AutoSize = True
            Button_InputSG_Next.BackgroundImage = CType(resources.GetObject("Button_InputSG_Next.BackgroundImage"), System.Drawing.Image)
            Button_InputSG_Next.BackgroundImageLayout = System.Windows.Forms.ImageLayout.Stretch
            Button_InputSG_Next.FlatAppearance.BorderSize = 0
            Button_InputSG_Next.FlatStyle = System.Windows.Forms.FlatStyle.Flat
            Button_InputSG_Next.Font = New System.Drawing.Font("微軟正黑體", 16.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Pixel)
            Button_InputSG_Next.ForeColor = System.Drawing.Color.White
            Button_InputSG_Next.Location = New System.Drawing.Point(472, 326)
            Button_InputSG_Next.Margin = New System.Windows.Forms.Padding(2)
            Button_InputSG_Next.Name = "Button_InputSG_Next"
            Button_InputSG_Next.Size = New System.Drawing.Size(120, 39)
            Button_InputSG_Next.TabIndex = 23
            Button_InputSG_Next.Text = "Login"
            Button_InputSG_Next.UseVisualStyleBackColor = False
            Button_InputSG_Next.Visible = False
            '
            'TextBox_InputSG_SGurl
            '
            TextBox_InputSG_SGurl.Font = New System.Drawing.Font("微軟正黑體", 16.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Pixel)
            TextBox_InputSG_SGurl.Location = New System.Drawing.Point(294, 232)
            TextBox_InputSG_SGurl.Margin = New System.Windows.Forms.Padding(2)
            TextBox_InputSG_SGurl.MaxLength = 100
            TextBox_InputSG_SGurl.Name = "TextBox_InputSG_SGurl"
            TextBox_InputSG_SGurl.Size = New System.Drawing.Size(296, 29)
            TextBox_InputSG_SGurl.TabIndex = 19
            '
            'Label_InputSG_SGurl
            '
            Label_InputSG_SGurl.AutoSize = True
            Label_InputSG_SGurl.Font = New System.Drawing.Font("微軟正黑體", 16.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Pixel)
            Label_InputSG_SGurl.ForeColor = System.Drawing.Color.FromArgb(69, 119, 158)
            Label_InputSG_SGurl.Location = New System.Drawing.Point(296, 205)
            Label_InputSG_SGurl.Margin = New System.Windows.Forms.Padding(2, 0, 2, 0)
            Label_InputSG_SGurl.Name = "Label_InputSG_SGurl"
            Label_InputSG_SGurl.Size = New System.Drawing.Size(90, 21)
            Label_InputSG_SGurl.TabIndex = 20
            Label_InputSG_SGurl.Text = "服務網址...."
            '
            'LinkLabel_InputSG_GoToSSO
            '
            LinkLabel_InputSG_GoToSSO.ActiveLinkColor = System.Drawing.Color.FromArgb(11, 151, 215)
            LinkLabel_InputSG_GoToSSO.Font = New System.Drawing.Font("微軟正黑體", 13.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Pixel)
            LinkLabel_InputSG_GoToSSO.ForeColor = System.Drawing.Color.FromArgb(11, 151, 215)
            LinkLabel_InputSG_GoToSSO.LinkColor = System.Drawing.Color.FromArgb(11, 151, 215)
            LinkLabel_InputSG_GoToSSO.Location = New System.Drawing.Point(312, 279)
            LinkLabel_InputSG_GoToSSO.Margin = New System.Windows.Forms.Padding(2, 0, 2, 0)
            LinkLabel_InputSG_GoToSSO.Name = "LinkLabel_InputSG_GoToSSO"
            LinkLabel_InputSG_GoToSSO.Size = New System.Drawing.Size(278, 18)
            LinkLabel_InputSG_GoToSSO.TabIndex = 21
            LinkLabel_InputSG_GoToSSO.TabStop = True
            LinkLabel_InputSG_GoToSSO.Text = "SSO"
            LinkLabel_InputSG_GoToSSO.TextAlign = System.Drawing.ContentAlignment.MiddleRight
            LinkLabel_InputSG_GoToSSO.Visible = False
            LinkLabel_InputSG_GoToSSO.VisitedLinkColor = System.Drawing.Color.FromArgb(11, 151, 215)
            '
            'TabPage_Login
            '
            TabPage_Login.BackgroundImage = My.Resources.Resources.client_login
            TabPage_Login.BackgroundImageLayout = System.Windows.Forms.ImageLayout.Stretch
            TabPage_Login.Controls.Add(Panel_Login)
            TabPage_Login.Location = New System.Drawing.Point(4, 25)
            TabPage_Login.Margin = New System.Windows.Forms.Padding(2)
            TabPage_Login.Name = "TabPage_Login"
            TabPage_Login.Size = New System.Drawing.Size(678, 491)
            TabPage_Login.TabIndex = 2
            TabPage_Login.Tag = "Login"
            TabPage_Login.Text = "Login"
            TabPage_Login.UseVisualStyleBackColor = True
            '
            'TabPage_Reg
            '
            TabPage_Reg.BackgroundImage = My.Resources.Resources.client_login
            TabPage_Reg.BackgroundImageLayout = System.Windows.Forms.ImageLayout.Stretch
            TabPage_Reg.Controls.Add(Panel_CreateAccount)
            TabPage_Reg.Location = New System.Drawing.Point(4, 25)
            TabPage_Reg.Margin = New System.Windows.Forms.Padding(2)
            TabPage_Reg.Name = "TabPage_Reg"
            TabPage_Reg.Size = New System.Drawing.Size(678, 491)
            TabPage_Reg.TabIndex = 3
            TabPage_Reg.Tag = "CreateAccount"
            TabPage_Reg.Text = "Reg"
            TabPage_Reg.UseVisualStyleBackColor = True
            '
            'TabPage_OTP
            '
            TabPage_OTP.BackgroundImage = My.Resources.Resources.client_login
            TabPage_OTP.BackgroundImageLayout = System.Windows.Forms.ImageLayout.Stretch
            TabPage_OTP.Controls.Add(Panel_OTP)
            TabPage_OTP.Location = New System.Drawing.Point(4, 25)
            TabPage_OTP.Margin = New System.Windows.Forms.Padding(2)
            TabPage_OTP.Name = "TabPage_OTP"
            TabPage_OTP.Size = New System.Drawing.Size(678, 491)
            TabPage_OTP.TabIndex = 4
            TabPage_OTP.Tag = "OTP"
            TabPage_OTP.Text = "OTP"
            TabPage_OTP.UseVisualStyleBackColor = True
            '
            'TabPage_Captcha
            '
            TabPage_Captcha.BackgroundImage = My.Resources.Resources.client_login
            TabPage_Captcha.BackgroundImageLayout = System.Windows.Forms.ImageLayout.Stretch
            TabPage_Captcha.Controls.Add(Panel_Captcha)
            TabPage_Captcha.Location = New System.Drawing.Point(4, 25)
            TabPage_Captcha.Margin = New System.Windows.Forms.Padding(2)
            TabPage_Captcha.Name = "TabPage_Captcha"
            TabPage_Captcha.Size = New System.Drawing.Size(678, 491)
            TabPage_Captcha.TabIndex = 9
            TabPage_Captcha.Tag = "Captcha"
            TabPage_Captcha.Text = "Captcha"
            TabPage_Captcha.UseVisualStyleBackColor = True
            '
            'TabPage_OpenIdLogin
            '
            TabPage_OpenIdLogin.BackgroundImage = My.Resources.Resources.bg_login
            TabPage_OpenIdLogin.BackgroundImageLayout = System.Windows.Forms.ImageLayout.Stretch
            TabPage_OpenIdLogin.Controls.Add(WebBrowser_OpenID)
            TabPage_OpenIdLogin.Location = New System.Drawing.Point(4, 25)
            TabPage_OpenIdLogin.Margin = New System.Windows.Forms.Padding(2)
            TabPage_OpenIdLogin.Name = "TabPage_OpenIdLogin"
            TabPage_OpenIdLogin.Size = New System.Drawing.Size(678, 491)
            TabPage_OpenIdLogin.TabIndex = 10
            TabPage_OpenIdLogin.Tag = "OpenIdLogin"
            TabPage_OpenIdLogin.Text = "OpenIdLogin"
            TabPage_OpenIdLogin.UseVisualStyleBackColor = True
            '
            'WebBrowser_OpenID
            '
            WebBrowser_OpenID.AllowWebBrowserDrop = False
            WebBrowser_OpenID.Dock = System.Windows.Forms.DockStyle.Fill
            WebBrowser_OpenID.IsWebBrowserContextMenuEnabled = False
            WebBrowser_OpenID.Location = New System.Drawing.Point(0, 0)
            WebBrowser_OpenID.Margin = New System.Windows.Forms.Padding(2)
            WebBrowser_OpenID.MinimumSize = New System.Drawing.Size(20, 20)
            WebBrowser_OpenID.Name = "WebBrowser_OpenID"
            WebBrowser_OpenID.ScriptErrorsSuppressed = True
            WebBrowser_OpenID.Size = New System.Drawing.Size(678, 491)
            WebBrowser_OpenID.TabIndex = 2
            '
            'TabPage_SAML
            '
            TabPage_SAML.BackgroundImage = My.Resources.Resources.client_login
            TabPage_SAML.BackgroundImageLayout = System.Windows.Forms.ImageLayout.Stretch
            TabPage_SAML.Controls.Add(Panel1)
            TabPage_SAML.Location = New System.Drawing.Point(4, 25)
            TabPage_SAML.Margin = New System.Windows.Forms.Padding(2)
            TabPage_SAML.Name = "TabPage_SAML"
            TabPage_SAML.Size = New System.Drawing.Size(678, 491)
            TabPage_SAML.TabIndex = 11
            TabPage_SAML.Tag = "SAMLLogin"
            TabPage_SAML.Text = "SAML"
            TabPage_SAML.UseVisualStyleBackColor = True
            '
            'Panel1
            '
            Panel1.Anchor = System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left Or System.Windows.Forms.AnchorStyles.Right
            Panel1.BackColor = System.Drawing.Color.Transparent
            Panel1.BackgroundImageLayout = System.Windows.Forms.ImageLayout.Stretch
            Panel1.Controls.Add(CheckBox_SAML_URL_REM)
            Panel1.Controls.Add(Label_SAML_Login_Title)
            Panel1.Controls.Add(Button_SSO_BACK)
            Panel1.Controls.Add(TextBox_SAML_Login_SSO)
            Panel1.Controls.Add(Button_SSO_GO)
            Panel1.Controls.Add(Label_SAML_Login_L1)
            Panel1.Location = New System.Drawing.Point(0, 0)
            Panel1.Margin = New System.Windows.Forms.Padding(2)
            Panel1.Name = "Panel1"
            Panel1.Size = New System.Drawing.Size(641, 432)
            Panel1.TabIndex = 14
            '
            'CheckBox_SAML_URL_REM
            '
            CheckBox_SAML_URL_REM.AutoSize = True
            CheckBox_SAML_URL_REM.Font = New System.Drawing.Font("微軟正黑體", 13.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Pixel)
            CheckBox_SAML_URL_REM.ForeColor = System.Drawing.Color.FromArgb(69, 119, 158)
            CheckBox_SAML_URL_REM.Location = New System.Drawing.Point(298, 146)
            CheckBox_SAML_URL_REM.Margin = New System.Windows.Forms.Padding(2)
            CheckBox_SAML_URL_REM.Name = "CheckBox_SAML_URL_REM"
            CheckBox_SAML_URL_REM.Size = New System.Drawing.Size(70, 21)
            CheckBox_SAML_URL_REM.TabIndex = 19
            CheckBox_SAML_URL_REM.Text = "11111"
            CheckBox_SAML_URL_REM.UseVisualStyleBackColor = True
            '
            'Label_SAML_Login_Title
            '
            Label_SAML_Login_Title.Font = New System.Drawing.Font("微軟正黑體", 21.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Pixel)
            Label_SAML_Login_Title.ForeColor = System.Drawing.Color.FromArgb(35, 80, 173)
            Label_SAML_Login_Title.Location = New System.Drawing.Point(20, 25)
            Label_SAML_Login_Title.Margin = New System.Windows.Forms.Padding(2, 0, 2, 0)
            Label_SAML_Login_Title.Name = "Label_SAML_Login_Title"
            Label_SAML_Login_Title.Size = New System.Drawing.Size(612, 52)
            Label_SAML_Login_Title.TabIndex = 5
            Label_SAML_Login_Title.Text = "SAML Login"
            '
            'Button_SSO_BACK
            '
            Button_SSO_BACK.Anchor = System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right
            Button_SSO_BACK.AutoSize = True
            Button_SSO_BACK.BackgroundImage = CType(resources.GetObject("Button_SSO_BACK.BackgroundImage"), System.Drawing.Image)
            Button_SSO_BACK.BackgroundImageLayout = System.Windows.Forms.ImageLayout.Stretch
            Button_SSO_BACK.FlatAppearance.BorderSize = 0
            Button_SSO_BACK.FlatStyle = System.Windows.Forms.FlatStyle.Flat
            Button_SSO_BACK.Font = New System.Drawing.Font("微軟正黑體", 16.0!, System.Drawing.FontStyle.Bold)
            Button_SSO_BACK.ForeColor = System.Drawing.Color.White
            Button_SSO_BACK.Location = New System.Drawing.Point(296, 202)
            Button_SSO_BACK.Margin = New System.Windows.Forms.Padding(2)
            Button_SSO_BACK.Name = "Button_SSO_BACK"
            Button_SSO_BACK.Size = New System.Drawing.Size(120, 56)
            Button_SSO_BACK.TabIndex = 13
            Button_SSO_BACK.Text = "B"
            Button_SSO_BACK.UseVisualStyleBackColor = False
            Button_SSO_BACK.Visible = False
            '
            'TextBox_SAML_Login_SSO
            '
            TextBox_SAML_Login_SSO.Font = New System.Drawing.Font("微軟正黑體", 16.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Pixel, CType(136, Byte))
            TextBox_SAML_Login_SSO.Location = New System.Drawing.Point(296, 112)
            TextBox_SAML_Login_SSO.Margin = New System.Windows.Forms.Padding(2)
            TextBox_SAML_Login_SSO.MaxLength = 100
            TextBox_SAML_Login_SSO.Name = "TextBox_SAML_Login_SSO"
            TextBox_SAML_Login_SSO.Size = New System.Drawing.Size(296, 29)
            TextBox_SAML_Login_SSO.TabIndex = 6
            '
            'Button_SSO_GO
            '
            Button_SSO_GO.Anchor = System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right
            Button_SSO_GO.AutoSize = True
            Button_SSO_GO.BackgroundImage = CType(resources.GetObject("Button_SSO_GO.BackgroundImage"), System.Drawing.Image)
            Button_SSO_GO.BackgroundImageLayout = System.Windows.Forms.ImageLayout.Stretch
            Button_SSO_GO.FlatAppearance.BorderSize = 0
            Button_SSO_GO.FlatStyle = System.Windows.Forms.FlatStyle.Flat
            Button_SSO_GO.Font = New System.Drawing.Font("微軟正黑體", 16.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Pixel)
            Button_SSO_GO.ForeColor = System.Drawing.Color.White
            Button_SSO_GO.Location = New System.Drawing.Point(472, 220)
            Button_SSO_GO.Margin = New System.Windows.Forms.Padding(2)
            Button_SSO_GO.Name = "Button_SSO_GO"
            Button_SSO_GO.Size = New System.Drawing.Size(120, 39)
            Button_SSO_GO.TabIndex = 10
            Button_SSO_GO.Text = "Login"
            Button_SSO_GO.UseVisualStyleBackColor = False
            Button_SSO_GO.Visible = False
            '
            'Label_SAML_Login_L1
            '
            Label_SAML_Login_L1.AutoSize = True
            Label_SAML_Login_L1.Font = New System.Drawing.Font("微軟正黑體", 16.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Pixel)
            Label_SAML_Login_L1.ForeColor = System.Drawing.Color.FromArgb(69, 119, 158)
            Label_SAML_Login_L1.Location = New System.Drawing.Point(296, 80)
            Label_SAML_Login_L1.Margin = New System.Windows.Forms.Padding(2, 0, 2, 0)
            Label_SAML_Login_L1.Name = "Label_SAML_Login_L1"
            Label_SAML_Login_L1.Size = New System.Drawing.Size(65, 21)
            Label_SAML_Login_L1.TabIndex = 9
            Label_SAML_Login_L1.Text = "SSO url"
            '
            'TabPage_CountryYears
            '
            TabPage_CountryYears.BackgroundImage = My.Resources.Resources.client_login
            TabPage_CountryYears.Controls.Add(Panel_CountryYears)
            TabPage_CountryYears.Location = New System.Drawing.Point(4, 25)
            TabPage_CountryYears.Margin = New System.Windows.Forms.Padding(2)
            TabPage_CountryYears.Name = "TabPage_CountryYears"
            TabPage_CountryYears.Size = New System.Drawing.Size(678, 491)
            TabPage_CountryYears.TabIndex = 12
            TabPage_CountryYears.Tag = "ChcekCountryYears"
            TabPage_CountryYears.Text = "CountryYears"
            TabPage_CountryYears.UseVisualStyleBackColor = True
            '
            'Panel_CountryYears
            '
            Panel_CountryYears.Anchor = System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left Or System.Windows.Forms.AnchorStyles.Right
            Panel_CountryYears.BackColor = System.Drawing.Color.Transparent
            Panel_CountryYears.BackgroundImageLayout = System.Windows.Forms.ImageLayout.Stretch
            Panel_CountryYears.Controls.Add(Button_Reg_Google)
            Panel_CountryYears.Controls.Add(Panel_Reg_Bar2)
            Panel_CountryYears.Controls.Add(Panel_Reg_Bar1)
            Panel_CountryYears.Controls.Add(Button_Reg_FB)
            Panel_CountryYears.Controls.Add(Label2)
            Panel_CountryYears.Controls.Add(DateTimePicker_CountryYears_Years)
            Panel_CountryYears.Controls.Add(ComboBox_CountryYears_Country)
            Panel_CountryYears.Controls.Add(Label_CountryYears_Des2)
            Panel_CountryYears.Controls.Add(Button_CountryYears_Back)
            Panel_CountryYears.Controls.Add(Label_CountryYears_Years)
            Panel_CountryYears.Controls.Add(Label_CountryYears_Country)
            Panel_CountryYears.Controls.Add(Label_CountryYears_Des)
            Panel_CountryYears.Controls.Add(Button_CountryYears_Next)
            Panel_CountryYears.Controls.Add(Label_CountryYears_Title)
            Panel_CountryYears.Controls.Add(Label_Reg_OR)
            Panel_CountryYears.Location = New System.Drawing.Point(0, 0)
            Panel_CountryYears.Margin = New System.Windows.Forms.Padding(2)
            Panel_CountryYears.Name = "Panel_CountryYears"
            Panel_CountryYears.Size = New System.Drawing.Size(641, 432)
            Panel_CountryYears.TabIndex = 9
            '
            'Button_Reg_Google
            '
            Button_Reg_Google.AutoSize = True
            Button_Reg_Google.BackgroundImageLayout = System.Windows.Forms.ImageLayout.Zoom
            Button_Reg_Google.FlatAppearance.BorderColor = System.Drawing.Color.FromArgb(204, 204, 204)
            Button_Reg_Google.FlatAppearance.BorderSize = 2
            Button_Reg_Google.FlatStyle = System.Windows.Forms.FlatStyle.Flat
            Button_Reg_Google.Font = New System.Drawing.Font("微軟正黑體", 16.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Pixel)
            Button_Reg_Google.ForeColor = System.Drawing.Color.White
            Button_Reg_Google.ImageKey = "google.png"
            Button_Reg_Google.ImageList = ImageList1
            Button_Reg_Google.Location = New System.Drawing.Point(299, 78)
            Button_Reg_Google.Margin = New System.Windows.Forms.Padding(2)
            Button_Reg_Google.Name = "Button_Reg_Google"
            Button_Reg_Google.Size = New System.Drawing.Size(298, 42)
            Button_Reg_Google.TabIndex = 34
            Button_Reg_Google.UseVisualStyleBackColor = False
            '
            'Panel_Reg_Bar2
            '
            Panel_Reg_Bar2.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
            Panel_Reg_Bar2.Location = New System.Drawing.Point(506, 132)
            Panel_Reg_Bar2.Margin = New System.Windows.Forms.Padding(2)
            Panel_Reg_Bar2.Name = "Panel_Reg_Bar2"
            Panel_Reg_Bar2.Size = New System.Drawing.Size(91, 2)
            Panel_Reg_Bar2.TabIndex = 38
            '
            'Panel_Reg_Bar1
            '
            Panel_Reg_Bar1.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
            Panel_Reg_Bar1.Location = New System.Drawing.Point(300, 132)
            Panel_Reg_Bar1.Margin = New System.Windows.Forms.Padding(2)
            Panel_Reg_Bar1.Name = "Panel_Reg_Bar1"
            Panel_Reg_Bar1.Size = New System.Drawing.Size(91, 2)
            Panel_Reg_Bar1.TabIndex = 36
            '
            'Button_Reg_FB
            '
            Button_Reg_FB.AutoSize = True
            Button_Reg_FB.BackgroundImageLayout = System.Windows.Forms.ImageLayout.Zoom
            Button_Reg_FB.FlatAppearance.BorderColor = System.Drawing.Color.FromArgb(204, 204, 204)
            Button_Reg_FB.FlatAppearance.BorderSize = 2
            Button_Reg_FB.FlatStyle = System.Windows.Forms.FlatStyle.Flat
            Button_Reg_FB.Font = New System.Drawing.Font("微軟正黑體", 16.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Pixel)
            Button_Reg_FB.ForeColor = System.Drawing.Color.White
            Button_Reg_FB.ImageKey = "fb.png"
            Button_Reg_FB.ImageList = ImageList1
            Button_Reg_FB.Location = New System.Drawing.Point(462, 78)
            Button_Reg_FB.Margin = New System.Windows.Forms.Padding(2)
            Button_Reg_FB.Name = "Button_Reg_FB"
            Button_Reg_FB.Size = New System.Drawing.Size(134, 42)
            Button_Reg_FB.TabIndex = 35
            Button_Reg_FB.UseVisualStyleBackColor = False
            Button_Reg_FB.Visible = False
            '
            'Label2
            '
            Label2.Font = New System.Drawing.Font("微軟正黑體", 24.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Pixel)
            Label2.ForeColor = System.Drawing.Color.FromArgb(42, 42, 42)
            Label2.Location = New System.Drawing.Point(99, 265)
            Label2.Margin = New System.Windows.Forms.Padding(2, 0, 2, 0)
            Label2.Name = "Label2"
            Label2.Size = New System.Drawing.Size(100, 40)
            Label2.TabIndex = 26
            Label2.Text = "Step"
            Label2.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
            Label2.Visible = False
            '
            'DateTimePicker_CountryYears_Years
            '
            DateTimePicker_CountryYears_Years.Font = New System.Drawing.Font("微軟正黑體", 16.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Pixel)
            DateTimePicker_CountryYears_Years.Format = System.Windows.Forms.DateTimePickerFormat.Custom
            DateTimePicker_CountryYears_Years.Location = New System.Drawing.Point(300, 292)
            DateTimePicker_CountryYears_Years.Margin = New System.Windows.Forms.Padding(2)
            DateTimePicker_CountryYears_Years.MaxDate = New System.DateTime(2022, 11, 18, 15, 26, 23, 948)
            DateTimePicker_CountryYears_Years.MinDate = New System.DateTime(1972, 11, 18, 15, 26, 23, 948)
            DateTimePicker_CountryYears_Years.Name = "DateTimePicker_CountryYears_Years"
            DateTimePicker_CountryYears_Years.Size = New System.Drawing.Size(296, 29)
            DateTimePicker_CountryYears_Years.TabIndex = 16
            DateTimePicker_CountryYears_Years.Value = New System.DateTime(2006, 11, 18, 15, 26, 23, 948)
            '
            'ComboBox_CountryYears_Country
            '
            ComboBox_CountryYears_Country.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
            ComboBox_CountryYears_Country.Font = New System.Drawing.Font("微軟正黑體", 16.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Pixel)
            ComboBox_CountryYears_Country.FormattingEnabled = True
            ComboBox_CountryYears_Country.Location = New System.Drawing.Point(300, 232)
            ComboBox_CountryYears_Country.Margin = New System.Windows.Forms.Padding(2)
            ComboBox_CountryYears_Country.Name = "ComboBox_CountryYears_Country"
            ComboBox_CountryYears_Country.Size = New System.Drawing.Size(296, 28)
            ComboBox_CountryYears_Country.TabIndex = 15
            '
            'Label_CountryYears_Des2
            '
            Label_CountryYears_Des2.Font = New System.Drawing.Font("微軟正黑體", 13.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Pixel)
            Label_CountryYears_Des2.ForeColor = System.Drawing.Color.FromArgb(95, 95, 95)
            Label_CountryYears_Des2.Location = New System.Drawing.Point(300, 329)
            Label_CountryYears_Des2.Margin = New System.Windows.Forms.Padding(2, 0, 2, 0)
            Label_CountryYears_Des2.Name = "Label_CountryYears_Des2"
            Label_CountryYears_Des2.Size = New System.Drawing.Size(298, 100)
            Label_CountryYears_Des2.TabIndex = 13
            '
            'Button_CountryYears_Back
            '
            Button_CountryYears_Back.BackgroundImage = CType(resources.GetObject("Button_CountryYears_Back.BackgroundImage"), System.Drawing.Image)
            Button_CountryYears_Back.BackgroundImageLayout = System.Windows.Forms.ImageLayout.Stretch
            Button_CountryYears_Back.FlatAppearance.BorderSize = 0
            Button_CountryYears_Back.FlatStyle = System.Windows.Forms.FlatStyle.Flat
            Button_CountryYears_Back.Font = New System.Drawing.Font("微軟正黑體", 16.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Pixel)
            Button_CountryYears_Back.ForeColor = System.Drawing.Color.White
            Button_CountryYears_Back.Location = New System.Drawing.Point(340, 384)
            Button_CountryYears_Back.Margin = New System.Windows.Forms.Padding(2)
            Button_CountryYears_Back.Name = "Button_CountryYears_Back"
            Button_CountryYears_Back.Size = New System.Drawing.Size(121, 39)
            Button_CountryYears_Back.TabIndex = 11
            Button_CountryYears_Back.Text = "Back"
            Button_CountryYears_Back.UseVisualStyleBackColor = True
            '
            'Label_CountryYears_Years
            '
            Label_CountryYears_Years.AutoSize = True
            Label_CountryYears_Years.Font = New System.Drawing.Font("微軟正黑體", 16.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Pixel)
            Label_CountryYears_Years.ForeColor = System.Drawing.Color.FromArgb(69, 119, 158)
            Label_CountryYears_Years.Location = New System.Drawing.Point(296, 264)
            Label_CountryYears_Years.Margin = New System.Windows.Forms.Padding(2, 0, 2, 0)
            Label_CountryYears_Years.Name = "Label_CountryYears_Years"
            Label_CountryYears_Years.Size = New System.Drawing.Size(33, 21)
            Label_CountryYears_Years.TabIndex = 10
            Label_CountryYears_Years.Text = "_生"
            '
            'Label_CountryYears_Country
            '
            Label_CountryYears_Country.AutoSize = True
            Label_CountryYears_Country.Font = New System.Drawing.Font("微軟正黑體", 16.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Pixel)
            Label_CountryYears_Country.ForeColor = System.Drawing.Color.FromArgb(69, 119, 158)
            Label_CountryYears_Country.Location = New System.Drawing.Point(296, 206)
            Label_CountryYears_Country.Margin = New System.Windows.Forms.Padding(2, 0, 2, 0)
            Label_CountryYears_Country.Name = "Label_CountryYears_Country"
            Label_CountryYears_Country.Size = New System.Drawing.Size(33, 21)
            Label_CountryYears_Country.TabIndex = 9
            Label_CountryYears_Country.Text = "_國"
            '
            'Label_CountryYears_Des
            '
            Label_CountryYears_Des.Font = New System.Drawing.Font("微軟正黑體", 16.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Pixel)
            Label_CountryYears_Des.ForeColor = System.Drawing.Color.FromArgb(42, 42, 42)
            Label_CountryYears_Des.Location = New System.Drawing.Point(296, 154)
            Label_CountryYears_Des.Margin = New System.Windows.Forms.Padding(2, 0, 2, 0)
            Label_CountryYears_Des.Name = "Label_CountryYears_Des"
            Label_CountryYears_Des.Size = New System.Drawing.Size(306, 42)
            Label_CountryYears_Des.TabIndex = 8
            Label_CountryYears_Des.Text = "_說明"
            '
            'Button_CountryYears_Next
            '
            Button_CountryYears_Next.Anchor = System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right
            Button_CountryYears_Next.AutoSize = True
            Button_CountryYears_Next.BackgroundImage = CType(resources.GetObject("Button_CountryYears_Next.BackgroundImage"), System.Drawing.Image)
            Button_CountryYears_Next.BackgroundImageLayout = System.Windows.Forms.ImageLayout.Stretch
            Button_CountryYears_Next.FlatAppearance.BorderSize = 0
            Button_CountryYears_Next.FlatStyle = System.Windows.Forms.FlatStyle.Flat
            Button_CountryYears_Next.Font = New System.Drawing.Font("微軟正黑體", 16.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Pixel)
            Button_CountryYears_Next.ForeColor = System.Drawing.Color.White
            Button_CountryYears_Next.Location = New System.Drawing.Point(471, 382)
            Button_CountryYears_Next.Margin = New System.Windows.Forms.Padding(2)
            Button_CountryYears_Next.Name = "Button_CountryYears_Next"
            Button_CountryYears_Next.Size = New System.Drawing.Size(131, 39)
            Button_CountryYears_Next.TabIndex = 5
            Button_CountryYears_Next.Text = "Submit"
            Button_CountryYears_Next.UseVisualStyleBackColor = True
            '
            'Label_CountryYears_Title
            '
            Label_CountryYears_Title.Font = New System.Drawing.Font("微軟正黑體", 21.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Pixel)
            Label_CountryYears_Title.ForeColor = System.Drawing.Color.FromArgb(35, 80, 173)
            Label_CountryYears_Title.Location = New System.Drawing.Point(20, 25)
            Label_CountryYears_Title.Margin = New System.Windows.Forms.Padding(2, 0, 2, 0)
            Label_CountryYears_Title.Name = "Label_CountryYears_Title"
            Label_CountryYears_Title.Size = New System.Drawing.Size(594, 51)
            Label_CountryYears_Title.TabIndex = 0
            Label_CountryYears_Title.Text = "Welcome to BRIVERIA WebStorage"
            '
            'Label_Reg_OR
            '
            Label_Reg_OR.Anchor = System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left Or System.Windows.Forms.AnchorStyles.Right
            Label_Reg_OR.Location = New System.Drawing.Point(299, 126)
            Label_Reg_OR.Margin = New System.Windows.Forms.Padding(2, 0, 2, 0)
            Label_Reg_OR.Name = "Label_Reg_OR"
            Label_Reg_OR.Size = New System.Drawing.Size(298, 18)
            Label_Reg_OR.TabIndex = 37
            Label_Reg_OR.Text = "OR"
            Label_Reg_OR.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
            '
            'TabPage_EDM
            '
            TabPage_EDM.Controls.Add(Panel2)
            TabPage_EDM.Location = New System.Drawing.Point(4, 25)
            TabPage_EDM.Margin = New System.Windows.Forms.Padding(2)
            TabPage_EDM.Name = "TabPage_EDM"
            TabPage_EDM.Size = New System.Drawing.Size(678, 491)
            TabPage_EDM.TabIndex = 13
            TabPage_EDM.Tag = "EDM"
            TabPage_EDM.Text = "EDM"
            TabPage_EDM.UseVisualStyleBackColor = True
            '
            'Panel2
            '
            Panel2.Anchor = System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left Or System.Windows.Forms.AnchorStyles.Right
            Panel2.BackColor = System.Drawing.Color.Transparent
            Panel2.BackgroundImageLayout = System.Windows.Forms.ImageLayout.Stretch
            Panel2.Controls.Add(Label_EDM_Briveria)
            Panel2.Controls.Add(Label_EDM_Asuscloud)
            Panel2.Controls.Add(CheckBox_EDM_Briveria)
            Panel2.Controls.Add(CheckBox_EDM_Asuscloud)
            Panel2.Controls.Add(Label_EDM_DES1)
            Panel2.Controls.Add(UTextBox_EDM_Email)
            Panel2.Controls.Add(Label1)
            Panel2.Controls.Add(Button_EDM_BACK)
            Panel2.Controls.Add(Label_EDM_Email)
            Panel2.Controls.Add(Label_EDM_Des)
            Panel2.Controls.Add(Button_EDM_NEXT)
            Panel2.Controls.Add(Label_EDM_Title)
            Panel2.Location = New System.Drawing.Point(0, -2)
            Panel2.Margin = New System.Windows.Forms.Padding(2)
            Panel2.Name = "Panel2"
            Panel2.Size = New System.Drawing.Size(641, 432)
            Panel2.TabIndex = 10
            '
            'Label_EDM_Briveria
            '
            Label_EDM_Briveria.Font = New System.Drawing.Font("微軟正黑體", 13.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Pixel)
            Label_EDM_Briveria.ForeColor = System.Drawing.Color.FromArgb(95, 95, 95)
            Label_EDM_Briveria.Location = New System.Drawing.Point(318, 299)
            Label_EDM_Briveria.Margin = New System.Windows.Forms.Padding(2, 0, 2, 0)
            Label_EDM_Briveria.Name = "Label_EDM_Briveria"
            Label_EDM_Briveria.Size = New System.Drawing.Size(280, 49)
            Label_EDM_Briveria.TabIndex = 34
            Label_EDM_Briveria.Text = "Label8"
            '
            'Label_EDM_Asuscloud
            '
            Label_EDM_Asuscloud.Font = New System.Drawing.Font("微軟正黑體", 13.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Pixel)
            Label_EDM_Asuscloud.ForeColor = System.Drawing.Color.FromArgb(95, 95, 95)
            Label_EDM_Asuscloud.Location = New System.Drawing.Point(318, 248)
            Label_EDM_Asuscloud.Margin = New System.Windows.Forms.Padding(2, 0, 2, 0)
            Label_EDM_Asuscloud.Name = "Label_EDM_Asuscloud"
            Label_EDM_Asuscloud.Size = New System.Drawing.Size(280, 49)
            Label_EDM_Asuscloud.TabIndex = 33
            Label_EDM_Asuscloud.Text = "Label3"
            '
            'CheckBox_EDM_Briveria
            '
            CheckBox_EDM_Briveria.AutoSize = True
            CheckBox_EDM_Briveria.ForeColor = System.Drawing.Color.FromArgb(92, 124, 140)
            CheckBox_EDM_Briveria.Location = New System.Drawing.Point(301, 301)
            CheckBox_EDM_Briveria.Margin = New System.Windows.Forms.Padding(2)
            CheckBox_EDM_Briveria.Name = "CheckBox_EDM_Briveria"
            CheckBox_EDM_Briveria.Size = New System.Drawing.Size(18, 17)
            CheckBox_EDM_Briveria.TabIndex = 31
            CheckBox_EDM_Briveria.UseVisualStyleBackColor = True
            '
            'CheckBox_EDM_Asuscloud
            '
            CheckBox_EDM_Asuscloud.AutoSize = True
            CheckBox_EDM_Asuscloud.ForeColor = System.Drawing.Color.FromArgb(92, 124, 140)
            CheckBox_EDM_Asuscloud.Location = New System.Drawing.Point(301, 249)
            CheckBox_EDM_Asuscloud.Margin = New System.Windows.Forms.Padding(2)
            CheckBox_EDM_Asuscloud.Name = "CheckBox_EDM_Asuscloud"
            CheckBox_EDM_Asuscloud.Size = New System.Drawing.Size(18, 17)
            CheckBox_EDM_Asuscloud.TabIndex = 29
            CheckBox_EDM_Asuscloud.UseVisualStyleBackColor = True
            '
            'Label_EDM_DES1
            '
            Label_EDM_DES1.Font = New System.Drawing.Font("微軟正黑體", 16.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Pixel)
            Label_EDM_DES1.ForeColor = System.Drawing.Color.FromArgb(255, 33, 85)
            Label_EDM_DES1.Location = New System.Drawing.Point(296, 138)
            Label_EDM_DES1.Margin = New System.Windows.Forms.Padding(2, 0, 2, 0)
            Label_EDM_DES1.Name = "Label_EDM_DES1"
            Label_EDM_DES1.Size = New System.Drawing.Size(300, 40)
            Label_EDM_DES1.TabIndex = 28
            Label_EDM_DES1.Text = "_國"
            Label_EDM_DES1.Visible = False
            '
            'UTextBox_EDM_Email
            '
            UTextBox_EDM_Email.Enabled = False
            UTextBox_EDM_Email.Font = New System.Drawing.Font("微軟正黑體", 16.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Pixel)
            UTextBox_EDM_Email.Location = New System.Drawing.Point(299, 202)
            UTextBox_EDM_Email.Margin = New System.Windows.Forms.Padding(2)
            UTextBox_EDM_Email.Name = "UTextBox_EDM_Email"
            UTextBox_EDM_Email.Size = New System.Drawing.Size(298, 29)
            UTextBox_EDM_Email.TabIndex = 27
            UTextBox_EDM_Email.TipColor = System.Drawing.Color.FromArgb(183, 183, 183)
            UTextBox_EDM_Email.TipFont = New System.Drawing.Font("微軟正黑體", 16.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Pixel)
            UTextBox_EDM_Email.TipText = ""
            '
            'Label1
            '
            Label1.Font = New System.Drawing.Font("微軟正黑體", 24.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Pixel)
            Label1.ForeColor = System.Drawing.Color.FromArgb(42, 42, 42)
            Label1.Location = New System.Drawing.Point(99, 265)
            Label1.Margin = New System.Windows.Forms.Padding(2, 0, 2, 0)
            Label1.Name = "Label1"
            Label1.Size = New System.Drawing.Size(100, 40)
            Label1.TabIndex = 26
            Label1.Text = "Step"
            Label1.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
            Label1.Visible = False
            '
            'Button_EDM_BACK
            '
            Button_EDM_BACK.BackgroundImage = CType(resources.GetObject("Button_EDM_BACK.BackgroundImage"), System.Drawing.Image)
            Button_EDM_BACK.BackgroundImageLayout = System.Windows.Forms.ImageLayout.Stretch
            Button_EDM_BACK.FlatAppearance.BorderSize = 0
            Button_EDM_BACK.FlatStyle = System.Windows.Forms.FlatStyle.Flat
            Button_EDM_BACK.Font = New System.Drawing.Font("微軟正黑體", 16.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Pixel)
            Button_EDM_BACK.ForeColor = System.Drawing.Color.White
            Button_EDM_BACK.Location = New System.Drawing.Point(340, 384)
            Button_EDM_BACK.Margin = New System.Windows.Forms.Padding(2)
            Button_EDM_BACK.Name = "Button_EDM_BACK"
            Button_EDM_BACK.Size = New System.Drawing.Size(121, 39)
            Button_EDM_BACK.TabIndex = 11
            Button_EDM_BACK.Text = "Back"
            Button_EDM_BACK.UseVisualStyleBackColor = True
            '
            'Label_EDM_Email
            '
            Label_EDM_Email.AutoSize = True
            Label_EDM_Email.Font = New System.Drawing.Font("微軟正黑體", 16.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Pixel)
            Label_EDM_Email.ForeColor = System.Drawing.Color.FromArgb(69, 119, 158)
            Label_EDM_Email.Location = New System.Drawing.Point(296, 178)
            Label_EDM_Email.Margin = New System.Windows.Forms.Padding(2, 0, 2, 0)
            Label_EDM_Email.Name = "Label_EDM_Email"
            Label_EDM_Email.Size = New System.Drawing.Size(33, 21)
            Label_EDM_Email.TabIndex = 9
            Label_EDM_Email.Text = "_國"
            '
            'Label_EDM_Des
            '
            Label_EDM_Des.Font = New System.Drawing.Font("微軟正黑體", 16.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Pixel)
            Label_EDM_Des.ForeColor = System.Drawing.Color.FromArgb(42, 42, 42)
            Label_EDM_Des.Location = New System.Drawing.Point(296, 86)
            Label_EDM_Des.Margin = New System.Windows.Forms.Padding(2, 0, 2, 0)
            Label_EDM_Des.Name = "Label_EDM_Des"
            Label_EDM_Des.Size = New System.Drawing.Size(306, 52)
            Label_EDM_Des.TabIndex = 8
            Label_EDM_Des.Text = "_說明"
            '
            'Button_EDM_NEXT
            '
            Button_EDM_NEXT.Anchor = System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right
            Button_EDM_NEXT.AutoSize = True
            Button_EDM_NEXT.BackgroundImage = CType(resources.GetObject("Button_EDM_NEXT.BackgroundImage"), System.Drawing.Image)
            Button_EDM_NEXT.BackgroundImageLayout = System.Windows.Forms.ImageLayout.Stretch
            Button_EDM_NEXT.FlatAppearance.BorderSize = 0
            Button_EDM_NEXT.FlatStyle = System.Windows.Forms.FlatStyle.Flat
            Button_EDM_NEXT.Font = New System.Drawing.Font("微軟正黑體", 16.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Pixel)
            Button_EDM_NEXT.ForeColor = System.Drawing.Color.White
            Button_EDM_NEXT.Location = New System.Drawing.Point(471, 382)
            Button_EDM_NEXT.Margin = New System.Windows.Forms.Padding(2)
            Button_EDM_NEXT.Name = "Button_EDM_NEXT"
            Button_EDM_NEXT.Size = New System.Drawing.Size(131, 39)
            Button_EDM_NEXT.TabIndex = 5
            Button_EDM_NEXT.Text = "Submit"
            Button_EDM_NEXT.UseVisualStyleBackColor = True
            '
            'Label_EDM_Title
            '
            Label_EDM_Title.Font = New System.Drawing.Font("微軟正黑體", 21.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Pixel)
            Label_EDM_Title.ForeColor = System.Drawing.Color.FromArgb(35, 80, 173)
            Label_EDM_Title.Location = New System.Drawing.Point(20, 26)
            Label_EDM_Title.Margin = New System.Windows.Forms.Padding(2, 0, 2, 0)
            Label_EDM_Title.Name = "Label_EDM_Title"
            Label_EDM_Title.Size = New System.Drawing.Size(594, 51)
            Label_EDM_Title.TabIndex = 0
            Label_EDM_Title.Text = "Welcome to BRIVERIA WebStorage"
            '
            'TabPage_ConsentTerms
            '
            TabPage_ConsentTerms.Controls.Add(Panel3)
            TabPage_ConsentTerms.Location = New System.Drawing.Point(4, 25)
            TabPage_ConsentTerms.Margin = New System.Windows.Forms.Padding(2)
            TabPage_ConsentTerms.Name = "TabPage_ConsentTerms"
            TabPage_ConsentTerms.Size = New System.Drawing.Size(678, 491)
            TabPage_ConsentTerms.TabIndex = 14
            TabPage_ConsentTerms.Tag = "ConsentTerms"
            TabPage_ConsentTerms.Text = "ConsentTerms"
            TabPage_ConsentTerms.UseVisualStyleBackColor = True
            '
            'Panel3
            '
            Panel3.Anchor = System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left Or System.Windows.Forms.AnchorStyles.Right
            Panel3.BackColor = System.Drawing.Color.Transparent
            Panel3.BackgroundImageLayout = System.Windows.Forms.ImageLayout.Stretch
            Panel3.Controls.Add(Button_ConsentTerms_BACK)
            Panel3.Controls.Add(Label_ConsentTerms_Des)
            Panel3.Controls.Add(Button_ConsentTerms_NEXT)
            Panel3.Controls.Add(Label_ConsentTerms_Title)
            Panel3.Location = New System.Drawing.Point(0, -2)
            Panel3.Margin = New System.Windows.Forms.Padding(2)
            Panel3.Name = "Panel3"
            Panel3.Size = New System.Drawing.Size(641, 432)
            Panel3.TabIndex = 11
            '
            'Button_ConsentTerms_BACK
            '
            Button_ConsentTerms_BACK.BackgroundImage = CType(resources.GetObject("Button_ConsentTerms_BACK.BackgroundImage"), System.Drawing.Image)
            Button_ConsentTerms_BACK.BackgroundImageLayout = System.Windows.Forms.ImageLayout.Stretch
            Button_ConsentTerms_BACK.FlatAppearance.BorderSize = 0
            Button_ConsentTerms_BACK.FlatStyle = System.Windows.Forms.FlatStyle.Flat
            Button_ConsentTerms_BACK.Font = New System.Drawing.Font("微軟正黑體", 16.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Pixel)
            Button_ConsentTerms_BACK.ForeColor = System.Drawing.Color.White
            Button_ConsentTerms_BACK.Location = New System.Drawing.Point(340, 384)
            Button_ConsentTerms_BACK.Margin = New System.Windows.Forms.Padding(2)
            Button_ConsentTerms_BACK.Name = "Button_ConsentTerms_BACK"
            Button_ConsentTerms_BACK.Size = New System.Drawing.Size(121, 39)
            Button_ConsentTerms_BACK.TabIndex = 11
            Button_ConsentTerms_BACK.Text = "Back"
            Button_ConsentTerms_BACK.UseVisualStyleBackColor = True
            Button_ConsentTerms_BACK.Visible = False
            '
            'Label_ConsentTerms_Des
            '
            Label_ConsentTerms_Des.Font = New System.Drawing.Font("微軟正黑體", 16.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Pixel)
            Label_ConsentTerms_Des.ForeColor = System.Drawing.Color.FromArgb(42, 42, 42)
            Label_ConsentTerms_Des.Location = New System.Drawing.Point(296, 86)
            Label_ConsentTerms_Des.Margin = New System.Windows.Forms.Padding(2, 0, 2, 0)
            Label_ConsentTerms_Des.Name = "Label_ConsentTerms_Des"
            Label_ConsentTerms_Des.Size = New System.Drawing.Size(306, 142)
            Label_ConsentTerms_Des.TabIndex = 8
            Label_ConsentTerms_Des.Text = "_說明"
            '
            'Button_ConsentTerms_NEXT
            '
            Button_ConsentTerms_NEXT.Anchor = System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right
            Button_ConsentTerms_NEXT.AutoSize = True
            Button_ConsentTerms_NEXT.BackgroundImage = CType(resources.GetObject("Button_ConsentTerms_NEXT.BackgroundImage"), System.Drawing.Image)
            Button_ConsentTerms_NEXT.BackgroundImageLayout = System.Windows.Forms.ImageLayout.Stretch
            Button_ConsentTerms_NEXT.FlatAppearance.BorderSize = 0
            Button_ConsentTerms_NEXT.FlatStyle = System.Windows.Forms.FlatStyle.Flat
            Button_ConsentTerms_NEXT.Font = New System.Drawing.Font("微軟正黑體", 16.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Pixel)
            Button_ConsentTerms_NEXT.ForeColor = System.Drawing.Color.White
            Button_ConsentTerms_NEXT.Location = New System.Drawing.Point(471, 382)
            Button_ConsentTerms_NEXT.Margin = New System.Windows.Forms.Padding(2)
            Button_ConsentTerms_NEXT.Name = "Button_ConsentTerms_NEXT"
            Button_ConsentTerms_NEXT.Size = New System.Drawing.Size(131, 39)
            Button_ConsentTerms_NEXT.TabIndex = 5
            Button_ConsentTerms_NEXT.Text = "Submit"
            Button_ConsentTerms_NEXT.UseVisualStyleBackColor = True
            Button_ConsentTerms_NEXT.Visible = False
            '
            'Label_ConsentTerms_Title
            '
            Label_ConsentTerms_Title.Font = New System.Drawing.Font("微軟正黑體", 21.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Pixel)
            Label_ConsentTerms_Title.ForeColor = System.Drawing.Color.FromArgb(35, 80, 173)
            Label_ConsentTerms_Title.Location = New System.Drawing.Point(20, 26)
            Label_ConsentTerms_Title.Margin = New System.Windows.Forms.Padding(2, 0, 2, 0)
            Label_ConsentTerms_Title.Name = "Label_ConsentTerms_Title"
            Label_ConsentTerms_Title.Size = New System.Drawing.Size(594, 51)
            Label_ConsentTerms_Title.TabIndex = 0
            Label_ConsentTerms_Title.Text = "Welcome to BRIVERIA WebStorage"
            '
            'TabPage_ForgotPwd
            '
            TabPage_ForgotPwd.BackgroundImage = My.Resources.Resources.client_login
            TabPage_ForgotPwd.BackgroundImageLayout = System.Windows.Forms.ImageLayout.Stretch
            TabPage_ForgotPwd.Controls.Add(Panel_FgetPWD)
            TabPage_ForgotPwd.Location = New System.Drawing.Point(4, 25)
            TabPage_ForgotPwd.Margin = New System.Windows.Forms.Padding(2)
            TabPage_ForgotPwd.Name = "TabPage_ForgotPwd"
            TabPage_ForgotPwd.Size = New System.Drawing.Size(678, 491)
            TabPage_ForgotPwd.TabIndex = 15
            TabPage_ForgotPwd.Tag = "ForgotPassword"
            TabPage_ForgotPwd.Text = "FgetPWD"
            TabPage_ForgotPwd.UseVisualStyleBackColor = True
            '
            'Panel_FgetPWD
            '
            Panel_FgetPWD.Anchor = System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left Or System.Windows.Forms.AnchorStyles.Right
            Panel_FgetPWD.BackColor = System.Drawing.Color.Transparent
            Panel_FgetPWD.BackgroundImageLayout = System.Windows.Forms.ImageLayout.Stretch
            Panel_FgetPWD.Controls.Add(Button_ForgotPassword_BACK)
            Panel_FgetPWD.Controls.Add(Label_FPwd_Des)
            Panel_FgetPWD.Controls.Add(Button_ForgotPassword_GO)
            Panel_FgetPWD.Controls.Add(Label_FPwd_Title)
            Panel_FgetPWD.Controls.Add(TextBox_FPwd_SGUrl)
            Panel_FgetPWD.Controls.Add(Label_FPwd_SGUrl)
            Panel_FgetPWD.Location = New System.Drawing.Point(0, 0)
            Panel_FgetPWD.Margin = New System.Windows.Forms.Padding(2)
            Panel_FgetPWD.Name = "Panel_FgetPWD"
            Panel_FgetPWD.Size = New System.Drawing.Size(641, 432)
            Panel_FgetPWD.TabIndex = 20
            '
            'Button_ForgotPassword_BACK
            '
            Button_ForgotPassword_BACK.Anchor = System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right
            Button_ForgotPassword_BACK.AutoSize = True
            Button_ForgotPassword_BACK.BackgroundImage = CType(resources.GetObject("Button_ForgotPassword_BACK.BackgroundImage"), System.Drawing.Image)
            Button_ForgotPassword_BACK.BackgroundImageLayout = System.Windows.Forms.ImageLayout.Stretch
            Button_ForgotPassword_BACK.FlatAppearance.BorderSize = 0
            Button_ForgotPassword_BACK.FlatStyle = System.Windows.Forms.FlatStyle.Flat
            Button_ForgotPassword_BACK.Font = New System.Drawing.Font("微軟正黑體", 16.0!, System.Drawing.FontStyle.Bold)
            Button_ForgotPassword_BACK.ForeColor = System.Drawing.Color.White
            Button_ForgotPassword_BACK.Location = New System.Drawing.Point(364, 355)
            Button_ForgotPassword_BACK.Margin = New System.Windows.Forms.Padding(2)
            Button_ForgotPassword_BACK.Name = "Button_ForgotPassword_BACK"
            Button_ForgotPassword_BACK.Size = New System.Drawing.Size(120, 56)
            Button_ForgotPassword_BACK.TabIndex = 18
            Button_ForgotPassword_BACK.Text = "B"
            Button_ForgotPassword_BACK.UseVisualStyleBackColor = False
            Button_ForgotPassword_BACK.Visible = False
            '
            'Label_FPwd_Des
            '
            Label_FPwd_Des.Font = New System.Drawing.Font("微軟正黑體", 16.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Pixel)
            Label_FPwd_Des.ForeColor = System.Drawing.Color.FromArgb(69, 119, 158)
            Label_FPwd_Des.Location = New System.Drawing.Point(296, 145)
            Label_FPwd_Des.Margin = New System.Windows.Forms.Padding(2, 0, 2, 0)
            Label_FPwd_Des.Name = "Label_FPwd_Des"
            Label_FPwd_Des.Size = New System.Drawing.Size(294, 90)
            Label_FPwd_Des.TabIndex = 19
            Label_FPwd_Des.Text = "為協助您找回密碼...."
            '
            'Button_ForgotPassword_GO
            '
            Button_ForgotPassword_GO.Anchor = System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right
            Button_ForgotPassword_GO.AutoSize = True
            Button_ForgotPassword_GO.BackgroundImage = CType(resources.GetObject("Button_ForgotPassword_GO.BackgroundImage"), System.Drawing.Image)
            Button_ForgotPassword_GO.BackgroundImageLayout = System.Windows.Forms.ImageLayout.Stretch
            Button_ForgotPassword_GO.FlatAppearance.BorderSize = 0
            Button_ForgotPassword_GO.FlatStyle = System.Windows.Forms.FlatStyle.Flat
            Button_ForgotPassword_GO.Font = New System.Drawing.Font("微軟正黑體", 16.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Pixel)
            Button_ForgotPassword_GO.ForeColor = System.Drawing.Color.White
            Button_ForgotPassword_GO.Location = New System.Drawing.Point(504, 366)
            Button_ForgotPassword_GO.Margin = New System.Windows.Forms.Padding(2)
            Button_ForgotPassword_GO.Name = "Button_ForgotPassword_GO"
            Button_ForgotPassword_GO.Size = New System.Drawing.Size(120, 39)
            Button_ForgotPassword_GO.TabIndex = 17
            Button_ForgotPassword_GO.Text = "Login"
            Button_ForgotPassword_GO.UseVisualStyleBackColor = False
            Button_ForgotPassword_GO.Visible = False
            '
            'Label_FPwd_Title
            '
            Label_FPwd_Title.Font = New System.Drawing.Font("微軟正黑體", 21.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Pixel)
            Label_FPwd_Title.ForeColor = System.Drawing.Color.FromArgb(35, 80, 173)
            Label_FPwd_Title.Location = New System.Drawing.Point(20, 25)
            Label_FPwd_Title.Margin = New System.Windows.Forms.Padding(2, 0, 2, 0)
            Label_FPwd_Title.Name = "Label_FPwd_Title"
            Label_FPwd_Title.Size = New System.Drawing.Size(612, 52)
            Label_FPwd_Title.TabIndex = 14
            Label_FPwd_Title.Text = "Welcome to BRIVERIA WebStorage"
            '
            'TextBox_FPwd_SGUrl
            '
            TextBox_FPwd_SGUrl.Font = New System.Drawing.Font("微軟正黑體", 16.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Pixel, CType(136, Byte))
            TextBox_FPwd_SGUrl.Location = New System.Drawing.Point(295, 114)
            TextBox_FPwd_SGUrl.Margin = New System.Windows.Forms.Padding(2)
            TextBox_FPwd_SGUrl.MaxLength = 100
            TextBox_FPwd_SGUrl.Name = "TextBox_FPwd_SGUrl"
            TextBox_FPwd_SGUrl.Size = New System.Drawing.Size(296, 29)
            TextBox_FPwd_SGUrl.TabIndex = 15
            '
            'Label_FPwd_SGUrl
            '
            Label_FPwd_SGUrl.AutoSize = True
            Label_FPwd_SGUrl.Font = New System.Drawing.Font("微軟正黑體", 16.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Pixel)
            Label_FPwd_SGUrl.ForeColor = System.Drawing.Color.FromArgb(69, 119, 158)
            Label_FPwd_SGUrl.Location = New System.Drawing.Point(296, 86)
            Label_FPwd_SGUrl.Margin = New System.Windows.Forms.Padding(2, 0, 2, 0)
            Label_FPwd_SGUrl.Name = "Label_FPwd_SGUrl"
            Label_FPwd_SGUrl.Size = New System.Drawing.Size(90, 21)
            Label_FPwd_SGUrl.TabIndex = 16
            Label_FPwd_SGUrl.Text = "服務網址...."
            '
            'TabPage_OpenId_Reg
            '
            TabPage_OpenId_Reg.BackgroundImage = My.Resources.Resources.client_login
            TabPage_OpenId_Reg.BackgroundImageLayout = System.Windows.Forms.ImageLayout.Stretch
            TabPage_OpenId_Reg.Controls.Add(Panel4)
            TabPage_OpenId_Reg.Location = New System.Drawing.Point(4, 25)
            TabPage_OpenId_Reg.Margin = New System.Windows.Forms.Padding(2)
            TabPage_OpenId_Reg.Name = "TabPage_OpenId_Reg"
            TabPage_OpenId_Reg.Size = New System.Drawing.Size(678, 491)
            TabPage_OpenId_Reg.TabIndex = 17
            TabPage_OpenId_Reg.Tag = "OpenIdReg"
            TabPage_OpenId_Reg.Text = "OpenIDReg"
            TabPage_OpenId_Reg.UseVisualStyleBackColor = True
            '
            'Panel4
            '
            Panel4.Anchor = System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left Or System.Windows.Forms.AnchorStyles.Right
            Panel4.BackColor = System.Drawing.Color.Transparent
            Panel4.BackgroundImageLayout = System.Windows.Forms.ImageLayout.Stretch
            Panel4.Controls.Add(Button_OpenIdReg_Back)
            Panel4.Controls.Add(Button_OpenIdReg_Next)
            Panel4.Controls.Add(Label_OpenIdReg_title)
            Panel4.Controls.Add(Label_OpenIdReg_Userid)
            Panel4.Controls.Add(Label_OpenIdReg_UID)
            Panel4.Controls.Add(PictureBox_OpenIDREG_Tip_Email)
            Panel4.Controls.Add(DateTimePicker_OpenIdReg_Years)
            Panel4.Controls.Add(LinkLabel_OpenIdReg_EULA)
            Panel4.Controls.Add(ComboBox1_OpenIdReg_Country)
            Panel4.Controls.Add(CheckBox_OpenIdReg_EULA)
            Panel4.Controls.Add(Label_OpenIdReg_Years)
            Panel4.Controls.Add(Label_OpenIdReg_Email)
            Panel4.Controls.Add(Label_OpenIdReg_Country)
            Panel4.Controls.Add(UTextBox_OpenIdReg_Userid)
            Panel4.Controls.Add(PictureBox_OpenIdReg_EMAILERR)
            Panel4.Location = New System.Drawing.Point(0, 0)
            Panel4.Margin = New System.Windows.Forms.Padding(2)
            Panel4.Name = "Panel4"
            Panel4.Size = New System.Drawing.Size(641, 432)
            Panel4.TabIndex = 30
            '
            'Button_OpenIdReg_Back
            '
            Button_OpenIdReg_Back.Anchor = System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right
            Button_OpenIdReg_Back.AutoSize = True
            Button_OpenIdReg_Back.BackgroundImage = CType(resources.GetObject("Button_OpenIdReg_Back.BackgroundImage"), System.Drawing.Image)
            Button_OpenIdReg_Back.BackgroundImageLayout = System.Windows.Forms.ImageLayout.Stretch
            Button_OpenIdReg_Back.FlatAppearance.BorderSize = 0
            Button_OpenIdReg_Back.FlatStyle = System.Windows.Forms.FlatStyle.Flat
            Button_OpenIdReg_Back.Font = New System.Drawing.Font("微軟正黑體", 16.0!, System.Drawing.FontStyle.Bold)
            Button_OpenIdReg_Back.ForeColor = System.Drawing.Color.White
            Button_OpenIdReg_Back.Location = New System.Drawing.Point(371, 361)
            Button_OpenIdReg_Back.Margin = New System.Windows.Forms.Padding(2)
            Button_OpenIdReg_Back.Name = "Button_OpenIdReg_Back"
            Button_OpenIdReg_Back.Size = New System.Drawing.Size(120, 56)
            Button_OpenIdReg_Back.TabIndex = 31
            Button_OpenIdReg_Back.Text = "B"
            Button_OpenIdReg_Back.UseVisualStyleBackColor = False
            Button_OpenIdReg_Back.Visible = False
            '
            'Button_OpenIdReg_Next
            '
            Button_OpenIdReg_Next.Anchor = System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right
            Button_OpenIdReg_Next.AutoSize = True
            Button_OpenIdReg_Next.BackgroundImage = CType(resources.GetObject("Button_OpenIdReg_Next.BackgroundImage"), System.Drawing.Image)
            Button_OpenIdReg_Next.BackgroundImageLayout = System.Windows.Forms.ImageLayout.Stretch
            Button_OpenIdReg_Next.FlatAppearance.BorderSize = 0
            Button_OpenIdReg_Next.FlatStyle = System.Windows.Forms.FlatStyle.Flat
            Button_OpenIdReg_Next.Font = New System.Drawing.Font("微軟正黑體", 16.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Pixel)
            Button_OpenIdReg_Next.ForeColor = System.Drawing.Color.White
            Button_OpenIdReg_Next.Location = New System.Drawing.Point(511, 372)
            Button_OpenIdReg_Next.Margin = New System.Windows.Forms.Padding(2)
            Button_OpenIdReg_Next.Name = "Button_OpenIdReg_Next"
            Button_OpenIdReg_Next.Size = New System.Drawing.Size(120, 39)
            Button_OpenIdReg_Next.TabIndex = 30
            Button_OpenIdReg_Next.Text = "Login"
            Button_OpenIdReg_Next.UseVisualStyleBackColor = False
            Button_OpenIdReg_Next.Visible = False
            '
            'Label_OpenIdReg_title
            '
            Label_OpenIdReg_title.Font = New System.Drawing.Font("微軟正黑體", 21.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Pixel)
            Label_OpenIdReg_title.ForeColor = System.Drawing.Color.FromArgb(35, 80, 173)
            Label_OpenIdReg_title.Location = New System.Drawing.Point(21, 22)
            Label_OpenIdReg_title.Margin = New System.Windows.Forms.Padding(2, 0, 2, 0)
            Label_OpenIdReg_title.Name = "Label_OpenIdReg_title"
            Label_OpenIdReg_title.Size = New System.Drawing.Size(594, 51)
            Label_OpenIdReg_title.TabIndex = 17
            Label_OpenIdReg_title.Text = "Welcome to BRIVERIA WebStorage"
            '
            'Label_OpenIdReg_Userid
            '
            Label_OpenIdReg_Userid.AutoSize = True
            Label_OpenIdReg_Userid.Font = New System.Drawing.Font("微軟正黑體", 16.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Pixel)
            Label_OpenIdReg_Userid.ForeColor = System.Drawing.Color.Black
            Label_OpenIdReg_Userid.Location = New System.Drawing.Point(334, 106)
            Label_OpenIdReg_Userid.Margin = New System.Windows.Forms.Padding(2, 0, 2, 0)
            Label_OpenIdReg_Userid.Name = "Label_OpenIdReg_Userid"
            Label_OpenIdReg_Userid.Size = New System.Drawing.Size(73, 21)
            Label_OpenIdReg_Userid.TabIndex = 29
            Label_OpenIdReg_Userid.Text = "BRIVERIA ID"
            '
            'Label_OpenIdReg_UID
            '
            Label_OpenIdReg_UID.AutoSize = True
            Label_OpenIdReg_UID.Font = New System.Drawing.Font("微軟正黑體", 16.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Pixel)
            Label_OpenIdReg_UID.ForeColor = System.Drawing.Color.FromArgb(69, 119, 158)
            Label_OpenIdReg_UID.Location = New System.Drawing.Point(316, 86)
            Label_OpenIdReg_UID.Margin = New System.Windows.Forms.Padding(2, 0, 2, 0)
            Label_OpenIdReg_UID.Name = "Label_OpenIdReg_UID"
            Label_OpenIdReg_UID.Size = New System.Drawing.Size(73, 21)
            Label_OpenIdReg_UID.TabIndex = 28
            Label_OpenIdReg_UID.Text = "BRIVERIA ID"
            '
            'PictureBox_OpenIDREG_Tip_Email
            '
            PictureBox_OpenIDREG_Tip_Email.BackgroundImage = My.Resources.Resources.btn_help
            PictureBox_OpenIDREG_Tip_Email.BackgroundImageLayout = System.Windows.Forms.ImageLayout.Stretch
            PictureBox_OpenIDREG_Tip_Email.Location = New System.Drawing.Point(586, 132)
            PictureBox_OpenIDREG_Tip_Email.Margin = New System.Windows.Forms.Padding(2)
            PictureBox_OpenIDREG_Tip_Email.Name = "PictureBox_OpenIDREG_Tip_Email"
            PictureBox_OpenIDREG_Tip_Email.Size = New System.Drawing.Size(24, 25)
            PictureBox_OpenIDREG_Tip_Email.TabIndex = 27
            PictureBox_OpenIDREG_Tip_Email.TabStop = False
            '
            'DateTimePicker_OpenIdReg_Years
            '
            DateTimePicker_OpenIdReg_Years.Font = New System.Drawing.Font("微軟正黑體", 16.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Pixel)
            DateTimePicker_OpenIdReg_Years.Format = System.Windows.Forms.DateTimePickerFormat.Custom
            DateTimePicker_OpenIdReg_Years.Location = New System.Drawing.Point(314, 262)
            DateTimePicker_OpenIdReg_Years.Margin = New System.Windows.Forms.Padding(2)
            DateTimePicker_OpenIdReg_Years.MaxDate = New System.DateTime(2022, 11, 18, 15, 26, 24, 131)
            DateTimePicker_OpenIdReg_Years.MinDate = New System.DateTime(1972, 11, 18, 15, 26, 24, 131)
            DateTimePicker_OpenIdReg_Years.Name = "DateTimePicker_OpenIdReg_Years"
            DateTimePicker_OpenIdReg_Years.Size = New System.Drawing.Size(296, 29)
            DateTimePicker_OpenIdReg_Years.TabIndex = 25
            DateTimePicker_OpenIdReg_Years.Value = New System.DateTime(2022, 11, 18, 15, 26, 24, 131)
            '
            'LinkLabel_OpenIdReg_EULA
            '
            LinkLabel_OpenIdReg_EULA.DisabledLinkColor = System.Drawing.Color.FromArgb(224, 103, 44)
            LinkLabel_OpenIdReg_EULA.Font = New System.Drawing.Font("微軟正黑體", 12.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Pixel)
            LinkLabel_OpenIdReg_EULA.ForeColor = System.Drawing.Color.FromArgb(224, 103, 44)
            LinkLabel_OpenIdReg_EULA.LinkArea = New System.Windows.Forms.LinkArea(9, 4)
            LinkLabel_OpenIdReg_EULA.LinkColor = System.Drawing.Color.FromArgb(224, 103, 44)
            LinkLabel_OpenIdReg_EULA.Location = New System.Drawing.Point(330, 298)
            LinkLabel_OpenIdReg_EULA.Margin = New System.Windows.Forms.Padding(2, 0, 2, 0)
            LinkLabel_OpenIdReg_EULA.Name = "LinkLabel_OpenIdReg_EULA"
            LinkLabel_OpenIdReg_EULA.Size = New System.Drawing.Size(278, 72)
            LinkLabel_OpenIdReg_EULA.TabIndex = 20
            LinkLabel_OpenIdReg_EULA.TabStop = True
            LinkLabel_OpenIdReg_EULA.Text = "I agree, EULA..................................................................................."
            LinkLabel_OpenIdReg_EULA.UseCompatibleTextRendering = True
            LinkLabel_OpenIdReg_EULA.VisitedLinkColor = System.Drawing.Color.FromArgb(224, 103, 44)
            '
            'ComboBox1_OpenIdReg_Country
            '
            ComboBox1_OpenIdReg_Country.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
            ComboBox1_OpenIdReg_Country.Font = New System.Drawing.Font("微軟正黑體", 16.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Pixel)
            ComboBox1_OpenIdReg_Country.FormattingEnabled = True
            ComboBox1_OpenIdReg_Country.Location = New System.Drawing.Point(314, 210)
            ComboBox1_OpenIdReg_Country.Margin = New System.Windows.Forms.Padding(2)
            ComboBox1_OpenIdReg_Country.Name = "ComboBox1_OpenIdReg_Country"
            ComboBox1_OpenIdReg_Country.Size = New System.Drawing.Size(296, 28)
            ComboBox1_OpenIdReg_Country.TabIndex = 24
            '
            'CheckBox_OpenIdReg_EULA
            '
            CheckBox_OpenIdReg_EULA.AutoSize = True
            CheckBox_OpenIdReg_EULA.ForeColor = System.Drawing.Color.FromArgb(92, 124, 140)
            CheckBox_OpenIdReg_EULA.Location = New System.Drawing.Point(312, 299)
            CheckBox_OpenIdReg_EULA.Margin = New System.Windows.Forms.Padding(2)
            CheckBox_OpenIdReg_EULA.Name = "CheckBox_OpenIdReg_EULA"
            CheckBox_OpenIdReg_EULA.Size = New System.Drawing.Size(18, 17)
            CheckBox_OpenIdReg_EULA.TabIndex = 19
            CheckBox_OpenIdReg_EULA.UseVisualStyleBackColor = True
            '
            'Label_OpenIdReg_Years
            '
            Label_OpenIdReg_Years.Font = New System.Drawing.Font("微軟正黑體", 16.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Pixel)
            Label_OpenIdReg_Years.ForeColor = System.Drawing.Color.FromArgb(69, 119, 158)
            Label_OpenIdReg_Years.Location = New System.Drawing.Point(316, 238)
            Label_OpenIdReg_Years.Margin = New System.Windows.Forms.Padding(2, 0, 2, 0)
            Label_OpenIdReg_Years.Name = "Label_OpenIdReg_Years"
            Label_OpenIdReg_Years.Size = New System.Drawing.Size(294, 26)
            Label_OpenIdReg_Years.TabIndex = 23
            Label_OpenIdReg_Years.Text = "_生"
            '
            'Label_OpenIdReg_Email
            '
            Label_OpenIdReg_Email.Font = New System.Drawing.Font("微軟正黑體", 16.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Pixel)
            Label_OpenIdReg_Email.ForeColor = System.Drawing.Color.FromArgb(69, 119, 158)
            Label_OpenIdReg_Email.Location = New System.Drawing.Point(316, 132)
            Label_OpenIdReg_Email.Margin = New System.Windows.Forms.Padding(2, 0, 2, 0)
            Label_OpenIdReg_Email.Name = "Label_OpenIdReg_Email"
            Label_OpenIdReg_Email.Size = New System.Drawing.Size(271, 26)
            Label_OpenIdReg_Email.TabIndex = 21
            Label_OpenIdReg_Email.Text = "BRIVERIA ID"
            '
            'Label_OpenIdReg_Country
            '
            Label_OpenIdReg_Country.Font = New System.Drawing.Font("微軟正黑體", 16.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Pixel)
            Label_OpenIdReg_Country.ForeColor = System.Drawing.Color.FromArgb(69, 119, 158)
            Label_OpenIdReg_Country.Location = New System.Drawing.Point(316, 186)
            Label_OpenIdReg_Country.Margin = New System.Windows.Forms.Padding(2, 0, 2, 0)
            Label_OpenIdReg_Country.Name = "Label_OpenIdReg_Country"
            Label_OpenIdReg_Country.Size = New System.Drawing.Size(292, 26)
            Label_OpenIdReg_Country.TabIndex = 22
            Label_OpenIdReg_Country.Text = "_國"
            '
            'UTextBox_OpenIdReg_Userid
            '
            UTextBox_OpenIdReg_Userid.BackColor = System.Drawing.SystemColors.Window
            UTextBox_OpenIdReg_Userid.Font = New System.Drawing.Font("微軟正黑體", 16.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Pixel)
            UTextBox_OpenIdReg_Userid.Location = New System.Drawing.Point(312, 158)
            UTextBox_OpenIdReg_Userid.Margin = New System.Windows.Forms.Padding(2)
            UTextBox_OpenIdReg_Userid.Name = "UTextBox_OpenIdReg_Userid"
            UTextBox_OpenIdReg_Userid.Size = New System.Drawing.Size(298, 29)
            UTextBox_OpenIdReg_Userid.TabIndex = 18
            UTextBox_OpenIdReg_Userid.TipColor = System.Drawing.Color.FromArgb(183, 183, 183)
            UTextBox_OpenIdReg_Userid.TipFont = New System.Drawing.Font("微軟正黑體", 16.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Pixel)
            UTextBox_OpenIdReg_Userid.TipText = ""
            '
            'PictureBox_OpenIdReg_EMAILERR
            '
            PictureBox_OpenIdReg_EMAILERR.BackgroundImage = My.Resources.Resources.ico_err
            PictureBox_OpenIdReg_EMAILERR.BackgroundImageLayout = System.Windows.Forms.ImageLayout.Stretch
            PictureBox_OpenIdReg_EMAILERR.Location = New System.Drawing.Point(294, 131)
            PictureBox_OpenIdReg_EMAILERR.Margin = New System.Windows.Forms.Padding(2)
            PictureBox_OpenIdReg_EMAILERR.Name = "PictureBox_OpenIdReg_EMAILERR"
            PictureBox_OpenIdReg_EMAILERR.Size = New System.Drawing.Size(29, 28)
            PictureBox_OpenIdReg_EMAILERR.TabIndex = 26
            PictureBox_OpenIdReg_EMAILERR.TabStop = False
            PictureBox_OpenIdReg_EMAILERR.Visible = False
            '
            'TabPage_MFA
            '
            TabPage_MFA.BackgroundImage = My.Resources.Resources.client_login
            TabPage_MFA.BackgroundImageLayout = System.Windows.Forms.ImageLayout.Stretch
            TabPage_MFA.Controls.Add(Panel5)
            TabPage_MFA.Location = New System.Drawing.Point(4, 25)
            TabPage_MFA.Margin = New System.Windows.Forms.Padding(2)
            TabPage_MFA.Name = "TabPage_MFA"
            TabPage_MFA.Size = New System.Drawing.Size(678, 491)
            TabPage_MFA.TabIndex = 18
            TabPage_MFA.Tag = "MFA"
            TabPage_MFA.Text = "MFA"
            TabPage_MFA.UseVisualStyleBackColor = True
            '
            'Panel5
            '
            Panel5.Anchor = System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left Or System.Windows.Forms.AnchorStyles.Right
            Panel5.BackColor = System.Drawing.Color.Transparent
            Panel5.BackgroundImageLayout = System.Windows.Forms.ImageLayout.Stretch
            Panel5.Controls.Add(Button_MFA_Cancel)
            Panel5.Controls.Add(Label_MFA_Text)
            Panel5.Controls.Add(Button_MFA_OK)
            Panel5.Controls.Add(Label_MFA_Title)
            Panel5.Location = New System.Drawing.Point(0, 0)
            Panel5.Margin = New System.Windows.Forms.Padding(2)
            Panel5.Name = "Panel5"
            Panel5.Size = New System.Drawing.Size(641, 432)
            Panel5.TabIndex = 21
            '
            'Button_MFA_Cancel
            '
            Button_MFA_Cancel.Anchor = System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right
            Button_MFA_Cancel.AutoSize = True
            Button_MFA_Cancel.BackgroundImage = CType(resources.GetObject("Button_MFA_Cancel.BackgroundImage"), System.Drawing.Image)
            Button_MFA_Cancel.BackgroundImageLayout = System.Windows.Forms.ImageLayout.Stretch
            Button_MFA_Cancel.FlatAppearance.BorderSize = 0
            Button_MFA_Cancel.FlatStyle = System.Windows.Forms.FlatStyle.Flat
            Button_MFA_Cancel.Font = New System.Drawing.Font("微軟正黑體", 16.0!, System.Drawing.FontStyle.Bold)
            Button_MFA_Cancel.ForeColor = System.Drawing.Color.White
            Button_MFA_Cancel.Location = New System.Drawing.Point(364, 355)
            Button_MFA_Cancel.Margin = New System.Windows.Forms.Padding(2)
            Button_MFA_Cancel.Name = "Button_MFA_Cancel"
            Button_MFA_Cancel.Size = New System.Drawing.Size(120, 56)
            Button_MFA_Cancel.TabIndex = 18
            Button_MFA_Cancel.Text = "B"
            Button_MFA_Cancel.UseVisualStyleBackColor = False
            Button_MFA_Cancel.Visible = False
            '
            'Label_MFA_Text
            '
            Label_MFA_Text.Font = New System.Drawing.Font("微軟正黑體", 16.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Pixel)
            Label_MFA_Text.ForeColor = System.Drawing.Color.FromArgb(69, 119, 158)
            Label_MFA_Text.Location = New System.Drawing.Point(290, 88)
            Label_MFA_Text.Margin = New System.Windows.Forms.Padding(2, 0, 2, 0)
            Label_MFA_Text.Name = "Label_MFA_Text"
            Label_MFA_Text.Size = New System.Drawing.Size(294, 152)
            Label_MFA_Text.TabIndex = 19
            Label_MFA_Text.Text = "您好 : 偵測到 %@帳號，首次使用這個裝置登入。為確保帳戶安全，請完成裝置綁定。...."
            '
            'Button_MFA_OK
            '
            Button_MFA_OK.Anchor = System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right
            Button_MFA_OK.AutoSize = True
            Button_MFA_OK.BackgroundImage = CType(resources.GetObject("Button_MFA_OK.BackgroundImage"), System.Drawing.Image)
            Button_MFA_OK.BackgroundImageLayout = System.Windows.Forms.ImageLayout.Stretch
            Button_MFA_OK.FlatAppearance.BorderSize = 0
            Button_MFA_OK.FlatStyle = System.Windows.Forms.FlatStyle.Flat
            Button_MFA_OK.Font = New System.Drawing.Font("微軟正黑體", 16.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Pixel)
            Button_MFA_OK.ForeColor = System.Drawing.Color.White
            Button_MFA_OK.Location = New System.Drawing.Point(504, 366)
            Button_MFA_OK.Margin = New System.Windows.Forms.Padding(2)
            Button_MFA_OK.Name = "Button_MFA_OK"
            Button_MFA_OK.Size = New System.Drawing.Size(120, 39)
            Button_MFA_OK.TabIndex = 17
            Button_MFA_OK.Text = "Login"
            Button_MFA_OK.UseVisualStyleBackColor = False
            Button_MFA_OK.Visible = False
            '
            'Label_MFA_Title
            '
            Label_MFA_Title.Font = New System.Drawing.Font("微軟正黑體", 21.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Pixel)
            Label_MFA_Title.ForeColor = System.Drawing.Color.FromArgb(35, 80, 173)
            Label_MFA_Title.Location = New System.Drawing.Point(20, 25)
            Label_MFA_Title.Margin = New System.Windows.Forms.Padding(2, 0, 2, 0)
            Label_MFA_Title.Name = "Label_MFA_Title"
            Label_MFA_Title.Size = New System.Drawing.Size(612, 52)
            Label_MFA_Title.TabIndex = 14
            Label_MFA_Title.Text = "首次使用此裝置登入......"
            '
            'TabPage_MFA2
            '
            TabPage_MFA2.BackgroundImage = My.Resources.Resources.client_login
            TabPage_MFA2.BackgroundImageLayout = System.Windows.Forms.ImageLayout.Stretch
            TabPage_MFA2.Controls.Add(Panel6)
            TabPage_MFA2.Location = New System.Drawing.Point(4, 25)
            TabPage_MFA2.Margin = New System.Windows.Forms.Padding(2)
            TabPage_MFA2.Name = "TabPage_MFA2"
            TabPage_MFA2.Size = New System.Drawing.Size(678, 491)
            TabPage_MFA2.TabIndex = 19
            TabPage_MFA2.Tag = "MFA2"
            TabPage_MFA2.Text = "MFA2"
            TabPage_MFA2.UseVisualStyleBackColor = True
            '
            'Panel6
            '
            Panel6.Anchor = System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left Or System.Windows.Forms.AnchorStyles.Right
            Panel6.BackColor = System.Drawing.Color.Transparent
            Panel6.BackgroundImageLayout = System.Windows.Forms.ImageLayout.Stretch
            Panel6.Controls.Add(LinkLabel_MFA2_NoEmail)
            Panel6.Controls.Add(Label_MFA2_Text2)
            Panel6.Controls.Add(TextBox_MFA2_onetimeTicket)
            Panel6.Controls.Add(Label_MFA2_TimeCount)
            Panel6.Controls.Add(Button_MFA2_Cancel)
            Panel6.Controls.Add(Label_MFA2_Text1)
            Panel6.Controls.Add(Button_MFA2_OK)
            Panel6.Controls.Add(Label_MFA2_Title)
            Panel6.Location = New System.Drawing.Point(0, 0)
            Panel6.Margin = New System.Windows.Forms.Padding(2)
            Panel6.Name = "Panel6"
            Panel6.Size = New System.Drawing.Size(641, 432)
            Panel6.TabIndex = 22
            '
            'LinkLabel_MFA2_NoEmail
            '
            LinkLabel_MFA2_NoEmail.Font = New System.Drawing.Font("微軟正黑體", 13.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Pixel)
            LinkLabel_MFA2_NoEmail.ForeColor = System.Drawing.Color.FromArgb(224, 103, 44)
            LinkLabel_MFA2_NoEmail.LinkColor = System.Drawing.Color.FromArgb(224, 103, 44)
            LinkLabel_MFA2_NoEmail.Location = New System.Drawing.Point(291, 215)
            LinkLabel_MFA2_NoEmail.Margin = New System.Windows.Forms.Padding(2, 0, 2, 0)
            LinkLabel_MFA2_NoEmail.Name = "LinkLabel_MFA2_NoEmail"
            LinkLabel_MFA2_NoEmail.Size = New System.Drawing.Size(294, 38)
            LinkLabel_MFA2_NoEmail.TabIndex = 24
            LinkLabel_MFA2_NoEmail.TabStop = True
            LinkLabel_MFA2_NoEmail.Text = "沒有收到驗證碼?...."
            LinkLabel_MFA2_NoEmail.VisitedLinkColor = System.Drawing.Color.FromArgb(224, 103, 44)
            '
            'Label_MFA2_Text2
            '
            Label_MFA2_Text2.Font = New System.Drawing.Font("微軟正黑體", 16.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Pixel)
            Label_MFA2_Text2.ForeColor = System.Drawing.Color.FromArgb(69, 119, 158)
            Label_MFA2_Text2.Location = New System.Drawing.Point(290, 262)
            Label_MFA2_Text2.Margin = New System.Windows.Forms.Padding(2, 0, 2, 0)
            Label_MFA2_Text2.Name = "Label_MFA2_Text2"
            Label_MFA2_Text2.Size = New System.Drawing.Size(294, 72)
            Label_MFA2_Text2.TabIndex = 23
            Label_MFA2_Text2.Text = "備註 : 電子郵件驗證碼於指定時間內有效，請將電子郵件中的驗證碼輸入欄位中，逾時未輸入視同取消。...."
            '
            'TextBox_MFA2_onetimeTicket
            '
            TextBox_MFA2_onetimeTicket.Font = New System.Drawing.Font("微軟正黑體", 16.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Pixel, CType(136, Byte))
            TextBox_MFA2_onetimeTicket.Location = New System.Drawing.Point(294, 189)
            TextBox_MFA2_onetimeTicket.Margin = New System.Windows.Forms.Padding(2)
            TextBox_MFA2_onetimeTicket.MaxLength = 100
            TextBox_MFA2_onetimeTicket.Name = "TextBox_MFA2_onetimeTicket"
            TextBox_MFA2_onetimeTicket.Size = New System.Drawing.Size(292, 29)
            TextBox_MFA2_onetimeTicket.TabIndex = 21
            '
            'Label_MFA2_TimeCount
            '
            Label_MFA2_TimeCount.Font = New System.Drawing.Font("微軟正黑體", 16.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Pixel)
            Label_MFA2_TimeCount.ForeColor = System.Drawing.Color.FromArgb(69, 119, 158)
            Label_MFA2_TimeCount.Location = New System.Drawing.Point(290, 162)
            Label_MFA2_TimeCount.Margin = New System.Windows.Forms.Padding(2, 0, 2, 0)
            Label_MFA2_TimeCount.Name = "Label_MFA2_TimeCount"
            Label_MFA2_TimeCount.Size = New System.Drawing.Size(294, 18)
            Label_MFA2_TimeCount.TabIndex = 20
            Label_MFA2_TimeCount.Text = "MM:SS"
            Label_MFA2_TimeCount.TextAlign = System.Drawing.ContentAlignment.TopCenter
            '
            'Button_MFA2_Cancel
            '
            Button_MFA2_Cancel.Anchor = System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right
            Button_MFA2_Cancel.AutoSize = True
            Button_MFA2_Cancel.BackgroundImage = CType(resources.GetObject("Button_MFA2_Cancel.BackgroundImage"), System.Drawing.Image)
            Button_MFA2_Cancel.BackgroundImageLayout = System.Windows.Forms.ImageLayout.Stretch
            Button_MFA2_Cancel.FlatAppearance.BorderSize = 0
            Button_MFA2_Cancel.FlatStyle = System.Windows.Forms.FlatStyle.Flat
            Button_MFA2_Cancel.Font = New System.Drawing.Font("微軟正黑體", 16.0!, System.Drawing.FontStyle.Bold)
            Button_MFA2_Cancel.ForeColor = System.Drawing.Color.White
            Button_MFA2_Cancel.Location = New System.Drawing.Point(364, 355)
            Button_MFA2_Cancel.Margin = New System.Windows.Forms.Padding(2)
            Button_MFA2_Cancel.Name = "Button_MFA2_Cancel"
            Button_MFA2_Cancel.Size = New System.Drawing.Size(120, 56)
            Button_MFA2_Cancel.TabIndex = 18
            Button_MFA2_Cancel.Text = "B"
            Button_MFA2_Cancel.UseVisualStyleBackColor = False
            Button_MFA2_Cancel.Visible = False
            '
            'Label_MFA2_Text1
            '
            Label_MFA2_Text1.Font = New System.Drawing.Font("微軟正黑體", 16.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Pixel)
            Label_MFA2_Text1.ForeColor = System.Drawing.Color.FromArgb(69, 119, 158)
            Label_MFA2_Text1.Location = New System.Drawing.Point(290, 88)
            Label_MFA2_Text1.Margin = New System.Windows.Forms.Padding(2, 0, 2, 0)
            Label_MFA2_Text1.Name = "Label_MFA2_Text1"
            Label_MFA2_Text1.Size = New System.Drawing.Size(294, 72)
            Label_MFA2_Text1.TabIndex = 19
            Label_MFA2_Text1.Text = "驗證碼訊息已寄請寄送至%VALUE%，請在指定時間內輸入驗證碼...."
            '
            'Button_MFA2_OK
            '
            Button_MFA2_OK.Anchor = System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right
            Button_MFA2_OK.AutoSize = True
            Button_MFA2_OK.BackgroundImage = CType(resources.GetObject("Button_MFA2_OK.BackgroundImage"), System.Drawing.Image)
            Button_MFA2_OK.BackgroundImageLayout = System.Windows.Forms.ImageLayout.Stretch
            Button_MFA2_OK.FlatAppearance.BorderSize = 0
            Button_MFA2_OK.FlatStyle = System.Windows.Forms.FlatStyle.Flat
            Button_MFA2_OK.Font = New System.Drawing.Font("微軟正黑體", 16.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Pixel)
            Button_MFA2_OK.ForeColor = System.Drawing.Color.White
            Button_MFA2_OK.Location = New System.Drawing.Point(504, 366)
            Button_MFA2_OK.Margin = New System.Windows.Forms.Padding(2)
            Button_MFA2_OK.Name = "Button_MFA2_OK"
            Button_MFA2_OK.Size = New System.Drawing.Size(120, 39)
            Button_MFA2_OK.TabIndex = 17
            Button_MFA2_OK.Text = "Login"
            Button_MFA2_OK.UseVisualStyleBackColor = False
            Button_MFA2_OK.Visible = False
            '
            'Label_MFA2_Title
            '
            Label_MFA2_Title.Font = New System.Drawing.Font("微軟正黑體", 21.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Pixel)
            Label_MFA2_Title.ForeColor = System.Drawing.Color.FromArgb(35, 80, 173)
            Label_MFA2_Title.Location = New System.Drawing.Point(20, 25)
            Label_MFA2_Title.Margin = New System.Windows.Forms.Padding(2, 0, 2, 0)
            Label_MFA2_Title.Name = "Label_MFA2_Title"
            Label_MFA2_Title.Size = New System.Drawing.Size(612, 52)
            Label_MFA2_Title.TabIndex = 14
            Label_MFA2_Title.Text = "裝置綁定認證......"
            '
            'Timer_MFA2_TimeCount
            '
            Timer_MFA2_TimeCount.Interval = 1000
            '
            'LoginForm
            '
            Me.AutoScaleDimensions = New System.Drawing.SizeF(120.0!, 120.0!)
            Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Dpi
            Me.AutoSize = True
            Me.AutoSizeMode = System.Windows.Forms.AutoSizeMode.GrowAndShrink
            Me.BackgroundImage = My.Resources.Resources.bg_login
            Me.BackgroundImageLayout = System.Windows.Forms.ImageLayout.Stretch
            Me.ClientSize = New System.Drawing.Size(676, 518)
            Me.Controls.Add(Panel_Op)
            Me.Controls.Add(TabControl_Login)
            Me.Font = New System.Drawing.Font("新細明體", 9.0!)
            Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedSingle
            Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
            Me.Margin = New System.Windows.Forms.Padding(2)
            Me.MaximizeBox = False
            Me.MinimizeBox = False
            Me.Name = "LoginForm"
            Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
            Me.Text = "BRIVERIA WebStorage Sync"
            Panel_Login.ResumeLayout(False)
            Panel_Login.PerformLayout()
            CType(PictureBox_LoginCaptcha, System.ComponentModel.ISupportInitialize).EndInit()
            Panel_OTP.ResumeLayout(False)
            Panel_OTP.PerformLayout()
            CType(PictureBox_OTPHelp, System.ComponentModel.ISupportInitialize).EndInit()
            Panel_Captcha.ResumeLayout(False)
            Panel_Captcha.PerformLayout()
            CType(PictureBox_Captcha, System.ComponentModel.ISupportInitialize).EndInit()
            Panel_CreateAccount.ResumeLayout(False)
            Panel_CreateAccount.PerformLayout()
            CType(PictureBox_AWSID_Help, System.ComponentModel.ISupportInitialize).EndInit()
            CType(PictureBox_ID_Err, System.ComponentModel.ISupportInitialize).EndInit()
            CType(PictureBox_CPWD_Err, System.ComponentModel.ISupportInitialize).EndInit()
            CType(PictureBox_PWD_Err, System.ComponentModel.ISupportInitialize).EndInit()
            Panel_OOBE1.ResumeLayout(False)
            Panel_OOBE1.PerformLayout()
            CType(PictureBox_ForBRIVERIA_Device, System.ComponentModel.ISupportInitialize).EndInit()
            Panel_ForBRIVERIA.ResumeLayout(False)
            Panel_ForBRIVERIA.PerformLayout()
            Panel_BeforeLogin.ResumeLayout(False)
            Panel_BeforeLogin.PerformLayout()
            Panel_Wait_OpenID_Login.ResumeLayout(False)
            CType(PictureBox_Wait_OpenID_Login, System.ComponentModel.ISupportInitialize).EndInit()
            Panel_NotHave.ResumeLayout(False)
            Panel_NotHave.PerformLayout()
            Panel_HadID.ResumeLayout(False)
            Panel_HadID.PerformLayout()
            Panel_Op.ResumeLayout(False)
            Panel_Op.PerformLayout()
            TabControl_Login.ResumeLayout(False)
            TabPage_Start.ResumeLayout(False)
            TabPage_RegOrLogin.ResumeLayout(False)
            TabPage_InputSG.ResumeLayout(False)
            Panel_InputSG.ResumeLayout(False)
            Panel_InputSG.PerformLayout()
            TabPage_Login.ResumeLayout(False)
            TabPage_Reg.ResumeLayout(False)
            TabPage_OTP.ResumeLayout(False)
            TabPage_Captcha.ResumeLayout(False)
            TabPage_OpenIdLogin.ResumeLayout(False)
            TabPage_SAML.ResumeLayout(False)
            Panel1.ResumeLayout(False)
            Panel1.PerformLayout()
            TabPage_CountryYears.ResumeLayout(False)
            Panel_CountryYears.ResumeLayout(False)
            Panel_CountryYears.PerformLayout()
            TabPage_EDM.ResumeLayout(False)
            Panel2.ResumeLayout(False)
            Panel2.PerformLayout()
            TabPage_ConsentTerms.ResumeLayout(False)
            Panel3.ResumeLayout(False)
            Panel3.PerformLayout()
            TabPage_ForgotPwd.ResumeLayout(False)
            Panel_FgetPWD.ResumeLayout(False)
            Panel_FgetPWD.PerformLayout()
            TabPage_OpenId_Reg.ResumeLayout(False)
            Panel4.ResumeLayout(False)
            Panel4.PerformLayout()
            CType(PictureBox_OpenIDREG_Tip_Email, System.ComponentModel.ISupportInitialize).EndInit()
            CType(PictureBox_OpenIdReg_EMAILERR, System.ComponentModel.ISupportInitialize).EndInit()
            TabPage_MFA.ResumeLayout(False)
            Panel5.ResumeLayout(False)
            Panel5.PerformLayout()
            TabPage_MFA2.ResumeLayout(False)
            Panel6.ResumeLayout(False)
            Panel6.PerformLayout()
            Me.ResumeLayout(False)
        End Sub

        Friend WithEvents Label_Login_Title As System.Windows.Forms.Label
        Friend WithEvents Panel_Login As System.Windows.Forms.Panel
        Friend WithEvents Button_Login_Google As System.Windows.Forms.Button
        Friend WithEvents Label_LoginPassword As System.Windows.Forms.Label
        Friend WithEvents Label_LoginASUSID As System.Windows.Forms.Label
        Friend WithEvents LinkLabel_ForgotPWD As System.Windows.Forms.LinkLabel
        Friend WithEvents Button_Login As System.Windows.Forms.Button
        Friend WithEvents Label_Login_OR As System.Windows.Forms.Label
        Friend WithEvents Label_Version As System.Windows.Forms.Label
        Friend WithEvents Panel_OTP As System.Windows.Forms.Panel
        Friend WithEvents Label_OTP_Enter As System.Windows.Forms.Label
        Friend WithEvents Button_OTP As System.Windows.Forms.Button
        Friend WithEvents TextBox_OTP As System.Windows.Forms.TextBox
        Friend WithEvents Label_OTP_Title As System.Windows.Forms.Label
        Friend WithEvents Panel_Captcha As System.Windows.Forms.Panel
        Friend WithEvents Label_Captcha_PWD As System.Windows.Forms.Label
        Friend WithEvents TextBox_Captcha_PWD As System.Windows.Forms.TextBox
        Friend WithEvents Label_WatYouSee As System.Windows.Forms.Label
        Friend WithEvents PictureBox_Captcha As System.Windows.Forms.PictureBox
        Friend WithEvents Label_Captcha_text As System.Windows.Forms.Label
        Friend WithEvents Button_Captcha As System.Windows.Forms.Button
        Friend WithEvents TextBox_Captcha As System.Windows.Forms.TextBox
        Friend WithEvents Label_Captcha_Title As System.Windows.Forms.Label
        Friend WithEvents Panel_CreateAccount As System.Windows.Forms.Panel
        Friend WithEvents Label_CreateAccount_Des As System.Windows.Forms.Label
        Friend WithEvents PictureBox_AWSID_Help As System.Windows.Forms.PictureBox
        Friend WithEvents TextBox_New_PWDC As ACVsWin.uTextBox
        Friend WithEvents TextBox_New_PWD As ACVsWin.uTextBox
        Friend WithEvents TextBox_New_ID As ACVsWin.uTextBox
        Friend WithEvents Label_CreateAccount_ASUSID_E As System.Windows.Forms.Label
        Friend WithEvents Label_CreateAccount_CPassword_E As System.Windows.Forms.Label
        Friend WithEvents Label_CreateAccount_Password_E As System.Windows.Forms.Label
        Friend WithEvents Button_Back As System.Windows.Forms.Button
        Friend WithEvents Label_CreateAccount_CPassword As System.Windows.Forms.Label
        Friend WithEvents Label_CreateAccount_Password As System.Windows.Forms.Label
        Friend WithEvents Label_CreateAccount_ASUSID As System.Windows.Forms.Label
        Friend WithEvents CheckBox_I_Agree As System.Windows.Forms.CheckBox
        Friend WithEvents LinkLabel_EULA As System.Windows.Forms.LinkLabel
        Friend WithEvents Button_CreateAccount As System.Windows.Forms.Button
        Friend WithEvents Label_CreateAccount_Title As System.Windows.Forms.Label
        Friend WithEvents PictureBox_ID_Err As System.Windows.Forms.PictureBox
        Friend WithEvents PictureBox_CPWD_Err As System.Windows.Forms.PictureBox
        Friend WithEvents PictureBox_PWD_Err As System.Windows.Forms.PictureBox
        Friend WithEvents Panel_OOBE1 As System.Windows.Forms.Panel
        Friend WithEvents Label_ForBRIVERIA_text2 As System.Windows.Forms.Label
        Friend WithEvents PictureBox_ForBRIVERIA_Device As System.Windows.Forms.PictureBox
        Friend WithEvents Label_ForBRIVERIA_Title As System.Windows.Forms.Label
        Friend WithEvents Label_ForBRIVERIA_text1 As System.Windows.Forms.Label
        Friend WithEvents Button_StartAWS As System.Windows.Forms.Button
        Friend WithEvents Panel_ForBRIVERIA As System.Windows.Forms.Panel
        Friend WithEvents Panel_BeforeLogin As System.Windows.Forms.Panel
        Friend WithEvents Button_Google_Login As System.Windows.Forms.Button
        Friend WithEvents Button_FB_Login As System.Windows.Forms.Button
        Friend WithEvents Button_BeforeLogin_Next As System.Windows.Forms.Button
        Friend WithEvents Button_BeforeLogin_Back As System.Windows.Forms.Button
        Friend WithEvents Label_BeforeLogin As System.Windows.Forms.Label
        Friend WithEvents Panel_NotHave As System.Windows.Forms.Panel
        Friend WithEvents RadioButton_NotHave As System.Windows.Forms.RadioButton
        Friend WithEvents Panel_HadID As System.Windows.Forms.Panel
        Friend WithEvents RadioButton_HadID As System.Windows.Forms.RadioButton
        Friend WithEvents Panel_Op As System.Windows.Forms.Panel
        Friend WithEvents Button_Op_Back As System.Windows.Forms.Button
        Friend WithEvents Button_Op_Next As System.Windows.Forms.Button
        Friend WithEvents ImageList1 As System.Windows.Forms.ImageList
        Private WithEvents ToolTip1 As ToolTip
        Friend WithEvents LinkLabel_Login_ForgotPwd As LinkLabel
        Friend WithEvents Button_OpenIDLogin As Button
        Friend WithEvents Button_Login_Back As Button
        Friend WithEvents TextBox_Password As uTextBox
        Friend WithEvents TextBox_ID As uTextBox
        Friend WithEvents Panel_Login_Bar2 As Panel
        Friend WithEvents Panel_Login_Bar1 As Panel
        Friend WithEvents Button_Login_FB As Button
        Friend WithEvents Label_LoginCaptcha As Label
        Friend WithEvents PictureBox_LoginCaptcha As PictureBox
        Friend WithEvents TextBox_LoginCaptcha As TextBox
        Friend WithEvents TabControl_Login As TabControl
        Friend WithEvents TabPage_Start As TabPage
        Friend WithEvents TabPage_RegOrLogin As TabPage
        Friend WithEvents TabPage_InputSG As TabPage
        Friend WithEvents TabPage_Login As TabPage
        Friend WithEvents TabPage_Reg As TabPage
        Friend WithEvents TabPage_OTP As TabPage
        Friend WithEvents TabPage_Captcha As TabPage
        Friend WithEvents TabPage_OpenIdLogin As TabPage
        Friend WithEvents WebBrowser_OpenID As WebBrowser
        Friend WithEvents TabPage_SAML As TabPage
        Friend WithEvents Label_STEP1 As Label
        Friend WithEvents Panel_Wait_OpenID_Login As Panel
        Friend WithEvents Label_Wait_OpenID_Login As Label
        Friend WithEvents Button_Wait_OpenID_Login_Cancel As Button
        Friend WithEvents PictureBox_Wait_OpenID_Login As PictureBox
        Friend WithEvents ProgressBar_Openid As ProgressBar
        Friend WithEvents Timer_OPENID As Timer
        Friend WithEvents Timer_OPENID_CheckServer As Timer
        Friend WithEvents Button_Reg_Google As Button
        Friend WithEvents Panel_Reg_Bar2 As Panel
        Friend WithEvents Panel_Reg_Bar1 As Panel
        Friend WithEvents Button_Reg_FB As Button
        Friend WithEvents CheckBox_I_Agree_BRIVERIA As CheckBox
        Friend WithEvents LinkLabel_EULA_BRIVERIA As LinkLabel
        Friend WithEvents Panel1 As Panel
        Friend WithEvents CheckBox_SAML_URL_REM As CheckBox
        Friend WithEvents Button_SSO_BACK As Button
        Friend WithEvents TextBox_SAML_Login_SSO As TextBox
        Friend WithEvents Button_SSO_GO As Button
        Friend WithEvents Label_SAML_Login_L1 As Label
        Friend WithEvents Label_SAML_Login_Title As Label
        Friend WithEvents TabPage_CountryYears As TabPage
        Friend WithEvents Panel_CountryYears As Panel
        Friend WithEvents Label2 As Label
        Friend WithEvents DateTimePicker_CountryYears_Years As DateTimePicker
        Friend WithEvents ComboBox_CountryYears_Country As ComboBox
        Friend WithEvents Label_CountryYears_Des2 As Label
        Friend WithEvents Button_CountryYears_Back As Button
        Friend WithEvents Label_CountryYears_Years As Label
        Friend WithEvents Label_CountryYears_Country As Label
        Friend WithEvents Label_CountryYears_Des As Label
        Friend WithEvents Button_CountryYears_Next As Button
        Friend WithEvents Label_CountryYears_Title As Label
        Friend WithEvents Label_Reg_OR As Label
        Friend WithEvents TabPage_EDM As TabPage
        Friend WithEvents Panel2 As Panel
        Friend WithEvents Label_EDM_Asuscloud As Label
        Friend WithEvents CheckBox_EDM_Briveria As CheckBox
        Friend WithEvents CheckBox_EDM_Asuscloud As CheckBox
        Friend WithEvents Label_EDM_DES1 As Label
        Friend WithEvents UTextBox_EDM_Email As uTextBox
        Friend WithEvents Label1 As Label
        Friend WithEvents Button_EDM_BACK As Button
        Friend WithEvents Label_EDM_Email As Label
        Friend WithEvents Label_EDM_Des As Label
        Friend WithEvents Button_EDM_NEXT As Button
        Friend WithEvents Label_EDM_Title As Label
        Friend WithEvents Label_EDM_Briveria As Label
        Friend WithEvents TabPage_ConsentTerms As TabPage
        Friend WithEvents Panel3 As Panel
        Friend WithEvents Button_ConsentTerms_BACK As Button
        Friend WithEvents Label_ConsentTerms_Des As Label
        Friend WithEvents Button_ConsentTerms_NEXT As Button
        Friend WithEvents Label_ConsentTerms_Title As Label
        Friend WithEvents TabPage_ForgotPwd As TabPage
        Friend WithEvents Panel_FgetPWD As Panel
        Friend WithEvents Button_ForgotPassword_BACK As Button
        Friend WithEvents Label_FPwd_Des As Label
        Friend WithEvents Button_ForgotPassword_GO As Button
        Friend WithEvents Label_FPwd_Title As Label
        Friend WithEvents TextBox_FPwd_SGUrl As TextBox
        Friend WithEvents Label_FPwd_SGUrl As Label
        Friend WithEvents Panel_InputSG As Panel
        Friend WithEvents CheckBox_InputSG_RemSG As CheckBox
        Friend WithEvents Label_InputSG_Title As Label
        Friend WithEvents Button_InputSG_Next As Button
        Friend WithEvents TextBox_InputSG_SGurl As TextBox
        Friend WithEvents Label_InputSG_SGurl As Label
        Friend WithEvents LinkLabel_InputSG_GoToSSO As LinkLabel
        Friend WithEvents Timer_MFA2_TimeCount As Timer
        Friend WithEvents TabPage_OpenId_Reg As TabPage
        Friend WithEvents Panel4 As Panel
        Friend WithEvents Button_OpenIdReg_Back As Button
        Friend WithEvents Button_OpenIdReg_Next As Button
        Friend WithEvents Label_OpenIdReg_title As Label
        Friend WithEvents Label_OpenIdReg_Userid As Label
        Friend WithEvents Label_OpenIdReg_UID As Label
        Friend WithEvents PictureBox_OpenIDREG_Tip_Email As PictureBox
        Friend WithEvents DateTimePicker_OpenIdReg_Years As DateTimePicker
        Friend WithEvents LinkLabel_OpenIdReg_EULA As LinkLabel
        Friend WithEvents ComboBox1_OpenIdReg_Country As ComboBox
        Friend WithEvents CheckBox_OpenIdReg_EULA As CheckBox
        Friend WithEvents Label_OpenIdReg_Years As Label
        Friend WithEvents Label_OpenIdReg_Email As Label
        Friend WithEvents Label_OpenIdReg_Country As Label
        Friend WithEvents UTextBox_OpenIdReg_Userid As uTextBox
        Friend WithEvents PictureBox_OpenIdReg_EMAILERR As PictureBox
        Friend WithEvents TabPage_MFA As TabPage
        Friend WithEvents Panel5 As Panel
        Friend WithEvents Button_MFA_Cancel As Button
        Friend WithEvents Label_MFA_Text As Label
        Friend WithEvents Button_MFA_OK As Button
        Friend WithEvents Label_MFA_Title As Label
        Friend WithEvents TabPage_MFA2 As TabPage
        Friend WithEvents Panel6 As Panel
        Friend WithEvents LinkLabel_MFA2_NoEmail As LinkLabel
        Friend WithEvents Label_MFA2_Text2 As Label
        Friend WithEvents TextBox_MFA2_onetimeTicket As TextBox
        Friend WithEvents Label_MFA2_TimeCount As Label
        Friend WithEvents Button_MFA2_Cancel As Button
        Friend WithEvents Label_MFA2_Text1 As Label
        Friend WithEvents Button_MFA2_OK As Button
        Friend WithEvents Label_MFA2_Title As Label
        Friend WithEvents Label_OPT_Lock As Label
        Friend WithEvents PictureBox_OTPHelp As PictureBox
        Friend WithEvents LinkLabel_Unlock As LinkLabel
        Friend WithEvents Label_ReEnter As Label
    End Class
End Namespace
