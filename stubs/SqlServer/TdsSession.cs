// Stands in for SQL Server's network side: one client connection spoken to in TDS 7.4 as System.Data.SqlClient
// uses it (prelogin without encryption, login, SQL batch, RPC sp_executesql, transaction manager requests, bulk load).
using System;
using System.Collections.Generic;
using System.IO;
using System.Linq;
using System.Net.Sockets;
using System.Text;

namespace SqlServerStandIn
{
    /// <summary>The column types the stand-in sends in its results.</summary>
    internal enum ColKind { Int, BigInt, SmallInt, TinyInt, Bit, Float, Real, NVarChar, DateTime, Guid, VarBinary }

    internal sealed class Column
    {
        public string Name;
        public ColKind Kind;
        public bool Identity;
    }

    /// <summary>A type as the client describes it (TYPE_INFO) in parameters and bulk-load metadata.</summary>
    internal sealed class TypeInfo
    {
        public byte Type;
        public int MaxLen;
        public byte Scale;
        public bool Plp;
    }

    internal sealed class TdsSession
    {
        private static readonly byte[] Collation = { 0x09, 0x04, 0xD0, 0x00, 0x34 }; // SQL_Latin1_General_CP1_CI_AS
        private static readonly DateTime SqlEpoch = new DateTime(1900, 1, 1);

        private readonly TcpClient _client;
        private readonly NetworkStream _stream;
        private readonly Catalog _catalog;
        private readonly short _spid;
        private readonly MemoryStream _out = new MemoryStream();
        private int _packetSize = 4096;
        private byte _packetId;
        private SqlEngine _engine;
        private string _loginDatabase;
        private string _loginAttach;
        private int _loginPacketSize;

        // reading position in the current request
        private byte[] _in;
        private int _pos;

        public TdsSession(TcpClient client, Catalog catalog, short spid)
        {
            _client = client;
            _stream = client.GetStream();
            _catalog = catalog;
            _spid = spid;
        }

        public void Run()
        {
            try
            {
                while (ReadMessage(out byte type, out byte status))
                {
                    if ((status & 0x08) != 0)
                    {
                        _engine?.Reset();
                    }
                    switch (type)
                    {
                        case 0x12: PreLogin(); break;
                        case 0x10: if (!Login()) { return; } break;
                        case 0x11: if (!SspiMessage()) { return; } break;
                        case 0x01: SqlBatch(); break;
                        case 0x03: Rpc(); break;
                        case 0x0E: TransactionManager(); break;
                        case 0x07: BulkLoad(); break;
                        // An attention message is answered with a DONE that has the attention bit
                        // set. Each request runs to completion before the next message is read, so
                        // nothing is ever cancelled. SQL Server, by contrast, can interrupt a
                        // running request.
                        case 0x06: WriteDone(0xFD, 0x20, 0); Send(); break;
                        default: return;
                    }
                }
            }
            catch (IOException)
            {
            }
            catch (Exception e)
            {
                Console.Error.WriteLine(e);
            }
            finally
            {
                _engine?.Dispose();
                _client.Close();
            }
        }

        // ---- requests ----

        private void PreLogin()
        {
            // VERSION, ENCRYPTION (2 = not supported, so nothing is encrypted), INSTOPT, THREADID, MARS
            byte[][] data = { new byte[] { 11, 0, 0x0C, 0x38, 0, 0 }, new byte[] { 2 }, new byte[] { 0 }, new byte[0], new byte[] { 0 } };
            // The MARS option is always answered with 0 (off), whatever the client asks for,
            // whereas SQL Server can turn it on.
            int offset = data.Length * 5 + 1;
            for (int i = 0; i < data.Length; i++)
            {
                _out.WriteByte((byte)i);
                WriteUInt16BE(offset);
                WriteUInt16BE(data[i].Length);
                offset += data[i].Length;
            }
            _out.WriteByte(0xFF);
            foreach (byte[] d in data)
            {
                _out.Write(d, 0, d.Length);
            }
            Send();
        }

