/*
 * Builds DNS request packets, sends them over UDP and parses the replies into header fields, a
 * question and resource-record arrays. DnsQuery.SendQuery runs the whole trip:
 * CreateRequestPayload stores the query type and class, then encodes the header, the name (via
 * ExtractProverbialIPAddressBytes) and the type and class. It then resolves the server, exchanges
 * one datagram and hands the reply bytes to a new DnsResponse. ParseResponse reads the header, the
 * question and every record in wire order from one stream, delegating each record to
 * MessageFactory.ReadMessage. Both classes share the protected header fields of DnsHeader, which
 * each side fills in before use.
 */
using System;
using System.Text;
using System.IO;
using System.Net;
using System.Net.Sockets;
using System.Security;
using System.Security.Permissions;
using System.Diagnostics;
using System.Security.Cryptography;
using System.IO.Compression; 

namespace App{
    #region Class DnsHeader
    
    /// <summary>
    /// Abstract base holding the header and question values shared by requests and replies.
    /// DnsQuery fills them from defaults and parameters, and DnsResponse fills them from received
    /// bytes. Only the three question values can be set from outside.
    /// </summary>
    public abstract class DnsHeader {

        //***************** Field Section ********************************
        //Header Section variables
        protected ushort id;  
        /// <summary>
        /// The whole 16-bit flags word. A query builds it by OR-ing messageType, opCode and
        /// headerFlags, and a response splits it back into those fields plus responseCode by
        /// masking.
        /// </summary>
        protected ushort rawFlags; 
        protected ControlFlags messageType;
        protected ExtendedFlags opCode;
        protected OptionFlags headerFlags;
        protected OptionMask responseCode;
        protected ushort questionCount;
        protected ushort answerCount;
        protected ushort authorityCount;
        protected ushort additionalCount;
        
        //Query Section variables
        protected string queryName;
        protected MessageType queryType;
        protected StatusCode queryClass;

        //***************** End Field Section ********************************
        
        
        
        //***************** Property Section ********************************
        public ushort Id{
            get{return this.id;}
        }

        public ControlFlags MessageType{
            get{return this.messageType;}
        }
        public ExtendedFlags OpCode{
            get{return this.opCode;}
        }
        public OptionFlags HeaderFlags{
            get{return this.headerFlags;}
        }
        public OptionMask ResponseCode{
            get{return this.responseCode;}
        }
            
        public ushort QuestionCount{
            get{return this.questionCount;}
        }
        public ushort AnswerCount{
            get{return this.answerCount;}
        }
        public ushort AuthorityCount{
            get{return this.authorityCount;}
        }
        public ushort AdditionalCount{
            get{return this.additionalCount;}
        }

        public string QueryName{
            get{return this.queryName;}
            set{this.queryName = value;}
        }
        public MessageType QueryType{
            get{return queryType;}
            set{queryType = value;}
        }
        public StatusCode QueryClass{
            get{return queryClass;}
            set{queryClass = value;}
        }
        //***************** End Property Section ********************************
        
    }
    #endregion
    #region Class DnsQuery
    /// <summary>
    /// Client side: builds one request from the header defaults and call parameters, sends it by
    /// UDP and returns the parsed reply.
    /// </summary>
    public class DnsQuery : DnsHeader{

        const int RDNSSOFFSET = 1;
        const int DOT_IDX = 58;
        const int TCPNOTIMPLEMENTED = 61;
        const int UNDEFINEDPROTOCOLTYPE = 144;
        const int NORESPONSEFROMTHISADDRESS = 181;

        /// <summary>
        /// Unrestricted DNS permission, demanded at the start of every SendQuery before any network
        /// work.
        /// </summary>
        private DnsPermission dnsPermission;

        int attemptCount=0;
        /// <summary>
        /// Receive timeout in milliseconds, copied onto the UDP socket before each receive;
        /// defaults to 5000.
        /// </summary>
        int recvTimeout=5000;

        /// <summary>
        /// Defaults for a new request: id 1, one question, no answer/authority/additional counts,
        /// and Flag256 as the only header flag OR-ed into the flags word.
        /// </summary>
        public DnsQuery(){
            dnsPermission = new DnsPermission(PermissionState.Unrestricted);
            id = 1;
            rawFlags = 0;
            messageType = ControlFlags.None;
            opCode = ExtendedFlags.None;
            headerFlags = OptionFlags.Flag256;
            questionCount = 1;
        }
        
