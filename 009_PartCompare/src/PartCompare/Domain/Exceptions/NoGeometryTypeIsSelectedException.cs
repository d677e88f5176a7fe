/*
 * Exception whose message is the text in AppConstants.NoGeometryTypeIsSelectedException.
 */
using System;

namespace PartCompare.Domain.Exceptions
{
	public class NoGeometryTypeIsSelectedException: Exception
	{
		public NoGeometryTypeIsSelectedException()
			: base(AppConstants.NoGeometryTypeIsSelectedException)
		{
		}
	}
}
