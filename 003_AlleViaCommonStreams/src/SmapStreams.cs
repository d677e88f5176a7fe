using System;
using System.Data;
using AlleVia.Common.Streams.Datasets;
using System.ComponentModel;


namespace AlleVia.Common.Streams
{
	#region Single Stream
	/// <summary>
	/// a part of SMAPInfo that handles all the data in one part and one language
	/// </summary>
	public class SingleStream : ISmapStream, IMultiStream, ILangStream, IPartStream
	{
		/// <summary>
		/// see STREAM_TYPE
		/// </summary>
		public STREAM_TYPE nStreamType
		{
			get { return STREAM_TYPE.SINGLESTREAM; }
		}

		/// <summary>
		/// owner
		/// </summary>
		public SMAPInfo parent;

		/// <summary>
		/// part index
		/// </summary>
		private int m_iPart;
		/// <summary>
		/// part index
		/// </summary>
		public int iPart
		{
			get { return m_iPart; }
		}

		/// <summary>
		/// languages index
		/// </summary>
		private Language m_nLangID;
		/// <summary>
		/// languages index
		/// </summary>
		public Language nLangID
		{
			get
			{
				// Zero means no language was set: the UI language is used if the file has it or
				// holds at most one language; otherwise the file's first language is used.
				if (m_nLangID == 0)
				{
					if (si.Langs.Length > 1 && !HasLang(LRS.Instance.Language))
						return si.Langs[0];
					else
						return LRS.Instance.Language;
				}
				else
					return m_nLangID;
			}
		}

		/// <summary>
		/// indicates if the language was set by SetLangID or if nLangID returns a default value
		/// </summary>
		public bool LangLoaded
		{
			get
			{
				return m_nLangID != 0;
			}
		}

		/// <summary>
		/// sets the language ID for all language specific methodes and properties
		/// </summary>
		/// <param name="nLangID"></param>
		public void SetLangID(Language nLangID)
		{
			m_nLangID = nLangID;
		}

		/// <summary>
		/// checks if a language is defined or contains data 
		/// </summary>
		/// <param name="nLangID">the language ID</param>
		/// <returns>indicates if the language is defined or contains data </returns>
		[Browsable(false)]
		public bool HasLang(Language nLangID)
		{
			return parent.HasLang(nLangID);
		}

		/// <summary>
		/// used to distinguish between different ISmapStream classes
		/// </summary>
		[Browsable(false)]
		public SMAPInfo si
		{
			get
			{
				return parent;
			}
		}

		/// <summary>
		/// creates a new SMAPInfo obeject that contains only the data from this part and this language 
		/// </summary>
		/// <returns></returns>
		public SMAPInfo Separate()
		{
			SMAPInfo res = new SMAPInfo();
			// The new SMAPInfo shares this stream's header object instead of copying it, and the
			// part index is reset to 0.
			res.stream = new SingleStream(res, SH, 0); // writes Singlestream exept if SH is from a mulitstream

			res.gs = parent.gs;

			PropertyDataSet pds = res.pm.pds;

			DataRowView rv = null;
			DataRow r = null;

			// Lang property info copay
			foreach (PropertyDataSet.LangRow l in parent.pm.pds.Lang.Rows)
			{
				r = (DataRow)l;
				pds.Lang.ImportRow(r);
			}

			// Part property info copay
			parent.pm.pds.Part.DefaultView.RowFilter = "iPart = " + iPart;
			foreach (DataRowView rowView in parent.pm.pds.Part.DefaultView)
			{
				rv = (DataRowView)rowView;
				pds.Part.ImportRow(rv.Row);
			}
			// Imported rows keep their old part index, so they are renumbered to 0 to match the
			// single part of the result.
			foreach (PropertyDataSet.PartRow p in pds.Part.Rows)
			{
				r = (DataRow)p;
				r["iPart"] = 0;
			}

			// type info copay
			foreach (PropertyDataSet.TypeRow r1 in parent.pm.pds.Type.Rows)
			{
				r = (DataRow)r1;
				pds.Type.ImportRow(r);
			}

			// Accepting changes makes the copied rows look unmodified, as if they had been read
			// from a file.
			pds.AcceptChanges();


			InfoDataSet ids = res.ids;
			// lang info copay
			foreach (InfoDataSet.LangInfoRow l in parent.ids.LangInfo.Rows)
			{
				r = (DataRow)l;
				ids.LangInfo.ImportRow(r);
			}
			// Part info copay
			parent.ids.PartInfo.DefaultView.RowFilter = "iPart = " + iPart;
			foreach (DataRowView rowView in parent.ids.PartInfo.DefaultView)
			{
				rv = (DataRowView)rowView;
				ids.PartInfo.ImportRow(rv.Row);
			}
			// LangPart info copay
			parent.ids.PartLangInfo.DefaultView.RowFilter = "iPart = " + iPart;
			foreach (DataRowView rowView in parent.ids.PartLangInfo.DefaultView)
			{
				rv = (DataRowView)rowView;
				ids.PartLangInfo.ImportRow(rv.Row);
			}

			foreach (InfoDataSet.PartInfoRow r1 in ids.PartInfo.Rows)
			{
				r = (DataRow)r1;
				r["iPart"] = 0;
			}

			foreach (InfoDataSet.PartLangInfoRow r1 in ids.PartLangInfo.Rows)
			{
				r = (DataRow)r1;
				r["iPart"] = 0;
			}
			ids.AcceptChanges();
			return res;
		}

