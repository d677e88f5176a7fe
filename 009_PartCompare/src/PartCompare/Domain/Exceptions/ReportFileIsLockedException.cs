/*
 * Exception whose message is the text in AppConstants.ReportFileIsLockedException.
 */
using System;

namespace PartCompare.Domain.Exceptions
{
	public class ReportFileIsLockedException: Exception
	{
		public ReportFileIsLockedException()
			:base(AppConstants.ReportFileIsLockedException)
		{
		}
	}
}
