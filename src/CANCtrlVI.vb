Imports System.Runtime.Serialization.Formatters.Binary
Imports System.IO
Imports BiModbusRTU_M

<Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Public Class CANCtrlVI
    Inherits BiModbusRTU_M.BiModbusRTU_M


    ''' <summary>
    ''' All settings live here until ConfigStru2Regs copies them into Config_Regs for the device.
    ''' </summary>
    Dim Config As ConfigTag
    ''' <summary>
    ''' 110 registers, indices 0..109: the register image sent to and read from the device.
    ''' </summary>
    Dim Config_Regs(109) As Short
    ''' <summary>
    ''' Set by Close once the device accepts the close command, and cleared by the status handler on
    ''' confirmation, by the reset check, or by Open after waiting up to a second while it is True.
    ''' </summary>
    Dim closeSignal As Boolean = False
    ''' <summary>
    ''' True only between a successful Open and a confirmed close or reset; the transmit methods
    ''' refuse to run without it.
    ''' </summary>
    Dim IamOpened As Boolean = False

    'Required by the Component Designer
    Private components As System.ComponentModel.IContainer

    ''' <summary>
    ''' Sets the defaults that Open or WriteHardwareConfig send until they are changed or replaced
    ''' by ReadHardwareConfig or Load.
    ''' </summary>
    Public Sub New()
        MyBase.New()
        InitializeComponent()
        ' The base class is used as a SerialPort, so this is the rate of the serial link, not the
        ' CAN bus rate set just below.
        CType(Me, System.IO.Ports.SerialPort).BaudRate = 3000000
        Config.CAN_BaudRate = 250000
        Config.DeviceQty = 1
        Config.EID = 0
        Config.EnableTerminatorResistor = 0
        ' Filters 0 and 1 start enabled and 2..15 disabled through bit 31; filter 1 also gets bit
        ' 30.
        Config.Filter = New UInt32(15) {}
        For i As Integer = 0 To 15
            Config.Filter(i) = 0
            If Not (i = 0 OrElse i = 1) Then
                Config.Filter(i) = Config.Filter(i) Or CAN_ID_Feature.Disabled
            End If
        Next i
        Config.Filter(1) = Config.Filter(1) Or &H40000000UI
        Config.Mask = New UInt32(2) {}
        Config.Mask(0) = 0
        ' Masks 1 and 2 start with only bit 30 set.
        Config.Mask(1) = &H40000000UI
        Config.Mask(2) = &H40000000UI
        ' 8 is field value 2 at bits 3..2, so filter 1 starts on mask 2 and every other filter on
        ' mask 0.
        Config.MaskSelect4Filter = 8
        Config.RxWatchdog_CAN_ID = New UInt32(7) {}
        Config.RxWatchdog_CAN_DLC_Pos_ByteQty = New Byte(7) {}
        Config.RxWatchdog_periods = New UInt16(7) {}
        Config.RxWatchdog_initV = New UInt16(7) {}
        Config.TxWatchdog_CAN_ID = New UInt32(7) {}
        Config.TxWatchdog_CAN_DLC_Pos_ByteQty = New Byte(7) {}
        Config.TxWatchdog_periods = New UInt16(7) {}
        For i As Integer = 0 To 7
            ' &HF0000000 sets bit 31, so every watchdog starts disabled. It also sets bits 30 and
            ' 29, which the getters read as an extended ID and as sync enabled.
            Config.RxWatchdog_CAN_ID(i) = &HF0000000UI
            ' A zero byte means DLC 1, position 1 and length 1.
            Config.RxWatchdog_CAN_DLC_Pos_ByteQty(i) = 0
            Config.RxWatchdog_periods(i) = 500
            Config.RxWatchdog_initV(i) = 200
            Config.TxWatchdog_CAN_ID(i) = &HF0000000UI
            Config.TxWatchdog_CAN_DLC_Pos_ByteQty(i) = 0
            Config.TxWatchdog_periods(i) = 500
        Next i
        ' Mode 0 for all eight watchdogs.
        Config.RxWatchdog_Mode = 0
        Config.TxWatchdog_Mode = 0
    End Sub

    'This class overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        Try
            If disposing AndAlso components IsNot Nothing Then
                components.Dispose()
            End If
        Finally
            ' In Finally so that the base class, and with it the serial port, is disposed even if
            ' disposing the components throws.
            MyBase.Dispose(disposing)
        End Try
    End Sub

    'NOTE: The following procedure is required by the Component Designer
    'It can be modified using the Component Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container
    End Sub

    ''' <summary>
    ''' Shadows hides the base event and the base Modbus members below from users of this class. The
    ''' class still uses the base versions through MyBase and handles the base event in
    ''' PC_Slave_WriteMultipleRegisters.
    ''' </summary>
    <System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Never), _
      System.ComponentModel.BrowsableAttribute(False), _
      System.ComponentModel.DesignerSerializationVisibility(System.ComponentModel.DesignerSerializationVisibility.Hidden)> _
    Public Shadows Event Slave_WriteMultipleRegisters(ByVal address As UShort, ByVal quantity As UInteger, ByVal registers() As Short)

    ''' <hide><summary>
    '''  Not supported function
    ''' </summary></hide>
    <System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Never), _
      System.ComponentModel.BrowsableAttribute(False), _
      System.ComponentModel.DesignerSerializationVisibility(System.ComponentModel.DesignerSerializationVisibility.Hidden)> _
    Public Shadows Function WriteMultipleRegisters(ByVal address As UShort, ByVal quantity As UShort, ByVal registers() As Short) As Result
        '   DO NOTHING
        Return Result.NotSupportedService
    End Function

    ''' <hide><summary>
    '''  Not supported function
    ''' </summary></hide>
    <System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Never), _
      System.ComponentModel.BrowsableAttribute(False), _
      System.ComponentModel.DesignerSerializationVisibility(System.ComponentModel.DesignerSerializationVisibility.Hidden)> _
    Public Shadows Function getReset() As Boolean
        '   DO NOTHING
        Return False
    End Function

    ''' <hide><summary>
    '''  Not supported function
    ''' </summary></hide>
    <System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Never), _
        System.ComponentModel.BrowsableAttribute(False), _
      System.ComponentModel.DesignerSerializationVisibility(System.ComponentModel.DesignerSerializationVisibility.Hidden)> _
    Public Shadows Sub clearReset()
        '   DO NOTHING
    End Sub

    ''' <hide><summary>
    '''  Not supported function
    ''' </summary></hide>
    <System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Never), _
       System.ComponentModel.BrowsableAttribute(False), _
      System.ComponentModel.DesignerSerializationVisibility(System.ComponentModel.DesignerSerializationVisibility.Hidden)> _
    Public Shadows Function WriteUserDefinedRegisters(ByVal fc As Byte, ByVal address As UShort, ByVal quantity As UShort, ByVal registers() As Short) As Result
        '   DO NOTHING
        Return Result.NotSupportedService
    End Function

    ''' <hide><summary>
    '''  Not supported function
    ''' </summary></hide>
    <System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Never), _
       System.ComponentModel.BrowsableAttribute(False), _
      System.ComponentModel.DesignerSerializationVisibility(System.ComponentModel.DesignerSerializationVisibility.Hidden)> _
    Public Shadows Function ReadUserDefinedRegisters(ByVal fc As Byte, ByVal address As UShort, ByVal quantity As UShort, ByVal registers() As Short) As Result
        ' Only callers of this class get NotSupportedService here; ReadHardwareConfig calls the
        ' base version through MyBase.
        Return Result.NotSupportedService
    End Function

    ''' <hide><summary>
    '''  Not supported function
    ''' </summary></hide>
    <System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Never), _
       System.ComponentModel.BrowsableAttribute(False), _
      System.ComponentModel.DesignerSerializationVisibility(System.ComponentModel.DesignerSerializationVisibility.Hidden)> _
    Public Shadows Function WriteMultipleRegisters_Sync(ByVal address As UShort, ByVal quantity As UShort, ByVal registers() As Short) As Result
        '   DO NOTHING
        Return Result.NotSupportedService
    End Function

    ''' <hide><summary>
    '''  Not supported function
    ''' </summary></hide>
    <System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Never), _
       System.ComponentModel.BrowsableAttribute(False), _
      System.ComponentModel.DesignerSerializationVisibility(System.ComponentModel.DesignerSerializationVisibility.Hidden)> _
    Public Shadows Function WriteUserDefinedRegisters_Sync(ByVal fc As Byte, ByVal address As UShort, ByVal quantity As UShort, ByVal registers() As Short) As Result
        '   DO NOTHING
        Return Result.NotSupportedService
    End Function

    ''' <hide><summary>
    '''  Not supported function
    ''' </summary></hide>
    <System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Never), _
       System.ComponentModel.BrowsableAttribute(False), _
      System.ComponentModel.DesignerSerializationVisibility(System.ComponentModel.DesignerSerializationVisibility.Hidden)> _
    Public Shadows Function ReadUserDefinedRegisters_Sync(ByVal fc As Byte, ByVal address As UShort, ByVal quantity As UShort, ByVal registers() As Short) As Result
        '   DO NOTHING
        Return Result.NotSupportedService
    End Function

    ''' <hide><summary>
    '''  Not supported function
    ''' </summary></hide>
    <System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Never), _
      System.ComponentModel.BrowsableAttribute(False), _
      System.ComponentModel.DesignerSerializationVisibility(System.ComponentModel.DesignerSerializationVisibility.Hidden)> _
    Public Shadows Property Parity()

    ''' <hide><summary>
    '''  Not supported function
    ''' </summary></hide>
    <System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Never), _
      System.ComponentModel.BrowsableAttribute(False), _
      System.ComponentModel.DesignerSerializationVisibility(System.ComponentModel.DesignerSerializationVisibility.Hidden)> _
    Public Shadows Property StopBits()

    ''' <hide><summary>
    '''  Not supported function
    ''' </summary></hide>
    <System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Never), _
      System.ComponentModel.BrowsableAttribute(False), _
      System.ComponentModel.DesignerSerializationVisibility(System.ComponentModel.DesignerSerializationVisibility.Hidden)> _
    Public Shadows Property MCU_ID()

    ''' <hide><summary>
    '''  Not supported function
    ''' </summary></hide>
    <System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Never), _
      System.ComponentModel.BrowsableAttribute(False), _
      System.ComponentModel.DesignerSerializationVisibility(System.ComponentModel.DesignerSerializationVisibility.Hidden)> _
    Public Shadows Property PC_ID()

    ''' <hide><summary>
    '''  Not supported function
    ''' </summary></hide>
    <System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Never), _
      System.ComponentModel.BrowsableAttribute(False), _
      System.ComponentModel.DesignerSerializationVisibility(System.ComponentModel.DesignerSerializationVisibility.Hidden)> _
    Public Shadows Property PC_UserDefinedRead_FC() As String()

    ''' <hide><summary>
    '''  Not supported function
    ''' </summary></hide>
    <System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Never), _
      System.ComponentModel.BrowsableAttribute(False), _
      System.ComponentModel.DesignerSerializationVisibility(System.ComponentModel.DesignerSerializationVisibility.Hidden)> _
   Public Shadows Property PC_UserDefinedWrite_FC() As String()

    '''<summary>Set/Read the CAN Bus BaudRate, from 25000 to 1000000, default: 250000</summary>
    <System.ComponentModel.Description("CAN Bus BaudRate: 25000 to 1000000")> _
    Public Property BaudRate() As Integer
        Get
            Return Config.CAN_BaudRate
        End Get
        Set(ByVal value As Integer)
            ' Out-of-range values show a message box and keep the previous rate; nothing is
            ' thrown.
            If value > 1000000 Then
                MsgBox("Error CAN BUS BaudRate, it cannot be over 1M", MsgBoxStyle.Information, "Error in BaudRate")
                Exit Property
            End If
            If value < 25000 Then
                MsgBox("Error CAN BUS BaudRate, it cannot be lower than 25K", MsgBoxStyle.Information, "Error in BaudRate")
                Exit Property
            End If
            ' Stored only; the device gets it on the next Open or WriteHardwareConfig.
            Config.CAN_BaudRate = value
        End Set
    End Property

    '''<summary>Set/Read the number of watchdogs device, from 1 to 8, default:1</summary>
    <System.ComponentModel.Description("Device Quantities: 1 to 8, which decide how many watchdaogs")> _
    Public Property DeviceQTY() As Integer
        Get
            Return Config.DeviceQty
        End Get
        Set(ByVal value As Integer)
            ' Out-of-range values show a message box and keep the previous quantity.
            If value > 8 OrElse value < 1 Then
                MsgBox("Error Divice Quantity, it should be 1 to 8", MsgBoxStyle.Information, "Error in Device QTY")
                Exit Property
            End If
            Config.DeviceQty = value
        End Set

    End Property

    '''<summary>Set/Read Rx watchdog0 enable status, default:0(disable)</summary>
    <System.ComponentModel.Description("Enable Rx Watchdog0")> _
    Public Property RxWatchdog0Enable() As Boolean
        Get
            ' Bit 31 of a watchdog ID is a disable flag, so a set bit reads as False.
            If Config.RxWatchdog_CAN_ID(0) And CAN_ID_Feature.Disabled Then
                Return False
            Else
                Return True
            End If
        End Get
        Set(ByVal value As Boolean)
            If value Then
                ' Changing bit 31 leaves the ID, extended and sync bits as they are.
                Config.RxWatchdog_CAN_ID(0) = Config.RxWatchdog_CAN_ID(0) And &H7FFFFFFF
            Else
                Config.RxWatchdog_CAN_ID(0) = Config.RxWatchdog_CAN_ID(0) Or CAN_ID_Feature.Disabled
            End If
        End Set
    End Property
    ''' <summary>
    ''' Same bit-31 rule for every Rx and Tx watchdog number below.
    ''' </summary>
    <System.ComponentModel.Description("Enable Rx Watchdog1")> _
    Public Property RxWatchdog1Enable() As Boolean
        Get
            If Config.RxWatchdog_CAN_ID(1) And CAN_ID_Feature.Disabled Then
                Return False
            Else
                Return True
            End If
        End Get
        Set(ByVal value As Boolean)
            If value Then
                Config.RxWatchdog_CAN_ID(1) = Config.RxWatchdog_CAN_ID(1) And &H7FFFFFFF
            Else
                Config.RxWatchdog_CAN_ID(1) = Config.RxWatchdog_CAN_ID(1) Or CAN_ID_Feature.Disabled
            End If
        End Set
    End Property
    <System.ComponentModel.Description("Enable Rx Watchdog2")> _
    Public Property RxWatchdog2Enable() As Boolean
        Get
            If Config.RxWatchdog_CAN_ID(2) And CAN_ID_Feature.Disabled Then
                Return False
            Else
                Return True
            End If
        End Get
        Set(ByVal value As Boolean)
            If value Then
                Config.RxWatchdog_CAN_ID(2) = Config.RxWatchdog_CAN_ID(2) And &H7FFFFFFF
            Else
                Config.RxWatchdog_CAN_ID(2) = Config.RxWatchdog_CAN_ID(2) Or CAN_ID_Feature.Disabled
            End If
        End Set
    End Property
    <System.ComponentModel.Description("Enable Rx Watchdog3")> _
    Public Property RxWatchdog3Enable() As Boolean
        Get
            If Config.RxWatchdog_CAN_ID(3) And CAN_ID_Feature.Disabled Then
                Return False
            Else
                Return True
            End If
        End Get
        Set(ByVal value As Boolean)
            If value Then
                Config.RxWatchdog_CAN_ID(3) = Config.RxWatchdog_CAN_ID(3) And &H7FFFFFFF
            Else
                Config.RxWatchdog_CAN_ID(3) = Config.RxWatchdog_CAN_ID(3) Or CAN_ID_Feature.Disabled
            End If
        End Set
    End Property
    <System.ComponentModel.Description("Enable Rx Watchdog4")> _
    Public Property RxWatchdog4Enable() As Boolean
        Get
            If Config.RxWatchdog_CAN_ID(4) And CAN_ID_Feature.Disabled Then
                Return False
            Else
                Return True
            End If
        End Get
        Set(ByVal value As Boolean)
            If value Then
                Config.RxWatchdog_CAN_ID(4) = Config.RxWatchdog_CAN_ID(4) And &H7FFFFFFF
            Else
                Config.RxWatchdog_CAN_ID(4) = Config.RxWatchdog_CAN_ID(4) Or CAN_ID_Feature.Disabled
            End If
        End Set
    End Property
    <System.ComponentModel.Description("Enable Rx Watchdog5")> _
    Public Property RxWatchdog5Enable() As Boolean
        Get
            If Config.RxWatchdog_CAN_ID(5) And CAN_ID_Feature.Disabled Then
                Return False
            Else
                Return True
            End If
        End Get
        Set(ByVal value As Boolean)
            If value Then
                Config.RxWatchdog_CAN_ID(5) = Config.RxWatchdog_CAN_ID(5) And &H7FFFFFFF
            Else
                Config.RxWatchdog_CAN_ID(5) = Config.RxWatchdog_CAN_ID(5) Or CAN_ID_Feature.Disabled
            End If
        End Set
    End Property
    <System.ComponentModel.Description("Enable Rx Watchdog6")> _
    Public Property RxWatchdog6Enable() As Boolean
        Get
            If Config.RxWatchdog_CAN_ID(6) And CAN_ID_Feature.Disabled Then
                Return False
            Else
                Return True
            End If
        End Get
        Set(ByVal value As Boolean)
            If value Then
                Config.RxWatchdog_CAN_ID(6) = Config.RxWatchdog_CAN_ID(6) And &H7FFFFFFF
            Else
                Config.RxWatchdog_CAN_ID(6) = Config.RxWatchdog_CAN_ID(6) Or CAN_ID_Feature.Disabled
            End If
        End Set
    End Property
    <System.ComponentModel.Description("Enable Rx Watchdog7")> _
    Public Property RxWatchdog7Enable() As Boolean
        Get
            If Config.RxWatchdog_CAN_ID(7) And CAN_ID_Feature.Disabled Then
                Return False
            Else
                Return True
            End If
        End Get
        Set(ByVal value As Boolean)
            If value Then
                Config.RxWatchdog_CAN_ID(7) = Config.RxWatchdog_CAN_ID(7) And &H7FFFFFFF
            Else
                Config.RxWatchdog_CAN_ID(7) = Config.RxWatchdog_CAN_ID(7) Or CAN_ID_Feature.Disabled
            End If
        End Set
    End Property

    '''<summary>Set/Read Tx watchdog0 enable status, default:0(disable)</summary>
    <System.ComponentModel.Description("Enable Tx Watchdog0")> _
    Public Property TxWatchdog0Enable() As Boolean
        Get
            If Config.TxWatchdog_CAN_ID(0) And CAN_ID_Feature.Disabled Then
                Return False
            Else
                Return True
            End If
        End Get
        Set(ByVal value As Boolean)
            If value Then
                Config.TxWatchdog_CAN_ID(0) = Config.TxWatchdog_CAN_ID(0) And &H7FFFFFFF
            Else
                Config.TxWatchdog_CAN_ID(0) = Config.TxWatchdog_CAN_ID(0) Or CAN_ID_Feature.Disabled
            End If
        End Set
    End Property
    <System.ComponentModel.Description("Enable Tx Watchdog1")> _
    Public Property TxWatchdog1Enable() As Boolean
        Get
            If Config.TxWatchdog_CAN_ID(1) And CAN_ID_Feature.Disabled Then
                Return False
            Else
                Return True
            End If
        End Get
        Set(ByVal value As Boolean)
            If value Then
                Config.TxWatchdog_CAN_ID(1) = Config.TxWatchdog_CAN_ID(1) And &H7FFFFFFF
            Else
                Config.TxWatchdog_CAN_ID(1) = Config.TxWatchdog_CAN_ID(1) Or CAN_ID_Feature.Disabled
            End If
        End Set
    End Property
    <System.ComponentModel.Description("Enable Tx Watchdog2")> _
    Public Property TxWatchdog2Enable() As Boolean
        Get
            If Config.TxWatchdog_CAN_ID(2) And CAN_ID_Feature.Disabled Then
                Return False
            Else
                Return True
            End If
        End Get
        Set(ByVal value As Boolean)
            If value Then
                Config.TxWatchdog_CAN_ID(2) = Config.TxWatchdog_CAN_ID(2) And &H7FFFFFFF
            Else
                Config.TxWatchdog_CAN_ID(2) = Config.TxWatchdog_CAN_ID(2) Or CAN_ID_Feature.Disabled
            End If
        End Set
    End Property
    <System.ComponentModel.Description("Enable Tx Watchdog3")> _
    Public Property TxWatchdog3Enable() As Boolean
        Get
            If Config.TxWatchdog_CAN_ID(3) And CAN_ID_Feature.Disabled Then
                Return False
            Else
                Return True
            End If
        End Get
        Set(ByVal value As Boolean)
            If value Then
                Config.TxWatchdog_CAN_ID(3) = Config.TxWatchdog_CAN_ID(3) And &H7FFFFFFF
            Else
                Config.TxWatchdog_CAN_ID(3) = Config.TxWatchdog_CAN_ID(3) Or CAN_ID_Feature.Disabled
            End If
        End Set
    End Property
    <System.ComponentModel.Description("Enable Tx Watchdog4")> _
    Public Property TxWatchdog4Enable() As Boolean
        Get
            If Config.TxWatchdog_CAN_ID(4) And CAN_ID_Feature.Disabled Then
                Return False
            Else
                Return True
            End If
        End Get
        Set(ByVal value As Boolean)
            If value Then
                Config.TxWatchdog_CAN_ID(4) = Config.TxWatchdog_CAN_ID(4) And &H7FFFFFFF
            Else
                Config.TxWatchdog_CAN_ID(4) = Config.TxWatchdog_CAN_ID(4) Or CAN_ID_Feature.Disabled
            End If
        End Set
    End Property
    <System.ComponentModel.Description("Enable Tx Watchdog5")> _
    Public Property TxWatchdog5Enable() As Boolean
        Get
            If Config.TxWatchdog_CAN_ID(5) And CAN_ID_Feature.Disabled Then
                Return False
            Else
                Return True
            End If
        End Get
        Set(ByVal value As Boolean)
            If value Then
                Config.TxWatchdog_CAN_ID(5) = Config.TxWatchdog_CAN_ID(5) And &H7FFFFFFF
            Else
                Config.TxWatchdog_CAN_ID(5) = Config.TxWatchdog_CAN_ID(5) Or CAN_ID_Feature.Disabled
            End If
        End Set
    End Property
    <System.ComponentModel.Description("Enable Tx Watchdog6")> _
    Public Property TxWatchdog6Enable() As Boolean
        Get
            If Config.TxWatchdog_CAN_ID(6) And CAN_ID_Feature.Disabled Then
                Return False
            Else
                Return True
            End If
        End Get
        Set(ByVal value As Boolean)
            If value Then
                Config.TxWatchdog_CAN_ID(6) = Config.TxWatchdog_CAN_ID(6) And &H7FFFFFFF
            Else
                Config.TxWatchdog_CAN_ID(6) = Config.TxWatchdog_CAN_ID(6) Or CAN_ID_Feature.Disabled
            End If
        End Set
    End Property
    <System.ComponentModel.Description("Enable Tx Watchdog7")> _
    Public Property TxWatchdog7Enable() As Boolean
        Get
            If Config.TxWatchdog_CAN_ID(7) And CAN_ID_Feature.Disabled Then
                Return False
            Else
                Return True
            End If
        End Get
        Set(ByVal value As Boolean)
            If value Then
                Config.TxWatchdog_CAN_ID(7) = Config.TxWatchdog_CAN_ID(7) And &H7FFFFFFF
            Else
                Config.TxWatchdog_CAN_ID(7) = Config.TxWatchdog_CAN_ID(7) Or CAN_ID_Feature.Disabled
            End If
        End Set
    End Property

    '''<summary>
    ''' Set/Read Rx Watchdog CAN ID, eg. "123"(standard CAN ID) or "12345678x"(extend CAN ID)
    ''' </summary>
    <System.ComponentModel.Description("Rx Watchdog CAN ID in Hex and suffix with x if extended ID ")> _
    Property RxWatchdogCANID() As String()
        Get
            Dim res(7) As String
            Dim i As Integer
            For i = 0 To 7
                ' Bit 30 marks an extended ID, shown as the low 29 bits plus "x"; otherwise only
                ' the low 11 bits are shown. &H40012345 reads "12345x" and &H123 reads "123", with
                ' lowercase digits.
                If (Config.RxWatchdog_CAN_ID(i) And CAN_ID_Feature.Mask4CANIDType) = CAN_ID_Type.Extended Then
                    res(i) = Convert.ToString(Config.RxWatchdog_CAN_ID(i) And CAN_ID_Feature.Mask4Got29BitID, 16) + "x"
                Else
                    res(i) = Convert.ToString(Config.RxWatchdog_CAN_ID(i) And CAN_ID_Feature.Mask4Got11BitID, 16)
                End If
            Next i
            Return res
        End Get
        Set(ByVal value As String())
            Dim i As Integer
            Dim s1 As String
            Dim v As UInt32
            For i = 0 To 7
                ' Only as many watchdogs as the array has entries are updated; entries past the
                ' eighth are ignored.
                If i = value.Length Then Exit For
                Try
                    If Microsoft.VisualBasic.Trim(value(i)).EndsWith("x") OrElse Microsoft.VisualBasic.Trim(value(i)).EndsWith("X") Then
                        s1 = Microsoft.VisualBasic.Trim(value(i))
                        s1 = s1.Substring(0, s1.Length - 1)
                        v = Convert.ToUInt32(s1, 16)
                        ' &HE0000000 keeps bits 31..29 (disable, extended, sync), and bit 30 is
                        ' then set to mark the extended ID.
                        Config.RxWatchdog_CAN_ID(i) = (Config.RxWatchdog_CAN_ID(i) And &HE0000000L) Or v
                        Config.RxWatchdog_CAN_ID(i) = (Config.RxWatchdog_CAN_ID(i) Or CAN_ID_Type.Extended)
                    Else
                        v = Convert.ToUInt32(value(i), 16)
                        ' &HA0000000 keeps the disable and sync bits and clears bit 30, marking a
                        ' standard ID.
                        Config.RxWatchdog_CAN_ID(i) = (Config.RxWatchdog_CAN_ID(i) And &HA0000000L) Or v
                    End If
                Catch ex As Exception
                    ' The failed entry keeps its previous ID, and the loop goes on with the next
                    ' one.
                    MsgBox("Error input for CAN ID: You must use Hex data", MsgBoxStyle.Information, "CAN ID Input Error")
                End Try
            Next i
        End Set
    End Property

    '''<summary>
    ''' Set/Read Tx Watchdog CAN ID, eg. "123"(standard CAN ID) or "12345678x"(extend CAN ID)
    ''' </summary>
    <System.ComponentModel.Description("Tx Watchdog CAN ID in Hex and suffix with x if extended ID ")> _
    Property TxWatchdogCANID() As String()
        Get
            ' Same encoding and parsing as RxWatchdogCANID, applied to the Tx IDs.
            Dim res(7) As String
            Dim i As Integer
            For i = 0 To 7
                If (Config.TxWatchdog_CAN_ID(i) And CAN_ID_Feature.Mask4CANIDType) = CAN_ID_Type.Extended Then
                    res(i) = Convert.ToString(Config.TxWatchdog_CAN_ID(i) And CAN_ID_Feature.Mask4Got29BitID, 16) + "x"
                Else
                    res(i) = Convert.ToString(Config.TxWatchdog_CAN_ID(i) And CAN_ID_Feature.Mask4Got11BitID, 16)
                End If
            Next i
            Return res
        End Get
        Set(ByVal value As String())
            Dim i As Integer
            Dim s1 As String
            Dim v As UInt32
            For i = 0 To 7
                If i = value.Length Then Exit For
                Try
                    If Microsoft.VisualBasic.Trim(value(i)).EndsWith("x") OrElse Microsoft.VisualBasic.Trim(value(i)).EndsWith("X") Then
                        s1 = Microsoft.VisualBasic.Trim(value(i))
                        s1 = s1.Substring(0, s1.Length - 1)
                        v = Convert.ToUInt32(s1, 16)
                        Config.TxWatchdog_CAN_ID(i) = (Config.TxWatchdog_CAN_ID(i) And &HE0000000L) Or v
                        Config.TxWatchdog_CAN_ID(i) = (Config.TxWatchdog_CAN_ID(i) Or CAN_ID_Type.Extended)
                    Else
                        v = Convert.ToUInt32(value(i), 16)
                        Config.TxWatchdog_CAN_ID(i) = (Config.TxWatchdog_CAN_ID(i) And &HA0000000L) Or v
                    End If
                Catch ex As Exception
                    MsgBox("Error input for CAN ID: You must use Hex data", MsgBoxStyle.Information, "CAN ID Input Error")
                End Try
            Next i
        End Set
    End Property


    '''<summary> 
    ''' This event reports the rxed CAN Bus frames, these frames are filtered by HW Filters configuration
    ''' </summary>
    ''' <param name="FrameQty">Rxd CAN Bus Frames</param>
    ''' <param name="CANID">Standard CAN ID is stored in low 11 bits, Extended CAN ID is stored in low 29 bits.</param>
    ''' <param name="Remote">Remote Frame, all data is "0"</param>
    ''' <param name="DLC">Valid Data Length: 0 - 8</param>
    ''' <param name="Data">The received data , for DLC elements is valid(with MSB)</param>
    ''' <param name="timestamp">Timestamp, this value has overflow time, don't be used to calculate the time interval</param>
    ''' <remarks></remarks>
    <System.ComponentModel.Description("Received CAN BUS Frames")> _
      Public Event Receive_CANBUS_Frames(ByVal FrameQty As UInt16, ByVal CANID() As UInt32, ByVal Remote() As Boolean, _
                 ByVal DLC() As Byte, ByVal Data(,) As Byte, ByVal timestamp() As UInt32)

    '''<summary> 
    ''' This event reports the CAN BUS Status
    ''' After Error, you must call open method to setup device.
    ''' </summary>
    ''' <param name="RxErrCount">Rx Error Count, <=255</param>
    ''' <param name="TxErrCount">Tx Error Count, <=255</param>
    ''' <param name="BusOFF">True, some error occured, Buss off</param>
    ''' <param name="CANBUS_Rxd_Overflow">True, some CAN Bus Frames were lost</param>
    ''' <param name="PC_txd_Overflow">True, please re-setup PC send buffer</param>
    ''' <param name="HW_Memory4CANRxd_Overflow">True, software buffer is full</param>
    ''' <param name="DeviceCOMFaultFlag">Each bit represent each device's watchdog status, when bit is 1 that means its watchdog timeout</param>
    ''' <remarks></remarks>
    <System.ComponentModel.Description("Report CAN BUS Off, Tx/Rx error Count and Communication Error based on Rx Watchdog")> _
    Public Event Report_CANBUS_Error(ByVal RxErrCount As Byte, ByVal TxErrCount As Byte, ByVal BusOFF As Boolean, _
                        ByVal CANBUS_Rxd_Overflow As Boolean, ByVal PC_txd_Overflow As Boolean, ByVal HW_Memory4CANRxd_Overflow As Boolean, _
                        ByVal DeviceCOMFaultFlag As Byte)
    ''' <summary>
    ''' While opened, enabling needs no write, and disabling sends &amp;HFF00 at address 0, the same
    ''' write Close makes. When not opened, 1 or 0 goes to register 310 with function code &amp;HE.
    ''' </summary>
    Private Function EnableCAN(ByVal Enable As Boolean) As Result
        If IamOpened Then
            Dim reg(7) As Int16
            If Enable Then
                Return Result.NoError
            Else
                reg(0) = &HFF00S
            End If
            Return MyBase.WriteMultipleRegisters_Sync(0, 8, reg)
        Else
            Dim reg(1) As Int16
            reg(0) = IIf(Enable, 1, 0)
            Return MyBase.WriteUserDefinedRegisters_Sync(&HE, 310, 1, reg)
        End If
    End Function

    ''' <summary>Reset MCU</summary>
    '''<remarks>
    ''' </remarks>
    Public Function ResetMCU() As Boolean
        ' The port is closed afterwards only if this call opened it, on success and on failure
        ' alike.
        Dim PortisOpenedBeforeCall As Boolean = CType(Me, System.IO.Ports.SerialPort).IsOpen
        Dim reg(7) As Int16
        If Not CType(Me, System.IO.Ports.SerialPort).IsOpen Then
            Try
                CType(Me, System.IO.Ports.SerialPort).Open()
            Catch ex As Exception
                MsgBox(ex.Message)
                Return False
            End Try
        End If
        ' &HFF05 is also the value the status handler accepts as close confirmation. IamOpened is
        ' not changed here.
        reg(0) = &HFF05S
        ' Sent as an 8-register write at address 0, the same layout Close uses.
        Dim res As Result = MyBase.WriteMultipleRegisters_Sync(0, 8, reg)
        If res = Result.NoError Then
            If PortisOpenedBeforeCall = False Then
                CType(Me, System.IO.Ports.SerialPort).Close()
            End If
            Return True
        Else
            If PortisOpenedBeforeCall = False Then
                CType(Me, System.IO.Ports.SerialPort).Close()
            End If
            Return False
        End If
    End Function

    '''<summary> 
    ''' Open CAN Bus Device, must be called before any transmit operation
    ''' Before Setup registers in MCU, the current FW status will be changed to IDEL mode, CAN BUS no frame is trasmitted/received
    ''' </summary>
    Public Function Open() As Boolean
        ' After a device reset reported by the base class, the local opened and closing flags no
        ' longer match the device. Both are cleared so the full configuration is sent again below.
        If MyBase.getReset() = True Then
            IamOpened = False
            closeSignal = False
            MyBase.clearReset()
        End If
        ' A repeated Open returns True without sending Config again. Settings changed after Open
        ' go out only through WriteHardwareConfig, or through a confirmed Close followed by a new
        ' Open.
        If IamOpened = True Then Return True

        ' Waits, for one second at most, until the status handler sees &HFF05 in the fourth status
        ' register and clears closeSignal after a Close. The status handler must be able to run
        ' while Open waits here. Without that confirmation closeSignal is cleared here, and the
        ' full configuration below opens the device again.
        Dim closeDeadline As Date = Date.Now.AddSeconds(1)
        While System.Threading.Volatile.Read(closeSignal) = True AndAlso Date.Now < closeDeadline
            System.Threading.Thread.Sleep(1)
        End While
        closeSignal = False

        ' Remembered so that a failed Open closes the port only if this call opened it. After
        ' success the port stays open either way.
        Dim PortisOpenedBeforeCall As Boolean = CType(Me, System.IO.Ports.SerialPort).IsOpen
        If Not CType(Me, System.IO.Ports.SerialPort).IsOpen Then
            Try
                CType(Me, System.IO.Ports.SerialPort).Open()
            Catch ex As Exception
                ' One retry after 150 ms. A second failure shows the message and returns False,
                ' with IamOpened unchanged.
                System.Threading.Thread.Sleep(150)
                Try
                    CType(Me, System.IO.Ports.SerialPort).Open()
                Catch ex2 As Exception
                    MsgBox(ex2.Message)
                    Return False
                End Try
            End Try
        End If
        ' Config_Regs is refreshed from Config first, so the table carries the current settings.
        ConfigStru2Regs()
        Dim table(110) As Short
        Dim i As Integer

        For i = 0 To 109
            table(i) = Config_Regs(i)
        Next i
        ' Address 200 plus the 110 configuration registers puts this 111th register at address
        ' 310, the same register EnableCAN writes with function code &HE when not opened.
        ' WriteHardwareConfig sends only the 110 and so never writes it.
        table(110) = 1
        ' Up to four attempts in total, each resending the same table.
        Dim res As Result = MyBase.WriteUserDefinedRegisters_Sync(&HE, 200, 111, table) '200   0xc8
        If res <> Result.NoError Then
            'doing the retry
            res = MyBase.WriteUserDefinedRegisters_Sync(&HE, 200, 111, table) '200   0xc8
            If res <> Result.NoError Then
                'doing the retry
                res = MyBase.WriteUserDefinedRegisters_Sync(&HE, 200, 111, table) '200   0xc8
                If res <> Result.NoError Then
                    'doing the retry
                    res = MyBase.WriteUserDefinedRegisters_Sync(&HE, 200, 111, table) '200   0xc8
                    If res <> Result.NoError Then
                        ' Only a port this call opened is closed again, and IamOpened stays False.
                        If PortisOpenedBeforeCall = False Then
                            CType(Me, System.IO.Ports.SerialPort).Close()
                        End If
                        Return False
                    End If
                End If
            End If
        End If
        ' Set only after the device has accepted the table. The transmit methods refuse to run
        ' until this is True.
        IamOpened = True
        Return True
    End Function

    '''<summary> 
    ''' Close CAN Bus Device, after call this function, the current FW status 
    ''' will be changed to IDEL mode
    ''' </summary>
    Public Sub Close()
        ' Does nothing unless both the port is open and the device was opened.
        If Not CType(Me, System.IO.Ports.SerialPort).IsOpen Then Exit Sub
        If IamOpened = False Then Exit Sub
        Dim reg(7) As Int16
        reg(0) = &HFF00S
        Dim res As Result = MyBase.WriteMultipleRegisters_Sync(0, 8, reg)
        ' After a failed write nothing changes, so the device still counts as opened.
        If res <> Result.NoError Then
            Exit Sub
        End If
        ' IamOpened stays True until the status handler confirms the close, and the port stays
        ' open; CloseCOM closes it.
        closeSignal = True
    End Sub

    '''<summary> 
    ''' Close Communication Port
    ''' </summary>
    ''' <remarks>
    ''' Close Communication Port, but it will not close CAN Bus Device
    ''' </remarks>
    Public Sub CloseCOM()
        ' Leaves IamOpened as it is.
        CType(Me, System.IO.Ports.SerialPort).Close()
    End Sub

    '''<summary> 
    '''Checking whether CAN Bus Device has been opened or not
    ''' </summary>
    ''' <returns>Boolean: opened or not</returns>
    ''' <remarks></remarks>
    Public Function IsOpen() As Boolean
        ' Both the port and the device must be open, because IamOpened alone stays True after
        ' CloseCOM.
        If CType(Me, System.IO.Ports.SerialPort).IsOpen = False Then
            Return False
        End If
        Return IamOpened
    End Function

    '''<summary> 
    ''' Reading the Hardware Configuration
    ''' </summary>
    Public Function ReadHardwareConfig() As Boolean
        If MyBase.getReset() = True Then
            IamOpened = False
            closeSignal = False
            MyBase.clearReset()
        End If
        ' Refused while opened: returns False and leaves Config unchanged.
        If IamOpened = True Then Return False
        Dim PortisOpenedBeforeCall As Boolean = CType(Me, System.IO.Ports.SerialPort).IsOpen
        If Not CType(Me, System.IO.Ports.SerialPort).IsOpen Then
            Try
                CType(Me, System.IO.Ports.SerialPort).Open()
            Catch ex As Exception
                MsgBox(ex.Message)
                Return False
            End Try
        End If
        'Read Config FROM HW
        Dim res As Result = MyBase.ReadUserDefinedRegisters_Sync(&HD, 200, 110, Config_Regs) '200   0xc8 
        If res <> Result.NoError Then
            If PortisOpenedBeforeCall = False Then
                Try
                    CType(Me, System.IO.Ports.SerialPort).Close()
                Catch ex As Exception
                    MsgBox(ex.Message)
                End Try
            End If

            Return False
        End If
        Regs2ConfigStru()
        ' Restores the port to the state it had before the call.
        If PortisOpenedBeforeCall = False Then
            CType(Me, System.IO.Ports.SerialPort).Close()
        End If
        Return True

    End Function

    ''' <summary>CAN Bus Device transmit CAN Frame with its ID, Only transmit, not including its data part.
    ''' This function don't check Rxd frames, it let you call more quickly.
    ''' This function is more use in Simulator, not for analyzer</summary>
    '''<param name="CANID">CAN ID: (bit31:30=00)Standard CAN ID is stored in low 11 bits, 
    ''' (bit31:30=10)Extended CAN ID is stored in low 29 bits.</param>
    Public Function CANtransmit(ByVal CANID As UInt32) As Result
        ' Returns MCUnotResponse without touching the port until Open has succeeded.
        If Not IamOpened Then Return Result.MCUnotResponse
        Dim reg(7) As Int16

        Static res1 As Boolean = True
        If res1 Then
            res1 = False
        End If

        ' The mask keeps the 29 ID bits and bit 30, and clears bits 31 and 29, before the ID is
        ' split into two registers: &H40012345 becomes &H4001 and &H2345.
        CANID = CANID And &H5FFFFFFFL
        ' After the mask the high word is at most &H5FFF, so it fits an Int16 without the sign
        ' adjustment the low word needs.
        reg(0) = (CANID >> 16) And &HFFFFL
        Dim ex8000 As UInt16 = CANID And &HFFFFL
        ' The low word is stored as its 16-bit pattern: &HABCD (43981) becomes -21555.
        reg(1) = IIf(ex8000 >= 32768, ex8000 - 65536, ex8000)
        ' &H8000 in the control word is the bit the receive handler reads as a remote frame; no
        ' DLC or data is sent.
        reg(2) = &H8000S

        ' One frame is 8 registers at address 0, sent with the base non-sync write. The result is
        ' returned as is, for the _Sync wrapper to test.
        Dim res As Result = MyBase.WriteMultipleRegisters(0, 8, reg)
        If res <> 303 Then res1 = True
        Return res
    End Function

    ''' <summary>
    ''' Synchronize Tx CAN Frames, it will return until Tx Completed
    ''' when Result=False, Timeout
    ''' </summary>
    ''' <param name="CANID">CAN ID: (bit31:30=00)Standard CAN ID is stored in low 11 bits, 
    ''' (bit31:30=10)Extended CAN ID is stored in low 29 bits.</param>
    ''' <remarks></remarks>
    Public Function CANtransmit_Sync(ByVal CANID As UInt32) As Boolean
        Dim res As Result = 303
        ' Repeats with no limit for as long as the call returns 303. Any other result ends the
        ' loop, and only NoError gives True.
        While res = 303
            res = CANtransmit(CANID)
        End While
        If res = Result.NoError Then
            Return True
        Else
            Return False
        End If
    End Function

    ''' <summary>CAN Bus Device transmit CAN Frames with its ID, Only transmit, not including its data part.
    ''' This function don't check Rxd frames, it let you call more quickly.
    ''' 
    ''' Note: Be carefull for the buffer size that you must prepare.
    ''' Only update valid CAN Frames: DLV>0 AND EnableCANTxWatchdog=True</summary>
    ''' <param name="CAN_FrameQty">CAN Frame SQty, from 1 to 16</param>
    ''' <param name="CANID">CAN_FrameQty length CAN IDs</param>
    ''' <remarks>CAN ID: (bit31:30=00)Standard CAN ID is stored in low 11 bits, 
    ''' (bit31:30=10)Extended CAN ID is stored in low 29 bits.
    ''' Even if you call CANtransmit() many times to update CAN ID and DLC and Data. but it can not guarantee (or 
    ''' very hard to say) that the MCU will receive every frame, because the MCU HW timer is about 10ms, and the 
    ''' MCU msg handle routine running every 10ms to check the HW buffer. If your function updates the buffer 
    ''' very fast, there must be many of them are lost</remarks>
    Public Function CANtransmit(ByVal CAN_FrameQty As SByte, ByVal CANID() As UInt32) As Result
        If Not IamOpened Then Return Result.MCUnotResponse
        ' Eight registers per frame. The array has one spare element, and the write sends only the
        ' first 8 * CAN_FrameQty.
        Dim reg(8 * CAN_FrameQty) As Int16
        Dim idx As Integer
        Static res1 As Boolean = True

        If res1 Then
            res1 = False
        End If
        ' CANID needs at least CAN_FrameQty entries.
        For idx = 0 To CAN_FrameQty - 1
            ' The mask is written back into the caller's CANID array, because arrays pass by
            ' reference even when declared ByVal.
            CANID(idx) = CANID(idx) And &H5FFFFFFFL
            reg(0 + idx * 8) = (CANID(idx) >> 16) And &HFFFFL

            Dim ex8000 As UInt16 = CANID(idx) And &HFFFFL
            reg(1 + idx * 8) = IIf(ex8000 >= 32768, ex8000 - 65536, ex8000)
            reg(2 + idx * 8) = &H8000S
        Next idx
        Dim res As Result = MyBase.WriteMultipleRegisters(0, 8 * CAN_FrameQty, reg)
        If res <> 303 Then res1 = True
        Return res
    End Function


    ''' <summary>Synchronize Tx CAN Frames, it will return until Tx Completed
    ''' when Result=False, Timeout
    ''' </summary>
    ''' <param name="CAN_FrameQty">CAN Frame SQty, from 1 to 16</param>
    ''' <param name="CANID">CAN_FrameQty length CAN IDs</param>
    ''' <remarks>CAN ID: (bit31:30=00)Standard CAN ID is stored in low 11 bits, 
    ''' (bit31:30=10)Extended CAN ID is stored in low 29 bits.</remarks>
  Public Function CANtransmit_Sync(ByVal CAN_FrameQty As SByte, ByVal CANID() As UInt32) As Boolean
        Dim res As Result = 303
        ' Same unbounded retry on 303 as the single-ID wrapper.
        While res = 303
            res = CANtransmit(CAN_FrameQty, CANID)
        End While
        If res = Result.NoError Then
            Return True
        Else
            Return False
        End If
    End Function

    '''<summary> 
    ''' CAN Bus Transmit CAN Frame with its ID and Dlc, Data parameter, including its data part.
    ''' This function don't check Rxd frames, it let you call more quickly.
    ''' </summary>
    ''' <param name="CANID">CAN ID: (bit31:30=00)Standard CAN ID is stored in low 11 bits, 
    ''' (bit31:30=10)Extended CAN ID is stored in low 29 bits.</param>
    ''' <param name="DLC">DLCt Data Length: 0-8</param>
    ''' <param name="Data">DLC elements Data to be tranmited</param>
    Public Function CANtransmit(ByVal CANID As UInt32, ByVal DLC As Byte, ByVal Data() As Byte) As Result
        If Not IamOpened Then Return Result.MCUnotResponse
        Dim reg(7) As Int16
        Static res1 As Boolean = True
        If res1 Then
            res1 = False
        End If

        CANID = CANID And &H5FFFFFFFL
        reg(0) = (CANID >> 16) And &HFFFFL
        Dim ex8000 As UInt16 = CANID And &HFFFFL
        reg(1) = IIf(ex8000 >= 32768, ex8000 - 65536, ex8000)

        ' A DLC above 8 is sent as 8, and only the first 8 Data bytes are ever read.
        reg(2) = IIf(DLC > 8, 8, DLC)

        ' Data needs as many entries as the DLC, up to 8. Bytes are packed in pairs, low byte
        ' first: Data(0) = &H34 and Data(1) = &H12 give &H1234. With an odd DLC the last data
        ' register has a zero high byte.
        If DLC > 0 Then
            ex8000 = Data(0S)
            If DLC > 1 Then
                ex8000 = Data(0S) + Data(1S) * &H100
            End If
            reg(3) = IIf(ex8000 >= 32768, ex8000 - 65536, ex8000)
        End If

        If DLC > 2 Then
            ex8000 = Data(2S)
            If DLC > 3 Then
                ex8000 = Data(2S) + Data(3S) * &H100
            End If
            reg(4) = IIf(ex8000 >= 32768, ex8000 - 65536, ex8000)
        End If

        If DLC > 4 Then
            ex8000 = Data(4S)
            If DLC > 5 Then
                ex8000 = Data(4S) + Data(5S) * &H100
            End If
            reg(5) = IIf(ex8000 >= 32768, ex8000 - 65536, ex8000)
        End If

        If DLC > 6 Then
            ex8000 = Data(6S)
            If DLC > 7 Then
                ex8000 = Data(6S) + Data(7S) * &H100
            End If
            reg(6) = IIf(ex8000 >= 32768, ex8000 - 65536, ex8000)
        End If

        ' Data registers past the DLC and the last register of the frame stay 0.
        Dim res As Result = MyBase.WriteMultipleRegisters(0, 8, reg)
        If res <> 303 Then res1 = True
        Return res
    End Function

    ''' <summary>Synchronize Tx CAN Frames, it will return until Tx Completed
    ''' when Result=False, Timeout
    ''' </summary>
    '''<param name="CANID">CAN ID: (bit31:30=00)Standard CAN ID is stored in low 11 bits, 
    ''' (bit31:30=10)Extended CAN ID is stored in low 29 bits.</param>
    ''' <param name="DLC">DLCt Data Length: 0-8</param>
    ''' <param name="Data">DLC elements Data to be tranmited</param>
    Public Function CANtransmit_Sync(ByVal CANID As UInt32, ByVal DLC As Byte, ByVal Data() As Byte) As Boolean
        Dim res As Result = 303
        ' Same unbounded retry on 303 as the single-ID wrapper.
        While res = 303
            res = CANtransmit(CANID, DLC, Data)
        End While
        If res = Result.NoError Then
            Return True
        Else
            Return False
        End If
    End Function


    '''<summary> 
    ''' CAN Bus Transmit CAN_FrameQty Frames Data and CAN ID, 
    ''' Be carefull for the buffer size that you must prepared:
    ''' Only update valid CAN Frames: DLV>0 AND EnableCANTxWatchdog=True
    ''' This function is not check Rxd frames, let you call more quickly.
    ''' </summary>
    ''' <param name="CAN_FrameQty">CAN Frame SQty, from 1 to 16</param>
    ''' <param name="CANID">CAN_FrameQty length CAN IDs: (bit31:30=00)Standard CAN ID is stored in low 11 bits, 
    ''' (bit31:30=10)Extended CAN ID is stored in low 29 bits.</param>
    ''' <param name="DLC">CAN_FrameQty length Data Length Code: 0-8</param>
    ''' <param name="Data">CAN_FrameQty length Array Data</param>
    ''' <remarks>Only update valid CAN Frames: DLV>0 AND EnableCANTxWatchdog=True
    ''' This function is not check Rxd frames, let you call more quickly. It can call more quick than CANtransmit(sbyte, CANID() As UInt32)
    ''' Even if you call CANtransmit() many times to update CAN ID and DLC and Data. but it can not guarantee (or 
    ''' very hard to say) that the MCU will receive every frame, because the MCU HW timer is about 10ms, and the 
    ''' MCU msg handle routine running every 10ms to check the HW buffer. If your function updates the buffer 
    ''' very fast, there must be many of them are lost</remarks>
    Public Function CANtransmit(ByVal CAN_FrameQty As SByte, ByVal CANID() As UInt32, ByVal DLC() As Byte, ByVal Data(,) As Byte) As Result
        If Not IamOpened Then Return Result.MCUnotResponse
        ' Same 8-register frame layout as the single-frame overload, repeated CAN_FrameQty times
        ' from register 0.
        Dim reg(CAN_FrameQty * 8) As Int16
        Dim idx As Integer
        Static res1 As Boolean = True
        If res1 Then
            res1 = False
        End If

        For idx = 0 To CAN_FrameQty - 1
            ' Written back into the caller's CANID array, as in the ID-only overload.
            CANID(idx) = CANID(idx) And &H5FFFFFFFL
            reg(0 + idx * 8) = (CANID(idx) >> 16) And &HFFFFL
            Dim ex8000 As UInt16 = CANID(idx) And &HFFFFL
            reg(1 + idx * 8) = IIf(ex8000 >= 32768, ex8000 - 65536, ex8000)

            ' DLC and Data need at least CAN_FrameQty rows, and each Data row needs as many bytes
            ' as its DLC, up to 8.
            reg(2 + idx * 8) = IIf(DLC(idx) > 8, 8, DLC(idx))

            If DLC(idx) > 0 Then
                ex8000 = Data(idx, 0S)
                If DLC(idx) > 1 Then
                    ex8000 = Data(idx, 0S) + Data(idx, 1S) * &H100
                End If
                reg(3 + idx * 8) = IIf(ex8000 >= 32768, ex8000 - 65536, ex8000)
            End If

            If DLC(idx) > 2 Then
                ex8000 = Data(idx, 2S)
                If DLC(idx) > 3 Then
                    ex8000 = Data(idx, 2S) + Data(idx, 3S) * &H100
                End If
                reg(4 + idx * 8) = IIf(ex8000 >= 32768, ex8000 - 65536, ex8000)
            End If

            If DLC(idx) > 4 Then
                ex8000 = Data(idx, 4S)
                If DLC(idx) > 5 Then
                    ex8000 = Data(idx, 4S) + Data(idx, 5S) * &H100
                End If
                reg(5 + idx * 8) = IIf(ex8000 >= 32768, ex8000 - 65536, ex8000)
            End If

            If DLC(idx) > 6 Then
                ex8000 = Data(idx, 6S)
                If DLC(idx) > 7 Then
                    ex8000 = Data(idx, 6S) + Data(idx, 7S) * &H100
                End If
                reg(6 + idx * 8) = IIf(ex8000 >= 32768, ex8000 - 65536, ex8000)
            End If
        Next idx
        Dim res As Result = MyBase.WriteMultipleRegisters(0, 8 * CAN_FrameQty, reg)
        If res <> 303 Then res1 = True
        Return res
    End Function

    ''' <summary>
    ''' Synchronize Tx CAN Frames, it will return until Tx Completed
    ''' when Result=False, Timeout
    ''' </summary>
    ''' <param name="CAN_FrameQty">CAN Frame SQty, from 1 to 16</param>
    ''' <param name="CANID">CAN_FrameQty length CAN IDs: (bit31:30=00)Standard CAN ID is stored in low 11 bits, 
    ''' (bit31:30=10)Extended CAN ID is stored in low 29 bits.</param>
    ''' <param name="DLC">CAN_FrameQty length Data Length Code: 0-8</param>
    ''' <param name="Data">CAN_FrameQty length Array Data</param>
    ''' <remarks>Only update valid CAN Frames: DLV>0 AND EnableCANTxWatchdog=True
    ''' This function is not check Rxd frames, let you call more quickly. It can call more quick than CANtransmit(sbyte, CANID() As UInt32)
    ''' Even if you call CANtransmit() many times to update CAN ID and DLC and Data. but it can not guarantee (or 
    ''' very hard to say) that the MCU will receive every frame, because the MCU HW timer is about 10ms, and the 
    ''' MCU msg handle routine running every 10ms to check the HW buffer. If your function updates the buffer 
    ''' very fast, there must be many of them are lost</remarks>
    Public Function CANtransmit_Sync(ByVal CAN_FrameQty As SByte, ByVal CANID() As UInt32, ByVal DLC() As Byte, ByVal Data(,) As Byte) As Boolean
        Dim res As Result = 303
        ' Same unbounded retry on 303 as the single-ID wrapper.
        While res = 303
            res = CANtransmit(CAN_FrameQty, CANID, DLC, Data)
        End While
        If res = Result.NoError Then
            Return True
        Else
            Return False
        End If
    End Function
    '''<summary> 
    ''' Setting HW filters
    ''' </summary>
    ''' <param name="FilterNo">From 0 to 15</param>
    ''' <param name="FilterValue">CAN_ID[28:18:CAN ID ][17:15:MsgType ][14:10:SubType ][9:8:SourceType ][7:1:SrcID ][0:UnUsed]
    ''' CAN_ID: Standard CAN ID or Extended CAN ID
    ''' MsgType:[0:Pro Msg;1:Data Msg]
    ''' SubType:[0:Npro Ack;1:Npro NAK;2:Pro Read;3:RetData;4:Write;5:WAck;6:WaNAK;23:TestMode]
    ''' SourceType[0:PC to MCU; 1: MCU to MCU]</param>
    Public Sub SetFilter(ByVal FilterNo As Byte, ByVal FilterValue As UInt32)
         If FilterNo < 0 OrElse FilterNo > 15 Then
            MsgBox("Error Filter Number, it must be 0 to 15", MsgBoxStyle.Information, "Error in Filter Number")
            Exit Sub
        End If
        ' Stores the full 32-bit value, so bit 31 of FilterValue also sets the filter's disabled
        ' state.
        Config.Filter(FilterNo) = FilterValue
    End Sub

    '''<summary> 
    ''' Enable HW Filter Value
    ''' </summary>
    ''' <param name="FilterNo">Filter No, From 0 to 15</param>
    Public Sub EnableFilter(ByVal FilterNo As Byte)
        If FilterNo < 0 OrElse FilterNo > 15 Then
            MsgBox("Error Filter Number, it must be 0 to 15", MsgBoxStyle.Information, "Error in Filter Number")
            Exit Sub
        End If
        ' Bit 31 set means disabled; clearing it keeps the filter value.
        Config.Filter(FilterNo) = Config.Filter(FilterNo) And &H7FFFFFFFL
    End Sub

    '''<summary> 
    ''' Disable HW Filter Value
    ''' </summary>
    ''' <param name="FilterNo">Filter No</param>
    Public Sub DisableFilter(ByVal FilterNo As Byte)
        If FilterNo < 0 OrElse FilterNo > 15 Then
            MsgBox("Error Filter Number, it must be 0 to 15", MsgBoxStyle.Information, "Error in Filter Number")
            Exit Sub
        End If
        ' Setting bit 31 disables the filter and keeps its value.
        Config.Filter(FilterNo) = Config.Filter(FilterNo) Or CAN_ID_Feature.Disabled
    End Sub

    '''<summary> 
    ''' Reading HW Filter Value
    ''' </summary>
    ''' <param name="FilterNo">From 0 to 15</param>
    Public Function GetFilter(ByVal FilterNo As Byte) As UInt32
        If FilterNo < 0 OrElse FilterNo > 15 Then
            MsgBox("Error Filter Number, it must be 0 to 15", MsgBoxStyle.Information, "Error in Filter Number")
            ' Nothing becomes 0 for a UInt32 result, so an error and a stored 0 look the same to
            ' the caller.
            Return Nothing
        End If
        Return Config.Filter(FilterNo)
    End Function


    ''' <summary> 
    ''' Setting HW Mask
    ''' </summary>
    ''' <param name="MaskNo">Mask No. From 0 to 2.</param>
    ''' <param name="MaskValue">Default:MaskNo=0:0x00000000,MaskNo=1:0x40000000,MaskNo=2:0x40000000</param>
    Public Sub SetMask(ByVal MaskNo As Byte, ByVal MaskValue As UInt32)
        If MaskNo < 0 OrElse MaskNo > 2 Then
            MsgBox("Error Mask Number, it must be 0 to 2", MsgBoxStyle.Information, "Error in Mask Number")
            Exit Sub
        End If
        ' The mask is stored as given, with no check of its bits.
        Config.Mask(MaskNo) = MaskValue
    End Sub

    '''<summary> 
    ''' Reading HW Mask
    ''' </summary>
    ''' <param name="MaskNo">Mask No. From 0 to 2.</param>
    ''' <returns>Mask Value</returns>
    Public Function GetMask(ByVal MaskNo As Byte) As UInt32
        If MaskNo < 0 OrElse MaskNo > 2 Then
            MsgBox("Error Mask Number, it must be 0 to 2", MsgBoxStyle.Information, "Error in Mask Number")
            Return Nothing
        End If
        Return Config.Mask(MaskNo)
    End Function

    ''' <summary> 
    '''Setting the HW Mask select for each HW filter, every HW filter has its own HW Mask
    ''' </summary>
    ''' <param name="Mask4Filter0">Mask Select for Filter No0 From 0 to 2</param>
    ''' <param name="Mask4Filter1">Mask Select for Filter No1 From 0 to 2</param>
    ''' <param name="Mask4Filter2">Mask Select for Filter No2 From 0 to 2</param>
    ''' <param name="Mask4Filter3">Mask Select for Filter No3 From 0 to 2</param>
    ''' <param name="Mask4Filter4">Mask Select for Filter No4 From 0 to 2</param>
    ''' <param name="Mask4Filter5">Mask Select for Filter No5 From 0 to 2</param>
    ''' <param name="Mask4Filter6">Mask Select for Filter No6 From 0 to 2</param>
    ''' <param name="Mask4Filter7">Mask Select for Filter No7 From 0 to 2</param>
    ''' <param name="Mask4Filter8">Mask Select for Filter No8 From 0 to 2</param>
    ''' <param name="Mask4Filter9">Mask Select for Filter No9 From 0 to 2</param>
    ''' <param name="Mask4Filter10">Mask Select for Filter No10 From 0 to 2</param>
    ''' <param name="Mask4Filter11">Mask Select for Filter No11 From 0 to 2</param>
    ''' <param name="Mask4Filter12">Mask Select for Filter No12 From 0 to 2</param>
    ''' <param name="Mask4Filter13">Mask Select for Filter No13 From 0 to 2</param>
    ''' <param name="Mask4Filter14">Mask Select for Filter No14 From 0 to 2</param>
    ''' <param name="Mask4Filter15">Mask Select for Filter No15 From 0 to 2</param>
    ''' <remarks>Default: 0x00000008(Filter[1] Mask Select=2).</remarks>
    Public Sub SetMaskSelect4Filter(ByVal Mask4Filter0 As Byte, ByVal Mask4Filter1 As Byte, ByVal Mask4Filter2 As Byte, _
                                    ByVal Mask4Filter3 As Byte, ByVal Mask4Filter4 As Byte, ByVal Mask4Filter5 As Byte, _
                                    ByVal Mask4Filter6 As Byte, ByVal Mask4Filter7 As Byte, ByVal Mask4Filter8 As Byte, _
                                    ByVal Mask4Filter9 As Byte, ByVal Mask4Filter10 As Byte, ByVal Mask4Filter11 As Byte, _
                                    ByVal Mask4Filter12 As Byte, ByVal Mask4Filter13 As Byte, ByVal Mask4Filter14 As Byte, _
                                    ByVal Mask4Filter15 As Byte)
        ' Mask select holds 2 bits per filter, with filter n at bits 2n+1..2n. The old value is
        ' kept so that invalid input restores it untouched.
        Dim Mask = Config.MaskSelect4Filter
        Config.MaskSelect4Filter = 0
        If Mask4Filter0 < 0 OrElse Mask4Filter0 > 2 OrElse Mask4Filter1 < 0 OrElse Mask4Filter1 > 2 _
            OrElse Mask4Filter2 < 0 OrElse Mask4Filter2 > 2 OrElse Mask4Filter3 < 0 OrElse Mask4Filter3 > 2 _
            OrElse Mask4Filter4 < 0 OrElse Mask4Filter4 > 2 OrElse Mask4Filter5 < 0 OrElse Mask4Filter5 > 2 _
            OrElse Mask4Filter6 < 0 OrElse Mask4Filter6 > 2 OrElse Mask4Filter7 < 0 OrElse Mask4Filter7 > 2 _
            OrElse Mask4Filter8 < 0 OrElse Mask4Filter8 > 2 OrElse Mask4Filter9 < 0 OrElse Mask4Filter9 > 2 _
            OrElse Mask4Filter10 < 0 OrElse Mask4Filter10 > 2 OrElse Mask4Filter11 < 0 OrElse Mask4Filter11 > 2 _
            OrElse Mask4Filter12 < 0 OrElse Mask4Filter12 > 2 OrElse Mask4Filter13 < 0 OrElse Mask4Filter13 > 2 _
            OrElse Mask4Filter14 < 0 OrElse Mask4Filter14 > 2 OrElse Mask4Filter15 < 0 OrElse Mask4Filter15 > 2 Then
            Config.MaskSelect4Filter = Mask
            MsgBox("Error Mask4Filter, it must be 0 to 2", MsgBoxStyle.Information, "Error in Mask Number")
            Exit Sub
        End If
        ' Byte shifts use only the low 3 bits of the count, so from << 8 onward each field is
        ' widened with CUInt first. The first four fields fit a Byte, since 2 << 6 = 128. Filter 0
        ' = 1 and filter 1 = 2 give 1 + 8 = 9.
        Config.MaskSelect4Filter = Mask4Filter0
        Config.MaskSelect4Filter += Mask4Filter1 << 2
        Config.MaskSelect4Filter += Mask4Filter2 << 4
        Config.MaskSelect4Filter += Mask4Filter3 << 6
        Config.MaskSelect4Filter += CUInt(Mask4Filter4) << 8
        Config.MaskSelect4Filter += CUInt(Mask4Filter5) << 10
        Config.MaskSelect4Filter += CUInt(Mask4Filter6) << 12
        Config.MaskSelect4Filter += CUInt(Mask4Filter7) << 14
        Config.MaskSelect4Filter += CUInt(Mask4Filter8) << 16
        Config.MaskSelect4Filter += CUInt(Mask4Filter9) << 18
        Config.MaskSelect4Filter += CUInt(Mask4Filter10) << 20
        Config.MaskSelect4Filter += CUInt(Mask4Filter11) << 22
        Config.MaskSelect4Filter += CUInt(Mask4Filter12) << 24
        Config.MaskSelect4Filter += CUInt(Mask4Filter13) << 26
        Config.MaskSelect4Filter += CUInt(Mask4Filter14) << 28
        Config.MaskSelect4Filter += CUInt(Mask4Filter15) << 30
    End Sub
    '''<summary> 
    '''Setting the HW Mask select for each HW filter, every HW filter has its own HW Mask
    ''' </summary>
    ''' <param name="Mask4Filter0">Mask Select for Filter No0 From 0 to 2</param>
    ''' <param name="Mask4Filter1">Mask Select for Filter No1 From 0 to 2</param>
    ''' <param name="Mask4Filter2">Mask Select for Filter No2 From 0 to 2</param>
    ''' <param name="Mask4Filter3">Mask Select for Filter No3 From 0 to 2</param>
    ''' <param name="Mask4Filter4">Mask Select for Filter No4 From 0 to 2</param>
    ''' <param name="Mask4Filter5">Mask Select for Filter No5 From 0 to 2</param>
    ''' <param name="Mask4Filter6">Mask Select for Filter No6 From 0 to 2</param>
    ''' <param name="Mask4Filter7">Mask Select for Filter No7 From 0 to 2</param>
    ''' <param name="Mask4Filter8">Mask Select for Filter No8 From 0 to 2</param>
    ''' <param name="Mask4Filter9">Mask Select for Filter No9 From 0 to 2</param>
    ''' <param name="Mask4Filter10">Mask Select for Filter No10 From 0 to 2</param>
    ''' <param name="Mask4Filter11">Mask Select for Filter No11 From 0 to 2</param>
    ''' <param name="Mask4Filter12">Mask Select for Filter No12 From 0 to 2</param>
    ''' <param name="Mask4Filter13">Mask Select for Filter No13 From 0 to 2</param>
    ''' <param name="Mask4Filter14">Mask Select for Filter No14 From 0 to 2</param>
    ''' <remarks>Default: 0x00000008(Filter[1] Mask Select=2).</remarks>
    Public Sub SetMaskSelect4Filter(ByVal Mask4Filter0 As Byte, ByVal Mask4Filter1 As Byte, ByVal Mask4Filter2 As Byte, _
                                    ByVal Mask4Filter3 As Byte, ByVal Mask4Filter4 As Byte, ByVal Mask4Filter5 As Byte, _
                                    ByVal Mask4Filter6 As Byte, ByVal Mask4Filter7 As Byte, ByVal Mask4Filter8 As Byte, _
                                    ByVal Mask4Filter9 As Byte, ByVal Mask4Filter10 As Byte, ByVal Mask4Filter11 As Byte, _
                                    ByVal Mask4Filter12 As Byte, ByVal Mask4Filter13 As Byte, ByVal Mask4Filter14 As Byte)
        ' Overloads with fewer arguments set only the leading filters and copy the fields of the
        ' rest from the old value.
        Dim Mask = Config.MaskSelect4Filter
        Config.MaskSelect4Filter = 0
        If Mask4Filter0 < 0 OrElse Mask4Filter0 > 2 OrElse Mask4Filter1 < 0 OrElse Mask4Filter1 > 2 _
            OrElse Mask4Filter2 < 0 OrElse Mask4Filter2 > 2 OrElse Mask4Filter3 < 0 OrElse Mask4Filter3 > 2 _
            OrElse Mask4Filter4 < 0 OrElse Mask4Filter4 > 2 OrElse Mask4Filter5 < 0 OrElse Mask4Filter5 > 2 _
            OrElse Mask4Filter6 < 0 OrElse Mask4Filter6 > 2 OrElse Mask4Filter7 < 0 OrElse Mask4Filter7 > 2 _
            OrElse Mask4Filter8 < 0 OrElse Mask4Filter8 > 2 OrElse Mask4Filter9 < 0 OrElse Mask4Filter9 > 2 _
            OrElse Mask4Filter10 < 0 OrElse Mask4Filter10 > 2 OrElse Mask4Filter11 < 0 OrElse Mask4Filter11 > 2 _
            OrElse Mask4Filter12 < 0 OrElse Mask4Filter12 > 2 OrElse Mask4Filter13 < 0 OrElse Mask4Filter13 > 2 _
            OrElse Mask4Filter14 < 0 OrElse Mask4Filter14 > 2 Then
            Config.MaskSelect4Filter = Mask
            MsgBox("Error Mask4Filter, it must be 0 to 2", MsgBoxStyle.Information, "Error in Mask Number")
            Exit Sub
        End If
        Config.MaskSelect4Filter = Mask4Filter0
        Config.MaskSelect4Filter += Mask4Filter1 << 2
        Config.MaskSelect4Filter += Mask4Filter2 << 4
        Config.MaskSelect4Filter += Mask4Filter3 << 6
        Config.MaskSelect4Filter += CUInt(Mask4Filter4) << 8
        Config.MaskSelect4Filter += CUInt(Mask4Filter5) << 10
        Config.MaskSelect4Filter += CUInt(Mask4Filter6) << 12
        Config.MaskSelect4Filter += CUInt(Mask4Filter7) << 14
        Config.MaskSelect4Filter += CUInt(Mask4Filter8) << 16
        Config.MaskSelect4Filter += CUInt(Mask4Filter9) << 18
        Config.MaskSelect4Filter += CUInt(Mask4Filter10) << 20
        Config.MaskSelect4Filter += CUInt(Mask4Filter11) << 22
        Config.MaskSelect4Filter += CUInt(Mask4Filter12) << 24
        Config.MaskSelect4Filter += CUInt(Mask4Filter13) << 26
        Config.MaskSelect4Filter += CUInt(Mask4Filter14) << 28
        ' &HC0000000 keeps filter 15's field from the old value.
        Config.MaskSelect4Filter += Mask And &HC0000000
    End Sub

    '''<summary> 
    '''Setting the HW Mask select for each HW filter, every HW filter has its own HW Mask
    ''' </summary>
    ''' <param name="Mask4Filter0">Mask Select for Filter No0 From 0 to 2</param>
    ''' <param name="Mask4Filter1">Mask Select for Filter No1 From 0 to 2</param>
    ''' <param name="Mask4Filter2">Mask Select for Filter No2 From 0 to 2</param>
    ''' <param name="Mask4Filter3">Mask Select for Filter No3 From 0 to 2</param>
    ''' <param name="Mask4Filter4">Mask Select for Filter No4 From 0 to 2</param>
    ''' <param name="Mask4Filter5">Mask Select for Filter No5 From 0 to 2</param>
    ''' <param name="Mask4Filter6">Mask Select for Filter No6 From 0 to 2</param>
    ''' <param name="Mask4Filter7">Mask Select for Filter No7 From 0 to 2</param>
    ''' <param name="Mask4Filter8">Mask Select for Filter No8 From 0 to 2</param>
    ''' <param name="Mask4Filter9">Mask Select for Filter No9 From 0 to 2</param>
    ''' <param name="Mask4Filter10">Mask Select for Filter No10 From 0 to 2</param>
    ''' <param name="Mask4Filter11">Mask Select for Filter No11 From 0 to 2</param>
    ''' <param name="Mask4Filter12">Mask Select for Filter No12 From 0 to 2</param>
    ''' <param name="Mask4Filter13">Mask Select for Filter No13 From 0 to 2</param>
    ''' <remarks>Default: 0x00000008(Filter[1] Mask Select=2).</remarks>
    Public Sub SetMaskSelect4Filter(ByVal Mask4Filter0 As Byte, ByVal Mask4Filter1 As Byte, ByVal Mask4Filter2 As Byte, _
                                    ByVal Mask4Filter3 As Byte, ByVal Mask4Filter4 As Byte, ByVal Mask4Filter5 As Byte, _
                                    ByVal Mask4Filter6 As Byte, ByVal Mask4Filter7 As Byte, ByVal Mask4Filter8 As Byte, _
                                    ByVal Mask4Filter9 As Byte, ByVal Mask4Filter10 As Byte, ByVal Mask4Filter11 As Byte, _
                                    ByVal Mask4Filter12 As Byte, ByVal Mask4Filter13 As Byte)
        Dim Mask = Config.MaskSelect4Filter
        Config.MaskSelect4Filter = 0
        If Mask4Filter0 < 0 OrElse Mask4Filter0 > 2 OrElse Mask4Filter1 < 0 OrElse Mask4Filter1 > 2 _
            OrElse Mask4Filter2 < 0 OrElse Mask4Filter2 > 2 OrElse Mask4Filter3 < 0 OrElse Mask4Filter3 > 2 _
            OrElse Mask4Filter4 < 0 OrElse Mask4Filter4 > 2 OrElse Mask4Filter5 < 0 OrElse Mask4Filter5 > 2 _
            OrElse Mask4Filter6 < 0 OrElse Mask4Filter6 > 2 OrElse Mask4Filter7 < 0 OrElse Mask4Filter7 > 2 _
            OrElse Mask4Filter8 < 0 OrElse Mask4Filter8 > 2 OrElse Mask4Filter9 < 0 OrElse Mask4Filter9 > 2 _
            OrElse Mask4Filter10 < 0 OrElse Mask4Filter10 > 2 OrElse Mask4Filter11 < 0 OrElse Mask4Filter11 > 2 _
            OrElse Mask4Filter12 < 0 OrElse Mask4Filter12 > 2 OrElse Mask4Filter13 < 0 OrElse Mask4Filter13 > 2 Then
            Config.MaskSelect4Filter = Mask
            MsgBox("Error Mask4Filter, it must be 0 to 2", MsgBoxStyle.Information, "Error in Mask Number")
            Exit Sub
        End If
        Config.MaskSelect4Filter = Mask4Filter0
        Config.MaskSelect4Filter += Mask4Filter1 << 2
        Config.MaskSelect4Filter += Mask4Filter2 << 4
        Config.MaskSelect4Filter += Mask4Filter3 << 6
        Config.MaskSelect4Filter += CUInt(Mask4Filter4) << 8
        Config.MaskSelect4Filter += CUInt(Mask4Filter5) << 10
        Config.MaskSelect4Filter += CUInt(Mask4Filter6) << 12
        Config.MaskSelect4Filter += CUInt(Mask4Filter7) << 14
        Config.MaskSelect4Filter += CUInt(Mask4Filter8) << 16
        Config.MaskSelect4Filter += CUInt(Mask4Filter9) << 18
        Config.MaskSelect4Filter += CUInt(Mask4Filter10) << 20
        Config.MaskSelect4Filter += CUInt(Mask4Filter11) << 22
        Config.MaskSelect4Filter += CUInt(Mask4Filter12) << 24
        Config.MaskSelect4Filter += CUInt(Mask4Filter13) << 26
        ' &HF0000000 keeps the fields of filters 14 and 15.
        Config.MaskSelect4Filter += Mask And &HF0000000
    End Sub

    '''<summary> 
    '''Setting the HW Mask select for each HW filter, every HW filter has its own HW Mask
    ''' </summary>
    ''' <param name="Mask4Filter0">Mask Select for Filter No0 From 0 to 2</param>
    ''' <param name="Mask4Filter1">Mask Select for Filter No1 From 0 to 2</param>
    ''' <param name="Mask4Filter2">Mask Select for Filter No2 From 0 to 2</param>
    ''' <param name="Mask4Filter3">Mask Select for Filter No3 From 0 to 2</param>
    ''' <param name="Mask4Filter4">Mask Select for Filter No4 From 0 to 2</param>
    ''' <param name="Mask4Filter5">Mask Select for Filter No5 From 0 to 2</param>
    ''' <param name="Mask4Filter6">Mask Select for Filter No6 From 0 to 2</param>
    ''' <param name="Mask4Filter7">Mask Select for Filter No7 From 0 to 2</param>
    ''' <param name="Mask4Filter8">Mask Select for Filter No8 From 0 to 2</param>
    ''' <param name="Mask4Filter9">Mask Select for Filter No9 From 0 to 2</param>
    ''' <param name="Mask4Filter10">Mask Select for Filter No10 From 0 to 2</param>
    ''' <param name="Mask4Filter11">Mask Select for Filter No11 From 0 to 2</param>
    ''' <param name="Mask4Filter12">Mask Select for Filter No12 From 0 to 2</param>
    ''' <remarks>Default: 0x00000008(Filter[1] Mask Select=2).</remarks>
    Public Sub SetMaskSelect4Filter(ByVal Mask4Filter0 As Byte, ByVal Mask4Filter1 As Byte, ByVal Mask4Filter2 As Byte, _
                                    ByVal Mask4Filter3 As Byte, ByVal Mask4Filter4 As Byte, ByVal Mask4Filter5 As Byte, _
                                    ByVal Mask4Filter6 As Byte, ByVal Mask4Filter7 As Byte, ByVal Mask4Filter8 As Byte, _
                                    ByVal Mask4Filter9 As Byte, ByVal Mask4Filter10 As Byte, ByVal Mask4Filter11 As Byte, _
                                    ByVal Mask4Filter12 As Byte)
        Dim Mask = Config.MaskSelect4Filter
        Config.MaskSelect4Filter = 0
        If Mask4Filter0 < 0 OrElse Mask4Filter0 > 2 OrElse Mask4Filter1 < 0 OrElse Mask4Filter1 > 2 _
            OrElse Mask4Filter2 < 0 OrElse Mask4Filter2 > 2 OrElse Mask4Filter3 < 0 OrElse Mask4Filter3 > 2 _
            OrElse Mask4Filter4 < 0 OrElse Mask4Filter4 > 2 OrElse Mask4Filter5 < 0 OrElse Mask4Filter5 > 2 _
            OrElse Mask4Filter6 < 0 OrElse Mask4Filter6 > 2 OrElse Mask4Filter7 < 0 OrElse Mask4Filter7 > 2 _
            OrElse Mask4Filter8 < 0 OrElse Mask4Filter8 > 2 OrElse Mask4Filter9 < 0 OrElse Mask4Filter9 > 2 _
            OrElse Mask4Filter10 < 0 OrElse Mask4Filter10 > 2 OrElse Mask4Filter11 < 0 OrElse Mask4Filter11 > 2 _
            OrElse Mask4Filter12 < 0 OrElse Mask4Filter12 > 2 Then
            Config.MaskSelect4Filter = Mask
            MsgBox("Error Mask4Filter, it must be 0 to 2", MsgBoxStyle.Information, "Error in Mask Number")
            Exit Sub
        End If
        Config.MaskSelect4Filter = Mask4Filter0
        Config.MaskSelect4Filter += Mask4Filter1 << 2
        Config.MaskSelect4Filter += Mask4Filter2 << 4
        Config.MaskSelect4Filter += Mask4Filter3 << 6
        Config.MaskSelect4Filter += CUInt(Mask4Filter4) << 8
        Config.MaskSelect4Filter += CUInt(Mask4Filter5) << 10
        Config.MaskSelect4Filter += CUInt(Mask4Filter6) << 12
        Config.MaskSelect4Filter += CUInt(Mask4Filter7) << 14
        Config.MaskSelect4Filter += CUInt(Mask4Filter8) << 16
        Config.MaskSelect4Filter += CUInt(Mask4Filter9) << 18
        Config.MaskSelect4Filter += CUInt(Mask4Filter10) << 20
        Config.MaskSelect4Filter += CUInt(Mask4Filter11) << 22
        Config.MaskSelect4Filter += CUInt(Mask4Filter12) << 24
        ' &HFC000000 keeps the fields of filters 13 to 15.
        Config.MaskSelect4Filter += Mask And &HFC000000
    End Sub
    '''<summary> 
    '''Setting the HW Mask select for each HW filter, every HW filter has its own HW Mask
    ''' </summary>
    ''' <param name="Mask4Filter0">Mask Select for Filter No0 From 0 to 2</param>
    ''' <param name="Mask4Filter1">Mask Select for Filter No1 From 0 to 2</param>
    ''' <param name="Mask4Filter2">Mask Select for Filter No2 From 0 to 2</param>
    ''' <param name="Mask4Filter3">Mask Select for Filter No3 From 0 to 2</param>
    ''' <param name="Mask4Filter4">Mask Select for Filter No4 From 0 to 2</param>
    ''' <param name="Mask4Filter5">Mask Select for Filter No5 From 0 to 2</param>
    ''' <param name="Mask4Filter6">Mask Select for Filter No6 From 0 to 2</param>
    ''' <param name="Mask4Filter7">Mask Select for Filter No7 From 0 to 2</param>
    ''' <param name="Mask4Filter8">Mask Select for Filter No8 From 0 to 2</param>
    ''' <param name="Mask4Filter9">Mask Select for Filter No9 From 0 to 2</param>
    ''' <param name="Mask4Filter10">Mask Select for Filter No10 From 0 to 2</param>
    ''' <param name="Mask4Filter11">Mask Select for Filter No11 From 0 to 2</param>
    ''' <remarks>Default: 0x00000008(Filter[1] Mask Select=2).</remarks>
    Public Sub SetMaskSelect4Filter(ByVal Mask4Filter0 As Byte, ByVal Mask4Filter1 As Byte, ByVal Mask4Filter2 As Byte, _
                                    ByVal Mask4Filter3 As Byte, ByVal Mask4Filter4 As Byte, ByVal Mask4Filter5 As Byte, _
                                    ByVal Mask4Filter6 As Byte, ByVal Mask4Filter7 As Byte, ByVal Mask4Filter8 As Byte, _
                                    ByVal Mask4Filter9 As Byte, ByVal Mask4Filter10 As Byte, ByVal Mask4Filter11 As Byte)
        Dim Mask = Config.MaskSelect4Filter
        Config.MaskSelect4Filter = 0
        If Mask4Filter0 < 0 OrElse Mask4Filter0 > 2 OrElse Mask4Filter1 < 0 OrElse Mask4Filter1 > 2 _
            OrElse Mask4Filter2 < 0 OrElse Mask4Filter2 > 2 OrElse Mask4Filter3 < 0 OrElse Mask4Filter3 > 2 _
            OrElse Mask4Filter4 < 0 OrElse Mask4Filter4 > 2 OrElse Mask4Filter5 < 0 OrElse Mask4Filter5 > 2 _
            OrElse Mask4Filter6 < 0 OrElse Mask4Filter6 > 2 OrElse Mask4Filter7 < 0 OrElse Mask4Filter7 > 2 _
            OrElse Mask4Filter8 < 0 OrElse Mask4Filter8 > 2 OrElse Mask4Filter9 < 0 OrElse Mask4Filter9 > 2 _
            OrElse Mask4Filter10 < 0 OrElse Mask4Filter10 > 2 OrElse Mask4Filter11 < 0 OrElse Mask4Filter11 > 2 Then
            Config.MaskSelect4Filter = Mask
            MsgBox("Error Mask4Filter, it must be 0 to 2", MsgBoxStyle.Information, "Error in Mask Number")
            Exit Sub
        End If
        Config.MaskSelect4Filter = Mask4Filter0
        Config.MaskSelect4Filter += Mask4Filter1 << 2
        Config.MaskSelect4Filter += Mask4Filter2 << 4
        Config.MaskSelect4Filter += Mask4Filter3 << 6
        Config.MaskSelect4Filter += CUInt(Mask4Filter4) << 8
        Config.MaskSelect4Filter += CUInt(Mask4Filter5) << 10
        Config.MaskSelect4Filter += CUInt(Mask4Filter6) << 12
        Config.MaskSelect4Filter += CUInt(Mask4Filter7) << 14
        Config.MaskSelect4Filter += CUInt(Mask4Filter8) << 16
        Config.MaskSelect4Filter += CUInt(Mask4Filter9) << 18
        Config.MaskSelect4Filter += CUInt(Mask4Filter10) << 20
        Config.MaskSelect4Filter += CUInt(Mask4Filter11) << 22
        Config.MaskSelect4Filter += Mask And &HFF000000
    End Sub
    '''<summary> 
    '''Setting the HW Mask select for each HW filter, every HW filter has its own HW Mask
    ''' </summary>
    ''' <param name="Mask4Filter0">Mask Select for Filter No0 From 0 to 2</param>
    ''' <param name="Mask4Filter1">Mask Select for Filter No1 From 0 to 2</param>
    ''' <param name="Mask4Filter2">Mask Select for Filter No2 From 0 to 2</param>
    ''' <param name="Mask4Filter3">Mask Select for Filter No3 From 0 to 2</param>
    ''' <param name="Mask4Filter4">Mask Select for Filter No4 From 0 to 2</param>
    ''' <param name="Mask4Filter5">Mask Select for Filter No5 From 0 to 2</param>
    ''' <param name="Mask4Filter6">Mask Select for Filter No6 From 0 to 2</param>
    ''' <param name="Mask4Filter7">Mask Select for Filter No7 From 0 to 2</param>
    ''' <param name="Mask4Filter8">Mask Select for Filter No8 From 0 to 2</param>
    ''' <param name="Mask4Filter9">Mask Select for Filter No9 From 0 to 2</param>
    ''' <param name="Mask4Filter10">Mask Select for Filter No10 From 0 to 2</param>
    ''' <remarks>Default: 0x00000008(Filter[1] Mask Select=2).</remarks>
    Public Sub SetMaskSelect4Filter(ByVal Mask4Filter0 As Byte, ByVal Mask4Filter1 As Byte, ByVal Mask4Filter2 As Byte, _
                                    ByVal Mask4Filter3 As Byte, ByVal Mask4Filter4 As Byte, ByVal Mask4Filter5 As Byte, _
                                    ByVal Mask4Filter6 As Byte, ByVal Mask4Filter7 As Byte, ByVal Mask4Filter8 As Byte, _
                                    ByVal Mask4Filter9 As Byte, ByVal Mask4Filter10 As Byte)
        Dim Mask = Config.MaskSelect4Filter
        Config.MaskSelect4Filter = 0
        If Mask4Filter0 < 0 OrElse Mask4Filter0 > 2 OrElse Mask4Filter1 < 0 OrElse Mask4Filter1 > 2 _
            OrElse Mask4Filter2 < 0 OrElse Mask4Filter2 > 2 OrElse Mask4Filter3 < 0 OrElse Mask4Filter3 > 2 _
            OrElse Mask4Filter4 < 0 OrElse Mask4Filter4 > 2 OrElse Mask4Filter5 < 0 OrElse Mask4Filter5 > 2 _
            OrElse Mask4Filter6 < 0 OrElse Mask4Filter6 > 2 OrElse Mask4Filter7 < 0 OrElse Mask4Filter7 > 2 _
            OrElse Mask4Filter8 < 0 OrElse Mask4Filter8 > 2 OrElse Mask4Filter9 < 0 OrElse Mask4Filter9 > 2 _
            OrElse Mask4Filter10 < 0 OrElse Mask4Filter10 > 2 Then
            Config.MaskSelect4Filter = Mask
            MsgBox("Error Mask4Filter, it must be 0 to 2", MsgBoxStyle.Information, "Error in Mask Number")
            Exit Sub
        End If
        Config.MaskSelect4Filter = Mask4Filter0
        Config.MaskSelect4Filter += Mask4Filter1 << 2
        Config.MaskSelect4Filter += Mask4Filter2 << 4
        Config.MaskSelect4Filter += Mask4Filter3 << 6
        Config.MaskSelect4Filter += CUInt(Mask4Filter4) << 8
        Config.MaskSelect4Filter += CUInt(Mask4Filter5) << 10
        Config.MaskSelect4Filter += CUInt(Mask4Filter6) << 12
        Config.MaskSelect4Filter += CUInt(Mask4Filter7) << 14
        Config.MaskSelect4Filter += CUInt(Mask4Filter8) << 16
        Config.MaskSelect4Filter += CUInt(Mask4Filter9) << 18
        Config.MaskSelect4Filter += CUInt(Mask4Filter10) << 20
        Config.MaskSelect4Filter += Mask And &HFFC00000L
    End Sub
    '''<summary> 
    '''Setting the HW Mask select for each HW filter, every HW filter has its own HW Mask
    ''' </summary>
    ''' <param name="Mask4Filter0">Mask Select for Filter No0 From 0 to 2</param>
    ''' <param name="Mask4Filter1">Mask Select for Filter No1 From 0 to 2</param>
    ''' <param name="Mask4Filter2">Mask Select for Filter No2 From 0 to 2</param>
    ''' <param name="Mask4Filter3">Mask Select for Filter No3 From 0 to 2</param>
    ''' <param name="Mask4Filter4">Mask Select for Filter No4 From 0 to 2</param>
    ''' <param name="Mask4Filter5">Mask Select for Filter No5 From 0 to 2</param>
    ''' <param name="Mask4Filter6">Mask Select for Filter No6 From 0 to 2</param>
    ''' <param name="Mask4Filter7">Mask Select for Filter No7 From 0 to 2</param>
    ''' <param name="Mask4Filter8">Mask Select for Filter No8 From 0 to 2</param>
    ''' <param name="Mask4Filter9">Mask Select for Filter No9 From 0 to 2</param>
    ''' <remarks>Default: 0x00000008(Filter[1] Mask Select=2).</remarks>
    Public Sub SetMaskSelect4Filter(ByVal Mask4Filter0 As Byte, ByVal Mask4Filter1 As Byte, ByVal Mask4Filter2 As Byte, _
                                    ByVal Mask4Filter3 As Byte, ByVal Mask4Filter4 As Byte, ByVal Mask4Filter5 As Byte, _
                                    ByVal Mask4Filter6 As Byte, ByVal Mask4Filter7 As Byte, ByVal Mask4Filter8 As Byte, _
                                    ByVal Mask4Filter9 As Byte)
        Dim Mask = Config.MaskSelect4Filter
        Config.MaskSelect4Filter = 0
        If Mask4Filter0 < 0 OrElse Mask4Filter0 > 2 OrElse Mask4Filter1 < 0 OrElse Mask4Filter1 > 2 _
            OrElse Mask4Filter2 < 0 OrElse Mask4Filter2 > 2 OrElse Mask4Filter3 < 0 OrElse Mask4Filter3 > 2 _
            OrElse Mask4Filter4 < 0 OrElse Mask4Filter4 > 2 OrElse Mask4Filter5 < 0 OrElse Mask4Filter5 > 2 _
            OrElse Mask4Filter6 < 0 OrElse Mask4Filter6 > 2 OrElse Mask4Filter7 < 0 OrElse Mask4Filter7 > 2 _
            OrElse Mask4Filter8 < 0 OrElse Mask4Filter8 > 2 OrElse Mask4Filter9 < 0 OrElse Mask4Filter9 > 2 Then
            Config.MaskSelect4Filter = Mask
            MsgBox("Error Mask4Filter, it must be 0 to 2", MsgBoxStyle.Information, "Error in Mask Number")
            Exit Sub
        End If
        Config.MaskSelect4Filter = Mask4Filter0
        Config.MaskSelect4Filter += Mask4Filter1 << 2
        Config.MaskSelect4Filter += Mask4Filter2 << 4
        Config.MaskSelect4Filter += Mask4Filter3 << 6
        Config.MaskSelect4Filter += CUInt(Mask4Filter4) << 8
        Config.MaskSelect4Filter += CUInt(Mask4Filter5) << 10
        Config.MaskSelect4Filter += CUInt(Mask4Filter6) << 12
        Config.MaskSelect4Filter += CUInt(Mask4Filter7) << 14
        Config.MaskSelect4Filter += CUInt(Mask4Filter8) << 16
        Config.MaskSelect4Filter += CUInt(Mask4Filter9) << 18
        Config.MaskSelect4Filter += Mask And &HFFF00000L
    End Sub
    '''<summary> 
    '''Setting the HW Mask select for each HW filter, every HW filter has its own HW Mask
    ''' </summary>
    ''' <param name="Mask4Filter0">Mask Select for Filter No0 From 0 to 2</param>
    ''' <param name="Mask4Filter1">Mask Select for Filter No1 From 0 to 2</param>
    ''' <param name="Mask4Filter2">Mask Select for Filter No2 From 0 to 2</param>
    ''' <param name="Mask4Filter3">Mask Select for Filter No3 From 0 to 2</param>
    ''' <param name="Mask4Filter4">Mask Select for Filter No4 From 0 to 2</param>
    ''' <param name="Mask4Filter5">Mask Select for Filter No5 From 0 to 2</param>
    ''' <param name="Mask4Filter6">Mask Select for Filter No6 From 0 to 2</param>
    ''' <param name="Mask4Filter7">Mask Select for Filter No7 From 0 to 2</param>
    ''' <param name="Mask4Filter8">Mask Select for Filter No8 From 0 to 2</param>
    ''' <remarks>Default: 0x00000008(Filter[1] Mask Select=2).</remarks>
    Public Sub SetMaskSelect4Filter(ByVal Mask4Filter0 As Byte, ByVal Mask4Filter1 As Byte, ByVal Mask4Filter2 As Byte, _
                                    ByVal Mask4Filter3 As Byte, ByVal Mask4Filter4 As Byte, ByVal Mask4Filter5 As Byte, _
                                    ByVal Mask4Filter6 As Byte, ByVal Mask4Filter7 As Byte, ByVal Mask4Filter8 As Byte)
        Dim Mask = Config.MaskSelect4Filter
        Config.MaskSelect4Filter = 0
        If Mask4Filter0 < 0 OrElse Mask4Filter0 > 2 OrElse Mask4Filter1 < 0 OrElse Mask4Filter1 > 2 _
            OrElse Mask4Filter2 < 0 OrElse Mask4Filter2 > 2 OrElse Mask4Filter3 < 0 OrElse Mask4Filter3 > 2 _
            OrElse Mask4Filter4 < 0 OrElse Mask4Filter4 > 2 OrElse Mask4Filter5 < 0 OrElse Mask4Filter5 > 2 _
            OrElse Mask4Filter6 < 0 OrElse Mask4Filter6 > 2 OrElse Mask4Filter7 < 0 OrElse Mask4Filter7 > 2 _
            OrElse Mask4Filter8 < 0 OrElse Mask4Filter8 > 2 Then
            Config.MaskSelect4Filter = Mask
            MsgBox("Error Mask4Filter, it must be 0 to 2", MsgBoxStyle.Information, "Error in Mask Number")
            Exit Sub
        End If
        Config.MaskSelect4Filter = Mask4Filter0
        Config.MaskSelect4Filter += Mask4Filter1 << 2
        Config.MaskSelect4Filter += Mask4Filter2 << 4
        Config.MaskSelect4Filter += Mask4Filter3 << 6
        Config.MaskSelect4Filter += CUInt(Mask4Filter4) << 8
        Config.MaskSelect4Filter += CUInt(Mask4Filter5) << 10
        Config.MaskSelect4Filter += CUInt(Mask4Filter6) << 12
        Config.MaskSelect4Filter += CUInt(Mask4Filter7) << 14
        Config.MaskSelect4Filter += CUInt(Mask4Filter8) << 16
        Config.MaskSelect4Filter += Mask And &HFFFC0000

    End Sub
    '''<summary> 
    '''Setting the HW Mask select for each HW filter, every HW filter has its own HW Mask
    ''' </summary>
    ''' <param name="Mask4Filter0">Mask Select for Filter No0 From 0 to 2</param>
    ''' <param name="Mask4Filter1">Mask Select for Filter No1 From 0 to 2</param>
    ''' <param name="Mask4Filter2">Mask Select for Filter No2 From 0 to 2</param>
    ''' <param name="Mask4Filter3">Mask Select for Filter No3 From 0 to 2</param>
    ''' <param name="Mask4Filter4">Mask Select for Filter No4 From 0 to 2</param>
    ''' <param name="Mask4Filter5">Mask Select for Filter No5 From 0 to 2</param>
    ''' <param name="Mask4Filter6">Mask Select for Filter No6 From 0 to 2</param>
    ''' <param name="Mask4Filter7">Mask Select for Filter No7 From 0 to 2</param>
    ''' <remarks>Default: 0x00000008(Filter[1] Mask Select=2).</remarks>
    Public Sub SetMaskSelect4Filter(ByVal Mask4Filter0 As Byte, ByVal Mask4Filter1 As Byte, ByVal Mask4Filter2 As Byte, _
                                    ByVal Mask4Filter3 As Byte, ByVal Mask4Filter4 As Byte, ByVal Mask4Filter5 As Byte, _
                                    ByVal Mask4Filter6 As Byte, ByVal Mask4Filter7 As Byte)
        Dim Mask = Config.MaskSelect4Filter
        Config.MaskSelect4Filter = 0
        If Mask4Filter0 < 0 OrElse Mask4Filter0 > 2 OrElse Mask4Filter1 < 0 OrElse Mask4Filter1 > 2 _
            OrElse Mask4Filter2 < 0 OrElse Mask4Filter2 > 2 OrElse Mask4Filter3 < 0 OrElse Mask4Filter3 > 2 _
            OrElse Mask4Filter4 < 0 OrElse Mask4Filter4 > 2 OrElse Mask4Filter5 < 0 OrElse Mask4Filter5 > 2 _
            OrElse Mask4Filter6 < 0 OrElse Mask4Filter6 > 2 OrElse Mask4Filter7 < 0 OrElse Mask4Filter7 > 2 Then
            Config.MaskSelect4Filter = Mask
            MsgBox("Error Mask4Filter, it must be 0 to 2", MsgBoxStyle.Information, "Error in Mask Number")
            Exit Sub
        End If
        Config.MaskSelect4Filter = Mask4Filter0
        Config.MaskSelect4Filter += Mask4Filter1 << 2
        Config.MaskSelect4Filter += Mask4Filter2 << 4
        Config.MaskSelect4Filter += Mask4Filter3 << 6
        Config.MaskSelect4Filter += CUInt(Mask4Filter4) << 8
        Config.MaskSelect4Filter += CUInt(Mask4Filter5) << 10
        Config.MaskSelect4Filter += CUInt(Mask4Filter6) << 12
        Config.MaskSelect4Filter += CUInt(Mask4Filter7) << 14
        Config.MaskSelect4Filter += Mask And &HFFFF0000
    End Sub
    '''<summary> 
    '''Setting the HW Mask select for each HW filter, every HW filter has its own HW Mask
    ''' </summary>
    ''' <param name="Mask4Filter0">Mask Select for Filter No0 From 0 to 2</param>
    ''' <param name="Mask4Filter1">Mask Select for Filter No1 From 0 to 2</param>
    ''' <param name="Mask4Filter2">Mask Select for Filter No2 From 0 to 2</param>
    ''' <param name="Mask4Filter3">Mask Select for Filter No3 From 0 to 2</param>
    ''' <param name="Mask4Filter4">Mask Select for Filter No4 From 0 to 2</param>
    ''' <param name="Mask4Filter5">Mask Select for Filter No5 From 0 to 2</param>
    ''' <param name="Mask4Filter6">Mask Select for Filter No6 From 0 to 2</param>
    ''' <remarks>Default: 0x00000008(Filter[1] Mask Select=2).</remarks>
    Public Sub SetMaskSelect4Filter(ByVal Mask4Filter0 As Byte, ByVal Mask4Filter1 As Byte, ByVal Mask4Filter2 As Byte, _
                                    ByVal Mask4Filter3 As Byte, ByVal Mask4Filter4 As Byte, ByVal Mask4Filter5 As Byte, _
                                    ByVal Mask4Filter6 As Byte)
        Dim Mask = Config.MaskSelect4Filter
        Config.MaskSelect4Filter = 0
        If Mask4Filter0 < 0 OrElse Mask4Filter0 > 2 OrElse Mask4Filter1 < 0 OrElse Mask4Filter1 > 2 _
            OrElse Mask4Filter2 < 0 OrElse Mask4Filter2 > 2 OrElse Mask4Filter3 < 0 OrElse Mask4Filter3 > 2 _
            OrElse Mask4Filter4 < 0 OrElse Mask4Filter4 > 2 OrElse Mask4Filter5 < 0 OrElse Mask4Filter5 > 2 _
            OrElse Mask4Filter6 < 0 OrElse Mask4Filter6 > 2 Then
            Config.MaskSelect4Filter = Mask
            MsgBox("Error Mask4Filter, it must be 0 to 2", MsgBoxStyle.Information, "Error in Mask Number")
            Exit Sub
        End If
        Config.MaskSelect4Filter = Mask4Filter0
        Config.MaskSelect4Filter += Mask4Filter1 << 2
        Config.MaskSelect4Filter += Mask4Filter2 << 4
        Config.MaskSelect4Filter += Mask4Filter3 << 6
        Config.MaskSelect4Filter += CUInt(Mask4Filter4) << 8
        Config.MaskSelect4Filter += CUInt(Mask4Filter5) << 10
        Config.MaskSelect4Filter += CUInt(Mask4Filter6) << 12
        Config.MaskSelect4Filter += Mask And &HFFFFC000
    End Sub
    '''<summary> 
    '''Setting the HW Mask select for each HW filter, every HW filter has its own HW Mask
    ''' </summary>
    ''' <param name="Mask4Filter0">Mask Select for Filter No0 From 0 to 2</param>
    ''' <param name="Mask4Filter1">Mask Select for Filter No1 From 0 to 2</param>
    ''' <param name="Mask4Filter2">Mask Select for Filter No2 From 0 to 2</param>
    ''' <param name="Mask4Filter3">Mask Select for Filter No3 From 0 to 2</param>
    ''' <param name="Mask4Filter4">Mask Select for Filter No4 From 0 to 2</param>
    ''' <param name="Mask4Filter5">Mask Select for Filter No5 From 0 to 2</param>
    ''' <remarks>Default: 0x00000008(Filter[1] Mask Select=2).</remarks>
    Public Sub SetMaskSelect4Filter(ByVal Mask4Filter0 As Byte, ByVal Mask4Filter1 As Byte, ByVal Mask4Filter2 As Byte, _
                                    ByVal Mask4Filter3 As Byte, ByVal Mask4Filter4 As Byte, ByVal Mask4Filter5 As Byte)
        Dim Mask = Config.MaskSelect4Filter
        Config.MaskSelect4Filter = 0
        If Mask4Filter0 < 0 OrElse Mask4Filter0 > 2 OrElse Mask4Filter1 < 0 OrElse Mask4Filter1 > 2 _
            OrElse Mask4Filter2 < 0 OrElse Mask4Filter2 > 2 OrElse Mask4Filter3 < 0 OrElse Mask4Filter3 > 2 _
            OrElse Mask4Filter4 < 0 OrElse Mask4Filter4 > 2 OrElse Mask4Filter5 < 0 OrElse Mask4Filter5 > 2 Then
            Config.MaskSelect4Filter = Mask
            MsgBox("Error Mask4Filter, it must be 0 to 2", MsgBoxStyle.Information, "Error in Mask Number")
            Exit Sub
        End If
        Config.MaskSelect4Filter = Mask4Filter0
        Config.MaskSelect4Filter += Mask4Filter1 << 2
        Config.MaskSelect4Filter += Mask4Filter2 << 4
        Config.MaskSelect4Filter += Mask4Filter3 << 6
        Config.MaskSelect4Filter += CUInt(Mask4Filter4) << 8
        Config.MaskSelect4Filter += CUInt(Mask4Filter5) << 10
        Config.MaskSelect4Filter += Mask And &HFFFFF000
    End Sub
    '''<summary> 
    '''Setting the HW Mask select for each HW filter, every HW filter has its own HW Mask
    ''' </summary>
    ''' <param name="Mask4Filter0">Mask Select for Filter No0 From 0 to 2</param>
    ''' <param name="Mask4Filter1">Mask Select for Filter No1 From 0 to 2</param>
    ''' <param name="Mask4Filter2">Mask Select for Filter No2 From 0 to 2</param>
    ''' <param name="Mask4Filter3">Mask Select for Filter No3 From 0 to 2</param>
    ''' <param name="Mask4Filter4">Mask Select for Filter No4 From 0 to 2</param>
    ''' <remarks>Default: 0x00000008(Filter[1] Mask Select=2).</remarks>
    Public Sub SetMaskSelect4Filter(ByVal Mask4Filter0 As Byte, ByVal Mask4Filter1 As Byte, ByVal Mask4Filter2 As Byte, _
                                    ByVal Mask4Filter3 As Byte, ByVal Mask4Filter4 As Byte)
        Dim Mask = Config.MaskSelect4Filter
        Config.MaskSelect4Filter = 0
        If Mask4Filter0 < 0 OrElse Mask4Filter0 > 2 OrElse Mask4Filter1 < 0 OrElse Mask4Filter1 > 2 _
            OrElse Mask4Filter2 < 0 OrElse Mask4Filter2 > 2 OrElse Mask4Filter3 < 0 OrElse Mask4Filter3 > 2 _
            OrElse Mask4Filter4 < 0 OrElse Mask4Filter4 > 2 Then
            Config.MaskSelect4Filter = Mask
            MsgBox("Error Mask4Filter, it must be 0 to 2", MsgBoxStyle.Information, "Error in Mask Number")
            Exit Sub
        End If
        Config.MaskSelect4Filter = Mask4Filter0
        Config.MaskSelect4Filter += Mask4Filter1 << 2
        Config.MaskSelect4Filter += Mask4Filter2 << 4
        Config.MaskSelect4Filter += Mask4Filter3 << 6
        Config.MaskSelect4Filter += CUInt(Mask4Filter4) << 8
        Config.MaskSelect4Filter += Mask And &HFFFFFC00
    End Sub
    '''<summary> 
    '''Setting the HW Mask select for each HW filter, every HW filter has its own HW Mask
    ''' </summary>
    ''' <param name="Mask4Filter0">Mask Select for Filter No0 From 0 to 2</param>
    ''' <param name="Mask4Filter1">Mask Select for Filter No1 From 0 to 2</param>
    ''' <param name="Mask4Filter2">Mask Select for Filter No2 From 0 to 2</param>
    ''' <param name="Mask4Filter3">Mask Select for Filter No3 From 0 to 2</param>
    ''' <remarks>Default: 0x00000008(Filter[1] Mask Select=2).</remarks>
    Public Sub SetMaskSelect4Filter(ByVal Mask4Filter0 As Byte, ByVal Mask4Filter1 As Byte, ByVal Mask4Filter2 As Byte, _
                                    ByVal Mask4Filter3 As Byte)
        Dim Mask = Config.MaskSelect4Filter
        Config.MaskSelect4Filter = 0
        If Mask4Filter0 < 0 OrElse Mask4Filter0 > 2 OrElse Mask4Filter1 < 0 OrElse Mask4Filter1 > 2 _
            OrElse Mask4Filter2 < 0 OrElse Mask4Filter2 > 2 OrElse Mask4Filter3 < 0 OrElse Mask4Filter3 > 2 Then
            Config.MaskSelect4Filter = Mask
            MsgBox("Error Mask4Filter, it must be 0 to 2", MsgBoxStyle.Information, "Error in Mask Number")
            Exit Sub
        End If
        Config.MaskSelect4Filter = Mask4Filter0
        Config.MaskSelect4Filter += Mask4Filter1 << 2
        Config.MaskSelect4Filter += Mask4Filter2 << 4
        Config.MaskSelect4Filter += Mask4Filter3 << 6
        Config.MaskSelect4Filter += Mask And &HFFFFFF00L
    End Sub
    '''<summary> 
    '''Setting the HW Mask select for each HW filter, every HW filter has its own HW Mask
    ''' </summary>
    ''' <param name="Mask4Filter0">Mask Select for Filter No0 From 0 to 2</param>
    ''' <param name="Mask4Filter1">Mask Select for Filter No1 From 0 to 2</param>
    ''' <param name="Mask4Filter2">Mask Select for Filter No2 From 0 to 2</param>
    ''' <remarks>Default: 0x00000008(Filter[1] Mask Select=2).</remarks>
    Public Sub SetMaskSelect4Filter(ByVal Mask4Filter0 As Byte, ByVal Mask4Filter1 As Byte, ByVal Mask4Filter2 As Byte)
        Dim Mask = Config.MaskSelect4Filter
        Config.MaskSelect4Filter = 0
        If Mask4Filter0 < 0 OrElse Mask4Filter0 > 2 OrElse Mask4Filter1 < 0 OrElse Mask4Filter1 > 2 _
            OrElse Mask4Filter2 < 0 OrElse Mask4Filter2 > 2 Then
            Config.MaskSelect4Filter = Mask
            MsgBox("Error Mask4Filter, it must be 0 to 2", MsgBoxStyle.Information, "Error in Mask Number")
            Exit Sub
        End If
        Config.MaskSelect4Filter = Mask4Filter0
        Config.MaskSelect4Filter += Mask4Filter1 << 2
        Config.MaskSelect4Filter += Mask4Filter2 << 4
        Config.MaskSelect4Filter += Mask And &HFFFFFFC0
    End Sub
    '''<summary> 
    '''Setting the HW Mask select for each HW filter, every HW filter has its own HW Mask
    ''' </summary>
    ''' <param name="Mask4Filter0">Mask Select for Filter No0 From 0 to 2</param>
    ''' <param name="Mask4Filter1">Mask Select for Filter No1 From 0 to 2</param>
    ''' <remarks>Default: 0x00000008(Filter[1] Mask Select=2).</remarks>
    Public Sub SetMaskSelect4Filter(ByVal Mask4Filter0 As Byte, ByVal Mask4Filter1 As Byte)
        Dim Mask = Config.MaskSelect4Filter
        Config.MaskSelect4Filter = 0
        If Mask4Filter0 < 0 OrElse Mask4Filter0 > 2 OrElse Mask4Filter1 < 0 OrElse Mask4Filter1 > 2 Then
            Config.MaskSelect4Filter = Mask
            MsgBox("Error Mask4Filter, it must be 0 to 2", MsgBoxStyle.Information, "Error in Mask Number")
            Exit Sub
        End If
        Config.MaskSelect4Filter = Mask4Filter0
        Config.MaskSelect4Filter += Mask4Filter1 << 2
        Config.MaskSelect4Filter += Mask And &HFFFFFFF0L
    End Sub
    '''<summary> 
    '''Setting the HW Mask select for each HW filter, every HW filter has its own HW Mask
    ''' </summary>
    ''' <param name="Mask4Filter0">Mask Select for Filter No0 From 0 to 2</param>
    ''' <remarks>Default: 0x00000008(Filter[1] Mask Select=2).</remarks>
    Public Sub SetMaskSelect4Filter(ByVal Mask4Filter0 As Byte)
        Dim Mask = Config.MaskSelect4Filter
        Config.MaskSelect4Filter = 0
        If Mask4Filter0 < 0 OrElse Mask4Filter0 > 2 Then
            Config.MaskSelect4Filter = Mask
            MsgBox("Error Mask4Filter, it must be 0 to 2", MsgBoxStyle.Information, "Error in Mask Number")
            Exit Sub
        End If
        Config.MaskSelect4Filter = Mask4Filter0
        ' Keeps every field except filter 0's. With the default 8, selecting mask 1 for filter 0
        ' gives 9.
        Config.MaskSelect4Filter += Mask And &HFFFFFFFCL
    End Sub

    '''<summary> 
    '''Reading the HW Mask select for each HW filter
    ''' </summary>
    ''' <param name="FilterNo">Filter Number From 0 to 15.</param>
    ''' <returns>Mask select of the Filter</returns>
    Public Function GetMaskSelect4Filter(ByVal FilterNo As Byte) As Byte
        If FilterNo < 0 OrElse FilterNo > 15 Then
            MsgBox("Error Filter Number, it must be 0 to 15", MsgBoxStyle.Information, "Error in Filter Number")
            Return Nothing
        End If
        ' For filter 1 of the default 8, (8 >> 2) And 3 = 2.
        Return (Config.MaskSelect4Filter >> (2 * FilterNo)) And 3
    End Function

    ''' <summary> 
    ''' Setting Terminator Resistor
    ''' True: Enable Terminator Resistor; 
    ''' False: Disable Terminator Resistor;The MCU PIN68 will set to output and low.
    ''' It can control the external Relay
    ''' </summary>
    ''' <param name="Enable">Enabe or Disable Terminator</param>
    ''' <remarks></remarks>
    Public Sub SetTerminator(ByVal Enable As Boolean)
        Config.EnableTerminatorResistor = IIf(Enable, 1, 0)
    End Sub
    '''<summary> 
    ''' Reading Terminator Resistor
    ''' </summary>
    ''' <remarks></remarks>
    Public Function GetTerminator() As Boolean
        Return IIf(Config.EnableTerminatorResistor <> 0, True, False)
    End Function

    '''<summary> 
    ''' Setting the DLC for each Rx watchdog
    ''' </summary>
    ''' <param name="DeviceNo">Device No: from 0 to 7</param>
    ''' <param name="Len">Data byte length: 1 to 8</param>
    Public Sub SetRxWatchdogDLC(ByVal DeviceNo As Byte, ByVal Len As Byte)
        If DeviceNo < 0 OrElse DeviceNo > 7 OrElse Len < 1 OrElse Len > 8 Then
            MsgBox("Error Device Number or Data Length, Device Number only be 0 to 7, Len be 1 to 8 ", MsgBoxStyle.Information, "Error in Rx Watchdog")
            Exit Sub
        End If
        ' Each watchdog byte packs three fields: bits 7..5 hold DLC - 1, bits 4..2 position - 1,
        ' and bits 1..0 the length code. And &H1F keeps the other two fields; Len 8 puts 7 << 5 =
        ' 224 in the top bits.
        Config.RxWatchdog_CAN_DLC_Pos_ByteQty(DeviceNo) = (Config.RxWatchdog_CAN_DLC_Pos_ByteQty(DeviceNo) And &H1F) + (((Len - 1) And 7) << 5)
    End Sub

    '''<summary> 
    ''' Reading the DLC for each Rx watchdog
    ''' </summary>
    ''' <param name="DeviceNo">Device No: from 0 to 7</param>
    ''' <remarks>Data byte length: 1 to 8</remarks>
    Public Function GetRxWatchdogDLC(ByVal DeviceNo As Byte) As Byte
        If DeviceNo < 0 OrElse DeviceNo > 7 Then
            MsgBox("Error Device Number, Device Number only be 0 to 7 ", MsgBoxStyle.Information, "Error in Rx Watchdog")
            ' Nothing becomes 0 for a Byte result, which is never a valid DLC, since DLCs read as
            ' 1..8.
            Return Nothing
        End If
        ' The default byte 0 reads as DLC 1; position and length read as 1 the same way.
        Return (((Config.RxWatchdog_CAN_DLC_Pos_ByteQty(DeviceNo) >> 5) And 7)) + 1
    End Function

    '''<summary> 
    ''' Setting the Data Position for each Rx Watchdog
    ''' </summary>
    ''' <param name="DeviceNo">Device No: from 0 to 7</param>
    ''' <param name="Position">Data Position for the device. It is a value from 1 to 8. Not only be the CAN Data Byte.</param>
    Public Sub SetRxWatchdogValuePosition(ByVal DeviceNo As Byte, ByVal Position As Byte)
        If DeviceNo < 0 OrElse DeviceNo > 7 OrElse Position < 1 OrElse Position > 8 Then
            MsgBox("Error Device Number or Position, Device Number only be 0 to 7, Position must be 1 to 8 ", MsgBoxStyle.Information, "Error in Rx Watchdog")
            Exit Sub
        End If
        ' &HE3 keeps the DLC and length fields; position 3 stores 2 << 2 = 8. DLC 8, position 3
        ' and length 2 together give &HE9.
        Config.RxWatchdog_CAN_DLC_Pos_ByteQty(DeviceNo) = (Config.RxWatchdog_CAN_DLC_Pos_ByteQty(DeviceNo) And &HE3) + (((Position - 1) And 7) << 2)
    End Sub
    '''<summary> 
    ''' Reading the Data Position for each Rx Watchdog
    ''' </summary>
    ''' <param name="DeviceNo">Device No: from 0 to 7</param>
    ''' <remarks>Data Position is a value from 1 to 8. Not only be the CAN Data Byte.</remarks>
    Public Function GetRxWatchdogValuePosition(ByVal DeviceNo As Byte) As Byte
        If DeviceNo < 0 OrElse DeviceNo > 7 Then
            MsgBox("Error Device Number or Position, Device Number only be 0 to 7, Position must be 1 to 8 ", MsgBoxStyle.Information, "Error in Rx Watchdog")
            Return Nothing
        End If
        Return (((Config.RxWatchdog_CAN_DLC_Pos_ByteQty(DeviceNo) >> 2) And 7)) + 1
    End Function

    '''<summary> 
    ''' Setting the Data Length for each Rx Watchdog
    ''' </summary>
    ''' <param name="DeviceNo">Device No: from 0 to 7</param>
    ''' <param name="Length">Data Length for the device. It is a value 1, 2, 4, 8.
    ''' The Protocol will send it according to the Data Length and Data Position
    ''' Normally, it not be configured by user</param>
    Public Sub SetRxWatchdogValueLength(ByVal DeviceNo As Byte, ByVal Length As Byte)
        Dim res As Boolean = 0
        ' Length code mapping: 1 -> 0, 2 -> 1, 4 -> 2, 8 -> 3. Lengths 1 and 2 map by subtracting
        ' 1; 4 and 8 are set separately below.
        If DeviceNo >= 0 AndAlso DeviceNo <= 7 AndAlso (Length = 1 OrElse Length = 2) Then
            res = 1
        End If
        If res Then
            Config.RxWatchdog_CAN_DLC_Pos_ByteQty(DeviceNo) = (Config.RxWatchdog_CAN_DLC_Pos_ByteQty(DeviceNo) And &HFC) + ((Length - 1) And 3)
        Else
            If DeviceNo >= 0 AndAlso DeviceNo <= 7 AndAlso Length = 4 Then
                Config.RxWatchdog_CAN_DLC_Pos_ByteQty(DeviceNo) = (Config.RxWatchdog_CAN_DLC_Pos_ByteQty(DeviceNo) And &HFC) + 2
            ElseIf DeviceNo >= 0 AndAlso DeviceNo <= 7 AndAlso Length = 8 Then
                Config.RxWatchdog_CAN_DLC_Pos_ByteQty(DeviceNo) = (Config.RxWatchdog_CAN_DLC_Pos_ByteQty(DeviceNo) And &HFC) + 3
            Else
                MsgBox("Error Device Number or Length, Device Number only be 0 to 7, Length must be 1 or 2 or 4 or 8 ", MsgBoxStyle.Information, "Error in Rx Watchdog")
                Exit Sub
            End If
        End If
    End Sub

    '''<summary> 
    ''' Reading the Data Length for each Rx Watchdog
    ''' </summary>
    ''' <returns>It is a value 1, 2, 4, 8</returns>
     Public Function GetRxWatchdogValueLength(ByVal DeviceNo As Byte) As Byte
        If DeviceNo < 0 OrElse DeviceNo > 7 Then
            MsgBox("Error Device Number, Device Number only be 0 to 7", MsgBoxStyle.Information, "Error in Rx Watchdog")
            Return Nothing
        End If
        Dim res As Byte = (Config.RxWatchdog_CAN_DLC_Pos_ByteQty(DeviceNo) And 3) + 1
        ' Code + 1 gives 1..4. The 4 test must run before the 3 test, otherwise code 2 would
        ' become 4 and then 8.
        If res = 4 Then
            res = 8
        End If
        If res = 3 Then
            res = 4
        End If
        Return res
    End Function

    '''<summary> 
    ''' Setting the mode for each Rx Watchdog
    ''' </summary>
    ''' <param name="DeviceNo">Device No: from 0 to 7</param>
    ''' <param name="Mode">The Mode for Rx watchdog (password type) 0=Disable, 1=Incremental Password, 2=Equal Password</param>
    Public Sub SetRxWatchdogMode(ByVal DeviceNo As Byte, ByVal Mode As Byte)
        If DeviceNo < 0 OrElse DeviceNo > 7 OrElse Mode < 0 OrElse Mode > 2 Then
            MsgBox("Error Device Number or Mode, Device Number only be 0 to 7, Mode must be 0 or  1 or 2 ", MsgBoxStyle.Information, "Error in Rx Watchdog")
            Exit Sub
        End If
        ' Two bits per watchdog, at bit 2 * DeviceNo; the old field is cleared first. Device 3
        ' with mode 2 adds 2 << 6 = 128.
        Config.RxWatchdog_Mode = (Config.RxWatchdog_Mode And Not (3 << ((DeviceNo * 2) And 15))) + (CUShort(Mode) << ((DeviceNo * 2) And 15))
    End Sub
    '''<summary> 
    ''' Reading the mode for each Rx Watchdog
    ''' </summary>
    ''' <param name="DeviceNo">Device No: from 0 to 7</param>
    ''' <remarks>Mode: Disable, Incremental Password, Equal Password</remarks>
     Public Function GetRxWatchdogMode(ByVal DeviceNo As Byte) As Byte
        If DeviceNo < 0 OrElse DeviceNo > 7 Then
            MsgBox("Error Device Number or Mode, Device Number only be 0 to 7, Mode must be 0 or  1 or 2 ", MsgBoxStyle.Information, "Error in Rx Watchdog")
            Return Nothing
        End If
        Return ((Config.RxWatchdog_Mode >> ((DeviceNo * 2) And 15)) And 3)
    End Function

    '''<summary> 
    ''' Setting the initial Password Value for each Rx Watchdog
    ''' </summary>
    ''' <param name="DeviceNo">Device No: from 0 to 7</param>
    ''' <param name="initValue">The initial password value for Rx watchdog (password type)</param>
     Public Sub SetRxWatchdogInitV(ByVal DeviceNo As Byte, ByVal initValue As UInt16)
        If DeviceNo < 0 OrElse DeviceNo > 7 Then
            MsgBox("Error Device Number, Device Number only be 0 to 7", MsgBoxStyle.Information, "Error in Rx Watchdog")
            Exit Sub
        End If
        ' Sent to the device in registers 73..80.
        Config.RxWatchdog_initV(DeviceNo) = initValue
    End Sub
    '''<summary> 
    ''' Reading the initial Password Value for each Rx Watchdog
    ''' </summary>
    ''' <param name="DeviceNo">Device No: from 0 to 7</param>
    ''' <remarks>Password: can be the Incremental Password（increase 1 for each setting） 
    ''' or the same Equal Password (it will be decreased after it be setting). Two type. Password Type</remarks>
     Public Function GetRxWatchdogInitV(ByVal DeviceNo As Byte) As UInt16
        If DeviceNo < 0 OrElse DeviceNo > 7 Then
            MsgBox("Error Device Number, Device Number only be 0 to 7", MsgBoxStyle.Information, "Error in Rx Watchdog")
            Return Nothing
        End If

        Return Config.RxWatchdog_initV(DeviceNo)
    End Function

    '''<summary> 
    ''' Setting the DLC for each Tx watchdog
    ''' </summary>
    ''' <param name="DeviceNo">Device No: from 0 to 7</param>
    ''' <param name="Len"> Data byte length: 1 to 8</param>
    ''' <remarks></remarks>
     Public Sub SetTxWatchdogDLC(ByVal DeviceNo As Byte, ByVal Len As Byte)
        If DeviceNo < 0 OrElse DeviceNo > 7 OrElse Len < 1 OrElse Len > 8 Then
            MsgBox("Error Device Number or Data Length, Device Number only be 0 to 7, Len be 1 to 8 ", MsgBoxStyle.Information, "Error in Tx Watchdog")
            Exit Sub
        End If
        ' Same packing as SetRxWatchdogDLC.
        Config.TxWatchdog_CAN_DLC_Pos_ByteQty(DeviceNo) = (Config.TxWatchdog_CAN_DLC_Pos_ByteQty(DeviceNo) And &H1F) + (((Len - 1) And 7) << 5)
    End Sub
    '''<summary> 
    ''' Reading the DLC for each Tx watchdog
    ''' </summary>
    '''<param name="DeviceNo">Device No: from 0 to 7</param>
    '''<remarks> Data byte length: 1 to 8</remarks>
    Public Function GetTxWatchdogDLC(ByVal DeviceNo As Byte) As Byte
        If DeviceNo < 0 OrElse DeviceNo > 7 Then
            MsgBox("Error Device Number, Device Number only be 0 to 7 ", MsgBoxStyle.Information, "Error in Tx Watchdog")
            Return Nothing
        End If

        Return (((Config.TxWatchdog_CAN_DLC_Pos_ByteQty(DeviceNo) >> 5) And 7)) + 1
    End Function

    '''<summary> 
    ''' Setting the Data Position for each Tx Watchdog
    ''' </summary>
    ''' <param name="DeviceNo">Device No: from 0 to 7</param>
    ''' <param name="Position">Data Position for the device. It is a value from 1 to 8. Not only be the CAN Data Byte.</param>
     Public Sub SetTxWatchdogValuePosition(ByVal DeviceNo As Byte, ByVal Position As Byte)
        If DeviceNo < 0 OrElse DeviceNo > 7 OrElse Position < 1 OrElse Position > 8 Then
            MsgBox("Error Device Number or Position, Device Number only be 0 to 7, Position must be 1 to 8 ", MsgBoxStyle.Information, "Error in Tx Watchdog")
            Exit Sub
        End If
        Config.TxWatchdog_CAN_DLC_Pos_ByteQty(DeviceNo) = (Config.TxWatchdog_CAN_DLC_Pos_ByteQty(DeviceNo) And &HE3) + (((Position - 1) And 7) << 2)
    End Sub
    '''<summary> 
    ''' Reading the Data Position for each Tx Watchdog
    ''' </summary>
    ''' <param name="DeviceNo">Device No: from 0 to 7</param>
    '''<remarks>Data Position is a value from 1 to 8. Not only be the CAN Data Byte.</remarks>
     Public Function GetTxWatchdogValuePosition(ByVal DeviceNo As Byte) As Byte
        If DeviceNo < 0 OrElse DeviceNo > 7 Then
            MsgBox("Error Device Number or Position, Device Number only be 0 to 7, Position must be 1 to 8 ", MsgBoxStyle.Information, "Error in Tx Watchdog")
            Return Nothing
        End If
        Return (((Config.TxWatchdog_CAN_DLC_Pos_ByteQty(DeviceNo) >> 2) And 7)) + 1
    End Function

    '''<summary> 
    ''' Setting the Data Length for each Tx Watchdog
    ''' </summary>
    ''' <param name="DeviceNo">Device No: from 0 to 7</param>
    ''' <param name="Length">Data Length for the device. It is a value 1, 2, 4, 8.
    ''' The Protocol will send it according to the Data Length and Data Position
    ''' Normally, it not be configured by user</param>
    Public Sub SetTxWatchdogValueLength(ByVal DeviceNo As Byte, ByVal Length As Byte)
        Dim res As Boolean
        If DeviceNo >= 0 AndAlso DeviceNo <= 7 AndAlso (Length = 1 OrElse Length = 2 OrElse Length = 4 OrElse Length = 8) Then
            res = 1
        End If
        If res Then
            ' For 4 and 8, (Length - 1) And 3 gives 3, so the check below replaces it with 2 for
            ' length 4, while 8 keeps 3.
            Config.TxWatchdog_CAN_DLC_Pos_ByteQty(DeviceNo) = (Config.TxWatchdog_CAN_DLC_Pos_ByteQty(DeviceNo) And &HFC) + ((Length - 1) And 3)
            If Length = 4 Then
                Config.TxWatchdog_CAN_DLC_Pos_ByteQty(DeviceNo) = (Config.TxWatchdog_CAN_DLC_Pos_ByteQty(DeviceNo) And &HFC) + 2
            End If
            If Length = 8 Then
                Config.TxWatchdog_CAN_DLC_Pos_ByteQty(DeviceNo) = (Config.TxWatchdog_CAN_DLC_Pos_ByteQty(DeviceNo) And &HFC) + 3
            End If
        Else
            MsgBox("Error Device Number or Length, Device Number only be 0 to 7, Length must be 1 or 2 or 4 or 8 ", MsgBoxStyle.Information, "Error in Tx Watchdog")
            Exit Sub
        End If
    End Sub
    '''<summary> 
    ''' Reading the Data Length for each Tx Watchdog
    ''' </summary>
    '''<remarks>It is a value 1, 2, 4, 8 </remarks>
      Public Function GetTxWatchdogValueLength(ByVal DeviceNo As Byte) As Byte
        If DeviceNo < 0 OrElse DeviceNo > 7 Then
            MsgBox("Error Device Number or Length, Device Number only be 0 to 7, Length must be 1 or 2 ", MsgBoxStyle.Information, "Error in Tx Watchdog")
            Return Nothing
        End If
        Dim res As Byte = (Config.TxWatchdog_CAN_DLC_Pos_ByteQty(DeviceNo) And 3) + 1
        ' Same decoding and test order as GetRxWatchdogValueLength.
        If res = 4 Then
            res = 8
        End If
        If res = 3 Then
            res = 4
        End If
        Return res
    End Function

    '''<summary> 
    ''' Setting the mode for each Tx Watchdog
    ''' </summary>
    ''' <param name="DeviceNo">Device No: from 0 to 7</param>
    ''' <param name="Mode">The Mode for Tx watchdog (password type) 0=Disable, 1=Incremental Password, 2=Equal Password, 3=Auto Send</param>
    Public Sub SetTxWatchdogMode(ByVal DeviceNo As Byte, ByVal Mode As Byte)
        If DeviceNo < 0 OrElse DeviceNo > 7 OrElse Mode < 0 OrElse Mode > 3 Then
            MsgBox("Error Device Number or Mode, Device Number only be 0 to 7, Mode must be 0 or  1 or 2 or 3 ", MsgBoxStyle.Information, "Error in Tx Watchdog")
            Exit Sub
        End If
        ' Tx mode also allows 3, which fills both bits of the field.
        Config.TxWatchdog_Mode = (Config.TxWatchdog_Mode And Not (3 << ((DeviceNo * 2) And 15))) + (CUShort(Mode) << ((DeviceNo * 2) And 15))
    End Sub
    '''<summary> 
    ''' Reading the mode for each Tx Watchdog
    ''' </summary>
    '''<param name="DeviceNo">Device No: from 0 to 7</param>
    ''' <remarks>Mode: Disable, Incremental Password, Equal Password</remarks>
    Public Function GetTxWatchdogMode(ByVal DeviceNo As Byte) As Byte
        If DeviceNo < 0 OrElse DeviceNo > 7 Then
            MsgBox("Error Device Number or Mode, Device Number only be 0 to 7, Mode must be 0 or  1 or 2 or 3 ", MsgBoxStyle.Information, "Error in Tx Watchdog")
            Return Nothing
        End If
        Return ((Config.TxWatchdog_Mode >> ((DeviceNo * 2) And 15)) And 3)
    End Function

    '''<summary> 
    ''' Setting up the Tx Watchdog Data Value, 
    ''' This function only update to SW and will not send CAN Frame to remote device. 
    ''' Please call CANtransmit() to do it.
    ''' </summary>
    ''' <param name="DeviceNo">Device No: from 0 to 7</param>
    ''' <param name="Value">It is a Value array: Value(i) correspond the value of the device. 
    ''' Customer should only configur Value(i) for the device, and then call this function to setup the Tx Watchdog value. 
    ''' The DeviceNo must be from 0 to 7</param>
    ''' <returns>The result of Modbus write sequency</returns>
     Public Function SetTxWatchdogV(ByVal DeviceNo As Byte, ByVal Value() As Byte) As Result
        Dim res As Result
        Dim RegAddr As UInt16
        Dim TxData(3) As Int16
        Dim TmpP As UInt16
        RegAddr = 0
        ' DeviceNo is a Byte, so only the upper bound needs a check.
        If DeviceNo >= 8 Then
            MsgBox("Error Device Number, Device Number only be 0 to 7", MsgBoxStyle.Information, "Error in Tx Watchdog")
            Return Result.ValueOutOfRange
        ElseIf DeviceNo >= 1 Then
            ' Each earlier device adds the byte count of its length code: code 0 or 1 adds 2, code
            ' 2 adds 4, code 3 adds 8, so even a 1-byte value takes a whole register. With device
            ' 0 on code 0 and device 1 on code 2, device 2 starts at (2 + 4) / 2 = register 3.
            For i As Integer = 0 To DeviceNo - 1
                If (Config.TxWatchdog_CAN_DLC_Pos_ByteQty(i) And 3) = 0 Then
                    RegAddr += 2
                ElseIf (Config.TxWatchdog_CAN_DLC_Pos_ByteQty(i) And 3) = 1 Then
                    RegAddr += 2
                ElseIf (Config.TxWatchdog_CAN_DLC_Pos_ByteQty(i) And 3) = 2 Then
                    RegAddr += 4
                ElseIf (Config.TxWatchdog_CAN_DLC_Pos_ByteQty(i) And 3) = 3 Then
                    RegAddr += 8
                End If
            Next i
        Else
            RegAddr = 0
        End If
        ' Every step is even, so the division into register units is exact.
        RegAddr = Math.Round(RegAddr / 2)
        ' Value must hold 1, 2, 4 or 8 bytes for length codes 0..3. Pairs are joined low byte
        ' first, as in CANtransmit.
        If (Config.TxWatchdog_CAN_DLC_Pos_ByteQty(DeviceNo) And 3) = 0 OrElse (Config.TxWatchdog_CAN_DLC_Pos_ByteQty(DeviceNo) And 3) = 1 Then
            If (Config.TxWatchdog_CAN_DLC_Pos_ByteQty(DeviceNo) And 3) = 0 Then
                TmpP = Value(0)
            Else
                TmpP = Value(0) + (CUShort(Value(1)) << 8)
            End If
            ' A TmpP of &H8000 or more is stored as its 16-bit pattern by subtracting 65536.
            TxData(0) = IIf(TmpP >= 32768, TmpP - 65536, TmpP)
            ' Uses the non-sync base write; SetTxWatchdogV_Sync retries on 303.
            res = MyBase.WriteMultipleRegisters(RegAddr, 1, TxData)
        ElseIf (Config.TxWatchdog_CAN_DLC_Pos_ByteQty(DeviceNo) And 3) = 2 Then
            TmpP = Value(0) + (CUShort(Value(1)) << 8)
            TxData(0) = IIf(TmpP >= 32768, TmpP - 65536, TmpP)
            TmpP = Value(2) + (CUShort(Value(3)) << 8)
            TxData(1) = IIf(TmpP >= 32768, TmpP - 65536, TmpP)
            res = MyBase.WriteMultipleRegisters(RegAddr, 2, TxData)
        ElseIf (Config.TxWatchdog_CAN_DLC_Pos_ByteQty(DeviceNo) And 3) = 3 Then
            TmpP = Value(0) + (CUShort(Value(1)) << 8)
            TxData(0) = IIf(TmpP >= 32768, TmpP - 65536, TmpP)
            TmpP = Value(2) + (CUShort(Value(3)) << 8)
            TxData(1) = IIf(TmpP >= 32768, TmpP - 65536, TmpP)
            TmpP = Value(4) + (CUShort(Value(5)) << 8)
            TxData(2) = IIf(TmpP >= 32768, TmpP - 65536, TmpP)
            TmpP = Value(6) + (CUShort(Value(7)) << 8)
            TxData(3) = IIf(TmpP >= 32768, TmpP - 65536, TmpP)
            res = MyBase.WriteMultipleRegisters(RegAddr, 4, TxData)
        End If
        Return res
    End Function

    ''' <summary>  Synchronize setting Tx Watchdog Data Value
    ''' It is a High Level Function
    ''' This function only update to SW and will not send CAN Frame to remote device. 
    ''' Please call CANtransmit() to do it.
    ''' </summary>
    ''' <param name="DeviceNo">Device No: from 0 to 7</param>
    ''' <param name="Value">It is a Value array: Value(i) correspond the value of the device 
    ''' Customer should only configure Value(i) for the device, and then call this function to setup the Tx Watchdog value. 
    ''' The DeviceNo must be from 0 to 7</param>
    ''' <remarks>
    ''' It is a High Level Function for SetTxWatchdogV(Byte, Byte())
    ''' </remarks>
     Public Function SetTxWatchdogV_Sync(ByVal DeviceNo As Byte, ByVal Value() As Byte) As Boolean
        Dim res As Result = 303
        ' Same unbounded retry on 303 as the transmit wrappers.
        While res = 303
            res = SetTxWatchdogV(DeviceNo, Value)
        End While
        If res = Result.NoError Then
            Return True
        Else
            Return False
        End If
    End Function

    ''' <summary>
    ''' Handles every register block the device pushes. A quantity that is a multiple of 8 is a
    ''' batch of received frames, address 0 with quantity 4 is a bus status report, and anything
    ''' else is dropped.
    ''' </summary>
    Private Sub PC_Slave_WriteMultipleRegisters(ByVal address As UShort, ByVal quantity As UInteger, ByVal registers() As Short) Handles MyBase.Slave_WriteMultipleRegisters
        '   ALL Received buffer except connection close signal need be handled here
        Dim FrameQty As UInt16

        ' This test runs first, so any multiple of 8 at any address is taken as frames. A quantity
        ' of 0 also passes and raises the event with FrameQty 0 and empty arrays.
        If quantity Mod 8 = 0 Then
            Dim i As Integer
            FrameQty = quantity \ 8
            Dim CANID_para(FrameQty - 1) As UInt32
            Dim temp As UInt32
            Dim remote_para(FrameQty - 1) As Boolean
            Dim Data_para(FrameQty - 1, 7) As Byte
            Dim DLC_B(FrameQty - 1) As Byte
            Dim Times_para(FrameQty - 1) As UInt32

            ' Each frame takes 8 registers: ID high word, ID low word, a control word, four data
            ' words of two bytes each (low byte first), and a timestamp word.
            For i = 0 To FrameQty - 1
                ' The Short is read back as its unsigned 16-bit value, so -12144 becomes 53392.
                temp = IIf(registers(i * 8 + 0) < 0, &H10000 + registers(i * 8 + 0), registers(i * 8 + 0))
                temp = temp << 16
                temp += IIf(registers(i * 8 + 1) < 0, &H10000 + registers(i * 8 + 1), registers(i * 8 + 1))
                CANID_para(i) = temp
                ' The DLC is the low 4 bits, so 9..15 are reported as they are while at most 8
                ' data bytes are unpacked.
                DLC_B(i) = registers(i * 8 + 2) And 15
                remote_para(i) = IIf((registers(i * 8 + 2) And &H8000) <> 0, True, False)
                ' Bit 15 of the control word marks a remote frame; its DLC is reported as 0 and
                ' its Data row stays all zero.
                If remote_para(i) Then DLC_B(i) = 0
                If DLC_B(i) > 0 Then
                    Data_para(i, 0) = registers(i * 8 + 3) And &HFFS
                    ' Shifting a negative Short fills with sign bits; the And &HFF keeps only the
                    ' high byte.
                    If DLC_B(i) > 1 Then Data_para(i, 1) = (registers(i * 8 + 3) >> 8) And &HFFS
                End If
                If DLC_B(i) > 2 Then
                    Data_para(i, 2) = registers(i * 8 + 4) And &HFFS
                    If DLC_B(i) > 3 Then Data_para(i, 3) = (registers(i * 8 + 4) >> 8) And &HFFS
                End If
                If DLC_B(i) > 4 Then
                    Data_para(i, 4) = registers(i * 8 + 5) And &HFFS
                    If DLC_B(i) > 5 Then Data_para(i, 5) = (registers(i * 8 + 5) >> 8) And &HFFS
                End If
                If DLC_B(i) > 6 Then
                    Data_para(i, 6) = registers(i * 8 + 6) And &HFFS
                    If DLC_B(i) > 7 Then Data_para(i, 7) = (registers(i * 8 + 6) >> 8) And &HFFS
                End If
                temp = IIf(registers(i * 8 + 7) < 0, &H10000 + registers(i * 8 + 7), registers(i * 8 + 7))
                ' The timestamp joins the timestamp word with bits 14..4 of the control word.
                ' Timestamp word 3 with those 11 bits equal to &H10 gives 3 * 2048 + 16 = 6160. At
                ' most 27 bits are used, so the value wraps.
                temp = (temp << 11) + ((registers(i * 8 + 2) >> 4) And &H7FF)
                Times_para(i) = temp
            Next i
            RaiseEvent Receive_CANBUS_Frames(FrameQty, CANID_para, remote_para, DLC_B, Data_para, Times_para)
        ElseIf address = 0 AndAlso quantity = 4 Then
            Dim Tx_Err_para As Byte
            Dim Device_Error_para As Byte
            Dim Rx_Err_para As Byte
            Dim BusOFF_para As Boolean
            Dim CANBUS_Rxd_Overflow_para As Boolean
            Dim PC_Txd_Overflow_para As Boolean
            Dim HW_Memory4CANRxd_Overflow_para As Boolean
            ' The high byte of the second register is passed as TxErrCount and its low byte as
            ' RxErrCount. The third register carries the per-device fault bits in its high byte
            ' and four flags in bits 0..3.
            Tx_Err_para = (registers(1) >> 8) And &HFFS
            Rx_Err_para = registers(1) And &HFFS
            Device_Error_para = (registers(2) >> 8) And &HFFS
            BusOFF_para = IIf((registers(2) And 1) = 1, True, False)
            CANBUS_Rxd_Overflow_para = IIf((registers(2) And 2) = 2, True, False)
            PC_Txd_Overflow_para = IIf((registers(2) And 4) = 4, True, False)
            HW_Memory4CANRxd_Overflow_para = IIf((registers(2) And 8) = 8, True, False)
            ' &HFF05 in the fourth register counts as confirmation only while a Close is pending.
            ' Clearing both flags ends the wait in Open and makes IsOpen return False.
            If closeSignal Then
                If registers(3) = &HFF05S Then
                    closeSignal = False
                    IamOpened = False
                End If
            End If
            ' Raised for every status report, not only when a flag is set.
            RaiseEvent Report_CANBUS_Error(Rx_Err_para, Tx_Err_para, BusOFF_para, CANBUS_Rxd_Overflow_para, PC_Txd_Overflow_para, HW_Memory4CANRxd_Overflow_para, Device_Error_para)
        End If
    End Sub

    ''' <summary>
    ''' Packs Config into the 110-register image in Config_Regs. The layout is: 0-1 CAN baud rate
    ''' low/high word; 2 EID low byte and terminator high byte; 3-34 the 16 filters; 35-40 the 3
    ''' masks; 41-42 mask select; 43 DeviceQty; 44-59 Rx watchdog IDs; 60-63 Rx DLC/position/length
    ''' bytes; 64 Rx mode; 65-72 Rx periods; 73-80 Rx initial values; 81-96 Tx watchdog IDs; 97-100
    ''' Tx DLC/position/length bytes; 101 Tx mode; 102-109 Tx periods. Regs2ConfigStru reads the
    ''' same layout back, so both must change together.
    ''' </summary>
    Private Sub ConfigStru2Regs()
        'PC tx&rx and MCU respond 110 Registers
        Config_Regs(0) = IIf((Config.CAN_BaudRate And &HFFFFUI) < &H8000UI, Config.CAN_BaudRate And &HFFFFUI, (Config.CAN_BaudRate And &HFFFFUI) - &H10000L)
        Config_Regs(1) = IIf(Config.CAN_BaudRate >> 16 < &H8000UI, Config.CAN_BaudRate >> 16, (Config.CAN_BaudRate >> 16) - &H10000L)

        ' EID must stay within 0..255 or it spills into the terminator byte. EID 1 with the
        ' terminator on gives &H0101 = 257.
        Config_Regs(2) = Config.EID + (CShort(Config.EnableTerminatorResistor) << 8)

        For i As Integer = 0 To 15
            Config_Regs(3 + i * 2) = IIf((Config.Filter(i) And &HFFFFUI) < &H8000UI, Config.Filter(i) And &HFFFFUI, (Config.Filter(i) And &HFFFFUI) - &H10000L)
            Config_Regs(3 + i * 2 + 1) = IIf(Config.Filter(i) >> 16 < &H8000UI, Config.Filter(i) >> 16, (Config.Filter(i) >> 16) - &H10000L)
        Next i
        Config_Regs(35) = IIf((Config.Mask(0) And &HFFFFUI) < &H8000UI, Config.Mask(0) And &HFFFFUI, (Config.Mask(0) And &HFFFFUI) - &H10000L)
        Config_Regs(36) = IIf(Config.Mask(0) >> 16 < &H8000UI, Config.Mask(0) >> 16, (Config.Mask(0) >> 16) - &H10000L)
        Config_Regs(37) = IIf((Config.Mask(1) And &HFFFFUI) < &H8000UI, Config.Mask(1) And &HFFFFUI, (Config.Mask(1) And &HFFFFUI) - &H10000L)
        Config_Regs(38) = IIf(Config.Mask(1) >> 16 < &H8000UI, Config.Mask(1) >> 16, (Config.Mask(1) >> 16) - &H10000L)
        Config_Regs(39) = IIf((Config.Mask(2) And &HFFFFUI) < &H8000UI, Config.Mask(2) And &HFFFFUI, (Config.Mask(2) And &HFFFFUI) - &H10000L)
        Config_Regs(40) = IIf(Config.Mask(2) >> 16 < &H8000UI, Config.Mask(2) >> 16, (Config.Mask(2) >> 16) - &H10000L)
        Config_Regs(41) = IIf((Config.MaskSelect4Filter And &HFFFFUI) < &H8000UI, Config.MaskSelect4Filter And &HFFFFUI, (Config.MaskSelect4Filter And &HFFFFUI) - &H10000L)
        Config_Regs(42) = IIf(Config.MaskSelect4Filter >> 16 < &H8000UI, Config.MaskSelect4Filter >> 16, (Config.MaskSelect4Filter >> 16) - &H10000L)
        ' DeviceQty is at most 8 through its property, so it needs no sign adjustment.
        Config_Regs(43) = Config.DeviceQty

        'PC tx and MCU respond 46(38+8) Registers
        For i As Integer = 0 To 7
            Config_Regs(44 + i * 2) = IIf((Config.RxWatchdog_CAN_ID(i) And &HFFFFUI) < &H8000UI, Config.RxWatchdog_CAN_ID(i) And &HFFFFUI, (Config.RxWatchdog_CAN_ID(i) And &HFFFFUI) - &H10000L)
            Config_Regs(44 + i * 2 + 1) = IIf(Config.RxWatchdog_CAN_ID(i) >> 16 < &H8000UI, Config.RxWatchdog_CAN_ID(i) >> 16, (Config.RxWatchdog_CAN_ID(i) >> 16) - &H10000L)
        Next i
        Dim reg As UInt16
        For i As Integer = 0 To 7
            ' Two devices share one register: the even device in the low byte and the odd one in
            ' the high byte, written once the odd device is added. Device 0 byte &HE9 and device 1
            ' byte &H21 give &H21E9; a high byte of &H80 or more makes the register negative.
            If (i And 1) = 0 Then
                reg = Config.RxWatchdog_CAN_DLC_Pos_ByteQty(i)
            Else
                reg += CUShort(Config.RxWatchdog_CAN_DLC_Pos_ByteQty(i)) << 8
                Config_Regs(60 + (i \ 2)) = IIf(reg < &H8000US, reg, reg - &H10000)
            End If
        Next i

        ' The mode word holds 2 bits for each of the 8 watchdogs, so all 16 bits are used.
        Config_Regs(64) = IIf(Config.RxWatchdog_Mode < 32768, Config.RxWatchdog_Mode, Config.RxWatchdog_Mode - 65536)

        For i As Integer = 0 To 7
            Config_Regs(65 + i) = IIf(Config.RxWatchdog_periods(i) < 32768, Config.RxWatchdog_periods(i), Config.RxWatchdog_periods(i) - 65536)
        Next i

        For i As Integer = 0 To 7
            Config_Regs(73 + i) = IIf(Config.RxWatchdog_initV(i) < 32768, Config.RxWatchdog_initV(i), Config.RxWatchdog_initV(i) - 65536)
        Next i

        For i As Integer = 0 To 7
            Config_Regs(81 + i * 2) = IIf((Config.TxWatchdog_CAN_ID(i) And &HFFFFUI) < &H8000UI, Config.TxWatchdog_CAN_ID(i) And &HFFFFUI, (Config.TxWatchdog_CAN_ID(i) And &HFFFFUI) - &H10000L)
            Config_Regs(81 + i * 2 + 1) = IIf(Config.TxWatchdog_CAN_ID(i) >> 16 < &H8000UI, Config.TxWatchdog_CAN_ID(i) >> 16, (Config.TxWatchdog_CAN_ID(i) >> 16) - &H10000L)
        Next i
        For i As Integer = 0 To 7
            If (i And 1) = 0 Then
                ' reg is reassigned at every even index, so nothing carries over from the Rx loop.
                reg = Config.TxWatchdog_CAN_DLC_Pos_ByteQty(i)
            Else
                reg += CUShort(Config.TxWatchdog_CAN_DLC_Pos_ByteQty(i)) << 8
                Config_Regs(97 + (i \ 2)) = IIf(reg < &H8000US, reg, reg - &H10000)
            End If
        Next i

        Config_Regs(101) = IIf(Config.TxWatchdog_Mode < 32768, Config.TxWatchdog_Mode, Config.TxWatchdog_Mode - 65536)

        For i As Integer = 0 To 7
            Config_Regs(102 + i) = IIf(Config.TxWatchdog_periods(i) < 32768, Config.TxWatchdog_periods(i), Config.TxWatchdog_periods(i) - 65536)
        Next i

    End Sub


    ''' <summary>
    ''' Bit 0 of EID selects simulator (1) or analyzer (0). The change reaches the device only with
    ''' the configuration, on the next Open or WriteHardwareConfig.
    ''' </summary>
    Public Sub SetToSimulator()
        Config.EID = Config.EID Or &H1
    End Sub
    Public Sub SetToAnalyzer()
        ' &HFE clears bit 0 and keeps the firmware index bits.
        Config.EID = Config.EID And &HFE
    End Sub

    ''' <summary>
    ''' Checking the device is analyzer
    ''' </summary>
    ''' <returns>Return is analyzer</returns>
    Public Function IsAnalyzer() As Boolean
        If (Config.EID And &H1) = 0 Then Return True
        Return False
    End Function

    ''' <summary>
    ''' Checking the device is simulator
    ''' </summary>
    ''' <returns> Return is simulator</returns>
    Public Function IsSimulator() As Boolean
        If (Config.EID And &H1) = &H1 Then Return True
        Return False
    End Function

    ''' <summary>
    ''' Read the EID Register, for determine Firmwareversion
    ''' </summary>
    ''' <returns>
    ''' EID:1-6 is the Firmware version
    ''' '0: "1.0.0", "1.0.1", "1.0.2", "1.1.0", "1.1.1", "1.1.2", "1.2.0", "1.2.1", "1.2.2", "2.0.0",
    ''' '10: "2.0.1", "2.0.2", "2.1.0", "2.1.1", "2.1.2", "2.2.0", "2.2.1", "2.2.2", "3.0.0", "3.0.1",
    ''' '20: "3.0.2", "3.1.0", "3.1.1", "3.1.2", "3.2.0", "3.2.1", "3.2.2", "4.0.0", "4.0.1", "4.0.2",
    ''' '30: "4.1.0", "4.1.1", "4.1.2", "4.2.0", "4.2.1", "4.2.2", "5.0.0", "5.0.1", "5.0.2", "5.1.0",
    ''' '40: "5.1.1", "5.1.2", "5.2.0", "5.2.1", "5.2.2", "6.0.0", "6.0.1", "6.0.2", "6.1.0", "6.1.1",
    ''' '50: "6.1.2", "6.2.0", "6.2.1", "6.2.2", "7.0.0", "7.0.1", "7.0.2", "7.1.0", "7.1.1", "7.1.2",
    ''' '60: "7.2.0", "7.2.1", "7.2.2",
    ''' </returns>
    Public Function GetFirmwareVersion() As String
        ' The 6-bit index in EID bits 6..1 counts three patch levels within three minor levels per
        ' major: index = (major - 1) * 9 + minor * 3 + patch. So 20 is 3.0.2 and 63 is 8.0.0.
        Select Case (Config.EID >> 1) And &H3F
            Case 0 : Return "1.0.0"
            Case 1 : Return "1.0.1"
            Case 2 : Return "1.0.2"
            Case 3 : Return "1.1.0"
            Case 4 : Return "1.1.1"
            Case 5 : Return "1.1.2"
            Case 6 : Return "1.2.0"
            Case 7 : Return "1.2.1"
            Case 8 : Return "1.2.2"
            Case 9 : Return "2.0.0"
            Case 10 : Return "2.0.1"
            Case 11 : Return "2.0.2"
            Case 12 : Return "2.1.0"
            Case 13 : Return "2.1.1"
            Case 14 : Return "2.1.2"
            Case 15 : Return "2.2.0"
            Case 16 : Return "2.2.1"
            Case 17 : Return "2.2.2"
            Case 18 : Return "3.0.0"
            Case 19 : Return "3.0.1"
            Case 20 : Return "3.0.2"
            Case 21 : Return "3.1.0"
            Case 22 : Return "3.1.1"
            Case 23 : Return "3.1.2"
            Case 24 : Return "3.2.0"
            Case 25 : Return "3.2.1"
            Case 26 : Return "3.2.2"
            Case 27 : Return "4.0.0"
            Case 28 : Return "4.0.1"
            Case 29 : Return "4.0.2"
            Case 30 : Return "4.1.0"
            Case 31 : Return "4.1.1"
            Case 32 : Return "4.1.2"
            Case 33 : Return "4.2.0"
            Case 34 : Return "4.2.1"
            Case 35 : Return "4.2.2"
            Case 36 : Return "5.0.0"
            Case 37 : Return "5.0.1"
            Case 38 : Return "5.0.2"
            Case 39 : Return "5.1.0"
            Case 40 : Return "5.1.1"
            Case 41 : Return "5.1.2"
            Case 42 : Return "5.2.0"
            Case 43 : Return "5.2.1"
            Case 44 : Return "5.2.2"
            Case 45 : Return "6.0.0"
            Case 46 : Return "6.0.1"
            Case 47 : Return "6.0.2"
            Case 48 : Return "6.1.0"
            Case 49 : Return "6.1.1"
            Case 50 : Return "6.1.2"
            Case 51 : Return "6.2.0"
            Case 52 : Return "6.2.1"
            Case 53 : Return "6.2.2"
            Case 54 : Return "7.0.0"
            Case 55 : Return "7.0.1"
            Case 56 : Return "7.0.2"
            Case 57 : Return "7.1.0"
            Case 58 : Return "7.1.1"
            Case 59 : Return "7.1.2"
            Case 60 : Return "7.2.0"
            Case 61 : Return "7.2.1"
            Case 62 : Return "7.2.2"
            Case 63 : Return "8.0.0"
        End Select
        Return "10.0.0"
    End Function

    Private Sub Regs2ConfigStru()
        ' Reverse of ConfigStru2Regs: each negative Short gets &H10000 added back before the words
        ' are joined. So -12144 in register 0 and 3 in register 1 give 53392 + 3 * 65536 = 250000.
        Config.CAN_BaudRate = CUInt(IIf(Config_Regs(0) >= 0, Config_Regs(0), &H10000 + Config_Regs(0))) + (CUInt(IIf(Config_Regs(1) >= 0, Config_Regs(1), &H10000 + Config_Regs(1))) << 16)

        ' The whole low byte is kept, so the firmware index and simulator bit read from the device
        ' go back out unchanged on the next write.
        Config.EID = Config_Regs(2) And &HFFS
        Config.EnableTerminatorResistor = (Config_Regs(2) >> 8) And &HFFS

        For i As Integer = 0 To 15
            Config.Filter(i) = CUInt(IIf(Config_Regs(3 + 2 * i) >= 0, Config_Regs(3 + 2 * i), &H10000 + Config_Regs(3 + 2 * i))) + (CUInt(IIf(Config_Regs(3 + 2 * i + 1) >= 0, Config_Regs(3 + 2 * i + 1), &H10000 + Config_Regs(3 + 2 * i + 1))) << 16)
        Next i
        Config.Mask(0) = CUInt(IIf(Config_Regs(35) >= 0, Config_Regs(35), &H10000 + Config_Regs(35))) + (CUInt(IIf(Config_Regs(36) >= 0, Config_Regs(36), &H10000 + Config_Regs(36))) << 16)
        Config.Mask(1) = CUInt(IIf(Config_Regs(37) >= 0, Config_Regs(37), &H10000 + Config_Regs(37))) + (CUInt(IIf(Config_Regs(38) >= 0, Config_Regs(38), &H10000 + Config_Regs(38))) << 16)
        Config.Mask(2) = CUInt(IIf(Config_Regs(39) >= 0, Config_Regs(39), &H10000 + Config_Regs(39))) + (CUInt(IIf(Config_Regs(40) >= 0, Config_Regs(40), &H10000 + Config_Regs(40))) << 16)
        Config.MaskSelect4Filter = CUInt(IIf(Config_Regs(41) >= 0, Config_Regs(41), &H10000 + Config_Regs(41))) + (CUInt(IIf(Config_Regs(42) >= 0, Config_Regs(42), &H10000 + Config_Regs(42))) << 16)
        Config.DeviceQty = Config_Regs(43)

        'PC tx and MCU respond 46(38+8) Registers
        For i As Integer = 0 To 7
            Config.RxWatchdog_CAN_ID(i) = CUInt(IIf(Config_Regs(44 + 2 * i) >= 0, Config_Regs(44 + 2 * i), &H10000 + Config_Regs(44 + 2 * i))) + (CUInt(IIf(Config_Regs(44 + 2 * i + 1) >= 0, Config_Regs(44 + 2 * i + 1), &H10000 + Config_Regs(44 + 2 * i + 1))) << 16)
        Next i

        For i As Integer = 0 To 7
            If (i And 1) = 0 Then
                ' Even devices take the low byte and odd devices the high byte of the shared
                ' register, matching ConfigStru2Regs.
                Config.RxWatchdog_CAN_DLC_Pos_ByteQty(i) = Config_Regs(60 + (i >> 1)) And &HFFS
            Else
                Config.RxWatchdog_CAN_DLC_Pos_ByteQty(i) = (Config_Regs(60 + (i >> 1)) >> 8) And &HFFS
            End If
        Next i

        Config.RxWatchdog_Mode = IIf(Config_Regs(64) >= 0, Config_Regs(64), 65536 + Config_Regs(64))

        For i As Integer = 0 To 7
            Config.RxWatchdog_periods(i) = IIf(Config_Regs(65 + i) >= 0, Config_Regs(65 + i), 65536 + Config_Regs(65 + i))
        Next i

        For i As Integer = 0 To 7
            Config.RxWatchdog_initV(i) = IIf(Config_Regs(73 + i) >= 0, Config_Regs(73 + i), 65536 + Config_Regs(73 + i))
        Next i

        'PC tx and MCU respond 46(38+8) Registers
        For i As Integer = 0 To 7
            Config.TxWatchdog_CAN_ID(i) = CUInt(IIf(Config_Regs(81 + 2 * i) >= 0, Config_Regs(81 + 2 * i), &H10000 + Config_Regs(81 + 2 * i))) + (CUInt(IIf(Config_Regs(81 + 2 * i + 1) >= 0, Config_Regs(81 + 2 * i + 1), &H10000 + Config_Regs(81 + 2 * i + 1))) << 16)
        Next i
        For i As Integer = 0 To 7
            If (i And 1) = 0 Then
                Config.TxWatchdog_CAN_DLC_Pos_ByteQty(i) = Config_Regs(97 + (i >> 1)) And &HFFS
            Else
                Config.TxWatchdog_CAN_DLC_Pos_ByteQty(i) = (Config_Regs(97 + (i >> 1)) >> 8) And &HFFS
            End If
        Next i

        Config.TxWatchdog_Mode = IIf(Config_Regs(101) >= 0, Config_Regs(101), 65536 + Config_Regs(101))

        For i As Integer = 0 To 7
            Config.TxWatchdog_periods(i) = IIf(Config_Regs(102 + i) >= 0, Config_Regs(102 + i), 65536 + Config_Regs(102 + i))
        Next i

    End Sub

    ''' <summary>
    ''' Replaces the whole Config from the file; nothing is sent to the device until Open or
    ''' WriteHardwareConfig. The loaded arrays must have 16 filters, 3 masks and 8 entries per
    ''' watchdog array, because the register conversion indexes them by those counts.
    ''' </summary>
    Public Sub Load(ByVal FileName As String)
        Using istream As New FileStream(FileName, FileMode.Open)
            Dim b As New BinaryFormatter
            ' The binder turns any type name other than ConfigTag into an exception.
            b.Binder = New ConfigTagBinder
            Config = CType(b.Deserialize(istream), ConfigTag)
        End Using
    End Sub
    Public Sub Save(ByVal FileName As String)
        ' FileMode.Create overwrites an existing file.
        Dim ostream As New FileStream(FileName, FileMode.Create)
        Dim b As New BinaryFormatter
        b.Serialize(ostream, Config)
        ostream.Close()
    End Sub

    ' Only the configuration structure may be read back from a configuration file
    Private NotInheritable Class ConfigTagBinder
        Inherits System.Runtime.Serialization.SerializationBinder

        ''' <summary>
        ''' Only the full type name is compared; the assembly name is not checked.
        ''' </summary>
        Public Overrides Function BindToType(ByVal assemblyName As String, ByVal typeName As String) As Type
            If typeName = GetType(ConfigTag).FullName Then Return GetType(ConfigTag)
            ' Any other type name stops deserialization with a SerializationException.
            Throw New System.Runtime.Serialization.SerializationException("Unexpected type in configuration file: " & typeName)
        End Function
    End Class

    ''' <summary>
    ''' Sends only the 110 configuration registers, without the trailing register Open adds, and
    ''' does not check IamOpened. The port is closed again only if this call opened it.
    ''' </summary>
    Public Function WriteHardwareConfig() As Boolean
        '   Return True mean sucessded
        '   Return False mean Failed
        '   Write Config to HW
        Dim PortisOpenedBeforeCall As Boolean = CType(Me, System.IO.Ports.SerialPort).IsOpen
        If Not CType(Me, System.IO.Ports.SerialPort).IsOpen Then
            Try
                CType(Me, System.IO.Ports.SerialPort).Open()
            Catch ex As Exception
                MsgBox(ex.Message)
                Return False
            End Try
        End If
        ' Config_Regs is rebuilt from Config before every write.
        ConfigStru2Regs()
        Dim res As Result = MyBase.WriteUserDefinedRegisters_Sync(&HE, 200, 110, Config_Regs) '200 = &Hc8
        If res <> Result.NoError Then
            If PortisOpenedBeforeCall = False Then
                Try
                    CType(Me, System.IO.Ports.SerialPort).Close()
                Catch ex As Exception
                    MsgBox(ex.Message)
                End Try
            End If
            Return False
        Else
            If PortisOpenedBeforeCall = False Then
                CType(Me, System.IO.Ports.SerialPort).Close()
            End If
            Return True
        End If
    End Function

    Public Function StoreICConfigToFlash() As Boolean
        ' Refused while opened.
        If IamOpened Then Return False
        Dim reg(0) As Short
        Dim PortisOpenedBeforeCall As Boolean = CType(Me, System.IO.Ports.SerialPort).IsOpen
        If Not CType(Me, System.IO.Ports.SerialPort).IsOpen Then
            Try
                CType(Me, System.IO.Ports.SerialPort).Open()
            Catch ex As Exception
                MsgBox(ex.Message)
                Return False
            End Try
        End If
        reg(0) = 1

        ' One register, holding 1, at address 18 with function code &HE.
        Dim res As Result = MyBase.WriteUserDefinedRegisters_Sync(&HE, 18, 1, reg) '18   0x12
        If res <> Result.NoError Then
            If PortisOpenedBeforeCall = False Then
                Try
                    CType(Me, System.IO.Ports.SerialPort).Close()
                Catch ex As Exception
                    MsgBox(ex.Message)
                End Try
            End If
            Return False
        Else
            If PortisOpenedBeforeCall = False Then
                CType(Me, System.IO.Ports.SerialPort).Close()
            End If
            Return True
        End If
    End Function

    '''<summary> 
    ''' Setting Tx Sync One True, other 7 watchdog's TxEnSync will be setting to false
    ''' </summary>
    ''' <param name="TxWatchdogNo">TxWatchdog No: From 0 to 7</param>
    Public Sub SetTxSync(ByVal TxWatchdogNo As Byte, ByVal EnableSync As Boolean)
        ' Enabling sets bit 29 on this Tx watchdog and enables it by clearing bit 31. It also
        ' clears bit 29 on the Rx watchdog of the same number and on every other Tx watchdog, so
        ' at most one Tx watchdog holds sync. Rx watchdogs of other numbers keep their sync bit. A
        ' number above 7 matches none, so all Tx sync bits are cleared.
        If EnableSync Then
            For i As Integer = 0 To 7
                If i = TxWatchdogNo Then
                    Config.TxWatchdog_CAN_ID(i) = Config.TxWatchdog_CAN_ID(i) Or &H20000000L
                    Config.TxWatchdog_CAN_ID(i) = Config.TxWatchdog_CAN_ID(i) And &H7FFFFFFFL
                    Config.RxWatchdog_CAN_ID(i) = Config.RxWatchdog_CAN_ID(i) And Not &H20000000L
                Else
                    Config.TxWatchdog_CAN_ID(i) = Config.TxWatchdog_CAN_ID(i) And Not &H20000000L
                End If
            Next i
        Else
            Config.TxWatchdog_CAN_ID(TxWatchdogNo) = Config.TxWatchdog_CAN_ID(TxWatchdogNo) And Not &H20000000L
        End If
    End Sub

    '''<summary> 
    ''' Reading Tx Sync
    ''' </summary>
    Public Function GetTxSync(ByVal TxWatchdogNo As Byte) As Boolean
        ' Out-of-range numbers report False.
        If TxWatchdogNo < 0 OrElse TxWatchdogNo > 7 Then
        Else
            If (Config.TxWatchdog_CAN_ID(TxWatchdogNo) And &H20000000L) = &H20000000L Then
                Return True
            End If
        End If
        Return False
    End Function

    '''<summary> 
    ''' Setting Rx Sync One True, other 7 watchdog's RxEnSync will be setting to false
    ''' </summary>
    '''<param name="RxWatchdogNo">RxWatchdog No: From 0 to 7</param>
    Public Sub SetRxSync(ByVal RxWatchdogNo As Byte, ByVal EnableSync As Boolean)
        ' Mirror of SetTxSync with Rx and Tx swapped.
        If EnableSync Then
            For i As Integer = 0 To 7
                If i = RxWatchdogNo Then
                    Config.RxWatchdog_CAN_ID(i) = Config.RxWatchdog_CAN_ID(i) Or &H20000000L
                    Config.RxWatchdog_CAN_ID(i) = Config.RxWatchdog_CAN_ID(i) And &H7FFFFFFFL 'Enable
                    Config.TxWatchdog_CAN_ID(i) = Config.TxWatchdog_CAN_ID(i) And Not &H20000000L
                Else
                    Config.RxWatchdog_CAN_ID(i) = Config.RxWatchdog_CAN_ID(i) And Not &H20000000L
                End If
            Next i
        Else
            Config.RxWatchdog_CAN_ID(RxWatchdogNo) = Config.RxWatchdog_CAN_ID(RxWatchdogNo) And Not &H20000000L
        End If
    End Sub

    '''<summary> 
    ''' Reading Rx Sync
    ''' </summary>
    Public Function GetRxSync(ByVal RxWatchdogNo As Byte) As Boolean
        ' Out-of-range numbers report False.
        If RxWatchdogNo < 0 OrElse RxWatchdogNo > 7 Then
        Else
            If (Config.RxWatchdog_CAN_ID(RxWatchdogNo) And &H20000000L) = &H20000000L Then
                Return True
            End If
        End If
        Return False
    End Function

    '''<summary> 
    ''' Setting Tx Watchdog Period
    ''' </summary>
    ''' <param name="TxWatchdogNo">Device No: From 0 to 7</param>
    ''' <param name="Period">It specifies a communication fault timeout
    ''' The value must be an integer in the range [1 .. 65535]x10ms This time is used as either:
    ''' Delay between sending of two consecutive Tx watchdog frames
    ''' Time-Out for sending of Acknowledge or Response for a Received RxWatchdog
    ''' </param>
    Public Sub SetTxWatchdogPeriod(ByVal TxWatchdogNo As Byte, ByVal Period As UInt16)
        ' An out-of-range number is ignored without a message.
        If TxWatchdogNo < 0 OrElse TxWatchdogNo > 7 Then
        Else
            Config.TxWatchdog_periods(TxWatchdogNo) = Period
        End If

    End Sub
    '''<summary> 
    ''' Reading Tx Watchdog Period
    ''' </summary>
    Public Function GetTxWatchdogPeriod(ByVal TxWatchdogNo As Byte) As UInt16
        If TxWatchdogNo < 0 OrElse TxWatchdogNo > 7 Then
        Else
            Return Config.TxWatchdog_periods(TxWatchdogNo)
        End If
        ' Returns 0 for an out-of-range number.
        Return Nothing
    End Function

    '''<summary> 
    ''' Setting Rx Watchdog Period
    ''' </summary>
    ''' <param name="RxWatchdogNo">RxWatchdog No, From 0 to 7</param>
    ''' <param name="Period">It specifies a communication fault timeout
    ''' The value must be an integer in the range [1 .. 65535]x10ms This time is used as either:
    ''' Delay between sending of two consecutive Rx watchdog frames
    ''' Time-Out for sending of Acknowledge or Response for a Received TxWatchdog
    ''' </param>
    Public Sub SetRxWatchdogPeriod(ByVal RxWatchdogNo As Byte, ByVal Period As UInt16)
        If RxWatchdogNo < 0 OrElse RxWatchdogNo > 7 Then
            '   Do Nothing
        Else
            Config.RxWatchdog_periods(RxWatchdogNo) = Period
        End If

    End Sub

    '''<summary> 
    ''' Reading Rx Watchdog Period
    ''' </summary>
    Public Function GetRxWatchdogPeriod(ByVal RxWatchdogNo As Byte) As UInt16
        If RxWatchdogNo < 0 OrElse RxWatchdogNo > 7 Then
            '   Do Nothing
        Else
            Return Config.RxWatchdog_periods(RxWatchdogNo)
        End If
        ' Returns 0 for an out-of-range number.
        Return Nothing
    End Function

End Class