		/// <summary>
		/// logs an exception to the Exceptions channel
		/// </summary>
		/// <param name="ex"></param>
		/// <param name="evType"></param>
		internal void Log(Exception ex, System.Diagnostics.TraceEventType evType = System.Diagnostics.TraceEventType.Error)
		{
			LangTrace.Instance.TraceEvent(evType, ex, "Exceptions", ex.GetType().Name, ex.Message);
		}


		/// <summary>
		/// checks all entries in the streams to be valid
		/// </summary>
		/// <returns></returns>
		public bool Check()
		{
			// Every check runs and logs, even after one fails, so a single call reports all
			// problems at once.
			bool bRet = true;
			if (this.SH == null)
			{
				Log(new NullReferenceException("SH"), System.Diagnostics.TraceEventType.Error);
				bRet = false;
			}
			else if (!this.SH.Check())
				bRet = false;
			if (this.SD == null)
			{
				Log(new NullReferenceException("SD"), System.Diagnostics.TraceEventType.Error);
				bRet = false;
			}
			else if (!this.SD.Check())
				bRet = false;
			// Headers and data are checked for every language of the parent, not just the current
			// one.
			foreach (Language nLangID in parent.Langs)
			{
				if (!this.LH(nLangID).Check())
					bRet = false;
				if (!this.LD(nLangID).Check())
					bRet = false;
			}
			return bRet;
		}


		/// <summary>
		/// Initializes a new instance of the SingleStream class
		/// </summary>
		/// <param name="parent">parent class in which this object is a member</param>
		public SingleStream(SMAPInfo parent)
		{
			this.parent = parent;
			m_iPart = 0;
			m_nLangID = 0;
			m_SH = new StreamHeader(this);
		}

		/// <summary>
		/// Initializes a new instance of the SingleStream class
		/// </summary>
		/// <param name="parent">parent class in which this object is a member</param>
		/// <param name="nLangID">all language specific accesses default to this language ID</param>
		public SingleStream(SMAPInfo parent, Language nLangID)
		{
			this.parent = parent;
			m_iPart = 0;
			m_nLangID = nLangID;
			m_SH = new StreamHeader(this);
		}

		/// <summary>
		/// Initializes a new instance of the SingleStream class
		/// </summary>
		/// <param name="parent">parent class in which this object is a member</param>
		/// <param name="iPart">part index</param>
		/// <param name="nLangID">all language specific accesses default to this language ID</param>
		public SingleStream(SMAPInfo parent, int iPart, Language nLangID)
		{
			this.parent = parent;
			m_iPart = iPart;
			m_nLangID = nLangID;
			m_SH = new StreamHeader(this);
		}

