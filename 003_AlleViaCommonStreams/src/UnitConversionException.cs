/*
 * Exception type that passes its detail message to MultiLangException and adds no state.
 */
namespace AlleVia.Common.Streams
{
	public class UnitConversionException : MultiLangException
	{
		public UnitConversionException(string det)
			: base(det)
		{
		}
	}
}
