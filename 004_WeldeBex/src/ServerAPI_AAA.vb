''' <summary>
''' Result of a token request (requesttoken / obtaintoken). A module, so that ServerAPI uses its
''' types unqualified and the client can name them as ServerAPI_AAA.X.
''' </summary>
Public Module ServerAPI_AAA

    ''' <summary>
    ''' OK is 0, so callers may test success as "= 0". The other names the client uses for one
    ''' outcome are aliases of the value ServerAPI sets.
    ''' </summary>
    Public Enum RequestTokenStatus
        OK = 0
        Success = OK
        RequestToken_OK = OK
        None = 1
        No_Network
        No_UID_Or_PWD
        Regkey_UID_Or_PWD_Decrypt_Fail
        RequestToken_Error
        RequestToken_Fail
        Fail = RequestToken_Fail
        RequestToken_LoginFail
        RequestToken_OTPLock
        NeedUnlock = RequestToken_OTPLock
        GetServicegateway_Error
        GetServicegateway_LoginFail
        GetServicegateway_null
        SG_Connection_Err
        WaitCheckEmail
        ConsentTermsNotUpdated
        PrivacyPolicyNotUpdated
        PasswordNeedReset
        PasswordTimeout
        Need_OTP
        OTP = Need_OTP
        Need_Captcha
        Captcha = Need_Captcha
        Need_Captcha_Before
        CaptchaB = Need_Captcha_Before
        AAA_MFA_check
        AAA_Error_Status_41
        AAA_Error_Status_42
        OpenID_Regist_Page
        UnBind_Logout
        LoginFail_General
        LoginFail_NOEnterYet
        LoginFail_Del
        LoginFail_BinduserFail
        LoginFail_BinduserFail2
        LoginFail_PasswordEmpty
        LoginFail_PasswordErr
        LoginFail_PasswordExpired
        LoginFail_PasswordExpired2
        LoginFail_PasswordForm
        LoginFail_PasswordFormatError_s
        LoginFail_PasswordLengthError
        LoginFail_PasswordTooLong
        LoginFail_PasswordTooShort
        LoginFail_Username_format
        LoginFail_Username_short
        PrivateStatus290
        PrivateStatus411
        PrivateStatus412
        PrivateStatus501
        PrivateStatus1525
        PrivateStatus152e
        PrivateStatus1530
        PrivateStatus1531
        PrivateStatus1532
        PrivateStatus1533
        PrivateStatus1701
        PrivateStatus1773
        PrivateStatus1775
        PrivateStatus4901
        PrivateStatus4902
        PrivateStatus9999
        _request_token_error_from_server__case3_captcha
        _request_token_error_from_server__case4_captcha
        _request_token_exception
    End Enum

    Public Structure RequestToken_Return
        Public RequestToken_Status As RequestTokenStatus
        ''' <summary>The server's &lt;status&gt; text; "" when no reply was parsed.</summary>
        Public status As String
        Public token As String
        Public UID As String
        Public Captcha_Url As String
        Public validateid As String
        Public Package_Name As String
        Public Package_capacity As Long
        Public Package_ExpireDate As String
    End Structure

End Module
