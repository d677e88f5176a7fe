/*
 * Builds the five GENSTREAM tables as typed DataTables that a caller fills row by row and the set
 * writes as one unit. Both set classes run the same protected constructor, which adds DAS,
 * Dynamics, Threads and Vars itself and takes the Props table from the caller, so the 5.5 layout
 * differs only in that table. No table here declares a key or relation. Dynamics rows belong to
 * DAS rows only by equal idDAS values, and Threads, Vars and Props rows belong to a variant only
 * by equal idVariant values. Duplicates are accepted, and rows are found by scanning.
 */
using System.Data;

namespace AlleVia.Common.Streams.Datasets
{
	/// <summary>
	/// GENSTREAM of multi-part files: per variant the CAD variables, threads and file properties,
	/// plus the variable DAS entries with their dynamics.
	/// </summary>
	public class GenStreamSet : DataSet
	{
		public DASDataTable DAS { get; private set; }
		public DynamicsDataTable Dynamics { get; private set; }
		public ThreadsDataTable Threads { get; private set; }
		public VarsDataTable Vars { get; private set; }
		public PropsDataTable Props { get; private set; }

		public GenStreamSet() : this(new PropsDataTable())
		{
		}

		/// <summary>
		/// The 5.5 layout shares every table but Props.
		/// </summary>
		protected GenStreamSet(DataTable props)
		{
			// GetType() gives the runtime class, so a GenStreamSet55 is named GenStreamSet55; the
			// DataSet's name becomes the root element when the set is written as XML.
			DataSetName = GetType().Name;
			Tables.Add(DAS = new DASDataTable());
			Tables.Add(Dynamics = new DynamicsDataTable());
			Tables.Add(Threads = new ThreadsDataTable());
			Tables.Add(Vars = new VarsDataTable());
			// The caller's table is added as given. Its TableName must differ from the four names
			// above, or Tables.Add throws a DuplicateNameException.
			Tables.Add(props);
			// The as-cast leaves Props null when the table is not this class's PropsDataTable, as
			// with GenStreamSet55's own table type. Code holding a GenStreamSet55 as a
			// GenStreamSet therefore reads Props as null and must use Tables["Props"].
			Props = props as PropsDataTable;
		}

		public class DASDataTable : TypedTable<DASRow>
		{
			public DASDataTable() : base("DAS")
			{
				// The Column helper gives each column a default of 0 or the empty string, so a new
				// row can be read through the typed getters before every field is set.
				Column("idDAS", typeof(int));
				Column("strVariable", typeof(string));
				Column("strName", typeof(string));
			}
			protected override DataRow NewRowFromBuilder(DataRowBuilder builder) { return new DASRow(builder); }
		}

		public class DASRow : DataRow
		{
			internal DASRow(DataRowBuilder rb) : base(rb) { }
			/// <summary>
			/// The getters cast the cell directly, so a cell explicitly set to DBNull throws an
			/// InvalidCastException instead of returning a default.
			/// </summary>
			public int idDAS { get { return (int)this["idDAS"]; } set { this["idDAS"] = value; } }
			public string strVariable { get { return (string)this["strVariable"]; } set { this["strVariable"] = value; } }
			public string strName { get { return (string)this["strName"]; } set { this["strName"] = value; } }
		}

		public class DynamicsDataTable : TypedTable<DynamicsRow>
		{
			public DynamicsDataTable() : base("Dynamics")
			{
				Column("idDAS", typeof(int));
				Column("strName", typeof(string));
				Column("strValue", typeof(string));
			}
			protected override DataRow NewRowFromBuilder(DataRowBuilder builder) { return new DynamicsRow(builder); }
		}

		public class DynamicsRow : DataRow
		{
			internal DynamicsRow(DataRowBuilder rb) : base(rb) { }
			public int idDAS { get { return (int)this["idDAS"]; } set { this["idDAS"] = value; } }
			public string strName { get { return (string)this["strName"]; } set { this["strName"] = value; } }
			public string strValue { get { return (string)this["strValue"]; } set { this["strValue"] = value; } }
		}

		public class ThreadsDataTable : TypedTable<ThreadsRow>
		{
			public ThreadsDataTable() : base("Threads")
			{
				Column("idVariant", typeof(int));
				Column("strFeature", typeof(string));
				Column("strValue", typeof(string));
			}
			protected override DataRow NewRowFromBuilder(DataRowBuilder builder) { return new ThreadsRow(builder); }
		}

		public class ThreadsRow : DataRow
		{
			internal ThreadsRow(DataRowBuilder rb) : base(rb) { }
			public int idVariant { get { return (int)this["idVariant"]; } set { this["idVariant"] = value; } }
			public string strFeature { get { return (string)this["strFeature"]; } set { this["strFeature"] = value; } }
			public string strValue { get { return (string)this["strValue"]; } set { this["strValue"] = value; } }
		}