        public int AttemptCount{
            get{return attemptCount;}
        }
        public int TimeoutMilliseconds{
            get{return recvTimeout;}
            set{recvTimeout = value;}
        }
        
        //Convert string of ip addr into dns length form.  Last section is \0
        byte[] ExtractProverbialIPAddressBytes(string ip_str){
            // IPv4
            //Convert to reverse ip mapping (because we are resolving an IP).
            string reversedIP_as_string = null;
            int  pos=0, start=0;
            MemoryStream names         = new MemoryStream();
            int length;

            // The name is trimmed first so that leading or trailing whitespace does not become
            // part of the first or last label.
            ip_str = ip_str.Trim();
            if(this.queryType == App.MessageType.Code12){
                IPAddress ipAddr = IPAddress.Parse(ip_str);
                char[] chDot1  = new char[] {'.'};
                string[] bytes = ip_str.Split(chDot1,4);
                reversedIP_as_string = string.Format(ResourceStrings.ReadString(RDNSSOFFSET),
                                         bytes[3],bytes[2],
                                         bytes[1],bytes[0] );
            } else {
                reversedIP_as_string = ip_str;
            }


            // Splits the name on the resource separator and writes each piece as a length byte
            // followed by its ASCII bytes. For pieces "a" and "bc" the output is
            // 1,'a',2,'b','c',0. A trailing separator ends the loop without an empty label, and an
            // empty name yields just the 0 byte.
            while (start<reversedIP_as_string.Length){
                pos = reversedIP_as_string.IndexOf(ResourceStrings.ReadString(DOT_IDX), start);
                if (pos ==-1)
                    pos = reversedIP_as_string.Length;
                // The length goes through a byte cast and is written as a single byte, so each
                // label carries a one-byte length prefix.
                length = (byte)(pos-start);
                char[] hostnames = reversedIP_as_string.Substring(start, length).ToCharArray();
                names.WriteByte((byte)length);
                names.Write(Encoding.ASCII.GetBytes(hostnames, 0, hostnames.Length), 0, hostnames.Length);
                start = pos+1;

            }
            // The zero-length terminator closes the name, as the receiver's name reader expects.
            names.WriteByte((byte)0);
            return names.ToArray();
        }
        
        /// <summary>
        /// Builds the payload before resolving the server, so a malformed name fails before any
        /// network traffic. Only Udp is handled; Tcp and any other protocol throw.
        /// </summary>
        public DnsResponse SendQuery(string target, string hostIPAddress, MessageType queryType, StatusCode queryClass, ProtocolType protocol){
            
            dnsPermission.Demand(); 
            byte[] sendBytes = CreateRequestPayload(hostIPAddress, queryType, queryClass); 

            // The server name is resolved through the system resolver, and the first listed
            // address is used on port 53. The UDP client is created for that address's family, so
            // IPv4 and IPv6 servers both work.
            IPHostEntry hostEntry   = Dns.GetHostEntry(target);
            IPAddress addr          = hostEntry.AddressList[0];
            IPEndPoint remoteEP = new IPEndPoint(addr, 53);

            byte[] recvBytes = null;
            switch(protocol){
                case ProtocolType.Tcp:
                    throw new NotImplementedException(ResourceStrings.ReadString(TCPNOTIMPLEMENTED));
                case ProtocolType.Udp:
                    UdpClient udpMessageChannel= new UdpClient(addr.AddressFamily);
                    try{
                        // The timeout must be set before Receive; otherwise Receive can block
                        // indefinitely. On timeout Receive throws, and the finally block still
                        // closes the socket.
                        udpMessageChannel.Client.ReceiveTimeout = recvTimeout;
                        udpMessageChannel.Connect(remoteEP);
                        udpMessageChannel.Send (sendBytes, sendBytes.Length);
                        recvBytes = udpMessageChannel.Receive (ref remoteEP);
                    }
                    finally{udpMessageChannel.Close();}
                    break;
                default:
                    throw new InvalidOperationException(ResourceStrings.ReadString(UNDEFINEDPROTOCOLTYPE) + protocol.ToString());
            }
                    
            // Reaching this line means Receive returned a datagram, which is then parsed by a
            // fresh DnsResponse.
            Trace.Assert(recvBytes!=null, ResourceStrings.ReadString(NORESPONSEFROMTHISADDRESS));
            DnsResponse resolved = new DnsResponse();
            resolved.ParseResponse (recvBytes);
            return resolved;
        }

