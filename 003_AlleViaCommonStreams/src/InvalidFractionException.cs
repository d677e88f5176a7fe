/*
 * Exception type that passes its detail message to MultiLangException and adds no state.
 */
namespace AlleVia.Common.Streams
{
	public class InvalidFractionException : MultiLangException
	{
		public InvalidFractionException(string det)
			: base(det)
		{
		}
	}
}