        private bool Login()
        {
            _loginPacketSize = BitConverter.ToInt32(_in, 8);
            _loginDatabase = LoginString(68);
            _loginAttach = LoginString(82);
            if ((_in[25] & 0x80) == 0)
            {
                // For SQL Server authentication only the user name is read; the password field of
                // the login record is never looked at. Any non-empty user name logs in, unlike SQL
                // Server, which checks the password.
                return FinishLogin(LoginString(40));
            }

            // Integrated Security: the SSPI token goes back and forth before the login completes
            int length = BitConverter.ToUInt16(_in, 80);
            if (length == 0xFFFF)
            {
                length = BitConverter.ToInt32(_in, 90);
            }
            var token = new byte[length];
            Array.Copy(_in, BitConverter.ToUInt16(_in, 78), token, 0, length);
            byte[] challenge;
            try
            {
                challenge = Sspi.Challenge(token);
            }
            catch (SqlError e)
            {
                return LoginFailed(e, "");
            }
            _out.WriteByte(0xED);
            WriteUInt16(challenge.Length);
            _out.Write(challenge);
            Send();
            return true;
        }

        private bool SspiMessage()
        {
            string user;
            try
            {
                user = Sspi.User(_in);
            }
            catch (SqlError e)
            {
                return LoginFailed(e, "");
            }
            return FinishLogin(user);
        }

        private bool LoginFailed(SqlError e, string user)
        {
            if (e.Number != 18452 && e.Number != 18456)
            {
                WriteError(e.Number, e.Class, e.Message);
                e = new SqlError(18456, "Login failed for user '" + user + "'.", 14);
            }
            WriteError(e.Number, e.Class, e.Message);
            WriteDone(0xFD, 0x02, 0);
            Send();
            return false;
        }

        private bool FinishLogin(string user)
        {
            int packetSize = _loginPacketSize;
            try
            {
                if (string.IsNullOrEmpty(user))
                {
                    throw new SqlError(18456, "Login failed for user ''.", 14);
                }
                _engine = new SqlEngine(this, _catalog);
                _engine.Login(_loginDatabase, _loginAttach);
            }
            catch (SqlError e)
            {
                return LoginFailed(e, user);
            }

            WriteEnvChange(1, _engine.DatabaseName, "master");
            WriteInfo(5701, "Changed database context to '" + _engine.DatabaseName + "'.");
            _out.WriteByte(0xE3);
            WriteUInt16(1 + 1 + Collation.Length + 1);
            _out.WriteByte(7);
            _out.WriteByte((byte)Collation.Length);
            _out.Write(Collation, 0, Collation.Length);
            _out.WriteByte(0);
            WriteEnvChange(2, "us_english", "");

            const string progName = "Microsoft SQL Server";
            _out.WriteByte(0xAD);
            WriteUInt16(1 + 4 + 1 + progName.Length * 2 + 4);
            _out.WriteByte(1);
            _out.Write(new byte[] { 0x74, 0x00, 0x00, 0x04 }, 0, 4);
            WriteBVarChar(progName);
            _out.Write(new byte[] { 11, 0, 0x0C, 0x38 }, 0, 4);

            if (packetSize >= 512 && packetSize <= 32767)
            {
                WriteEnvChange(4, packetSize.ToString(), _packetSize.ToString());
            }
            WriteDone(0xFD, 0, 0);
            Send();
            if (packetSize >= 512 && packetSize <= 32767)
            {
                _packetSize = packetSize;
            }
            return true;
        }

        private string LoginString(int fieldOffset)
        {
            int offset = BitConverter.ToUInt16(_in, fieldOffset);
            int length = BitConverter.ToUInt16(_in, fieldOffset + 2);
            return Encoding.Unicode.GetString(_in, offset, length * 2);
        }

        private void SqlBatch()
        {
            SkipAllHeaders();
            string sql = Encoding.Unicode.GetString(_in, _pos, _in.Length - _pos);
            try
            {
                _engine.Execute(sql, new Dictionary<string, object>(), false);
                WriteDone(0xFD, 0, 0);
            }
            catch (Exception e)
            {
                WriteFailure(e, 0xFD);
            }
            Send();
        }

