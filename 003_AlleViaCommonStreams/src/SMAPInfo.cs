/*
 * Loads and saves the metadata stream of an SMAP file: languages, part information and property
 * tables. It also offers helpers over that data. Read tries the current named stream first and
 * falls back to ReadPre55, which opens one of two legacy stream names and decodes them through
 * Serialize50 or the oldest reader. Write checks consistency, then calls Serialize, which handles
 * version, stream type, header, the info dataset and the property manager in that fixed order. The
 * stream field holds a SingleStream or a MultiStream built by the nStreamType setter, and a
 * multistream file also carries a GenStream that is read or written alongside. GetVersionInfo maps
 * the stream version to one of the nested version classes, and static helpers work on
 * backslash-separated category branches.
 */
using System;
using System.Collections;
using System.Collections.Generic;
using System.ComponentModel;
using System.Data;
using System.Diagnostics;
using System.IO;
using System.Linq;
using System.Runtime.InteropServices;
using System.Xml.Serialization;
using AlleVia.Common.Streams.Datasets;
using AlleVia.Common.Streams;
using AlleVia.Common;
namespace AlleVia.Common.Streams
{
    /// <summary>
    /// defines the stream that stores meta-data: styles, properties <BR/>
    /// provides various methods to extract meta-data at different levels
    /// </summary>
    public class SMAPInfo : StreamBase, IItemStream
    {
        #region constructor

        /// <summary>
        /// sets some defaults
        /// </summary>
        public SMAPInfo()
        {
            // No stream object is created here, so nStreamType reports EMPTY until a type is set
            // or a file is read.
            pm = new InfoPropMan();
            ids = new InfoDataSet();
        }

        /// <summary>
        /// sets some defaults
        /// </summary>
        public SMAPInfo(ref InfoPropMan pm)
        {
            // The passed property manager is used as given with a fresh, empty info dataset;
            // stream stays null.
            this.pm = pm;
            ids = new InfoDataSet();
        }

        /// <summary>
        /// sets some defaults
        /// </summary>
        public SMAPInfo(ref InfoPropMan pm, ref InfoDataSet ids)
        {
            // Both parts come from the caller; stream stays null until a type is set or a file is
            // read.
            this.pm = pm;
            this.ids = ids;
        }

        /// <summary>
        /// sets some defaults
        /// </summary>
        public SMAPInfo(ref InfoPropMan pm, ref InfoDataSet ids, ref ISmapStream stream)
        {
            // With the stream supplied, nStreamType follows the type of the given stream object.
            this.pm = pm;
            this.ids = ids;
            this.stream = stream;
        }

        /// <summary>
        /// set the stream type
        /// </summary>
        /// <param name="nNewStreamType"></param>
        public SMAPInfo(STREAM_TYPE nNewStreamType)
        {
            pm = new InfoPropMan();
            ids = new InfoDataSet();
            // Assigning nStreamType runs its setter, which builds the SingleStream or MultiStream
            // object for this instance.
            nStreamType = nNewStreamType;
        }

        /// <summary>
        /// set all parts
        /// </summary>
        /// <param name="nStreamType"></param>
        /// <param name="sh"></param>
        /// <param name="ids"></param>
        /// <param name="pds"></param>
        /// <param name="gds"></param>
        public SMAPInfo(STREAM_TYPE nStreamType, StreamHeader sh, InfoDataSet ids, PropertyDataSet pds, GenStreamSet gds = null)
        {
            // This must come first: the nStreamType setter creates the stream object that the next
            // lines use, and with EMPTY stream stays null.
            this.nStreamType = nStreamType;
            // A new InfoPropMan is built around the passed property dataset.
            this.pm = new InfoPropMan(pds);
            this.ids = ids;
            sh.SetParent(stream);
            stream.SH = sh;
            // The generic stream is built only for a multistream with gds given; otherwise gs
            // keeps its current value.
            if (nStreamType == STREAM_TYPE.MULTISTREAM & gds != null)
                this.gs = new GenStream(ref gds);
        }

        /// <summary>
        /// used to get all info that are needed for serialization
        /// see <see cref="SMAPInfo(STREAM_TYPE, StreamHeader, InfoDataSet, PropertyDataSet, GenStreamSet)"/>
        /// </summary>
        /// <param name="nStreamType"></param>
        /// <param name="sh"></param>
        /// <param name="ids"></param>
        /// <param name="pds"></param>
        /// <param name="gds"></param>
        public void GetSerializationData(out STREAM_TYPE nStreamType, out StreamHeader sh, out InfoDataSet ids, out PropertyDataSet pds, out GenStreamSet gds)
        {
            // Returns the same parts the full constructor takes, so an instance can be rebuilt
            // from them.
            nStreamType = this.nStreamType;
            sh = stream.SH;
            ids = this.ids;
            pds = pm.pds;
            // gds is null unless the stream is a multistream with a generic stream loaded.
            gds = (nStreamType == STREAM_TYPE.MULTISTREAM & gs != null)? gs.gds : null;
        }

        /// <summary>
        /// releases the stream and the generic stream
        /// </summary>
        public override void Dispose()
        {
            // Disposes the base first, then the generic stream; gs is set to null, so a second
            // Dispose skips it.
            base.Dispose();
            if (gs != null)
            {
                gs.Dispose();
                gs = null;
            }
        }

        /// <summary>
        /// The finalizer runs the base Dispose and clears the gs reference.
        /// </summary>
        ~SMAPInfo()
        {
            base.Dispose();
            gs = null;
        }
        #endregion constructor
        #region members

        /// <summary>
        /// property manager that control TYPE and LANG tables
        /// </summary>
        public InfoPropMan pm;

        /// <summary>
        /// generic stream
        /// </summary>
        public GenStream gs;

       /// <summary>
        /// component data wrapper
        /// </summary>
        public BCStream bc;

       /// <summary>
        /// piping component data wrapper
        /// </summary>
        public PipingStream pip;

