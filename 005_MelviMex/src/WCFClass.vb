Imports System.ServiceModel
Imports System.ServiceModel.Description

Public Class WCFClass

    Public serviceHost As ServiceHost = Nothing
    Public smb As ServiceMetadataBehavior


    ' Start WCF

    Public Sub StartIt()
        ' Closing any earlier host first lets StartIt run again without two hosts claiming the
        ' same address.
        If serviceHost IsNot Nothing Then
            If serviceHost.State = CommunicationState.Faulted Then serviceHost.Abort() Else serviceHost.Close()
            serviceHost = Nothing
        End If

        If (smb IsNot Nothing) Then
            smb = Nothing
        End If


        ' Create host for service and open
        Dim baseAdress As New Uri("http://localhost:38068/BriveriaWebStorage")
        serviceHost = New ServiceHost(GetType(WCFModule.TorviNia), baseAdress)
        smb = New ServiceMetadataBehavior()
        smb.HttpGetEnabled = True
        ' Metadata is served over HTTP GET at the base address, with policy in WS-Policy 1.5 form
        ' where the runtime has that setting (Mono's exporter has none and keeps its default).
        Try
            SetPolicy15(smb)
        Catch ex As MissingMethodException
        End Try
        serviceHost.Description.Behaviors.Add(smb)

        ' If Open throws, serviceHost stays assigned but not open.
        serviceHost.Open()
    End Sub


    Private Shared Sub SetPolicy15(ByVal behavior As ServiceMetadataBehavior)
        behavior.MetadataExporter.PolicyVersion = PolicyVersion.Policy15
    End Sub


    ' Stop WCF
    Public Sub StopIt()
        If serviceHost IsNot Nothing Then
            If serviceHost.State = CommunicationState.Faulted Then serviceHost.Abort() Else serviceHost.Close()
            serviceHost = Nothing
        End If

        If (smb IsNot Nothing) Then
            smb = Nothing
        End If

    End Sub

End Class
