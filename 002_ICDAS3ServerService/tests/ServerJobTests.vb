Imports System.Data.SqlClient
Imports System.Reflection
Imports System.Threading
Imports ICDAS3ServerService

''' <summary>
''' The server service's jobs against the database and the stand-ins the test starts: an SMTP
''' server (Debian's aiosmtpd), the GSM modem (stubs/gsm_modem.py; SerialPort reaches its
''' pseudo-terminal through stubs/ptymodem, which the test command preloads).
''' </summary>
Public Class ServerJobTests
    ''' <summary>
    ''' Runs one parameterised statement on its own connection, which Using disposes on exit.
    ''' </summary>
    Private Shared Sub Execute(ByVal strSql As String, ByVal ParamArray parameters() As SqlParameter)
        Using conn As New SqlConnection(strConnectionString)
            conn.Open()
            Dim cmd As New SqlCommand(strSql, conn)
            cmd.Parameters.AddRange(parameters)
            cmd.ExecuteNonQuery()
        End Using
    End Sub

    Private Shared Function EmailRow(ByVal strSubject As String) As DataRow
        ' Single fails the test if the subject is absent or appears more than once, which is why
        ' the callers use GUID subjects.
        Return GetDATATable("Select * From EmailLog").Select("EmailSubject='" & strSubject & "'").Single()
    End Function

    Private Shared Sub UseSmtpServer(ByVal intPort As Integer)
        Execute("UPDATE App_ApplicationSetup SET SMTPAddress = @Address, SMTPEmailPort = @Port, SMTPAuthentication = 1, SMTPEmailSSL = 1, SMTPEmail = @From",
                New SqlParameter("@Address", "127.0.0.1"), New SqlParameter("@Port", intPort), New SqlParameter("@From", "icdas@example.org"))
        ' CheckApplicationSetup runs after the update, so the service reads the address and port
        ' just written.
        Call New Service1().CheckApplicationSetup()
    End Sub

    Private Shared Sub Run(ByVal strMethod As String)
        ' Invokes a non-public, parameterless method of a new clsPollEmail by name. Each call is
        ' one pass of that job.
        GetType(clsPollEmail).GetMethod(strMethod, BindingFlags.Instance Or BindingFlags.NonPublic).Invoke(New clsPollEmail, Nothing)
    End Sub

    Private Shared Sub SendQueuedEmail(ByVal intPort As Integer, ByVal strSubject As String)
        UseSmtpServer(intPort)
        ' Queues one pending mail with the given subject before the send pass runs.
        UpdateTableQuery("Execute EmailLog_ManageTestMail 0,'" & TranslateDateTime(Now) & "','icdas@example.org','operator@example.org','<b>reading</b>',0,'" & strSubject & "'", "TEST")
        Run("SendEmail")
    End Sub

    <Fact>
    Public Sub SupervisorDigest_ReachesEachSupervisorThroughTheSmtpServer_AndIsMarkedSent()
        Dim strMail As String = Path.Combine(Path.GetTempPath(), "icdas-test-mail-" & Guid.NewGuid().ToString("N"))
        Dim smtp As Process = StartProcess("/usr/bin/python3", "-m aiosmtpd -n -l 127.0.0.1:2526 -c aiosmtpd.handlers.Mailbox " & strMail, 2526)
        Try
            ' An alarm of the seeded chamber waits for acknowledgement; its department's digest is a day old.
            Execute("UPDATE App_Company SET SupervisorEmailAdd = @Addresses, EmailTime = NOW() - INTERVAL 2 DAY WHERE BranchId = (SELECT BranchId FROM EquipmentMaster WHERE EquipmentMasterId = 1)",
                    New SqlParameter("@Addresses", "sup1@example.org,sup2@example.org"))
            ' The event text in this alarm row is what must later appear in each decoded digest
            ' body.
            Execute("INSERT INTO EquipmentMasterAlarmAuditTrail (EquipmentMasterId, EquipmentName, AlarmLogDateTime, AlarmEvent) VALUES (1, 'HUMIDITY CHAMBER 1', NOW(), @Event)",
                    New SqlParameter("@Event", "TEMPERATURE HIGH"))
            UseSmtpServer(2526)
            ' Generation only queues the digests in EmailLog. The separate SendEmail pass delivers
            ' them, so the two must run in this order.
            Run("GenerateSupervisorEmail")
            Run("SendEmail")
            Dim digests = GetDATATable("Select * From EmailLog").Select("EmailSubject='SuperVisor Email'")
            ' There must be one digest row for each comma-separated supervisor address. The
            ' addresses are sorted before comparison, so their order does not matter.
            Assert.Equal({"sup1@example.org", "sup2@example.org"}, digests.Select(Function(r) r("EmailToAddress").ToString()).OrderBy(Function(a) a))
            ' Status 1 on every digest row shows that the send pass marked them sent.
            Assert.All(digests, Sub(r) Assert.Equal(1, CInt(r("EmailStatus"))))
            ' The mailbox puts delivered messages in its "new" subfolder. Only files with the
            ' digest subject are counted.
            Dim delivered = Directory.GetFiles(Path.Combine(strMail, "new")).Select(Function(f) File.ReadAllText(f)).Where(Function(m) m.Contains("Subject: SuperVisor Email")).ToList()
            Assert.Equal(2, delivered.Count)
            ' The body begins after the first blank line (LF LF) and is base64-encoded, so it is
            ' decoded as UTF-8 before the alarm text is searched for.
            Assert.All(delivered, Sub(m) Assert.Contains("TEMPERATURE HIGH", Text.Encoding.UTF8.GetString(Convert.FromBase64String(m.Substring(m.IndexOf(vbLf & vbLf)).Trim()))))
        Finally
            ' Killing the server in Finally stops it even when an assert fails.
            smtp.Kill()
        End Try
    End Sub

    <Fact>
    Public Sub SendEmail_MarksAMailThatCanNotBeSentFailed_WithTheError()
        Dim strSubject As String = "unsent " & Guid.NewGuid().ToString("N")
        ' This test starts no server on port 2599, so the send pass cannot deliver the mail.
        SendQueuedEmail(2599, strSubject)
        Dim row As DataRow = EmailRow(strSubject)
        ' Status 2 records the failure, and the error description must not be empty.
        Assert.Equal(2, CInt(row("EmailStatus")))
        Assert.NotEqual("", row("EmailErrorDesc").ToString())
    End Sub

    <Fact>
    Public Sub SmsWorker_SendsAQueuedSmsThroughTheModem_AndMarksItSent()
        Dim strStore As String = Path.Combine(Path.GetTempPath(), "icdas-test-sms-" & Guid.NewGuid().ToString("N") & ".jsonl")
        ' The link is named COM7 to match strCommunicationPort = "7" set below.
        Dim strLink As String = Path.Combine(Directory.GetCurrentDirectory(), "COM7")
        ' Removes any link left from an earlier run before the modem script creates it.
        File.Delete(strLink)
        ' Starts gsm_modem.py with the link path and a store file where it records what it
        ' receives. The assertion below reads that store file.
        Dim modem As Process = StartStandIn("gsm_modem.py", "--link " & strLink & " --store " & strStore, 0, strLink)
        Try
            ' The SMS worker reads these shared serial settings: port 7, 9600 baud, 8 data bits.
            strCommunicationPort = "7"
            intBaudRate = 9600
            intDataBits = 8
            Dim strText As String = "sms " & Guid.NewGuid().ToString("N").Substring(0, 8)
            UpdateTableQuery("Execute SMSLog_ManageTestSMS 0,'" & TranslateDateTime(Now) & "','SYSTEM','12345','" & strText & "',0", "TEST")
            ' One reflective call to Opt_SendSMS is one pass that sends the pending SMS rows
            ' through the modem.
            GetType(clsPollSMS).GetMethod("Opt_SendSMS", BindingFlags.Instance Or BindingFlags.NonPublic).Invoke(New clsPollSMS, Nothing)
            Assert.Contains(strText, File.ReadAllText(strStore))
            ' SMSStatus 1 marks the message as sent.
            Assert.Equal(1, CInt(GetDATATable("Select * From SMSLog").Select("SMSMessage='" & strText & "'").Single()("SMSStatus")))
        Finally
            modem.Kill()
            ' Deletes the link again so that a later run starts without it.
            File.Delete(strLink)
        End Try
    End Sub

    <Fact>
    Public Sub DBBackup_BacksTheMainAndArchiveDatabasesUpIntoTheBackupFolder()
        Dim strFolder As String = Path.Combine(Path.GetTempPath(), "icdas-test-backup-" & Guid.NewGuid().ToString("N"))
        Execute("UPDATE App_ApplicationSetup SET BackupLocalPath = @Folder", New SqlParameter("@Folder", strFolder))
        ' Runs DBBackup.exe from the service's Debug build folder under mono, with the argument A.
        Dim backup As Process = Process.Start(New ProcessStartInfo("mono", Path.Combine(RepositoryRoot, "002_ICDAS3ServerService", "src", "bin", "Debug", "DBBackup.exe") & " A") With {.UseShellExecute = False})
        backup.WaitForExit()
        ' The exit code must be 0 before the backup files are checked.
        Assert.Equal(0, backup.ExitCode)
        ' Backups are named <database>_<dd-MM-yyyy>.bak. The main one must contain the CREATE
        ' TABLE for emaillog, matched without regard to case.
        Assert.Contains("CREATE TABLE `emaillog`", File.ReadAllText(Path.Combine(strFolder, strDBName & "_" & Now.ToString("dd-MM-yyyy") & ".bak")), StringComparison.OrdinalIgnoreCase)
        ' For the archive database, only the file's existence is checked.
        Assert.True(File.Exists(Path.Combine(strFolder, strDBName_Archive & "_" & Now.ToString("dd-MM-yyyy") & ".bak")))
    End Sub
End Class
