/*
 * Holds the per-language, per-part texts of a stream (part name, part file name, part folder) in
 * rows of the PartLangInfo table, reached through parent.si and keyed by iPart and nLangID.
 * Getters read through row, which never adds to the table, and setters write through rowSet, which
 * adds the row on first write. Check validates the row and logs each failure. strPartPath combines
 * folder and file into a path whose form depends on the stream version.
 */
using System;
using System.IO;
using System.ComponentModel;
using System.Diagnostics;

namespace AlleVia.Common.Streams
{
	public class LangData : IMultiStream, ILangStream
	{
		#region Serialization data
		/// <summary>
		/// Part index; it is 0 when the two-argument constructor is used.
		/// </summary>
		private int m_iPart;
		private Language m_nLangID;
		#endregion
		#region Arificial properties
		public int iPart
		{
			get { return m_iPart; }
		}
		public Language nLangID
		{
			get { return m_nLangID; }
		}
		#endregion
		#region Row access
		[Browsable(false)]
		Datasets.InfoDataSet.PartLangInfoRow row
		{
			get
			{
				// An empty row when none exists; it is added only when a value is set (rowSet),
				// so reading adds nothing.
				System.Data.DataRow dr = si.ids.PartLangInfo.FindByiPartiLangID(iPart, (int)nLangID);
				if (dr == null)
				{
					dr = si.ids.PartLangInfo.NewRow();
					// The values must follow the table's column order: the two keys, then empty
					// strings for the text columns, so getters and Check see "" rather than
					// failing when no row exists yet.
					dr.ItemArray = new object[] { iPart, (int)nLangID, "", "", "" };
				}
				return (Datasets.InfoDataSet.PartLangInfoRow)dr;
			}
		}
		Datasets.InfoDataSet.PartLangInfoRow rowSet
		{
			get
			{
				Datasets.InfoDataSet.PartLangInfoRow r = row;
				// A detached row came from row's fallback; adding it here makes the write persist,
				// so later reads find it through FindByiPartiLangID instead of building a fresh
				// empty row.
				if (r.RowState == System.Data.DataRowState.Detached) si.ids.PartLangInfo.Rows.Add(r);
				return r;
			}
		}
		#endregion
		#region IMultiStream Members
		protected IStream parent;
		[Browsable(false)]
		public SMAPInfo si
		{
			// Every row access goes through parent, so parent must lead to a SMAPInfo before any
			// property is read.
			get { return parent.si; }
		}
		public LangData(IStream parent, Language nLangID)
		{
			this.parent = parent;
			m_iPart = 0;
			m_nLangID = nLangID;
		}
		public LangData(IStream parent, Language nLangID, int iPart)
		{
			this.parent = parent;
			m_iPart = iPart;
			m_nLangID = nLangID;
		}
		public void Dispose() { }
		internal void Log(Exception ex,
			TraceEventType evType = TraceEventType.Error)
		{
			Singleton<LangTrace>.Instance.TraceEvent(evType,
				ex, "Exceptions",
				ex.GetType().Name, ex.Message);
		}
		public bool Check()
		{
			bool b = false;
			b = true;
			// check part name
			if (row.strPartName.Length < 1)
			{
				// Check logs and carries on rather than returning, so one call reports both the
				// part-name rule and the file-name rule.
				Log(new EmptyPartNameException(nLangID, iPart));
				b = false;
			}
			// check part file name
			if ((si.nStreamType == STREAM_TYPE.MULTISTREAM) & (row.strPartFileName.Length < 1))
			{
				// A file name is required only for MULTISTREAM streams, and other stream types may
				// leave it empty.
				Log(new EmptyFileNameException(nLangID, iPart));
				b = false;
			}

			return b;
		}
		#endregion
		#region Data access
		private static string[] strInvalid = new string[1] { "ï" };
		private static string[] strReplace = new string[1] { "d'" };
		/// <summary>
		/// Replaces each strInvalid entry with the strReplace entry at the same index, so the two
		/// arrays must stay the same length.
		/// </summary>
		public static string RepairPath(string strPath)
		{
			for (int i = 0; i <= strInvalid.Length - 1; i++)
			{
				strPath = strPath.Replace(strInvalid[i], strReplace[i]);
			}
			return strPath;
		}
		/// <summary>
		/// Returns true as soon as any invalid string is found and false when none is.
		/// </summary>
		public static bool PathNeedRepair(string strPath)
		{
			for (int i = 0; i <= strInvalid.Length - 1; i++)
			{
				if (strPath.Contains(strInvalid[i]))
					return true;
			}
			return false;
		}
		public string strPartName
		{
			get
			{
				return row.strPartName;
			}
			set { rowSet.strPartName = value; }
		}
		// eliminate those beastly strings
		public string strPartFileName
		{
			// The stored value stays as it was written, and only the returned copy is repaired.
			get { return RepairPath(row.strPartFileName); }
			set { rowSet.strPartFileName = value; }
		}
		public string strPartFolder
		{
			get
			{
				return RepairPath(row.strPartFolder);
			}
			set { rowSet.strPartFolder = value; }
		}
		public static string[,] CAT_REPL_FINDS =
			new string[1, 6] { { "_", " ", "/", "-", ":", "°" } };
		/// <summary>
		/// Row i of repl_finds holds the replacement in column 0 and the strings to find in columns
		/// 1 onward. With CAT_REPL_FINDS, "A/B:C°" becomes "A_B_C_". A table with a single column
		/// has nothing to find and returns what unchanged.
		/// </summary>
		public static string ReplaceAll(string what, string[,] repl_finds)
		{
			int i, j;
			string strReturn;
			if (repl_finds.GetUpperBound(1) < 1)
			{
				return what;
			}
			strReturn = what;
			for (i = 0; i <= repl_finds.GetUpperBound(0); i++)
			{
				string strReplace = repl_finds[i, 0];
				for (j = 1; j <= repl_finds.GetUpperBound(1); j++)
				{
					strReturn = strReturn.Replace(repl_finds[i, j],
						strReplace);
				}
			}
			return strReturn;
		}
		public string strPartPath(bool AddVersionSuffix)
		{
			string ret_Folder = row.strPartFolder;
			string ret_File = row.strPartFileName;
			// From stream version 6.5 on, an empty folder falls back to the last category of this
			// language's category path with CAT_REPL_FINDS applied, and the file name keeps no
			// folder part. With the suffix, "p.par" and part version "2.1" give "p_v2.1.par".
			// Earlier versions combine the raw folder and file, and both paths are repaired at the
			// end.
			if (si.StreamVersion.CompareTo(new Version(6, 5)) >= 0)
			{
				if (ret_Folder.Length == 0)
				{
					ret_Folder = ReplaceAll(SMAPInfo.GetLastCat(si.stream.LH(nLangID).strCatPath), CAT_REPL_FINDS);
				}
				ret_File = AddVersionSuffix
				  ? string.Format("{0}_v{1}{2}",
				  Path.GetFileNameWithoutExtension(strPartFileName),
				  si.stream.SH.strPartVersion,
				  Path.GetExtension(strPartFileName))
				  : Path.GetFileName(strPartFileName);
			}
			return RepairPath(Path.Combine(ret_Folder, ret_File));
		}
		#endregion
		#region Pseudo-links
		[Browsable(false)]
		public StreamData SD
		{
			// A new object is built on each access, keyed by this part's index.
			get { return new StreamData(si.stream, iPart); }
		}
		[Browsable(false)]
		public LangHeader LH
		{
			get { return new LangHeader(si.stream, nLangID); }
		}
		#endregion
	}
}
