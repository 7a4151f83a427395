''' <summary>
''' Selects standard or extended CAN identifiers; Extended sets bit 30 (2^30).
''' </summary>
Public Enum CAN_ID_Type As UInt32
    Standard = 0UI
    Extended = 2 ^ 30
End Enum
