' Runs an endless polling loop that, on each pass, fetches the equipment list and handles each
' equipment in turn. For each one it prepares its XML files, opens a fresh Modbus TCP master and
' then takes one of two paths. If the connect call throws, it marks the equipment offline, may
' append a communication-failure alarm and writes default values into the running-hours and
' IO-status files. Otherwise it writes to the equipment, reads live values, downloads and
' acknowledges the data log and alarm log, and polls biometric logs when configured. The helpers
' share class-level state, chiefly myLocalDataRow, myDataSet, objClsModbus and several flags, so
' the order of calls matters.
Imports System.ServiceProcess
Imports System.Configuration.Install
Imports Microsoft.Win32
Imports System.IO
Imports System.IO.Ports
Imports System.Runtime.InteropServices.Marshal
Imports System.Data
Imports System.Threading
Imports System.Data.SqlClient
Imports WelmeNo.ModbusTCP
Imports System.Xml
Imports System
Imports System.Xml.Linq
Imports System.Linq

Partial Public Class clsPollEquipment


    ''' <summary>
    ''' This Method poll the equipment and get all live parameter. 
    ''' All available parameters are written to xml. Different parameter is generated for different type of equipments. 
    ''' Major files which are generated are Realtime xml, Datalog xml , IOStatus xml, Runninghours xml
    ''' </summary>
    ''' <remarks></remarks>
    Public Sub PollEquipment()
        ' Result buffer passed to WriteMultipleRegister. It is declared once for the whole loop
        ' and never cleared, so the "IsNot Nothing" log checks below see whatever the last write
        ' left in it.
        Dim l_Error As Byte()
        Dim l_XMLAlarmLog As XDocument = Nothing
        Dim dsDiagnosis As DataSet = Nothing
        Dim dsCommFaliure As DataSet = Nothing
        Dim RunningHoursData As DataSet = Nothing
        Dim dsXmlResult As DataSet = Nothing
        ' One entry per active channel, sized by ReDim in the offline path and zero-filled before
        ' it is passed to the real-time reset helpers.
        Dim LongTimeOnValue() As Long = Nothing
        Dim myTbleRow() As DataRow = Nothing
        ' Set to True when a communication-failure alarm should be appended, and set back to False
        ' once the alarm is saved. It lives outside the loop, so its value carries from one
        ' equipment to the next.
        Dim strCommunFailure As Boolean = False
        Dim mySettings As New XmlWriterSettings
        Dim writer As XmlWriter = Nothing
        ' This variable is also the loop counter over the system-diagnosis rows in the offline
        ' path.
        Dim strCompanyIdCommun As Integer = 0
        Dim strCommunChk As Integer = 0
        Dim intPrDoorNo As Integer = 0
        ' Declared as Object and used only as the counter when zero-filling LongTimeOnValue.
        Dim i As Object
        Dim j As Integer

        ' Infinite loop with no exit condition; each pass handles every equipment and then sleeps
        ' 15 seconds. The pause is skipped when an exception reaches the outer Catch.
        Do
            Try

                ' The equipment list is stored in a class-level field. When the call returns
                ' Nothing, the whole pass is skipped and the loop goes straight to disposal and
                ' the pause.
                myEquipmentDataSet = CheckTotalEquipments(0)
                If Not myEquipmentDataSet Is Nothing Then

                    For j = 0 To myEquipmentDataSet.Tables(0).Rows.Count - 1
                        ' Per-equipment Try: an exception here is logged at the bottom of the loop
                        ' body and the next equipment is processed, so one bad row does not stop
                        ' the others.
                        Try

                            WriteLogFile(" myEquipmentDataSet : Started", 1, "EQUIPMENT_LOOP")
                            ' myLocalDataRow is the class-level "current equipment" row; the
                            ' Create*, EquipmentWrite, GetRealTimeValue and log helpers are called
                            ' without arguments or with this row, so it must be set before any of
                            ' them runs.
                            myLocalDataRow = myEquipmentDataSet.Tables(0).Rows(j)

                            Try
                                myDataSet = New DataSet
                                ' The parameter set for this equipment becomes the class-level
                                ' myDataSet. Later steps read
                                ' myDataSet.Tables(0).Rows(0)("EquipmentMasterId") from it to
                                ' build file paths.
                                myDataSet = GetEquipmentParameters(myLocalDataRow("EquipmentMasterId").ToString)

                                IOStatusDataSet = New DataSet
                                IOStatusDataSet = GetIOStatusDefualtValue(myLocalDataRow("EquipmentTypeGroup").ToString)

                                ' These class-level flags are set back to True for every equipment
                                ' before the Create* calls run.
                                RealTimeFlag = True
                                IOStatusFlag = True
                                RunningHoursFlag = True

                                AlarmLoopUpCode = New DataSet
                                ' The alarm lookup table is keyed by equipment type group and
                                ' company. The offline path later reads its row with AlarmCode '0'
                                ' to fill the communication-failure alarm.
                                AlarmLoopUpCode = GetAlarmLoopUpCode(myLocalDataRow.Item("EquipmentTypeGroup"), strCompanyId)

                                ' The XML files are prepared before any connection attempt, so the
                                ' offline path below can read the REALTIME, RUNNINGHOURS and
                                ' IOSTATUS files even when the equipment never answers. A failure
                                ' here is only logged, and polling goes on to the connect step.
                                CreateRealTimeXml(myDataSet)
                                CreateIOStatusXml(myDataSet, IOStatusDataSet)
                                CreateRunningHoursXml(myDataSet)
                                CreateDataLogXml(myDataSet)
                                CreateAlarmLogXml(myDataSet)
                                CreateSystemDiagnosis(myLocalDataRow)

                            Catch ex As Exception
                                WriteErrorLogFile(ex.ToString, "Create Data Files " & strCompanyId)
                            End Try

                            ' Any master left from the previous equipment is disconnected, and a
                            ' new Master is created, so each equipment gets its own connection.
                            If Not objClsModbus Is Nothing Then
                                objClsModbus.disconnect()
                            End If

                            objClsModbus = New WelmeNo.ModbusTCP.Master

                            ' When the new master does not report a connection, a connect is
                            ' attempted; an exception from connect is what sends control into the
                            ' offline Catch below.
                            If Not objClsModbus.connected Then
                                Try
                                    ' The connection arguments are written to the error log before
                                    ' each attempt, and the resulting connected state is logged
                                    ' right after it.
                                    WriteErrorLogFile(myLocalDataRow("EquipmentMasterId") & ", " & myLocalDataRow("EquipmentId") & ", " & strPort, "Check Connection")
                                    objClsModbus.connect(myLocalDataRow("EquipmentMasterId"), myLocalDataRow("EquipmentId"), strPort)
                                    WriteErrorLogFile(objClsModbus.connected, "Check Connection")
                                    WriteLogFileStatus("PollEquipment:Connected" & TranslateDateTime(Date.Now) & "" & myLocalDataRow("EquipmentId"), "PollEquipment:Connection")

                                    ' On a successful connect the equipment is marked Online, and
                                    ' ServiceStatus and LastLogDateTime are stamped with the
                                    ' current time in yyyy-MM-dd HH:mm:ss form. The offline path
                                    ' later compares against that LastLogDateTime.
                                    EquipmentStatusXML("StatusOnline", "Online", myLocalDataRow("EquipmentMasterId").ToString)
                                    UpdateSystemDiagnosis("StatusOnline", "Online", myLocalDataRow("EquipmentMasterId").ToString)
                                    UpdateSystemDiagnosis("ServiceStatus", "COMMUNICATION SUCCESSFULL ON " & System.DateTime.Now.ToString("yyyy-MM-dd HH:mm:ss"), myLocalDataRow("EquipmentMasterId").ToString)
                                    UpdateSystemDiagnosis("LastLogDateTime", System.DateTime.Now.ToString("yyyy-MM-dd HH:mm:ss"), myLocalDataRow("EquipmentMasterId").ToString)

                                Catch ex As Exception

                                    ' Offline path. The company's system-diagnosis XML is loaded
                                    ' to find when this equipment last communicated.
                                    dsDiagnosis = New DataSet
                                    If File.Exists(strStartupPath + "\SYSTEM_DIAGNOSIS\SystemDiagnosis_" + strCompanyId + ".xml") Then
                                        dsDiagnosis.ReadXml(strStartupPath + "\SYSTEM_DIAGNOSIS\SystemDiagnosis_" + strCompanyId + ".xml")
                                    End If

                                    If Not dsDiagnosis Is Nothing Then
                                        If dsDiagnosis.Tables(0).Rows.Count > 0 Then
                                            For strCommunChk = 0 To dsDiagnosis.Tables(0).Rows.Count - 1
                                                Try
                                                    ' Only the diagnosis row whose EquipmentMasterId
                                                    ' matches the current equipment takes part in the
                                                    ' alarm decision.
                                                    If dsDiagnosis.Tables(0).Rows(strCommunChk)("EquipmentMasterId") = myLocalDataRow("EquipmentMasterId") Then
                                                        If dsDiagnosis.Tables(0).Rows(strCommunChk)("LastLogDateTime") <> "" Then

                                                            ' A failure alarm is considered only when the last
                                                            ' successful log is older than intCommFailureTime
                                                            ' minutes. For example, with intCommFailureTime =
                                                            ' 10, a LastLogDateTime of 09:00 and a current time
                                                            ' of 09:12, the difference is 12, which is greater
                                                            ' than 10, so the check proceeds. At 09:08 the
                                                            ' difference would be 8 and nothing would happen.
                                                            If DateDiff(DateInterval.Minute, CDate(dsDiagnosis.Tables(0).Rows(strCommunChk)("LastLogDateTime")), Now) > intCommFailureTime Then

                                                                ' The alarm log file must exist before
                                                                ' XDocument.Load below, so an empty document with
                                                                ' only an AlarmLog root is written when it is
                                                                ' missing.
                                                                If Not File.Exists(strStartupPath + "\ALARMLOG\" + myLocalDataRow("EquipmentMasterId").ToString() + "_AlarmLog.xml") Then

                                                                    mySettings.Indent = True
                                                                    writer = XmlWriter.Create(strStartupPath + "\ALARMLOG\" + myLocalDataRow("EquipmentMasterId").ToString() + "_AlarmLog.xml")

                                                                    With writer
                                                                        .WriteStartDocument(True)
                                                                        .WriteStartElement("AlarmLog")
                                                                        .WriteEndElement()
                                                                        .WriteEndDocument()
                                                                        writer.Close()
                                                                    End With

                                                                End If

                                                                dsCommFaliure = New DataSet
                                                                ' Existing communication-failure alarms are fetched
                                                                ' to avoid repeating the alarm on every 15-second
                                                                ' pass.
                                                                dsCommFaliure = GetCommFaliure()

                                                                If dsCommFaliure.Tables.Count > 0 Then
                                                                    If dsCommFaliure.Tables(0).Rows.Count > 0 Then

                                                                        ' Select("") returns every row in table order, and
                                                                        ' the last element is treated as the most recent
                                                                        ' failure alarm.
                                                                        myTbleRow = dsCommFaliure.Tables(0).Select("")

                                                                        If myTbleRow.Length > 0 Then

                                                                            ' A new alarm is raised only when the latest one is
                                                                            ' also older than intCommFailureTime. For example,
                                                                            ' with a threshold of 10, a previous alarm at 09:05
                                                                            ' and a current time of 09:12, the difference is 7,
                                                                            ' so no new alarm is added. An empty table, or a
                                                                            ' DataSet with no tables, always raises one.
                                                                            If DateDiff(DateInterval.Minute, CDate(myTbleRow(myTbleRow.Length - 1)("AlarmLogDateTime")), Now) > intCommFailureTime Then
                                                                                strCommunFailure = True
                                                                            End If
                                                                        Else
                                                                            strCommunFailure = True
                                                                        End If

                                                                    Else
                                                                        strCommunFailure = True
                                                                    End If
                                                                Else
                                                                    strCommunFailure = True
                                                                End If


                                                                If strCommunFailure = True Then
                                                                    ' The new entry is appended as another AlarmLog
                                                                    ' element under the file's root and the whole
                                                                    ' document is saved back to the same path.
                                                                    l_XMLAlarmLog = XDocument.Load(strStartupPath + "\ALARMLOG\" + myLocalDataRow("EquipmentMasterId").ToString() + "_AlarmLog" + ".xml")

                                                                    Dim newdocumet As XElement = New XElement("AlarmLog")
                                                                    newdocumet.Add(New XElement("EquipmentMasterId", myLocalDataRow("EquipmentMasterId")))
                                                                    newdocumet.Add(New XElement("EquipmentName", myLocalDataRow("EquipmentName")))
                                                                    ' The timestamp is stored only to the minute. That
                                                                    ' is the value the next comparison at the check
                                                                    ' above reads back through GetCommFaliure, if that
                                                                    ' call reads this file.
                                                                    newdocumet.Add(New XElement("AlarmLogDateTime", Now.ToString("yyyy-MM-dd HH:mm")))
                                                                    ' This needs a row with AlarmCode '0' in the lookup
                                                                    ' table. CopyToDataTable throws when the selection
                                                                    ' is empty, and the row-level Catch below then logs
                                                                    ' the error and the alarm is not written.
                                                                    newdocumet.Add(New XElement("AlarmEvent", AlarmLoopUpCode.Tables(0).Select("AlarmCode='0'").CopyToDataTable.Rows(0).Item("AlarmDescription").ToString()))
                                                                    ' The alarm is recorded with code "0", and the TSV,
                                                                    ' TPV, HSV and HPV readings are recorded as "0".
                                                                    newdocumet.Add(New XElement("AlarmCode", "0"))
                                                                    newdocumet.Add(New XElement("ParameterNo", AlarmLoopUpCode.Tables(0).Select("AlarmCode='0'").CopyToDataTable.Rows(0).Item("ParameterNo").ToString()))
                                                                    newdocumet.Add(New XElement("AlarmType", AlarmLoopUpCode.Tables(0).Select("AlarmCode='0'").CopyToDataTable.Rows(0).Item("AlarmType").ToString()))
                                                                    newdocumet.Add(New XElement("TSV", "0"))
                                                                    newdocumet.Add(New XElement("TPV", "0"))
                                                                    newdocumet.Add(New XElement("HSV", "0"))
                                                                    newdocumet.Add(New XElement("HPV", "0"))
                                                                    l_XMLAlarmLog.Root.Add(newdocumet)
                                                                    l_XMLAlarmLog.Save(strStartupPath + "\ALARMLOG\" + myLocalDataRow("EquipmentMasterId").ToString() + "_AlarmLog" + ".xml")

                                                                    strCommunFailure = False

                                                                End If
                                                            End If
                                                        Else
                                                            ' Runs when the matching row has an empty
                                                            ' LastLogDateTime. It stamps the current time on
                                                            ' every row in the diagnosis file, not only the
                                                            ' current equipment, so the next pass has a time to
                                                            ' compare.
                                                            For intDiagnosisRow As Integer = 0 To dsDiagnosis.Tables(0).Rows.Count - 1
                                                                UpdateSystemDiagnosis("LastLogDateTime", System.DateTime.Now.ToString("yyyy-MM-dd HH:mm:ss"), dsDiagnosis.Tables(0).Rows(intDiagnosisRow)("EquipmentMasterId").ToString)
                                                            Next
                                                        End If

                                                    End If
                                                Catch exRow As Exception
                                                    ' A failure while handling one diagnosis row is
                                                    ' logged with the equipment id, and the loop moves
                                                    ' on to the next row.
                                                    WriteErrorLogFile(exRow.ToString, "Communication Failure Alarm " & myLocalDataRow("EquipmentMasterId").ToString)
                                                End Try

                                            Next
                                        End If

                                    End If

                                    ' The original connect exception is logged here, after the
                                    ' alarm handling.
                                    WriteErrorLogFile("Step 4 " & myLocalDataRow("EquipmentMasterId").ToString() & " " & ex.ToString, "objClsModbus.connected")

                                    ' The equipment is marked Offline and ServiceStatus is stamped
                                    ' with the failure time; LastLogDateTime is left untouched, so
                                    ' the age check keeps growing until a connect succeeds.
                                    EquipmentStatusXML("StatusOnline", "Offline", myLocalDataRow("EquipmentMasterId").ToString)
                                    UpdateSystemDiagnosis("StatusOnline", "Offline", myLocalDataRow("EquipmentMasterId").ToString)
                                    UpdateSystemDiagnosis("ServiceStatus", "COMMUNICATION FAILED ON " & System.DateTime.Now.ToString("yyyy-MM-dd HH:mm:ss"), myLocalDataRow("EquipmentMasterId").ToString)

                                    RunningHoursData = New DataSet

                                    ' The on-time array is sized to ActiveChannel entries. For
                                    ' example, ActiveChannel = 4 gives indices 0 to 3, all of
                                    ' which the loop below sets to 0.
                                    ReDim LongTimeOnValue(myLocalDataRow("ActiveChannel") - 1)

                                    ' The last real-time file for this equipment is read, and the
                                    ' two helpers receive it with the zeroed on-time array.
                                    RunningHoursData.ReadXml(strStartupPath + "\REALTIME\" + myDataSet.Tables(0).Rows(0)("EquipmentMasterId").ToString + "_RealTime" + ".xml")

                                    If Not RunningHoursData Is Nothing Then
                                        For i = 0 To myLocalDataRow("ActiveChannel") - 1
                                            LongTimeOnValue(i) = 0
                                        Next

                                        RealTimeTemp(RunningHoursData, myDataSet, LongTimeOnValue)

                                        RealTimeTempHumid(RunningHoursData, myDataSet, LongTimeOnValue, 0)

                                    End If


                                    RunningHoursData = New DataSet

                                    ' Running-hours reset: parameter indices 0 to 5 are paired
                                    ' with numbers 1 to 6 and given "OFF" and "0".
                                    RunningHoursData.ReadXml(strStartupPath + "\RUNNINGHOURS\" + myDataSet.Tables(0).Rows(0)("EquipmentMasterId").ToString + "_RUNNINGHOURS" + ".xml")

                                    If Not RunningHoursData Is Nothing Then
                                        WriteToXmlRunningHours(RunningHoursData, myDataSet, 0, 1, "OFF", "0")
                                        WriteToXmlRunningHours(RunningHoursData, myDataSet, 1, 2, "OFF", "0")
                                        WriteToXmlRunningHours(RunningHoursData, myDataSet, 2, 3, "OFF", "0")
                                        WriteToXmlRunningHours(RunningHoursData, myDataSet, 3, 4, "OFF", "0")
                                        WriteToXmlRunningHours(RunningHoursData, myDataSet, 4, 5, "OFF", "0")
                                        dsXmlResult = New DataSet
                                        ' Only the DataSet returned by the sixth call is written
                                        ' back to the RUNNINGHOURS file, replacing its previous
                                        ' contents.
                                        dsXmlResult = WriteToXmlRunningHours(RunningHoursData, myDataSet, 5, 6, "OFF", "0")
                                        dsXmlResult.WriteXml(strStartupPath + "\RUNNINGHOURS\" + myDataSet.Tables(0).Rows(0)("EquipmentMasterId").ToString + "_RUNNINGHOURS" + ".xml")
                                    End If

                                    RunningHoursData = New DataSet

                                    RunningHoursData.ReadXml(strStartupPath + "\IOSTATUS\" + myDataSet.Tables(0).Rows(0)("EquipmentMasterId").ToString + "_IOStatus" + ".xml")

                                    If Not RunningHoursData Is Nothing Then

                                        ' For the "DC" type group, five of the indices take
                                        ' different second arguments (19, 20, 4, 21, 22); the
                                        ' other groups use index plus one. The value in the
                                        ' trailing comments and the default "OFF" or "OPEN" is
                                        ' written either way.
                                        If myLocalDataRow("EquipmentTypeGroup") = "DC" Then
                                            WriteToXmlIOStatus(RunningHoursData, myDataSet, 0, 19, "OFF") 'ENGINERUNSTATUS_P1
                                            WriteToXmlIOStatus(RunningHoursData, myDataSet, 1, 20, "OFF") 'ENGINERUNSTATUS_P2
                                            WriteToXmlIOStatus(RunningHoursData, myDataSet, 3, 4, "OFF") 'STANDBYSTATUS_P1
                                            WriteToXmlIOStatus(RunningHoursData, myDataSet, 5, 21, "OPEN") 'INTAKE_VAVMODE
                                            WriteToXmlIOStatus(RunningHoursData, myDataSet, 8, 22, "OPEN") 'EXHAUST AF_VAVMODE
                                        Else
                                            WriteToXmlIOStatus(RunningHoursData, myDataSet, 0, 1, "OFF")
                                            WriteToXmlIOStatus(RunningHoursData, myDataSet, 1, 2, "OFF")
                                            WriteToXmlIOStatus(RunningHoursData, myDataSet, 3, 4, "OFF")
                                            WriteToXmlIOStatus(RunningHoursData, myDataSet, 5, 6, "OFF")
                                            WriteToXmlIOStatus(RunningHoursData, myDataSet, 8, 9, "OPEN")
                                        End If

                                        ' These rows get the same arguments for every type group;
                                        ' indices 6 and 7 default to "LOW" and the rest to "OFF".
                                        WriteToXmlIOStatus(RunningHoursData, myDataSet, 2, 3, "OFF")
                                        WriteToXmlIOStatus(RunningHoursData, myDataSet, 4, 5, "OFF")
                                        WriteToXmlIOStatus(RunningHoursData, myDataSet, 6, 7, "LOW")
                                        WriteToXmlIOStatus(RunningHoursData, myDataSet, 7, 8, "LOW")

                                        WriteToXmlIOStatus(RunningHoursData, myDataSet, 9, 10, "OFF")
                                        WriteToXmlIOStatus(RunningHoursData, myDataSet, 10, 11, "OFF")
                                        WriteToXmlIOStatus(RunningHoursData, myDataSet, 11, 12, "OFF")
                                        WriteToXmlIOStatus(RunningHoursData, myDataSet, 12, 13, "OFF")
                                        WriteToXmlIOStatus(RunningHoursData, myDataSet, 13, 14, "OFF")

                                        ' Index 14 is paired with 23 for "DC" and with 15
                                        ' otherwise.
                                        If myLocalDataRow("EquipmentTypeGroup") = "DC" Then
                                            WriteToXmlIOStatus(RunningHoursData, myDataSet, 14, 23, "OFF")
                                        Else
                                            WriteToXmlIOStatus(RunningHoursData, myDataSet, 14, 15, "OFF")
                                        End If

                                        WriteToXmlIOStatus(RunningHoursData, myDataSet, 15, 16, "OFF")
                                        WriteToXmlIOStatus(RunningHoursData, myDataSet, 16, 17, "OFF")
                                        dsXmlResult = New DataSet
                                        ' The result of the index-17 call is written to the
                                        ' IOSTATUS file. The type-specific blocks below may write
                                        ' the same file again with more rows set.
                                        dsXmlResult = WriteToXmlIOStatus(RunningHoursData, myDataSet, 17, 18, "OFF")
                                        dsXmlResult.WriteXml(strStartupPath + "\IOSTATUS\" + myDataSet.Tables(0).Rows(0)("EquipmentMasterId").ToString + "_IOStatus" + ".xml")


                                        ' Type groups TC, LO and VO also get indices 24 to 30
                                        ' reset to numeric zeros, "OFF" and "SP1", and the file is
                                        ' saved again.
                                        If myLocalDataRow("EquipmentTypeGroup") = "TC" Or myLocalDataRow("EquipmentTypeGroup") = "LO" Or myLocalDataRow("EquipmentTypeGroup") = "VO" Then

                                            WriteToXmlIOStatus(RunningHoursData, myDataSet, 24, 24, "0.0")
                                            WriteToXmlIOStatus(RunningHoursData, myDataSet, 25, 25, "0.0")
                                            WriteToXmlIOStatus(RunningHoursData, myDataSet, 26, 26, "0.0")
                                            WriteToXmlIOStatus(RunningHoursData, myDataSet, 27, 27, "0")
                                            WriteToXmlIOStatus(RunningHoursData, myDataSet, 28, 28, "0")
                                            WriteToXmlIOStatus(RunningHoursData, myDataSet, 29, 29, "OFF")
                                            dsXmlResult = New DataSet
                                            dsXmlResult = WriteToXmlIOStatus(RunningHoursData, myDataSet, 30, 30, "SP1")
                                            dsXmlResult.WriteXml(strStartupPath + "\IOSTATUS\" + myDataSet.Tables(0).Rows(0)("EquipmentMasterId").ToString + "_IOStatus" + ".xml")

                                        End If

                                        ' For PS and PSH, the first argument stays 0 while the
                                        ' second runs through 33, 34, 31 and 32, and the file is
                                        ' saved again from the final call's result.
                                        If myLocalDataRow("EquipmentTypeGroup") = "PS" Or myLocalDataRow("EquipmentTypeGroup") = "PSH" Then
                                            WriteToXmlIOStatus(RunningHoursData, myDataSet, 0, 33, "0")
                                            WriteToXmlIOStatus(RunningHoursData, myDataSet, 0, 34, "0.0")
                                            WriteToXmlIOStatus(RunningHoursData, myDataSet, 0, 31, "0")
                                            dsXmlResult = New DataSet
                                            dsXmlResult = WriteToXmlIOStatus(RunningHoursData, myDataSet, 0, 32, "0.0")
                                            dsXmlResult.WriteXml(strStartupPath + "\IOSTATUS\" + myDataSet.Tables(0).Rows(0)("EquipmentMasterId").ToString + "_IOStatus" + ".xml")

                                        End If

                                        ' For SHC, second arguments 35 to 39 are reset with a
                                        ' first argument of 0, and the last one is set to "OFF".
                                        If myLocalDataRow("EquipmentTypeGroup") = "SHC" Then
                                            WriteToXmlIOStatus(RunningHoursData, myDataSet, 0, 35, "0")
                                            WriteToXmlIOStatus(RunningHoursData, myDataSet, 0, 36, "0")
                                            WriteToXmlIOStatus(RunningHoursData, myDataSet, 0, 37, "0")
                                            WriteToXmlIOStatus(RunningHoursData, myDataSet, 0, 38, "0")
                                            dsXmlResult = New DataSet
                                            dsXmlResult = WriteToXmlIOStatus(RunningHoursData, myDataSet, 0, 39, "OFF")
                                            dsXmlResult.WriteXml(strStartupPath + "\IOSTATUS\" + myDataSet.Tables(0).Rows(0)("EquipmentMasterId").ToString + "_IOStatus" + ".xml")
                                        End If

                                    End If

                                    ' After the offline handling, the rest of this equipment's
                                    ' work (EquipmentWrite, log download, biometric polling) is
                                    ' skipped.
                                    Continue For
                                End Try

                            Else
                                ' This branch runs when the new master already reports a
                                ' connection; the equipment is marked Online, and only
                                ' LastLogDateTime is refreshed.
                                EquipmentStatusXML("StatusOnline", "Online", myLocalDataRow("EquipmentMasterId").ToString)
                                UpdateSystemDiagnosis("LastLogDateTime", System.DateTime.Now.ToString("yyyy-MM-dd HH:mm:ss"), myLocalDataRow("EquipmentMasterId").ToString)
                            End If

                            ' EquipmentWrite runs before any reading, while the connection from
                            ' the step above is in place.
                            EquipmentWrite(myLocalDataRow("EquipmentMasterId"))

                            ' A second connect attempt is made if the master is still not
                            ' connected; its exceptions are discarded, and the reads below go
                            ' ahead either way.
                            If Not objClsModbus.connected Then
                                Try
                                    objClsModbus.connect(myLocalDataRow("EquipmentMasterId"), myLocalDataRow("EquipmentId"), strPort)
                                Catch ex As Exception
                                End Try
                            End If

                            'Performo reading for  ON OFF Status related equipments
                            GetRealTimeValue()

                            ' The rest of this equipment's work is skipped when either
                            ' blnActivationValid or blnDataMMQFailure is False.
                            If blnActivationValid = False Or blnDataMMQFailure = False Then
                                WriteErrorLogFile("blnActivationValid = False " & TranslateDateTime(Date.Now) & "" & myLocalDataRow("EquipmentId"), "blnActivationValid = False Or blnDataMMQFailure = False")
                                Continue For
                            End If

                            WriteLogFileStatus("Download DataLog Start" & TranslateDateTime(Date.Now) & "" & myLocalDataRow("EquipmentId"), "Download DataLog Start")

                            ' The count is cleared first, so the Nothing test below reflects only
                            ' this read.
                            intPLCDataLogCount = Nothing
                            'Perform DataLog Read and Updation
                            intPLCDataLogCount = ReadDataLogCount()

                            If Not intPLCDataLogCount Is Nothing Then
                                WriteLogFile(intPLCDataLogCount(0), 1, "DATALOG_PLC_XML")
                                ' The controller is acknowledged only when it reports at least one
                                ' record and CreateDataLog returns True.
                                If intPLCDataLogCount(0) > 0 Then
                                    If CreateDataLog(intPLCDataLogCount) Then
                                        ' The acknowledge value is a 16-bit number turned to
                                        ' big-endian bytes for the register write. If the first
                                        ' count minus the second is exactly 240, the value is 1.
                                        ' Otherwise it is the first count capped at 4. For
                                        ' example, a count of 3 gives bytes 00 03, a count of 9
                                        ' gives 00 04, and counts of 250 and 10 give 00 01.
                                        If intPLCDataLogCount(0) - intPLCDataLogCount(1) = 240 Then
                                            dblValue = BitConverter.GetBytes(System.Net.IPAddress.HostToNetworkOrder(CShort(1)))
                                        Else
                                            dblValue = BitConverter.GetBytes(System.Net.IPAddress.HostToNetworkOrder(CShort(IIf(intPLCDataLogCount(0) <= 4, intPLCDataLogCount(0), 4))))
                                        End If
                                        ' The acknowledge value is written with 94 as the third
                                        ' argument; the alarm log below uses 98. The log line that
                                        ' follows labels this step as deleting data from the
                                        ' controller after fetching.
                                        objClsModbus.WriteMultipleRegister(1, 1, 94, dblValue, l_Error)
                                        WriteLogFileStatus("Deleting Data From plc after Fetching" & TranslateDateTime(Date.Now) & "" & myLocalDataRow("EquipmentId"), "Data Delete")

                                        If l_Error IsNot Nothing Then
                                            WriteLogFile(" DELETING DATA AFTER FETCHING : " & l_Error(0), 1, "DATALOG_PLC_XML")
                                        Else
                                            WriteLogFile(" ISSUE IN DELETING DATA AFTER FETCHING : ", 1, "DATALOG_PLC_XML")
                                        End If

                                    End If
                                End If
                            End If


                            ' The same flag gate is checked again after the data log step, so the
                            ' alarm log is not read if either flag is False at this point.
                            If blnActivationValid = False Or blnDataMMQFailure = False Then
                                WriteErrorLogFile("blnActivationValid = False" & TranslateDateTime(Date.Now) & "" & myLocalDataRow("EquipmentId"), "blnActivationValid = False Or blnDataMMQFailure= False")
                                Continue For
                            End If


                            ' The alarm log follows the same pattern as the data log: the count is
                            ' read, CreateAlarmLog must succeed, and then the same
                            ' 1-or-capped-at-4 value is written with 98.
                            intPLCAlarmLogCount = ReadAlarmLogCount()

                            If Not intPLCAlarmLogCount Is Nothing Then
                                If intPLCAlarmLogCount(0) > 0 Then
                                    If CreateAlarmLog(intPLCAlarmLogCount) Then
                                        If intPLCAlarmLogCount(0) - intPLCAlarmLogCount(1) = 240 Then
                                            dblValue = BitConverter.GetBytes(System.Net.IPAddress.HostToNetworkOrder(CShort(1)))
                                        Else
                                            dblValue = BitConverter.GetBytes(System.Net.IPAddress.HostToNetworkOrder(CShort(IIf(intPLCAlarmLogCount(0) <= 4, intPLCAlarmLogCount(0), 4))))
                                        End If
                                        objClsModbus.WriteMultipleRegister(1, 1, 98, dblValue, l_Error)

                                        If l_Error IsNot Nothing Then
                                            WriteLogFile(" DELETING DATA AFTER FETCHING : " & l_Error(0), 1, "ALARMLOG_PLC_XML")
                                        Else
                                            WriteLogFile(" ISSUE IN DELETING DATA AFTER FETCHING : ", 1, "ALARMLOG_PLC_XML")
                                        End If

                                    End If
                                End If
                            End If

                            Try

                                ' Comma-separated user names and user codes are split into
                                ' class-level arrays. A DBNull column leaves the arrays as the
                                ' previous equipment set them, and any error here is ignored.
                                If Not IsDBNull(myLocalDataRow("EquipmentAccessUserName")) Then
                                    strDoorAccessUser = myLocalDataRow("EquipmentAccessUserName").ToString.Split(",")
                                End If

                                If Not IsDBNull(myLocalDataRow("EquipmentAccessUserCode")) Then
                                    strDoorAccessUserCode = myLocalDataRow("EquipmentAccessUserCode").ToString.Split(",")
                                End If

                            Catch ex As Exception
                            End Try

                            ' Only equipment with DoorAccessType "B" gets biometric polling. The
                            ' log is read before the delete call, and the diagnosis entry is
                            ' stamped after both.
                            If myLocalDataRow("DoorAccessType") = "B" Then
                                BiometricDataLog()
                                BiometricDataDelete()
                                UpdateSystemDiagnosis("Biometric", " BIOMETRIC LOG POLLING IS SUCCESSFULL AT " & System.DateTime.Now.ToString("yyyy-MM-dd HH:mm:ss"), myLocalDataRow("EquipmentMasterId").ToString)
                            End If

                            WriteLogFile(" myEquipmentDataSet : End", 1, "EQUIPMENT_LOOP")

                        Catch ex As Exception
                            WriteErrorLogFile(ex.ToString, "PollEquipment For Lop")
                        End Try
                    Next
                End If

                ' Only the last DataSet and writer instances held by these variables are disposed,
                ' once per pass after all equipment has been handled.
                If Not myDataSet Is Nothing Then
                    myDataSet.Dispose()
                End If

                If Not dsDiagnosis Is Nothing Then
                    dsDiagnosis.Dispose()
                End If

                If Not dsCommFaliure Is Nothing Then
                    dsCommFaliure.Dispose()
                End If

                If Not dsXmlResult Is Nothing Then
                    dsXmlResult.Dispose()
                End If

                If Not writer Is Nothing Then
                    writer.Dispose()
                End If

                ' A fixed 15-second pause between passes over the equipment list.
                System.Threading.Thread.Sleep(New System.TimeSpan(0, 0, 15))

            Catch ex As Exception
                ' An exception outside the per-equipment handler is logged, and the loop starts
                ' the next pass immediately, without the pause.
                WriteErrorLogFile(ex.ToString, "PollEquipment")
            Finally
                ' ReleaseMemory runs at the end of every pass, whether it finished normally or
                ' through the outer Catch.
                ReleaseMemory()
            End Try
        Loop

    End Sub

End Class
