' Downloads a new-version file on a background thread and then raises BkWorkerToDo. Callers set
' NewVerUrl, downPath and PF, then call Start. The worker reads proxy choices from the current
' user's registry, configures a WebClient and saves the file to downPath. Any error is swallowed,
' and the event is raised afterwards either way.
Imports System.Threading
Imports weldeBex

Namespace EvbeRen
Public Class Thread_NewVerDownload

    Private m_Thread As Thread = Nothing
    Dim m_Controler As PublicFunction = Nothing
    Dim m_Params As Object = Nothing
    Public NewVerUrl As String = ""
    Public downPath As String = ""
    Public Delegate Sub BkWorkerDelegate(ByVal Params As [Object])
    Public Event BkWorkerToDo()
    Public PF As PublicFunction

    Public Sub New(ctrl As PublicFunction)
        m_Controler = ctrl
    End Sub


    Public Sub Start()
        Dim t As ThreadStart = New ThreadStart(AddressOf BkWorker_ToDo)
        m_Thread = New Thread(t)
        ' As a background thread, it does not keep the process alive if the application exits
        ' mid-download.
        m_Thread.IsBackground = True
        m_Thread.Name = "BRIVERIA WebStorage New Version Download" & Now.ToShortTimeString
        m_Thread.Start()
    End Sub

    ''' <summary>執行緒要做的工作</summary>
    Private Sub BkWorker_ToDo()
        Try
            Using wc As New System.Net.WebClient
            Dim url, port, username, password As String
            ' PF is used here on the worker thread, so it must be assigned before Start is called.
            Using regKey As Microsoft.Win32.RegistryKey = PF.OpenCurrentUserReg("SOFTWARE\ECAREME\OmniStore\YoStore", False)
            ' A missing UseProxy value defaults to "A", so automatic proxy detection is used; any
            ' value other than "N" or "A" selects the manual settings below.
            If regKey.GetValue("UseProxy", "A") = "N" Then
                wc.Proxy = Nothing
            ElseIf regKey.GetValue("UseProxy", "A") = "A" Then
                PF.AutoProxy(wc)
            Else
                url = regKey.GetValue("ProxyUrl", "")
                port = regKey.GetValue("ProxyPort", "")
                username = regKey.GetValue("ProxyUID", "")
                password = regKey.GetValue("ProxyPassword", "")
                If url = "" Then
                    wc.Proxy = Nothing
                Else
                    '設定Proxy
                    Dim myProxy As System.Net.WebProxy
                    If port = "" Then
                        'Establish the new WebProxy.
                        myProxy = New System.Net.WebProxy(url)
                    Else
                        ' A non-numeric port such as "abc" falls back to the URL-only proxy
                        ' instead of reaching CInt.
                        If IsNumeric(port) Then
                            myProxy = New System.Net.WebProxy(url, CInt(port))
                        Else
                            myProxy = New System.Net.WebProxy(url)
                        End If
                    End If
                    'Assign the proxy to the WebClient.
                    If username <> "" Then
                        myProxy.Credentials = New System.Net.NetworkCredential(username, password)
                    End If
                    wc.Proxy = myProxy
                End If
            End If
            End Using
            ' On runtime major version 4 or later the header names Windows NT 10.0, otherwise NT
            ' 6.1.
            If Environment.Version.Major >= 4 Then
                wc.Headers("User-Agent") = "Mozilla/5.0 (Windows NT 10.0; WOW64; Trident/7.0; rv:11.0) like Gecko "
            Else
                wc.Headers("User-Agent") = "Mozilla/5.0 (Windows NT 6.1; Trident/7.0; rv:11.0) like Gecko"
            End If
            wc.DownloadFile(NewVerUrl, downPath)
            End Using
        Catch ex As Exception
        End Try
        ' This is raised whether the download succeeded or threw, so handlers cannot tell the two
        ' apart from the event alone.
        RaiseEvent BkWorkerToDo()
    End Sub

End Class
End Namespace
