' Backs the login flow with its shared types, a countdown label for the second MFA step and a
' hidden click counter that switches lab test mode. LoginWebView builds a Keycloak OpenID Connect
' authorization URL and trades the code that comes back for token and user info through a
' ServerAPI instance, which init or LoginWebView_Load must set before KeyCloak_OpenIDLogin runs.
' MainClass.Main loads PF, shows a MySyncFolderLoader window held in fs, and keeps pumping Windows
' messages until exitFlag turns False.
Imports weldeBex
Imports System.Web
Imports System.Windows.Forms
Imports System.Threading
Imports System.Runtime.InteropServices
Imports LidorSystems.IntegralUI.Lists
Imports Microsoft.VisualBasic.Logging
Imports System.Text
Imports WpfWebview2Test1
Imports LidorSystems.IntegralUI

Namespace EvbeRen
Partial Public Class LoginForm
    Inherits System.Windows.Forms.Form

#Region "FindWindow"
    Public Enum InternetOpenType
        INTERNET_OPEN_TYPE_PRECONFIG = 0
        INTERNET_OPEN_TYPE_DIRECT = 1
        INTERNET_OPEN_TYPE_PROXY = 3
    End Enum

    Public Structure INTERNET_PROXY_INFO
        Public Property dwAccessType As InternetOpenType
        Public Property lpszProxy As String
        Public Property lpszProxyBypass As String
    End Structure

