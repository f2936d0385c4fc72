' Drives the tray form through a show-then-pump loop and records how the sign-in window and the
' first-run wizard are opened from it. Each test gets a fresh settings object in its own temporary
' folder and starts with exitFlag True. Dispose hands that folder back so the stored settings are
' restored. A Windows Forms timer ticks while Pump or a modal dialog runs the message loop. It
' finds the sign-in window, notes the step it opened at and closes it. Cancelling sign-in turns
' exitFlag False, which also ends Pump early.
Imports System.IO
Imports System.Reflection
Imports System.Windows.Forms
Imports EvbeRen
Imports WeldeBex
Imports Xunit

Namespace Client

    ''' <summary>
    ''' The tray form as MainClass.Main runs it: shown, then pumped while exitFlag is True. Sign-in
    ''' windows it opens are seen and closed by a timer of the test. The stored credentials it
    ''' reads are put back afterwards.
    ''' </summary>
    Public Class LoaderTests
        Implements IDisposable

        ''' <summary>
        ''' Field initializers run before the constructor body, so this snapshot is taken before PF
        ''' is replaced below.
        ''' </summary>
        Private ReadOnly Saved As New SavedSettings
        ''' <summary>
        ''' The GUID in "N" form (32 hex digits, no hyphens) gives each test instance a folder of
        ''' its own.
        ''' </summary>
        Private ReadOnly Folder As String = Path.Combine(Path.GetTempPath(), "loadertest-" & Guid.NewGuid().ToString("N"))

        Public Sub New()
            ' The wizard's link needs its markers in the wording.
            PublicModule.PF = SavedSettings.NewPF(Folder, "oobe2_body4_body", "a %b% c")
            ' Pump loops only while this is True, and an earlier test's cancelled sign-in leaves
            ' it False, so each test sets it again.
            PublicModule.exitFlag = True
        End Sub

        Public Sub Dispose() Implements IDisposable.Dispose
            ' Uses the same folder the constructor gave NewPF.
            Saved.Restore(Folder)
        End Sub

        ''' <summary>Pumps messages until exitFlag turns False, done is set, or 20 seconds pass.</summary>
        Private Shared Sub Pump(ByVal done As Func(Of Boolean))
            ' The 20-second deadline keeps a window that never appears from hanging the run.
            Dim until As Date = Now.AddSeconds(20)
            ' AndAlso short-circuits, so done is not called once exitFlag is False. DoEvents lets
            ' the form's own timers and the test's timer tick; the 20 ms sleep keeps the loop from
            ' spinning.
            Do While PublicModule.exitFlag AndAlso Not done() AndAlso Now < until
                Application.DoEvents()
                Threading.Thread.Sleep(20)
            Loop
        End Sub

        ''' <summary>Closes (Cancel) the first LoginForm that opens and hands back the step it was opened at.</summary>
        Private Shared Function CloseLoginWhenShown(ByVal seen As List(Of LoginForm.LoginStepType)) As Timer
            ' A Windows Forms timer ticks on the thread that pumps messages, so it fires during
            ' Pump and also inside any modal loop the code under test enters.
            Dim t As New Timer With {.Interval = 100}
            AddHandler t.Tick, Sub()
                                   For Each f As Form In Application.OpenForms
                                       If TypeOf f Is LoginForm Then
                                           ' The timer stops before the close, so a later tick
                                           ' cannot record the same window twice. The step is read
                                           ' while the form is still open.
                                           t.Stop()
                                           seen.Add(CType(f, LoginForm).OpenShowStepType)
                                           f.Close()
                                           ' Leaves the loop at once, because closing the form
                                           ' changes the OpenForms collection being enumerated.
                                           Exit For
                                       End If
                                   Next
                               End Sub
            t.Start()
            Return t
        End Function

        <Fact>
        Public Sub WithoutStoredCredentials_TheStartAsksForLogin_AndCancelEndsTheProgram()
            ' With no stored user id or password, the start has nothing to sign in with and opens
            ' the sign-in window.
            PublicModule.PF.USERID = ""
            PublicModule.PF.userPassword = ""
            Dim seen As New List(Of LoginForm.LoginStepType)
            CloseLoginWhenShown(seen)

            Using loader As New MySyncFolderLoader
                loader.Show()
                ' The condition is always False, so only exitFlag turning False or the time-out
                ' ends the pump.
                Pump(Function() False)
            End Using

            ' Exactly one sign-in window, opened at step None, shows that cancelling did not
            ' reopen it.
            Assert.Equal({LoginForm.LoginStepType.None}, seen.ToArray())
            Assert.False(PublicModule.exitFlag)
            ' NotifyIcon_Panel is shared, so it is checked after the loader has been disposed.
            Assert.False(MySyncFolderLoader.NotifyIcon_Panel.Visible)
        End Sub

        ''' <summary>
        ''' An empty validateid in the last sign-in reply leads to the OTP step; a non-empty one
        ''' leads to MFA.
        ''' </summary>
        <Theory>
        <InlineData("", LoginForm.LoginStepType.OTP)>
        <InlineData("V1", LoginForm.LoginStepType.MFA)>
        Public Sub OtpBalloon_OpensLoginAtTheStepTheLastSignInAsked(ByVal validateid As String, ByVal expected As LoginForm.LoginStepType)
            Using loader As New MySyncFolderLoader
                Dim rtr As New ServerAPI_AAA.RequestToken_Return With {.validateid = validateid, .UID = "a@x.io"}
                ' Sets the private LastRTR as if an earlier sign-in had returned this reply.
                GetType(MySyncFolderLoader).GetField("LastRTR", BindingFlags.NonPublic Or BindingFlags.Instance).SetValue(loader, rtr)
                Dim seen As New List(Of LoginForm.LoginStepType)
                PublicModule.SAPI = ServerAPI.GetServerAPI(PublicModule.PF, False, "")
                CloseLoginWhenShown(seen)

                ' The balloon's Tag selects what a click on it does.
                MySyncFolderLoader.NotifyIcon_Panel.Tag = "OTP"
                ' Calls the private click handler directly, with no sender and empty arguments.
                GetType(MySyncFolderLoader).GetMethod("NotifyIcon_Panel_BalloonTipClicked", BindingFlags.NonPublic Or BindingFlags.Instance).Invoke(loader, {Nothing, EventArgs.Empty})

                Assert.Equal({expected}, seen.ToArray())
            End Using
        End Sub

        <Fact>
        Public Sub FirstRunWizard_ShownOnlySignedIn_UntilFinished_ThenMarkedRun()
            ' A fresh user id (8 hex digits of a GUID) means no wizard-had-run mark from an
            ' earlier run applies.
            Dim uid As String = "wiz" & Guid.NewGuid().ToString("N").Substring(0, 8) & "@x.io"
            PublicModule.PF.USERID = uid
            PublicModule.SAPI = ServerAPI.GetServerAPI(PublicModule.PF, False, "")
            Dim showWizard As MethodInfo = GetType(MySyncFolderLoader).GetMethod("ShowWizard", BindingFlags.NonPublic Or BindingFlags.Instance)
            Dim shown As Integer = 0
            ' Setting DialogResult on a form shown with ShowDialog ends its modal loop. The first
            ' appearance is cancelled and the second finished.
            Dim t As New Timer With {.Interval = 100}
            AddHandler t.Tick, Sub()
                                   For Each f As Form In Application.OpenForms
                                       If TypeOf f Is WizardForm Then
                                           shown += 1
                                           ' Cancelled the first time, finished the second.
                                           f.DialogResult = If(shown = 1, DialogResult.Cancel, DialogResult.OK)
                                           Exit For
                                       End If
                                   Next
                               End Sub
            t.Start()
            ' Finally stops the timer even when an assertion fails, so it cannot act on later
            ' tests' windows.
            Try
                Using loader As New MySyncFolderLoader
                    ' Not signed in (no token): no wizard.
                    showWizard.Invoke(loader, Nothing)
                    ' Checked before the token is set: without it ShowWizard shows nothing.
                    Assert.Equal(0, shown)
                    ' Three signed-in calls: the first is cancelled, the second finished, and the
                    ' third should show nothing.
                    For i As Integer = 1 To 3
                        ' Signed in (the offline wizard's own calls drop the token again).
                        GetType(ServerAPI).GetField("tokenString", BindingFlags.NonPublic Or BindingFlags.Instance).SetValue(PublicModule.SAPI, "T1")
                        showWizard.Invoke(loader, Nothing)
                    Next
                End Using
                ' A count of 2 rather than 3 shows that finishing the wizard stopped the third
                ' showing.
                Assert.Equal(2, shown)
                Assert.True(PublicModule.PF.CheckFunctionWizardHadRun(RegKey_Name, AP_Name, ""))
            Finally
                t.Stop()
            End Try
        End Sub
    End Class
End Namespace
