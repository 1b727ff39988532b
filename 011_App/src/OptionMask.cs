/*
 * Values are plain sequential codes rather than single bits, so Code1 | Code2 gives Code3.
 */
using System;

namespace App
{
	[Flags]
	public enum OptionMask : ushort
	{
		Code0 = 0,
		Code1 = 1,
		Code2 = 2, 
		Code3 = 3, 
		Code4 = 4,
		Code5 = 5, 
		Code6 = 6, 
		Code7 = 7,
		Code8 = 8,
		Code9 = 9,
		Code10 = 10,
		/// <summary>
		/// Values 11 to 15 have no member.
		/// </summary>
		Code16 = 16,
		Code17 = 17,
		Code18 = 18,
		Code19 = 19,
		Code20 = 20,
		Code21 = 21
	}
}
