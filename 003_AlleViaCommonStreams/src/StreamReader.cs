/*
 * Reads values back from a named stream in the layout StreamWriter produces. The path constructor
 * tries each provider StreamMan returns until one opens the stream for reading, while the IStream
 * constructor wraps a COM stream. In a typed section each Access first calls WantType. When that
 * reports TT_MISSING, the caller's variable is left unchanged, so a stream holding fewer values
 * than the code asks for still reads. EndTypeStore skips typed values the caller did not read,
 * which leaves the position after the section.
 */
using System;
using System.Runtime.InteropServices;
using AlleVia.Common.Streams.Providers;
using CalumMcLellan.StructuredStorage;
using Microsoft.VisualStudio.OLE.Interop;

namespace AlleVia.Common.Streams
{
	public class StreamReader : StreamMan
	{
		public override StreamAccess Mode
		{
			get
			{
				return StreamAccess.READ;
			}
		}

		/// <summary>
		/// Each provider gets a fresh Stream from CreateInstance. The first one that opens for
		/// reading is kept in provider for Close, and failed instances are disposed. If none opens,
		/// StreamAccessException is thrown with the stream name.
		/// </summary>
		public StreamReader(string strPath, string strStream)
		{
			this.FilePath = strPath;
			this.StreamName = strStream;
			this.CharSet = CHAR_SET.CS_UNICODE;
			IStorageProvider[] providers = StreamMan.GetProviders(strPath);
			for (int i = 0; i < (int)providers.Length; i++)
			{
				IStorageProvider storageProvider = providers[i];
				this.stream = storageProvider.CreateInstance();
				if (storageProvider.OpenStream(this.stream, strPath, strStream, System.IO.FileAccess.Read))
				{
					this.provider = storageProvider;
					return;
				}
				this.stream.Dispose();
			}
			throw new StreamAccessException(strStream);
		}

		/// <summary>
		/// No provider is recorded, so Close does nothing to the wrapped COM stream. A failing
		/// StartReading throws StreamManException labelled IStream.
		/// </summary>
		public StreamReader(object pIStream)
		{
			this.stream = new CalumMcLellan.StructuredStorage.Stream();
			this.CharSet = CHAR_SET.CS_UNICODE;
			dynamic gComInterfaceForObject = Marshal.GetComInterfaceForObject(pIStream, typeof(Microsoft.VisualStudio.OLE.Interop.IStream));
			this.stream.OpenExternal(gComInterfaceForObject);
			CompoundFileProvider.ChkRet(this.stream.StartReading(), "IStream");
		}

		protected override void Close()
		{
			if (this.provider != null)
			{
				this.provider.CloseStream(this.stream, this.FilePath, this.StreamName, System.IO.FileAccess.Read);
			}
		}

		/// <summary>
		/// Clearing m_bTypedStream first makes WantType return TT_EMPTY once typing is off. The
		/// loop therefore stops at a zero type byte, or immediately if typing had already ended.
		/// </summary>
		internal override void EndTypeStore()
		{
			this.m_bTypedStream = false;
			while (true)
			{
				byte minValue = Byte.MinValue;
				short num = 0;
				int minValue1 = 0;
				long num2 = 0;
				double num1 = 0;
				string empty = string.Empty;
				DateTime minValue2=default(DateTime);
				SERIAL_TYPE value1 = this.WantType(SERIAL_TYPE.TT_EMPTY);
				if (value1 == SERIAL_TYPE.TT_MISSING || value1 == SERIAL_TYPE.TT_EMPTY)
				{
					break;
				}
				// Typing is off while each value is read, so the inner Access reads raw data with
				// no further type byte. The byte counts match TypeSize: TT_SINGLE is read as a
				// 4-byte int, TT_DECIMAL as two doubles, and TT_CHAR and TT_BOOLEAN as shorts.
				this.m_bTyped = false;
				switch (value1)
				{
					case SERIAL_TYPE.TT_BYTE:
					{
						this.Access(ref minValue);
						break;
					}
					case SERIAL_TYPE.TT_INT16:
					{
						this.Access(ref num);
						break;
					}
					case SERIAL_TYPE.TT_INT32:
					{
						this.Access(ref minValue1);
						break;
					}
					case SERIAL_TYPE.TT_INT64:
					{
						this.Access(ref num2);
						break;
					}
					case SERIAL_TYPE.TT_SINGLE:
					{
						this.Access(ref minValue1);
						break;
					}
					case SERIAL_TYPE.TT_DOUBLE:
					{
						this.Access(ref num1);
						break;
					}
					case SERIAL_TYPE.TT_DECIMAL:
					{
						this.Access(ref num1);
						this.Access(ref num1);
						break;
					}
					case SERIAL_TYPE.TT_STRING:
					{
						this.Access(ref empty);
						break;
					}
					case SERIAL_TYPE.TT_CHAR:
					{
						this.Access(ref num);
						break;
					}
					case SERIAL_TYPE.TT_DATETIME:
					{
						this.Access(ref minValue2);
						break;
					}
					case SERIAL_TYPE.TT_BOOLEAN:
					{
						this.Access(ref num);
						break;
					}
				}
				this.m_bTyped = true;
			}
			return;
		}

		public override void Access(ref string strVariable)
		{
			this.Access(ref strVariable, false);
		}

