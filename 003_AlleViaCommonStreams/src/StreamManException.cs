/*
 * Builds an exception message of the form "name: text [code]" from a stream name and a numeric
 * library return code.
 */
namespace AlleVia.Common.Streams
{
	public class StreamManException : MultiLangException
	{
		public StreamManException(string stream, int ret)
			: base(stream + ": " + ErrorText(ref ret))
		{
		}

		/// <summary>
		/// Only ret % 100 picks the text, and the full code is appended in brackets. For example,
		/// 109 gives "file not found [109]". Because C# keeps the sign of the remainder, -9 gives
		/// "unknown error [-9]".
		/// </summary>
		protected static string ErrorText(ref int ret)
		{
			string str = null;
			switch (ret % 100)
			{
				case 0:
				{
					str = "no error";
					break;
				}
				case 1:
				{
					str = "invalid argument";
					break;
				}
				case 2:
				{
					str = "pending";
					break;
				}
				case 3:
				{
					str = "unexpected";
					break;
				}
				case 4:
				{
					str = "no unicode translation";
					break;
				}
				case 5:
				{
					str = "not supported";
					break;
				}
				case 6:
				{
					str = "false";
					break;
				}
				case 7:
				{
					str = "access denied";
					break;
				}
				case 8:
				{
					str = "file already exists";
					break;
				}
				case 9:
				{
					str = "file not found";
					break;
				}
				case 10:
				{
					str = "insufficient memory";
					break;
				}
				case 11:
				{
					str = "invalid flag";
					break;
				}
				case 12:
				{
					str = "invalid function";
					break;
				}
				case 13:
				{
					str = "invalid name";
					break;
				}
				case 14:
				{
					str = "invalid parameter";
					break;
				}
				case 15:
				{
					str = "invalid pointer";
					break;
				}
				case 16:
				{
					str = "lock violation";
					break;
				}
				case 17:
				{
					str = "medium full";
					break;
				}
				case 18:
				{
					str = "not current";
					break;
				}
				case 19:
				{
					str = "old DLL";
					break;
				}
				case 20:
				{
					str = "old format";
					break;
				}
				case 21:
				{
					str = "path not found";
					break;
				}
				case 22:
				{
					str = "propset mismatched";
					break;
				}
				case 23:
				{
					str = "reverted";
					break;
				}
				case 24:
				{
					str = "share violation";
					break;
				}
				case 25:
				{
					str = "too many open files";
					break;
				}
				case 26:
				{
					str = "write fault";
					break;
				}
				case 99:
				{
					str = "other error";
					break;
				}
				default:
				{
					str = "unknown error";
					break;
				}
			}
			return string.Concat(new object[] { str, " [", ret, "]" });
		}
	}
}
