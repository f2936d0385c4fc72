' A backup setup wizard built on a TabControl whose tab headers are hidden, so that each wizard
' position shows one tab page. On load it waits in a retry loop until the service API reports a
' package id, then fills StepArray with the tab indices to visit and sets all the captions.
' NowStep indexes StepArray, and ShowNowStep turns that index into button visibility, the selected
' tab and the page counter. Next and Back buttons pass their clicks to the two picture buttons,
' which move NowStep. OK registers the chosen file or folder as a backup rule and starts the
' backup service.
Namespace EvbeRen
Public Class WizardBackupForm

    ''' <summary>
    ''' Maps each wizard position to a TabControl tab index. It is filled once in Load, and NowStep
    ''' must stay within its bounds.
    ''' </summary>
    Dim StepArray As New ArrayList
    Dim NowStep As Integer = 0
    Private Sub WizardBackupForm_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        PF.ChangeFormControlsToSystemDefaultFont(Me)
        ChangeFormControlFontToSystemFortRateOrg(Me)

        ' The negative offset and the one-pixel item size push the tab strip out of view, so pages
        ' change only through SelectedIndex in ShowNowStep.
        Me.TabControl_Wizard.Location = New Point(-3, -22)
        Me.TabControl_Wizard.Appearance = TabAppearance.FlatButtons
        Me.TabControl_Wizard.SizeMode = TabSizeMode.Fixed
        Me.TabControl_Wizard.ItemSize = New Size(0, 1)

        ' The icon file is optional. Without it the form keeps its default icon.
        If IO.File.Exists(PF.PicResxPath & "App_Title.ico") Then
            Me.Icon = PF.FileToIconResx(PF.PicResxPath & "App_Title.ico")
        End If

        'Security : Waiting Data
        While SAPI.Package_id = ""
            ' This retries until Package_id is filled. The form does not appear until this loop
            ' ends, so each failed attempt asks whether to try again: Cancel closes the wizard.
            SAPI.API_GetInfo()
            If SAPI.Package_id = "" Then
                If MsgBox(PF.GetWording("connection_failed__please_try_again_later", True), MsgBoxStyle.RetryCancel, PF.ProductFullName) = MsgBoxResult.Cancel Then
                    Me.DialogResult = DialogResult.Cancel
                    Exit Sub
                End If
                ' The string converts to an Integer, so the loop pauses five seconds between
                ' attempts. The pause blocks the UI thread.
                Threading.Thread.Sleep("5000")
            End If
        End While
        ' Any exception inside the Try below leaves ShowRemoveBackupPCForm_value False.
        Dim bpm As BackupPCStatus = CheckBackupPCStatus("WizardBackupForm WizardBackupForm_Load")

        Dim ShowRemoveBackupPCForm_value = False
        Try
            If bpm.BackupPcOverLimite = True Then
                If bpm.HadSameIDOnServer = True OrElse bpm.HadSameNameOnServer Then
                    ShowRemoveBackupPCForm_value = False
                Else
                    ShowRemoveBackupPCForm_value = True
                End If
            Else
                ShowRemoveBackupPCForm_value = False
            End If
        Catch ex As Exception
        End Try

        If ShowRemoveBackupPCForm_value = True And False Then
            Me.Text = PF.GetWording("backed_up_device_number", True)
            StepArray.Add(0)
            StepArray.Add(1)
            StepArray.Add(2)
            Me.Button_Op_OK.Text = PF.GetWording("Btn_remove", True)
        Else
            Me.Text = PF.GetWording("Backup_oobe_title", True)
            ' Two steps: position 0 shows tab 1 and position 1 shows tab 2, with OK labelled as
            ' done.
            StepArray.Add(1)
            StepArray.Add(2)
            Me.Button_Op_OK.Text = PF.GetWording("btn_done", True)
        End If

        ' With two steps the counter starts as "1/2". ShowNowStep refreshes it after each move.
        Me.Label_PageCount.Text = "1/" & StepArray.Count

        Me.Label_Step2_Des1.Text = PF.GetWording("webstorage_backup_oobe1_welcome", True)
        Me.Label_Step2_Des2.Text = PF.GetWording("webstorage_backup_oobe1_description", True)
        Me.Label_SelectBackup_Sel.Text = PF.GetWording("webstorage_backup_oobe1_data_select", True)
        Me.Button_UserSelect.Text = PF.GetWording("Button_Browse", True)

        Me.Label_Step2_Des3.Text = PF.GetWording("Backup_status_guide", True)

        Me.Label_Step3_Title.Text = PF.GetWording("webstorage_backup_oobe2_title", True)
        Me.Label_Step3_Text.Text = PF.GetWording("webstorage_backup_oobe2_description", True) & vbCrLf & vbCrLf & vbCrLf & PF.GetWording("webstorage_backup_oobe2_platform", True)

        Me.Label_Step1_Title.Text = PF.GetWording("backup_devices_overlimit", True)

        Me.Label_Step1_Title.Text = PF.GetWording("backup_devices_numbers", True)

        Me.PictureBox_PStep.Text = PF.GetWording("Button_Back", True)
        ' These buttons are moved off the visible area but left Visible. Button.PerformClick does
        ' nothing for a hidden or disabled button, so the forwarding handlers depend on this.
        Me.PictureBox_PStep.Top = 3000
        Me.PictureBox_PStep.Visible = True

        Me.Button_Op_Back.Text = PF.GetWording("Button_Back", True)

        Me.PictureBox_NStep.Text = PF.GetWording("Button_Next", True)
        Me.PictureBox_NStep.Top = 3000
        Me.PictureBox_NStep.Visible = True

        Me.Button_Op_Next.Text = PF.GetWording("Button_Next", True)

        ' With a single step there is nowhere to go, so only OK is offered.
        If NowStep = 0 And StepArray.Count = 1 Then
            Me.PictureBox_NStep.Visible = False
            Me.Button_Op_Next.Visible = False

            Me.Button_Op_OK.Visible = True
            Me.Button_Op_Back.Visible = False
        End If

        ShowNowStep()
    End Sub

    ''' <summary>
    ''' Example with two steps and NowStep = 1: Back is shown, Next is hidden, OK is shown, tab
    ''' StepArray(1) = 2 is selected, and the counter reads "2/2".
    ''' </summary>
    Private Sub ShowNowStep()
        'Up And Down//////////////////////////////////////////////////////////////////////////////////////////////
        If NowStep = 0 Then
            PictureBox_PStep.Visible = False
            Me.Button_Op_Back.Visible = False
        Else
            PictureBox_PStep.Visible = True
            Me.Button_Op_Next.Visible = True

            PictureBox_PStep.Visible = True
            Me.Button_Op_Back.Visible = True
        End If
        If NowStep = (StepArray.Count - 1) Then
            Me.Button_Op_Next.Visible = False

            Me.Button_Op_OK.Visible = True
        Else
            Me.Button_Op_Next.Visible = True

            Me.Button_Op_OK.Visible = False
        End If

        If StepArray(NowStep) IsNot Nothing Then
            Me.TabControl_Wizard.SelectedIndex = StepArray(NowStep)
        End If


        Me.Label_PageCount.Text = (NowStep + 1) & "/" & StepArray.Count
    End Sub

    ''' <summary>
    ''' The only effect is at the first of three steps. Setting DialogResult to anything but None
    ''' closes a form shown as a dialog. The result is True on every path, so navigation is never
    ''' blocked here.
    ''' </summary>
    Private Function NextStepCheck() As Boolean
        Dim re = True

        If StepArray.Count = 3 Then
            If NowStep = 0 Then
                If PublicModule.ShowRemoveBackupPCForm = False Then
                    Me.DialogResult = Windows.Forms.DialogResult.Cancel
                Else

                End If
            End If
        End If

        Return re
    End Function

    'Select FSR---------------------------------------------------------------------------------/////////////////////
    Private Sub Button_UserSelect_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button_UserSelect.Click
        Dim SelectPath As String = ""
        Dim fbd As New FolderBrowserDialogEx
        fbd.Description = Me.Button_UserSelect.Text
        fbd.ShowNewFolderButton = False
        fbd.ShowBothFilesAndFolders = True
        fbd.ShowEditBox = False
        fbd.DontIncludeNetworkFoldersBelowDomainLevel = True
        fbd.SelectedPath = ""
        fbd.ShowFullPathInEditBox = False
        fbd.OnlyFileSystem = True
        fbd.ReturnShortCut = False
        fbd.RootFolder = System.Environment.SpecialFolder.Desktop
        Dim DiaR As DialogResult = fbd.ShowDialog

        If DiaR = Windows.Forms.DialogResult.OK Then
            SelectPath = fbd.SelectedPath
        Else
            Exit Sub
        End If

        ' Length above 3 rejects a bare drive root such as "C:\", which is exactly three
        ' characters. Such a selection is ignored without a message.
        If SelectPath.Length > 3 Then
            ' A path that is already covered by the backup rules is refused with a message, and
            ' the text box keeps its previous value.
            If PF.Backup_IsInRule(SelectPath, False) = True Then
                'I18N: notify selected folder is protected from backup (Folder is on the protection list and can't be backed up.)
                MsgBox(PF.GetWording("Form_backup_notsync", True), , PF.Product_Name & " " & AP_Name)
            Else
                TextBox_UserSelect.Text = SelectPath
            End If
        End If

    End Sub

    'Up And Down//////////////////////////////////////////////////////////////////////////////////////////////
    Private Sub PictureBox_PStep_Click_1(sender As Object, e As EventArgs) Handles PictureBox_PStep.Click
        ' Disabled while updating, so repeated clicks cannot move the step twice.
        PictureBox_PStep.Enabled = False
        If NowStep > 0 Then
            NowStep -= 1

            ' After the decrement NowStep is below the last index, so Next comes back and OK is
            ' hidden.
            If NowStep = (StepArray.Count - 1) Then

            Else
                PictureBox_NStep.Visible = True
                Button_Op_Next.Visible = True

                Button_Op_OK.Visible = False
            End If
        Else

        End If

        ShowNowStep()
        PictureBox_PStep.Enabled = True
    End Sub

    Private Sub PictureBox_NStep_Click_1(sender As Object, e As EventArgs) Handles PictureBox_NStep.Click
        Dim NextStepCheckR = NextStepCheck()

        If NextStepCheckR = False Then
            Exit Sub
        End If

        PictureBox_NStep.Enabled = False
        ' Next on the last step finishes the wizard with OK instead of advancing.
        If NowStep = (StepArray.Count - 1) Then
            Button_Op_Back.Enabled = False
            Button_Op_OK.Enabled = False
            Me.DialogResult = Windows.Forms.DialogResult.OK
            Me.Close()
        Else
            NowStep += 1

            If NowStep = (StepArray.Count - 1) Then
                PictureBox_NStep.Visible = False
                Button_Op_Next.Visible = False

                Button_Op_OK.Visible = True
            End If
        End If

        ShowNowStep()

        PictureBox_NStep.Enabled = True
    End Sub

    Private Sub Button_Op_Next_Click(sender As Object, e As EventArgs) Handles Button_Op_Next.Click
        Try
            Dim X As Button = Nothing
            ' The click is forwarded so that all navigation logic lives in the picture-button
            ' handlers. Any exception is swallowed.
            X = Me.PictureBox_NStep
            X.PerformClick()
        Catch ex As Exception
        End Try
    End Sub

    Private Sub Button_Op_Back_Click(sender As Object, e As EventArgs) Handles Button_Op_Back.Click
        Try
            Dim X As Button = Nothing
            ' Forwards to the Back handler in the same way as Button_Op_Next_Click.
            X = Me.PictureBox_PStep
            X.PerformClick()
        Catch ex As Exception
        End Try
    End Sub

    Private Sub Button_Op_OK_Click(sender As Object, e As EventArgs) Handles Button_Op_OK.Click
        ' All three buttons are disabled first, so a second click cannot add the rule twice while
        ' the work runs.
        Me.Button_Op_OK.Enabled = False
        Me.Button_Op_Next.Enabled = False
        Me.Button_Op_Back.Enabled = False

        Try
            ' An empty or nonexistent path adds no rule, but the form still closes with OK.
            If IO.File.Exists(TextBox_UserSelect.Text) OrElse IO.Directory.Exists(TextBox_UserSelect.Text) Then
                ' Overlay icons, Explorer refresh, DB reload and service start happen only when
                ' the rule was actually added. The first two are best-effort, and their failures
                ' are ignored.
                If PF.Backup_AddRule(TextBox_UserSelect.Text.Trim) = True Then
                    Try
                        PF.MirrorFileOP_AddFolderOverlayIcon(TextBox_UserSelect.Text.Trim)
                    Catch ex As Exception
                    End Try
                    Try
                        PF.Backup_ReflashExplorer(TextBox_UserSelect.Text.Trim, True)
                    Catch ex As Exception
                    End Try
                    PF.SetBackup_DBNeedReload(True)
                    PF.RunBackupService(True)
                End If
            End If
        Catch ex As Exception
            ' Any failure while adding the rule or starting the service ends the wizard with
            ' Cancel instead of OK.
            Me.DialogResult = Windows.Forms.DialogResult.Cancel
            Me.Close()
            Exit Sub
        End Try

        PF.StatusShowNumber_Backup = 10
        Me.DialogResult = Windows.Forms.DialogResult.OK

        Me.Close()

        Me.Button_Op_OK.Enabled = False
        Me.Button_Op_Next.Enabled = False
        Me.Button_Op_Back.Enabled = False
    End Sub

End Class
End Namespace
