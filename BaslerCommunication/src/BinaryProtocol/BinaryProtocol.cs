using System;

namespace Basler.Communication.BinaryProtocol
{
    /// <summary>
    /// These enums are LOCKED IN and must be matched in the C++, C# and java variations of this
    /// code. Do not change the fixed assignment values - any changes required must be *added*
    /// to the end of the list.
    /// </summary>
    [Flags]
    public enum KvpOptionsFlags
    {
        /// <summary>
        /// These values must stay in step with the other language versions. New flags must be
        /// added, and existing values must never be changed.
        /// </summary>
        None = 0,
        SizeOfData = 1,
        IgnoreSizeOfData = 0x0002,
        MoreOptions = 0x8000
    }

    internal enum ErrorCodes
    {
        #region Files System Errors
        // File System Errors
        SYSTEM_NO_ERROR = int.MinValue,   // used when an error value is required but no error exists

        SYSTEM_DATA_WRITE_TIMEOUT = -14,
        SYSTEM_DATA_READ_TIMEOUT = -13,
        SYSTEM_CONNECTION_ERROR = -12,
        SYSTEM_INVALID_TYPE = -11,
        SYSTEM_EMPTY = -10,
        SYSTEM_INSUFFICIENT_INPUT_DATA = -9,
        SYSTEM_INSUFFICIENT_PACKET_DATA = -8,
        SYSTEM_INSUFFICIENT_PACKET_LENGTH = -7,
        SYSTEM_INSUFFICIENT_ERROR_DATA_LENGTH = -6,
        SYSTEM_INSUFFICIENT_DATA_LENGTH = -5,
        SYSTEM_DATA_NULL = -4,
        SYSTEM_OUT_OF_MEMORY = -3,
        SYSTEM_CONNECTION_CLOSED = -2,
        SYSTEM_GENERIC_SYSTEM_ERROR = -1,
        /// <summary>
        /// Generic errors count up from here. NO_DATA is 1 and INVALID_KEY is 2, so inserting a
        /// member renumbers everything after it.
        /// </summary>
        SUCCESS = 0x00000000,   // This will not be sent via the protocol for # performance savings reasons. This should match with SYSTEM_NO_ERROR once the above SYSTEM_CONNECTION_CLOSED has been removed along with the reference to it in the binprot_protocolParser.cpp file.
        #endregion
        
        #region Generic Errors
        // Generic Errors
        NO_DATA,
        INVALID_KEY,
        NO_MEMORY,
        OPERATION_NOT_PERMITTED,
        OUT_OF_RANGE,
        ACCESS_ERROR,
        SAVE_ERROR,
        MODE_ZERO_ERROR,
        WAIT_FOR_UPDATE_ERROR,
        NOT_SELECTED_ERROR,
        PICKUP_ERROR,
        SGC_ON_ERROR,
        TAG_BLOCKED_ERROR,
        TAG_ON_ERROR,
        TAG_OWNERSHIP_ERROR,
        SO_CONTROL_BLOCKS_DO_NOT_MATCH,
        SBO_TIMEOUT,
        BUFFER_SMALL,               // error returned if the given buffer is not large enough to receive the requested data
        OPEN_FILE_ERROR,            // used to indicate the service is unable to open a file for something
        FILESYSTEM_WRITE_FAILURE,
        NVMBLOCKS_NOT_REGISTERED,   // during save, some blocks were not registered...this is bad
        LOGIN_FAILED,
        RESTRICTED_CHANNEL,
        OTHER_RESTRICTED_USER_ONLINE,
        MUST_LOGIN,
        NULL_POINTER_ERROR,			// Null input parameters, etc

        // BinaryProtocol Errors
        BINARY_PROTOCOL_GENERAL_EXCEPTION,      // error returned for general binary protocol errors
        BINARY_PROTOCOL_INVALID_COMMAND,        // error returned for invalid commands for binary protocol
        BINARY_PROTOCOL_INVALID_VALUE,
        BINARY_PROTOCOL_PACKET_SIZE_MISMATCH,   // error returned when the actual packet size did not match expected size (received from header)
        BINARY_PROTOCOL_CONNECTION_IN_USE,      // returned when the telnet channel is in use and we are receiving packets
		BINARY_PROTOCOL_COMMAND_UNSUPPORTED,    // returned when a command that is not supported is sent
        BINARY_PROTOCOL_READ_COMMAND_HAS_NO_DATA,
        BINARY_PORTOCOL_EDIT_COMMAND_HAS_NO_DATA,
        
        //oscillography errors
        NO_FAULT_RECORDS,
        NO_SELECTED_FAULT_RECORD,
        INVALID_FAULT_ID,
        OSCILLOGRAPHIC_RECORD_DOES_NOT_EXIST,
	    ILLEGAL_INVALID_OSCILLOGRAPHIC_RECORD_SELECTION, // incoming USOE manual trigger packet was bad

