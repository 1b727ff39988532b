namespace App
{
	/// <summary>
	/// Negative Acknowledgement Response Codes
	/// See http://www.iana.org/assignments/dns-parameters
	/// </summary>
	public enum StatusCode : byte
	{
		/// <summary>
		/// No error
		/// </summary>
		/// <remarks>
		///     Request completed successfully.
		/// </remarks>
		Code0 = 0,
		/// <summary>
		/// Format error
		/// </summary>
		/// <remarks>
		///     The Name Server was unable to interpret the query.
		/// </remarks>
		Code1 = 1,
		/// <summary>
		/// Values 2 and 5 to 253 have no member here, so a cast from a wire byte may give an
		/// unnamed value.
		/// </summary>
		Code3 = 3,
		Code4 = 4,
		/// <summary>
		/// Reserved
		/// </summary>
		/// <remarks>
		///     Reserved for future use.
		/// </remarks>
		Code254 = 254,
		/// <summary>
		/// IP Sink hole
		/// </summary>
		/// <remarks>
		///     IP Sink holes are fake Ip addresses to catch bad spam and malware
		///     before going out your firewall.  It is outside spec of original request
		///     and a custom implementation.
		/// </remarks>
		Code255 = 255
	}
}
