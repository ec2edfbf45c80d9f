Imports System.IO.Ports
Imports System.Threading
''' <summary>
''' Once a minute, it asks the database to generate SMS log rows and then sends the pending ones
''' through a serial-port modem via clsSMS. It also queues test messages whenever the database
''' reports that one is due.
''' </summary>
Public Class clsPollSMS
    ''' <summary>
    ''' Opt_SendSMS declares a local clsSMS of the same name, so sending there does not use this
    ''' field.
    ''' </summary>
    Dim objclsSMS As New clsSMS
    Dim objclsOptSMS As New SMSapplication.clsOptionSMS
    Dim port As New System.IO.Ports.SerialPort
    ''' <summary>
    ''' Endless loop: generation runs before sending on every pass, and each pass ends with
    ''' ReleaseMemory and a one-minute wait. Most errors are caught inside the called methods, so
    ''' this Catch mainly sees what they rethrow.
    ''' </summary>
    Sub PollSMS()

        While 1 = 1

            Try
                '------------Polling SMS at regular interval--------------------
                Call AutoSMSGenerate()


                Call AutoSMSSend()


            Catch ex As Exception

                WriteErrorLogFile(ex.Message, "PollSMS")

            End Try
            ReleaseMemory()
            System.Threading.Thread.Sleep(New TimeSpan(0, 1, 0))

        End While

    End Sub
    Sub AutoSMSGenerate()
        Try
            ' Runs the SMSLog_Manage procedure under step parameter 7. The success note is written
            ' only if UpdateTableQuery returns without throwing.
            UpdateTableQuery("Exec SMSLog_Manage", strStepParameter7)
            UpdateSystemDiagnosisXml(strStepParameter7, "SMS GENERATED SUCCESSFULLY AT ")
        Catch ex As Exception
            WriteErrorLogFile(ex.Message, "AutoSMSGenerate")
        End Try
    End Sub
    ''' <summary>
    ''' Sending runs before the test-SMS check, so test messages queued in this pass can only go out
    ''' on a later pass.
    ''' </summary>
    Sub AutoSMSSend()
        Try
            '----Opting For SMS Sending Medium----------------------------
            Call Opt_SendSMS()
            '----AutoGenerateTestSMS------------------------------
            Call AutoGenerateTestsms()
            ' AutoGenerateTestsms rethrows its errors, so a failure there skips this diagnosis
            ' line and is logged twice, once there and once below.
            UpdateSystemDiagnosisXml(strStepParameter8, "SMS SENDING POLLED SUCCESSFULLY AT ")

        Catch ex As Exception
            WriteErrorLogFile(ex.Message, "AutoSMSSend")

        End Try
    End Sub
    ''' <summary>
    ''' Asks ApplicationSetup_TestSMSTime whether a test SMS is due. If so, it queues one test
    ''' message for each configured mobile number, writes an audit entry, and calls the update
    ''' procedure for the test time.
    ''' </summary>
    Sub AutoGenerateTestsms()
        Dim SqlConnection1 As System.Data.SqlClient.SqlConnection = Nothing
        Try
            Dim strMobile As String = String.Empty
            Dim intTimeDiff As Integer = 0
            SqlConnection1 = New System.Data.SqlClient.SqlConnection(strConnectionString)
            SqlConnection1.Open()
            'Check Elapsed Time Since Last Test SMS.....
            Dim command As Object = New System.Data.SqlClient.SqlCommand("Execute ApplicationSetup_TestSMSTime", SqlConnection1)
            command.CommandType = CommandType.Text
            MyChildReader = command.ExecuteReader
            ' The result of Read is not checked, and IsDBNull tests the reader object rather than
            ' a column. If the procedure returns no row, the Item reads below throw and the outer
            ' Catch logs and rethrows.
            MyChildReader.Read()
            If Not IsDBNull(MyChildReader) Then
                intTimeDiff = MyChildReader.Item("TestSMSTimeDiff")
                strMobile = MyChildReader.Item("TestSMSMobileNo").ToString
                MyChildReader.Close()
                command.Dispose()
                ' Only a TestSMSTimeDiff of exactly 1 queues messages. Any other value, such as 0,
                ' does nothing.
                If intTimeDiff = 1 Then
                    'Another Test Message Needed
                    Dim aryTestMobileNo As String()
                    Try
                        ' Comma-separated numbers, for example "A,B", give two entries and so two
                        ' SMSLog_ManageTestSMS calls. Spaces around each entry are kept.
                        aryTestMobileNo = strMobile.Split(",")
                        For intMobile As Integer = 0 To aryTestMobileNo.Length - 1
                            ' Single quotes are doubled so the number and company name stay inside
                            ' their SQL literals. The company name is appended directly after
                            ' "3.0" with no separator.
                            UpdateTableQuery("Execute SMSLog_ManageTestSMS 0,'" & TranslateDateTime(Date.Now) & "','SYSTEM','" & aryTestMobileNo(intMobile).Replace("'", "''") & "','Test message from ICDAS 3.0" & strCompanyName.Replace("'", "''") & "',0", strStepParameter7)
                        Next
                        ' Writes the AUTOSMSS audit entry only after every number is queued. If
                        ' any insert throws, the remaining numbers are skipped and AUTOSMSF is
                        ' written instead.
                        UpdateTableQuery("Execute App_UserMaster_AuditTrail '','Guest','Guest','AUTOSMSS',''", strStepParameter7)
                    Catch ex As Exception
                        UpdateTableQuery("Execute App_UserMaster_AuditTrail '','Guest','Guest','AUTOSMSF',''", strStepParameter7)
                        WriteErrorLogFile(ex.Message, "AutoGenerateTestsms")
                    End Try
                    'Update Additional Setup.....
                    Try
                        ' Runs in its own Try whether or not the inserts above succeeded.
                        UpdateTableQuery("Execute ApplicationSetup_TestSMSTime_Update", strStepParameter7)

                    Catch ex As Exception
                        WriteErrorLogFile(ex.Message, "AutoGenerateTestsms")

                    End Try
                End If
                MyChildReader.Close()
            End If
        Catch ex As Exception
            WriteErrorLogFile(ex.Message, "AutoGenerateTestsms")
            Throw
        Finally
            If Not SqlConnection1 Is Nothing Then
                SqlConnection1.Close()
                SqlConnection1.Dispose()


            End If

        End Try

    End Sub
    ''' <summary>
    ''' Loads pending SMSLog rows, opens the COM port once for the whole batch, and handles each row
    ''' in turn. For each row it fills in parameter values, shortens the text, sends it, and marks
    ''' the row as status 1 (sent) or 2 (failed) with an error description.
    ''' </summary>
    Private Sub Opt_SendSMS()
        Dim intCount As Integer = 0
        Dim intStatus As Integer = 0
        Dim SqlDataA As System.Data.SqlClient.SqlDataAdapter = Nothing
        Dim SqlDS As DataSet = Nothing
        Dim SqlDT As DataTable = Nothing
        Dim SqlConnection1 As System.Data.SqlClient.SqlConnection = Nothing
        Dim strSMSMessage As String = String.Empty
        Dim strSQLQuery As String = String.Empty
        Dim strSelectedParameter As String = String.Empty
        Dim strParameterLastValue As String = String.Empty
        Dim dsEquipmentMasterParameter As DataSet = Nothing
        Dim dsTempOne As DataSet = Nothing
        Dim strSelectedParameter1 As String = String.Empty
        Dim strSelectedParameter2 As String = String.Empty
        Try
            ' A scratch table holding the one parameter row selected for a message. Its column
            ' names match the parameter table, so ImportRow copies those four values.
            dsTempOne = New DataSet
            dsTempOne.Tables.Add("PV")
            dsTempOne.Tables(0).Columns.Add("EquipmentMasterId")
            dsTempOne.Tables(0).Columns.Add("EquipmentMasterParameterId")
            dsTempOne.Tables(0).Columns.Add("ParameterOldValue")
            dsTempOne.Tables(0).Columns.Add("ParameterLastValue")
            SqlConnection1 = New System.Data.SqlClient.SqlConnection(strConnectionString)
            SqlConnection1.Open()
            strSQLQuery = "Execute SMSLog_ListData"
            SqlDataA = New System.Data.SqlClient.SqlDataAdapter(strSQLQuery, SqlConnection1)
            SqlDataA.SelectCommand.CommandType = CommandType.Text
            SqlDS = New DataSet()
            SqlDataA.Fill(SqlDS)
            SqlDT = SqlDS.Tables(0)
            If Not SqlDT Is Nothing Then
                If SqlDT.Rows.Count > 0 Then
                    Dim objclsSMS As New clsSMS
                    ' The port name is built from the setting, for example "3" gives "COM3". The
                    ' port stays open for every row in the batch.
                    Dim sc As SerialPort = objclsSMS.OpenPort("COM" & strCommunicationPort, intBaudRate, intDataBits, 300, 300)
                    ' If no port is returned, no SMSLog row is updated; only the COM PORT ERROR
                    ' diagnosis is recorded.
                    If Not sc Is Nothing Then
                        Dim opt As String
                        For intCount = 0 To SqlDT.Rows.Count - 1
                            Try


                                dsEquipmentMasterParameter = New DataSet
                                dsEquipmentMasterParameter = ReadXML(SqlDT.Rows(intCount)("EquipmentMasterId").ToString)
                                strSMSMessage = SqlDT.Rows(intCount)("SMSMessage").ToString
                                ' IndexOf > 0 means a token at the very start of the message is
                                ' not replaced. The two characters after "~PV1=" are the parameter
                                ' row index, for example "~PV1=03" selects row 3.
                                If strSMSMessage.IndexOf("~PV1=") > 0 Then
                                    dsTempOne.Clear()
                                    strSelectedParameter1 = strSMSMessage.Substring(strSMSMessage.IndexOf("~PV1=") + 5, 2)
                                    For intCount1 = 0 To dsEquipmentMasterParameter.Tables(0).Rows.Count - 1
                                        Try
                                            ' The loop counter is compared with the text form of
                                            ' Val, so "03" becomes 3, then "3", and matches row 3.
                                            If intCount1 = Val(strSelectedParameter1).ToString Then
                                                dsTempOne.Tables(0).ImportRow(dsEquipmentMasterParameter.Tables(0).Rows(intCount1))


                                            End If
                                        Catch ex As Exception
                                            WriteErrorLogFile(ex.Message, "Opt_SendSMS")

                                        End Try


                                    Next
                                    ' If no row matched, for example when the index is past the
                                    ' last parameter, Rows(0) throws. The per-row Catch then marks
                                    ' the SMS as failed (status 2). Substring throws the same way
                                    ' when fewer than two characters follow the token.
                                    strParameterLastValue = clsCryptography.Decrypt(dsTempOne.Tables(0).Rows(0)("ParameterLastValue")).ToString
                                    ' The token and its index become "~PV=" plus the decrypted
                                    ' value, for example "~PV1=03" becomes "~PV=v", which ends as
                                    ' ",PV=v" once "~" is replaced below.
                                    strSMSMessage = strSMSMessage.Replace("~PV1=" & strSelectedParameter1, "~PV=" & strParameterLastValue)
                                End If
                                If strSMSMessage.IndexOf("~PV2=") > 0 Then
                                    dsTempOne.Clear()
                                    strSelectedParameter2 = strSMSMessage.Substring(strSMSMessage.IndexOf("~PV2=") + 5, 2)
                                    For intCount1 = 0 To dsEquipmentMasterParameter.Tables(0).Rows.Count - 1
                                        Try
                                            If intCount1 = Val(strSelectedParameter2).ToString Then
                                                dsTempOne.Tables(0).ImportRow(dsEquipmentMasterParameter.Tables(0).Rows(intCount1))


                                            End If
                                        Catch ex As Exception
                                            WriteErrorLogFile(ex.Message, "Opt_SendSMS")

                                        End Try


                                    Next
                                    strParameterLastValue = clsCryptography.Decrypt(dsTempOne.Tables(0).Rows(0)("ParameterLastValue")).ToString
                                    strSMSMessage = strSMSMessage.Replace("~PV2=" & strSelectedParameter2, "~PV=" & strParameterLastValue)
                                End If
                                ' Tildes become commas first, so the later "S14-QC ," removal
                                ' matches text that held "S14-QC ~".
                                strSMSMessage = strSMSMessage.Replace("~", ",")
                                ' The order matters: "Temperature" is replaced before "Temp";
                                ' otherwise "Temperature" would end up as "Terature".
                                strSMSMessage = strSMSMessage.Replace("Temperature", "T").Replace("Temp", "T").Replace("LOW", "L").Replace("HIGH", "H")
                                strSMSMessage = strSMSMessage.Replace("Humidity", "H").Replace("S14-QC ,", String.Empty)
                                strSMSMessage = strSMSMessage.Replace("RH", "H")
                                strSMSMessage = strSMSMessage.Replace("DOOR ACCESS", "DA")
                                Try
                                    ' An empty return is treated as success; any other text is
                                    ' stored as the error description.
                                    opt = objclsSMS.sendMsg(sc, SqlDT.Rows(intCount)("MobileNo").ToString, strSMSMessage)
                                    If opt = String.Empty Then
                                        UpdateTableQuery("Update SMSLog Set SMSStatus=1,SMSMessage='" + ReplaceStr(strSMSMessage) + "' Where SMSLogId=" & SqlDT.Rows(intCount)("SMSLogId").ToString, strStepParameter8)
                                        '-----------------------------System Diagnosis------------------------------------------------
                                        UpdateSystemDiagnosisXml(strStepParameter8, "SMS SENT SUCCESSFULLY AT ")
                                        '---------------------------------------------------------------------------------------------
                                    Else
                                        UpdateTableQuery("Update SMSLog Set SMSStatus=2,SMSMessage='" + ReplaceStr(strSMSMessage) + "',SMSErrorDesc = '" + ReplaceStr(opt) + "' Where SMSLogId=" & SqlDT.Rows(intCount)("SMSLogId").ToString, strStepParameter8)
                                        '-----------------------------System Diagnosis------------------------------------------------
                                        UpdateSystemDiagnosisXml(strStepParameter8, "SMS SENDING FAILED AT  " + ReplaceStr(opt))
                                        '---------------------------------------------------------------------------------------------
                                    End If
                                Catch ex As Exception
                                    WriteErrorLogFile(ex.Message, "Opt_SendSMS")
                                    UpdateTableQuery("Update SMSLog Set SMSStatus=2,SMSMessage='" + ReplaceStr(strSMSMessage) + "',SMSErrorDesc = '" + ReplaceStr(ex.Message) + "' Where SMSLogId=" & SqlDT.Rows(intCount)("SMSLogId").ToString, strStepParameter8)
                                    '-----------------------------System Diagnosis------------------------------------------------
                                    UpdateSystemDiagnosisXml(strStepParameter8, "SMS SENDING FAILED AT  " + ReplaceStr(ex.Message))
                                    '---------------------------------------------------------------------------------------------

                                End Try
                            Catch ex As Exception
                                ' Covers failures before sending, such as parameter lookup or
                                ' decryption, and still marks the row as status 2 with the message
                                ' text built so far.
                                UpdateTableQuery("Update SMSLog Set SMSStatus=2,SMSMessage='" + ReplaceStr(strSMSMessage) + "',SMSErrorDesc = '" + ReplaceStr(ex.Message) + "' Where SMSLogId=" & SqlDT.Rows(intCount)("SMSLogId").ToString, strStepParameter8)
                                '-----------------------------System Diagnosis------------------------------------------------
                                UpdateSystemDiagnosisXml(strStepParameter8, "SMS SENDING FAILED AT  " + ReplaceStr(ex.Message))
                                WriteErrorLogFile(ex.Message, "Opt_SendSMS")
                                '---------------------------------------------------------------------------------------------

                            End Try
                            ' Waits five seconds after every row, so a batch of 10 rows adds about
                            ' 50 seconds before PollSMS starts its own one-minute wait.
                            Thread.Sleep(5000)

                        Next

                    Else
                        UpdateSystemDiagnosisXml(strStepParameter8, "SMS SENDING FAILED AT  COM PORT ERROR")

                    End If
                    If Not sc Is Nothing Then
                        objclsSMS.ClosePort(sc)

                    End If

                End If

            End If
            SqlDataA.Dispose()
            SqlDS.Dispose()
            SqlDT.Dispose()
        Catch ex As Exception
            ' intCount is the row in progress. If OpenPort throws before the loop, intCount is 0
            ' and the first row is marked failed. After a full loop, intCount equals Rows.Count,
            ' and this check stops an out-of-range read.
            If Not SqlDT Is Nothing AndAlso intCount < SqlDT.Rows.Count Then
                UpdateTableQuery("Update SMSLog Set SMSStatus=2,SMSErrorDesc = '" + ReplaceStr(ex.Message) + "' Where SMSLogId=" & SqlDT.Rows(intCount)("SMSLogId").ToString, strStepParameter8)
            End If
            '-----------------------------System Diagnosis------------------------------------------------
            UpdateSystemDiagnosisXml(strStepParameter8, "SMS SENDING FAILED AT  " + ReplaceStr(ex.Message))
            WriteErrorLogFile(ex.Message, "Opt_SendSMS")
            '---------------------------------------------------------------------------------------------
        Finally
            ' Releases the connection and every DataSet on all paths, including objects already
            ' disposed in the Try above.
            If Not SqlConnection1 Is Nothing Then
                SqlConnection1.Close()
                SqlConnection1.Dispose()


            End If

            If Not SqlDataA Is Nothing Then
                SqlDataA.Dispose()

            End If

            If Not SqlDS Is Nothing Then
                SqlDS.Dispose()

            End If

            If Not SqlDT Is Nothing Then
                SqlDT.Dispose()

            End If
            If Not dsEquipmentMasterParameter Is Nothing Then
                dsEquipmentMasterParameter.Dispose()

            End If
            If Not dsTempOne Is Nothing Then
                dsTempOne.Dispose()

            End If
        End Try

    End Sub
End Class
