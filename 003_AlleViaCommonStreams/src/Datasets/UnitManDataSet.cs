/*
 * Holds unit tables that are only read. The rows expose getters only and the tables have no Add
 * helpers, so their content comes from loading data into the set. Units is keyed by unit class and
 * unit number, UnitClasses by class and UnitTrans by unit text, each with a Find helper that
 * returns null on a miss. NumStr has no key and is read by scanning. Units and NumStr refer to a
 * class only through equal iUnitClass or nUnitClass values.
 */
using System.Data;

namespace AlleVia.Common.Streams.Datasets
{
	/// <summary>
	/// The unit table read from the embedded UnitManData: unit classes, units with their ratio to
	/// the internal unit, number strings and unit names per language (one column per language
	/// symbol, added from the data).
	/// </summary>
	public class UnitManDataSet : DataSet
	{
		public UnitsDataTable Units { get; private set; }
		public NumStrDataTable NumStr { get; private set; }
		public UnitTransDataTable UnitTrans { get; private set; }
		public UnitClassesDataTable UnitClasses { get; private set; }

		public UnitManDataSet()
		{
			DataSetName = "UnitManDataSet";
			Tables.Add(Units = new UnitsDataTable());
			Tables.Add(NumStr = new NumStrDataTable());
			Tables.Add(UnitTrans = new UnitTransDataTable());
			Tables.Add(UnitClasses = new UnitClassesDataTable());
		}

		public class UnitsDataTable : TypedTable<UnitsRow>
		{
			public UnitsDataTable() : base("Units")
			{
				Column("iUnitClass", typeof(int));
				// iUnit is a short, and FindByiUnitClassiUnit takes a short for it, so int unit
				// numbers from the other sets must be cast first.
				Column("iUnit", typeof(short));
				Column("strUnit", typeof(string));
				Column("dblRatio", typeof(double));
				Key("iUnitClass", "iUnit");
			}
			/// <summary>
			/// Both parts of the key are needed. FindByiUnitClassiUnit(2, 3) finds unit 3 of class
			/// 2 only, because the key lets the same unit number appear once in each class.
			/// </summary>
			public UnitsRow FindByiUnitClassiUnit(int iUnitClass, short iUnit) { return Find(iUnitClass, iUnit); }
			protected override DataRow NewRowFromBuilder(DataRowBuilder builder) { return new UnitsRow(builder); }
		}

		public class UnitsRow : DataRow
		{
			internal UnitsRow(DataRowBuilder rb) : base(rb) { }
			public int iUnitClass { get { return (int)this["iUnitClass"]; } }
			public short iUnit { get { return (short)this["iUnit"]; } }
			public string strUnit { get { return (string)this["strUnit"]; } }
			public double dblRatio { get { return (double)this["dblRatio"]; } }
		}

		public class NumStrDataTable : TypedTable<NumStrRow>
		{
			public NumStrDataTable() : base("NumStr")
			{
				Column("strName", typeof(string));
				// nLoc defaults to 0, the anywhere case, for a row that does not set it.
				Column("nLoc", typeof(int));
				Column("nUnitClass", typeof(int));
				Column("nUnit", typeof(short));
			}
			protected override DataRow NewRowFromBuilder(DataRowBuilder builder) { return new NumStrRow(builder); }
		}

		/// <summary>
		/// nLoc: -1 the name starts the text, 0 anywhere in it, 1 it ends the text.
		/// </summary>
		public class NumStrRow : DataRow
		{
			internal NumStrRow(DataRowBuilder rb) : base(rb) { }
			public string strName { get { return (string)this["strName"]; } }
			public int nLoc { get { return (int)this["nLoc"]; } }
			public int nUnitClass { get { return (int)this["nUnitClass"]; } }
			public short nUnit { get { return (short)this["nUnit"]; } }
		}

		public class UnitTransDataTable : TypedTable<UnitTransRow>
		{
			public UnitTransDataTable() : base("UnitTrans")
			{
				Column("strUnit", typeof(string));
				// Only strUnit is declared, and UnitTransRow exposes just that column, so the
				// language columns are read by name through the row indexer. Lookups by unit text
				// follow the DataSet's case rule, which is false unless set.
				Key("strUnit");
			}
			public UnitTransRow FindBystrUnit(string strUnit) { return Find(strUnit); }
			protected override DataRow NewRowFromBuilder(DataRowBuilder builder) { return new UnitTransRow(builder); }
		}

		public class UnitTransRow : DataRow
		{
			internal UnitTransRow(DataRowBuilder rb) : base(rb) { }
			public string strUnit { get { return (string)this["strUnit"]; } }
		}

		public class UnitClassesDataTable : TypedTable<UnitClassesRow>
		{
			public UnitClassesDataTable() : base("UnitClasses")
			{
				Column("iUnitClass", typeof(int));
				Column("strUnitClass", typeof(string));
				Column("nDataType", typeof(short));
				Key("iUnitClass");
			}
			public UnitClassesRow FindByiUnitClass(int iUnitClass) { return Find(iUnitClass); }
			protected override DataRow NewRowFromBuilder(DataRowBuilder builder) { return new UnitClassesRow(builder); }
		}

		/// <summary>
		/// nDataType holds the VAR_TYPE of the class's values.
		/// </summary>
		public class UnitClassesRow : DataRow
		{
			internal UnitClassesRow(DataRowBuilder rb) : base(rb) { }
			public int iUnitClass { get { return (int)this["iUnitClass"]; } }
			public string strUnitClass { get { return (string)this["strUnitClass"]; } }
			public short nDataType { get { return (short)this["nDataType"]; } }
		}
	}
}
