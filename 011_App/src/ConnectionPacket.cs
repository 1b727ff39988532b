using System;
using System.IO;
using System.Net;
using System.Text;
using System.Collections.Generic;
using System.Net.NetworkInformation;
using System.Net.Sockets;

namespace App
{
	/// <summary>
	///		Start Of Authority Record (RFC 1035).  See RFC 1035 at http://www.ietf.org/rfc/rfc1035.txt
	///		for details on the fields in this record.
	/// </summary>
	public sealed class ConnectionPacket
		: DnsRecord
	{
		#region Private variables
		private string nameServer;
		private string mailbox;
		private UInt32 serialNumber;
		private UInt32 refreshInterval;
		private UInt32 retryInterval;
		private UInt32 expireLimit;
		private int minimumTtl;
		#endregion Private variables

		internal ConnectionPacket(MessageHeader header)
			: base(header) {

			return;
		}

		#region Properties
		/// <summary>
		/// Name server (primary DNS server).
		/// </summary>
		public string NameServer
		{
			get { return this.nameServer; }
		}
	
		/// <summary>
		/// Read mailbox of the person (email address) who controls this zone.
		/// </summary>
		/// <example>
		///		administrator.somewhere.com would be administrator@somewhere.com
		/// </example>
		public string Mailbox
		{
			get { return this.mailbox; }
		}

		/// <summary>
		/// Version number of zone file.
		/// </summary>
		public UInt32 SerialNumber
		{
			get { return this.serialNumber; }
		}

		/// <summary>
		/// Seconds to wait before refreshing the SOA record (recomended to be low for dynamic DNS).
		/// </summary>
		/// <remarks>
		///		<para>
		///		The interval at which a slave server should request a copy of this zone from the
		///		master server to refresh its own copy.
		///		</para>
		/// </remarks>
		public UInt32 RefreshInterval
		{
			get { return this.refreshInterval; }
		}

		/// <summary>
		/// Seconds to wait before retrying a refresh of the SOA record (recomended to be low for dynamic DNS).
		/// </summary>
		public UInt32 RetryInterval
		{
			get { return this.retryInterval; }
		}

		/// <summary>
		/// Seconds before this zone record expires (Since 2003 recomended minimum is 2 hours or 7200 seconds).
		/// </summary>
		public UInt32 ExpireLimit
		{
			get { return this.expireLimit; }
		}

		/// <summary>
		/// Seconds to obey in caching during Negative Results - A requested RR not found response (since RFC 2308)
		/// </summary>
		public int MinimumTtl
		{
			get { return this.minimumTtl; }
		}
		#endregion Properties

		/// <summary>
		/// Fields are read in fixed order: name server name, mailbox name, then five 4-byte
		/// big-endian values; the stream must sit at the start of the record data.
		/// </summary>
		public override void ReadFrom(ref MemoryStream ms)
		{
			byte[] bytes = null;

			StringBuilder outputString = new StringBuilder();

			// Set private variables
			nameServer = DnsRecord.ReadName(ref ms);
			outputString.Append("DNS Name Server: ");
			outputString.Append(nameServer);
			outputString.Append("\r\n");


			mailbox = DnsRecord.ReadName(ref ms);
			outputString.Append("Email Address: ");
			outputString.Append(mailbox);
			outputString.Append("\r\n");

			// Serial Number (4 byte, Host Oriented Bit Order)
			bytes = new byte[4];
			// The count from Read is not checked, so a short stream leaves trailing zero bytes in
			// the array and the value comes out scaled.
			ms.Read(bytes, 0, 4);
			// The four bytes are in network (big-endian) order, so NetworkToHostOrder swaps them
			// on little-endian hosts; bytes 00 00 01 2C give 300.
			serialNumber = (uint)IPAddress.NetworkToHostOrder(BitConverter.ToInt32(bytes, 0));
			outputString.Append("Serial Number: ");
			outputString.Append(serialNumber);
			outputString.Append("\r\n");

			// Refresh interval (4 byte, Host Oriented Bit Order)
			bytes = new byte[4];
			ms.Read(bytes, 0, 4);
			refreshInterval = (uint) IPAddress.NetworkToHostOrder(BitConverter.ToInt32(bytes, 0));
			outputString.Append("Referesh Interval: ");
			outputString.Append(refreshInterval);
			outputString.Append("\r\n");

			// Retry interval (4 byte, Host Oriented Bit Order)
			bytes = new byte[4];
			ms.Read(bytes, 0, 4);
			retryInterval = (uint)IPAddress.NetworkToHostOrder(BitConverter.ToInt32(bytes, 0));
			outputString.Append("Retry Interval: ");
			outputString.Append(retryInterval);
			outputString.Append("\r\n");

			// Expire limit (4 byte, Host Oriented Bit Order)
			bytes = new byte[4];
			ms.Read(bytes, 0, 4);
			expireLimit = (uint)IPAddress.NetworkToHostOrder(BitConverter.ToInt32(bytes, 0));
			outputString.Append("Expire Limit: ");
			outputString.Append(expireLimit);
			outputString.Append("\r\n");

			// Minimum (negative results) time to live (4 byte, Host Oriented Bit Order)
			bytes = new byte[4];
			ms.Read(bytes, 0, 4);
			// Unlike the four fields above this one stays signed, so a wire value of 0x80000000 or
			// more reads as negative.
			minimumTtl = IPAddress.NetworkToHostOrder(BitConverter.ToInt32(bytes, 0));
			outputString.Append("Minimum TTL (negative results): ");
			outputString.Append(minimumTtl);
			outputString.Append("\r\n");

			// Set Base Variables to be used as properties
			text = outputString.ToString();
		}
	}

