/*
 * Message type created by MessageFactory for MessageType.Code2; it only hands the header to
 * DnsRecord.
 */
namespace App
{
    public sealed class AckMessage : DnsRecord
    {
        internal AckMessage(MessageHeader r) : base(r) { }
    }
}
