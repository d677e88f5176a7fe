/*
 * Reads an older serialized part-catalog stream through a StreamMan cursor and fills an SMAPInfo
 * with per-language category path and spec, part names, file names and folders, plus date,
 * version, property values and units, priority, catalog ID and file properties. ReadOld first
 * calls ScanSingleLang (through ScanMultiLang for multi-streams). The scan walks the first part
 * record to find the smallest collection count, which becomes the language count, and to set the
 * shared bIsStandardPart flag. The cursor is then reset and the record is read again for real.
 * Later parts of a multi-stream are checked against the column settings taken from part 0.
 */
using AlleVia.Common.Streams.Datasets;
using AlleVia.Common.Streams.Properties;
using System;
using System.Diagnostics;
using System.Globalization;
using System.IO;
using System.Threading;

namespace AlleVia.Common.Streams
{
    /// <summary>
    /// Wrapper over a StreamMan: values are read as string entries, integers are converted from
    /// them, and a collection is a count entry followed by that many entries.
    /// </summary>
    internal class OldStreamMan
    {
        /// <summary>
        /// Cursor shared with the static readers, which also reset and reposition it directly
        /// between wrapper reads.
        /// </summary>
        private StreamMan sm;
        /// <summary>
        /// Static, so it holds the last string read by any instance; getStr, getInt and
        /// ReadFileProps all overwrite it, so a value must be used before the next read.
        /// </summary>
        private static string str;
        /// <summary>
        /// Backing field for oss, filled on first access.
        /// </summary>
        private static OldStreamSet m_oss;

        public OldStreamMan(StreamMan sm)
        {
            this.sm = sm;
        }

        public string getStr()
        {
            sm.Access(ref str);
            return str;
        }

        /// <summary>
        /// Conversion uses the current culture, which ReadOld sets to de-DE while reading. A null
        /// entry converts to 0; a non-numeric entry becomes an OldStreamException carrying the
        /// text, while other conversion exceptions pass through unchanged.
        /// </summary>
        public int getInt()
        {
            sm.Access(ref str);
            try
            {
                return System.Convert.ToInt32(str);
            }
            catch (System.FormatException)
            {
                throw new OldStreamException("OSM.getint: '" + str+ "' typecast failed - stream corrupted ") ;
            }
        }

        /// <summary>
        /// Reads one element of a collection and leaves the cursor after the whole collection.
        /// Example: count 5 and index 2 skip two entries, read the third and skip the last two. A
        /// negative index skips all entries and returns an empty string; an index at or past the
        /// count throws right after the count is read.
        /// </summary>
        public string getCollectionStr(int index)
        {
            int nCount = getInt();
            string str = "";
            if (nCount <= index) throw new OldStreamException("OSM.colstr: index violation");
            if (index >= 0)
            {
                Skip(index);
                str = getStr();
                Skip(nCount - index - 1);
            }
            else
            {
                Skip(nCount);
            }
            return str;
        }

        /// <summary>
        /// Passes over a whole collection and returns its element count, not a sum; ScanSingleLang
        /// feeds these counts to chk, and ReadOld uses the call to skip collections it does not
        /// need.
        /// </summary>
        public int getCollectionSum()
        {
            int nCount = getInt();
            Skip(nCount);
            return nCount;
        }
        /// <summary>
        /// A count of zero or less returns an empty array; otherwise exactly that many strings are
        /// read in order.
        /// </summary>
        public string[] getStringArray()
        {
            int nStrings = getInt();
            int i = 0;
            if (nStrings < 1) return new string[0];
            string[] ret = new string[nStrings];
            for (i = 0; i <= nStrings - 1; i++)
            {
                ret[i] = getStr();
            }
            return ret;
        }

        /// <summary>
        /// Zero or negative counts do nothing, which matters for ReadOld's Skip(nBidPath - nLangs)
        /// when a collection holds no more than nLangs entries.
        /// </summary>
        public void Skip(int nCount = 1)
        {
            if (nCount <= 0) return;
            sm.Skip(nCount);
        }

        /// <summary>
        /// Widens a running min/max by one value; ScanSingleLang starts min at 255, so its result
        /// is the smallest value seen and never above 255.
        /// </summary>
        private static void chk(int v, ref int min, ref int max)
        {
            if (v > max) max = v;
            if (v < min) min = v;
        }

