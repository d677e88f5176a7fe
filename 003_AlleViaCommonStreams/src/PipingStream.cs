/*
 * Holds a piping stream's data in a typed DataSet of three tables (CS rows for connection points,
 * Attr rows for attribute names and units, Var rows for values keyed by part, CS and attribute)
 * and hands out values as PipingItem objects. GetItem builds an item from an Attr row and a Var
 * row, and SetItem writes an item back into both tables. Static arrays supply default attribute
 * names, unit classes and units by attribute index. Separate copies one part into a new stream as
 * part 0. GetVersionInfo picks the version descriptor from the base class's StreamVersion.
 */
using System;
using System.Data;
using System.Data.SqlTypes;

using AlleVia.Common.Streams.Datasets;

namespace AlleVia.Common.Streams {
	/// <summary>
	/// Stream over a PipingStreamSet; the ds property exposes the same object, so setting ds
	/// replaces pps and must be given a PipingStreamSet or the cast throws.
	/// </summary>
	public class PipingStream : StreamBase, IItemStream {
		public const string CS_INPUT = "INPUT_POINT_";
		public const string CS_OUTPUT = "OUTPUT_POINT_";
		public const int DefaultAttrCount = 6;
		public const string StreamName = "PIPINGSTREAM";
		/// <summary>
		/// Member order matches the indexes of DefaultAttrNames, DefaultUnitClass and DefaultUnit,
		/// so (int)DEF_ATTR.CD is the index used by SetDefaultLengthUnit.
		/// </summary>
		public enum DEF_ATTR : int {
			IO, SN, CD, ET, NS, WT
		}
		public static String[] DefaultAttrNames = new String[] {"IO",	"SN",	"CD",		"ET",		"NS",		"WT"};
		public static UNIT_CLASS[] DefaultUnitClass = new UNIT_CLASS[]
			{	UNIT_CLASS.NULL,UNIT_CLASS.NULL,	UNIT_CLASS.LENGTH,	UNIT_CLASS.NULL,	UNIT_CLASS.LENGTH,UNIT_CLASS.TEXT};
		public static UNIT[] DefaultUnit = new UNIT[]
			{	UNIT.DEFAULT_UNIT,	UNIT.DEFAULT_UNIT,	UNIT.INCH_UNIT,	UNIT.DEFAULT_UNIT,	UNIT.INCH_UNIT,	UNIT.DEFAULT_UNIT};

		public PipingStreamSet pps;

		/// <summary>
		/// Packs CS and attribute index into m_iProp as iCS * 1000 + iAttr; for CS 3, attribute 5
		/// that is 3005, read back as pipCS 3 and pipAttr 5, so attribute indexes must stay below
		/// 1000.
		/// </summary>
		public class PipingItem : PropItem {
			public int pipCS {	get {	return m_iProp / 1000;	}	}
			public int pipAttr {	get {	return m_iProp % 1000;	}	}

			public PipingItem(int iCS, int iAttr, int var = 0) {
				m_iProp = iCS * 1000 + iAttr;
				m_iPart = var;
			}

			public override MULTI_VAL_CLASS nMultiValClass {
				get {
					return MULTI_VAL_CLASS.NO_MULTI;
				}
				set {}
			}
			public PipingItem Clone() {
				PipingItem r = new PipingItem(pipCS, pipAttr, m_iPart);
				r.m_numVal =        m_numVal;
				r.m_nUnit =         m_nUnit;
				r.m_nUnitClass =    m_nUnitClass;
				r.m_nValFormat =    m_nValFormat;
				r.m_strCustomUnit = strCustomUnit;
				r.m_strName =       m_strName;
				r.m_strVal =        m_strVal;
				return r;
			}

			public override PROP_CLASS nPropClass {	get {	return PROP_CLASS.PIPING;	}	}
		}
		/// <summary>
		/// Name and unit class come from the static default tables by pipAttr and ignore
		/// assignment; an attribute index outside those tables makes strName throw
		/// NotSupportedException.
		/// </summary>
		public class DefaultPipingItem : PipingItem { //if not exist in stream. new values
			public DefaultPipingItem(int iCS, int iAttr, int var=0) : base(iCS, iAttr, var) {
				// Reads DefaultUnit at construction time, so a later SetDefaultLengthUnit call
				// does not change items already built.
				nUnit = DefaultUnit[iAttr];
			}
			public override string strName {	get {	return DefaultAttrName(pipAttr);	}	set {	}	}
			public override UNIT_CLASS nUnitClass {	get {	return DefaultUnitClass[pipAttr];	}	set {	}	}
		}

