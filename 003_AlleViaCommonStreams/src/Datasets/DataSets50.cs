/*
 * Typed DataSets for the SMAPINFO 5.0 layout. InfoDataSet50 holds per-language catalog data, part
 * keys and part names per language. PropertyDataSet50 holds properties, their value per part,
 * their names per language and the unit per unit class. Each table declares its columns and key in
 * its constructor. Tables with a typed row expose read-only accessors, while PartInfo and Part
 * keep plain DataRows read by column name.
 */
using System.Data;

namespace AlleVia.Common.Streams.Datasets
{
	/// <summary>
	/// SMAPINFO 5.0 info tables. The 5.0 layout matches columns by position and holds only
	/// String, Int32 and Double columns, so their order and types are fixed.
	/// </summary>
	public class InfoDataSet50 : DataSet
	{
		public LangInfoDataTable LangInfo { get; private set; }
		public PartInfoDataTable PartInfo { get; private set; }
		public PartLangInfoDataTable PartLangInfo { get; private set; }

		public InfoDataSet50()
		{
			DataSetName = "InfoDataSet50";
			// Tables are added in this order, so the Tables index is LangInfo 0, PartInfo 1,
			// PartLangInfo 2.
			Tables.Add(LangInfo = new LangInfoDataTable());
			Tables.Add(PartInfo = new PartInfoDataTable());
			Tables.Add(PartLangInfo = new PartLangInfoDataTable());
		}

		public class LangInfoDataTable : TypedTable<LangInfoRow>
		{
			public LangInfoDataTable() : base("LangInfo")
			{
				// Declaration order is the position the 5.0 layout reads, so a column inserted
				// here shifts every later one.
				Column("iLangID", typeof(int));
				Column("strCatPath", typeof(string));
				Column("strCatSpec", typeof(string));
				Column("strPartFolder", typeof(string));
				Key("iLangID");
			}
			public LangInfoRow FindByiLangID(int iLangID) { return Find(iLangID); }
			/// <summary>
			/// Rows created by this table are LangInfoRow; only strPartFolder has a typed accessor,
			/// and other columns are read by name.
			/// </summary>
			protected override DataRow NewRowFromBuilder(DataRowBuilder builder) { return new LangInfoRow(builder); }
		}

		public class LangInfoRow : DataRow
		{
			internal LangInfoRow(DataRowBuilder rb) : base(rb) { }
			public string strPartFolder { get { return (string)this["strPartFolder"]; } }
		}

		/// <summary>
		/// There is no NewRowFromBuilder override, so rows stay plain DataRow.
		/// </summary>
		public class PartInfoDataTable : TypedTable<DataRow>
		{
			public PartInfoDataTable() : base("PartInfo")
			{
				Column("iPart", typeof(int));
				Column("nPriority", typeof(int));
				Key("iPart");
			}
		}

		public class PartLangInfoDataTable : TypedTable<PartLangInfoRow>
		{
			public PartLangInfoDataTable() : base("PartLangInfo")
			{
				Column("iPart", typeof(int));
				Column("iLangID", typeof(int));
				Column("strPartName", typeof(string));
				Column("strPartFileName", typeof(string));
				Column("strPartSubFolder", typeof(string));
				// One part name, file name and subfolder per part and language.
				Key("iPart", "iLangID");
			}
			protected override DataRow NewRowFromBuilder(DataRowBuilder builder) { return new PartLangInfoRow(builder); }
		}

		public class PartLangInfoRow : DataRow
		{
			internal PartLangInfoRow(DataRowBuilder rb) : base(rb) { }
			/// <summary>
			/// Getters unbox directly, so each must match its column type: int for iPart and
			/// iLangID, string for the rest.
			/// </summary>
			public int iPart { get { return (int)this["iPart"]; } }
			public int iLangID { get { return (int)this["iLangID"]; } }
			public string strPartName { get { return (string)this["strPartName"]; } }
			public string strPartFileName { get { return (string)this["strPartFileName"]; } }
			public string strPartSubFolder { get { return (string)this["strPartSubFolder"]; } }
		}
	}

