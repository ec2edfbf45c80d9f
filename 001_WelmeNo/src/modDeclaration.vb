Imports System.Configuration

''' <summary>
''' Values the local service's classes share.
''' </summary>
Module modDeclaration
    ' The program's own folder (under mono-service Application.StartupPath is Mono's).
    Public strStartupPath As String = AppDomain.CurrentDomain.BaseDirectory.TrimEnd("/"c, "\"c)
    Public strCompanyId As String = ""
    Public strWebServiceURL As String = ""
    Public strWebServiceName As String = "Web_Service/EquipmentWebService.asmx"
    Public strPort As String = ""
    Public strServerIP As String = ""
    ' The biometric door terminals' port.
    Public szPort As String = ConfigurationManager.AppSettings("BiometricPort")
    Public intCommFailureTime As Integer
    Public intWriteValues As String
    ''' <summary>
    ''' Minutes between log pushes, read with Val by PushLogFiles; empty or non-numeric text gives
    ''' 0, so every 30-second pass pushes.
    ''' </summary>
    Public FileBackTimeInterval As String
    ''' <summary>
    ''' Start time of the last complete data-log push, kept as yyyy-MM-dd HH:mm:ss; PushLogFiles
    ''' updates it ByRef and reads a non-date as Date.MinValue, which sends every file.
    ''' </summary>
    Public Last_DataFileBackupTime As String
    ''' <summary>
    ''' The alarm-log counterpart, handled the same way.
    ''' </summary>
    Public Last_AlarmFileBackupTime As String
    Public blnDataMMQFailure As Boolean
    Public blnActivationValid As Boolean
    Public blnServiceFailure As Boolean
    Public blnReadResponse As Boolean
    Public strSoftKey As String
    Public strActivationMacAddress As String
    Public ActivationXmlDataSet As DataSet
    Public ActivationDataSet As DataSet
    Public ActivationStatusDataSet As DataSet
    Public strConnectionString As String = ""
End Module
