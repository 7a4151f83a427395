' Stand-in for the Modbus RTU framing inside the vendor library BiModbusRTU_M, which can't be had.
' CRC-16 checked frames, told apart by their length, since a pseudo-terminal keeps no gaps between
' them. The file is linked into the base class stub, the device stand-in and the tests.
Friend Module RtuFrame
    ''' <summary>The device's slave address and the PC's, fixed.</summary>
    Public Const DeviceAddress As Byte = 1
    Public Const PCAddress As Byte = 2

    Public Function Crc16(ByVal bytes As IList(Of Byte), ByVal count As Integer) As UShort
        Dim crc As UShort = &HFFFFUS
        For i As Integer = 0 To count - 1
            crc = crc Xor bytes(i)
            For b As Integer = 1 To 8
                If (crc And 1) = 1 Then
                    crc = (crc >> 1) Xor &HA001US
                Else
                    crc = crc >> 1
                End If
            Next b
        Next i
        Return crc
    End Function

    ''' <summary>Address, function code and body, then the CRC, low byte first.</summary>
    Public Function Build(ByVal address As Byte, ByVal fc As Byte, ByVal ParamArray body() As Byte) As Byte()
        Dim frame As New List(Of Byte) From {address, fc}
        frame.AddRange(body)
        Dim crc As UShort = Crc16(frame, frame.Count)
        frame.Add(CByte(crc And &HFF))
        frame.Add(CByte(crc >> 8))
        Return frame.ToArray()
    End Function

    ''' <summary>
    ''' Start address and quantity, big-endian, and with registers their byte count and values: the
    ''' body of a write request, and without registers that of a write reply or a read request.
    ''' </summary>
    Public Function Body(ByVal address As UShort, ByVal quantity As UShort, Optional ByVal registers() As Short = Nothing) As Byte()
        Dim bytes As New List(Of Byte) From {CByte(address >> 8), CByte(address And &HFF), CByte(quantity >> 8), CByte(quantity And &HFF)}
        If registers IsNot Nothing Then
            bytes.Add(CByte((2 * quantity) And &HFF))
            bytes.AddRange(Data(registers, quantity))
        End If
        Return bytes.ToArray()
    End Function

    ''' <summary>The first quantity registers, each high byte first.</summary>
    Public Function Data(ByVal registers() As Short, ByVal quantity As Integer) As Byte()
        Dim bytes(2 * quantity - 1) As Byte
        For i As Integer = 0 To quantity - 1
            bytes(2 * i) = CByte((registers(i) >> 8) And &HFF)
            bytes(2 * i + 1) = CByte(registers(i) And &HFF)
        Next i
        Return bytes
    End Function

    Public Function Word(ByVal frame() As Byte, ByVal index As Integer) As UShort
        Return CUShort(frame(index)) << 8 Or frame(index + 1)
    End Function

    Public Function Registers(ByVal frame() As Byte, ByVal index As Integer, ByVal quantity As Integer) As Short()
        Dim regs(quantity - 1) As Short
        For i As Integer = 0 To quantity - 1
            regs(i) = CShort(frame(index + 2 * i)) << 8 Or frame(index + 2 * i + 1)
        Next i
        Return regs
    End Function

    ''' <summary>Adds the n bytes read to buffer and takes every whole frame from it.</summary>
    Public Function Received(ByVal buffer As List(Of Byte), ByVal chunk() As Byte, ByVal n As Integer, ByVal own As Byte) As List(Of Byte())
        buffer.AddRange(chunk.Take(n))
        Dim frames As New List(Of Byte())
        Dim frame() As Byte = TakeFrame(buffer, own)
        While frame IsNot Nothing
            frames.Add(frame)
            frame = TakeFrame(buffer, own)
        End While
        Return frames
    End Function

    ''' <summary>
    ''' Takes the next whole frame with a valid CRC from the bytes received, or returns Nothing until
    ''' one is complete. A frame addressed to own is a request, any other a reply. A byte that starts
    ''' no valid frame is dropped.
    ''' </summary>
    Public Function TakeFrame(ByVal buffer As List(Of Byte), ByVal own As Byte) As Byte()
        While buffer.Count > 0
            If buffer(0) <> DeviceAddress AndAlso buffer(0) <> PCAddress Then
                buffer.RemoveAt(0)
                Continue While
            End If
            If buffer.Count < 6 Then Return Nothing
            Dim fc As Byte = buffer(1)
            Dim request As Boolean = buffer(0) = own
            Dim length As Integer = 8
            If (fc And &H80) <> 0 Then
                length = 5
            ElseIf request AndAlso (fc = 16 OrElse fc = &HE) Then
                ' Told by the quantity, so that 128 registers (16 CAN frames) fit too.
                length = 9 + 2 * ((CInt(buffer(4)) << 8) + buffer(5))
            ElseIf Not request AndAlso (fc = 3 OrElse fc = &HD) Then
                length = 5 + buffer(2)
            End If
            If length > 9 + 2 * 128 Then
                buffer.RemoveAt(0)
                Continue While
            End If
            If buffer.Count < length Then Return Nothing
            Dim crc As UShort = Crc16(buffer, length - 2)
            If buffer(length - 2) = (crc And &HFF) AndAlso buffer(length - 1) = (crc >> 8) Then
                Dim frame() As Byte = buffer.GetRange(0, length).ToArray()
                buffer.RemoveRange(0, length)
                Return frame
            End If
            buffer.RemoveAt(0)
        End While
        Return Nothing
    End Function
End Module
