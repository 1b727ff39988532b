/*
 * Message type created by MessageFactory for MessageType.Code7; it only hands the header to
 * DnsRecord.
 */
namespace App
{
    public sealed class HeartbeatMessage : DnsRecord
    {
        internal HeartbeatMessage(MessageHeader r) : base(r) { }
    }
}