        /// <summary>
        /// direct access to the stream object
        /// </summary>
        public ISmapStream stream;

        /// <summary>
        /// direct access to the stream data
        /// </summary>
        public InfoDataSet ids;

        /// <summary>
        /// Set by Read; when true, Serialize handles only the LangInfo table of ids and passes the
        /// flag to pm. Write resets it to false.
        /// </summary>
        private bool m_bHeaderOnly;

        /// <summary>
        /// Set by Read and handed to pm by Serialize; Write leaves it as it is.
        /// </summary>
        private bool m_bOriginal;

        /// <summary>
        /// path to the currently readed smap file
        /// </summary>
        public string strStreamFilePath = "";
        #endregion members
        #region virtual
        public override string ToString()
        {
            try
            {
                // Any failure here, such as a null stream, falls back to the base text alone.
                return base.ToString() + "; " + this.nStreamType.ToString() + " " + this.stream.ToString();
            }
            catch (Exception)
            {

            }
            return base.ToString();
        }

        /// <summary>
        /// writes a message in the log
        /// </summary>
        /// <param name="ex"></param>
        /// <param name="evType"></param>
        internal void Log(Exception ex, TraceEventType evType = TraceEventType.Error)
        {
            // Entries go under the "Exceptions" category with the exception type name and message;
            // the level defaults to Error.
            Singleton<LangTrace>.Instance.TraceEvent(evType, ex, "Exceptions", ex.GetType().Name, ex.Message);
        }

        /// <summary>
        /// tests if the stream supports the language
        /// </summary>
        /// <param name="nLangID"></param>
        /// <returns></returns>
        public bool HasLang(Language nLangID)
        {
            // NOLANG never counts as supported, because it returns before any lookup.
            if (nLangID == Language.NOLANG) return false;
            try
            {
                // Any exception in the lookup yields false.
                return ids.LangInfo.FindByiLangID((int)nLangID) != null;
            }
            catch
            {

            }
            return false;
        }
        
        /// <summary>
        /// array of supported langs
        /// </summary>
        public Language[] Langs
        {
            get
            {
                List<Language> langs = new List<Language>();
                // The order follows the rows of the LangInfo table; an empty table gives an empty
                // array.
                foreach (InfoDataSet.LangInfoRow r in ids.LangInfo)
                {
                    langs.Add((Language)r.iLangID);
                }
                return langs.ToArray();
            }
        }

        /// <summary>
        /// removes all the data associated to the specified language
        /// </summary>
        /// <param name="nLangID"></param>
        public void RemoveLang(Language nLangID)
        {
            // Deletes the LangInfo row, then every PartLangInfo row whose iLangID matches; the
            // filter is built from the enum's numeric value.
            DataRow r = ids.LangInfo.FindByiLangID((int)nLangID);
            if (r != null) r.Delete();
            foreach (DataRow r1 in ids.PartLangInfo.Select("iLangID=" + (int)(nLangID)))
            {
                r1.Delete();
            }
            // AcceptChanges commits the deletions so the rows leave the tables; pm then drops its
            // own data for the language if pm exists.
            ids.AcceptChanges();
            if (pm != null) pm.RemoveLang(nLangID);
        }        
        #endregion virtual
        #region static

        /// <summary>
        /// best language in the stream
        /// </summary>
        public Language AnyLang
        {
            get
            {
                try
                {
                    // Preference order: the current LRS language, then DefaultLanguage, then the
                    // first listed language.
                    if (HasLang(Singleton<LRS>.Instance.Language)) return Singleton<LRS>.Instance.Language;
                    if (HasLang(DefaultLanguage)) return DefaultLanguage;
                    // With no languages at all this indexing throws, and the catch returns NOLANG.
                    return Langs[0];
                }
                catch (Exception)
                {
                }
                return Language.NOLANG;
            }
        }

        /// <summary>
        /// the reference default language
        /// </summary>
        public static Language DefaultLanguage
        {
            // Fixed to EN; AnyLang uses it as its second choice.
            get { return Language.EN; }
        }
        #endregion static

        #region virtual overrides
        public override DataSet ds
        {
            get
            {
                // Exposes ids as the base class dataset; the setter requires an InfoDataSet, and
                // any other DataSet raises an InvalidCastException.
                return ids;
            }
            set
            {
                ids = (InfoDataSet)value;
            }
        }

        public override string strStreamName
        {
            get
            {
                // Name of the current-format stream inside the file, used by Read and Write and
                // first in STREAM_NAMES.
                return "SMAPINFO";
            }
        }
        #endregion virtual overrides
        #region interface
        /// <summary>
        /// returns only the single stream (if the current stream is of this type)
        /// </summary>
        [System.ComponentModel.Browsable(false)]
        public SingleStream ss
        {
            get
            {
                // Returns the stream cast to SingleStream only when the type matches, else null.
                if (nStreamType == STREAM_TYPE.SINGLESTREAM) return (SingleStream)stream;
                return null;
            }
            set
            {
                // A value of another type is ignored silently, leaving stream as it was.
                if (value.nStreamType != STREAM_TYPE.SINGLESTREAM) return;
                stream = value;
            }
        }

        /// <summary>
        /// returns only the multi stream (if the current stream is of this type)
        /// </summary>
        [System.ComponentModel.Browsable(false)]
        public MultiStream ms
        {
            get
            {
                // Same rule as ss, for the MultiStream case.
                if (nStreamType == STREAM_TYPE.MULTISTREAM) return (MultiStream)stream;
                return null;
            }
            set
            {
                if (value.nStreamType != STREAM_TYPE.MULTISTREAM) return;
                stream = value;
            }
        }

