' Runs a WCFClass instance as a Windows service. OnStart stops and discards any instance still
' held, then creates and starts a new one, and OnStop stops and clears it. The WCFC field is the
' only state the two callbacks share.
Imports System.ServiceProcess

Namespace ASUSCLOUD.ServiceModel.WCF
Public Class BriveriaWCFService
    Inherits ServiceBase

    Private WCFC As WCFClass

    Public Sub New()
        MyBase.New()
        Me.ServiceName = "Briveria WebStorage Windows Service"
    End Sub

    <STAThread()> _
    Shared Sub Main()
        ServiceBase.Run(New BriveriaWCFService)

    End Sub

    Protected Overrides Sub OnStart(ByVal args() As String)
        ' Any earlier instance is stopped first, and a failure there is only logged, so startup
        ' continues.
        If (Not WCFC Is Nothing) Then
            Try
                WCFC.StopIt()
            Catch ex As Exception
                My.Application.Log.WriteEntry(ex.Message)
            End Try
            WCFC = Nothing
        End If
        WCFC = New WCFClass
        ' Start errors are logged and rethrown, so the service does not report running.
        Try
            WCFC.StartIt()
        Catch ex As Exception
            My.Application.Log.WriteEntry(ex.Message)
            Throw
        End Try

    End Sub

    Protected Overrides Sub OnStop()
        If (Not WCFC Is Nothing) Then
            ' Stop failures are swallowed without logging, and the field is cleared either way.
            Try
                WCFC.StopIt()
            Catch ex As Exception

            End Try
            WCFC = Nothing
        End If
    End Sub

End Class
End Namespace
