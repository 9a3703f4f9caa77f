/*
 * Tests the binary protocol's pieces without a connection. These are packet packing and parsing,
 * joining a continuation packet, error entries, byte framing with escapes, and the string/byte
 * conversions of ConvertBP. Each test builds its input by hand and checks the bytes or the values
 * after a round trip.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using Basler.Communication.BinaryProtocol;
using Xunit;

public class PacketTests
{
    [Fact]
    public void PacketPacksAndParsesBack()
    {
        BinaryPacket p = new BinaryPacket();
        p.Header.Command = Commands.Edit;
        p.Header.RequestFlag = CommandHeader.RequestFlags.Key | CommandHeader.RequestFlags.FinalPacket;
        p.Header.TransactionID = 0x1234;
        p.AddKVP(new KeyValuePair(600230003, new byte[] { 1, 2, 3 }));
        p.AddKVP(new KeyValuePair(7));

        byte[] bytes = BinaryProtocolParser.PackData(p);
        BinaryPacket back = BinaryProtocolParser.UnpackData(bytes);

        // The header takes 8 bytes and each entry takes 6 bytes plus its value. That gives 9 for
        // the three-byte value and 6 for the entry with no value.
        Assert.Equal(8 + 9 + 6, bytes.Length);
        Assert.Equal(bytes.Length, back.Header.TotalLength);
        Assert.Equal(Commands.Edit, back.Header.Command);
        Assert.Equal(p.Header.RequestFlag, back.Header.RequestFlag);
        Assert.Equal(0x1234, back.Header.TransactionID);
        Assert.Equal(new uint[] { 600230003, 7 }, back.KVPs.Select(k => k.Key));
        Assert.Equal(new byte[] { 1, 2, 3 }, back.KVPs[0].Value);
        // An entry made from a key alone comes back with an empty value, not null.
        Assert.Empty(back.KVPs[1].Value);
    }

    /// <summary>
    /// A continuation's first entry extends the last entry, even where its key also stands earlier;
    /// into a packet with no entries, each entry is added as it comes, key 0 included.
    /// </summary>
    [Fact]
    public void CombineContinuesTheLastEntryAndFillsAnEmptyPacket()
    {
        BinaryPacket p = new BinaryPacket();
        p.AddKVP(new KeyValuePair(5000, new byte[] { 1 }));
        p.AddKVP(new KeyValuePair(5001, new byte[] { 2 }));
        p.AddKVP(new KeyValuePair(5000, new byte[] { 3 }));
        BinaryPacket next = new BinaryPacket();
        next.AddKVP(new KeyValuePair(5000, new byte[] { 4 }));

        p.Combine(next);

        // The earlier entry with key 5000 keeps its single byte; only the last entry, at index 2,
        // receives byte 4.
        Assert.Equal(new byte[] { 1 }, p.KVPs[0].Value);
        Assert.Equal(new byte[] { 3, 4 }, p.KVPs[2].Value);

        BinaryPacket empty = new BinaryPacket();
        next = new BinaryPacket();
        next.AddKVP(new KeyValuePair(0, new byte[] { 5 }));
        empty.Combine(next);

        Assert.Equal(new byte[] { 5 }, empty.KVPs.Single().Value);
    }

    [Fact]
    public void ErrorPacketCarriesCodeAndKey()
    {
        BinaryPacket p = new BinaryPacket();
        p.Header.ResponseFlag = CommandHeader.ResponseFlags.ErrorFlag | CommandHeader.ResponseFlags.FinalPacket;
        // The fourth argument carries the error code; the value is empty, and only the key and the
        // code are checked after the round trip.
        p.AddKVP(new KeyValuePair(42, new byte[0], null, (int)ErrorCodes.INVALID_KEY));

        BinaryPacket back = BinaryProtocolParser.UnpackData(BinaryProtocolParser.PackData(p));

        Assert.Equal(42u, back.KVPs.Single().Key);
        Assert.Equal((int)ErrorCodes.INVALID_KEY, back.KVPs[0].ErrorCode);
    }

    [Fact]
    public void FrameWithReservedBytesUnframesAndCorruptFrameIsRefused()
    {
        byte[] data = { 0xA5, 0x01, 0x5A, 0x55, 0x02 };
        // Arguments 1 and DataFrame are the sequence number and the frame type, and ParseFrame
        // gives both back below.
        Assert.True(ProtocolFramingMethods.FormatFrame(data, out byte[] frame, 1, ProtocolFramingMethods.OptionTypes.DataFrame));
        // Inside the frame each reserved byte comes after the escape byte 0x55.
        string hex = BitConverter.ToString(frame);
        // Two bytes come before the data. After them, A5, 5A and 55 each get a 55 in front, while
        // 01 and 02 pass as they are.
        Assert.StartsWith("A5-01-55-A5-01-55-5A-55-55-02", hex);
        Assert.EndsWith("5A", hex);

        Assert.True(ProtocolFramingMethods.ParseFrame(Receive(frame), out byte[] back, out var type, out byte seq));
        Assert.Equal(data, back);
        Assert.Equal(ProtocolFramingMethods.OptionTypes.DataFrame, type);
        Assert.Equal(1, seq);

        // Index 4 holds the data byte 01, which becomes 11. That is not a reserved byte, so the
        // framing still holds, and the refusal must come from ParseFrame's own check of the
        // content.
        frame[4] ^= 0x10;
        Assert.False(ProtocolFramingMethods.ParseFrame(Receive(frame), out back, out type, out seq));
    }

    /// <summary>The bytes of one frame as the receiver collects them, escapes undone, up to its end byte.</summary>
    private static byte[] Receive(byte[] frame)
    {
        Queue<byte> queue = new Queue<byte>();
        bool esc = false;
        foreach (byte b in frame)
            if (ProtocolFramingMethods.IsEndOfFrame(b, queue, ref esc)) break;
        return queue.ToArray();
    }

    [Theory]
    [InlineData(BEType.STRING, "BE1-11")]
    [InlineData(BEType.UINT32, "4000000000")]
    [InlineData(BEType.INT16, "-1234")]
    [InlineData(BEType.UINT8, "255")]
    [InlineData(BEType.FLOAT, "1.5")]
    [InlineData(BEType.IP_ADDRESS, "192.168.10.2")]
    [InlineData(BEType.BYTE_ARRAY, "0x00FF10")]
    public void ConvertBPRoundTrips(BEType type, string value)
    {
        // Each value goes from string to bytes and back. The cases cover a UINT32 above
        // Int32.MaxValue, a negative INT16, the largest UINT8, a float that is exact in binary,
        // and the 0x hex form of a byte array.
        Assert.Equal(value, ConvertBP.GetValueAsString(type, ConvertBP.ConvertValue(value, type)));
    }

    [Fact]
    public void ConvertBPNumbersAreBigEndian()
    {
        // 258 = 1 × 256 + 2, so the low byte comes last.
        Assert.Equal(new byte[] { 0, 0, 1, 2 }, ConvertBP.ConvertValue("258", BEType.UINT32));
        Assert.Equal(258u, (uint)ConvertBP.GetValue(BEType.UINT32, new byte[] { 0, 0, 1, 2 }));
    }
}
