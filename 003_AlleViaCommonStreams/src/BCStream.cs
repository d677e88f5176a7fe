/*
 * Keeps bolt, screw, washer and nut parameters in a BCDataSet whose Var table holds one row per
 * (variant, attribute) pair, and maps those rows to BCItem property objects. Static helpers
 * classify numeric attribute codes into part classes, unit classes and value types. The stream's
 * own class is inferred from which attributes are present, and that class decides which attributes
 * Read back-fills. GetItem and SetItem are the two paths between rows and items, converting angle
 * values in opposite directions. nPartCount, IsSingle and Separate each set
 * bcs.Var.DefaultView.RowFilter and leave it set, so later readers of that view see the last
 * filter applied.
 */
using System;
using System.Data;
using AlleVia.Common.Streams.Datasets;

namespace AlleVia.Common.Streams
{
	/// <summary>
	/// Stream holding bolt, screw, washer and nut attributes.
	/// </summary>
	public class BCStream : StreamBase, IItemStream
	{
        public BCDataSet bcs = new BCDataSet();
		public const string StreamName = "BCSTREAM";

        /// <summary>
        /// BC Attributes
        /// </summary>
        public enum BC_ATTR
        {
            /// <summary>
            /// Codes encode their class. The hundreds digit selects washer (1xx) or nut (2xx);
            /// below 100, the tens digit selects the shank (1x), screw head (2x) or bolt (3x)
            /// group. AttrClass depends on this layout.
            /// </summary>
            EMPTY = 0,
            // Bolt shenk attributes
            BS_SD = 10,
            BS_L = 11,
            BS_CA = 12,
            BS_TX = 13,
            BS_TC = 14,
            BS_HH = 15,
            // Screw head attributes
            S_HD = 20,
            // Bolt attributes
            B_HWF = 31,
            B_HWC = 32,
            // Washer
            W_ID = 100,
            W_T = 101,
            W_OD = 102,
            W_CA = 103,
            // Nut
            N_T = 201,
            N_TC = 202,
            N_WF = 203,
            N_FD = 204
        }

        /// <summary>
        /// BC Part classes
        /// </summary>
        public enum BC_CLASS
        {
            /// <summary>
            /// Values serve as bit flags in ClassAttrs. BOLT_SCREW is BOLT | SCREW, so shank
            /// attributes match either class.
            /// </summary>
            EMPTY = 0,
            BOLT = 1,
            SCREW = 2,
            BOLT_SCREW = 3,
            WASHER = 128,
            NUT = 256,
            GENERIC = 512
        }
        /// <summary>
        /// The 5.5 and 6.0 readers share one typed dataset and differ only in the version they
        /// report.
        /// </summary>
        protected class BCStreamVer55 : StreamVersionInfo
        {
            protected BCDataSet m_ds = new BCDataSet();
            public override Version InfoVersion
            {
                get
                {
                    return new Version(5,5);
                }
            }
            public override System.Data.DataSet Data
            {
                get
                {
                    return m_ds;
                }
                set
                {
                    m_ds = (BCDataSet)value;
                }
            }
        }
        protected class BCStreamVer60 : BCStreamVer55 
        {
            public override Version InfoVersion
            {
                get
                {
                    return new Version(6, 0);
                }
            }
        }
        #region IPropStream members
        public override DataSet ds
        {
            get
            {
                return bcs;
            }
            set
            {
                bcs = (BCDataSet)value;
            }
        }
        public override string strStreamName
        {
            get { return StreamName; }
        }
        public override void Read(string strFile, bool bIgnoreErrors = false)
        {
            // After the base read, every attribute of the inferred class is ensured for each part
            // index. Missing (variant, attribute) rows are added as placeholders, and EMPTY value
            // formats become COMMON. AcceptChanges then marks these rows unchanged. Any exception
            // in this step is swallowed and not reported.
            base.Read(strFile, bIgnoreErrors);
            try
            {
                // Insert missing records for dummy attributes
                foreach (BC_ATTR atr in AllAttrs)
                    for (int i = 0; i <= nPartCount - 1; i++)
                    {
                        BCDataSet.VarRow vr = bcs.Var.FindByidVariantidAttr(i, (int)atr);
                        if (vr == null) bcs.Var.AddVarRow(i, (int)atr, "", 0, 1, 1); else
                            if (vr.nValFormat == (int)VAL_FORMAT.EMPTY) vr.nValFormat = (int)VAL_FORMAT.COMMON;
                    }
                bcs.Var.AcceptChanges();
            }
            catch (Exception) { };
        }

