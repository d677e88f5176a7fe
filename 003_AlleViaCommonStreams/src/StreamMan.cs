/*
 * Shared base for reading and writing values in named streams inside structured-storage files. A
 * static, lock-guarded list of IStorageProvider objects decides which providers may handle a path;
 * it is filled by the static constructor and by RegisterProvider, and subclasses keep the first
 * provider that opens. Values pass through the Access overloads, optionally inside a typed section
 * opened by StartTypeStore. In that section PutType writes a type byte before each value and
 * WantType checks it on reading. Dispose calls the subclass Close once, and ChkRet turns nonzero
 * library codes into StreamManException.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using AlleVia.Common.Streams.Providers;
using CalumMcLellan.StructuredStorage;

namespace AlleVia.Common.Streams
{
	public abstract class StreamMan : IDisposable
	{
		protected CalumMcLellan.StructuredStorage.Stream stream;

		protected IStorageProvider provider;

		protected const string LineSeparator = "\r\n";

		protected bool isDisposed;

		/// <summary>
		/// Registry and lock object. Newest entries come first because RegisterProvider inserts at
		/// index 0.
		/// </summary>
		protected static List<IStorageProvider> storageProviders;

		protected string FilePath = string.Empty;

		protected string StreamName = string.Empty;

		/// <summary>
		/// True while a type byte precedes each value. WantType clears it when it reads a zero type
		/// byte.
		/// </summary>
		protected bool m_bTyped;

		/// <summary>
		/// True for the whole typed section. When m_bTyped is cleared while this stays set,
		/// WantType reports every later value as missing.
		/// </summary>
		protected bool m_bTypedStream;

		public Version StreamVersion
		{
			get;
			set;
		}

		public abstract StreamAccess Mode
		{
			get;
		}

		protected abstract void Close();

		public abstract void Access(ref bool bBool);

		public abstract void Access(ref byte nByte);

		public abstract void Access(ref DateTime dtDate);

		public abstract void Access(ref double fDouble);

		public abstract void Access(ref int nInteger);

		public abstract void Access(ref long nLong);

		public abstract void Access(ref short nShort);

		public abstract void Access(ref string strVariable);

		public abstract void Access(ref string strVariable, bool bSeparated);

		public abstract void Access(ref string strFixed, int nBytes);

		public abstract void Access(ref Version ver);

		public abstract void Skip(int nSkip, bool bSeparated);

		public abstract void Skip(SERIAL_TYPE tt);

		/// <summary>
		/// Skips nCount string values, all that old streams hold.
		/// </summary>
		public void Skip(int nCount)
		{
			// Each string goes through Skip(SERIAL_TYPE), which consumes no type byte.
			for (int i = 0; i < nCount; i++)
			{
				this.Skip(SERIAL_TYPE.TT_STRING);
			}
		}

		/// <summary>
		/// Picks ANSI or Unicode string encoding. Constructors default to Unicode.
		/// </summary>
		internal CHAR_SET CharSet
		{
			get;
			set;
		}

		/// <summary>
		/// Creating a Stream here gives a derived constructor that never assigns one an instance to
		/// open externally.
		/// </summary>
		protected StreamMan()
		{
			this.stream = new CalumMcLellan.StructuredStorage.Stream();
			this.CharSet = CHAR_SET.CS_UNICODE;
		}

		/// <summary>
		/// Close runs before isDisposed is set, so if Close throws, a later Dispose call tries
		/// again.
		/// </summary>
		public void Dispose()
		{
			if (this.isDisposed)
			{
				return;
			}
			this.Close();
			this.isDisposed = true;
		}

		/// <summary>
		/// Exceptions are swallowed because one escaping a finalizer would end the process.
		/// </summary>
		~StreamMan()
		{
			try
			{
				this.Dispose();
			}
			catch
			{
			}
		}

		/// <summary>
		/// Inserting at index 0 makes the newest provider the first one GetProviders returns.
		/// Adding an instance the list already Contains is ignored.
		/// </summary>
		public static void RegisterProvider(IStorageProvider provider)
		{
			lock (StreamMan.storageProviders)
			{
				if (!StreamMan.storageProviders.Contains(provider))
				{
					StreamMan.storageProviders.Insert(0, provider);
				}
			}
		}

		/// <summary>
		/// Copies the matches to an array under the lock, so callers iterate and open files without
		/// holding it.
		/// </summary>
		protected static IStorageProvider[] GetProviders(string path)
		{
            lock (StreamMan.storageProviders)
            {
                return (from p in StreamMan.storageProviders
                        where p.IsFileSupported(path)
                        select p).ToArray();
            }
		}

		/// <summary>
		/// The list must exist before the first RegisterProvider call, which locks on it. The
		/// resulting order is SolidWorksProvider, SolidWorksStoreProvider, SolidEdgeProvider, then
		/// CompoundFileProvider, which accepts any path and is therefore tried last.
		/// </summary>
		static StreamMan()
		{
			StreamMan.storageProviders = new List<IStorageProvider>();
			StreamMan.RegisterProvider(new CompoundFileProvider());
			StreamMan.RegisterProvider(new SolidEdgeProvider());
			StreamMan.RegisterProvider(new SolidWorksStoreProvider());
			StreamMan.RegisterProvider(new SolidWorksProvider());
		}

		internal virtual void StartTypeStore()
		{
			this.m_bTyped = true;
			this.m_bTypedStream = true;
		}

		internal virtual void EndTypeStore()
		{
			this.m_bTyped = false;
			this.m_bTypedStream = false;
		}

		/// <summary>
		/// Outside a typed section nothing is written, so the value goes out raw.
		/// </summary>
		protected void PutType(SERIAL_TYPE tt)
		{
			if (!this.m_bTyped)
			{
				return;
			}
			this.stream.Write(Convert.ToByte(tt));
		}

		/// <summary>
		/// Outside typing this returns TT_MISSING if the section was ended by a zero type byte,
		/// otherwise TT_EMPTY, and readers read a raw value only in the TT_EMPTY case. Inside
		/// typing it reads one type byte. A zero byte ends typing and yields TT_MISSING. A byte
		/// that differs from a nonzero wanted type throws TypeStoreMismatchException. A wanted type
		/// whose byte is 0 accepts any stored type.
		/// </summary>
		protected SERIAL_TYPE WantType(SERIAL_TYPE tt)
		{
			if (!this.m_bTyped)
			{
				return this.m_bTypedStream ? SERIAL_TYPE.TT_MISSING : SERIAL_TYPE.TT_EMPTY;
			}
			byte b = 0;
			// Both flags are cleared around the nested read so Access(ref byte) sees TT_EMPTY and
			// reads the type byte raw instead of recursing into another type check.
			this.m_bTyped = false;
			bool flag = this.m_bTypedStream;
			this.m_bTypedStream = false;
			this.Access(ref b);
			this.m_bTyped = true;
			this.m_bTypedStream = flag;
			if (b == 0)
			{
				this.m_bTyped = false;
				return SERIAL_TYPE.TT_MISSING;
			}
			if (b != Convert.ToByte(tt) && Convert.ToByte(tt) != 0)
			{
				throw new TypeStoreMismatchException("want=" + tt + " stream=" + (SERIAL_TYPE)b);
			}
			return (SERIAL_TYPE)b;
		}

		internal int Position
		{
			get
			{
				// A negative position is a library error code, which ChkRet throws as
				// StreamManException.
				int num = this.stream.GetPos();
				if (num < 0)
				{
					this.ChkRet(num);
				}
				return num;
			}
			set
			{
				this.ChkRet(this.stream.SetPos(value));
			}
		}

		public void Reset()
		{
			this.ChkRet(this.stream.SetPos(0));
		}

		internal void ChkRet(int ret)
		{
			if (ret != 0)
			{
				throw new StreamManException(this.StreamName, ret);
			}
		}

		/// <summary>
		/// Byte width of fixed-size values. Strings and any other type return 0, which
		/// Skip(SERIAL_TYPE) treats as a variable-length item.
		/// </summary>
		protected static int TypeSize(SERIAL_TYPE tt)
		{
			switch (tt)
			{
				case SERIAL_TYPE.TT_BYTE:
				{
					return 1;
				}
				case SERIAL_TYPE.TT_INT16:
				case SERIAL_TYPE.TT_CHAR:
				case SERIAL_TYPE.TT_BOOLEAN:
				{
					return 2;
				}
				case SERIAL_TYPE.TT_INT32:
				case SERIAL_TYPE.TT_SINGLE:
				{
					return 4;
				}
				case SERIAL_TYPE.TT_INT64:
				case SERIAL_TYPE.TT_DOUBLE:
				case SERIAL_TYPE.TT_DATETIME:
				{
					return 8;
				}
				case SERIAL_TYPE.TT_DECIMAL:
				{
					return 16;
				}
				default:
				{
					return 0;
				}
			}
		}

		/// <summary>
		/// Every matching provider is checked, so a stream found under several providers is deleted
		/// from each. Returns true if any deletion happened, and each probe Stream is disposed.
		/// </summary>
		internal static bool Delete(string strPath, string strStream)
		{
			bool flag = false;
			IStorageProvider[] providers = StreamMan.GetProviders(strPath);
			for (int i = 0; i < (int)providers.Length; i++)
			{
				IStorageProvider storageProvider = providers[i];
				CalumMcLellan.StructuredStorage.Stream stream = storageProvider.CreateInstance();
				if (storageProvider.HasStream(stream, strPath, strStream))
				{
					storageProvider.DeleteStream(stream, strPath, strStream);
					flag = true;
				}
				stream.Dispose();
			}
			return flag;
		}

		/// <summary>
		/// Stops at the first provider that finds the stream. Its Stream is disposed on both paths.
		/// </summary>
		internal static bool HasStream(string strPath, string strStream)
		{
			IStorageProvider[] providers = StreamMan.GetProviders(strPath);
			for (int i = 0; i < (int)providers.Length; i++)
			{
				IStorageProvider storageProvider = providers[i];
				CalumMcLellan.StructuredStorage.Stream stream = storageProvider.CreateInstance();
				if (storageProvider.HasStream(stream, strPath, strStream))
				{
					stream.Dispose();
					return true;
				}
				stream.Dispose();
			}
			return false;
		}

		/// <summary>
		/// Always true, because the base CompoundFileProvider accepts any path.
		/// </summary>
		public static bool IsCompound(string strPath)
		{
			return (new CompoundFileProvider()).IsFileSupported(strPath);
		}
	}
}
