/*
 * Holds a data type code plus port, mail slot and printer names, each as a length paired with a
 * pointer.
 */
using System;

namespace Jalrovik.LocalDeviceComponents.DeviceAccessor {
	internal struct _PACKET_CONNECT_INFO
	{
		internal uint dwDataType;
		internal uint dwPortNameLen;
		internal IntPtr csPortName;
		internal uint dwMailSlotNameLen;
		internal IntPtr csMailSlotName;
		internal uint dwPrinterNameLen;
		internal IntPtr csPrinterName;
	};
}