		/// <summary>
		/// Initializes a new instance of the SingleStream class for internal use
		/// </summary>
		/// <param name="parent">parent class in which this object is a member</param>
		/// <param name="sh">can be created externaly for a stream in general and then be used subsequently with all SingleStreams</param>
		/// <param name="iPart">part index</param>
		public SingleStream(SMAPInfo parent, StreamHeader sh, int iPart)
		{
			this.parent = parent;
			m_iPart = iPart;
			m_nLangID = 0;
			m_SH = sh;
		}

		/// <summary>
		/// disposes all child nodes
		/// </summary>
		public void Dispose()
		{
			SH.Dispose();
			SD.Dispose();
			LD().Dispose();
		}


		private StreamHeader m_SH;
		/// <summary>
		/// gives access to the part-independent part of the stream
		/// since 5.0
		/// </summary>
		[Browsable(false)]
		public StreamHeader SH
		{
			get { return this.m_SH; }
			set { this.m_SH = value; }
		}

		/// <summary>
		/// gives access to the part-dependant part of the stream
		/// </summary>
		[Browsable(false)]
		public StreamData SD
		{
			// A new wrapper is built on every access; its data lives in the parent's DataSet rows.
			get { return new StreamData(this, iPart); }
		}

		/// <summary>
		/// gives access to the language data that was loaded with LD
		/// </summary>
		/// <returns></returns>
		[Browsable(false)]
		public LangHeader LH()
		{
			return LH(nLangID);
		}

		/// <summary>
		/// gives access to the language data that is specified with parameter
		/// </summary>
		/// <param name="nLangID"></param>
		/// <returns></returns>
		[Browsable(false)]
		public LangHeader LH(Language nLangID)
		{
			return new LangHeader(this, nLangID);
		}

		/// <summary>
		/// gives access to the LD information that was loaded with LD
		/// </summary>
		[Browsable(false)]
		public LangData LD()
		{
			return new LangData(this, nLangID, m_iPart);
		}

		/// <summary>
		/// gives access to the LD information
		/// </summary>
		[Browsable(false)]
		public LangData LD(int iPart)
		{
			return new LangData(this, nLangID, iPart);
		}

		/// <summary>
		/// gives access to the LD information
		/// </summary>
		[Browsable(false)]
		public LangData LD(Language nLangID)
		{
			return new LangData(this, nLangID, m_iPart);
		}

		/// <summary>
		/// gives access to the LD information
		/// </summary>
		[Browsable(false)]
		public LangData LD(Language nLangID, int iPart)
		{
			return new LangData(this, nLangID, iPart);
		}



		/// <summary>
		/// file name part
		/// </summary>
		public string strPartFileName
		{
			get
			{
				return LH().LD(iPart).strPartFileName;
			}
			set
			{
				LH().LD(iPart).strPartFileName = value;
			}
		}
		/// <summary>
		/// location path part without file name
		/// </summary>
		public string strPartFolder
		{
			get
			{
				return LH().LD(iPart).strPartFolder;
			}
			set
			{
				LH().LD(iPart).strPartFolder = value;
			}
		}
		/// <summary>
		/// location path and file name parts
		/// </summary>
		public string strFullPath
		{
			get
			{
				// The folder and file name are read separately and joined with Path.Combine.
				return System.IO.Path.Combine(new string[] { 
				    LH().LD(iPart).strPartFolder,
				    LH().LD(iPart).strPartFileName
				});
			}
		}


		/// <summary>
		/// display Languages and Category information
		/// </summary>
		/// <returns></returns>
		public override string ToString()
		{
			return SH.ToString() + "; " + LH().ToString();
		}
	}
	#endregion

	#region Multi Stream
	/// <summary>
	/// a part of SMAPInfo that handles all the data in multiple parts and one language
	/// </summary>
	public class MultiStream : ISmapStream
	{
		/// <summary>
		/// see STREAM_TYPE
		/// </summary>
		public STREAM_TYPE nStreamType
		{
			get { return STREAM_TYPE.MULTISTREAM; }
		}