        private void Rpc()
        {
            SkipAllHeaders();
            while (_pos < _in.Length)
            {
                int nameLength = ReadUInt16();
                string name;
                if (nameLength == 0xFFFF)
                {
                    int procId = ReadUInt16();
                    name = procId == 10 ? "sp_executesql" : "#" + procId;
                }
                else
                {
                    name = Encoding.Unicode.GetString(_in, _pos, nameLength * 2);
                    _pos += nameLength * 2;
                }
                ReadUInt16(); // option flags

                var values = new List<KeyValuePair<string, object>>();
                while (_pos < _in.Length && _in[_pos] != 0x80 && _in[_pos] != 0xFF)
                {
                    string paramName = ReadBVarChar();
                    // The parameter status byte is skipped, so output parameters are treated as
                    // plain inputs and no RETURNVALUE token is ever sent back. SQL Server returns
                    // their values to the client.
                    _pos++; // status flags
                    TypeInfo ti = ReadTypeInfo();
                    values.Add(new KeyValuePair<string, object>(paramName, ReadValue(ti, false)));
                }
                if (_pos < _in.Length)
                {
                    _pos++; // batch separator
                }

                try
                {
                    if (name.Equals("sp_executesql", StringComparison.OrdinalIgnoreCase) && values.Count > 0)
                    {
                        var parameters = new Dictionary<string, object>(StringComparer.OrdinalIgnoreCase);
                        // Index 1, the parameter declaration string of sp_executesql, is skipped.
                        // Declared types are neither parsed nor checked, and values keep the type
                        // the client sent. SQL Server parses the declaration and converts to it.
                        for (int i = 2; i < values.Count; i++)
                        {
                            parameters[values[i].Key] = values[i].Value;
                        }
                        _engine.Execute((string)values[0].Value, parameters, true);
                    }
                    else
                    {
                        _engine.ExecuteProcedure(name, values);
                    }
                    // The RETURNSTATUS is always 0, whereas SQL Server sends the procedure's
                    // actual return value.
                    _out.WriteByte(0x79);
                    WriteInt32(0);
                    WriteDone(0xFE, 0, 0);
                }
                catch (Exception e)
                {
                    WriteFailure(e, 0xFE);
                    break;
                }
            }
            Send();
        }

        private void TransactionManager()
        {
            SkipAllHeaders();
            int request = ReadUInt16();
            try
            {
                switch (request)
                {
                    // The begin request's isolation level and transaction name are never read, so
                    // a begin always uses the engine's own behaviour rather than the requested
                    // level.
                    case 5: // begin
                        _engine.Begin();
                        break;
                    case 7: // commit
                    case 8: // rollback
                        ReadBVarChar();
                        byte flags = _pos < _in.Length ? _in[_pos++] : (byte)0;
                        if (request == 7)
                        {
                            _engine.Commit();
                        }
                        else
                        {
                            _engine.Rollback();
                        }
                        if ((flags & 1) != 0)
                        {
                            _engine.Begin();
                        }
                        break;
                    // Only begin, commit and rollback are handled. Other transaction manager
                    // requests, such as saving a save point or distributed transaction requests
                    // that SQL Server supports, fail here with error 8509.
                    default:
                        throw new SqlError(8509, "The transaction manager request " + request + " is not supported.");
                }
                WriteDone(0xFD, 0, 0);
            }
            catch (Exception e)
            {
                WriteFailure(e, 0xFD);
            }
            Send();
        }

        /// <summary>The rows SqlBulkCopy sends after its INSERT BULK statement: COLMETADATA, ROW..., DONE.</summary>
        private void BulkLoad()
        {
            try
            {
                if (_in[_pos++] != 0x81)
                {
                    throw new SqlError(4804, "The bulk load data has no column metadata.");
                }
                int count = ReadUInt16();
                var names = new List<string>();
                var types = new List<TypeInfo>();
                for (int i = 0; i < count; i++)
                {
                    _pos += 6; // user type, flags
                    types.Add(ReadTypeInfo());
                    names.Add(ReadBVarChar());
                }
                _engine.BulkInsert(names, ReadBulkRows(types));
                WriteDone(0xFD, 0x10, _engine.LastCount);
            }
            catch (Exception e)
            {
                WriteFailure(e, 0xFD);
            }
            Send();
        }

        private IEnumerable<object[]> ReadBulkRows(List<TypeInfo> types)
        {
            while (_pos < _in.Length && (_in[_pos] == 0xD1 || _in[_pos] == 0xD2))
            {
                bool nbc = _in[_pos++] == 0xD2;
                byte[] nulls = null;
                if (nbc)
                {
                    nulls = new byte[(types.Count + 7) / 8];
                    Array.Copy(_in, _pos, nulls, 0, nulls.Length);
                    _pos += nulls.Length;
                }
                var row = new object[types.Count];
                for (int i = 0; i < types.Count; i++)
                {
                    row[i] = nbc && (nulls[i / 8] & (1 << (i % 8))) != 0 ? null : ReadValue(types[i], true);
                }
                yield return row;
            }
        }

