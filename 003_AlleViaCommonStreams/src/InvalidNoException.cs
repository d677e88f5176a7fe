/*
 * Exception type that passes its detail message to MultiLangException and adds no state.
 */
namespace AlleVia.Common.Streams
{
	public class InvalidNoException : MultiLangException
	{
		public InvalidNoException(string det)
			: base(det)
		{
		}
	}
}