        #endregion

        #region Attr support
        /// <summary>
        /// Return string representation of attribute name
        /// </summary>
        public static string AttrToString(BC_ATTR bca)
        {
            try
            {
                // Passes "bca" plus the enum name as both lookup arguments and drops the first
                // three characters of the result, so a result equal to the key, "bcaBS_SD",
                // becomes "BS_SD". Any exception returns the bare enum name.
                return Singleton<LRS>.Instance["bca" + bca.ToString(), "bca" + bca.ToString()].Substring(3);
            }
            catch (Exception) { return bca.ToString(); }
        }
        /// <summary>
        /// Return PartClass by an attribute
        /// </summary>
        public static BC_CLASS AttrClass(BC_ATTR bca)
        {
            // The hundreds digit picks washer or nut; codes under 100 fall through to the tens
            // digit. For example BS_CA = 12 gives tens 1, BOLT_SCREW, and B_HWC = 32 gives BOLT.
            // Unmatched codes, such as 40–99 or 300 and above, give EMPTY.
            int i = (int)bca / 100;
            switch (i)
            {
                case 0:
                    i = (int)bca / 10;
                    switch (i)
                    {
                        case 0: return BC_CLASS.EMPTY;
                        case 1: return BC_CLASS.BOLT_SCREW; // That's right
                        case 2: return BC_CLASS.SCREW;
                        case 3: return BC_CLASS.BOLT;
                        default: break;
                    };
                    break;
                case 1: return BC_CLASS.WASHER;
                case 2: return BC_CLASS.NUT;
                default:
                    break;
            };
            return BC_CLASS.EMPTY;
        }
        #endregion

        #region BC Class support
        /// <summary>
        /// Return string name from a class
        /// </summary>
        public static string ClassToString(BC_CLASS bcl)
        {
            try
            {
                return Singleton<LRS>.Instance["bcc" + bcl.ToString(), "bcc" + bcl.ToString()].Substring(3);
            }
            catch (Exception) { return bcl.ToString(); }
        }
        /// <summary>
        /// Class from name
        /// </summary>
        public static BC_CLASS ClassFromString(string bcl) 
        {
            try
            {
                // Compares case-insensitively against the display names of AllClasses only, so
                // BOLT_SCREW, GENERIC and EMPTY are never returned. No match, a null argument or a
                // lookup failure all end in UnknownBCClassException.
                foreach (BC_CLASS bcc in AllClasses)
                    if (bcl.Equals(ClassToString(bcc), StringComparison.InvariantCultureIgnoreCase)) return bcc;
                throw new UnknownBCClassException(bcl);
            }
            catch
            {
                throw new UnknownBCClassException(bcl);
            }
        }

        public static BC_CLASS[] AllClasses = new BC_CLASS[] { BC_CLASS.BOLT ,BC_CLASS.SCREW, BC_CLASS.WASHER , BC_CLASS.NUT };
        #endregion