        /// <summary>
        /// implements the stream type (returns an enum)
        /// </summary>
        public STREAM_TYPE nStreamType
        {
            get
            {
                // A missing stream object is reported as EMPTY.
                if (stream == null) return STREAM_TYPE.EMPTY;
                return stream.nStreamType;
            }
            set
            {
                // Keeps the current header so it can be moved onto the replacement stream object.
                StreamHeader sh = null; //reset
                if (stream != null) sh = stream.SH;
                // Every assignment of SINGLESTREAM or MULTISTREAM builds a new stream object, even
                // when the type is unchanged; unknown values leave stream untouched.
                switch (value)
                {
                    case STREAM_TYPE.EMPTY:
                        stream = null;
                        break;
                    case STREAM_TYPE.SINGLESTREAM:
                        stream = new SingleStream(this);
                        break;
                    case STREAM_TYPE.MULTISTREAM:
                        stream = new MultiStream(this);
                        break;
                    default:
                        break;
                }
                // The old header is carried over only when both it and the new stream exist;
                // switching to EMPTY discards it.
                if (sh != null & stream != null) stream.SH = sh;
            }
        }

        /// <summary>
        /// for seralization
        /// </summary>
        private byte b_nStreamType
        {
            // Byte form of nStreamType that Serialize reads and writes.
            get { return Convert.ToByte(nStreamType); }
            // Only a different value rebuilds the stream, so reading a type equal to the current
            // one keeps the existing stream object and its header.
            set { if (Convert.ToByte(nStreamType) != value) nStreamType = (STREAM_TYPE)value; }
        }

        /// <summary>
        /// makes the stream multistream (if it is not already)
        /// </summary>
        public void MakeMulti()
        {
            // An empty instance gets a fresh MultiStream, a single stream is replaced by one that
            // takes over its header, and a multistream is kept as is.
            switch (nStreamType)
            {
                case STREAM_TYPE.EMPTY:
                    stream = new MultiStream(this);
                    break;
                case STREAM_TYPE.SINGLESTREAM:
                    stream = new MultiStream(this, stream.SH);
                    break;
                case STREAM_TYPE.MULTISTREAM:
                    break;
                default:
                    break;
            }
        }

        /// <summary>
        /// tests if the stream was written in the oldest format
        /// </summary>
        /// <returns></returns>
        private bool IsOld()
        {
            // The charset is forced to ANSI before anything is read from sm.
            sm.CharSet = CHAR_SET.CS_ANSI; //old streams are ANSI
            string strVersion = "";
            try
            {
                // Rewinds to the start and skips a type-specific prefix (4 for a single stream, 10
                // for a multistream) before reading 7 characters of version text.
                sm.Reset();
                switch (nStreamType)
                {
                    case STREAM_TYPE.SINGLESTREAM:
                        sm.Skip(4, false);
                        break;
                    case STREAM_TYPE.MULTISTREAM:
                        sm.Skip(10, false);
                        break;
                    default:
                        break;
                }
                sm.Access(ref strVersion, 7);
            }
            catch (Exception)
            {
                // Any read error disposes sm and is reported as a corrupted stream naming
                // strStreamFilePath.
                sm.Dispose();
                throw new StreamCorruptedException(strStreamFilePath);
            }
            // Only the exact text "BETA8.1" marks the oldest format; ReadPre55 treats anything
            // else as version 5.0.
            return strVersion == "BETA8.1";
        }

        /// <summary>
        /// reads the stream from the specified file with some options
        /// </summary>
        /// <param name="strFilePath"></param>
        /// <param name="bIgnoreErrors"></param>
        /// <param name="bHeaderOnly"></param>
        /// <param name="bOriginal"></param>
        public void Read(string strFilePath, bool bIgnoreErrors = false, bool bHeaderOnly = false, bool bOriginal = false)
        {
            try
            {
                // The path is stored first so ReadPre55, IsOld and Serialize50 can use it.
                strStreamFilePath = strFilePath;
                try
                {
                    // A StreamAccessException when opening the current-format stream sends reading
                    // to the legacy path below.
                    sm = new StreamReader(strFilePath, strStreamName);
                    m_bHeaderOnly = bHeaderOnly;
                    m_bOriginal = bOriginal;
                    // The two flags must be set before Serialize, which reads them.
                    Serialize(sm);
                    sm.Dispose();
                }
                catch (StreamAccessException)
                {
                    if (sm != null) sm.Dispose();
                    // This is the legacy fallback; any exception it throws reaches the outer
                    // catches.
                    ReadPre55(strFilePath, bHeaderOnly);
                }
                // A header without a positive CAD type gets one derived from the file path.
                if (stream.SH.nCadType <= 0)
                    stream.SH.SetCadType(strFilePath); //automatically assign for old streams
                if (!bOriginal)
                {
                    // Example: "%M%  Pump" becomes "  Pump", then " Pump" after one pass of
                    // double-space replacement, then "Pump" after Trim.
                    foreach (InfoDataSet.PartLangInfoRow r in ids.PartLangInfo)
                    {
                        //removes the %M%, %S% prefixes
                        r.strPartName = r.strPartName.Replace("%M%", "").Replace("  ", " ").Trim();
                        r.strPartName = r.strPartName.Replace("%S%", "").Replace("  ", " ").Trim();
                    }
                }
                // A multistream file also holds a generic stream, read here unless one is already
                // set; the oldest-format path in ReadPre55 creates one before ReadOld, so it is
                // not read again.
                if (this.nStreamType == STREAM_TYPE.MULTISTREAM & this.gs == null)
                {
                    this.gs = new GenStream();
                    try
                    {
                        this.gs.Read(strFilePath, false);
                    }
                    catch (Exception ex)
                    {
                        // A failing generic stream does not fail the read: it is discarded and
                        // logged as a GenStreamReadException.
                        this.gs.Dispose();
                        this.gs = null;
                        Log(new GenStreamReadException(ex.ToString()));
                    }
                }
            }
            catch (StreamNotFoundException) when (!bIgnoreErrors)
            {
                // A missing stream is passed through unchanged when errors are not ignored; with
                // bIgnoreErrors it falls to the general catch and is only logged.
                throw;
            }
            catch (Exception ex2)
            {
                // Any other failure is logged when bIgnoreErrors is set, otherwise rethrown as
                // StreamReadException with the original message.
                if (bIgnoreErrors) Log(ex2);
                else throw new StreamReadException(ex2.Message);
            }
        }

