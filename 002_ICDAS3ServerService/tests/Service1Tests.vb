Imports System.Reflection
Imports System.Threading
Imports ICDAS3ServerService

Public Class Service1Tests

    Private Shared Function DiagnosisSteps() As Dictionary(Of String, String)
        Dim ds As New DataSet
        ds.ReadXml(Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "XMLDATA", "SERVER_SERVICE_STATUS", "SystemDiagnosis_Server.xml"))
        Return ds.Tables(0).Rows.Cast(Of DataRow).ToDictionary(Function(r) r("Service Step").ToString, Function(r) r("Service Step Value").ToString)
    End Function

    <Fact>
    Public Sub OnStart_WritesStartLogAndDiagnosisAndStartsWorkers()
        Dim strLog As String = Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "LogFiles", "LogFile-" & Now.ToString("dd-MM-yyyy") & "-SERVICE.ini")
        File.Delete(strLog)

        ' In a domain of its own, so that unloading it ends the workers, which would otherwise read
        ' the other tests' message queues.
        Dim domain As AppDomain = AppDomain.CreateDomain("Service1", Nothing, AppDomain.CurrentDomain.SetupInformation)
        Try
            domain.DoCallBack(AddressOf StartService)
            CheckStart(strLog)
        Finally
            AppDomain.Unload(domain)
        End Try
    End Sub

    Private Shared Sub StartService()
        GetType(Service1).GetMethod("OnStart", BindingFlags.Instance Or BindingFlags.NonPublic).Invoke(New Service1, New Object() {New String() {}})
    End Sub

    Private Shared Sub CheckStart(ByVal strLog As String)
        Assert.Contains("SERVICE Started", File.ReadAllText(strLog))
        Dim steps = DiagnosisSteps()
        Assert.Contains("EMAIL NOT ENABLED", steps("EMAIL ENABLED"))
        Assert.Contains("LDAP NOT CONFIGURED", steps("LDAP STATUS"))
        ' The equipment-write and backup workers report their first pass.
        Dim deadline As Date = Now.AddSeconds(60)
        Do Until (steps.ContainsKey("POLLEQUIPMENTWRITE STARTED") AndAlso steps.ContainsKey("AUTO BACKUP LOCAL")) OrElse Now > deadline
            Thread.Sleep(500)
            steps = DiagnosisSteps()
        Loop
        Assert.StartsWith("POLLEQUIPMENTWRITE STARTED", steps("POLLEQUIPMENTWRITE STARTED"))
        Assert.StartsWith("LOCAL BACKUP PATH", steps("AUTO BACKUP LOCAL"))
    End Sub
End Class
