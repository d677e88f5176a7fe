/*
 * Wraps a GenStreamSet whose Vars, Props and Threads tables are keyed by idVariant, together with
 * DAS and Dynamics tables that are carried along on conversion. GetVersionInfo picks a reader
 * class by the stored stream version. The 5.x readers load the older GenStreamSet55 layout, and
 * their Convert rebuilds it as a current set; 6.0 and later readers take the current layout
 * directly. The count properties divide by nPartCount. PropItemArray flattens one variant's
 * variables, file properties and thread features into PropItem objects.
 */
using System;
using System.Collections.Generic;
using System.Text;
using AlleVia.Common;
using AlleVia.Common.Streams.Datasets;
using System.Data;

namespace AlleVia.Common.Streams {
    /// <summary>
    /// GenStream
    /// </summary>
    public class GenStream : StreamBase, IItemStream
    {
        #region Variables
        /// <summary>
        /// A genstream Dataset
        /// </summary>
        public GenStreamSet gds;
        /// <summary>
        /// Initialization
        /// </summary>
        public GenStream()
        {
            gds = new AlleVia.Common.Streams.Datasets.GenStreamSet ();
        }
        /// <summary>
        /// Use an existing dataset
        /// </summary>
        public GenStream(ref GenStreamSet gds)
        {
            // Keeps the caller's dataset reference itself, so the stream and the caller work on
            // the same tables.
            this.gds = gds;
        }
        #endregion
        #region IPropStream member
        public override DataSet ds
        {
            get
            {
                return gds;
            }
            set
            {
                gds = (GenStreamSet)value;
            }
        }

        public override string strStreamName
        {
            get { return "GENSTREAM"; }
        }

        #endregion

        protected override StreamVersionInfo GetVersionInfo()
        {
            // Thresholds are inclusive: up to 5.0 uses Ver50, up to 5.6 Ver55, up to 8.0 Ver60,
            // and later versions Ver80. A stream stamped 5.5 gets Ver55, and one stamped exactly
            // 8.0 still gets Ver60.
            if (StreamVersion.CompareTo(new Version(5, 0)) <= 0) return new GenStreamVer50();
            if (StreamVersion.CompareTo(new Version(5, 6)) <= 0) return new GenStreamVer55();
            if (StreamVersion.CompareTo(new Version(8, 0)) <= 0) return new GenStreamVer60();
            return new GenStreamVer80();
        }

        #region Quantity methods
        /// <summary>
        /// The number of parts
        /// </summary>
        public int nPartCount
        {
            get
            {
                if (gds.Vars.Rows.Count==0) return 0;
                // Counts rows sharing the first row's variable name, which is the number of
                // variants when each variable appears once per part.
                return gds.Vars.Select("strVariable = '" + System.Convert.ToString(gds.Vars.Rows[0]["strVariable"])+"'").Length;
            }
        }
        /// <summary>
        /// Variables per part
        /// </summary>
        public int nVarCount
        {
            get
            {
                // These per-part counts divide total rows by nPartCount. With an empty Vars table
                // that is 0, and the division throws DivideByZeroException, which ToString
                // catches.
                return gds.Vars.Rows.Count / nPartCount;
            }
        }
        public int nThreadCount
        {
            get
            {
                return gds.Threads.Rows.Count / nPartCount;
            }
        }
        public int nPropCount
        {
            get
            {
                return gds.Props.Rows.Count / nPartCount;
            }
        }

        #endregion
        #region Object and string support
        /// <summary>
        /// String
        /// </summary>
        public override string ToString()
        {
            try
            {
                return base.ToString() +
                "; #" + nPartCount + "x" + nVarCount + "@" + nThreadCount + "$" + nPropCount;
            }
            catch (Exception) { return base.ToString(); }
        }
        #endregion


        /// <summary>
        /// Reads the GenStreamSet55 layout as ANSI. Convert copies four tables unchanged and
        /// rebuilds Props, turning each old file ID into a property class and id through
        /// Global.OldFileToNew.
        /// </summary>
        internal class GenStreamVer50 : StreamVersionInfo
        {
            protected GenStreamSet55 y = new GenStreamSet55();
            public override Version InfoVersion
            {
                get
                {
                    return new Version(5, 0);
                }
            }
            public override DataSet Data
            {
                get
                {
                    return y;
                }
                set
                {
                    y = (GenStreamSet55)value;
                }
            }
            public override DataSet Convert()
            {
                GenStreamSet gs = new GenStreamSet();
                Serialization.CopyDataTable(y.DAS, gs.DAS);
                Serialization.CopyDataTable(y.Dynamics, gs.Dynamics);
                Serialization.CopyDataTable(y.Threads, gs.Threads);
                Serialization.CopyDataTable(y.Vars, gs.Vars);
                foreach (GenStreamSet55.PropsRow pr in y.Props)
                {
                    PROP_CLASS fc = PROP_CLASS.NONE;
                    int id = 0;
                    Global.OldFileToNew((Global.OLD_FILE_ID)pr.nFileID, ref fc, ref id);
                    gs.Props.AddPropsRow(pr.idProp, pr.idVariant, (int)fc, id, pr.strName, pr.strValue);
                };
                // AcceptChanges marks the converted rows unchanged before the set is returned.
                gs.AcceptChanges();
                return gs;
            }

