using System.IO;

namespace App
{
	/// <summary>
	/// Represents a record in the resource Communicator.
	/// </summary>
	/// <remarks>See <see href="http://www.ietf.org/rfc/rfc1035.txt">RFC 1035</see> and 
	/// <see href="http://www.ietf.org/rfc/rfc1886.txt">RFC 1886</see> for more information.  
	/// </remarks>
	public interface IPacket
	{
		/// <summary>
		/// Header carries the record kind and data length that ReadFrom relies on to know how many
		/// bytes to consume.
		/// </summary>
		MessageHeader Header
		{
			get;
		}
		string Description
		{
			get;
		}
		string Footer
		{
			get;
		}

		/// <summary>
		/// The stream is passed by ref and its position advances past the record data; callers read
		/// the next record from there.
		/// </summary>
		void ReadFrom(ref MemoryStream ms);

		string ToString();
	}
}
