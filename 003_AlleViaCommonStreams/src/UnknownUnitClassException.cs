/*
 * Exception type that passes its detail message to MultiLangException and adds no state.
 */
namespace AlleVia.Common.Streams
{
	public class UnknownUnitClassException : MultiLangException
	{
		public UnknownUnitClassException(string det)
			: base(det)
		{
		}
	}
}