        /// <summary>
        /// Loads the set from embedded XML on first read. If loading throws, the partly or wholly
        /// empty set is kept and returned from then on, so the version lookup in ScanSingleLang can
        /// then fail to mark a part as standard.
        /// </summary>
        public static OldStreamSet oss
        {
            get
            {
                if (m_oss == null)
                {
                    m_oss = new OldStreamSet();
                    try
                    {
                        m_oss.ReadXml(new MemoryStream(Resources.OldStreamData));
                    }
                    catch (System.Exception)
                    {
                    }
                }
                return m_oss;
            }
        }

        /// <summary>
        /// Walks the first part record without storing anything, to derive the language count and
        /// the standard-part flag before ReadOld reads the same record. Every collection that
        /// ReadOld reads per language passes its count to chk, so the result is the smallest such
        /// count. Example: counts 3, 2 and 3 give 2. It ends with Reset, so callers must reposition
        /// the cursor.
        /// </summary>
        private static int ScanSingleLang(ref StreamMan sm)
        {
            int limSize = 255;
            int maxSize = 0;
            int iIter = 0;
            int p = 0;
            int nMaxPathSize = 0;
            int nMaxSpecSize = 0;
            int nPropSize = 0;
            OldStreamMan osm = null;
            // Mirrors ReadOld's start: the raw Skip(4, false) and the first string entry.
            sm.Skip(4, false);
            osm = new OldStreamMan(sm);
            osm.Skip();
            osm.getCollectionSum();
            // Column count of the category path, the value ReadOld reads as nMaxPathLen.
            nMaxSpecSize = osm.getInt();
            for (iIter = 0; iIter <= nMaxSpecSize - 1; iIter++)
            {
                // The path collection is counted for every column, but the following collection
                // only on the last one, because ReadOld reads it per language only there (as the
                // category spec) and skips it otherwise.
                chk(osm.getCollectionSum(), ref limSize, ref maxSize);
                nPropSize = osm.getCollectionSum();
                if (iIter == nMaxSpecSize - 1) chk(nPropSize, ref limSize, ref maxSize);
            }
            // Part name and part file name collections.
            chk(osm.getCollectionSum(), ref limSize, ref maxSize);
            chk(osm.getCollectionSum(), ref limSize, ref maxSize);
            // Date entry is skipped; the version string is kept for the standard-part lookup.
            osm.Skip();
            string strPartVersion = osm.getStr();
            // Property count. Each property's name collection is counted, then its four remaining
            // entries are skipped: const flag, value, and either two unused entries or variable
            // name and unit.
            nMaxPathSize = osm.getInt();
            for (p = 0; p <= nMaxPathSize - 1; p++)
            {
                chk(osm.getCollectionSum(), ref limSize, ref maxSize);
                osm.Skip(4);
            }
            osm.Skip();
            // The entry ReadOld stores as nCatalogID. A nonzero value marks a standard part; zero
            // does so only if the trimmed version string is found in oss.StdVersions, and a
            // throwing lookup leaves the flag false.
            if (osm.getInt() == 0)
            {
                bIsStandardPart = false;
                try
                {
                    if (oss.StdVersions.FindBystrVersion(strPartVersion.Trim()) != null)
                        bIsStandardPart = true;
                }
                catch (System.Exception)
                {
                }
            }
            else
            {
                bIsStandardPart = true;
            }
            // Passes the 32 folder slots; ReadOld reads nLangs of them and skips 32 - nLangs.
            osm.Skip(32);
            sm.Reset();
            return limSize;
        }

        /// <summary>
        /// Multi-streams start with a header: two raw skips and an integer that ReadOld reads as
        /// the part count. The value is discarded here; the read only advances the cursor so
        /// ScanSingleLang starts at the first record.
        /// </summary>
        private static int ScanMultiLang(ref StreamMan sm)
        {
            int nLangs = 0;
            sm.Reset();
            sm.Skip(2, false);
            sm.Access(ref nLangs);
            return ScanSingleLang(ref sm);
        }
        /// <summary>
        /// Set by ScanSingleLang and read in ReadOld's part-0 property loop; being static, it holds
        /// the result of the latest scan, so the scan must run before that loop.
        /// </summary>
        private static bool bIsStandardPart;

