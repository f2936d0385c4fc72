' Presents a license-agreement dialog whose result tells the caller whether the user accepted. The
' load handler localizes all text, hides the wizard tab headers and builds a two-link label from a
' wording string. The Next button returns Yes only when the agreement box is ticked. The Back
' button returns No only after a confirmation prompt, and clicking a link opens the address stored
' on that link.
Namespace EvbeRen
Public Class EulaForm
    Dim StepArray As New ArrayList
    Dim NowStep As Integer = 0

    Private Sub EulaForm_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        '以下為視覺元件控制
        PF.ChangeFormControlsToSystemDefaultFont(Me)
        ChangeFormControlFontToSystemFortRateOrg(Me)
        ' Shifting the tab control up and shrinking its items to one pixel tall hides the tab
        ' strip, so pages can be switched only from code.
        TabControl_Wizard.Location = New Point(-3, -22)
        TabControl_Wizard.Appearance = TabAppearance.FlatButtons
        TabControl_Wizard.SizeMode = TabSizeMode.Fixed
        TabControl_Wizard.ItemSize = New System.Drawing.Size(0, 1)

        ' Without the icon file the form keeps its default icon.
        If System.IO.File.Exists(PF.PicResxPath & "App_Title.ico") = True Then
            Me.Icon = PF.FileToIconResx(PF.PicResxPath & "App_Title.ico")
        End If

        Text = PF.ProductUIFullName

        Label_Step1_Title.Text = ""

        Dim txt As String = ""

        txt = ""
        ' Private clients get a different wording key, and below their link targets are read from
        ' wording instead of fixed addresses.
        If PF.IsPrivateClient = True Then
            txt = PF.GetWording("Form_EULA_agreement_check_EULA_link_new", True)
        Else
            txt = PF.GetWording("Form_EULA_agreement_check_EULA_link", True)
        End If

        ' The wording is expected to mark two link spans with four percent signs; their positions
        ' are taken before the signs are stripped, so the link offsets are computed against the
        ' original string.
        Dim Startpoint1 As Integer = txt.IndexOf("%")
        Dim Finishpoint1 As Integer = txt.IndexOf("%", Startpoint1 + 1)

        Dim Startpoint2 As Integer = txt.IndexOf("%", Finishpoint1 + 1)
        Dim Finishpoint2 As Integer = txt.IndexOf("%", Startpoint2 + 1)


        txt = txt.Replace("%", "")
        LinkLabel_EULA.Links.Clear()
        LinkLabel_EULA.Text = txt

        If PF.IsPrivateClient = True Then
            LinkLabel_EULA.Links.Add(Startpoint1 + 1, Finishpoint1 - Startpoint1 - 3, PF.GetWording("link_eula", True))
            LinkLabel_EULA.Links.Add(Startpoint2 - 2 + 1, Finishpoint2 - Startpoint2 - 3, PF.GetWording("link_privacy", True))
        Else
            LinkLabel_EULA.Links.Add(Startpoint1 + 1, Finishpoint1 - Startpoint1 - 3, "https://service.storage.example/eula/")
            LinkLabel_EULA.Links.Add(Startpoint2 - 2 + 1, Finishpoint2 - Startpoint2 - 3, "https://service.storage.example/privacy/")
        End If

        LinkLabel_EULA.Text = LinkLabel_EULA.Text.Replace("%", "")

        CheckBox_I_Agree.Visible = True
        LinkLabel_EULA.Visible = True
        Button_Op_Next.Text = PF.GetWording("btn_continue", True)
        Button_Op_Back.Text = PF.GetWording("Button_NotArgee", True)
        Label_Version.Text = PF.ClientVersion
    End Sub

    Private Sub Button_Op_Next_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button_Op_Next.Click
        Try
            If CheckBox_I_Agree.Checked = True Then
                ' Setting DialogResult on a modally shown form closes it and hands this value back
                ' to the caller.
                DialogResult = System.Windows.Forms.DialogResult.Yes
            Else
                ' While unticked, the form stays open and only shows a warning.
                MsgBox(PF.GetWording("form_already_read_EULA_yet", True), MsgBoxStyle.OkOnly, Text)
            End If

        Catch ex As Exception

        End Try
    End Sub
    Private Sub Button_Op_Back_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button_Op_Back.Click
        ' Declining the agreement needs a Yes on this prompt; answering No leaves the form open.
        If MsgBox(PF.GetWording("Unlink_computer_message", True), MsgBoxStyle.YesNo, PF.GetWording("logout_confirm_title", True)) = MsgBoxResult.Yes Then '不認同

            Try
                DialogResult = System.Windows.Forms.DialogResult.No
            Catch ex As Exception

            End Try
        Else

        End If

    End Sub

    Private Sub LinkLabel_EULA_LinkClicked(ByVal sender As Object, ByVal e As System.Windows.Forms.LinkLabelLinkClickedEventArgs) Handles LinkLabel_EULA.LinkClicked
        Dim data As String = ""
        Try
            ' Each link carries its target address as LinkData, set in the load handler.
            data = CStr(e.Link.LinkData)
        Catch ex As Exception

        End Try
        OpenUrl(data, False)
    End Sub

End Class
End Namespace