#End Region

    ''' <summary>
    ''' Splits the seconds left until MFA2_TimeCount_time into fields; for 3725 s, iMin =
    ''' (3725-5)/60 = 62 and iHour = (62-2)/60 = 1, iMin becomes 2, giving "01:02:05", while 125 s
    ''' gives "02:05" with no hour part. At zero or below the label is cleared and the timer stops;
    ''' errors are ignored.
    ''' </summary>
    Private Sub Timer_MFA2_TimeCount_Tick(sender As Object, e As EventArgs) Handles Timer_MFA2_TimeCount.Tick
        Try
            Dim iCount As Integer = CInt(DateDiff(DateInterval.Second, Now, MFA2_TimeCount_time))
            If iCount > 0 Then
                Dim iMin As Integer = CInt((iCount - iCount Mod 60) / 60)
                Dim iHour As Integer = CInt((iMin - iMin Mod 60) / 60)

                If iHour > 0 Then
                    iMin = iMin - (iHour * 60)
                    Label_MFA2_TimeCount.Text = iHour.ToString("00") + ":" + iMin.ToString("00") + ":" + (iCount Mod 60).ToString("00")
                Else
                    Label_MFA2_TimeCount.Text = iMin.ToString("00") + ":" + (iCount Mod 60).ToString("00")
                End If
            Else
                Label_MFA2_TimeCount.Text = ""
                Me.Timer_MFA2_TimeCount.Stop()
                Timer_MFA2_TimeCount.Enabled = False
            End If
        Catch ex As System.Exception

        End Try
    End Sub

    ''' <summary>
    ''' Left clicks add one and any other button subtracts one, and the state is rechecked on every
    ''' click, so a net count of 11 or more turns the label black and sets lab test mode, and
    ''' dropping back to 10 clears it.
    ''' </summary>
    Private Sub Label_Version_MouseClick(sender As Object, e As MouseEventArgs) Handles Label_Version.MouseClick
        If e.Button = Windows.Forms.MouseButtons.Left Then
            LabTestModeCount = LabTestModeCount + 1
        Else
            LabTestModeCount = LabTestModeCount - 1
        End If
        If LabTestModeCount > 10 Then
            Label_Version.ForeColor = Color.Black
            PF.LabTestMode = True
        Else
            Label_Version.ForeColor = Color.White
            PF.LabTestMode = False
        End If
    End Sub

    Public Enum LoginStepType
        None
        BeforeLogin
        InputSG
        Login
        OpenIdLogin
        OpenIdReg
        OTP
        Captcha
        Captcha_BeforeLogin
        Captcha_Backup
        Captcha_BeforeLogin_Backup
        CreateAccount
        ForBRIVERIA
        SAMLLogin
        ChcekCountryYears
        EDM
        ConsentTerms
        PrivacyPolicy
        ForgotPassword
        MFA
        MFA2
    End Enum
    Public Structure MFA_TicketDelivery
        Dim status As String
        Dim UID As String
        Dim target As String
        Dim expiryDttmMillis As Long
        Dim reInitHintSeconds As Integer
    End Structure

#Region "Edu"
    Private Structure EduCaseOpenidLogin_Reyurn
        Dim status As String
        Dim returnXML As String
        Dim errorMSG As String
        Dim showAgain As Boolean
    End Structure

    Private Enum OPENID_Login_AT
        Login
        Reg
    End Enum

    Private Enum OPENID_LoginAction_Status
        OK
        RegFail
        Fail_RestMemberUserstate
        Fail_General
        Fail_Keycloak
    End Enum

    Private Structure OPENID_LoginAction_Return
        Dim status As OPENID_LoginAction_Status
        Dim SP_Return As ServerAPI.RestMemberLogin_Return
        Dim SG_Return As ServerAPI_AAA.RequestToken_Return
    End Structure

#End Region

End Class

Public Class LoginWebView

    Private isOK As Boolean = False

    Private Url_Keycloak As String = ""
    Private client_secret As String = ""
    Private client_ID As String = ""
    Private Url_redirect As String = ""
    Private inLoginType As ServerAPI.RestMember_Idp_Type = Nothing
    Private inGUID As String = ""

    Private SAPI As ServerAPI = Nothing

    Sub New()
    End Sub

    ''' <summary>
    ''' Copies the settings into fields; of the shown methods only KeyCloak_OpenIDLogin uses one of
    ''' them, SAPI.
    ''' </summary>
    Public Sub init(ByVal inUrl_Keycloak As String, ByVal inclient_secret As String, ByVal inclient_ID As String _
                    , ByVal inUrl_redirect As String, ByVal LoginType As ServerAPI.RestMember_Idp_Type, ByVal strGuid As String, ByRef inSAPI As ServerAPI)

        Url_Keycloak = inUrl_Keycloak
        client_secret = inclient_secret
        client_ID = inclient_ID
        Url_redirect = inUrl_redirect
        inLoginType = LoginType
        inGUID = strGuid
        SAPI = inSAPI
    End Sub

    ''' <summary>
    ''' Only redirect_uri is URL-encoded; state and client_id go in as given. For google the result
    ''' is base +
    ''' "/auth/realms/omnistor/protocol/openid-connect/auth?response_type=code&amp;scope=openid
    ''' profile
    ''' email&amp;kc_idp_hint=google&amp;redirect_uri=...&amp;state=...&amp;client_id=...&amp;prompt=select_account",
    ''' and idp values other than google or facebook add no hint.
    ''' </summary>
    Public Function GetKeycloakAuthUrl(ByVal Url_keycloak As String, ByVal idp As ServerAPI.RestMember_Idp_Type, ByVal state As String, ByVal inUrl_redirect As String, ByVal client_id As String)
        Dim Url As New System.Text.StringBuilder(Url_keycloak)
        Url.Append("/auth/realms/omnistor/protocol/openid-connect/auth?")
        Url.Append("response_type=code&scope=openid profile email")
        If idp = ServerAPI.RestMember_Idp_Type.google Then
            Url.Append("&kc_idp_hint=" + "google")
        ElseIf idp = ServerAPI.RestMember_Idp_Type.facebook Then
            Url.Append("&kc_idp_hint=" + "facebook")
        End If

        Url.Append("&redirect_uri=" + HttpUtility.UrlEncode(inUrl_redirect))
        Url.Append("&state=" + state)
        Url.Append("&client_id=" + client_id)
        Url.Append("&prompt=select_account")
        Return Url.ToString
    End Function


    ''' <summary>
    ''' Creates PF and SAPI only when they are still Nothing and swallows failures, so SAPI can stay
    ''' Nothing and the isFromPanel assignment is then skipped by the same catch.
    ''' </summary>
    Private Sub LoginWebView_Load()
        isOK = False

        Try
            If PF Is Nothing Then PF = PublicFunction.GetPF(200809170900, System.Windows.Forms.Application.StartupPath)
        Catch ex As Exception
        End Try

        Try
            If SAPI Is Nothing Then SAPI = ServerAPI.GetServerAPI(PF, False, "")
            SAPI.isFromPanel = True
        Catch ex As Exception

        End Try

    End Sub

#Region "Keycloak"
    Public Structure KeyCloak_OpenIDLogin_Return
        Dim status As String
        Dim ToeknInfo As ServerAPI.Keycloak_CodeToToken_SP_Return
        Dim UserInfo As ServerAPI.Keycloak_GetUserInfo_SP_Return
    End Structure

    ''' <summary>
    ''' Filled by KeyCloak_OpenIDLogin; being a structure, callers get a copy while this field keeps
    ''' the last result.
    ''' </summary>
    Public DialiogReturn As KeyCloak_OpenIDLogin_Return

    ''' <summary>
    ''' The user info request is made with whatever access token came back, even an empty one; only
    ''' a non-empty token yields status "0", otherwise "999".
    ''' </summary>
    Public Function KeyCloak_OpenIDLogin(ByVal urlKeycloak As String, ByVal KeycloakCode As String, ByVal client_ID As String, ByVal client_secret As String, ByVal inUrl_redirect As String) As KeyCloak_OpenIDLogin_Return
        DialiogReturn.ToeknInfo = SAPI.Keycloak_CodeToToken_AuthorizationCode_SP(urlKeycloak, KeycloakCode, client_ID, client_secret, inUrl_redirect)
        DialiogReturn.UserInfo = SAPI.Keycloak_GetUserInfo_SP(urlKeycloak, DialiogReturn.ToeknInfo.access_token)

        If Not String.IsNullOrEmpty(DialiogReturn.ToeknInfo.access_token) Then
            DialiogReturn.status = "0"
        Else
            DialiogReturn.status = "999"
        End If
        Return DialiogReturn
    End Function

#End Region


End Class

Public Module MainClass
    Private fs As MySyncFolderLoader
    Public Sub Main()
        Try
            PF = PublicFunction.GetPF(200809170900, System.Windows.Forms.Application.StartupPath)
        Catch ex As System.Exception

        End Try

        fs = New MySyncFolderLoader
        fs.Show()

        ' Returns at once if exitFlag is already False; otherwise polls every 100 ms, running
        ' DoEvents so the shown form stays responsive.
        While exitFlag
            System.Windows.Forms.Application.DoEvents()
            System.Threading.Thread.Sleep(100)
        End While
    End Sub
End Module


End Namespace
