using System;

namespace App
{
	/// <summary>
	/// RData Bit Masks.
	/// </summary>
	[Flags()]
	public enum ExtendedFlags : ushort
	{
		None = 0, 
		
		/// <summary>
		/// Flag values are single bits so they can be combined with the bitwise OR.
		/// </summary>
		Flag2048 = 2048, 
		
		Flag4096 = 4096
	}
}
