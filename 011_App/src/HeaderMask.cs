namespace App
{
	/// <summary>
	/// Masks over a 16-bit header word; a masked value must be shifted right by its lowest set bit
	/// before use.
	/// </summary>
	internal enum HeaderMask : ushort
	{
		Bit32768 = 32768,
		Bits30720 = 30720,
		Bits2032 = 0x7F0,
		Bits15 = 0x0F
	}
}
