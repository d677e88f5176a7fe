/*
 * Holds a stream's header: catalog and norm IDs, part version and date, category GUID, visual
 * navigation track, preview code and CAD settings. Serialize moves the fields through a StreamMan
 * in one fixed order that serves both reading and writing, and it carries the part version as
 * text. Static helpers convert norm and CAD values to and from the NORM_NAMES and strCadStrings
 * tables by array index. The VNC regexes check and split dot-separated track strings. The parent
 * link is not serialized, so a header made with the parameterless constructor needs SetParent
 * before si is used.
 */
using System;
using System.Diagnostics;
using System.Text.RegularExpressions;
using System.IO;
using System.ComponentModel;

namespace AlleVia.Common.Streams
{
	[Serializable()]
	public class StreamHeader : IStream, ISerializableStream
	{
		#region Serializable Data
		/// <summary>
		/// This field is not serialized and is restored through SetParent; si dereferences it.
		/// </summary>
		[NonSerialized()]
		protected ISmapStream parent;
		// numeric values
		internal int m_nCatalogID;
		internal int m_nNormID;
		// String values
		string m_guidCat = Guids.EMPTY_GUID;
		string m_strVisNavCat = "";
		public SmapVersion PartVersion;
		internal DateTime m_dtPartDate;
		string m_strPreviewCode = "";
		#region VisNavCat validity
		public const int VNC_FIRST_USER_CODE = 1;
		public const char VNC_SEPARATOR = '.';
		public const char VNC_STD_PREF = 'S';
		protected static string VNC_SEPARATOR_MATCH =
			Regex.Escape(VNC_SEPARATOR.ToString());
		protected static string VNC_STD_PREF_MATCH =
			VNC_STD_PREF.ToString();
		protected const string VNC_NUM_MATCH = @"\d+";
		protected static string VNC_NODE_FORMAT =
			VNC_STD_PREF_MATCH + @"{0}" + VNC_NUM_MATCH;
		protected static string VNC_LAST_NODE_PREF =
			string.Format(
			@"\A(" + VNC_NODE_FORMAT + @"{1})*",
			"?", VNC_SEPARATOR_MATCH);
		/// <summary>
		/// The pattern expands to \A(S?\d+\.)*S?\d+\Z and ignores case: numeric nodes joined by
		/// dots, each optionally prefixed with S. "S1.S4.12" matches, but "S1..2" and "" do not.
		/// </summary>
		protected static Regex VNCRegEx =
			new Regex(
			VNC_LAST_NODE_PREF +
			string.Format(VNC_NODE_FORMAT + @"\Z", "?"),
			RegexOptions.Compiled | RegexOptions.IgnoreCase);
		/// <summary>
		/// Same as VNCRegEx except that the last node must carry the S prefix, so "S1.S4" matches
		/// and "S1.12" does not.
		/// </summary>
		protected static Regex VNCLastNodeStdRegEx =
			new Regex(
			VNC_LAST_NODE_PREF +
			string.Format(VNC_NODE_FORMAT + @"\Z", ""),
			RegexOptions.Compiled | RegexOptions.IgnoreCase);
		/// <summary>
		/// Matches the trailing digits, which are the number of the last node.
		/// </summary>
		protected static Regex VNCLastNodeValueRegEx =
			new Regex(VNC_NUM_MATCH + @"\Z",
			RegexOptions.Compiled | RegexOptions.IgnoreCase);
		#endregion
		// switches
		bool m_bCopyToWorkingFolder = false;
		int m_nCadType = 0;
		#endregion
		#region IStream data
		[Browsable(false)]
		public SMAPInfo si
		{
			get { return parent.si; }
		}
		/// <summary>
		/// Used when no parent exists yet; call SetParent before any member that reads si.
		/// </summary>
		internal StreamHeader() { }
		internal void SetParent(ISmapStream parent)
		{
			this.parent = parent;
		}
		public StreamHeader(ISmapStream parent)
		{
			this.parent = parent;
		}
		public void Dispose() { }
		protected void Log(Exception ex,
			TraceEventType evType = TraceEventType.Error)
		{
			Singleton<LangTrace>.Instance.TraceEvent(evType,
				ex, "Exceptions",
				ex.GetType().Name, ex.Message);
		}
		public void Serialize(StreamMan sm)
		{
			// The Access calls run in the same order when reading and writing, so this order is
			// the stream layout, and moving, adding or removing a call changes which stored value
			// each field receives.
			sm.StartTypeStore();
			sm.Access(ref m_nCatalogID);
			sm.Access(ref m_nNormID);
			// here the SMAP 1.10 incompatibility is hidden
			// we don't know real PartVersion
			// and cannot set it here
			try
			{
				// The version travels as text: a write reads strPartVersion, and a read stores s
				// back through the setter, which parses it.
				string s = strPartVersion;
				sm.Access(ref s);
				strPartVersion = s;
			}
			catch (Exception ex)
			{
				si.Log(ex);
				// A failed read leaves version 1.0 so that Check does not flag it, while a failed
				// write is only logged.
				if (sm.Mode == StreamAccess.READ)
				{
					PartVersion = new SmapVersion(1, 0);
				}
			}
			sm.Access(ref m_dtPartDate);
			sm.Access(ref m_guidCat);
			sm.Access(ref m_strVisNavCat);
			sm.Access(ref m_strPreviewCode);
			sm.Access(ref m_bCopyToWorkingFolder);
			sm.Access(ref m_nCadType);
			sm.Access(ref m_strCadType);
			sm.EndTypeStore();
		}
		public bool Check()
		{
			bool b = true;
			// check part version
			if (PartVersion == null)
			{
				Log(new EmptyPartVersionException());
				b = false;
			}
			return b;
		}
		#endregion
		#region Data Accessors
		// Catalog ID
		public CATALOG_ID nCatalogID
		{
			get { return (CATALOG_ID)m_nCatalogID; }
			set { m_nCatalogID = (int)value; }
		}
		// Norm ID
		public NORM_ID nNormID
		{
			get { return (NORM_ID)m_nNormID; }
			set { m_nNormID = (int)value; }
		}
		public string strNormID
		{
			get { return NormToString(nNormID); }
			set { nNormID = NormFromString(value); }
		}
		static string[] NORM_NAMES =
		  new string[] { "", "ANSI", "DIN", "JIS", "UNI",
			"GB", "GOST", "BS", "CSN", "ISO",
			"EN", "NF", "IS", "OENORM", "SN",
			"PN", "STN", "UNE", "MSZ", "CSA",
			"KS", "CNS", "AS" };
		public static string NormToString(NORM_ID nNormID)
		{
			try
			{
				// Any value other than NID_NONE indexes NORM_NAMES. A value past the end throws
				// inside the try, and the enum's own ToString is returned instead.
				if (nNormID == NORM_ID.NID_NONE)
					return Singleton<LRS>.Instance["strNone", "()"];
				else return NORM_NAMES[(int)nNormID];
			}
			catch (Exception)
			{
				return nNormID.ToString();
			}
		}
		public static NORM_ID NormFromString(string strNorm)
		{
			// Matching ignores case and tests the none text first. An empty string matches the
			// first NORM_NAMES entry and gives value 0, and a name found in no entry throws
			// UnknownNormException.
			if (strNorm == null)
				return NORM_ID.NID_NONE;
			if (strNorm.ToUpper() ==
				Singleton<LRS>.Instance["strNone", "()"].ToUpper())
				return NORM_ID.NID_NONE;
			for (int i = 0; i <= NORM_NAMES.Length - 1; i++)
			{
				if (NORM_NAMES[i].ToUpper() == strNorm.ToUpper())
					return (NORM_ID)i;
			}
			throw new UnknownNormException(strNorm);
		}
		// Catalog Category Identificator
		public string guidCat
		{
			get { return m_guidCat; }
			set { m_guidCat = value; }
		}
		// Version
		public string strPartVersion
		{
			get
			{
				if (PartVersion == null) return "";
				return PartVersion.ToString();
			}
			set
			{
				// An empty string stores version 1.0 rather than leaving PartVersion null.
				if (value.Length > 0)
					PartVersion = new SmapVersion(value);
				else
				{
					// Incompatibility issue
					PartVersion = new SmapVersion(1, 0);
				}
			}
		}
		// Part Date
		public DateTime dtPartDate
		{
			get { return m_dtPartDate; }
			set { m_dtPartDate = value; }
		}
		// VisNavCat: track string
		public string strVisNavCat
		{
			get { return m_strVisNavCat; }
			set { m_strVisNavCat = value; }
		}
		public static bool IsValidVNC(string vnc)
		{
			return VNCRegEx.IsMatch(vnc);
		}
		public static bool IsLastVNCNodeStd(string vnc)
		{
			return VNCLastNodeStdRegEx.IsMatch(vnc);
		}
		public static bool IsUserNode(string vnc)
		{
			// This also returns true for strings that are not valid tracks, because only the
			// standard last-node pattern is tested.
			return !VNCLastNodeStdRegEx.IsMatch(vnc);
		}
		public static string GetNodeParent(string vnc)
		{
			if (vnc == null)
				return "";
			// Cuts at the last separator, so "S1.S4.12" gives "S1.S4" and a track with no
			// separator gives "".
			int n = vnc.LastIndexOf(VNC_SEPARATOR);
			if (n < 0)
				return "";
			return vnc.Substring(0, n);
		}
		public static int GetLastNodeValue(string vnc)
		{
			// An invalid track gives -1. For a valid one the trailing digits are parsed, so
			// "S1.S4.12" gives 12 and "S1.S4" gives 4. Digits beyond Int32 range make
			// Convert.ToInt32 throw OverflowException.
			if (!IsValidVNC(vnc))
				return -1;
			return Convert.ToInt32(
				VNCLastNodeValueRegEx.Match(vnc).Captures[0].Value);
		}
		public string strVisNavParentCat { get { return GetNodeParent(m_strVisNavCat); } }
		// PreviewCode Name
		public string strPreviewCode
		{
			get { return m_strPreviewCode; }
			set { m_strPreviewCode = value; }
		}
		// copy to users working folder
		public bool bCopyToWorkingFolder
		{
			get { return m_bCopyToWorkingFolder; }
			set { m_bCopyToWorkingFolder = value; }
		}
		public string strCopyToWorkingFolder
		{
			get
			{
				// The flag is converted through UnitMan as a BOOL value, and the setter parses
				// text the same way before Convert.ToBoolean.
				return UnitMan.ValueToString(
					m_bCopyToWorkingFolder,
					UNIT_CLASS.BOOL,
					UNIT.DEFAULT_UNIT,
					VAL_FORMAT.COMMON);
			}
			set
			{
				VAL_FORMAT nValFormat = VAL_FORMAT.COMMON;
				m_bCopyToWorkingFolder =
					Convert.ToBoolean(
					UnitMan.ValueFromStringAndUnit(value,
					UNIT_CLASS.BOOL,
					UNIT.DEFAULT_UNIT,
					ref nValFormat));
			}
		}
		// type of used cad
		public CAD_TYPE nCadType
		{
			get { return (CAD_TYPE)m_nCadType; }
			set { m_nCadType = (int)value; }
		}
		/// <summary>
		/// CadToString and CadFromString index this array by the integer value of CAD_TYPE, so the
		/// entry order must follow that enum.
		/// </summary>
		static string[] strCadStrings
			= new string[] { "", "SolidEdge", "InsightConnect",
	"SolidEdgeOffice", "SolidWorks", "Inventor" };
		public string strCadType
		{
			get { return m_strCadType; }
			set { m_strCadType = value; }
		}
		string m_strCadType;
		public void SetCadType(string filePath)
		{
			// Set the CAD format type based on the file extension
			if (string.IsNullOrEmpty(Path.GetExtension(filePath)))
				// no extension, hmm...
				nCadType = CAD_TYPE.SOLIDEDGE;
			else
			{
				// The extension is lowercased and its dot dropped. The four listed extensions give
				// CAD_TYPE.SOLIDWORKS, and every other extension, like a missing one, gives
				// CAD_TYPE.SOLIDEDGE. strCadType is then set to match.
				string strExt = Path.GetExtension(filePath).ToLower().Substring(1);
				if (strExt == "sldprt" | strExt == "sldasm" |
				  strExt == "slddrw" | strExt == "slddwg")
				{
					nCadType = CAD_TYPE.SOLIDWORKS;
				}
				else
				{
					nCadType = CAD_TYPE.SOLIDEDGE;
				}
			}
			strCadType = CadToString(nCadType);
		}
		public static string CadToString(CAD_TYPE nCadType)
		{
			return strCadStrings[(int)nCadType];
		}
		public static CAD_TYPE CadFromString(string strCadType)
		{
			for (int i = 0; i <= strCadStrings.Length - 1; i++)
			{
				// Matching ignores case, and an unknown text throws ArgumentException rather than
				// returning a default.
				if (strCadStrings[i].ToUpper() == strCadType.ToUpper())
					return (CAD_TYPE)i;
			}
			throw new ArgumentException("unknown symbol='" + strCadType + "'");
		}
		#endregion
		public override string ToString()
		{
			// For catalog value 7 and norm value 2, this gives "<catalog name>[007] <norm
			// name>[02] ", then the version, date and track separated by spaces.
			return this.nCatalogID.ToString() + "[" +
				((int)nCatalogID).ToString("000") + "] " +
				this.nNormID.ToString() + "[" +
				((int)nNormID).ToString("00") + "] " +
				strPartVersion + " " +
				dtPartDate + " " +
				strVisNavCat;
		}
	}
}