	/// <summary>
	/// SMAPINFO 5.0 characteristic tables (positional, see InfoDataSet50); units were kept per
	/// unit class.
	/// </summary>
	public class PropertyDataSet50 : DataSet
	{
		public TypeDataTable Type { get; private set; }
		public PartDataTable Part { get; private set; }
		public LangDataTable Lang { get; private set; }
		public UnitDataTable Unit { get; private set; }

		public PropertyDataSet50()
		{
			DataSetName = "PropertyDataSet50";
			// Order here fixes the Tables index: Type 0, Part 1, Lang 2, Unit 3.
			Tables.Add(Type = new TypeDataTable());
			Tables.Add(Part = new PartDataTable());
			Tables.Add(Lang = new LangDataTable());
			Tables.Add(Unit = new UnitDataTable());
		}

		public class TypeDataTable : TypedTable<TypeRow>
		{
			public TypeDataTable() : base("Type")
			{
				Column("iProp", typeof(int));
				Column("nPropUnitClass", typeof(int));
				Column("strPropVariable", typeof(string));
				// One row per property, keyed by iProp.
				Key("iProp");
			}
			protected override DataRow NewRowFromBuilder(DataRowBuilder builder) { return new TypeRow(builder); }
		}

		public class TypeRow : DataRow
		{
			internal TypeRow(DataRowBuilder rb) : base(rb) { }
			public int iProp { get { return (int)this["iProp"]; } }
			public int nPropUnitClass { get { return (int)this["nPropUnitClass"]; } }
			public string strPropVariable { get { return (string)this["strPropVariable"]; } }
		}

		public class PartDataTable : TypedTable<DataRow>
		{
			public PartDataTable() : base("Part")
			{
				Column("iProp", typeof(int));
				Column("iPart", typeof(int));
				// A property's value for a part is held as both number and text, and nValFormat is
				// an Int32 column here.
				Column("numVal", typeof(double));
				Column("strVal", typeof(string));
				Column("nValFormat", typeof(int));
				Key("iProp", "iPart");
			}
		}

		public class LangDataTable : TypedTable<LangRow>
		{
			public LangDataTable() : base("Lang")
			{
				Column("iProp", typeof(int));
				Column("iLangID", typeof(int));
				Column("strPropName", typeof(string));
				// One display name per property and language.
				Key("iProp", "iLangID");
			}
			protected override DataRow NewRowFromBuilder(DataRowBuilder builder) { return new LangRow(builder); }
		}

		public class LangRow : DataRow
		{
			internal LangRow(DataRowBuilder rb) : base(rb) { }
			public int iProp { get { return (int)this["iProp"]; } }
			public int iLangID { get { return (int)this["iLangID"]; } }
			public string strPropName { get { return (string)this["strPropName"]; } }
		}

		public class UnitDataTable : TypedTable<UnitRow>
		{
			public UnitDataTable() : base("Unit")
			{
				Column("iUnitClass", typeof(int));
				Column("nUnit", typeof(int));
				Column("strCustomUnit", typeof(string));
				// Keyed by unit class alone, so each class holds a single unit and custom unit
				// text, found with FindByiUnitClass.
				Key("iUnitClass");
			}
			public UnitRow FindByiUnitClass(int iUnitClass) { return Find(iUnitClass); }
			protected override DataRow NewRowFromBuilder(DataRowBuilder builder) { return new UnitRow(builder); }
		}

		public class UnitRow : DataRow
		{
			internal UnitRow(DataRowBuilder rb) : base(rb) { }
			/// <summary>
			/// There is no accessor for iUnitClass; read it by name.
			/// </summary>
			public int nUnit { get { return (int)this["nUnit"]; } }
			public string strCustomUnit { get { return (string)this["strCustomUnit"]; } }
		}
	}
}
