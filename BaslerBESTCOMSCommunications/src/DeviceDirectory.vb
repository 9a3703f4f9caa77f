Option Explicit On
Option Strict On

Imports Basler.Communication

''' <summary>
''' A saved device entry. String members start as Nothing, except USBDeviceName, which starts as
''' an empty string.
''' </summary>
Public Class DeviceDirectory
  Public Property Description As String
  Public Property IPAddress As String
  Public Property IPPort As String
  Public Property GatewayActive As Boolean
  Public Property GatewayIPAddress As String
  Public Property GatewayIPPort As String
  Public Property ComPort As String
  Public Property ModemConnectionComPort As String
  Public Property PhoneNumber As String
  Public Property Model As String
  Public Property SerialNumber As String
  Public Property SubStation As String
  Public Property MacAddress As String
  Public Property AutoReconnectEnable As Boolean
  Public Property AutoReconnectDelay As Integer
  Public Property AutoReconnectMaxAttempts As Integer
  Public Property DownloadAfterReconnect As Boolean
  Public Property DownloadAfterInitConnect As Boolean
  ''' <summary>
  ''' Stays Unknown until a method is chosen for the device.
  ''' </summary>
  Public Property DefaultConnectMethod As IConnection.ConnectionMethod = IConnection.ConnectionMethod.Unknown
  Public Property HasAdvancedConnectProp As Boolean
  Public Property ModemInitializationString As String
  Public Property USBDeviceName As String = ""
  ''' <summary>
  ''' Each entry gets its own empty list, so entries never share speed settings by default.
  ''' </summary>
  Public Property SerialPortParameters As New List(Of SerialPortSettings)

  ''<summary>Gives access to either the serial or modem port based on
  ''whatever is selected.</summary>
  ReadOnly Property ModemComPort As String
    Get
      ' A Nothing or empty modem port falls back to ComPort; for example, ComPort "COM3" with no
      ' modem port gives "COM3".
      If Not String.IsNullOrEmpty(ModemConnectionComPort) Then
        Return ModemConnectionComPort
      End If
      Return ComPort
    End Get
  End Property


  '''<summary>Constructor for builtin dirs
  '''</summary>
  Public Sub New()
  End Sub
End Class

''' <summary>
''' Keyed string table of DeviceDirectory entries backed by a Hashtable. Keys are case sensitive,
''' and a Nothing key throws ArgumentNullException.
''' </summary>
Public Class DeviceDirectoryCollection
  Inherits System.Collections.DictionaryBase

  '''<summary>Add a device to the collection</summary>
  Public Sub Add(ByVal key As String, ByVal item As DeviceDirectory)
    ' A key that is already present throws ArgumentException; use the indexer to replace an
    ' entry.
    Dictionary.Add(key, item)
  End Sub

  '''<summary>Remove a device from the collection.</summary>
  Public Sub Remove(ByVal key As String)
    ' Removing a key that is not present does nothing.
    Dictionary.Remove(key)
  End Sub

  '''<summary>Indexer for the collection.</summary>
  Default Public Property Item(ByVal key As String) As DeviceDirectory
    Get
      ' A missing key returns Nothing rather than throwing.
      Return CType(Dictionary(key), DeviceDirectory)
    End Get
    Set(ByVal value As DeviceDirectory)
      ' Adds the entry if the key is new, or replaces the existing one.
      Dictionary(key) = value
    End Set
  End Property

  '''<summary>Get the collection of keys to the collection.</summary>
  '''<remarks>This is not ordered in any way per the
  '''underlying dictionaries documentation.</remarks>
  Public ReadOnly Property Keys() As ICollection
    Get
      Return Dictionary.Keys
    End Get
  End Property

  '''<summary>Get list of values in the collection.</summary>
  Public ReadOnly Property Values() As ICollection
    Get
      Return Dictionary.Values
    End Get
  End Property
End Class
