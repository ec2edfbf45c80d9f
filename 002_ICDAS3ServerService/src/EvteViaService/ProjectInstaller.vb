' Registers the service at install time, running it under LocalSystem with automatic start; the
' service name here must match the ServiceName that Service1 sets.
Imports System.ComponentModel
Imports System.Configuration.Install

Namespace EvteViaService
<RunInstaller(True)> Public Class ProjectInstaller
    Inherits System.Configuration.Install.Installer

    Public Sub New()
        MyBase.New()

        'This call is required by the Component Designer.
        InitializeComponent()

    End Sub

    Private Sub InitializeComponent()
        Me.serviceProcessInstaller1 = New System.ServiceProcess.ServiceProcessInstaller()
        Me.serviceInstaller1 = New System.ServiceProcess.ServiceInstaller()
        '
        'serviceProcessInstaller1
        '
        Me.serviceProcessInstaller1.Account = System.ServiceProcess.ServiceAccount.LocalSystem
        Me.serviceProcessInstaller1.Password = Nothing
        Me.serviceProcessInstaller1.Username = Nothing
        '
        'serviceInstaller1
        '
        Me.serviceInstaller1.DisplayName = "ICDAS3.0 Server Service"
        Me.serviceInstaller1.ServiceName = "ICDAS3.0ServerService"
        Me.serviceInstaller1.StartType = System.ServiceProcess.ServiceStartMode.Automatic
        '
        'ProjectInstaller
        '
        Me.Installers.AddRange(New System.Configuration.Install.Installer() {Me.serviceProcessInstaller1, Me.serviceInstaller1})

    End Sub
    Private serviceProcessInstaller1 As System.ServiceProcess.ServiceProcessInstaller
    Private serviceInstaller1 As System.ServiceProcess.ServiceInstaller
End Class
End Namespace
