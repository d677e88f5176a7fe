// Stand-in for CalumMcLellan.StructuredStorage.Stream, the OLE compound-file stream wrapper
// that AlleVia.Common.Streams reads and writes part data through. Only the members that part
// calls, written over OpenMcdf. Every call returns 0 on success or an error code whose last two
// decimal digits follow the storage error list the callers print (StreamManException.ErrorText).
// Strings are kept as an Int32 byte count followed by the bytes (UTF-16LE, or ANSI when asked);
// separated fields are ANSI text ended by CRLF.
using System;
using System.IO;
using System.Text;
using OpenMcdf;

namespace CalumMcLellan.StructuredStorage
{
	public class Stream : IDisposable
	{
		public const int STATUS_CLOSED = 0;
		public const int STATUS_READ = 1;
		public const int STATUS_READWRITE = 2;

		public const int OK = 0;
		public const int ERR_INVALIDARG = 1;
		public const int ERR_UNEXPECTED = 3;
		public const int ERR_NOTSUPPORTED = 5;
		public const int ERR_ACCESSDENIED = 7;
		public const int ERR_FILENOTFOUND = 9;
		public const int ERR_PATHNOTFOUND = 21;
		public const int ERR_WRITEFAULT = 26;
		public const int ERR_OTHER = 99;

		private readonly string storageName;
		private RootStorage root;
		private CfbStream cfb;
		private int status = STATUS_CLOSED;

		public Stream()
			: this(null)
		{
		}

		/// <summary>
		/// The stream is looked for in the named storage below the root; null means the root.
		/// </summary>
		public Stream(string storageName)
		{
			this.storageName = storageName;
		}

		public int GetStatus()
		{
			return status;
		}

		public int Open(string path, string name, bool readOnly)
		{
			Close();
			int ret = OpenRoot(path, !readOnly);
			if (ret != OK)
			{
				return ret;
			}
			Storage stg;
			ret = OpenStorage(out stg);
			if (ret == OK && !stg.TryOpenStream(name, out cfb))
			{
				ret = ERR_FILENOTFOUND;
			}
			if (ret != OK)
			{
				Close();
			}
			return ret;
		}

		/// <summary>
		/// Opens the file read-write when it may be written, else read-only (see GetStatus), and
		/// makes the stream anew.
		/// </summary>
		public int Create(string path, string name)
		{
			Close();
			int ret = OpenRoot(path, true);
			if (ret == ERR_ACCESSDENIED)
			{
				ret = OpenRoot(path, false);
			}
			if (ret != OK)
			{
				return ret;
			}
			Storage stg;
			ret = OpenStorage(out stg);
			if (ret != OK)
			{
				Close();
				return ret;
			}
			if (status != STATUS_READWRITE)
			{
				return stg.TryOpenStream(name, out cfb) ? OK : ERR_ACCESSDENIED;
			}
			try
			{
				if (stg.ContainsEntry(name))
				{
					stg.Delete(name);
				}
				cfb = stg.CreateStream(name);
			}
			catch (Exception)
			{
				Close();
				return ERR_WRITEFAULT;
			}
			return OK;
		}

		public int Delete(string path, string name)
		{
			Close();
			int ret = OpenRoot(path, true);
			if (ret != OK)
			{
				return ret;
			}
			Storage stg;
			ret = OpenStorage(out stg);
			if (ret == OK)
			{
				if (!stg.ContainsEntry(name))
				{
					ret = ERR_FILENOTFOUND;
				}
				else
				{
					try
					{
						stg.Delete(name);
						root.Commit();
					}
					catch (Exception)
					{
						ret = ERR_WRITEFAULT;
					}
				}
			}
			Close();
			return ret;
		}

		public int Commit()
		{
			if (status != STATUS_READWRITE)
			{
				return ERR_ACCESSDENIED;
			}
			try
			{
				cfb.Flush();
				root.Commit();
			}
			catch (Exception)
			{
				return ERR_WRITEFAULT;
			}
			return OK;
		}

		public int Close()
		{
			if (cfb != null)
			{
				cfb.Dispose();
				cfb = null;
			}
			if (root != null)
			{
				root.Dispose();
				root = null;
			}
			status = STATUS_CLOSED;
			return OK;
		}

		public void Dispose()
		{
			Close();
		}

		/// <summary>
		/// Streams handed in as COM IStream pointers can't be reached without COM.
		/// </summary>
		public int OpenExternal(IntPtr pIStream)
		{
			return ERR_NOTSUPPORTED;
		}

		public int StartReading()
		{
			return SetPos(0);
		}

		public int StartWriting()
		{
			if (cfb == null || status != STATUS_READWRITE)
			{
				return ERR_ACCESSDENIED;
			}
			cfb.SetLength(0);
			cfb.Position = 0;
			return OK;
		}

		public int GetSize()
		{
			return cfb == null ? 0 : (int)cfb.Length;
		}

		/// <summary>
		/// The position, or a negative error code.
		/// </summary>
		public int GetPos()
		{
			return cfb == null ? -ERR_INVALIDARG : (int)cfb.Position;
		}

		public int SetPos(int pos)
		{
			if (cfb == null || pos < 0 || pos > cfb.Length)
			{
				return ERR_INVALIDARG;
			}
			cfb.Position = pos;
			return OK;
		}

		public int Skip(int nBytes)
		{
			if (cfb == null)
			{
				return ERR_INVALIDARG;
			}
			return SetPos((int)cfb.Position + nBytes);
		}

