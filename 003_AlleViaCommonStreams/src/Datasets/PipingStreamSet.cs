/*
 * Models the piping data as three keyed tables tied by shared values. CS rows name connection
 * points by iCS, Attr rows give each attribute name its unit, and Var rows hold one value per
 * variant, connection point and attribute. A Var row refers to CS through iCS and to Attr through
 * strAttr, but no relation enforces either link, so a value for an unknown attribute is accepted.
 * The Add helpers fill columns by position and throw on a repeated key.
 */
using System.Data;

namespace AlleVia.Common.Streams.Datasets
{
	/// <summary>
	/// PIPINGSTREAM: the connection points (CS), the attributes with their units and the value of
	/// each attribute per variant and connection point.
	/// </summary>
	public class PipingStreamSet : DataSet
	{
		public CSDataTable CS { get; private set; }
		public AttrDataTable Attr { get; private set; }
		public VarDataTable Var { get; private set; }

		public PipingStreamSet()
		{
			DataSetName = "PipingStreamSet";
			Tables.Add(CS = new CSDataTable());
			Tables.Add(Attr = new AttrDataTable());
			Tables.Add(Var = new VarDataTable());
		}

		public class CSDataTable : TypedTable<CSRow>
		{
			public CSDataTable() : base("CS")
			{
				Column("iCS", typeof(int));
				Column("strName", typeof(string));
				Key("iCS");
			}
			public CSRow FindByiCS(int iCS) { return Find(iCS); }
			public CSRow AddCSRow(int iCS, string strName) { return Add(iCS, strName); }
			protected override DataRow NewRowFromBuilder(DataRowBuilder builder) { return new CSRow(builder); }
		}

		public class CSRow : DataRow
		{
			internal CSRow(DataRowBuilder rb) : base(rb) { }
			public int iCS { get { return (int)this["iCS"]; } set { this["iCS"] = value; } }
			public string strName { get { return (string)this["strName"]; } set { this["strName"] = value; } }
		}

		public class AttrDataTable : TypedTable<AttrRow>
		{
			public AttrDataTable() : base("Attr")
			{
				Column("strAttr", typeof(string));
				Column("nUnitClass", typeof(int));
				// nUnit is a short column while nUnitClass is an int. AddAttrRow also takes a
				// short, so an int unit must be cast before the call.
				Column("nUnit", typeof(short));
				Column("strCustomUnit", typeof(string));
				Column("iAttr", typeof(int));
				// The string key follows the DataSet's case rule, which is false unless set. Names
				// differing only in letter case therefore count as the same attribute, and the
				// second Add throws.
				Key("strAttr");
			}
			public AttrRow FindBystrAttr(string strAttr) { return Find(strAttr); }
			public AttrRow AddAttrRow(string strAttr, int nUnitClass, short nUnit, string strCustomUnit, int iAttr)
			{
				return Add(strAttr, nUnitClass, nUnit, strCustomUnit, iAttr);
			}
			protected override DataRow NewRowFromBuilder(DataRowBuilder builder) { return new AttrRow(builder); }
		}

		public class AttrRow : DataRow
		{
			internal AttrRow(DataRowBuilder rb) : base(rb) { }
			public string strAttr { get { return (string)this["strAttr"]; } set { this["strAttr"] = value; } }
			public int nUnitClass { get { return (int)this["nUnitClass"]; } set { this["nUnitClass"] = value; } }
			public short nUnit { get { return (short)this["nUnit"]; } set { this["nUnit"] = value; } }
			public string strCustomUnit { get { return (string)this["strCustomUnit"]; } set { this["strCustomUnit"] = value; } }
			public int iAttr { get { return (int)this["iAttr"]; } set { this["iAttr"] = value; } }
		}

		public class VarDataTable : TypedTable<VarRow>
		{
			public VarDataTable() : base("Var")
			{
				Column("iVar", typeof(int));
				Column("iCS", typeof(int));
				Column("strAttr", typeof(string));
				Column("strVal", typeof(string));
				// A value has both a text column and a double column, defaulting to empty and 0.0.
				// Nothing in this class ties the choice between them to nValFormat.
				Column("numVal", typeof(double));
				Column("nValFormat", typeof(short));
				// The key allows one row per iVar, iCS and strAttr. AddVarRow(1, 2, "A", ...) and
				// AddVarRow(1, 3, "A", ...) both succeed, but a second (1, 2, "A") throws a
				// ConstraintException.
				Key("iVar", "iCS", "strAttr");
			}
			public VarRow FindByiVariCSstrAttr(int iVar, int iCS, string strAttr) { return Find(iVar, iCS, strAttr); }
			public VarRow AddVarRow(int iVar, int iCS, string strAttr, string strVal, double numVal, short nValFormat)
			{
				return Add(iVar, iCS, strAttr, strVal, numVal, nValFormat);
			}
			protected override DataRow NewRowFromBuilder(DataRowBuilder builder) { return new VarRow(builder); }
		}

		public class VarRow : DataRow
		{
			internal VarRow(DataRowBuilder rb) : base(rb) { }
			public int iVar { get { return (int)this["iVar"]; } set { this["iVar"] = value; } }
			public int iCS { get { return (int)this["iCS"]; } set { this["iCS"] = value; } }
			public string strAttr { get { return (string)this["strAttr"]; } set { this["strAttr"] = value; } }
			public string strVal { get { return (string)this["strVal"]; } set { this["strVal"] = value; } }
			public double numVal { get { return (double)this["numVal"]; } set { this["numVal"] = value; } }
			public short nValFormat { get { return (short)this["nValFormat"]; } set { this["nValFormat"] = value; } }
		}
	}
}
