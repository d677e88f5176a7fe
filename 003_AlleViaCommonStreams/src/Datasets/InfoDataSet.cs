/*
 * Keeps the SMAPINFO catalog data in three keyed tables: LangInfo has one row per language id,
 * PartInfo one per part index and PartLangInfo one per pair of the two. The typed Add and Find
 * helpers wrap the positional TypedTable calls. Because of the key, Add throws a
 * ConstraintException on a repeated key, while Find returns null for a missing one. The tables are
 * joined only by equal iPart and iLangID values, and no relation checks that a PartLangInfo row's
 * part or language exists.
 */
using System.Data;

namespace AlleVia.Common.Streams.Datasets
{
	/// <summary>
	/// Catalog and part information of SMAPINFO: per language, per part and per part and language.
	/// </summary>
	public class InfoDataSet : DataSet
	{
		public LangInfoDataTable LangInfo { get; private set; }
		public PartInfoDataTable PartInfo { get; private set; }
		public PartLangInfoDataTable PartLangInfo { get; private set; }

		public InfoDataSet()
		{
			DataSetName = "InfoDataSet";
			Tables.Add(LangInfo = new LangInfoDataTable());
			Tables.Add(PartInfo = new PartInfoDataTable());
			Tables.Add(PartLangInfo = new PartLangInfoDataTable());
		}

		public class LangInfoDataTable : TypedTable<LangInfoRow>
		{
			public LangInfoDataTable() : base("LangInfo")
			{
				Column("iLangID", typeof(int));
				Column("strCatPath", typeof(string));
				Column("strCatSpec", typeof(string));
				Key("iLangID");
			}
			/// <summary>
			/// Returns null when no row has this language, so callers must check the result before
			/// reading its fields.
			/// </summary>
			public LangInfoRow FindByiLangID(int iLangID) { return Find(iLangID); }
			public LangInfoRow AddLangInfoRow(int iLangID, string strCatPath, string strCatSpec) { return Add(iLangID, strCatPath, strCatSpec); }
			protected override DataRow NewRowFromBuilder(DataRowBuilder builder) { return new LangInfoRow(builder); }
		}

		public class LangInfoRow : DataRow
		{
			internal LangInfoRow(DataRowBuilder rb) : base(rb) { }
			public int iLangID { get { return (int)this["iLangID"]; } set { this["iLangID"] = value; } }
			public string strCatPath { get { return (string)this["strCatPath"]; } set { this["strCatPath"] = value; } }
			public string strCatSpec { get { return (string)this["strCatSpec"]; } set { this["strCatSpec"] = value; } }
		}

		public class PartInfoDataTable : TypedTable<PartInfoRow>
		{
			public PartInfoDataTable() : base("PartInfo")
			{
				Column("iPart", typeof(int));
				Column("nPriority", typeof(int));
				// guidPart is kept as text, defaulting to the empty string, and is never parsed or
				// checked as a Guid here.
				Column("guidPart", typeof(string));
				Key("iPart");
			}
			public PartInfoRow FindByiPart(int iPart) { return Find(iPart); }
			/// <summary>
			/// AddPartInfoRow(4, 1, g) fills iPart 4, nPriority 1 and guidPart g in that order and
			/// adds the row at once; adding iPart 4 again throws.
			/// </summary>
			public PartInfoRow AddPartInfoRow(int iPart, int nPriority, string guidPart) { return Add(iPart, nPriority, guidPart); }
			protected override DataRow NewRowFromBuilder(DataRowBuilder builder) { return new PartInfoRow(builder); }
		}

		public class PartInfoRow : DataRow
		{
			internal PartInfoRow(DataRowBuilder rb) : base(rb) { }
			public int iPart { get { return (int)this["iPart"]; } set { this["iPart"] = value; } }
			public int nPriority { get { return (int)this["nPriority"]; } set { this["nPriority"] = value; } }
			public string guidPart { get { return (string)this["guidPart"]; } set { this["guidPart"] = value; } }
		}

		public class PartLangInfoDataTable : TypedTable<PartLangInfoRow>
		{
			public PartLangInfoDataTable() : base("PartLangInfo")
			{
				Column("iPart", typeof(int));
				Column("iLangID", typeof(int));
				Column("strPartName", typeof(string));
				Column("strPartFileName", typeof(string));
				Column("strPartFolder", typeof(string));
				// The key is the ordered pair. FindByiPartiLangID(3, 7) finds the row added by
				// AddPartLangInfoRow(3, 7, ...), while (7, 3) is a different key, so part 3 may
				// hold one row for each language.
				Key("iPart", "iLangID");
			}
			public PartLangInfoRow FindByiPartiLangID(int iPart, int iLangID) { return Find(iPart, iLangID); }
			public PartLangInfoRow AddPartLangInfoRow(int iPart, int iLangID, string strPartName, string strPartFileName, string strPartFolder) { return Add(iPart, iLangID, strPartName, strPartFileName, strPartFolder); }
			protected override DataRow NewRowFromBuilder(DataRowBuilder builder) { return new PartLangInfoRow(builder); }
		}

		public class PartLangInfoRow : DataRow
		{
			internal PartLangInfoRow(DataRowBuilder rb) : base(rb) { }
			public int iPart { get { return (int)this["iPart"]; } set { this["iPart"] = value; } }
			public int iLangID { get { return (int)this["iLangID"]; } set { this["iLangID"] = value; } }
			public string strPartName { get { return (string)this["strPartName"]; } set { this["strPartName"] = value; } }
			public string strPartFileName { get { return (string)this["strPartFileName"]; } set { this["strPartFileName"] = value; } }
			public string strPartFolder { get { return (string)this["strPartFolder"]; } set { this["strPartFolder"] = value; } }
		}
	}
}
