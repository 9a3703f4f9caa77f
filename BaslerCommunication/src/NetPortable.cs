/*
 * Converts integers and floating-point values to and from four-, two- and eight-byte arrays by
 * reversing the byte order that BitConverter produces, and formats or parses hex strings. The
 * reversal is unconditional, so the arrays come out most-significant byte first only on a host
 * where BitConverter.IsLittleEndian is true.
 */
using System;
using System.Linq;
using System.Text;

namespace Basler.Communication
{
  /// <summary>
  /// Provides endianess convertion routines. 
  /// </summary>
  public static class NetPortable
  {
    /// <summary>
    /// Example: 0x01020304 on a little-endian host gives GetBytes {04,03,02,01}, which is returned
    /// as {01,02,03,04}.
    /// </summary>
    public static byte[] htonl(uint val)
    {
      byte[] retVal = new byte[4];
      byte[] temp = BitConverter.GetBytes(val);
      retVal[0] = temp[3];
      retVal[1] = temp[2];
      retVal[2] = temp[1];
      retVal[3] = temp[0];
      return retVal;
    }


    public static byte[] htonl(int val)
    {
      byte[] retVal = new byte[4];
      byte[] temp = BitConverter.GetBytes(val);
      retVal[0] = temp[3];
      retVal[1] = temp[2];
      retVal[2] = temp[1];
      retVal[3] = temp[0];
      return retVal;
    }

    public static byte[] htons(ushort val)
    {
      byte[] retVal = new byte[2];
      byte[] temp = BitConverter.GetBytes(val);
      retVal[0] = temp[1];
      retVal[1] = temp[0];
      return retVal;
    }

    public static byte[] htons(short val)
    {
      byte[] retVal = new byte[2];
      byte[] temp = BitConverter.GetBytes(val);
      retVal[0] = temp[1];
      retVal[1] = temp[0];
      return retVal;
    }


    /// <summary>
    /// Reads only from[0] to from[3], so extra bytes are ignored and a shorter array throws
    /// IndexOutOfRangeException.
    /// </summary>
    public static uint ntohul(byte[] from)
    {
      return BitConverter.ToUInt32(new byte[] { from[3], from[2], from[1], from[0] }, 0);    
    }

    public static int ntohl(byte[] from)
    {
      return BitConverter.ToInt32(new byte[] { from[3], from[2], from[1], from[0] }, 0);
    }



    public static ushort ntohus(byte[] from)
    {
      return BitConverter.ToUInt16(new byte[] { from[1], from[0] }, 0);
    }

    public static short ntohs(byte[] from)
    {
      return BitConverter.ToInt16(new byte[] { from[1], from[0] }, 0);
    }

    public static byte[] htonf(float val)
    {
      byte[] retVal = new byte[4];
      byte[] temp = BitConverter.GetBytes(val);
      retVal[0] = temp[3];
      retVal[1] = temp[2];
      retVal[2] = temp[1];
      retVal[3] = temp[0];
      return retVal;
    }

    /// <summary>
    /// GetBytes returns a fresh array, so reversing it in place changes no data the caller holds.
    /// </summary>
    public static byte[] htond(double val)
    {
      byte[] retVal = BitConverter.GetBytes(val);
      Array.Reverse(retVal);
      return retVal;
    }

    public static float ntohf(byte[] from)
    {
      return BitConverter.ToSingle(new byte[] { from[3], from[2], from[1], from[0] }, 0);
    }

    public static double ntohd(byte[] from)
    {
      return BitConverter.ToDouble(new byte[] { from[7], from[6], from[5], from[4], from[3], from[2], from[1], from[0] }, 0);
    }


    /// <summary>
    /// Returns a reversed copy of any length and leaves the input untouched; an empty array gives
    /// an empty array.
    /// </summary>
    public static byte[] FixByteOrder(byte[] from)
    {
      int len = from.Length;
      byte[] to = new byte[len];

      for (int i = 0; i < len; i++)
      {
        to[i] = from[len - 1 - i];
      }
      return to;
    }


    public static string GetByteHex(byte[] data, int size = -1, int offset = 0)
    {
      StringBuilder hex = new StringBuilder();

      // -1 means every byte from offset to the end; for example, {0x0A,0xFF} with the defaults
      // gives 0x0AFF.
      if (size == -1)
      {
        size = data.Length - offset;
      }

      hex.Append("0x");
      for (int i = offset; i < size + offset; i++)
      {
        hex.Append(data[i].ToString("X2"));
      }

      return hex.ToString();
    }

    public static byte[] StringToByteArray(string hex)
    {
      int numChars = hex.Length;
      byte[] bytes = new byte[numChars / 2];
      // Each pair of characters becomes one byte, so 0AFF gives {0x0A,0xFF}; an odd length makes
      // the last Substring throw.
      for (int i = 0; i < numChars; i += 2)
        bytes[i / 2] = Convert.ToByte(hex.Substring(i, 2), 16);
      return bytes;
    }

  }
}
