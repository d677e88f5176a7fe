using System;
using System.Runtime.InteropServices;

namespace AlleVia.Common.Streams
{
	#region Constant value
	public struct BOOL_VAL
	{
		/// <summary>
		/// The double and short pairs give one truth value for both numeric widths, 1 for true and
		/// 0 for false.
		/// </summary>
		public const double TRUE_VAL = 1.0;
		public const double FALSE_VAL = 0.0;
		public const short TRUE_VALS = 1;
		public const short FALSE_VALS = 0;
	}

	#endregion

	#region Public enum's

	#region CHAR_SET
	public enum CHAR_SET
	{
		/// <summary>
		/// EMPTY sits at -1 so the first real charset, CS_ANSI, stays at 0.
		/// </summary>
		EMPTY = -1,
		CS_ANSI = 0,
		CS_UNICODE,
	};
	#endregion

	#region NORM_ID
	public enum NORM_ID
	{
		NID_NONE = 0,
		NID_ANSI,
		NID_DIN,
		NID_JIS,
		NID_UNI,
		NID_GB,
		NID_GOST,
		NID_BS,
		NID_CSN,
		NID_ISO,
		NID_EN,
		NID_NF,
		NID_IS,
		NID_OE,
		NID_SN,
		NID_PN,
		NID_STN,
		NID_UNE,
		NID_MSZ,
		NID_CSA,
		NID_KS,
		NID_CNS,
		NID_AS
	};
	#endregion

	#region CATALOG_ID
	/// <summary>
	/// Values are explicit and not contiguous, so a new catalog needs its own explicit number
	/// rather than relying on order.
	/// </summary>
	public enum CATALOG_ID
	{
		USER = 0,
		FASTENERS = 1,
		BEARINGS = 2,
		PINS = 3,
		PROFILES = 4,
		PLANT = 9,
		FREE = 888,
		DEMO = 999,
	};
	#endregion

	#region FILE_ID
	public enum FILE_ID
	{
		EMPTY = -1,
		/// <summary>
		/// Numbering starts at 1, and MAX is one past the last name, so valid ids run from 1 to MAX
		/// - 1.
		/// </summary>
		strAuthor = 1,
		strComments,
		strKeywords,
		strSubject,
		strTitle,
		strCategory,
		strCompany,
		strManager,
		MAX
	};
	#endregion

	#region GUID_TYPE
	public enum GUID_TYPE
	{
		EMPTY = -1,
		CAT = 10,
		PART = 20,
		CHARACT = 30,
		PROP = 40,
		DOC = 50,
		PROP_VALID_VAL_GUID = 60
	};
	#endregion

	#region CAD_ID
	public enum CAD_ID
	{
		EMPTY = -1,
		strMaterial = 1,
		strDocumentNumber,
		strRevisionNumber,
		strProjectName,
		strStockNumber,
		strDescription,
		strDesigner,
		strEngineer,
		strAuthority,
		strCostCenter,
		strEstimatedCost,
		strVendor,
		strWeb
	};
	#endregion

    #region STREAM_TYPE
    public enum STREAM_TYPE
    {
        EMPTY = 0,
        SINGLESTREAM,
        MULTISTREAM
    }
    #endregion

    #region StreamAccess
    public enum StreamAccess
    {
        EMPTY = 0,
        READ = 1,
        WRITE = 2
    }
    #endregion

    #region SERIAL_TYPE
    /// <summary>
    /// Stored as a single byte, so every tag must fit in 0-255; TT_MISSING takes 255 and stays
    /// apart from TT_EMPTY at 0.
    /// </summary>
    public enum SERIAL_TYPE : byte
    {
        TT_MISSING = 255,
        TT_EMPTY = 0,
        TT_BYTE = 1,
        TT_INT16 = 2,
        TT_INT32 = 3,
        TT_INT64 = 4,
        TT_SINGLE = 5,
        TT_DOUBLE = 6,
        TT_DECIMAL = 7,
        TT_STRING = 8,
        TT_CHAR = 9,
        TT_BOOLEAN = 10,
        TT_DATETIME = 11,
        /// <summary>
        /// Table-shaped values start at 100, away from the scalar tags 1-11.
        /// </summary>
        TT_DATASET = 100,
        TT_DATATABLE = 101
    }
    #endregion

    #region PROP_CLASS
    public enum PROP_CLASS : short
    {
        EMPTY = -1,
        NONE = 0,
        SMAP = 10,
        SMAPVAR = 20,
        SMAPINT = 30,
        SMAPVECT = 40,
        STANDARD = 300,
        CAD = 350,
        CUSTOM = 400,
        VIRTUAL = 500,
        PROJECT = 600,
        PROCESS = 650,
        PIPING = 1000,
        BC = 1100,
        CS = 1200,
        DAS = 2000,
        VARIABLE = 3000,
        VARIANT_CODE = 3100
    };
    #endregion

