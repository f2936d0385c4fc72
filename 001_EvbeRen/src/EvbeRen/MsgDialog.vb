' Shows a small confirmation dialog at the bottom-right of the primary screen. Callers set the
' Show_ fields before showing it, because Load copies them into the title, label and buttons.
' Either button raises its event first, then sets DialogResult and closes. Handler exceptions are
' swallowed, so the dialog closes even if a handler fails.
Namespace EvbeRen
Public Class MsgDialog
    Public Show_Msg As String = ""
    Public Show_Title As String = ""
    Public Show_Button As String = ""
    ''' <summary>
    ''' An empty string here hides the Cancel button and switches to a single wide OK layout.
    ''' </summary>
    Public Show_Button_Cancel As String = "Cancel"
    Private Sub MsgDialog_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        Me.Text = Show_Title
        Me.Label_Msg.Text = Show_Msg
        Me.Button_OK.Text = Show_Button
        Me.Button_Cancel.Text = Show_Button_Cancel
        If Me.Button_Cancel.Text.Length = 0 Then
            Me.Button_OK.Location = New Point(29, 183)
            Me.Button_OK.Width = 305
            Me.Button_OK.Height = 43
            Me.Button_Cancel.Visible = False
        Else
            Me.Button_OK.Location = New Point(147, 183)
            Me.Button_OK.Width = 209
            Me.Button_OK.Height = 43
            Me.Button_Cancel.Location = New Point(14, 183)
            Me.Button_Cancel.Width = 127
            Me.Button_Cancel.Height = 43
            Me.Button_Cancel.Visible = True
        End If


        PF.ChangeFormControlsToSystemDefaultFont(Me)
        ChangeFormControlFontToSystemFortRateOrg(Me)
        Try
            If IO.File.Exists(PF.PicResxPath & "App_Title.ico") Then
                Me.Icon = PF.FileToIconResx(PF.PicResxPath & "App_Title.ico")
            End If
        Catch ex As Exception

        End Try

        ' Aligns the dialog's right and bottom edges with the primary screen's working area, which
        ' keeps it above the taskbar.
        Me.Left = Screen.PrimaryScreen.WorkingArea.Right - Me.Width
        Me.Top = Screen.PrimaryScreen.WorkingArea.Bottom - Me.Height
    End Sub

    Public Event Dialog_OK_Action()


    Public Event Dialog_Cancel_Action()


    Private Sub Button_OK_Click(sender As Object, e As EventArgs) Handles Button_OK.Click
        Button_OK_Action()
    End Sub
    ''' <summary>
    ''' The event runs before DialogResult is set, so handlers act while the dialog is still open.
    ''' </summary>
    Private Sub Button_OK_Action()
        Try
            RaiseEvent Dialog_OK_Action()
        Catch ex As Exception

        End Try
        Me.DialogResult = DialogResult.OK
        Me.Close()
    End Sub

    Private Sub Button_Cancel_Click(sender As Object, e As EventArgs) Handles Button_Cancel.Click
        Button_Cancel_Action()
    End Sub
    Private Sub Button_Cancel_Action()
        Try
            RaiseEvent Dialog_Cancel_Action()
        Catch ex As Exception

        End Try
        Me.DialogResult = DialogResult.Cancel
        Me.Close()
    End Sub

    ''' <summary>
    ''' Treats the click as Cancel when that button is visible, otherwise as OK.
    ''' </summary>
    Private Sub PictureBox2_Click(sender As Object, e As EventArgs)
        If Me.Button_Cancel.Visible Then
            Button_Cancel_Action()
        Else
            Button_OK_Action()
        End If
    End Sub
End Class
End Namespace
