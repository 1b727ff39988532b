/*
 * Picks the text encoding to use for the values read from a device. The constructor may first swap
 * the reported charset for another, based on which identifiers appear in the given collection and
 * on the product name. It then computes one default encoding by comparing the device encoding
 * against a fixed set of candidates. GetEncodingFor returns that default, or an override chosen
 * from the identifier's prefix, and never changes any state.
 */
using System.Text;
using System.Collections.Generic;

#pragma warning disable 1591

namespace App.Validation
{
	public class CharsetResolver
	{
		#region Private Fields
		private readonly Encoding _deviceEncoding;
		private readonly string _productName;
		/// <summary>
		/// Holds the charset after any remap in the constructor; every branch in both methods
		/// compares against it, and a null or empty value makes GetEncodingFor return null.
		/// </summary>
		private readonly string _charset;
		/// <summary>
		/// Written only by ResolveEncoding and left null when no branch assigns it, so
		/// GetEncodingFor can return null unless an override applies.
		/// </summary>
		private Encoding _resolvedEncoding;
		private const string TargetOid = @"1.3.6.1.4.1.1129.2.3.50.1.3.21.5.1.2";
		#endregion
        #region Constructor

		public CharsetResolver(Encoding encoding,
		                         				string charset, string productName,
		                         				ICollection<string> availableOids)
		{
			_deviceEncoding = encoding;
			_productName = productName;
			_charset = charset;

			if (availableOids != null) 
			{
			    // A null charset matches neither remap below and is left as reported; with null
			    // availableOids the remap is skipped
			    // entirely.
			    if (charset == StringTable.ReadString(8) &&
			        availableOids.Contains(StringTable.ReadString(630)))
			    {
			        // When this first remap applies, the second check is never evaluated.
			        _charset = StringTable.ReadString(113);
			    }
			    else
			    {
			        // All three conditions must hold: a charset prefix, a second identifier in the
			        // collection, and a product name the filter does not match.
			        if (charset != null && charset.StartsWith(StringTable.ReadString(639)) && 
			            availableOids.Contains(StringTable.ReadString(652)) && !ProductNameFilter.IsProductNameMatch(_productName))
			        {
			            _charset = StringTable.ReadString(57);
			        }
			    }
			}
            // Runs after the remap because it reads the final _charset, _productName and
            // _deviceEncoding.
            ResolveEncoding();
		}
		#endregion
        
        /// <summary>
        /// Walks an equality chain against _charset where the first match wins; a charset matching
        /// no branch leaves _resolvedEncoding null.
        /// </summary>
        private void ResolveEncoding()
        {
            if (TextHelpers.IsNullOrEmpty(_charset))
            {
                return;
            }

            if (_charset == StringTable.ReadString(1))
            {
                // Keeps the device encoding only when it equals the named encoding; otherwise uses
                // ASCII.
                _resolvedEncoding = Encoding.GetEncoding(StringTable.ReadString(168)).Equals(_deviceEncoding) ? _deviceEncoding : Encoding.ASCII;
            }
            else if (_charset == StringTable.ReadString(8))
            {
                // Keeps the device encoding when it equals a new EncodingProbe; otherwise uses
                // UTF-8.
                _resolvedEncoding = new EncodingProbe().Equals(_deviceEncoding) ? _deviceEncoding : Encoding.UTF8;
            }
            else if (_charset == StringTable.ReadString(13))
            {
                if (ProductNameFilter.IsProductNameMatch(_productName))
                {
                    _resolvedEncoding = _deviceEncoding;
                }
            }
            else if (_charset == StringTable.ReadString(42))
            {
                // This comparison is the reverse of the one above: a match gives the named
                // encoding, and a mismatch keeps the device encoding.
                _resolvedEncoding = new EncodingProbe().Equals(_deviceEncoding) ? Encoding.GetEncoding(StringTable.ReadString(187)) : _deviceEncoding;
            }
            else if (_charset == StringTable.ReadString(57))
            {
                _resolvedEncoding = Encoding.GetEncoding(StringTable.ReadString(208)).Equals(_deviceEncoding) ? Encoding.GetEncoding(StringTable.ReadString(187)) : _deviceEncoding;
            }
            else if (_charset == StringTable.ReadString(72))
            {
                // A device encoding that is neither UTF-8 nor equal to the probe leaves the result
                // null.
                if (Encoding.UTF8.Equals(_deviceEncoding))
                {
                    _resolvedEncoding = _deviceEncoding;
                }
                else if (new EncodingProbe().Equals(_deviceEncoding))
                {
                    _resolvedEncoding = Encoding.UTF8;
                }
            }
            else if (_charset == StringTable.ReadString(87) || _charset == StringTable.ReadString(98))
            {
                if (Encoding.GetEncoding(StringTable.ReadString(221)).Equals(_deviceEncoding))
                {
                    _resolvedEncoding = _deviceEncoding;
                }
            }
            else if (_charset == StringTable.ReadString(113) ||
                     _charset == StringTable.ReadString(128) ||
                     _charset == StringTable.ReadString(135) ||
                     _charset == StringTable.ReadString(146) ||
                     _charset == StringTable.ReadString(157))
            {
                // These charsets take the device encoding unchanged, including the one the
                // constructor's first remap produces.
                _resolvedEncoding = _deviceEncoding;
            }
        }

		public Encoding GetEncodingFor(string identifier)
		{
			if (TextHelpers.IsNullOrEmpty(_charset))
			{
				return null;
			}
            // Identifiers that are empty or carry this prefix always get null, whatever the
            // charset.
            if (TextHelpers.IsNullOrEmpty(identifier) || identifier.StartsWith(StringTable.ReadString(232)))
			{
				return null;
			}
			var result = _resolvedEncoding;

            // Each branch may override the default for identifiers with certain prefixes; any
            // other identifier gets the default.
            if (_charset == StringTable.ReadString(8))
			{
				if (PrinterFamilyFilter.IsFamilyNameMatch(_productName) && identifier.StartsWith(StringTable.ReadString(277)))
				{
					result = _deviceEncoding;
				}
			}
			else if (_charset == StringTable.ReadString(1))
			{
				if (identifier.StartsWith(StringTable.ReadString(328)) || identifier.StartsWith(StringTable.ReadString(403)) || identifier.StartsWith(StringTable.ReadString(434)))
				{
					result = Encoding.UTF8;
				}
			}
			else if (_charset == StringTable.ReadString(13))
			{
				if (ProductNameFilter.IsProductNameMatch(_productName) && identifier.StartsWith(StringTable.ReadString(465)))
				{
					result = Encoding.UTF8;
				}
			}
            else if (_charset == StringTable.ReadString(72))
            {
                // The prefixes are tested in order, so an identifier that matches both gets UTF-16
                // little-endian (Encoding.Unicode).
                if (identifier.StartsWith(StringTable.ReadString(512)))
                {
                    result = Encoding.Unicode;
                }
                else if (identifier.StartsWith(StringTable.ReadString(585)))
                {
                    result = Encoding.GetEncoding(StringTable.ReadString(187));
                }
            }
            // The result can be null when ResolveEncoding assigned nothing and no override
            // matched.
            return result;
		}
	}
}
