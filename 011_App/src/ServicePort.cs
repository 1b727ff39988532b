namespace App
{
	/// <summary>
	/// Represents Well known port types for UDP bitmap.
	/// </summary>
	public enum ServicePort : short
	{
		/// <summary>
		/// Domain Name Server
		/// </summary>
		Port53 = 53
	}
}
