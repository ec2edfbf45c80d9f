' Polls one piece of equipment over Modbus for live readings, I/O status and running hours, and
' keeps each result set in a per-equipment XML file under strStartupPath. The code treats a chksum
' left as Nothing after a read as a failed read. It also sets the device clock through Modbus
' register writes. Separately, it drives a biometric terminal over TCP: each call connects, sends
' one checksummed ASCII line, waits, reads one reply and returns True only when that reply is
' non-empty. The polling code depends on shared state: myLocalDataRow, myDataSet, objClsModbus and
' RealTimeFlag.
Imports System.IO.Ports
Imports System.Threading
Imports System.Xml
Imports System.Data.SqlClient
Imports System.Net
Imports System.Net.Sockets
Imports System.Net.Mail
Imports System.Text
Imports System.Messaging
Partial Public Class clsPollEquipment

    Private Sub GetRealTimeValue()
        ' Created before the Try so the Finally block can dispose it whichever stage fails.
        Dim DsReadRealTime As New DataSet
        Try
            Dim chksum As Byte()
            ' The same start marker goes to both the error log and the status log, so a hang can
            ' be located from either file.
            WriteErrorLogFile("RealTimeData Start" & TranslateDateTime(DateTime.Now) & "" & myLocalDataRow("EquipmentId"), "RealTimeData")
            WriteLogFileStatus("RealTimeData Start" & TranslateDateTime(DateTime.Now) & "" & myLocalDataRow("EquipmentId"), "RealTimeData")
            Delay(0.6)
            ' This first read gates the whole real-time stage. If it fails, the stage is skipped
            ' without any diagnosis entry, unlike the I/O and running-hours stages below.
            objClsModbus.ReadHoldingRegister(myLocalDataRow("EquipmentMasterId").ToString, 1, 13, myLocalDataRow("ActiveChannel").ToString, chksum)
            WriteErrorLogFile("objClsModbus.ReadHoldingRegister" & myLocalDataRow("EquipmentId"), "RealTimeData")
            If chksum Is Nothing Then
            Else
                ' A successful read marks the equipment online in both the status XML and the
                ' system diagnosis, before any file work happens.
                EquipmentStatusXML("StatusOnline", "Online", myLocalDataRow("EquipmentMasterId").ToString)
                UpdateSystemDiagnosis("StatusOnline", "Online", myLocalDataRow("EquipmentMasterId").ToString)
                UpdateSystemDiagnosis("ServiceStatus", "COMMUNICATION SUCCESSFULL ON " & DateTime.Now.ToString("yyyy-MM-dd HH:mm:ss").ToString & "", myLocalDataRow("EquipmentMasterId").ToString)

                ' The file path comes from row 0 of myDataSet's first table, while logs and
                ' diagnosis use myLocalDataRow. On the first poll the file is only created and no
                ' values are written; values are filled from the next poll. CreateRealTimeXml
                ' signals success with an empty string, and any text it returns is treated as an
                ' error.
                If Not System.IO.File.Exists(strStartupPath + "\REALTIME\" + myDataSet.Tables(0).Rows(0).Item("EquipmentMasterId").ToString + "_RealTime" + ".xml") Then
                    Dim StrStatus As String = String.Empty
                    StrStatus = CreateRealTimeXml(myDataSet)
                    If Not StrStatus = String.Empty Then
                        UpdateSystemDiagnosis("RealTime", "REAL TIME FILE CREATION ERROR " & DateTime.Now.ToString("yyyy-MM-dd HH:mm:ss").ToString & "", myLocalDataRow("EquipmentMasterId").ToString)
                    End If

                Else
                    ' Loads the existing file so RealTimeTemp can update it together with the
                    ' decoded reply from GetDataValue.
                    DsReadRealTime.ReadXml(strStartupPath + "\REALTIME\" + myDataSet.Tables(0).Rows(0).Item("EquipmentMasterId").ToString + "_RealTime" + ".xml")
                    If Not DsReadRealTime Is Nothing Then
                        RealTimeTemp(DsReadRealTime, myDataSet, GetDataValue(chksum))
                        ' Only groups DC, HC, PSH and CO2 get a second read, whose reply goes to
                        ' RealTimeTempHumid with 0. VB's Or evaluates every comparison, which is
                        ' harmless here because they only read the row.
                        If myLocalDataRow("EquipmentTypeGroup") = "DC" Or myLocalDataRow("EquipmentTypeGroup") = "HC" Or myLocalDataRow("EquipmentTypeGroup") = "PSH" Or myLocalDataRow("EquipmentTypeGroup") = "CO2" Then
                            objClsModbus.ReadHoldingRegister(myLocalDataRow("EquipmentMasterId"), 2, 34, myLocalDataRow("ActiveChannel").ToString, chksum)
                            RealTimeTempHumid(DsReadRealTime, myDataSet, GetDataValue(chksum), 0)
                        End If

                        'IF MSMQACTIVE IN GIVEN IN CONFIG FILE THEN SEND TO MSMQ
                        If RealTimeFlag Then
                            ' The file is queued once and the flag is cleared, so it is sent again
                            ' only after something else sets RealTimeFlag back to True.
                            MSMQ(myDataSet.Tables(0).Rows(0).Item("EquipmentMasterId").ToString & "_RealTime" & ".xml", strStartupPath + "\REALTIME\" + myDataSet.Tables(0).Rows(0).Item("EquipmentMasterId").ToString + "_RealTime" + ".xml", "REALTIME", myLocalDataRow("EquipmentMasterId").ToString)
                            RealTimeFlag = False
                        End If
                    End If
                End If
            End If


            ' The I/O stage runs whatever the real-time stage did, and this read overwrites
            ' chksum. Its failures are still logged under the "RealTime" diagnosis key.
            WriteLogFileStatus("IOStatus Start" & TranslateDateTime(DateTime.Now) & "" & myLocalDataRow("EquipmentId"), "IOStatus")
            objClsModbus.ReadHoldingRegister(myLocalDataRow("EquipmentMasterId"), 3, 85, 2, chksum)
            If chksum Is Nothing Then
                '------------------------UPDATING SYSTEM DIAGNOSIS--------------
                UpdateSystemDiagnosis("RealTime", "UN ABLE TO READ IOSTATUS DATA " & DateTime.Now.ToString("yyyy-MM-dd HH:mm:ss").ToString & "", myLocalDataRow("EquipmentMasterId").ToString)
            Else
                ' This follows the same create-first pattern as the real-time file: a missing file
                ' is built this cycle and filled on later polls.
                If Not System.IO.File.Exists(strStartupPath + "\IOSTATUS\" + myDataSet.Tables(0).Rows(0).Item("EquipmentMasterId").ToString + "_IOStatus" + ".xml") Then
                    Dim StrStatus As String = String.Empty
                    StrStatus = CreateIOStatusXml(myDataSet, IOStatusDataSet)
                    If Not StrStatus = String.Empty Then
                        UpdateSystemDiagnosis("RealTime", "IOSTATUS FILE CREATION ERROR " & DateTime.Now.ToString("yyyy-MM-dd HH:mm:ss").ToString & "", myLocalDataRow("EquipmentMasterId").ToString)
                    End If
                Else
                    ' The second argument tags which register block is being passed. Block "0" is
                    ' handled for every group, and the group then selects extra blocks: TC, LO and
                    ' VO give "1" to "3", PS and PSH give "4", and SHC gives "5" and "6". Any
                    ' other group stops after "0".
                    IoStatus(chksum, "0")
                    If myLocalDataRow("EquipmentTypeGroup") = "TC" Or myLocalDataRow("EquipmentTypeGroup") = "LO" Or myLocalDataRow("EquipmentTypeGroup") = "VO" Then
                        objClsModbus.ReadHoldingRegister(myLocalDataRow("EquipmentMasterId"), 3, 4, 3, chksum)
                        IoStatus(chksum, "1")
                        objClsModbus.ReadHoldingRegister(myLocalDataRow("EquipmentMasterId"), 3, 119, 4, chksum)
                        IoStatus(chksum, "2")
                        objClsModbus.ReadHoldingRegister(myLocalDataRow("EquipmentMasterId"), 3, 86, 2, chksum)
                        IoStatus(chksum, "3")
                    ElseIf myLocalDataRow("EquipmentTypeGroup") = "PS" Or myLocalDataRow("EquipmentTypeGroup") = "PSH" Then
                        objClsModbus.ReadHoldingRegister(myLocalDataRow("EquipmentMasterId"), 3, 47, 7, chksum)
                        IoStatus(chksum, "4")
                    ElseIf myLocalDataRow("EquipmentTypeGroup") = "SHC" Then
                        objClsModbus.ReadHoldingRegister(myLocalDataRow("EquipmentMasterId"), 3, 181, 13, chksum)
                        IoStatus(chksum, "5")
                        objClsModbus.ReadHoldingRegister(myLocalDataRow("EquipmentMasterId"), 3, 213, 1, chksum)
                        IoStatus(chksum, "6")
                    End If
                End If

            End If


            ' The running-hours stage follows the same pattern: diagnosis on a failed read, file
            ' creation when the file is missing, otherwise RunningHours decodes the reply.
            WriteLogFileStatus("RunningHours Start" & TranslateDateTime(DateTime.Now) & "" & myLocalDataRow("EquipmentId"), "RunningHours")
            objClsModbus.ReadHoldingRegister(myLocalDataRow("EquipmentMasterId"), 4, 76, 11, chksum)
            If chksum Is Nothing Then
                'UPDATING SYSTEM DIAGNOSIS
                UpdateSystemDiagnosis("RealTime", "UN ABLE TO READ RUNNING HOURS DATA " & DateTime.Now.ToString("yyyy-MM-dd HH:mm:ss").ToString & "", myLocalDataRow("EquipmentMasterId").ToString)
            Else
                If Not System.IO.File.Exists(strStartupPath + "\RUNNINGHOURS\" + myDataSet.Tables(0).Rows(0).Item("EquipmentMasterId").ToString + "_RUNNINGHOURS" + ".xml") Then
                    Dim StrStatus As String = String.Empty
                    StrStatus = CreateRunningHoursXml(myDataSet)
                    If Not StrStatus = String.Empty Then
                        UpdateSystemDiagnosis("RealTime", "RUNNING HOURS FILE CREATION ERROR " & DateTime.Now.ToString("yyyy-MM-dd HH:mm:ss").ToString & "", myLocalDataRow("EquipmentMasterId").ToString)
                    End If
                Else
                    RunningHours(chksum)
                End If
            End If

        Catch ex As Exception
            ' An exception in any stage skips all later stages for this poll. The diagnosis
            ' records only the time, and the full exception goes to the error log.
            UpdateSystemDiagnosis("RealTime", "REAL TIME ERROR AT " & DateTime.Now.ToString("yyyy-MM-dd HH:mm:ss").ToString & "", myLocalDataRow("EquipmentMasterId").ToString)
            WriteErrorLogFile(ex.ToString(), "GetRealTimeValues")
        Finally
            If Not DsReadRealTime Is Nothing Then
                DsReadRealTime.Dispose()
            End If
        End Try

    End Sub

    ''' <summary>
    ''' Sets the terminal clock. It connects to StrBioIPAddress on port szPort with a 5 second
    ''' limit, sends a "$1LK" line with the current time, and returns True when the terminal answers
    ''' with anything. Every failure path, including a bad IP or port string, returns False.
    ''' </summary>
    Public Function BiometricUpdateRTC(ByVal StrBioIPAddress As String) As Boolean
        Dim retVal As Boolean = False
        Dim clientSocket As Socket = New Socket(Sockets.AddressFamily.InterNetwork, Sockets.SocketType.Stream, Sockets.ProtocolType.Tcp)
        Try
            Dim strBioIP As String
            strBioIP = StrBioIPAddress
            Dim port As Int32
            ' szPort is parsed as a base-10 Int16, so a value above 32767 throws here and ends in
            ' the outer Catch with False.
            port = Convert.ToInt16(szPort, 10)
            Dim IP As System.Net.IPAddress
            IP = IPAddress.Parse(strBioIP)
            Dim iep As New IPEndPoint(IP, port)

            Dim result As IAsyncResult = clientSocket.BeginConnect(iep.Address, iep.Port, Nothing, Nothing)
            ' Waits at most 5000 ms for the connect to finish. If it does not finish, the socket
            ' is closed and False is returned without sending anything.
            Dim success As Boolean = result.AsyncWaitHandle.WaitOne(5000, True)
            If success Then
                'connection success
                Try
                    'clientSocket is your System.Net.Sockets.Socket
                    Dim command = ("$1LK,1," & Make2DigitString((DateTime.Now.Hour).ToString) & "," & Make2DigitString((DateTime.Now.Minute).ToString) & "," & Make2DigitString((DateTime.Now.Second).ToString) & "," & Make2DigitString((DateTime.Now.Day).ToString) & "," & Make2DigitString((DateTime.Now.Month).ToString) & "," & Make2DigitString(Mid(DateTime.Now.Year.ToString, 3)) & "," & Make2DigitString(CInt(DateTime.Now.DayOfWeek).ToString) & "," & GetCRCCheksum("$1LK,1," & Make2DigitString((DateTime.Now.Hour).ToString) & "," & Make2DigitString((DateTime.Now.Minute).ToString) & "," & Make2DigitString((DateTime.Now.Second).ToString) & "," & Make2DigitString((DateTime.Now.Day).ToString) & "," & Make2DigitString((DateTime.Now.Month).ToString) & "," & Make2DigitString(Mid(DateTime.Now.Year.ToString, 3)) & "," & Make2DigitString(CInt(DateTime.Now.DayOfWeek).ToString) & ",") & "," & Environment.NewLine)
                    ' ASCII encoding replaces any non-ASCII character with "?", and the checksum
                    ' was computed on the unencoded text.
                    Dim encodedTypeCommand As Byte() = System.Text.Encoding.ASCII.GetBytes(command.ToString())
                    clientSocket.Send(encodedTypeCommand)

                    ' The fixed 1 second pause gives the terminal time to answer before a single
                    ' Receive. Only up to 1024 bytes that have arrived by then, or the first chunk
                    ' after, are read.
                    Threading.Thread.Sleep(1000)
                    Dim dataBuffer(1023) As Byte
                    Dim dataLength As Integer = clientSocket.Receive(dataBuffer)
                    ' The upper bound dataLength - 1 gives exactly dataLength chars, which is
                    ' enough because UTF-8 never yields more chars than bytes. If the peer closes
                    ' and Receive returns 0, the array is empty, strData is empty and the result
                    ' stays False.
                    Dim charBuffer(dataLength - 1) As Char
                    Dim decoder As Decoder = Encoding.UTF8.GetDecoder()
                    Dim charCount As Integer = decoder.GetChars(dataBuffer, 0, dataLength, _
                                                                    charBuffer, 0)
                    Dim strData As String = New String(charBuffer)

                    ' Any non-empty reply counts as success; the reply content is not inspected.
                    If Not strData = String.Empty Then
                        retVal = True
                    End If

                    clientSocket.Close()
                Catch er1 As SocketException
                    retVal = False
                    clientSocket.Close()
                End Try
            Else
                retVal = False
                'no connection
                clientSocket.Close()
            End If




        Catch ex As Exception
            retVal = False
            clientSocket.Close()
        Finally
            ' Dispose runs even after Close on every path, so each call leaves no open socket.
            If Not clientSocket Is Nothing Then
                clientSocket.Dispose()
            End If
        End Try
        Return retVal
    End Function

    ''' <summary>
    ''' Registers a card number and user name on the terminal, using the same connect, send, wait
    ''' and read exchange as BiometricUpdateRTC.
    ''' </summary>
    Public Function BiometricUpdateUser(ByVal StrBioIPAddress As String, ByVal strUserName As String, ByVal strCardNo As String) As Boolean
        Dim retVal As Boolean = False
        Dim clientSocket As Socket = New Socket(Sockets.AddressFamily.InterNetwork, Sockets.SocketType.Stream, Sockets.ProtocolType.Tcp)
        Try
            Dim strBioIP As String
            strBioIP = StrBioIPAddress
            Dim port As Int32
            port = Convert.ToInt16(szPort, 10)
            Dim IP As System.Net.IPAddress
            IP = IPAddress.Parse(strBioIP)
            Dim iep As New IPEndPoint(IP, port)

            Dim result As IAsyncResult = clientSocket.BeginConnect(iep.Address, iep.Port, Nothing, Nothing)
            Dim success As Boolean = result.AsyncWaitHandle.WaitOne(5000, True)
            If success Then
                'connection success
                Try
                    'clientSocket is your System.Net.Sockets.Socket
                    Dim command = ("$1LG,11," & strCardNo & "," & strUserName & "," & GetCRCCheksum("$1LG,11," & strCardNo & "," & strUserName & ",") & "," & Environment.NewLine)
                    Dim encodedTypeCommand As Byte() = System.Text.Encoding.ASCII.GetBytes(command.ToString())
                    clientSocket.Send(encodedTypeCommand)

                    Threading.Thread.Sleep(1000)
                    Dim dataBuffer(1023) As Byte
                    ' Receive blocks until data arrives or the peer closes. A zero-length read
                    ' leads to an empty string and False.
                    Dim dataLength As Integer = clientSocket.Receive(dataBuffer)
                    Dim charBuffer(dataLength - 1) As Char
                    Dim decoder As Decoder = Encoding.UTF8.GetDecoder()
                    Dim charCount As Integer = decoder.GetChars(dataBuffer, 0, dataLength, _
                                                                    charBuffer, 0)
                    Dim strData As String = New String(charBuffer)

                    If Not strData = String.Empty Then
                        retVal = True
                    End If

                    clientSocket.Close()
                Catch er1 As SocketException
                    retVal = False
                    clientSocket.Close()
                End Try
            Else
                retVal = False
                'no connection
                clientSocket.Close()
            End If
        Catch ex As Exception
            retVal = False
            clientSocket.Close()
        Finally
            If Not clientSocket Is Nothing Then
                clientSocket.Dispose()
            End If
        End Try
        Return retVal
    End Function

    ''' <summary>
    ''' Sets the terminal banner using two commands over one connection: a "$1Lu,07,1," command
    ''' first, then a "$1Lo,1,00," command carrying the banner text.
    ''' </summary>
    Public Function BiometricUpdateBanner(ByVal StrBioIPAddress As String, ByVal strBannerName As String) As Boolean
        Dim retVal As Boolean = False
        Dim clientSocket As Socket = New Socket(Sockets.AddressFamily.InterNetwork, Sockets.SocketType.Stream, Sockets.ProtocolType.Tcp)
        Try
            Dim strBioIP As String
            strBioIP = StrBioIPAddress
            Dim port As Int32
            port = Convert.ToInt16(szPort, 10)
            Dim IP As System.Net.IPAddress
            IP = IPAddress.Parse(strBioIP)
            Dim iep As New IPEndPoint(IP, port)

            Dim result As IAsyncResult = clientSocket.BeginConnect(iep.Address, iep.Port, Nothing, Nothing)
            Dim success As Boolean = result.AsyncWaitHandle.WaitOne(5000, True)
            If success Then
                'connection success
                Try
                    'clientSocket is your System.Net.Sockets.Socket
                    Try
                        ' The first command has no variable part, so its checksum input is the
                        ' same on every call.
                        Dim command1 = ("$1Lu,07,1," & GetCRCCheksum("$1Lu,07,1,") & "," & Environment.NewLine)
                        Dim encodedTypeCommand1 As Byte() = System.Text.Encoding.ASCII.GetBytes(command1.ToString())
                        clientSocket.Send(encodedTypeCommand1)

                        Threading.Thread.Sleep(1000)
                        Dim dataBuffer1(1023) As Byte
                        Dim dataLength1 As Integer = clientSocket.Receive(dataBuffer1)
                        Dim charBuffer1(dataLength1 - 1) As Char
                        Dim decoder1 As Decoder = Encoding.UTF8.GetDecoder()
                        Dim charCount1 As Integer = decoder1.GetChars(dataBuffer1, 0, dataLength1, _
                                                                        charBuffer1, 0)
                        Dim strData1 As String = New String(charBuffer1)

                        If Not strData1 = String.Empty Then
                            retVal = True
                        End If
                    Catch ex1 As Exception
                        ' A failure on the first command exits at once with False. The outer
                        ' Finally still disposes the socket.
                        retVal = False
                        clientSocket.Close()
                        Exit Function
                    End Try
                    ' Resetting here makes the returned value depend only on the reply to the
                    ' second command.
                    retVal = False

                    Try
                        ' The banner text is inserted unescaped between fixed fields, and the
                        ' checksum covers everything up to and including its trailing comma.
                        Dim command = ("$1Lo,1,00," & strBannerName & "," & GetCRCCheksum("$1Lo,1,00," & strBannerName & ",") & "," & Environment.NewLine)
                        Dim encodedTypeCommand As Byte() = System.Text.Encoding.ASCII.GetBytes(command.ToString())
                        clientSocket.Send(encodedTypeCommand)

                        Threading.Thread.Sleep(1000)
                        Dim dataBuffer(1023) As Byte
                        Dim dataLength As Integer = clientSocket.Receive(dataBuffer)
                        Dim charBuffer(dataLength - 1) As Char
                        Dim decoder As Decoder = Encoding.UTF8.GetDecoder()
                        Dim charCount As Integer = decoder.GetChars(dataBuffer, 0, dataLength, _
                                                                        charBuffer, 0)
                        Dim strData As String = New String(charBuffer)

                        If Not strData = String.Empty Then
                            retVal = True
                        End If
                    Catch ex1 As Exception
                        retVal = False
                        clientSocket.Close()
                        ' Exit Function here still runs the outer Finally, so the socket is
                        ' disposed before False is returned.
                        Exit Function
                    End Try

                    clientSocket.Close()
                Catch er1 As SocketException
                    retVal = False
                    clientSocket.Close()
                End Try
            Else
                retVal = False
                'no connection
                clientSocket.Close()
            End If
        Catch ex As Exception
            retVal = False
            clientSocket.Close()
        Finally
            If Not clientSocket Is Nothing Then
                clientSocket.Dispose()
            End If
        End Try
        Return retVal
    End Function

    ''' <summary>
    ''' Shows a user name on the terminal display with a single "$1Lu,11," command, following the
    ''' same connect, send, wait and read exchange as the other biometric calls.
    ''' </summary>
    Public Function BiometricDisplayUserName(ByVal StrBioIPAddress As String, ByVal strDisplayUserName As String) As Boolean
        Dim retVal As Boolean = False
        Dim clientSocket As Socket = New Socket(Sockets.AddressFamily.InterNetwork, Sockets.SocketType.Stream, Sockets.ProtocolType.Tcp)
        Try
            Dim strBioIP As String
            strBioIP = StrBioIPAddress
            Dim port As Int32
            port = Convert.ToInt16(szPort, 10)
            Dim IP As System.Net.IPAddress
            IP = IPAddress.Parse(strBioIP)
            Dim iep As New IPEndPoint(IP, port)

            Dim result As IAsyncResult = clientSocket.BeginConnect(iep.Address, iep.Port, Nothing, Nothing)
            Dim success As Boolean = result.AsyncWaitHandle.WaitOne(5000, True)
            If success Then
                'connection success
                Try
                    'clientSocket is your System.Net.Sockets.Socket
                    Dim command = ("$1Lu,11," & strDisplayUserName & "," & GetCRCCheksum("$1Lu,11," & strDisplayUserName & ",") & "," & Environment.NewLine)
                    Dim encodedTypeCommand As Byte() = System.Text.Encoding.ASCII.GetBytes(command.ToString())
                    clientSocket.Send(encodedTypeCommand)

                    Threading.Thread.Sleep(1000)
                    Dim dataBuffer(1023) As Byte
                    Dim dataLength As Integer = clientSocket.Receive(dataBuffer)
                    Dim charBuffer(dataLength - 1) As Char
                    Dim decoder As Decoder = Encoding.UTF8.GetDecoder()
                    Dim charCount As Integer = decoder.GetChars(dataBuffer, 0, dataLength, _
                                                                    charBuffer, 0)
                    Dim strData As String = New String(charBuffer)

                    ' As with the other terminal calls, any reply text at all is taken as
                    ' acceptance.
                    If Not strData = String.Empty Then
                        retVal = True
                    End If

                    clientSocket.Close()
                Catch er1 As SocketException
                    retVal = False
                    clientSocket.Close()
                End Try
            Else
                retVal = False
                'no connection
                clientSocket.Close()
            End If
        Catch ex As Exception
            retVal = False
            clientSocket.Close()
        Finally
            If Not clientSocket Is Nothing Then
                clientSocket.Dispose()
            End If
        End Try
        Return retVal
    End Function

    ''' <summary>
    ''' Sets the equipment clock over Modbus. It packs six 16-bit values into 12 bytes, writes them
    ''' starting at register 130, records the outcome in the equipment XML, then writes value 1 to
    ''' register 136.
    ''' </summary>
    Public Sub RTC(ByVal ID As String)
        Try
            WriteLogFileStatus("RTC Request start" & TranslateDateTime(DateTime.Now) & "" & myLocalDataRow("EquipmentId"), "RTC")
            ' The buffer holds second, minute, hour, day, month and year in that order, each as
            ' two bytes.
            Dim toSend As Byte() = New Byte(11) {} 'Allocate 12 Bytes
            Dim toSendValue As Byte()
            Dim chksum As Byte()
            ' HostToNetworkOrder plus GetBytes gives big-endian bytes for 1, which are 00 01, as
            ' used by the single-register write at the end.
            Dim toSent As Byte() = BitConverter.GetBytes(IPAddress.HostToNetworkOrder(CShort(1)))


            intWriteValues = Make2DigitString(Date.Now.Second.ToString) 'SECOND
            ' Make2DigitString gives text such as "09", and CShort turns it back into 9. After the
            ' byte swap, GetBytes yields 00 09, high byte first, as Modbus registers expect.
            toSendValue = BitConverter.GetBytes(IPAddress.HostToNetworkOrder(CShort(intWriteValues)))
            toSend(0) = toSendValue(0)
            toSend(1) = toSendValue(1)
            intWriteValues = Make2DigitString(Date.Now.Minute.ToString) 'MINUTE
            toSendValue = BitConverter.GetBytes(IPAddress.HostToNetworkOrder(CShort(intWriteValues)))
            toSend(2) = toSendValue(0)
            toSend(3) = toSendValue(1)
            ' Hour is passed as an Integer rather than a string, and VB converts it implicitly
            ' before CShort.
            intWriteValues = Make2DigitString(Date.Now.Hour) 'HOUR
            toSendValue = BitConverter.GetBytes(IPAddress.HostToNetworkOrder(CShort(intWriteValues)))
            toSend(4) = toSendValue(0)
            toSend(5) = toSendValue(1)

            intWriteValues = Make2DigitString(Date.Now.Day.ToString)
            toSendValue = BitConverter.GetBytes(IPAddress.HostToNetworkOrder(CShort(intWriteValues)))
            toSend(6) = toSendValue(0)
            toSend(7) = toSendValue(1)
            intWriteValues = Make2DigitString(Date.Now.Month.ToString)
            toSendValue = BitConverter.GetBytes(IPAddress.HostToNetworkOrder(CShort(intWriteValues)))

            toSend(8) = toSendValue(0)
            toSend(9) = toSendValue(1)

            ' The full four-digit year is sent, unlike the two-digit year in the terminal command.
            toSendValue = BitConverter.GetBytes(IPAddress.HostToNetworkOrder(CShort(Date.Now.Year)))
            toSend(10) = toSendValue(0)
            toSend(11) = toSendValue(1)


            ' chksum is pre-sized before each write, and the code still checks afterwards whether
            ' the call left it as Nothing.
            chksum = New Byte(5) {}

            objClsModbus.WriteMultipleRegister(ID, 1, 130, toSend, chksum)

            ' The status saved under "RTC" reflects only this multi-register write.
            If chksum Is Nothing Then
                UpdateEquipmentXML(ID, "RTC", "FAILED", "RTC FAILED DUE TO READ ERROR FROM DEVICE")
            Else
                UpdateEquipmentXML(ID, "RTC", "DONE", "")
            End If
            ' The 250 ms pause separates the time write from the following single-register write.
            Thread.Sleep(250)
            chksum = New Byte(1) {}
            ' The outcome of this write is not recorded.
            objClsModbus.WriteSingleRegister(ID, 1, 136, toSent, chksum)
        Catch ex As Exception
            WriteErrorLogFile(ex.ToString(), "RTC")
        End Try
    End Sub
End Class
