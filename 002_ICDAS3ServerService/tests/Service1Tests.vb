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

        Dim service As New Service1
        GetType(Service1).GetMethod("OnStart", BindingFlags.Instance Or BindingFlags.NonPublic).Invoke(service, New Object() {New String() {}})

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
