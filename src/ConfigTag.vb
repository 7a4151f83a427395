''' <summary>
''' Holds serializable CAN device settings: baud rate, terminator, acceptance filters and masks,
''' plus receive and transmit watchdog IDs, byte positions, modes and periods. VBFixedArray gives
''' upper bounds, so Filter holds 16 entries and each sized watchdog array 8; arrays stay Nothing
''' until allocated.
''' </summary>
<Serializable> _
Structure ConfigTag
    Dim CAN_BaudRate As UInt32
    Dim EID As Byte
    Dim EnableTerminatorResistor As Byte
    <VBFixedArray(15)> _
    Dim Filter As UInt32()
    <VBFixedArray(2)> _
    Dim Mask As UInt32()
    Dim MaskSelect4Filter As UInt32
    Dim DeviceQty As UInt16

    <VBFixedArray(7)> _
    Dim RxWatchdog_CAN_ID As UInt32()
    <VBFixedArray(7)> _
    Dim RxWatchdog_CAN_DLC_Pos_ByteQty As Byte()
    Dim RxWatchdog_Mode As UInt16
    <VBFixedArray(7)> _
    Dim RxWatchdog_periods As UInt16()
    <VBFixedArray(7)> _
    Dim RxWatchdog_initV As UInt16()

    <VBFixedArray(7)> _
    Dim TxWatchdog_CAN_ID As UInt32()
    <VBFixedArray(7)> _
    Dim TxWatchdog_CAN_DLC_Pos_ByteQty As Byte()
    Dim TxWatchdog_Mode As UInt16
    Dim TxWatchdog_periods As UInt16()


End Structure
