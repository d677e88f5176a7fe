/*
 * Reads and writes DataTables and DataSets through a StreamMan, choosing load or save by its Mode
 * so one routine handles both directions. Serialization55 stores row and column counts, then each
 * column's name and type byte, then values row by row, so reading matches columns by name and can
 * skip unknown tables using the stored types. Serialization60 adds a leading end-position value
 * before each table so a reader can jump past it. Serialization is a separate format with no
 * column headers, limited to String, Int32 and Double columns matched by position. CopyDataSet and
 * CopyDataTable move rows between tables by import.
 */
using System;
using System.Data;
using System.Globalization;
using System.Collections;
using System.Collections.Generic;

namespace AlleVia.Common.Streams {
	/// <summary>
	/// Prefixes each table with an int that, once writing ends, holds the stream position just
	/// after the table.
	/// </summary>
	public class Serialization60 : Serialization55 {
		public override void SerializeDataTable(DataTable dt, StreamMan sm) {
			int iPos = 0;
			// In write mode the current position is remembered so the placeholder can be found
			// again; in read mode the stored value is read into iPos and not used further.
			if (sm.Mode == StreamAccess.WRITE) {
				iPos = sm.Position;
			}
			//header
			sm.Access(ref iPos);
			//serialize table data
			base.SerializeDataTable(dt, sm);
			//update header
			if (sm.Mode == StreamAccess.WRITE) {
				// Goes back to the placeholder, writes the end position there, then returns to the
				// end so the next write follows the table; the value must take the same number of
				// bytes both times for the overwrite to fit.
				int iPos2 = sm.Position;
				sm.Position = iPos;
				sm.Access(ref iPos2);
				sm.Position = iPos2;
			}
		}
		/// <summary>
		/// Reads the end position written by SerializeDataTable and seeks straight to it instead of
		/// walking the rows.
		/// </summary>
		public override void SkipDataTable(StreamMan sm) {
			if (sm.Mode != StreamAccess.READ) {
				throw new NotSupportedException("read only");
			}
			int iPos = 0;
			sm.Access(ref iPos);
			sm.Position = iPos;
		}
	}
	[Serializable]
	public class Serialization55 : ISerialization {
		protected static Hashtable m_htTypes;
		/// <summary>
		/// Maps enum names such as "TT_INT32" to their values for SERIAL_TYPE values 0 through 11,
		/// built once on first use; writing looks up "TT_" plus the upper-cased .NET type name, so
		/// Int32 maps to TT_INT32.
		/// </summary>
		public static Hashtable htTypes { get { if (m_htTypes == null) { m_htTypes = new Hashtable(); for (SERIAL_TYPE ii = SERIAL_TYPE.TT_BYTE; (byte)ii <= 11; ii++) { m_htTypes.Add(ii.ToString(), ii); } } return m_htTypes; } }

