' Runs an endless polling loop: each pass fetches a set of setting rows, writes them to
' EquipmentWrite\EquipmentWrite.xml under strStartupPath, and acts on each PENDING row for the
' current company. EI, EIR and ET rows open a Modbus TCP connection to the equipment. An EI row
' checks the equipment count and calls RestartService, an EIR row reads four holding-register
' blocks, and an ET row reads three registers and records them with a status. LSR rows start a
' batch file instead. EquipmentDetails gathers an EIR row's four blocks into the shared
' myEquipmentDataSet1 table and hands them to EquipmentMasterUpdate once a full read is in.
' Because it reads the current row of myWriteDataSet, it depends on the state PollService leaves
' in the fields, and ServiceManage is a second endless loop that calls RestartService every five
' hours.
Imports System.Data
Imports System.Data.SqlClient
Imports System.Management
Imports System.ServiceProcess
Imports System.Xml
''' <summary>
''' Per-pass working state lives in fields, so PollService and EquipmentDetails share
''' myWriteDataSet, myThreadEquipment and myEquipmentDataSet1. Running PollService on two threads of
''' one instance would have both passes overwrite these fields.
''' </summary>
Public Class clsPollService
    Dim intTotalEquipments As Integer
    Dim MyDataSet As DataSet 'Declares the DataSet.
    ''' <summary>
    ''' Holds two different results: the EI branch stores CheckTotalEquipments' result here and
    ''' EquipmentDetails stores EquipmentMasterUpdate's result. Each use reads it right after
    ''' assigning it, so neither depends on the value the other left.
    ''' </summary>
    Dim myThreadEquipment As DataSet
    Dim objNewThread As System.Threading.Thread
    Private MyEquipmentDataSet As DataSet
    Private MyDataTable As DataTable
    ''' <summary>
    ''' The rows fetched for the current pass. EquipmentDetails indexes its first table with the row
    ''' number PollService passes in, so it must still hold the same rows while a chamber is being
    ''' read. The Finally block disposes it at the end of every pass.
    ''' </summary>
    Private myWriteDataSet As DataSet
    Private myTempDataSet As DataSet
    Private ServerDiagnosisDataSet As DataSet
    ''' <summary>
    ''' Collects one chamber's Name/Values rows across the four EIR blocks until EquipmentDetails
    ''' hands them to EquipmentMasterUpdate. It lives as long as the instance and is emptied with
    ''' Clear rather than replaced.
    ''' </summary>
    Private myEquipmentDataSet1 As New DataSet()
    ''' <summary>
    ''' Set only in block 2 of EquipmentDetails and copied straight into rows there, so between
    ''' calls they hold the last chamber's soak times.
    ''' </summary>
    Private strSoakTime1 As String
    Private strSoakTime2 As String
    Private strSoakTime3 As String
    Private strSoakTime4 As String
    Private settings As New XmlWriterSettings()
    Public Sub New() 'Constructor

        ' Builds the single EquipmentMaster table that EquipmentDetails fills. Columns added by
        ' name alone are String columns, so Long register values stored in Values are kept as
        ' their text, and each row is a plain name/value pair.
        myEquipmentDataSet1.Tables.Add()
        myEquipmentDataSet1.Tables(0).TableName = "EquipmentMaster"
        myEquipmentDataSet1.Tables(0).Columns.Add("Name")
        myEquipmentDataSet1.Tables(0).Columns.Add("Values")
        If Not MyDataSet Is Nothing Then
            MyDataSet.Dispose()
        End If
    End Sub
    ''' <summary>
    ''' Never returns: every pass runs inside the While, and the Finally sleeps ten seconds before
    ''' the next one, so this has to run on a thread of its own. An exception in a pass is logged
    ''' under PollService and the loop goes on.
    ''' </summary>
    Public Sub PollService()
        Dim intLoopCount As Integer = 0
        While (True)
            Dim writer As XmlWriter = Nothing
            Try

                ' Activation is checked again on each pass until blnActivationValid is True; after
                ' that the check is skipped.
                If (blnActivationValid = False) Then CheckActivation()
                blnServiceFailure = True
                ' The fetched rows replace the previous pass's set, which the Finally block has
                ' already disposed.
                myWriteDataSet = GetServerXMLWriteFile()
                If Not myWriteDataSet Is Nothing Then
                    Try
                        If (myWriteDataSet.Tables.Count >= 0) Then

                            WriteErrorLogFile(myWriteDataSet.Tables.Count.ToString, "PollService")
                            ' A first table with a single column is treated as holding no work,
                            ' and the pass is dropped. Reading Tables(0) on a DataSet with no
                            ' tables throws, and the Catch below turns that into the same outcome
                            ' by setting the dataset to Nothing.
                            If (myWriteDataSet.Tables(0).Columns.Count = 1) Then
                                myWriteDataSet = Nothing
                            End If
                        Else

                            Continue While
                        End If
                    Catch ex As Exception
                        WriteErrorLogFile(ex.Message, "PollService")
                        myWriteDataSet = Nothing
                    End Try

                End If
                ' The folder is checked on every pass that gets this far, so if it is deleted
                ' while the service runs, it is made again on the next pass.
                If (Not IO.Directory.Exists(strStartupPath & "\EquipmentWrite")) Then
                    IO.Directory.CreateDirectory(strStartupPath & "\EquipmentWrite")
                End If
                ' Continue While still runs the Finally block, so a pass with nothing to do also
                ' disposes, releases memory and waits ten seconds.
                If myWriteDataSet Is Nothing Then
                    Continue While
                End If
                WriteErrorLogFile(myWriteDataSet.Tables(0).Rows.Count.ToString, "PollService-myWriteDataSet " + strCompanyId)
                ' Both branches end in WriteXml, which replaces the file's content with the whole
                ' fetched dataset. The file therefore mirrors the latest pass and keeps no earlier
                ' ones. When it is missing, an empty file is first made with XmlWriter.
                If (System.IO.File.Exists(strStartupPath & "\EquipmentWrite\EquipmentWrite.xml")) Then

                    myWriteDataSet.WriteXml(strStartupPath & "\EquipmentWrite\EquipmentWrite.xml")

                Else
                    settings.Indent = True
                    writer = XmlWriter.Create(strStartupPath & "\EquipmentWrite\EquipmentWrite.xml")
                    writer.Close()
                    writer.Dispose()
                    myWriteDataSet.WriteXml(strStartupPath & "\EquipmentWrite\EquipmentWrite.xml")

                End If
                Dim intLoopCounter As Integer
                ' Rows are handled one at a time, each inside its own Try, so an exception in one
                ' row is logged as EquipmentWriteFile and the next row is tried. A failed connect
                ' is different, as its Exit For ends the whole pass.
                For intLoopCounter = 0 To myWriteDataSet.Tables(0).Rows.Count - 1
                    Try

                        ' Only PENDING rows whose CompanyCode equals strCompanyId and whose type
                        ' is EI, EIR or ET reach the Modbus code. And and Or do not short-circuit,
                        ' so each column named here is read for every row, even after an earlier
                        ' test has already failed.
                        If (((myWriteDataSet.Tables(0).Rows(intLoopCounter)("SettingParameterType") = "EI") Or (myWriteDataSet.Tables(0).Rows(intLoopCounter)("SettingParameterType") = "EIR") Or (myWriteDataSet.Tables(0).Rows(intLoopCounter)("SettingParameterType") = "ET")) And ((myWriteDataSet.Tables(0).Rows(intLoopCounter)("Status") = "PENDING") And (myWriteDataSet.Tables(0).Rows(intLoopCounter)("CompanyCode") = strCompanyId))) Then
                            Dim objModbusClient As New ModbusTCP.Master()
                            Dim ReceivedValue As Byte() = Nothing
                            Try
                                ' The row's EquipmentMasterId and the global strPort must fit in
                                ' UInt16 (0 to 65535). A value that does not fit throws here and
                                ' is handled like any other connect failure.
                                objModbusClient.connect(CType(myWriteDataSet.Tables(0).Rows(intLoopCounter)("EquipmentMasterId"), UInt16), CType(myWriteDataSet.Tables(0).Rows(intLoopCounter)("EquipmentId"), String), CType(strPort, UInt16))
                            Catch ex As Exception
                                ' A failed connect marks the row FAILED, records a timestamped
                                ' COMMUNICATION FAILED status for the equipment, logs the error
                                ' and leaves the loop. The rows after it wait for a later pass.
                                UpdateEquipmentXML(myWriteDataSet.Tables(0).Rows(intLoopCounter)("EquipmentMasterId"), myWriteDataSet.Tables(0).Rows(intLoopCounter)("SettingParameterType"), "FAILED", ex.Message.ToString)
                                UpdateSystemDiagnosis("ServiceStatus", "COMMUNICATION FAILED ON " & DateTime.Now.ToString("yyyy-MM-dd HH:mm:ss"), myWriteDataSet.Tables(0).Rows(intLoopCounter)("EquipmentMasterId").ToString)
                                Debug.Print("PollEquipment" + myWriteDataSet.Tables(0).Rows(intLoopCounter)("EquipmentMasterId") + " " + ex.Message)
                                WriteErrorLogFile(ex.ToString(), " PollEquipment:Connection ")
                                Exit For
                            End Try

                            If objModbusClient Is Nothing Then
                                Continue For
                            End If
                            ' When connect returns without throwing but connected is False,
                            ' nothing is written for the row, so its status stays PENDING.
                            If (objModbusClient.connected) Then

                                If (myWriteDataSet.Tables(0).Rows(intLoopCounter)("SettingParameterType") = "EI") Then
                                    myThreadEquipment = New DataSet()
                                    ' The New DataSet is replaced at once by CheckTotalEquipments'
                                    ' result. Only a result with rows leads to RestartService and
                                    ' marks the row DONE; with no rows, no status is written here.
                                    myThreadEquipment = CheckTotalEquipments(myWriteDataSet.Tables(0).Rows(intLoopCounter)("EquipmentMasterId"))
                                    If myThreadEquipment.Tables(0).Rows.Count > 0 Then
                                        RestartService()
                                        UpdateEquipmentXML(myWriteDataSet.Tables(0).Rows(intLoopCounter)("EquipmentMasterId"), "EI", "DONE", "")
                                    End If
                                    objModbusClient.disconnect()
                                ElseIf (myWriteDataSet.Tables(0).Rows(intLoopCounter)("SettingParameterType") = "EIR") Then
                                    ' An EIR row is read in four blocks: start registers 0, 100,
                                    ' 200 and 363 with counts 99, 99, 15 and 20, while the byte
                                    ' argument steps from 1 to 4. The blocks must go in this
                                    ' order, because block 1 clears the collected rows and block 4
                                    ' brings the count up to the flush threshold in
                                    ' EquipmentDetails.
                                    objModbusClient.ReadHoldingRegister(CType(myWriteDataSet.Tables(0).Rows(intLoopCounter)("EquipmentMasterId"), UInt16), CType(1, Byte), CType(0, UInt16), CType(99, UInt16), ReceivedValue)
                                    ' Only a failed first read marks the row FAILED. A failure of
                                    ' a later block just moves on, and rows already added for
                                    ' earlier blocks stay in myEquipmentDataSet1 until the next
                                    ' chamber's block 1.
                                    If ReceivedValue Is Nothing Then
                                        UpdateEquipmentXML(myWriteDataSet.Tables(0).Rows(intLoopCounter)("EquipmentMasterId"), myWriteDataSet.Tables(0).Rows(intLoopCounter)("SettingParameterType"), "FAILED", "Value Fetching Error")
                                        objModbusClient.disconnect()
                                        Continue For
                                    End If
                                    ' No UpdateEquipmentXML call marks an EIR row DONE here; a
                                    ' successful read shows only in the rows EquipmentDetails
                                    ' passes on.
                                    EquipmentDetails(myWriteDataSet.Tables(0).Rows(intLoopCounter)("EquipmentMasterId"), GetDataValue(ReceivedValue), 1, intLoopCounter)
                                    objModbusClient.ReadHoldingRegister(CType(myWriteDataSet.Tables(0).Rows(intLoopCounter)("EquipmentMasterId"), UInt16), CType(2, Byte), CType(100, UInt16), CType(99, UInt16), ReceivedValue)
                                    If ReceivedValue Is Nothing Then
                                        objModbusClient.disconnect()
                                        Continue For
                                    End If
                                    EquipmentDetails(myWriteDataSet.Tables(0).Rows(intLoopCounter)("EquipmentMasterId"), GetDataValue(ReceivedValue), 2, intLoopCounter)

                                    objModbusClient.ReadHoldingRegister(CType(myWriteDataSet.Tables(0).Rows(intLoopCounter)("EquipmentMasterId"), UInt16), CType(3, Byte), CType(200, UInt16), CType(15, UInt16), ReceivedValue)
                                    If ReceivedValue Is Nothing Then
                                        objModbusClient.disconnect()
                                        Continue For
                                    End If

                                    EquipmentDetails(myWriteDataSet.Tables(0).Rows(intLoopCounter)("EquipmentMasterId"), GetDataValue(ReceivedValue), 3, intLoopCounter)

                                    objModbusClient.ReadHoldingRegister(CType(myWriteDataSet.Tables(0).Rows(intLoopCounter)("EquipmentMasterId"), UInt16), CType(4, Byte), CType(363, UInt16), CType(20, UInt16), ReceivedValue)
                                    If ReceivedValue Is Nothing Then
                                        objModbusClient.disconnect()
                                        Continue For
                                    End If

                                    EquipmentDetails(myWriteDataSet.Tables(0).Rows(intLoopCounter)("EquipmentMasterId"), GetDataValue(ReceivedValue), 4, intLoopCounter)

                                    objModbusClient.disconnect()
                                ElseIf (myWriteDataSet.Tables(0).Rows(intLoopCounter)("SettingParameterType") = "ET") Then

                                    WriteErrorLogFile((myWriteDataSet.Tables(0).Rows(intLoopCounter)("EquipmentMasterId").ToString()), "PollService-myWriteDataSet")
                                    ' An ET row reads only three registers from address 0, and
                                    ' EquipmentDetailsXML uses just the first two of the values.
                                    objModbusClient.ReadHoldingRegister(CType(myWriteDataSet.Tables(0).Rows(intLoopCounter)("EquipmentMasterId"), UInt16), CType(1, Byte), CType(0, UInt16), CType(3, UInt16), ReceivedValue)
                                    If ReceivedValue Is Nothing Then
                                        WriteErrorLogFile("Nothing", "PollService-myWriteDataSet")
                                        ' Both outcomes go through EquipmentDetailsXML, which
                                        ' joins the first two values into the response text and
                                        ' hands it on with FAILED or DONE.
                                        EquipmentDetailsXML(myWriteDataSet.Tables(0).Rows(intLoopCounter)("EquipmentMasterId"), GetDataValue(ReceivedValue), "FAILED")
                                        objModbusClient.disconnect()
                                        Continue For
                                    End If
                                    EquipmentDetailsXML(myWriteDataSet.Tables(0).Rows(intLoopCounter)("EquipmentMasterId"), GetDataValue(ReceivedValue), "DONE")
                                    objModbusClient.disconnect()
                                End If

                            End If

                        ElseIf (((myWriteDataSet.Tables(0).Rows(intLoopCounter)("SettingParameterType") = "LSR") And (myWriteDataSet.Tables(0).Rows(intLoopCounter)("Status") = "PENDING")) And (strCompanyId = myWriteDataSet.Tables(0).Rows(intLoopCounter)("CompanyCode"))) Then
                            ' The DONE status is written before the batch file is started, so it
                            ' does not depend on whether the launch succeeds. A failed launch is
                            ' only logged by the Catch below.
                            UpdateEquipmentXML(myWriteDataSet.Tables(0).Rows(intLoopCounter)("EquipmentMasterId"), myWriteDataSet.Tables(0).Rows(intLoopCounter)("SettingParameterType"), "DONE", "")

                            Dim my_ProcessStartInfo As New ProcessStartInfo
                            Dim my_Process As New Process
                            With my_ProcessStartInfo
                                .FileName = strStartupPath + "/ICDAS3.0LocalService.bat"
                                .WindowStyle = ProcessWindowStyle.Hidden
                                ' When started through the shell, the runas verb asks for the
                                ' batch file to run elevated, and the hidden window style keeps
                                ' its window out of view.
                                .Verb = "runas"
                            End With
                            ' The returned Process is not waited on, so the loop moves to the next
                            ' row while the batch file is still running.
                            my_Process = Process.Start(my_ProcessStartInfo)
                        End If
                    Catch ex As Exception
                        WriteErrorLogFile(ex.ToString, "EquipmentWriteFile")
                    End Try
                Next
            Catch ex As Exception
                WriteErrorLogFile(ex.ToString, "PollService")

            Finally
                ' Finally runs after a normal pass and after each Continue While, so the fetched
                ' rows are disposed however the pass ended.
                If (myWriteDataSet IsNot Nothing) Then
                    myWriteDataSet.Dispose()
                End If

                If (writer IsNot Nothing) Then
                    writer.Dispose()
                End If
                ReleaseMemory()
                ' This pause sets the polling rate: the next pass starts ten seconds after this
                ' one ends, so the full cycle is ten seconds plus the pass's own time.
                Threading.Thread.Sleep(New TimeSpan(0, 0, 10))
            End Try
        End While
    End Sub
    ''' <summary>
    ''' Joins dbValue(0) and dbValue(1) as text with no separator, so 4 and 12 give "412". It passes
    ''' that, the ID as text and the status to EquipmentWriteXMLETUpdate. An array that is Nothing
    ''' or holds fewer than two values throws into the Catch, and only a log entry is written. The
    ''' declared DataSet result is never assigned, so the caller gets Nothing.
    ''' </summary>
    Private Function EquipmentDetailsXML(ByVal ID As UInt16, ByVal dbValue() As Long, ByVal strStatus As String) As DataSet
        Dim strResponse As String = String.Empty
        Try
            strResponse = dbValue(0).ToString() + dbValue(1).ToString()
            EquipmentWriteXMLETUpdate(strResponse, CStr(ID), strStatus)
        Catch ex As Exception
            WriteErrorLogFile(ex.ToString, "EquipmentDetailsXML")
        End Try
    End Function
    ''' <summary>
    ''' Turns one block of register values into Name/Values rows in myEquipmentDataSet1. intCode
    ''' picks the block (1 to 4), and intCount is the myWriteDataSet row being read, which block 2
    ''' needs for its EquipmentType check. Any other intCode adds no rows but still runs the count
    ''' check. An index past the end of dbValue throws, and the rows already added in that call stay
    ''' in the table.
    ''' </summary>
    Private Function EquipmentDetails(ByVal ID As UInt16, ByVal dbValue() As Long, ByVal intCode As Integer, ByVal intCount As Integer) As DataSet
        Dim strResponse As String = String.Empty
        Dim strControler As String = String.Empty
        Try
            Dim orgDR As DataRow 'Declares the DataRow object.

            ' Block 1 adds 29 rows, block 2 adds 24, block 3 adds 9 and block 4 adds 7, so one
            ' full read gives 69.
            If (intCode = 1) Then
                ' Block 1 starts a chamber's rows, so rows left by a chamber whose read or update
                ' failed are not sent with this one's.
                myEquipmentDataSet1.Clear()
                orgDR = myEquipmentDataSet1.Tables(0).NewRow
                orgDR("Name") = "hdnRecordKeyId"
                orgDR("Values") = ID
                myEquipmentDataSet1.Tables(0).Rows.Add(orgDR)

                ' The first value is also a controller code, kept as text for the ActiveChannel
                ' test below.
                strControler = CStr(dbValue(0))

                ' The PLC code is the first two values joined as text: 3 and 4 give "34".
                strResponse = dbValue(0).ToString() + dbValue(1).ToString()
                orgDR = myEquipmentDataSet1.Tables(0).NewRow
                orgDR("Name") = "EquipmnetPLCCode"
                orgDR("Values") = strResponse
                myEquipmentDataSet1.Tables(0).Rows.Add(orgDR)

                orgDR = myEquipmentDataSet1.Tables(0).NewRow
                orgDR("Name") = "ActiveChannel"
                ' For controller codes 1, 3, 5 and 8 the value is doubled. For example, code 3
                ' with dbValue(1) = 4 stores 8, while code 2 with 4 stores 4.
                If (strControler <> "1" And strControler <> "3" And strControler <> "5" And strControler <> "8") Then

                    orgDR("Values") = dbValue(1)
                Else
                    orgDR("Values") = dbValue(1) * 2
                End If
                myEquipmentDataSet1.Tables(0).Rows.Add(orgDR)

                orgDR = myEquipmentDataSet1.Tables(0).NewRow
                orgDR("Name") = "TempratureSetValue"
                ' Values with one decimal come in tenths. dbValue(4) = 253 becomes 25.3, and
                ' FormatNumber renders "25.3" with a leading digit, no parentheses and no digit
                ' grouping. A trailing space is added, as on every formatted row here. The decimal
                ' separator follows the current culture, and -50 gives "-5.0 ".
                orgDR("Values") = FormatNumber((Convert.ToDouble(dbValue(4)) * 0.1).ToString(), 1, TriState.True, TriState.False, TriState.False).ToString + " "
                myEquipmentDataSet1.Tables(0).Rows.Add(orgDR)

                orgDR = myEquipmentDataSet1.Tables(0).NewRow
                orgDR("Name") = "TempratureLowerLimit"
                orgDR("Values") = FormatNumber((Convert.ToDouble(dbValue(5)) * 0.1).ToString(), 1, TriState.True, TriState.False, TriState.False).ToString + " "
                myEquipmentDataSet1.Tables(0).Rows.Add(orgDR)

                orgDR = myEquipmentDataSet1.Tables(0).NewRow
                orgDR("Name") = "TempratureUpperLimit"
                orgDR("Values") = FormatNumber((Convert.ToDouble(dbValue(6)) * 0.1).ToString(), 1, TriState.True, TriState.False, TriState.False).ToString + " "
                myEquipmentDataSet1.Tables(0).Rows.Add(orgDR)

                orgDR = myEquipmentDataSet1.Tables(0).NewRow
                orgDR("Name") = "TempraturePIDKP"
                ' PID values are not scaled and are rounded to whole numbers, so 120 gives "120 ".
                orgDR("Values") = FormatNumber((Convert.ToDouble(dbValue(7))).ToString(), 0, TriState.True, TriState.False, TriState.False).ToString + " "
                myEquipmentDataSet1.Tables(0).Rows.Add(orgDR)

                orgDR = myEquipmentDataSet1.Tables(0).NewRow
                orgDR("Name") = "TempraturePIDTI"
                orgDR("Values") = FormatNumber((Convert.ToDouble(dbValue(8))).ToString(), 0, TriState.True, TriState.False, TriState.False).ToString + " "
                myEquipmentDataSet1.Tables(0).Rows.Add(orgDR)

                orgDR = myEquipmentDataSet1.Tables(0).NewRow
                orgDR("Name") = "TempraturePIDTD"
                orgDR("Values") = FormatNumber((Convert.ToDouble(dbValue(9))).ToString(), 0, TriState.True, TriState.False, TriState.False).ToString + " "
                myEquipmentDataSet1.Tables(0).Rows.Add(orgDR)

                orgDR = myEquipmentDataSet1.Tables(0).NewRow
                orgDR("Name") = "TempraturePIDTS"
                orgDR("Values") = FormatNumber((Convert.ToDouble(dbValue(10))).ToString(), 0, TriState.True, TriState.False, TriState.False).ToString + " "
                myEquipmentDataSet1.Tables(0).Rows.Add(orgDR)

                orgDR = myEquipmentDataSet1.Tables(0).NewRow
                orgDR("Name") = "TempraturePIDCycleTime"
                orgDR("Values") = FormatNumber((Convert.ToDouble(dbValue(11))).ToString(), 0, TriState.True, TriState.False, TriState.False).ToString + " "
                myEquipmentDataSet1.Tables(0).Rows.Add(orgDR)

                orgDR = myEquipmentDataSet1.Tables(0).NewRow
                orgDR("Name") = "TempraturePIDOutputPower"
                orgDR("Values") = FormatNumber((Convert.ToDouble(dbValue(12))).ToString(), 0, TriState.True, TriState.False, TriState.False).ToString + " "
                myEquipmentDataSet1.Tables(0).Rows.Add(orgDR)

                orgDR = myEquipmentDataSet1.Tables(0).NewRow
                orgDR("Name") = "HumiditySetValue"
                orgDR("Values") = FormatNumber((Convert.ToDouble(dbValue(25)) * 0.1).ToString(), 1, TriState.True, TriState.False, TriState.False).ToString + " "
                myEquipmentDataSet1.Tables(0).Rows.Add(orgDR)

                orgDR = myEquipmentDataSet1.Tables(0).NewRow
                orgDR("Name") = "HumidityLowerLimit"
                orgDR("Values") = FormatNumber((Convert.ToDouble(dbValue(26)) * 0.1).ToString(), 1, TriState.True, TriState.False, TriState.False).ToString + " "
                myEquipmentDataSet1.Tables(0).Rows.Add(orgDR)

                orgDR = myEquipmentDataSet1.Tables(0).NewRow
                orgDR("Name") = "HumidityUpperLimit"
                orgDR("Values") = FormatNumber((Convert.ToDouble(dbValue(27)) * 0.1).ToString(), 1, TriState.True, TriState.False, TriState.False).ToString + " "
                myEquipmentDataSet1.Tables(0).Rows.Add(orgDR)

                orgDR = myEquipmentDataSet1.Tables(0).NewRow
                orgDR("Name") = "HumidityPIDKP"
                orgDR("Values") = FormatNumber((Convert.ToDouble(dbValue(28))).ToString(), 0, TriState.True, TriState.False, TriState.False).ToString + " "
                myEquipmentDataSet1.Tables(0).Rows.Add(orgDR)

                orgDR = myEquipmentDataSet1.Tables(0).NewRow
                orgDR("Name") = "HumidityPIDTI"
                orgDR("Values") = FormatNumber((Convert.ToDouble(dbValue(29))).ToString(), 0, TriState.True, TriState.False, TriState.False).ToString + " "
                myEquipmentDataSet1.Tables(0).Rows.Add(orgDR)

                orgDR = myEquipmentDataSet1.Tables(0).NewRow
                orgDR("Name") = "HumidityPIDTD"
                orgDR("Values") = FormatNumber((Convert.ToDouble(dbValue(30))).ToString(), 0, TriState.True, TriState.False, TriState.False).ToString + " "
                myEquipmentDataSet1.Tables(0).Rows.Add(orgDR)

                orgDR = myEquipmentDataSet1.Tables(0).NewRow
                orgDR("Name") = "HumidityPIDTS"
                orgDR("Values") = FormatNumber((Convert.ToDouble(dbValue(31))).ToString(), 0, TriState.True, TriState.False, TriState.False).ToString + " "
                myEquipmentDataSet1.Tables(0).Rows.Add(orgDR)

                orgDR = myEquipmentDataSet1.Tables(0).NewRow
                orgDR("Name") = "HumidityPIDCycleTime"
                orgDR("Values") = FormatNumber((Convert.ToDouble(dbValue(32))).ToString(), 0, TriState.True, TriState.False, TriState.False).ToString + " "
                myEquipmentDataSet1.Tables(0).Rows.Add(orgDR)

                orgDR = myEquipmentDataSet1.Tables(0).NewRow
                orgDR("Name") = "HumidityPIDOutputPower"
                orgDR("Values") = FormatNumber((Convert.ToDouble(dbValue(33))).ToString(), 0, TriState.True, TriState.False, TriState.False).ToString + " "
                myEquipmentDataSet1.Tables(0).Rows.Add(orgDR)

                orgDR = myEquipmentDataSet1.Tables(0).NewRow
                orgDR("Name") = "SetLuxValue"
                ' These rows follow name order, not index order (46, 48, 47, 49). The lux values
                ' are whole numbers, while the UV set and measured values are in tenths like the
                ' temperatures.
                orgDR("Values") = FormatNumber((Convert.ToDouble(dbValue(46))).ToString(), 0, TriState.True, TriState.False, TriState.False).ToString + " "
                myEquipmentDataSet1.Tables(0).Rows.Add(orgDR)

                orgDR = myEquipmentDataSet1.Tables(0).NewRow
                orgDR("Name") = "SetUVValue"
                orgDR("Values") = FormatNumber((Convert.ToDouble(dbValue(48)) * 0.1).ToString(), 1, TriState.True, TriState.False, TriState.False).ToString + " "
                myEquipmentDataSet1.Tables(0).Rows.Add(orgDR)

                orgDR = myEquipmentDataSet1.Tables(0).NewRow
                orgDR("Name") = "MeasuredLUXIntensity"
                orgDR("Values") = FormatNumber((Convert.ToDouble(dbValue(47))).ToString(), 0, TriState.True, TriState.False, TriState.False).ToString + " "
                myEquipmentDataSet1.Tables(0).Rows.Add(orgDR)

                orgDR = myEquipmentDataSet1.Tables(0).NewRow
                orgDR("Name") = "MeasuredUVIntensity"
                orgDR("Values") = FormatNumber((Convert.ToDouble(dbValue(49)) * 0.1).ToString(), 1, TriState.True, TriState.False, TriState.False).ToString + " "
                myEquipmentDataSet1.Tables(0).Rows.Add(orgDR)

                orgDR = myEquipmentDataSet1.Tables(0).NewRow
                orgDR("Name") = "TempratureSetValue2"
                orgDR("Values") = FormatNumber((Convert.ToDouble(dbValue(68)) * 0.1).ToString(), 1, TriState.True, TriState.False, TriState.False).ToString + " "
                myEquipmentDataSet1.Tables(0).Rows.Add(orgDR)

                orgDR = myEquipmentDataSet1.Tables(0).NewRow
                orgDR("Name") = "TempratureSetValue3"
                orgDR("Values") = FormatNumber((Convert.ToDouble(dbValue(69)) * 0.1).ToString(), 1, TriState.True, TriState.False, TriState.False).ToString + " "
                myEquipmentDataSet1.Tables(0).Rows.Add(orgDR)

                orgDR = myEquipmentDataSet1.Tables(0).NewRow
                orgDR("Name") = "TempratureSetValue4"
                orgDR("Values") = FormatNumber((Convert.ToDouble(dbValue(70)) * 0.1).ToString(), 1, TriState.True, TriState.False, TriState.False).ToString + " "
                myEquipmentDataSet1.Tables(0).Rows.Add(orgDR)

                orgDR = myEquipmentDataSet1.Tables(0).NewRow
                orgDR("Name") = "EquipmnetLogRate"
                ' The log rate is stored unformatted, so it appears as the Long's plain text with
                ' no trailing space. Index 90 is the highest block 1 uses out of the 99 values
                ' read.
                orgDR("Values") = dbValue(90)
                myEquipmentDataSet1.Tables(0).Rows.Add(orgDR)

            ElseIf (intCode = 2) Then

                ' Block 2 reads the current myWriteDataSet row, so it needs the same pass's rows
                ' and a valid intCount. For VOT equipment the first soak time comes from values 19
                ' and 21 instead of 1 and 10. The others pair value n with n + 9, so dbValue(2) =
                ' 1 and dbValue(11) = 30 give "1:30".
                If (myWriteDataSet.Tables(0).Rows(intCount)("EquipmentType").ToString.Contains("VOT")) Then
                    strSoakTime1 = CStr(dbValue(19)) + ":" + CStr(dbValue(21))
                Else
                    strSoakTime1 = CStr(dbValue(1)) + ":" + CStr(dbValue(10))
                End If

                strSoakTime2 = CStr(dbValue(2)) + ":" + CStr(dbValue(11))
                strSoakTime3 = CStr(dbValue(3)) + ":" + CStr(dbValue(12))
                strSoakTime4 = CStr(dbValue(4)) + ":" + CStr(dbValue(13))

                orgDR = myEquipmentDataSet1.Tables(0).NewRow
                orgDR("Name") = "SoakTime1"
                orgDR("Values") = strSoakTime1
                myEquipmentDataSet1.Tables(0).Rows.Add(orgDR)

                orgDR = myEquipmentDataSet1.Tables(0).NewRow
                orgDR("Name") = "SoakTime2"
                orgDR("Values") = strSoakTime2
                myEquipmentDataSet1.Tables(0).Rows.Add(orgDR)

                orgDR = myEquipmentDataSet1.Tables(0).NewRow
                orgDR("Name") = "SoakTime3"
                orgDR("Values") = strSoakTime3
                myEquipmentDataSet1.Tables(0).Rows.Add(orgDR)

                orgDR = myEquipmentDataSet1.Tables(0).NewRow
                orgDR("Name") = "SoakTime4"
                orgDR("Values") = strSoakTime4
                myEquipmentDataSet1.Tables(0).Rows.Add(orgDR)

                ' Ramp times are stored as read, with no scaling or trailing space.
                orgDR = myEquipmentDataSet1.Tables(0).NewRow
                orgDR("Name") = "RampTime1"
                orgDR("Values") = dbValue(5)
                myEquipmentDataSet1.Tables(0).Rows.Add(orgDR)

                orgDR = myEquipmentDataSet1.Tables(0).NewRow
                orgDR("Name") = "RampTime2"
                orgDR("Values") = dbValue(6)
                myEquipmentDataSet1.Tables(0).Rows.Add(orgDR)



                orgDR = myEquipmentDataSet1.Tables(0).NewRow
                orgDR("Name") = "RampTime3"
                orgDR("Values") = dbValue(7)
                myEquipmentDataSet1.Tables(0).Rows.Add(orgDR)

                orgDR = myEquipmentDataSet1.Tables(0).NewRow
                orgDR("Name") = "RampTime4"
                orgDR("Values") = dbValue(8)
                myEquipmentDataSet1.Tables(0).Rows.Add(orgDR)

                ' The second to fourth temperature limits, LowerRange and HigherRange are all in
                ' tenths with one decimal.
                orgDR = myEquipmentDataSet1.Tables(0).NewRow
                orgDR("Name") = "TempratureLowerLimit2"
                orgDR("Values") = FormatNumber((Convert.ToDouble(dbValue(43)) * 0.1).ToString(), 1, TriState.True, TriState.False, TriState.False).ToString + " "
                myEquipmentDataSet1.Tables(0).Rows.Add(orgDR)

                orgDR = myEquipmentDataSet1.Tables(0).NewRow
                orgDR("Name") = "TempratureUpperLimit2"
                orgDR("Values") = FormatNumber((Convert.ToDouble(dbValue(44)) * 0.1).ToString(), 1, TriState.True, TriState.False, TriState.False).ToString + " "
                myEquipmentDataSet1.Tables(0).Rows.Add(orgDR)

                orgDR = myEquipmentDataSet1.Tables(0).NewRow
                orgDR("Name") = "TempratureLowerLimit3"
                orgDR("Values") = FormatNumber((Convert.ToDouble(dbValue(45)) * 0.1).ToString(), 1, TriState.True, TriState.False, TriState.False).ToString + " "
                myEquipmentDataSet1.Tables(0).Rows.Add(orgDR)

                orgDR = myEquipmentDataSet1.Tables(0).NewRow
                orgDR("Name") = "TempratureUpperLimit3"
                orgDR("Values") = FormatNumber((Convert.ToDouble(dbValue(46)) * 0.1).ToString(), 1, TriState.True, TriState.False, TriState.False).ToString + " "
                myEquipmentDataSet1.Tables(0).Rows.Add(orgDR)

                orgDR = myEquipmentDataSet1.Tables(0).NewRow
                orgDR("Name") = "TempratureLowerLimit4"
                orgDR("Values") = FormatNumber((Convert.ToDouble(dbValue(47)) * 0.1).ToString(), 1, TriState.True, TriState.False, TriState.False).ToString + " "
                myEquipmentDataSet1.Tables(0).Rows.Add(orgDR)

                orgDR = myEquipmentDataSet1.Tables(0).NewRow
                orgDR("Name") = "TempratureUpperLimit4"
                orgDR("Values") = FormatNumber((Convert.ToDouble(dbValue(48)) * 0.1).ToString(), 1, TriState.True, TriState.False, TriState.False).ToString + " "
                myEquipmentDataSet1.Tables(0).Rows.Add(orgDR)

                orgDR = myEquipmentDataSet1.Tables(0).NewRow
                orgDR("Name") = "LowerRange"
                orgDR("Values") = FormatNumber((Convert.ToDouble(dbValue(49)) * 0.1).ToString(), 1, TriState.True, TriState.False, TriState.False).ToString + " "
                myEquipmentDataSet1.Tables(0).Rows.Add(orgDR)

                orgDR = myEquipmentDataSet1.Tables(0).NewRow
                orgDR("Name") = "HigherRange"
                orgDR("Values") = FormatNumber((Convert.ToDouble(dbValue(50)) * 0.1).ToString(), 1, TriState.True, TriState.False, TriState.False).ToString + " "
                myEquipmentDataSet1.Tables(0).Rows.Add(orgDR)

                orgDR = myEquipmentDataSet1.Tables(0).NewRow
                orgDR("Name") = "NoOfCycles"
                orgDR("Values") = dbValue(51)
                myEquipmentDataSet1.Tables(0).Rows.Add(orgDR)

                'Sterilization 80 - 97
                orgDR = myEquipmentDataSet1.Tables(0).NewRow
                ' SetSCHSpeed, SetSCHTime and SterilizationSetTime go in as read. The three
                ' pressure values and SterilizationSetValue are in tenths.
                orgDR("Name") = "SetSCHSpeed"
                orgDR("Values") = dbValue(80)
                myEquipmentDataSet1.Tables(0).Rows.Add(orgDR)

                orgDR = myEquipmentDataSet1.Tables(0).NewRow
                orgDR("Name") = "SetMMhg"
                orgDR("Values") = FormatNumber((Convert.ToDouble(dbValue(83)) * 0.1).ToString(), 1, TriState.True, TriState.False, TriState.False).ToString + " "
                myEquipmentDataSet1.Tables(0).Rows.Add(orgDR)

                orgDR = myEquipmentDataSet1.Tables(0).NewRow
                orgDR("Name") = "SetLowMMhg"
                orgDR("Values") = FormatNumber((Convert.ToDouble(dbValue(84)) * 0.1).ToString(), 1, TriState.True, TriState.False, TriState.False).ToString + " "
                myEquipmentDataSet1.Tables(0).Rows.Add(orgDR)

                orgDR = myEquipmentDataSet1.Tables(0).NewRow
                orgDR("Name") = "SetHighMMhg"
                orgDR("Values") = FormatNumber((Convert.ToDouble(dbValue(85)) * 0.1).ToString(), 1, TriState.True, TriState.False, TriState.False).ToString + " "
                myEquipmentDataSet1.Tables(0).Rows.Add(orgDR)

                orgDR = myEquipmentDataSet1.Tables(0).NewRow
                orgDR("Name") = "SetSCHTime"
                orgDR("Values") = dbValue(90)
                myEquipmentDataSet1.Tables(0).Rows.Add(orgDR)

                orgDR = myEquipmentDataSet1.Tables(0).NewRow
                orgDR("Name") = "SterilizationSetValue"
                orgDR("Values") = FormatNumber((Convert.ToDouble(dbValue(94)) * 0.1).ToString(), 1, TriState.True, TriState.False, TriState.False).ToString + " "
                myEquipmentDataSet1.Tables(0).Rows.Add(orgDR)

                orgDR = myEquipmentDataSet1.Tables(0).NewRow
                orgDR("Name") = "SterilizationSetTime"
                orgDR("Values") = dbValue(97)
                myEquipmentDataSet1.Tables(0).Rows.Add(orgDR)

            ElseIf (intCode = 3) Then

                ' Block 3 reads 15 registers and uses indices 1 to 12, skipping 0, 3, 5 and 7. The
                ' gas values are in tenths, and the last three rows are stored as read.
                orgDR = myEquipmentDataSet1.Tables(0).NewRow
                orgDR("Name") = "CO2LowerLimit"
                orgDR("Values") = FormatNumber((Convert.ToDouble(dbValue(1)) * 0.1).ToString(), 1, TriState.True, TriState.False, TriState.False).ToString + " "
                myEquipmentDataSet1.Tables(0).Rows.Add(orgDR)

                orgDR = myEquipmentDataSet1.Tables(0).NewRow
                orgDR("Name") = "CO2HigherLimit"
                orgDR("Values") = FormatNumber((Convert.ToDouble(dbValue(2)) * 0.1).ToString(), 1, TriState.True, TriState.False, TriState.False).ToString + " "
                myEquipmentDataSet1.Tables(0).Rows.Add(orgDR)

                orgDR = myEquipmentDataSet1.Tables(0).NewRow
                orgDR("Name") = "CO2SetValue"
                orgDR("Values") = FormatNumber((Convert.ToDouble(dbValue(4)) * 0.1).ToString(), 1, TriState.True, TriState.False, TriState.False).ToString + " "
                myEquipmentDataSet1.Tables(0).Rows.Add(orgDR)

                orgDR = myEquipmentDataSet1.Tables(0).NewRow
                orgDR("Name") = "O2SetValue"
                orgDR("Values") = FormatNumber((Convert.ToDouble(dbValue(6)) * 0.1).ToString(), 1, TriState.True, TriState.False, TriState.False).ToString + " "
                myEquipmentDataSet1.Tables(0).Rows.Add(orgDR)

                orgDR = myEquipmentDataSet1.Tables(0).NewRow
                orgDR("Name") = "O2LowerLimit"
                orgDR("Values") = FormatNumber((Convert.ToDouble(dbValue(8)) * 0.1).ToString(), 1, TriState.True, TriState.False, TriState.False).ToString + " "
                myEquipmentDataSet1.Tables(0).Rows.Add(orgDR)

                orgDR = myEquipmentDataSet1.Tables(0).NewRow
                orgDR("Name") = "O2HigherLimit"
                orgDR("Values") = FormatNumber((Convert.ToDouble(dbValue(9)) * 0.1).ToString(), 1, TriState.True, TriState.False, TriState.False).ToString + " "
                myEquipmentDataSet1.Tables(0).Rows.Add(orgDR)

                orgDR = myEquipmentDataSet1.Tables(0).NewRow
                orgDR("Name") = "CO2HidePanel"
                orgDR("Values") = dbValue(10)
                myEquipmentDataSet1.Tables(0).Rows.Add(orgDR)

                orgDR = myEquipmentDataSet1.Tables(0).NewRow
                orgDR("Name") = "SetSCHLowAlarm"
                orgDR("Values") = dbValue(11)
                myEquipmentDataSet1.Tables(0).Rows.Add(orgDR)

                orgDR = myEquipmentDataSet1.Tables(0).NewRow
                orgDR("Name") = "SetSCHHighAlarm"
                orgDR("Values") = dbValue(12)
                myEquipmentDataSet1.Tables(0).Rows.Add(orgDR)
            ElseIf (intCode = 4) Then
                Dim strTempCooling As String = "0"
                Dim strHumidityCooling As String = "0"

                ' The first value of block 4 holds both cooling flags: 0 gives neither, 1
                ' temperature only, 2 humidity only and 3 both. Any other value, such as 7, leaves
                ' both at "0".
                If (dbValue(0).ToString = "0") Then
                    strTempCooling = "0"
                    strHumidityCooling = "0"
                ElseIf (dbValue(0).ToString = "1") Then
                    strTempCooling = "1"
                    strHumidityCooling = "0"
                ElseIf (dbValue(0).ToString = "2") Then
                    strTempCooling = "0"
                    strHumidityCooling = "1"
                ElseIf (dbValue(0).ToString = "3") Then
                    strTempCooling = "1"
                    strHumidityCooling = "1"
                End If

                orgDR = myEquipmentDataSet1.Tables(0).NewRow
                orgDR("Name") = "TempratureCooling"
                orgDR("Values") = strTempCooling
                myEquipmentDataSet1.Tables(0).Rows.Add(orgDR)

                orgDR = myEquipmentDataSet1.Tables(0).NewRow
                orgDR("Name") = "HumidityCooling"
                orgDR("Values") = strHumidityCooling
                myEquipmentDataSet1.Tables(0).Rows.Add(orgDR)

                orgDR = myEquipmentDataSet1.Tables(0).NewRow
                orgDR("Name") = "Version"
                ' Version is stored as read, and the four outer limits after it are in tenths.
                orgDR("Values") = dbValue(13)
                myEquipmentDataSet1.Tables(0).Rows.Add(orgDR)

                orgDR = myEquipmentDataSet1.Tables(0).NewRow
                orgDR("Name") = "TempratureLowerLowerLimit"
                orgDR("Values") = FormatNumber((Convert.ToDouble(dbValue(14)) * 0.1).ToString(), 1, TriState.True, TriState.False, TriState.False).ToString + " "
                myEquipmentDataSet1.Tables(0).Rows.Add(orgDR)

                orgDR = myEquipmentDataSet1.Tables(0).NewRow
                orgDR("Name") = "TempratureUpperUpperLimit"
                orgDR("Values") = FormatNumber((Convert.ToDouble(dbValue(15)) * 0.1).ToString(), 1, TriState.True, TriState.False, TriState.False).ToString + " "
                myEquipmentDataSet1.Tables(0).Rows.Add(orgDR)

                orgDR = myEquipmentDataSet1.Tables(0).NewRow
                orgDR("Name") = "HumidityLowerLowerLimit"
                orgDR("Values") = FormatNumber((Convert.ToDouble(dbValue(16)) * 0.1).ToString(), 1, TriState.True, TriState.False, TriState.False).ToString + " "
                myEquipmentDataSet1.Tables(0).Rows.Add(orgDR)

                orgDR = myEquipmentDataSet1.Tables(0).NewRow
                orgDR("Name") = "HumidityUpperUpperLimit"
                orgDR("Values") = FormatNumber((Convert.ToDouble(dbValue(17)) * 0.1).ToString(), 1, TriState.True, TriState.False, TriState.False).ToString + " "
                myEquipmentDataSet1.Tables(0).Rows.Add(orgDR)
            End If
            ' AcceptChanges marks every row, new or old, as Unchanged before the count check. The
            ' table handed to EquipmentMasterUpdate therefore carries no Added row states.
            myEquipmentDataSet1.Tables(0).AcceptChanges()

            ' The flush waits for at least 65 rows. A full chamber read reaches 62 after block 3
            ' and 69 after block 4, so it happens once block 4 is in. Adding or removing rows in
            ' any block changes this, and the threshold has to stay above the block 1–3 total and
            ' at or below the four-block total.
            If (myEquipmentDataSet1.Tables(0).Rows.Count < 65) Then
            Else
                ' EquipmentMasterUpdate receives the shared table itself, not a copy made here.
                ' Its result goes into the same myThreadEquipment field that the EI branch uses.
                myThreadEquipment = EquipmentMasterUpdate(myEquipmentDataSet1)

                ' The collected rows are cleared when the update returns rows. Otherwise they stay
                ' until the next chamber's block 1 clears them.
                If myThreadEquipment.Tables(0).Rows.Count > 0 Then

                    myEquipmentDataSet1.Clear()
                End If

            End If
        Catch ex As Exception
            ' Errors are logged rather than raised, so PollService goes on to the next block read
            ' without learning that this one failed.
            WriteErrorLogFile(ex.ToString, "EquipmentDetails")
            If myEquipmentDataSet1 IsNot Nothing Then
                myEquipmentDataSet1.Dispose()
            End If
        End Try
    End Function
    ''' <summary>
    ''' Never returns: it sleeps five hours (TimeSpan(5, 0, 0)), calls RestartService and repeats,
    ''' so the first restart comes five hours after the call. It must run on its own thread.
    ''' Exceptions from the sleep or RestartService are logged under ServiceManage and the loop
    ''' continues.
    ''' </summary>
    Public Sub ServiceManage()
        While (True)
            Try

                Threading.Thread.Sleep(New TimeSpan(5, 0, 0))
                RestartService()

            Catch ex As Exception
                WriteErrorLogFile(ex.Message, "ServiceManage")
            End Try
        End While
    End Sub
End Class
