Imports System.Net.Sockets

Namespace ModbusTCP
    ''' <summary>
    ''' Modbus TCP client: read holding registers (function 3), write a single register (6) and
    ''' write multiple registers (16). Register values travel as big-endian byte pairs; a failed
    ''' request leaves Nothing in the caller's values or result.
    ''' </summary>
    Public Class Master
        ''' <summary>
        ''' Connect sets client and stream together, and disconnect clears them together. Request
        ''' checks connected before it touches stream.
        ''' </summary>
        Private client As TcpClient
        Private stream As NetworkStream

        Public ReadOnly Property connected As Boolean
            Get
                Return client IsNot Nothing AndAlso client.Connected
            End Get
        End Property

        ''' <summary>Throws when the device can't be reached.</summary>
        Public Sub connect(ByVal id As Long, ByVal ip As String, ByVal port As Integer)
            ' A repeated connect first closes any earlier socket.
            disconnect()
            client = New TcpClient()
            ' Waits at most 3000 ms. On timeout the new client is closed and cleared, so connected
            ' reads False, and the caller gets a SocketException.
            If Not client.ConnectAsync(ip, port).Wait(3000) Then
                client.Close()
                client = Nothing
                Throw New SocketException(CInt(SocketError.TimedOut))
            End If
            stream = client.GetStream()
            ' A device that goes silent makes Read or Write time out after 3 seconds. Request
            ' catches that and returns Nothing.
            stream.ReadTimeout = 3000
            stream.WriteTimeout = 3000
        End Sub

        Public Sub disconnect()
            If client IsNot Nothing Then client.Close()
            client = Nothing
            stream = Nothing
        End Sub

        Public Sub ReadHoldingRegister(ByVal id As Long, ByVal unit As Byte, ByVal startAddress As Integer, ByVal numInputs As Integer, ByRef values As Byte())
            Dim reply As Byte() = Request(id, unit, 3, Word(startAddress).Concat(Word(numInputs)).ToArray())
            ' reply(0) is the byte count the device reports. For example, a reply of 04 00 EB 00
            ' 0A gives values 00 EB 00 0A.
            values = If(reply Is Nothing OrElse reply.Length < 1, Nothing, reply.Skip(1).Take(reply(0)).ToArray())
        End Sub

        Public Sub WriteSingleRegister(ByVal id As Long, ByVal unit As Byte, ByVal startAddress As Integer, ByVal values As Byte(), ByRef result As Byte())
            ' Only the first two bytes of values are sent, as the one register's value.
            result = Request(id, unit, 6, Word(startAddress).Concat(values.Take(2)).ToArray())
        End Sub

        Public Sub WriteMultipleRegister(ByVal id As Long, ByVal unit As Byte, ByVal startAddress As Integer, ByVal values As Byte(), ByRef result As Byte())
            ' The register count is half the byte length, so 4 bytes give a count of 2 and a byte
            ' count of 4. An odd length rounds the count down.
            Dim data As Byte() = Word(startAddress).Concat(Word(values.Length \ 2)).Concat({CByte(values.Length)}).Concat(values).ToArray()
            result = Request(id, unit, 16, data)
        End Sub

        Private Shared Function Word(ByVal value As Integer) As Byte()
            ' Big-endian, keeping only the low 16 bits: 550 gives 02 26.
            Return {CByte((value >> 8) And &HFF), CByte(value And &HFF)}
        End Function

        ''' <summary>Sends one request; returns the reply's PDU after the function code, or Nothing.</summary>
        Private Function Request(ByVal id As Long, ByVal unit As Byte, ByVal functionCode As Byte, ByVal data As Byte()) As Byte()
            Try
                If Not connected Then Return Nothing
                ' The MBAP header is the transaction id, protocol 0, a length that covers the
                ' unit, function code and data, and then the unit. For example, 4 data bytes give
                ' a length of 6.
                Dim frame As Byte() = Word(CInt(id And &HFFFF)).Concat(Word(0)).Concat(Word(data.Length + 2)).Concat({unit, functionCode}).Concat(data).ToArray()
                stream.Write(frame, 0, frame.Length)
                Dim header As Byte() = ReadExactly(7)
                ' The header length includes the unit byte, which is already read as header(6), so
                ' one is subtracted. An exception reply carries the function code with its high
                ' bit set, so it fails the check below.
                Dim body As Byte() = ReadExactly((CInt(header(4)) << 8 Or header(5)) - 1)
                If body(0) <> functionCode Then Return Nothing
                Return body.Skip(1).ToArray()
            Catch ex As Exception
                ' Every failure is logged and reported as Nothing. The connection stays open.
                WriteErrorLogFile(ex.Message, "ModbusTCP")
                Return Nothing
            End Try
        End Function

        Private Function ReadExactly(ByVal count As Integer) As Byte()
            Dim buffer(count - 1) As Byte
            Dim offset As Integer = 0
            ' Read may return fewer bytes than asked for, so this loops until count bytes have
            ' arrived. A read of 0 means the peer closed.
            While offset < count
                Dim read As Integer = stream.Read(buffer, offset, count - offset)
                If read = 0 Then Throw New SocketException(CInt(SocketError.ConnectionReset))
                offset += read
            End While
            Return buffer
        End Function
    End Class
End Namespace