		public virtual void SerializeDataTable(DataTable dt, StreamMan sm) {	//throws UnknownDataTypeException DBNullException
			byte b = 0;
			short s = 0;
			int i = 0;
			double d = 0.0;
			string st = "";
			DateTime dTime = new DateTime();
			bool bol = false;
			int u = 0;
			int v = 0;
			object o = null;
			//make column list
			SERIAL_TYPE[] cTypes;
			switch (sm.Mode) {
				case StreamAccess.READ:
					//read number of rows
					int nRow = 0;
					sm.Access(ref nRow);
					//read number of columns
					int nCol = 0;
					sm.Access(ref nCol);
					// Rejects negative counts before they size loops or lists.
					if (nRow < 0 || nCol < 0) {
						throw new System.IO.InvalidDataException("rows=" + nRow + " cols=" + nCol);
					}
					//read column headers
					List<DataColumn> colList = new List<DataColumn>();
					List<SERIAL_TYPE> typeList = new List<SERIAL_TYPE>();
					v = 0;
					while (v <= nCol - 1) {
						//read column header
						string sCol = "";
						sm.Access(ref sCol);
						DataColumn col;
						try {
							// A stored column the table lacks gets a null slot in colList; its
							// values are still read below, which keeps the stream aligned.
							col = dt.Columns[sCol];
						} catch {
							col = null;
						}
						colList.Add(col);
						byte iType = 0;
						sm.Access(ref iType);
						typeList.Add((SERIAL_TYPE)iType);
						v += 1;
					}
					DataColumn[] cCols1 = colList.ToArray();
					cTypes = typeList.ToArray();
					//fill table
					u = 0;
					while (u <= nRow - 1) {	//row
						DataRow dr1 = dt.NewRow();
						v = 0;
						while (v <= nCol - 1) {
							//col
							switch (cTypes[v]) {
								case SERIAL_TYPE.TT_BYTE:	//byte
									sm.Access(ref b);
									o = b;
									break;
								case SERIAL_TYPE.TT_INT16:	//short
									sm.Access(ref s);
									o = s;
									break;
								case SERIAL_TYPE.TT_INT32:	//integer
									sm.Access(ref i);
									o = i;
									break;
								// Single and decimal values travel as doubles, so they are
								// converted back to the column type after reading.
								case SERIAL_TYPE.TT_SINGLE:	//float
									sm.Access(ref d);
									o = System.Convert.ToSingle(d);
									break;
								case SERIAL_TYPE.TT_DOUBLE:	//double
									sm.Access(ref d);
									o = d;
									break;
								case SERIAL_TYPE.TT_DECIMAL:	//decimal
									sm.Access(ref d);
									o = System.Convert.ToDecimal(d);
									break;
								case SERIAL_TYPE.TT_STRING:	//string
									sm.Access(ref st);
									o = st;
									break;
								// Char values are stored as 16-bit integers and are put into the
								// row in that form.
								case SERIAL_TYPE.TT_CHAR:	//char
									sm.Access(ref s);
									o = s;
									break;
								case SERIAL_TYPE.TT_DATETIME:	//time
									sm.Access(ref dTime);
									o = dTime;
									break;
								case SERIAL_TYPE.TT_BOOLEAN:	//bool
									sm.Access(ref bol);
									o = bol;
									break;
							}
							// A value the column will not accept is dropped silently, leaving that
							// cell at its default.
							if (cCols1[v] != null) {
								try {
									dr1[cCols1[v]] = o;
								} catch {
								}
							}
							v += 1;
						}
						dt.Rows.Add(dr1);
						u += 1;
					}
					//success
					dt.AcceptChanges();
					return;

				case StreamAccess.WRITE:
					dt.AcceptChanges();
					//save column types
					cTypes = new SERIAL_TYPE[dt.Columns.Count];
					v = 0;
					while (v <= dt.Columns.Count - 1) {
						try {
							// A type with no entry returns null from the Hashtable, the cast to
							// SERIAL_TYPE then throws, and the catch reports the column as
							// UnknownDataTypeException.
							cTypes[v] = (SERIAL_TYPE)htTypes[("TT_" + dt.Columns[v].DataType.Name.ToUpper(CultureInfo.InvariantCulture))];
						} catch {
							throw new UnknownDataTypeException("col='" + dt.Columns[v].ColumnName + "' dt='" + dt.Columns[v].DataType.Name + "'");
						}
						v += 1;
					}

					//save talbe data
					int nCount = dt.Rows.Count;
					sm.Access(ref nCount);
					nCount = dt.Columns.Count;
					sm.Access(ref nCount);

					//save column header
					v = 0;
					while (v <= dt.Columns.Count - 1) {
						//save column
						string str = dt.Columns[v].ColumnName;
						sm.Access(ref str);
						byte iType = Convert.ToByte(cTypes[v]);
						sm.Access(ref iType);
						v += 1;
					}
					//save table rows
					u = 0;
					while (u <= dt.Rows.Count - 1) {
						v = 0;
						while (v <= dt.Columns.Count - 1) {
							o = dt.Rows[u][v];
							// A DBNull in a string column is written as an empty string; in any
							// other column it stops the write with DBNullException.
							if (ReferenceEquals(o, System.DBNull.Value)) {
								if (cTypes[v] == SERIAL_TYPE.TT_STRING) {
									o = System.Convert.ToString("");
								} else {
									throw new DBNullException("table='" + dt.TableName + "' row=" + u + " col=" + dt.Columns[v].ColumnName);
								}
							}
							//col
							switch (cTypes[v]) {
								case SERIAL_TYPE.TT_BYTE:	//byte
									b = Convert.ToByte(o);
									sm.Access(ref b);
									break;
								case SERIAL_TYPE.TT_INT16:	//short
									s = Convert.ToInt16(o);
									sm.Access(ref s);
									break;
								case SERIAL_TYPE.TT_INT32:	//integer
									i = Convert.ToInt32(o);
									sm.Access(ref i);
									break;
								case SERIAL_TYPE.TT_SINGLE:	//float
									d = System.Convert.ToSingle(o);
									sm.Access(ref d);
									break;
								case SERIAL_TYPE.TT_DOUBLE:	//double
									d = System.Convert.ToDouble(o);
									sm.Access(ref d);
									break;
								case SERIAL_TYPE.TT_DECIMAL:	//decimal
									d = (double)System.Convert.ToDecimal(o);
									sm.Access(ref d);
									break;
								case SERIAL_TYPE.TT_STRING:		//string
									st = System.Convert.ToString(o);
									sm.Access(ref st);
									break;
								case SERIAL_TYPE.TT_CHAR:	//char
									s = System.Convert.ToInt16(o);
									sm.Access(ref s);
									break;
								case SERIAL_TYPE.TT_DATETIME:	//time
									dTime = System.Convert.ToDateTime(o);
									sm.Access(ref dTime);
									break;
								case SERIAL_TYPE.TT_BOOLEAN:	//bool
									bol = System.Convert.ToBoolean(o);
									sm.Access(ref bol);
									break;
							}
							v += 1;
						}
						u += 1;
					}
					//success
					break;
			}
		}
		/// <summary>
		/// Reads the header and then skips each value by its stored type, so a table can be passed
		/// over without a matching DataTable; writing is refused.
		/// </summary>
		public virtual void SkipDataTable(StreamMan sm) {
			int i = 0;
			int n = 0;
			switch (sm.Mode) {
				case StreamAccess.READ:	//load
					//load number of rows
					int nRow = 0;
					sm.Access(ref nRow);
					//load number of columns
					int nCol = 0;
					sm.Access(ref nCol);
					if (nRow < 0 || nCol < 0) {
						throw new System.IO.InvalidDataException("rows=" + nRow + " cols=" + nCol);
					}
					//load column header
					List<SERIAL_TYPE> typeList = new List<SERIAL_TYPE>();
					n = 0;
					while (n <= nCol - 1) {
						string str = "";
						sm.Access(ref str);
						byte iType = 0;
						sm.Access(ref iType);
						typeList.Add((SERIAL_TYPE)iType);
						n += 1;
					}
					SERIAL_TYPE[] cTypes = typeList.ToArray();
					//skip table rows
					i = 0;
					while (i <= nRow - 1) {
						n = 0;
						while (n <= nCol - 1) {
							sm.Skip(cTypes[n]);
							n += 1;
						}
						i += 1;
					}
					break;

				case StreamAccess.WRITE:	//save
					throw new NotSupportedException("read only");
			}
		}
		public virtual void SerializeDataSet(DataSet ds, StreamMan sm) {
			switch (sm.Mode) {
				case StreamAccess.READ:

					//load number of tables
					int nTables = 0;
					sm.Access(ref nTables);
					DataTable dTable = null;
					//load tables
					int i = 0;
					while (i <= nTables - 1) {
						string strTable = "";
						sm.Access(ref strTable);
						try {
							// A name the DataSet lacks gives no table, and its data is skipped so
							// the following tables still line up.
							dTable = ds.Tables[strTable];
						} catch {
							dTable = null;
						}
						if (dTable != null) {
							SerializeDataTable(dTable, sm);
						} else {
							SkipDataTable(sm);
						}
						i += 1;
					}
					ds.AcceptChanges();
					break;

				case StreamAccess.WRITE:

					//save number of tables
					int nCount = ds.Tables.Count;
					sm.Access(ref nCount);
					//save tables
					foreach (DataTable dt in ds.Tables) {
						string strTable = dt.TableName;
						sm.Access(ref strTable);
						SerializeDataTable(dt, sm);
					}
					break;
			}
		}
		public virtual void SerializeDataSet(DataSet ds, StreamMan sm, string[] strTableNames) {
			switch (sm.Mode) {
				case StreamAccess.READ:

					//load number of tables
					int nTables = 0;
					sm.Access(ref nTables);
					//load tables
					int i = 0;
					while (i <= nTables - 1) {
						//load each table
						string strTable = "";
						sm.Access(ref strTable);
						// Loads only tables that are both listed and present; the rest are
						// skipped. Writing below ignores the list and saves every table.
						if ((Array.IndexOf(strTableNames, strTable) >= 0) && ds.Tables.Contains(strTable)) {	//load
							SerializeDataTable(ds.Tables[strTable], sm);
						} else {	//omit
							SkipDataTable(sm);
						}
						i += 1;
					}
					ds.AcceptChanges();
					break;

				case StreamAccess.WRITE:

					//save number of tables
					int nCount = ds.Tables.Count;
					sm.Access(ref nCount);
					//save tables
					foreach (DataTable dt in ds.Tables) {
						//save each table
						string strTable = dt.TableName;
						sm.Access(ref strTable);
						SerializeDataTable(dt, sm);
					}
					break;
			}
		}
	}
	[Serializable]
	public class Serialization : ISerialization {
		/// <summary>
		/// Column types are taken from the DataTable, not from the stream, so reader and writer
		/// must have the same column order; only String, Int32 and Double are accepted.
		/// </summary>
		public void SerializeDataTable(DataTable dt, StreamMan sm) {	//throws UnknownDataTypeException DBNullException ColumnCountMismatch
			int i = 0;
			int n = 0;
			object o = null;
			//make column list
			TABLE_TYPE[] cTypes = new TABLE_TYPE[dt.Columns.Count];
			n = 0;
			while (n <= dt.Columns.Count - 1) {
				switch (dt.Columns[n].DataType.Name) {
					case "String":
						cTypes[n] = TABLE_TYPE.STR;
						break;
					case "Int32":
						cTypes[n] = TABLE_TYPE.INT;
						break;
					case "Double":
						cTypes[n] = TABLE_TYPE.DBL;
						break;
					default:
						throw new UnknownDataTypeException("col='" + dt.Columns[n].DataType.Name + "'");
				}
				n += 1;
			}
			switch (sm.Mode) {
				case StreamAccess.READ:	//load

					//load table data
					int nRow = 0;
					sm.Access(ref nRow);
					int nCol = 0;
					sm.Access(ref nCol);
					// A stream may carry fewer columns than the table, filling the leading ones by
					// position and leaving the rest at their defaults; more columns than the table
					// has is an error.
					if (nCol > dt.Columns.Count) {
						throw new ColumnCountMismatch("stream=" + nCol + " vs table=" + dt.Columns.Count);
					}
					string str1 = "";
					int int32 = 0;
					double dbl = 0;
					i = 0;
					while (i <= nRow - 1) {
						DataRow dr = dt.NewRow();
						n = 0;
						while (n <= nCol - 1) {
							switch (cTypes[n]) {
								case TABLE_TYPE.STR:
									sm.Access(ref str1);
									dr[n] = str1;
									break;
								case TABLE_TYPE.INT:
									sm.Access(ref int32);
									dr[n] = int32;
									break;
								case TABLE_TYPE.DBL:
									sm.Access(ref dbl);
									dr[n] = dbl;
									break;
							}
							n += 1;
						}
						dt.Rows.Add(dr);
						i += 1;
					}

					//success
					dt.AcceptChanges();
					break;

				case StreamAccess.WRITE:	//save

					//save table data
					int nCount = dt.Rows.Count;
					sm.Access(ref nCount);
					nCount = dt.Columns.Count;
					sm.Access(ref nCount);
					//save table
					i = 0;
					while (i <= dt.Rows.Count - 1) {
						n = 0;
						while (n <= dt.Columns.Count - 1) {
							o = dt.Rows[i][n];
							// Unlike Serialization55, a DBNull in any column, including strings,
							// throws.
							if (ReferenceEquals(o, System.DBNull.Value)) {
								throw new DBNullException("table='" + dt.TableName + "' row=" + i + " col=" + dt.Columns[n].ColumnName);
							}
							switch (cTypes[n]) {
								case TABLE_TYPE.STR:		//string
									string str = System.Convert.ToString(o);
									sm.Access(ref str);
									break;
								case TABLE_TYPE.INT:	//integer
									int iVal = System.Convert.ToInt32(o);
									sm.Access(ref iVal);
									break;
								case TABLE_TYPE.DBL:	//double
									double dVal = System.Convert.ToDouble(o);
									sm.Access(ref dVal);
									break;
							}
							n += 1;
						}
						i += 1;
					}
					//success
					break;
			}
		}

