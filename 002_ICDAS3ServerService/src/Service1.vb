' Runs as a Windows service that, on start, loads settings from SQL Server and launches
' long-running worker threads. OnStart records diagnostics and optionally decrypts a web service
' URL from the app config. It then calls CheckApplicationSetup, which fills shared SMTP, company,
' domain and flag fields. The equipment-write, MSMQ and backup workers always start, while the
' email, SMS and login workers start only when the flags loaded there allow it. Each worker is a
' background thread, and startup errors are logged rather than rethrown.
Imports System.Configuration
Imports System.Security.Cryptography
Imports System.Net.Mail
Imports System.IO
Imports Microsoft.Win32
Imports System.ComponentModel
Imports System.Runtime.CompilerServices
Imports System.ServiceProcess

<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Public Class Service1
    Inherits System.ServiceProcess.ServiceBase

    ''' <summary>
    ''' Zero enables the email worker; the default of 1 keeps email off unless CheckApplicationSetup
    ''' reads 0 from the database.
    ''' </summary>
    Dim intEmailSystem As Integer = 1
    ''' <summary>
    ''' Zero enables the SMS worker, but only if CheckSMS also succeeds; the default of 1 keeps SMS
    ''' off.
    ''' </summary>
    Dim intSMSSystem As Integer = 1
    ''' <summary>
    ''' Only the value 1 starts the login thread; the default of 0 leaves LDAP unconfigured.
    ''' </summary>
    Dim intLoginType As Integer = 0

    'Required by the Component Designer
    Private components As System.ComponentModel.IContainer

#Region "Service Start/Stop"
    Protected Overrides Sub OnStart(ByVal args() As String)
        Try

            System.Threading.Thread.Sleep(1000)


            ' Created before the UpdateSystemDiagnosisXml calls below, which record whether email,
            ' SMS and LDAP were enabled.
            CreateSystemDiagnosisFile()
            WriteLogFile(" SERVICE Started: ", 1, "SERVICE")

            ' The URL setting is optional; when it is absent, strWebServiceURL keeps whatever
            ' value it already had.
            If Not ConfigurationManager.AppSettings.Item("url") Is Nothing Then
                'Typically the system is used in standalone mode hence it is not required to go into database for Web Service URL
                strWebServiceURL = clsCryptography.Decrypt(ConfigurationManager.AppSettings.Item("url"))
            End If

            ' Must run before the flag tests below because it fills intEmailSystem, intSMSSystem
            ' and intLoginType. If it fails, email is forced off and the other flags keep their
            ' defaults or any values read before the failure.
            CheckApplicationSetup()
            CreateDBBackupXML()

            Dim writeEquipmentThread As System.Threading.Thread
            Dim clsPEW As New clsPollEquipmentWrite
            ' Background threads do not keep the process alive and end with it; OnStop does not
            ' signal them.
            writeEquipmentThread = New System.Threading.Thread(AddressOf clsPEW.PollEquipmentWrite)
            writeEquipmentThread.IsBackground = True
            writeEquipmentThread.Name = "PollEquipmentWrite"
            writeEquipmentThread.Start()

            Dim clsMQ As New clsMSMQ
            Dim pollMSMQThread As New System.Threading.Thread(AddressOf clsMQ.PollMSMQ)
            pollMSMQThread.IsBackground = True
            pollMSMQThread.Name = "PollMSMQ"
            pollMSMQThread.Start()

            '++++++++++++++++++++++++++++++++++++++ AUTO BACKUP +++++++++++++++++++++++++++++++++++++++++++++++++++++++++

            Dim clsBU As New clsBackup_RTC
            Dim Thread As System.Threading.Thread

            '1 BACKUP POLL
            Thread = New System.Threading.Thread(AddressOf clsBU.PollBackUpRTC)
            Thread.IsBackground = True
            Thread.Name = "AutoBackup"
            Thread.Start()

            ' Here zero means enabled, the reverse of intLoginType below.
            If intEmailSystem = 0 Then

                Dim PollEmailThread As System.Threading.Thread
                Dim clsPE As New clsPollEmail
                PollEmailThread = New System.Threading.Thread(AddressOf clsPE.PollEmail)
                PollEmailThread.IsBackground = True
                PollEmailThread.Name = "Email"
                PollEmailThread.Start()
                UpdateSystemDiagnosisXml(strStepParameter10, "EMAIL ENABLED ")

            Else
                UpdateSystemDiagnosisXml(strStepParameter10, "EMAIL NOT ENABLED ")
            End If

            'SMS system start

            ' Loads the serial port and SMS delay settings before the SMS worker thread
            ' starts; the worker starts only when they load.
            If intSMSSystem = 0 AndAlso CheckSMS() Then
                Dim PollSMSThread As System.Threading.Thread
                Dim clsPS As New clsPollSMS
                PollSMSThread = New System.Threading.Thread(AddressOf clsPS.PollSMS)
                PollSMSThread.IsBackground = True

                PollSMSThread.Name = "Sms"
                PollSMSThread.Start()
                UpdateSystemDiagnosisXml(strStepParameter11, "SMS ENABLED ")
            Else

                UpdateSystemDiagnosisXml(strStepParameter11, "SMS NOT ENABLED ")

            End If

            '+++++++++++++++++++++++++++++++++++++++++++++++++++LDAP SYSTEM+++++++++++++++++++++++++++++++++++++++

            'Check is system is enabled or not

            If intLoginType = 1 Then
                ' Only login type 1 reaches here; any other value, including the default 0,
                ' records LDAP as not configured.
                Dim runConnectionLoginThread As System.Threading.Thread
                Dim clsLogin1 As New clsLogin()
                runConnectionLoginThread = New System.Threading.Thread(AddressOf clsLogin1.Login)
                runConnectionLoginThread.IsBackground = True
                runConnectionLoginThread.Name = "Login"
                runConnectionLoginThread.Start()

                UpdateSystemDiagnosisXml(strStepParameter2, "LDAP CONFIGURED ")
            Else
                UpdateSystemDiagnosisXml(strStepParameter2, "LDAP NOT CONFIGURED ")
            End If

        Catch ex As Exception
            ' The exception is swallowed, so the service still reports as started, and any worker
            ' after the failing step is never launched.
            WriteErrorLogFile(ex.Message, "Error")
        End Try
    End Sub
    'This definition Check Is Application Setup Directory SQL Server
    Sub CheckApplicationSetup()
        ' Reads the ApplicationSetup_CheckStatus result into shared fields. With several rows the
        ' last row wins, and with no rows the fields keep their current values and defaults.
        Dim crtReader As SqlClient.SqlDataReader = Nothing
        Dim crtConnection As SqlClient.SqlConnection = Nothing

        Try
            crtConnection = New SqlClient.SqlConnection(strConnectionString)
            crtConnection.Open()

            Dim crtCommand = New SqlClient.SqlCommand("Execute ApplicationSetup_CheckStatus", crtConnection)
            crtCommand.CommandType = CommandType.Text
            crtReader = crtCommand.ExecuteReader()

            While crtReader.Read
                ' Values are converted implicitly, so a NULL or mistyped column throws and sends
                ' control to the catch below, leaving later fields unset.
                intEmailSystem = crtReader.Item("EmailSystem")
                strSMTPAuthentication = crtReader.Item("SMTPAuthentication")
                strCompanyName = crtReader.Item("CompanyName")
                strSMTPSSL = crtReader.Item("SMTPEmailSSL")
                strSMTPEmaiAddress = crtReader.Item("SMTPEmail")
                strSMTPAddress = crtReader.Item("SMTPAddress")
                strSMTPUserName = crtReader.Item("SMTPUserName")
                ' The SMTP password is stored encrypted and decrypted with Decrypt_Web, a
                ' different routine from the Decrypt used for the URL in OnStart.
                strSMTPPassword = clsCryptography.Decrypt_Web(crtReader.Item("SMTPPassword"))
                intEmailPort = crtReader.Item("SMTPEmailPort")
                strEmailSignature = crtReader.Item("EmailSignature")
                intSMSSystem = crtReader.Item("SMSOption")
                intLoginType = crtReader.Item("LoginType")
                strDomainName = crtReader.Item("DomainInformation")

            End While
            crtReader.Close()

        Catch exProject As Exception
            ' On failure only the email flag is reset, turning email off; SMS and login flags are
            ' left as they were.
            intEmailSystem = 1
            WriteErrorLogFile(exProject.Message, "Error")
        Finally
            ' Runs on success and failure, so the connection is released either way.
            If Not crtConnection Is Nothing Then
                crtConnection.Close()
                crtConnection.Dispose()
                crtConnection = Nothing
            End If
        End Try

    End Sub

    ''' <summary>
    ''' Returns True only if ApplicationSetup_SMSCheck yields at least one row and every row is read
    ''' without error. A later row overwrites the serial-port settings from an earlier one. Any
    ''' exception is logged and returns False, even if rows were already read.
    ''' </summary>
    Function CheckSMS() As Boolean
        Dim Sms As Boolean = False
        Dim crtReader As SqlClient.SqlDataReader = Nothing
        Dim crtConnection As SqlClient.SqlConnection = Nothing
        Try
            crtConnection = New SqlClient.SqlConnection(strConnectionString)
            crtConnection.Open()

            Dim crtCommand = New SqlClient.SqlCommand("Execute ApplicationSetup_SMSCheck", crtConnection)
            crtCommand.CommandType = CommandType.Text
            crtReader = crtCommand.ExecuteReader()

            While crtReader.Read
                Sms = True
                strCommunicationPort = crtReader.Item("CommunicationPort")
                strParity = crtReader.Item("Parity")
                intBaudRate = crtReader.Item("BaudRate")
                intDataBits = crtReader.Item("DataBits")
                intStopBits = crtReader.Item("StopBits")
                strSMSOption = crtReader.Item("SMSOption")
                intSMSDelay = crtReader.Item("SMSDelay")
            End While
            crtReader.Close()

        Catch exProject As Exception
            Sms = False
            WriteErrorLogFile(exProject.Message, "Error")
        Finally
            If Not crtConnection Is Nothing Then
                crtConnection.Close()
                crtConnection.Dispose()
                crtConnection = Nothing
            End If

        End Try
        Return Sms
    End Function

    ''' <summary>
    ''' Runs the same SMS check procedure as CheckSMS but over OleDb, filling the same serial-port
    ''' fields. Unlike CheckSMS, errors are not logged, and the result stays True if a row was read
    ''' before a failure.
    ''' </summary>
    Function CheckLoginType() As Boolean

        Dim LoginSystemEnabled As Boolean = False
        Dim crtReader As OleDb.OleDbDataReader = Nothing
        Dim crtConnection As OleDb.OleDbConnection = Nothing

        Try


            crtConnection = New OleDb.OleDbConnection(strConnectionString)
            crtConnection.Open()
            Dim cmd = New OleDb.OleDbCommand("Execute ApplicationSetup_SMSCheck", crtConnection)
            cmd.CommandType = CommandType.Text
            crtReader = cmd.ExecuteReader()


            While crtReader.Read
                strCommunicationPort = crtReader.Item("CommunicationPort")
                strParity = crtReader.Item("Parity")
                intBaudRate = crtReader.Item("BaudRate")
                intDataBits = crtReader.Item("DataBits")
                intStopBits = crtReader.Item("StopBits")
                strSMSOption = crtReader.Item("SMSOption")
                intSMSDelay = crtReader.Item("SMSDelay")
                LoginSystemEnabled = True
            End While
            crtReader.Close()

        Catch exProject As Exception
            If Not crtConnection Is Nothing Then crtConnection.Close()
        Finally
            If Not crtConnection Is Nothing Then crtConnection.Close()
        End Try

        Return LoginSystemEnabled
    End Function
    ''' <summary>
    ''' Empty; background workers end when the process exits.
    ''' </summary>
    Protected Overrides Sub OnStop()
        Try
        Catch ex As Exception
        End Try
    End Sub
#End Region

    'Service overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing AndAlso components IsNot Nothing Then
            components.Dispose()
        End If
        MyBase.Dispose(disposing)
    End Sub

    ' The main entry point for the process
    <MTAThread()> _
    <System.Diagnostics.DebuggerNonUserCode()> _
    Shared Sub Main()
        Dim ServicesToRun() As System.ServiceProcess.ServiceBase

        ' Hosts a single Service1 instance in this process; Run blocks until the service stops.
        ServicesToRun = New System.ServiceProcess.ServiceBase() {New Service1}

        System.ServiceProcess.ServiceBase.Run(ServicesToRun)
    End Sub

    ' NOTE: The following procedure is required by the Component Designer
    ' It can be modified using the Component Designer.  Do not modify it
    ' using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        '
        'Service1
        '
        Me.ServiceName = "ICDAS3.0ServerService"

    End Sub

End Class