		public override string strStreamName {
			get {
				return StreamName;
			}
		}
		public override System.Data.DataSet ds {
			get {
				return pps;
			}
			set {
				pps = (PipingStreamSet)value;
			}
		}
		public PipingStream() : base() {
			pps = new PipingStreamSet();
		}
		public PipingStream(ref PipingStreamSet pps) {
			this.pps = pps;
		}
		public PipingStream(int cs_count) {
			pps = new PipingStreamSet();
			AddDefaultCS(cs_count);
		}
		/// <summary>
		/// Builds a new stream with every CS and Attr row, but only the Var rows of part iVar,
		/// renumbered to part 0 and accepted, so the copy reports a single part.
		/// </summary>
		public PipingStream Separate(int iVar) {
			PipingStream p = new PipingStream();

			DataRow dr = null;
			foreach (PipingStreamSet.CSRow cs in pps.CS) {
				dr = cs;
				p.pps.CS.ImportRow(dr);
			}
			foreach (PipingStreamSet.AttrRow attr in pps.Attr) {
				dr = attr;
				p.pps.Attr.ImportRow(dr);
			}
			foreach (DataRow dr2 in pps.Var.Select("iVar = " + iVar)) {
				p.pps.Var.ImportRow(dr2);
			}
			foreach (PipingStreamSet.VarRow vr in p.pps.Var) {
				vr.iVar = 0;
			}
			p.pps.AcceptChanges();
			return p;
		}

		public static void Remove(string strFile) {
			PipingStream p = new PipingStream();
			p.Delete(strFile);
			p.Dispose();
		}
		/// <summary>
		/// Sets a row filter on the Var table's DefaultView and leaves it there, so other users of
		/// that view see only rows with iVar above 0 afterwards.
		/// </summary>
		public bool IsSingle {
			get {
				pps.Var.DefaultView.RowFilter = "iVar > 0 ";
				if (pps.Var.DefaultView.Count > 0) {
					return false;
				}
				else {
					return true;
				}
			}
		}
		public int nAttrCount {	get {	return pps.Attr.Rows.Count;	}	}
		public int nCSCount {
			get {	
				return pps.CS.Rows.Count;
			}
			// On an empty CS table a positive value adds that many default CS rows; otherwise the
			// value acts as a limit, removing CS rows and Var rows whose iCS is at or above it.
			set {
				if ((nCSCount == 0) & (value > 0)) {
					AddDefaultCS(value);
					return;
				}
                foreach (DataRow dr in pps.CS.Select("iCS >= " + value))
                {
                    dr.Table.Rows.Remove(dr);
                }
                foreach (DataRow dr in pps.Var.Select("iCS >= " + value))
                {
                    dr.Table.Rows.Remove(dr);
                }
            }
		}
		public void AddDefaultCS(int cs_count) {
			for (int i = 0; i <= cs_count - 1; i++) {
				pps.CS.AddCSRow(i, DefaultCSName(i));
			}
		}
		/// <summary>
		/// Highest iVar plus one, or 0 when there are no Var rows; parts with no rows below that
		/// maximum still count.
		/// </summary>
		public int nPartCount {
			get {
				int i = 0;
				foreach (PipingStreamSet.VarRow vr in pps.Var.Rows) {	if (vr.iVar + 1 > i) {	i = vr.iVar + 1;	}	}
				return i;
			}
		}

