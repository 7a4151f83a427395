' A calling program's part: drives the CAN interface device on the port named on the command line.
Module Program
    WithEvents can As CANCtrlVI.CANCtrlVI

    Sub Main(ByVal args() As String)
        can = New CANCtrlVI.CANCtrlVI()
        can.PortName = args(0)
        can.BaudRate = 500000
        can.SetFilter(0, &H123)
        If Not can.Open() Then
            Console.WriteLine("no device on " & args(0))
            Environment.Exit(1)
        End If
        Console.WriteLine("opened")
        can.CANtransmit_Sync(&H123, 3, New Byte() {1, 2, 3})
        System.Threading.Thread.Sleep(100)
        can.CANtransmit_Sync(&H1ABCDE Or CAN_ID_Type.Extended)
        System.Threading.Thread.Sleep(100)
        can.Close()
        While can.IsOpen()
            System.Threading.Thread.Sleep(10)
        End While
        can.CloseCOM()
        Console.WriteLine("closed")
    End Sub

    Sub Frames(ByVal FrameQty As UShort, ByVal CANID() As UInteger, ByVal Remote() As Boolean, ByVal DLC() As Byte, ByVal Data(,) As Byte, ByVal timestamp() As UInteger) Handles can.Receive_CANBUS_Frames
        For i As Integer = 0 To FrameQty - 1
            Dim extended As Boolean = (CANID(i) And CAN_ID_Feature.Mask4CANIDType) <> 0
            Dim bytes As New List(Of String)
            For j As Integer = 0 To DLC(i) - 1
                bytes.Add(Data(i, j).ToString("X2"))
            Next j
            Console.WriteLine("received {0} {1:X}{2} DLC {3} [{4}] at {5}", If(Remote(i), "remote", "data"),
                              CANID(i) And If(extended, CAN_ID_Feature.Mask4Got29BitID, CAN_ID_Feature.Mask4Got11BitID),
                              If(extended, "x", ""), DLC(i), String.Join(" ", bytes), timestamp(i))
        Next i
    End Sub

    Sub Status(ByVal RxErrCount As Byte, ByVal TxErrCount As Byte, ByVal BusOFF As Boolean, ByVal CANBUS_Rxd_Overflow As Boolean, ByVal PC_txd_Overflow As Boolean, ByVal HW_Memory4CANRxd_Overflow As Boolean, ByVal DeviceCOMFaultFlag As Byte) Handles can.Report_CANBUS_Error
        Console.WriteLine("status: Rx errors {0}, Tx errors {1}, bus off {2}, overflows {3}/{4}/{5}, device faults {6:X2}",
                          RxErrCount, TxErrCount, BusOFF, CANBUS_Rxd_Overflow, PC_txd_Overflow, HW_Memory4CANRxd_Overflow, DeviceCOMFaultFlag)
    End Sub
End Module
