' Records one polled reading from a piece of equipment into an XML data log that is split by day
' and by quarter of the day. UpdateDataLog first copies any pending alarm-limit changes from
' ParameterValue.xml onto the caller's DataRow. It then rebuilds a timestamp from the first three
' values of the data array, picks one of four log files by time of day, and returns early if that
' file already holds the same timestamp. The rest of the array becomes a temperature set value
' with ten temperature readings and a humidity set value with ten humidity readings, which are
' appended as one DataLog element with twenty numbered sensor slots. It depends on fields shared
' with the rest of clsPollEquipment: strStartupPath, myDataSet, myLocalDataRow and the date-part
' strings it overwrites.
Imports System.IO
Imports System.Xml
Imports System.Data.SqlClient
Imports System.Net.Sockets
Imports System.Xml.Serialization
Imports System.Management
Imports System.Messaging

Partial Public Class clsPollEquipment


    ''' <summary>
    ''' data is read by position: 0 to 2 give the date and time, 3 the temperature set value, 4 to
    ''' 13 the temperature channels, 14 the humidity set value and 15 to 24 the humidity channels.
    ''' myDataRow receives limit changes and supplies the limits for every slot written. Errors are
    ''' written to the error log and never rethrown to the caller.
    ''' </summary>
    Private Sub UpdateDataLog(data As Int64(), ByVal myDataRow As DataRow)

        Dim strTemp As String
        Dim strHumidity As String
        ' Both sensor arrays have 11 elements, but only indexes 0 to 9 are filled by the reading
        ' loops and read by the XML writers.
        Dim strSensorValue(10) As String
        Dim strSensorHumidityValue(10) As Object
        Dim xmlwritersettings As New XmlWriterSettings
        Dim myDataSet1 As DataSet
        Dim myDataLogSet As DataSet

        Try

            myDataSet1 = New DataSet
            Try
                ' ParameterValue.xml holds pending limit changes. Each matching row is applied
                ' once and then removed from the file.
                If System.IO.File.Exists(strStartupPath + "\ParameterValue\ParameterValue.xml") Then
                    myDataSet1.ReadXml(strStartupPath + "\ParameterValue\ParameterValue.xml")
                    If myDataSet1 IsNot Nothing Then
                        If myDataSet1.Tables.Count > 0 Then
                            For i = 0 To myDataSet1.Tables(0).Rows.Count - 1
                                Try
                                    ' The row count is captured before the match so the code can
                                    ' tell afterwards whether this pass deleted a row.
                                    Dim rowCountBefore As Integer = myDataSet1.Tables(0).Rows.Count
                                    ' Only rows for this equipment are consumed. Rows for other
                                    ' equipment stay in the file for their own calls.
                                    If myDataSet1.Tables(0).Rows(i)("EquipmentMasterId") = myDataRow("EquipmentMasterId") Then
                                        ' Matching is by substring, in this order. A row for this
                                        ' equipment whose name contains none of the eight phrases
                                        ' is left in the table and survives the rewrite.
                                        If myDataSet1.Tables(0).Rows(i)("ParameterName").ToString().Contains("Temperature Low Alert") Then
                                            myDataRow("TempratureLowerLowerLimit") = myDataSet1.Tables(0).Rows(i)("Value")
                                            ' Calling AcceptChanges after Delete removes the row
                                            ' from Rows at once, so every later row moves down one
                                            ' index.
                                            myDataSet1.Tables(0).Rows(i).Delete()
                                            myDataSet1.AcceptChanges()
                                        ElseIf myDataSet1.Tables(0).Rows(i)("ParameterName").ToString().Contains("Temperature Lower Limit") Then
                                            myDataRow("TempratureLowerLimit") = myDataSet1.Tables(0).Rows(i)("Value")
                                            myDataSet1.Tables(0).Rows(i).Delete()
                                            myDataSet1.AcceptChanges()
                                        ElseIf myDataSet1.Tables(0).Rows(i)("ParameterName").ToString().Contains("Temperature Upper Limit") Then
                                            myDataRow("TempratureUpperLimit") = myDataSet1.Tables(0).Rows(i)("Value")
                                            myDataSet1.Tables(0).Rows(i).Delete()
                                            myDataSet1.AcceptChanges()
                                        ElseIf myDataSet1.Tables(0).Rows(i)("ParameterName").ToString().Contains("Temperature High Alert") Then
                                            myDataRow("TempratureUpperUpperLimit") = myDataSet1.Tables(0).Rows(i)("Value")
                                            myDataSet1.Tables(0).Rows(i).Delete()
                                            myDataSet1.AcceptChanges()
                                        ElseIf myDataSet1.Tables(0).Rows(i)("ParameterName").ToString().Contains("Humidity Low Alert") Then
                                            myDataRow("HumidityLowerLowerLimit") = myDataSet1.Tables(0).Rows(i)("Value")
                                            myDataSet1.Tables(0).Rows(i).Delete()
                                            myDataSet1.AcceptChanges()
                                        ElseIf myDataSet1.Tables(0).Rows(i)("ParameterName").ToString().Contains("Humidity Lower Limit") Then
                                            myDataRow("HumidityLowerLimit") = myDataSet1.Tables(0).Rows(i)("Value")
                                            myDataSet1.Tables(0).Rows(i).Delete()
                                            myDataSet1.AcceptChanges()
                                        ElseIf myDataSet1.Tables(0).Rows(i)("ParameterName").ToString().Contains("Humidity Upper Limit") Then
                                            myDataRow("HumidityUpperLimit") = myDataSet1.Tables(0).Rows(i)("Value")
                                            myDataSet1.Tables(0).Rows(i).Delete()
                                            myDataSet1.AcceptChanges()
                                        ElseIf myDataSet1.Tables(0).Rows(i)("ParameterName").ToString().Contains("Humidity High Alert") Then
                                            myDataRow("HumidityUpperUpperLimit") = myDataSet1.Tables(0).Rows(i)("Value")
                                            myDataSet1.Tables(0).Rows(i).Delete()
                                            myDataSet1.AcceptChanges()

                                        End If
                                    End If
                                    ' Suppose row 2 of 5 is deleted. Old row 3 now sits at index
                                    ' 2, and stepping i back to 1 lets Next return to 2, so that
                                    ' row is examined rather than skipped.
                                    If myDataSet1.Tables(0).Rows.Count < rowCountBefore Then
                                        i -= 1
                                    End If

                                Catch ex As Exception

                                End Try

                            Next
                            ' The file is rewritten holding only the parameters not consumed for
                            ' this equipment. Any failure here is written to the error log, and
                            ' logging continues with the current limits.
                            myDataSet1.WriteXml(strStartupPath + "\ParameterValue\ParameterValue.xml")
                        End If
                    End If
                End If
            Catch ex As Exception
                ' When reading or rewriting the parameter file fails, myDataRow keeps the limits
                ' it already had. Those limits are then used for every slot in this reading.
                WriteErrorLogFile(ex.ToString, "UpdateDataLog-ParameterValue")
            End Try

            Dim datastr As String
            ' datastr is written again after a successful save, so the two log lines can be
            ' paired.
            datastr = String.Join(Of Long)(",", data)
            WriteLogFile(" DATA : " & datastr, 1, "DATALOG_PLC_XML")
            Dim indexOfTemperatureSensor As Integer
            Dim indexOfHumditySensor As Integer
            Dim indexSensorArray As Integer
            Dim frequency As String

            ' The status lines identify the equipment through the myLocalDataRow field, not
            ' through the myDataRow parameter.
            WriteLogFileStatus("UpdateDataLog Start" & TranslateDateTime(Date.Now) & myLocalDataRow.Item("EquipmentId"), "UpdateDataLog")
            indexOfTemperatureSensor = 0
            indexOfHumditySensor = 0
            indexSensorArray = 0
            ' frequency selects which of the four daily files is used. "1" is the fallback when
            ' the time cannot be read.
            frequency = "1"
            Try

                ' data(0) carries month and day, with the last two digits being the day. A string
                ' "1225" gives month "12" and day "25"; data(2) splits the same way into hours and
                ' minutes. These are fields, so a parse failure clears strLogDateTime so the
                ' values from the previous call are not used.
                strMonth = MakeString(data(0))
                strDate = strMonth.Substring(Len(strMonth) - 2, 2)
                strMonth = strMonth.Substring(0, Len(strMonth) - 2)
                stryear = MakeString(data(1))

                strMin = MakeString(data(2))

                strHours = strMin.Substring(0, Len(strMin) - 2)
                strMin = strMin.Substring(Len(strMin) - 2, 2)
                ' strLogDateTime is the text stored in each entry and compared against existing
                ' entries. strLogDateTime1 is year, month and day with no separators, and it is
                ' used only in the file name.
                strLogDateTime = stryear & "/" & strMonth & "/" & strDate & " " & strHours & ":" & strMin
                strLogDateTime1 = stryear & "" & strMonth & "" & strDate
            Catch ex As Exception
                WriteErrorLogFile(ex.ToString, "UpdateDataLog-Log DateTime")
                ' An empty timestamp fails the IsDate test below, so the raw values go to the
                ' fallback log instead of the data log.
                strLogDateTime = String.Empty
            End Try
            ' Only a timestamp that IsDate accepts produces a data-log entry.
            If IsDate(strLogDateTime) Then
                myDataLogSet = New DataSet
                If IsNumeric(strHours) And IsNumeric(strMin) Then
                    ' Joining the hour and minute strings gives a clock number. "19" and "30" give
                    ' 1930, which is over 1800, so frequency is "4". The tests are strict: 18:00
                    ' gives "3", 12:00 gives "2" and 06:00 gives "1".
                    Dim timediff As Integer = Convert.ToInt32(strHours + strMin)
                    If timediff > 1800 Then ' >18
                        frequency = "4"
                    ElseIf timediff > 1200 Then ' >12
                        frequency = "3"
                    ElseIf timediff > 600 Then ' >6
                        frequency = "2"
                    Else
                        frequency = "1"
                    End If
                Else
                    ' If the hours or minutes are not numeric, the reading goes to file 1.
                    frequency = "1"
                End If
                ' The file name joins the EquipmentMasterId from the first row of myDataSet, the
                ' compact date and frequency. The same path is rebuilt in six more places below,
                ' and all of them must stay identical.
                If System.IO.File.Exists(strStartupPath + "\DATALOG\" + myDataSet.Tables(0).Rows(0)("EquipmentMasterId").ToString + "_" + strLogDateTime1 + "_DataLog_" + frequency + ".xml") Then
                    myDataLogSet.ReadXml(strStartupPath + "\DATALOG\" + myDataSet.Tables(0).Rows(0)("EquipmentMasterId").ToString + "_" + strLogDateTime1 + "_DataLog_" + frequency + ".xml")

                    If myDataLogSet IsNot Nothing Then
                        For i = 0 To myDataLogSet.Tables(0).Rows.Count - 1
                            Try
                                ' This is the duplicate guard. A reading whose timestamp is
                                ' already logged is dropped, and Finally disposes the set again on
                                ' the way out.
                                If myDataLogSet.Tables(0).Rows(i)("LogDateTime") = strLogDateTime Then
                                    myDataLogSet.Dispose()
                                    Return
                                End If
                            Catch ex As Exception
                                WriteErrorLogFile(ex.ToString, "UpdateDataLog-CheckDateTime")
                                myDataLogSet.Dispose()
                            End Try
                        Next
                    End If
                End If
                ' The data set served only the duplicate check. Entries are appended below through
                ' XDocument, not through this set.
                If myDataLogSet IsNot Nothing Then
                    myDataLogSet.Dispose()
                End If

                WriteLogFileStatus("ReadingTemperature" & TranslateDateTime(Date.Now) & myLocalDataRow.Item("EquipmentId"), "UpdateDataLog")
                For i = 3 To 13
                    Try
                        ' data(3) is the temperature set value. It is written as SensorSetValue
                        ' and takes no sensor slot.
                        If i = 3 Then
                            strTemp = DisplayChannelValue(data(i), myDataSet.Tables(0).Rows(0)("ParameterResolution"))
                        Else
                            ' For the TC, LO and VO groups, data(10) and data(11) go through
                            ' MakeString1 with 3, and data(12) and data(13) with 2. These fill
                            ' strSensorValue(6) to (9) in place of the resolution-based
                            ' formatting.
                            If (myLocalDataRow.Item("EquipmentTypeGroup") = "TC" Or myLocalDataRow.Item("EquipmentTypeGroup") = "LO" Or myLocalDataRow.Item("EquipmentTypeGroup") = "VO") Then
                                If i = 10 Or i = 11 Then
                                    strSensorValue(indexSensorArray) = (MakeString1(data(i).ToString, 3))
                                ElseIf i = 12 Or i = 13 Then
                                    strSensorValue(indexSensorArray) = (MakeString1(data(i).ToString, 2))
                                Else
                                    strSensorValue(indexSensorArray) = DisplayChannelValue(data(i), myDataSet.Tables(0).Rows(0)("ParameterResolution"))
                                End If
                            Else
                                strSensorValue(indexSensorArray) = DisplayChannelValue(data(i), myDataSet.Tables(0).Rows(0)("ParameterResolution"))
                            End If
                            ' The index moves on only after a successful assignment. If one
                            ' channel throws, the next channel takes its slot and the last slot
                            ' stays Nothing.
                            indexSensorArray = indexSensorArray + 1
                        End If

                    Catch ex As Exception
                        WriteErrorLogFile(ex.ToString, " UpdateDataLog-READING TEMPERATURE ")
                    End Try
                Next

                WriteLogFileStatus("ReadingHumidity" & TranslateDateTime(Date.Now) & myLocalDataRow.Item("EquipmentId"), "UpdateDataLog")
                ' The index is reset so the humidity readings also start at slot 0 of their own
                ' array.
                indexSensorArray = 0
                For i = 14 To 24
                    Try
                        ' data(14) is the humidity set value. data(15) to data(24) fill
                        ' strSensorHumidityValue(0) to (9).
                        If i = 14 Then
                            strHumidity = DisplayChannelValue(data(i), myDataSet.Tables(0).Rows(0)("ParameterResolution"))
                        Else
                            strSensorHumidityValue(indexSensorArray) = DisplayChannelValue(data(i), myDataSet.Tables(0).Rows(0)("ParameterResolution"))
                            indexSensorArray = indexSensorArray + 1
                        End If

                    Catch ex As Exception
                        WriteErrorLogFile(ex.ToString, "UpdateDataLog-READING TEMPERATURE & HUMIDITY ")
                    End Try
                Next

                If Not System.IO.File.Exists(strStartupPath + "\DATALOG\" + myDataSet.Tables(0).Rows(0)("EquipmentMasterId").ToString + "_" + strLogDateTime1 + "_DataLog_" + frequency + ".xml") Then
                    xmlwritersettings.Indent = True
                    ' A missing file is created with only an empty DataLog root, so the
                    ' XDocument.Load that follows finds a root element to append to.
                    Dim xmlwriter As System.Xml.XmlWriter = System.Xml.XmlWriter.Create(strStartupPath + "\DATALOG\" + myDataSet.Tables(0).Rows(0)("EquipmentMasterId").ToString + "_" + strLogDateTime1 + "_DataLog_" + frequency + ".xml")
                    With xmlwriter
                        .WriteStartDocument(True)
                        .WriteStartElement("DataLog")
                        .WriteEndElement()
                        .WriteEndDocument()
                        xmlwriter.Close()
                    End With
                End If

                WriteLogFileStatus("Dumping Data Into Datalog XML" & TranslateDateTime(Date.Now) & myLocalDataRow.Item("EquipmentId"), "UpdateDataLog")
                ' The DC, HC, PSH and CO2 groups log temperature and humidity interleaved. Every
                ' other group logs twenty slots typed as temperature.
                If myLocalDataRow.Item("EquipmentTypeGroup") = "DC" Or myLocalDataRow.Item("EquipmentTypeGroup") = "HC" Or myLocalDataRow.Item("EquipmentTypeGroup") = "PSH" Or myLocalDataRow.Item("EquipmentTypeGroup") = "CO2" Then
                    Dim DoctorFridgeDoc As XDocument = XDocument.Load(strStartupPath + "\DATALOG\" + myDataSet.Tables(0).Rows(0)("EquipmentMasterId").ToString + "_" + strLogDateTime1 + "_DataLog_" + frequency + ".xml")

                    Dim xmlElement As XElement
                    xmlElement = New XElement("DataLog")
                    xmlElement.Add(New XElement("EquipmentMasterId", myLocalDataRow.Item("EquipmentMasterId")))
                    xmlElement.Add(New XElement("LogDateTime", strLogDateTime))
                    xmlElement.Add(New XElement("ReviewedApprovedStatus", 0))

                    ' Even x gives the odd-numbered temperature slots and odd x gives the
                    ' even-numbered humidity slots. So x=0 is slot 1 with strSensorValue(0), and
                    ' x=5 is slot 6 with strSensorHumidityValue(2). The counters are named the
                    ' other way round: indexOfTemperatureSensor walks the humidity array.
                    For x As Integer = 0 To 19
                        Try
                            If x Mod 2 <> 0 Then
                                ' In "SensorLowerLowerValue" & x + 1 the addition binds tighter
                                ' than &, so x=1 yields the element name SensorLowerLowerValue2.
                                xmlElement.Add(New XElement("SensorLowerLowerValue" & x + 1, myDataRow("HumidityLowerLowerLimit")))
                                xmlElement.Add(New XElement("SensorLowerValue" & x + 1, myDataRow("HumidityLowerLimit")))
                                xmlElement.Add(New XElement("SensorValue" & x + 1, strSensorHumidityValue(indexOfTemperatureSensor)))
                                xmlElement.Add(New XElement("SensorUpperValue" & x + 1, myDataRow("HumidityUpperLimit")))
                                xmlElement.Add(New XElement("SensorUpperUpperValue" & x + 1, myDataRow("HumidityUpperUpperLimit")))
                                xmlElement.Add(New XElement("SensorType" & x + 1, "H"))
                                xmlElement.Add(New XElement("SensorSetValue" & x + 1, strHumidity))
                                indexOfTemperatureSensor = indexOfTemperatureSensor + 1
                            Else
                                xmlElement.Add(New XElement("SensorLowerLowerValue" & x + 1, myDataRow("TempratureLowerLowerLimit")))
                                xmlElement.Add(New XElement("SensorLowerValue" & x + 1, myDataRow("TempratureLowerLimit")))
                                xmlElement.Add(New XElement("SensorValue" & x + 1, strSensorValue(indexOfHumditySensor)))
                                xmlElement.Add(New XElement("SensorUpperValue" & x + 1, myDataRow("TempratureUpperLimit")))
                                xmlElement.Add(New XElement("SensorUpperUpperValue" & x + 1, myDataRow("TempratureUpperUpperLimit")))
                                xmlElement.Add(New XElement("SensorType" & x + 1, "T"))
                                xmlElement.Add(New XElement("SensorSetValue" & x + 1, strTemp))
                                indexOfHumditySensor = indexOfHumditySensor + 1
                            End If
                        Catch ex As Exception
                            WriteErrorLogFile(ex.ToString, "UpdateDataLog-DUMPING TEMPERATURE & HUMIDITY TO XML FILE ")
                        End Try
                    Next

                    ' Each reading becomes one more DataLog child under the file's DataLog root.
                    ' The whole document is then saved back to the same path.
                    DoctorFridgeDoc.Root.Add(xmlElement)
                    DoctorFridgeDoc.Save(strStartupPath + "\DATALOG\" + myDataSet.Tables(0).Rows(0)("EquipmentMasterId").ToString + "_" + strLogDateTime1 + "_DataLog_" + frequency + ".xml")
                    WriteLogFile(" AFTER DUMPING IN XML : " & datastr, 1, "DATALOG_PLC_XML")
                Else
                    Try

                        ' The counter is reset to 0 and used here to walk the humidity array for
                        ' slots 11 to 20.
                        indexOfTemperatureSensor = 0
                        Dim DoctorFridgeDoc As XDocument = XDocument.Load(strStartupPath + "\DATALOG\" + myDataSet.Tables(0).Rows(0)("EquipmentMasterId").ToString + "_" + strLogDateTime1 + "_DataLog_" + frequency + ".xml")

                        Dim xmlElement As XElement
                        xmlElement = New XElement("DataLog")
                        xmlElement.Add(New XElement("EquipmentMasterId", myLocalDataRow.Item("EquipmentMasterId")))
                        xmlElement.Add(New XElement("LogDateTime", strLogDateTime))
                        xmlElement.Add(New XElement("ReviewedApprovedStatus", 0))
                        For x As Integer = 0 To 19
                            Try
                                xmlElement.Add(New XElement("SensorLowerLowerValue" & x + 1, myDataRow("TempratureLowerLowerLimit")))
                                xmlElement.Add(New XElement("SensorLowerValue" & x + 1, myDataRow("TempratureLowerLimit")))
                                ' Slots 1 to 10 take the temperature channels. Slots 11 to 20 take
                                ' the humidity channel values, but they are still typed "T" with
                                ' temperature limits and the temperature set value. For example,
                                ' x=12 writes slot 13 with strSensorHumidityValue(2).
                                If x <= 9 Then
                                    xmlElement.Add(New XElement("SensorValue" & x + 1, strSensorValue(x)))
                                Else
                                    xmlElement.Add(New XElement("SensorValue" & x + 1, strSensorHumidityValue(indexOfTemperatureSensor)))
                                    indexOfTemperatureSensor = indexOfTemperatureSensor + 1
                                End If
                                xmlElement.Add(New XElement("SensorUpperValue" & x + 1, myDataRow("TempratureUpperLimit")))
                                xmlElement.Add(New XElement("SensorUpperUpperValue" & x + 1, myDataRow("TempratureUpperUpperLimit")))
                                xmlElement.Add(New XElement("SensorType" & x + 1, "T"))
                                xmlElement.Add(New XElement("SensorSetValue" & x + 1, strTemp))
                            Catch ex As Exception
                                WriteErrorLogFile(ex.ToString, "UpdateDataLog-DUMPING ONLY TEMPERATURE TO XML FILE ")
                            End Try
                        Next
                        DoctorFridgeDoc.Root.Add(xmlElement)
                        DoctorFridgeDoc.Save(strStartupPath + "\DATALOG\" + myDataSet.Tables(0).Rows(0)("EquipmentMasterId").ToString + "_" + strLogDateTime1 + "_DataLog_" + frequency + ".xml")
                        WriteLogFile(" AFTER DUMPING IN XML : " & datastr, 1, "DATALOG_PLC_XML")
                    Catch ex As Exception
                        WriteErrorLogFile(ex.ToString, "UpdateDataLog-XML File")
                    End Try
                End If
            Else

                ' With no valid timestamp, the raw values 3 to 24 are written to a log keyed by
                ' EquipmentMasterId, and nothing is added to the data log.
                WriteLogFile("DATALOG STRING: " & strLogDateTime & " " & data(3) & " " & data(4) & " " & data(5) & " " & data(6) & " " & data(7) & " " & data(8) & " " & data(9) & " " & data(10) & " " & data(11) & " " & data(12) & " " & data(13) & " " & data(14) & " " & data(15) & " " & data(16) & " " & data(17) & " " & data(18) & " " & data(19) & " " & data(20) & " " & data(21) & " " & data(22) & " " & data(23) & " " & data(24), 0, myLocalDataRow.Item("EquipmentMasterId"))
            End If

        Catch ex As Exception
            WriteErrorLogFile(ex.ToString, "UpdateDataLog-Main")
        Finally
            ' This runs after the early duplicate return as well as after errors. myDataLogSet is
            ' still Nothing if a failure happened before the set was created.
            If myDataLogSet IsNot Nothing Then
                myDataLogSet.Dispose()
            End If
        End Try
    End Sub


End Class
