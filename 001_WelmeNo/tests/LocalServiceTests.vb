Imports System.Data.SqlClient
Imports System.Threading
Imports WelmeNo

''' <summary>
''' Starts the site, the controller stand-in and the local service from its build folder, as the
''' README's command does (the test run already has a display), with its own settings: the seeded
''' chamber of company 1 at 127.0.0.1:15020.
''' </summary>
Public Class LocalServiceFixture
    Implements IDisposable

    ''' <summary>
    ''' The service runs from its build output folder, which the constructor cleans and uses as
    ''' working folder and from which the tests read its files.
    ''' </summary>
    Public Shared ReadOnly ServiceFolder As String = Path.Combine(RepositoryRoot, "001_WelmeNo", "src", "bin", "Debug")
    Public Site As Process = StartSite()
    Public Controller As Process = StartController()
    Public Service As Process

    Public Sub New()
        ' Output folders of an earlier run are removed, so the real-time and alarm-log checks can
        ' only pass on files this service run writes.
        For Each strFolder As String In {"REALTIME", "IOSTATUS", "RUNNINGHOURS", "SYSTEM_DIAGNOSIS", "ALARMLOG"}
            If Directory.Exists(Path.Combine(ServiceFolder, strFolder)) Then Directory.Delete(Path.Combine(ServiceFolder, strFolder), True)
        Next
        ' The lock file that mono-service is given with -l is removed first, so each run starts
        ' without one left by an earlier run.
        File.Delete(Path.Combine(ServiceFolder, "service.lock"))
        ' --no-daemon keeps mono-service in the foreground, so the returned handle is the running
        ' service and Dispose can kill it.
        Service = Process.Start(New ProcessStartInfo("mono-service", "--no-daemon -l:" & Path.Combine(ServiceFolder, "service.lock") & " WelmeNo.exe") With {.UseShellExecute = False, .WorkingDirectory = ServiceFolder})
    End Sub

    Public Shared Function StartController() As Process
        Return StartStandIn("modbus_controller.py", "--port 15020", 15020)
    End Function

    ''' <summary>
    ''' The service is stopped before the programs it talks to.
    ''' </summary>
    Public Sub Dispose() Implements IDisposable.Dispose
        [Stop](Service)
        [Stop](Controller)
        [Stop](Site)
    End Sub
End Class

