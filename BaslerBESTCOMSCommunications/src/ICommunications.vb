Option Explicit On
Option Strict On

Imports System.ComponentModel

''' <summary>
''' A program's link to one device: the IConnection it talks through, the events it passes on, and
''' the device's details and common keys.
''' </summary>
Public Interface ICommunications
  Event EventOccurredForTesting(message As String)
  Event DeviceConnected(e As ConnectedEventArgs)
  Event DeviceDisconnected(e As DisconnectedEventArgs)
  Event OnError(e As ErrorEventArgs)
  Event RequestDisconnect(sender As Object, e As EventArgs)
  Event LowLevelReceiveTimeOut()
  Event StartConnectionTimer()
  Event DataReceived(length As Int32)
  Event AccessRequested(e As CancelEventArgs)

  ReadOnly Property Connection As IConnection
  ReadOnly Property DeviceInfo As DeviceInfo
  ReadOnly Property ConnectMethod As IConnection.ConnectionMethod
  ReadOnly Property CommonKeys As ICommonKeys
  ReadOnly Property ActivateKey As String
  ReadOnly Property SaveKey As String
  ReadOnly Property IsCommsOpen As Boolean
  ReadOnly Property DeviceDescription As String
  ReadOnly Property AppMaxTxLimit As Integer
  Property ShowRxBufferAsHex As Boolean
  Property AllowModemToReset As Boolean

  Sub Initialize(connectMethod As IConnection.ConnectionMethod, deviceParams As DeviceDirectory)
  Function SetDeviceInfo(info As DeviceInfo) As Boolean
  Sub Connect()
  Sub Disconnect()
  Sub ResetDeviceComms()
End Interface

''' <summary>
''' Marks a communications object that a protocol object (BaseBEProtocol) can send its requests
''' through.
''' </summary>
Public Interface IBEProtocolService
End Interface

''' <summary>
''' The device keys that activate and save settings.
''' </summary>
Public Interface ICommonKeys
  ReadOnly Property Activate As String
  ReadOnly Property Save As String
End Interface

''' <summary>
''' What the program knows of the connected device.
''' </summary>
Public Class DeviceInfo
  Private _description As String = String.Empty

  Public ReadOnly Property Description As String
    Get
      Return _description
    End Get
  End Property

  Public Sub SetDescription(description As String)
    _description = description
  End Sub
End Class

''' <summary>
''' The model names a program accepts, for example "BE1-11".
''' </summary>
Public Class AvailableDevices
  Inherits List(Of String)
End Class

''' <summary>
''' Connects to a device, reads its model name and disconnects again. ModelName stays empty when
''' the connection fails.
''' </summary>
Public Class QuickConnector
  Private _modelName As String = String.Empty

  Public Sub New(device As DeviceDirectory, method As IConnection.ConnectionMethod)
    Using connection As New Comm(method, device)
      connection.Initialize(New CommMetrics, 0, False)
      connection.Connect()
      If connection.IsOpen Then _modelName = connection.GetModelName
      connection.Destroy()
    End Using
  End Sub

  Public ReadOnly Property ModelName As String
    Get
      Return _modelName
    End Get
  End Property
End Class
