/*
 * Exception whose message is the text in AppConstants.ZeroThicknessPartCompareException.
 */
using System;

namespace PartCompare.Domain.Exceptions
{
	public class ZeroThicknessPartCompareException: Exception
	{
		public ZeroThicknessPartCompareException()
			:base(AppConstants.ZeroThicknessPartCompareException)
		{
		}
	}
}
