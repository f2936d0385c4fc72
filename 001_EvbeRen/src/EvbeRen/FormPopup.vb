' Shows a toast-style popup in the bottom-right corner of the primary screen's working area, with
' a title, a message and an optional "don't show again" checkbox. Callers set the public fields
' before the form loads. Timer_close counts whole seconds, then hands off to Timer_closeEf, which
' fades the form out and ends it with Cancel. Clicking the title, message or logo runs ClickAction
' and ends with OK, while the close picture ends with Cancel. For update popups, the click starts
' a background download whose completion event checks the file's signature and offers to install
' it.
Imports weldeBex

Namespace EvbeRen
Public Class FormPopup
    Public Title As String = "BRIVERIA WebStorage"
    Public Msg As String = ""
    Public strNotShowAgain As String = ""
    ''' <summary>
    ''' Seconds to wait before the fade starts; zero or less turns off auto-close entirely.
    ''' </summary>
    Public AutoCloeSec As Integer = 10
    Public isUpdate As Boolean = False
    Public inVersion As String = ""
    ''' <summary>
    ''' Key passed to PF.PopupNotShowAgain; when it is empty the checkbox is hidden.
    ''' </summary>
    Public NotShowAgainSetting As String = ""
    Public ClickAction As String = ""
    Public PF As PublicFunction
    ''' <summary>
    ''' Count of one-second ticks so far; DownloadOK_Install_New_Version sets this on another popup
    ''' to start that popup's fade.
    ''' </summary>
    Dim closeCount As Integer = 0
    Dim posX As Integer = 0
    Private Declare Function SendMessage Lib "user32" Alias "SendMessageW" (
        ByVal hwnd As Integer,
        ByVal wMsg As Integer,
        ByVal wParam As Integer,
        ByVal lParam As Integer) As Integer
    Private Sub FormPopup_Load(sender As Object, e As EventArgs) Handles Me.Load
        Label_Title.Text = Title
        Label_Msg.Text = Msg
        CheckBox_NotSHow.Text = strNotShowAgain
        ' Uses WorkingArea rather than Bounds so the popup sits above the taskbar.
        Me.Left = Screen.PrimaryScreen.WorkingArea.Right - Me.Width
        Me.Top = Screen.PrimaryScreen.WorkingArea.Bottom - Me.Height
        If String.IsNullOrEmpty(NotShowAgainSetting) = True Then
            CheckBox_NotSHow.Visible = False
        End If
        ' Both timers are stopped first so that, when the form loads, only the counting timer can
        ' be running.
        Timer_closeEf.Stop()
        Timer_close.Stop()
        Timer_close.Enabled = False
        If AutoCloeSec > 0 Then
            Timer_close.Interval = 1000
            Timer_close.Enabled = True
            Timer_close.Start()
        End If

    End Sub
    Private Sub Timer_close_Tick(sender As Object, e As EventArgs) Handles Timer_close.Tick
        closeCount = closeCount + 1
        ' With AutoCloeSec = 10, ticks 1 to 9 return here, and the 10th tick stops counting and
        ' starts the fade.
        If AutoCloeSec > closeCount Then
            Return
        End If
        Timer_close.Stop()
        Timer_closeEf.Enabled = True
        Timer_closeEf.Start()
    End Sub
    Private Sub Timer_closeEf_Tick(sender As Object, e As EventArgs) Handles Timer_closeEf.Tick
        ' Each fade tick takes away 0.01, so a fully opaque form needs about 100 ticks to reach
        ' zero; setting DialogResult then ends a modally shown form.
        Me.Opacity = Me.Opacity - 0.01
        If Me.Opacity = 0 Then
            Me.DialogResult = DialogResult.Cancel
        End If
    End Sub
    Private Sub CheckBox_NotSHow_CheckedChanged(sender As Object, e As EventArgs) Handles CheckBox_NotSHow.CheckedChanged

        ' A failure to save the setting is swallowed so the checkbox still toggles.
        Try
            PF.PopupNotShowAgain(NotShowAgainSetting) = CheckBox_NotSHow.Checked
        Catch ex As Exception

        End Try

        If String.IsNullOrEmpty(inVersion) = True Then
            Exit Sub
        End If
        ' For update-check popups, the offered version is also recorded as bypassed.
        If NotShowAgainSetting = "NotUpdateCheck" Then
            PF.ApUpdate_ByPassVersion = inVersion
        End If

    End Sub
    Private Sub DoClickAction()
        If String.IsNullOrEmpty(ClickAction) = True Then
            Exit Sub
        End If
        ' ClickAction values are compared in lower case: URLs starting with "http", "login" and
        ' "needupdate" act; "logview" and any other value do nothing.
        If ClickAction.ToLower.StartsWith("http") Then
            If Me.isUpdate Then
                ' A second popup with a 360-second timeout shows the download title; it is passed
                ' on so that completion can start its fade.
                Dim inFormPopup As FormPopup = PublicModule.ShowPopupDialog(PF.ProductFullName, PF.GetWording("FileSystem_ProgressBar_Download_Title", True), "", 360, "", False)

                PF.debugLog("Update File download -" & TimerActionModule.updateChecker.UpdateDownloadUrl, PublicFunction.LogLevel.Information)
                Download_New_Version(TimerActionModule.updateChecker.UpdateDownloadUrl, inFormPopup)
            Else
                OpenUrl(ClickAction, False)
            End If