		public class VarsDataTable : TypedTable<VarsRow>
		{
			public VarsDataTable() : base("Vars")
			{
				Column("idVariant", typeof(int));
				Column("strVariable", typeof(string));
				// nValue is the only double column in this set; it defaults to 0.0, so an unset
				// value cannot be told apart from a real zero.
				Column("nValue", typeof(double));
				Column("strUnit", typeof(string));
			}
			protected override DataRow NewRowFromBuilder(DataRowBuilder builder) { return new VarsRow(builder); }
		}

		public class VarsRow : DataRow
		{
			internal VarsRow(DataRowBuilder rb) : base(rb) { }
			public int idVariant { get { return (int)this["idVariant"]; } set { this["idVariant"] = value; } }
			public string strVariable { get { return (string)this["strVariable"]; } set { this["strVariable"] = value; } }
			public double nValue { get { return (double)this["nValue"]; } set { this["nValue"] = value; } }
			public string strUnit { get { return (string)this["strUnit"]; } set { this["strUnit"] = value; } }
		}

		public class PropsDataTable : TypedTable<PropsRow>
		{
			public PropsDataTable() : base("Props")
			{
				Column("idProp", typeof(int));
				Column("idVariant", typeof(int));
				Column("nClass", typeof(int));
				Column("nFileID", typeof(int));
				Column("strName", typeof(string));
				Column("strValue", typeof(string));
			}
			/// <summary>
			/// NewPropsRow returns a detached row holding the column defaults. It joins the table,
			/// and is written with it, only once it is passed to AddPropsRow.
			/// </summary>
			public PropsRow NewPropsRow() { return (PropsRow)NewRow(); }
			public void AddPropsRow(PropsRow row) { Rows.Add(row); }
			public PropsRow AddPropsRow(int idProp, int idVariant, int nClass, int nFileID, string strName, string strValue)
			{
				// Values go by position into the six columns in declaration order. For example,
				// AddPropsRow(1, 2, 0, 5, "A", "B") stores nClass 0 and nFileID 5. With no key,
				// repeating the call adds a second identical row.
				return Add(idProp, idVariant, nClass, nFileID, strName, strValue);
			}
			protected override DataRow NewRowFromBuilder(DataRowBuilder builder) { return new PropsRow(builder); }
		}

		public class PropsRow : DataRow
		{
			internal PropsRow(DataRowBuilder rb) : base(rb) { }
			public int idProp { get { return (int)this["idProp"]; } set { this["idProp"] = value; } }
			public int idVariant { get { return (int)this["idVariant"]; } set { this["idVariant"] = value; } }
			public int nClass { get { return (int)this["nClass"]; } set { this["nClass"] = value; } }
			public int nFileID { get { return (int)this["nFileID"]; } set { this["nFileID"] = value; } }
			public string strName { get { return (string)this["strName"]; } set { this["strName"] = value; } }
			public string strValue { get { return (string)this["strValue"]; } set { this["strValue"] = value; } }
		}
	}

	/// <summary>
	/// GENSTREAM up to 5.5: file properties were kept by their old file id, without a class.
	/// </summary>
	public class GenStreamSet55 : GenStreamSet
	{
		/// <summary>
		/// Hides the base Props with the 5.5 table type. The table is read back from Tables by name
		/// because the base constructor's as-cast fails on this type and leaves the base property
		/// null.
		/// </summary>
		public new PropsDataTable Props { get; private set; }

		public GenStreamSet55() : base(new PropsDataTable())
		{
			Props = (PropsDataTable)Tables["Props"];
		}

		public new class PropsDataTable : TypedTable<PropsRow>
		{
			public PropsDataTable() : base("Props")
			{
				// Five columns with no nClass. This table has no Add helpers, so rows come in
				// through NewRow and Rows.Add or through loading.
				Column("idProp", typeof(int));
				Column("idVariant", typeof(int));
				Column("nFileID", typeof(int));
				Column("strName", typeof(string));
				Column("strValue", typeof(string));
			}
			protected override DataRow NewRowFromBuilder(DataRowBuilder builder) { return new PropsRow(builder); }
		}

		public new class PropsRow : DataRow
		{
			internal PropsRow(DataRowBuilder rb) : base(rb) { }
			public int idProp { get { return (int)this["idProp"]; } set { this["idProp"] = value; } }
			public int idVariant { get { return (int)this["idVariant"]; } set { this["idVariant"] = value; } }
			public int nFileID { get { return (int)this["nFileID"]; } set { this["nFileID"] = value; } }
			public string strName { get { return (string)this["strName"]; } set { this["strName"] = value; } }
			public string strValue { get { return (string)this["strValue"]; } set { this["strValue"] = value; } }
		}
	}
}