	/// <summary>
	///		Service locator (RFC '2782').  See RFC '2782' at http://www.ietf.org/rfc/rfc2782.txt
	///		for details on the fields in this record.
	/// </summary>
	public sealed class EndpointPacket
		: DnsRecord
	{
		private UInt16 priority;
		private UInt16 weight;
		private UInt16 port;
		private string target;

		internal EndpointPacket(MessageHeader header)
			: base(header) {

			return;
		}

		/// <summary>
		///		Priority of this target. A client MUST attempt to contact the target host with the
		///		lowest-numbered priority it can reach;
		/// </summary>
		public UInt16 Priority
		{
			get { return this.priority; }
		}

		/// <summary>
		///		A server selection mechanism. The weight field specifies a relative weight for entries with the
		///		same priority.
		/// </summary>
		public UInt16 Weight
		{
			get { return this.weight; }
		}

		/// <summary>
		///		The port on this target host of this service.
		/// </summary>
		public UInt16 Port
		{
			get { return this.port; }
		}

		/// <summary>
		///		The domain name of the target host.
		/// </summary>
		public string Target
		{
			get { return this.target; }
		}

		/// <summary>
		/// Reads three 2-byte big-endian values, then a name; the order matches the service locator
		/// layout of priority, weight, port, target.
		/// </summary>
		public override void ReadFrom(ref MemoryStream ms)
		{
			byte[] bytes = new byte[2];
			ms.Read(bytes, 0, 2);
			// The cast to Int16 picks the 16-bit overload of NetworkToHostOrder; the cast back to
			// UInt16 keeps values above 32767, so bytes 01 BB give 443.
			priority = (UInt16) IPAddress.NetworkToHostOrder((Int16)BitConverter.ToUInt16(bytes, 0));

			bytes = new byte[2];
			ms.Read(bytes, 0, 2);
			weight = (UInt16) IPAddress.NetworkToHostOrder((Int16)BitConverter.ToUInt16(bytes, 0));

			bytes = new byte[2];
			ms.Read(bytes, 0, 2);
			port = (UInt16) IPAddress.NetworkToHostOrder((Int16)BitConverter.ToUInt16(bytes, 0));

			target = DnsRecord.ReadName(ref ms);

			text =
				"Priority: " + priority.ToString() +
				", Weight: " + weight.ToString() +
				", Port: " + port.ToString() +
				", Target Host: " + target + "\r\n";
		}
	}

	public sealed class NamePacket
		: DnsRecord
	{
		private string name;

		internal NamePacket(MessageHeader header)
			: base(header) {

			return;
		}

		public string Name
		{
			get { return this.name; }
		}

		public override void ReadFrom(ref MemoryStream ms)
		{
			// ReadString on the base reads the record data as text; the summary is a resource
			// prefix followed by that value.
			this.name = ReadString(ref ms);
			this.text = ResourceStrings.ReadString(1452) + this.name;
		}
	}

