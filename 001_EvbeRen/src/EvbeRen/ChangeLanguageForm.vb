' Builds a fixed-size dialog whose visible list shows the languages and whose second list holds
' the matching values by position. The constructor preselects the current language, and OK writes
' back the value at the selected position.
Namespace EvbeRen
''' <summary>
''' The language dialog of the settings window's Change button: the languages of its language
''' list, the current one selected. OK stores the choice in PF.UserLanguage, as AWSSetting does.
''' </summary>
Public Class ChangeLanguageForm
    Inherits Form

    Friend WithEvents ComboBox_Language As New ComboBox
    Friend WithEvents ComboBox_LanguageV As New ComboBox
    Friend WithEvents Button_OK As New Button
    Friend WithEvents Button_Cancel As New Button

    Public Sub New()
        SettingsLayout.FillLanguages(ComboBox_Language, ComboBox_LanguageV)
        ComboBox_Language.SetBounds(15, 15, 300, 24)
        Button_OK.SetBounds(125, 55, 90, 28)
        Button_OK.DialogResult = DialogResult.OK
        Button_Cancel.SetBounds(225, 55, 90, 28)
        Button_Cancel.DialogResult = DialogResult.Cancel
        Controls.AddRange(New Control() {ComboBox_Language, ComboBox_LanguageV, Button_OK, Button_Cancel})
        AcceptButton = Button_OK
        CancelButton = Button_Cancel
        FormBorderStyle = FormBorderStyle.FixedDialog
        MaximizeBox = False
        MinimizeBox = False
        StartPosition = FormStartPosition.CenterScreen
        ClientSize = New Size(330, 95)
        Text = PF.GetWording("language", True)
        Button_OK.Text = PF.GetWording("FormFileShare_Button_OK", True)
        Button_Cancel.Text = PF.GetWording("Button_Cancel", True)
        ' Matching ignores case. If several values match, the last one wins. If none match,
        ' SelectedIndex stays -1.
        For i As Integer = 0 To ComboBox_LanguageV.Items.Count - 1
            If CStr(ComboBox_LanguageV.Items(i)).ToLower = PF.UserLanguage.ToLower Then ComboBox_Language.SelectedIndex = i
        Next
        Button_OK.Enabled = ComboBox_Language.SelectedIndex >= 0
    End Sub

    Private Sub ComboBox_Language_SelectedIndexChanged(ByVal sender As Object, ByVal e As EventArgs) Handles ComboBox_Language.SelectedIndexChanged
        Button_OK.Enabled = True
    End Sub

    Private Sub Button_OK_Click(ByVal sender As Object, ByVal e As EventArgs) Handles Button_OK.Click
        ' This runs before the dialog closes with DialogResult OK. Cancel leaves UserLanguage
        ' unchanged.
        PF.UserLanguage = ComboBox_LanguageV.Items(ComboBox_Language.SelectedIndex)
    End Sub
End Class
End Namespace
