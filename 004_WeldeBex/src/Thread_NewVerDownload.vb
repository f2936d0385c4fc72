' Downloads a file from NewVerUrl to downPath on a background thread and raises BkWorkerToDo when
' the attempt ends. Callers set NewVerUrl, downPath and PF, subscribe to the event, then call
' Start. Before downloading, the worker reads the proxy choice from the current user's registry.
' Failures are caught and discarded, so the event fires whether or not the file arrived.
Imports System.Threading
Imports System.Net
Public Class Thread_NewVerDownload
    'Each class contains its own desire thread. 
    'In a specific class area, data structure is a mess but in different class area data is clean
    '多執行緒必須先指向建構函式
    Public Delegate Sub BkWorkerDelegate(ByVal Params As Object)
    Public Event BkWorkerToDo() 'Declares the custom event.
    Private m_Thread As Thread = Nothing
    ''' <summary>
    ''' The constructor fills this field, but this class never reads it; the worker uses PF instead,
    ''' which must be assigned separately before Start.
    ''' </summary>
    Private m_Controler As PublicFunction = Nothing '多執行緒必須先指向建構函式
    Private m_Params As Object = Nothing
    Public NewVerUrl As String = ""
    Public downPath As String = ""
    Public PF As PublicFunction

    Public Sub New(ByVal ctrl As PublicFunction)
        '建構函式是為了讓在class之中（ex: PF.函式 ） 也能呼叫class外面的函式（當從外面實體化class時的帶入參數）
        m_Controler = ctrl
    End Sub

    ''' <summary>
    ''' A background thread won't keep the process alive at exit. The thread name carries the time
    ''' Start was called.
    ''' </summary>
    Public Sub Start()
        Dim ts As New ThreadStart(AddressOf BkWorker_ToDo)
        m_Thread = New Thread(ts)
        m_Thread.IsBackground = True
        m_Thread.Name = "BRIVERIA WebStorage New Version Download" & Now.ToShortTimeString
        m_Thread.Start()
    End Sub

    Private Sub BkWorker_ToDo()
        Try
            Using Req As New System.Net.WebClient()
            ' UseProxy selects the mode. N means no proxy. A, which is also the default when the
            ' value is absent, hands the client to PF.AutoProxy. Anything else builds a manual
            ' proxy from the stored URL, port and credentials.
            Using RegKey As Microsoft.Win32.RegistryKey = PF.OpenCurrentUserReg("SOFTWARE\OBSAZA\OmniStore\YoStore", False)
            If RegKey.GetValue("UseProxy", "A") = "N" Then
                Req.Proxy = Nothing
            ElseIf RegKey.GetValue("UseProxy", "A") = "A" Then
                PF.AutoProxy(Req)
            Else
                Dim strProxy As String = CStr(RegKey.GetValue("ProxyUrl", ""))
                Dim PortNumer As String = CStr(RegKey.GetValue("ProxyPort", ""))
                Dim ProxyUID As String = CStr(RegKey.GetValue("ProxyUID", ""))
                Dim ProxyPassword As String = CStr(RegKey.GetValue("ProxyPassword", ""))
                ' An empty proxy URL under manual mode means a direct connection, the same as N.
                If strProxy = "" Then
                    Req.Proxy = Nothing
                Else
                    Dim wproxy As WebProxy
                    If PortNumer = "" Then
                        wproxy = New WebProxy(strProxy)
                    Else
                        ' A non-numeric port is ignored rather than rejected, so the proxy falls
                        ' back to the URL alone.
                        If Microsoft.VisualBasic.IsNumeric(PortNumer) Then
                            wproxy = New WebProxy(strProxy, CInt(PortNumer))
                        Else
                            wproxy = New WebProxy(strProxy)
                        End If

                    End If

                    If ProxyUID <> "" Then
                        wproxy.Credentials = New NetworkCredential(ProxyUID, ProxyPassword)
                    End If
                    Req.Proxy = wproxy
                End If


            End If


            End Using

            ' Runs after the registry key is closed, using whichever proxy was set above. It
            ' overwrites any existing file at downPath.
            Req.DownloadFile(NewVerUrl, downPath)

            End Using
        Catch ex As Exception

        End Try

        ' Raised on the worker thread after success or any caught failure. Handlers that touch UI
        ' must marshal back, and they should check downPath themselves.
        RaiseEvent BkWorkerToDo()
    End Sub

End Class
