Imports System.Collections.Specialized

Namespace EvbeRen
Partial Public Class LoginForm

    ''' <summary>
    ''' Routes a failed token request to the step or message its status calls for, as
    ''' LoginTimer_Tick does for the silent check: OTP, captcha (B with its validate ID), unlock,
    ''' MFA, consent terms (284) and privacy policy (285), the mail confirmation, else the
    ''' sign-in failure message.
    ''' </summary>
    Private Sub LoginFailHandle(ByVal inRTR As RequestToken_Return)
        Dim data As New NameValueCollection
        Select Case inRTR.RequestToken_Status
            Case ServerAPI_AAA.RequestTokenStatus.OTP
                Label_ReEnter.Visible = False
                ShowLoginStep(LoginStepType.OTP, Nothing)
            Case ServerAPI_AAA.RequestTokenStatus.Captcha, ServerAPI_AAA.RequestTokenStatus.CaptchaB
                data.Add("CaptchaURL", inRTR.Captcha_Url)
                If inRTR.RequestToken_Status = ServerAPI_AAA.RequestTokenStatus.CaptchaB Then
                    data.Add("CaptchaURL_B", inRTR.validateid)
                    data.Add("CaptchaURL_B_Had", inRTR.validateid)
                End If
                ShowLoginStep(LoginStepType.Captcha, data)
            Case ServerAPI_AAA.RequestTokenStatus.NeedUnlock
                Label_OPT_Lock.Visible = True
                LinkLabel_Unlock.Visible = True
            Case ServerAPI_AAA.RequestTokenStatus.AAA_MFA_check
                data.Add("MFA_ID", inRTR.validateid)
                data.Add("UID", If(String.IsNullOrEmpty(inRTR.UID), TextBox_ID.Text, inRTR.UID))
                ShowLoginStep(LoginStepType.MFA, data)
            Case ServerAPI_AAA.RequestTokenStatus.ConsentTermsNotUpdated
                ShowLoginStep(LoginStepType.ConsentTerms, Nothing)
            Case ServerAPI_AAA.RequestTokenStatus.PrivacyPolicyNotUpdated
                ShowLoginStep(LoginStepType.PrivacyPolicy, Nothing)
            Case ServerAPI_AAA.RequestTokenStatus.WaitCheckEmail
                Using f As New Form_ReSendEmail
                    f.ShowDialog()
                End Using
            Case ServerAPI_AAA.RequestTokenStatus.No_Network, ServerAPI_AAA.RequestTokenStatus.SG_Connection_Err, ServerAPI_AAA.RequestTokenStatus.GetServicegateway_Error
                MsgBox(PF.GetWording("connection_failed__please_try_again_later", True), MsgBoxStyle.OkOnly, Me.Text)
            Case Else
                If inRTR.status = "284" Then
                    ShowLoginStep(LoginStepType.ConsentTerms, Nothing)
                ElseIf inRTR.status = "285" Then
                    ShowLoginStep(LoginStepType.PrivacyPolicy, Nothing)
                Else
                    MsgBox(PF.GetWording("FormLogin_msg_Loginfail_IDandPW", True), MsgBoxStyle.OkOnly, Me.Text)
                End If
        End Select
    End Sub

    ''' <summary>
    ''' Runs the private cloud's OpenID sign-in page (OpenIDLoginUrl), following its redirects, and
    ''' cuts the reply XML out of the address between AWSSTART and AWSEND, as
    ''' WebBrowser_OpenID_Navigated does with the page's address.
    ''' </summary>
    Private Function EduCaseOpenidLogin() As EduCaseOpenidLogin_Reyurn
        Dim rv As New EduCaseOpenidLogin_Reyurn With {.status = "1", .returnXML = "", .errorMSG = ""}
        Try
            Dim url As String = OpenIDLoginUrl
            For i As Integer = 1 To 10
                Dim start As Integer = url.IndexOf("AWSSTART")
                If start >= 0 AndAlso url.IndexOf("AWSEND") > start AndAlso url.IndexOf("AWSSTART%23sAWSEND") < 0 Then
                    Dim urlXML As String = System.Web.HttpUtility.UrlDecode(url)
                    rv.returnXML = urlXML.Substring(urlXML.IndexOf("AWSSTART") + 8, urlXML.IndexOf("AWSEND") - urlXML.IndexOf("AWSSTART") - 8)
                    rv.status = "0"
                    Exit For
                End If
                Dim req As Net.HttpWebRequest = CType(Net.WebRequest.Create(url), Net.HttpWebRequest)
                req.AllowAutoRedirect = False
                Using resp As Net.HttpWebResponse = CType(req.GetResponse(), Net.HttpWebResponse)
                    If String.IsNullOrEmpty(resp.Headers("Location")) Then Exit For
                    url = New Uri(New Uri(url), resp.Headers("Location")).AbsoluteUri
                End Using
            Next
        Catch ex As Exception
            rv.errorMSG = ex.Message
        End Try
        Return rv
    End Function
End Class
End Namespace