        /// <summary>
        /// reads old formats
        /// </summary>
        /// <param name="strFilePath"></param>
        /// <param name="bHeaderOnly"></param>
        private void ReadPre55(string strFilePath, bool bHeaderOnly = false)
        {
            // Clears all state left by the failed current-format attempt before trying the legacy
            // streams.
            stream = null;
            gs = null;
            ids.Clear();
            pm.pds.Clear();
            try
            {
                // Tries the multistream name first, then the single-stream name, so the stream
                // object type always matches the name that opened.
                stream = new MultiStream(this);
                sm = new StreamReader(strFilePath, "SMAPMASTERSTREAM");
            }
            catch (StreamAccessException)
            {
                try
                {
                    stream = new SingleStream(this);
                    sm = new StreamReader(strFilePath, "SMAPSTREAM");
                }
                catch (StreamAccessException acce)
                {
                    // Neither legacy name opened, so the file is reported as having no stream.
                    stream.Dispose();
                    stream = null;
                    throw new StreamNotFoundException(acce.Message);
                }
            }
            try
            {
                // Version 5.0 streams go through Serialize50; the oldest format is read by
                // OldStreamMan.ReadOld and recorded as 4.6.
                if (!IsOld())
                {
                    StreamVersion = new Version(5, 0);
                    // Rewinds because IsOld has already consumed the prefix and the version text.
                    sm.Reset();
                    Serialize50(ref sm, bHeaderOnly);
                }
                else
                {
                    StreamVersion = new Version(4, 6);
                    sm.Reset();
                    if (nStreamType == STREAM_TYPE.MULTISTREAM) gs = new GenStream(); //initialize
                    OldStreamMan.ReadOld(sm, this, bHeaderOnly);
                    // In header-only mode the part tables filled by the old reader are emptied
                    // again, leaving the language and property type data.
                    if (bHeaderOnly)
                    {
                        ids.PartInfo.Clear();
                        ids.PartLangInfo.Clear();
                        pm.pds.Part.Clear();
                    }
                }
                sm.Dispose();
            }
            catch (StreamReadException re)
            {
                // Read errors already of the expected type propagate as they are.
                throw re; //jump back
            }
            catch (Exception ex)
            {
                // Other errors leave the instance EMPTY and are wrapped as StreamReadException.
                stream.Dispose();
                sm.Dispose();
                nStreamType = STREAM_TYPE.EMPTY;
                throw new StreamReadException(ex.ToString());
            }
		}
        #endregion interface
        #region members1

        /// <summary>
        /// Writes into an existing file: File.GetAttributes throws when the path does not exist,
        /// and a read-only file raises ReadOnlyException before any stream is opened.
        /// </summary>
        public void Write(string strFilePath, bool bWithoutCheck = false, Version StreamVer = null)
        {
            if (!bWithoutCheck)
            {
                // Unless bWithoutCheck is set, a failing Check stops the write before the file is
                // opened.
                if (!Check()) throw new InvalidSmapInfoException("'" + strFilePath + "'");
            }
            strStreamFilePath = strFilePath;
            System.IO.FileAttributes fa = System.IO.File.GetAttributes(strFilePath);
            if (fa.HasFlag(System.IO.FileAttributes.ReadOnly)) throw new ReadOnlyException(strFilePath);
            try
            {
                sm = new StreamWriter(strFilePath, strStreamName);
            }
            catch (Exception ex)
            {
                // Failures to open the writer surface as StreamWriteException with the original
                // message.
                throw new StreamWriteException(ex.Message);
            }
            // Without an explicit version the stream is written as CurrentVersion, which also
            // selects the version info that Serialize uses.
            if (StreamVer == null) StreamVer = CurrentVersion;
            this.StreamVersion = StreamVer;
            // Writing always includes the full dataset, whatever mode the last Read used.
            m_bHeaderOnly = false;
            if (stream.SH.nCadType <= 0) stream.SH.SetCadType(strFilePath); //automatically assign old streams
            Serialize(sm);
            sm.Dispose();
            // For a multistream, the generic stream is written to the same file after the info
            // stream is closed.
            if ((this.nStreamType == STREAM_TYPE.MULTISTREAM) & (this.gs != null))
                this.gs.Write(strFilePath);
        }

        public void Write()
        {
            // Rewrites the file last read or written, with the consistency check.
            Write(strStreamFilePath);
        }

        /// <summary>
        /// Read and write share this one routine; the access order of version, type byte, header,
        /// dataset and property manager is the file layout, so it must not change.
        /// </summary>
        public override void Serialize(StreamMan sm)
        {
            // The version comes first because GetVersionInfo below needs it to choose the dataset
            // serializer.
            sm.Access(ref m_StreamVersion);
            byte b = (byte)this.nStreamType;
            sm.Access(ref b);
            // On read this rebuilds the stream object when the stored type differs; on write the
            // value is unchanged, so nothing happens.
            b_nStreamType = b;
            if (this.nStreamType == STREAM_TYPE.EMPTY)
            {
                // A type byte of EMPTY leaves no stream object to hold the header.
                throw new StreamCorruptedException("streamtype=EMPTY");
            }
            this.stream.SH.Serialize(sm);
            if (sm.Mode == StreamAccess.READ)
            {
                // Reading replaces the dataset contents rather than merging into them.
                ids.Clear();
            }
            if (!m_bHeaderOnly)
            {
                // Full mode handles every table of ids; header-only mode handles only the LangInfo
                // table.
                GetVersionInfo().Serializer.SerializeDataSet(this.ids, sm);
            }
            else
            {
                GetVersionInfo().Serializer.SerializeDataSet(this.ids, sm, new string[]
                {
                    this.ids.LangInfo.TableName
                });
            }
            // pm reads these flags during its own Serialize, so they are set just before the call.
            this.pm.bHeaderOnly = m_bHeaderOnly;
            this.pm.bOriginal = m_bOriginal;
            pm.Serialize(sm);
        }

