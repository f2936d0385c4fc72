' Shows the update prompt modally and acts on it from its Shown handler, then checks the
' DialogResult that each path gives: the update button, a plain close, and a countdown forced to
' its end.
Imports System.Reflection
Imports System.Windows.Forms
Imports Xunit

Namespace GaldaNia

    Public Class AskUpdateTests

        ' Shows the dialog as its caller does and runs act once it is on screen.
        Private Shared Function ShowAndDo(act As Action(Of Global.GaldaNia.AskUpdate)) As DialogResult
            ' Lang and APP_Name are set before showing; ShowDialog blocks until the act run from
            ' Shown, or the dialog itself, closes it.
            Dim dlg As New Global.GaldaNia.AskUpdate() With {.Lang = "XX", .APP_Name = "TestApp"}
            AddHandler dlg.Shown, Sub() act(dlg)
            Return dlg.ShowDialog()
        End Function

        <Fact>
        Public Sub UpdateNowGivesOK()
            Assert.Equal(DialogResult.OK, ShowAndDo(Sub(d) CType(d.Controls("Button_Download"), Button).PerformClick()))
        End Sub

        <Fact>
        Public Sub ClosingWithoutUpdateGivesCancel()
            Assert.Equal(DialogResult.Cancel, ShowAndDo(Sub(d)
                                                            ' OK is set before Close, yet the dialog still
                                                            ' returns Cancel, so closing without updating
                                                            ' replaces it.
                                                            d.DialogResult = DialogResult.OK
                                                            d.Close()
                                                        End Sub))
        End Sub

        <Fact>
        Public Sub CountdownReachingZeroGivesOK()
            Dim seen As String = ""
            Dim result = ShowAndDo(Sub(d)
                                       seen = d.Controls("Button_Download").Text
                                       ' Moving StartTime 58 seconds back puts the countdown near
                                       ' zero, so the dialog closes itself with OK; the button
                                       ' text is read before that.
                                       GetType(Global.GaldaNia.AskUpdate).GetField("StartTime", BindingFlags.NonPublic Or BindingFlags.Instance).SetValue(d, Now.AddSeconds(-58))
                                   End Sub)
            Assert.Equal(DialogResult.OK, result)
            Assert.Equal("Update Now", seen)
        End Sub
    End Class
End Namespace