	/// <summary>
	///		Data Resource Record
	/// </summary>
	internal class PrintableDataPacket : DnsRecord
	{
		public PrintableDataPacket(MessageHeader header)
			: base(header) {
			return;
		}

		/// <summary>
		/// Exactly Header.DataLength single bytes are consumed whatever their content.
		/// </summary>
		public override void ReadFrom(ref MemoryStream ms)
		{
			// Setup as string
			StringBuilder strOutput = new StringBuilder((int) Header.DataLength);
			byte[] bytes = new byte[1];
			for(int i=0;i<Header.DataLength;i++)
			{
				ms.Read(bytes, 0, 1);
				
				// Replace chars not visible
				if(bytes[0]<=32 || bytes[0]>=126)
					strOutput.Append('.');
				else
					strOutput.Append(Encoding.ASCII.GetString(bytes));
			}
			
			// Set private variables
			text = strOutput.ToString();

			// Setup output
			label = ResourceStrings.ReadString(1465) + Header.Kind + ResourceStrings.ReadString(1476);
		}
	}

	/// <summary>
	///		Well Known Service record  (RFC 1035).  See RFC 1035 at http://www.ietf.org/rfc/rfc1035.txt 
	///		for details on the fields in this record.
	/// </summary>
	public sealed class RoutePacket
		: DnsRecord
	{
		#region Private variables
		private ProtocolType protocol;
		private IPAddress address;
		private short[] openPorts;
		#endregion Private variables

		internal RoutePacket(MessageHeader header)
			: base(header) {

			return;
		}

		/// <summary>
		/// Type of supported procotol.  See RFC 1700 for list ofprocotols.
		/// </summary>
		public ProtocolType Protocol
		{
			get { return this.protocol; }
			set { this.protocol = value; }
		}

		/// <summary>
		/// IP Address this service is supported.
		/// </summary>
		public IPAddress Address
		{
			get { return this.address; }
			set { this.address = value; }
		}

		/// <summary>
		/// Array of ports for service on the IP address proctocol combination.
		/// </summary>
		public short[] OpenPorts
		{
			get { return this.openPorts; }
			set { this.openPorts = value; }
		}

		public override void ReadFrom(ref MemoryStream ms)
		{
			// Data length minus 4 address bytes minus 1 protocol byte leaves the port bitmap;
			// Math.Max keeps a short record from giving a negative array size.
			int intBitmapSize = Math.Max(0, Header.DataLength - 4 - 1);

			byte[] bytes = new byte[4];
			byte[] bitmap = new byte[intBitmapSize];

			// Get Internet Service IP Address
			ms.Read(bytes, 0, 4);
			// IPAddress built from a 4-byte array gives an IPv4 address in the same byte order as
			// the wire.
			this.address = new IPAddress(bytes);

			// Get Protocol
			this.protocol = (ProtocolType) ms.ReadByte();

			// Get Service Ports
			ms.Read(bitmap, 0, bitmap.Length);
			this.openPorts = ParsePorts(bitmap);

			// Set Base Variables to be used as properties
			this.text = this.protocol + ": Service at [" + PacketFormatter.FormatPorts(this.openPorts, this.protocol);
		}


		/// <summary>
		/// Parses ports from bitmap. The first bit (most significant bit of the first byte) is port 0
		/// </summary>
		/// <param name="portBitmap"></param>
		/// <returns></returns>
		private short[] ParsePorts(byte[] portBitmap)
		{
			short[] intPorts = new short[portBitmap.Length * 8];

			int ports = 0;
			for(int i=0, j;i<portBitmap.Length;i++)
			{
				byte bitmap = portBitmap[i];
				j = 0;
				// x only counts eight passes, 7 down to 0, and stops when the byte wraps to 0xff.
				for(byte x=7;x!=0xff;x--,j++)
				{
					int port = i*8 + j;

					if((bitmap&0x80)==0x80)
					{
						// Ports are stored as short; with a bitmap over 4095 bytes port numbers
						// pass 32767 and wrap negative.
						intPorts[ports]=(Int16)port;
						ports++;
					}
					// The shift comes after the test, so the first test sees bit 7 of the byte.
					bitmap <<= 1;
				}
			}

			// The working array is sized for every bit set; the result is cut down to the ports
			// actually found.
			short[] _iPorts = new short[ports];
			Array.Copy(intPorts, 0, _iPorts, 0, ports);

			return _iPorts;
		}
	}

