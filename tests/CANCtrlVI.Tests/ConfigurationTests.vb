''' <summary>Tests of what needs no device: the configuration held for it, and the hidden base members.</summary>
Public Class ConfigurationTests

    <Fact>
    Public Sub BusSettingsAreHeldForTheDevice()
        Dim can As New CANCtrlVI()
        Assert.Equal(250000, can.BaudRate)
        can.BaudRate = 500000
        can.DeviceQTY = 8
        can.SetTerminator(True)
        can.SetToSimulator()
        Assert.Equal(500000, can.BaudRate)
        Assert.Equal(8, can.DeviceQTY)
        Assert.True(can.GetTerminator())
        Assert.True(can.IsSimulator())
        Assert.False(can.IsAnalyzer())
        can.SetToAnalyzer()
        Assert.True(can.IsAnalyzer())
        Assert.Equal("1.0.0", can.GetFirmwareVersion())
    End Sub

    ''' <summary>Out of range: a message, and the old value kept.</summary>
    <Fact>
    Public Sub OutOfRangeBusSettingsShowAMessageAndKeepTheOldValue()
        Using screen As New Screen()
            Dim can As New CANCtrlVI()
            screen.Answer(Sub() can.BaudRate = 1000001)
            screen.Answer(Sub() can.BaudRate = 24999)
            screen.Answer(Sub() can.DeviceQTY = 0)
            Assert.Equal(250000, can.BaudRate)
            Assert.Equal(1, can.DeviceQTY)
            can.BaudRate = 25000
            Assert.Equal(25000, can.BaudRate)
        End Using
    End Sub

    <Fact>
    Public Sub FiltersAndMasks()
        Dim can As New CANCtrlVI()
        can.SetFilter(2, &H123UI)
        can.DisableFilter(2)
        Assert.Equal(&H80000123UI, can.GetFilter(2))
        can.EnableFilter(2)
        Assert.Equal(&H123UI, can.GetFilter(2))
        Assert.Equal(&H40000000UI, can.GetMask(1))
        can.SetMask(0, &H7FFUI)
        Assert.Equal(&H7FFUI, can.GetMask(0))
        can.SetMaskSelect4Filter(1)
        Assert.Equal(1, can.GetMaskSelect4Filter(0))
        Assert.Equal(2, can.GetMaskSelect4Filter(1))
    End Sub

    ''' <summary>Each overload sets its leading filters and keeps every other filter's select.</summary>
    <Fact>
    Public Sub MaskSelectOverloadsKeepTheFiltersTheyDoNotName()
        For n As Integer = 1 To 16
            Dim can As New CANCtrlVI()
            can.SetMaskSelect4Filter(2, 2, 2, 2, 2, 2, 2, 2, 2, 2, 2, 2, 2, 2, 2, 2)
            Dim types(n - 1) As Type
            Dim ones(n - 1) As Object
            For i As Integer = 0 To n - 1
                types(i) = GetType(Byte)
                ones(i) = CByte(1)
            Next i
            GetType(CANCtrlVI).GetMethod("SetMaskSelect4Filter", types).Invoke(can, ones)
            For filter As Byte = 0 To 15
                Assert.Equal(If(filter < n, 1, 2), can.GetMaskSelect4Filter(filter))
            Next filter
        Next n
    End Sub

    <Fact>
    Public Sub RxWatchdogs()
        Dim can As New CANCtrlVI()
        Assert.False(can.RxWatchdog3Enable)
        can.RxWatchdog3Enable = True
        can.RxWatchdogCANID = New String() {"123", "1abcdeX", "0", "7f"}
        can.SetRxWatchdogDLC(3, 8)
        can.SetRxWatchdogValuePosition(3, 3)
        can.SetRxWatchdogValueLength(3, 2)
        can.SetRxWatchdogMode(3, 2)
        can.SetRxWatchdogInitV(3, 1000)
        can.SetRxWatchdogPeriod(3, 100)
        can.SetRxSync(3, True)
        Assert.True(can.RxWatchdog3Enable)
        Assert.False(can.RxWatchdog4Enable)
        Assert.Equal(New String() {"123", "1abcdex", "0", "7f"}, can.RxWatchdogCANID.Take(4))
        Assert.Equal(8, can.GetRxWatchdogDLC(3))
        Assert.Equal(3, can.GetRxWatchdogValuePosition(3))
        Assert.Equal(2, can.GetRxWatchdogValueLength(3))
        Assert.Equal(2, can.GetRxWatchdogMode(3))
        Assert.Equal(0, can.GetRxWatchdogMode(2))
        Assert.Equal(1000, can.GetRxWatchdogInitV(3))
        Assert.Equal(100, can.GetRxWatchdogPeriod(3))
        Assert.True(can.GetRxSync(3))
    End Sub

    <Fact>
    Public Sub TxWatchdogs()
        Dim can As New CANCtrlVI()
        can.TxWatchdog7Enable = True
        can.TxWatchdogCANID = New String() {"1fffffffx", "7ff"}
        can.SetTxWatchdogDLC(7, 5)
        can.SetTxWatchdogValuePosition(7, 8)
        can.SetTxWatchdogValueLength(7, 8)
        can.SetTxWatchdogMode(7, 3)
        can.SetTxWatchdogPeriod(7, 65535)
        can.SetTxSync(7, True)
        Assert.True(can.TxWatchdog7Enable)
        Assert.False(can.TxWatchdog0Enable)
        Assert.Equal("1fffffffx", can.TxWatchdogCANID(0))
        Assert.Equal("7ff", can.TxWatchdogCANID(1))
        Assert.Equal(5, can.GetTxWatchdogDLC(7))
        Assert.Equal(8, can.GetTxWatchdogValuePosition(7))
        Assert.Equal(8, can.GetTxWatchdogValueLength(7))
        Assert.Equal(3, can.GetTxWatchdogMode(7))
        Assert.Equal(65535, can.GetTxWatchdogPeriod(7))
        Assert.True(can.GetTxSync(7))
    End Sub

    ''' <summary>A new ID keeps the disable and sync bits; the suffix x alone marks it extended.</summary>
    <Fact>
    Public Sub WatchdogIdKeepsEnableAndSyncBits()
        Dim can As New CANCtrlVI()
        can.SetRxSync(0, True)
        can.RxWatchdogCANID = New String() {"1abcdex"}
        Assert.True(can.RxWatchdog0Enable)
        Assert.True(can.GetRxSync(0))
        can.RxWatchdogCANID = New String() {"7ff"}
        Assert.Equal("7ff", can.RxWatchdogCANID(0))
        Assert.True(can.GetRxSync(0))
        can.TxWatchdog1Enable = True
        can.TxWatchdogCANID = New String() {"0", " 12x "}
        Assert.True(can.TxWatchdog1Enable)
        Assert.Equal("12x", can.TxWatchdogCANID(1))
    End Sub

    ''' <summary>Sync holds for one Tx and one Rx watchdog at a time, never for both of one number.</summary>
    <Fact>
    Public Sub SyncMovesFromWatchdogToWatchdog()
        Dim can As New CANCtrlVI()
        can.SetTxSync(2, True)
        can.SetTxSync(5, True)
        Assert.False(can.GetTxSync(2))
        Assert.True(can.GetTxSync(5))
        Assert.True(can.TxWatchdog5Enable)
        can.SetRxSync(5, True)
        Assert.False(can.GetTxSync(5))
        Assert.True(can.GetRxSync(5))
        Assert.False(can.GetRxSync(0))
        can.SetRxSync(5, False)
        Assert.False(can.GetRxSync(5))
    End Sub

    ''' <summary>The length codes 0..3 stand for 1, 2, 4 and 8 bytes, beside DLC and position.</summary>
    <Fact>
    Public Sub ValueLengthsMapToTheirCodes()
        Dim can As New CANCtrlVI()
        For Each length As Byte In New Byte() {1, 2, 4, 8}
            can.SetRxWatchdogDLC(1, 7)
            can.SetRxWatchdogValueLength(1, length)
            can.SetTxWatchdogValuePosition(6, 2)
            can.SetTxWatchdogValueLength(6, length)
            Assert.Equal(length, can.GetRxWatchdogValueLength(1))
            Assert.Equal(length, can.GetTxWatchdogValueLength(6))
            Assert.Equal(7, can.GetRxWatchdogDLC(1))
            Assert.Equal(2, can.GetTxWatchdogValuePosition(6))
        Next length
    End Sub

    <Fact>
    Public Sub SaveAndLoadTheConfiguration()
        Dim file As String = Path.GetTempFileName()
        Dim can As New CANCtrlVI()
        can.BaudRate = 125000
        can.SetFilter(5, &H321UI)
        can.SetTxWatchdogPeriod(7, 42)
        can.RxWatchdogCANID = New String() {"abcx"}
        can.Save(file)
        Dim other As New CANCtrlVI()
        other.Load(file)
        Assert.Equal(125000, other.BaudRate)
        Assert.Equal(&H321UI, other.GetFilter(5))
        Assert.Equal(42, other.GetTxWatchdogPeriod(7))
        Assert.Equal("abcx", other.RxWatchdogCANID(0))

        Using stream As FileStream = System.IO.File.Create(file)
            Dim formatter As New BinaryFormatter()
            formatter.Serialize(stream, New Hashtable())
        End Using
        Assert.Throws(Of SerializationException)(Sub() other.Load(file))
        Assert.Equal(125000, other.BaudRate)
        System.IO.File.Delete(file)
    End Sub

    <Fact>
    Public Sub RawModbusMembersAreRefused()
        Dim can As New CANCtrlVI()
        Dim regs(7) As Short
        Assert.Equal(Result.NotSupportedService, can.WriteMultipleRegisters(0, 8, regs))
        Assert.Equal(Result.NotSupportedService, can.WriteMultipleRegisters_Sync(0, 8, regs))
        Assert.Equal(Result.NotSupportedService, can.WriteUserDefinedRegisters(&HE, 200, 8, regs))
        Assert.Equal(Result.NotSupportedService, can.WriteUserDefinedRegisters_Sync(&HE, 200, 8, regs))
        Assert.Equal(Result.NotSupportedService, can.ReadUserDefinedRegisters(&HD, 200, 8, regs))
        Assert.Equal(Result.NotSupportedService, can.ReadUserDefinedRegisters_Sync(&HD, 200, 8, regs))
    End Sub

    <Fact>
    Public Sub TransmitBeforeOpenIsRefused()
        Dim can As New CANCtrlVI()
        Assert.Equal(Result.MCUnotResponse, can.CANtransmit(&H123UI))
        Assert.False(can.CANtransmit_Sync(&H123UI, 1, New Byte() {1}))
        Assert.False(can.CANtransmit_Sync(2, New UInteger() {1, 2}))
        Assert.False(can.CANtransmit_Sync(1, New UInteger() {1}, New Byte() {0}, New Byte(0, 7) {}))
    End Sub
End Class
