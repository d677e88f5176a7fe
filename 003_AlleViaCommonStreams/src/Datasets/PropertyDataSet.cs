/*
 * Stores the characteristics in four tables keyed by the property index iProp: Type has one row
 * per property, Part one per property and part, Lang one per property and language, and Val one
 * per property, part and value index. Rows of the other tables point to their Type row only by
 * iProp value. No relation checks this, and removing a Type row leaves its part, name and value
 * rows in place. Every table has typed Add and Find helpers over the positional TypedTable
 * methods, so argument order must follow column order.
 */
using System.Data;

namespace AlleVia.Common.Streams.Datasets
{
	/// <summary>
	/// Characteristics of SMAPINFO: their type, value per part, name per language and the further
	/// values of intervals and vectors.
	/// </summary>
	public class PropertyDataSet : DataSet
	{
		public TypeDataTable Type { get; private set; }
		public PartDataTable Part { get; private set; }
		public LangDataTable Lang { get; private set; }
		public ValDataTable Val { get; private set; }

		public PropertyDataSet()
		{
			DataSetName = "PropertyDataSet";
			Tables.Add(Type = new TypeDataTable());
			Tables.Add(Part = new PartDataTable());
			Tables.Add(Lang = new LangDataTable());
			Tables.Add(Val = new ValDataTable());
		}

		public class TypeDataTable : TypedTable<TypeRow>
		{
			public TypeDataTable() : base("Type")
			{
				Column("iProp", typeof(int));
				Column("nUnitClass", typeof(int));
				// nUnit is an int here, while UnitManDataSet keys units by an int class and a
				// short unit, so a lookup with this value needs a cast to short.
				Column("nUnit", typeof(int));
				Column("strCustomUnit", typeof(string));
				Column("strVariable", typeof(string));
				Column("guidProp", typeof(string));
				// nMultiValClass defaults to 0 like every numeric column, so a row built with
				// NewRow that does not set it reads as class 0.
				Column("nMultiValClass", typeof(short));
				Column("nValSum", typeof(int));
				Column("nFlags", typeof(int));
				Column("strDesc", typeof(string));
				Key("iProp");
			}
			public TypeRow FindByiProp(int iProp) { return Find(iProp); }
			public TypeRow AddTypeRow(int iProp, int nUnitClass, int nUnit, string strCustomUnit, string strVariable, string guidProp, short nMultiValClass, int nValSum, int nFlags, string strDesc)
			{
				// Ten values in column order. Swapping two arguments of the same type, such as
				// nValSum and nFlags, is not caught and stores each in the other's column.
				return Add(iProp, nUnitClass, nUnit, strCustomUnit, strVariable, guidProp, nMultiValClass, nValSum, nFlags, strDesc);
			}
			protected override DataRow NewRowFromBuilder(DataRowBuilder builder) { return new TypeRow(builder); }
		}

		public class TypeRow : DataRow
		{
			internal TypeRow(DataRowBuilder rb) : base(rb) { }
			public int iProp { get { return (int)this["iProp"]; } set { this["iProp"] = value; } }
			public int nUnitClass { get { return (int)this["nUnitClass"]; } set { this["nUnitClass"] = value; } }
			public int nUnit { get { return (int)this["nUnit"]; } set { this["nUnit"] = value; } }
			public string strCustomUnit { get { return (string)this["strCustomUnit"]; } set { this["strCustomUnit"] = value; } }
			public string strVariable { get { return (string)this["strVariable"]; } set { this["strVariable"] = value; } }
			public string guidProp { get { return (string)this["guidProp"]; } set { this["guidProp"] = value; } }
			public short nMultiValClass { get { return (short)this["nMultiValClass"]; } set { this["nMultiValClass"] = value; } }
			public int nValSum { get { return (int)this["nValSum"]; } set { this["nValSum"] = value; } }
			public int nFlags { get { return (int)this["nFlags"]; } set { this["nFlags"] = value; } }
			public string strDesc { get { return (string)this["strDesc"]; } set { this["strDesc"] = value; } }
		}

