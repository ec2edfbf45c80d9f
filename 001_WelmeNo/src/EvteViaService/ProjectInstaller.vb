Namespace EvteViaService
''' <summary>
''' Its service name must equal the ServiceName that Service1 sets.
''' </summary>
<System.ComponentModel.RunInstaller(True)> Public Class ProjectInstaller
    Inherits System.Configuration.Install.Installer

    ''' <summary>
    ''' Runs the service process under LocalSystem, so its Username and Password stay Nothing.
    ''' </summary>
    Private serviceProcessInstaller1 As System.ServiceProcess.ServiceProcessInstaller
    Private serviceInstaller1 As System.ServiceProcess.ServiceInstaller

    ''' <summary>
    ''' Both installers are built and added to Installers here, because installation acts only on
    ''' that collection.
    ''' </summary>
    Public Sub New()
        MyBase.New()
        InitializeComponent()
    End Sub

    Private Sub InitializeComponent()

        Me.serviceProcessInstaller1 = New System.ServiceProcess.ServiceProcessInstaller()
        Me.serviceInstaller1 = New System.ServiceProcess.ServiceInstaller()
        '
        ' serviceProcessInstaller1
        '
        Me.serviceProcessInstaller1.Account = System.ServiceProcess.ServiceAccount.LocalSystem
        Me.serviceProcessInstaller1.Password = Nothing
        Me.serviceProcessInstaller1.Username = Nothing
        '
        ' serviceInstaller1
        '
        Me.serviceInstaller1.DisplayName = "ICDAS3.0 Local Service"
        Me.serviceInstaller1.ServiceName = "ICDAS3.0LocalService"
        Me.serviceInstaller1.StartType = System.ServiceProcess.ServiceStartMode.Automatic
        '
        ' ProjectInstaller
        '
        Me.Installers.AddRange(New System.Configuration.Install.Installer() {Me.serviceProcessInstaller1, Me.serviceInstaller1})

    End Sub

End Class
End Namespace