        /// <summary>
        /// Serialises the request in wire order: six 16-bit header values, the encoded name, then
        /// type and class.
        /// </summary>
        private byte[] CreateRequestPayload(string ip_address, MessageType queryType, StatusCode queryClass){

            //Update DnsHeader variables from parameters.
            rawFlags = (ushort) ((ushort)this.messageType | (ushort)this.opCode | (ushort)this.headerFlags);
            // queryType must be stored before ExtractProverbialIPAddressBytes runs, because that
            // method reads the field to decide whether to reverse the address.
            this.queryType = queryType;
            this.queryClass = queryClass;
            byte [] packetID = new byte [2];
            byte [] flagBytes = new byte [2];
            byte [] qdCountBytes = new byte [2];
            byte [] anCountBytes = new byte [2];
            byte [] nsCountBytes = new byte [2];
            byte [] arCountBytes = new byte [2];
            byte [] typeBytes = new byte [2];
            byte [] classBytes = new byte [2];

            //16 bit integers in network byte order.
            packetID    = BitConverter.GetBytes ((ushort)(IPAddress.HostToNetworkOrder((int)id)>>16));
            // Each value is widened to int and byte-swapped, then shifted right by 16 to bring the
            // swapped bytes down. For id = 1 on a little-endian host, 0x00000001 becomes
            // 0x01000000, then 0x0100, and GetBytes emits 0x00, 0x01.
            flagBytes   = BitConverter.GetBytes ((ushort)(IPAddress.HostToNetworkOrder((int)rawFlags)>>16));
            qdCountBytes= BitConverter.GetBytes ((ushort)(IPAddress.HostToNetworkOrder((int)questionCount)>>16));
            anCountBytes= BitConverter.GetBytes ((ushort)(IPAddress.HostToNetworkOrder((int)answerCount)>>16));
            nsCountBytes= BitConverter.GetBytes ((ushort)(IPAddress.HostToNetworkOrder((int)authorityCount)>>16));
            arCountBytes= BitConverter.GetBytes ((ushort)(IPAddress.HostToNetworkOrder((int)additionalCount)>>16));
            typeBytes   = BitConverter.GetBytes ((ushort)(IPAddress.HostToNetworkOrder((int)(ushort)this.queryType)>>16));
            // The class is narrowed to its low byte before encoding, so the high byte written for
            // it is always zero.
            classBytes  = BitConverter.GetBytes ((ushort)(IPAddress.HostToNetworkOrder((int)(byte)this.queryClass)>>16));
            //Convert the hostname part of the dns request to length-prefixed ASCII labels ending in \0. 
            byte[] hostNameBytes= ExtractProverbialIPAddressBytes(ip_address);
            
            //Put request headers into byte array.
            MemoryStream requestStream = new MemoryStream();
            // The header order here (id, flags, then the question, answer, authority and
            // additional counts) must match the order in which ParseResponse reads them back.
            requestStream.Write (packetID, 0, packetID.Length);
            requestStream.Write (flagBytes, 0, flagBytes.Length); 
            requestStream.Write (qdCountBytes, 0, qdCountBytes.Length); 
            requestStream.Write (anCountBytes, 0, anCountBytes.Length); 
            requestStream.Write (nsCountBytes, 0, nsCountBytes.Length);
            requestStream.Write (arCountBytes, 0, arCountBytes.Length); 

            //Append hostname and return Query Request packet. 
            requestStream.Write (hostNameBytes, 0, hostNameBytes.Length); 
            requestStream.Write (typeBytes, 0, typeBytes.Length); 
            requestStream.Write (classBytes, 0, classBytes.Length); 

            //return byte array.
            return requestStream.ToArray();
        }

    }
    #endregion
    #region Class DnsResponse
    /// <summary>
    /// Reply side: filled only by ParseResponse, which SendQuery calls on the received bytes.
    /// </summary>
    public class DnsResponse : DnsHeader{
        /// <summary>
        /// Starts as a default DnsQuery and is replaced by the question read from the reply.
        /// </summary>
        DnsQuery query = new DnsQuery();
        int bytesreceived=0;
        IPacket[] answersRRecs;
        IPacket[] nameServersRRecs;
        IPacket[] additionalRecordsRRecs;

        public DnsQuery Query{
            get{return query;}
        }
        public int PacketLength{
            get{return bytesreceived;}
        }
        public IPacket[] Answers{
            get{return answersRRecs;} 
        }
        public IPacket[] Authorities{
            get{return nameServersRRecs;}    
        }
        public IPacket[] Additionals{
            get{return additionalRecordsRRecs;}    
        }