		public override string ToString() {
			try {
				return base.ToString() + "; #" + nPartCount + "x" + nAttrCount + "@" + nCSCount;
			} catch (Exception) {
				return base.ToString();
			}
		}
		/// <summary>
		/// Even indexes are inputs and odd ones outputs, numbered in pairs from 1: CS 0 gives
		/// INPUT_POINT_1, CS 1 gives OUTPUT_POINT_1, CS 2 gives INPUT_POINT_2.
		/// </summary>
		public static string DefaultCSName(int iCS) {
			string sRet = "";
			switch (iCS % 2) {
				case 0:
					sRet = CS_INPUT;
					break;
				case 1:
					sRet = CS_OUTPUT;
					break;
			}
			return sRet + ((iCS / 2) + 1);
		}
		public static string DefaultAttrName(int iAttr) {
			try {
				return DefaultAttrNames[iAttr];
			} catch (Exception) {
				throw new NotSupportedException();
			}
		}
		/// <summary>
		/// Changes the shared static table, so it affects every DefaultPipingItem built afterwards
		/// in any stream.
		/// </summary>
		public static void SetDefaultLengthUnit(UNIT u) {
			DefaultUnit[(int)DEF_ATTR.CD] = u;
			DefaultUnit[(int)DEF_ATTR.NS] = u;
		}
		/// <summary>
		/// Returns null when the attribute is unknown; otherwise a missing Var row is added with
		/// empty values, so reading an item can change the dataset.
		/// </summary>
		public PipingItem GetItem(int iCS, string strAttr, int iVar = 0) {
			PipingStreamSet.AttrRow row_attr = pps.Attr.FindBystrAttr(strAttr);
			if (row_attr == null) {
				return null;
			}
			PipingStreamSet.VarRow row_var = pps.Var.FindByiVariCSstrAttr(iVar, iCS, strAttr);
			if (row_var == null) {
				row_var = pps.Var.AddVarRow(iVar, iCS, strAttr, "", 0, 1);
			}
			PipingItem pip = new PipingItem(iCS, row_attr.iAttr, iVar);
			pip.setVal(row_var.strVal);
			pip.setVal(row_var.numVal);
			pip.setValFormat((VAL_FORMAT)row_var.nValFormat);
			pip.strName =		 row_attr.strAttr;
			pip.nUnitClass =     (UNIT_CLASS)	row_attr.nUnitClass;
			pip.nUnit =          (UNIT)			row_attr.nUnit;
			pip.strCustomUnit =  row_attr.strCustomUnit;
			return pip;
		}
		/// <summary>
		/// Rows are matched by the item's strName, not its attribute index; a new Attr row gets the
		/// current row count as its index, and only the Attr table's changes are accepted here.
		/// </summary>
		public void SetItem(PipingItem pi) {
			PipingStreamSet.VarRow row_var = pps.Var.FindByiVariCSstrAttr(pi.iPart, pi.pipCS, pi.strName);
			if (row_var == null) {
				row_var =	pps.Var.AddVarRow(pi.iPart, pi.pipCS, pi.strName, "", 0.0, -1);
			}
			PipingStreamSet.AttrRow row_attr = pps.Attr.FindBystrAttr(pi.strName);
			if (row_attr == null) {
				row_attr = pps.Attr.AddAttrRow(pi.strName, 0, 0, "", pps.Attr.Rows.Count);
			}
			row_var.strVal = pi.strVal();
			row_var.numVal = pi.numVal();
			row_var.nValFormat= (short)(pi.nValFormat());
			row_attr.nUnitClass =    (int)   pi.nUnitClass;
			row_attr.nUnit =         (short) pi.nUnit;
			row_attr.strCustomUnit = 		 pi.strCustomUnit;
			pps.Attr.AcceptChanges();
		}

		public PropItem[] PropItemArray(int iPart = 0) {
			// A part index at or beyond nPartCount yields an empty array rather than items.
			if (iPart >= nPartCount) {
				return new PipingItem[0];
			}
			// Sized CS count times attribute count plus one; every stored attribute of every CS.
			PropItem[] x = new PropItem[((nCSCount) * (nAttrCount)) + 1];
			for (int iiCS = 0; iiCS <= nCSCount - 1; iiCS++) {
				for (int iiAttr = 0; iiAttr <= nAttrCount - 1; iiAttr++) {
					x[iiCS * nAttrCount + iiAttr] = GetItem(iiCS, pps.Attr[iiAttr].strAttr, iPart);
				}
			}
			return x;
		}
		protected override StreamVersionInfo GetVersionInfo() {
			// Versions up to and including 5.6 get the 5.5 descriptor; anything newer gets the 6.0
			// one.
			if (StreamVersion.CompareTo(new Version(5, 6)) <= 0) {
				return new PipingStreamVer55();
			} else {
				return new PipingStreamVer60();
			}
		}

		[Serializable]
		public class PipingStreamVer55 : StreamVersionInfo {
			protected PipingStreamSet m_ds = new PipingStreamSet();

			public override Version InfoVersion {	get {	return new Version(5, 5);	}	}
			public override CHAR_SET Encoding {	get {	return CHAR_SET.CS_UNICODE;	}	}
			public override DataSet Data {
				get {
					return m_ds;
				}
				set {
					m_ds = (PipingStreamSet)value;
				}
			}
		}
		[Serializable]
		public class PipingStreamVer60 : PipingStreamVer55 {
			public override Version InfoVersion {	get {	return new Version(6, 0);	}	}
		}
	}
}