        #region ClassAttr support
        public static BC_ATTR[] ClassAttrs(BC_CLASS bcl)
        {
            BC_ATTR[] allAttrs = (BC_ATTR[])System.Enum.GetValues(typeof(BC_ATTR));
            BC_ATTR[] myAttrs = new BC_ATTR[0];
            foreach (BC_ATTR ba in allAttrs)
            {
                    // Keeps attributes whose class shares a flag bit with bcl. For BOLT (1), the
                    // shank codes (BOLT_SCREW = 3) and B_HWF/B_HWC qualify, while S_HD (SCREW = 2)
                    // and EMPTY do not. The result follows enum value order.
                    if (System.Convert.ToBoolean(AttrClass(ba) & bcl)  )
                    {
                        Array.Resize(ref myAttrs, myAttrs.Length + 1);
                        myAttrs[myAttrs.Length - 1] = ba;
                    }
            }
            return myAttrs;
        }
        /// <summary>
        /// Follows bcClass, so the set changes when rows that decide the class are added or
        /// removed.
        /// </summary>
        public BC_ATTR[] AllAttrs
        {
            get
            {
                return ClassAttrs(bcClass);
            }
        }
        public static BC_ATTR AttrFromSymbol(string str)
        {
            // Matches the enum member name case-insensitively. GetNames and GetValues list members
            // in the same order, so index i pairs a name with its value. An unknown symbol throws
            // a plain Exception.
            string[] names = System.Enum.GetNames(typeof(BC_ATTR));
            BC_ATTR[] attrs = (BC_ATTR[])System.Enum.GetValues(typeof(BC_ATTR));
            for (int i = 0; i <= names.Length - 1; i++)
                if (names[i].ToUpper() == (str.ToUpper())) return attrs[i];
            throw new Exception("BCS.a4s.unknown: attr='" + str + "'");
        }
        #endregion

        #region Unit support
        /// <summary>
        /// Unit class of an attribute
        /// </summary>
        public static UNIT_CLASS AttrUnitClass(BC_ATTR bca)
        {
            // Only the two thread-class codes are text and the two angle codes are angles. Every
            // other code, EMPTY included, counts as length.
            switch (bca)
            {
                case BC_ATTR.BS_TC: case BC_ATTR.N_TC: return UNIT_CLASS.TEXT;
                case BC_ATTR.BS_CA: case BC_ATTR.W_CA: return UNIT_CLASS.ANGLE;
                default:
                    return UNIT_CLASS.LENGTH;
            }
        }

        /// <summary>
        /// Default unit for an attribute 
        /// </summary>
        public static UNIT AttrDefUnit(BC_ATTR bca)
        {
            UNIT_CLASS cls = AttrUnitClass(bca);
            if (cls == UNIT_CLASS.LENGTH) return UNIT.MM_UNIT;
            else return UNIT.DEFAULT_UNIT;
        }

        /// <summary>
        /// Check the unit class
        /// </summary>
        public static bool CheckAttrUnitClass(BC_ATTR bca, UNIT_CLASS uc)
        {
            UNIT_CLASS cls=AttrUnitClass(bca);
            if (cls==UNIT_CLASS.EMPTY) return true; // Compatible with anything
            return(cls == uc);
        }
        #endregion

        #region Type support
        public static VAR_TYPE AttrType(BC_ATTR bca)
        {
            switch (bca)
            {
                case BC_ATTR.EMPTY: return VAR_TYPE.EMPTY;
                case BC_ATTR.BS_TC: case BC_ATTR.N_TC: return VAR_TYPE.STR;
                default: return VAR_TYPE.DBL;
            }
        }
        #endregion

        /// <summary>
        /// Determine the part class
        /// </summary>
        public BC_CLASS bcClass
        {
            get
            {
                // The class is inferred by precedence: a W_T row means washer, else an N_T row
                // means nut, else a B_HWF row means bolt, else any row at all means screw. An
                // empty table gives EMPTY. A row in any variant counts.
                if (bcs.Var.Select("idAttr=" + (int)BC_ATTR.W_T).Length > 0) return BC_CLASS.WASHER; else
                    if (bcs.Var.Select("idAttr=" + (int)BC_ATTR.N_T).Length > 0) return BC_CLASS.NUT; else
                        if (bcs.Var.Select("idAttr=" + (int)BC_ATTR.B_HWF).Length > 0) return BC_CLASS.BOLT; else
                            if (bcs.Var.Count > 0) return BC_CLASS.SCREW; else
                                return BC_CLASS.EMPTY;
            }
        }

