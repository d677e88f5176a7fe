/*
 * Exception type that passes its message string to MultiLangException and adds no state.
 */
namespace AlleVia.Common.Streams
{
	public class TypeStoreMismatchException : MultiLangException
	{
		public TypeStoreMismatchException(string str)
			: base(str)
		{
		}
	}
}
