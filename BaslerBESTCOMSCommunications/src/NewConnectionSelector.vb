Option Explicit On
Option Strict On

Imports System.IO.Ports
Imports System.Net

''' <summary>
''' The connection dialog: the user connects by Ethernet (address and port), by a serial port or by
''' USB, and GetSelectedDevice returns that device's DeviceDirectory, or Nothing on Cancel.
''' </summary>
Public Class NewConnectionSelector
  Inherits Form

  ''' <summary>
  ''' Sentinel value. A title or description equal to it keeps the dialog's own caption or the
  ''' description built from the chosen connection.
  ''' </summary>
  Private Const EMPTY As String = "*EMPTY*"
  Private ReadOnly uiDevicesLbl As New Label With {.Location = New Point(12, 12), .AutoSize = True}
  Private ReadOnly uiMethods As New GroupBox With {.Text = "Connect by", .Location = New Point(12, 36), .Size = New Size(336, 162)}
  Private WithEvents uiEthernet As New RadioButton With {.Text = "&Ethernet", .Location = New Point(12, 20), .AutoSize = True}
  Private ReadOnly uiAddressLbl As New Label With {.Text = "IP address:", .Location = New Point(30, 49), .AutoSize = True}
  Private ReadOnly uiAddress As New TextBox With {.Location = New Point(110, 46), .Width = 120}
  Private ReadOnly uiPortLbl As New Label With {.Text = "Port:", .Location = New Point(240, 49), .AutoSize = True}
  Private ReadOnly uiPort As New TextBox With {.Location = New Point(276, 46), .Width = 48}
  Private WithEvents uiSerial As New RadioButton With {.Text = "&Serial port", .Location = New Point(12, 78), .AutoSize = True}
  Private ReadOnly uiComPortLbl As New Label With {.Text = "COM port:", .Location = New Point(30, 107), .AutoSize = True}
  Private ReadOnly uiComPort As New ComboBox With {.Location = New Point(110, 104), .Width = 120, .DropDownStyle = ComboBoxStyle.DropDownList}
  Private WithEvents uiUsb As New RadioButton With {.Text = "&USB", .Location = New Point(12, 134), .AutoSize = True}
  Private WithEvents uiConnect As New Button With {.Text = "&Connect", .Location = New Point(192, 210), .Size = New Size(75, 23)}
  ''' <summary>
  ''' Its DialogResult closes the modal dialog as Cancel without any handler, so GetSelectedDevice
  ''' returns Nothing. CancelButton also maps Esc to it.
  ''' </summary>
  Private ReadOnly uiCancel As New Button With {.Text = "Cancel", .Location = New Point(273, 210), .Size = New Size(75, 23), .DialogResult = DialogResult.Cancel}

  Public Sub New(appName As String)
    Text = appName
    FormBorderStyle = FormBorderStyle.FixedDialog
    MaximizeBox = False
    MinimizeBox = False
    ShowInTaskbar = False
    StartPosition = FormStartPosition.CenterParent
    ClientSize = New Size(360, 245)
    ' Enter presses Connect. Connect has no DialogResult of its own, so the dialog closes only
    ' when uiConnect_Click's checks pass.
    AcceptButton = uiConnect
    CancelButton = uiCancel
    ' Port names are read once, when the form is built, so a port attached later is not listed in
    ' this instance.
    uiComPort.Items.AddRange(SerialPort.GetPortNames())
    ' The three radio buttons share the group box as their container, so checking one unchecks the
    ' others.
    uiMethods.Controls.AddRange(New Control() {uiEthernet, uiAddressLbl, uiAddress, uiPortLbl, uiPort, uiSerial, uiComPortLbl, uiComPort, uiUsb})
    Controls.AddRange(New Control() {uiDevicesLbl, uiMethods, uiConnect, uiCancel})
  End Sub

  ''' <summary>
  ''' method is chosen first; unless allowMethodChange, it is the only one offered. The port starts
  ''' as settings.ConnIPPort and a serial device gets settings' serial speeds (the defaults when it
  ''' has none). description "*EMPTY*" describes the device by its address.
  ''' </summary>
  Public Function GetSelectedDevice(method As IConnection.ConnectionMethod, devices As AvailableDevices, settings As CommSettings,
                                    title As String, description As String, allowMethodChange As Boolean, owner As IWin32Window) As DeviceDirectory
    ' A title equal to EMPTY leaves appName from the constructor as the caption.
    If title <> EMPTY Then Text = title
    ' The devices are joined with commas after the prefix; an empty collection leaves just
    ' "Device: ".
    uiDevicesLbl.Text = "Device: " & String.Join(", ", devices)
    uiPort.Text = settings.ConnIPPort
    ' Each button is set from method. A method other than these three leaves all of them
    ' unchecked; Connect then does nothing and only Cancel closes the dialog.
    uiEthernet.Checked = method = IConnection.ConnectionMethod.Ethernet
    uiSerial.Checked = method = IConnection.ConnectionMethod.SerialRS232
    uiUsb.Checked = method = IConnection.ConnectionMethod.USB
    For Each choice As RadioButton In New RadioButton() {uiEthernet, uiSerial, uiUsb}
      ' With allowMethodChange False, only the checked button stays enabled, which holds the user
      ' to method.
      choice.Enabled = allowMethodChange OrElse choice.Checked
    Next
    ' Called directly because CheckedChanged fires only when a value changes. When no button
    ' changes, the fields would otherwise keep their earlier enabled states.
    EnableFields()
    If ShowDialog(owner) <> DialogResult.OK Then Return Nothing

    ' The gateway port is copied from settings whatever the method.
    Dim device As New DeviceDirectory With {.GatewayIPPort = settings.GatewayIPPort}
    If uiEthernet.Checked Then
      device.DefaultConnectMethod = IConnection.ConnectionMethod.Ethernet
      ' Trimmed as uiConnect_Click trimmed it, so the stored address and port are the ones that
      ' parsed.
      device.IPAddress = uiAddress.Text.Trim
      device.IPPort = uiPort.Text.Trim
      device.Description = device.IPAddress
    ElseIf uiSerial.Checked Then
      device.DefaultConnectMethod = IConnection.ConnectionMethod.SerialRS232
      device.ComPort = uiComPort.Text
      ' Settings with at least one serial parameter set supply theirs; with none,
      ' CommUtils.DefaultCommSettings() supplies them. Either list is appended to the device's own
      ' list.
      device.SerialPortParameters.AddRange(If(settings.SerialPortParameters.Count > 0, settings, CommUtils.DefaultCommSettings()).SerialPortParameters)
      device.Description = device.ComPort
    Else
      device.DefaultConnectMethod = IConnection.ConnectionMethod.USB
      device.Description = "USB"
    End If
    ' A caller's description replaces the address, COM port name or "USB" set above.
    If description <> EMPTY Then device.Description = description
    Return device
  End Function

  ''' <summary>
  ''' USB has no fields, so choosing it disables all three inputs.
  ''' </summary>
  Private Sub EnableFields() Handles uiEthernet.CheckedChanged, uiSerial.CheckedChanged, uiUsb.CheckedChanged
    uiAddress.Enabled = uiEthernet.Checked
    uiPort.Enabled = uiEthernet.Checked
    uiComPort.Enabled = uiSerial.Checked
  End Sub

  ''' <summary>
  ''' Closes with OK only when the chosen method has what it needs: an IP address and a port from 1
  ''' to 65535, or a serial port.
  ''' </summary>
  Private Sub uiConnect_Click(sender As Object, e As EventArgs) Handles uiConnect.Click
    Dim address As IPAddress = Nothing
    Dim port As Integer
    If uiEthernet.Checked AndAlso Not (IPAddress.TryParse(uiAddress.Text.Trim, address) AndAlso Integer.TryParse(uiPort.Text.Trim, port) AndAlso port >= 1 AndAlso port <= 65535) Then
      MessageBox.Show(Me, "Please enter an IP address and a port from 1 to 65535.", Text, MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
    ElseIf uiSerial.Checked AndAlso uiComPort.SelectedIndex < 0 Then
      MessageBox.Show(Me, "Please choose a serial port.", Text, MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
    ElseIf uiEthernet.Checked OrElse uiSerial.Checked OrElse uiUsb.Checked Then
      DialogResult = DialogResult.OK
    End If
  End Sub
End Class