        // ---- results (called by the engine) ----

        public void WriteColumns(IList<Column> columns)
        {
            _out.WriteByte(0x81);
            WriteUInt16(columns.Count);
            foreach (Column c in columns)
            {
                WriteInt32(0);
                WriteUInt16(c.Identity ? 0x11 : 0x09); // nullable; identity (read-only) or updatable (unknown)
                switch (c.Kind)
                {
                    case ColKind.Int: _out.WriteByte(0x26); _out.WriteByte(4); break;
                    case ColKind.BigInt: _out.WriteByte(0x26); _out.WriteByte(8); break;
                    case ColKind.SmallInt: _out.WriteByte(0x26); _out.WriteByte(2); break;
                    case ColKind.TinyInt: _out.WriteByte(0x26); _out.WriteByte(1); break;
                    case ColKind.Bit: _out.WriteByte(0x68); _out.WriteByte(1); break;
                    case ColKind.Float: _out.WriteByte(0x6D); _out.WriteByte(8); break;
                    case ColKind.Real: _out.WriteByte(0x6D); _out.WriteByte(4); break;
                    case ColKind.DateTime: _out.WriteByte(0x6F); _out.WriteByte(8); break;
                    case ColKind.Guid: _out.WriteByte(0x24); _out.WriteByte(16); break;
                    // Text and binary columns are always described as nvarchar(max) and
                    // varbinary(max), whatever their declared size, unlike SQL Server, which sends
                    // the declared length.
                    case ColKind.NVarChar: _out.WriteByte(0xE7); WriteUInt16(0xFFFF); _out.Write(Collation, 0, Collation.Length); break;
                    case ColKind.VarBinary: _out.WriteByte(0xA5); WriteUInt16(0xFFFF); break;
                }
                WriteBVarChar(c.Name ?? "");
            }
        }

        /// <summary>TABNAME and COLINFO (browse mode, CommandBehavior.KeyInfo): base tables, base columns and keys.</summary>
        public void WriteBrowseInfo(IList<Column> columns, Origin[] origins)
        {
            var tables = origins.Where(o => o.Table != null).Select(o => o.Table).Distinct(StringComparer.OrdinalIgnoreCase).ToList();
            var names = new MemoryStream();
            foreach (string table in tables)
            {
                names.WriteByte(1);
                names.Write(BitConverter.GetBytes((short)table.Length));
                names.Write(Encoding.Unicode.GetBytes(table));
            }
            _out.WriteByte(0xA4);
            WriteUInt16((int)names.Length);
            names.WriteTo(_out);

            var info = new MemoryStream();
            for (int i = 0; i < columns.Count; i++)
            {
                Origin o = origins[i];
                bool different = o.Column != null && o.Column != columns[i].Name;
                info.WriteByte((byte)(i + 1));
                info.WriteByte((byte)(o.Table == null ? 0 : tables.FindIndex(t => t.Equals(o.Table, StringComparison.OrdinalIgnoreCase)) + 1));
                info.WriteByte((byte)((o.Table == null ? 0x04 : 0) | (o.Key ? 0x08 : 0) | (different ? 0x20 : 0)));
                if (different)
                {
                    info.WriteByte((byte)o.Column.Length);
                    info.Write(Encoding.Unicode.GetBytes(o.Column));
                }
            }
            _out.WriteByte(0xA5);
            WriteUInt16((int)info.Length);
            info.WriteTo(_out);
        }

        /// <summary>One ROW token; values are what SQLite gives (long, double, string, byte[], null).</summary>
        public void WriteRow(IList<Column> columns, object[] values)
        {
            _out.WriteByte(0xD1);
            for (int i = 0; i < columns.Count; i++)
            {
                WriteValue(columns[i].Kind, values[i] is DBNull ? null : values[i]);
            }
            if (_out.Length > _packetSize * 4)
            {
                Flush(false);
            }
        }

        public void WriteDone(byte token, int status, long count, bool select = false)
        {
            _out.WriteByte(token);
            WriteUInt16(status);
            WriteUInt16(select ? 0xC1 : 0); // the client counts rows affected only for statements other than SELECT
            WriteInt64(count);
        }

