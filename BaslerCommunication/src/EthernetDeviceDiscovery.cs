using System;
using System.Linq;
using System.Net;
using System.Collections;

namespace Basler.Communication
{
    /// <summary>
    /// Provides a simple interface to basic Ethernet device discovery (sending a broadcast and receiving a CCP message from the responding devices).
    /// </summary>
    public static class EthernetDeviceDiscovery
    {
        /// <summary>
        /// Default Ethernet device discovery. 
        /// Sends a broadcast command to IPAddress.Broadcast (255.255.255.255) with port 7021, time out of 5s, 
        /// and time-to-live (TTL) of 50. 
        /// </summary>
        /// <returns>An array of EthernetDiscoveryResponseInfo containing each responding device's information.</returns>
        public static EthernetDiscoveryResponseInfo[] EthernetDiscovery()
        {
            return EthernetDiscovery(Multicaster.REMOTEADDRESS, Multicaster.PORT, Multicaster.MULTICAST_MESSAGE, Multicaster.TIMEOUT_SEC, Multicaster.TTL, false);
        }

        /// <summary>
        /// Default Ethernet device discovery with local address specified.
        /// Sends a broadcast command to IPAddress.Broadcast (255.255.255.255) with port 7021, time out of 5s, 
        /// and time-to-live (TTL) of 50. 
        /// </summary>
        /// <param name="LocalAddress">The local IP address that will send and receive the discovery response packets.</param>
        /// <returns>An array of EthernetDiscoveryResponseInfo containing each responding device's information.</returns>
        public static EthernetDiscoveryResponseInfo[] EthernetDiscovery(IPAddress LocalAddress)
        {
            return EthernetDiscovery(LocalAddress, Multicaster.REMOTEADDRESS, Multicaster.PORT, Multicaster.MULTICAST_MESSAGE, Multicaster.TIMEOUT_SEC, Multicaster.TTL, false);
        }

        /// <summary>
        /// Ethernet device discovery with specified remote address and port.
        /// </summary>
        /// <param name="remoteAddress">The device address to which commands should be sent. This accepts group address, a limited boradcast or a direct broadcast.</param>
        /// <param name="port">The network port on which commands should be sent. Brocasting by UDP port 7021 is used for the Basler device discovery.</param>
        /// <returns>An array of EthernetDiscoveryResponseInfo containing each responding device's information.</returns>
        public static EthernetDiscoveryResponseInfo[] EthernetDiscovery(IPAddress remoteAddress, int port)
        {
            return EthernetDiscovery(remoteAddress, port, Multicaster.MULTICAST_MESSAGE, Multicaster.TIMEOUT_SEC, Multicaster.TTL, false);
        }

        /// <summary>
        /// Ethernet device discovery with specified remote address and port.
        /// </summary>
        /// <param name="localAddress">The local IP address that must be bound to a socket.</param>
        /// <param name="remoteAddress">The device address to which commands should be sent. This accepts group address, a limited boradcast or a direct broadcast.</param>
        /// <param name="port">The network port on which commands should be sent. Brocasting by UDP port 7021 is used for the Basler device discovery.</param>
        /// <returns>An array of EthernetDiscoveryResponseInfo containing each responding device's information.</returns>
        public static EthernetDiscoveryResponseInfo[] EthernetDiscovery(IPAddress localAddress, IPAddress remoteAddress, int port)
        {
            return EthernetDiscovery(localAddress, remoteAddress, port, Multicaster.MULTICAST_MESSAGE, Multicaster.TIMEOUT_SEC, Multicaster.TTL, false);
        }

        /// <summary>
        /// Ethernet device discovery.
        /// </summary>
        /// <param name="remoteAddress">The device address to which commands should be sent. This accepts group address, a limited boradcast or a direct broadcast.</param>
        /// <param name="port">The network port on which commands should be sent. Brocasting by UDP port 7021 is used for the Basler device discovery.</param>
        /// <param name="message">The discovery message sent to devices ("BASLER_DEVICE_DISCOVERY").</param>
        /// <param name="timeOutSec">The time out in seconds for receiving and passing packets.</param>
        /// <param name="ttl">The TTL value to limit the scope of the multicast packets.</param>
        /// <param name="isTestMode">ture is in test mode, where messages are looped back.</param>
        /// <returns>An array of EthernetDiscoveryResponseInfo containing each responding device's information.</returns>
        public static EthernetDiscoveryResponseInfo[] EthernetDiscovery(IPAddress remoteAddress, int port, string message, int timeOutSec, int ttl, bool isTestMode)
        {
            return EthernetDiscovery(IPAddress.Any, remoteAddress, port, message, timeOutSec, ttl, isTestMode);
        }
        
