Public Enum CAN_ID_Feature As UInt32
    Transmitted = &H20000000UI
    Disabled = &H80000000UI
    'CAN2.0A (CANID1D1FFFFFFFF) and 2.0B (CANID1D1FFFFFFFF) supported only
    Mask4CANIDType = 2 ^ 30
    Mask4Got11BitID = &H7FF
    Mask4Got29BitID = &H1FFFFFFF
End Enum