            public override CHAR_SET Encoding
            {
                get
                {
                    return CHAR_SET.CS_ANSI;
                }
            }
        }
        /// <summary>
        /// Same layout and conversion as 5.0, but read as Unicode.
        /// </summary>
        internal class GenStreamVer55 : GenStreamVer50
        {
            public override Version InfoVersion
            {
                get
                {
                    return new Version(5, 5);
                }
            }
            public override CHAR_SET Encoding
            {
                get
                {
                    return CHAR_SET.CS_UNICODE;
                }
            }
        }
        /// <summary>
        /// Reads the current GenStreamSet directly, so Convert returns it as is. The Unicode
        /// encoding is inherited from Ver55.
        /// </summary>
        internal class GenStreamVer60 : GenStreamVer55
        {
            protected GenStreamSet m_ds = new GenStreamSet();
            public override Version InfoVersion
            {
                get
                {
                    return new Version(6, 0);
                }
            }
            public override DataSet Data
            {
                get
                {
                    return m_ds;
                }
                set
                {
                    m_ds = (GenStreamSet)value;
                }
            }
            public override DataSet Convert()
            {
                return m_ds;
            }
        }
        /// <summary>
        /// Differs from 6.0 only in the version it reports.
        /// </summary>
        internal class GenStreamVer80 : GenStreamVer60
        {
            public override Version InfoVersion
            {
                get
                {
                    return new Version(8, 0);
                }
            }
        }
    #region Property

    public class VariableItem : PropItem
    {
        public VariableItem(int iProp,int iPart) : base(iProp,iPart)
        { 
        }
        public override PROP_CLASS nPropClass
        {
            get
            {
                return PROP_CLASS.VARIABLE;
            }
        }
        public override string strDisplayValue()
        {
            return numVal().ToString();
        }
        public override void setDisplayValue(string value)
        {
            this.setVal(Convert.ToDouble(value));
        }
    }
    /// <summary>
    /// A file property
    /// </summary>
    public class FilePropItem : PropItem
    {
        protected PROP_CLASS pc;
        /// <summary>
        /// The file ID becomes the property id, and the property class is fixed at construction.
        /// </summary>
        public FilePropItem(int fileID,int iPart,PROP_CLASS propClass) : base(fileID,iPart)
        {
            pc = propClass;
        }
        public override PROP_CLASS nPropClass
        {
            get
            {
                return pc;
            }
        }
    }
    /// <summary>
    /// A thread property
    /// </summary>
    public class ThreadItem : PropItem
    {
        public ThreadItem(int iProp,int iPart) : base(iProp,iPart)
        { 
        }
        public override PROP_CLASS nPropClass
        {
            get
            {
                return PROP_CLASS.VARIABLE;
            }
        }
    }

    /// <summary>
    /// Get the list of all properties
    /// </summary>
    public PropItem[] PropItemArray(int iPart = 0)
    {
        // Part indices at or beyond nPartCount give an empty array. Variables come first, then
        // file properties, then thread features. The running index i is shared by variables and
        // threads, so with three variables the first thread item gets id 3, while file properties
        // use their nFileID.
        if (iPart >= nPartCount) return new PropItem[0];
        System.Collections.Generic.List<PropItem> list = new System.Collections.Generic.List<PropItem>();
        int i = 0;
        foreach (GenStreamSet.VarsRow vr in gds.Vars.Select("idVariant="+iPart))
        {
            VariableItem newItem = new VariableItem(i, iPart);
            newItem.strName = vr.strVariable;
            newItem.setVal(vr.nValue);
            newItem.strUnit = vr.strUnit;
            list.Add(newItem);
            i++;
        };
        foreach (GenStreamSet.PropsRow pr in gds.Props.Select("idVariant=" + iPart))
        {
            FilePropItem newItem = new FilePropItem(pr.nFileID, pr.idVariant,(PROP_CLASS)pr.nClass);
            // File properties are always marked as text, whatever their value.
            newItem.nUnitClass = UNIT_CLASS.TEXT;
            newItem.strName = pr.strName;
            newItem.setVal(pr.strValue);
            list.Add(newItem);
        }
        foreach (GenStreamSet.ThreadsRow thr in gds.Threads.Select("idVariant=" + iPart))
        {
            ThreadItem newItem = new ThreadItem(i, iPart);
            newItem.strName = thr.strFeature;
            newItem.setVal(thr.strValue);
            newItem.nUnitClass = UNIT_CLASS.TEXT;
            list.Add(newItem);
            i++;
        }
        return list.ToArray();
    }

    #endregion
    }
}