        public void WriteTransactionChange(byte type, long descriptor)
        {
            byte[] d = BitConverter.GetBytes(descriptor);
            _out.WriteByte(0xE3);
            WriteUInt16(1 + 1 + 8 + 1);
            _out.WriteByte(type);
            if (type == 8)
            {
                _out.WriteByte(8);
                _out.Write(d, 0, 8);
                _out.WriteByte(0);
            }
            else
            {
                _out.WriteByte(0);
                _out.WriteByte(8);
                _out.Write(d, 0, 8);
            }
        }

        public void WriteEnvChange(byte type, string newValue, string oldValue)
        {
            _out.WriteByte(0xE3);
            WriteUInt16(1 + 1 + newValue.Length * 2 + 1 + oldValue.Length * 2);
            _out.WriteByte(type);
            WriteBVarChar(newValue);
            WriteBVarChar(oldValue);
        }

        private void WriteInfo(int number, string message)
        {
            WriteMessage(0xAB, number, 0, message);
        }

        private void WriteError(int number, byte cls, string message)
        {
            WriteMessage(0xAA, number, cls, message);
        }

        private void WriteMessage(byte token, int number, byte cls, string message)
        {
            const string server = "127.0.0.1";
            _out.WriteByte(token);
            WriteUInt16(4 + 1 + 1 + 2 + message.Length * 2 + 1 + server.Length * 2 + 1 + 4);
            WriteInt32(number);
            _out.WriteByte(1);
            _out.WriteByte(cls);
            WriteUInt16(message.Length);
            _out.Write(Encoding.Unicode.GetBytes(message));
            WriteBVarChar(server);
            WriteBVarChar("");
            WriteInt32(1);
        }

        private void WriteFailure(Exception e, byte doneToken)
        {
            if (e is SqlError se)
            {
                WriteError(se.Number, se.Class, se.Message);
            }
            else if (e is Microsoft.Data.Sqlite.SqliteException sqlite)
            {
                SqlError mapped = SqlEngine.MapError(sqlite);
                WriteError(mapped.Number, mapped.Class, mapped.Message);
            }
            else
            {
                Console.Error.WriteLine(e);
                WriteError(50000, 16, e.Message);
            }
            WriteDone(doneToken, 0x02, 0);
        }

        private void WriteValue(ColKind kind, object v)
        {
            switch (kind)
            {
                case ColKind.Int:
                case ColKind.BigInt:
                case ColKind.SmallInt:
                case ColKind.TinyInt:
                case ColKind.Bit:
                    long? n = ToLong(v);
                    int size = kind == ColKind.BigInt ? 8 : kind == ColKind.Int ? 4 : kind == ColKind.SmallInt ? 2 : 1;
                    if (n == null)
                    {
                        _out.WriteByte(0);
                        return;
                    }
                    _out.WriteByte((byte)size);
                    long value = kind == ColKind.Bit ? (n.Value != 0 ? 1 : 0) : n.Value;
                    _out.Write(BitConverter.GetBytes(value), 0, size);
                    return;
                case ColKind.Float:
                case ColKind.Real:
                    double? d = ToDouble(v);
                    if (d == null)
                    {
                        _out.WriteByte(0);
                    }
                    else if (kind == ColKind.Real)
                    {
                        _out.WriteByte(4);
                        _out.Write(BitConverter.GetBytes((float)d.Value));
                    }
                    else
                    {
                        _out.WriteByte(8);
                        _out.Write(BitConverter.GetBytes(d.Value));
                    }
                    return;
                case ColKind.DateTime:
                    DateTime? t = ToDateTime(v);
                    if (t == null)
                    {
                        _out.WriteByte(0);
                        return;
                    }
                    _out.WriteByte(8);
                    WriteInt32((t.Value.Date - SqlEpoch).Days);
                    WriteInt32((int)Math.Round(t.Value.TimeOfDay.Ticks / (TimeSpan.TicksPerSecond / 300.0)));
                    return;
                case ColKind.Guid:
                    Guid? g = v is byte[] gb && gb.Length == 16 ? new Guid(gb) : Guid.TryParse(Convert.ToString(v), out Guid parsed) ? parsed : (Guid?)null;
                    if (g == null)
                    {
                        _out.WriteByte(0);
                        return;
                    }
                    _out.WriteByte(16);
                    _out.Write(g.Value.ToByteArray(), 0, 16);
                    return;
                default:
                    byte[] bytes = v == null ? null
                        : kind == ColKind.VarBinary ? (v as byte[] ?? Encoding.UTF8.GetBytes(Convert.ToString(v, System.Globalization.CultureInfo.InvariantCulture)))
                        : Encoding.Unicode.GetBytes(v is byte[] b ? Encoding.UTF8.GetString(b) : v is double dv ? dv.ToString("R", System.Globalization.CultureInfo.InvariantCulture) : Convert.ToString(v, System.Globalization.CultureInfo.InvariantCulture));
                    if (bytes == null)
                    {
                        WriteInt64(-1);
                        return;
                    }
                    WriteInt64(bytes.Length);
                    if (bytes.Length > 0)
                    {
                        WriteInt32(bytes.Length);
                        _out.Write(bytes, 0, bytes.Length);
                    }
                    WriteInt32(0);
                    return;
            }
        }

