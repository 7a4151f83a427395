' All tests in one row: the device tests time replies, and the machine has two cores.
<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

''' <summary>
''' A pseudo-terminal pair from socat: the PC end for CANCtrlVI, and at the device end either the
''' CAN device stand-in (its printed lines in Lines) or the test itself as Peer.
''' </summary>
Public Class SerialLink
    Implements IDisposable

    Public ReadOnly PcPort As String
    Public ReadOnly DevicePort As String
    Private ReadOnly folder As String
    Private ReadOnly log As New List(Of String)
    Private ReadOnly processes As New List(Of Process)

    Public Sub New(ByVal withDevice As Boolean)
        folder = Path.Combine(Path.GetTempPath(), "canctrlvi-" & Guid.NewGuid().ToString("N"))
        Directory.CreateDirectory(folder)
        DevicePort = Path.Combine(folder, "device")
        PcPort = Path.Combine(folder, "pc")
        Start("socat", String.Format("pty,raw,echo=0,link={0} pty,raw,echo=0,link={1}", DevicePort, PcPort))
        Try
            WaitUntil(Function() File.Exists(DevicePort) AndAlso File.Exists(PcPort))
            If withDevice Then StartDevice()
        Catch
            Dispose()
            Throw
        End Try
    End Sub

    Private Sub StartDevice()
        Dim device As Process = Start("mono", Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "CANDevice.exe") & " " & DevicePort)
        AddHandler device.OutputDataReceived, Sub(sender, e)
                                                  If e.Data IsNot Nothing Then SyncLock log : log.Add(e.Data) : End SyncLock
                                              End Sub
        device.BeginOutputReadLine()
        WaitUntil(Function() Lines().Count > 0)
    End Sub

    Private Function Start(ByVal file As String, ByVal arguments As String) As Process
        Dim info As New ProcessStartInfo(file, arguments) With {.UseShellExecute = False, .RedirectStandardOutput = True}
        Dim p As Process = Process.Start(info)
        processes.Add(p)
        Return p
    End Function

    ''' <summary>The lines the device stand-in has printed so far.</summary>
    Public Function Lines() As List(Of String)
        SyncLock log
            Return New List(Of String)(log)
        End SyncLock
    End Function

    Public Shared Sub WaitUntil(ByVal condition As Func(Of Boolean), Optional ByVal seconds As Integer = 10)
        Dim deadline As Date = Date.Now.AddSeconds(seconds)
        While Not condition()
            If Date.Now > deadline Then Throw New TimeoutException("condition not met in time")
            Thread.Sleep(10)
        End While
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        For Each p As Process In processes
            If Not p.HasExited Then p.Kill()
        Next p
        Directory.Delete(folder, True)
    End Sub
End Class

''' <summary>
''' The test at the device end: it acknowledges every write the PC sends and writes to the PC
''' whatever a test needs that the device stand-in never sends.
''' </summary>
Public Class Peer
    Implements IDisposable

    Private ReadOnly port As SerialPort
    Private ReadOnly reader As New Thread(AddressOf Acknowledge) With {.IsBackground = True}
    Private closing As Boolean
    ''' <summary>Registers pushed to the PC just before the next acknowledgement, then cleared.</summary>
    Public BeforeNextAck As Short()

    Public Sub New(ByVal link As SerialLink)
        port = New SerialPort(link.DevicePort, 3000000) With {.ReadTimeout = 20}
        port.Open()
        reader.Start()
    End Sub

    Private Sub Acknowledge()
        Dim buffer As New List(Of Byte)
        Dim chunk(511) As Byte
        While Not closing
            Dim n As Integer = 0
            Try
                n = port.Read(chunk, 0, chunk.Length)
            Catch ex As Exception
            End Try
            For Each frame() As Byte In Received(buffer, chunk, n, DeviceAddress)
                If frame(0) <> DeviceAddress Then Continue For
                If BeforeNextAck IsNot Nothing Then Push(BeforeNextAck) : BeforeNextAck = Nothing
                Send(Build(DeviceAddress, frame(1), frame.Skip(2).Take(4).ToArray()))
            Next frame
        End While
    End Sub

    ''' <summary>Writes registers to the PC from address 0, as the device reports to it.</summary>
    Public Sub Push(ByVal ParamArray registers() As Short)
        Send(Build(PCAddress, 16, Body(0, CUShort(registers.Length), registers)))
    End Sub

    Private Sub Send(ByVal frame() As Byte)
        SyncLock port
            port.Write(frame, 0, frame.Length)
        End SyncLock
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        ' The reader ends first, so that it never reads a descriptor that a later port is given.
        closing = True
        reader.Join()
        port.Close()
    End Sub
End Class
