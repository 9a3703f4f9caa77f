' Describes how to reach a device: TCP and gateway ports kept as strings, reconnect and
' download-on-connect flags, and two ordered lists of serial line setups, one for direct serial
' links and one for modems. The copy constructor duplicates the flags and builds new lists. Those
' lists still share their SerialPortSettings entries with the source. SerialPortSettings is a
' mutable record of one line setup; its constructor fills in 9600 baud, 8 data bits, no parity,
' one stop bit and flow control on.
Option Explicit On
Option Strict On

Imports System.IO.Ports

Public Class CommSettings
  ''' <summary>
  ''' Ports are kept as text and not parsed or range-checked here; these constants seed the port
  ''' fields of every new instance.
  ''' </summary>
  Public Const DEFAULT_IP_PORT As String = "2102"
  Public Const DEFAULT_GATEWAY_PORT As String = "2106"

  Public Sub New()

  End Sub
  ''' <summary>
  ''' A Nothing source throws on the first member access inside the With block.
  ''' </summary>
  Public Sub New(source As CommSettings)
    With source
      _AutoReconnectEnable = .AutoReconnectEnable
      _ConnIPPort = .ConnIPPort
      _GatewayIPPort = .GatewayIPPort
      _DownloadAfterInitConnect = .DownloadAfterInitConnect
      _DownloadAfterReconnect = .DownloadAfterReconnect
      _HasAdvancedConnectProp = .HasAdvancedConnectProp
      _InitConnectOptionEdit = .InitConnectOptionEdit
      _IsUsbViaSerial = .IsUsbViaSerial
      ' AddRange appends to the empty list created by the field initializer. It copies references,
      ' so adding or removing entries in one object leaves the other alone, while editing a shared
      ' entry shows through both.
      _serialParms.AddRange(.SerialPortParameters)
      _UseSpecialModemHandling = .UseSpecialModemHandling
      _modemParms.AddRange(.ModemParameters)
      _ShowSerialPortProperties = .ShowSerialPortProperties
    End With
  End Sub

#Region "member variables"
  Private _AutoReconnectEnable As Boolean = False
  Private _serialParms As New List(Of SerialPortSettings)
  Private _modemParms As New List(Of SerialPortSettings)

  Private _ConnIPPort As String = DEFAULT_IP_PORT
  Private _GatewayIPPort As String = DEFAULT_GATEWAY_PORT
  Private _IsUsbViaSerial As Boolean = False
  ''' <summary>
  ''' Both download flags start True; every other flag starts False.
  ''' </summary>
  Private _DownloadAfterReconnect As Boolean = True
  Private _DownloadAfterInitConnect As Boolean = True
  Private _InitConnectOptionEdit As Boolean = False
  Private _HasAdvancedConnectProp As Boolean = False
  Private _UseSpecialModemHandling As Boolean = False
  Private _ShowSerialPortProperties As Boolean = False
  Private _SupportsPhysicalRS232 As Boolean = False
