using System;

namespace App
{
	/// <summary>
	/// Six single-bit flags, all within the 0x7F0 bits of HeaderMask.HeaderFlags.
	/// </summary>
	[Flags]
	public enum OptionFlags : ushort
	{
		Flag1024 = 1024,
		Flag512 = 512,
		Flag256 = 256,
		Flag128 = 128,
		Flag32 = 32,
		Flag16 = 16
	}
}
