namespace App
{
	/// <summary>
	/// Query Types
	/// </summary>
	/// <remarks>
	///     These types are a superset of Record Types.  These additional codes may
	///     appear as QTYPE values, but not as RR TYPE values.  Like RR, the list of
	///     QTYPEs is endless and extensible.  Many RFC supply extentions to the codes
	///     to the basic list below.
	///     
	///     Detailed explanations for each type can be found in Request For Comments 
	///     (RFC) 1035 at http://www.ietf.org/rfc/rfc1035.txt.  The newest codes can be
	///     found at http://www.iana.org/assignments/dns-parameters.  The newest RFC
	///     should always be used when a discrepency is found between sources.
	/// </remarks>
	public enum MessageType : uint
	{
		/// <summary>
		/// Invalid Type or Zero.
		/// </summary>
		Code0 = 0,

		/// <summary>
		/// Host Address.
		/// </summary>
		Code1 = 1,

		/// <summary>
		/// Authoritative name server.
		/// </summary>
		Code2 = 2,

		/// <summary>
		/// Mail destination.
		/// </summary>
		Code3 = 3,

		/// <summary>
		/// Mail forwarder.
		/// </summary>
		Code4 = 4,

		/// <summary>
		/// Canonical name for an 'alias'.
		/// </summary>
		Code5 = 5,

		/// <summary>
		/// Marks the start of a zone of authority.
		/// </summary>
		Code6 = 6,

		/// <summary>
		/// Mailbox domain name.
		/// </summary>
		Code7 = 7,

		/// <summary>
		/// Mail group member.
		/// </summary>
		Code8 = 8,

		/// <summary>
		/// Mail rename domain name.
		/// </summary>
		Code9 = 9,

		/// <summary>
		/// Null resource record.
		/// </summary>
		Code10 = 10,

		/// <summary>
		/// Well Known Service.
		/// </summary>
		Code11 = 11,

		/// <summary>
		/// Domain name pointer.
		/// </summary>
		Code12 = 12,

		/// <summary>
		/// Host information.
		/// </summary>
		Code13 = 13,

		/// <summary>
		/// Mailbox or mail list information.
		/// </summary>
		Code14 = 14,

		/// <summary>
		/// Mail exchange.
		/// </summary>
		Code15 = 15,

		/// <summary>
		/// Text strings.
		/// </summary>
		Code16 = 16,

		/// <summary>
		/// Responsible Person.
		/// </summary>
		/// <remarks>
		/// RFC 1183
		/// </remarks>
		Code17 = 17,

		/// <summary>
		/// AFS Data Base location.
		/// </summary>
		/// <remarks>
		/// RFC 1183
		/// </remarks>
		Code18 = 18,

		/// <summary>
		/// X.25 PSDN address.
		/// </summary>
		/// <remarks>
		/// RFC 1183
		/// </remarks>
		Code19 = 19,

		/// <summary>
		/// Values without a summary are kept so a cast from the wire type code still keeps its
		/// number.
		/// </summary>
		Code20 = 20,

		Code21 = 21,

		Code22 = 22,

		Code23 = 23,

		Code24 = 24,

		Code25 = 25,

		Code26 = 26,

		Code27 = 27,

		Code28 = 28,

		Code29 = 29,

		Code30 = 30,

		Code31 = 31,

		Code32 = 32,

		Code33 = 33,

		Code34 = 34,

		Code35 = 35,

		/// <summary>
		/// Key Exchanger
		/// </summary>
		Code36 = 36,

		Code37 = 37,

		Code38 = 38,

		Code39 = 39,

		Code40 = 40,

		Code41 = 41,

		/// <summary>
		/// Codes 249 to 255 are query-only types; they may appear as a QTYPE but not as a record
		/// type.
		/// </summary>
		Code249 = 249,

		Code250 = 250,

		Code251 = 251,

		Code252 = 252,

		/// <summary>
		/// Mailbox-related records (MB, MG or MR)
		/// </summary>
		Code253 = 253,

		/// <summary>
		/// Mail agent RRs. This is obsolete by MX records.
		/// </summary>
		Code254 = 254,

		/// <summary>
		/// All data or Wildcard Request.  Or any type defined by the domain's owner.
		/// </summary>
		Code255 = 255,

		/// <summary>
		/// These two sit above the one-byte range, so the type field must be read as at least 16
		/// bits to reach them.
		/// </summary>
		Code32768 = 32768,

		Code32769 = 32769
	}
}
