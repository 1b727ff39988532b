/*
 * Builds the byte images sent through the write mailslot. Each packet starts with a 4-byte packet
 * type followed by length-prefixed fields, and Bytes hands the finished array to the writer.
 * Separate constructors cover Initialize, Command and types with no payload such as Disconnect.
 * Integers are written with BitConverter, so they use the machine's byte order, which is
 * little-endian on Windows x86 and x64.
 */
using System;
using System.Text;
using Jalrovik.LocalDeviceComponents.Common;

namespace Jalrovik.LocalDeviceComponents.DeviceAccessor
{
    /// <summary>
    /// Wraps data sent through the mailslots with a header that tells
    /// the meaning of every package.
    /// </summary>
    class MailslotPacket
    {
        /// <summary>
        /// Built once in the constructor and returned by Bytes without copying.
        /// </summary>
        byte[] bytes;

        /// <summary>
        /// Outgoing types only; the replies that MailslotAdaptor parses use types 1 and 3.
        /// </summary>
        public enum PacketType : int
        {
            Initialize = 0,
            Command = 2,
            Disconnect = 4,
        }

        /// <summary>
        /// Constructor for the connection initializing package
        /// </summary>
        /// <param name="printerName">The _top-level_ Unicode printer name that
        /// uniquely identifies the printer QUEUE! This is how the client
        /// will address the port.</param>
        /// <param name="portName">The ASCII name of the associated LM port</param>
        /// <param name="mailslotName">The name of the mailslot the responses are read from</param>
        public MailslotPacket(string printerName, string portName, string mailslotName)
        {
            try
            {
                // Four 4-byte fields (the type and three lengths) plus three UTF-16 strings, each
                // ending in a 2-byte NUL. For printer P1, port LPT1 and mailslot utility\12345678
                // this is 16 + 6 + 10 + 34 = 66 bytes.
                int packetLength = 16 + 2 * (printerName.Length + 1) + 2 * (portName.Length + 1) + 2 * (mailslotName.Length + 1);

                this.bytes = new byte[packetLength];

                int index = 0;

                byte[] packetField = BitConverter.GetBytes((uint)MailslotPacket.PacketType.Initialize);
                foreach (byte b in packetField)
                    this.bytes[index++] = b;

                // The fields go in the order port, mailslot, printer, not in parameter order. Each
                // length counts bytes, including the NUL.
                packetField = BitConverter.GetBytes(2 * (portName.Length + 1));
                foreach (byte b in packetField)
                    this.bytes[index++] = b;

                // The array is two bytes longer than the encoded text and starts zeroed, so its
                // last two bytes form the NUL terminator.
                packetField = new byte[2 * (portName.Length + 1)];
                Encoding.Unicode.GetBytes(portName, 0, portName.Length, packetField, 0);
                foreach (byte b in packetField)
                    this.bytes[index++] = b;

                packetField = BitConverter.GetBytes(2 * (mailslotName.Length + 1));
                foreach (byte b in packetField)
                    this.bytes[index++] = b;

                packetField = new byte[2 * (mailslotName.Length + 1)];
                Encoding.Unicode.GetBytes(mailslotName, 0, mailslotName.Length, packetField, 0);
                foreach (byte b in packetField)
                    this.bytes[index++] = b;

                packetField = BitConverter.GetBytes(2 * (printerName.Length + 1));
                foreach (byte b in packetField)
                    this.bytes[index++] = b;

                packetField = new byte[2 * (printerName.Length + 1)];
                Encoding.Unicode.GetBytes(printerName, 0, printerName.Length, packetField, 0);
                foreach (byte b in packetField)
                    this.bytes[index++] = b;
            }
            catch (Exception e)
            {
                Log.Debug("MailslotPacket.MailslotPacket(string printerName, string portName, string mailslotName): CAUGHT EXCEPTION: ", e);
            }
        }

        /// <summary>
        /// Constructor for the ROP command package
        /// </summary>
        /// <param name="pjlCommand">The value of a PJL command</param>
        public MailslotPacket(string pjlCommand)
        {
            try
            {
                // A UInt32 type and a UInt32 byte count come first, then the UTF-8 text with no
                // terminator; for @PJL that is 8 + 4 = 12 bytes. GetByteCount counts bytes, not
                // characters, so multi-byte characters are sized correctly.
                int packetLength = 8 + Encoding.UTF8.GetByteCount(pjlCommand);

                this.bytes = new byte[packetLength];

                int index = 0;

                byte[] packetField = BitConverter.GetBytes((uint)MailslotPacket.PacketType.Command);
                foreach (byte b in packetField)
                    this.bytes[index++] = b;

                packetField = BitConverter.GetBytes((uint)Encoding.UTF8.GetByteCount(pjlCommand));
                foreach (byte b in packetField)
                    this.bytes[index++] = b;

                packetField = Encoding.UTF8.GetBytes(pjlCommand);
                foreach (byte b in packetField)
                    this.bytes[index++] = b;
            }
            catch (Exception e)
            {
                Log.Debug("MailslotPacket.MailslotPacket(string pjlCommand): CAUGHT EXCEPTION: ", e);
                // If encoding fails, the packet falls back to an empty byte array.
                this.bytes = new byte[0];
            }
        }

        /// <summary>
        /// Constructor for the connection stop package
        /// </summary>
        public MailslotPacket(PacketType packetType)
        {
            try
            {
                // The type plus a zero length, 8 bytes in all, with no payload.
                this.bytes = new byte[8];

                int index = 0;

                byte[] packetField = BitConverter.GetBytes((uint)packetType);
                foreach (byte b in packetField)
                    this.bytes[index++] = b;

                packetField = BitConverter.GetBytes((uint)0);
                foreach (byte b in packetField)
                    this.bytes[index++] = b;
            }
            catch (Exception e)
            {
                Log.Debug("MailslotPacket.MailslotPacket(PacketType packetType): CAUGHT EXCEPTION: ", e);
                this.bytes = new byte[0];
            }
        }

        /// <summary>
        /// Returns the internal array itself, not a copy.
        /// </summary>
        public byte[] Bytes
        {
            get
            {
                return this.bytes;
            }
        }
    }
}