        /// <summary>
        /// Called by ReadPre55 for 5.0 files; it reads into 5.0 datasets and converts them row by
        /// row into ids and the property tables.
        /// </summary>
        protected void Serialize50(ref StreamMan sm, bool bHeaderOnly)
        {
            sm.CharSet = CHAR_SET.CS_ANSI; //old streams are ANSI
            string strPartref = "";
            StreamVersion = new Version(5, 0);
            string strPartFileExtension = "";
            switch (this.nStreamType)
            {
                case STREAM_TYPE.SINGLESTREAM:
                    // The single-stream header starts after a 14-unit prefix; the part file
                    // extension is not stored there and is taken from the file path instead.
                    sm.Skip(14, false);
                    sm.Access(ref strPartref);
                    sm.Access(ref this.ss.SH.m_nCatalogID);
                    try
                    {
                        // A failing part-version read is logged; on read the version then defaults
                        // to 1.0.
                        string part = this.ss.SH.strPartVersion;
                        sm.Access(ref part);
                        this.ss.SH.strPartVersion = part;
                    }
                    catch (Exception ex)
                    {
                        Log(ex);
                        if (sm.Mode == StreamAccess.READ) this.ss.SH.PartVersion = new SmapVersion(1, 0);
                    }
                    sm.Access(ref this.ss.SH.m_dtPartDate);
                    byte bUseParamConfig = 0;
                    // This flag is read only to move past it and is not used further.
                    sm.Access(ref bUseParamConfig);
                    strPartFileExtension = Path.GetExtension(strStreamFilePath).TrimStart('.');
                    break;
                case STREAM_TYPE.MULTISTREAM:
                    // Multistream headers have an 18-unit prefix and store the part file extension
                    // themselves.
                    sm.Skip(18, false);
                    sm.Access(ref strPartref);
                    sm.Access(ref this.ms.SH.m_nCatalogID);
                    try
                    {
                        string part = this.ms.SH.strPartVersion;
                        sm.Access(ref part);
                        this.ms.SH.strPartVersion = part;
                    }
                    catch (Exception ex)
                    {
                        Log(ex);
                        if (sm.Mode == StreamAccess.READ) this.ms.SH.PartVersion = new SmapVersion(1, 0);
                    }
                    sm.Access(ref this.ms.SH.m_dtPartDate);
                    sm.Access(ref strPartFileExtension);
                    break;
            }
            InfoDataSet50 ids50 = new InfoDataSet50();
            PropertyDataSet50 pds50 = new PropertyDataSet50();
            if (!bHeaderOnly)
            {
                // In full mode the part and language tables are copied over unchanged, then each
                // PartLangInfo row is rebuilt.
                StreamVersionInfo.ser50.SerializeDataSet(ids50, sm);
                Serialization.CopyDataTable(ids50.PartInfo, this.ids.PartInfo);
                Serialization.CopyDataTable(ids50.LangInfo, this.ids.LangInfo);
                string partHash = "";
                foreach (InfoDataSet50.PartLangInfoRow r in ids50.PartLangInfo)
                {
                    string subFolder = null;
                    try
                    {
                        // The folder is the language's strPartFolder combined with the row's sub
                        // folder; a failed lookup uses "", so only the sub folder remains.
                        subFolder = ids50.LangInfo.FindByiLangID(r.iLangID).strPartFolder;
                    }
                    catch (Exception)
                    {
                        subFolder = ""; // default column value is ""
                    }
                    subFolder = Path.Combine(subFolder, r.strPartSubFolder);
                    InfoDataSet.PartLangInfoRow row1 = null; // return value
                    // A non-empty file name gets the extension appended, e.g. "valve" with
                    // extension "prt" becomes "valve.prt"; an empty name stays empty.
                    if (r.strPartFileName.Length < 1)
                        row1 = this.ids.PartLangInfo.AddPartLangInfoRow(r.iPart, r.iLangID, r.strPartName, "", subFolder);
                    else
                        row1 = this.ids.PartLangInfo.AddPartLangInfoRow(r.iPart, r.iLangID, r.strPartName, r.strPartFileName + "." + strPartFileExtension, subFolder);
                    // partHash only records whether any row carried a file name, part name or
                    // folder.
                    partHash += row1.strPartFileName + row1.strPartName + row1.strPartFolder;
                }
                // No PartLangInfo rows at all, or only rows whose name, file name and folder are
                // all empty, reject the stream.
                if (partHash.Length == 0)
                    throw new InvalidSmapInfoException("empty stream");
                ids.AcceptChanges();
                // The four property tables follow in this order in the 5.0 layout: Type, Part,
                // Lang, Unit.
                StreamVersionInfo.ser50.SerializeDataTable(pds50.Type, sm);
                StreamVersionInfo.ser50.SerializeDataTable(pds50.Part, sm);
                StreamVersionInfo.ser50.SerializeDataTable(pds50.Lang, sm);
                StreamVersionInfo.ser50.SerializeDataTable(pds50.Unit, sm);
                foreach (PropertyDataSet50.TypeRow r in pds50.Type)
                {
                    // Each 5.0 type row becomes a current row with category 0, empty GUIDs,
                    // visible, read-only and no formula.
                    PropertyDataSet.TypeRow r1 = pm.pds.Type.AddTypeRow(
                        r.iProp,
                        r.nPropUnitClass,
                        0, // nPropCat
                        "", // strGUID
                        r.strPropVariable,
                        Guids.EMPTY_GUID,
                        1, // bVisible
                        1, // bReadOnly
                        0, // bIsFormula
                        "" // strFormula	
                        );
                    // The unit comes from the 5.0 Unit table by unit class; without a match the
                    // unit is 1 and the custom unit is empty.
                    PropertyDataSet50.UnitRow r2 = pds50.Unit.FindByiUnitClass(r1.nUnitClass);
                    if (r2 == null)
                    {
                        r1.nUnit      = 1;
                        r1.strCustomUnit = "";
                    }
                    else
                    {
                        r1.nUnit   = r2.nUnit;
                        r1.strCustomUnit = r2.strCustomUnit;
                    }
                }
                foreach (PropertyDataSet50.LangRow r in pds50.Lang)
                {
                    pm.pds.Lang.AddLangRow(r.iProp, r.iLangID, r.strPropName);
                }
                // The copied part rows all get bIsDef set to false.
                Serialization.CopyDataTable(pds50.Part, this.pm.pds.Part);
                foreach (PropertyDataSet.PartRow r in pm.pds.Part)
                {
                    r.bIsDef = false;
                }
                pm.pds.AcceptChanges();
            }
            else
            {
                // Header-only mode reads only the LangInfo table of the info dataset.
                StreamVersionInfo.ser50.SerializeDataSet(ids50, sm, new string[]
                {
                    ids50.LangInfo.TableName
                });
                Serialization.CopyDataTable(ids50.LangInfo, this.ids.LangInfo);
                ids.AcceptChanges();

                StreamVersionInfo.ser50.SerializeDataTable(pds50.Type, sm);
                // The Part table is skipped, but Type, Lang and Unit are still read and converted
                // as in full mode.
                StreamVersionInfo.ser50.SkipDataTable(pds50.Part, sm);
                StreamVersionInfo.ser50.SerializeDataTable(pds50.Lang, sm);
                StreamVersionInfo.ser50.SerializeDataTable(pds50.Unit, sm);
                foreach (PropertyDataSet50.TypeRow r in pds50.Type)
                {
                    PropertyDataSet.TypeRow r1 = pm.pds.Type.AddTypeRow(
                        r.iProp,
                        r.nPropUnitClass,
                        0, // nPropCat
                        "", // strGUID
                        r.strPropVariable,
                        Guids.EMPTY_GUID,
                        1, // bVisible
                        1, // bReadOnly
                        0, // bIsFormula
                        "" // strFormula	
                        );
                    PropertyDataSet50.UnitRow r2 = pds50.Unit.FindByiUnitClass(r1.nUnitClass);
                    if (r2 == null)
                    {
                        r1.nUnit      = 1;
                        r1.strCustomUnit = "";
                    }
                    else
                    {
                        r1.nUnit   = r2.nUnit;
                        r1.strCustomUnit = r2.strCustomUnit;
                    }
                }
                foreach (PropertyDataSet50.LangRow r in pds50.Lang)
                {
                    pm.pds.Lang.AddLangRow(r.iProp, r.iLangID, r.strPropName);
                }
                pm.pds.AcceptChanges();
            }
        }

