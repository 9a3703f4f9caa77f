using System;
using System.Collections.Generic;
using System.IO;
using Basler.TracerX;

/// <summary>
/// Utility for packaging data into and parsing it out of frames in the 
/// specification of DID062-008
/// </summary>
class ProtocolFramingMethods
{
    /// <summary>
    /// Logger for this class
    /// </summary>
    protected static readonly Logger log = Logger.GetLogger(
        "Basler.Communication.BinaryProtocol.ProtocolFramingMethods");

    /// <summary>
    /// SOF, EOF and ESC are reserved. WriteData escapes any occurrence inside options, payload or
    /// CRC.
    /// </summary>
    private const byte SOF = 0xA5;
    private const byte EOF = 0x5A;
    private const byte ESC = 0x55;
    private const int SOF_SIZE = 1;
    private const int OPTIONS_SIZE = 1;
    private const int CRC_SIZE = 2;
    private const int EOF_SIZE = 1;
    /// <summary>
    /// SOF, options, two CRC bytes and EOF give 5 bytes with no payload.
    /// </summary>
    private const int TOTAL_FRAMING_SIZE = 5;

    /// <summary>
    /// Bits of the Option Field.
    /// </summary>
    [FlagsAttribute]
    public enum OptionBits
    {
        /// <summary>
        /// Bit 0 holds the alternating sequence, and bits 6–7 hold the OptionTypes value.
        /// </summary>
        SEQ = 1,
        Reserve1 = 1 << 1,
        Reserve2 = 1 << 2,
        Reserve3 = 1 << 3,
        Reserve4 = 1 << 4,
        Reserve5 = 1 << 5,
        TYPE1 = 1 << 6,
        TYPE2 = 1 << 7
    };
    /// <summary>
    /// Enum of Option Field Types on Bits TYPE1 and TYPE2
    /// </summary>    
    public enum OptionTypes
    {
        DataFrame = 0,

        AckFrame = 1,

        Reserve = 2,

        Reset = 3
    };

    /// <summary>
    /// 126 covers bits 1–5, the reserved bits.
    /// </summary>
    const int OPTIONS_RESERVE_MASK = 126; //!< MASK for reserved option bits
    const int OPTIONS_SEQ_MASK = 1; //!< MASK for the sequence numebr option bits
    const int OPTIONS_ACK_MASK = 128; //!< MASK for the ACK types in the options field

    /// <summary>
    /// Parse a frame to get is type and its data 
    /// </summary>
    /// <param name="frame">Frame to be parsed</param>
    /// <param name="data">Parsed Frame</param>
    /// <param name="type">Type of frame</param>
    /// <param name="seq">sequence number</param>
    /// <returns>If parsing is a success, it returns true otherwise false. </returns>
    internal static bool ParseFrame(byte[] frame, out byte[] data, out OptionTypes type, out byte seq)
    {
        // initialize variables with invalid values
        bool retVal = false;
        data = null;
        type = OptionTypes.DataFrame;
        seq = 0xFF;

        try
        {
            // Validate the size of the frame
            if (IsValidFrameSize(frame.Length + 1))    // +1 in case we scanpast EOF_FRAME_SIZE
            {
                // Parse the SOF
                if (ParseSof(ref frame))
                {
                    // Parse the Option Field
                    if (ParseOptions(frame, out type, out seq))
                    {
                        // Parse the data
                        if (ParseData(frame, out data))
                        {
                            retVal = true;
                        }
                    }
                }
            }

            // The parsing returned FALSE
            if (!retVal)
            {
                data = null; // clear the data in failed read
            }
        }
        catch (Exception ex)
        {
            log.Error(ex.Message);
            retVal = false;
        }

        return retVal;
    }

    /// <summary>
    ///  Function to parse the option field.
    /// </summary>
    /// <param name="buffer">Output Buffer</param>
    /// <param name="type">Type of the frame</param>
    /// <param name="seq">Sequence Number in current frame</param>
    /// <returns> Returns True</returns>
    internal static bool ParseOptions(byte[] buffer, out OptionTypes type, out byte seq)
    {
        // Get the top two bits for the frame type
        type = (OptionTypes)((buffer[OPTIONS_SIZE] & (OPTIONS_ACK_MASK + 64)) >> 6);

        // Read in sequence number
        if ((buffer[OPTIONS_SIZE] & OPTIONS_SEQ_MASK) == 1)
        {
            seq = 1;
        }
        else
        {
            seq = 0;
        }

        return true;
    }