#End Region

  Property ConnIPPort As String
    Get
      Return _ConnIPPort
    End Get
    Set(ByVal value As String)
      _ConnIPPort = value
    End Set
  End Property
  Property GatewayIPPort As String
    Get
      Return _GatewayIPPort
    End Get
    Set(ByVal value As String)
      _GatewayIPPort = value
    End Set
  End Property
  Property IsUsbViaSerial As Boolean
    Get
      Return _IsUsbViaSerial
    End Get
    Set(ByVal value As Boolean)
      _IsUsbViaSerial = value
    End Set
  End Property

  Property AutoReconnectEnable As Boolean
    Get
      Return _AutoReconnectEnable
    End Get
    Set(ByVal value As Boolean)
      _AutoReconnectEnable = value
    End Set
  End Property

  Property DownloadAfterReconnect As Boolean
    Get
      Return _DownloadAfterReconnect
    End Get
    Set(ByVal value As Boolean)
      _DownloadAfterReconnect = value
    End Set
  End Property
  Property DownloadAfterInitConnect As Boolean
    Get
      Return _DownloadAfterInitConnect
    End Get
    Set(ByVal value As Boolean)
      _DownloadAfterInitConnect = value
    End Set
  End Property
  Property InitConnectOptionEdit As Boolean
    Get
      Return _InitConnectOptionEdit
    End Get
    Set(ByVal value As Boolean)
      _InitConnectOptionEdit = value
    End Set
  End Property
  Property HasAdvancedConnectProp As Boolean
    Get
      Return _HasAdvancedConnectProp
    End Get
    Set(ByVal value As Boolean)
      _HasAdvancedConnectProp = value
    End Set
  End Property
  Property UseSpecialModemHandling As Boolean
    Get
      Return _UseSpecialModemHandling
    End Get
    Set(ByVal value As Boolean)
      _UseSpecialModemHandling = value
    End Set
  End Property

  Property ShowSerialPortProperties As Boolean
    Get
      Return _ShowSerialPortProperties
    End Get
    Set(ByVal value As Boolean)
      _ShowSerialPortProperties = value
    End Set
  End Property

  Property SupportsPhysicalRS232 As Boolean
    Get
      Return _SupportsPhysicalRS232
    End Get
    Set(ByVal value As Boolean)
      _SupportsPhysicalRS232 = value
    End Set
  End Property

  ''' <summary>
  ''' Only the list reference is read-only: callers add and remove entries through the returned
  ''' list, as DefaultCommSettings does, and entries keep the order they were added in.
  ''' </summary>
  ReadOnly Property SerialPortParameters As IList(Of SerialPortSettings)
    Get
      Return _serialParms
    End Get
  End Property
  ReadOnly Property ModemParameters As IList(Of SerialPortSettings)
    Get
      Return _modemParms
    End Get
  End Property

End Class

Public Class SerialPortSettings
  ''' <summary>
  ''' Each rate member's value is the rate itself, so CInt(BaudRates._9600) is 9600. AutoDetect
  ''' (-2), All (-1) and None (0) are markers, not rates.
  ''' </summary>
  Public Enum BaudRates As Integer
    AutoDetect = -2
    [All] = -1
    None = 0
    _1200 = 1200
    _2400 = 2400
    _4800 = 4800
    _9600 = 9600
    _14400 = 14400
    _19200 = 19200
    _28800 = 28800
    _38400 = 38400
    _57600 = 57600
    _115200 = 115200
  End Enum
  ''' <summary>
  ''' Each value equals its bit count; only 7 and 8 are named, but the property does not reject
  ''' other Integer values cast to this type.
  ''' </summary>
  Public Enum DataBitSettings As Integer
    _7 = 7
    _8 = 8
  End Enum

  Private _BaudRate As BaudRates
  Private _DataBits As DataBitSettings
  ''' <summary>
  ''' Parity and StopBits are the System.IO.Ports enums, imported above.
  ''' </summary>
  Private _Parity As Parity
  Private _StopBits As StopBits
  Private _FlowControlEnabled As Boolean

  Public Property BaudRate() As BaudRates
    Get
      Return _BaudRate
    End Get
    Set(ByVal value As BaudRates)
      _BaudRate = value
    End Set
  End Property
  Public Property DataBits() As DataBitSettings
    Get
      Return _DataBits
    End Get
    Set(ByVal value As DataBitSettings)
      _DataBits = value
    End Set
  End Property
  Public Property Parity() As Parity
    Get
      Return _Parity
    End Get
    Set(ByVal value As Parity)
      _Parity = value
    End Set
  End Property
  Public Property StopBits() As StopBits
    Get
      Return _StopBits
    End Get
    Set(ByVal value As StopBits)
      _StopBits = value
    End Set
  End Property
  Public Property FlowControlEnabled() As Boolean
    Get
      Return _FlowControlEnabled
    End Get
    Set(ByVal value As Boolean)
      _FlowControlEnabled = value
    End Set
  End Property

  ''' <summary>
  ''' Assigns through the properties. A New ... With {...} initializer runs this constructor first
  ''' and then overwrites these defaults.
  ''' </summary>
  Public Sub New()
    BaudRate = BaudRates._9600
    DataBits = DataBitSettings._8
    ' Parity.None and StopBits.One resolve to the System.IO.Ports enum members even though the
    ' properties share those names.
    Parity = Parity.None
    StopBits = StopBits.One
    FlowControlEnabled = True
  End Sub

End Class
