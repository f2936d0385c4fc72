' Starts the WCF service in-process and calls it through a client channel, with a local HTTPS
' listener acting as the portal. TorviNiaHost picks a free port, makes a self-signed certificate
' for Mono's HttpListener and accepts any server certificate. It writes the listener's URL as
' servicePortalURL in both registry hives before starting the service. The listener records each
' request as path, LF and body, and answers from a queue that Reset refills; xUnit's class fixture
' shares one host across all the tests. Dispose undoes each change in turn: channel, service,
' listener, callback, registry values and certificate files.
Imports System.IO
Imports System.Net
Imports System.Net.Security
Imports System.ServiceModel
Imports System.Text
Imports System.Xml
Imports Microsoft.Win32
Imports Xunit

''' <summary>The service's contract as a client sees it (the same name and namespace).</summary>
<ServiceContract(Name:="ITorviNia", Namespace:="http://tempuri.org/")>
Public Interface ITorviNiaClient
    <OperationContract()>
    Function NewRegister(ByVal UserID As String, ByVal UserPWD As String, ByVal SID As String) As String
    <OperationContract()>
    Function NewRegisterString(ByVal UserID As String, ByVal UserPWD As String, ByVal SID As String) As String
    <OperationContract()>
    Function XmlReturnStatus(ByVal InXml As String) As String
    <OperationContract()>
    Function IsAlive() As Boolean
End Interface

''' <summary>
''' The service host as the Windows service opens it, the portal a test listener on 127.0.0.1
''' (HTTPS, as the portal calls go) that gives fixed replies, and the portal URL in the settings
''' the service reads.
''' </summary>
Public Class TorviNiaHost
    Implements IDisposable

    Private Const YoStore As String = "SOFTWARE\OBSAZA\OmniStore\YoStore"
    Public ReadOnly Port As Integer
    ''' <summary>
    ''' Each entry is the request's path, a LF, then its body; Field splits it at the first LF.
    ''' </summary>
    Public ReadOnly Requests As New List(Of String)
    ''' <summary>
    ''' Replies are used in order, one per request; once the queue is empty, each reply has an empty
    ''' body.
    ''' </summary>
    Public ReadOnly Replies As New Queue(Of String)
    Private ReadOnly Listener As New HttpListener()
    Private ReadOnly Wcf As New MelviMex.WCFClass()
    Private ReadOnly Factory As ChannelFactory(Of ITorviNiaClient)
    Public ReadOnly Client As ITorviNiaClient
    Private ReadOnly CertFiles As String()
    ''' <summary>
    ''' Value per hive before the test wrote it, or Nothing when there was none, so Dispose knows
    ''' whether to restore or delete.
    ''' </summary>
    Private ReadOnly SavedUrls As New Dictionary(Of RegistryKey, Object)
    Private ReadOnly SavedCallback As RemoteCertificateValidationCallback

    Public Sub New()
        Dim probe As New Sockets.TcpListener(IPAddress.Loopback, 0)
        probe.Start()
        Port = CType(probe.LocalEndpoint, IPEndPoint).Port
        probe.Stop()

        ' Mono's HttpListener takes its HTTPS certificate from <port>.cer/.pvk in this folder.
        Dim certDir As String = Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.ApplicationData), ".mono", "httplistener")
        Directory.CreateDirectory(certDir)
        CertFiles = {Path.Combine(certDir, Port & ".cer"), Path.Combine(certDir, Port & ".pvk")}
        Using p As Process = Process.Start(New ProcessStartInfo("makecert", "-r -n ""CN=127.0.0.1"" -sv """ & CertFiles(1) & """ """ & CertFiles(0) & """") With {.UseShellExecute = False, .RedirectStandardOutput = True})
            p.StandardOutput.ReadToEnd()
            p.WaitForExit()
        End Using
        ' The previous callback is kept for Dispose; until then every certificate is accepted, so
        ' the service's HTTPS calls reach the listener's self-made one.
        SavedCallback = ServicePointManager.ServerCertificateValidationCallback
        ServicePointManager.ServerCertificateValidationCallback = Function(s, c, ch, e) True

        Listener.Prefixes.Add("https://127.0.0.1:" & Port & "/")
        Listener.Start()
        Listener.BeginGetContext(AddressOf Answer, Nothing)

        ' Both hives get the listener's URL, each hive's old value being kept first.
        For Each hive As RegistryKey In {Registry.CurrentUser, Registry.LocalMachine}
            Using k As RegistryKey = hive.CreateSubKey(YoStore)
                SavedUrls(hive) = k.GetValue("servicePortalURL")
                k.SetValue("servicePortalURL", "https://127.0.0.1:" & Port)
            End Using
        Next

        ' Started only once the registry holds the listener's URL.
        Wcf.StartIt()
        ' The client talks plain HTTP with BasicHttpBinding to port 38068, where the tests expect
        ' the service to listen.
        Factory = New ChannelFactory(Of ITorviNiaClient)(New BasicHttpBinding(), New EndpointAddress("http://localhost:38068/BriveriaWebStorage"))
        Client = Factory.CreateChannel()
    End Sub

    Private Sub Answer(ByVal ar As IAsyncResult)
        Dim ctx As HttpListenerContext
        Try
            ctx = Listener.EndGetContext(ar)
        Catch ex As Exception
            Return
        End Try
        Listener.BeginGetContext(AddressOf Answer, Nothing)
        ' The body is read before the lock is taken, so a slow upload does not hold the lock.
        Dim body As String = New StreamReader(ctx.Request.InputStream).ReadToEnd()
        Dim reply As String
        SyncLock Requests
            Requests.Add(ctx.Request.Url.AbsolutePath & vbLf & body)
            reply = If(Replies.Count > 0, Replies.Dequeue(), "")
        End SyncLock
        Dim b As Byte() = Encoding.UTF8.GetBytes(reply)
        ctx.Response.OutputStream.Write(b, 0, b.Length)
        ctx.Response.Close()
    End Sub

    ''' <summary>
    ''' The host is shared, so this clears what earlier tests left and queues the replies for the
    ''' coming calls, in order.
    ''' </summary>
    Public Sub Reset(ByVal ParamArray replyTexts As String())
        SyncLock Requests
            Requests.Clear()
            Replies.Clear()
            For Each r As String In replyTexts
                Replies.Enqueue(r)
            Next
        End SyncLock
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        Try
            ' Abort rather than Close, with any error ignored, so teardown goes on even when the
            ' channel is faulted.
            Factory.Abort()
        Catch ex As Exception
        End Try
        Wcf.StopIt()
        Listener.Close()
        ServicePointManager.ServerCertificateValidationCallback = SavedCallback
        For Each hive As RegistryKey In SavedUrls.Keys
            Using k As RegistryKey = hive.CreateSubKey(YoStore)
                If SavedUrls(hive) Is Nothing Then
                    ' The value did not exist before, so it is deleted; False means no error if it
                    ' is already gone.
                    k.DeleteValue("servicePortalURL", False)
                Else
                    k.SetValue("servicePortalURL", SavedUrls(hive))
                End If
            End Using
        Next
        For Each f As String In CertFiles
            File.Delete(f)
        Next
    End Sub
End Class

Public Class TorviNiaTests
    Implements IClassFixture(Of TorviNiaHost)

    Private ReadOnly H As TorviNiaHost

    Public Sub New(ByVal host As TorviNiaHost)
        H = host
    End Sub

    ''' <summary>
    ''' Skips the path line and parses the rest as XML, e.g. "/member/newregister/", LF,
    ''' "&lt;newregister&gt;…" gives the newregister document.
    ''' </summary>
    Private Shared Function Field(ByVal request As String, ByVal xpath As String) As String
        Dim doc As New XmlDocument()
        doc.LoadXml(request.Substring(request.IndexOf(vbLf) + 1))
        Return doc.SelectSingleNode(xpath).InnerText
    End Function

    <Fact>
    Public Sub NewRegister_PostsTheRegistrationAndReturnsThePortalStatus()
        H.Reset("<newregister><status>0</status><registrationuri>r</registrationuri></newregister>")

        Assert.True(H.Client.IsAlive())
        ' The user ID is passed with spaces around it, and the posted userid has them trimmed.
        Assert.Equal("0", H.Client.NewRegister(" new@example.org ", "pw-hash", "10000"))

        Assert.Equal(1, H.Requests.Count)
        Assert.StartsWith("/member/newregister/" & vbLf, H.Requests(0))
        Assert.Equal("new@example.org", Field(H.Requests(0), "newregister/userid"))
        Assert.Equal("pw-hash", Field(H.Requests(0), "newregister/hashpwd"))
        ' The first attempt does not ask to ignore the hardware data.
        Assert.Equal("0", Field(H.Requests(0), "newregister/ignorehardwaredata"))
        ' No adapter address is to be had without WMI: the code's own marker goes instead.
        Assert.Equal("MAC_ADDR_NA", Field(H.Requests(0), "newregister/provision/mac"))
    End Sub

    <Theory>
    <InlineData("3")>
    <InlineData("256")>
    Public Sub NewRegister_HardwareRefusalIsRetriedIgnoringTheHardware(ByVal refusal As String)
        ' The first reply refuses (3 or 256) and the second answers 7, which NewRegister returns.
        H.Reset("<newregister><status>" & refusal & "</status></newregister>", "<newregister><status>7</status></newregister>")

        Assert.Equal("7", H.Client.NewRegister("u@example.org", "h", "10000"))

        Assert.Equal(2, H.Requests.Count)
        Assert.Equal("0", Field(H.Requests(0), "newregister/ignorehardwaredata"))
        ' The retry is the same registration with ignorehardwaredata set to 1.
        Assert.Equal("1", Field(H.Requests(1), "newregister/ignorehardwaredata"))
    End Sub

    <Fact>
    Public Sub NewRegister_AnErrorComesBackAsErrAndItsMessage()
        ' No replies are queued: the Nothing user ID fails before any portal call, so no request
        ' is recorded.
        H.Reset()

        Dim result As String = H.Client.NewRegister(Nothing, "h", "10000")

        Assert.StartsWith("ERR:", result)
        ' The error message follows the "ERR:" prefix, so the result is longer than the prefix
        ' alone.
        Assert.True(result.Length > 4)
        Assert.Empty(H.Requests)
    End Sub

    <Fact>
    Public Sub NewRegisterString_And_XmlReturnStatus_RoundTrip()
        ' The client posts the encrypted request itself; the portal's encrypted answer is read back
        ' through XmlReturnStatus.
        Dim rj As New WeldeBex.CRijndael()
        ' NewRegisterString returns the request encrypted instead of posting it; the request is
        ' decrypted here to read its fields.
        Dim request As String = rj.StringDecrypt(H.Client.NewRegisterString("rt@example.org", "h2", "10000"), "")
        Dim doc As New XmlDocument()
        doc.LoadXml(request)
        Assert.Equal("rt@example.org", doc.SelectSingleNode("newregister/userid").InnerText)
        ' The request has no status element, so XmlReturnStatus gives an empty string.
        Assert.Equal("", H.Client.XmlReturnStatus(rj.StringEncrypt(request, "")))

        Dim status As XmlElement = doc.CreateElement("status")
        status.InnerText = "234"
        doc.DocumentElement.AppendChild(status)
        ' Once a status element is appended, the same call returns that element's text.
        Assert.Equal("234", H.Client.XmlReturnStatus(rj.StringEncrypt(doc.OuterXml, "")))
    End Sub
End Class
