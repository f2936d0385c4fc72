' Checks members of PublicFunction and ServerAPI that the client calls, against the registry, the
' local rule table and a loopback socket. The class shares the PF collection fixture, so its tests
' run one at a time on that fixture's single PublicFunction and work folder. Backup-rule tests set
' TempUID to a fresh value, so their rules land under a per-test user key in HKCU. Each Finally
' deletes those rules and that key tree, then resets TempUID. Setting tests read the current value
' first and write it back at the end.
Imports System.Net
Imports System.Net.Sockets
Imports Microsoft.Win32
Imports WeldeBex
Imports Xunit

''' <summary>The rules of the PF and SAPI members the client calls (PublicFunction.Client.vb, ServerAPI.Client.vb).</summary>
<Collection("PF")>
Public Class ClientMembersTests
    Private ReadOnly F As PFFixture

    Public Sub New(ByVal f As PFFixture)
        Me.F = f
    End Sub

    <Fact>
    Public Sub BackupRules_AddedAreListedWithTheOthers_AndAddedOrDeletedReachTheEnginesKey()
        ' A new TempUID per run keeps this test's BackupRule subkey apart from any real user's and
        ' from earlier runs.
        F.PF.TempUID = "clienttest-" & Guid.NewGuid().ToString("N")
        Dim first As String = "C:\ClientTest\Docs", second As String = "C:\ClientTest\Photos"
        Try
            Assert.True(F.PF.Backup_AddRule(first))
            Assert.True(F.PF.Backup_AddRule(second))

            ' Paths are compared upper-cased, so the assertions do not depend on the case in which
            ' the rule table stores them.
            Dim listed = F.PF.Backup_GetRuleListFromRuletable(PublicFunction.GetRuleList_RuleType.BackupOnlyRule).GetValueList().Cast(Of String)().Select(Function(x) x.ToUpper).ToList()
            Assert.Contains(first.ToUpper, listed)
            Assert.Contains(second.ToUpper, listed)
            Dim engineKey As RegistryKey = Registry.CurrentUser.OpenSubKey("SOFTWARE\OBSAZA\OmniStore\YoStore\" & F.PF.TempUID & "\BackupRule")
            ' The engine's key holds each added rule as a value named by its path, with data "0".
            Assert.Equal("0", CStr(engineKey.GetValue(second)))

            F.PF.Backup_DelRule(second)
            Assert.DoesNotContain(second.ToUpper, F.PF.Backup_GetRuleListFromRuletable().GetValueList().Cast(Of String)().Select(Function(x) x.ToUpper))
            ' The key is opened again after the delete: the deleted path's value must be gone,
            ' while the value of the rule still standing stays "0".
            Assert.Null(Registry.CurrentUser.OpenSubKey("SOFTWARE\OBSAZA\OmniStore\YoStore\" & F.PF.TempUID & "\BackupRule").GetValue(second))
            Assert.Equal("0", CStr(engineKey.GetValue(first)))
        Finally
            F.PF.Backup_DelRule(first)
            F.PF.Backup_DelRule(second)
            ' Passing False lets the tree delete pass quietly when the key is already absent.
            Registry.CurrentUser.DeleteSubKeyTree("SOFTWARE\OBSAZA\OmniStore\YoStore\" & F.PF.TempUID, False)
            F.PF.TempUID = ""
        End Try
    End Sub

    <Fact>
    Public Sub FileExtChangeWarning_KeepsEachState_AndReadsTheFormerTrueAsEnable()
        Dim saved As String = F.PF.GetSettingValue("FileExtChangeW", "", True)
        Try
            F.PF.SetSettingValue("FileExtChangeW", "1", True)
            ' A stored "1" is the former true value, and the property reads it back as Enable.
            Assert.Equal(PublicFunction.FileExtChangeWarningrETURN.Enable, F.PF.EventOP_FileExtChangeWarning_Enable)
            ' Each remaining state is written through the property and must read back unchanged.
            For Each state As PublicFunction.FileExtChangeWarningrETURN In {PublicFunction.FileExtChangeWarningrETURN.Check, PublicFunction.FileExtChangeWarningrETURN.Normal, PublicFunction.FileExtChangeWarningrETURN.NoCheck, PublicFunction.FileExtChangeWarningrETURN.Disable}
                F.PF.EventOP_FileExtChangeWarning_Enable = state
                Assert.Equal(state, F.PF.EventOP_FileExtChangeWarning_Enable)
            Next
        Finally
            F.PF.SetSettingValue("FileExtChangeW", saved, True)
        End Try
    End Sub

    <Fact>
    Public Sub ClearErrEmptyGateway_DropsAnErrorMarkOrAnEmptyHost_AndKeepsAGateway()
        Dim saved As String = F.PF.RegkeyServiceGatewayURL
        Try
            ' "ERR" and URLs with nothing after the scheme all count as unusable, and each is
            ' cleared to an empty string. A URL with a host is kept as it is.
            For Each bad As String In {"ERR", "https://", "https:///"}
                F.PF.RegkeyServiceGatewayURL = bad
                F.PF.Clear_ErrEmpty_RegkeyServiceGatewayURL()
                Assert.Equal("", F.PF.RegkeyServiceGatewayURL)
            Next
            F.PF.RegkeyServiceGatewayURL = "https://sg.example/sg/"
            F.PF.Clear_ErrEmpty_RegkeyServiceGatewayURL()
            Assert.Equal("https://sg.example/sg/", F.PF.RegkeyServiceGatewayURL)
        Finally
            F.PF.RegkeyServiceGatewayURL = saved
        End Try
    End Sub

    <Fact>
    Public Sub CheckNet_WithATimeLimit_GivesFalseWhenTheServerDoesNotAnswerInTime()
        ' The listener queues TCP connections but never accepts them or speaks TLS, so an HTTPS
        ' check against it stalls in the handshake.
        Dim silent As New TcpListener(IPAddress.Loopback, 0)
        silent.Start()
        Try
            Dim SAPI As ServerAPI = ServerAPI.GetServerAPI(F.PF, False, "")
            Dim watch As Stopwatch = Stopwatch.StartNew()
            ' The last argument is the time limit. The check must give False, and the 10-second
            ' bound shows it returned on that limit rather than waiting for the stalled handshake.
            Assert.False(SAPI.CheckNet("https://127.0.0.1:" & CType(silent.LocalEndpoint, IPEndPoint).Port & "/", "", 1))
            Assert.True(watch.Elapsed.TotalSeconds < 10)
        Finally
            ' The check goes on behind the time limit; closing its connection ends it, so that no
            ' pending handshake is left for the other tests' requests.
            Dim waited As Stopwatch = Stopwatch.StartNew()
            ' Waits up to 2 seconds for the check's connection to be queued, so it can be accepted
            ' and closed below.
            While Not silent.Pending() AndAlso waited.Elapsed.TotalSeconds < 2
                Threading.Thread.Sleep(50)
            End While
            If silent.Pending() Then silent.AcceptTcpClient().Close()
            silent.Stop()
        End Try
    End Sub
    ''' <summary>In a rule's path, _ is a letter: deleting A_B leaves AxB's rule standing.</summary>
    <Fact>
    Public Sub BackupRules_DeletingAPathWithAnUnderscore_KeepsTheRuleItsPatternWouldMatch()
        F.PF.TempUID = "clienttest-" & Guid.NewGuid().ToString("N")
        Dim keep As String = "C:\ClientTest\AxB", gone As String = "C:\ClientTest\A_B"
        Try
            Assert.True(F.PF.Backup_AddRule(keep))
            Assert.True(F.PF.Backup_AddRule(gone))

            ' Only A_B's rule may go. AxB's rule, which a pattern reading _ as any one character
            ' would also match, must remain listed.
            F.PF.Backup_DelRule(gone)
            Dim listed = F.PF.Backup_GetRuleListFromRuletable().GetValueList().Cast(Of String)().Select(Function(x) x.ToUpper).ToList()
            Assert.Contains(keep.ToUpper, listed)
            Assert.DoesNotContain(gone.ToUpper, listed)
        Finally
            F.PF.Backup_DelRule(keep)
            F.PF.Backup_DelRule(gone)
            Registry.CurrentUser.DeleteSubKeyTree("SOFTWARE\OBSAZA\OmniStore\YoStore\" & F.PF.TempUID, False)
            F.PF.TempUID = ""
        End Try
    End Sub
End Class
