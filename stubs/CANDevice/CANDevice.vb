' Stand-in for the CAN bus interface device (analyzer or simulator) that CANCtrlVI drives, which
' can't be had here. It answers the PC's Modbus requests at the device's address on the serial port
' named on its command line, holds the configuration registers, and loops each CAN frame it is sent
' back to the PC as received while CAN is on. There is no CAN bus and no watchdog timing behind it.
' It prints one line for each request it handles.

Module CANDevice
    ''' <summary>Firmware version index in EID bits 6..1: 20 reads as "3.0.2".</summary>
    Const FirmwareIndex As Integer = 20
    Dim port As SerialPort
    ' Registers 200..309, the configuration image, and 310, CAN on (1) or off (0).
    Dim config(110) As Short
    Dim flash(109) As Short
    ' The Tx watchdog values, registers 0..31.
    Dim txValues(31) As Short
    Dim clock As Stopwatch = Stopwatch.StartNew()

    Sub Main(ByVal args() As String)
        port = New SerialPort(args(0), 3000000)
        port.ReadTimeout = 20
        port.Open()
        Restart()
        Console.WriteLine("CAN device stand-in on " & args(0))
        Dim buffer As New List(Of Byte)
        Dim chunk(511) As Byte
        Do
            Dim n As Integer = 0
            Try
                n = port.Read(chunk, 0, chunk.Length)
            Catch ex As TimeoutException
            End Try
            For Each frame() As Byte In Received(buffer, chunk, n, DeviceAddress)
                ' Frames at the PC's address are its replies to this device's pushes.
                If frame(0) = DeviceAddress Then Handle(frame)
            Next frame
        Loop
    End Sub

    ''' <summary>Power-on and reset: CAN off, the configuration from flash.</summary>
    Sub Restart()
        flash.CopyTo(config, 0)
        config(110) = 0
    End Sub

    Sub Send(ByVal frame() As Byte)
        port.Write(frame, 0, frame.Length)
    End Sub

    Sub Reply(ByVal fc As Byte, ByVal ParamArray body() As Byte)
        Send(Build(DeviceAddress, fc, body))
    End Sub

    Sub Push(ByVal quantity As UShort, ByVal regs() As Short)
        Send(Build(PCAddress, 16, Body(0, quantity, regs)))
    End Sub

    ''' <summary>
    ''' Bus status report to the PC. It goes out on the device's next cycle, after its reply.
    ''' </summary>
    Sub PushStatus(ByVal closed As Boolean)
        System.Threading.Thread.Sleep(20)
        Push(4, New Short() {0, 0, 0, If(closed, &HFF05S, 0S)})
    End Sub

    Function ToShort(ByVal value As Integer) As Short
        value = value And &HFFFF
        Return CShort(If(value >= &H8000, value - &H10000, value))
    End Function

    Sub Handle(ByVal frame() As Byte)
        Dim fc As Byte = frame(1)
        Dim address As UShort = Word(frame, 2)
        Dim quantity As UShort = Word(frame, 4)
        Dim regs() As Short = New Short() {}
        If fc = 16 OrElse fc = &HE Then regs = Registers(frame, 7, quantity)
        Console.WriteLine("function {0:X2} address {1} quantity {2} registers {3}", fc, address, quantity,
                          String.Join(" ", regs.Select(Function(r) (r And &HFFFF).ToString("X4"))))
        If fc = &HE Then
            If address = 18 AndAlso quantity = 1 AndAlso regs(0) = 1 Then
                Array.Copy(config, flash, 110)
                Reply(fc, Body(address, quantity))
            ElseIf address >= 200 AndAlso address + quantity <= 311 Then
                regs.CopyTo(config, address - 200)
                Reply(fc, Body(address, quantity))
                If address + quantity = 311 AndAlso config(110) = 1 Then PushStatus(False)
            Else
                Reply(fc Or &H80, 2)
            End If
        ElseIf fc = &HD Then
            If address >= 200 AndAlso address + quantity <= 311 Then
                Dim values(quantity - 1) As Short
                Array.Copy(config, address - 200, values, 0, quantity)
                If address <= 202 AndAlso address + quantity > 202 Then
                    values(202 - address) = (values(202 - address) And &HFF81S) Or (FirmwareIndex << 1)
                End If
                Reply(fc, New Byte() {CByte((2 * quantity) And &HFF)}.Concat(Data(values, quantity)).ToArray())
            Else
                Reply(fc Or &H80, 2)
            End If
        ElseIf fc = 16 Then
            If address = 0 AndAlso quantity > 0 AndAlso quantity Mod 8 = 0 Then
                Reply(fc, Body(address, quantity))
                If regs(0) = &HFF00S Then
                    ' Close
                    config(110) = 0
                    PushStatus(True)
                ElseIf regs(0) = &HFF05S Then
                    ' Reset: restart and announce it with Restart Communications.
                    Restart()
                    Send(Build(PCAddress, 8, 0, 1, 0, 0))
                ElseIf config(110) = 1 Then
                    ' Loopback: each frame comes back with a timestamp in register 7 and in bits
                    ' 14..4 of its control word.
                    Dim stamp As Integer = CInt(clock.ElapsedMilliseconds And &H7FFFFFF)
                    For i As Integer = 0 To quantity \ 8 - 1
                        regs(i * 8 + 2) = ToShort((regs(i * 8 + 2) And &H800F) Or ((stamp And &H7FF) << 4))
                        regs(i * 8 + 7) = ToShort(stamp >> 11)
                    Next i
                    Push(quantity, regs)
                End If
            ElseIf (quantity = 1 OrElse quantity = 2 OrElse quantity = 4) AndAlso address + quantity <= 32 Then
                regs.CopyTo(txValues, address)
                Reply(fc, Body(address, quantity))
            Else
                Reply(fc Or &H80, 2)
            End If
        Else
            Reply(fc Or &H80, 1)
        End If
    End Sub
End Module
