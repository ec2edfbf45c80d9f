' Service start-up reads the connection settings, which are decrypted from the application
' configuration, and the backup and timeout settings, which are read as plain values, into shared
' fields. It then starts five named background threads: one polls equipment, one polls the
' service, and three push real-time, data-log and alarm-log values. All settings are loaded before
' any thread starts. On stop, the service waits a short time for the last thread it started and
' aborts that thread if it has not finished.
Imports System.IO
Imports System.Threading
Imports WelmeNo.EvteViaService

Public Class Service1
    Private flag As Boolean
    ''' <summary>
    ''' Each new worker overwrites this field, so it keeps only the AlarmLog thread for OnStop. The
    ''' other threads are background threads and end when the process ends.
    ''' </summary>
    Private objNewThread As Thread
    Protected Overrides Sub OnStart(ByVal args() As String)
        ' Add code here to start your service. Code here is executed when your service is started.
        Try
            '' Get the basic apllication specific details
            strWebServiceURL = clsCryptography.Decrypt(System.Configuration.ConfigurationManager.AppSettings("url"))                 '' Web service URL
            strCompanyId = clsCryptography.Decrypt(System.Configuration.ConfigurationManager.AppSettings("CommCode"))               'Communcation code / Company Id
            strPort = clsCryptography.Decrypt(System.Configuration.ConfigurationManager.AppSettings("Port"))                       'Service Port
            strServerIP = clsCryptography.Decrypt(System.Configuration.ConfigurationManager.AppSettings("ServerIP"))               ' To get the IP

            ' If any backup setting fails here, the rest of this block is skipped without a log
            ' entry, and start-up carries on.
            Try
                FileBackTimeInterval = System.Configuration.ConfigurationManager.AppSettings("FileBackupInterval")
                ' An empty backup time is first saved as the current time in "yyyy-MM-dd HH:mm:ss"
                ' form, and then read back.
                If System.Configuration.ConfigurationManager.AppSettings("LastDataFileBackupTime") = "" Then
                    modProjectRelatedFunction.UpdateAppConfig("LastDataFileBackupTime", DateTime.Now.ToString("yyyy-MM-dd HH:mm:ss"))
                End If

                Last_DataFileBackupTime = System.Configuration.ConfigurationManager.AppSettings("LastDataFileBackupTime")

                If System.Configuration.ConfigurationManager.AppSettings("LastAlarmFileBackupTime") = "" Then
                    modProjectRelatedFunction.UpdateAppConfig("LastAlarmFileBackupTime", DateTime.Now.ToString("yyyy-MM-dd HH:mm:ss"))
                End If
                Last_AlarmFileBackupTime = System.Configuration.ConfigurationManager.AppSettings("LastAlarmFileBackupTime")
            Catch ex As Exception

            End Try

            Try
                ' If the value is missing or not numeric, CInt throws and intCommFailureTime keeps
                ' its previous value.
                intCommFailureTime = CInt(System.Configuration.ConfigurationManager.AppSettings("CommFailureTime"))
            Catch ex As Exception

            End Try

            ' At each start, any diagnosis file left for this company id is deleted.
            If Not File.Exists(strStartupPath + "\SYSTEM_DIAGNOSIS\SystemDiagnosis_" + strCompanyId + ".xml") Then
            Else
                File.Delete(strStartupPath + "\SYSTEM_DIAGNOSIS\SystemDiagnosis_" + strCompanyId + ".xml")
            End If

            '' Start the polling 
            Dim objPollEquipment As New clsPollEquipment
            objNewThread = New Thread(AddressOf objPollEquipment.PollEquipment)
            objNewThread.IsBackground = True
            objNewThread.Name = "PollEquipment"
            objNewThread.Start()

            '' Poll service
            Dim objpollservice As New clsPollService
            objNewThread = New Thread(AddressOf objpollservice.PollService)
            objNewThread.IsBackground = True
            objNewThread.Name = "trPollService"
            objNewThread.Start()


            ''pushing values to the level 1 services
            Dim objRealTime As New clsPushRealTime
            objNewThread = New Thread(AddressOf objRealTime.PushValues)
            objNewThread.IsBackground = True
            objNewThread.Name = "RealTime"
            objNewThread.Start()

            Dim objDataLog As New clsPushDataLog
            objNewThread = New Thread(AddressOf objDataLog.PushValues)
            objNewThread.IsBackground = True
            objNewThread.Name = "DataLog"
            objNewThread.Start()


            Dim objAlarmLog As New clsPushAlarmLog
            objNewThread = New Thread(AddressOf objAlarmLog.PushValues)
            objNewThread.IsBackground = True
            objNewThread.Name = "AlarmLog"
            objNewThread.Start()

        Catch ex As Exception
            ' An exception raised earlier in OnStart means no later thread is started.
            modProjectRelatedFunction.WriteErrorLogFile(ex.Message, "OnStart")
        End Try
    End Sub

    Protected Overrides Sub OnStop()
        ' Add code here to perform any tear-down necessary to stop your service.
        Try
            If Not objNewThread Is Nothing Then
                ' The stop waits up to 3000 ms for the thread and aborts it only if that time runs
                ' out.
                If Not objNewThread.Join(3000) Then
                    objNewThread.Abort()
                End If
            End If
        Catch ex As Exception
            modProjectRelatedFunction.WriteErrorLogFile(ex.Message, "OnStop")
        End Try
    End Sub


End Class