		public class PartDataTable : TypedTable<PartRow>
		{
			public PartDataTable() : base("Part")
			{
				Column("iProp", typeof(int));
				Column("iPart", typeof(int));
				// numVal and strVal are separate columns defaulting to 0.0 and the empty string;
				// this class does not decide which one carries the value.
				Column("numVal", typeof(double));
				Column("strVal", typeof(string));
				Column("nValFormat", typeof(short));
				// bIsDef defaults to false, so a part row counts as non-default unless it is set.
				Column("bIsDef", typeof(bool));
				// The key order is iProp then iPart, as in FindByiPropiPart. FindByiPropiPart(5,
				// 2) is property 5 on part 2, and a second AddPartRow(5, 2, ...) throws.
				Key("iProp", "iPart");
			}
			public PartRow FindByiPropiPart(int iProp, int iPart) { return Find(iProp, iPart); }
			public PartRow AddPartRow(int iProp, int iPart, double numVal, string strVal, short nValFormat, bool bIsDef)
			{
				return Add(iProp, iPart, numVal, strVal, nValFormat, bIsDef);
			}
			protected override DataRow NewRowFromBuilder(DataRowBuilder builder) { return new PartRow(builder); }
		}

		public class PartRow : DataRow
		{
			internal PartRow(DataRowBuilder rb) : base(rb) { }
			public int iProp { get { return (int)this["iProp"]; } set { this["iProp"] = value; } }
			public int iPart { get { return (int)this["iPart"]; } set { this["iPart"] = value; } }
			public double numVal { get { return (double)this["numVal"]; } set { this["numVal"] = value; } }
			public string strVal { get { return (string)this["strVal"]; } set { this["strVal"] = value; } }
			public short nValFormat { get { return (short)this["nValFormat"]; } set { this["nValFormat"] = value; } }
			public bool bIsDef { get { return (bool)this["bIsDef"]; } set { this["bIsDef"] = value; } }
		}

		public class LangDataTable : TypedTable<LangRow>
		{
			public LangDataTable() : base("Lang")
			{
				Column("iProp", typeof(int));
				Column("iLangID", typeof(int));
				Column("strName", typeof(string));
				// One name per property and language. Names themselves are not keyed, so two
				// properties may share a name.
				Key("iProp", "iLangID");
			}
			public LangRow FindByiPropiLangID(int iProp, int iLangID) { return Find(iProp, iLangID); }
			public LangRow AddLangRow(int iProp, int iLangID, string strName) { return Add(iProp, iLangID, strName); }
			protected override DataRow NewRowFromBuilder(DataRowBuilder builder) { return new LangRow(builder); }
		}

		public class LangRow : DataRow
		{
			internal LangRow(DataRowBuilder rb) : base(rb) { }
			public int iProp { get { return (int)this["iProp"]; } set { this["iProp"] = value; } }
			public int iLangID { get { return (int)this["iLangID"]; } set { this["iLangID"] = value; } }
			public string strName { get { return (string)this["strName"]; } set { this["strName"] = value; } }
		}

		public class ValDataTable : TypedTable<ValRow>
		{
			public ValDataTable() : base("Val")
			{
				Column("iProp", typeof(int));
				Column("iPart", typeof(int));
				Column("iVal", typeof(int));
				Column("numVal", typeof(double));
				Column("strVal", typeof(string));
				Column("nValFormat", typeof(short));
				// Val adds the value index iVal to the Part key, so one property on one part may
				// have several rows. For example, iVal 0, 1 and 2 give three rows for property 5
				// on part 2, and each triple may occur only once.
				Key("iProp", "iPart", "iVal");
			}
			public ValRow FindByiPropiPartiVal(int iProp, int iPart, int iVal) { return Find(iProp, iPart, iVal); }
			public ValRow AddValRow(int iProp, int iPart, int iVal, double numVal, string strVal, short nValFormat)
			{
				return Add(iProp, iPart, iVal, numVal, strVal, nValFormat);
			}
			protected override DataRow NewRowFromBuilder(DataRowBuilder builder) { return new ValRow(builder); }
		}

		public class ValRow : DataRow
		{
			internal ValRow(DataRowBuilder rb) : base(rb) { }
			public int iProp { get { return (int)this["iProp"]; } set { this["iProp"] = value; } }
			public int iPart { get { return (int)this["iPart"]; } set { this["iPart"] = value; } }
			public int iVal { get { return (int)this["iVal"]; } set { this["iVal"] = value; } }
			public double numVal { get { return (double)this["numVal"]; } set { this["numVal"] = value; } }
			public string strVal { get { return (string)this["strVal"]; } set { this["strVal"] = value; } }
			public short nValFormat { get { return (short)this["nValFormat"]; } set { this["nValFormat"] = value; } }
		}
	}
}