        /// <summary>
        /// Returns false without a stream object, otherwise the result of Check().
        /// </summary>
        public bool Check(Language FilterLang)
        {
            if (stream == null) return false;
            return Check();
        }

        /// <summary>
        /// Collects every failure instead of returning at the first, so each language mismatch gets
        /// logged.
        /// </summary>
        public bool Check()
        {
            bool ok = true;
            if (stream == null) ok = false;
            else
            {
                // Validates whichever stream object the type selects, then pm.
                if (nStreamType == STREAM_TYPE.MULTISTREAM)
                {
                    if (!ms.Check()) ok = false;
                }
                else
                {
                    if (!ss.Check()) ok = false;
                }
            }
            if (pm == null) ok = false;
            else
            {
                if (!pm.Check()) ok = false;
            }
            // The language cross-check needs both stream and pm.
            if (stream == null || pm == null) return false;
            // Each language found on one side but not the other is logged as a
            // LanguageMismatchException and fails the check; e.g. stream.si.Langs with EN and DE
            // against pm.Langs with EN only logs DE once.
            foreach (Language l in stream.si.Langs)
            {
                if (Array.IndexOf(pm.Langs, l) < 0)
                {
                    Log(new LanguageMismatchException(l.ToString()));
                    ok = false;
                }
            }
            foreach (Language l in pm.Langs)
            {
                if (Array.IndexOf(stream.si.Langs, l) < 0)
                {
                    Log(new LanguageMismatchException(l.ToString()));
                    ok = false;
                }
            }
            return ok;
        }
        #endregion members1
        #region static members

        /// <summary>
        /// The current stream name comes first, then the two legacy names ReadPre55 accepts;
        /// DeleteAll and HasStream walk all three.
        /// </summary>
        private static string[] STREAM_NAMES = new string[] { "SMAPINFO", "SMAPMASTERSTREAM", "SMAPSTREAM" };

        /// <summary>
        /// attempts to delete all substreams
        /// </summary>
        public void DeleteAll()
        {
            // Uses the path of the last Read or Write.
            DeleteAll(strStreamFilePath);
        }
        /// <summary>
        /// attempts to delete all substreams
        /// </summary>
        /// <param name="strStreamFilePath"></param>
        public static void DeleteAll(string strStreamFilePath)
        {
            foreach (string strStreamName in STREAM_NAMES)
            {
                StreamMan.Delete(strStreamFilePath, strStreamName);
            }
        }
        /// <summary>
        /// Separator used by every category helper below; most of them ignore trailing separators
        /// on their input.
        /// </summary>
        public static char CATEGORY_SEPARATOR = '\\';

        /// <summary>
        /// last category of the branch
        /// </summary>
        public static string GetLastCat(string branch)
        {
            // e.g. "A\B\C\" trims to "A\B\C", the last separator sits at index 3, so "C" is
            // returned; a branch without a separator is returned whole.
            branch = branch.TrimEnd(CATEGORY_SEPARATOR);
            return branch.Substring(GetLastCatStartIndex(branch));
        }

        public static int GetLastCatStartIndex(string branch)
        {
            branch = branch.TrimEnd(CATEGORY_SEPARATOR);
            // With no separator LastIndexOf gives -1, so the start is 0.
            return branch.LastIndexOf(CATEGORY_SEPARATOR) + 1;
        }