		/// <summary>
		/// owner
		/// </summary>
		public SMAPInfo parent;

		/// <summary>
		/// counts the part in this stream
		/// </summary>
		public int nPartCount
		{
			get { return si.ids.PartInfo.Rows.Count; }
		}

		/// <summary>
		/// counts the number of languages in this stream
		/// </summary>
		public int nLangCount
		{
			get { return si.ids.LangInfo.Rows.Count; }
		}

		/// <summary>
		/// checks if a language is defined or contains data 
		/// </summary>
		/// <param name="nLangID">the language ID</param>
		[Browsable(false)]
		public bool HasLang(Language nLangID)
		{
			return parent.HasLang(nLangID);
		}

		/// <summary>
		/// used to distinguish between different ISmapStream classes
		/// </summary>
		[Browsable(false)]
		public SMAPInfo si
		{
			get
			{
				return parent;
			}
		}


		/// <summary>
		/// Initializes a new instance of the StreamMulti class
		/// </summary>
		/// <param name="parent">parent class in which this object is a member</param>
		public MultiStream(SMAPInfo parent)
		{
			this.parent = parent;
			this.m_SH = new StreamHeader(this);
		}

		/// <summary>
		/// Lets several streams share one StreamHeader instance.
		/// </summary>
		public MultiStream(SMAPInfo parent, StreamHeader SH)
		{
			this.parent = parent;
			this.m_SH = SH;
		}

		/// <summary>
		/// disposes all child nodes
		/// </summary>
		public void Dispose()
		{
			SH.Dispose();
		}

		/// <summary>
		/// logs an exception to the Exceptions channel
		/// </summary>
		/// <param name="ex"></param>
		/// <param name="evType"></param>
		internal void Log(Exception ex, System.Diagnostics.TraceEventType evType = System.Diagnostics.TraceEventType.Error)
		{
			LangTrace.Instance.TraceEvent(evType, ex, "Exceptions", ex.GetType().Name, ex.Message);
		}


		/// <summary>
		/// checks all entries in the streams to be valid
		/// </summary>
		/// <returns></returns>
		public bool Check()
		{
			bool bRet = false;
			int i = 0;
			bRet = true;
			// A multistream with no parts or no languages is logged as invalid, but the remaining
			// checks still run.
			if (this.nPartCount < 1)
			{
				Log(new NoPartsException(), System.Diagnostics.TraceEventType.Error);
				bRet = false;
			}
			if (this.nLangCount < 1)
			{
				Log(new NoLangsException(), System.Diagnostics.TraceEventType.Error);
				bRet = false;
			}
			if (this.SH == null)
			{
				Log(new NullReferenceException("SH"), System.Diagnostics.TraceEventType.Error);
				bRet = false;
			}
			else if (!this.SH.Check())
				bRet = false;
			// Part indexes are assumed to run from 0 to nPartCount - 1 with no gaps.
			for (i = 0; i <= nPartCount - 1; i++)
			{
				if (!this.SD(i).Check())
					bRet = false;
			}
			foreach (Language nLangID in parent.Langs)
			{
				if (!this.LH(nLangID).Check())
					bRet = false;
				for (i = 0; i <= nPartCount - 1; i++)
				{
					if (!this.LD(nLangID, i).Check())
						bRet = false;
				}
			}
			return bRet;
		}


		/// <summary>
		/// contains information that describes the whole document exept for the translation and size information
		/// </summary>
		public StreamHeader m_SH;
		/// <summary>
		/// gives access to the part-independent part of the stream
		/// since 5.0
		/// </summary>
		[Browsable(false)]
		public StreamHeader SH
		{
			get { return this.m_SH; }
			set { this.m_SH = value; }
		}