		/// <summary>
		/// Separated strings are read with ReadSep and never carry a type byte. Other strings
		/// follow the typed-section rules and are read as ANSI only when CharSet says so.
		/// </summary>
		public override void Access(ref string strVariable, bool bSeparated)
		{
			if (bSeparated)
			{
				this.ChkRet(this.stream.ReadSep(ref strVariable));
				return;
			}
			if (this.WantType(SERIAL_TYPE.TT_STRING) == SERIAL_TYPE.TT_MISSING)
			{
				return;
			}
			this.ChkRet(this.stream.Read(ref strVariable, this.CharSet == CHAR_SET.CS_ANSI));
		}

		/// <summary>
		/// Passes nBytes to ReadChars without any type check, so it never expects a type byte.
		/// </summary>
		public override void Access(ref string strFixed, int nBytes)
		{
			this.ChkRet(this.stream.ReadChars(ref strFixed, nBytes, this.CharSet == CHAR_SET.CS_ANSI));
		}

		/// <summary>
		/// The value is stored as a short, and any nonzero value, for example 1 or -1, reads as
		/// true.
		/// </summary>
		public override void Access(ref bool bBool)
		{
			if (this.WantType(SERIAL_TYPE.TT_BOOLEAN) == SERIAL_TYPE.TT_MISSING)
			{
				return;
			}
			short num = 0;
			this.ChkRet(this.stream.Read(ref num));
			bBool = num != 0;
		}

		public override void Access(ref byte nByte)
		{
			if (this.WantType(SERIAL_TYPE.TT_BYTE) == SERIAL_TYPE.TT_MISSING)
			{
				return;
			}
			this.ChkRet(this.stream.Read(ref nByte));
		}

		public override void Access(ref short nShort)
		{
			if (this.WantType(SERIAL_TYPE.TT_INT16) == SERIAL_TYPE.TT_MISSING)
			{
				return;
			}
			this.ChkRet(this.stream.Read(ref nShort));
		}

		public override void Access(ref int nInteger)
		{
			if (this.WantType(SERIAL_TYPE.TT_INT32) == SERIAL_TYPE.TT_MISSING)
			{
				return;
			}
			this.ChkRet(this.stream.Read(ref nInteger));
		}

		public override void Access(ref long nLong)
		{
			if (this.WantType(SERIAL_TYPE.TT_INT64) == SERIAL_TYPE.TT_MISSING)
			{
				return;
			}
			this.ChkRet(this.stream.Read(ref nLong));
		}

		/// <summary>
		/// The value is stored as an OLE Automation date double. A value FromOADate rejects is
		/// rethrown as InvalidCastException that names the number.
		/// </summary>
		public override void Access(ref DateTime dtDate)
		{
			if (this.WantType(SERIAL_TYPE.TT_DATETIME) == SERIAL_TYPE.TT_MISSING)
			{
				return;
			}
			double num = 0;
			this.ChkRet(this.stream.Read(ref num));
			try
			{
				dtDate = DateTime.FromOADate(num);
			}
			catch (Exception exception)
			{
				throw new InvalidCastException("val=" + num + "; " + exception.Message);
			}
		}

		public override void Access(ref double fDouble)
		{
			if (this.WantType(SERIAL_TYPE.TT_DOUBLE) == SERIAL_TYPE.TT_MISSING)
			{
				return;
			}
			this.ChkRet(this.stream.Read(ref fDouble));
		}

		/// <summary>
		/// Reads major then minor as two ints, each possibly typed, and records the result in
		/// StreamVersion. A missing int stays 0, giving 0.0. A negative part makes the Version
		/// constructor throw.
		/// </summary>
		public override void Access(ref Version ver)
		{
			int num = 0;
			int num1 = 0;
			this.Access(ref num);
			this.Access(ref num1);
			ver = new Version(num, num1);
			this.StreamVersion = ver;
		}

		/// <summary>
		/// Separated items are skipped by SkipSep. If fewer than nSkip were skipped, the count
		/// reached goes to ChkRet, which throws for any nonzero count. Unseparated skips pass nSkip
		/// straight to the stream.
		/// </summary>
		public override void Skip(int nSkip, bool bSeparated)
		{
			if (bSeparated)
			{
				int num = this.SkipSep(nSkip);
				if (num != nSkip)
				{
					this.ChkRet(num);
					return;
				}
			}
			else
			{
				this.ChkRet(this.stream.Skip(nSkip));
			}
		}

		/// <summary>
		/// Returns how many items were skipped, stopping early when GetSepSize is negative or Skip
		/// fails. Each step skips the item size plus the 2-character line separator, so an item of
		/// size 5 advances by 7.
		/// </summary>
		public int SkipSep(int nCount)
		{
			for (int i = 0; i < nCount; i++)
			{
				int sepSize = this.stream.GetSepSize();
				if (sepSize < 0)
				{
					return i;
				}
				sepSize = this.stream.Skip(sepSize + "\r\n".Length);
				if (sepSize != 0)
				{
					return i;
				}
			}
			return nCount;
		}

		/// <summary>
		/// Skips a value without reading a type byte. Fixed-size types skip their TypeSize width
		/// (TT_INT32 skips 4), and others, such as strings, use SkipVar.
		/// </summary>
		public override void Skip(SERIAL_TYPE tt)
		{
			int num = StreamMan.TypeSize(tt);
			if (num <= 0)
			{
				this.ChkRet(this.stream.SkipVar());
				return;
			}
			this.Skip(num, false);
		}
	}
}
