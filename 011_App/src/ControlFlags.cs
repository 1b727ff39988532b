/*
 * Flags enum over a 16-bit value whose only flag is the top bit, 32768.
 */
using System;

namespace App
{
	[Flags]
	public enum ControlFlags : ushort
	{
		None = 0,

		Flag32768 = 32768
	}
}
