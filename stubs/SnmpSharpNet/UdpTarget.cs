// Stands for SnmpSharpNet's IAgentParameters, AgentParameters and UdpTarget: sends a v1/v2c
// request over UDP to one agent and waits for the matching response, with a timeout (ms) and retries.
using System;
using System.Net;
using System.Net.Sockets;
using System.Threading;

namespace SnmpSharpNet
{
    public interface IAgentParameters
    {
        SnmpVersion Version { get; }
    }

    public class AgentParameters : IAgentParameters
    {
        public SnmpVersion Version { get; }
        public OctetString Community { get; }
        public bool DisableReplySourceCheck { get; }

        public AgentParameters(SnmpVersion version, OctetString community, bool disableReplySourceCheck)
        {
            Version = version;
            Community = community;
            DisableReplySourceCheck = disableReplySourceCheck;
        }
    }

    /// <summary>What the target tells its log: a lost attempt, Important once every retry is spent.</summary>
    public class TargetLogEntry
    {
        public bool Important { get; }
        public string Message { get; }

        public TargetLogEntry(bool important, string message) { Important = important; Message = message; }
    }

    public class UdpTarget
    {
        private static int requestId = Environment.TickCount & 0x3FFFFFFF;
        private readonly IPEndPoint agent;
        private readonly int retry;
        private readonly Action<TargetLogEntry> log;
        private Socket socket = new Socket(AddressFamily.InterNetwork, SocketType.Dgram, ProtocolType.Udp);

        public int Timeout { get; set; }

        public UdpTarget(IPAddress address, int port, int timeout, int retry, Action<TargetLogEntry> log = null)
        {
            agent = new IPEndPoint(address, port);
            Timeout = timeout;
            this.retry = retry;
            this.log = log;
            socket.Bind(new IPEndPoint(IPAddress.Any, 0));
        }

        /// <summary>Sends pdu and returns the agent's response; throws when none comes after every retry.</summary>
        public SnmpPacket Request(Pdu pdu, IAgentParameters parameters)
        {
            var p = parameters as AgentParameters;
            if (p == null) throw new NotSupportedException(SnmpV3Packet.NotAvailable);
            if (p.Version == SnmpVersion.Ver1 && pdu.Type == PduType.GetBulk) throw new Exception("SNMP: GetBulk is no SNMPv1 request");
            Func<SnmpPacket> create = () => p.Version == SnmpVersion.Ver1 ? (SnmpPacket)new SnmpV1Packet() : new SnmpV2Packet();
            SnmpPacket request = create();
            request.Community = p.Community;
            request.Pdu = pdu;
            pdu.RequestId = Interlocked.Increment(ref requestId) & 0x7FFFFFFF;
            byte[] data = request.Encode();
            var buffer = new byte[65536];

            for (int attempt = 0; attempt <= retry; attempt++)
            {
                socket.SendTo(data, agent);
                DateTime deadline = DateTime.Now.AddMilliseconds(Timeout);
                for (int left = Timeout; left > 0; left = (int)(deadline - DateTime.Now).TotalMilliseconds)
                {
                    socket.ReceiveTimeout = left;
                    EndPoint from = new IPEndPoint(IPAddress.Any, 0);
                    int n;
                    try { n = socket.ReceiveFrom(buffer, ref from); }
                    catch (SocketException) { break; }
                    if (!p.DisableReplySourceCheck && !((IPEndPoint)from).Address.Equals(agent.Address)) continue;
                    SnmpPacket response = create();
                    try { response.SetBuffer(buffer, n); }
                    catch (Exception) { continue; }
                    if (response.Pdu.RequestId == pdu.RequestId) return response;
                }
                log?.Invoke(new TargetLogEntry(attempt == retry, string.Format("SNMP: no response from {0} within {1} ms (attempt {2} of {3})", agent, Timeout, attempt + 1, retry + 1)));
            }
            throw new TimeoutException(string.Format("SNMP: no response from {0}", agent));
        }

        public void Close()
        {
            socket?.Close();
            socket = null;
        }
    }
}
