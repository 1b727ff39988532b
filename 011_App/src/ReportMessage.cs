/*
 * Message type created by MessageFactory for MessageType.Code9; it only hands the header to
 * DnsRecord.
 */
namespace App
{
    public sealed class ReportMessage : DnsRecord
    {
        internal ReportMessage(MessageHeader r) : base(r) { }
    }
}
