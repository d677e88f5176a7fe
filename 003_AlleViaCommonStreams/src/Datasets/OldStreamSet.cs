/*
 * Holds two lookup tables that are only read. CharGuidConv maps an old characteristic GUID to its
 * replacement, and StdVersions is a set of version strings. Neither table has an Add helper and
 * the rows expose getters only, so rows are added from outside, through DataSet loading or the
 * untyped Rows collection.
 */
using System.Data;

namespace AlleVia.Common.Streams.Datasets
{
	/// <summary>
	/// Data for reading pre-5.5 streams: characteristic GUIDs that were replaced, and the part
	/// versions that mark a standard part.
	/// </summary>
	public class OldStreamSet : DataSet
	{
		public CharGuidConvDataTable CharGuidConv { get; private set; }
		public StdVersionsDataTable StdVersions { get; private set; }

		public OldStreamSet()
		{
			DataSetName = "OldStreamSet";
			Tables.Add(CharGuidConv = new CharGuidConvDataTable());
			Tables.Add(StdVersions = new StdVersionsDataTable());
		}

		public class CharGuidConvDataTable : TypedTable<CharGuidConvRow>
		{
			public CharGuidConvDataTable() : base("CharGuidConv")
			{
				Column("guidOld", typeof(string));
				Column("guidNew", typeof(string));
				Key("guidOld");
			}
			/// <summary>
			/// String keys follow DataSet.CaseSensitive, which is false unless set, so GUID texts
			/// that differ only in letter case find the same row. Null comes back when the GUID is
			/// not listed.
			/// </summary>
			public CharGuidConvRow FindByguidOld(string guidOld) { return Find(guidOld); }
			protected override DataRow NewRowFromBuilder(DataRowBuilder builder) { return new CharGuidConvRow(builder); }
		}

		public class CharGuidConvRow : DataRow
		{
			internal CharGuidConvRow(DataRowBuilder rb) : base(rb) { }
			public string guidOld { get { return (string)this["guidOld"]; } }
			public string guidNew { get { return (string)this["guidNew"]; } }
		}

		public class StdVersionsDataTable : TypedTable<StdVersionsRow>
		{
			public StdVersionsDataTable() : base("StdVersions")
			{
				Column("strVersion", typeof(string));
				Key("strVersion");
			}
			/// <summary>
			/// A non-null result means the version is listed; the row has no other field.
			/// </summary>
			public StdVersionsRow FindBystrVersion(string strVersion) { return Find(strVersion); }
			protected override DataRow NewRowFromBuilder(DataRowBuilder builder) { return new StdVersionsRow(builder); }
		}

		public class StdVersionsRow : DataRow
		{
			internal StdVersionsRow(DataRowBuilder rb) : base(rb) { }
		}
	}
}
