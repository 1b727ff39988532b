/*
 * Four non-overlapping masks that together cover all sixteen bits of a ushort.
 */
namespace App
{
	internal enum HeaderMask : ushort
	{
		MessageType = 32768,
		OpCode = 30720,
		HeaderFlags = 0x7F0,
		ResponseCode = 0x0F
	}
}