        public string bcClassName { get { return ClassToString(bcClass); } }

        /// <summary>
        /// Separate a shenk-stream with one IVar // Shenk containing this IVariant only will be created
        /// </summary>
        public BCStream Separate(int iVar)
        {
            BCStream newBCS = new BCStream();

            // Copies the rows of variant iVar into a new stream and renumbers them as variant 0,
            // so the result reads as a single-part stream. AcceptChanges marks the copies
            // unchanged.
            bcs.Var.DefaultView.RowFilter = "idVariant = " + iVar;
            DataRowView dr = null;
            foreach (object drx in bcs.Var.DefaultView)
            {
                dr = (DataRowView)drx;
                newBCS.bcs.Var.ImportRow(dr.Row);
            };
            //  All left parts should be resetted
            foreach (BCDataSet.VarRow vr in newBCS.bcs.Var)
            {
                vr.idVariant = 0;
            }
            newBCS.bcs.AcceptChanges();
            return newBCS;
        }
        /// <summary>
        /// Return true if there are no variant parts in the shenk-stream
        /// </summary>
        public bool IsSingle
        {
            get
            {
                bcs.Var.DefaultView.RowFilter = "idVariant > 0 ";
                if (bcs.Var.DefaultView.Count > 0) return false; else return true;
            }
        }
        /// <summary>
        /// Number of bc-parts inside PartBCS
        /// </summary>
        public int nPartCount
        {
            get
            {
                // Counts rows whose attribute equals the first row's attribute. This equals the
                // number of variants when each attribute appears once per variant. An empty table
                // gives 0.
                if (bcs.Var.Rows.Count == 0) return 0;
                bcs.Var.DefaultView.RowFilter = "idAttr = " + Convert.ToString(bcs.Var.Rows[0]["idAttr"]);
                return bcs.Var.DefaultView.Count;
            }
        }
        /// <summary>
        /// Number of attributes in PartBCS
        /// </summary>
        public int nAttrCount
        {
            get
            {
                return bcs.Var.Select("idVariant = 0").Length;
            }
        }
        /// <summary>
        /// String
        /// </summary>
        public override string ToString()
        {
            try
            {
                return base.ToString() +
                        "; #" + nPartCount + "x" + nAttrCount;
            }
            catch (Exception) { return base.ToString(); }
        }

        /// <summary>
        /// A throwaway instance exists only to call Delete on the file and then Dispose.
        /// </summary>
        public static void Remove(string strFile)
        {
            BCStream s = new BCStream();
            s.Delete(strFile);
            s.Dispose();
        }

        protected override StreamVersionInfo GetVersionInfo()
        {
            // Stream versions 6.0 and later use the 6.0 reader; anything older, 5.5 included, uses
            // the 5.5 reader.
            if (StreamVersion.CompareTo(new Version(6, 0)) >= 0) return new BCStreamVer60();
            return new BCStreamVer55();
        }

        #region Property
        public class BCItem: PropItem
        {
            public BC_ATTR bcAttr
            {
                set { m_iProp = (int)value; }
                get { return (BC_ATTR)m_iProp; }
            }
            /// <summary>
            /// The attribute is stored in the inherited property id, and the unit starts at the
            /// attribute's default unit.
            /// </summary>
            public BCItem(BC_ATTR bca, int var = 0)
            {
                this.bcAttr = bca; m_iPart = var; m_nUnit = AttrDefUnit(bca);
            }
            internal BCItem(BC_ATTR bca, double numVal, string strVal, VAL_FORMAT nValFormat, int var = 0)
            {
                this.bcAttr = bca; m_iPart = var; m_strVal = strVal; m_numVal = numVal; m_nValFormat = nValFormat; m_nUnit = AttrDefUnit(bca); 
            }
            public BC_CLASS bcClass
            {
                get { return AttrClass(bcAttr); }
            }
            public override string strName
            {
                get
                {
                    return AttrToString(bcAttr);
                }
                set
                {
                }
            }
            public override UNIT_CLASS nUnitClass
            {
                get
                {
                    return AttrUnitClass(bcAttr);
                }
                set
                {
                    // The unit class is fixed by the attribute. Assigning a different class throws
                    // UnitClassMismatchException; assigning the same class does nothing.
                    if (value != nUnitClass) throw new UnitClassMismatchException(strVal(), value, nUnitClass);
                }
            }

