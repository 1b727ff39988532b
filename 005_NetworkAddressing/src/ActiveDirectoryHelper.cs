/*
 * Collects network addresses for the current machine's domain, converts between dotted IPv4
 * strings and 32-bit integers, decodes a flag-prefixed byte stream that may be DES-encrypted
 * and/or deflate-compressed, and computes subnet ranges. GetDomainControllerAddresses checks
 * domain membership once, caching the answer under a lock. It then queries the directory for
 * dnsHostName values, resolves each to IPv4 and collapses the results into /24 range strings,
 * falling back to the local IPv4 address. IpRangeUtils builds range strings from
 * ActiveDirectoryHelper's integer conversions and compares networks byte by byte. StreamDecoder
 * reuses two static buffers, so every decode runs under one lock.
 */
namespace NetworkAddressing {
    using System;
    using System.Net;
    using System.IO;
    using System.IO.Compression;
    using System.Net.Sockets;
    using System.Collections;
    using System.Collections.Generic;
    using System.DirectoryServices;
    using System.DirectoryServices.ActiveDirectory;
    using System.Reflection;
    using System.Security.Cryptography;

    public class ActiveDirectoryHelper
    {
        public const string UnknownValue = "Undiscovered";

        /// <summary>
        /// Cached membership answer; isDomainJoinedResolved says whether isDomainJoined holds a
        /// real result, and both are only touched inside domainLock.
        /// </summary>
        private static bool isDomainJoined = false;
        private static bool isDomainJoinedResolved = false;
		
		static readonly Logger log = new Logger("ActiveDirectoryResolve", "NotSet");

        private static object domainLock = new object();


        public static bool IsDomainJoined()
        {
            // The lock makes concurrent first calls run the lookup once; later calls return the
            // cached value, including a cached false, for the life of these static fields.
            lock (domainLock) {
                if (isDomainJoinedResolved) {
                    return (isDomainJoined);
                }
                bool joined;
                try {
                    // Any exception from the domain lookup counts as not joined, and that answer
                    // is cached like a success.
                    Domain.GetCurrentDomain();
                    joined = true;
                } catch (Exception ex) {
                    joined = false;
                    log.Info("Couldn`t find a domain for this PC");
                    log.Debug("Exception", ex);
                }

                isDomainJoined = joined;

                isDomainJoinedResolved = true;
                return (joined);
            }
        }


        public static List<string> GetDomainControllerAddresses()
        {
			log.Info("Resolving localhost");
            List<string> ipAddressList = GetLdapAddresses();

            if (ipAddressList.Count > 0)
            {
				log.Info(String.Format("Ip addresses found = [{0}]", String.Join(", ", ipAddressList.ToArray())));
                return ipAddressList;
            }

            string ipAddressString = NetworkAddressHelper.GetLocalIPv4Address(null);
			log.Info(String.Format("GetHostEntry Result = {0}", ipAddressString));

            // A null or empty local address gives an empty list rather than null.
            return String.IsNullOrEmpty(ipAddressString) ? new List<string>() : new List<string> { ipAddressString };
        }


        private static List<string> GetLdapAddresses()
        {
            List<string> ipAddressList = new List<string>();

            if (!IsDomainJoined()) {
                return ipAddressList;
            }

            string ldapString = Environment.UserDomainName;

            if (String.IsNullOrEmpty(ldapString)) {
                return ipAddressList;
            }

            try {
                // With no filter set, the searcher uses its default filter and subtree scope, so
                // every entry under the domain root is visited and only those carrying a matching
                // property contribute.
                DirectorySearcher directorySearcher = new DirectorySearcher(new DirectoryEntry("LDAP://" + ldapString));

                foreach (SearchResult sr in directorySearcher.FindAll()) {
                    ICollection propertyNames = sr.Properties.PropertyNames;
                    if (propertyNames != null) {
                        int numProperties = propertyNames.Count;
                        IEnumerator de = propertyNames.GetEnumerator();
                        // Walks the enumerator exactly Count times; a property name matches if it
                        // contains "dnsHostName" anywhere, ignoring case.
                        for (int i = 0; i <= numProperties - 1; i++) {
                            de.MoveNext();
                            if (de.Current != null) {
                                if (de.Current.ToString().IndexOf("dnsHostName", StringComparison.OrdinalIgnoreCase) != -1) {
                                    ResultPropertyValueCollection valCol = sr.Properties[de.Current.ToString()];
                                    for (int j = 0; j <= valCol.Count - 1; j++) {
                                        try {
                                            var hostEntry = Dns.GetHostEntry(valCol[j].ToString());
                                            // Only the first resolved address is examined, so a
                                            // host whose first address is IPv6 adds nothing to the
                                            // list.
                                            IPAddress iPAddress = hostEntry.AddressList[0];

                                            if (iPAddress.AddressFamily == AddressFamily.InterNetwork) {
                                                ipAddressList.Add(iPAddress.ToString());
                                            }

                                        } catch (SocketException socketException) {
                                            // Unresolvable host names are skipped silently and
                                            // other socket errors are logged at debug level;
                                            // either way the loop moves on to the next value. Any
                                            // other exception reaches the outer catch, ending the
                                            // search but keeping addresses already collected.
                                            if (socketException.ErrorCode != (int)SocketError.HostNotFound) {
                                                log.Debug("There are some invalid ip addresses", socketException);
                                            }
                                        }
                                    }
                                }
                            }
                        }
                    }
                }
            } catch (Exception exception) {
				log.ErrorFormat("Error while using LDAP to resolve localhost - {0}", new object[] { exception.ToString() });
                log.Debug(exception.StackTrace);
            }

            // Replaces the individual addresses with their /24 range strings.
            if (ipAddressList.Count > 0) {
                ipAddressList = new List<string>(SplitAddressRanges(ipAddressList.ToArray()));
            }

            return ipAddressList;
        }


