' Stand-in for BiModbusRTU_M, the vendor's bidirectional Modbus RTU library, which can't be had.
' It holds only the members that CANCtrlVI calls. On its SerialPort the PC is master for its own
' requests to the device, and slave for the registers that the device writes to the PC.

Public Enum Result
    NoError = 0
    NotSupportedService = 1
    ValueOutOfRange = 2
    MCUnotResponse = 3
    RequestPending = 303
End Enum

Public Class BiModbusRTU_M
    Inherits System.IO.Ports.SerialPort

    ''' <summary>The device wrote registers to the PC; already answered.</summary>
    Public Event Slave_WriteMultipleRegisters(ByVal address As UShort, ByVal quantity As UInteger, ByVal registers() As Short)

    Private Const ReplyTimeout As Integer = 500
    ' Guards the request in flight, the reply and the reader's state.
    Private ReadOnly gate As New Object
    Private ReadOnly writeGate As New Object
    Private pendingFc As Byte
    Private pendingUntil As Date
    Private waiting As Boolean
    Private reply() As Byte
    Private reader As Thread
    Private closing As Boolean
    Private resetAnnounced As Boolean

    Public Sub New()
        MyBase.New()
        ' The reader checks between reads whether the port is still open.
        ReadTimeout = 20
    End Sub

    Public Function WriteMultipleRegisters_Sync(ByVal address As UShort, ByVal quantity As UShort, ByVal registers() As Short) As Result
        Return WriteUserDefinedRegisters_Sync(16, address, quantity, registers)
    End Function

    ''' <summary>The function-16 layout with the function code fc.</summary>
    Public Function WriteUserDefinedRegisters_Sync(ByVal fc As Byte, ByVal address As UShort, ByVal quantity As UShort, ByVal registers() As Short) As Result
        Return Outcome(Request(Build(DeviceAddress, fc, Body(address, quantity, registers)), True))
    End Function

    ''' <summary>The function-3 layout with the function code fc; the reply fills registers.</summary>
    Public Function ReadUserDefinedRegisters_Sync(ByVal fc As Byte, ByVal address As UShort, ByVal quantity As UShort, ByVal registers() As Short) As Result
        Dim answer() As Byte = Request(Build(DeviceAddress, fc, Body(address, quantity)), True)
        Dim res As Result = Outcome(answer)
        If res = Result.NoError Then
            Dim values() As Short = RtuFrame.Registers(answer, 3, Math.Min(quantity, answer(2) \ 2))
            values.CopyTo(registers, 0)
        End If
        Return res
    End Function

    ''' <summary>Function 16 without waiting for the reply; RequestPending while one still waits.</summary>
    Public Function WriteMultipleRegisters(ByVal address As UShort, ByVal quantity As UShort, ByVal registers() As Short) As Result
        If Request(Build(DeviceAddress, 16, Body(address, quantity, registers)), False) Is Nothing Then Return Result.RequestPending
        Return Result.NoError
    End Function

    ''' <summary>True once the device has announced a restart, until cleared.</summary>
    Public Function getReset() As Boolean
        Return resetAnnounced
    End Function

    Public Sub clearReset()
        resetAnnounced = False
    End Sub

    Private Shared Function Outcome(ByVal answer() As Byte) As Result
        If answer Is Nothing Then Return Result.MCUnotResponse
        If (answer(1) And &H80) = 0 Then Return Result.NoError
        If answer(2) = 1 Then Return Result.NotSupportedService
        Return Result.ValueOutOfRange
    End Function

    ''' <summary>
    ''' Sends a request once the one before has its reply or has timed out. With wait, returns the
    ''' reply, or Nothing after the timeout; without, returns the frame sent, or Nothing at once
    ''' while a request is still pending.
    ''' </summary>
    Private Function Request(ByVal frame() As Byte, ByVal wait As Boolean) As Byte()
        StartReader()
        SyncLock gate
            While pendingFc <> 0 AndAlso Date.Now < pendingUntil
                If Not wait Then Return Nothing
                Monitor.Wait(gate, 10)
            End While
            pendingFc = frame(1)
            pendingUntil = Date.Now.AddMilliseconds(ReplyTimeout)
            waiting = wait
            reply = Nothing
        End SyncLock
        Send(frame)
        If Not wait Then Return frame
        SyncLock gate
            While reply Is Nothing AndAlso Date.Now < pendingUntil
                Monitor.Wait(gate, 10)
            End While
            Dim answer() As Byte = reply
            pendingFc = 0
            reply = Nothing
            Return answer
        End SyncLock
    End Function

    Private Sub Send(ByVal frame() As Byte)
        SyncLock writeGate
            Write(frame, 0, frame.Length)
        End SyncLock
    End Sub

    ''' <summary>
    ''' The serial port raises no DataReceived under Mono, so a thread of its own reads while the
    ''' port is open and ends when it is closed; the next request starts it again.
    ''' </summary>
    Private Sub StartReader()
        SyncLock gate
            If reader IsNot Nothing Then Return
            reader = New Thread(AddressOf ReadLoop)
            reader.IsBackground = True
            reader.Start()
        End SyncLock
    End Sub

    ''' <summary>
    ''' SerialPort.Close comes here too. It waits for the reader to end first, so that the reader
    ''' never reads the descriptor number that the next port opened may be given.
    ''' </summary>
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        Dim running As Thread
        SyncLock gate
            running = reader
            closing = True
        End SyncLock
        If running IsNot Nothing AndAlso running IsNot Thread.CurrentThread Then running.Join()
        closing = False
        MyBase.Dispose(disposing)
    End Sub

    Private Sub ReadLoop()
        Dim buffer As New List(Of Byte)
        Dim chunk(511) As Byte
        Do
            SyncLock gate
                If closing OrElse Not IsOpen Then
                    reader = Nothing
                    Return
                End If
            End SyncLock
            Try
                For Each frame() As Byte In Received(buffer, chunk, Read(chunk, 0, chunk.Length), PCAddress)
                    Handle(frame)
                Next frame
            Catch ex As TimeoutException
            Catch ex As Exception When TypeOf ex Is IO.IOException OrElse TypeOf ex Is InvalidOperationException
                ' The port was closed under the reader or an answer; the check above decides.
                Thread.Sleep(10)
            End Try
        Loop
    End Sub

    Private Sub Handle(ByVal frame() As Byte)
        If frame(0) = DeviceAddress Then
            ' A reply: it ends the request in flight that has the same function code.
            SyncLock gate
                If pendingFc <> 0 AndAlso (frame(1) And &H7F) = pendingFc Then
                    If waiting Then
                        reply = frame
                    Else
                        pendingFc = 0
                    End If
                    Monitor.PulseAll(gate)
                End If
            End SyncLock
        ElseIf frame(1) = 16 Then
            Dim address As UShort = Word(frame, 2)
            Dim quantity As UShort = Word(frame, 4)
            Dim regs() As Short = RtuFrame.Registers(frame, 7, quantity)
            Send(Build(PCAddress, 16, Body(address, quantity)))
            RaiseEvent Slave_WriteMultipleRegisters(address, quantity, regs)
        ElseIf frame(1) = 8 Then
            ' Diagnostics, echoed; sub-function 0001 (Restart Communications) announces a restart.
            Send(frame)
            If Word(frame, 2) = 1 Then resetAnnounced = True
        End If
    End Sub
End Class
