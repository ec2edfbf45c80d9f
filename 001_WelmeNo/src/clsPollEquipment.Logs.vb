' Polls field equipment for logged records and turns them into alarm and data-log entries.
' Biometric door-access logs are fetched over a raw TCP socket, matched against the configured
' door users, and each match is serialized to XML and handed to InsertAlarmLog. Modbus holding
' registers supply counters first (ReadDataLogCount, ReadAlarmLogCount), and their returned arrays
' then choose which register block CreateDataLog and CreateAlarmLog read. Results and failures go
' to UpdateSystemDiagnosis or the log files. RealTimeTemp refreshes a per-equipment real-time XML
' file from a row of channel readings.
Imports System.Data.SqlClient
Imports System.IO
Imports System.IO.Ports
Imports System.Threading
Imports System.Math
Imports System.Xml
Imports System.Data
Imports System.Text
Imports System.Messaging
Imports System.Net
Imports System.Net.Sockets


Partial Public Class clsPollEquipment


    ''' <summary>
    ''' Builds a one-row AlarmLog table, connects to the biometric device at BiometricIPAddress on
    ''' szPort, sends one command, and parses the reply into door-access alarms. When the connect
    ''' wait times out, the socket is closed and no diagnosis is written.
    ''' </summary>
    Public Sub BiometricDataLog()
        Dim strTotalRows As New StringBuilder
        BioAlarmDataSet = New DataSet("AlarmLog")
        Dim client1 As New System.Net.Sockets.Socket(AddressFamily.InterNetwork, SocketType.Stream, ProtocolType.Tcp)
        Try
            BioAlarmDataSet.Tables.Add("AlarmLog")
            BioAlarmDataSet.Tables(0).Columns.Add("EquipmentMasterId")
            BioAlarmDataSet.Tables(0).Columns.Add("EquipmentName")
            BioAlarmDataSet.Tables(0).Columns.Add("AlarmLogDateTime")
            BioAlarmDataSet.Tables(0).Columns.Add("AlarmEvent")
            BioAlarmDataSet.Tables(0).Columns.Add("AlarmType")
            BioAlarmDataSet.Tables(0).Columns.Add("AlarmCode")
            BioAlarmDataSet.Tables(0).Columns.Add("TSV")
            BioAlarmDataSet.Tables(0).Columns.Add("TPV")
            BioAlarmDataSet.Tables(0).Columns.Add("HSV")
            BioAlarmDataSet.Tables(0).Columns.Add("HPV")
            ' Only this single row exists, and every matched access record overwrites it, so each
            ' InsertAlarmLog call carries exactly one event.
            NewRow = BioAlarmDataSet.Tables(0).NewRow
            BioAlarmDataSet.Tables(0).Rows.Add(NewRow)

            Dim port As Integer = System.Convert.ToInt16(szPort, 10)
            Dim addr As IPAddress = IPAddress.Parse(myLocalDataRow("BiometricIPAddress"))
            Dim endpoint As New IPEndPoint(addr, port)
            Dim result1 As IAsyncResult = client1.BeginConnect(endpoint.Address, endpoint.Port, Nothing, Nothing)
            ' Waits up to 5000 ms for the asynchronous connect; success is False on timeout, which
            ' takes the Else branch.
            Dim success As Boolean = result1.AsyncWaitHandle.WaitOne(5000, True)
            If success = True Then
                Try
                    ' The command text has the output of GetCRCCheksum for that same text
                    ' appended, followed by a comma and a newline.
                    Dim input = "$1lj,0,010," & GetCRCCheksum("$1lj,0,010,") & "," & Environment.NewLine
                    Dim msg As [Byte]() = System.Text.Encoding.ASCII.GetBytes(input.ToString)
                    client1.Send(msg)
                    ' The one-second pause gives the device time to answer, because only a single
                    ' Receive of at most 1024 bytes is made and anything beyond that is not read.
                    Threading.Thread.Sleep(1000)
                    Dim bytes As Byte() = New Byte(1023) {}
                    Dim bytesRec As Integer = client1.Receive(bytes)
                    ' When bytesRec is 0 this declares an empty array, the decoded string is
                    ' empty, and parsing and the success diagnosis are both skipped.
                    Dim results(bytesRec - 1) As Char
                    Dim decoder As Decoder = System.Text.UTF8Encoding.UTF8.GetDecoder()
                    Dim charLen As Integer = decoder.GetChars(bytes, 0, bytesRec, results, 0)
                    Dim strFinalResult As String = New String(results)
                    If strFinalResult <> String.Empty Then
                        ' Records are separated by '#'. The loop skips the first and last pieces
                        ' and reads only the records between them.
                        Dim ary As String() = strFinalResult.Split("#"c)
                        Dim AccessLogString As String = String.Empty
                        For intLoop As Integer = 1 To ary.Length - 2
                            Dim ArySplit As String() = ary(intLoop).Split(","c)
                            ' Field 5 holds the date as DDMMYY and field 4 the time as HHMMSS. For
                            ' example, "150324" and "093015" give "2024/03/15 09:30:15". Records
                            ' that do not form a valid date are ignored.
                            AccessLogString = "20" & Mid(ArySplit(5), 5, 2) & "/" & Mid(ArySplit(5), 3, 2) & "/" & Mid(ArySplit(5), 1, 2) & " " & Mid(ArySplit(4), 1, 2) & ":" & Mid(ArySplit(4), 3, 2) & ":" & Mid(ArySplit(4), 5, 2)
                            If IsDate(AccessLogString) Then
                                ' Each configured door user is checked, and users with an empty
                                ' code are skipped. Field 3 of the record is compared with the
                                ' user's code after both go through MakeString with width 10.
                                For intUsers As Integer = 0 To strDoorAccessUser.Length - 1
                                    If strDoorAccessUserCode(intUsers) <> "" Then
                                        If MakeString(ArySplit(3), 10) = MakeString(strDoorAccessUserCode(intUsers), 10) Then
                                            BioAlarmDataSet.Tables(0).Rows(0)("EquipmentMasterId") = myLocalDataRow("EquipmentMasterId")
                                            BioAlarmDataSet.Tables(0).Rows(0)("EquipmentName") = myLocalDataRow("EquipmentName")
                                            BioAlarmDataSet.Tables(0).Rows(0)("AlarmLogDateTime") = AccessLogString
                                            BioAlarmDataSet.Tables(0).Rows(0)("AlarmEvent") = "DOOR ACCESS BY " & strDoorAccessUser(intUsers)
                                            BioAlarmDataSet.Tables(0).Rows(0)("AlarmType") = "E"
                                            ' The alarm code comes from the user's position in the
                                            ' list, so the user at index 0 gets 201 and the user
                                            ' at index 3 gets 204.
                                            BioAlarmDataSet.Tables(0).Rows(0)("AlarmCode") = intUsers + 201
                                            BioAlarmDataSet.Tables(0).Rows(0)("TSV") = "0"
                                            BioAlarmDataSet.Tables(0).Rows(0)("TPV") = "0"
                                            BioAlarmDataSet.Tables(0).Rows(0)("HSV") = "0"
                                            BioAlarmDataSet.Tables(0).Rows(0)("HPV") = "0"
                                            BioAlarmDataSet.AcceptChanges()
                                            ' The builder is cleared before each serialization so
                                            ' that the XML passed on holds only the current event.
                                            strTotalRows.Clear()
                                            Using sw As StringWriter = New StringWriter(strTotalRows)
                                                BioAlarmDataSet.WriteXml(sw)
                                            End Using
                                            InsertAlarmLog(myLocalDataRow("EquipmentMasterId"), strTotalRows.ToString())
                                        End If
                                    End If
                                Next
                            End If
                        Next
                        ' This success message is written whenever the reply was non-empty, even
                        ' if no record matched a user.
                        UpdateSystemDiagnosis("Biometric", "BIOMETRIC LOG POLLING IS SUCCESSFULL AT " & Date.Now.ToString("yyyy-MM-dd HH:mm:ss"), myLocalDataRow("EquipmentMasterId").ToString)
                    End If
                    client1.Close()
                Catch ex As SocketException
                    client1.Close()
                    UpdateSystemDiagnosis("Biometric", " BIOMETRIC LOG POLLING IS FAILED AT " & Date.Now.ToString("yyyy-MM-dd HH:mm:ss"), myLocalDataRow("EquipmentMasterId").ToString)
                End Try
            Else
                client1.Close()
            End If
        Catch ex As Exception
            client1.Close()
            UpdateSystemDiagnosis("Biometric", " BIOMETRIC LOG POLLING IS FAILED AT " & Date.Now.ToString("yyyy-MM-dd HH:mm:ss"), myLocalDataRow("EquipmentMasterId").ToString)
        Finally
            ' Runs on every path, so the dataset and socket are released even after a handled
            ' exception.
            If Not BioAlarmDataSet Is Nothing Then
                BioAlarmDataSet.Dispose()
            End If
            If client1 IsNot Nothing Then
                client1.Dispose()
                client1.Close()
            End If
        End Try
    End Sub

    ''' <summary>
    ''' Sends a single command to the same biometric endpoint using the same 5000 ms connect wait
    ''' and one-second pause. Success is logged whenever any reply bytes arrive, because the reply
    ''' content is never inspected.
    ''' </summary>
    Public Sub BiometricDataDelete()
        Dim client1 As New System.Net.Sockets.Socket(AddressFamily.InterNetwork, SocketType.Stream, ProtocolType.Tcp)
        Try
            Dim port As Integer = System.Convert.ToInt16(szPort, 10)
            Dim addr As IPAddress = IPAddress.Parse(myLocalDataRow("BiometricIPAddress"))
            Dim endpoint As New IPEndPoint(addr, port)
            Dim result1 As IAsyncResult = client1.BeginConnect(endpoint.Address, endpoint.Port, Nothing, Nothing)
            Dim success As Boolean = result1.AsyncWaitHandle.WaitOne(5000, True)
            If success = True Then
                Try
                    Dim input = "$1lB,1,010," & GetCRCCheksum("$1lB,1,010,") & "," & Environment.NewLine
                    Dim msg As [Byte]() = System.Text.Encoding.ASCII.GetBytes(input.ToString)
                    client1.Send(msg)
                    Threading.Thread.Sleep(1000)
                    Dim bytes As Byte() = New Byte(1023) {}
                    Dim bytesRec As Integer = client1.Receive(bytes)
                    ' Get The Result 
                    Dim results(bytesRec - 1) As Char
                    Dim decoder As Decoder = System.Text.UTF8Encoding.UTF8.GetDecoder()
                    Dim charLen As Integer = decoder.GetChars(bytes, 0, bytesRec, results, 0)
                    Dim strFinalResult As String = New String(results)
                    If strFinalResult <> String.Empty Then
                        UpdateSystemDiagnosis("Biometric", "BIOMETRIC LOG DELETION SUCCESSFULL AT " & Date.Now.ToString("yyyy-MM-dd HH:mm:ss"), myLocalDataRow("EquipmentMasterId").ToString)
                    End If
                    client1.Close()
                Catch ex As SocketException
                    client1.Close()
                    UpdateSystemDiagnosis("Biometric", "BIOMETRIC LOG DELETION FAILED AT " & Date.Now.ToString("yyyy-MM-dd HH:mm:ss"), myLocalDataRow("EquipmentMasterId").ToString)
                End Try
            Else
                client1.Close()
            End If
        Catch ex As Exception
            client1.Close()
            UpdateSystemDiagnosis("Biometric", "BIOMETRIC LOG DELETION FAILED AT " & Date.Now.ToString("yyyy-MM-dd HH:mm:ss"), myLocalDataRow("EquipmentMasterId").ToString)
        Finally
            client1.Dispose()
        End Try
    End Sub

    ''' <summary>
    ''' Reads four holding registers starting at address 93 and converts them with GetDataValue. The
    ''' counters are returned only when value 1 is 0, value 2 minus value 3 is at least 60, and
    ''' value 0 is positive. Otherwise the function returns Nothing, and it also returns Nothing
    ''' when the read yields no bytes or an exception is logged.
    ''' </summary>
    Private Function ReadDataLogCount() As Integer()
        Try
            WriteLogFileStatus("ReadDataLogCount Start" & TranslateDateTime(Date.Now) & myLocalDataRow("EquipmentId"), "ReadDataLogCount")
            ReadDataLogCount = Nothing
            Dim DataLogCount() As Byte = Nothing
            Dim lngDataLogCount() As Long
            objClsModbus.ReadHoldingRegister(myLocalDataRow("EquipmentMasterId"), 5, 93, 4, DataLogCount)
            If DataLogCount Is Nothing Then
                Exit Function
            Else
                lngDataLogCount = GetDataValue(DataLogCount)
                If (Val(lngDataLogCount(1)) = 0 And ((Val(lngDataLogCount(2)) - Val(lngDataLogCount(3))) >= 60) And (Val(lngDataLogCount(0)) > 0)) Then
                    ' The counters are stored in the shared intReadDataLogCount array, and that
                    ' same array is returned, so callers and this class see one copy.
                    intReadDataLogCount(0) = lngDataLogCount(0)  'last block (max 6)
                    intReadDataLogCount(1) = lngDataLogCount(1) 'last polled lognumber
                    intReadDataLogCount(2) = lngDataLogCount(2) 'loggedlog
                    intReadDataLogCount(3) = lngDataLogCount(3) 'logged deleted
                    ReadDataLogCount = intReadDataLogCount
                End If
            End If
        Catch ex As Exception
            WriteErrorLogFile(ex.ToString, "ReadDataLogCount")
        End Try
    End Function

    ''' <summary>
    ''' Reads two holding registers starting at address 97. The counters are returned only when
    ''' value 0 is larger than value 1; otherwise the function returns Nothing. For example, 12 and
    ''' 12 give Nothing, while 15 and 12 return the array.
    ''' </summary>
    Private Function ReadAlarmLogCount() As Integer()
        Try
            WriteLogFileStatus("ReadAlarmLogCount Start" & TranslateDateTime(Date.Now) & myLocalDataRow("EquipmentId"), "ReadAlarmLogCount")
            ReadAlarmLogCount = Nothing
            Dim AlarmLogCount() As Byte = Nothing
            Dim lngAlarmLogCount() As Long
            objClsModbus.ReadHoldingRegister(myLocalDataRow("EquipmentMasterId"), 8, 97, 2, AlarmLogCount)
            If AlarmLogCount Is Nothing Then
                Exit Function
            Else
                lngAlarmLogCount = GetDataValue(AlarmLogCount)
                If Val(Val(lngAlarmLogCount(0)) - Val(lngAlarmLogCount(1))) > 0 Then
                    ' As in ReadDataLogCount, the shared intReadAlarmLogCount array is filled and
                    ' returned by reference.
                    intReadAlarmLogCount(0) = lngAlarmLogCount(0)  'last block (max 240)
                    intReadAlarmLogCount(1) = lngAlarmLogCount(1) 'last polled lognumber loggedlog
                    ReadAlarmLogCount = intReadAlarmLogCount
                End If
            End If
        Catch ex As Exception
            WriteErrorLogFile(ex.ToString, "ReadAlarmLogCount")
        End Try
    End Function

    ''' <summary>
    ''' Takes the counters from ReadDataLogCount and reads data-log records of 25 registers each,
    ''' starting at register 500, then passes each record to UpdateDataLog. It returns True only
    ''' when every record is processed.
    ''' </summary>
    Private Function CreateDataLog(ByVal intReadDataLogCount() As Integer) As Boolean
        CreateDataLog = False
        Dim DataLog() As Byte = Nothing
        Dim lngDataLog() As Long
        Try
            WriteLogFileStatus("CreateDataLog Start" & TranslateDateTime(Date.Now) & myLocalDataRow("EquipmentId"), "CreateDataLog")
            ' The start register is 500 plus 25 times counter 1. At most four records are read at
            ' once. For example, counters 6 and 3 give a difference of 3, so 75 registers are read
            ' starting at 575.
            If Val(Val(intReadDataLogCount(0)) - Val(intReadDataLogCount(1))) >= 4 Then
                objClsModbus.ReadHoldingRegister(myLocalDataRow("EquipmentMasterId"), intDataLogCount, 500 + (25 * Val(intReadDataLogCount(1))), 4 * 25, DataLog)
            Else
                objClsModbus.ReadHoldingRegister(myLocalDataRow("EquipmentMasterId"), intDataLogCount, 500 + (25 * Val(intReadDataLogCount(1))), 25 * Val(Val(intReadDataLogCount(0)) - Val(intReadDataLogCount(1))), DataLog)
            End If

            If DataLog Is Nothing Then
                CreateDataLog = False
                Exit Function
            Else
                lngDataLog = GetDataValue(DataLog)
                ' Loops over the smaller of counter 0 and 4. Each pass copies 25 values at offset
                ' 25 times the pass index into lngSingleDataRow.
                For intLoop As Long = 0 To IIf(intReadDataLogCount(0) <= 4, intReadDataLogCount(0), 4) - 1
                    Try
                        intCopyLength = 0 + (intLoop * 25)
                        ' ReDim (25) gives 26 elements. Only the first 25 are filled by the copy,
                        ' so the last element stays 0.
                        ReDim lngSingleDataRow(25)
                        Array.Copy(lngDataLog, intCopyLength, lngSingleDataRow, 0, 25)
                        UpdateDataLog(lngSingleDataRow, myLocalDataRow)
                    Catch ex As Exception
                        CreateDataLog = False
                        Exit Function
                    End Try
                Next
                Try
                    ' Logs the four counters as "a / b / c / d LAST POLLED AT" followed by the
                    ' time. A failure here is swallowed, and the function still returns True.
                    UpdateSystemDiagnosis("LogStatus", intReadDataLogCount(0).ToString & " / " & intReadDataLogCount(1).ToString & " / " & intReadDataLogCount(2).ToString & " / " & intReadDataLogCount(3).ToString & " LAST POLLED AT " & Convert.ToDateTime(Now).ToString("yyyy-MM-dd HH:mm:ss"), myLocalDataRow("EquipmentMasterId").ToString)
                Catch ex As Exception
                End Try
                CreateDataLog = True
            End If
        Catch ex As Exception
            WriteErrorLogFile(ex.ToString, "CreateDataLog")
            Exit Function
        End Try
    End Function

    ''' <summary>
    ''' Takes the counters from ReadAlarmLogCount and reads alarm records of 4 registers each,
    ''' starting at register 410, then passes each record to UpdateAlarmLog. It returns True once
    ''' all the records read have been handled.
    ''' </summary>
    Private Function CreateAlarmLog(ByVal intReadAlarmLogCount() As Integer) As Boolean
        CreateAlarmLog = False
        Dim AlarmLog() As Byte = Nothing
        Dim lngAlarmLog() As Long
        Try
            WriteLogFileStatus("CreateAlarmLog Start" & TranslateDateTime(Date.Now) & myLocalDataRow("EquipmentId"), "CreateAlarmLog")
            ' The start register is 410 plus 4 times counter 1, and at most ten records are read
            ' at once. For example, counters 8 and 5 give a difference of 3, so 12 registers are
            ' read starting at 430.
            If Val(Val(intReadAlarmLogCount(0)) - Val(intReadAlarmLogCount(1))) >= 10 Then
                objClsModbus.ReadHoldingRegister(myLocalDataRow("EquipmentMasterId"), intAlarmLogCount, 410 + (4 * Val(intReadAlarmLogCount(1))), 4 * 10, AlarmLog)
            ElseIf Val(Val(intReadAlarmLogCount(0)) - Val(intReadAlarmLogCount(1))) = 240 Then
                objClsModbus.ReadHoldingRegister(myLocalDataRow("EquipmentMasterId"), intAlarmLogCount, 410 + (4 * Val(intReadAlarmLogCount(1))), 4 * 1, AlarmLog)
            Else
                objClsModbus.ReadHoldingRegister(myLocalDataRow("EquipmentMasterId"), intAlarmLogCount, 410 + (4 * Val(intReadAlarmLogCount(1))), 4 * Val(Val(intReadAlarmLogCount(0)) - Val(intReadAlarmLogCount(1))), AlarmLog)
            End If
            If AlarmLog Is Nothing Then
                CreateAlarmLog = False
                Exit Function
            Else
                lngAlarmLog = GetDataValue(AlarmLog)
                ' The record count is taken from the length of the converted values divided by 4,
                ' not from the counters, so it follows whatever the read returned.
                For intLoop As Double = 0 To (lngAlarmLog.Length / 4) - 1
                    Try
                        intCopyLength1 = 0 + (intLoop * 4)
                        ReDim lngSingleDataRow(4)
                        Array.Copy(lngAlarmLog, intCopyLength1, lngSingleDataRow, 0, 4)
                        ' Records are forwarded only when myDataSet has rows. With an empty table
                        ' the loop still runs and the function still reports success.
                        If myDataSet.Tables(0).Rows.Count > 0 Then
                            WriteLogFileStatus("Start 1 " & TranslateDateTime(Date.Now) & myLocalDataRow("EquipmentId"), "CreateAlarmLog")
                            UpdateAlarmLog(lngSingleDataRow, myDataSet)
                        End If
                    Catch ex As Exception
                        ' As in CreateDataLog, one failing record returns False and stops the
                        ' remaining records and the diagnosis.
                        CreateAlarmLog = False
                        Exit Function
                    End Try
                Next
                Try
                    UpdateSystemDiagnosis("AlarmLogsStatus", intReadAlarmLogCount(0).ToString & " / " & intReadAlarmLogCount(1).ToString & " LAST POLLED AT " & Date.Now.ToString("yyyy-MM-dd HH:mm:ss"), myLocalDataRow("EquipmentMasterId").ToString)
                Catch ex As Exception
                End Try
                CreateAlarmLog = True
            End If
        Catch ex As Exception
            WriteErrorLogFile(ex.ToString, "CreateAlarmLog")
            Exit Function
        End Try
    End Function

    Private Sub MBmaster_OnResponseData(ByVal ID As UShort, ByVal unit As Byte, ByVal [function] As Byte, ByVal values() As Byte)
    End Sub

    ''' <summary>
    ''' Copies the ids and the latest readings into the real-time XML dataset row by row, then
    ''' writes the dataset to the REALTIME folder under the startup path. The file is named after
    ''' the EquipmentMasterId of the first row with the suffix "_RealTime.xml".
    ''' </summary>
    Private Sub RealTimeTemp(xmlDataset As DataSet, mydataset As DataSet, data() As Long)
        Try
            WriteLogFileStatus("RealTimeTemp Start" & TranslateDateTime(Date.Now) & myLocalDataRow("EquipmentId"), "RealTimeTemp")
            Dim amc_index As Integer = 0
            Dim tempactivechannel As Integer = 0
            ' For the DC, HC, PSH and CO2 groups only half of ActiveChannel is processed, and the
            ' row index advances by 2. For example, ActiveChannel 4 visits rows 0 and 2 using
            ' data(0) and data(1). Other groups visit one row per channel.
            If myLocalDataRow("EquipmentTypeGroup") = "DC" Or myLocalDataRow("EquipmentTypeGroup") = "HC" Or myLocalDataRow("EquipmentTypeGroup") = "PSH" Or myLocalDataRow("EquipmentTypeGroup") = "CO2" Then
                tempactivechannel = myLocalDataRow("ActiveChannel") / 2
            Else
                tempactivechannel = myLocalDataRow("ActiveChannel")
            End If
            For i As Integer = 0 To tempactivechannel - 1
                Try
                    xmlDataset.Tables(0).Rows(amc_index)("EquipmentMasterId") = mydataset.Tables(0).Rows(amc_index)("EquipmentMasterId")
                    xmlDataset.Tables(0).Rows(amc_index)("EquipmentMasterParameterId") = mydataset.Tables(0).Rows(amc_index)("EquipmentMasterParameterId")
                    ' When the stored last value differs from the encrypted reading, the previous
                    ' last value moves to ParameterOldValue. The new last value is the encrypted
                    ' result of DisplayChannelValue applied with the row's ParameterResolution.
                    If xmlDataset.Tables(0).Rows(amc_index)("ParameterLastValue") <> clsCryptography.Encrypt(data(i)) Then
                        xmlDataset.Tables(0).Rows(amc_index)("ParameterOldValue") = xmlDataset.Tables(0).Rows(amc_index)("ParameterLastValue")
                        xmlDataset.Tables(0).Rows(amc_index)("ParameterLastValue") = clsCryptography.Encrypt(DisplayChannelValue(data(i), mydataset.Tables(0).Rows(amc_index)("ParameterResolution")))
                    Else
                        ' When the reading is unchanged, the old value is brought level with the
                        ' last value, so a steady reading leaves both equal.
                        If xmlDataset.Tables(0).Rows(amc_index)("ParameterOldValue") <> xmlDataset.Tables(0).Rows(amc_index)("ParameterLastValue") Then
                            xmlDataset.Tables(0).Rows(amc_index)("ParameterOldValue") = xmlDataset.Tables(0).Rows(amc_index)("ParameterLastValue")
                        End If
                    End If
                Catch ex As Exception
                    ' A failing row is logged and skipped. The index still advances after the Try
                    ' block, so the remaining channels are processed.
                    WriteErrorLogFile(ex.ToString, "RealTimeTemp-Loop")
                End Try
                If myLocalDataRow("EquipmentTypeGroup") = "DC" Or myLocalDataRow("EquipmentTypeGroup") = "HC" Or myLocalDataRow("EquipmentTypeGroup") = "PSH" Or myLocalDataRow("EquipmentTypeGroup") = "CO2" Then
                    amc_index = amc_index + 2
                Else
                    amc_index = amc_index + 1
                End If
            Next
            xmlDataset.WriteXml(strStartupPath + "\REALTIME\" + mydataset.Tables(0).Rows(0)("EquipmentMasterId").ToString + "_RealTime" + ".xml")
        Catch ex As Exception
            WriteErrorLogFile(ex.ToString, "RealTimeTemp")
        End Try
    End Sub


End Class