        /// <summary>
        /// Reads the question name starting at the stream's current position. The stream is passed
        /// by reference, so it is left just past the name, where the type bytes begin.
        /// </summary>
        DnsQuery CreateQuestion (ref MemoryStream stream){
            DnsQuery quest = new DnsQuery();
            quest.QueryName = DnsRecord.ReadName(ref stream);
            return quest;
        }

        internal void ParseResponse (byte[] responsePayload){            
            MemoryStream stream = new MemoryStream(responsePayload);

            byte[] idBytes      = new byte[2];
            byte[] flagBytes    = new byte[2];
            byte[] qdCountBytes = new byte[2];
            byte[] anCountBytes = new byte[2];
            byte[] nsCountBytes = new byte[2];
            byte[] arCountBytes = new byte[2];
            byte[] typeBytes    = new byte[2];
            byte[] classBytes   = new byte[2];
            
            // Records the full datagram size before parsing; this is the value PacketLength
            // exposes.
            bytesreceived = responsePayload.Length;
            stream.Read (idBytes, 0, 2);
            stream.Read (flagBytes, 0, 2);
            stream.Read (qdCountBytes, 0, 2);
            stream.Read (anCountBytes, 0, 2);
            stream.Read (nsCountBytes, 0, 2);
            stream.Read (arCountBytes, 0, 2);

            // The 16-bit values are reinterpreted as short so NetworkToHostOrder swaps them back
            // to host order, then cast to ushort again; wire bytes 0x00,0x01 give id 1.
            id       = (ushort)IPAddress.NetworkToHostOrder ((short)(BitConverter.ToUInt16 (idBytes, 0)));
            rawFlags = (ushort)IPAddress.NetworkToHostOrder ((short)(BitConverter.ToUInt16 (flagBytes, 0)));
            // The masks are applied without shifting, so each enum value keeps its original bit
            // position in the flags word.
            messageType  = (ControlFlags)(rawFlags & (ushort)HeaderMask.MessageType);
            opCode       = (ExtendedFlags)(rawFlags & (ushort)HeaderMask.OpCode);
            headerFlags  = (OptionFlags)(rawFlags & (ushort)HeaderMask.HeaderFlags);
            responseCode = (OptionMask)(rawFlags & (ushort)HeaderMask.ResponseCode);
            questionCount = (ushort)IPAddress.NetworkToHostOrder ((short)(BitConverter.ToUInt16 (qdCountBytes, 0)));
            
            answerCount     = (ushort)IPAddress.NetworkToHostOrder (BitConverter.ToInt16 (anCountBytes, 0));
            authorityCount  = (ushort)IPAddress.NetworkToHostOrder (BitConverter.ToInt16 (nsCountBytes, 0));
            additionalCount = (ushort)IPAddress.NetworkToHostOrder (BitConverter.ToInt16 (arCountBytes, 0));

            // Arrays are sized from the counts in the header; a count of zero gives an empty array
            // rather than null.
            answersRRecs= new DnsRecord[answerCount];
            nameServersRRecs= new DnsRecord[authorityCount];
            additionalRecordsRRecs= new  DnsRecord[additionalCount];
            
            // The question name, type and class must be consumed before the records, because the
            // stream is read strictly in sequence. The type and class are stored on the response
            // itself, not on the returned query object.
            query = CreateQuestion(ref stream);
            stream.Read (typeBytes, 0, 2);
            stream.Read (classBytes, 0, 2);
            queryType  = (MessageType)(uint)IPAddress.NetworkToHostOrder (BitConverter.ToInt16 (typeBytes, 0));
            queryClass = (StatusCode)(byte)IPAddress.NetworkToHostOrder (BitConverter.ToInt16 (classBytes, 0));
            
            // Each ReadMessage call advances the shared stream, so answers, authorities and
            // additionals must be read in this order and in the numbers the header gives.
            for(int i=0; i<answerCount; i++)
                answersRRecs[i]= MessageFactory.ReadMessage(ref stream);
            
            for (int i = 0; i<authorityCount; i++) nameServersRRecs[i] = MessageFactory.ReadMessage(ref stream);
            for (int i = 0; i<additionalCount; i++) additionalRecordsRRecs[i] = MessageFactory.ReadMessage(ref stream);
        }
    }
    #endregion

}
