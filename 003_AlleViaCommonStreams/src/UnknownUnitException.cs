/*
 * Exception type that passes its detail message to MultiLangException and adds no state.
 */
namespace AlleVia.Common.Streams
{
	public class UnknownUnitException : MultiLangException
	{
		public UnknownUnitException(string det)
			: base(det)
		{
		}
	}
}
