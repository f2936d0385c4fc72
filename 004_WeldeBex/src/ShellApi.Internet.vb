Partial Public Class ShellApi
    ''' <summary>Whether any network connection is up (the check AsusNatThread.CheckNet makes).</summary>
    Public Function IsConnectedToInternet() As Boolean
        Return Net.NetworkInformation.NetworkInterface.GetIsNetworkAvailable()
    End Function
End Class
