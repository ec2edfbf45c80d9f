Imports System.Data.SqlClient
Imports System.Reflection
Imports System.Threading
Imports ICDAS3ServerService

''' <summary>
''' The server service's jobs that go through the site's web service and its XMLData files.
''' </summary>
Public Class ServerSiteJobTests
    Implements IClassFixture(Of SiteFixture)

    ''' <summary>
    ''' The site's XMLData folder, where EquipmentWrite.xml is kept. It is shared by every test in
    ''' the class.
    ''' </summary>
    Private Shared ReadOnly strXmlData As String = Path.Combine(RepositoryRoot, "003_TalveNor", "src", "XMLData")
    Private Shared ReadOnly strWriteFile As String = Path.Combine(strXmlData, "EquipmentWrite.xml")

    ''' <summary>
    ''' xUnit injects the class fixture through IClassFixture and shares it across the class. The
    ''' constructor only makes sure the folder exists.
    ''' </summary>
    Public Sub New(ByVal fixture As SiteFixture)
        Directory.CreateDirectory(strXmlData)
    End Sub

    ''' <summary>A request row as the site's pages add it to EquipmentWrite.xml.</summary>
    Private Shared Sub AddRequest(ByVal strEquipmentMasterId As String, ByVal strType As String)
        ' Loads any existing file so that requests accumulate. The table and its fourteen columns
        ' are created only when the file is missing or holds no table.
        Dim ds As New DataSet("NewDataSet")
        If File.Exists(strWriteFile) Then ds.ReadXml(strWriteFile)
        If ds.Tables.Count = 0 Then
            ds.Tables.Add("EquipmetWrite")
            For Each strColumn As String In {"EquipmentMasterWriteId", "EquipmentMasterId", "EquipmentName", "EquipmentId", "EquipmentType", "LogDatetime",
                                             "SettingParameterLabel", "SettingParameterValue", "SettingParameterType", "Status", "StatusDescription", "CompanyId", "CompanyCode", "ModbusAddress"}
                ds.Tables(0).Columns.Add(strColumn)
            Next
        End If
        ' Values are positional in column order: write id 0, the equipment id, the request type in
        ' SettingParameterType, Status PENDING and CompanyCode 1. The time is written as
        ' dd-MM-yyyy HH:mm:ss.
        ds.Tables(0).Rows.Add("0", strEquipmentMasterId, "", "", "", Now.ToString("dd-MM-yyyy HH:mm:ss"), "", "", strType, "PENDING", "", "", "1", "")
        ds.WriteXml(strWriteFile)
    End Sub

    Private Shared Function Requests(ByVal strFilter As String) As DataRow()
        Dim ds As New DataSet
        ds.ReadXml(strWriteFile)
        ' Rereads the file from disk on every call, so it sees whatever the service has written,
        ' then filters the first table.
        Return ds.Tables(0).Select(strFilter)
    End Function

    <Fact>
    Public Sub ClockSync_QueuesAnRtcRequestForEachEquipment_WithItsAuditRow()
        ' Makes sure EquipmentWrite.xml exists, with a placeholder row, before SyncRTC runs.
        AddRequest("0", "NONE") ' the file the site keeps
        ' The count is taken before the sync, so the assertion holds even with rows left by
        ' earlier runs.
        Dim intBefore As Integer = GetDATATable("SELECT * FROM EquipmentMasterAuditTrail").Select("Parameter = 'AUTOSYNC'").Length
        ' SyncRTC runs synchronously on the test thread, so its results can be checked as soon as
        ' it returns.
        Call New clsBackup_RTC().SyncRTC()
        ' Equipment 1 must have a pending RTC request after the sync.
        Assert.NotEmpty(Requests("EquipmentMasterId = '1' AND SettingParameterType = 'RTC' AND Status = 'PENDING'"))
        Assert.True(GetDATATable("SELECT * FROM EquipmentMasterAuditTrail").Select("Parameter = 'AUTOSYNC'").Length > intBefore)
    End Sub

    <Fact>
    Public Sub HistoryRestoreRequest_RestoresTheHistoryDatabaseFromTheBackup_AndIsMarkedDone()
        Dim strMarker As String = "history " & Guid.NewGuid().ToString("N")
        ' Queues a mail with a unique subject in the main database. The restored history database
        ' must contain this mail later.
        UpdateTableQuery("Execute EmailLog_ManageTestMail 0,'" & TranslateDateTime(Now) & "','a@example.org','b@example.org','x',1,'" & strMarker & "'", "TEST")
        ' The trailing slash matters because the backup path below is built by plain string
        ' concatenation.
        strHistoryRestoreDBPath = Path.Combine(Path.GetTempPath(), "icdas-test-history-" & Guid.NewGuid().ToString("N")) & "/"
        Using conn As New SqlConnection(strConnectionString)
            conn.Open()
            ' Backs the main database up into that folder as <database>.bak, where the restore is
            ' expected to find it.
            Dim cmd As New SqlCommand("BACKUP DATABASE @DatabaseName TO DISK = @BackupFile", conn)
            cmd.Parameters.AddWithValue("@DatabaseName", strDBName)
            cmd.Parameters.AddWithValue("@BackupFile", strHistoryRestoreDBPath & strDBName & ".bak")
            cmd.ExecuteNonQuery()
        End Using
        ' A random six-digit equipment id singles out this request among the rows that other tests
        ' leave in the shared file.
        Dim strId As String = New Random().Next(100000, 999999).ToString()
        AddRequest(strId, "DRHD")
        Dim request As DataRow = Requests("EquipmentMasterId = '" & strId & "'")(0)
        ' RestoreDB takes the request type and its row, and it is invoked directly through
        ' reflection.
        GetType(clsPollEquipmentWrite).GetMethod("RestoreDB", BindingFlags.Instance Or BindingFlags.NonPublic).Invoke(New clsPollEquipmentWrite, New Object() {"DRHD", request})
        ' Rereads the file: the restore must have set this row's status to DONE.
        Assert.Equal("DONE", Requests("EquipmentMasterId = '" & strId & "'")(0)("Status"))
        ' Reaches the <database>_History catalogue by swapping Initial Catalog in the connection
        ' string, and expects exactly one mail with the marker there.
        Using conn As New SqlConnection(strConnectionString.Replace("Initial Catalog=" & strDBName, "Initial Catalog=" & strDBName & "_History"))
            conn.Open()
            Dim cmd As New SqlCommand("SELECT COUNT(*) FROM EmailLog WHERE EmailSubject = @Subject", conn)
            cmd.Parameters.AddWithValue("@Subject", strMarker)
            Assert.Equal(1, CInt(cmd.ExecuteScalar()))
        End Using
    End Sub

    <Fact>
    Public Sub RestartRequest_RunsTheServiceRestartScript_WhichStartsTheServiceAgain()
        ' The service as run.sh starts it, with its process id and queues in a folder of the test's.
        Dim strRun As String = Path.Combine(Path.GetTempPath(), "icdas-test-run-" & Guid.NewGuid().ToString("N"))
        ' mono-service writes the process id to this file through -l, so a restarted instance
        ' leaves a different id in it.
        Dim strPidFile As String = Path.Combine(strRun, "server.pid")
        Directory.CreateDirectory(strRun)
        Dim info As New ProcessStartInfo("mono-service", "--no-daemon -l:" & strPidFile & " ICDAS3ServerService.exe") With {.UseShellExecute = False, .WorkingDirectory = Path.Combine(RepositoryRoot, "002_ICDAS3ServerService", "src", "bin", "Debug")}
        ' Both variables point inside the test's own folder, so the service's run files and queues
        ' stay apart from the other tests.
        info.EnvironmentVariables("ICDAS_RUN") = strRun
        info.EnvironmentVariables("ICDAS_MSMQ_ROOT") = Path.Combine(strRun, "msmq")
        ' The SSR request is added before the service starts, so it is already pending when the
        ' service looks for requests.
        AddRequest("0", "SSR")
        Dim service As Process = Process.Start(info)
        Dim strRestarted As String = ""
        Try
            ' Success means the first process has exited and the pid file holds a non-empty id
            ' different from its own, which shows that a new instance started.
            WaitFor(Function()
                        If File.Exists(strPidFile) Then strRestarted = File.ReadAllText(strPidFile).Trim()
                        Return service.HasExited AndAlso strRestarted <> "" AndAlso strRestarted <> service.Id.ToString()
                    End Function, 120)
            Assert.True(service.HasExited)
            Assert.NotEqual(service.Id.ToString(), strRestarted)
            ' The new instance must still be running.
            Assert.False(Process.GetProcessById(CInt(strRestarted)).HasExited)
            ' The SSR request must no longer be pending.
            Assert.Empty(Requests("SettingParameterType = 'SSR' AND Status = 'PENDING'"))
        Finally
            [Stop](service)
            ' Stopping the original process does not reach the restarted one, so that process is
            ' killed by its id whenever a new id was read.
            If strRestarted <> "" AndAlso strRestarted <> service.Id.ToString() Then Process.Start("kill", strRestarted).WaitForExit()
        End Try
    End Sub

    <Fact>
    Public Sub DirectorySignIn_MarksAKnownUserDone_AndAWrongPasswordFailed()
        ' The directory users are read from the file named by this environment variable.
        Environment.SetEnvironmentVariable("ICDAS_DIRECTORY_USERS", Path.Combine(RepositoryRoot, "stubs", "directory_users.txt"))
        ' The domain matches the DomainName of both rows.
        strDomainName = "ICDAS"
        Dim table As New DataTable("Table1")
        For Each strColumn As String In {"LoginName", "LoginPassword", "DomainName", "LoginStatus"}
            table.Columns.Add(strColumn)
        Next
        ' The same login is added twice: the correct password must end DONE and the wrong one
        ' FAILED.
        table.Rows.Add("operator", "Operator@123", "ICDAS", "PENDING")
        table.Rows.Add("operator", "wrong", "ICDAS", "PENDING")
        Dim ds As New DataSet("NewDataSet")
        ds.Tables.Add(table)
        ' The site's file, and the service's own folder's view of it (run.sh links the two).
        ds.WriteXml(Path.Combine(strXmlData, "UserValidation.xml"))
        Directory.CreateDirectory(Path.Combine(strStartupPath, "XMLData"))
        ds.WriteXml(Path.Combine(strStartupPath, "XMLData", "UserValidation.xml"))
        ' Login runs on a background thread, so it does not keep the process alive after the test.
        Dim worker As New Thread(AddressOf New clsLogin().Login) With {.IsBackground = True}
        worker.Start()
        Dim result As New DataSet
        Dim deadline As Date = Now.AddSeconds(30)
        Try
            ' Rereads the site's file every 500 ms until no row is PENDING or 30 seconds have
            ' passed. The asserts then show which row did not finish.
            Do
                Thread.Sleep(500)
                result = New DataSet
                result.ReadXml(Path.Combine(strXmlData, "UserValidation.xml"))
            Loop Until result.Tables(0).Select("LoginStatus = 'PENDING'").Length = 0 OrElse Now > deadline
            Assert.Equal("DONE", result.Tables(0).Select("LoginPassword = 'Operator@123'")(0)("LoginStatus"))
            Assert.Equal("FAILED", result.Tables(0).Select("LoginPassword = 'wrong'")(0)("LoginStatus"))
        Finally
            ' Both copies are deleted in Finally, so later tests start without them.
            File.Delete(Path.Combine(strXmlData, "UserValidation.xml"))
            File.Delete(Path.Combine(strStartupPath, "XMLData", "UserValidation.xml"))
        End Try
    End Sub
End Class
