/*
 * Runs an ExtendedBinaryProtocolConnection against a DeviceSimulator on loopback to test
 * connecting, identity reads, typed edits and reads, long values, device error codes and a failed
 * connect. xUnit builds a new instance for each test, so each test gets its own simulator and
 * connection. Dispose disconnects before it stops the simulator.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using System.Net;
using System.Net.Sockets;
using Basler.Communication.BinaryProtocol;
using DeviceSimulator;
using Xunit;

public class DeviceTests : IDisposable
{
    /// <summary>
    /// Port 0 lets the system pick a free port, which the tests read back from sim.Port. The
    /// dictionary preloads key 600230003 with the string that the SerialNumber assertion expects.
    /// </summary>
    private readonly Simulator sim = new Simulator(IPAddress.Loopback, 0, "BE1-11",
        new Dictionary<uint, byte[]> { { 600230003, ConvertBP.ConvertValue("H1234", BEType.STRING) } });
    private readonly ExtendedBinaryProtocolConnection conn = new ExtendedBinaryProtocolConnection();

    public DeviceTests() => sim.Start();

    public void Dispose()
    {
        conn.Disconnect();
        sim.Stop();
    }

    [Fact]
    public void ConnectReadsModelAndSerialThenEditsAndReadsAKey()
    {
        conn.Connect(IPAddress.Loopback, sim.Port);
        Assert.True(conn.IsConnected);
        Assert.Equal("BE1-11", conn.ModelName());
        Assert.Equal("H1234", conn.SerialNumber());

        conn.Write(1001, "2102", BEType.UINT32);
        Assert.Equal("2102", conn.Read(1001, BEType.UINT32));
        // The value is stored as four big-endian bytes: 2102 = 8 × 256 + 54, which gives 0, 0, 8,
        // 54.
        Assert.Equal(new byte[] { 0, 0, 8, 54 }, sim.Store[1001]);

        // A completion callback may end its own read.
        string[] ended = null;
        var done = new System.Threading.ManualResetEvent(false);
        conn.ReadAsyncBegin(new uint[] { 1001 }, r => { ended = conn.ReadAsyncEnd(r, new[] { BEType.UINT32 }); done.Set(); });
        // The 10-second limit turns a callback that blocks in ReadAsyncEnd into a test failure
        // rather than a run that never ends.
        Assert.True(done.WaitOne(10000), "the callback's ReadAsyncEnd hangs");
        Assert.Equal(new[] { "2102" }, ended);
    }

    [Fact]
    public void LongValueGoesOverSeveralPacketsBothWays()
    {
        // The 20000 bytes cycle through 0 to 255, so a chunk that is lost, repeated or misplaced
        // on the way changes the content and fails the comparison.
        byte[] cid = Enumerable.Range(0, 20000).Select(i => (byte)i).ToArray();
        conn.Connect(IPAddress.Loopback, sim.Port);

        conn.Write(5000, cid);

        Assert.Equal(cid, sim.Store[5000]);
        Assert.Equal(cid, conn.ReadBytes(5000));
    }

    [Fact]
    public void ReadOfUnknownKeyFailsWithTheDevicesCode()
    {
        conn.Connect(IPAddress.Loopback, sim.Port);
        // Key 77 is not in the simulator's store, so the whole read throws, even though the first
        // key holds a value.
        CommunicationErrorException e = Assert.Throws<CommunicationErrorException>(() => conn.Read(new uint[] { 600230003, 77 }));
        Assert.Equal((int)ErrorCodes.INVALID_KEY, e.ErrorCode);
    }

    [Fact]
    public void ConnectWhereNothingListensThrowsAndLeavesItDisconnected()
    {
        // Binding port 0 and then stopping the listener leaves a port with nothing listening on
        // it.
        TcpListener free = new TcpListener(IPAddress.Loopback, 0);
        free.Start();
        int port = ((IPEndPoint)free.LocalEndpoint).Port;
        free.Stop();

        Assert.Throws<ConnectionException>(() => conn.Connect(IPAddress.Loopback, port));

        Assert.False(conn.IsConnected);
        // After the failed connect, ModelName gives an empty string instead of throwing.
        Assert.Equal(string.Empty, conn.ModelName());
    }
}
