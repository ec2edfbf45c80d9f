Imports System.Reflection
Imports ICDAS3ServerService

''' <summary>
''' Files the local service (001) sends through its message queues and the server service's queue
''' reader (clsMSMQ) stores: in a queue root of their own.
''' </summary>
Public Class MessageQueueTests
    ''' <summary>
    ''' xUnit creates a new instance of the class for each test, so each test gets its own temporary
    ''' folder and queue files.
    ''' </summary>
    Private ReadOnly strFolder As String = Path.Combine(Path.GetTempPath(), "icdas-test-" & Guid.NewGuid().ToString("N"))

    Public Sub New()
        ' Set before clsMSMQ is constructed, so the queues it makes are created under this test's
        ' folder.
        Environment.SetEnvironmentVariable("ICDAS_MSMQ_ROOT", Path.Combine(strFolder, "queues"))
        Directory.CreateDirectory(strFolder)
        Dim objQueues As New clsMSMQ() ' makes the six queues
    End Sub

    Private Shared Sub ReadQueue(ByVal strMethod As String, ByVal strQueue As String)
        ' Calls a non-public instance reader on a new clsMSMQ through reflection, with the queue
        ' name as its only argument. Each call is one read pass.
        GetType(clsMSMQ).GetMethod(strMethod, BindingFlags.Instance Or BindingFlags.NonPublic).Invoke(New clsMSMQ, New Object() {strQueue})
    End Sub

    Private Function QueuedMessages(ByVal strQueue As String) As Integer
        ' Each queued message is one file in the queue's folder, so the file count is the message
        ' count.
        Return Directory.GetFiles(Path.Combine(strFolder, "queues", strQueue)).Length
    End Function

    ''' <summary>A data-log file as 001 writes it: one reading of equipment 1 at a unique minute.</summary>
    Private Function WriteDataLog(ByVal dtLog As Date) As String
        ' The name holds only the date. The exact minute is written inside the file, and that is
        ' what LogRows later looks up.
        Dim strFile As String = Path.Combine(strFolder, "1_" & dtLog.ToString("yyyyMMdd") & "_DataLog_1.xml")
        File.WriteAllText(strFile, "<?xml version=""1.0"" standalone=""yes""?><DataLog><DataLog><EquipmentMasterId>1</EquipmentMasterId><LogDateTime>" &
            dtLog.ToString("yyyy/MM/dd HH:mm") & "</LogDateTime><ReviewedApprovedStatus>0</ReviewedApprovedStatus><SensorValue1>25.0</SensorValue1>" &
            "<SensorType1>T</SensorType1><SensorValue2>55.0</SensorValue2><SensorType2>H</SensorType2></DataLog></DataLog>")
        Return strFile
    End Function

    Private Shared Function LogRows(ByVal dtLog As Date) As Integer
        ' The DataTable filter uses a # date literal in month/day/year order. It matches, to the
        ' minute, the LogDateTime that was written as yyyy/MM/dd HH:mm.
        Return GetDATATable("SELECT * FROM EquipmentMasterLog WHERE EquipmentMasterId = 1").Select("LogDateTime = #" & dtLog.ToString("MM/dd/yyyy HH:mm") & "#").Length
    End Function

    <Fact>
    Public Sub DataLogFile_PushedBy001_EndsAsRowsInTheDatabase()
        ' Random.Next(1, 500000) adds 1 to 499999 minutes to 1 Jan 2020. The failure test draws
        ' from 500001 to 899999, so the two tests never pick the same minute.
        Dim dtLog As Date = New Date(2020, 1, 1).AddMinutes(New Random().Next(1, 500000))
        WriteDataLog(dtLog)
        ' A cutoff of Date.MinValue makes every file in the folder count as changed, so the new
        ' file is pushed onto the DATALOG queue.
        Assert.True(WelmeNo.modPushValues.PushChangedFiles(strFolder, "DATALOG", Date.MinValue))
        ReadQueue("ReadDataAlarmLog", "DATALOG")
        Assert.Equal(1, LogRows(dtLog))
        ' A successful store also removes the message from the queue.
        Assert.Equal(0, QueuedMessages("DATALOG"))
    End Sub

    <Fact>
    Public Sub RealTimeFile_ReachesTheSitesRealTimeFolder()
        Dim strFile As String = Path.Combine(strFolder, "77_RealTime.xml")
        File.WriteAllText(strFile, "<RealTime><Equipment><EquipmentMasterId>77</EquipmentMasterId><ParameterLastValue>x</ParameterLastValue></Equipment></RealTime>")
        ' Sends the file through the REALTIME queue under equipment id 77.
        WelmeNo.modProjectRelatedFunction.MSMQ("77_RealTime.xml", strFile, "REALTIME", "77")
        ReadQueue("ReadRealTime", "REALTIME")
        ' The reader places the message in the startup path's XMLDATA/REALTIME folder, under a
        ' name with REALTIME in upper case.
        Assert.Contains("<EquipmentMasterId>77</EquipmentMasterId>", File.ReadAllText(Path.Combine(strStartupPath, "XMLDATA", "REALTIME", "77_REALTIME.xml")))
    End Sub

    <Fact>
    Public Sub DataLogMessage_WhoseDatabaseWriteFails_StaysForTheNextPass()
        Dim dtLog As Date = New Date(2020, 1, 1).AddMinutes(New Random().Next(500001, 900000))
        WriteDataLog(dtLog)
        WelmeNo.modPushValues.PushChangedFiles(strFolder, "DATALOG", Date.MinValue)
        Dim strSaved As String = strConnectionString
        ' The connection string is altered for the first pass only. Finally restores it even if
        ' the reader throws, so the second pass and the other tests use the original.
        strConnectionString = strSaved.Replace("14330", "14339")
        Try
            ReadQueue("ReadDataAlarmLog", "DATALOG")
        Finally
            strConnectionString = strSaved
        End Try
        ' A failed database write leaves the message in the queue instead of discarding it.
        Assert.Equal(1, QueuedMessages("DATALOG"))
        ' The retry with the restored connection stores exactly one row and empties the queue,
        ' which also shows the failed attempt wrote nothing.
        ReadQueue("ReadDataAlarmLog", "DATALOG")
        Assert.Equal(1, LogRows(dtLog))
        Assert.Equal(0, QueuedMessages("DATALOG"))
    End Sub
End Class
