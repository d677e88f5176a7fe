using System;

namespace PartCompare.Domain.Exceptions
{
	/// <summary>
	/// Raises when compare with errors
	/// </summary>
	public class ComparisonException : Exception
	{
		/// <summary>
		/// ctor
		/// </summary>
		/// <param name="message">error</param>
		public ComparisonException(string message) : base(message)
		{
		}
	}
}
