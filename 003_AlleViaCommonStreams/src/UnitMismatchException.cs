/*
 * Exception that keeps the wanted and wrong UNIT in public fields and formats both as integers in
 * the message.
 */
using System;

namespace AlleVia.Common.Streams
{
	public class UnitMismatchException : MultiLangException
	{
		public UNIT uWant;

		public UNIT uWrong;

		/// <summary>
		/// Both units default to DEFAULT_UNIT, so a caller may pass only the offending value.
		/// </summary>
		public UnitMismatchException(string val, UNIT uWrong = UNIT.DEFAULT_UNIT, UNIT uWant = UNIT.DEFAULT_UNIT)
			:base("val='" + val + "' ucf=" + Convert.ToInt32(uWant) + " vs uct=" + Convert.ToInt32(uWrong))
		{
			this.uWant = uWant;
			this.uWrong = uWrong;
		}
	}
}
