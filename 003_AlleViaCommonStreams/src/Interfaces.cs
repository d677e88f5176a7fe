/*
 * Declares the contracts for stream objects in this namespace. Every IStream exposes an SMAPInfo
 * and is disposable, and the derived interfaces add a language id, a part index, or a stream type
 * with stream and language headers. Separate interfaces cover per-part property items, current
 * language or variant selection, writing data tables and data sets through a StreamMan, and a
 * storage provider that checks, opens, closes and deletes named streams inside a file.
 */
using System;
using System.Data;
using CalumMcLellan.StructuredStorage;

namespace AlleVia.Common.Streams
{
    #region Stream interfaces
    public interface IStream : IDisposable
    {
        SMAPInfo si { get; }
    }

    /// <summary>
    /// Adds no members, so a multi-stream is marked by its type alone.
    /// </summary>
    public interface IMultiStream : IStream, IDisposable
    {
    }

    public interface ILangStream : IStream, IDisposable
    {
        Language nLangID { get; }
    }

    public interface IPartStream : IStream, IDisposable
    {
        int iPart { get; }
    }

    public interface ISmapStream : IStream, IDisposable
    {
        STREAM_TYPE nStreamType { get; }
        StreamHeader SH { get; set; }
        LangHeader LH();
        LangHeader LH(Language nLangID);
        bool HasLang(Language nLangID);
        string ToString();
    }

    public interface IItemStream
    {
        /// <summary>
        /// When iPart is omitted, it defaults to 0.
        /// </summary>
        PropItem[] PropItemArray(int iPart = 0);
    }
    #endregion

    #region Multi language / variant
    public interface IMultiLang
    {
        Language Lang { get; set; }
        bool HasLang(Language id_lang);
    }

    public interface IMultiVar
    {
        int Var { get; set; }
        bool HasVar(int id_var);
    }
    #endregion

    #region Serialization
    public interface ISerializableStream
    {
        void Serialize(StreamMan sm);
    }

    public interface ISerialization
    {
        void SerializeDataTable(DataTable dt, StreamMan sm);
        void SerializeDataSet(DataSet ds, StreamMan sm);
        void SerializeDataSet(DataSet ds, StreamMan sm, string[] strTableNames);
    }
    #endregion

    #region Storage provider
    public interface IStorageProvider
    {
        bool IsFileSupported(string path);
        CalumMcLellan.StructuredStorage.Stream CreateInstance();
        bool HasStream(CalumMcLellan.StructuredStorage.Stream stream, string path, string streamName);
        bool OpenStream(CalumMcLellan.StructuredStorage.Stream stream, string path, string streamName, System.IO.FileAccess mode);
        /// <summary>
        /// Takes the same path, stream name and access mode as OpenStream, so each open can be
        /// matched by a close with the same arguments.
        /// </summary>
        void CloseStream(CalumMcLellan.StructuredStorage.Stream stream, string path, string streamName, System.IO.FileAccess mode);
        void DeleteStream(CalumMcLellan.StructuredStorage.Stream stream, string path, string streamName);
    }
    #endregion
}
