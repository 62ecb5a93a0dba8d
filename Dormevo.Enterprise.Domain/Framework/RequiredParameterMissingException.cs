/*
 * Defines an exception type that only passes a message, optionally with an inner exception, to the
 * base Exception.
 */
using System;

namespace Dormevo.Enterprise.Domain.Framework {

	public class RequiredParameterMissingException : Exception
	{
		public RequiredParameterMissingException(string message, Exception ex) : base(message, ex)
		{
		}
		public RequiredParameterMissingException(string message) : base(message)
		{
		}
	}
}