		public void SerializeDataSet(DataSet ds, StreamMan sm) {	//throws UnknownTableException UnknownDataTypeException ColumnCountMismatch  DBNullException
            switch (sm.Mode)
            {
                case StreamAccess.READ:	//load

                    //load namber of tables
                    int nTables = 0;
                    sm.Access(ref nTables);

                    //load tables
                    int i = 0;
                    while (i <= nTables - 1) {
						string strTable = "";
						sm.Access(ref strTable);
						// Every table named in the stream must exist in the DataSet, or loading
						// stops with UnknownTableException.
						DataTable dTable = ds.Tables[strTable];
						if (dTable == null) {
							throw new UnknownTableException("name='" + strTable + "'");
						}
						SerializeDataTable(dTable, sm);
                        i += 1;
                    }
                    ds.AcceptChanges();
                    break;

                case StreamAccess.WRITE:	//save

                    //save number of tables
                    int nCount = ds.Tables.Count;
                    sm.Access(ref nCount);
                    foreach (DataTable dt in ds.Tables)
                    {	//save each table
                        string strTable = dt.TableName;
                        sm.Access(ref strTable);
                        SerializeDataTable(dt, sm);
                    }
                    break;
            }
        }
		/// <summary>
		/// Uses the DataTable's column types to know how many bytes each stored value takes,
		/// because this format has no type bytes in the stream.
		/// </summary>
		public void SkipDataTable(DataTable dt, StreamMan sm) {	//throws about DataType ColumnCountMismatch
			int i = 0;
			int n = 0;
			//make column list
			SERIAL_TYPE[] cTypes = new SERIAL_TYPE[dt.Columns.Count];
			n = 0;
			while (n <= dt.Columns.Count - 1) {
				switch (dt.Columns[n].DataType.Name) {
					case "String":
						cTypes[n] = SERIAL_TYPE.TT_STRING;
						break;
					case "Int32":
						cTypes[n] = SERIAL_TYPE.TT_INT32;
						break;
					case "Double":
						cTypes[n] = SERIAL_TYPE.TT_DOUBLE;
						break;
					default:
						throw new UnknownDataTypeException("col='" + dt.Columns[n].DataType.Name + "'");
				}
				n += 1;
			}
			switch (sm.Mode)
            {
                case StreamAccess.READ:	//skip
                    int nRow = 0;
                    sm.Access(ref nRow);
                    int nCol = 0;
                    sm.Access(ref nCol);
                    if (nCol > dt.Columns.Count) {
                        throw new ColumnCountMismatch("stream=" + nCol + " vs table=" + dt.Columns.Count);
                    }
                    i = 0;
                    while (i <= nRow - 1) {
                        n = 0;
                        while (n <= nCol - 1) {
                            sm.Skip(cTypes[n]);
                            n += 1;
                        }
                        i += 1;
                    }
                    break;

                case StreamAccess.WRITE:	//save
                    throw new NotSupportedException("read only");
            }
		}
		/// <summary>
		/// Array.BinarySearch needs strTableNames sorted under the default comparer; an unsorted
		/// array can miss names that are present.
		/// </summary>
		public void SerializeDataSet(DataSet ds, StreamMan sm, string[] strTableNames) {	//discom unwanted tables
			switch (sm.Mode) {
				case StreamAccess.READ:	//load

					//load namber of tables
					int nTables = 0;
					sm.Access(ref nTables);

					//load tables
					int i = 0;
                    while (i <= nTables - 1)
                    {
						string strTable = null;
						sm.Access(ref strTable);
						DataTable dTable = ds.Tables[strTable];
						if (dTable == null) {
							throw new UnknownTableException("name='" + strTable + "'");
						}
						if (Array.BinarySearch(strTableNames, strTable) >= 0) {	//load
							SerializeDataTable(dTable, sm);
						} else {	//skip
							SkipDataTable(dTable, sm);
						}
						i += 1;
					}
					ds.AcceptChanges();
					break;

				case StreamAccess.WRITE:	//save

					//save number of tables
					int nCount = 0;
					foreach (DataTable dt in ds.Tables) {
						if (Array.BinarySearch(strTableNames, dt.TableName) >= 0) {
							nCount += 1;
						}
					}
					sm.Access(ref nCount);
					//save tables
					foreach (DataTable dt in ds.Tables) {	//get each datatable
						if (Array.BinarySearch(strTableNames, dt.TableName) >= 0) {	//save each table
							string strTable = dt.TableName;
							sm.Access(ref strTable);
							SerializeDataTable(dt, sm);
						}
					}
					break;
			}
		}

