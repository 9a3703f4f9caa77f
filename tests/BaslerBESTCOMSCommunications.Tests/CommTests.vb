Imports System.Net
Imports System.Net.Sockets

''' <summary>
''' Comm over Ethernet against the device simulator (stubs/DeviceSimulator), started for each test on
''' a free port of 127.0.0.1.
''' </summary>
Public Class CommTests
    Implements IDisposable

    ''' <summary>
    ''' The port is chosen once per test instance, before the constructor starts the simulator on
    ''' it.
    ''' </summary>
    Private ReadOnly _port As Integer = FreePort()
    Private ReadOnly _device As Process

    Public Sub New()
        Dim exe As String = Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "DeviceSimulator.exe")
        ' Standard output is redirected so that the constructor can block on the simulator's first
        ' line and know it is ready before any test connects.
        _device = Process.Start(New ProcessStartInfo("mono", String.Format("""{0}"" -address 127.0.0.1 -port {1} -model BE1-11", exe, _port)) With {
            .UseShellExecute = False, .RedirectStandardOutput = True})
        ' The simulator writes one line once it listens.
        Assert.Contains("listening", _device.StandardOutput.ReadLine())
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        ' Every test starts its own simulator, so each one is killed here to release its port for
        ' the next test.
        _device.Kill()
        _device.Dispose()
    End Sub

    ''' <summary>
    ''' Binding to port 0 lets the system pick an unused port. The listener is stopped at once, so
    ''' the port is only likely to stay free until the simulator or a test uses it.
    ''' </summary>
    Private Shared Function FreePort() As Integer
        Dim listener As New TcpListener(IPAddress.Loopback, 0)
        listener.Start()
        ' Assigning to the function name sets the value that is returned once the listener is
        ' stopped.
        FreePort = CType(listener.LocalEndpoint, IPEndPoint).Port
        listener.Stop()
    End Function

    ''' <summary>
    ''' Initialize with new metrics runs before Connect. Tests read Metrics.ERRinfo afterwards to
    ''' explain a failure.
    ''' </summary>
    Private Shared Function Connect(port As Integer) As Comm
        Dim comm As New Comm(IConnection.ConnectionMethod.Ethernet, New DeviceDirectory With {.IPAddress = "127.0.0.1", .IPPort = port.ToString})
        comm.Initialize(New CommMetrics, 0, False)
        comm.Connect()
        Return comm
    End Function

    Private Shared Function Request(command As CommandPacket.Commands, keys As String(), values As String(), types As DeviceDataType()) As RequestParameters
        ' The three arrays are copied into parallel lists, so keys, values and types match up by
        ' index. The command's name is also given as text.
        Return New RequestParameters(command.ToString, New ArrayList(keys), New ArrayList(values), New ArrayList(types)) With {.Command = command}
    End Function

    <Fact>
    Public Sub ConnectsOverEthernetAndReadsTheModelName()
        Using comm As Comm = Connect(_port)
            Assert.True(comm.IsOpen, comm.Metrics.ERRinfo)
            Assert.Equal("BE1-11", comm.GetModelName)
            comm.Disconnect()
            Assert.False(comm.IsOpen)
        End Using
    End Sub

    ''' <summary>
    ''' Each value goes by its type: text, an address as the number the program keeps it as, and a
    ''' floating point number; the read gives them back by position.
    ''' </summary>
    <Fact>
    Public Sub ExecuteRequestWritesAndReadsKeys()
        Dim keys As String() = {"5000", "5001", "5002"}
        Dim values As String() = {"IED_1", "3232235777", "1.5"}
        Dim types As DeviceDataType() = {DeviceDataType.String, DeviceDataType.IpAddress, DeviceDataType.Float}
        Using comm As Comm = Connect(_port)
            Dim edit As RequestParameters = Request(CommandPacket.Commands.Edit, keys, values, types)
            Assert.False(comm.ExecuteRequest(edit, Nothing).ResponseHadError, comm.Metrics.ERRinfo)
            ' Values sent with a read are empty strings. The device's answers come back in
            ' read.KVPairs in the same order as the keys.
            Dim read As RequestParameters = Request(CommandPacket.Commands.Read, keys, {"", "", ""}, types)
            Assert.False(comm.ExecuteRequest(read, Nothing).ResponseHadError, comm.Metrics.ERRinfo)
            ' Each value must read back as exactly the text that was written, so a type that
            ' reformats its value on the way through fails here.
            Assert.Equal(values, read.KVPairs.Select(Function(kvp) kvp.Value))
        End Using
    End Sub

    <Fact>
    Public Sub ReadOfAKeyTheDeviceLacksReportsTheDeviceError()
        Using comm As Comm = Connect(_port)
            ' Key 7777 is one the simulator does not have.
            Dim read As RequestParameters = Request(CommandPacket.Commands.Read, {"7777"}, {""}, {DeviceDataType.String})
            Dim response As IConnection.ResponseParameters = comm.ExecuteRequest(read, Nothing)
            Assert.True(response.ResponseHadError)
            Assert.True(read.ResponseHadError)
            Assert.Equal(2, response.ResponseCode) ' the device's INVALID_KEY
            ' The failing key is reported as an unsigned number, hence the UI suffix.
            Assert.Equal(7777UI, response.errorKeys.Single().Key)
        End Using
    End Sub

    <Fact>
    Public Sub AConnectionWhereNothingListensIsReportedAsFailed()
        Dim reported As Basler.BESTCOMS.Communications.ErrorEventArgs = Nothing
        ' The free port has had its listener stopped, so the connection attempt finds nothing to
        ' answer it.
        Using comm As New Comm(IConnection.ConnectionMethod.Ethernet, New DeviceDirectory With {.IPAddress = "127.0.0.1", .IPPort = FreePort().ToString})
            ' The handler keeps the arguments of the error event so that they can be checked after
            ' the Using block.
            AddHandler comm.OnError, Sub(e) reported = e
            comm.Initialize(New CommMetrics, 0, False)
            comm.Connect()
            Assert.False(comm.IsOpen)
            ' With no open connection, asking for the model name gives an empty string rather than
            ' an exception.
            Assert.Equal("", comm.GetModelName)
        End Using
        Assert.NotNull(reported)
        Assert.Equal("Failed connecting to device.", reported.Description)
    End Sub
End Class
