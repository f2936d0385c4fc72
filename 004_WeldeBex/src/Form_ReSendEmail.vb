''' <summary>
''' A dialog that asks the server to resend a registration email. The caller fills the public text
''' fields, Email and SAPI before showing it. Load copies the captions onto the controls. The resend
''' button reports success or failure in a message box, and the OK button closes with
''' DialogResult.OK.
''' </summary>
Public Class Form_ReSendEmail
    Public strTitle As String = ""
    Public strText As String = ""
    Public strSendEmail As String = ""
    Public strOK As String = ""
    Public Email As String = ""
    Public EmailHadSend As String = ""
    Public EmailHadSendFail As String = ""
    ''' <summary>
    ''' Must be set before the resend button is clicked, because it is used without a null check.
    ''' </summary>
    Public SAPI As ServerAPI

    Private Sub Form_ReSendEmail_FormClosing(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosingEventArgs) Handles Me.FormClosing
        ' Any close other than the OK button ends as Cancel, so callers only need to test for OK.
        If Me.DialogResult <> Windows.Forms.DialogResult.OK Then
            Me.DialogResult = Windows.Forms.DialogResult.Cancel
        End If
    End Sub

    Private Sub Form_ReSendEmail_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Me.Text = strTitle
        Me.Label_ReSendEmail_Text.Text = strText
        Me.Button_ReSendEmail.Text = strSendEmail
        Me.Button_ReSendMailOK.Text = strOK
    End Sub


    Private Sub Button_ReSendEmail_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button_ReSendEmail.Click
        Dim api_result As String = SAPI.API_ResendRegistrationEmail(Email, ServerAPI.RestMember_authType_Type.Webstorage, "", "")
        ' Only the string "0" counts as success, and any other result shows the failure text. The
        ' dialog stays open either way.
        If (api_result = "0") Then
            MsgBox(EmailHadSend, MsgBoxStyle.OkOnly, strTitle)
        Else
            MsgBox(EmailHadSendFail, MsgBoxStyle.OkOnly, strTitle)
        End If
    End Sub

    Private Sub Button_ReSendMailOK_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button_ReSendMailOK.Click
        Me.DialogResult = Windows.Forms.DialogResult.OK
        Me.Close()
    End Sub
End Class
