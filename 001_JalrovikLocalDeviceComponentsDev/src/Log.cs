// PipeAdaptor calls Log without importing this namespace.
global using Jalrovik.LocalDeviceComponents.Common;
using System;
using System.Diagnostics;

namespace Jalrovik.LocalDeviceComponents.Common
{
	/// <summary>
	/// Debug trace of the device components, written to the trace listeners.
	/// </summary>
	public static class Log
	{
		public static void Debug(string message)
		{
			Trace.WriteLine(message, "Debug");
		}

		public static void Debug(string message, Exception e)
		{
			Trace.WriteLine(message + e, "Debug");
		}
	}
}