        /// <summary>
        /// Part 0 is read fully and defines each property column's const flag, variable, unit class
        /// and unit. Parts 1 to nParts - 1 only add values and are checked against those columns.
        /// SINGLESTREAM or bFirstOnly returns after part 0, without file properties. The thread
        /// culture is de-DE during parsing and is restored in finally, even when reading throws.
        /// </summary>
        internal static void ReadOld(StreamMan sm, SMAPInfo si, bool bFirstOnly = false)
        {
            string str = null;
            string varname = null;
            int iLang = 0;
            int iPart = 0;
            int nMaxPathLen = 0;
            int iCatCol = 0;
            int nProps = 0;
            int nLangs = 0;
            int i = 0;
            int nBidPath = 0;
            int nPathEntries = 0;
            OldStreamMan osm = null;
            PropItem pi = null;
            bool bIsConst = false;
            // The original culture is kept for restoring and for the second date attempt; if
            // switching fails, parsing simply uses the original culture.
            System.Globalization.CultureInfo oci = Thread.CurrentThread.CurrentCulture;
            System.Globalization.CultureInfo cia = new System.Globalization.CultureInfo("de-DE");
            try { Thread.CurrentThread.CurrentCulture = cia; }catch {}
            try
            {
                int nParts = 0;
                sm.Reset();
                if (si.nStreamType == STREAM_TYPE.MULTISTREAM)
                {
                    // Scanning fixes nLangs first; the header is then re-read for nParts, which
                    // leaves the cursor where the scan began its record.
                    nLangs = ScanMultiLang(ref sm);
                    sm.Reset();
                    sm.Skip(2, false);
                    sm.Access(ref nParts);
                }
                else
                {
                    // Non-multi streams have no header, and nParts 0 means no later parts are
                    // read.
                    nParts = 0;
                    nLangs = ScanSingleLang(ref sm);
                    sm.Reset();
                }
                osm = new OldStreamMan(sm);
                MultiStream ms = new MultiStream(si,si.stream.SH);
                iPart = 0;
                sm.Skip(4, false);
                // The first string entry is read and not used.
                str = osm.getStr();
                osm.getCollectionSum();
                nMaxPathLen = osm.getInt();
                // Each category column is a path collection. Its first nLangs entries are
                // appended, one per language, each followed by a separator; extra entries are
                // skipped. Example: 3 entries with nLangs 2 read two names and skip one. Language
                // indexes start at 1.
                for (iCatCol = 0; iCatCol <= nMaxPathLen - 1; iCatCol++)
                {
                    nBidPath = osm.getInt();
                    for (iLang = 1; iLang <= nLangs; iLang++)
                    {
                        LangHeader LH = ms.LH((Language)iLang);
                        LH.strCatPath = LH.strCatPath + osm.getStr().Trim() + SMAPInfo.CATEGORY_SEPARATOR;
                    }
                    osm.Skip(nBidPath - nLangs);
                    // Only the last column carries the category spec, read per language; for
                    // earlier columns the same slot is skipped as a collection.
                    if (iCatCol == nMaxPathLen - 1)
                    {
                        nBidPath = osm.getInt();
                        for (iLang = 1; iLang <= nLangs; iLang++)
                        {
                            ms.LH((Language)iLang).strCatSpec = osm.getStr();
                        }
                        osm.Skip(nBidPath - nLangs);
                    }
                    else
                    {
                        osm.getCollectionSum();
                    }
                }
                // Trim removes the separator after the last segment and any at the start.
                for (iLang = 1; iLang <= nLangs; iLang++)
                {
                    ms.LH((Language)iLang).strCatPath = ms.LH((Language)iLang).strCatPath.Trim(SMAPInfo.CATEGORY_SEPARATOR);
                }
                // Part name and file name collections for part 0, again read per language with
                // extras skipped.
                nBidPath = osm.getInt();
                for (iLang = 1; iLang <= nLangs; iLang++)
                {
                    ms.LH((Language)iLang).LD(iPart).strPartName = osm.getStr();
                }
                osm.Skip(nBidPath - nLangs);
                nBidPath = osm.getInt();
                for (iLang = 1; iLang <= nLangs; iLang++)
                {
                    ms.LH((Language)iLang).LD(iPart).strPartFileName = osm.getStr();
                }
                osm.Skip(nBidPath - nLangs);
                // The date is tried with the current de-DE culture, then with short-date pattern
                // "d" in the original culture, then in de-DE. If all fail, or reading the entry
                // throws, the error is logged and the current time is used.
                try
                {
                    str = osm.getStr();
                    try
                    {
                        ms.SH.dtPartDate = System.DateTime.Parse(str);
                    }
                    catch
                    {
                        try
                        {
                            ms.SH.dtPartDate = System.DateTime.ParseExact(str, "d", oci);
                        }
                        catch
                        {
                            ms.SH.dtPartDate = System.DateTime.ParseExact(str, "d", cia);
                        }
                    }
                }
                catch (System.Exception ex)
                {
                    si.Log(new FirstOldStreamException("SI.readold.invaliddate: dt='" + str + "' ; " + ex.Message), TraceEventType.Error);
                    ms.SH.dtPartDate = System.DateTime.Now;
                }
                // Assigning strPartVersion may throw on text it cannot handle; the version then
                // falls back to 1.0 after logging.
                string strPartVersion = osm.getStr();
                try
                {
                    ms.SH.strPartVersion = strPartVersion;
                }
                catch (System.Exception ex)
                {
                    si.Log(ex, TraceEventType.Error);
                    ms.SH.PartVersion = new SmapVersion(1, 0);
                }
                // Each property column of part 0. An exception in one column is logged with the
                // PropItem state, and the loop moves on to the next column.
                nProps = osm.getInt();
                for (iCatCol = 0; iCatCol <= nProps - 1; iCatCol++)
                {
                    try
                    {
                        nBidPath = osm.getInt();
                        for (iLang = 1; iLang <= nLangs; iLang++)
                        {
                            si.pm.AddLang((Language)iLang, iCatCol, osm.getStr());
                        }
                        osm.Skip(nBidPath - nLangs);
                        bIsConst = osm.getStr() == "Y";
                        str = osm.getStr().Trim();
                        // The item starts as number 0 with the raw text, empty unit and format and
                        // no multi-value class; only the branches below turn the text into a
                        // parsed value.
                        pi = new PropItem();
                        pi.setVal(0d, 0);
                        pi.setVal(str, 0);
                        pi.nUnitClass = UNIT_CLASS.EMPTY;
                        pi.nUnit = UNIT.EMPTY_UNIT;
                        pi.setValFormat(VAL_FORMAT.EMPTY, 0);
                        pi.nMultiValClass = MULTI_VAL_CLASS.NO_MULTI;
                        // Values are processed for standard parts and for every variable property;
                        // a constant on a non-standard part goes to the else branch as plain text.
                        if ((bIsStandardPart | !bIsConst))
                        {
                            // A trailing double quote marks inches: 2.5" is handled as 2.5 with
                            // LENGTH and INCH_UNIT. Other constants are parsed by setDisplayValue,
                            // and variable values without the quote stay as raw text.
                            if (str.EndsWith("\""))
                            {
                                pi.nUnitClass = UNIT_CLASS.LENGTH;
                                pi.nUnit = UNIT.INCH_UNIT;
                                str = str.Substring(0, str.Length - 1);
                                pi.setDisplayValue(str);
                            }
                            else if (bIsConst)
                            {
                                pi.setDisplayValue(str);
                            }
                            // The value is stored before unit handling, so later changes reach the
                            // stored value only through setVal.
                            si.pm.AddPart(iPart, iCatCol, pi.numVal(0), pi.strVal(0), pi.nValFormat(0));
                            if (bIsConst)
                            {
                                // Constants carry two entries that are not used here.
                                osm.Skip(2);
                                // If parsing left the unit class NULL, the number is stored
                                // divided by 1000 with MM_UNIT; for example 250 becomes 0.25.
                                if (pi.nUnitClass == UNIT_CLASS.NULL)
                                {
                                    pi.nUnitClass = UNIT_CLASS.LENGTH;
                                    pi.nUnit = UNIT.MM_UNIT;
                                    pi.setVal(pi.numVal(0) / 1000, 0);
                                    si.pm.setVal(iPart, iCatCol, pi.numVal(0));
                                }
                            }
                            else
                            {
                                // Variables carry a name and a unit string. "in" maps to the inch
                                // mark and "-" to no unit before UnitFromString; a unit it rejects
                                // becomes the column's custom unit.
                                varname = osm.getStr();
                                str = osm.getStr();
                                si.pm.setVariable(iCatCol, varname);
                                str = str.Trim();
                                switch (str.ToLower())
                                {
                                    case "in":
                                        str = "\"";
                                        break;
                                    case "-":
                                        str = "";
                                        break;
                                }
                                try
                                {
                                    UNIT_CLASS uc = pi.nUnitClass;
                                    UNIT u = pi.nUnit;
                                    UnitMan.UnitFromString(str, ref uc, ref u);
                                    pi.nUnitClass = uc;
                                    pi.nUnit = u;
                                }
                                catch
                                {
                                    pi.nUnitClass = UNIT_CLASS.CUSTOM;
                                    pi.nUnit = UNIT.CUSTOM_UNIT;
                                    si.pm.setCustomUnit(iCatCol, str.Trim());
                                }
                            }
                            // Column unit settings come only from part 0; later parts must match
                            // them.
                            si.pm.setUnitClass(iCatCol, pi.nUnitClass);
                            si.pm.setUnit(iCatCol, pi.nUnit);
                        }
                        else
                        {
                            // Constants of non-standard parts are stored as text with COMMON
                            // format and TEXT unit class.
                            si.pm.AddPart(iPart, iCatCol, 0d, str, VAL_FORMAT.COMMON);
                            si.pm.setUnitClass(iCatCol, UNIT_CLASS.TEXT);
                            si.pm.setUnit(iCatCol, UNIT.DEFAULT_UNIT);
                            if (bIsConst)
                            {
                                osm.Skip(2);
                            }
                            else
                            {
                                varname = osm.getStr();
                                str = osm.getStr();
                                si.pm.setVariable(iCatCol, varname);
                            }
                        }
                    }
                    catch (System.Exception ex)
                    {
                        si.Log(new FirstOldStreamException("SI.readold.propproblem: iPart=" + iPart + " iProp=" + iCatCol + ": " + ex.Message), TraceEventType.Error);
                        if (pi != null)
                        {
                            si.Log(new FirstOldStreamException("SI.readold.propdetails: uc=" + pi.nUnitClass + " u=" + pi.nUnit + " dt=" + pi.nType + " vf=" + pi.nValFormat(0) + " num=" + pi.numVal(0) + " str=" + pi.strVal(0) + " dsp=" + pi.strDisplayValueWithUnit), TraceEventType.Error);
                        }
                    }
                }
                // Priority, catalog ID and folder entries. Each folder is reduced to its directory
                // part, then the rest of the 32 folder slots are skipped.
                ms.SD(iPart).nPriority = osm.getInt();
                ms.SH.nCatalogID = (CATALOG_ID)osm.getInt();
                for (iLang = 1; iLang <= nLangs; iLang++)
                {
                    ms.LH((Language)iLang).LD(iPart).strPartFolder = System.IO.Path.GetDirectoryName(osm.getStr());
                }
                osm.Skip(32 - nLangs);
                // Single streams and first-only reads stop here, before file properties.
                if (si.nStreamType == STREAM_TYPE.SINGLESTREAM | bFirstOnly) return;
                ReadFileProps(si.gs, osm, iPart);
                // Later parts repeat the record layout, but category entries, date and version are
                // only read to move past them.
                for (iPart = 1; iPart <= nParts - 1; iPart++)
                {
                    // Matches the scan: leading skips, then two collections per path entry,
                    // skipped by count.
                    sm.Skip(4, false);
                    osm.Skip();
                    osm.getCollectionSum();
                    nPathEntries = osm.getInt();
                    for (i = 0; i <= nPathEntries - 1; i++)
                    {
                        osm.getCollectionSum();
                        osm.getCollectionSum();
                    }
                    nBidPath = osm.getInt();
                    for (iLang = 1; iLang <= nLangs; iLang++)
                    {
                        ms.LH((Language)iLang).LD(iPart).strPartName = osm.getStr();
                    }
                    osm.Skip(nBidPath - nLangs);
                    nBidPath = osm.getInt();
                    for (iLang = 1; iLang <= nLangs; iLang++)
                    {
                        ms.LH((Language)iLang).LD(iPart).strPartFileName = osm.getStr();
                    }
                    osm.Skip(nBidPath - nLangs);
                    str = osm.getStr();
                    str = osm.getStr();
                    nProps = osm.getInt();
                    for (iCatCol = 0; iCatCol <= nProps - 1; iCatCol++)
                    {
                        osm.getCollectionSum();
                        // A const flag that differs from part 0's column is only logged; the
                        // column's flag still decides the branches below.
                        if (si.pm.bIsConst(iCatCol) != (osm.getStr() == "Y"))
                        {
                            si.Log(new MultiOldStreamException("SI.readold.constmisx:"), TraceEventType.Error);
                        }
                        str = osm.getStr().Trim();
                        pi = new PropItem();
                        pi.setVal(0d, 0);
                        pi.setVal(str, 0);
                        pi.nUnitClass = UNIT_CLASS.EMPTY;
                        pi.nUnit = UNIT.EMPTY_UNIT;
                        pi.setValFormat(VAL_FORMAT.EMPTY, 0);
                        try
                        {
                            // Unit class and unit start from the column unless the value has the
                            // inch mark; constants are parsed, and a parse failure is rethrown
                            // with the raw text and logged.
                            if (str.EndsWith("\""))
                            {
                                pi.nUnitClass = UNIT_CLASS.LENGTH;
                                pi.nUnit = UNIT.INCH_UNIT;
                                pi.setDisplayValue(str.Substring(0, str.Length - 1));
                            }
                            else
                            {
                                pi.nUnitClass = si.pm.nUnitClass(iCatCol);
                                pi.nUnit = si.pm.nUnit(iCatCol);
                                try
                                {
                                    if (si.pm.bIsConst(iCatCol))
                                    {
                                        pi.setDisplayValue(str);
                                    }
                                }
                                catch
                                {
                                    throw new MultiOldStreamException("OSM.readold.valmisx: str='" + str + "'");
                                }
                            }
                        }
                        catch (System.Exception ex)
                        {
                            si.Log(new MultiOldStreamException("SI.readold.propproblem: iPart=" + iPart + " iProp=" + iCatCol + ": " + ex.Message), TraceEventType.Error);
                            si.Log(new MultiOldStreamException("SI.readold.propdetails: sss='" + str + "' uc=" + pi.nUnitClass + " u=" + pi.nUnit + " dt=" + pi.nType + " vf=" + pi.nValFormat(0) + " num=" + pi.numVal(0) + " str='" + pi.strVal(0) + "' dsp='" + pi.strDisplayValueWithUnit + "'"), TraceEventType.Error);
                            try
                            {
                                PropItem fpi = si.pm.GetItem(iCatCol, 0);
                                si.Log(new MultiOldStreamException("SI.readold.firstpropdetails: uc=" + fpi.nUnitClass + " u=" + fpi.nUnit + " dt=" + fpi.nType + " vf=" + fpi.nValFormat(0) + " num=" + fpi.numVal(0) + " str='" + fpi.strVal(0) + "' dsp='" + fpi.strDisplayValueWithUnit + "'"), TraceEventType.Error);
                            }
                            catch { }
                        }
                        try
                        {
                            // The value is stored before the checks below, so a mismatch exception
                            // only causes logging; the added value stays.
                            si.pm.AddPart(iPart, iCatCol, pi.numVal(0), pi.strVal(0), pi.nValFormat(0));
                            if (si.pm.bIsConst(iCatCol))
                            {
                                osm.Skip(2);
                                // & binds tighter than |: the value is rescaled to MM when it
                                // parsed as NULL but the column is not NULL, or as NUMSTR but the
                                // column is not NUMSTR. A differing var type then throws.
                                if (pi.nUnitClass == UNIT_CLASS.NULL & si.pm.nUnitClass(iCatCol) != UNIT_CLASS.NULL | pi.nUnitClass == UNIT_CLASS.NUMSTR & si.pm.nUnitClass(iCatCol) != UNIT_CLASS.NUMSTR)
                                {
                                    pi.nUnitClass = UNIT_CLASS.LENGTH;
                                    pi.nUnit = UNIT.MM_UNIT;
                                    si.pm.setVal(iPart, iCatCol, pi.numVal(0) / 1000);
                                }
                                if (si.pm.nVarType(iCatCol) != pi.nType)
                                {
                                    throw new MultiOldStreamException("SI.readold.typemisx:");
                                }
                            }
                            else
                            {
                                // The variable name must equal part 0's; a unit whose var type
                                // differs from the column is only logged.
                                varname = osm.getStr();
                                str = osm.getStr();
                                if (si.pm.strVariable(iCatCol) != varname)
                                {
                                    throw new MultiOldStreamException("SI.readold.varx:");
                                }
                                str = str.Trim();
                                switch (str.ToLower())
                                {
                                    case "in":
                                        str = "\"";
                                        break;
                                    case "-":
                                        str = "";
                                        break;
                                }
                                try
                                {
                                    UNIT_CLASS uc = pi.nUnitClass;
                                    UNIT u = pi.nUnit;
                                    UnitMan.UnitFromString(str, ref uc, ref u);
                                    pi.nUnitClass = uc;
                                    pi.nUnit = u;
                                    if (si.pm.nVarType(iCatCol) != UnitMan.UnitClassVarType(pi.nUnitClass))
                                        si.Log(new MultiOldStreamException("SI.readold.typemisx: u4s"), TraceEventType.Error);
                                }
                                catch
                                {
                                    pi.nUnitClass = UNIT_CLASS.CUSTOM;
                                    pi.nUnit = UNIT.CUSTOM_UNIT;
                                    si.pm.setCustomUnit(iCatCol, str.Trim());
                                }
                            }
                            // The final unit class and unit must equal the column's; otherwise the
                            // mismatch is logged by the catch below.
                            if (si.pm.nUnitClass(iCatCol) != pi.nUnitClass)
                            {
                                throw new MultiOldStreamException("SI.readold.unitclassmisx: uc=" + si.pm.nUnitClass(iCatCol) + " vs " + pi.nUnitClass);
                            }
                            if (pi.nUnit != si.pm.nUnit(iCatCol))
                            {
                                throw new MultiOldStreamException("SI.readold.unitmisx: u=" + pi.nUnit);
                            }
                        }
                        catch (System.Exception ex)
                        {
                            si.Log(new MultiOldStreamException("SI.readold.propproblem: iPart=" + iPart + " iProp=" + iCatCol + ": " + ex.Message), TraceEventType.Error);
                            si.Log(new MultiOldStreamException("SI.readold.propdetails: sss='" + str + "' uc=" + pi.nUnitClass + " u=" + pi.nUnit + " dt=" + pi.nType + " vf=" + pi.nValFormat(0) + " num=" + pi.numVal(0) + " str='" + pi.strVal(0) + "' dsp='" + pi.strDisplayValueWithUnit + "'"), TraceEventType.Error);
                            try
                            {
                                PropItem fpi = si.pm.GetItem(iCatCol, 0);
                                si.Log(new MultiOldStreamException("SI.readold.firstpropdetails: uc=" + fpi.nUnitClass + " u=" + fpi.nUnit + " dt=" + fpi.nType + " vf=" + fpi.nValFormat(0) + " num=" + fpi.numVal(0) + " str='" + fpi.strVal(0) + "' dsp='" + fpi.strDisplayValueWithUnit + "'"), TraceEventType.Error);
                            }
                            catch { }
                        }
                    }
                    // Priority is read; the next entry, which part 0 stores as catalog ID, is
                    // skipped.
                    ms.SD(iPart).nPriority = osm.getInt();
                    osm.Skip();
                    for (iLang = 1; iLang <= nLangs; iLang++)
                    {
                        ms.LH((Language)iLang).LD(iPart).strPartFolder = System.IO.Path.GetDirectoryName(osm.getStr());
                    }
                    osm.Skip(32 - nLangs);
                    ReadFileProps(si.gs, osm, iPart);
                }
            }
            catch (System.Exception ex)
            {
                throw ex;
            }
            finally
            {
                Thread.CurrentThread.CurrentCulture = oci;
            }
            return;
        }