    /// <summary>
    /// Format the data into the framing format.
    /// </summary>
    /// <param name="data">Data to be formatted</param>
    /// <param name="frame">Frame that carries the formatted data</param>
    /// <param name="seqNum">Sequence Number</param>
    /// <param name="type">Type of the Frame</param>
    /// <returns></returns>
    internal static bool FormatFrame(byte[] data, out byte[] frame, int seqNum, OptionTypes type)
    {
        bool retVal = true;
        int length = data == null ? 0 : data.Length;
        frame = null;

        try
        {
            // Get the option bits
            byte opBits = GetOptions(seqNum, type);

            // Create a buffer to hold option and data bytes
            byte[] toCrc = new byte[length + OPTIONS_SIZE];

            // Set the option field
            toCrc[0] = opBits;

            // Copy in the data if it exists
            if (length > 0 && data != null)
            {
                Array.Copy(data, 0, toCrc, OPTIONS_SIZE, data.Length);
            }

            // get and clear CRC Buffer
            byte[] crc = Crc.GetCrc16(toCrc, 0, toCrc.Length);

            // MemoryStream ms to store the frame
            MemoryStream ms = new MemoryStream();

            // Add SOF minimum Frame size
            ms.WriteByte(SOF);

            // Write in the data buffer
            for (int i = 0; i < toCrc.Length; i++)
            {
                WriteData(ms, toCrc[i]);
            }

            // Write the CRC
            WriteData(ms, crc[0]);
            WriteData(ms, crc[1]);

            // Write the EOF
            ms.WriteByte(EOF);

            frame = ms.ToArray();
            ms.Close();
            ms.Dispose();
        }
        catch (Exception ex)
        {
            log.Error(ex.Message);
            retVal = false;
        }

        return retVal;
    }

    /// <summary>
    /// Method to check the given byte is EOF or not.
    /// </summary>
    /// <param name="data">A byte of data</param>
    /// <param name="buffer">Buffer in which we need to store frame</param>
    /// <param name="esc">Indicates EscapeByte is Present in the data or not</param>
    /// <returns></returns>
    internal static bool IsEndOfFrame(byte data, Queue<byte> buffer, ref bool esc)
    {
        bool retVal = false;

        if (esc)
        {
            buffer.Enqueue(data);
            esc = false;
        }
        else
        {
            switch (data)
            {
                case ESC:
                    esc = true;
                    break;

                case EOF:
                    retVal = true;
                    break;

                default:
                    buffer.Enqueue(data);
                    break;
            }
        }

        return retVal;
    }

    /// <summary>
    /// Write the data in the memory stream.
    /// calls the write data if the bytes are equal to EOF, ESC and SOF
    /// escapes these data bytes
    /// </summary>
    /// <param name="mem">Memory Stream where Data is written</param>
    /// <param name="data">Data to be written in the output memory stream</param>
    private static void WriteData(MemoryStream mem, byte data)
    {
        // Look for EOF and ESC, and ESC them
        switch (data)
        {
            case EOF:
            case SOF:
            case ESC:
                mem.WriteByte(ESC);
                break;
        }

        mem.WriteByte(data);
    }

    /// <summary>
    /// Method to parse the Data from the frame.
    /// input frame comprises of SOF, Options Field, Payload and CRC.
    /// </summary>
    /// <param name="buffer">Frame to be parsed for payload</param>
    /// <param name="data">Buffer which Hold Data payload</param>
    /// <returns>If buffer has valid entries, returns TRUE. False, otherwise</returns>
    private static bool ParseData(Byte[] buffer, out byte[] data)
    {
        bool retVal = false;
        data = null;

        // After SOF trimming, the buffer holds SOF, options, payload and CRC. At exactly 4 bytes
        // there is no payload and data stays null.
        if (buffer.Length >= SOF_SIZE + OPTIONS_SIZE + CRC_SIZE)
        {
            // If there is data, copy it out
            if (buffer.Length != SOF_SIZE + OPTIONS_SIZE + CRC_SIZE)
            {
                // For example, a 7-byte buffer gives 3 payload bytes starting at index 2.
                data = CopyBuffer(buffer, buffer.Length - SOF_SIZE - OPTIONS_SIZE - CRC_SIZE,
                                  SOF_SIZE + OPTIONS_SIZE);
            }

            // Determine if it is a valid CRC
            if (CheckCrc16(buffer))
            {
                retVal = true;
            }
        }

        return retVal;
    }