Public Class LocalServiceTests
    Implements IClassFixture(Of LocalServiceFixture)

    Private ReadOnly fixture As LocalServiceFixture

    Public Sub New(ByVal fixture As LocalServiceFixture)
        Me.fixture = fixture
    End Sub

    ''' <summary>
    ''' Equipment 1's EquipmentOnlineStatus as the service records it; the tests take 0 as online
    ''' and 1 as offline.
    ''' </summary>
    Private Shared Function OnlineStatus() As Integer
        Using conn As New SqlConnection("Data Source=127.0.0.1,14330;Initial Catalog=ICDAS_3_0;User ID=icdas;Password=Icdas#3")
            conn.Open()
            Return CInt(New SqlCommand("SELECT EquipmentOnlineStatus FROM EquipmentMaster WHERE EquipmentMasterId = 1", conn).ExecuteScalar())
        End Using
    End Function

    ''' <summary>
    ''' Decrypts each row's ParameterLastValue from the service's real-time file; any failure, such
    ''' as a file not yet written, gives an empty array, so WaitFor simply polls again.
    ''' </summary>
    Private Shared Function RealTimeValues() As String()
        Try
            Dim ds As New DataSet
            ds.ReadXml(Path.Combine(LocalServiceFixture.ServiceFolder, "REALTIME", "1_RealTime.xml"))
            Return ds.Tables(0).Rows.Cast(Of DataRow).Select(Function(r) clsCryptography.Decrypt(r("ParameterLastValue").ToString())).ToArray()
        Catch ex As Exception
            Return New String() {}
        End Try
    End Function

    Private Shared Function ReadRegister(ByVal intAddress As Integer) As Integer
        Dim master As New ModbusTCP.Master
        master.connect(1, "127.0.0.1", 15020)
        Dim values As Byte() = Nothing
        master.ReadHoldingRegister(1, 1, intAddress, 1, values)
        master.disconnect()
        Return CInt(GetDataValue(values)(0))
    End Function

    <Fact>
    Public Sub Poll_FillsTheRealTimeFileWithTheControllersValues_AndMarksTheEquipmentOnline()
        ' Registers 13 and 34 of the controller stand-in: 250 and 550 at resolution 1.
        Assert.True(WaitFor(Function() RealTimeValues().SequenceEqual({"25.0", "55.0"}), 90), String.Join(",", RealTimeValues()))
        Assert.True(WaitFor(Function() OnlineStatus() = 0, 60))
    End Sub

    <Fact>
    Public Sub Poll_OfAControllerThatDoesNotAnswer_MarksTheEquipmentOffline_WithItsAlarm()
        [Stop](fixture.Controller)
        Try
            Assert.True(WaitFor(Function() OnlineStatus() = 1, 90))
            ' After CommFailureTime (1 minute) without an answer: the communication-failure alarm.
            Dim strAlarms As String = Path.Combine(LocalServiceFixture.ServiceFolder, "ALARMLOG", "1_AlarmLog.xml")
            Assert.True(WaitFor(Function() File.Exists(strAlarms) AndAlso File.ReadAllText(strAlarms).Contains("<AlarmCode>0</AlarmCode>"), 240))
        Finally
            ' Restarted in Finally and stored back in the fixture, so later tests have a
            ' controller and Dispose stops the new process.
            fixture.Controller = LocalServiceFixture.StartController()
        End Try
        Assert.True(WaitFor(Function() OnlineStatus() = 0, 90))
    End Sub

    ''' <summary>
    ''' The site's write-request file; a request put here reaches the controller and its Status
    ''' turns DONE, as the write test checks.
    ''' </summary>
    Private Shared ReadOnly strWriteFile As String = Path.Combine(RepositoryRoot, "003_TalveNor", "src", "XMLData", "EquipmentWrite.xml")

    ''' <summary>A request for equipment 1 (or another) as the site writes it into XMLData/EquipmentWrite.xml.</summary>
    Private Shared Sub WriteRequest(ByVal strType As String, ByVal strValue As String, ByVal strAddress As String, Optional ByVal strEquipmentMasterId As String = "1")
        Directory.CreateDirectory(Path.GetDirectoryName(strWriteFile))
        Dim table As New DataTable("EquipmetWrite")
        For Each strColumn As String In {"EquipmentMasterWriteId", "EquipmentMasterId", "EquipmentName", "EquipmentId", "EquipmentType", "LogDatetime",
                                         "SettingParameterLabel", "SettingParameterValue", "SettingParameterType", "Status", "StatusDescription", "CompanyId", "CompanyCode", "ModbusAddress"}
            table.Columns.Add(strColumn)
        Next
        ' One PENDING row; strType fills both the label and the type column, and strAddress is the
        ' Modbus address.
        table.Rows.Add("0", strEquipmentMasterId, "HUMIDITY CHAMBER 1", "127.0.0.1", "HC", Now.ToString("dd-MM-yyyy HH:mm:ss"), strType, strValue, strType, "PENDING", "", "1", "1", strAddress)
        Dim ds As New DataSet("NewDataSet")
        ds.Tables.Add(table)
        ds.WriteXml(strWriteFile)
    End Sub

    ''' <summary>
    ''' Looks only at the first row, the only one WriteRequest writes.
    ''' </summary>
    Private Shared Function RequestDone() As Boolean
        Dim result As New DataSet
        result.ReadXml(strWriteFile)
        Return result.Tables(0).Rows(0)("Status").ToString() = "DONE"
    End Function

    <Fact>
    Public Sub SettingWriteRequest_ReachesTheControllersRegister_AndIsMarkedDone()
        WriteRequest("TSV", "26.5", "4")
        Try
            ' 26.5 written as TSV is expected in register 4 as 265, its value in tenths.
            Assert.True(WaitFor(Function() ReadRegister(4) = 265, 90))
            Assert.True(WaitFor(AddressOf RequestDone, 60))
        Finally
            ' Removed even on failure, so no request is left for later tests or runs.
            File.Delete(strWriteFile)
        End Try
    End Sub

    <Fact>
    Public Sub EquipmentInformationRequest_UpdatesTheEquipmentMasterFromTheController()
        Using conn As New SqlConnection("Data Source=127.0.0.1,14330;Initial Catalog=ICDAS_3_0;User ID=icdas;Password=Icdas#3")
            conn.Open()
            Try
                ' First a request for equipment 2, which the list doesn't hold: its settings update
                ' no row, and they must not be sent with equipment 1's.
                WriteRequest("EIR", "", "", "2")
                ' Equipment 2's request must be DONE before equipment 1's is written, since
                ' WriteRequest replaces the whole file.
                Assert.True(WaitFor(AddressOf RequestDone, 60))
                ' Zeroing the limit first means a later value of 23 can only come from the second
                ' request.
                Call New SqlCommand("UPDATE EquipmentMaster SET TempratureLowerLimit = 0 WHERE EquipmentMasterId = 1", conn).ExecuteNonQuery()
                WriteRequest("EIR", "", "")
                ' Register 5 of the controller stand-in: the temperature lower limit, 230 in tenths.
                Assert.True(WaitFor(Function() CDbl(New SqlCommand("SELECT TempratureLowerLimit FROM EquipmentMaster WHERE EquipmentMasterId = 1", conn).ExecuteScalar()) = 23, 90))
                Assert.True(WaitFor(AddressOf RequestDone, 30))
            Finally
                File.Delete(strWriteFile)
            End Try
        End Using
    End Sub
End Class