        private static IEnumerable<string> SplitAddressRanges(IList<String> ipAddressList)
        {
            ArrayList results = new ArrayList();

            try {
                if (ipAddressList == null) {
                    return null;
                }

                for (long index = 0; index < ipAddressList.Count; ++index) {
                    string[] splitStrings1 = ipAddressList[(int)index].Split('.');

                    // Needs at least three dot-separated parts; fewer throws an index error,
                    // caught below, so the whole call returns null.
                    string key = splitStrings1[0] + "." + splitStrings1[1] + "." + splitStrings1[2] + ".0 - " + splitStrings1[0] + "." + splitStrings1[1] + "." + splitStrings1[2] + ".255";

                    if (!results.Contains(key)) results.Add(key);
                }

                return (string[])results.ToArray(typeof(string));

            } catch (Exception exception) {
				log.ErrorFormat("An error occurred when splitAddressRanges - {0}", new object[] { exception.Message });
                log.Debug(exception.StackTrace);
            }

            return null;
        }


        internal static int IpToInt32(string ipAddress)
        {
            int ipAddressInt = 0;

            try {
                IPAddress ip = ParseIPv4(ipAddress);

                if (ip != null) {
                    byte[] addressBytes = ip.GetAddressBytes();
                    Array.Reverse(addressBytes);
                    ipAddressInt = BitConverter.ToInt32(addressBytes, 0);
                }
            } catch (Exception exception) {
                log.ErrorFormat("An error occurred when _IPAddressToInt32 - {0}", new object[] { exception.Message });
                log.Debug(exception.StackTrace);
            }

            return ipAddressInt;
        }


        /// <summary>
        /// Requires exactly four dot-separated parts before calling IPAddress.Parse, so shorthand
        /// such as "10.1", which Parse alone would accept, and IPv6 strings yield null. A null
        /// argument throws inside the try and is logged, also yielding null.
        /// </summary>
        internal static IPAddress ParseIPv4(string ipAddress)
        {
            IPAddress ip = null;

            try {
                string[] ipAddressarray = ipAddress.Split('.');
                if (ipAddressarray.Length == 4) {
                    ip = IPAddress.Parse(ipAddress);
                }
            } catch (Exception exception) {
                log.ErrorFormat("An error occurred when _StringToIPAddress - {0}", new object[] { exception.Message });
                log.Debug(exception.StackTrace);
            }

            return ip;
        }


        /// <summary>
        /// Inverse of IpToInt32: BitConverter gives the lowest byte first, so the bytes are
        /// reversed back into network order.
        /// </summary>
        internal static IPAddress Int32ToIp(int ipAddress, bool ignoreSpecialIpAddress = false)
        {
            IPAddress ip = null;

            try {
                byte[] bytes = BitConverter.GetBytes(ipAddress);

                if (ignoreSpecialIpAddress) {
                    if (bytes[0] == 0) bytes[0]++;
                    if (bytes[0] == 255) bytes[0]--;
                }
                ip = new IPAddress(new byte[] { bytes[3], bytes[2], bytes[1], bytes[0] });
            } catch (Exception exception) {
                log.ErrorFormat("An error occurred when _Int32ToIPAddress - {0}", new object[] { exception.Message });
                log.Debug(exception.StackTrace);
            }

            return ip;
        }
    }