        public static string GetParentCatBranch(string branch)
        {
            branch = branch.TrimEnd(CATEGORY_SEPARATOR);
            int endIndex = branch.LastIndexOf(CATEGORY_SEPARATOR);
            // A top-level branch has no parent: "A\B\C" gives "A\B", but "A" gives "".
            if (endIndex < 0) return "";
            return branch.Substring(0, endIndex);
        }

        public static string GetSubCatBranch(string branch, int startIndex)
        {
            branch = branch.TrimEnd(CATEGORY_SEPARATOR);
            // startIndex counts on the trimmed branch, and one separator at that position is
            // skipped; e.g. "A\B\C" from index 1 gives "B\C", from index 5 or beyond gives "".
            if (startIndex >= branch.Length) return "";
            if (branch[startIndex] == CATEGORY_SEPARATOR)
                startIndex++;
            if (startIndex == branch.Length) return "";
            return branch.Substring(startIndex);
        }

        /// <summary>
        /// glues two parts together,
        /// ensures that there is a path-separator between them
        /// </summary>
        /// <param name="parentBranch"></param>
        /// <param name="subBranch"></param>
        /// <returns></returns>
        public static string BuildCatBranch(string parentBranch, string subBranch)
        {
            // Only one separator is removed at each side, e.g. "A\" and "\B" give "A\B"; if either
            // side ends up empty, the other is returned without a separator.
            int i1 = parentBranch.Length - (parentBranch.EndsWith(CATEGORY_SEPARATOR.ToString()) ? 1 : 0);
            int i2 = subBranch.StartsWith(CATEGORY_SEPARATOR.ToString()) ? 1 : 0;
            string s1 = parentBranch.Substring(0, i1);
            string s2 = subBranch.Substring(i2);
            if (string.IsNullOrEmpty(s1)) return s2;
            if (string.IsNullOrEmpty(s2)) return s1;
            return s1 + CATEGORY_SEPARATOR + s2;
        }

        public static bool IsCatSubBranch(string parentBranch, string branch)
        {
            // True for an equal branch or one continuing with a separator: "A\B" is a sub-branch
            // of "A", but "AB" is not. With an empty parent, only "" or a branch starting with the
            // separator matches.
            return branch.StartsWith(parentBranch)
                && ((parentBranch.Length == branch.Length) || (branch[parentBranch.Length] == CATEGORY_SEPARATOR));
        }
        #endregion static members

        #region guids

        /// <summary>
        /// replaces the catGUID with EMPTY_GUID
        /// </summary>
        public void ClearCatGUID()
        {
            // Clearing the category GUID also clears all part GUIDs.
            stream.SH.guidCat = Guids.EMPTY_GUID;
            ClearPartGUIDs();
        }
        /// <summary>
        ///  replaces the part GUIDs with EMPTY_GUID
        /// </summary>
        public void ClearPartGUIDs()
        {
            foreach (InfoDataSet.PartInfoRow r in  ids.PartInfo)
            {
                r.guidPart = Guids.EMPTY_GUID;
            }
            // Commits the changes to PartInfo only.
            ids.PartInfo.AcceptChanges();
        }

        /// <summary>
        /// finds the composant row given its guid
        /// </summary>
        /// <param name="guidPart"></param>
        /// <returns></returns>
        public int FindPartGUID(string guidPart)
        {
            try
            {
                // Single quotes are doubled for the DataTable filter syntax, and a null GUID is
                // searched as "".
                DataRow[] r = ids.PartInfo.Select("guidPart='" + (guidPart ?? "").Replace("'", "''") + "'");
                // Returns the iPart of the first match, or -1 when none matches.
                return ((r == null) || (r.Length == 0))? -1 : ((InfoDataSet.PartInfoRow)r[0]).iPart;
            }
            catch (Exception)
            {
            }
            // Reached only when the filter itself throws.
            throw new GuidNotFoundException(GUID_TYPE.CHARACT, guidPart);
        }

        /// <summary>
        /// if the stream contains one or more objects with EMPTY_GUID       
        /// or an empty GUID or an empty ""
        /// </summary>
        /// <returns></returns>
        public bool HasEmptyGUID()
        {
            try
            {
                // Checks the category GUID, then property GUIDs, then part GUIDs, for both
                // EMPTY_GUID and ""; any exception counts as no empty GUID.
                if (Guids.IsEmptyGuid(this.stream.SH.guidCat)) return true;
                if (this.pm.FindPropGUID(Guids.EMPTY_GUID) >= 0) return true;
                if (this.pm.FindPropGUID("") >= 0) return true;
                if (this.FindPartGUID(Guids.EMPTY_GUID) >= 0) return true;
                if (this.FindPartGUID("") >= 0) return true;
            }
            catch (Exception)
            {
            }
            return false;
        }

        #endregion guids

        /// <summary>
        /// see <see cref="StreamBase.GetVersionInfo"/>
        /// </summary>
        /// <returns></returns>
        protected override StreamVersionInfo GetVersionInfo()
        {
            // Versions 5.0 and older are refused because Serialize50 reads them. Later versions
            // map to the first class whose bound is not exceeded, e.g. 6.2 exceeds 6.0 but not 6.5
            // and gets SmapStreamVer65. Anything above 9.5 gets SmapStreamVer100.
            if (StreamVersion.CompareTo(new Version(5, 0)) <= 0)
            {
                throw new NotSupportedException("use Serialize50");
            }
            if (StreamVersion.CompareTo(new Version(5, 5)) <= 0)
                return new SmapStreamVer55();
            if (StreamVersion.CompareTo(new Version(6,0)) <= 0)
                return new SmapStreamVer60();
            if (StreamVersion.CompareTo(new Version(6, 5)) <= 0)
                return new SmapStreamVer65();
            if (StreamVersion.CompareTo(new Version(7, 0)) <= 0)
                return new SmapStreamVer70();
            if (StreamVersion.CompareTo(new Version(7, 5)) <= 0)
                return new SmapStreamVer75();
            if (StreamVersion.CompareTo(new Version(8, 0)) <= 0)
                return new SmapStreamVer80();
            if (StreamVersion.CompareTo(new Version(8, 5)) <= 0)
                return new SmapStreamVer85();
            if (StreamVersion.CompareTo(new Version(9, 0)) <= 0)
                return new SmapStreamVer90();
            if (StreamVersion.CompareTo(new Version(9, 5)) <= 0)
                return new SmapStreamVer95();
            return new SmapStreamVer100();
        }