        public static long? ToLong(object v)
        {
            switch (v)
            {
                case null: return null;
                case long l: return l;
                case double d: return (long)d;
                case string s:
                    if (long.TryParse(s, out long r)) { return r; }
                    if (bool.TryParse(s, out bool bl)) { return bl ? 1 : 0; }
                    return double.TryParse(s, System.Globalization.NumberStyles.Float, System.Globalization.CultureInfo.InvariantCulture, out double rd) ? (long)rd : (long?)null;
                default: return null;
            }
        }

        private static double? ToDouble(object v)
        {
            switch (v)
            {
                case null: return null;
                case long l: return l;
                case double d: return d;
                case string s: return double.TryParse(s, System.Globalization.NumberStyles.Float, System.Globalization.CultureInfo.InvariantCulture, out double r) ? r : (double?)null;
                default: return null;
            }
        }

        private static DateTime? ToDateTime(object v)
        {
            return v is string s && DateTime.TryParse(s, System.Globalization.CultureInfo.InvariantCulture, System.Globalization.DateTimeStyles.None, out DateTime t) ? t : (DateTime?)null;
        }

        /// <summary>The text form in which dates are kept in SQLite.</summary>
        public static string FormatDateTime(DateTime t) => t.ToString("yyyy-MM-dd HH:mm:ss.fff", System.Globalization.CultureInfo.InvariantCulture);

        // ---- reading values the client sends ----

        private TypeInfo ReadTypeInfo()
        {
            var ti = new TypeInfo { Type = _in[_pos++] };
            switch (ti.Type)
            {
                case 0x1F: ti.MaxLen = 0; break;
                case 0x30: case 0x32: ti.MaxLen = 1; break;
                case 0x34: ti.MaxLen = 2; break;
                case 0x38: case 0x3A: case 0x3B: case 0x7A: ti.MaxLen = 4; break;
                case 0x7F: case 0x3C: case 0x3D: case 0x3E: ti.MaxLen = 8; break;
                case 0x26: case 0x68: case 0x6D: case 0x6E: case 0x6F: case 0x24:
                    ti.MaxLen = _in[_pos++];
                    break;
                case 0x6A: case 0x6C:
                    ti.MaxLen = _in[_pos++];
                    _pos++; // precision
                    ti.Scale = _in[_pos++];
                    break;
                case 0x28: break;
                case 0x29: case 0x2A: case 0x2B: ti.Scale = _in[_pos++]; break;
                case 0xA7: case 0xAF: case 0xE7: case 0xEF:
                    ti.MaxLen = ReadUInt16();
                    ti.Plp = ti.MaxLen == 0xFFFF;
                    _pos += 5;
                    break;
                case 0xA5: case 0xAD:
                    ti.MaxLen = ReadUInt16();
                    ti.Plp = ti.MaxLen == 0xFFFF;
                    break;
                case 0x23: case 0x63:
                    ti.MaxLen = ReadInt32();
                    _pos += 5;
                    break;
                case 0x22:
                    ti.MaxLen = ReadInt32();
                    break;
                case 0xF1:
                    if (_in[_pos++] != 0)
                    {
                        ReadBVarChar();
                        ReadBVarChar();
                        _pos += ReadUInt16() * 2;
                    }
                    ti.Plp = true;
                    break;
                default:
                    // Types with no case here, such as sql_variant and table-valued parameters,
                    // fail with error 8016, though SQL Server accepts them.
                    throw new SqlError(8016, "The data type 0x" + ti.Type.ToString("X2") + " is not supported by this server.");
            }
            return ti;
        }

