' Runs the service's RunWow end to end and checks both the registration request it sends and what
' it records. Setup follows a fixed order. A free loopback port is found and an HttpListener
' starts on it, then the registration-server settings in HKCU are pointed at that listener.
' Wake-on-WAN is switched on with its marker file, and Mono's event log is sent to a private
' folder. Only after that does the service host start. The Finally block undoes each change,
' stopping the host before the listener closes.
Imports System.IO
Imports System.Net
Imports System.ServiceModel
Imports Microsoft.Win32
Imports Xunit

''' <summary>The service's RunWow as a client sees it.</summary>
<ServiceContract(Name:="ITorviNia", Namespace:="http://tempuri.org/")>
Public Interface IWowClient
    <OperationContract()>
    Sub RunWow(ByVal BriveriaID As String, ByVal DevID As String, ByVal reNew As Boolean)
End Interface

''' <summary>
''' RunWow through the service's endpoint, with wake-on-WAN switched on (Wow.on), the registration
''' server named by WowServerIP/WowServerPort a listener on 127.0.0.1, and the event log kept in a
''' folder of the test's own.
''' </summary>
Public Class WowTests

    <Fact>
    Public Sub RunWow_ArmsTheAdapter_RegistersIt_AndRecordsTheAnswer()
        Dim wowDir As String = Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.CommonApplicationData), "BRIVERIA", "WOW")
        Dim logDir As String = Path.Combine(Path.GetTempPath(), "wowlog-" & Guid.NewGuid().ToString("N"))
        Dim hadOn As Boolean = File.Exists(Path.Combine(wowDir, "Wow.on"))
        ' SavedSettings snapshots the HKCU settings key before WowServerIP and WowServerPort are
        ' written, so Restore can put the earlier values back and delete the test's log folder.
        Dim saved As New SavedSettings()
        ' Binding to port 0 lets the system choose a free port. The probe is stopped at once so
        ' the HttpListener can claim that same number.
        Dim probe As New Sockets.TcpListener(IPAddress.Loopback, 0)
        probe.Start()
        Dim port As Integer = CType(probe.LocalEndpoint, IPEndPoint).Port
        probe.Stop()
        Dim listener As New HttpListener()
        listener.Prefixes.Add("http://127.0.0.1:" & port & "/")
        listener.Start()
        Using k As RegistryKey = Registry.CurrentUser.CreateSubKey(SavedSettings.Key)
            k.SetValue("WowServerIP", "127.0.0.1")
            k.SetValue("WowServerPort", CStr(port))
        End Using
        Directory.CreateDirectory(wowDir)
        File.Create(Path.Combine(wowDir, "Wow.on")).Dispose()
        ' A "local:" event-log type makes Mono keep entries as files under logDir, so the test
        ' reads only entries written during this run.
        Environment.SetEnvironmentVariable("MONO_EVENTLOG_TYPE", "local:" & logDir)
        Dim wcf As New MelviMex.WCFClass()
        wcf.StartIt()
        Try
            Dim factory As New ChannelFactory(Of IWowClient)(New BasicHttpBinding(), New EndpointAddress("http://localhost:38068/BriveriaWebStorage"))
            factory.CreateChannel().RunWow("alice@example.com", "dev-0001", True)
            factory.Close()

            ' The listener is not answered until the request's path, query and signed
            ' Authorization header have been checked. The reply with status 0 is what the service
            ' then records.
            Dim got = listener.GetContextAsync()
            Assert.True(got.Wait(20000), "no registration request")
            Dim req As HttpListenerRequest = got.Result.Request
            Assert.Equal("/wakeonwan/registerdevice", req.Url.AbsolutePath)
            Assert.Equal("alice@example.com", req.QueryString("userid"))
            Assert.Equal("dev-0001", req.QueryString("deviceguid"))
            Assert.Contains("signature_method=""HMAC-SHA1""", req.Headers("Authorization"))
            Dim answer As Byte() = Text.Encoding.UTF8.GetBytes("{""status"":0}")
            got.Result.Response.OutputStream.Write(answer, 0, answer.Length)
            got.Result.Response.Close()

            ' Opens the log anew on each call, so the polling loop sees entries written after it
            ' started.
            Dim recorded = Function() New EventLog("Wow Log").Entries.Cast(Of EventLogEntry)().Select(Function(e) e.Message).ToList()
            Dim until As Date = Now.AddSeconds(15)
            ' The outcome is logged after the reply arrives, so the loop polls every 100 ms for up
            ' to 15 seconds.
            Do Until recorded().Contains("Regist WoW OK!") OrElse Now > until
                Threading.Thread.Sleep(100)
            Loop
            Assert.Contains("Regist WoW OK!", recorded())
            Assert.Contains("Wow Support Intel", recorded())
            Assert.True(File.Exists(Path.Combine(wowDir, "Wow.Support")))
        Finally
            wcf.StopIt()
            listener.Close()
            Environment.SetEnvironmentVariable("MONO_EVENTLOG_TYPE", Nothing)
            ' The marker is deleted only when the test created it, so a machine that already had
            ' wake-on-WAN switched on keeps it.
            If Not hadOn Then File.Delete(Path.Combine(wowDir, "Wow.on"))
            File.Delete(Path.Combine(wowDir, "Wow.Support"))
            saved.Restore(logDir)
        End Try
    End Sub

End Class
