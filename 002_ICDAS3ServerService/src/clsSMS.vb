Imports System.IO.Ports
Imports System.Threading

''' <summary>
''' Sends text-mode SMS through a GSM modem on a serial port with AT commands.
''' </summary>
Public Class clsSMS

    Public Function OpenPort(ByVal strPortName As String, ByVal intBaudRate As Integer, ByVal intDataBits As Integer, ByVal intReadTimeout As Integer, ByVal intWriteTimeout As Integer) As SerialPort
        Dim port As New SerialPort()
        Try
            port.PortName = strPortName
            port.BaudRate = intBaudRate
            port.DataBits = intDataBits
            port.StopBits = StopBits.One
            port.Parity = Parity.None
            port.ReadTimeout = intReadTimeout
            port.WriteTimeout = intWriteTimeout
            port.Encoding = System.Text.Encoding.GetEncoding("iso-8859-1")
            port.Open()
            port.DtrEnable = True
            port.RtsEnable = True
            Return port
        Catch ex As Exception
            WriteErrorLogFile(ex.Message, "OpenPort")
            Return Nothing
        End Try
    End Function

    Public Sub ClosePort(ByVal port As SerialPort)
        Try
            port.Close()
            port.Dispose()
        Catch ex As Exception
            WriteErrorLogFile(ex.Message, "ClosePort")
        End Try
    End Sub

    ''' <summary>
    ''' Returns "" when the modem accepted the message, else the error text.
    ''' </summary>
    Public Function sendMsg(ByVal port As SerialPort, ByVal strMobileNo As String, ByVal strMessage As String) As String
        Try
            port.DiscardInBuffer()
            Dim strReply As String = ExecCommand(port, "AT", "OK")
            If strReply <> "" Then Return strReply
            strReply = ExecCommand(port, "AT+CMGF=1", "OK")
            If strReply <> "" Then Return strReply
            strReply = ExecCommand(port, "AT+CMGS=""" & strMobileNo & """", ">")
            If strReply <> "" Then Return strReply
            Return ExecCommand(port, strMessage & Chr(26), "OK", "")
        Catch ex As Exception
            Return ex.Message
        End Try
    End Function

    ''' <summary>
    ''' Writes one command and reads until the expected answer, an ERROR or a silent period of
    ''' five read timeouts; returns "" on the expected answer, else what the modem said.
    ''' </summary>
    Private Function ExecCommand(ByVal port As SerialPort, ByVal strCommand As String, ByVal strExpected As String, Optional ByVal strEnd As String = vbCr) As String
        port.Write(strCommand & strEnd)
        Dim strBuffer As String = ""
        Dim intIdle As Integer = 0
        Do While intIdle < 5 * 10
            Dim strRead As String = port.ReadExisting()
            If strRead <> "" Then
                strBuffer &= strRead
                intIdle = 0
                If strBuffer.Contains(strExpected) Then Return ""
                If strBuffer.Contains("ERROR") Then Return strBuffer.Trim()
            Else
                intIdle += 1
                Thread.Sleep(Math.Max(port.ReadTimeout, 10) \ 10)
            End If
        Loop
        Return "No answer from modem to " & strCommand.Trim(Chr(26)) & ": " & strBuffer.Trim()
    End Function
End Class

Namespace SMSapplication
    ''' <summary>
    ''' Holds the SMS options; the service only creates it.
    ''' </summary>
    Public Class clsOptionSMS
    End Class
End Namespace