        private object ReadValue(TypeInfo ti, bool inRow)
        {
            byte[] data;
            switch (ti.Type)
            {
                case 0x1F:
                    return null;
                case 0x30: case 0x32: case 0x34: case 0x38: case 0x3A: case 0x3B: case 0x7A: case 0x7F: case 0x3C: case 0x3D: case 0x3E:
                    data = ReadBytes(ti.MaxLen);
                    break;
                case 0xA7: case 0xAF: case 0xE7: case 0xEF: case 0xA5: case 0xAD: case 0xF1:
                    if (ti.Plp)
                    {
                        data = ReadPlp();
                    }
                    else
                    {
                        int len = ReadUInt16();
                        data = len == 0xFFFF ? null : ReadBytes(len);
                    }
                    break;
                case 0x23: case 0x63: case 0x22:
                    if (inRow)
                    {
                        int ptr = _in[_pos++];
                        if (ptr == 0)
                        {
                            return null;
                        }
                        _pos += ptr + 8;
                    }
                    int length = ReadInt32();
                    data = length < 0 ? null : ReadBytes(length);
                    break;
                default:
                    int l = _in[_pos++];
                    data = l == 0 ? null : ReadBytes(l);
                    break;
            }
            return data == null ? null : Decode(ti, data);
        }

        private static object Decode(TypeInfo ti, byte[] d)
        {
            switch (ti.Type)
            {
                case 0x30: case 0x32: case 0x34: case 0x38: case 0x7F: case 0x26: case 0x68:
                    switch (d.Length)
                    {
                        case 1: return (long)d[0];
                        case 2: return (long)BitConverter.ToInt16(d, 0);
                        case 4: return (long)BitConverter.ToInt32(d, 0);
                        default: return BitConverter.ToInt64(d, 0);
                    }
                case 0x3B: case 0x3E: case 0x6D:
                    return d.Length == 4 ? (double)BitConverter.ToSingle(d, 0) : BitConverter.ToDouble(d, 0);
                case 0x3C: case 0x7A: case 0x6E:
                    return d.Length == 4 ? BitConverter.ToInt32(d, 0) / 10000.0 : (((long)BitConverter.ToInt32(d, 0) << 32) | BitConverter.ToUInt32(d, 4)) / 10000.0;
                case 0x3A: case 0x3D: case 0x6F:
                    DateTime t = d.Length == 4
                        ? SqlEpoch.AddDays(BitConverter.ToUInt16(d, 0)).AddMinutes(BitConverter.ToUInt16(d, 2))
                        : SqlEpoch.AddDays(BitConverter.ToInt32(d, 0)).AddTicks((long)Math.Round(BitConverter.ToUInt32(d, 4) * (TimeSpan.TicksPerSecond / 300.0)));
                    return FormatDateTime(t);
                case 0x24:
                    return new Guid(d).ToString("D").ToUpperInvariant();
                case 0x6A: case 0x6C:
                    // Decimal and numeric values are turned into a double, so digits beyond double
                    // precision are lost. SQL Server keeps them exact, for example a 38-digit
                    // value.
                    var mantissa = new System.Numerics.BigInteger(d.AsSpan(1), true);
                    double dec = (double)mantissa / Math.Pow(10, ti.Scale);
                    return d[0] == 1 ? dec : -dec;
                case 0x28: case 0x2A:
                    int dateStart = d.Length - 3;
                    var date = new DateTime(1, 1, 1).AddDays(d[dateStart] | (d[dateStart + 1] << 8) | (d[dateStart + 2] << 16));
                    long units = 0;
                    for (int i = dateStart - 1; i >= 0; i--)
                    {
                        units = (units << 8) | d[i];
                    }
                    // datetime2 values pass through FormatDateTime, which keeps only milliseconds,
                    // so finer fractions are dropped. SQL Server keeps up to 100-nanosecond
                    // precision.
                    return ti.Type == 0x28 ? date.ToString("yyyy-MM-dd") : FormatDateTime(date.AddTicks(units * (long)Math.Pow(10, 7 - ti.Scale)));
                case 0xE7: case 0xEF: case 0x63: case 0xF1:
                    return Encoding.Unicode.GetString(d);
                case 0xA7: case 0xAF: case 0x23:
                    // varchar and text data is always decoded as code page 1252, because the
                    // collation read with the type is skipped. SQL Server uses the code page of
                    // the value's collation.
                    return Encoding.GetEncoding(1252).GetString(d);
                case 0xA5: case 0xAD: case 0x22:
                    return d;
                default:
                    // time and datetimeoffset are accepted by ReadTypeInfo but have no case here.
                    // Their values end up in this default and fail with error 8016, where SQL
                    // Server accepts them.
                    throw new SqlError(8016, "The data type 0x" + ti.Type.ToString("X2") + " is not supported by this server.");
            }
        }

