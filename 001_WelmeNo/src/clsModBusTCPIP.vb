Imports System.Net.Sockets
Imports System.Net
Imports System
Public Class clsModBusTCPIP

    Private Const fctReadCoil As Byte = 1
    Private Const fctReadDiscreteInputs As Byte = 2
    Private Const fctReadHoldingRegister As Byte = 3
    Private Const fctReadInputRegister As Byte = 4
    Private Const fctWriteSingleCoil As Byte = 5
    Private Const fctWriteSingleRegister As Byte = 6
    Private Const fctWriteMultipleCoils As Byte = 15
    Private Const fctWriteMultipleRegister As Byte = 16
    Private blnSocketConnection As Boolean
    Private IsSocketConnectionSuccessful As Boolean = False
    Private write_data() As Byte ' transmitted array
    Public socServer As Socket
    Public remoteIPAddress As IPAddress
    Public remoteEndPoint As IPEndPoint
    Private IsConnectionSuccessful As Boolean = False

    Public Function ReadRegister_bak(ByVal intDeviceId As Integer, ByVal intStartAddress As Integer, ByVal intLength As Integer) As Byte()
        'write_data(data) is received and results are written in holding register values and in integer array elements

        Try

            write_data = CreateReadHeader(intDeviceId, intStartAddress, intLength, fctReadHoldingRegister)
            socServer.ReceiveTimeout = 30000
            socServer.Send(write_data)

            Try
                Dim Rx_Data((write_data.Length - 2 + ((intLength - 1) * 2)) + 1 - 1) As Byte
                Dim RX_Length As Int32
                RX_Length = socServer.Receive(Rx_Data)

                ReadRegister_bak = Rx_Data

            Catch ex As Exception

            End Try

        Catch ex As Exception

        End Try

    End Function

    Public Function ReadRegister(ByVal intDeviceId As Int64, ByVal intStartAddress As Int64, ByVal intLength As Int64) As Int64()
        'write_data(data) is received and results are written in holding register values and in integer array elements
        Try
            write_data = CreateReadHeader(intDeviceId, intStartAddress, intLength, fctReadHoldingRegister)
            socServer.ReceiveTimeout = 30000
            socServer.Send(write_data)
            Try
                Dim temp As Int32
                Dim temp1 As Int32
                Dim temp3() As Int64
                blnReadResponse = False
                Dim Rx_Data((write_data.Length - 2 + ((intLength - 1) * 2)) + 1 - 1) As Byte
                Dim RX_Length As Int32
                Dim RX_Count As Int32
                Do While RX_Length < Rx_Data.Length
                    RX_Count = socServer.Receive(Rx_Data, RX_Length, Rx_Data.Length - RX_Length, SocketFlags.None)
                    If RX_Count = 0 Then Throw New SocketException(CInt(SocketError.ConnectionReset))
                    RX_Length += RX_Count
                    If RX_Length >= 9 AndAlso (Rx_Data(7) And &H80) <> 0 Then Throw New SocketException(CInt(SocketError.ProtocolNotSupported))
                Loop
                If Rx_Data.Length > 0 Then
                    If (Rx_Data(6) = intDeviceId) Then blnReadResponse = True
                End If
                ReDim temp3(((UBound(Rx_Data) - 8) / 2) - 1)
                temp1 = 9
                For temp = 0 To (UBound(Rx_Data) - 8) / 2 - 1
                    temp3(temp) = GetRegisterValue(Rx_Data(temp1), Rx_Data(temp1 + 1))
                    temp1 = temp1 + 2
                Next
                ReadRegister = temp3

            Catch ex As Exception

            End Try
        Catch ex As Exception
        End Try
    End Function

    Private Function CreateReadHeader(ByVal id As Int64, ByVal startAddress As Int64, ByVal [length] As Int64, ByVal [function] As Byte) As Byte()
        'Array Length 12 is supplied, which is equal for Read and Write
        Dim data(11) As Byte
        'Transaction identifier - can be Byte anything
        Dim array As Byte()

        array = BitConverter.GetBytes(CShort(id))
        data(0) = array(0)
        data(1) = array(1)

        'Protocol identifier - always 0
        data(2) = 0
        data(3) = 0

        'Length will be number of remaining bytes in the packet
        data(4) = 0
        data(5) = 6

        'Unit identifier
        data(6) = CByte(id)

        'The function code (1 byte)
        data(7) = [function]

        'The field data (n bytes)
        '2 bytes: Address of the first register to be read
        'Array is assigned the value of the initial register address (converted to Network order)
        array = BitConverter.GetBytes(System.Net.IPAddress.HostToNetworkOrder(CShort(startAddress - 1)))
        data(8) = array(0)
        data(9) = array(1)

        'Number of registers to be read
        data(11) = [length]
        CreateReadHeader = data
    End Function

    Public Function WriteRegister(ByVal intDeviceId As Int64, ByVal intStartAddress As Int64, ByVal intLength As Int64, ByVal dblValue() As Byte) As Boolean
        Try
            Dim sendDatabytes As Int32
            Dim receivedDatabytes As Int32
            'write_data array for Write is assigned value which is returned from Procedure CreateWriteHeader
            Dim numBytes As Byte = Convert.ToByte(dblValue.Length)
            write_data = CreateWriteHeader(intDeviceId, intStartAddress, intLength, numBytes, fctWriteMultipleRegister, dblValue)
            System.Threading.Thread.Sleep(500)
            sendDatabytes = socServer.Send(write_data)
            System.Threading.Thread.Sleep(500)
            Dim Rx_Data(write_data.Length - 1) As Byte 'Receiving Write Register Response
            receivedDatabytes = socServer.Receive(Rx_Data)
            If ((receivedDatabytes >= 12) AndAlso (Rx_Data(6) = write_data(6)) AndAlso (Rx_Data(7) = write_data(7))) Then
                WriteRegister = True
            Else
                WriteRegister = False
            End If
        Catch ex As Exception
            WriteRegister = False
        End Try
    End Function

    Private Function CreateWriteHeader(ByVal id As Int64, ByVal startAddress As Int64, ByVal numData As Int64, ByVal numBytes As Byte, ByVal [function] As Byte, ByVal values() As Byte) As Byte()

        Dim data(((numBytes + 12) + 1) - 1) As Byte
        Dim index As Integer
        Dim array As Byte()

        array = BitConverter.GetBytes(CShort(id))
        data(0) = array(0)
        data(1) = array(1)

        'the total number of bytes in this message
        array = BitConverter.GetBytes(System.Net.IPAddress.HostToNetworkOrder(CShort(7 + numBytes)))
        data(4) = array(0)
        data(5) = array(1)

        'Unit identifier
        data(6) = CByte(id)

        'the function code (15 = write Multiple coils, 16 = write Multiple Registers)
        data(7) = [function]

        'the address of the first coil/Register
        array = BitConverter.GetBytes(System.Net.IPAddress.HostToNetworkOrder(CShort(startAddress - 1)))
        data(8) = array(0)
        data(9) = array(1)

        'Write Multiple Register - 0x10
        If [function] >= fctWriteMultipleCoils Then
            'the number coils/registers
            array = BitConverter.GetBytes(System.Net.IPAddress.HostToNetworkOrder(CShort(numData)))
            data(10) = array(0)
            data(11) = array(1)

            'writing byte count
            data(12) = numBytes
        End If

        For index = 13 To (values.Length - 1) + 13
            data(index) = values(index - 13)
        Next


        CreateWriteHeader = data
    End Function

    Public Function InitializeConnection(ByVal strIPAddress As String) As Boolean
        Try
            If socServer IsNot Nothing Then socServer.Close()
            socServer = New System.Net.Sockets.Socket(AddressFamily.InterNetwork, SocketType.Stream, ProtocolType.Tcp)
            remoteIPAddress = System.Net.IPAddress.Parse(strIPAddress)
            remoteEndPoint = New IPEndPoint(remoteIPAddress, 502)
            Dim myResult As IAsyncResult = socServer.BeginConnect(remoteEndPoint.Address, remoteEndPoint.Port, Nothing, Nothing)
            IsConnectionSuccessful = myResult.AsyncWaitHandle.WaitOne(2000, True)
            If socServer.Connected = True Then
                socServer.EndConnect(myResult)
                InitializeConnection = True
            Else
                socServer.Close()
                InitializeConnection = False
            End If
        Catch ex As Exception
            InitializeConnection = False
        End Try
    End Function

    Public Function CalDecimalValue(ByVal intFirstValue As Integer, ByVal intSecondValue As Integer) As String
        'Data is being converted to Decimal by this function
        If intSecondValue < 0 Then
            CalDecimalValue = (256 * intFirstValue) + 256 + intSecondValue
        Else
            CalDecimalValue = (256 * intFirstValue) + intSecondValue
        End If
    End Function

    Public Function GetRegisterValue(ByVal intFirstValue As Int32, ByVal intSecondValue As Int32) As Int64
        GetRegisterValue = Convert.ToInt64(MakeString(Hex(intFirstValue), 2) & MakeString(Hex(intSecondValue), 2), 16).ToString
        If GetRegisterValue >= 32768 Then GetRegisterValue -= 65536
    End Function

End Class
