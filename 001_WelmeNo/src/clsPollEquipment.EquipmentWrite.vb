' Applies the pending setting writes queued in EquipmentWrite.xml under the startup path to one
' piece of equipment, matched by its master id. Rows whose SettingParameterType is RTC or one of
' the BIO types go to dedicated routines. Every other row is written to its ModbusAddress through
' objClsModbus. Types outside the fixed list at the type check are scaled by 10 and confirmed by
' reading the register back. Types in that list are written as given and accepted once the write
' returns a reply. Each outcome is recorded through UpdateEquipmentXML, and successful Modbus
' writes also update local state and the stored parameter value.
Imports System.Net
Imports System.Net.Sockets

Partial Public Class clsPollEquipment

#Region "functions"

    ''' <summary>
    ''' Does nothing when the XML file is absent or when it has no PENDING row for
    ''' strEquipmentMasterId. Failures are logged rather than raised, so callers get no result back.
    ''' </summary>
    Private Sub EquipmentWrite(ByVal strEquipmentMasterId As String)

        Try
            WriteLogFileStatus("EquipmentWrite Start" & TranslateDateTime(Date.Now) & myLocalDataRow.Item("EquipmentId"), "EquipmentWrite")

            ' Retry counter shared by both Modbus branches. Each branch sets it back to 0 for its
            ' own row before the first attempt.
            Dim intCount As Integer = 0

            myWriteDataSet = New DataSet
            myWriteDataTable = New DataTable

            ' buffer receives the reply from the write call, and Destination_Buffer receives the
            ' read-back reply.
            Dim buffer As Byte()
            Dim Destination_Buffer As Byte()

            ' A missing file is treated as having no pending work. The Finally block still
            ' disposes the new DataSet when this Exit Sub runs.
            If System.IO.File.Exists(strStartupPath & "\EquipmentWrite\EquipmentWrite.xml") Then
                myWriteDataSet.ReadXml(strStartupPath & "\EquipmentWrite\EquipmentWrite.xml")
            Else
                Exit Sub
            End If

            If Not myWriteDataSet Is Nothing Then

                If myWriteDataSet.Tables(0).Select("EquipmentMasterId='" & strEquipmentMasterId & "' and status='PENDING'").Length = 0 Then
                    Exit Sub
                End If
            Else
                Exit Sub
            End If

            ' Works on a copy of the matching rows, so the loop below reads values from this
            ' snapshot and not from myWriteDataSet.
            myWriteDataTable = myWriteDataSet.Tables(0).Select("EquipmentMasterId='" & strEquipmentMasterId & "' and status='PENDING'").CopyToDataTable()
            Dim x As Integer

            ' Each row has its own Try, so a bad row is logged at "EquipmentWrite 1" and the loop
            ' moves on to the next row.
            For x = 0 To myWriteDataTable.Rows.Count - 1
                Try


                    ' The RTC branch calls RTC and records no status here itself.
                    If myWriteDataTable.Rows(x).Item("SettingParameterType") = "RTC" And myWriteDataTable.Rows(x).Item("Status") = "PENDING" And myWriteDataTable.Rows(x).Item("EquipmentMasterId") = strEquipmentMasterId Then
                        'MONTH-HOUR-SECOND

                        RTC(myWriteDataTable.Rows(x).Item("EquipmentMasterId"))

                    ElseIf myWriteDataTable.Rows(x).Item("SettingParameterType") = "BIORTC" And myWriteDataTable.Rows(x).Item("Status") = "PENDING" Then

                        ' The value is passed whole. The routine's Boolean result alone decides
                        ' between FAILED and DONE.
                        If Not BiometricUpdateRTC(myWriteDataTable.Rows(x).Item("SettingParameterValue")) Then
                            UpdateEquipmentXML(myWriteDataTable.Rows(x).Item("EquipmentMasterId"), myWriteDataTable.Rows(x).Item("SettingParameterType"), "FAILED", "BIORTC FAILED")
                        Else
                            UpdateEquipmentXML(myWriteDataTable.Rows(x).Item("EquipmentMasterId"), myWriteDataTable.Rows(x).Item("SettingParameterType"), "DONE", "")
                        End If

                    ElseIf myWriteDataTable.Rows(x).Item("SettingParameterType") = "BIOBNR" And myWriteDataTable.Rows(x).Item("Status") = "PENDING" Then

                        'myWriteDataTable.Rows(x).Item("SettingParameterValue").ToString.Split(",")(0) = Serial No
                        'myWriteDataTable.Rows(x).Item("SettingParameterValue").ToString.Split(",")(1) = Version

                        If Not BiometricUpdateBanner(myWriteDataTable.Rows(x).Item("SettingParameterValue").ToString.Split(",")(0), myWriteDataTable.Rows(x).Item("SettingParameterValue").ToString.Split(",")(1)) Then
                            ' The value is split on commas into the two parts named in the
                            ' comments above. A value with no comma makes index 1 throw, and the
                            ' inner Catch logs that row and skips it.
                            UpdateEquipmentXML(myWriteDataTable.Rows(x).Item("EquipmentMasterId"), myWriteDataTable.Rows(x).Item("SettingParameterType"), "FAILED", "BIOUPDATE BANNER FAILED")
                        Else
                            UpdateEquipmentXML(myWriteDataTable.Rows(x).Item("EquipmentMasterId"), myWriteDataTable.Rows(x).Item("SettingParameterType"), "DONE", "")
                        End If

                    ElseIf myWriteDataTable.Rows(x).Item("SettingParameterType") = "BIOUSR" And myWriteDataTable.Rows(x).Item("Status") = "PENDING" Then

                        'units (1 - 4)
                        'myWriteDataTable.Rows(x).Item("SettingParameterValue").ToString.Split(",")(0) = user entity
                        'myWriteDataTable.Rows(x).Item("SettingParameterValue").ToString.Split(",")(1) = user id
                        'myWriteDataTable.Rows(x).Item("SettingParameterValue").ToString.Split(",")(2) = unit
                        Dim strS() As String = myWriteDataTable.Rows(x).Item("SettingParameterValue").ToString.Split(",")
                        ' The value needs at least three comma-separated parts. Fewer parts throw
                        ' an index error, which the inner Catch logs. The strS array is built but
                        ' not used; the value is split again for each argument.
                        If Not BiometricUpdateUser(myWriteDataTable.Rows(x).Item("SettingParameterValue").ToString.Split(",")(0), myWriteDataTable.Rows(x).Item("SettingParameterValue").ToString.Split(",")(1), myWriteDataTable.Rows(x).Item("SettingParameterValue").ToString.Split(",")(2)) Then
                            UpdateEquipmentXML(myWriteDataTable.Rows(x).Item("EquipmentMasterId"), myWriteDataTable.Rows(x).Item("SettingParameterType"), "FAILED", "BIOUSR FAILED")
                        Else
                            UpdateEquipmentXML(myWriteDataTable.Rows(x).Item("EquipmentMasterId"), myWriteDataTable.Rows(x).Item("SettingParameterType"), "DONE", "")
                        End If

                    ElseIf myWriteDataTable.Rows(x).Item("SettingParameterType") = "BIOUND" And myWriteDataTable.Rows(x).Item("Status") = "PENDING" Then

                        'units (1 - 4)
                        'myWriteDataTable.Rows(x).Item("SettingParameterValue").ToString.Split(",")(0) = password
                        'myWriteDataTable.Rows(x).Item("SettingParameterValue").ToString.Split(",")(1) = unit
                        If Not BiometricDisplayUserName(myWriteDataTable.Rows(x).Item("SettingParameterValue").ToString.Split(",")(0), myWriteDataTable.Rows(x).Item("SettingParameterValue").ToString.Split(",")(1)) Then
                            ' The BIOUND status update follows the same FAILED/DONE rule as the
                            ' other BIO branches.
                            UpdateEquipmentXML(myWriteDataTable.Rows(x).Item("EquipmentMasterId"), myWriteDataTable.Rows(x).Item("SettingParameterType"), "FAILED", "BIOUND FAILED")
                        Else
                            UpdateEquipmentXML(myWriteDataTable.Rows(x).Item("EquipmentMasterId"), myWriteDataTable.Rows(x).Item("SettingParameterType"), "DONE", "")
                        End If

                    Else


                        ' Types named in this list take the unscaled branch below the Else. Any
                        ' other type, including an unknown one, takes the scaled branch with
                        ' read-back.
                        If (myWriteDataTable.Rows(x).Item("SettingParameterType") <> "PIDKP1" And myWriteDataTable.Rows(x).Item("SettingParameterType") <> "PIDTI1" And myWriteDataTable.Rows(x).Item("SettingParameterType") <> "PIDTD1" And myWriteDataTable.Rows(x).Item("SettingParameterType") <> "PIDTS1" And myWriteDataTable.Rows(x).Item("SettingParameterType") <> "PIDCT1" And myWriteDataTable.Rows(x).Item("SettingParameterType") <> "PIDOP1" And myWriteDataTable.Rows(x).Item("SettingParameterType") <> "PIDKP2" And myWriteDataTable.Rows(x).Item("SettingParameterType") <> "PIDTI2" And myWriteDataTable.Rows(x).Item("SettingParameterType") <> "PIDTD2" And myWriteDataTable.Rows(x).Item("SettingParameterType") <> "PIDTS2" And myWriteDataTable.Rows(x).Item("SettingParameterType") <> "PIDCT2" And myWriteDataTable.Rows(x).Item("SettingParameterType") <> "PIDOP2" And myWriteDataTable.Rows(x).Item("SettingParameterType") <> "SL" And myWriteDataTable.Rows(x).Item("SettingParameterType") <> "LUXI" And myWriteDataTable.Rows(x).Item("SettingParameterType") <> "LI" And myWriteDataTable.Rows(x).Item("SettingParameterType") <> "STH1" And myWriteDataTable.Rows(x).Item("SettingParameterType") <> "STM1" And myWriteDataTable.Rows(x).Item("SettingParameterType") <> "STH2" And myWriteDataTable.Rows(x).Item("SettingParameterType") <> "STM2" And myWriteDataTable.Rows(x).Item("SettingParameterType") <> "STH3" And myWriteDataTable.Rows(x).Item("SettingParameterType") <> "STM3" And myWriteDataTable.Rows(x).Item("SettingParameterType") <> "STH4" And myWriteDataTable.Rows(x).Item("SettingParameterType") <> "STM4" And myWriteDataTable.Rows(x).Item("SettingParameterType") <> "RT1" And myWriteDataTable.Rows(x).Item("SettingParameterType") <> "RT2" And myWriteDataTable.Rows(x).Item("SettingParameterType") <> "RT3" And myWriteDataTable.Rows(x).Item("SettingParameterType") <> "RT4" And myWriteDataTable.Rows(x).Item("SettingParameterType") <> "THAWCY" And myWriteDataTable.Rows(x).Item("SettingParameterType") <> "SHCRPM" And myWriteDataTable.Rows(x).Item("SettingParameterType") <> "SHCTIME" And myWriteDataTable.Rows(x).Item("SettingParameterType") <> "STT" And myWriteDataTable.Rows(x).Item("SettingParameterType") <> "SHCSLA" And myWriteDataTable.Rows(x).Item("SettingParameterType") <> "SHCSHA" And myWriteDataTable.Rows(x).Item("SettingParameterType") <> "CS" And myWriteDataTable.Rows(x).Item("SettingParameterType") <> "UVT" And myWriteDataTable.Rows(x).Item("SettingParameterType") <> "LUXT" And myWriteDataTable.Rows(x).Item("SettingParameterType") <> "THAWCT" And myWriteDataTable.Rows(x).Item("SettingParameterType") <> "SHCST" And myWriteDataTable.Rows(x).Item("SettingParameterType") <> "STR" And myWriteDataTable.Rows(x).Item("SettingParameterType") <> "RSRHRCOMP1" And myWriteDataTable.Rows(x).Item("SettingParameterType") <> "RSRHRCOMP2" And myWriteDataTable.Rows(x).Item("SettingParameterType") <> "RSRHRDH" And myWriteDataTable.Rows(x).Item("SettingParameterType") <> "RSRHRHH1" And myWriteDataTable.Rows(x).Item("SettingParameterType") <> "RSRHRHH2" And myWriteDataTable.Rows(x).Item("SettingParameterType") <> "RSRHRCM" And myWriteDataTable.Rows(x).Item("SettingParameterType") <> "VOR" And myWriteDataTable.Rows(x).Item("SettingParameterType") <> "LOR" And myWriteDataTable.Rows(x).Item("SettingParameterType") <> "LOVOH1" And myWriteDataTable.Rows(x).Item("SettingParameterType") <> "LOVOM1" And myWriteDataTable.Rows(x).Item("SettingParameterType") <> "LVMMHG" And myWriteDataTable.Rows(x).Item("SettingParameterType") <> "HVMMHG") Then
                            'LS = Local Setting , US = User Setting  , RS = Restricted Setting , 
                            If myWriteDataTable.Rows(x).Item("Status") = "PENDING" Then

                                ' Allows up to three attempts for this row. Each failed attempt
                                ' adds 1, and the row is marked FAILED once the count passes 2.
                                intCount = 0
                                ' Logs the type and equipment id before the attempts start.
                                WriteErrorLogFile(myWriteDataTable.Rows(x).Item("SettingParameterType") & myWriteDataTable.Rows(x).Item("EquipmentMasterId"), "3232323")
