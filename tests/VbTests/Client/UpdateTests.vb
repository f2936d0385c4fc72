' Exercises the client's update jobs against a local HTTPS listener. FeedServer picks a free
' loopback port and makes a self-signed certificate for it with makecert, in the folder Mono's
' HttpListener reads. It adds that certificate to the current user's root store, answers each
' request from a dictionary of fixed replies, and records every path asked for. UpdateTests builds
' a fresh settings object in a temporary folder, points the service portal URL at the server, then
' drives UpdateClass, FormPopup and UpdateRansomwareClass. Dispose closes the server and removes
' its certificate before the saved settings are put back.
Imports System.IO
Imports System.Net
Imports System.Net.Sockets
Imports System.Security.Cryptography
Imports System.Text
Imports System.Threading
Imports EvbeRen
Imports WeldeBex
Imports Xunit

Namespace Client
''' <summary>
''' An HTTPS listener on 127.0.0.1 that answers each path (with its query) with its fixed reply,
''' and "" to any other, and keeps the paths asked for. Under Mono the HttpClientHandler the
''' update check uses trusts only the user's certificate store (PF.SetPassSslError reaches
''' WebClient, not HttpClient), so its certificate, whose subject is its own, is trusted there
''' while it runs, as the settings step trusts the stand-in server's.
''' </summary>
Public Class FeedServer
    Implements IDisposable

    Public ReadOnly Url As String
    ''' <summary>
    ''' Every path and query received, in arrival order, including those with no reply set; it is
    ''' guarded by the Replies lock, like the dictionary.
    ''' </summary>
    Private ReadOnly Asked As New List(Of String)
    Private ReadOnly Replies As New Dictionary(Of String, String)
    Private ReadOnly Listener As New HttpListener()
    Private ReadOnly CertFiles As String()
    ''' <summary>
    ''' Kept so that Dispose removes exactly the certificate the constructor imported.
    ''' </summary>
    Private ReadOnly Trusted As Mono.Security.X509.X509Certificate

    Public Sub New()
        ' Binding to port 0 lets the system choose a free port; the probe is stopped at once so
        ' HttpListener can bind the same port.
        Dim probe As New TcpListener(IPAddress.Loopback, 0)
        probe.Start()
        Dim port As Integer = CType(probe.LocalEndpoint, IPEndPoint).Port
        probe.Stop()
        ' Mono's HttpListener takes its HTTPS certificate from <port>.cer/.pvk in this folder.
        Dim certDir As String = Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.ApplicationData), ".mono", "httplistener")
        Directory.CreateDirectory(certDir)
        ' Index 0 is the certificate and index 1 the private key; both names carry the port, so
        ' each server has its own pair and Dispose deletes both.
        CertFiles = {Path.Combine(certDir, port & ".cer"), Path.Combine(certDir, port & ".pvk")}
        Using p As Process = Process.Start(New ProcessStartInfo("makecert", "-r -n ""CN=127.0.0.1, OU=update feed " & port & """ -sv """ & CertFiles(1) & """ """ & CertFiles(0) & """") With {.UseShellExecute = False, .RedirectStandardOutput = True})
            p.StandardOutput.ReadToEnd()
            p.WaitForExit()
        End Using
        ' This must come after makecert has exited, since it reads the .cer file that makecert
        ' wrote.
        Trusted = New Mono.Security.X509.X509Certificate(File.ReadAllBytes(CertFiles(0)))
        ' Imported before the listener starts, so the first client call already finds it in the
        ' user's root store.
        Mono.Security.X509.X509StoreManager.NewCurrentUser.TrustedRoot.Import(Trusted)
        Url = "https://127.0.0.1:" & port
        ' HttpListener prefixes must end in a slash; this one covers every path on the port.
        Listener.Prefixes.Add(Url & "/")
        Listener.Start()
        ' Only one accept is pending at a time; Answer queues the next one.
        Listener.BeginGetContext(AddressOf Answer, Nothing)
    End Sub

    ''' <summary>
    ''' Sets or replaces the body sent for one exact path and query, e.g.
    ''' "/feed/?id=U1&amp;v=1.0&amp;r=1"; a later call with the same key overwrites the earlier
    ''' reply.
    ''' </summary>
    Public Sub Reply(ByVal pathAndQuery As String, ByVal body As String)
        SyncLock Replies
            Replies(pathAndQuery) = body
        End SyncLock
    End Sub

    ''' <summary>
    ''' Counts exact matches only, so a request that differs in any query parameter is not counted.
    ''' </summary>
    Public Function AskedFor(ByVal pathAndQuery As String) As Integer
        SyncLock Replies
            Return Asked.FindAll(Function(a) a = pathAndQuery).Count
        End SyncLock
    End Function

    ''' <summary>
    ''' Callback for each accepted request; it runs on a thread-pool thread, which is why it shares
    ''' the lock with Reply and AskedFor.
    ''' </summary>
    Private Sub Answer(ByVal ar As IAsyncResult)
        Dim ctx As HttpListenerContext
        Try
            ' EndGetContext throws once Dispose has closed the listener; returning then ends the
            ' accept loop instead of raising on a pool thread.
            ctx = Listener.EndGetContext(ar)
        Catch ex As Exception
            Return
        End Try
        ' Queued before this response is written, so a second request can be accepted while this
        ' one is answered.
        Listener.BeginGetContext(AddressOf Answer, Nothing)
        Dim body As String = ""
        SyncLock Replies
            Asked.Add(ctx.Request.Url.PathAndQuery)
            ' TryGetValue leaves body as Nothing on a miss, so it is set back to an empty string;
            ' unknown paths get a reply with an empty body.
            If Not Replies.TryGetValue(ctx.Request.Url.PathAndQuery, body) Then body = ""
        End SyncLock
        Dim b As Byte() = Encoding.UTF8.GetBytes(body)
        ' The declared length is the UTF-8 byte count, not the character count.
        ctx.Response.ContentLength64 = b.Length
        ctx.Response.OutputStream.Write(b, 0, b.Length)
        ctx.Response.Close()
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        ' The listener is closed first, so no request arrives after the certificate has left the
        ' store and its files are gone.
        Listener.Close()
        Mono.Security.X509.X509StoreManager.NewCurrentUser.TrustedRoot.Remove(Trusted)
        For Each f As String In CertFiles
            File.Delete(f)
        Next
    End Sub
End Class

''' <summary>
''' The client's update jobs: UpdateClass's check, FormPopup's download and its checks, and the
''' size and MD5 rules of the extension-list download. Feed and files come from a FeedServer;
''' the feed URL is set the way the client sets a private client's update server. The settings
''' in HKCU are put back afterwards.
''' </summary>
Public Class UpdateTests
    Implements IDisposable

    ''' <summary>
    ''' Field initialisers run before the constructor body, so the settings are saved before the
    ''' constructor changes them.
    ''' </summary>
    Private ReadOnly Saved As New SavedSettings
    ''' <summary>
    ''' A new folder name per instance, since xUnit creates a new class instance for each test.
    ''' </summary>
    Private ReadOnly Folder As String = Path.Combine(Path.GetTempPath(), "updtest-" & Guid.NewGuid().ToString("N"))
    ''' <summary>
    ''' Each test gets its own server, port and certificate.
    ''' </summary>
    Private ReadOnly Server As New FeedServer

    Public Sub New()
        ' The update classes read the global PF and SAPI, so both are replaced here; SAPI is built
        ' only after the portal URL points at the server.
        PublicModule.PF = SavedSettings.NewPF(Folder)
        PublicModule.PF.UseProxy = "N"
        PublicModule.PF.SetSettingValue("servicePortalURL", Server.Url)
        PublicModule.SAPI = ServerAPI.GetServerAPI(PublicModule.PF, False, "")
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        ' The server goes first, then the settings are restored and the folder handed over.
        Server.Dispose()
        Saved.Restore(Folder)
    End Sub

    ''' <summary>
    ''' Lower-case hex with no dashes: 16 hash bytes become 32 characters, the form put into
    ''' UpdateDownloadMD5 and the extension-list info.
    ''' </summary>
    Private Shared Function Md5Hex(ByVal data As Byte()) As String
        Return BitConverter.ToString(MD5.Create().ComputeHash(data)).Replace("-", "").ToLowerInvariant()
    End Function

    <Fact>
    Public Sub CheckUpdate_AsksOverHttps_WithTheUserAndVersion_AndTheUsersOwnCheckMarked()
        ' The reply key must match the request exactly: id from Uid, v from the product version,
        ' and r=1, which this test ties to UpdateByUser being set.
        Server.Reply("/feed/?id=U1&v=" & Windows.Forms.Application.ProductVersion & "&r=1", "")
        Dim uc As New UpdateClass(Folder) With {.Uid = "U1", .UpdateByUser = True}
        uc.rss_update_url = Server.Url.Replace("https://", "http://") & "/feed/?id=%aid%&v=%version%"

        ' An empty feed offers nothing, so the result is AlreadyLatestVersion.
        Assert.Equal(UpdateClass.CheckUpdate_Return.AlreadyLatestVersion, uc.CheckUpdate())
        Assert.Equal(1, Server.AskedFor("/feed/?id=U1&v=" & Windows.Forms.Application.ProductVersion & "&r=1"))
    End Sub

    ' An offered version's link is read with the key literal the code holds (empty); no link
    ' decrypts with it, so the offer ends on the check's error path.
    <Theory>
    <InlineData("", UpdateClass.CheckUpdate_Return.AlreadyLatestVersion)>
    <InlineData("<rss version=""2.0""><channel><title>updates</title></channel></rss>", UpdateClass.CheckUpdate_Return.AlreadyLatestVersion)>
    <InlineData("<rss version=""2.0""><channel><item><link>q83vASNFZ4mrze8BI0VniQ==</link><guid>9.0.0.0</guid><description></description></item></channel></rss>", UpdateClass.CheckUpdate_Return.HadError)>
    <InlineData("<html><body>not a feed", UpdateClass.CheckUpdate_Return.HadError)>
    Public Sub CheckUpdate_ReadsTheFeedAnswer(ByVal feed As String, ByVal expected As UpdateClass.CheckUpdate_Return)
        ' Each theory case puts its own feed text under the same path.
        Server.Reply("/gus/AWS/awssync4win/", feed)
        Dim uc As New UpdateClass(Folder) With {.rss_update_url = Server.Url & "/gus/AWS/awssync4win/"}

        Assert.Equal(expected, uc.CheckUpdate())
        ' Whatever the outcome, no case leaves the check marked as found or a download URL behind.
        Assert.False(uc.UpdateCheck_Yes)
        Assert.Equal("", uc.UpdateDownloadUrl)
    End Sub

    <Fact>
    Public Sub Download_FromTheUpdatePopup_ThatFailsItsChecks_IsDeleted()
        Server.Reply("/files/setup.exe", "MZ an installer with no signature")
        ' Size "5" and the MD5 of "another file" both differ from the served body, so the download
        ' fails its size and MD5 checks as well as the signature check.
        Dim checker As New UpdateClass(Folder) With {.UpdateDownloadSize = "5", .UpdateDownloadMD5 = Md5Hex(Encoding.UTF8.GetBytes("another file"))}
        ' The popup takes its checker from the module's shared updateChecker field, reached by
        ' reflection and set with a Nothing target because the field is shared.
        GetType(FormPopup).Assembly.GetType("EvbeRen.TimerActionModule").GetField("updateChecker").SetValue(Nothing, checker)
        ' The download lands in the application-data folder named after the product, under the
        ' fixed file name watched below.
        Dim dir As String = Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.ApplicationData), PublicModule.PF.ProductFullName)
        Directory.CreateDirectory(dir)
        Dim target As String = Path.Combine(dir, "Briveria Webstorage Upate.exe")
        ' The watcher is armed before the download starts, so a quick deletion is not missed; the
        ' wait allows the deletion to come after Download_New_Version returns.
        Dim deleted As New ManualResetEvent(False)
        Using watcher As New FileSystemWatcher(dir, "Briveria Webstorage Upate.exe")
            AddHandler watcher.Deleted, Sub(s, e) deleted.Set()
            watcher.EnableRaisingEvents = True
            Using popup As New FormPopup With {.PF = PublicModule.PF}
                popup.Download_New_Version(Server.Url & "/files/setup.exe")
                Assert.True(deleted.WaitOne(TimeSpan.FromSeconds(30)), "the downloaded file was not deleted")
            End Using
        End Using

        ' The file was fetched exactly once before being removed.
        Assert.Equal(1, Server.AskedFor("/files/setup.exe"))
        Assert.False(File.Exists(target))
    End Sub

    <Fact>
    Public Sub UpdateFileCheck_RefusesAFileWithNoSignature_EvenWithTheRightSizeAndMd5()
        Dim data As Byte() = Encoding.UTF8.GetBytes("MZ an installer with no signature")
        Dim file As String = Path.Combine(Folder, "setup.exe")
        IO.File.WriteAllBytes(file, data)
        ' Size and MD5 both match the file exactly, so only the missing signature can make the
        ' check return False.
        Dim checker As New UpdateClass(Folder) With {.UpdateDownloadSize = CStr(data.Length), .UpdateDownloadMD5 = Md5Hex(data)}

        Assert.False(checker.CheckFileIsRightWithUpdateInfo(file))
    End Sub

    <Theory>
    <InlineData(0, False, True)>
    <InlineData(1, False, False)>
    <InlineData(0, True, False)>
    Public Sub ExtensionListCheck_NeedsTheFeedsSizeAndMd5(ByVal sizeOff As Integer, ByVal otherMd5 As Boolean, ByVal expected As Boolean)
        ' Two lines ending in LF, 7 bytes each, 14 bytes in all.
        Dim data As Byte() = Encoding.UTF8.GetBytes(".locky" & vbLf & ".crypt" & vbLf)
        Dim file As String = Path.Combine(Folder, "RansomwareList.txt")
        IO.File.WriteAllBytes(file, data)
        ' A sizeOff of 1 states 15 bytes against the 14 written, and otherMd5 swaps in the hash of
        ' different text; only the case with both right is expected to pass.
        Dim info As New UpdateRansomwareClass.CheckUpdate_Return With {
            .UpdateDownloadSize = CStr(data.Length + sizeOff),
            .UpdateDownloadMD5 = If(otherMd5, Md5Hex(Encoding.UTF8.GetBytes(".other" & vbLf)), Md5Hex(data))}

        Assert.Equal(expected, New UpdateRansomwareClass(Folder).CheckFileIsRightWithUpdateInfo(file, info, True))
    End Sub
End Class
End Namespace
