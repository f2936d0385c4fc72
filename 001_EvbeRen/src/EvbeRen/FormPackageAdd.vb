' A dialog about getting more storage space that picks its message and buttons from a status
' string. The caller must set PF, PackageAddStatus and UID before the form loads, since Load reads
' them to fetch localized wording through PF. Statuses "224" and "277" show an information message
' with only OK. "Unlimited" and every other value show a Yes/No choice with the UID appended. Each
' button sets DialogResult, which closes the form when it was shown with ShowDialog.
Namespace EvbeRen
Public Class FormPackageAdd
    Public PF As weldeBex.PublicFunction
    Public PackageAddStatus As String = ""
    Public UID As String = ""

    ''' <summary>
    ''' Set only by the three button handlers, so FormClosing can tell a button choice from closing
    ''' the window directly.
    ''' </summary>
    Dim hadReturnV As Boolean = False

    Private Sub FormPackageAdd_FormClosing(sender As Object, e As FormClosingEventArgs) Handles Me.FormClosing
        ' With no button pressed, the result is forced to Cancel so the caller never reads it as
        ' Yes, No or OK.
        If hadReturnV = False Then
            Me.DialogResult = vbCancel
        End If
    End Sub

    Private Sub FormPackageAdd_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        Me.Text = PF.GetWording("oobe_get_space_title", True)
        ' The default link range is cleared and replaced with one spanning the whole localized
        ' text, whatever its length.
        Me.LinkLabel_More.Links.Clear()
        Me.LinkLabel_More.Text = PF.GetWording("linklabel_learn_more", True)
        Me.LinkLabel_More.Links.Add(0, Me.LinkLabel_More.Text.Length)

        Me.Button_Yes.Text = PF.GetWording("FormAgreement_Button_Login", True)
        Me.Button_No.Text = PF.GetWording("FormAgreement_Button_Exit", True)
        Me.Button_OK.Text = PF.GetWording("FormFileShare_Button_OK", True)

        ' Exact, case-sensitive string matches; an empty or unknown status falls to the Else
        ' branch.
        If PackageAddStatus = "224" Then
            Me.Label_Msg.Text = PF.GetWording("oobe_get_space_3t", True)
            Me.Button_Yes.Visible = False
            Me.Button_No.Visible = False
            Me.Button_OK.Visible = True
        ElseIf PackageAddStatus = "277" Then
            Me.Label_Msg.Text = PF.GetWording("oobe_get_space_business_account", True)
            Me.Button_Yes.Visible = False
            Me.Button_No.Visible = False
            Me.Button_OK.Visible = True
        ElseIf PackageAddStatus = "Unlimited" Then
            Me.Label_Msg.Text = PF.GetWording("oobe_get_space_unlimited", True) & vbCrLf & vbCrLf & PF.GetWording("Form_AdvSetting_Label_ProxyUID", True) & " " & UID
            Me.Button_Yes.Visible = True
            Me.Button_No.Visible = True
            Me.Button_OK.Visible = False
        Else
            Me.Label_Msg.Text = PF.GetWording("oobe_get_space_message", True) & vbCrLf & vbCrLf & PF.GetWording("Form_AdvSetting_Label_ProxyUID", True) & " " & UID
            Me.Button_Yes.Visible = True
            Me.Button_No.Visible = True
            Me.Button_OK.Visible = False
        End If
    End Sub

    Private Sub LinkLabel_More_LinkClicked(sender As Object, e As LinkLabelLinkClickedEventArgs) Handles LinkLabel_More.LinkClicked
        OpenUrl("https://support.example/eservice/1028/FAQSearchKnowledgeBase.aspx?Menu=9", False)
    End Sub

    Private Sub Button_Yes_Click(sender As Object, e As EventArgs) Handles Button_Yes.Click
        hadReturnV = True
        Me.DialogResult = vbYes
    End Sub

    Private Sub Button_No_Click(sender As Object, e As EventArgs) Handles Button_No.Click
        hadReturnV = True
        Me.DialogResult = vbNo
    End Sub

    Private Sub Button_OK_Click(sender As Object, e As EventArgs) Handles Button_OK.Click
        hadReturnV = True
        Me.DialogResult = DialogResult.OK
    End Sub
End Class
End Namespace
