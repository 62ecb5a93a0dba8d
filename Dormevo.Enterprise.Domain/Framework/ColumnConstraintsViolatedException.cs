/*
 * Exception type adding nothing beyond two constructors that forward to Exception.
 */
using System;

namespace Dormevo.Enterprise.Domain.Framework
{
	public class ColumnConstraintsViolatedException : Exception
	{
		/// <summary>
		/// Passes ex on as InnerException, keeping the underlying failure's details and stack
		/// trace.
		/// </summary>
		public ColumnConstraintsViolatedException(string message,
			Exception ex) :
			base(message, ex)
		{ 
		}

		public ColumnConstraintsViolatedException(string message) :
			base(message)
		{
		}
	}
}