		/// <summary>
		/// Skips one string (a value of variable length).
		/// </summary>
		public int SkipVar()
		{
			int n = 0;
			int ret = Read(ref n);
			return ret != OK ? ret : Skip(n);
		}

		/// <summary>
		/// The byte count up to the next CRLF, or -1 when none follows.
		/// </summary>
		public int GetSepSize()
		{
			if (cfb == null)
			{
				return -1;
			}
			long start = cfb.Position;
			int prev = -1;
			int b;
			int size = -1;
			while ((b = cfb.ReadByte()) >= 0)
			{
				if (prev == '\r' && b == '\n')
				{
					size = (int)(cfb.Position - start) - 2;
					break;
				}
				prev = b;
			}
			cfb.Position = start;
			return size;
		}

		public int ReadSep(ref string str)
		{
			int size = GetSepSize();
			if (size < 0)
			{
				return ERR_UNEXPECTED;
			}
			byte[] bytes;
			int ret = ReadBytes(size, out bytes);
			if (ret != OK)
			{
				return ret;
			}
			str = Encoding.Default.GetString(bytes);
			return Skip(2);
		}

		public int ReadChars(ref string str, int nBytes, bool ansi)
		{
			byte[] bytes;
			int ret = ReadBytes(nBytes, out bytes);
			if (ret == OK)
			{
				str = Enc(ansi).GetString(bytes);
			}
			return ret;
		}

		public int Write(byte val)
		{
			return WriteBytes(new byte[] { val });
		}

		public int Write(short val)
		{
			return WriteBytes(BitConverter.GetBytes(val));
		}

		public int Write(int val)
		{
			return WriteBytes(BitConverter.GetBytes(val));
		}

		public int Write(long val)
		{
			return WriteBytes(BitConverter.GetBytes(val));
		}

		public int Write(double val)
		{
			return WriteBytes(BitConverter.GetBytes(val));
		}

		public int Write(string str, bool ansi)
		{
			byte[] bytes = Enc(ansi).GetBytes(str ?? string.Empty);
			int ret = Write(bytes.Length);
			return ret != OK ? ret : WriteBytes(bytes);
		}

		public int Read(ref byte val)
		{
			byte[] b;
			int ret = ReadBytes(1, out b);
			if (ret == OK) val = b[0];
			return ret;
		}

		public int Read(ref short val)
		{
			byte[] b;
			int ret = ReadBytes(2, out b);
			if (ret == OK) val = BitConverter.ToInt16(b, 0);
			return ret;
		}

		public int Read(ref int val)
		{
			byte[] b;
			int ret = ReadBytes(4, out b);
			if (ret == OK) val = BitConverter.ToInt32(b, 0);
			return ret;
		}

		public int Read(ref long val)
		{
			byte[] b;
			int ret = ReadBytes(8, out b);
			if (ret == OK) val = BitConverter.ToInt64(b, 0);
			return ret;
		}

		public int Read(ref double val)
		{
			byte[] b;
			int ret = ReadBytes(8, out b);
			if (ret == OK) val = BitConverter.ToDouble(b, 0);
			return ret;
		}

		public int Read(ref string str, bool ansi)
		{
			int n = 0;
			int ret = Read(ref n);
			if (ret != OK)
			{
				return ret;
			}
			if (n < 0)
			{
				return ERR_UNEXPECTED;
			}
			return ReadChars(ref str, n, ansi);
		}

		private static Encoding Enc(bool ansi)
		{
			return ansi ? Encoding.Default : Encoding.Unicode;
		}

		private int OpenRoot(string path, bool write)
		{
			if (!File.Exists(path))
			{
				return ERR_FILENOTFOUND;
			}
			try
			{
				root = write
					? RootStorage.Open(path, FileMode.Open, FileAccess.ReadWrite, StorageModeFlags.Transacted)
					: RootStorage.Open(path, FileMode.Open, FileAccess.Read, StorageModeFlags.None);
			}
			catch (UnauthorizedAccessException)
			{
				return ERR_ACCESSDENIED;
			}
			catch (IOException)
			{
				return write ? ERR_ACCESSDENIED : ERR_OTHER;
			}
			catch (Exception)
			{
				// not a compound file
				return ERR_OTHER;
			}
			status = write ? STATUS_READWRITE : STATUS_READ;
			return OK;
		}

		private int OpenStorage(out Storage stg)
		{
			stg = root;
			if (string.IsNullOrEmpty(storageName))
			{
				return OK;
			}
			return root.TryOpenStorage(storageName, out stg) ? OK : ERR_PATHNOTFOUND;
		}

		private int ReadBytes(int n, out byte[] bytes)
		{
			bytes = null;
			if (cfb == null || n < 0)
			{
				return ERR_INVALIDARG;
			}
			bytes = new byte[n];
			int read = 0;
			while (read < n)
			{
				int r = cfb.Read(bytes, read, n - read);
				if (r <= 0)
				{
					return ERR_UNEXPECTED;
				}
				read += r;
			}
			return OK;
		}

		private int WriteBytes(byte[] bytes)
		{
			if (cfb == null || status != STATUS_READWRITE)
			{
				return ERR_ACCESSDENIED;
			}
			try
			{
				cfb.Write(bytes, 0, bytes.Length);
			}
			catch (Exception)
			{
				return ERR_WRITEFAULT;
			}
			return OK;
		}
	}
}
