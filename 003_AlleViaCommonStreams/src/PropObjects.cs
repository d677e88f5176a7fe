using System;
using AlleVia.Common.Streams.Datasets;
using System.Linq;


namespace AlleVia.Common.Streams
{
	/// <summary>
	/// Base for errors tied to one language, so callers can filter exceptions with MatchLang.
	/// </summary>
	public abstract class FilterLangException : MultiLangException
	{

		/// <summary>
		/// Language in which the exception was detected
		/// </summary>
		protected Language m_lang;

		/// <summary>
		/// Language in which the exception was detected
		/// </summary>
		public Language Language
		{
			get
			{
				return m_lang;
			}
		}

		/// <summary>
		/// Initializes a new instance of the FilterLangException class
		/// </summary>
		/// <param name="lang">Language in which the exception was detected</param>
		public FilterLangException(Language lang)
		{
			m_lang = lang;
		}

		/// <summary>
		/// Initializes a new instance of the FilterLangException class with a specified error message
		/// </summary>
		/// <param name="details">Error message</param>
		/// <param name="lang">Language in which the exception was detected</param>
		public FilterLangException(string details, Language lang)
			: base(details)
		{
			m_lang = lang;
		}


		/// <summary>
		/// checks if an exception is from a language
		/// </summary>
		/// <param name="ml">see Languages</param>
		/// <returns></returns>
		public bool MatchLang(Language ml)
		{
			// MulLang on either side acts as a wildcard, so it matches every language.
			return m_lang == Language.MulLang || ml == m_lang || ml == Language.MulLang;
		}

		/// <summary>
		/// Gets a message that describes the current exception.
		/// </summary>
		public override string Message
		{
			get
			{
				// Return the base Exception's message plus our additional error info
				return base.Message + " (" + LRS.LangToSymbol(m_lang) + ")";
			}
		}
	}



	public class Guids
	{
		#region Constants

		/// <summary>
		/// represents an empty value in several data columns
		/// </summary>
		public const int EMPTY = -1;

		/// <summary>
		/// Guid value equal to 16 zero-bytes
		/// </summary>
		public static string EMPTY_GUID;

		static Guids()
		{
			// The "N" format gives 32 hex digits without dashes, the same form GuidToString
			// produces.
			EMPTY_GUID = Guid.Empty.ToString("N");
		}
		#endregion

		/// <summary>
		/// converts Guids to strings and vice versa
		/// Guids are shortering by removing - signs instead of using base64 to be US-ASCII only
		/// </summary>
		/// <param name="g"></param>
		/// <returns></returns>
		public static string GuidToString(Guid g)
		{
			return g.ToString("N");
		}

		/// <summary>
		/// converts Guids to strings and vice versa
		/// Guids are shortering by removing - signs instead of using base64 to be US-ASCII only
		/// </summary>
		/// <param name="strGuid"></param>
		/// <returns></returns>
		public static Guid GuidFromString(string strGuid)
		{
			// An empty string maps to Guid.Empty without throwing; a null string throws here
			// instead.
			if (strGuid.Length == 0)
				return Guid.Empty;
			try
			{
				// Any string the Guid constructor rejects is treated as Guid.Empty rather than
				// raising an error.
				return new Guid(strGuid);
			}
			catch (Exception)
			{
				return Guid.Empty;
			}
		}

		/// <summary>
		/// checks if a Guid is empty
		/// </summary>
		/// <param name="strGuid"></param>
		/// <returns></returns>
		public static bool IsEmptyGuid(string strGuid)
		{
			// Strings shorter than 32 characters cannot hold a full GUID in any format and count
			// as empty.
			if (strGuid.Length < 32)
				return true;
			try
			{
				Guid g = new Guid(strGuid);
				return g.CompareTo(Guid.Empty) == 0;
			}
			catch (Exception)
			{
				return true;
			}
		}

		/// <summary>
		/// replaces an empty or invalid guid with EMPTY_GUID
		/// </summary>
		/// <param name="strGuid"></param>
		public static void CheckGuid(ref string strGuid)
		{
			// Normalizes every empty or unparsable value to the single EMPTY_GUID form, so stored
			// values can be compared as strings.
			if (IsEmptyGuid(strGuid))
				strGuid = EMPTY_GUID;
		}

	}

	

}
