/*
 * Exception type that passes its detail message to MultiLangException and adds no state.
 */
namespace AlleVia.Common.Streams
{
	public class InvalidBooleanException : MultiLangException
	{
		public InvalidBooleanException(string det)
			: base(det)
		{
		}
	}
}