    #region PROP_FLAG
    /// <summary>
    /// Combine with bitwise OR; ALTERNATIVE | INVISIBLE gives 3.
    /// </summary>
    [Flags]
    public enum PROP_FLAG
    {
        NONE = 0,
        ALTERNATIVE = 1,
        INVISIBLE = 2
    }
    #endregion

    #region VAR_TYPE
    /// <summary>
    /// Values are explicit and out of order, so they are not an index or a sequence.
    /// </summary>
    public enum VAR_TYPE : short
    {
        EMPTY = -1,
        STR = 30,
        DAT = 64,
        DBL = 5,
        BOOL = 11
    }
    #endregion

    #region VAL_FORMAT
    public enum VAL_FORMAT : short
    {
        EMPTY = -1,
        COMMON = 1,
        NO = 2,
        FRACTION,
        NUMSTR
    }
    #endregion

    #region MULTIVAL_CLASS
    public enum MULTI_VAL_CLASS : short
    {
        EMPTY = -1,
        NO_MULTI = 1,
        INTERVAL,
        VECTOR
    };
    #endregion

    #region UNIT_CLASS
    public enum UNIT_CLASS
    {
        EMPTY = -1,
        TEXT = 1,
        DAT = 2,
        BOOL = 3,
        NUMSTR = 64,
        CUSTOM = 127,
        NULL = 4,
        ANGLE = 5,
        TIME = 6,
        LENGTH = 7,
        AREA = 8,
        VOLUME = 9,
        VELOCITY = 10,
        ACCELERATION = 11,
        FLOW = 12,
        MASS = 13,
        DENSITY = 14,
        FORCE = 15,
        MOMENT = 16,
        INERTIA = 17,
        PRESSURE = 18,
        WORK = 19,
        POWER = 20,
        VISCOSITY = 21,
        TEMPERATURE = 22,
        LENGTH_DENSITY = 23
    };
    #endregion

    #region UNIT
    /// <summary>
    /// Several names share one number (M_UNIT, DEG_UNIT and DEFAULT_UNIT are all 1), so a value
    /// only has meaning together with its UNIT_CLASS, and turning a number back into a name gives
    /// any one of them.
    /// </summary>
    public enum UNIT : short
    {
        EMPTY_UNIT = -1,
        CUSTOM_UNIT = 127,
        DEFAULT_UNIT = 1,
        M_UNIT = 1,
        /// <summary>
        /// Implicit numbering continues from M_UNIT, so MM_UNIT is 2, INCH_UNIT 3 and FT_UNIT 4.
        /// </summary>
        MM_UNIT,
        INCH_UNIT,
        FT_UNIT,
        DEG_UNIT = 1,
        RAD_UNIT,
        GR_UNIT,
        GRAD_UNIT,
        SEC_UNIT = 3,
        KG_UNIT = 2,
        KGM3_UNIT = 2,
        PSI_UNIT = 8
    };
    #endregion

    #endregion

    // Left out of the build: SMAPInfo.cs and StreamHeader.cs hold these classes and nothing uses this copy.
#if CUSTOM_STRUCTURES
    #region Custom structures
    public class StreamHeader
    {
        /// <summary>
        /// Identifier that every SMAPInfo copies into MyID.
        /// </summary>
        public const short MYID = 5188;
        public const uint SH_MARKER = 0xABCD6546;		// Начало и окончание "шапки"
        public const uint SH_VERSION = 0x00000100;    // Версия "шапки"

        public int nVersion;      // Версия файла
        public uint nMarker;		// Маркер

        public LangHeader LH { get; set; }

        #region Конструкторы
        public StreamHeader()
        {
            // A new header always takes the current header version and marker.
            nVersion = (int)SH_VERSION;
            nMarker = SH_MARKER;
        }
        #endregion
    };

    /// <summary>
    /// Sequential layout keeps the field order MyID, nAppID, nVersion for interop; reordering the
    /// fields changes that layout.
    /// </summary>
    [StructLayout(LayoutKind.Sequential)]
    public struct SMAPInfo
    {
        public short MyID;
        public short nAppID;
        public int nVersion;

        #region Конструкторы
        public SMAPInfo(short app)
        {
            MyID = StreamHeader.MYID;
            nAppID = app;
            nVersion = (int)StreamHeader.SH_VERSION;
        }
        #endregion
    };
    #endregion
#endif
}
