using System;
using System.Xml;
using System.Web.Services.Protocols;

namespace Dormevo.Enterprise.SoapExceptions
{
	#region Soap Exceptions
	/// <summary>
	/// Exception Raised on SOAP Security Exceptions
	/// </summary>
	public class AccountSecurityException: SoapException 
	{
		/// <summary>
		/// Passes message and code straight to SoapException, so ASP.NET Web Services returns them
		/// to the caller as a SOAP fault; no detail element is set.
		/// </summary>
		public AccountSecurityException(string message, XmlQualifiedName code) : base(message,code){}
	}
	/// <summary>
	/// Exception Raised on License Checks
	/// </summary>
	public class LicenseSoapException: SoapException 
	{
		public LicenseSoapException(string message, XmlQualifiedName code) : base(message,code){}
	}
	/// <summary>
	/// Exception Raised on Optomistic Locking failure for SQL Updates
	/// </summary>
	public class DBConcurrancySoapException: SoapException 
	{
		/// <summary>
		/// Only the type tells an optimistic locking conflict apart from other faults.
		/// </summary>
		public DBConcurrancySoapException(string message, XmlQualifiedName code) : base(message,code){}
	}
	#endregion
}