    /// <summary>
    /// Checks if the frame size does not exceed the minimum framing size
    /// </summary>
    /// <param name="frameSize">size of the frame</param>
    /// <returns></returns>
    private static bool IsValidFrameSize(int frameSize)
    {
        return (frameSize >= TOTAL_FRAMING_SIZE);
    }

    /// <summary>
    /// Looks for the SOF in the passed in framing stream
    /// </summary>
    /// <param name="buffer">frame to parse</param>
    /// <returns></returns>
    private static bool ParseSof(ref byte[] buffer)
    {
        bool retVal = false;
        int index = 0;

        for (int i = 0; i <= buffer.Length - 1; i++)
        {
            if (buffer[i] == SOF)
            {
                retVal = true;
                index = i;
                break;
            }
        }

        // Copy frame starting at SOF
        buffer = CopyBuffer(buffer, buffer.Length - index, index);

        return retVal;
    }

    /// <summary>
    /// Checks the Cyclic Redundancy check on the frame
    /// </summary>
    /// <param name="buffer">Frame to check CRC on</param>
    /// <returns>Indicates CRC pass or Fail</returns>
    private static bool CheckCrc16(byte[] buffer)
    {
        bool retVal = false;
        // The CRC covers options and payload, skipping SOF and the trailing two CRC bytes. This
        // matches what FormatFrame computed.
        byte[] crc = Crc.GetCrc16(buffer, SOF_SIZE, buffer.Length - CRC_SIZE - SOF_SIZE);

        // compare with the 2 CRC bytes at the end of the frame
        if (crc[0] == buffer[buffer.Length - CRC_SIZE]
            && crc[1] == buffer[buffer.Length - CRC_SIZE + 1])
        {
            retVal = true;
        }

        return retVal;
    }

    /// <summary>
    /// Creates the options bits for the frame, creates ACK's, SEQ's and Sync bits
    /// </summary>
    /// <param name="seqNum">ack data frame number (SEQ)</param>
    /// <param name="type">Type of the Frame (ACK, DataFrame, Reset)</param>
    /// <returns>A one byte representation of the option bits for the frame to be sent.</returns>
    private static byte GetOptions(int seqNum, OptionTypes type)
    {
        byte retVal = 0x00;

        switch (type)
        {
            case OptionTypes.AckFrame:
                retVal = Convert.ToByte(((int)OptionTypes.AckFrame << 6) | seqNum);
                break;

            case OptionTypes.DataFrame:
                retVal = Convert.ToByte(seqNum);
                break;

            case OptionTypes.Reset:
                retVal = Convert.ToByte(((int)OptionTypes.Reset << 6) | seqNum);
                break;

            // Reserve type yields 0x00, which decodes as a data frame with seq 0.
            default:
                break;
        }

        return retVal;
    }

    /// <summary>
    /// Copy oldBuffer to a new byte buffer of the given size, starting at the 
    /// specified source index and writing at the specified destination index
    /// </summary>
    /// <param name="oldBuffer">buffer to copy from</param>
    /// <param name="newSize">number of bytes to copy</param>
    /// <param name="srcIndex">first byte to copy</param>
    /// <param name="destIndex">first position in the new buffer</param>
    /// <returns></returns>
    public static byte[] CopyBuffer(byte[] oldBuffer, int newSize, int srcIndex = 0, int destIndex = 0)
    {
        byte[] NewBuffer = new byte[newSize];

        Array.Copy(oldBuffer, srcIndex, NewBuffer, destIndex, newSize);
        return NewBuffer;
    }
}