		/// <summary>
		/// gives access to the language data of the current language
		/// </summary>
		/// <returns></returns>
		public LangHeader LH()
		{
			// Unlike SingleStream, this always uses the UI language, even when the file lacks it.
			return LH(LRS.Instance.Language);
		}
		/// <summary>
		/// gives access to the language data that is specified with parameter
		/// </summary>
		/// <param name="nLangID"></param>
		/// <returns></returns>
		[Browsable(false)]
		public LangHeader LH(Language nLangID)
		{
			return new LangHeader(this, nLangID);
		}


		/// <summary>
		/// gives access to the part-dependant part of the stream
		/// </summary>
		[Browsable(false)]
		public StreamData SD(int iPart)
		{
			return new StreamData(this, iPart);
		}

		/// <summary>
		/// gives access to the LD information
		/// </summary>
		[Browsable(false)]
		public LangData LD(Language nLangID, int iPart)
		{
			return new LangData(this, nLangID, iPart);
		}



		/// <summary>
		/// easy access to CatData parts
		/// </summary>
		/// <param name="iPart"></param>
		/// <returns></returns>
		[Browsable(false)]
		public SingleStream this[int iPart]
		{
			get
			{
				// The part view shares this stream's header and starts with no language set.
				return new SingleStream(parent, this.SH, iPart);
			}
		}


		/// <summary>
		/// display Languages, file counter and Category information
		/// </summary>
		/// <returns></returns>
		public override string ToString()
		{
			return SH.ToString() + "; " + LH().ToString() + "; #" + nPartCount.ToString();
		}
	}
	#endregion


	/// <summary>
	/// contains part-specific stream information
	/// priority and guid for all parts
	/// </summary>
	public class StreamData : IPartStream
	{
		#region Constants
		/// <summary>
		/// value for SMAP stream priority of highest priority
		/// </summary>
		public const int MAX_PRIORITY = 10;
		/// <summary>
		/// value for SMAP stream priority of lowest priority
		/// </summary>
		public const int MIN_PRIORITY = 1;
		/// <summary>
		/// value for SMAP stream priority of default priority
		/// </summary>
		public const int DEF_PRIORITY = 1;
		#endregion




		/// <summary>
		/// part index
		/// </summary>
		private int m_iPart;
		/// <summary>
		/// part index
		/// </summary>
		public int iPart
		{
			get { return m_iPart; }
		}

		/// <summary>
		/// Initializes a new instance of the StreamData class
		/// </summary>
		/// <param name="parent">parent class in which this object is a member</param>
		public StreamData(IStream parent)
		{
			this.parent = parent;
			m_iPart = 0;
		}


		/// <summary>
		/// Initializes a new instance of the StreamData class
		/// </summary>
		/// <param name="parent">parent class in which this object is a member</param>
		/// <param name="iPart">part index</param>
		public StreamData(IStream parent, int iPart)
		{
			this.parent = parent;
			m_iPart = iPart;
		}


		/// <summary>
		/// no effect
		/// </summary>
		public void Dispose()
		{
		}

		/// <summary>
		/// owner
		/// </summary>
		protected IStream parent;

		/// <summary>
		/// used to distinguish between different ISmapStream classes
		/// </summary>
		[Browsable(false)]
		public SMAPInfo si
		{
			get
			{
				return parent.si;
			}
		}

		/// <summary>
		/// shortcut for read and write operations on the stream
		/// </summary>
		[Browsable(false)]
		private InfoDataSet.PartInfoRow row
		{
			get
			{
				DataRow r = si.ids.PartInfo.FindByiPart(this.iPart);
				if (r == null)
				{
					// not added before a value is set (rowSet), so reading adds nothing
					r = si.ids.PartInfo.NewRow();
					r.ItemArray = new object[] { this.m_iPart, 0, Guids.EMPTY_GUID };
				}
				return (InfoDataSet.PartInfoRow)r;
			}
		}

		private InfoDataSet.PartInfoRow rowSet
		{
			get
			{
				InfoDataSet.PartInfoRow r = row;
				if (r.RowState == DataRowState.Detached) si.ids.PartInfo.Rows.Add(r);
				return r;
			}
		}