        /// <summary>
        /// Positional map for file property slots. Slots 0-7 always use it; slots 8-11 use it only
        /// when the slot's name is not one of the four names handled in ReadFileProps.
        /// </summary>
        public static Global.OLD_FILE_ID[] OLD_PROP_MAP = new Global.OLD_FILE_ID[] {
        Global.OLD_FILE_ID.strTitle,
        Global.OLD_FILE_ID.strSubject,
        Global.OLD_FILE_ID.strAuthor,
        Global.OLD_FILE_ID.strKeywords,
        Global.OLD_FILE_ID.strComments,
        Global.OLD_FILE_ID.strCategory,
        Global.OLD_FILE_ID.strManager,
        Global.OLD_FILE_ID.strCompany,
        Global.OLD_FILE_ID.strMaterial,
        Global.OLD_FILE_ID.strDocumentNumber,
        Global.OLD_FILE_ID.strRevisionNumber,
        Global.OLD_FILE_ID.strProjectName};
        /// <summary>
        /// Adds one part's file property rows to gs.gds.Props. Each fixed slot holds two strings,
        /// of which the second serves as the name, then the value and two unused entries; an empty
        /// value adds no row but still consumes the slot. Custom properties follow with ids after
        /// the fixed slots: 12 fixed and 2 custom give idProp 12 and 13.
        /// </summary>
        private static void ReadFileProps(GenStream gs, OldStreamMan osm, int iPart)
        {
            string str = null;
            int iProp = 0;
            // A raw skip on the shared cursor, like the one that starts each part record.
            osm.sm.Skip(4, false);
            int nProps = osm.getInt();
            GenStreamSet.PropsRow p = null;
            for (iProp = 0; iProp <= nProps - 1; iProp++)
            {
                OldStreamMan.str = osm.getStr();
                OldStreamMan.str = osm.getStr();
                str = osm.getStr();
                if (str.Length > 0)
                {
                    p = gs.gds.Props.NewPropsRow();
                    p.idProp = iProp;
                    p.idVariant = iPart;
                    p.strName = "";
                    Global.OLD_FILE_ID o = Global.OLD_FILE_ID.EMPTY;
                    if (iProp < 8)
                    {
                        o = OLD_PROP_MAP[iProp];
                    }
                    else
                    {
                        switch (OldStreamMan.str)
                        {
                            case "Material":
                                o = Global.OLD_FILE_ID.strMaterial;
                                break;
                            case "Revision":
                                o = Global.OLD_FILE_ID.strRevisionNumber;
                                break;
                            case "Project name":
                                o = Global.OLD_FILE_ID.strProjectName;
                                break;
                            case "Doc number":
                                o = Global.OLD_FILE_ID.strDocumentNumber;
                                break;
                            // Slots 8-11 with other names still map by position; slot 12 and above
                            // throw in the lookup, so the row gets EMPTY and keeps the read name.
                            default:
                                try
                                {
                                    o = OLD_PROP_MAP[iProp];
                                }
                                catch
                                {
                                    o = Global.OLD_FILE_ID.EMPTY;
                                    p.strName = OldStreamMan.str;
                                }
                                break;
                        }
                    }
                    int idMeta = 0;
                    // OldFileToNew returns the class and, through idMeta, the file ID.
                    p.nClass = (short)Global.OldFileToNew(o, ref idMeta);
                    p.nFileID = idMeta;
                    p.strValue = str;
                    gs.gds.Props.AddPropsRow(p);
                }
                osm.Skip(2);
            }
            // Changes are accepted after each block of rows.
            gs.gds.Props.AcceptChanges();
            int nCustProps = osm.getInt();
            for (iProp = 0; iProp <= nCustProps - 1; iProp++)
            {
                // Each custom entry is one skipped entry, name, value, and two trailing skipped
                // entries.
                osm.Skip();
                p = gs.gds.Props.NewPropsRow();
                p.idProp = nProps + iProp;
                p.idVariant = iPart;
                p.nClass = (short)PROP_CLASS.CUSTOM;
                p.nFileID = -1;
                p.strName = osm.getStr();
                p.strValue = osm.getStr();
                osm.Skip(2);
                gs.gds.Props.AddPropsRow(p);
            }
            gs.gds.Props.AcceptChanges();
            return;
        }
    }

    /// <summary>
    /// Thrown by getInt and getCollectionStr when the stream does not match the expected layout;
    /// carries only the message.
    /// </summary>
    public class OldStreamException : MultiLangException
    {
        public OldStreamException(string str) : base(str)
        {
        }
    }

    /// <summary>
    /// Wraps messages for problems in part 0; ReadOld passes them to si.Log rather than throwing
    /// them.
    /// </summary>
    public class FirstOldStreamException : MultiLangException
    {
        public FirstOldStreamException(string str) : base(str)
        {
        }
    }

    /// <summary>
    /// Used for problems in later parts of a multi-stream; thrown inside the property checks and
    /// caught there to be logged.
    /// </summary>
    public class MultiOldStreamException : MultiLangException
    {
        public MultiOldStreamException(string str) : base(str)
        {
        }
    }

}