		private enum TABLE_TYPE : int {
			STR = 0,	INT		,DBL
		}

		/// <summary>
		/// Clears the target, then copies rows of each source table into the target table of the
		/// same name, so the target must already have those tables.
		/// </summary>
		public static void CopyDataSet(DataSet src, ref DataSet trg) {	//throws
			trg.Clear();
			//copy data rows
			foreach (DataTable dt in src.Tables) {
				CopyDataTable(dt, trg.Tables[dt.TableName]);
			}
			trg.AcceptChanges();
		}

		/// <summary>
		/// Rows are imported one by one and the result accepted, so the target ends with no pending
		/// changes.
		/// </summary>
		public static void CopyDataTable(DataTable src, DataTable trg) {
			trg.Clear();
			DataRow dr = null;
			foreach (DataRow dr1 in src.Rows) {
				dr = dr1;
				trg.ImportRow(dr);
			}
			trg.AcceptChanges();
		}
	}
	[Serializable]
	public class UnknownDataTypeException : MultiLangException {
		public UnknownDataTypeException(string det) : base(det) {
		}
	}
	[Serializable]
	public class DBNullException : MultiLangException {
		public DBNullException(string det) : base(det) {
		}
	}
	[Serializable]
	public class ColumnCountMismatch : MultiLangException {
		public ColumnCountMismatch(string det) : base(det) {
		}
	}
	[Serializable]
	public class UnknownTableException : MultiLangException {
		public UnknownTableException(string det) : base(det) {
		}
	}
}