		/// <summary>
		/// logs an exception to the Exceptions channel
		/// </summary>
		/// <param name="ex"></param>
		/// <param name="evType"></param>
		internal void Log(Exception ex, System.Diagnostics.TraceEventType evType = System.Diagnostics.TraceEventType.Error)
		{
			LangTrace.Instance.TraceEvent(evType, ex, "Exceptions", ex.GetType().Name, ex.Message);
		}


		/// <summary>
		/// checks if the class is in a valid state
		/// </summary>
		/// <returns></returns>
		public bool Check()
		{
			bool bRet = true;
			// Zero counts as "not set" and is allowed; any other value must lie in 1..10, so 11 or
			// -1 is logged.
			if ((nPriority > MAX_PRIORITY | nPriority < MIN_PRIORITY) & nPriority != 0)
			{
				Log(new InvalidPriorityException(nPriority.ToString()), System.Diagnostics.TraceEventType.Error);
				bRet = false;
			}
			return bRet;
		}




		/// <summary>
		/// gets or sets the priority of this part
		/// </summary>
		public int nPriority
		{
			get { return row.nPriority; }
			set { rowSet.nPriority = value; }
		}

		/// <summary>
		/// gets or sets the GUID for this part
		/// </summary>
		public string guidPart
		{
			get { return row.guidPart; }
			set { rowSet.guidPart = value; }
		}

		/// <summary>
		/// returns the part count for multi streams
		/// </summary>
		/// <returns></returns>
		public override string ToString()
		{
			if (si.nStreamType == STREAM_TYPE.MULTISTREAM)
				return si.ms.nPartCount.ToString();
			else
				return "";
		}
	}


	/// <summary>
	/// contains language-specific data that holds for all parts
	/// </summary>
	public class LangHeader : ILangStream
	{
		/// <summary>
		/// owner
		/// </summary>
		protected IStream parent;

		/// <summary>
		/// used to distinguish between different ISmapStream classes
		/// </summary>
		[Browsable(false)]
		public SMAPInfo si
		{
			get
			{
				return parent.si;
			}
		}

		/// <summary>
		/// Initializes a new instance of the LangHeader class
		/// </summary>
		/// <param name="parent">parent class in which this object is a member</param>
		public LangHeader(IStream parent)
		{
			this.parent = parent;
			m_nLangID = LRS.Instance.Language;
		}

		/// <summary>
		/// Initializes a new instance of the LangHeader class
		/// </summary>
		/// <param name="parent">parent class in which this object is a member</param>
		/// <param name="nLangID">see definition</param>
		public LangHeader(IStream parent, Language nLangID)
		{
			this.parent = parent;
			m_nLangID = nLangID;
		}

		/// <summary>
		/// no effect
		/// </summary>
		public void Dispose()
		{
		}




		#region language specific entries

		private Language m_nLangID;
		/// <summary>
		/// read-only
		/// language ID for all language specific members
		/// </summary>
		public Language nLangID
		{
			get { return m_nLangID; }
		}

		/// <summary>
		/// shortcut for read and write operations on the stream
		/// </summary>
		[Browsable(false)]
		private InfoDataSet.LangInfoRow row
		{
			get
			{
				DataRow r = si.ids.LangInfo.FindByiLangID((int)this.m_nLangID);
				if (r == null)
				{
					// not added before a value is set (rowSet), so reading adds nothing
					r = si.ids.LangInfo.NewRow();
					r.ItemArray = new object[] { (int)this.m_nLangID, "", "" };
				}
				return (InfoDataSet.LangInfoRow)r;
			}
		}

		private InfoDataSet.LangInfoRow rowSet
		{
			get
			{
				InfoDataSet.LangInfoRow r = row;
				if (r.RowState == DataRowState.Detached) si.ids.LangInfo.Rows.Add(r);
				return r;
			}
		}
		/// <summary>
		/// logs an exception to the Exceptions channel
		/// </summary>
		/// <param name="ex"></param>
		/// <param name="evType"></param>
		internal void Log(Exception ex, System.Diagnostics.TraceEventType evType = System.Diagnostics.TraceEventType.Error)
		{
			LangTrace.Instance.TraceEvent(evType, ex, "Exceptions", ex.GetType().Name, ex.Message);
		}


