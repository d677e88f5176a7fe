using System;
using System.Linq;

namespace AlleVia.Common.Streams
{
	/// <summary>
	/// This class contains global constants
	/// </summary>
	public class Global
	{

		#region Constants

		/// <summary>
		/// represents an empty value in several data columns
		/// </summary>
		public const int EMPTY = -1;

		/// <summary>
		/// represents invisible character that can be removed from the property string without changing the meaning of the property
		/// </summary>
		public const string WHITE_SPACE = " _";

		/// <summary>
		/// an extended set of white space that it is safe to remove from some parameters
		/// </summary>
		public const string WHITE_SPACE_ALL = " _-.,;|/\\";

		/// <summary>
		/// name of the property for ignoring sap synchronization
		/// </summary>
		public const string PROP_SAP_NAME = "SAP_NO_CHECKIN_FLAG";

		/// <summary>
		/// name of the property for material property update with smap info
		/// </summary>
		public const string PROP_MAT_UPDATE_NAME = "MaterialUpdate";

		/// <summary>
		/// value for immediate update of material data from smap info
		/// </summary>
		public const string PROP_MAT_UPDATE_ON_OPEN_VALUE = "UpdateOnOpen";

		#endregion

		/// <summary>
		/// removes white space from str
		/// </summary>
		/// <param name="str">modify this string</param>
		/// <param name="exclude">remove these charaters from str</param>
		/// <returns></returns>
		public static string RemoveWhiteSpace(string str, string exclude = WHITE_SPACE)
		{
			// A null input yields an empty string instead of throwing; the exclude set itself must
			// not be null.
			if (str == null)
				return "";
			// Characters are copied one by one so that every occurrence of any character in
			// exclude is dropped, not just leading or trailing ones.
			string ret = "";
			for (int i = 0; i < str.Length; i++)
				if (exclude.IndexOf(str[i]) == -1)
					ret += str[i].ToString();
			return ret;
		}

		/// <summary>
		/// IDs for V5.4 and older properties
		/// </summary>
		public enum OLD_FILE_ID : int
		{
			/// <summary>
			/// Zero marks a custom property; OldFileToNew maps it and any negative value to CUSTOM
			/// with id EMPTY.
			/// </summary>
			EMPTY = 0, 
			strAuthor = 1, 
			strComments = 2, 
			strKeywords = 3, 
			strSubject = 4, 
			strTitle = 5,
			strCategory = 6, 
			strCompany = 7, 
			strManager = 8, 
			/// <summary>
			/// Values 8 to 12 become CAD ids counted from strManager, so strMaterial (9) maps to
			/// CAD id 1.
			/// </summary>
			strMaterial = 9, 
			strDocumentNumber = 10, 
			strRevisionNumber = 11, 
			strProjectName = 12, 
			/// <summary>
			/// MAX shares the value of strProjectName and is the upper bound checked by
			/// OldFileToNew; raise it if an id is appended.
			/// </summary>
			MAX = 12
		}

		/// <summary>
		/// converts V5.4 and older IDs to new ones
		/// </summary>
		/// <param name="ofid">the old ID</param>
		/// <param name="pc">output for the property class.</param>
		/// <param name="nfid">output for id of the new property or -1 for custom properties</param>
		public static void OldFileToNew(OLD_FILE_ID ofid, ref PROP_CLASS pc, ref int nfid)
		{
			// The ranges are checked in this order: custom, then standard ids 1 to 7, then CAD ids
			// 8 to MAX; anything above MAX throws.
			if (ofid <= OLD_FILE_ID.EMPTY)
			{
				pc = PROP_CLASS.CUSTOM;
				nfid = EMPTY;
			}
			else if (ofid < OLD_FILE_ID.strManager)
			{
				// Standard ids keep their old numeric value, so strTitle (5) stays 5.
				nfid = (int)ofid;
				pc = PROP_CLASS.STANDARD;
			}
			else if (ofid <= OLD_FILE_ID.MAX)
			{
				// CAD ids are rebased on strManager, so strManager (8) becomes 0 and
				// strProjectName (12) becomes 4.
				nfid = (int)ofid - (int)OLD_FILE_ID.strManager;
				pc = PROP_CLASS.CAD;
			}
			else
				throw new ArgumentException("unknown ofid");
		}

		/// <summary>
		/// converts V5.4 and older IDs to new ones
		/// </summary>
		/// <param name="ofid">the old ID</param>
		/// <param name="nfid">output for id of the new property or -1 for custom properties</param>
		/// <returns>property class</returns>
		public static PROP_CLASS OldFileToNew(OLD_FILE_ID ofid, ref int nfid)
		{
			// NONE is only a placeholder; every branch either assigns a class or throws.
			PROP_CLASS pc = PROP_CLASS.NONE;
			if (ofid <= OLD_FILE_ID.EMPTY)
			{
				pc = PROP_CLASS.CUSTOM;
				nfid = EMPTY;
			}
			else if (ofid < OLD_FILE_ID.strManager)
			{
				nfid = (int)ofid;
				pc = PROP_CLASS.STANDARD;
			}
			else if (ofid <= OLD_FILE_ID.MAX)
			{
				nfid = (int)ofid - (int)OLD_FILE_ID.strManager;
				pc = PROP_CLASS.CAD;
			}
			else
				throw new ArgumentException("unknown ofid");
			return pc;
		}

		/// <summary>
		/// get data type according to type symbol
		/// </summary>
		/// <param name="type">symbol of type</param>
		/// <returns>type object</returns>
		public static Type GetDataType(VAR_TYPE type)
		{
			switch (type)
			{
				case VAR_TYPE.BOOL:
					return typeof(bool);
				case VAR_TYPE.DAT:
					return typeof(DateTime);
				case VAR_TYPE.DBL:
					return typeof(double);
				// Any type other than BOOL, DAT and DBL, including unknown values, is stored as
				// string.
				default:
					return typeof(string);
			}
		}

		/* FLAGS */

		/// <summary>
		/// see PROP_FLAG
		/// </summary>
		/// <param name="fl"></param>
		/// <returns></returns>
		public static string FlagToSymbol(PROP_FLAG fl)
		{
			switch (fl)
			{
				case PROP_FLAG.ALTERNATIVE:
					return "ALT";
				case PROP_FLAG.INVISIBLE:
					return "INV";
				default:
					// Flags other than exactly ALTERNATIVE or INVISIBLE, including combinations,
					// give an empty symbol.
					return "";
			}
		}

		/// <summary>
		/// see PROP_FLAG
		/// </summary>
		/// <param name="fl"></param>
		/// <returns></returns>
		public static bool IsFlagHidden(PROP_FLAG fl)
		{
			// Hidden means INVISIBLE is set and ALTERNATIVE is not; a property with both flags
			// counts as visible.
			return (fl & (PROP_FLAG.ALTERNATIVE | PROP_FLAG.INVISIBLE)) == PROP_FLAG.INVISIBLE;
		}

	}

}
