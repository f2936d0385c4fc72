' Runs a borderless, draggable dialog that walks the user through an intro page, a sign-in or
' sign-up page and a final page with links to the mobile apps. The page shown depends on nowStep:
' values of 0 or less show the intro, 1 shows the login panel and 2 shows the app links. Next and
' Back change nowStep and then call LoadStep, and NextClickHandle must succeed before Next can
' leave step 1. Credentials are saved in PF.USERID and PF.userPassword as "Encrypt:" followed by a
' two-layer cipher keyed by PF.GetPC_ID, and every reader decrypts them in reverse order. A
' background probe thread fills IsAutoAccount and the auto-account fields for GetNewAccount and
' LoadStep, while a timer polls for stored credentials and jumps to step 2. PF and SAPI must be
' assigned before the form loads, because the Load handler calls them outside any Try.
Imports weldeBex
Public Class GoToMoblieWizard

    ''' <summary>
    ''' Shared helper object that supplies wording, settings, credential storage, the machine key
    ''' and logging. The caller assigns it and this class never creates it.
    ''' </summary>
    Public PF As PublicFunction
    ''' <summary>
    ''' Server session used for token requests, registration and self-activation. Login replaces its
    ''' current user ID and password.
    ''' </summary>
    Public SAPI As ServerAPI
    ''' <summary>
    ''' Current wizard page. LoadStep treats any value of 0 or less as the intro page and has
    ''' branches only for 1 and 2.
    ''' </summary>
    Public nowStep As Integer = 0
    ''' <summary>
    ''' Created lazily in Load_StepLogin. Declared WithEvents so that LoginCheckTimer_Tick is
    ''' attached when the field is assigned.
    ''' </summary>
    Private WithEvents LoginCheckTimer As Timer
    ''' <summary>
    ''' Result code of the last failed login, or "" when no failure is pending. ChangeLoginView
    ''' reads it to decide whether to show the OTP box or a lock or captcha link. A successful Login
    ''' and a keypress in the username box both clear it.
    ''' </summary>
    Private LoginFailState As String = ""

    ''' <summary>
    ''' The two MouseDown handlers are attached here by hand rather than with Handles clauses. They
    ''' record the drag offset that the MouseMove handlers use.
    ''' </summary>
    Public Sub New()
        InitializeComponent()
        AddHandler Me.MouseDown, AddressOf GoToMoblieWizard_MouseDown
        AddHandler PictureBox_Title.MouseDown, AddressOf PictureBox_Title_MouseDown
    End Sub

    ''' <summary>
    ''' Each setup step is wrapped in its own Try, so a failure in one step does not stop the later
    ''' steps.
    ''' </summary>
    Private Sub ASUSWSBackupWizard_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Me.Load
        Try
            Me.Text = AP_Name
        Catch ex As Exception

        End Try
        Try
            ' If the wizard was already completed on this machine, it opens straight on the
            ' app-links page.
            If PF.CheckFunctionWizardHadRun(RegKey_Name, AP_Name, "") Then
                nowStep = 2
            End If
        Catch ex As Exception

        End Try
        Try
            LoadStep()
        Catch ex As Exception

        End Try

        ' Decrypts the stored user ID. The machine-key layer is removed first and the inner layer
        ' second, the reverse of the encryption order used when the ID is saved.
        Dim MyCRijndael As New CRijndael()
        Dim MyAccount As String = ""

        Dim mykey As String = ""
        mykey = PF.GetPC_ID()
        MyAccount = PF.USERID
        ' Split(":") on a value with no colon returns the whole string as element 0, so a plain,
        ' unencrypted ID is left unchanged. For "Encrypt:xyz", element 1 is "xyz".
        If MyAccount.Split(":").GetValue(0) = "Encrypt" Then
            MyAccount = MyCRijndael.StringDecrypt(MyCRijndael.StringDecrypt(MyAccount.Split(":").GetValue(1), mykey), "")
        End If
        MyCRijndael = Nothing
        ' With no stored account, the auto-account probe starts now. Its result may then be ready
        ' by the time the user chooses to register.
        If MyAccount = "" Then
            Try
                RunAutoAccountCheckThread()
            Catch ex As Exception

            End Try
        End If
        Try
            ' Setting TopMost on and then off brings the form to the front without keeping it
            ' pinned above other windows.
            Me.TopMost = True
            Me.TopMost = False
        Catch ex As Exception

        End Try
        PF.ChangeFormLabelFontToSystemFort(Me)
    End Sub

    ''' <summary>
    ''' The step advances only when the current page's checks (NextClickHandle) pass.
    ''' </summary>
    Private Sub PictureBox_Next_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles PictureBox_Next.Click
        Try
            If NextClickHandle() Then
                nowStep = nowStep + 1
                ' On entering step 1 with no stored user and no internet connection, the step goes
                ' back and LoadStep is skipped. For example, 0 becomes 1, the user is offline, so
                ' it returns to 0 and the intro stays on screen.
                If nowStep = 1 AndAlso PF.USERID.Length = 0 AndAlso PF.IsConnectionToWWW() = False Then
                    MsgBox(PF.GetWording("Msg_neterror_checkconn", True), , PF.GetWording("BrivetixStorageNewName", True))
                    nowStep = nowStep - 1
                    Exit Sub
                End If
                LoadStep()
            End If
        Catch ex As Exception

        End Try
    End Sub

    ''' <summary>
    ''' No lower bound is applied, but LoadStep shows the intro page for any value of 0 or less.
    ''' </summary>
    Private Sub PictureBox_Last_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles PictureBox_Last.Click
        nowStep = nowStep - 1
        LoadStep()
    End Sub
    ''' <summary>
    ''' Only step 1 is validated, and every other step returns True. On step 1 the result is True
    ''' only when GetNewAccount or Login reports success. Invalid input shows one message box and
    ''' returns False.
    ''' </summary>
    Private Function NextClickHandle() As Boolean
        NextClickHandle = False
        If nowStep = 1 Then
            ' All failed checks are gathered into one message. The IIf adds a line break before
            ' each message after the first, so two failures show as two lines.
            If RadioButton_GetNewAccount.Checked Then
                Dim MsgText = ""
                If TextBox_Username.Text.Length < 3 Then
                    MsgText = IIf(MsgText = "", "", MsgText & vbCrLf) & PF.GetWording("FormSetAccountInfo_Label_Help5", True)
                End If
                If TextBox_Password.Text.Length < 6 Then
                    MsgText = IIf(MsgText = "", "", MsgText & vbCrLf) & PF.GetWording("FormSetAccountInfo_Label_Help7", True)
                End If
                If TextBox_Email.Text.Trim.IndexOf("@") <= 1 Then
                    MsgText = IIf(MsgText = "", "", MsgText & vbCrLf) & PF.GetWording("FormSetAccountInfo_emailMsg", True)
                Else
                    ' Takes the text between the first "@" and the next "@", if any, which must
                    ' hold a "." that is not its first character. For example, "ab@.com" gives
                    ' ".com" with index 0 and fails.
                    If Trim(TextBox_Email.Text.Trim.Split("@").GetValue(1)).IndexOf(".") <= 0 Then
                        MsgText = IIf(MsgText = "", "", MsgText & vbCrLf) & PF.GetWording("FormSetAccountInfo_emailMsg", True)
                    End If
                End If
                If TextBox_Email.Text.Trim <> TextBox_EmailConfirm.Text.Trim Then
                    MsgText = IIf(MsgText = "", "", MsgText & vbCrLf) & PF.GetWording("email_fields_are_not_identical_", True)
                End If
                If MsgText <> "" Then
                    MsgBox(MsgText, , PF.GetWording("BrivetixStorageNewName", True))
                    NextClickHandle = False
                Else
                    NextClickHandle = GetNewAccount()
                End If
            ElseIf RadioButton_HadAccount.Checked Then
                ' Trim decides whether this branch runs, but the length checks below measure the
                ' untrimmed text. A blank entry long enough to pass both checks shows no message
                ' and still returns False.
                If TextBox_Username.Text.Trim = "" Or TextBox_Password.Text.Trim = "" Then
                    Dim MsgText = ""
                    If TextBox_Username.Text.Length < 3 Then
                        MsgText = IIf(MsgText = "", "", MsgText & vbCrLf) & PF.GetWording("FormSetAccountInfo_Label_Help5", True)
                    End If
                    If TextBox_Password.Text.Length < 6 Then
                        MsgText = IIf(MsgText = "", "", MsgText & vbCrLf) & PF.GetWording("FormSetAccountInfo_Label_Help7", True)
                    End If
                    If MsgText <> "" Then
                        MsgBox(MsgText, , PF.GetWording("BrivetixStorageNewName", True))
                    Else
                        NextClickHandle = False
                    End If
                Else
                    ' The OTP box is visible only after a login returned "504", so the code is
                    ' sent only on the retry.
                    If TextBox_OTP.Visible Then
                        LoginFailState = Login(TextBox_Username.Text.Trim, TextBox_Password.Text.Trim, TextBox_OTP.Text)
                    Else
                        LoginFailState = Login(TextBox_Username.Text.Trim, TextBox_Password.Text.Trim)
                    End If
                    ' "0" means success. Any other code is kept in LoginFailState so that
                    ' ChangeLoginView can rearrange the panel for OTP entry or a lock message.
                    If LoginFailState = "0" Then
                        NextClickHandle = True
                    Else
                        ChangeLoginView()
                        NextClickHandle = False
                    End If
                End If
            End If
        Else
            NextClickHandle = True
        End If

    End Function

    ''' <summary>
    ''' Waits for the auto-account probe over at most six passes. On each pass with IsAutoAccount
    ''' still -1, RunAutoAccountCheckThread either starts a new probe or, while one is running,
    ''' sleeps the UI thread for one second.
    ''' </summary>
    Private Function GetNewAccount() As Boolean
        GetNewAccount = False
        For i As Integer = 0 To 5
            If IsAutoAccount = -1 Then
                RunAutoAccountCheckThread()
            ElseIf IsAutoAccount >= 0 Then
                Exit For
            End If
        Next
        ' The probe never produced a usable state, so this returns False without any message.
        If IsAutoAccount = -1 Then
            GetNewAccount = False
        ElseIf IsAutoAccount = 0 Then
            Dim ReturnValue As Integer = SAPI.API_CreateNewFreeAccount(TextBox_Username.Text.Trim, TextBox_Password.Text.Trim, TextBox_Email.Text.Trim)
            If ReturnValue = 0 Then '---註冊成功
                Dim MyCRijndael As New CRijndael()
                Dim mykey As String = ""
                mykey = PF.GetPC_ID()
                ' The username is encrypted in two layers, with the machine ID from GetPC_ID as
                ' the outer key. The "Encrypt:" prefix tells Load and LoadStep to decrypt the
                ' value.
                PF.USERID = "Encrypt:" & MyCRijndael.StringEncrypt(MyCRijndael.StringEncrypt(TextBox_Username.Text.Trim, ""), mykey)
                PF.userPassword = "Encrypt:" & MyCRijndael.StringEncrypt(MyCRijndael.StringEncrypt(TextBox_Password.Text.Trim, ""), mykey)
                MyCRijndael = Nothing
                If Login(TextBox_Username.Text.Trim, TextBox_Password.Text.Trim) = "0" Then
                    GetNewAccount = True
                Else
                    If Login(TextBox_Username.Text.Trim, TextBox_Password.Text.Trim) = "0" Then
                        GetNewAccount = True
                    Else
                        GetNewAccount = True
                    End If
                End If
            ElseIf ReturnValue = 234 Then 'IsEven 明碼帳號不予許
                ' The result codes fall into groups (234 alone, then 211–213, 221–223 and
                ' 231–233), and each group shows one help text. The help text is shown with its
                ' parentheses removed. The result stays False from its first line.
                MsgBox(PF.GetWording("FormSetAccountInfo_Label_Help19", True), , PF.GetWording("BrivetixStorageNewName", True))
            ElseIf ReturnValue = 211 Or ReturnValue = 212 Or ReturnValue = 213 Then '帳號重複使用
                MsgBox(PF.GetWording("FormSetAccountInfo_Label_Help5", True).Replace("(", "").Replace(")", ""), , PF.GetWording("BrivetixStorageNewName", True))
            ElseIf ReturnValue = 221 Or ReturnValue = 222 Or ReturnValue = 223 Then '帳號重複使用 密碼不合法
                MsgBox(PF.GetWording("FormSetAccountInfo_Label_Help7", True).Replace("(", "").Replace(")", ""), , PF.GetWording("BrivetixStorageNewName", True))
            ElseIf ReturnValue = 231 Or ReturnValue = 232 Or ReturnValue = 233 Then '帳號重複使用
                MsgBox(PF.GetWording("FormSetAccountInfo_Label_Help13", True).Replace("(", "").Replace(")", ""), , PF.GetWording("BrivetixStorageNewName", True))
            Else '剩下來的為111:程式發生錯誤
                MsgBox(PF.GetWording("FormSetAccountInfo_Label_Help18", True), , PF.GetWording("BrivetixStorageNewName", True))
                GetNewAccount = False
            End If
        ElseIf IsAutoAccount = 1 Then
            Dim returnconnectValue As ServerAPI.SelfActivation_Return
            Dim returnpreviewaccountValue As ServerAPI.previewaccountReturn
            returnconnectValue = New ServerAPI.SelfActivation_Return
            ' Self-activation runs only when no session is connected. Its credentials become the
            ' session's only when the returned ID starts with "@@". Otherwise returnconnectValue
            ' stays a freshly built default instance.
            If SAPI.IsConnected = False Then
                returnconnectValue = SAPI.API_SelfActivation()
                If IsNothing(returnconnectValue.Userid) = False Then
                    If returnconnectValue.Userid.StartsWith("@@") Then
                        SAPI.NowUserID = returnconnectValue.Userid
                        SAPI.NowUserPassword = returnconnectValue.UserPwd
                    End If
                End If
            End If
            returnpreviewaccountValue = New ServerAPI.previewaccountReturn
            ' A blank activation state sends the preview with empty session credentials. Otherwise
            ' the credentials returned by activation are passed on.
            If Trim(returnconnectValue.ReturnState) = "" Then
                returnpreviewaccountValue = SAPI.API_previewaccount(TextBox_Username.Text.Trim, TextBox_Password.Text.Trim, "", "")
            Else
                returnpreviewaccountValue = SAPI.API_previewaccount(TextBox_Username.Text.Trim, TextBox_Password.Text.Trim, returnconnectValue.Userid, returnconnectValue.UserPwd)
            End If
            ' -1 means no numeric result was parsed from the update reply. In that case the
            ' message block at the end is skipped entirely.
            Dim returnValue As Integer = -1
            ' A preview status of "0" and any other non-empty status both lead to the same update
            ' call. Only an empty status fails without calling the server.
            If returnpreviewaccountValue.status = "0" Then
                Dim returnupdateValue As String = SAPI.API_UpdateLogin(TextBox_Username.Text.Trim, TextBox_Password.Text.Trim, TextBox_Email.Text.Trim)
                Try
                    ' The reply has the form "code:text". A numeric code becomes returnValue: for
                    ' example, "0:done" gives 0 and success, while "x:done" leaves -1. The text
                    ' part is kept separately.
                    If IsNumeric(returnupdateValue.Split(":").GetValue(0)) Then
                        returnValue = returnupdateValue.Split(":").GetValue(0)
                    End If
                    If returnupdateValue.Split(":").Length > 1 Then
                        returnupdateValue = returnupdateValue.Split(":").GetValue(1)
                    Else
                        returnupdateValue = ""
                    End If
                Catch ex As Exception
                    GetNewAccount = False
                End Try

                If returnValue = 0 Then
                    GetNewAccount = True
                Else
                    GetNewAccount = False
                End If
            ElseIf returnpreviewaccountValue.status <> "" Then
                '--只是指定
                Dim returnupdateValue As String = SAPI.API_UpdateLogin(TextBox_Username.Text.Trim, TextBox_Password.Text.Trim, TextBox_Email.Text.Trim)
                Try
                    If IsNumeric(returnupdateValue.Split(":").GetValue(0)) Then
                        returnValue = returnupdateValue.Split(":").GetValue(0)
                    End If
                    If returnupdateValue.Split(":").Length > 1 Then
                        returnupdateValue = returnupdateValue.Split(":").GetValue(1)
                    Else
                        returnupdateValue = ""
                    End If
                Catch ex As Exception
                    GetNewAccount = False
                End Try
                If returnValue = 0 Then
                    GetNewAccount = True
                Else
                    GetNewAccount = False
                End If
            Else
                GetNewAccount = False
            End If

            ' The code-to-message mapping mirrors the registration branch, except that 202 takes
            ' the place of 234.
            If returnValue <> -1 Then
                If returnValue = 0 Then
                    ' On success, the new credentials are stored encrypted in the same format. The
                    ' per-user registry key is created if missing and closed at once, and the
                    ' server session is switched to the new account.
                    Dim MyCRijndael As New CRijndael()
                    Dim mykey As String = ""
                    mykey = PF.GetPC_ID()
                    PF.USERID = "Encrypt:" & MyCRijndael.StringEncrypt(MyCRijndael.StringEncrypt(TextBox_Username.Text.Trim, ""), mykey)
                    PF.userPassword = "Encrypt:" & MyCRijndael.StringEncrypt(MyCRijndael.StringEncrypt(TextBox_Password.Text.Trim, ""), mykey)
                    MyCRijndael = Nothing
                    Dim objCurrentUserRunOnce As Microsoft.Win32.RegistryKey = Microsoft.Win32.Registry.CurrentUser.CreateSubKey("SOFTWARE\ECAREME\OmniStore\YoStore\", Microsoft.Win32.RegistryKeyPermissionCheck.ReadWriteSubTree)
                    objCurrentUserRunOnce.Close()
                    objCurrentUserRunOnce = Nothing
                    SAPI.NowUserID = TextBox_Username.Text.Trim
                    SAPI.NowUserPassword = TextBox_Password.Text.Trim
                ElseIf returnValue = 202 Then
                    MsgBox(PF.GetWording("FormSetAccountInfo_Label_Help19", True), , PF.GetWording("BrivetixStorageNewName", True))
                ElseIf returnValue = 211 Or returnValue = 212 Or returnValue = 213 Then '帳號重複使用
                    MsgBox(PF.GetWording("FormSetAccountInfo_Label_Help5", True).Replace("(", "").Replace(")", ""), , PF.GetWording("BrivetixStorageNewName", True))
                ElseIf returnValue = 221 Or returnValue = 222 Or returnValue = 223 Then '帳號重複使用 密碼不合法
                    MsgBox(PF.GetWording("FormSetAccountInfo_Label_Help7", True).Replace("(", "").Replace(")", ""), , PF.GetWording("BrivetixStorageNewName", True))
                ElseIf returnValue = 231 Or returnValue = 232 Or returnValue = 233 Then '帳號重複使用
                    MsgBox(PF.GetWording("FormSetAccountInfo_Label_Help13", True).Replace("(", "").Replace(")", ""), , PF.GetWording("BrivetixStorageNewName", True))
                Else '剩下來的為111:程式發生錯誤
                    MsgBox(PF.GetWording("FormSetAccountInfo_Label_Help18", True), , PF.GetWording("BrivetixStorageNewName", True))
                    GetNewAccount = False
                End If
            End If
        End If
    End Function
    ''' <summary>
    ''' Recursively copies every value and subkey from RegA to RegB under HKEY_CURRENT_USER.
    ''' CreateSubKey opens or creates both keys. When a child path is built, "\" is added only if
    ''' the parent path lacks it, so "A\" and "A" both lead to "A\x".
    ''' </summary>
    Private Sub CopyRegKeyAToB(ByVal RegA As String, ByVal RegB As String)
        Dim objCurrentUserA As Microsoft.Win32.RegistryKey = Microsoft.Win32.Registry.CurrentUser.CreateSubKey(RegA, Microsoft.Win32.RegistryKeyPermissionCheck.ReadWriteSubTree)
        Dim objCurrentUserB As Microsoft.Win32.RegistryKey = Microsoft.Win32.Registry.CurrentUser.CreateSubKey(RegB, Microsoft.Win32.RegistryKeyPermissionCheck.ReadWriteSubTree)
        Dim values As String() = objCurrentUserA.GetValueNames()
        For i As Integer = 0 To values.Length - 1
            objCurrentUserB.SetValue(values(i), objCurrentUserA.GetValue(values(i)))
        Next
        objCurrentUserB = Nothing
        Dim subkeys As String() = objCurrentUserA.GetSubKeyNames
        objCurrentUserA = Nothing

        For i As Integer = 0 To subkeys.Length - 1
            CopyRegKeyAToB(IIf(RegA.EndsWith("\"), RegA & subkeys(i), RegA & "\" & subkeys(i)), IIf(RegB.EndsWith("\"), RegB & subkeys(i), RegB & "\" & subkeys(i)))
        Next
    End Sub
    ''' <summary>
    ''' The login poll stops on every page change. Load_StepLogin restarts it, so polling runs only
    ''' while the login page is shown.
    ''' </summary>
    Private Sub LoadStep()
        Try
            If Not LoginCheckTimer Is Nothing Then
                LoginCheckTimer.Stop()
            End If
        Catch ex As Exception

        End Try
        If nowStep <= 0 Then
            Load_Step1()
        ElseIf nowStep = 1 Then
            Dim MyCRijndael As New CRijndael()
            Dim MyAccount As String = ""
            Dim MyPassword As String = ""
            Dim mykey As String = ""
            mykey = PF.GetPC_ID()
            MyAccount = PF.USERID
            MyPassword = PF.userPassword
            If MyAccount.Split(":").GetValue(0) = "Encrypt" Then
                MyAccount = MyCRijndael.StringDecrypt(MyCRijndael.StringDecrypt(MyAccount.Split(":").GetValue(1), mykey), "")
            End If
            If MyPassword.Split(":").GetValue(0) = "Encrypt" Then
                MyPassword = MyCRijndael.StringDecrypt(MyCRijndael.StringDecrypt(MyPassword.Split(":").GetValue(1), mykey), "")
            End If
            If MyAccount.Length > 0 And MyPassword.Length > 0 And MyAccount.StartsWith("@@") = False Then
                Load_Step2()
                ' Records that the wizard has completed, so the next Load starts at step 2.
                PF.SetFunctionWizardHadRun(RegKey_Name, AP_Name, "")
                PF.IsAgreeService = True
            Else
                ' If the probe already returned an "@@" auto account, IsAutoAccount is forced to
                ' 1, so registration goes through the update path in GetNewAccount.
                If AutoAccount_UID.StartsWith("@@") Then
                    MyAccount = AutoAccount_UID
                    MyPassword = AutoAccount_PWD
                    IsAutoAccount = 1
                End If
                Load_StepLogin()
                ' Refreshes the field colours and the Next button state for whichever radio button
                ' is currently selected.
                CheckLoginForm()
            End If
        ElseIf nowStep = 2 Then
            Load_Step2()
            PF.SetFunctionWizardHadRun(RegKey_Name, AP_Name, "")
            PF.IsAgreeService = True
        End If
    End Sub
    ''' <summary>
    ''' Intro page: shows the text box, hides both panels and disables Back, because there is no
    ''' earlier page.
    ''' </summary>
    Private Sub Load_Step1()
        Me.PictureBox_Close.Visible = 1
        Me.BackgroundImage = My.Resources.guide_step1_bg
        Me.Label_Title.Text = PF.GetWording("Mobileapp_guide_step1_title", True)
        Me.RichTextBox_Text.Text = PF.GetWording("Mobileapp_guide_step1_text", True)
        Me.RichTextBox_Text.Location = New Point(45, 150)
        Me.RichTextBox_Text.Visible = 1
        Me.RichTextBox_Text.Visible = 1
        Me.Panel_Step2.Visible = 0
        Me.Panel_Login.Location = New Point(45, 150)
        Me.Panel_Login.Visible = 0
        Me.PictureBox_Last.Enabled = 0
        Me.PictureBox_Last.Image = My.Resources.arrow_l_disable
        Me.PictureBox_Next.Enabled = 1
        Me.PictureBox_Next.Image = My.Resources.arrow_r
    End Sub
    ''' <summary>
    ''' Final page: moves the text box to the form's bottom-right corner, out of view, and hides
    ''' both arrows, so only the close button remains.
    ''' </summary>
    Private Sub Load_Step2()
        Me.PictureBox_Close.Visible = 1
        Me.BackgroundImage = My.Resources.guide_step1_bg
        Me.Label_Title.Text = PF.GetWording("Mobileapp_guide_step2_title", True)
        Me.RichTextBox_Text.Text = ""
        Me.RichTextBox_Text.Location = New Point(Me.Width - 1, Me.Height - 1)
        Me.RichTextBox_Text.Visible = 1
        Me.Label_Apple_title.Text = PF.GetWording("Mobileapp_guide_step2_link1", True)
        ' The link range covers the whole label text, so a click anywhere on it raises
        ' LinkClicked.
        Me.Label_Apple_title.Links.Add(0, Me.Label_Apple_title.Text.Length)		'新增整行超連結
        Me.Label_Apple.Text = PF.GetWording("Mobileapp_guide_step2_text1", True)
        Me.Label_Apple2.Text = PF.GetWording("Mobileapp_guide_step2_text4", True)
        Me.Label_Android_title.Text = PF.GetWording("Mobileapp_guide_step2_link2", True)
        Me.Label_Android_title.Links.Add(0, Me.Label_Android_title.Text.Length)		'新增整行超連結
        Me.Label_Android.Text = PF.GetWording("Mobileapp_guide_step2_text2", True)
        Me.Label_Android2.Text = PF.GetWording("Mobileapp_guide_step2_text3", True)
        Me.Panel_Step2.Location = New Point(45, 150)
        Me.Panel_Step2.Visible = 1
        Me.Panel_Login.Location = New Point(45, 150)
        Me.Panel_Login.Visible = 0
        Me.PictureBox_Last.Enabled = 0
        Me.PictureBox_Last.Image = My.Resources.arrow_l_disable
        Me.PictureBox_Last.Visible = 0
        Me.PictureBox_Next.Enabled = 0
        Me.PictureBox_Next.Image = My.Resources.arrow_r_disable
        Me.PictureBox_Next.Visible = 0
        Me.PictureBox_Close.Visible = 1
        Me.Refresh()
    End Sub

    ''' <summary>
    ''' Opens the store page in the default browser. Any failure to launch is ignored.
    ''' </summary>
    Private Sub Label_Apple_title_LinkClicked(ByVal sender As Object, ByVal e As System.Windows.Forms.LinkLabelLinkClickedEventArgs) Handles Label_Apple_title.LinkClicked
        Try
            Dim MyUrl As String = "http://itunes.apple.com/us/app/briveria-webstorage/id390124521?mt=8"
            System.Diagnostics.Process.Start(MyUrl)
        Catch ex As Exception

        End Try
    End Sub
    ''' <summary>
    ''' Handles Click rather than LinkClicked, so any click on the label opens the page.
    ''' </summary>
    Private Sub Label_Android_title_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles Label_Android_title.Click
        Try
            Dim MyUrl As String = "https://market.android.com/details?id=com.ecareme.asuswebstorage"
            System.Diagnostics.Process.Start(MyUrl)
        Catch ex As Exception

        End Try
    End Sub
    ''' <summary>
    ''' Fills the login panel from the wording table and enables both arrows. The terms checkbox and
    ''' the agreement text stay hidden until ChangeLoginView shows them for registration.
    ''' </summary>
    Private Sub Load_StepLogin()
        Me.PictureBox_Close.Visible = 1
        Me.Label_Title.Text = PF.GetWording("Guide_stepLogin_title", True)
        Me.Label_Title.Visible = 1
        Me.RichTextBox_Text.Text = ""
        Me.RichTextBox_Text.Location = New Point(Me.Width - 1, Me.Height - 1)
        Me.RichTextBox_Text.Visible = 0
        Me.Panel_Step2.Visible = 0
        Me.Panel_Login.Location = New Point(40, 150)
        Me.RadioButton_HadAccount.Text = PF.GetWording("Guide_stepLogin_Login", True)
        Me.RadioButton_GetNewAccount.Text = PF.GetWording("Guide_stepLogin_GetAccount", True)
        Me.Label_Username.Text = PF.GetWording("Guide_stepLogin_username", True)
        Me.Label_Password.Text = PF.GetWording("Guide_stepLogin_password", True)
        Me.Label_EmailConfirm.Text = PF.GetWording("Form_AccountSetup_Label_AccountSetup_EmailC", True)
        Me.Label_Email.Text = PF.GetWording("Guide_stepLogin_Email", True)
        Me.CheckBox_TermsOfUse.Text = PF.GetWording("I_accept_eula", True)
        Me.TextBox_ArgeeService.Text = PF.GetWording("Guide_stepLogin_ArgeeText", True)
        Me.Label_OTP.Text = PF.GetWording("otp.entersecucode", True)
        Me.Panel_Login.Visible = 1
        Me.PictureBox_Last.Enabled = 1
        Me.PictureBox_Last.Image = My.Resources.arrow_l
        Me.PictureBox_Next.Enabled = 1
        Me.PictureBox_Next.Image = My.Resources.arrow_r
        Me.CheckBox_TermsOfUse.Visible = 0
        Me.TextBox_ArgeeService.Visible = 0
        Try
            ' The timer is created only once, with its interval taken from PF. It is restarted on
            ' every visit because LoadStep stops it.
            If LoginCheckTimer Is Nothing Then
                LoginCheckTimer = New Timer
                LoginCheckTimer.Interval = PF.LoginCheckTimerInterval
                LoginCheckTimer.Enabled = True
            End If
            LoginCheckTimer.Start()
        Catch ex As Exception

        End Try
    End Sub
    ''' <summary>
    ''' Returns the server's result code as a string, where "0" means success. "" is returned when
    ''' the ID or password is blank or when an exception occurs before the token request. Any
    ''' existing token is released first, so each call starts a new session.
    ''' </summary>
    Private Function Login(ByVal inUserId As String, ByVal inUserPwd As String, Optional ByVal OTP As String = "") As String
        Login = ""
        Try
            If SAPI.IsConnected Then
                SAPI.API_ReleaseToken()
            End If
            If inUserId.Trim = "" Or inUserPwd.Trim = "" Then
                Exit Function
            End If
            Try
                SAPI.NowUserID = inUserId
                SAPI.NowUserPassword = inUserPwd
            Catch ex As Exception

            End Try
            PF.debugLog(PublicFunction.debugType.Log_Info, My.Application.Info.AssemblyName & " Login UserID:" & SAPI.NowUserID)
            Login = SAPI.API_RequestToken_New(OTP)
            ' Success clears the pending failure state and raises PF.LoginFlag.
            If Login.Trim = "0" Then
                LoginFailState = ""
                PF.LoginFlag = True
            Else
                ' Messages are shown only when a network is available. A server error is checked
                ' first. "504" means an OTP is required, and the OTP-failure message appears only
                ' when an OTP was already entered, so the first "504" simply reveals the OTP box.
                If My.Computer.Network.IsAvailable Then
                    If SAPI.RequestTokenServerError Then
                        PF.debugLog(PublicFunction.debugType.Log_Info, My.Application.Info.AssemblyName & " Login Server Error.")
                        MsgBox(PF.GetWording("Msg_NotConnection", True), , AP_Name)
                    ElseIf Login = "504" Then
                        PF.debugLog(PublicFunction.debugType.Log_Info, My.Application.Info.AssemblyName & " Login OTP Need.")
                        If OTP.Trim <> "" Then
                            MsgBox(PF.GetWording("otp.authfail", True), , AP_Name)
                        End If
                    Else
                        PF.debugLog(PublicFunction.debugType.Log_Info, My.Application.Info.AssemblyName & " Login UID/PWD Error.")
                        MsgBox(PF.GetWording("FormLogin_Label_Loginfail", True), , AP_Name)
                    End If
                End If
            End If

        Catch ex As Exception
            ' An exception is logged and swallowed, and Login keeps whatever value it already
            ' held.
            PF.debugLog(PublicFunction.debugType.Log_Info, My.Application.Info.AssemblyName & " Login Err:" & ex.Message)
        End Try
        ' Whenever a session is connected at the end, the service terms count as accepted.
        If SAPI.IsConnected Then
            PF.IsAgreeService = True
        End If
        Exit Function


    End Function
    ''' <summary>
    ''' In registration mode, each field label turns red while its input is invalid. In login mode,
    ''' all labels stay black.
    ''' </summary>
    Private Sub CheckLoginForm()
        If RadioButton_HadAccount.Checked Then
            Me.Label_Username.ForeColor = Color.Black
            Me.Label_Password.ForeColor = Color.Black
            Me.Label_Email.ForeColor = Color.Black
            Me.Label_EmailConfirm.ForeColor = Color.Black
        Else
            If TextBox_Username.Text.Length < 3 Then
                Me.Label_Username.ForeColor = Color.Red
            Else
                Me.Label_Username.ForeColor = Color.Black
            End If

            If TextBox_Password.Text.Length < 6 Then
                Me.Label_Password.ForeColor = Color.Red
            Else
                Me.Label_Password.ForeColor = Color.Black
            End If

            If TextBox_Email.Text.Trim.IndexOf("@") > 1 Then
                Dim idx As Integer = TextBox_Email.Text.Trim.IndexOf(".", TextBox_Email.Text.Trim.IndexOf("@"))
                If idx > 0 And idx < TextBox_Email.Text.Trim.Length - 1 Then
                    Me.Label_Email.ForeColor = Color.Black
                Else
                    Me.Label_Email.ForeColor = Color.Red
                End If
            Else
                Me.Label_Email.ForeColor = Color.Red
            End If
            If TextBox_Email.Text.Trim = TextBox_EmailConfirm.Text.Trim And TextBox_EmailConfirm.Text.Trim.Length > 0 Then
                Me.Label_EmailConfirm.ForeColor = Color.Black
            Else
                Me.Label_EmailConfirm.ForeColor = Color.Red
            End If
        End If
        Dim NextEnabled As Boolean = False

        If RadioButton_HadAccount.Checked Then
            If TextBox_Username.Text.Trim = "" Or TextBox_Password.Text.Trim = "" Then
                NextEnabled = False
            ElseIf TextBox_Username.Text.Trim.Length < 3 Then
                NextEnabled = False
            ElseIf TextBox_Password.Text.Trim.Length < 6 Then
                NextEnabled = False
            Else
                NextEnabled = True
            End If

        Else
            If TextBox_Username.Text.Trim = "" Or TextBox_Password.Text.Trim = "" Or TextBox_EmailConfirm.Text.Trim = "" Or TextBox_Email.Text.Trim = "" Then
                NextEnabled = False
            ElseIf TextBox_Email.Text.Trim <> TextBox_EmailConfirm.Text.Trim Then
                NextEnabled = False
            ElseIf TextBox_Username.Text.Trim.Length < 3 Then
                NextEnabled = False
            ElseIf TextBox_Password.Text.Trim.Length < 6 Then
                NextEnabled = False
            Else
                NextEnabled = True
            End If
        End If
        Try
            ' An OTP shorter than six characters after trimming marks both the OTP label and the
            ' OTP box red.
            TextBox_OTP.Text = TextBox_OTP.Text.Trim
            If TextBox_OTP.Text.Length < 6 Then
                Me.Label_OTP.ForeColor = Color.Red
                Me.TextBox_OTP.ForeColor = Color.Red
            Else
                Me.Label_OTP.ForeColor = Color.Black
                Me.TextBox_OTP.ForeColor = Color.Black
            End If
        Catch ex As Exception

        End Try


        ' Next is enabled exactly when the terms checkbox is ticked. ChangeLoginView ticks it for
        ' login, and it must be ticked by hand for registration.
        Me.PictureBox_Next.Enabled = CheckBox_TermsOfUse.Checked
        If Me.PictureBox_Next.Enabled Then
            Me.PictureBox_Next.Image = My.Resources.arrow_r
        Else
            Me.PictureBox_Next.Image = My.Resources.arrow_r_disable
        End If
    End Sub
    Private Sub CheckBox_TermsOfUse_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles CheckBox_TermsOfUse.CheckedChanged
        CheckLoginForm()
    End Sub
    ''' <summary>
    ''' Editing the username clears the last login failure, so an old OTP or lock state is not shown
    ''' again. KeyPress fires before the character is inserted, and the TextChanged handlers repeat
    ''' the check with the final text.
    ''' </summary>
    Private Sub TextBox_Username_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles TextBox_Username.KeyPress
        LoginFailState = ""
        CheckLoginForm()
    End Sub
    Private Sub TextBox_Password_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles TextBox_Password.KeyPress
        CheckLoginForm()
    End Sub
    ''' <summary>
    ''' Despite the handler's name, it is attached to the email-confirmation box.
    ''' </summary>
    Private Sub TextBox_PssswordConfirm_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles TextBox_EmailConfirm.KeyPress
        CheckLoginForm()
    End Sub
    Private Sub TextBox_Email_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles TextBox_Email.KeyPress
        CheckLoginForm()
    End Sub
    Private Sub TextBox_Username_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles TextBox_Username.TextChanged
        CheckLoginForm()
    End Sub
    Private Sub TextBox_Password_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles TextBox_Password.TextChanged
        CheckLoginForm()
    End Sub
    Private Sub TextBox_PssswordConfirm_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles TextBox_EmailConfirm.TextChanged
        CheckLoginForm()
    End Sub
    Private Sub TextBox_Email_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles TextBox_Email.TextChanged
        CheckLoginForm()
    End Sub
    ''' <summary>
    ''' Switching radio buttons raises CheckedChanged on both, so this pair of calls runs twice for
    ''' each switch.
    ''' </summary>
    Private Sub RadioButton_HadAccount_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles RadioButton_HadAccount.CheckedChanged
        ChangeLoginView()
        CheckLoginForm()
    End Sub
    Private Sub RadioButton_GetNewAccount_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles RadioButton_GetNewAccount.CheckedChanged
        ChangeLoginView()
        CheckLoginForm()
    End Sub
    ''' <summary>
    ''' Registration shows all four fields and unticks the terms checkbox, which the user must then
    ''' tick. Login hides and clears both email boxes and ticks the disabled terms checkbox, so Next
    ''' becomes available.
    ''' </summary>
    Private Sub ChangeLoginView()
        If RadioButton_GetNewAccount.Checked Then
            Me.Label_Username.Visible = 1
            Me.TextBox_Username.Visible = 1
            Me.Label_Password.Visible = 1
            Me.TextBox_Password.Visible = 1
            Me.Label_EmailConfirm.Visible = 1
            Me.TextBox_EmailConfirm.Visible = 1
            Me.Label_Email.Visible = 1
            Me.TextBox_Email.Visible = 1
            Me.CheckBox_TermsOfUse.Enabled = 1
            Me.CheckBox_TermsOfUse.Checked = 0
            Me.Label_OTP.Visible = False
            Me.TextBox_OTP.Visible = False
            Me.LinkLabel_LoginLock.Visible = False
            Me.LinkLabel_LoginLock.Visible = False

            Me.CheckBox_TermsOfUse.Visible = 1
            Me.TextBox_ArgeeService.Visible = 1
        End If
        If RadioButton_HadAccount.Checked Then
            Me.Label_Username.Visible = 1
            Me.TextBox_Username.Visible = 1
            Me.Label_Password.Visible = 1
            Me.TextBox_Password.Visible = 1
            Me.Label_EmailConfirm.Visible = 0
            Me.TextBox_EmailConfirm.Visible = 0
            Me.TextBox_EmailConfirm.Text = ""
            Me.Label_Email.Visible = 0
            Me.TextBox_Email.Visible = 0
            Me.TextBox_Email.Text = ""
            Me.CheckBox_TermsOfUse.Enabled = 0
            Me.CheckBox_TermsOfUse.Checked = 1
            Me.CheckBox_TermsOfUse.Visible = 0
            Me.TextBox_ArgeeService.Visible = 0
            ' After a failed login, the OTP controls and the lock link take over the positions of
            ' the hidden email rows.
            If LoginFailState <> "" Then
                Me.LinkLabel_LoginLock.Top = Me.Label_Email.Top
                Me.LinkLabel_LoginLock.Left = Me.Label_Email.Left
                LinkLabel_LoginLock.Width = 195
                LinkLabel_LoginLock.Height = 80
                Me.Label_OTP.Left = Me.Label_EmailConfirm.Left
                Me.Label_OTP.Top = Me.Label_EmailConfirm.Top
                Me.TextBox_OTP.Left = Me.TextBox_EmailConfirm.Left
                Me.TextBox_OTP.Top = Me.TextBox_EmailConfirm.Top


                ' "504" shows an empty OTP box. "505" and "508" show a link whose LinkData is a
                ' URL from the wording table. Any other code hides the OTP controls.
                If LoginFailState = "504" Then
                    Me.TextBox_OTP.Text = ""
                    Me.Label_OTP.Visible = True
                    Me.TextBox_OTP.Visible = True
                    Me.LinkLabel_LoginLock.Visible = False
                ElseIf LoginFailState = "505" Then
                    Me.LinkLabel_LoginLock.Links.Clear()
                    Me.LinkLabel_LoginLock.Text = PF.GetWording("otp.lockedup", True) & vbCrLf & PF.GetWording("otp.unlock", True)
                    Me.LinkLabel_LoginLock.Links.Add(0, Me.LinkLabel_LoginLock.Text.Length, PF.GetWording("URL_OTP_Unlock", True))
                    Me.Label_OTP.Visible = False
                    Me.TextBox_OTP.Visible = False
                    Me.LinkLabel_LoginLock.Visible = True
                ElseIf LoginFailState = "508" Then 'Captcha
                    Me.LinkLabel_LoginLock.Links.Clear()
                    Me.LinkLabel_LoginLock.Visible = True
                    Me.LinkLabel_LoginLock.Text = PF.GetWording("otp.captcha", True)
                    Me.LinkLabel_LoginLock.Links.Add(0, Me.LinkLabel_LoginLock.Text.Length, PF.GetWording("URL_Captcha_Unlock", True))
                    Me.Label_OTP.Visible = False
                    Me.TextBox_OTP.Visible = False
                    Me.LinkLabel_LoginLock.Visible = True
                Else
                    Me.Label_OTP.Visible = False
                    Me.TextBox_OTP.Visible = False
                End If
            End If
        End If
    End Sub

    Private Sub TextBox_OTP_KeyPress(sender As Object, e As System.Windows.Forms.KeyPressEventArgs) Handles TextBox_OTP.KeyPress
        CheckLoginForm()
    End Sub

    Private Sub TextBox_OTP_TextChanged(sender As System.Object, e As System.EventArgs) Handles TextBox_OTP.TextChanged
        CheckLoginForm()
    End Sub
    ''' <summary>
    ''' The form's new location is the screen cursor position plus m_o, which keeps the grabbed
    ''' point under the cursor. For example, a press at (30,10) gives m_o (-30,-10), and moving the
    ''' cursor to (500,300) places the form at (470,290).
    ''' </summary>
    Private Sub GoToMoblieWizard_MouseMove(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles MyBase.MouseMove
        Try
            If e.Button = Windows.Forms.MouseButtons.Left Then
                Dim MyOffset As Point = Windows.Forms.Control.MousePosition
                MyOffset.Offset(m_o.X, m_o.Y)
                Me.Location = MyOffset
            End If
        Catch ex As Exception

        End Try
    End Sub
    ''' <summary>
    ''' Same drag logic as the form's handler, for presses that start on the title picture.
    ''' </summary>
    Private Sub PictureBox_Title_MouseMove(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles PictureBox_Title.MouseMove
        Try
            If e.Button = Windows.Forms.MouseButtons.Left Then
                Dim MyOffset As Point = Windows.Forms.Control.MousePosition
                MyOffset.Offset(m_o.X, m_o.Y)
                Me.Location = MyOffset
            End If
        Catch ex As Exception

        End Try
    End Sub
    Private Sub _FormClosed(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosedEventArgs) Handles Me.FormClosed
        Try
            ' The login poll timer is no component of the form: stopped here, it ticks no more on the disposed form.
            If LoginCheckTimer IsNot Nothing Then LoginCheckTimer.Stop()
            Me.Dispose()
        Catch ex As Exception

        End Try
    End Sub
    Dim m_o As System.Drawing.Point
    ''' <summary>
    ''' Both set the drag offset: the negated cursor position within the form (the title picture
    ''' box sits at the form's top-left corner).
    ''' </summary>
    Private Sub GoToMoblieWizard_MouseDown(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs)
        m_o = New Point(-e.X, -e.Y)
    End Sub
    Private Sub PictureBox_Title_MouseDown(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs)
        m_o = New Point(-e.X, -e.Y)
    End Sub
    ''' <summary>
    ''' Shows the pressed close image, then closes with DialogResult.Cancel, which a ShowDialog
    ''' caller receives.
    ''' </summary>
    Private Sub PictureBox_Close_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles PictureBox_Close.Click

        Dim newIMG As System.Windows.Forms.PictureBox = Nothing
        Dim path As String = ""
        newIMG = Nothing
        If System.IO.File.Exists(path) Then
            Dim thisImage As System.Drawing.Image = System.Drawing.Image.FromFile(path)
            PictureBox_Close.Image = thisImage
        Else
            PictureBox_Close.Image = My.Resources.close_down
        End If

        Me.DialogResult = Windows.Forms.DialogResult.Cancel

        Me.Close()
    End Sub
    ''' <summary>
    ''' Puts back the normal close image.
    ''' </summary>
    Private Sub PictureBox_Close_MouseLeave(ByVal sender As Object, ByVal e As System.EventArgs)
        Dim newIMG As System.Windows.Forms.PictureBox = Nothing
        Dim path As String = ""

        newIMG = Nothing
        If System.IO.File.Exists(path) Then
            Dim thisImage As System.Drawing.Image = System.Drawing.Image.FromFile(path)
            PictureBox_Close.Image = thisImage
        Else
            PictureBox_Close.Image = My.Resources.close
        End If
    End Sub
    ''' <summary>
    ''' The hover, leave and press images change only while the button is enabled, so the disabled
    ''' arrow image is never replaced.
    ''' </summary>
    Private Sub PictureBox_Last_MouseMove(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles PictureBox_Last.MouseMove
        If Me.PictureBox_Last.Enabled Then

            Me.PictureBox_Last.Image = My.Resources.arrow_l_over

        End If
    End Sub
    Private Sub PictureBox_Last_MouseLeave(ByVal sender As Object, ByVal e As System.EventArgs) Handles PictureBox_Last.MouseLeave
        If Me.PictureBox_Last.Enabled Then

            Me.PictureBox_Last.Image = My.Resources.arrow_l

        End If
    End Sub
    Private Sub PictureBox_Last_MouseDown(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles PictureBox_Last.MouseDown
        If Me.PictureBox_Last.Enabled Then

            Me.PictureBox_Last.Image = My.Resources.arrow_l_down

        End If
    End Sub

    Private Sub PictureBox_Next_MouseMove(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles PictureBox_Next.MouseMove
        If Me.PictureBox_Next.Enabled Then


            Me.PictureBox_Next.Image = My.Resources.arrow_r_over

        End If
    End Sub
    Private Sub PictureBox_Next_MouseLeave(ByVal sender As Object, ByVal e As System.EventArgs) Handles PictureBox_Next.MouseLeave
        If Me.PictureBox_Next.Enabled Then

            Me.PictureBox_Next.Image = My.Resources.arrow_r

        End If
    End Sub
    Private Sub PictureBox_Next_MouseDown(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles PictureBox_Next.MouseDown
        If Me.PictureBox_Next.Enabled Then

            Me.PictureBox_Next.Image = My.Resources.arrow_r_down

        End If
    End Sub
    ''' <summary>
    ''' The current auto-account probe thread. RunAutoAccountCheckThread replaces it only after it
    ''' has finished.
    ''' </summary>
    Private CheckThread As System.Threading.Thread
    ''' <summary>
    ''' Probe result: -1 means unknown or failed, 0 means normal registration and 1 means auto
    ''' account. It is written on the probe thread and read on the UI thread by GetNewAccount and
    ''' LoadStep.
    ''' </summary>
    Public IsAutoAccount As Integer = -1
    Public AutoAccount_UID As String = ""
    Public AutoAccount_PWD As String = ""
    ''' <summary>
    ''' At most one probe runs at a time. While one is alive, the calling thread sleeps for one
    ''' second and returns. Background threads do not keep the process alive after the form's
    ''' application exits.
    ''' </summary>
    Private Sub RunAutoAccountCheckThread()
        If CheckThread Is Nothing Then
            CheckThread = New System.Threading.Thread(AddressOf CheckMBState)
            CheckThread.IsBackground = True
            CheckThread.Start()
        Else
            If CheckThread.IsAlive Then
                System.Threading.Thread.Sleep(1000)
                Exit Sub
            Else
                CheckThread = New System.Threading.Thread(AddressOf CheckMBState)
                CheckThread.IsBackground = True
                CheckThread.Start()
            End If
        End If

    End Sub
    ''' <summary>
    ''' Maps the self-activation state: 0 and 5 give -1, so GetNewAccount retries. 1 stores the
    ''' auto-account credentials. 2 to 4 give 0, which selects normal registration. Any other value,
    ''' or an exception, leaves IsAutoAccount unchanged.
    ''' </summary>
    Private Sub CheckMBState()
        Try
            Dim returnconnectValue As ServerAPI.SelfActivation_Return
            returnconnectValue = SAPI.API_SelfActivation()

            Select Case returnconnectValue.ReturnState
                Case 0 'Connect Error
                    IsAutoAccount = -1
                Case 1 'auto account(直接套用,無任何訊息)
                    IsAutoAccount = 1
                    AutoAccount_UID = returnconnectValue.Userid
                    AutoAccount_PWD = returnconnectValue.UserPwd
                Case 2 '權限不足(提必須更新程式)
                    IsAutoAccount = 0
                Case 3 '試用到期(強制導向機構申請)
                    IsAutoAccount = 0
                Case 4 '維護中
                    IsAutoAccount = 0
                Case 5 'Exception
                    IsAutoAccount = -1
            End Select
        Catch ex As Exception

        End Try
    End Sub

    ''' <summary>
    ''' The timer is stopped while the check runs. It restarts while either credential is missing or
    ''' the stored ID is an auto account. Once a real account is stored by any code, the app-links
    ''' page is shown and polling ends.
    ''' </summary>
    Private Sub LoginCheckTimer_Tick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles LoginCheckTimer.Tick
        LoginCheckTimer.Stop()
        If PF.USERID_Is_Null Or PF.userPassword_Is_Null Then
            LoginCheckTimer.Start()
        Else
            If PF.UserIdIsAutoAccount Then
                LoginCheckTimer.Start()
            Else
                Load_Step2()
                PF.SetFunctionWizardHadRun(RegKey_Name, AP_Name, "")
                PF.IsAgreeService = True
            End If

        End If
    End Sub

    ''' <summary>
    ''' LinkData holds the URL set in ChangeLoginView. A URL ending in "?v=" has PF's URL-encoded
    ''' authentication string appended before it is opened in the default browser.
    ''' </summary>
    Private Sub LinkLabel_LoginLock_LinkClicked(ByVal sender As Object, ByVal e As System.Windows.Forms.LinkLabelLinkClickedEventArgs) Handles LinkLabel_LoginLock.LinkClicked
        Try
            Dim myUrl As String = e.Link.LinkData
            If myUrl.EndsWith("?v=") Then
                myUrl = myUrl & PF.UrlEncodeWebAuthenString()
            End If
            System.Diagnostics.Process.Start(myUrl)
        Catch ex As Exception

        End Try

    End Sub

End Class