		/// <summary>
		/// checks if the class is in a valid state
		/// </summary>
		/// <returns></returns>
		public bool Check()
		{
			bool bRet = true;
			// An empty path is an error, and so is one longer than 255 characters; both cases are
			// logged.
			if (this.strCatPath.Length < 1)
			{
				Log(new EmptyCategoryException(nLangID), System.Diagnostics.TraceEventType.Error);
				bRet = false;
			}
			if (this.strCatPath.Length > 255)
			{
				Log(new LongCategoryException(nLangID), System.Diagnostics.TraceEventType.Error);
				bRet = false;
			}
			return bRet;
		}

		private bool bCatsUpToDate;
		private string[] m_cats;

		/// <summary>
		/// category path of language specific documents
		/// </summary>
		public string strCatPath
		{
			get { return row.strCatPath; }
			set
			{
				if (value == null)
					value = "";
				rowSet.strCatPath = value;
				// Invalidates the split cache; changes made directly to the row bypass this flag
				// and leave getCatLevels stale.
				bCatsUpToDate = false;
			}
		}

		/// <summary>
		/// category path information as string array
		/// </summary>
		/// <returns>the number of path elements</returns>
		public int getCatLevelSum()
		{
			return getCatLevels().Length;
		}

		/// <summary>
		/// category path information as string array
		/// </summary>
		/// <returns>a string array of path elements</returns>
		public string[] getCatLevels()
		{
			if (!this.bCatsUpToDate)
			{
				// A trailing separator is trimmed so it adds no empty last level; an empty path
				// still yields one empty element, so the count is 1.
				m_cats = row.strCatPath.TrimEnd(SMAPInfo.CATEGORY_SEPARATOR).Split(SMAPInfo.CATEGORY_SEPARATOR);
				bCatsUpToDate = true;
			}
			return m_cats;
		}

		/// <summary>
		/// category of language specific documents to match for navigation compatibility
		/// </summary>
		public string strCatSpec
		{
			get
			{
				if (row.strCatSpec == null)
					return "";
				else
					return row.strCatSpec;
			}
			set { rowSet.strCatSpec = value; }
		}


		/// <summary>
		/// last category path element
		/// </summary>
		public string strEndCat
		{
			get
			{
				return SMAPInfo.GetLastCat(strCatPath);
			}
		}

		/// <summary>
		/// category path information for dmu
		/// </summary>
		public string strVisNavPath
		{
			get
			{
				// The header's dot-separated node parent is turned into a category path by
				// swapping '.' for the separator.
				string path = StreamHeader.GetNodeParent(si.stream.SH.strVisNavCat).Replace('.', SMAPInfo.CATEGORY_SEPARATOR);
				string end = strEndCat;
				if (end.Length == 0 && si.ids.LangInfo.FindByiLangID((int)SMAPInfo.DefaultLanguage) != null)
					end = SMAPInfo.GetLastCat(si.ids.LangInfo.FindByiLangID((int)SMAPInfo.DefaultLanguage).strCatPath);
				if (end.Length > 0)
				{
					path += SMAPInfo.CATEGORY_SEPARATOR;
					path += end;
				}
				else
					path += SMAPInfo.CATEGORY_SEPARATOR + si.stream.SH.strVisNavCat;
				return path;
			}
		}



		/// <summary>
		/// gives access to the LD information
		/// </summary>
		[Browsable(false)]
		public LangData LD(int iPart)
		{
			return new LangData(this, nLangID, iPart);
		}
		#endregion


		/// <summary>
		/// display Langauges information
		/// </summary>
		/// <returns></returns>
		public override string ToString()
		{
			// Lists every language of the file, not just nLangID, e.g. "L2 [DE EN]".
			string code = "L" + si.Langs.Length + " [";
			foreach (Language nLangID in si.Langs)
				code += LRS.LangToSymbol(nLangID) + " ";
			return code.Trim() + "]";
		}
	}

}
