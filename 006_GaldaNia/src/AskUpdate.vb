''' <summary>
''' Dialog asking whether to update now or later, choosing "update" by itself once a countdown of
''' about 60 seconds runs out. Load fills the title, message and button captions from resource
''' strings keyed by Lang, then starts a half-second timer. Each tick rewrites the download button
''' with the seconds left. exitflag ties the paths together: FormClosing turns any close made while
''' it is False into Cancel, so only the download button or the countdown reaching zero leave the
''' result as OK.
''' </summary>
Public Class AskUpdate
    Public APP_Name As String = ""

    Private WithEvents CountTimer As Timer

    Private StartTime As DateTime

    Private CountValue As Integer = 60

    Private exitflag As Boolean = False

    Public Lang As String = ""

    Private Sub AskUpdate_FormClosing(ByVal sender As System.Object, ByVal e As System.Windows.Forms.FormClosingEventArgs) Handles Me.FormClosing
        ' Covers the Later button and the window's close box alike, both of which leave exitflag
        ' False.
        If exitflag = False Then
            Me.DialogResult = Windows.Forms.DialogResult.Cancel
        Else

        End If
    End Sub


    Private Sub AskUpdate_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Me.Load


        Dim tt As String = ""
        Dim msg As String = ""

        Try
            ' Appending "" turns a missing resource (Nothing) into an empty string so Trim works;
            ' an empty result then falls back to the US entry.
            tt = Trim(My.Resources.ResourceManager.GetObject("Updater_msg_title_" & Lang) & "").Replace("BRIVERIA WebStorage", Me.APP_Name)
            If tt = "" Then tt = Trim(My.Resources.ResourceManager.GetObject("Updater_msg_title_US") & "").Replace("BRIVERIA WebStorage", Me.APP_Name)
            Me.Text = tt

        Catch ex As Exception

        End Try


        Try

            tt = Trim(My.Resources.ResourceManager.GetObject("Updater_msg_" & Lang) & "").Replace("BRIVERIA WebStorage", Me.APP_Name)
            If tt = "" Then tt = Trim(My.Resources.ResourceManager.GetObject("Updater_msg_US") & "").Replace("BRIVERIA WebStorage", Me.APP_Name)

            msg = Trim(My.Resources.ResourceManager.GetObject("Updater_msg1_" & Lang) & "").Replace("BRIVERIA WebStorage", Me.APP_Name)
            If msg = "" Then msg = Trim(My.Resources.ResourceManager.GetObject("Updater_msg1_US") & "").Replace("BRIVERIA WebStorage", Me.APP_Name)

            Me.Label_Msg.Text = tt & Chr(13) & Chr(10) & msg

        Catch ex As Exception

        End Try

        Try

            tt = Trim(My.Resources.ResourceManager.GetObject("Update_btn_remind_later_" & Lang) & "").Replace("BRIVERIA WebStorage", Me.APP_Name)
            If tt = "" Then tt = Trim(My.Resources.ResourceManager.GetObject("Update_btn_remind_later_US") & "").Replace("BRIVERIA WebStorage", Me.APP_Name)
            Me.Button_Later.Text = tt

        Catch ex As Exception

        End Try


        Try

            tt = Trim(My.Resources.ResourceManager.GetObject("Update_btn_update_now_" & Lang) & "").Replace("BRIVERIA WebStorage", Me.APP_Name)
            If tt = "" Then tt = Trim(My.Resources.ResourceManager.GetObject("Update_btn_update_now_US") & "").Replace("BRIVERIA WebStorage", Me.APP_Name)
            Me.Button_Download.Text = tt

        Catch ex As Exception

        End Try

        ' The countdown is measured from this moment, so ticks that fire late still show the true
        ' seconds left.
        Me.StartTime = Now
        Me.CountTimer = New Timer With {.Interval = 500}
        Me.CountTimer.Start()

    End Sub

    Private Sub CountTimer_Tick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles CountTimer.Tick

        ' Stopped while the tick runs and restarted at the end only if the countdown isn't
        ' finished, so no tick follows the OK result.
        CountTimer.Stop()
        Try
            ' Whole seconds since load; for example, 12 elapsed gives 60 - 12 = 48, shown as the
            ' caption followed by "(48)".
            Dim sdiff As Integer = DateDiff(DateInterval.Second, Me.StartTime, Now, FirstDayOfWeek.Sunday, FirstWeekOfYear.Jan1)
            sdiff = 60 - sdiff
            Dim msg As String = Trim(My.Resources.ResourceManager.GetObject("Update_btn_update_now_" & Lang) & "").Replace("BRIVERIA WebStorage", Me.APP_Name)
            If msg = "" Then msg = Trim(My.Resources.ResourceManager.GetObject("Update_btn_update_now_US") & "").Replace("BRIVERIA WebStorage", Me.APP_Name)

            Button_Download.Text = msg & " (" & sdiff & ")"
            If sdiff = 0 Then
                Me.exitflag = True
                Me.DialogResult = Windows.Forms.DialogResult.OK

                Return
            End If
        Catch ex As Exception

        End Try

        CountTimer.Start()
    End Sub

    Private Sub Button_Download_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button_Download.Click


        Try
            Me.exitflag = True
            ' Stopping the timer keeps a pending tick from rewriting the button or setting the
            ' result again.
            CountTimer.Stop()
        Catch ex As Exception

        End Try

        Me.DialogResult = Windows.Forms.DialogResult.OK


        Me.Close()

    End Sub


    Private Sub Button_Later_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button_Later.Click

        Try
            ' Leaves exitflag False so FormClosing reports Cancel.
            Me.exitflag = False
            CountTimer.Stop()
        Catch ex As Exception

        End Try
        Me.Close()
    End Sub
End Class