Retry:
                                ' Clear the read-back buffer so an earlier row's or attempt's reply
                                ' cannot pass this check.
                                Destination_Buffer = Nothing
                                ' The value is scaled by 10 and converted to Short. For example,
                                ' 25.3 becomes 253, and HostToNetworkOrder then GetBytes give the
                                ' big-endian pair 0x00, 0xFD for a single register. A scaled value
                                ' outside the Short range throws, and the inner Catch handles it.
                                objClsModbus.WriteMultipleRegister(1, 1, myWriteDataTable.Rows(x).Item("ModbusAddress"), BitConverter.GetBytes(IPAddress.HostToNetworkOrder(CShort(myWriteDataTable.Rows(x).Item("SettingParameterValue") * 10))), buffer)

                                ' Pauses between the write and the read-back so the register is
                                ' checked after the device has taken the write.
                                WaitDelay(500)

                                ' Reads one holding register at the same address to confirm the
                                ' write. If no reply arrives, Destination_Buffer stays Nothing.
                                objClsModbus.ReadHoldingRegister(myLocalDataRow.Item("EquipmentMasterId"), 1, myWriteDataTable.Rows(x).Item("ModbusAddress"), 1, Destination_Buffer)
                                ' A missing reply counts as a failed attempt, and the whole write
                                ' is repeated from Retry.
                                If Destination_Buffer Is Nothing Then
                                    intCount = intCount + 1
                                    If intCount > 2 Then
                                        ' This point is reached on the third failed attempt. The
                                        ' FAILED message is the type followed by "FAILED".
                                        UpdateEquipmentXML(myWriteDataTable.Rows(x).Item("EquipmentMasterId"), myWriteDataTable.Rows(x).Item("SettingParameterType"), "FAILED", myWriteDataTable.Rows(x).Item("SettingParameterType") & "FAILED")

                                    Else
                                        GoTo Retry

                                    End If

                                Else

                                    ' Compares the first decoded register value with the same
                                    ' scaled number that was written. For 25.3, the register must
                                    ' read back 253. If GetDataValue yields nothing,
                                    ' FirstOrDefault gives 0, which only matches a written value
                                    ' of 0.
                                    If GetDataValue(Destination_Buffer).FirstOrDefault <> CLng(myWriteDataTable.Rows(x).Item("SettingParameterValue") * 10) Then
                                        intCount = intCount + 1
                                        If intCount > 2 Then
                                            UpdateEquipmentXML(myWriteDataTable.Rows(x).Item("EquipmentMasterId"), myWriteDataTable.Rows(x).Item("SettingParameterType"), "FAILED", myWriteDataTable.Rows(x).Item("SettingParameterType") & "FAILED")
                                        Else
                                            GoTo Retry

                                        End If

                                    Else
                                        ' Only a confirmed write marks the row DONE, updates the
                                        ' local write status and stores the new value under
                                        ' SettingParameterLabel. A FAILED row changes only the
                                        ' XML.
                                        UpdateEquipmentXML(myWriteDataTable.Rows(x).Item("EquipmentMasterId"), myWriteDataTable.Rows(x).Item("SettingParameterType"), "DONE", "")
                                        UpdateLocalEquipmentWrite("Status", "DONE", myWriteDataTable.Rows(x).Item("EquipmentMasterId"))
                                        UpdateParameterValue(myWriteDataTable.Rows(x).Item("EquipmentMasterId"), myWriteDataTable.Rows(x).Item("SettingParameterLabel"), myWriteDataTable.Rows(x).Item("SettingParameterValue"))
                                    End If

                                End If


                            End If
                        Else
                            'RS
                            If myWriteDataTable.Rows(x).Item("Status") = "PENDING" Then

                                ' The counter is reset for this row.
                                intCount = 0
                                ' Logs the type, the equipment id and the current buffer before
                                ' the first attempt.
                                WriteErrorLogFile(myWriteDataTable.Rows(x).Item("SettingParameterType") & myWriteDataTable.Rows(x).Item("EquipmentMasterId") & "-" & Convert.ToString(buffer), "11111")
                                Destination_Buffer = Nothing