        INVALID_STYLE_NUMBER,

        SAVING_IN_PROGRESS,

        TYPE_NOT_SUPPORTED,

        CONTACT_OUTPUT_OVERRIDE_DISABLED,

        LOCAL_OUTPUT_CONTROL_ACTIVE,

        PASSWORD_EXPIRED,

        ACCESS_TIMEOUT,

        #endregion

        /// <summary>
        /// Equals the number of members after SUCCESS plus one. It is a sentinel value and must
        /// stay last.
        /// </summary>
        NUM_ERRORCODES  // this should always be last
    }

    /// <summary>
    /// Matches the type table in binprot_types.cpp.  
    /// </summary>
    /// <remarks>
    /// Each new type added to this enumeration must have a corresponding sizeof function in 
    /// binprot_databuf.cpp and a TypeName string
    /// </remarks>
    public enum BEType
    {
        FLOAT, // 00
        INT16, // 01
        UINT16, // 02
        INT8, // 03
        UINT8, // 04
        INT32, // 05
        UINT32, // 06
        STRING, // 07
        FILESTREAM, // 08
        /// <summary>
        /// Reuses value 8, so it is equal to FILESTREAM. Enum.ToString and switch statements cannot
        /// tell the two apart.
        /// </summary>
        BYTE_ARRAY = 8, // This should be equivalent to the FILESTREAM type, if there is no MSM code that needs the enum FILESTREAM, we should phase it out
        /// <summary>
        /// This member continues from 8, so it is 9 and matches the trailing comment. Values must
        /// line up with the type table.
        /// </summary>
        BINARYPOINTS, // 09
        IP_ADDRESS, // 10
        MAC_ADDRESS, // 11
        REG32, // 12
        MD5SUM, // 13
        NO_TYPE, // 14
        SCIENTIFIC, // 15
        LINEARPF, // 16
        ANNUN_FILLER, // 17
        Modbus_Float_to_U32_No_SF, // 18
        Modbus_Float_to_U32_Deca_SF, // 19
        Modbus_Float_to_U32_Hecto_SF, // 20
        Modbus_Float_to_U32_Centi_SF, // 21
        Modbus_Float_to_U32_Milli_SF, // 22
        Modbus_Float_to_U32_Deg_F_to_Deg_C, // 23
	    Modbus_Float_to_U32_PSI_to_KPA_Deca_SF, // 24
        Modbus_Float_to_U32_PSI_to_Bar_Deca_SF, // 25
        Modbus_Float_to_S32_No_SF, // 26
        Modbus_Float_to_S32_Deca_SF, // 27
        Modbus_Float_to_S32_Hecto_SF, // 28
        Modbus_Float_to_S32_Kilo_SF, // 29
        Modbus_S32_Deci_SF, // 30
        Modbus_U32_Deca_SF, // 31
        Modbus_U32_Sec_To_Min_SF, // 32
        Modbus_U32_to_Float_Milli_SF, // 33
        Modbus_U8_to_U32_No_SF, // 34
        Modbus_U16_to_U32_No_SF, // 35
        Modbus_List_Map_Reorder, // 36
        INT64, // 37
        UINT64, // 38
        DOUBLE, // 39
        PLC_EQUATION, // 40

        /// <summary>
        /// Equals the count of distinct type values, which is 41. Keep it last.
        /// </summary>
        NUM_BE_TYPES // This should always be last
    }

    /// <summary>
    /// Event codes for protocol menus
    /// </summary>
    public enum Commands
    {
        /// <summary>
        /// Command values index a parser table on the device side. New commands must go at the end,
        /// and existing values must never be reordered.
        /// </summary>
        Unknown = 0,               // 0
        Read,                 // B_READ                   1
        Edit,                 // B_EDIT                   2
        MeterPacketHi,        // B_METER_PACKET_HI        3
        MeterPacketHiMed,     // B_METER_PACKET_HIMED     4
        MeterPacketHiMedLow,  // B_METER_PACKET_HIMEDLOW  5
        ProtoEcho,            // B_PROTO_ECHO             6
        ModelName,            // B_MODEL_NUMBER           7
        SerialNumber,         // B_SERIAL_NUMBER          8
        AllSettings,          // B_ALL_SETTINGS           9
        AllMeterData,         // B_ALL_METER_DATA         10
        Security,             // B_SECURITY_COMMAND       11
        ForwardConnection,    // B_FORWARD_CONNECTION     12
        Version,              // B_VERSION                13

        /// <summary>
        /// Standard discovery command for all Platform11 products.
        /// </summary>
        /// <remarks>This must be &lt; 65535 because of a side effect in JavaConnection.</remarks>
        Discovery,

