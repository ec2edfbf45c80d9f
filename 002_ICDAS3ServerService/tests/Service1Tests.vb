Imports System.Threading

''' <summary>
''' Starts the built service executable as a separate process and checks the log and diagnosis files
''' it writes.
''' </summary>
Public Class Service1Tests
    Private Shared ReadOnly ServiceFolder As String = Path.Combine(RepositoryRoot, "002_ICDAS3ServerService", "src", "bin", "Debug")
    ''' <summary>
    ''' The service writes this diagnosis file, one row per step with its value.
    ''' </summary>
    Private Shared ReadOnly DiagnosisFile As String = Path.Combine(ServiceFolder, "XMLDATA", "SERVER_SERVICE_STATUS", "SystemDiagnosis_Server.xml")

    Private Shared Function DiagnosisSteps() As Dictionary(Of String, String)
        ' A missing file returns an empty dictionary, so the polling loop keeps waiting instead of
        ' throwing.
        If Not File.Exists(DiagnosisFile) Then Return New Dictionary(Of String, String)
        Dim ds As New DataSet
        ds.ReadXml(DiagnosisFile)
        ' ToDictionary throws if a step name repeats.
        Return ds.Tables(0).Rows.Cast(Of DataRow).ToDictionary(Function(r) r("Service Step").ToString, Function(r) r("Service Step Value").ToString)
    End Function

    <Fact>
    Public Sub OnStart_WritesStartLogAndDiagnosisAndStartsWorkers()
        Dim strLog As String = Path.Combine(ServiceFolder, "LogFiles", "LogFile-" & Now.ToString("dd-MM-yyyy") & "-SERVICE.ini")
        ' Removes old files so the asserts see only what this start writes. The lock file is the
        ' path given to mono-service with -l.
        File.Delete(strLog)
        File.Delete(DiagnosisFile)
        File.Delete(Path.Combine(ServiceFolder, "service.lock"))

        ' Started from its build folder as the README's command does, with queues of its own, so that
        ' its queue reader leaves the other tests' messages alone; the process ends with the test.
        Dim info As New ProcessStartInfo("mono-service", "--no-daemon -l:" & Path.Combine(ServiceFolder, "service.lock") & " ICDAS3ServerService.exe") With {.UseShellExecute = False, .WorkingDirectory = ServiceFolder}
        ' A fresh queue root for each run.
        info.EnvironmentVariables("ICDAS_MSMQ_ROOT") = Path.Combine(Path.GetTempPath(), "icdas-service1-" & Guid.NewGuid().ToString("N"))
        Dim service As Process = Process.Start(info)
        Try
            ' The equipment-write and backup workers report their first pass.
            Dim deadline As Date = Now.AddSeconds(60)
            Dim steps = DiagnosisSteps()
            ' Rereads every 500 ms for up to 60 seconds until all four steps appear. A step still
            ' missing makes its lookup below throw.
            Do Until {"EMAIL ENABLED", "LDAP STATUS", "POLLEQUIPMENTWRITE STARTED", "AUTO BACKUP LOCAL"}.All(AddressOf steps.ContainsKey) OrElse Now > deadline
                Thread.Sleep(500)
                steps = DiagnosisSteps()
            Loop
            Assert.Contains("SERVICE Started", File.ReadAllText(strLog))
            ' With this setup, the diagnosis reports email as not enabled and LDAP as not
            ' configured.
            Assert.Contains("EMAIL NOT ENABLED", steps("EMAIL ENABLED"))
            Assert.Contains("LDAP NOT CONFIGURED", steps("LDAP STATUS"))
            Assert.StartsWith("POLLEQUIPMENTWRITE STARTED", steps("POLLEQUIPMENTWRITE STARTED"))
            Assert.StartsWith("LOCAL BACKUP PATH", steps("AUTO BACKUP LOCAL"))
        Finally
            ' Stops the service even if an assert failed.
            [Stop](service)
        End Try
    End Sub
End Class
