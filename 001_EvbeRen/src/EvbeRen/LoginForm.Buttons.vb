' Handles the login form's button, key, link and embedded-browser events, moving the wizard
' between steps through ShowLoginStep and finishing sign-in through Login. SSO entry cleans up the
' typed address with SSO_Fix_URL, asks the server whether SAML is enabled, and stores the login
' address in URL_SAML_Login_SSO, which WebBrowser_OpenID_OP later loads. Each Navigated event of
' the embedded browser runs WebBrowser_OpenID_OP, which takes a token from a hidden page field
' (SAML) or from marker text in the address (OpenID) and hands it to Login. Login requests a token
' through SAPI and, on success, closes the form with DialogResult.OK. The three image helpers
' choose button artwork from each button's Tag.
Imports System.Text
Imports weldeBex
Imports System.IO
Imports System.Collections.Specialized
Imports System.Web

Namespace EvbeRen
Partial Public Class LoginForm
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Option value passed to WinINet's InternetSetOption to end the browser session after a SAML
    ''' sign-in attempt, so the embedded browser starts over with a fresh session.
    ''' </summary>
    Const INTERNET_OPTION_END_BROWSER_SESSION As Integer = 42
    ''' <summary>
    ''' Called with a zero handle and no buffer, since this option carries no data.
    ''' </summary>
    <System.Runtime.InteropServices.DllImport("wininet.dll", SetLastError:=True, CharSet:=System.Runtime.InteropServices.CharSet.Auto)>
    Private Shared Function InternetSetOption(ByVal hInternet As IntPtr,
ByVal dwOption As Integer, ByVal lpBuffer As IntPtr,
ByVal dwBufferLength As Integer) As Boolean
    End Function

    ''' <summary>
    ''' Turns a registration status code into a message box. Listed codes map to fixed wording keys,
    ''' and an unlisted non-blank code is put into the generic failure text, so status "500"
    ''' replaces %value% with 500. A message box appears only when the result is not empty, so "0"
    ''' shows nothing.
    ''' </summary>
    Private Sub RegisterMsgbox(ByVal ReturnStatus As String)
        Dim logvalue As String = ""
        If ReturnStatus = "0" Then
        ElseIf ReturnStatus = "211" Then '空白
            logvalue = PF.GetWording("dialog_login_fail_empty_msg", True)
        ElseIf ReturnStatus = "213" Then '格式
            logvalue = PF.GetWording("Dialogue_not_valid_email_format", True)
        ElseIf ReturnStatus = "221" Then '空白
            logvalue = PF.GetWording("dialog_login_fail_empty_msg", True)
        ElseIf ReturnStatus = "231" Then '空白
            logvalue = PF.GetWording("dialog_login_fail_empty_msg", True)
        ElseIf ReturnStatus = "233" Then '格式
            logvalue = PF.GetWording("Dialogue_not_valid_email_format", True)
        ElseIf ReturnStatus = "234" Then 'Id重複
            logvalue = PF.GetWording("dialog_common_ID_repeat", True)
        Else
            If ReturnStatus.Trim = "" Then '回傳為空值
                ' The placeholder is removed in both its full-width and half-width bracket forms,
                ' so no empty brackets remain whichever form the wording uses.
                logvalue = PF.GetWording("Form_register_fail_with_identify", True).Replace("（%value%）", "") '原為半形 () 後來改成 （）
                logvalue = logvalue.Replace("(%value%)", "")
            Else
                logvalue = PF.GetWording("Form_register_fail_with_identify", True).Replace("%value%", ReturnStatus)
            End If
        End If

        If Not String.IsNullOrEmpty(logvalue) Then
            MsgBox(logvalue, MsgBoxStyle.OkOnly, Me.Text)
        End If
    End Sub

    Private Sub Button_Back_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button_Back.Click
        ShowLoginStep(LoginStepType.ChcekCountryYears, Nothing)
    End Sub

    ''' <summary>
    ''' Sets the first-run flag in PF and starts LoginTimer, so the rest of the start-up runs from
    ''' the timer's ticks, not from this handler.
    ''' </summary>
    Private Sub Button_StartAWS_Click(sender As Object, e As EventArgs) Handles Button_StartAWS.Click
        PF.OOBE_First_Had = True
        LoginTimer.Start()
    End Sub

    Private Sub TextBox_Password_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles TextBox_Password.KeyPress
        ' Enter submits. If the ID or password is blank after trimming, a message is shown and
        ' login stops; otherwise it signs in as the Login button does.
        If e.KeyChar = vbCr Then
            If TextBox_ID.Text.Trim = "" OrElse TextBox_Password.Text.Trim = "" Then
                MsgBox(PF.GetWording("FormLogin_msg_Loginfail_IDandPW", True), MsgBoxStyle.OkOnly, Me.Text)
                Exit Sub
            End If
            Button_Login_Action()
        End If
    End Sub

    ''' <summary>
    ''' A private client whose service gateway address is typed by the user goes back to InputSG to
    ''' enter it again. Every other case goes back to BeforeLogin.
    ''' </summary>
    Private Sub Button_Login_Back_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button_Login_Back.Click
        If PF.IsPrivateClient Then
            If PF.GetPrivateClientSG_Url_InputByUser Then
                ShowLoginStep(LoginStepType.InputSG, Nothing)
                Exit Sub
            End If
            ShowLoginStep(LoginStepType.BeforeLogin, Nothing)
        Else
            ShowLoginStep(LoginStepType.BeforeLogin, Nothing)
        End If
    End Sub

    ''' <summary>
    ''' Switches a button to its _2 image, chosen by its Tag. A Tag outside the five listed names
    ''' leaves the image unchanged. The three image helpers share this Tag-to-resource mapping and
    ''' differ only in the suffix (_2, _3, none).
    ''' </summary>
    Private Sub ChangeBtnToMouseOver(ByRef btn As Button)
        If btn.Tag = "btn_blue" Then
            btn.BackgroundImage = My.Resources.btn_blue_2
        ElseIf btn.Tag = "btn_gray" Then
            btn.BackgroundImage = My.Resources.btn_gray_2
        ElseIf btn.Tag = "btn_green" Then
            btn.BackgroundImage = My.Resources.btn_green_2
        ElseIf btn.Tag = "btn_blue2" Then
            btn.BackgroundImage = My.Resources.btn_blue2_2
        ElseIf btn.Tag = "btn_orange" Then
            btn.BackgroundImage = My.Resources.btn_orange_2
        End If
    End Sub
    ''' <summary>
    ''' Same Tag mapping, using the _3 images.
    ''' </summary>
    Private Sub ChangeBtnToMouseDone(ByRef btn As Button)
        If btn.Tag = "btn_blue" Then
            btn.BackgroundImage = My.Resources.btn_blue_3
        ElseIf btn.Tag = "btn_gray" Then
            btn.BackgroundImage = My.Resources.btn_gray_3
        ElseIf btn.Tag = "btn_green" Then
            btn.BackgroundImage = My.Resources.btn_green_3
        ElseIf btn.Tag = "btn_blue2" Then
            btn.BackgroundImage = My.Resources.btn_blue2_3
        ElseIf btn.Tag = "btn_orange" Then
            btn.BackgroundImage = My.Resources.btn_orange_3
        End If
    End Sub
    ''' <summary>
    ''' Restores the base image, with no suffix, for the same five Tags.
    ''' </summary>
    Private Sub ChangeBtnToMouseFirst(ByRef btn As Button)
        If btn.Tag = "btn_blue" Then
            btn.BackgroundImage = My.Resources.btn_blue
        ElseIf btn.Tag = "btn_gray" Then
            btn.BackgroundImage = My.Resources.btn_gray
        ElseIf btn.Tag = "btn_green" Then
            btn.BackgroundImage = My.Resources.btn_green
        ElseIf btn.Tag = "btn_blue2" Then
            btn.BackgroundImage = My.Resources.btn_blue2
        ElseIf btn.Tag = "btn_orange" Then
            btn.BackgroundImage = My.Resources.btn_orange
        End If
    End Sub

    ''' <summary>
    ''' Uses the sender's Tag as the name of another button anywhere on the form and clicks it, so
    ''' the Tag decides what Next does. Both navigation buttons are disabled during the click and
    ''' enabled again afterwards, even if the lookup or click fails, because every exception is
    ''' swallowed.
    ''' </summary>
    Private Sub Button_Op_Next_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button_Op_Next.Click
        Button_Op_Next.Enabled = False
        Button_Op_Back.Enabled = False
        Try
            Dim strTag As String = CType(sender, Button).Tag
            If Not String.IsNullOrEmpty(strTag) Then
                Try
                    Dim strShowInfo As Button = Nothing
                    ' An unmatched name returns Nothing, so the next assignment throws and the
                    ' inner Catch ends the action quietly.
                    strShowInfo = GetButtonByName(strTag, CType(Me, Control))
                    ' The target is emptied, shrunk to zero size and moved to Top 3000, then made
                    ' visible. PerformClick raises Click only for a visible, enabled button, so it
                    ' must be shown, while its size and position keep it out of sight.
                    strShowInfo.Text = ""
                    strShowInfo.Width = 0
                    strShowInfo.Height = 0
                    strShowInfo.Top = 3000
                    strShowInfo.Visible = True
                    strShowInfo.PerformClick()
                Catch ex As Exception
                End Try
            End If
        Catch ex As Exception
        End Try
        Button_Op_Next.Enabled = True
        Button_Op_Back.Enabled = True
    End Sub
    ''' <summary>
    ''' Mirror of Button_Op_Next_Click for the Back button, driven by the Back button's own Tag.
    ''' </summary>
    Private Sub Button_Op_Back_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button_Op_Back.Click
        Button_Op_Next.Enabled = False
        Button_Op_Back.Enabled = False
        Try
            Dim strTag As String = CType(sender, Button).Tag
            If Not String.IsNullOrEmpty(strTag) Then
                Try
                    Dim strShowInfo As Button = Nothing
                    strShowInfo = GetButtonByName(strTag, CType(Me, Control))
                    strShowInfo.Text = ""


                    strShowInfo.Width = 0
                    strShowInfo.Height = 0
                    strShowInfo.Top = 3000


                    strShowInfo.Visible = True

                    strShowInfo.PerformClick()
                Catch ex As Exception
                End Try
            End If
        Catch ex As Exception
        End Try
        Button_Op_Next.Enabled = True
        Button_Op_Back.Enabled = True
    End Sub

    ''' <summary>
    ''' Depth-first search of the control tree for a name, matched without regard to case. The first
    ''' hit ends the loop. A matching control that is not a Button fails the conversion to Button. A
    ''' failure inside one child's search is caught, so the search goes on with the next sibling.
    ''' </summary>
    Private Function GetButtonByName(ByVal BName As String, ByVal PC As Control) As Button
        Dim tmpret As Button = Nothing
        If PC.Name.ToLower = BName.ToLower Then
            tmpret = PC
        ElseIf PC.Controls.Count > 0 Then
            For Each CL As Control In PC.Controls
                Try
                    tmpret = GetButtonByName(BName, CL)
                    If tmpret IsNot Nothing Then Exit For
                Catch ex As Exception
                End Try
            Next
        End If
        Return tmpret
    End Function

    ''' <summary>
    ''' Keeps the two radio buttons opposite. Setting the other button's Checked raises its
    ''' CheckedChanged, which gives this button the value it already has. No further event fires, so
    ''' the pair settles after one round, though the styling may run twice.
    ''' </summary>
    Private Sub RadioButton_HadID_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles RadioButton_HadID.CheckedChanged
        If RadioButton_HadID.Checked Then
            RadioButton_NotHave.Checked = False
        Else
            RadioButton_NotHave.Checked = True
        End If
        Change_BeforeLogin_ShowStatus()
    End Sub

    Private Sub RadioButton_NotHave_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles RadioButton_NotHave.CheckedChanged
        If RadioButton_NotHave.Checked Then
            RadioButton_HadID.Checked = False
        Else
            RadioButton_HadID.Checked = True
        End If
        Change_BeforeLogin_ShowStatus()
    End Sub
    ''' <summary>
    ''' Highlights the chosen option. Its label gets the darker blue and its panel the bg_blue
    ''' image, while the other option gets the lighter blue and no background.
    ''' </summary>
    Private Sub Change_BeforeLogin_ShowStatus()
        If RadioButton_HadID.Checked Then
            RadioButton_HadID.ForeColor = ColorTranslator.FromHtml("#3e72ba")
            RadioButton_NotHave.ForeColor = ColorTranslator.FromHtml("#4c8be2")

            Panel_HadID.BackgroundImage = My.Resources.bg_blue
            Panel_NotHave.BackgroundImage = Nothing
        Else
            RadioButton_HadID.ForeColor = ColorTranslator.FromHtml("#4c8be2")
            RadioButton_NotHave.ForeColor = ColorTranslator.FromHtml("#3e72ba")

            Panel_HadID.BackgroundImage = Nothing
            Panel_NotHave.BackgroundImage = My.Resources.bg_blue
        End If
    End Sub
    Private Sub Button_BeforeLogin_Back_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button_BeforeLogin_Back.Click
        ShowLoginStep(LoginStepType.ForBRIVERIA, Nothing)
    End Sub
    ''' <summary>
    ''' Both choices clear LoginRegByeOPENID. An existing ID goes to the Login step; no ID goes to
    ''' the country and age check that comes before account creation.
    ''' </summary>
    Private Sub Button_BeforeLogin_Next_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button_BeforeLogin_Next.Click
        If RadioButton_HadID.Checked Then
            LoginRegByeOPENID = False
            ShowLoginStep(LoginStepType.Login, Nothing)
        Else
            LoginRegByeOPENID = False
            ShowLoginStep(LoginStepType.ChcekCountryYears, Nothing)
        End If
    End Sub

    Private Sub Label_VIBE_LinkClicked(sender As Object, e As LinkLabelLinkClickedEventArgs)
        ShowLoginStep(LoginStepType.Login, Nothing)
    End Sub

    ''' <summary>
    ''' Shows the help text as a tooltip next to the icon.
    ''' </summary>
    Private Sub PictureBox_AWSID_Help_Click(sender As Object, e As EventArgs) Handles PictureBox_AWSID_Help.Click
        ToolTip1.Show(PF.GetWording("Guide_stepLogin_username_whatis", True), PictureBox_AWSID_Help)
    End Sub

    ''' <summary>
    ''' Enter in the captcha or OTP box submits that step, like Enter in the password box.
    ''' </summary>
    Private Sub TextBox_Captcha_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles TextBox_Captcha.KeyPress
        If e.KeyChar = vbCr Then
            Captcha_Login()
        End If
    End Sub

    Private Sub TextBox_OTP_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles TextBox_OTP.KeyPress
        If e.KeyChar = vbCr Then
            OTP_Login()
        End If
    End Sub

    ''' <summary>
    ''' FromStep tells the OpenIdLogin step which step opened it. The SSO path passes SAMLLogin
    ''' instead.
    ''' </summary>
    Private Sub Button_OpenIDLogin_Click(sender As Object, e As EventArgs) Handles Button_OpenIDLogin.Click
        Dim aqs = New NameValueCollection
        aqs.Add("FromStep", "Login")
        ShowLoginStep(LoginStepType.OpenIdLogin, aqs)
    End Sub

    Private Sub LinkLabel_GoToSSO_LinkClicked(sender As Object, e As LinkLabelLinkClickedEventArgs) Handles LinkLabel_InputSG_GoToSSO.LinkClicked
        ShowLoginStep(LoginStepType.SAMLLogin, Nothing)
    End Sub

    ''' <summary>
    ''' Cleans up the typed SSO address, builds the SAML login address from it, and asks the server
    ''' whether SAML is enabled before moving on.
    ''' </summary>
    Private Sub Button_SSO_GO_Click(sender As Object, e As EventArgs) Handles Button_SSO_GO.Click
        TextBox_SAML_Login_SSO.Text = SSO_Fix_URL(TextBox_SAML_Login_SSO.Text)
        PF.debugLog2("LoginForm", "SSO URL:" & TextBox_SAML_Login_SSO.Text)
        Dim IdxSlash1 = TextBox_SAML_Login_SSO.Text.IndexOf("/")
        Dim IdxSlash2 = TextBox_SAML_Login_SSO.Text.IndexOf("/", IdxSlash1 + 1)
        Dim IdxSlash3 = TextBox_SAML_Login_SSO.Text.IndexOf("/", IdxSlash2 + 1)
        If (IdxSlash3 > IdxSlash2 AndAlso IdxSlash2 > IdxSlash1) Then
            If (TextBox_SAML_Login_SSO.Text.Length > IdxSlash3 + 1) Then
                URL_SAML_Login_SSO = TextBox_SAML_Login_SSO.Text.Substring(0, IdxSlash3) & "/sg/saml/login"
            Else
                URL_SAML_Login_SSO = TextBox_SAML_Login_SSO.Text & "sg/saml/login"
            End If
        Else
            URL_SAML_Login_SSO = TextBox_SAML_Login_SSO.Text & "/sg/saml/login"
        End If

        Dim client As New System.Net.WebClient()
        Dim downloadString As String = ""

        PF.debugLog2("LoginForm", "SSO URL1:" & URL_SAML_Login_SSO)

        ' The enabled check uses the same address with /sg/saml/enabled plus the relay state from
        ' PF.GetRelayState. Any failure leaves downloadString empty, which later counts as
        ' disabled.
        Try
            downloadString =
                client.DownloadString(URL_SAML_Login_SSO.Replace("/sg/saml/login", "/sg/saml/enabled") & PF.GetRelayState(TextBox_SAML_Login_SSO.Text))
        Catch webEx As System.Net.WebException
            ' On an HTTP 403 the response body is read. A body that does not start with ">1300<"
            ' copies PF.ClientVersion into PF.PC_Client_Need_Update. Other errors are ignored.
            If webEx.Status = System.Net.WebExceptionStatus.ProtocolError AndAlso
                webEx.Response IsNot Nothing Then
                Dim errorResp As System.Net.HttpWebResponse = CType(webEx.Response, System.Net.HttpWebResponse)
                If errorResp.StatusCode = System.Net.HttpStatusCode.Forbidden Then
                    Dim reader As IO.StreamReader = New IO.StreamReader(errorResp.GetResponseStream, System.Text.Encoding.GetEncoding("utf-8"))
                    Dim ErrString As String = reader.ReadToEnd
                    reader.Close()
                    If ErrString.IndexOf(">1300<") = 0 Then
                    Else
                        PF.PC_Client_Need_Update = PF.ClientVersion
                    End If
                End If
            End If
        Catch ex As Exception
        End Try
        PF.debugLog2("LoginForm", "SSO URL enabled:" & downloadString)
        Dim reply As Boolean = True

        ' Only a body that reads "true" after trimming and lower-casing enables SSO. An empty body
        ' or any other text leads to the unavailable message.
        If String.IsNullOrEmpty(downloadString) Then
            reply = False
        ElseIf (downloadString.Trim.ToLower = "true") Then
            reply = True
        Else
            reply = False
        End If

        If reply Then
            ' When remembering is ticked, only the host is kept: the scheme is stripped from the
            ' lower-cased address and everything from the first slash is dropped.
            If CheckBox_SAML_URL_REM.Checked Then
                Dim tmp As String = URL_SAML_Login_SSO.ToLower.Replace("https://", "")
                tmp = tmp.Split("/"c)(0)
                PF.Get_SAML_URL_Rem = True
                PF.Get_SAML_URL = tmp

            Else
                PF.Get_SAML_URL_Rem = False
                PF.Get_SAML_URL = ""
            End If

            PF.debugLog2("LoginForm", "SSO URL 2:" & PF.Get_SAML_URL)

            Dim aqs = New NameValueCollection
            aqs.Add("FromStep", "SAMLLogin")
            ShowLoginStep(LoginStepType.OpenIdLogin, aqs)
        Else
            MsgBox(PF.GetWording("SSO_unavailable", True), MsgBoxStyle.OkOnly, Me.Text)
        End If
    End Sub
    Private Function SSO_Fix_URL(inURL As String) As String
        '完成 1完成 http -> https 2完成 去除前導非英文數目字 3完成 補上https:// 4完成 去除最後的/

        Dim tmpRet As String = inURL
        If tmpRet.ToLower.StartsWith("https://") Then
        ElseIf tmpRet.ToLower.StartsWith("http://") Then
            tmpRet = "https://" & tmpRet.Substring(7)
        Else
            Do Until tmpRet.Length = 0 OrElse Char.IsLetterOrDigit(CChar(tmpRet.Substring(0, 1)))
                tmpRet = tmpRet.Substring(1)
            Loop
            tmpRet = "https://" & tmpRet
        End If
        If tmpRet.EndsWith("/") Then
            tmpRet = tmpRet.Substring(0, tmpRet.Length - 1)
        End If
        Return tmpRet
    End Function

    Private Sub Button_SSO_BACK_Click(sender As Object, e As EventArgs) Handles Button_SSO_BACK.Click
        ShowLoginStep(LoginStepType.InputSG, Nothing)
    End Sub

    ''' <summary>
    ''' Runs on every navigation of the embedded browser. In SAML mode, the first call after
    ''' saml_flag is set loads the SAML login page and clears the flag; later calls look for a
    ''' hidden tokenInfo field in the loaded page. In OpenID mode it reads the current address
    ''' instead. In both modes a token that is found goes to Login, and a failed Login reloads the
    ''' starting page so the user can try again.
    ''' </summary>
    Private Sub WebBrowser_OpenID_OP(ByVal inFunction As String)
        If PF.GetPrivateClient_ShowSAML Then
            PF.NATT_LoginMode = 4
            If saml_flag Then
                WebBrowser_OpenID.Navigate(URL_SAML_Login_SSO & PF.GetRelayState(TextBox_SAML_Login_SSO.Text))
                WebBrowser_OpenID.Visible = True
                saml_flag = False
            Else
                Dim url As String = ""
                ' Without a tokenInfo field, url stays empty and this navigation does nothing
                ' more.
                If WebBrowser_OpenID.DocumentText.IndexOf("<input type=""hidden"" name=""tokenInfo"" value=") < 0 Then
                Else
                    Dim htmlstr As String = WebBrowser_OpenID.DocumentText
                    ' Cuts the page text down to the value attribute after the tokenInfo name and
                    ' keeps the text up to the closing quote.
                    htmlstr = htmlstr.Substring(htmlstr.IndexOf("name=""tokenInfo""") + 15)
                    htmlstr = htmlstr.Substring(htmlstr.IndexOf("value=""") + 7)
                    htmlstr = htmlstr.Substring(0, htmlstr.IndexOf(""""))
                    ' The value is base64url. "_" and "-" are mapped back to "/" and "+", and
                    ' padding is restored from the length: a length of 10 (10 mod 4 = 2) gets "=="
                    ' to reach 12, and a length of 11 gets "=". The decoded bytes are read as
                    ' ASCII text and used as the request token.
                    Dim s As String = htmlstr.Replace("_"c, "/"c).Replace("-"c, "+"c) 'key
                    Select Case htmlstr.Length Mod 4
                        Case 2
                            s = s & "=="
                            Exit Select
                        Case 3
                            s = s & "="
                            Exit Select
                    End Select
                    Dim tbts = Convert.FromBase64String(s)
                    Dim ts = System.Text.Encoding.ASCII.GetString(tbts)
                    url = ts
                    PF.SSO_LoginInSAML = True
                End If
                If Not String.IsNullOrEmpty(url) Then
                    ' Success and failure both end the WinINet browser session. A failure also
                    ' clears PF.SSO_LoginInSAML, reports the failure and reloads the SAML login
                    ' page.
                    If (Login(url, True)) Then
                        WebBrowser_OpenID.Stop()
                        InternetSetOption(IntPtr.Zero, INTERNET_OPTION_END_BROWSER_SESSION, IntPtr.Zero, 0)
                    Else
                        PF.SSO_LoginInSAML = False
                        WebBrowser_OpenID.Stop()
                        MsgBox(PF.GetWording("FormLogin_Label_Loginfail", True), MsgBoxStyle.OkOnly, Me.Text)
                        InternetSetOption(IntPtr.Zero, INTERNET_OPTION_END_BROWSER_SESSION, IntPtr.Zero, 0)
                        WebBrowser_OpenID.Navigate(URL_SAML_Login_SSO & PF.GetRelayState(TextBox_SAML_Login_SSO.Text))
                        WebBrowser_OpenID.Visible = True
                    End If
                End If
            End If
        Else
            PF.NATT_LoginMode = 5
            If (Openid_Debug_Flag) Then
                PF.debugLog2("LoginForm", "WebBrowser_OpenID " & inFunction & " url 1:" & (WebBrowser_OpenID.Url.AbsoluteUri))
            End If
            ' The address is URL-decoded before the marker search. Both strstart and strend must
            ' appear after position 0, and an address that still holds the literal placeholder
            ' text tested here is skipped.
            Dim strurl As String = System.Web.HttpUtility.UrlDecode(WebBrowser_OpenID.Url.AbsoluteUri)

            If (Openid_Debug_Flag) Then
                PF.debugLog2("LoginForm", "WebBrowser_OpenID " & inFunction & " url 2:" & strurl)
            End If

            If (strurl.IndexOf(strstart) > 0 AndAlso strurl.IndexOf(strend) > 0 AndAlso strurl.IndexOf("AWSSTART%23sAWSEND") < 0) Then
                WebBrowser_OpenID.Visible = False
                If (Openid_Debug_Flag) Then
                    PF.debugLog2("LoginForm", "WebBrowser_OpenID urlXML 1:" & (WebBrowser_OpenID.Url.AbsoluteUri))
                End If

                ' Processes pending messages so the hidden browser's address is up to date before
                ' it is read again.
                Application.DoEvents()
                Dim urlXML As String = System.Web.HttpUtility.UrlDecode(WebBrowser_OpenID.Url.AbsoluteUri)
                If (Openid_Debug_Flag) Then
                    PF.debugLog2("LoginForm", "WebBrowser_OpenID urlXML 2:" & (urlXML))
                End If

                ' Keeps the text between strstart and strend, removes any "</featurelist>" tag,
                ' and passes the rest to Login as the request token.
                urlXML = urlXML.Substring(urlXML.IndexOf(strstart) + strstart.Length)
                If (Openid_Debug_Flag) Then
                    PF.debugLog2("LoginForm", "WebBrowser_OpenID urlXML 3:" & (urlXML))
                End If

                urlXML = urlXML.Substring(0, urlXML.IndexOf(strend))
                If (Openid_Debug_Flag) Then
                    PF.debugLog2("LoginForm", "WebBrowser_OpenID urlXML 4:" & (urlXML))
                End If

                urlXML = urlXML.Replace("</featurelist>", "")
                If (Openid_Debug_Flag) Then
                    PF.debugLog2("LoginForm", "WebBrowser_OpenID urlXML:" & (urlXML))
                End If
                ' On failure the OpenID page is loaded again and shown.
                If Not (Login(urlXML, True)) Then
                    WebBrowser_OpenID.Navigate(OpenIDLoginUrl)
                    WebBrowser_OpenID.Visible = True
                End If
            End If
        End If

    End Sub

    Private Sub WebBrowser_OpenID_Navigated(sender As Object, e As WebBrowserNavigatedEventArgs) Handles WebBrowser_OpenID.Navigated
        WebBrowser_OpenID_OP(NameOf(WebBrowser_OpenID_Navigated))
    End Sub

    ''' <summary>
    ''' Requests a token with SAPI.API_RequestToken4 and stores the result in RTR. In SAML mode, the
    ''' typed address plus "/sg/" is first written to the gateway settings and to
    ''' SAPI.ServiceGatewayURL so the request goes there. On success the form closes with
    ''' DialogResult.OK. On failure, a private client in SAML mode has its gateway address cleared,
    ''' and PF.RegkeyServiceGatewayURL too unless PF.Get_SG_URL_Rem is set. Returns True only on
    ''' success.
    ''' </summary>
    Private Function Login(strRequestToken As String, userOP As Boolean) As Boolean
        Me.Cursor = Cursors.WaitCursor
        Dim Ret As Boolean = True
        If PF.GetPrivateClient_ShowSAML Then
            PF.PrivateClientUserInputSG_Url = TextBox_SAML_Login_SSO.Text.Trim & "/sg/"
            PF.RegkeyServiceGatewayURL = TextBox_SAML_Login_SSO.Text.Trim & "/sg/"
            SAPI.ServiceGatewayURL = PF.PrivateClientUserInputSG_Url
        End If
        TokenWatcher_Init()
        RTR = SAPI.API_RequestToken4(strRequestToken, userOP)
        If RTR.RequestToken_Status = weldeBex.ServerAPI_AAA.RequestTokenStatus.RequestToken_OK Then
            If Not PF.IsPrivateClient Then
                ' Non-private clients keep polling API_GetInfo here until Package_isemailconfirmed
                ' is non-zero, pausing between calls; closing the form meanwhile ends the wait
                ' without logging in.
                While SAPI.Package_isemailconfirmed = 0
                    SAPI.API_GetInfo()
                    Application.DoEvents()
                    If Me.IsDisposed OrElse Not Me.Visible OrElse Me.DialogResult <> DialogResult.None Then Return False
                    System.Threading.Thread.Sleep(1000)
                End While
            End If
            ' CloseFlag is set before Me.Close, so it is already True when the form's closing
            ' events run.
            CloseFlag = True
            Button_Login.Enabled = True
            Me.Cursor = Cursors.Default
            Me.DialogResult = System.Windows.Forms.DialogResult.OK
            Me.Close()
        Else
            If PF.IsPrivateClient Then
                If PF.GetPrivateClient_ShowSAML Then
                    PF.PrivateClientUserInputSG_Url = ""
                    If Not PF.Get_SG_URL_Rem Then
                        PF.RegkeyServiceGatewayURL = ""
                    End If
                    SAPI.ServiceGatewayURL = PF.PrivateClientUserInputSG_Url
                End If
            End If
            Me.Cursor = Cursors.Default
            Ret = False
        End If
        ' Reached on both outcomes of the token request, but not on the early return during the
        ' email-confirmation wait.
        PF.CreateMySyncFolderShortcut = False
        Me.Cursor = Cursors.Default
        Return Ret
    End Function

    ''' <summary>
    ''' A link without string data leaves url empty, and that empty value is still passed to
    ''' OpenUrl.
    ''' </summary>
    Private Sub LinkLabel_login_eula_LinkClicked(sender As Object, e As LinkLabelLinkClickedEventArgs) Handles LinkLabel_OpenIdReg_EULA.LinkClicked
        Dim url As String = ""
        Try
            url = CType(e.Link.LinkData, String)
        Catch ex As Exception
        End Try
        OpenUrl(url, False)
    End Sub

    ''' <summary>
    ''' Reads the age limit for the chosen country from list_countryYear, whose entry holds the
    ''' limit after "_". A missing entry or a bad number leaves 0, which skips the age check.
    ''' Otherwise the birth date in the picker must be at least that many years back, compared by
    ''' year, then month, then day.
    ''' </summary>
    Private Sub Button_CountryYears_Next_Click(sender As Object, e As EventArgs) Handles Button_CountryYears_Next.Click
        Dim iCountryYear As Integer = 0
        Try
            Dim tmpCy As String = list_countryYear(ComboBox_CountryYears_Country.Text)
            iCountryYear = tmpCy.Split("_"c)(1)
        Catch ex As Exception
        End Try
        If iCountryYear = 0 Then
            ShowLoginStep(LoginStepType.CreateAccount, Nothing)
        Else
            ' With a limit of 13: a year difference above 13 passes. A difference of exactly 13
            ' passes only if this month is past the birth month, or it is the birth month and
            ' today's day is at or past the birth day. Anything less shows the age_requirement
            ' message and stays on this step.
            If (Now.Year - DateTimePicker_CountryYears_Years.Value.Year) > iCountryYear Then
                ShowLoginStep(LoginStepType.CreateAccount, Nothing)
            ElseIf (Now.Year - DateTimePicker_CountryYears_Years.Value.Year) = iCountryYear Then
                If (Now.Month > DateTimePicker_CountryYears_Years.Value.Month) Then
                    ShowLoginStep(LoginStepType.CreateAccount, Nothing)
                ElseIf (Now.Month = DateTimePicker_CountryYears_Years.Value.Month) Then
                    If (Now.Day >= DateTimePicker_CountryYears_Years.Value.Day) Then
                        ShowLoginStep(LoginStepType.CreateAccount, Nothing)
                    Else
                        If (MsgBox(PF.GetWording("age_requirement", True), MsgBoxStyle.OkOnly, Me.Text) = MsgBoxResult.Yes) Then
                        End If
                    End If
                Else
                    If (MsgBox(PF.GetWording("age_requirement", True), MsgBoxStyle.OkOnly, Me.Text) = MsgBoxResult.Yes) Then
                    End If
                End If
            Else
                If (MsgBox(PF.GetWording("age_requirement", True), MsgBoxStyle.OkOnly, Me.Text) = MsgBoxResult.Yes) Then
                End If
            End If
        End If
    End Sub

    Private Sub Button_CountryYears_Back_Click(sender As Object, e As EventArgs) Handles Button_CountryYears_Back.Click
        ShowLoginStep(LoginStepType.BeforeLogin, Nothing)
    End Sub

    Private Sub Button_EDM_BACK_Click(sender As Object, e As EventArgs) Handles Button_EDM_BACK.Click
        ShowLoginStep(LoginStepType.CreateAccount, Nothing)
    End Sub

End Class
End Namespace