#Disable Warning S1871 ' Two branches in a conditional structure should not have exactly the same implementation
        ElseIf ClickAction.ToLower = "login" Then
            ' Sends the login request as a window message built from SendMessageID and sendCrc.
            SendMessage(&HFFFF, SendMessageID, sendCrc, 0)
        ElseIf ClickAction.ToLower = "needupdate" Then
            Try
                ' Private clients go to a support page and all others to a download page; errors
                ' from opening the browser are ignored.
                If PF.IsPrivateClient = True Then
                    OpenUrl("https://www.privatecloud.example/support.html", False)
                Else
                    OpenUrl("https://personal.storage.example/download", False)
                End If
            Catch ex As Exception
            End Try
        ElseIf ClickAction.ToLower = "logview" Then
        End If
    End Sub
#Enable Warning S1871 ' Two branches in a conditional structure should not have exactly the same implementation


    Private Sub Label_Msg_Click(sender As Object, e As EventArgs) Handles Label_Msg.Click
        ' The action runs before the form closes, so a new popup or download starts while this one
        ' is still open.
        DoClickAction()
        Try
            Me.DialogResult = DialogResult.OK
            Me.Close()
        Catch ex As Exception

        End Try
    End Sub

    Private Sub Label_Title_Click(sender As Object, e As EventArgs) Handles Label_Title.Click
        DoClickAction()
        Try
            Me.DialogResult = DialogResult.OK
            Me.Close()
        Catch ex As Exception

        End Try
    End Sub

    Private Sub PictureBox_Logo_Click(sender As Object, e As EventArgs) Handles PictureBox_Logo.Click
        DoClickAction()
        Try
            Me.DialogResult = DialogResult.OK
            Me.Close()
        Catch ex As Exception

        End Try
    End Sub
    Private Sub PictureBox_close_Click(sender As Object, e As EventArgs) Handles PictureBox_close.Click

        Try
            Me.DialogResult = DialogResult.Cancel
            Me.Close()
        Catch ex As Exception

        End Try
    End Sub

    Private inFormPopup1 As FormPopup
    Dim downNVPathP As String = ""
    Dim downNVPath As String = ""

    ''' <summary>
    ''' Builds the target path under ApplicationData, creates the folder if needed, removes any
    ''' earlier file and then starts the download thread; each step swallows its own errors.
    ''' </summary>
    Public Sub Download_New_Version(ByVal NewVerUrl As String, Optional ByRef FormPopup1 As FormPopup = Nothing)
        Try
            inFormPopup1 = FormPopup1
        Catch ex As Exception

        End Try

        Try
            downNVPathP = System.Environment.GetFolderPath(Environment.SpecialFolder.ApplicationData) + "\" + PF.ProductFullName + "\"
            downNVPath = downNVPathP & "Briveria Webstorage Upate.exe"


        Catch ex As Exception
        End Try

        Try
            If IO.Directory.Exists(downNVPathP) = False Then
                IO.Directory.CreateDirectory(downNVPathP)
            End If
        Catch ex As Exception

        End Try
        Try
            ' Deleting the old file means the File.Exists check after the download reflects only
            ' this download.
            If IO.File.Exists(downNVPath) = True Then
                IO.File.Delete(downNVPath)
            End If
        Catch ex As Exception

        End Try

        With New Thread_NewVerDownload(PF)
            .downPath = downNVPath
            .NewVerUrl = NewVerUrl
            .PF = PF
            ' The thread raises BkWorkerToDo when it finishes, and that event runs the
            ' verification and install step.
            AddHandler .BkWorkerToDo, AddressOf DownloadOK_Install_New_Version
            .Start()
        End With


    End Sub
    Public Sub DownloadOK_Install_New_Version()
        Try
            ' Setting the progress popup's counter to its limit makes its next tick begin the
            ' fade.
            inFormPopup1.closeCount = inFormPopup1.AutoCloeSec
        Catch ex As Exception

        End Try

        ' A missing file is treated as a failed connection: the user sees a message and nothing
        ' runs.
        If IO.File.Exists(downNVPath) = False Then
            MsgBox(PF.GetWording("connection_failed__please_try_again_later", True), MsgBoxStyle.OkOnly, PF.ProductFullName)
            PF.debugLog("Update File download fail, file not exist!", PublicFunction.LogLevel.Error)
            Return
        End If
        ' The file must match the update information; otherwise an event is sent, the file is
        ' deleted and nothing is launched.
        If TimerActionModule.updateChecker.CheckFileIsRightWithUpdateInfo(downNVPath) = True Then
            PF.debugLog("Update File download OK, file File Chck OK!", PublicFunction.LogLevel.Information)
        Else
            PF.debugLog("Update File download sign Error, pass run!", PublicFunction.LogLevel.Error)
            PublicModule.SAPI.GA_SendEvent(ServerAPI.GA_EventAction.SyncError, "")
            IO.File.Delete(downNVPath)
            PF.debugLog("Update File download sign Error, delete file!", PublicFunction.LogLevel.Information)
            Return
        End If


        Try
            If MsgBox(PF.GetWording("install_now_confirm", True), MsgBoxStyle.OkCancel, PF.ProductFullName) = MsgBoxResult.Ok Then
                Dim information As New System.Diagnostics.ProcessStartInfo(downNVPath)
                Try
                    ' The installer starts through the shell, with the download folder as its
                    ' working directory, and only after the user confirms.
                    information.UseShellExecute = True
                    information.WorkingDirectory = System.Environment.GetFolderPath(Environment.SpecialFolder.ApplicationData) + "\" + PF.ProductFullName + "\"
                    System.Diagnostics.Process.Start(information)
                Catch ex As Exception

                End Try
                information = Nothing
            End If
        Catch ex As Exception

        End Try
    End Sub

End Class
End Namespace
