using System.IO;

namespace Jalrovik.LocalDeviceComponents.DeviceAccessor
{
	/// <summary>
	/// One asynchronous read of the mailslot: the read thread polls IsCompleted, which the read
	/// callback sets.
	/// </summary>
	internal class ReadState
	{
		internal byte[] Buffer;
		internal Stream Stream;
		internal int BytesRead;
		private volatile bool isCompleted;

		internal bool IsCompleted
		{
			get { return isCompleted; }
			set { isCompleted = value; }
		}
	}
}