    /// <summary>
    /// This class provides methods to decrypt/decompress 
    /// a byte array
    /// </summary>
    /// 
    internal class StreamDecoder
    {
        /// <summary>
        /// Buffers reused across calls and cleared with SetLength(0) each time, so their capacity
        /// persists; callers receive copies via ToArray.
        /// </summary>
        private static MemoryStream encryptionStream = null;
        private static MemoryStream decompressionStream = null;

        private static object locker = new object();
        /// <summary>
        /// Sentinels meaning the capacity is taken from the input's length when the buffer is first
        /// created.
        /// </summary>
        private static int encryptInitialCapacity = int.MaxValue;
        private static int compressInitialCapacity = int.MinValue;


        /// <summary>
        /// Expects a seekable stream: one flag byte, then when bit 1 is set an 8-byte IV and an
        /// 8-byte key followed by DES ciphertext, with bit 2 marking deflate-compressed data. The
        /// lock serialises use of the shared static buffers.
        /// </summary>
        internal static byte[] DecodeStream(Stream inStream)
        {
            lock (locker) {
                Stream newStream = inStream;
                MemoryStream newTempCompStream = null;

                // ReadByte returns -1 at end of stream, which the cast turns into 255, setting
                // both flag bits.
                var flags = (byte)inStream.ReadByte();

                if ((flags & 1) != 0) {
                    DESCryptoServiceProvider cryptoProvider = new DESCryptoServiceProvider();

                    byte[] IV = new byte[8];
                    int IVread = inStream.Read(IV, 0, 8);
                    cryptoProvider.IV = IV;

                    byte[] key = new byte[8];
                    int KEYread = inStream.Read(key, 0, 8);
                    var keyAllZeros = true;
                    foreach (byte theByte in key) {
                        if (theByte != 0x00) {
                            keyAllZeros = false;
                            break;
                        }

                    }
                    // An all-zero key field is replaced by the executing assembly's public key
                    // token.
                    if (keyAllZeros) {
                        key = Assembly.GetExecutingAssembly().GetName().GetPublicKeyToken();
                    }
                    cryptoProvider.Key = key;

                    // Set the decryption method
                    ICryptoTransform ICT = cryptoProvider.CreateDecryptor();

                    int InputBlockSize = ICT.InputBlockSize;
                    int OutputBlockSize = ICT.OutputBlockSize;

                    // empty output buffer
                    byte[] output = new byte[ICT.OutputBlockSize];
                    byte[] input = new byte[ICT.InputBlockSize];

                    // Sized from the first input only; later, larger inputs make the MemoryStream
                    // grow as needed.
                    if (encryptionStream == null) {
                        if (encryptInitialCapacity == int.MaxValue) {
                            encryptionStream = new MemoryStream((int)inStream.Length);
                        } else {
                            encryptionStream = new MemoryStream(encryptInitialCapacity);
                        }
                    }
                    encryptionStream.SetLength(0);

                    int pos = (int)inStream.Position;
                    // Stops while more than one block remains, so TransformFinalBlock gets the
                    // last block and can strip padding. Example: 8-byte blocks, pos 17 after the
                    // header, length 41: the loop decrypts two blocks and leaves 33..40 for the
                    // final call. TransformBlock's count can be below a block because the
                    // decryptor may hold back a block until padding is known.
                    while (pos + InputBlockSize < inStream.Length) {
                        int bytesRead = inStream.Read(input, 0, InputBlockSize);

                        int count = ICT.TransformBlock(input, 0, InputBlockSize, output, 0);
                        encryptionStream.Write(output, 0, count);

                        pos = pos + InputBlockSize;
                    }

                    int bytesReadEnd = inStream.Read(input, 0, (int)(inStream.Length - pos));

                    byte[] convertedBytes = ICT.TransformFinalBlock(input, 0, (int)(inStream.Length - pos));
                    encryptionStream.Write(convertedBytes, 0, convertedBytes.Length);

                    newStream = encryptionStream;
                    // Rewound so the decompression step reads the plaintext from its start.
                    newStream.Position = 0;
                    newTempCompStream = encryptionStream;
                }

                // Decompresses either the original stream, positioned after the flag byte, or the
                // decrypted buffer.
                if ((flags & 2) != 0) {
                    // wrap the possibly encrypted stream with a deflate
                    // decompressor
                    try {
                        if (decompressionStream == null) {
                            if (compressInitialCapacity == int.MinValue) {
                                // Initial capacity is twice the compressed length, so moderately
                                // expanding payloads avoid early reallocation.
                                decompressionStream = new MemoryStream((int)newStream.Length * 2);
                            } else {
                                decompressionStream = new MemoryStream(compressInitialCapacity);
                            }
                        }
                        decompressionStream.SetLength(0);

                        var ivStream = new DeflateStream(newStream, CompressionMode.Decompress);

                        var sizeUsed = 1000;
                        byte[] convertedBytes = new byte[sizeUsed];
                        int kache;

                        // Ends at the first read that returns fewer bytes than the 1000-byte
                        // buffer holds.
                        do {
                            kache = ivStream.Read(convertedBytes, 0, sizeUsed);
                            if (kache > 0) decompressionStream.Write(convertedBytes, 0, kache);
                        } while (kache >= sizeUsed);

                        // Set only after the whole read loop succeeds; on an exception the
                        // previous result (decrypted buffer or null) is kept, so the data passes
                        // through undecompressed.
                        newTempCompStream = decompressionStream;
                    } catch (Exception) {
                        // This is the condition where we are decompressing
                        // a packet that was not compressed.
                    }
                }

                byte[] correctStream;

                if (newTempCompStream != null) {
                    correctStream = newTempCompStream.ToArray();
                } else {
                    // Neither flag produced a buffer: returns the remaining bytes after the flag
                    // byte unchanged.
                    var thebyteArray = new byte[inStream.Length - inStream.Position];
                    int theTotalBytes = inStream.Read(thebyteArray, 0, thebyteArray.Length);

                    correctStream = thebyteArray;
                }

                return correctStream;
            }
        }
    }


