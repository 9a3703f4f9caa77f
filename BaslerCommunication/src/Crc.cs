/// <summary>
/// CRC-16 of the serial framing (options and payload of a frame): the CCITT polynomial 0x1021, start
/// value 0xFFFF, no reflection; returned high byte first, as the frame carries it.
/// </summary>
static class Crc
{
    public static byte[] GetCrc16(byte[] data, int offset, int count)
    {
        ushort crc = 0xFFFF;
        for (int i = offset; i < offset + count; i++)
        {
            crc ^= (ushort)(data[i] << 8);
            for (int bit = 0; bit < 8; bit++)
                crc = (crc & 0x8000) != 0 ? (ushort)((crc << 1) ^ 0x1021) : (ushort)(crc << 1);
        }
        return new[] { (byte)(crc >> 8), (byte)crc };
    }
}