        private byte[] ReadPlp()
        {
            ulong total = BitConverter.ToUInt64(_in, _pos);
            _pos += 8;
            if (total == ulong.MaxValue)
            {
                return null;
            }
            var ms = new MemoryStream();
            while (true)
            {
                int chunk = ReadInt32();
                if (chunk == 0)
                {
                    return ms.ToArray();
                }
                ms.Write(_in, _pos, chunk);
                _pos += chunk;
            }
        }

        // ---- packets and primitives ----

        private bool ReadMessage(out byte type, out byte status)
        {
            type = 0;
            status = 0;
            var message = new MemoryStream();
            var header = new byte[8];
            bool first = true;
            while (true)
            {
                if (!ReadExactly(header, 8))
                {
                    return false;
                }
                if (first)
                {
                    type = header[0];
                    status = header[1];
                    first = false;
                }
                int length = (header[2] << 8) | header[3];
                var body = new byte[length - 8];
                if (!ReadExactly(body, body.Length))
                {
                    return false;
                }
                message.Write(body, 0, body.Length);
                if ((header[1] & 0x01) != 0)
                {
                    break;
                }
            }
            _in = message.ToArray();
            _pos = 0;
            return true;
        }

        private bool ReadExactly(byte[] buffer, int count)
        {
            int read = 0;
            while (read < count)
            {
                int n = _stream.Read(buffer, read, count - read);
                if (n <= 0)
                {
                    return false;
                }
                read += n;
            }
            return true;
        }

        private void Send()
        {
            Flush(true);
        }

        /// <summary>Sends the buffered tokens as packets; without <paramref name="last"/> a partial packet stays buffered.</summary>
        private void Flush(bool last)
        {
            byte[] data = _out.ToArray();
            int max = _packetSize - 8;
            int offset = 0;
            while (data.Length - offset > max || (last && offset < data.Length))
            {
                int size = Math.Min(max, data.Length - offset);
                bool end = last && offset + size == data.Length;
                var header = new byte[] { 0x04, (byte)(end ? 1 : 0), (byte)((size + 8) >> 8), (byte)(size + 8), (byte)(_spid >> 8), (byte)_spid, ++_packetId, 0 };
                _stream.Write(header, 0, 8);
                _stream.Write(data, offset, size);
                offset += size;
            }
            _out.SetLength(0);
            _out.Write(data, offset, data.Length - offset);
        }

        private void SkipAllHeaders()
        {
            _pos = BitConverter.ToInt32(_in, 0);
        }

        private byte[] ReadBytes(int count)
        {
            var b = new byte[count];
            Array.Copy(_in, _pos, b, 0, count);
            _pos += count;
            return b;
        }

        private int ReadUInt16()
        {
            int v = BitConverter.ToUInt16(_in, _pos);
            _pos += 2;
            return v;
        }

        private int ReadInt32()
        {
            int v = BitConverter.ToInt32(_in, _pos);
            _pos += 4;
            return v;
        }

        private string ReadBVarChar()
        {
            int length = _in[_pos++];
            string s = Encoding.Unicode.GetString(_in, _pos, length * 2);
            _pos += length * 2;
            return s;
        }

        private void WriteBVarChar(string s)
        {
            _out.WriteByte((byte)s.Length);
            _out.Write(Encoding.Unicode.GetBytes(s));
        }

        private void WriteUInt16(int v)
        {
            _out.WriteByte((byte)v);
            _out.WriteByte((byte)(v >> 8));
        }

        private void WriteUInt16BE(int v)
        {
            _out.WriteByte((byte)(v >> 8));
            _out.WriteByte((byte)v);
        }

        private void WriteInt32(int v)
        {
            _out.Write(BitConverter.GetBytes(v), 0, 4);
        }

        private void WriteInt64(long v)
        {
            _out.Write(BitConverter.GetBytes(v), 0, 8);
        }
    }
}
