/*
 * Exception type that passes its message string to MultiLangException and adds no state.
 */
namespace AlleVia.Common.Streams
{
	public class StreamAccessException : MultiLangException
	{
		public StreamAccessException(string str)
			: base(str)
		{
		}
	}
}
