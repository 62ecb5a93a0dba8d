/*
 * Exception type whose only members are constructors forwarding a message and optional cause to
 * Exception.
 */
using System;

namespace Dormevo.Enterprise.Domain.Framework
{
	public class MethodNotSupportedException : Exception
	{
		public MethodNotSupportedException(string message,
			Exception ex) :
			base(message, ex)
		{ 
		}

		public MethodNotSupportedException(string message) :
			base(message)
		{
		}
	}
}
