/*
 * Exception type that passes its detail message to MultiLangException and adds no state.
 */
namespace AlleVia.Common.Streams
{
	public class InvalidDateException : MultiLangException
	{
		public InvalidDateException(string det)
			: base(det)
		{
		}
	}
}