        /// <summary>
        /// Ethernet device discovery. This method must be used for Basler discovery.
        /// </summary>
        /// <param name="localAddress">The local IP address that must be bound to a socket.</param>
        /// <param name="remoteAddress">The device address to which commands should be sent. This accepts group address, a limited boradcast or a direct broadcast.</param>
        /// <param name="port">The network port on which commands should be sent. Brocasting by UDP port 7021 is used for the Basler device discovery.</param>
        /// <param name="message">The discovery message sent to devices ("BASLER_DEVICE_DISCOVERY").</param>
        /// <param name="timeOutSec">The time out in seconds for receiving and passing packets.</param>
        /// <param name="ttl">The TTL value to limit the scope of the multicast packets.</param>
        /// <param name="isTestMode">ture is in test mode, where messages are looped back.</param>
        /// <returns>An array of EthernetDiscoveryResponseInfo containing each responding device's information.</returns>
        public static EthernetDiscoveryResponseInfo[] EthernetDiscovery(IPAddress localAddress, IPAddress remoteAddress, int port, string message, int timeOutSec, int ttl, bool isTestMode)
        {
            Multicaster m = new Multicaster();
            m.Initialize(localAddress, remoteAddress, port, timeOutSec, ttl, isTestMode);
            return m.Multicast(message);
        }
        
        /// <summary>
        /// Very simple and one-way Ethernet multicasting. No check is made on the sent messages.
        /// </summary>
        /// <param name="remoteAddress">The destination multicast address (or multicast group address) .</param>
        /// <param name="port">The port to which a socket is bound.</param>
        /// <param name="message">The encoded and SLIP-framed message to be multicasted.</param>
        /// <returns>Null. No receive is made.</returns>
        public static ArrayList Multicast(IPAddress remoteAddress, int port, Byte[] message)
        {
            return Multicast(remoteAddress, port, message, Multicaster.TIMEOUT_SEC, Multicaster.TTL);
        }

        /// <summary>
        /// Very simple and one-way Ethernet multicasting. No check is made on the sent messages.
        /// </summary>
        /// <param name="remoteAddress">The destination multicast address (or multicast group address) .</param>
        /// <param name="port">The port to which a socket is bound.</param>
        /// <param name="message">The encoded and SLIP-framed message to be multicasted.</param>
        /// <param name="timeOutSec">The time out in seconds for receiving and passing packets.</param>
        /// <param name="ttl">The TTL value to limit the scope of the multicast packets.</param>
        /// <returns>Null. No receive is made.</returns>
        public static ArrayList Multicast(IPAddress remoteAddress, int port, Byte[] message, int timeOutSec, int ttl)
        {
            return Multicast(IPAddress.Any, remoteAddress, port, message, timeOutSec, ttl);
        }

        /// <summary>
        /// Very simple and one-way Ethernet multicasting. No check is made on the sent messages.
        /// </summary>
        /// <param name="localAddress">The local IP address that must be bound to a socket.</param>
        /// <param name="remoteAddress">The destination multicast address (or multicast group address) .</param>
        /// <param name="port">The port to which a socket is bound.</param>
        /// <param name="message">The encoded and SLIP-framed message to be multicasted.</param>
        /// <param name="timeOutSec">The time out in seconds for receiving and passing packets.</param>
        /// <param name="ttl">The TTL value to limit the scope of the multicast packets.</param>
        /// <returns>Null. No receive is made.</returns>
        public static ArrayList Multicast(IPAddress localAddress, IPAddress remoteAddress, int port, Byte[] message, int timeOutSec, int ttl)
        {
            Multicaster m = new Multicaster();
            m.Initialize(localAddress, remoteAddress, port, timeOutSec, ttl, false);
            return m.Multicast(message);
        }
    }
}
