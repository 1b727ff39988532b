using System;
using System.Net;
using System.Net.NetworkInformation;
using System.Net.Sockets;
using System.Management;
using System.Collections.Generic;

namespace NetworkAddressing {
    public class NetworkAddressHelper {
        private readonly static Logger logger = new Logger(ResourceStrings.ReadString(36054), ResourceStrings.ReadString(34738));

        public static string GetLocalIPv4Address(string interfaceName = null) {
            //Return the IPv4 range of the first valid, operational, non-loopback network interface address.
            string ipRange = string.Empty;

            try {
                foreach (UnicastIPAddressInformation addressInfo in EnumerateUnicastAddresses(interfaceName)) {
                    if (addressInfo.Address.AddressFamily == AddressFamily.InterNetwork) {
                        //If this isn't IPv4, it won't work.
                        ipRange = IpRangeUtils.ToIpRangeString(addressInfo.Address, addressInfo.IPv4Mask);
                        // An empty range string does not stop the search; the next IPv4 address is
                        // tried.
                        if (!string.IsNullOrEmpty(ipRange)) {
                            break;
                        }
                    }
                }
            } catch (Exception e) {
                logger.ErrorFormat("Error getting local network: {0}", e.Message);
                logger.Debug(e.StackTrace);
            }

            // This is an empty string when no interface matches, no range could be built, or an
            // error was logged.
            return ipRange;
        }

        public static string[] GetAllIPv4Addresses() {
            var addresses = new List<string>();

            foreach (UnicastIPAddressInformation addressInfo in EnumerateUnicastAddresses()) {
                IPAddress broadcastAddress = IpRangeUtils.ComputeBroadcastAddress(addressInfo.Address, addressInfo.IPv4Mask);
                if (broadcastAddress != null) { //If this not IPv4 it won't work
                    // Each subnet adds its broadcast address and then its network address. The
                    // list can contain duplicates when interfaces share a subnet.
                    addresses.Add(broadcastAddress.ToString());

                    IPAddress networkAddress = IpRangeUtils.BitwiseAnd(addressInfo.Address, addressInfo.IPv4Mask);
                    if (networkAddress != null) { //If this not IPv4 it won't work
                        addresses.Add(networkAddress.ToString());
                    }
                }
            }
            
            return addresses.ToArray();
        }

        public static bool IsOnLocalSubnet(IPAddress address) {
            foreach (UnicastIPAddressInformation addressInfo in EnumerateUnicastAddresses()) {

                // This stops at the first matching subnet. With no active interfaces, it returns
                // false.
                if (IpRangeUtils.IsInSameNetwork(address, addressInfo.Address, addressInfo.IPv4Mask)) {
                    return true;
                }
            }
            return false;
        }

        /// <summary>
        /// Returns all valid, operational, non-loopback unicast addresses for all network interfaces.
        /// Or only those addresses for the specified interface.
        /// </summary>
        /// <param name="interfaceName">The network interface name to filter the addresses. Use null to return all addresses.</param>
        internal static IEnumerable<UnicastIPAddressInformation> EnumerateUnicastAddresses(string interfaceName = null) {
            // This is an iterator, so nothing runs until a caller enumerates it. Any exception
            // from reading the interfaces surfaces in the caller's loop, which only
            // GetLocalIPv4Address wraps in try/catch.
            foreach (NetworkInterface networkInterface in NetworkInterface.GetAllNetworkInterfaces()) {

                // The filter compares against the interface Description, not its Name, and the
                // match is exact and case-sensitive. Null means no filtering.
                if (interfaceName != null && interfaceName != networkInterface.Description) {
                    continue;
                }
                                
                if (networkInterface.NetworkInterfaceType == NetworkInterfaceType.Loopback) {
                    continue;
                }

                if (networkInterface.OperationalStatus != OperationalStatus.Up) {
                    continue;
                }

                IPInterfaceProperties properties = networkInterface.GetIPProperties();

                // An interface can yield both IPv4 and IPv6 addresses, so callers must check the
                // address family themselves.
                foreach (UnicastIPAddressInformation addressInfo in properties.UnicastAddresses) {
                    yield return addressInfo;
                }
            }
        }
    }
}