            public override MULTI_VAL_CLASS nMultiValClass
            {
                get { return MULTI_VAL_CLASS.NO_MULTI; }
                set { }
            }
            public BCItem Clone()
            {
                return new BCItem(bcAttr, m_iPart) { m_numVal = m_numVal, m_nUnit = m_nUnit, m_nValFormat = m_nValFormat, m_strCustomUnit = strCustomUnit, m_strVal = m_strVal };
            }
        }
        public BCItem GetItem(BC_ATTR bcAttr, int idVariant = 0)
        {
            // A missing row yields an item with only attribute, variant and default unit set. For
            // an existing row, angle values pass through UnitMan.ValueFromUnit with DEG_UNIT, the
            // counterpart of the ValueToUnit call in SetItem, and the row's stored unit then
            // replaces the default.
            BCDataSet.VarRow bvr = this.bcs.Var.FindByidVariantidAttr(idVariant, (int)bcAttr);
            BCItem result = null;
            if (bvr == null) 
            {
                result = new BCItem(bcAttr, idVariant);
            } else
            {
                result = new BCItem(bcAttr, bvr.numVal, bvr.strVal, (VAL_FORMAT)bvr.nValFormat,bvr.idVariant);
                if (result.nUnitClass == UNIT_CLASS.ANGLE)
                {
                    result.setVal(UnitMan.ValueFromUnit(result.numVal(), UNIT_CLASS.ANGLE, UNIT.DEG_UNIT), 0);
                }
                result.nUnit = (UNIT)bvr.nUnit;
            }
            return result;
        }
        public void SetItem(BCItem bci)
        {
            // Adds the row first if the (part, attribute) pair is new, then overwrites text,
            // number, format and unit. The changes stay pending because AcceptChanges is not
            // called here.
            BCDataSet.VarRow bvr = this.bcs.Var.FindByidVariantidAttr(bci.iPart, (int)bci.bcAttr);
            if (bvr == null) {
                bvr = this.bcs.Var.AddVarRow(bci.iPart, (int)bci.bcAttr, "", 0, 0, 0);
            };
            bvr.strVal = bci.strVal();
            if (bci.nUnitClass == UNIT_CLASS.ANGLE)
            {
                bvr.numVal = UnitMan.ValueToUnit(bci.numVal(), UNIT_CLASS.ANGLE, UNIT.DEG_UNIT);
            } else
            bvr.numVal = bci.numVal();
            bvr.nValFormat = (short)bci.nValFormat();
            bvr.nUnit = (short)bci.nUnit;
        }
        public PropItem[] PropItemArray(int iPart = 0)
        {
            // Part indices at or beyond nPartCount return an empty array. Otherwise each row of
            // that variant becomes an item through GetItem, which applies the angle conversion.
            if (iPart >= nPartCount) return new BCItem[0];
            BCDataSet.VarRow[] vars = (BCDataSet.VarRow[])bcs.Var.Select("idVariant=" + iPart);
            PropItem[] result = new PropItem[vars.Length];
            for (int i = 0; i <= result.Length - 1; i++)
            {
                result[i] = GetItem((BC_ATTR)vars[i].idAttr, vars[i].idVariant);
            }
            return result;
        }
        #endregion
	}
    // Exceptions
    public class UnknownBCClassException : MultiLangException
    {
        public UnknownBCClassException(string det)
            : base(det)
        { }
    }
}
