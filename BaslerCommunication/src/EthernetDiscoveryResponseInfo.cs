using System;

namespace Basler.Communication
{
    /// <summary>
    /// This structure contains information characterizing an ethernet camera discovery response.
    /// Contents are based on the Ethernet Discovery Integration guide version 1.5.
    /// </summary>
    public struct EthernetDiscoveryResponseInfo
    {
        public string SerialNumber;
        public string MacAddress;
        public string IpAddress;
        public string Port;
        public string IDName;
        public string AppVer;
        public string BootVer;
        public string ModelNum;
        public string StyleNum;
        public string NetworkOptions;
        public string Gateway;
        public string Subnet;
        public string DeviceSpecial;
        public string CanConfigure;
        public string LocalAddress;

        /// <summary>
        /// Returns a string containing the serial number, IP address, port, and device ID.
        /// </summary>
        /// <returns>The serial number, IP address, port, and device ID</returns>
        public override string ToString()
        {
            return ToString("%S, %I:%P, %D");
        }

        /// <summary>
        /// Returns a string containing selected members of this structure.
        /// </summary>
        /// <param name="Format">
        /// The format string specifying selected fields.  Placeholders for fields are indicated by %
        /// followed by: "S" for serial number, "M" for MAC address, "I" for IP address, "P" for port, "D" for device ID,
        /// "A" for App Version, "B" for Boot Version, "m" for Model Number, "s" for Style Number,
        /// "O" for Network Options, "G" for Gateway, "N" for Subnet Mask, "d" for device Special
        /// "C" for Can Configure, and "L" for local address.
        /// Insert the string "%" by typing "^". 
        /// </param>
        /// <returns>The selected information formated according to input "Format".</returns>
        public string ToString(string Format)
        {
            string ret = string.Empty;

            for (int i = 0; i < Format.Length; i++)
            {
                switch (Format[i])
                {
                    case '%':
                        if (Format.Length > i + 1)
                        {
                            i++;
                            switch (Format[i])
                            {
                                case 'S':
                                    ret += SerialNumber;
                                    break;
                                case 'M':
                                    ret += MacAddress;
                                    break;
                                case 'I':
                                    ret += IpAddress;
                                    break;
                                case 'P':
                                    ret += Port;
                                    break;
                                case 'D':
                                    ret += IDName;
                                    break;
                                case 'A':
                                    ret += AppVer;
                                    break;
                                case 'B':
                                    ret += BootVer;
                                    break;
                                case 'm':
                                    ret += ModelNum;
                                    break;
                                case 's':
                                    ret += StyleNum;
                                    break;
                                case 'O':
                                    ret += NetworkOptions;
                                    break;
                                case 'G':
                                    ret += Gateway;
                                    break;
                                case 'N':
                                    ret += Subnet;
                                    break;
                                case 'd':
                                    ret += DeviceSpecial;
                                    break;
                                case 'C':
                                    ret += CanConfigure;
                                    break;
                                case 'L':
                                    ret += LocalAddress;
                                    break;
                                default:
                                    ret += Format[i];
                                    break;
                            }
                        }
                        else
                        {
                            ret += Format[i];
                        }
                        break;
                    case '^':
                        if (Format.Length > i + 1)
                        {
                            i++;
                            switch (Format[i])
                            {
                                case 'S':
                                    ret += "Serial Number";
                                    break;
                                case 'M':
                                    ret += "Mac Address";
                                    break;
                                case 'I':
                                    ret += "IP Address";
                                    break;
                                case 'P':
                                    ret += "Port";
                                    break;
                                case 'D':
                                    ret += "Device ID";
                                    break;
                                case 'A':
                                    ret += "Application Version";
                                    break;
                                case 'B':
                                    ret += "Boot Code Version";
                                    break;
                                case 'm':
                                    ret += "Model Number";
                                    break;
                                case 's':
                                    ret += "Style Number";
                                    break;
                                case 'O':
                                    ret += "Network Options";
                                    break;
                                case 'G':
                                    ret += "Getway";
                                    break;
                                case 'N':
                                    ret += "Subnet Mask";
                                    break;
                                case 'd':
                                    ret += "Special";
                                    break;
                                case 'C':
                                    ret += "Configurable";
                                    break;
                                case 'L':
                                    ret += "Local Address";
                                    break;
                                default:
                                    ret +=  Format[i] ;
                                    break;
                            }
                        }
                        else
                        {
                            ret += Format[i];
                        }
                        break;
                    default:
                        ret += Format[i];
                        break;
                }
            }

            return ret;
        }
    }
}
