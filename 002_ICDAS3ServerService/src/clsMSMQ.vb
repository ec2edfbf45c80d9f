Imports SMSSendLibrary
Imports System.Xml
Imports System.Data
Imports System.IO
Imports System.Messaging
Imports System.Security.Cryptography
Imports System.Web.Mail
Imports System.Threading
Imports System.Web
Imports System.Web.HttpServerUtility
Imports System.Text
Imports System.Windows.Forms
Imports System.Data.SqlClient
Imports System.Xml.Serialization
''' <summary>
''' Drains six local private message queues in an endless loop, creating any that are missing. Each
''' message's XML body goes into a file under the startup path's XMLDATA folder, a stored-procedure
''' call, or both. Every read routine takes a snapshot with GetAllMessages and handles each message
''' in its own Try block. It records the Id of each message that finished without error, then walks
''' a live enumerator and removes only those Ids, so failed messages stay queued for the next pass.
''' The routines share the RMQ handle, message arrays and strStep as fields, so they must run one
''' after another, as PollMSMQ does.
''' </summary>
Public Class clsMSMQ
    ''' <summary>
    ''' Queue handle shared by every routine: each one replaces it with a new instance and closes or
    ''' disposes it before returning, so it never carries an open queue from one call to the next.
    ''' </summary>
    Private RMQ As System.Messaging.MessageQueue
    Private intMSMQRealTime As Integer
    Private intMSMQRunningHours As Integer
    Private intMSMQIOStatus As Integer
    Private intMSMQAlarmLog As Integer
    Private intMSMQDataLog As Integer
    ''' <summary>
    ''' Snapshot of the queue taken by GetAllMessages; reading it does not remove anything from the
    ''' queue.
    ''' </summary>
    Private MSMQMessages() As System.Messaging.Message
    ''' <summary>
    ''' Ids of the messages handled without error in the current pass; the deletion phase removes
    ''' only queue entries whose Id appears here.
    ''' </summary>
    Private strMSMQMessageId() As String
    ''' <summary>
    ''' Used as the For Each control variable in the read routines, so after a loop it still holds
    ''' the last message visited.
    ''' </summary>
    Private MSMQMessage As System.Messaging.Message
    Private enumMessage As System.Messaging.MessageEnumerator
    Private myDataSet As DataSet
    Private DBBackup As DataSet
    Private xdoc As XDocument = New XDocument
    ''' <summary>
    ''' Progress marker set before each stage and prefixed to error-log lines, so a logged failure
    ''' shows the last stage reached; it is shared, so each routine resets it from "1".
    ''' </summary>
    Dim strStep As String = String.Empty

    ''' <summary>
    ''' Makes sure all six queues exist as soon as the object is built. CreateMSMQ catches its own
    ''' failures, so a failure on one queue does not stop the rest from being attempted.
    ''' </summary>
    Public Sub New()
        Try
            CreateMSMQ("REALTIME")
            CreateMSMQ("RUNNINGHOURS")
            CreateMSMQ("IOSTATUS")
            CreateMSMQ("ALARMLOG")
            CreateMSMQ("DATALOG")
            CreateMSMQ("SYSTEMDIAGNOSIS")
        Catch ex As Exception
            WriteErrorLogFile(ex.Message, "MSMQ Error")
        End Try
    End Sub

    ''' <summary>
    ''' Builds a private-queue path on the local machine (".\private$\" plus the name) and creates
    ''' the queue only if it is absent. A new queue gets write rights for Everyone so that other
    ''' processes can send to it. A failure is written to the strStepParameter12 diagnosis slot
    ''' whatever the queue name is. Finally closes and disposes RMQ, so no handle is kept.
    ''' </summary>
    Private Sub CreateMSMQ(ByVal strMsgQueue As String)
        RMQ = New MessageQueue
        Try
            RMQ.Path = ".\private$\" + strMsgQueue
            If Not System.Messaging.MessageQueue.Exists(RMQ.Path) Then
                System.Messaging.MessageQueue.Create(RMQ.Path)
                RMQ.SetPermissions("Everyone", MessageQueueAccessRights.WriteMessage, AccessControlEntryType.Allow)
            End If

        Catch ex As Exception
            UpdateSystemDiagnosisXml(strStepParameter12, strMsgQueue + "  " + ex.Message)
            WriteErrorLogFile(ex.Message, strMsgQueue + " - MSMQ DATALOG STATUS")
        Finally
            If RMQ IsNot Nothing Then
                RMQ.Close()
                RMQ.Dispose()
            End If
        End Try

    End Sub

    ''' <summary>
    ''' Never returns and blocks the calling thread. Each pass re-creates missing queues, then
    ''' drains them in a fixed order. It releases memory and sleeps for TimeSpan(0,1,0), which is 0
    ''' hours, 1 minute and 0 seconds.
    ''' </summary>
    Public Sub PollMSMQ()
        Dim i As Integer = 0
        ' The Try sits inside the loop, so an exception in one pass is logged and the next pass
        ' still runs a minute later.
        Do While (True)
            Try
                WriteErrorLogFile("PollMSMQ Started:", " - MSMQ DATALOG STATUS")
                WriteLogFile(" PollMSMQ Started: ", 1, "PollMSMQ")
                CreateMSMQ("REALTIME")
                CreateMSMQ("RUNNINGHOURS")
                CreateMSMQ("IOSTATUS")
                CreateMSMQ("ALARMLOG")
                CreateMSMQ("DATALOG")
                CreateMSMQ("SYSTEMDIAGNOSIS")

                ReadRealTime("REALTIME")
                ReadRealTime("IOSTATUS")
                ReadRealTime("RUNNINGHOURS")
                ReadDataAlarmLog("DATALOG")
                ReadDataAlarmLog("ALARMLOG")
                ReadSystemDiagnosis("SYSTEMDIAGNOSIS")

                ReleaseMemory()
                Threading.Thread.Sleep(New TimeSpan(0, 1, 0))
            Catch ex As System.Exception
                WriteErrorLogFile(ex.Message, "PollMSMQ")
            End Try
        Loop
    End Sub

    ''' <summary>
    ''' Starts DBBackup.exe hidden when the first row of DBBackup.xml has Status "PENDING". It skips
    ''' the run when exactly one DBBackup process is already running. Any error is written to the
    ''' log rather than raised.
    ''' </summary>
    Private Sub ReadBackupXML()
        Try
            WriteLogFile(" DBBackup Running : " & System.Diagnostics.Process.GetProcessesByName("DBBackup").Length, 1, "DBBackup")
            If System.Diagnostics.Process.GetProcessesByName("DBBackup").Length = 1 Then
                Exit Sub
            End If
            DBBackup = New DataSet()
            ' When the file is missing, the DataSet has no tables, so Tables(0) below throws and
            ' the catch logs it.
            If System.IO.File.Exists(strStartupPath + "\XMLDATA\DBBackup.xml") Then
                DBBackup.ReadXml(strStartupPath + "\XMLDATA\DBBackup.xml")
            End If
            WriteLogFile(" DBBackup Started: ", 1, "DBBackup")
            If Not IsNothing(DBBackup) Then
                If DBBackup.Tables(0).Rows.Count <> 0 Then
                    WriteLogFile(" DBBackup Started: " & DBBackup.Tables(0).Rows(0).Item("Status"), 1, "DBBackup")

                    If (DBBackup.Tables(0).Rows(0).Item("Status") = "PENDING") Then
                        Dim startInfo As ProcessStartInfo = New ProcessStartInfo(strStartupPath + "\DBBackup.exe")
                        WriteLogFile(" DBBackup Started: " & strStartupPath + "\DBBackup.exe", 1, "DBBackup")
                        startInfo.CreateNoWindow = True
                        startInfo.WindowStyle = ProcessWindowStyle.Hidden
                        startInfo.UseShellExecute = False
                        ' Arguments are "M^" followed by the first row's UserName, so a UserName
                        ' of "ops" yields "M^ops".
                        startInfo.Arguments = "M" + "^" + DBBackup.Tables(0).Rows(0).Item("UserName").ToString()
                        Dim myprocess As Process = System.Diagnostics.Process.Start(startInfo)
                    End If
                End If
            End If
        Catch ex As Exception
            WriteLogFile(" DBBackup Started: " & ex.ToString, 1, "DBBackup")
        End Try
    End Sub

    ''' <summary>
    ''' Serves REALTIME, IOSTATUS and RUNNINGHOURS. Each message body is parsed as XML and saved
    ''' under XMLDATA\&lt;queue&gt; with a name taken from its label. For RUNNINGHOURS, the saved
    ''' file is also read back, three values are decrypted and the rows are sent to a stored
    ''' procedure. Messages are removed from the queue only after all of this succeeds.
    ''' </summary>
    Private Sub ReadRealTime(ByVal strQueueName As String)

        ' Assigned before the Try so RMQ is never Nothing when Finally runs, even if opening the
        ' named queue fails.
        RMQ = New MessageQueue
        Dim k As Integer = 0
        MSMQMessages = Nothing
        Try

            Try
                strStep = "1"
                RMQ = New MessageQueue(".\private$\" & strQueueName)
                MSMQMessages = RMQ.GetAllMessages
                WriteLogFile(" SIZE OF MESSAGE QUEUE: " & MSMQMessages.Length, 1, strQueueName)
                If strQueueName.Contains("REALTIME") Then
                    UpdateSystemDiagnosisXml(strStepParameter20, "MSMQ REALTIME SUCCESSFUL")
                ElseIf strQueueName.Contains("IOSTATUS") Then
                    UpdateSystemDiagnosisXml(strStepParameter24, "MSMQ IOSTATUS SUCCESSFUL")
                ElseIf strQueueName.Contains("RUNNINGHOURS") Then
                    UpdateSystemDiagnosisXml(strStepParameter28, "MSMQ RUNNINGHOURS SUCCESSFUL")
                End If
            Catch exMSMQ As MessageQueueException
                ' Any queue error except AccessDenied marks the queue unsuccessful and exits;
                ' Finally still runs on Exit Sub. On AccessDenied, execution goes on with
                ' MSMQMessages still Nothing, so nothing is processed.
                If exMSMQ.MessageQueueErrorCode.ToString() <> "AccessDenied" Then
                    RMQ.Dispose()
                    RMQ.Close()
                    If strQueueName.Contains("REALTIME") Then
                        UpdateSystemDiagnosisXml(strStepParameter20, "MSMQ REALTIME UNSUCCESSFUL")
                    ElseIf strQueueName.Contains("IOSTATUS") Then
                        UpdateSystemDiagnosisXml(strStepParameter24, "MSMQ IOSTATUS UNSUCCESSFUL")
                    ElseIf strQueueName.Contains("RUNNINGHOURS") Then
                        UpdateSystemDiagnosisXml(strStepParameter28, "MSMQ RUNNINGHOURS UNSUCCESSFUL")
                    End If

                    WriteErrorLogFile(strStep + " " + exMSMQ.Message, "WriteToXML")
                    Exit Sub
                End If

            End Try

            If (MSMQMessages Is Nothing) Then
                strStep = "2"
            Else

                strStep = "3"
                ' The array gets one slot more than the message count. For example, 3 messages
                ' give slots 0 to 3. Slots left unfilled stay Nothing and never match a real Id.
                ReDim strMSMQMessageId(MSMQMessages.Length)
                For Each MSMQMessage In MSMQMessages
                    Dim oDoc As New System.Xml.XmlDocument()
                    Try
                        strStep = "4"
                        ' The body is expected as an XML-serialized string. LoadXml then parses
                        ' that string, and text that is not XML throws into the per-message catch,
                        ' which leaves the message queued.
                        MSMQMessage.Formatter = New _
                    XmlMessageFormatter(New String() {"System.String,mscorlib"})
                        oDoc.LoadXml(MSMQMessage.Body.ToString())
                        WriteLogFile(" READING : " & MSMQMessage.Label.ToString(), 1, strQueueName)
                        If strQueueName.Contains("REALTIME") Then
                            UpdateSystemDiagnosisXml(strStepParameter21, "MSMQ REALTIME READ SUCCESSFUL")
                        ElseIf strQueueName.Contains("IOSTATUS") Then
                            UpdateSystemDiagnosisXml(strStepParameter25, "MSMQ IOSTATUS READ SUCCESSFUL")
                        ElseIf strQueueName.Contains("RUNNINGHOURS") Then
                            UpdateSystemDiagnosisXml(strStepParameter29, "MSMQ RUNNINGHOURS READ SUCCESSFUL")
                        End If

                        If Not System.IO.Directory.Exists(strStartupPath & "\XMLDATA\" & strQueueName) Then
                            System.IO.Directory.CreateDirectory(strStartupPath & "\XMLDATA\" & strQueueName)
                        End If

                        ' Stored as the site reads it: <id>_REALTIME.xml, <id>_IOSTATUS.xml, <id>_RUNNINGHOURS.xml.
                        Dim strFilePath As String = GetPathInFolder(strStartupPath & "\XMLDATA\" & strQueueName, Path.GetFileNameWithoutExtension(MSMQMessage.Label).ToUpper() & Path.GetExtension(MSMQMessage.Label))
                        ' XmlDocument.Save overwrites an existing file, so when a later message
                        ' has the same label, its content replaces the earlier one.
                        oDoc.Save(strFilePath)
                        If strQueueName.Contains("REALTIME") Then
                            UpdateSystemDiagnosisXml(strStepParameter22, "MSMQ REALTIME DUMPING SUCCESSFUL")
                            WriteLogFile(" DUMPING SUCCESSFULL :" & MSMQMessage.Label.ToString(), 1, strQueueName)
                        ElseIf strQueueName.Contains("IOSTATUS") Then
                            UpdateSystemDiagnosisXml(strStepParameter26, "MSMQ IOSTATUS DUMPING SUCCESSFUL")
                            WriteLogFile(" DUMPING SUCCESSFULL :" & MSMQMessage.Label.ToString(), 1, strQueueName)
                        End If

                        ' Uses exact equality here, while the diagnosis branches use Contains.
                        If strQueueName = "RUNNINGHOURS" Then
                            strStep = "5"
                            myDataSet = New DataSet
                            ' Reads back the file just saved. The file on disk keeps the encrypted
                            ' values; only the in-memory rows are decrypted.
                            myDataSet.ReadXml(strFilePath)
                            Dim k1 As Integer = 0
                            For k1 = 0 To myDataSet.Tables(0).Rows.Count - 1
                                Try
                                    strStep = "6"
                                    ' Decrypts OldValue, LastValue and RunHours row by row. A
                                    ' failure on any row is logged and rethrown, which abandons
                                    ' the whole message; its Id is not recorded, so it stays
                                    ' queued.
                                    myDataSet.Tables(0).Rows(k1).Item("OldValue") = clsCryptography.Decrypt(myDataSet.Tables(0).Rows(k1).Item("OldValue"))
                                    myDataSet.Tables(0).Rows(k1).Item("LastValue") = clsCryptography.Decrypt(myDataSet.Tables(0).Rows(k1).Item("LastValue"))
                                    myDataSet.Tables(0).Rows(k1).Item("RunHours") = clsCryptography.Decrypt(myDataSet.Tables(0).Rows(k1).Item("RunHours"))
                                    myDataSet.AcceptChanges()
                                Catch ex As Exception
                                    WriteErrorLogFile(strStep + " " + ex.ToString(), "RUNNINGHOURS-DECRYPTING VALUES LOOP")
                                    Throw
                                End Try
                            Next
                            strStep = "7"
                            ' OldValue is dropped after decryption, so the procedure receives
                            ' LastValue, RunHours and the remaining columns but not OldValue.
                            myDataSet.Tables(0).Columns.Remove("OldValue")
                            myDataSet.AcceptChanges()
                            Dim sb As New System.Text.StringBuilder()
                            Using sw As New System.IO.StringWriter(sb)
                                strStep = "8"
                                myDataSet.WriteXml(sw)
                            End Using
                            ' The whole DataSet XML is placed inside one quoted argument with
                            ' single quotes doubled, so a quote inside the XML does not end the
                            ' literal. On a False result, Continue For skips recording the Id, and
                            ' the message is retried next pass.
                            If UpdateTableQuery("EXEC EquipmentMasterRunningHours_Service '" + sb.ToString.Replace("'", "''") + "'", "") Then

                                UpdateSystemDiagnosisXml(strStepParameter30, "MSMQ RUNNINGHOURS DUMPING SUCCESSFUL")
                                WriteLogFile(" DUMPING SUCCESSFULL :" & MSMQMessage.Label.ToString(), 1, strQueueName)
                            Else
                                UpdateSystemDiagnosisXml(strStepParameter30, "MSMQ RUNNINGHOURS DUMPING UNSUCCESSFUL")
                                WriteLogFile(" DUMPING UNSUCCESSFULL :" & MSMQMessage.Label.ToString(), 1, strQueueName)
                                Continue For
                            End If
                        End If
                        strStep = "9"
                        ' Reached only when every earlier step for this message succeeded; k
                        ' counts those messages and indexes the next free slot.
                        strMSMQMessageId(k) = MSMQMessage.Id.ToString
                        k += 1
                        If Not oDoc Is Nothing Then
                            oDoc = Nothing
                        End If
                    Catch ex As Exception
                        ' Failure for one message: the diagnosis slot and both logs are updated,
                        ' and the loop moves on to the next message with its Id unrecorded.
                        If strQueueName.Contains("REALTIME") Then
                            UpdateSystemDiagnosisXml(strStepParameter21, " MSMQ REALTIME READ UNSUCCESSFUL  ERROR : " & ex.Message.ToString())
                        ElseIf strQueueName.Contains("IOSTATUS") Then
                            UpdateSystemDiagnosisXml(strStepParameter25, " MSMQ IOSTATUS READ UNSUCCESSFUL  ERROR : " & ex.Message.ToString())
                        ElseIf strQueueName.Contains("RUNNINGHOURS") Then
                            UpdateSystemDiagnosisXml(strStepParameter29, " MSMQ RUNNINGHOURS READ UNSUCCESSFUL  ERROR : " & ex.Message.ToString())
                        End If
                        WriteLogFile(" READING UNSUCCESSFULL :" & MSMQMessage.Label.ToString() & " ERROR : " & ex.Message.ToString(), 1, strQueueName)
                        WriteErrorLogFile(strStep + " " + MSMQMessage.Label + "   " + ex.Message, strQueueName + "MESSAGE")
                        If Not oDoc Is Nothing Then
                            oDoc = Nothing
                        End If
                    End Try
                Next

                ' Deletion phase. It walks the live queue rather than the snapshot and removes
                ' only entries whose Id was recorded above. Messages that arrived after the
                ' snapshot, or that failed, are left for the next pass.
                If MSMQMessages.Length > 0 Then
                    strStep = "10"
                    enumMessage = RMQ.GetMessageEnumerator
                    While enumMessage.MoveNext
                        Try
                            strStep = "11"
                            If Array.IndexOf(strMSMQMessageId, enumMessage.Current.Id.ToString) >= 0 Then
                                WriteLogFile(" DELETING FROM QUEUE: " & enumMessage.Current.Label.ToString(), 1, strQueueName)
                                enumMessage.RemoveCurrent()

                                If strQueueName.Contains("REALTIME") Then
                                    UpdateSystemDiagnosisXml(strStepParameter23, "MSMQ REALTIME DELETING SUCCESSFUL")
                                ElseIf strQueueName.Contains("IOSTATUS") Then
                                    UpdateSystemDiagnosisXml(strStepParameter27, "MSMQ IOSTATUS DELETING SUCCESSFUL")
                                ElseIf strQueueName.Contains("RUNNINGHOURS") Then
                                    UpdateSystemDiagnosisXml(strStepParameter31, "MSMQ RUNNINGHOURS DELETING SUCCESSFUL")
                                End If
                            End If
                        Catch ex As System.Exception
                            UpdateSystemDiagnosisXml(strStepParameter31, " MSMQ RUNNINGHOURS DELETING UNSUCCESSFUL  ERROR : " & ex.Message.ToString())
                            WriteLogFile(" DELETING FROM QUEUE: " & enumMessage.Current.Label.ToString() & " ERROR : " & ex.Message.ToString(), 1, strQueueName)
                            WriteErrorLogFile(strStep + " " + enumMessage.Current.Label + "   " + ex.Message, strQueueName + "DELETEMESSAGE")
                        End Try
                    End While
                End If
            End If
            strStep = "12"
        Catch ex As Exception
            WriteErrorLogFile(strStep + " " + ex.Message, strQueueName)
        Finally
            ' Runs on the normal path, on the caught-exception path and on the early Exit Sub.
            If RMQ IsNot Nothing Then
                RMQ.Dispose()
                RMQ.Close()
            End If
        End Try


    End Sub

    ''' <summary>
    ''' Serves DATALOG and ALARMLOG. No file is written; each body goes straight to a stored
    ''' procedure together with a key taken from its label. Processed messages are then removed with
    ''' the same record-then-delete scheme as ReadRealTime.
    ''' </summary>
    Private Sub ReadDataAlarmLog(ByVal strQueueName As String)
        RMQ = New MessageQueue
        Dim intI As Integer = 0
        MSMQMessages = Nothing
        Try

            Try
                strStep = "1"
                RMQ = New MessageQueue(".\private$\" & strQueueName)
                MSMQMessages = RMQ.GetAllMessages
                WriteLogFile(" SIZE OF MESSAGE QUEUE: " & MSMQMessages.Length, 1, strQueueName)
                If strQueueName.Contains("DATALOG") Then
                    UpdateSystemDiagnosisXml(strStepParameter12, "MSMQ DATALOG CONNECTED")
                Else
                    UpdateSystemDiagnosisXml(strStepParameter16, "MSMQ ALARMLOG CONNECTED")
                End If
            Catch exMSMQ As MessageQueueException
                ' Apart from AccessDenied, a queue error marks the connection slot as not
                ' connected, with the error code, and returns after closing RMQ.
                If exMSMQ.MessageQueueErrorCode.ToString() <> "AccessDenied" Then
                    RMQ.Close()
                    If strQueueName.Contains("DATALOG") Then
                        UpdateSystemDiagnosisXml(strStepParameter12, "MSMQ DATALOG NOT CONNECTED " & exMSMQ.MessageQueueErrorCode.ToString())
                    Else
                        UpdateSystemDiagnosisXml(strStepParameter16, "MSMQ ALARMLOG NOT CONNECTED " & exMSMQ.MessageQueueErrorCode.ToString())
                    End If

                    WriteErrorLogFile(strStep + " " + exMSMQ.Message, "WriteToXML")
                    Exit Sub
                End If

            End Try

            ' MSMQMessages stays Nothing here when GetAllMessages failed with AccessDenied, since
            ' it is set to Nothing first and only assigned by that call.
            If (MSMQMessages Is Nothing) Then
                strStep = "2"
                UpdateSystemDiagnosisXml(strStepParameter12, "DATAALARMLOG:MSMQ NOTHING")
            Else
                strStep = "3"
                ReDim strMSMQMessageId(MSMQMessages.Length)
                For Each MSMQMessage In MSMQMessages
                    Dim oDoc As New System.Xml.XmlDocument()
                    Try
                        strStep = "4"
                        MSMQMessage.Formatter = New _
                    XmlMessageFormatter(New String() {"System.String,mscorlib"})
                        oDoc.LoadXml(MSMQMessage.Body.ToString())
                        WriteLogFile(" READING : " & MSMQMessage.Label.ToString(), 1, strQueueName)
                        If strQueueName.Contains("DATALOG") Then
                            UpdateSystemDiagnosisXml(strStepParameter13, " MSMQ DATALOG READING ")
                        Else
                            UpdateSystemDiagnosisXml(strStepParameter17, " MSMQ ALARMLOG READING ")
                        End If

                        If Not oDoc Is Nothing Then

                            If strQueueName = "DATALOG" Then
                                strStep = "5"
                                ' The first argument is the label text before the first
                                ' underscore; for example, "PUMP7_LOG.xml" gives "PUMP7". The
                                ' second is the document's inner XML. Both have single quotes
                                ' doubled. On False, Continue For leaves the message queued.
                                If UpdateTableQuery("EXEC EquipmentMasterLogManage_Service '" + MSMQMessage.Label.ToString().Split("_")(0).Replace("'", "''") + "','" + oDoc.InnerXml.ToString.Replace("'", "''") + "'", "") = True Then

                                    UpdateSystemDiagnosisXml(strStepParameter14, " MSMQ DATALOG DUMPING ")
                                    WriteLogFile(" DUMPING SUCCESSFULL :" & MSMQMessage.Label.ToString(), 1, strQueueName)
                                Else

                                    WriteLogFile(" DUMPING UNSUCCESSFULL :" & MSMQMessage.Label.ToString(), 1, strQueueName)
                                    UpdateSystemDiagnosisXml(strStepParameter14, " MSMQ DATALOG DUMPING ISSUE ")
                                    Continue For
                                End If

                            ElseIf strQueueName = "ALARMLOG" Then
                                strStep = "6"
                                WriteLogFile(" READING ALARMLOG : " & strStep, 1, strQueueName)
                                ' Same call shape as DATALOG but goes to the alarm-log procedure;
                                ' on False, the message likewise stays queued for retry.
                                If UpdateTableQuery("EXEC EquipmentMasterAlarmLogManage_Service '" + MSMQMessage.Label.ToString().Split("_")(0).Replace("'", "''") + "','" + oDoc.InnerXml.ToString.Replace("'", "''") + "'", "") = True Then

                                    UpdateSystemDiagnosisXml(strStepParameter18, " MSMQ ALARMLOG DUMPING ")
                                    WriteLogFile(" DUMPING SUCCESSFULL :" & MSMQMessage.Label.ToString(), 1, strQueueName)
                                Else

                                    WriteLogFile(" DUMPING UNSUCCESSFULL :" & MSMQMessage.Label.ToString(), 1, strQueueName)
                                    UpdateSystemDiagnosisXml(strStepParameter18, " MSMQ ALARMLOG DUMPING ISSUE ")
                                    Continue For
                                End If

                            End If

                            strStep = "7"
                            ' Only messages whose procedure call returned True get here and are
                            ' recorded for removal.
                            strMSMQMessageId(intI) = MSMQMessage.Id.ToString
                            intI += 1
                        End If
                        If Not oDoc Is Nothing Then
                            oDoc = Nothing
                        End If
                    Catch ex As Exception
                        WriteLogFile(" READING : " & MSMQMessage.Label.ToString() & " ERROR : " & ex.Message.ToString(), 1, strQueueName)

                        If strQueueName.Contains("DATALOG") Then
                            UpdateSystemDiagnosisXml(strStepParameter13, " MSMQ DATALOG READING  " & ex.Message.ToString())
                        Else
                            UpdateSystemDiagnosisXml(strStepParameter17, " MSMQ ALARMLOG READING  " & ex.Message.ToString())
                        End If

                        WriteErrorLogFile(strStep + " " + MSMQMessage.Label + "   " + ex.Message, strQueueName + "MESSAGE")
                        If Not oDoc Is Nothing Then
                            oDoc = Nothing
                        End If
                    End Try
                Next

                ' Walks the live queue and removes only recorded Ids. A failing removal is logged,
                ' and the walk goes on to the next entry.
                If MSMQMessages.Length > 0 Then
                    strStep = "8"
                    enumMessage = RMQ.GetMessageEnumerator
                    While enumMessage.MoveNext
                        Try
                            strStep = "9"
                            If Array.IndexOf(strMSMQMessageId, enumMessage.Current.Id.ToString) >= 0 Then
                                strStep = "10"

                                WriteLogFile(" DELETING FROM QUEUE: " & enumMessage.Current.Label.ToString(), 1, strQueueName)
                                enumMessage.RemoveCurrent()
                                If strQueueName.Contains("DATALOG") Then
                                    UpdateSystemDiagnosisXml(strStepParameter15, " MSMQ DATALOG DELETED ")
                                Else
                                    UpdateSystemDiagnosisXml(strStepParameter19, " MSMQ ALARMLOG DELETED ")
                                End If
                            End If
                        Catch ex As System.Exception

                            WriteLogFile(" DELETING FROM QUEUE: " & enumMessage.Current.Label.ToString() & " " & ex.Message.ToString(), 1, strQueueName)
                            If strQueueName.Contains("DATALOG") Then
                                UpdateSystemDiagnosisXml(strStepParameter15, " MSMQ DATALOG DELETED  " & ex.Message.ToString())
                            Else
                                UpdateSystemDiagnosisXml(strStepParameter19, " MSMQ ALARMLOG DELETED  " & ex.Message.ToString())
                            End If

                            WriteErrorLogFile(strStep + " " + enumMessage.Current.Label + "   " + ex.Message, strQueueName + "DELETEMESSAGE")
                        End Try
                    End While
                End If
                RMQ.Close()
            End If
            strStep = "11"

        Catch ex As Exception
            WriteErrorLogFile(strStep + " " + ex.Message, strQueueName)
            ' Closing is wrapped on its own so that an error while closing cannot escape the catch
            ' handler.
            Try
                RMQ.Close()
            Catch exx As Exception

            End Try
        End Try
        ' Runs after both the normal path and the catch. The early return on a queue error leaves
        ' before this point, having only closed RMQ.
        If RMQ IsNot Nothing Then
            RMQ.Dispose()
        End If

    End Sub
    ''' <summary>
    ''' Drains SYSTEMDIAGNOSIS by saving each XML body under XMLDATA\LOCAL_SERVICE_STATUS with the
    ''' message label as the file name, unchanged in case. Successfully saved messages are then
    ''' removed with the same record-then-delete scheme.
    ''' </summary>
    Private Sub ReadSystemDiagnosis(ByVal strQueueName As String)
        RMQ = New MessageQueue
        Dim strBody As String = String.Empty
        Dim strLabel As String = String.Empty
        Dim k As Integer = 0
        MSMQMessages = Nothing
        Try
            Try
                strStep = "1"
                RMQ = New MessageQueue(".\private$\" & strQueueName)
                MSMQMessages = RMQ.GetAllMessages

                UpdateSystemDiagnosisXml(strStepParameter32, "SYSTEM DIAGNOSIS SUCCESSFULL")
                WriteLogFile(" SIZE OF MESSAGE QUEUE: " & MSMQMessages.Length, 1, strQueueName)
            Catch exMSMQ As MessageQueueException
                If exMSMQ.MessageQueueErrorCode.ToString() <> "AccessDenied" Then
                    RMQ.Close()
                    RMQ.Dispose()
                    UpdateSystemDiagnosisXml(strStepParameter32, "SYSTEM DIAGNOSIS UNSUCCESSFULL")
                    WriteErrorLogFile(strStep + " " + exMSMQ.Message, "ReadSystemDiagnosis")
                    Exit Sub
                End If

            End Try
            If (MSMQMessages Is Nothing) Then
                strStep = "2"
                UpdateSystemDiagnosisXml(strStepParameter32, "SYSTEM DIAGNOSIS UNSUCCESSFULL:MSMQMessages Nothing")
            Else
                strStep = "3"
                ReDim strMSMQMessageId(MSMQMessages.Length)

                ' Created once before the loop, because every message in this queue goes to the
                ' same folder.
                If Not System.IO.Directory.Exists(strStartupPath & "\XMLDATA\LOCAL_SERVICE_STATUS\") Then
                    System.IO.Directory.CreateDirectory(strStartupPath & "\XMLDATA\LOCAL_SERVICE_STATUS\")
                End If
                For Each MSMQMessage In MSMQMessages
                    Dim oDoc As New System.Xml.XmlDocument()
                    Try
                        strStep = "4"
                        MSMQMessage.Formatter = New _
                    XmlMessageFormatter(New String() {"System.String,mscorlib"})
                        strBody = MSMQMessage.Body.ToString()
                        strLabel = MSMQMessage.Label.ToString
                        strStep = "5"
                        oDoc.LoadXml(MSMQMessage.Body.ToString())
                        WriteLogFile(" READING : " & strLabel, 1, strQueueName)
                        ' The label is used as the file name through GetPathInFolder. A label that
                        ' resolves outside the folder throws IOException, which the per-message
                        ' catch logs, and the message stays queued.
                        oDoc.Save(GetPathInFolder(strStartupPath & "\XMLDATA\LOCAL_SERVICE_STATUS\", MSMQMessage.Label))
                        WriteLogFile(" DUMPING : " & strLabel, 1, strQueueName)
                        UpdateSystemDiagnosisXml(strStepParameter33, "SYSTEM DIAGNOSIS READING SUCCESSFULL")

                        strStep = "6"
                        strMSMQMessageId(k) = MSMQMessage.Id.ToString
                        k += 1
                        If Not oDoc Is Nothing Then
                            oDoc = Nothing
                        End If
                    Catch ex As Exception
                        UpdateSystemDiagnosisXml(strStepParameter33, "SYSTEM DIAGNOSIS READING UNSUCCESSFULL")
                        WriteErrorLogFile(strStep + " " + MSMQMessage.Label + "   " + ex.Message, strQueueName + "MESSAGE")
                        If Not oDoc Is Nothing Then
                            oDoc = Nothing
                        End If
                    End Try
                Next

                strStep = "7"
                If MSMQMessages.Length > 0 Then
                    strStep = "8"
                    enumMessage = RMQ.GetMessageEnumerator
                    ' Only Ids recorded after a successful save are removed; messages that failed
                    ' to parse or save remain for the next pass.
                    While enumMessage.MoveNext
                        Try
                            strStep = "9"
                            If Array.IndexOf(strMSMQMessageId, enumMessage.Current.Id.ToString) >= 0 Then
                                strStep = "10"

                                WriteLogFile(" DELETING FROM QUEUE : " & enumMessage.Current.Label.ToString(), 1, strQueueName)
                                enumMessage.RemoveCurrent()
                                UpdateSystemDiagnosisXml(strStepParameter35, "SYSTEM DIAGNOSIS DELETING SUCCESSFULL")
                            End If
                        Catch ex As System.Exception
                            WriteLogFile(" DELETING FROM QUEUE : " & enumMessage.Current.Label.ToString() & " ERROR: " & ex.Message.ToString(), 1, strQueueName)
                            UpdateSystemDiagnosisXml(strStepParameter33, "SYSTEM DIAGNOSIS DELETING UNSUCCESSFULL ERROR: " & ex.Message.ToString())
                            WriteErrorLogFile(strStep + " " + enumMessage.Current.Label + "   " + ex.Message, strQueueName + "DELETEMESSAGE")
                        End Try
                    End While
                End If
            End If
            strStep = "11"

        Catch ex As Exception
            WriteErrorLogFile(strStep + " " + ex.Message, strQueueName)
        Finally
            If RMQ IsNot Nothing Then
                RMQ.Dispose()
                RMQ.Close()
            End If
        End Try

    End Sub

    ''' <summary>
    ''' Joins a file name onto a folder and returns the full path, throwing IOException if the
    ''' result lies outside that folder. For example, folder "C:\App\XMLDATA\REALTIME" and "A.xml"
    ''' give "C:\App\XMLDATA\REALTIME\A.xml". "..\A.xml" resolves to "C:\App\XMLDATA\A.xml", fails
    ''' the prefix check and throws.
    ''' </summary>
    Private Function GetPathInFolder(ByVal strFolder As String, ByVal strFileName As String) As String
        ' Trimming and then appending one separator gives the base exactly one trailing separator,
        ' so a sibling folder such as "REALTIME2" cannot pass the prefix test.
        Dim strBase As String = Path.GetFullPath(strFolder).TrimEnd(Path.DirectorySeparatorChar, Path.AltDirectorySeparatorChar) & Path.DirectorySeparatorChar
        Dim strFull As String = Path.GetFullPath(Path.Combine(strBase, strFileName))
        ' Compared case-insensitively, so a file name that changes only the letter case of the
        ' folder part still counts as inside it. A rooted file name replaces the base in
        ' Path.Combine and is rejected here.
        If Not strFull.StartsWith(strBase, StringComparison.OrdinalIgnoreCase) Then
            Throw New IOException("Invalid file name: " & strFileName)
        End If
        Return strFull
    End Function
End Class