    /// <summary>
    /// This class provides methods to work with network
    /// information
    /// </summary>
    [MarkerAttribute]
    public static class IpRangeUtils
    {
        /// <summary>
        /// This method returns a string that represents the
        /// valid host range in an address space that is defined by
        /// the passed in ip address and subnet mask
        /// </summary>
        [MarkerAttribute]
        public static string ToIpRangeString(IPAddress ipAddress, IPAddress subnetMask)
        {
            if (ipAddress == null) {
                throw new ArgumentNullException("ipAddress");
            }

            if (subnetMask == null) {
                throw new ArgumentNullException("subnetMask");
            }

            int ip = ActiveDirectoryHelper.IpToInt32(ipAddress.ToString());
            int mask = ActiveDirectoryHelper.IpToInt32(subnetMask.ToString());

            if (ip == 0 || mask == 0) {
                throw new ArgumentException("ipAddress or subnetMask was not a v4 IP address");
            }

            int startIp = ip & mask;
            int endIp = (ip & mask) + ~mask;

            if (startIp > endIp) throw new Exception("The startIp was greater than endIp, and this is not supposed to happen");

            return ActiveDirectoryHelper.Int32ToIp(startIp, true) + " - " + ActiveDirectoryHelper.Int32ToIp(endIp, true);
        }


        /// <summary>
        /// Get the ORed ip address of the ipaddress and the mask
        /// </summary>
        [MarkerAttribute]
        public static IPAddress ComputeBroadcastAddress(IPAddress ipAddress, IPAddress subnetMask)
        {
            var ipAdressBytes = ipAddress.GetAddressBytes();
            var subnetMaskBytes = subnetMask.GetAddressBytes();

            if (ipAdressBytes.Length != subnetMaskBytes.Length) {
                return null;
            }

            var broadcastAddress = new byte[ipAdressBytes.Length];
            for (int i = 0; i < broadcastAddress.Length; i++) {
                broadcastAddress[i] = (byte)(ipAdressBytes[i] | (subnetMaskBytes[i] ^ 255));
            }

            return new IPAddress(broadcastAddress);
        }


        /// <summary>
        /// This method returns address of the network       
        /// </summary>
        [MarkerAttribute]
        public static IPAddress BitwiseAnd(IPAddress ipAddress, IPAddress subnetMask)
        {
            var ipAdressBytes = ipAddress.GetAddressBytes();
            var subnetMaskBytes = subnetMask.GetAddressBytes();

            if (ipAdressBytes.Length != subnetMaskBytes.Length)
                return null;

            var networkAddress = new byte[ipAdressBytes.Length];
            for (int i = 0; i < networkAddress.Length; i++) {
                networkAddress[i] = (byte)(ipAdressBytes[i] & subnetMaskBytes[i]);
            }

            return new IPAddress(networkAddress);
        }


        /// <summary>
        /// This method checks whether target ip address is in the same network with ipaddress or not
        /// </summary>
        [MarkerAttribute]
        public static bool IsInSameNetwork(IPAddress ipAddress, IPAddress targetIpAddress, IPAddress subnetMask)
        {
            if (ipAddress == null || targetIpAddress == null || subnetMask == null) {
                return false;
            }

            var ip1 = IpRangeUtils.BitwiseAnd(ipAddress, subnetMask);
            var ip2 = IpRangeUtils.BitwiseAnd(targetIpAddress, subnetMask);

            return ip1.Equals(ip2);
        }
    }
}
