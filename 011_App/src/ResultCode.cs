namespace App
{
	/// <summary>
	/// Represents Well known port types for TCP bitmap.
	/// </summary>
	public enum ResultCode : short
	{
		/// <summary>
		/// Domain Name Server
		/// </summary>
		Port53 = 53
	}
}
