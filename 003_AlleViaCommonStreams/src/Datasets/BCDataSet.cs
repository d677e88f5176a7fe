/*
 * Typed DataSet with one table, Var, holding one value per variant and attribute, stored as text,
 * number, format and unit.
 */
using System.Data;

namespace AlleVia.Common.Streams.Datasets
{
	/// <summary>
	/// BCSTREAM: the value of each bolt, screw, washer and nut attribute per variant.
	/// </summary>
	public class BCDataSet : DataSet
	{
		public VarDataTable Var { get; private set; }

		public BCDataSet()
		{
			DataSetName = "BCDataSet";
			Tables.Add(Var = new VarDataTable());
		}

		public class VarDataTable : TypedTable<VarRow>
		{
			public VarDataTable() : base("Var")
			{
				Column("idVariant", typeof(int));
				Column("idAttr", typeof(int));
				Column("strVal", typeof(string));
				Column("numVal", typeof(double));
				Column("nValFormat", typeof(short));
				Column("nUnit", typeof(short));
				// The pair idVariant, idAttr keys the table, and FindByidVariantidAttr looks a row
				// up by it.
				Key("idVariant", "idAttr");
			}
			public VarRow FindByidVariantidAttr(int idVariant, int idAttr) { return Find(idVariant, idAttr); }
			public VarRow AddVarRow(int idVariant, int idAttr, string strVal, double numVal, short nValFormat, short nUnit)
			{
				// Values go in the order the columns are declared above.
				return Add(idVariant, idAttr, strVal, numVal, nValFormat, nUnit);
			}
			/// <summary>
			/// DataTable calls this when creating rows, so every row of Var is a VarRow.
			/// </summary>
			protected override DataRow NewRowFromBuilder(DataRowBuilder builder) { return new VarRow(builder); }
		}

		public class VarRow : DataRow
		{
			internal VarRow(DataRowBuilder rb) : base(rb) { }
			/// <summary>
			/// Each getter unboxes to its exact column type, so column and property types must stay
			/// equal. For example, nValFormat and nUnit are short columns read as short.
			/// </summary>
			public int idVariant { get { return (int)this["idVariant"]; } set { this["idVariant"] = value; } }
			public int idAttr { get { return (int)this["idAttr"]; } set { this["idAttr"] = value; } }
			public string strVal { get { return (string)this["strVal"]; } set { this["strVal"] = value; } }
			public double numVal { get { return (double)this["numVal"]; } set { this["numVal"] = value; } }
			public short nValFormat { get { return (short)this["nValFormat"]; } set { this["nValFormat"] = value; } }
			public short nUnit { get { return (short)this["nUnit"]; } set { this["nUnit"] = value; } }
		}
	}
}
