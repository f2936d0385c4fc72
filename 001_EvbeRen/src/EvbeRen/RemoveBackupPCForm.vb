' Shows the backup PCs returned by CheckBackupPCStatus in a tree, lets the user pick one, and
' after a Yes/No prompt removes that PC's folder through SAPI.API_RemoveFolder. The caller sets
' the public caption strings before showing the form, because Load copies them onto the title,
' label and buttons. If the removed ID matches this machine's backup ID, local backup is turned
' off and its database and overlay icons are cleared.
Imports System.Windows.Forms
Imports weldeBex.PublicFunction
Imports System.IO

Namespace EvbeRen
Public Class RemoveBackupPCForm
    Public strFormTitle As String = ""
    Public strFormText As String = ""
    Public strFormTextNotOver As String = ""
    Public strButtonOK As String = ""
    Public strButtonCancel As String = ""
    Public strDelMsg As String = ""
    Private WithEvents CheckTimer As Timer
    Private Sub RemoveBackupPCForm_FormClosing(sender As Object, e As FormClosingEventArgs) Handles Me.FormClosing
        Try
            If Not CheckTimer Is Nothing Then
                CheckTimer.Stop()
            End If
        Catch ex As Exception

        End Try
    End Sub

    Private Sub RemoveBackupPCForm_Load(sender As Object, e As EventArgs) Handles Me.Load
        Dim WscSts As BackupPCStatus
        Dim i As Integer

        If IO.File.Exists(PF.PicResxPath + "App_Title.ico") Then
            Icon = PF.FileToIconResx(PF.PicResxPath + "App_Title.ico")
        End If

        PF.ChangeFormControlsToSystemDefaultFont(Me)
        ChangeFormControlFontToSystemFortRateOrg(Me)

        Text = strFormTitle
        Label_RemoveBackupPCTitle.Text = strFormTextNotOver
        Button_RemoveBackupPCOK.Text = strButtonOK
        Button_RemoveBackupPCCancel.Text = strButtonCancel
        WscSts = CheckBackupPCStatus("RemoveBackupPCForm RemoveBackupPCForm_Load")
        Try

            ' strFormText is shown only when the PC limit is exceeded and the server holds neither
            ' this ID nor this name; every other case shows strFormTextNotOver.
            If WscSts.BackupPcOverLimite = True Then
                If WscSts.HadSameIDOnServer = True OrElse WscSts.HadSameNameOnServer = True Then
                    Label_RemoveBackupPCTitle.Text = strFormTextNotOver
                Else
                    Label_RemoveBackupPCTitle.Text = strFormText
                End If
            Else
                Label_RemoveBackupPCTitle.Text = strFormTextNotOver
            End If
        Catch ex As Exception
        End Try
        If WscSts.NowBackupPCList Is Nothing Then
            TreeView_RemoveBackupPC.Nodes.Clear()
        Else
            TreeView_RemoveBackupPC.Nodes.Clear()
            For i = 0 To WscSts.NowBackupPCList.Count - 1
                Dim _tn As TreeNode
                ' Each node displays the list value for key i and keeps the key in Tag, which the
                ' OK handler reads back as the PC ID.
                _tn = TreeView_RemoveBackupPC.Nodes.Add(WscSts.NowBackupPCList(WscSts.NowBackupPCList.GetKey(i)))
                _tn.Checked = False
                _tn.Tag = WscSts.NowBackupPCList.GetKey(i)
            Next
            TreeView_RemoveBackupPC.ExpandAll()
        End If
    End Sub
    Private Sub Button_RemoveBackupPCOK_Click(sender As Object, e As EventArgs) Handles Button_RemoveBackupPCOK.Click
        Button_RemoveBackupPCOK.Enabled = False

        Try
            Dim _tn As TreeNode
            Dim _PCID As String = "", _PCName As String = ""

            Try
                ' With no selected node, _tn is Nothing, so reading Text throws and the catch
                ' re-enables the button and returns without prompting.
                _tn = TreeView_RemoveBackupPC.SelectedNode
                _PCName = _tn.Text
                _PCID = _tn.Tag
            Catch ex As Exception
                Button_RemoveBackupPCOK.Enabled = True
                Exit Sub
            End Try
            ' The %name% placeholder in strDelMsg becomes the selected node's text.
            If MsgBox(strDelMsg.Replace("%name%", _PCName), MsgBoxStyle.YesNo, strButtonOK) = MsgBoxResult.Yes Then
                SAPI.API_RemoveFolder(_PCID, False, True)

                Dim BackupPCID As String = PF.Backup_PCFolderID
                Dim _AWOPath As String = PF.Backup_GetRealAWOPath("", False)

                Try
                    ' A blank PF.Backup_PCFolderID falls back to the first line of PCID.txt; if
                    ' that read fails, the ID stays blank and the comparison below will not match
                    ' the removed PC.
                    If String.IsNullOrEmpty(BackupPCID.Trim) = True Then
                        BackupPCID = File.ReadAllLines(_AWOPath + "\PCID.txt")(0)
                    End If
                Catch ex As Exception
                End Try

                If _PCID = BackupPCID Then
                    PF.SetFunctionWizardHadRun(RegKey_Name, "Backup", "", False)
                    PF.Backup_Enable = False
                    PF.Backup_ClearBackupDB()
                    PF.Backup_ClearAllSubOIconAWO("", True)
                End If

                ' DialogResult is set only after Yes, so answering No leaves the dialog open for
                ' another choice.
                DialogResult = DialogResult.OK
            End If
        Catch ex As Exception
            PF.debugLog(debugType.err, "Button_RemoveBackupPCOK_Click err1:" + ex.Message)
        End Try

        Button_RemoveBackupPCOK.Enabled = True
    End Sub
    Private Sub Button_RemoveBackupPCCancel_Click(sender As Object, e As EventArgs) Handles Button_RemoveBackupPCCancel.Click
        DialogResult = DialogResult.Cancel

    End Sub

End Class
End Namespace
