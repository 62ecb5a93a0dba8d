using System;

namespace Dormevo.Controls.Exceptions
{
	/// <summary>
	/// The web service address is malformed, or no service answers there.
	/// </summary>
	public class UrlInvalidException : Exception
	{
		public UrlInvalidException(string message, Exception inner) : base(message, inner) {}
	}

	/// <summary>
	/// The service refused the licence key (its LicenseSoapException fault).
	/// </summary>
	public class DormevoLicenseException : Exception
	{
		public DormevoLicenseException(string message, Exception inner) : base(message, inner) {}
	}

	/// <summary>
	/// The service found a stale time stamp (its DBConcurrancySoapException fault).
	/// </summary>
	public class DBConcurrencyViolation : Exception
	{
		public DBConcurrencyViolation(string message, Exception inner) : base(message, inner) {}
	}
}
