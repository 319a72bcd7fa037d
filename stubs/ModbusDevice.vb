' Stand-in for the Modbus RTU devices on the monitor's serial line, run under Mono:
'   mono ModbusDevice.exe LINE ID=VALUE,RESOLUTION[,FAULTBITS] ...
' Each device holds 5 input registers: 0-1 the signed VALUE, high word first; 2 the status word,
' high byte 1 where FAULTBITS is not 0, low byte FAULTBITS; 3 RESOLUTION; 4 zero. A function 4
' request for a range within them is answered; any other frame, one with a wrong CRC or one for
' an ID that is not held gets no answer, as from a missing device.
Module ModbusDevice
    Sub Main(ByVal args() As String)
        Dim devices As New Dictionary(Of Byte, Integer())
        For Each device As String In args.Skip(1)
            Dim idAndFields() As String = device.Split("="c)
            Dim fields() As String = idAndFields(1).Split(","c)
            Dim value As Integer = CInt(fields(0))
            Dim faultBits As Integer = If(fields.Length > 2, CInt(fields(2)), 0)
            devices(CByte(idAndFields(0))) = {(value >> 16) And &HFFFF, value And &HFFFF, If(faultBits <> 0, &H100, 0) Or faultBits, CInt(fields(1)), 0}
        Next
        Dim line As New System.IO.Ports.SerialPort(args(0))
        line.Open()
        Do
            ' A frame is what arrives until the line stays quiet for a moment.
            Dim frame As New List(Of Byte) From {CByte(line.ReadByte())}
            Do
                Threading.Thread.Sleep(5)
                If line.BytesToRead = 0 Then Exit Do
                Do While line.BytesToRead > 0
                    frame.Add(CByte(line.ReadByte()))
                Loop
            Loop
            Dim reply() As Byte = Answer(frame.ToArray(), devices)
            If reply IsNot Nothing Then line.Write(reply, 0, reply.Length)
        Loop
    End Sub

    Function Answer(ByVal request() As Byte, ByVal devices As Dictionary(Of Byte, Integer())) As Byte()
        If request.Length <> 8 OrElse Crc16(request) <> 0 OrElse request(1) <> 4 OrElse Not devices.ContainsKey(request(0)) Then Return Nothing
        Dim first As Integer = request(2) * 256 + request(3)
        Dim count As Integer = request(4) * 256 + request(5)
        If count < 1 OrElse first + count > 5 Then Return Nothing
        Dim reply As New List(Of Byte) From {request(0), 4, CByte(count * 2)}
        For register As Integer = first To first + count - 1
            reply.Add(CByte(devices(request(0))(register) >> 8))
            reply.Add(CByte(devices(request(0))(register) And &HFF))
        Next
        Dim crc As Integer = Crc16(reply.ToArray())
        reply.Add(CByte(crc And &HFF))
        reply.Add(CByte(crc >> 8))
        Return reply.ToArray()
    End Function

    ' Modbus CRC-16: start value FFFF, reflected polynomial A001. Over a frame with its own CRC
    ' appended low byte first, it comes out as 0.
    Function Crc16(ByVal bytes() As Byte) As Integer
        Dim crc As Integer = &HFFFF
        For Each b As Byte In bytes
            crc = crc Xor b
            For bit As Integer = 1 To 8
                crc = If((crc And 1) = 1, (crc >> 1) Xor &HA001, crc >> 1)
            Next
        Next
        Return crc
    End Function
End Module
