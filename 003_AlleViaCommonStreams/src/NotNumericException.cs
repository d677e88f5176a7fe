/*
 * Exception type that passes its detail message to MultiLangException and adds no state.
 */
namespace AlleVia.Common.Streams
{
	public class NotNumericException : MultiLangException
	{
		public NotNumericException(string det)
			: base(det)
		{
		}
	}
}
