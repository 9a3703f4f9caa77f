' Supplies shared connection defaults: a mask combining the serial, USB-via-serial, modem and
' TCP/IP methods, and a factory that returns a fresh CommSettings with a standard setup. Each call
' builds new objects, so a caller can change the result without affecting later calls.
Option Explicit On
Option Strict On

Imports System.IO.Ports

Public Class CommUtils
  ''' <summary>
  ''' Or combines the members bitwise, so this works as a set only if each ConnectionMethod member
  ''' is a distinct bit. Test a single method m with (AllConnectMethods And m) = m.
  ''' </summary>
  Public Const AllConnectMethods As IConnection.ConnectionMethod = IConnection.ConnectionMethod.LocalSerial Or
                                                                    IConnection.ConnectionMethod.LocalUsbViaSerial Or
                                                                    IConnection.ConnectionMethod.Modem Or
                                                                    IConnection.ConnectionMethod.TcpIp

  Public Shared Function DefaultCommSettings() As CommSettings
    ' This differs from a bare New CommSettings only in ShowSerialPortProperties, which is True
    ' here. GatewayIPPort and SupportsPhysicalRS232 are not set and keep the field defaults "2106"
    ' and False.
    Dim settings As New CommSettings With {
     .AutoReconnectEnable = False,
     .ConnIPPort = CommSettings.DEFAULT_IP_PORT,
     .DownloadAfterInitConnect = True,
     .DownloadAfterReconnect = True,
     .HasAdvancedConnectProp = False,
     .InitConnectOptionEdit = False,
     .IsUsbViaSerial = False,
     .ShowSerialPortProperties = True,
     .UseSpecialModemHandling = False
     }

    ' The direct serial list holds two 8N1 entries: 115200 with flow control first, then 9600
    ' without.
    settings.SerialPortParameters.Add(New SerialPortSettings With {
         .BaudRate = SerialPortSettings.BaudRates._115200,
         .DataBits = SerialPortSettings.DataBitSettings._8,
         .Parity = Parity.None,
         .StopBits = StopBits.One,
         .FlowControlEnabled = True
    })
    settings.SerialPortParameters.Add(New SerialPortSettings With {
         .BaudRate = SerialPortSettings.BaudRates._9600,
         .DataBits = SerialPortSettings.DataBitSettings._8,
         .Parity = Parity.None,
         .StopBits = StopBits.One,
         .FlowControlEnabled = False
    })

    ' The modem list holds seven 8N1 entries. The order is 115200, 57600, 38400, 9600 without flow
    ' control, 28800, 14400, then 9600 with flow control.
    settings.ModemParameters.Add(New SerialPortSettings With {
         .BaudRate = SerialPortSettings.BaudRates._115200,
         .DataBits = SerialPortSettings.DataBitSettings._8,
         .Parity = Parity.None,
         .StopBits = StopBits.One,
         .FlowControlEnabled = True
    })
    settings.ModemParameters.Add(New SerialPortSettings With {
         .BaudRate = SerialPortSettings.BaudRates._57600,
         .DataBits = SerialPortSettings.DataBitSettings._8,
         .Parity = Parity.None,
         .StopBits = StopBits.One,
         .FlowControlEnabled = True
    })
    settings.ModemParameters.Add(New SerialPortSettings With {
         .BaudRate = SerialPortSettings.BaudRates._38400,
         .DataBits = SerialPortSettings.DataBitSettings._8,
         .Parity = Parity.None,
         .StopBits = StopBits.One,
         .FlowControlEnabled = True
    })
    ' This entry differs from the final 9600 entry only in having flow control off.
    settings.ModemParameters.Add(New SerialPortSettings With {
         .BaudRate = SerialPortSettings.BaudRates._9600,
         .DataBits = SerialPortSettings.DataBitSettings._8,
         .Parity = Parity.None,
         .StopBits = StopBits.One,
         .FlowControlEnabled = False
    })
    settings.ModemParameters.Add(New SerialPortSettings With {
         .BaudRate = SerialPortSettings.BaudRates._28800,
         .DataBits = SerialPortSettings.DataBitSettings._8,
         .Parity = Parity.None,
         .StopBits = StopBits.One,
         .FlowControlEnabled = True
    })
    settings.ModemParameters.Add(New SerialPortSettings With {
         .BaudRate = SerialPortSettings.BaudRates._14400,
         .DataBits = SerialPortSettings.DataBitSettings._8,
         .Parity = Parity.None,
         .StopBits = StopBits.One,
         .FlowControlEnabled = True
    })
    settings.ModemParameters.Add(New SerialPortSettings With {
         .BaudRate = SerialPortSettings.BaudRates._9600,
         .DataBits = SerialPortSettings.DataBitSettings._8,
         .Parity = Parity.None,
         .StopBits = StopBits.One,
         .FlowControlEnabled = True
    })

    Return settings
  End Function
End Class
