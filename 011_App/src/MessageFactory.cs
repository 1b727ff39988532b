/*
 * Turns a stream positioned at the start of a message into a typed packet object in two phases.
 * First a MessageHeader is parsed, which moves the stream past the header; its Kind then selects
 * which concrete record class to build. The chosen record keeps the header through its constructor
 * and then parses its own body from the same stream, continuing where the header ended. The order
 * matters: the body read only lines up if the header has already been consumed.
 */
using System.Linq;
using System.IO;

namespace App
{
    internal class MessageFactory
    {
        /// <summary>
        /// Given a stream, instantiate the proper Record crafting from the data from the stream. 
        /// </summary>
        /// <param name="stream"></param>
        /// <returns></returns>
        public static IPacket ReadMessage(ref MemoryStream stream)
        {
            IPacket record;
            // Extract the header from the stream in order to instantiate the right Record
            MessageHeader input = new MessageHeader();
            // ReadHeader moves the shared stream past the variable-length name and the ten fixed
            // bytes, so the record built below starts reading at its body.
            input.ReadHeader(ref stream);

            // Every case passes the same header object to the new record. Several Kind values map
            // to classes that only store the header and define no body parsing of their own.
            switch (input.Kind)
            {
                case MessageType.Code1:
                    record = new MacAddressRecord(input);
                    break;
                case MessageType.Code28:
                    record = new BytesRecord(input);
                    break;
                case MessageType.Code15:
                    record = new SignedCodeMessage(input);
                    break;
                case MessageType.Code17:
                    record = new NamedValueMessage(input);
                    break;
                case MessageType.Code9:
                    record = new ReportMessage(input);
                    break;
                case MessageType.Code7:
                    record = new HeartbeatMessage(input);
                    break;
                case MessageType.Code8:
                    record = new AlarmMessage(input);
                    break;
                case MessageType.Code2:
                    record = new AckMessage(input);
                    break;
                case MessageType.Code5:
                    record = new PrefixedRecord(input);
                    break;
                case MessageType.Code12:
                    record = new ErrorMessage(input);
                    break;
                case MessageType.Code13:
                    record = new DomainPairRecord(input);
                    break;
                case MessageType.Code14:
                    record = new TextMessage(input);
                    break;
                case MessageType.Code19:
                    record = new TitlePacket(input);
                    break;
                case MessageType.Code16:
                    record = new NamePacket(input);
                    break;
                case MessageType.Code29:
                    record = new PositionMessage(input);
                    break;
                case MessageType.Code6:
                    record = new ConnectionPacket(input);
                    break;
                case MessageType.Code33:
                    record = new EndpointPacket(input);
                    break;
                case MessageType.Code18:
                    record = new MxRecord(input);
                    break;
                case MessageType.Code34:
                    record = new TypedTextRecord(input);
                    break;
                case MessageType.Code20:
                    record = new StringPairRecord(input);
                    break;
                case MessageType.Code21:
                    record = new UnsignedCodeMessage(input);
                    break;
                case MessageType.Code11:
                    record = new RoutePacket(input);
                    break;
                // Any Kind without a case here, including numeric values that have no named
                // MessageType member, falls back to PrintableDataPacket instead of being rejected.
                default:
                    record = new PrintableDataPacket(input);
                    break;
            }

            // ReadFrom is virtual, so the concrete type decides how many bytes to read. Because
            // the stream is passed by ref, the caller's stream reflects whatever that type
            // consumed.
            record.ReadFrom(ref stream);

            return record;
        }
    }
}
