/*
 * Message type created by MessageFactory for MessageType.Code12; it only hands the header to
 * DnsRecord.
 */
namespace App
{
    public sealed class ErrorMessage : DnsRecord
    {
        internal ErrorMessage(MessageHeader r) : base(r) { }
    }
}
