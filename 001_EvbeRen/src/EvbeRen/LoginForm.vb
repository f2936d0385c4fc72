' A Windows login form whose fields hold login state: credentials, OpenID/SAML URLs and flags, the
' current step, and MFA timing. The constructor builds the controls, and Dispose releases the
' component container before the base form is disposed.
Imports System.Data.OleDb
Imports LidorSystems.IntegralUI
Imports LidorSystems.IntegralUI.Lists.ListView
Imports System.Security.Permissions
Imports System.Windows.Forms
Imports Microsoft.Web.WebView2.WinForms
Imports Microsoft.Web.WebView2.Core
Imports System.Web
Namespace EvbeRen
Partial Public Class LoginForm
    Inherits System.Windows.Forms.Form

    Dim wmiSearcher As System.Management.ManagementObjectSearcher = Nothing
    Dim wmiObj As System.Management.ManagementObject = Nothing
    Dim IsASUSPC As Boolean = False
    Dim CloseFlag As Boolean = False
    Public OpenShowStepType As LoginStepType = LoginStepType.None 'UI流程類型
    Dim NowStep As LoginStepType = LoginStepType.None
    ''' <summary>
    ''' Non-generic Hashtable, so keys and values are Object and must be cast when read.
    ''' </summary>
    Dim list_countryYear As New Hashtable
    Dim firstLoadForm As Boolean = True 'for Resend Email Link

    ''' <summary>
    ''' Created with New, so it is never Nothing before first use.
    ''' </summary>
    Dim CountryInfoList As New weldeBex.ServerAPI.GetCountryInfoList_Return

    Dim SelPage As TabPage = Nothing

    Dim UID As String = ""
    Dim PWD As String = ""
    'OpenID  Start
    Dim URL_SAML_Login_SSO As String = ""
    Dim strstart As String = "AWSSTART" '字符串起始位置
    Dim strend As String = "AWSEND" '字符串截止位置
    Dim OpenIDLoginUrl As String = ""
    Dim Openid_Debug_Flag As Boolean = False
    Dim saml_flag As Boolean = True
    Dim isPrivateCloudHadpPsswordForget As Boolean = False
    Dim Url_keycloak As String = ""
    Dim Url_redirect As String = "asuscloudsync://openid/"
    Dim Url_redirect_omniutilsa As String = "https://sync-utils.example/omniutils/close.html?provider=google&url="
    Dim client_secret As String = ""
    Dim client_ID As String = ""
    Dim LoginRegByeOPENID As Boolean = False
    Dim LoginRegByeOPENID_USERID As String = ""
    Dim LoginRegByeOPENID_UID_existence As Boolean = False
    Dim LoginRegByeOPENID_IdpType As weldeBex.ServerAPI.RestMember_Idp_Type = weldeBex.ServerAPI.RestMember_Idp_Type.None

    Dim IdpType As weldeBex.ServerAPI.RestMember_Idp_Type = weldeBex.ServerAPI.RestMember_Idp_Type.None 'New OpenID

    'PCID2 /PC ID 需求
    Dim PCID2 As String = ""
    Dim OPENID_CheckServer_State As String = "" '不同的state流程
    ''' <summary>
    ''' Queue gives first-in, first-out order: integers come out in the order they were enqueued.
    ''' </summary>
    Dim OPENID_CheckServer_Q As New Queue(Of Integer) ' 有序队列 queue
    'MFA2.0 1025
    Dim MFA2_TimeCount_time As DateTime = New DateTime(1970, 1, 1)
    Dim LabTestModeCount As Integer = 0

    ''' <summary>
    ''' InitializeComponent must run first so the form's controls exist before any other code
    ''' touches them.
    ''' </summary>
    Public Sub New()
        InitializeComponent()
    End Sub

    <System.Diagnostics.DebuggerNonUserCode()>
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        ' Try/Finally makes MyBase.Dispose run even if disposing the components throws.
        Try
            ' Components are released only on an explicit Dispose (disposing True) and only if the
            ' container was created.
            If disposing AndAlso components IsNot Nothing Then
                components.Dispose()
            End If
        Finally
            MyBase.Dispose(disposing)
        End Try
    End Sub

End Class
End Namespace