	/// <summary>
	///		Text Record (TXT)
	/// </summary>
	public sealed class TitlePacket : DnsRecord
	{
		#region Private variables
		private string title;
		#endregion Private variables

		internal TitlePacket(MessageHeader header)
			: base(header) {
			return;
		}

		#region Properties
		/// <summary>
		/// Gets the text data.
		/// </summary>
		public string Title
		{
			get { return this.title; }
		}
		#endregion Properties

		/// <summary>
		/// Retrieves data from a datagram.
		/// </summary>
		/// <param name="ms">Reference to a memory stream whose position points to the text record RDATA
		/// section.</param>
		public override void ReadFrom(ref MemoryStream ms)
		{
			this.title = ReadString(ref ms);
			this.text = "Text: " + this.title;
		}

	}

	/// <summary>
	/// Helpers for formatting service ports and listing DNS server addresses.
	/// </summary>
	public class PacketFormatter
	{
		/// <summary>
		/// Instantiates a new instance of <see cref="PacketFormatter"/>.
		/// </summary>
		public PacketFormatter() {
		}

		/// <summary>
		/// Formats ports into list of comma seperated ports.
		/// </summary>
		/// <param name="ports"></param>
		/// <param name="protocol"></param>
		/// <returns></returns>
		public static string FormatPorts(short[] ports, ProtocolType protocol)
		{
			StringBuilder builder = new StringBuilder();

			// Each port is followed by ", " and the last separator is removed, so an empty array
			// gives an empty string.
			for(int i=0;i<ports.Length;i++)
			{
				builder.Append(FormatPort(ports[i], protocol));
				builder.Append(", ");
			}

			// Trim last 2 chars
			if(builder.Length>=2)
				builder.Remove(builder.Length-2,2);

			return builder.ToString();
		}



		/// <summary>
		/// Formats a port with its well known name.
		/// </summary>
		/// <param name="port"></param>
		/// <param name="protocol"></param>
		/// <returns></returns>
		public static string FormatPort(short port, ProtocolType protocol)
		{
			StringBuilder builder = new StringBuilder();

			switch(protocol)
			{
				case ProtocolType.Tcp:
				{
					// TCP ports print through ResultCode and UDP ports through ServicePort; a
					// value with no enum name prints as its number, giving "80 (80)".
					ResultCode name = (ResultCode)port;
					builder.Append(name); 
					builder.Append(" (");
					builder.Append(port);
					builder.Append(")");
					break;
				}
				case ProtocolType.Udp:
				{
					ServicePort name = (ServicePort)port;
					builder.Append(name); 
					builder.Append(" (");
					builder.Append(port);
					builder.Append(")");
					break;
				}
				default:
				{
					// Other protocols get no name, so the text starts with a space, as in " (7)".
					builder.Append(" (");
					builder.Append(port);
					builder.Append(")");
					break;
				}
			}

			return builder.ToString();
		}


		/// <summary>
		/// Gets a <see cref="System.Collections.Generic.List{T}"/> of <see cref="System.Net.IPAddress"/>
		/// </summary>
		/// <returns></returns>
		public static List<IPAddress> GetDnsAddresses()
		{
			List<IPAddress> ips = new List<IPAddress>();

			NetworkInterface[] all = NetworkInterface.GetAllNetworkInterfaces();
			foreach(NetworkInterface netInterface in all)
			{
				// Adapters that are down, report no speed, or are loopback or tunnel are skipped,
				// so only live physical-style links add servers.
				if(netInterface.OperationalStatus!=OperationalStatus.Up
					|| netInterface.Speed<=0
					|| netInterface.NetworkInterfaceType==NetworkInterfaceType.Loopback
					|| netInterface.NetworkInterfaceType==NetworkInterfaceType.Tunnel)
				{
					continue;
				}

				// Addresses are added as listed per adapter with no removal of duplicates, so a
				// server set on two adapters appears twice.
				foreach(IPAddress address in netInterface.GetIPProperties().DnsAddresses)
				{
					ips.Add( address );
				}
			}

			// The list is empty, never null, when no adapter qualifies.
			return ips;
		}
	}
}
