' Records one PLC alarm reading for a piece of equipment in a per-equipment XML alarm log in the
' ALARMLOG folder under strStartupPath. UpdateAlarmLog parses the four-value reading into
' class-level date and code fields and refreshes the door-access user lists from the shared
' myLocalDataRow. It then loads the existing log, returns early on a duplicate, drops entries
' older than 15 days and rewrites the file. Finally it appends a new entry built from the
' AlarmLoopUpCode lookup table and, when it can, from the equipment's REALTIME XML file. Errors
' are caught and logged stage by stage: a failed read of live values writes zeros, while a failed
' lookup drops the new entry.
Imports System.Web.Services
Imports System.IO
Imports System.Xml
Imports System.Xml.Linq
Partial Public Class clsPollEquipment
    Private Delegate Sub NotifyMainWindow(ByVal ThreadIndex As Integer, ByVal Counter As Integer)
    'data:(long, long, long,long)
    'yymmddhhmm, CODE
    Private Sub UpdateAlarmLog(ByVal data() As Long, ByVal mydataset As DataSet)
        ' data(0) holds month and day, data(1) the year, data(2) hours and minutes, and data(3)
        ' the alarm code. mydataset.Tables(0) must have at least one row, because its first row's
        ' EquipmentMasterId names the log file.
        Dim writer As XmlWriter
        Dim xws As XmlWriterSettings = New XmlWriterSettings()
        Dim xdoc As XDocument
        Dim FilteredDataSet As DataSet = Nothing
        Dim AlarmRowData As DataSet
        Dim RowData As DataRow() = Nothing
        Dim strParaValue As String
        Dim strSetValue As String
        Dim sParaName As String
        Try
            WriteLogFileStatus("Update AlarmLog Start" & TranslateDateTime(DateTime.Now) & (myLocalDataRow("EquipmentId")), "UpdateAlarmLog")
            Dim AlarmPollingReadIndex As Integer = 0
            Dim AlarmPollingSetIndex As Integer = 0
            Dim readindexdesiscale As Integer = 0
            ' The joined reading is logged before and after the write, so a reading with no
            ' matching "AFTER DUMPING" line was skipped or failed.
            Dim sDataDump As String = String.Join(",", data)
            WriteLogFile(" ALARMLOG : " + sDataDump, 1, "ALARMLOG_PLC_XML")
            Try

                ' The last two characters are the day and the rest is the month, so a text shorter
                ' than three characters throws here and the method returns. strMonth, strDate,
                ' stryear, strHours, strMin and strAlarmCode are class fields, not locals.
                strMonth = MakeString(data(0))
                'logging datetime
                'MM dd hh mm
                '09 08 14 55
                strDate = strMonth.Substring(Len(strMonth) - 2, 2)
                strMonth = strMonth.Substring(0, Len(strMonth) - 2)
                stryear = MakeString(data(1))
                strMin = MakeString(data(2))
                ' Minutes and hours are split the same way: for example, the text 1455 gives hours
                ' 14 and minutes 55.
                strHours = strMin.Substring(0, Len(strMin) - 2)

                strMin = strMin.Substring(Len(strMin) - 2, 2)

                strAlarmCode = data(3).ToString
                strLogDateTime = stryear + "-" + strMonth + "-" + strDate + " " + strHours + ":" + strMin


            Catch ex As Exception
                ' These values are class fields, so when parsing fails they keep whatever the
                ' previous call set, and nothing is written.
                WriteErrorLogFile(ex.ToString, "UpdateAlarmLog-Log DateTime")
                Return
            End Try
            Try
                'Get Door Access User
                WriteErrorLogFile(mydataset.Tables(0).Rows(0)("EquipmentMasterId").ToString + " - " + myLocalDataRow("EquipmentAccessUserName"), "UserAccess Data")
                ' The comma lists are split so that a door-access alarm code can index a user name
                ' by position. A DBNull column leaves the array from an earlier call in place.
                If Not IsDBNull(myLocalDataRow("EquipmentAccessUserName")) Then strDoorAccessUser = myLocalDataRow("EquipmentAccessUserName").ToString.Split(",")
                If Not IsDBNull(myLocalDataRow("EquipmentAccessUserCode")) Then strDoorAccessUserCode = myLocalDataRow("EquipmentAccessUserCode").ToString.Split(",")

            Catch ex As Exception
                WriteErrorLogFile(ex.ToString, "UserAccess Data")
            End Try
            'to dump access time information in to the alarmlog when the day is change
            If IsDate(strLogDateTime) = True Then
                ' Readings whose parsed time is more than 15 days old are ignored entirely, so no
                ' file is touched for them.
                If CDate(strLogDateTime) >= Now.AddDays(-15) Then
                    FilteredDataSet = New DataSet
                    'dumping value alarmlog everytime datetime change to down
                    'then check datetime exists or not
                    If IO.File.Exists(strStartupPath + "\ALARMLOG\" + mydataset.Tables(0).Rows(0)("EquipmentMasterId").ToString + "_AlarmLog.xml") Then
                        Try
                            FilteredDataSet.ReadXml(strStartupPath + "\ALARMLOG\" + mydataset.Tables(0).Rows(0)("EquipmentMasterId").ToString + "_AlarmLog.xml")
                            If Not FilteredDataSet Is Nothing Then
                                ' Each stored row is compared with the new reading. The lookup
                                ' check runs per row, so an unknown code logs one error for every
                                ' stored row and skips the duplicate test.
                                For i = 0 To FilteredDataSet.Tables(0).Rows.Count - 1
                                    Try
                                        If AlarmLoopUpCode.Tables(0).Select("AlarmCode='" + strAlarmCode + "'").Length > 0 Then
                                            ' An entry with the same date-time and the same
                                            ' alarm code already exists. The method returns
                                            ' before pruning or writing anything.
                                            If FilteredDataSet.Tables(0).Rows(i)("AlarmLogDateTime") = strLogDateTime And _
                                               FilteredDataSet.Tables(0).Rows(i)("AlarmCode").ToString = strAlarmCode Then
                                                'here I am discarding the outofsync data, if data already exists.
                                                Return
                                            End If
                                        Else
                                            WriteErrorLogFile("ALARM CODE DOES NOT EXIST IN LIST", "UpdateAlarmLog-CheckDateTime")
                                        End If
                                    Catch ex As Exception
                                        WriteErrorLogFile(ex.ToString, "UpdateAlarmLog-CheckDateTime")
                                    End Try
                                Next
                                ' Rows kept are those whose stored date-time falls after
                                ' this cutoff.
                                RowData = FilteredDataSet.Tables(0).Select().Where(Function(r) IsDate(r("AlarmLogDateTime").ToString) AndAlso CDate(r("AlarmLogDateTime").ToString) > Now.AddDays(-15)).ToArray()
                                If RowData.Length > 0 Then
                                    AlarmRowData = New DataSet
                                    ' Clone copies only the table structure, so AlarmRowData
                                    ' starts empty and receives just the surviving rows through
                                    ' ImportRow.
                                    AlarmRowData = FilteredDataSet.Clone()
                                    For Each Row In RowData
                                        AlarmRowData.Tables(0).ImportRow(Row)
                                    Next
                                    AlarmRowData.WriteXml(strStartupPath + "\ALARMLOG\" + mydataset.Tables(0).Rows(0)("EquipmentMasterId").ToString + "_AlarmLog.xml")

                                End If
                            End If

                        Catch ex As Exception
                        End Try
                    End If
                    ' This creates the log the first time an equipment reports, as an empty
                    ' AlarmLog root, so that XDocument.Load below has a root to append to.
                    If Not IO.File.Exists(strStartupPath + "\ALARMLOG\" + mydataset.Tables(0).Rows(0)("EquipmentMasterId").ToString + "_AlarmLog.xml") Then
                        xws.Indent = True
                        writer = XmlWriter.Create(strStartupPath + "\ALARMLOG\" + mydataset.Tables(0).Rows(0)("EquipmentMasterId").ToString + "_AlarmLog.xml")
                        With writer
                            .WriteStartDocument(True)
                            .WriteStartElement("AlarmLog")
                            .WriteEndElement()
                            .WriteEndDocument()
                        End With
                        writer.Close()

                    End If
                    WriteLogFileStatus("Dumping Data Into Alarm Log XML " & TranslateDateTime(DateTime.Now) & " " & (myLocalDataRow("EquipmentId")), "UpdateAlarmLog")


                    Try
                        ' Each entry is itself an AlarmLog element under the AlarmLog root. Its
                        ' children always start with EquipmentMasterId, EquipmentName and
                        ' AlarmLogDateTime, and end with TSV, TPV, HSV and HPV.
                        xdoc = XDocument.Load(strStartupPath + "\ALARMLOG\" + mydataset.Tables(0).Rows(0)("EquipmentMasterId").ToString + "_AlarmLog" + ".xml")
                        Dim AlarmEle As New XElement("AlarmLog")
                        AlarmEle.Add(New XElement("EquipmentMasterId", myLocalDataRow("EquipmentMasterId")))
                        AlarmEle.Add(New XElement("EquipmentName", myLocalDataRow("EquipmentName")))
                        AlarmEle.Add(New XElement("AlarmLogDateTime", strLogDateTime))
                        'door  access = 84 + user number & open close door up to 24 user
                        If (CInt(strAlarmCode) >= 59 And CInt(strAlarmCode) <= 64) Or (CInt(strAlarmCode) >= 84 And CInt(strAlarmCode) <= 89) Or (CInt(strAlarmCode) >= 201 And CInt(strAlarmCode) <= 225) Then
                            If CInt(strAlarmCode) >= 59 And CInt(strAlarmCode) <= 64 Then
                                If strDoorAccessUser.Length > CInt(strAlarmCode) - 59 Then
                                    AlarmEle.Add(New XElement("AlarmEvent", "DOOR ACCESS BY " + strDoorAccessUser(CInt(strAlarmCode) - 59)))
                                End If
                            ElseIf CInt(strAlarmCode) >= 201 And CInt(strAlarmCode) <= 225 Then
                                If strDoorAccessUser.Length > CInt(strAlarmCode) - 201 Then
                                    AlarmEle.Add(New XElement("AlarmEvent", "DOOR ACCESS BY " + strDoorAccessUser(CInt(strAlarmCode) - 201)))
                                End If
                            Else
                                If strDoorAccessUser.Length > CInt(strAlarmCode) - 84 Then
                                    AlarmEle.Add(New XElement("AlarmEvent", "DOOR ACCESS BY " + strDoorAccessUser(CInt(strAlarmCode) - 84)))
                                End If
                            End If
                        Else
                            ' Other codes take their event text from AlarmDescription. If the code
                            ' has no lookup row, CopyToDataTable throws on the empty selection,
                            ' and the catch at the end of this block drops the whole entry.
                            AlarmEle.Add(New XElement("AlarmEvent", AlarmLoopUpCode.Tables(0).Select("AlarmCode='" + strAlarmCode + "'").CopyToDataTable.Rows(0).Item("AlarmDescription").ToString))
                            sParaName = AlarmLoopUpCode.Tables(0).Select("AlarmCode='" + strAlarmCode + "'").CopyToDataTable.Rows(0).Item("AlarmDescription").ToString
                        End If
                        AlarmEle.Add(New XElement("AlarmCode", strAlarmCode.ToString))
                        ' ParameterNo and AlarmType are looked up for door-access codes too, so
                        ' every code written must exist in AlarmLoopUpCode.
                        AlarmEle.Add(New XElement("ParameterNo", AlarmLoopUpCode.Tables(0).Select("AlarmCode='" + strAlarmCode + "'").CopyToDataTable.Rows(0).Item("ParameterNo").ToString))
                        strSetValue = AlarmLoopUpCode.Tables(0).Select("AlarmCode='" + strAlarmCode + "'").CopyToDataTable.Rows(0).Item("ParameterNo").ToString
                        AlarmEle.Add(New XElement("AlarmType", AlarmLoopUpCode.Tables(0).Select("AlarmCode='" + strAlarmCode + "'").CopyToDataTable.Rows(0).Item("AlarmType").ToString))
                        Try
                            ' Live values come from the REALTIME file. If that read throws, the
                            ' outer catch writes all four values as zero.
                            If IO.File.Exists(strStartupPath + "\ALARMLOG\" + myLocalDataRow("EquipmentMasterId").ToString + "_AlarmLog.xml") Then
                                AlarmRowData = New DataSet
                                AlarmRowData.ReadXml(strStartupPath + "\REALTIME\" + myLocalDataRow("EquipmentMasterId").ToString + "_RealTime" + ".xml")
                                AlarmEle.Add(New XElement("TSV", myLocalDataRow("TempratureSetValue")))
                                Try
                                    Try
                                        If strSetValue = "" Then
                                            ' When ParameterNo is empty, CInt of an empty string
                                            ' throws, and the catch falls back to the ParameterId1
                                            ' column of myLocalDataRow.
                                            strSetValue = CInt(strSetValue)
                                        End If
                                        'compressor value read after setvalue and vice
                                        'versa value is calucated same so there in no index chaging in
                                        'equipmentsetting dataset
                                        'finding scaling value and indexvalue
                                        If myLocalDataRow("EquipmentType").ToString.Contains("H") Then
                                            ' Types containing "H" store two rows per parameter:
                                            ' temperature at ParameterNo*2-1 and humidity at
                                            ' ParameterNo*2. For example, ParameterNo 3 gives
                                            ' temperature row 5 and humidity row 6. For other
                                            ' types, rowNum equals ParameterNo.
                                            strSetValue = (CInt(strSetValue) * 2 - 1).ToString
                                        End If
                                        Dim LDs As DataTable = mydataset.Tables(0).Select("rowNum = " + strSetValue).CopyToDataTable
                                        ' The rowNum row gives the parameter id, and that id picks
                                        ' ParameterLastValue from the realtime data.
                                        strParaValue = AlarmRowData.Tables(0).Select("EquipmentMasterParameterId =" + LDs.Rows(0).Item("EquipmentMasterParameterId").ToString).CopyToDataTable.Rows(0).Item("ParameterLastValue").ToString
                                    Catch ex As Exception
                                        strParaValue = AlarmRowData.Tables(0).Select("EquipmentMasterParameterId =" + myLocalDataRow("ParameterId1").ToString).CopyToDataTable.Rows(0).Item("ParameterLastValue").ToString
                                    End Try
                                    'decrypting PLC Parameter value
                                    strParaValue = clsCryptography.Decrypt(strParaValue)
                                    ' The stored value is decrypted before writing, so TPV holds
                                    ' plain text. Any failure in reading or decrypting writes TPV
                                    ' as 0 instead.
                                    AlarmEle.Add(New XElement("TPV", strParaValue))
                                Catch ex As Exception
                                    AlarmEle.Add(New XElement("TPV", "0"))
                                End Try
                                ' Humidity values are read only when ParameterType2 contains "H".
                                ' Otherwise HSV and HPV are written as 0.
                                If myLocalDataRow("ParameterType2").ToString.Contains("H") Then
                                    AlarmEle.Add(New XElement("HSV", myLocalDataRow("HumiditySetValue")))
                                    Try
                                        Try


                                            If strSetValue = "" Then
                                                strSetValue = CInt(strSetValue)
                                            End If
                                            ' ParameterNo is read again because the temperature
                                            ' step may have replaced strSetValue with its
                                            ' doubled-minus-one row number.
                                            strSetValue = AlarmLoopUpCode.Tables(0).Select("AlarmCode='" + strAlarmCode + "'").CopyToDataTable.Rows(0).Item("ParameterNo").ToString
                                            strSetValue = (CInt(strSetValue) * 2).ToString
                                            Dim LDs As DataTable = mydataset.Tables(0).Select("rowNum = " + strSetValue).CopyToDataTable
                                            strParaValue = AlarmRowData.Tables(0).Select("EquipmentMasterParameterId =" + LDs.Rows(0).Item("EquipmentMasterParameterId").ToString).CopyToDataTable.Rows(0).Item("ParameterLastValue").ToString

                                        Catch ex As Exception
                                            ' If the computed row is missing, the fallback uses
                                            ' the ParameterId2 column of myLocalDataRow.
                                            strParaValue = AlarmRowData.Tables(0).Select("EquipmentMasterParameterId =" + myLocalDataRow("ParameterId2").ToString).CopyToDataTable.Rows(0).Item("ParameterLastValue").ToString
                                        End Try

                                        'decrypting PLC Parameter value
                                        strParaValue = clsCryptography.Decrypt(strParaValue)
                                        AlarmEle.Add(New XElement("HPV", strParaValue))
                                    Catch ex As Exception
                                        AlarmEle.Add(New XElement("HPV", "0"))
                                    End Try
                                Else
                                    AlarmEle.Add(New XElement("HSV", "0"))
                                    AlarmEle.Add(New XElement("HPV", "0"))
                                End If
                            Else
                                AlarmEle.Add(New XElement("TSV", "0"))
                                AlarmEle.Add(New XElement("TPV", "0"))
                                AlarmEle.Add(New XElement("HSV", "0"))
                                AlarmEle.Add(New XElement("HPV", "0"))
                            End If
                        Catch ex As Exception
                            AlarmEle.Add(New XElement("TSV", "0"))
                            AlarmEle.Add(New XElement("TPV", "0"))
                            AlarmEle.Add(New XElement("HSV", "0"))
                            AlarmEle.Add(New XElement("HPV", "0"))
                        End Try
                        ' The entry is appended only after every element is built, so a lookup
                        ' failure above leaves the file as the pruning step wrote it.
                        xdoc.Root.Add(AlarmEle)
                        xdoc.Save(strStartupPath + "\ALARMLOG\" + mydataset.Tables(0).Rows(0)("EquipmentMasterId").ToString + "_AlarmLog" + ".xml")
                        WriteLogFile(" AFTER DUMPING IN XML : " + sDataDump, 1, "ALARMLOG_PLC_XML")
                    Catch ex As Exception
                        WriteErrorLogFile(ex.ToString, "UpdateAlarmLog-Dumping Data into Alarm Log")
                    End Try
                End If

            End If
        Catch ex As Exception
            WriteErrorLogFile(ex.ToString, "UpdateAlarmLog")
        Finally
            ' This runs on every exit path, including the early returns for a parse failure or a
            ' duplicate entry.
            If Not FilteredDataSet Is Nothing Then
                FilteredDataSet.Dispose()
            End If
        End Try

    End Sub


End Class
