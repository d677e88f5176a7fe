using System;
using System.Data;

namespace AlleVia.Common.Streams.Datasets
{
	/// <summary>
	/// Base of the typed tables: rows of one class, Count, an indexer and key lookups. Column and
	/// table names are stored in the streams, so they never change.
	/// </summary>
	public abstract class TypedTable<TRow> : TypedTableBase<TRow> where TRow : DataRow
	{
		protected TypedTable(string name)
		{
			TableName = name;
		}

		public int Count
		{
			get { return Rows.Count; }
		}

		public TRow this[int index]
		{
			get { return (TRow)Rows[index]; }
		}

		/// <summary>
		/// Adds a column; values left unset take the type's empty value, so no cell is null when
		/// the table is written.
		/// </summary>
		protected void Column(string name, Type type)
		{
			DataColumn dc = Columns.Add(name, type);
			dc.DefaultValue = type == typeof(string) ? (object)string.Empty : Activator.CreateInstance(type);
		}

		protected void Key(params string[] names)
		{
			DataColumn[] cols = new DataColumn[names.Length];
			for (int i = 0; i < names.Length; i++) cols[i] = Columns[names[i]];
			PrimaryKey = cols;
		}

		protected TRow Find(params object[] keys)
		{
			return (TRow)Rows.Find(keys);
		}

		protected TRow Add(params object[] values)
		{
			TRow row = (TRow)NewRow();
			row.ItemArray = values;
			Rows.Add(row);
			return row;
		}

		protected override Type GetRowType()
		{
			return typeof(TRow);
		}
	}
}
