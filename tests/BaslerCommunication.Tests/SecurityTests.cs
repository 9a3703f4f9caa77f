/*
 * Runs the Security command against a simulator that holds the model string under key 1002 and one
 * account that grants access level 4. It checks logon codes and access levels, and that reads
 * still work after the switch to TLS.
 */
using System;
using System.Collections.Generic;
using System.Net;
using System.Security.Cryptography.X509Certificates;
using Basler.Communication;
using Basler.Communication.BinaryProtocol;
using DeviceSimulator;
using Xunit;

/// <summary>The Security command against the device simulator: logon, and the switch to TLS.</summary>
public class SecurityTests : IDisposable
{
    /// <summary>
    /// The object initializer sets the only account the simulator accepts and the level that a
    /// successful logon grants.
    /// </summary>
    private readonly Simulator sim = new Simulator(IPAddress.Loopback, 0, "BE1-11",
        new Dictionary<uint, byte[]> { { 1002, ConvertBP.ConvertValue("BE1-11-F1N1N5N10SN1HN", BEType.STRING) } })
    { User = "admin", Password = "secret", AccessLevel = 4 };
    private readonly ExtendedBinaryProtocolConnection conn = new ExtendedBinaryProtocolConnection();

    public SecurityTests()
    {
        sim.Start();
    }

    public void Dispose()
    {
        conn.Disconnect();
        sim.Stop();
    }

    [Fact]
    public void WrongPasswordIsRefusedAndTheRightOneGrantsTheAccessLevel()
    {
        conn.Connect(IPAddress.Loopback, sim.Port);

        // Login returns a code rather than throwing: LOGIN_FAILED for the wrong password, with the
        // access level left at 0, and 0 on success.
        Assert.Equal((int)ErrorCodes.LOGIN_FAILED, conn.Login("admin", "guess"));
        Assert.Equal(0u, conn.CurrentAccessLevel);
        Assert.Equal(0, conn.Login("admin", "secret"));
        Assert.Equal(4u, conn.CurrentAccessLevel);
    }

    [Fact]
    public void GoSecureSwitchesToTlsAndRequestsGoOnInside()
    {
        // The simulator is given its certificate before Connect, and after GoSecure the
        // certificate the client received is compared with it by hash.
        sim.Certificate = Simulator.CreateCertificate("BE1-11");
        conn.Connect(IPAddress.Loopback, sim.Port);
        Assert.True(conn.SecureCapability(true));

        X509Certificate cert;
        conn.GoSecure("127.0.0.1", true, out cert);

        Assert.True(conn.IsSecure());
        Assert.Equal(sim.Certificate.GetCertHashString(), cert.GetCertHashString());
        // A read after GoSecure shows that requests still get answers over the TLS stream.
        Assert.Equal("BE1-11-F1N1N5N10SN1HN", conn.Read(1002, BEType.STRING));
    }
}