        /// <summary>
        /// Discovery takes 14, so this member is 15.
        /// </summary>
        DataType,             // B_DATA_TYPE ( = b'0xf') 15

        /// <summary>
        /// Gets device vs OSI model-specific capability information
        /// </summary>
        /// This must be an incrementing unique value - any new events need to be added to the END of
        /// the list. The values are used to look up the binprot functions in binprot_parserList.cpp
        Capability
    }

    // IMPORTANT: BELOW KEYS must match with XML and C++ keys
    /// <example!! This xml will be sent from PCT to IED
    ///  <NAX-CYBERSECURITY version="1.0">
    ///     <OSI version = "1.0">
    ///        <ROLE>        
    ///         <NAME>AAA</NAME>
    ///     </ROLE>
    ///     </OSI>
    ///  </NAX-CYBERSECURITY>
    /// </example>
    /// 
    /// Below two XML are received from IED
    /// <received above xml version for capability >
    /// <example- received above xml version for capability>
    /// <NAX-CYBERSECURITY version="1.0">
    ///         <OSI version="1.0">
    ///             <ROLE>
    ///                <NAME>Admin</NAME>
    ///                <CAPABILITY>10</CAPABILITY>
    ///             </ROLE>
    ///             <ROLE>
    ///                <NAME>Engineer</NAME>
    ///                <CAPABILITY>3</CAPABILITY>
    ///             </ROLE>
    ///             <ROLE>
    ///                <NAME>Operator</NAME>
    ///                <CAPABILITY>2</CAPABILITY>
    ///             </ROLE>
    ///             <ROLE>
    ///                <NAME>Viewer</NAME>
    ///                <CAPABILITY>1</CAPABILITY>
    ///             </ROLE>
    ///         </OSI>
    ///     </NAX-CYBERSECURITY>
    /// </example>
    ///
    /// <reveived data for any of security setting group>
    /// sample xml for TelnetServerEnabled
    /// <example- received data for any of security setting item group>
    /// <NAX-CYBERSECURITY version="1.0">
    ///     <OSI LogintRequired="FALSE" version="1.0">
    ///         <Settings>
    ///             <DNP-SECURITY>
    ///             <DS>
    ///                 <NAME>TelnetServerEnabled</NAME>
    ///                 <DISPLAYNAME>Telnet Server Enabled</DISPLAYNAME>
    ///                 <KEY>1</KEY>
    ///                 <ENABLEDSTR>TRUE</ENABLEDSTR>
    ///                 <ACCESS>F</ACCESS>
    ///             </DS>
    ///             ........
    ///             .....
    ///   </DNP-SECURITY>
    ///</OSI>
    ///</NAX-CYBERSECURITY>
    /// </example>
    /// reveived data for role setting group
    /// <example- received data for role setting group>
    /// <NAX-CYBERSECURITY version="1.0">
    ///   <OSI version="1.0">
    ///     <Users>
    ///       <USER>
    ///         <USERNAME>...</USERNAME>
    ///         <ROLE>Admin</ROLE>
    ///         <KEPT>TRUE</KEPT>
    ///         <ENABLED>TRUE</ENABLED>
    ///         <PASSWORDKEY>FALSE</PASSWORDKEY>
    ///         <SECURITYEVENTS>TRUE</SECURITYEVENTS>
    ///       </USER>
    /// </example>
    public enum SecurityKeys
    {
        /// <summary>
        /// Members take implicit values counting up from 0. New keys must be added at the end to
        /// keep them matching the XML and C++ keys.
        /// </summary>
        Capability = 0,
        Enabled,
        CertType,
        PrivateKeyKey,
        CertificateKey,
        Switch,
        Username,
        Password,
        Login,
        Logout,
        CurrentAccess,
        Save,
        Restore,
        Activate,
        LoadDefaults,
        AreSettingsActivated,
        RangeCheck,

        ///<summary>
        /// Used to retreive list of CA cert names at this index.
        ///</summary>
        CACertsKeys
    };

    /// <summary>
    /// BINARY PROTOCOL RESPONSE CODES THAT ARE SENT BACK TO CONNECTION REQUEST FROM DDIS
    /// </summary>
    public enum ForwardConnectionResponse
    {
        CONNECTED = 0,
        DEVICE_NOT_FOUND,
        CONNECTION_IN_USE,
        UNKNOWN_ERROR,
        /// <summary>
        /// Shares the value 3 with UNKNOWN_ERROR, so a received 3 cannot tell the two apart.
        /// </summary>
        NOT_SUPPORTED = 3
    }

    public enum SecureConnectionCertTypes
    {
        /// <summary>
        /// Pem is 1 and Der is 2. These numbers are sent to the device, so the order matters.
        /// </summary>
        Pfx = 0,
        Pem,
        Der
    }
}