RetryRS:
                                ' Writes the raw value with no scaling. For example, 12 becomes
                                ' 0x00, 0x0C. There is no delay and no read-back for these types.
                                objClsModbus.WriteMultipleRegister(1, 1, myWriteDataTable.Rows(x).Item("ModbusAddress"), BitConverter.GetBytes(IPAddress.HostToNetworkOrder(CShort(myWriteDataTable.Rows(x).Item("SettingParameterValue")))), buffer)

                                ' For these types, success is judged only by whether the write
                                ' call left a reply in buffer.
                                If buffer Is Nothing Then
                                    WriteErrorLogFile(" EQUIPMENT WRITE VALUE :null", "EQUIPMENT WRITE VALUE")
                                    intCount = intCount + 1
                                    ' As in the other branch, up to three attempts are made before
                                    ' the row is marked FAILED.
                                    If intCount > 2 Then
                                        UpdateEquipmentXML(myWriteDataTable.Rows(x).Item("EquipmentMasterId"), myWriteDataTable.Rows(x).Item("SettingParameterType"), "FAILED", myWriteDataTable.Rows(x).Item("SettingParameterType") & "FAILED")
                                    Else
                                        GoTo RetryRS

                                    End If

                                Else
                                    ' On success, this branch does the same three updates as the
                                    ' verified branch.
                                    UpdateEquipmentXML(myWriteDataTable.Rows(x).Item("EquipmentMasterId"), myWriteDataTable.Rows(x).Item("SettingParameterType"), "DONE", "")
                                    UpdateLocalEquipmentWrite("Status", "DONE", myWriteDataTable.Rows(x).Item("EquipmentMasterId"))
                                    UpdateParameterValue(myWriteDataTable.Rows(x).Item("EquipmentMasterId"), myWriteDataTable.Rows(x).Item("SettingParameterLabel"), myWriteDataTable.Rows(x).Item("SettingParameterValue"))

                                End If

                            End If

                        End If

                    End If


                Catch ex As Exception
                    WriteErrorLogFile(ex.ToString(), "EquipmentWrite 1")

                End Try


            Next


        Catch ex As Exception
            ' Catches errors outside the per-row loop, such as a read failure on the XML. After
            ' that, no rows are processed in this call.
            WriteErrorLogFile(ex.ToString(), "EquipmentWrite")
        Finally
            ' Runs on every exit, including the early Exit Sub returns, so the DataSet is always
            ' disposed.
            If Not myWriteDataSet Is Nothing Then
                myWriteDataSet.Dispose()
            End If
        End Try
    End Sub
#End Region
End Class