        /// <summary>
        /// builds a picklist
        /// </summary>
        /// <param name="iPart"></param>
        /// <returns></returns>
        public PropItem[] PropItemArray(int iPart = 0)
        {
            // Items are appended from pm, gs, pip and bc in that order; sources that are null are
            // skipped.
            ArrayList a = new ArrayList();
            if (pm != null)
                foreach (PropItem p in pm.PropItemArray(iPart))
                    a.Add(p);
            if (gs != null)
                foreach (PropItem p in gs.PropItemArray(iPart))
                    a.Add(p);
            if (pip != null)
                foreach (PropItem p in pip.PropItemArray(iPart))
                    a.Add(p);
            if (bc != null)
                foreach (PropItem p in bc.PropItemArray(iPart))
                    a.Add(p);
            return (PropItem[])a.ToArray(typeof(PropItem));
        }

        /// <summary>
        /// test if the smap file contains any of the supported str
        /// </summary>
        /// <param name="fn"></param>
        /// <returns></returns>
        public override bool HasStream(string fn)
        {
            // True as soon as any of the three stream names exists in fn.
            foreach (var s in STREAM_NAMES) if (StreamMan.HasStream(fn, s)) return true;
            return false;
        }

        /// <summary>
        /// component info
        /// </summary>
        protected class SmapStreamVer55 : StreamVersionInfo
        {
            /// <summary>
            /// Dataset exposed through Data; the setter accepts only an InfoDataSet.
            /// </summary>
            protected InfoDataSet m_ds = new InfoDataSet();

            public override Version InfoVersion
            {
                // GetVersionInfo selects this class for stream versions above 5.0 up to 5.5.
                get { return new Version(5, 5); }
            }
            public override System.Data.DataSet Data
            {
                get
                {
                    return m_ds;
                }
                set
                {
                    m_ds = (InfoDataSet)value;
                }
            }
        }

        /// <summary>
        /// added attribute datatypes
        /// </summary>
        protected class SmapStreamVer60 : SmapStreamVer55
        {
            public override Version InfoVersion
            {
                get { return new Version(6, 0); }
            }
        }

        /// <summary>
        /// added attribute units
        /// </summary>
        protected class SmapStreamVer65 : SmapStreamVer60
        {
            public override Version InfoVersion
            {
                get { return new Version(6, 5); }
            }
        }

        /// <summary>
        /// Like each class in this chain, it differs from its base only in InfoVersion.
        /// </summary>
        protected class SmapStreamVer70 : SmapStreamVer65
        {
            public override Version InfoVersion
            {
                get { return new Version(7, 0); }
            }
        }

        protected class SmapStreamVer75 : SmapStreamVer70
        {
            public override Version InfoVersion
            {
                get { return new Version(7, 5); }
            }
        }

        protected class SmapStreamVer80 : SmapStreamVer75
        {
            public override Version InfoVersion
            {
                get { return new Version(8, 0); }
            }
        }

        protected class SmapStreamVer85 : SmapStreamVer80
        {
            public override Version InfoVersion
            {
                get { return new Version(8, 5); }
            }
        }

        protected class SmapStreamVer90 : SmapStreamVer85
        {
            public override Version InfoVersion
            {
                get { return new Version(9, 0); }
            }
        }

        protected class SmapStreamVer95 : SmapStreamVer90
        {
            public override Version InfoVersion
            {
                get { return new Version(9, 5); }
            }
        }

        /// <summary>
        /// Top of the chain; GetVersionInfo returns it for every version above 9.5.
        /// </summary>
        protected class SmapStreamVer100 : SmapStreamVer95
        {
            public override Version InfoVersion
            {
                get { return new Version(10, 0); }
            }
        }
    }
    #region exceptions

    /// <summary>
    /// thrown when something misisng in smap
    /// </summary>
    public class StreamCorruptedException : MultiLangException
    {
        /// <summary>
        /// Thrown by IsOld when the version text cannot be read and by Serialize for an EMPTY
        /// stream type.
        /// </summary>
        public StreamCorruptedException(string det) : base(det) { }
    }


    /// <summary>
    /// thrown when something misisng in smap
    /// </summary>
    public class InvalidSmapInfoException : MultiLangException
    {
        /// <summary>
        /// Thrown by Write when Check fails and by Serialize50 for an empty part list.
        /// </summary>
        public InvalidSmapInfoException(string det) : base(det) { }
    }

    public class InvalidGUIDInformationException : MultiLangException
    {
        public InvalidGUIDInformationException(string det) : base(det) { }
    }

    public class GenStreamReadException : MultiLangException
    {
        /// <summary>
        /// Read logs this when the generic stream of a multistream fails, without stopping the
        /// read.
        /// </summary>
        public GenStreamReadException(string det) : base(det) { }
    }

    public class StreamNotFoundException : MultiLangException
    {
        /// <summary>
        /// Thrown by ReadPre55 when neither legacy stream name opens; Read passes it on unless
        /// errors are ignored.
        /// </summary>
        public StreamNotFoundException(string det) : base(det) { }
    }

    /// <summary>
    /// raised when the stream contains a language that is missing in the strings stream
    /// </summary>
    public class LanguageMismatchException : MultiLangException
    {
        /// <summary>
        /// Check only logs it, once for each language missing on either side.
        /// </summary>
        public LanguageMismatchException(string det) : base(det) { }
    }
    #endregion exceptions
}
