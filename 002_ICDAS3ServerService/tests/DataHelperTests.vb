Imports System.Data.SqlClient
Imports System.Threading
Imports ICDAS3ServerService

''' <summary>
''' The server service's data helpers and a worker step, against the SQL Server stand-in.
''' </summary>
Public Class DataHelperTests

    ''' <summary>
    ''' The test first queues a mail through the stored procedure, then finds it among pending
    ''' mails, then marks it handled and checks that it is no longer pending.
    ''' </summary>
    <Fact>
    Public Sub UpdateTableQuery_AndGetDATATable_QueueAndMarkAnEmail()
        ' A fresh GUID in the subject lets the test find its own row among whatever else EmailLog
        ' already holds, so reruns and other tests do not collide.
        Dim strSubject As String = "helper " & Guid.NewGuid().ToString("N")
        Assert.True(UpdateTableQuery("Execute EmailLog_ManageTestMail 0,'" & TranslateDateTime(Now) & "','a@example.org','b@example.org','<b>x</b>',0,'" & strSubject & "'", "TEST"))

        ' The query selects pending mails (status 0, oldest first, top 50). The DataTable filter
        ' followed by Single needs exactly one match, so a missing or duplicated queue entry fails
        ' here.
        Dim row As DataRow = GetDATATable("Select TOP 50 * From EmailLog Where EmailStatus=0 ORDER BY EmailDateTime ASC").Select("EmailSubject='" & strSubject & "'").Single()
        ' Equipment 0 is stored as NULL: SendEmail sends such a message as stored.
        Assert.True(IsDBNull(row("EquipmentMasterId")))
        ' Setting status 1 marks the mail as handled.
        Assert.True(UpdateTableQuery("Update EmailLog Set EmailStatus=1 Where EmailLogId=" & row("EmailLogId").ToString, "TEST"))
        ' Once it is marked, the same pending query must no longer return the row.
        Assert.Empty(GetDATATable("Select TOP 50 * From EmailLog Where EmailStatus=0 ORDER BY EmailDateTime ASC").Select("EmailSubject='" & strSubject & "'"))
    End Sub

    <Fact>
    Public Sub DataHelpers_ReportSqlErrorsWithoutThrowing()
        ' Both helpers report failure through their return values instead of raising an exception:
        ' False from UpdateTableQuery and Nothing from GetDATATable.
        Assert.False(UpdateTableQuery("Update NoSuchTable Set NoSuchColumn=1", "TEST"))
        Assert.Null(GetDATATable("Select * From NoSuchTable"))
    End Sub

    ''' <summary>
    ''' Inserts a login session directly, typing the timestamp as DateTime so that no string date
    ''' format is involved.
    ''' </summary>
    Private Shared Sub AddSession(ByVal strLoginName As String, ByVal dtLogin As Date)
        Using conn As New SqlConnection(strConnectionString)
            conn.Open()
            Dim cmd As New SqlCommand("INSERT INTO App_Users_Login_Temp (LoginName, LoginDateTime) VALUES (@LoginName, @LoginDateTime)", conn)
            cmd.Parameters.AddWithValue("@LoginName", strLoginName)
            cmd.Parameters.Add("@LoginDateTime", SqlDbType.DateTime).Value = dtLogin
            cmd.ExecuteNonQuery()
        End Using
    End Sub

    Private Shared Function SessionCount(ByVal strLoginName As String) As Integer
        ' Counts matching sessions by filtering the whole table on the client side.
        Return GetDATATable("SELECT * from App_Users_Login_Temp").Select("LoginName='" & strLoginName & "'").Length
    End Function

    <Fact>
    Public Sub BackupWorker_RemovesLoginSessionsOlderThanSixHours_KeepsFreshOnes()
        ' Login names pass through clsCryptography.Encrypt before they are inserted. The random
        ' suffixes keep each run's rows apart.
        Dim strOld As String = clsCryptography.Encrypt("old" & Guid.NewGuid().ToString("N").Substring(0, 8))
        Dim strFresh As String = clsCryptography.Encrypt("new" & Guid.NewGuid().ToString("N").Substring(0, 8))
        ' Seven hours old is past the six-hour limit in the test's name, and one hour old is
        ' within it.
        AddSession(strOld, Now.AddHours(-7))
        AddSession(strFresh, Now.AddHours(-1))

        Dim worker As New clsBackup_RTC
        ' PollBackUpRTC runs on a background thread, so it cannot keep the test process alive
        ' after the test returns.
        Dim objThread As New Thread(AddressOf worker.PollBackUpRTC) With {.IsBackground = True}
        objThread.Start()
        ' Polls every 200 ms for up to 30 seconds and stops as soon as the old session is gone. If
        ' the deadline passes first, the assert after the loop fails.
        Dim deadline As Date = Now.AddSeconds(30)
        Do While SessionCount(strOld) > 0 AndAlso Now < deadline
            Thread.Sleep(200)
        Loop

        Assert.Equal(0, SessionCount(strOld))
        Assert.Equal(1, SessionCount(strFresh))
    End Sub
End Class
