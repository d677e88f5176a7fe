/*
 * Writes values into a named stream in the layout StreamReader reads. The path constructor keeps
 * the first provider that opens the stream for writing, so Close can commit and close through it.
 * The IStream constructor writes to a COM stream and, having no provider, does nothing on Close.
 * In a typed section PutType puts each value's type byte first, and EndTypeStore appends one
 * closing byte. Outside such a section values are written raw.
 */
using System;
using System.Runtime.InteropServices;
using AlleVia.Common.Streams.Providers;
using CalumMcLellan.StructuredStorage;
using Microsoft.VisualStudio.OLE.Interop;

namespace AlleVia.Common.Streams
{
	public class StreamWriter : StreamMan
	{
		public override StreamAccess Mode
		{
			get
			{
				return StreamAccess.WRITE;
			}
		}

		/// <summary>
		/// Providers are tried in StreamMan's order with fresh Stream instances. Failed ones are
		/// disposed, and StreamAccessException is thrown if none opens.
		/// </summary>
		public StreamWriter(string strPath, string strStream)
		{
			this.FilePath = strPath;
			this.StreamName = strStream;
			this.CharSet = CHAR_SET.CS_UNICODE;
			IStorageProvider[] providers = StreamMan.GetProviders(strPath);
			for (int i = 0; i < (int)providers.Length; i++)
			{
				IStorageProvider storageProvider = providers[i];
				this.stream = storageProvider.CreateInstance();
				if (storageProvider.OpenStream(this.stream, strPath, strStream, System.IO.FileAccess.Write))
				{
					this.provider = storageProvider;
					return;
				}
				this.stream.Dispose();
			}
			throw new StreamAccessException(strStream);
		}

		/// <summary>
		/// Uses the Stream created by the StreamMan constructor, opening it over the COM interface
		/// before StartWriting.
		/// </summary>
		public StreamWriter(object pIStream)
		{
			this.CharSet = CHAR_SET.CS_UNICODE;
			dynamic gComInterfaceForObject = Marshal.GetComInterfaceForObject(pIStream, typeof(Microsoft.VisualStudio.OLE.Interop.IStream));
			this.stream.OpenExternal(gComInterfaceForObject);
			CompoundFileProvider.ChkRet(this.stream.StartWriting(), "IStream");
		}

		protected override void Close()
		{
			if (this.provider != null)
			{
				this.provider.CloseStream(this.stream, this.FilePath, this.StreamName, System.IO.FileAccess.Write);
			}
		}

		/// <summary>
		/// Both flags are cleared before writing, so the TT_EMPTY byte goes out raw with no type
		/// byte of its own, and later values are untyped.
		/// </summary>
		internal override void EndTypeStore()
		{
			this.m_bTyped = false;
			this.m_bTypedStream = false;
			byte b = Convert.ToByte(SERIAL_TYPE.TT_EMPTY);
			this.Access(ref b);
		}

		public override void Access(ref string strVariable)
		{
			this.Access(ref strVariable, false);
		}

		/// <summary>
		/// Null is written as an empty string. The type byte is written directly instead of through
		/// PutType, and separated strings never get one, matching the reader's ReadSep path.
		/// </summary>
		public override void Access(ref string strVariable, bool bSeparated)
		{
			if (strVariable == null)
			{
				strVariable = string.Empty;
			}
			if (!bSeparated && this.m_bTyped)
			{
				this.stream.Write(Convert.ToByte(SERIAL_TYPE.TT_STRING));
			}
			this.stream.Write(strVariable, this.CharSet == CHAR_SET.CS_ANSI);
		}

		/// <summary>
		/// Fixed-width strings are only supported when reading.
		/// </summary>
		public override void Access(ref string strFixed, int nBytes)
		{
			throw new NotSupportedException();
		}

		/// <summary>
		/// The value is written as a short: 1 for true, 0 for false. This matches the reader's
		/// nonzero test and the 2-byte TT_BOOLEAN size.
		/// </summary>
		public override void Access(ref bool bBool)
		{
			short num = 0;
			this.PutType(SERIAL_TYPE.TT_BOOLEAN);
			if (!bBool)
			{
				num = 0;
			}
			else
			{
				num = 1;
			}
			this.ChkRet(this.stream.Write(num));
		}

		public override void Access(ref byte nByte)
		{
			this.PutType(SERIAL_TYPE.TT_BYTE);
			this.ChkRet(this.stream.Write(nByte));
		}

		public override void Access(ref short nShort)
		{
			this.PutType(SERIAL_TYPE.TT_INT16);
			this.ChkRet(this.stream.Write(nShort));
		}

		public override void Access(ref int nInteger)
		{
			this.PutType(SERIAL_TYPE.TT_INT32);
			this.ChkRet(this.stream.Write(nInteger));
		}

		public override void Access(ref long nLong)
		{
			this.PutType(SERIAL_TYPE.TT_INT64);
			this.ChkRet(this.stream.Write(nLong));
		}

		/// <summary>
		/// The value is stored as an OLE Automation date double. If the conversion throws
		/// ArgumentOutOfRangeException, 0 is written in its place.
		/// </summary>
		public override void Access(ref DateTime dtDate)
		{
			this.PutType(SERIAL_TYPE.TT_DATETIME);
			try
			{
				this.ChkRet(this.stream.Write(dtDate.ToOADate()));
			}
			catch (ArgumentOutOfRangeException)
			{
				this.ChkRet(this.stream.Write(Convert.ToDouble(0)));
			}
		}

		public override void Access(ref double fDouble)
		{
			this.PutType(SERIAL_TYPE.TT_DOUBLE);
			this.ChkRet(this.stream.Write(fDouble));
		}

		/// <summary>
		/// Writes major then minor as two ints, each typed separately, then records ver in
		/// StreamVersion. Build and Revision are not stored.
		/// </summary>
		public override void Access(ref Version ver)
		{
			int major = ver.Major;
			this.Access(ref major);
			major = ver.Minor;
			this.Access(ref major);
			this.StreamVersion = ver;
		}

		/// <summary>
		/// Separated mode writes nSkip bare line separators, each an empty item. Otherwise it
		/// writes nSkip zero values.
		/// </summary>
		public override void Skip(int nSkip, bool bSeparated)
		{
			if (bSeparated)
			{
				for (int i = 0; i < nSkip; i++)
				{
					this.stream.Write("\r\n", this.CharSet == CHAR_SET.CS_ANSI);
				}
				return;
			}
			for (int j = 0; j < nSkip; j++)
			{
				this.ChkRet(this.stream.Write(0));
			}
		}

		public override void Skip(SERIAL_TYPE tt)
		{
			throw new NotSupportedException("read only");
		}
	}
}
