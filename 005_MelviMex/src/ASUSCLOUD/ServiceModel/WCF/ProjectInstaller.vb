Imports System.ComponentModel
Imports System.ServiceProcess
Imports System.Configuration.Install

Namespace ASUSCLOUD.ServiceModel.WCF
<RunInstaller(True)> Public Class ProjectInstaller
    Inherits Installer

    Dim process As ServiceProcessInstaller
    Dim service As ServiceInstaller

    Public Sub New()
        process = New ServiceProcessInstaller()
        ' LocalSystem needs no credentials at install.
        process.Account = ServiceAccount.LocalSystem
        service = New ServiceInstaller()
        ' Must equal the ServiceName set in BriveriaWCFService, so the installed entry matches the
        ' running service.
        service.ServiceName = "Briveria WebStorage Windows Service"
        service.StartType = ServiceStartMode.Automatic
        Me.Installers.Add(process)
        Me.Installers.Add(service)
    End Sub

End Class
End Namespace
