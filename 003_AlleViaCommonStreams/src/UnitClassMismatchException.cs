/*
 * Exception that keeps the wanted and wrong UNIT_CLASS in public fields and names them in its
 * message.
 */
namespace AlleVia.Common.Streams
{
	public class UnitClassMismatchException : MultiLangException
	{
		public UNIT_CLASS ucWant;

		public UNIT_CLASS ucWrong;

		public UnitClassMismatchException(string val, UNIT_CLASS ucWrong, UNIT_CLASS ucWant)
			: base("val='" + val + "' ucf=" + ucWant + " vs uct=" + ucWrong)
		{
			this.ucWant = ucWant;
			this.ucWrong = ucWrong;
		}
	}
}
