/*
 * Message type created by MessageFactory for MessageType.Code8; it only hands the header to
 * DnsRecord.
 */
namespace App
{
    public sealed class AlarmMessage : DnsRecord
    {
        internal AlarmMessage(MessageHeader r) : base(r) { }
    }
}
