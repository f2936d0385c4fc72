''' <summary>The ServerAPI members the client (001) calls in another form than the other 004 files hold.</summary>
Partial Public Class ServerAPI

    ''' <summary>
    ''' CheckNet given at most TimeOutSec seconds; LocalAccess "1" is a check through the home-cloud
    ''' link's local address (the HCLA value's "1"). False when the time runs out.
    ''' </summary>
    Public Function CheckNet(ByVal CheckUri As String, ByVal LocalAccess As String, ByVal TimeOutSec As Integer) As Boolean
        Dim check As Task(Of Boolean) = Task.Run(Function() CheckNet(CheckUri, LocalAccess = "1"))
        Return check.Wait(TimeOutSec * 1000) AndAlso check.Result
    End Function

End Class
