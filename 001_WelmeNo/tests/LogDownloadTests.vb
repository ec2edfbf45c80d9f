Imports System.Data.SqlClient
Imports System.Reflection
Imports WelmeNo

''' <summary>
''' The local service's download steps, called directly for the seeded equipment (the service runs
''' them only behind its activation check, which stays in force): against a controller stand-in
''' and a terminal stand-in of their own, and the site.
''' </summary>
Public Class LogDownloadTests
    Implements IClassFixture(Of SiteFixture)

    ''' <summary>
    ''' A port of its own, apart from the one LocalServiceFixture's controller uses.
    ''' </summary>
    Private Const ControllerPort As Integer = 15030
    ''' <summary>
    ''' The poller's fields and steps used here are private instance members, reached by reflection
    ''' with these flags.
    ''' </summary>
    Private Shared ReadOnly Flags As BindingFlags = BindingFlags.Instance Or BindingFlags.NonPublic

    ''' <summary>A poller set up for equipment 1 as PollEquipment sets it up, connected to the controller.</summary>
    Private Shared Function Poller(ByVal master As ModbusTCP.Master) As clsPollEquipment
        ' strCompanyId is shared state and must be set before CheckTotalEquipments runs; the
        ' parameters and alarm lookup then follow from that first equipment row.
        Dim objPoll As New clsPollEquipment
        strCompanyId = "1"
        Dim equipment As DataSet = CheckTotalEquipments(0)
        GetType(clsPollEquipment).GetField("myLocalDataRow", Flags).SetValue(objPoll, equipment.Tables(0).Rows(0))
        GetType(clsPollEquipment).GetField("myDataSet", Flags).SetValue(objPoll, GetEquipmentParameters(1))
        GetType(clsPollEquipment).GetField("AlarmLoopUpCode", Flags).SetValue(objPoll, GetAlarmLoopUpCode(equipment.Tables(0).Rows(0)("EquipmentTypeGroup").ToString(), "1"))
        GetType(clsPollEquipment).GetField("objClsModbus", Flags).SetValue(objPoll, master)
        CreateDataLogXml(equipment)
        CreateAlarmLogXml(equipment)
        Return objPoll
    End Function

    Private Shared Function Words(ByVal ParamArray values() As Integer) As Byte()
        ' Each value becomes two bytes, high byte first: Words(60, 2025) gives 00 3C 07 E9.
        Return values.SelectMany(Function(v) New Byte() {CByte((v >> 8) And &HFF), CByte(v And &HFF)}).ToArray()
    End Function

    Private Shared Function Invoke(ByVal objPoll As clsPollEquipment, ByVal strMethod As String, ByVal ParamArray args() As Object) As Object
        ' Looks the private method up by name and returns Object for the caller to cast; a
        ' misspelt name leaves GetMethod with Nothing, so the call fails.
        Return GetType(clsPollEquipment).GetMethod(strMethod, Flags).Invoke(objPoll, args)
    End Function

    <Fact>
    Public Sub DataAndAlarmLogs_AreReadFromTheControllersRegisters_IntoTheirFiles()
        Dim controller As Process = StartStandIn("modbus_controller.py", "--port " & ControllerPort, ControllerPort)
        Try
            Dim master As New ModbusTCP.Master
            master.connect(1, "127.0.0.1", ControllerPort)
            Dim result As Byte() = Nothing
            ' One data-log record (at 500, 2025-01-15 10:30) and one alarm of today (at 410).
            master.WriteMultipleRegister(1, 1, 93, Words(1, 0, 60, 0), result)
            ' Words are month*100+day, year, hour*100+minute and alarm code: 15 January at 10:30
            ' gives 115, 2025, 1030, 1, so the alarm is dated today.
            master.WriteMultipleRegister(1, 1, 410, Words(Now.Month * 100 + Now.Day, Now.Year, Now.Hour * 100 + Now.Minute, 1), result)
            master.WriteMultipleRegister(1, 1, 97, Words(1, 0), result)
            Dim objPoll As clsPollEquipment = Poller(master)

            ' The counts read from the controller are handed on unchanged to the step that writes
            ' the records.
            Dim dataCounts As Integer() = Invoke(objPoll, "ReadDataLogCount")
            Assert.True(CBool(Invoke(objPoll, "CreateDataLog", dataCounts)))
            ' strStartupPath here is the test run's own base folder, so the logs are read from
            ' there, joined from every matching data-log file of equipment 1.
            Dim strDataLog As String = String.Join("", Directory.GetFiles(Path.Combine(strStartupPath, "DATALOG"), "1_*_DataLog_*.xml").Select(AddressOf File.ReadAllText))
            Assert.Contains("2025/01/15 10:30", strDataLog)

            Dim alarmCounts As Integer() = Invoke(objPoll, "ReadAlarmLogCount")
            Assert.True(CBool(Invoke(objPoll, "CreateAlarmLog", alarmCounts)))
            Assert.Contains("<AlarmCode>1</AlarmCode>", File.ReadAllText(Path.Combine(strStartupPath, "ALARMLOG", "1_AlarmLog.xml")))
            master.disconnect()
        Finally
            [Stop](controller)
        End Try
    End Sub

    <Fact>
    Public Sub TerminalLog_ReachesTheAlarmLog()
        Dim terminal As Process = StartStandIn("biometric_terminal.py", "--port 15031", 15031)
        Try
            szPort = "15031"
            ' No Modbus master is needed, as only the terminal is talked to.
            Dim objPoll As clsPollEquipment = Poller(Nothing)
            ' Set on the poller's own row, reached through its private field.
            DirectCast(GetType(clsPollEquipment).GetField("myLocalDataRow", Flags).GetValue(objPoll), DataRow)("BiometricIPAddress") = "127.0.0.1"
            ' The equipment's door-access users, as PollEquipment splits them from its row: card 1001 is the terminal's first record.
            GetType(clsPollEquipment).GetField("strDoorAccessUser", Flags).SetValue(objPoll, New String() {"OPERATOR ONE"})
            GetType(clsPollEquipment).GetField("strDoorAccessUserCode", Flags).SetValue(objPoll, New String() {"1001"})
            objPoll.BiometricDataLog()
            Using conn As New SqlConnection("Data Source=127.0.0.1,14330;Initial Catalog=ICDAS_3_0;User ID=icdas;Password=Icdas#3")
                conn.Open()
                ' Counts equipment 1's audit rows naming the user, with the LIKE pattern passed as
                ' a parameter.
                Dim cmd As New SqlCommand("SELECT COUNT(*) FROM EquipmentMasterAlarmAuditTrail WHERE EquipmentMasterId = 1 AND AlarmEvent LIKE @Event", conn)
                cmd.Parameters.AddWithValue("@Event", "%OPERATOR ONE%")
                Assert.True(CInt(cmd.ExecuteScalar()) > 0)
            End Using
        Finally
            [Stop](terminal)
        End Try
    End Sub

    <Fact>
    Public Sub TerminalUser_WhoseCommandsChecksumPassesZero_IsAdded()
        Dim terminal As Process = StartStandIn("biometric_terminal.py", "--port 15032", 15032)
        Try
            szPort = "15032"
            ' "$1LG,11,1001," XORs to "2", so the running checksum is 0 after the name's first character.
            Poller(Nothing).BiometricUpdateUser("127.0.0.1", "2ND SHIFT", "1001")
            Using client As New Net.Sockets.TcpClient("127.0.0.1", 15032), reader As New StreamReader(client.GetStream())
                ' STATE plus CR LF is exactly the 7 bytes written; the single reply line must name
                ' the added user.
                client.GetStream().Write(Text.Encoding.ASCII.GetBytes("STATE" & vbCrLf), 0, 7)
                Assert.Contains("2ND SHIFT", reader.ReadLine())
            End Using
        Finally
            [Stop](terminal)
        End Try
    End Sub

    <Fact>
    Public Sub DoorAccessAlarm_ReadAgain_IsLoggedOnce()
        ' Removed first so that Assert.Single counts only rows this test adds; File.Delete does
        ' nothing when the file is missing.
        File.Delete(Path.Combine(strStartupPath, "ALARMLOG", "1_AlarmLog.xml"))
        Dim objPoll As clsPollEquipment = Poller(Nothing)
        DirectCast(GetType(clsPollEquipment).GetField("myLocalDataRow", Flags).GetValue(objPoll), DataRow)("EquipmentAccessUserName") = "OPERATOR ONE"
        ' The door-access code of the equipment's first user, as the alarm code lookup lists it.
        Dim lookup As DataTable = DirectCast(GetType(clsPollEquipment).GetField("AlarmLoopUpCode", Flags).GetValue(objPoll), DataSet).Tables(0)
        ' Adds code 84 to the poller's alarm code lookup with its description and type.
        Dim row As DataRow = lookup.NewRow()
        row("AlarmCode") = "84"
        row("AlarmDescription") = "DOOR ACCESS"
        row("ParameterNo") = "0"
        row("AlarmType") = "E"
        lookup.Rows.Add(row)
        ' Same word layout as the controller's alarm registers: today's date at 10:30 with code
        ' 84, e.g. 115, 2025, 1030, 84 on 15 January.
        Dim alarm As Long() = {Now.Month * 100 + Now.Day, Now.Year, 1030, 84}
        Invoke(objPoll, "UpdateAlarmLog", alarm, GetEquipmentParameters(1))
        ' The identical alarm again, as when it is read a second time; the file must still hold it
        ' once.
        Invoke(objPoll, "UpdateAlarmLog", alarm, GetEquipmentParameters(1))
        Dim log As New DataSet
        log.ReadXml(Path.Combine(strStartupPath, "ALARMLOG", "1_AlarmLog.xml"))
        Assert.Single(log.Tables(0).Select("AlarmCode = '84'"))
    End Sub
End Class
