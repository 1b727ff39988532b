/*
 * Exception types for mailslot failures. Each carries the path of the slot involved and puts it in
 * front of the ToString output. The timeout subclass lets a caller catch a failed initialization
 * wait on its own or together with other mailslot errors.
 */
using System;

namespace Jalrovik.LocalDeviceComponents.DeviceAccessor {
	public class MailslotAdaptorException : Exception {
        public string SlotName { get; private set; }

        public MailslotAdaptorException(string slotName)
        {
            SlotName    = slotName;
        }

        /// <summary>
        /// Uses the fixed message WIN32 ERROR; the Win32 detail is in the inner exception.
        /// </summary>
        public MailslotAdaptorException(string slotName, Exception cause)
            : base("WIN32 ERROR", cause)
        {
            SlotName    = slotName;
        }

        public MailslotAdaptorException(string slotName, string message)
            : base(message)
        {
            SlotName    = slotName;
        }

        /// <summary>
        /// Gives, for example, [\\.\mailslot\jalrovik\caldaza\langmonitor\rx] followed by the usual
        /// type, message and stack text.
        /// </summary>
        public override string ToString()
        {
            return string.Format("[{0}] {1}", SlotName, base.ToString());
        }
	}

    public class MailslotTimeoutException : MailslotAdaptorException
    {
        public MailslotTimeoutException(string slotName)
            : base(slotName)
        {
        }

        public MailslotTimeoutException(string slotName, string message)
            : base (slotName, message)
        {
        }
    }
}
