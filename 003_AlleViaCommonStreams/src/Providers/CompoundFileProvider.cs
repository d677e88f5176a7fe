/*
 * Opens, closes, probes and deletes named streams in compound files through the structured-storage
 * Stream. It is also the base that other providers override to narrow the accepted extensions or
 * change how the Stream is constructed. It accepts every path, so when StreamMan tries providers
 * in order it is the last one tried. Library calls report success as 0, and ChkRet turns any other
 * code into a StreamManException. OpenStream reports failure by returning false instead of
 * throwing, which lets callers move on to the next provider.
 */
using System;
using System.Data;
using System.IO;
using CalumMcLellan.StructuredStorage;

namespace AlleVia.Common.Streams.Providers
{
	public class CompoundFileProvider : IStorageProvider
	{
		/// <summary>
		/// Accepts any path, including one with no extension.
		/// </summary>
		public virtual bool IsFileSupported(string path)
		{
			return true;
		}

		public virtual CalumMcLellan.StructuredStorage.Stream CreateInstance()
		{
			return new CalumMcLellan.StructuredStorage.Stream();
		}

		public static void ChkRet(int ret, string streamName)
		{
			if (ret != 0)
			{
				throw new StreamManException(streamName, ret);
			}
		}

		/// <summary>
		/// Read mode opens the stream and starts reading. Write mode creates the stream, requires
		/// read-write status and starts writing. In either sequence, any exception closes the
		/// stream, ignores errors from that close, and returns false. A mode other than Read or
		/// Write, such as ReadWrite, throws ArgumentException.
		/// </summary>
		public bool OpenStream(CalumMcLellan.StructuredStorage.Stream stream, string path, string streamName, FileAccess mode)
		{
			switch (mode)
			{
				case FileAccess.Read:
				{
					try
					{
						CompoundFileProvider.ChkRet(stream.Open(path, streamName, true), streamName);
						CompoundFileProvider.ChkRet(stream.StartReading(), streamName);
					}
					catch (Exception)
					{
						try
						{
							stream.Close();
						}
						catch
						{
						}
						return false;
					}
					return true;
				}
				case FileAccess.Write:
				{
					try
					{
						CompoundFileProvider.ChkRet(stream.Create(path, streamName), streamName);
						// A stream that is created but not read-write raises ReadOnlyException,
						// which the catch below turns into a false return.
						if (stream.GetStatus() != CalumMcLellan.StructuredStorage.Stream.STATUS_READWRITE)
						{
							throw new ReadOnlyException(streamName);
						}
						CompoundFileProvider.ChkRet(stream.StartWriting(), streamName);
					}
					catch (Exception)
					{
						try
						{
							stream.Close();
						}
						catch
						{
						}
						return false;
					}
					return true;
				}
			}
			throw new ArgumentException(mode.ToString());
		}

		/// <summary>
		/// Write mode calls Commit before Close. A nonzero code from either call throws
		/// StreamManException, so if Commit fails, Close is never reached.
		/// </summary>
		public void CloseStream(CalumMcLellan.StructuredStorage.Stream stream, string path, string streamName, FileAccess mode)
		{
			switch (mode)
			{
				case FileAccess.Read:
				{
					CompoundFileProvider.ChkRet(stream.Close(), streamName);
					return;
				}
				case FileAccess.Write:
				{
					CompoundFileProvider.ChkRet(stream.Commit(), streamName);
					CompoundFileProvider.ChkRet(stream.Close(), streamName);
					return;
				}
				default:
				{
					throw new ArgumentException(mode.ToString());
				}
			}
		}

		/// <summary>
		/// A nonzero delete code and any library exception both end as StreamAccessException. The
		/// one thrown inside the try is caught and rewrapped with its own message.
		/// </summary>
		public void DeleteStream(CalumMcLellan.StructuredStorage.Stream stream, string path, string streamName)
		{
			try
			{
				if (stream.Delete(path, streamName) != 0)
				{
					throw new StreamAccessException(streamName);
				}
			}
			catch (Exception exception)
			{
				throw new StreamAccessException(exception.Message);
			}
		}

		/// <summary>
		/// Probes by opening the stream and closing it again on success, so the Stream is left
		/// closed. A nonzero open code means the stream is absent, and exceptions become
		/// StreamAccessException.
		/// </summary>
		public bool HasStream(CalumMcLellan.StructuredStorage.Stream stream, string path, string streamName)
		{
			bool flag;
			try
			{
				if (stream.Open(path, streamName, true) != 0)
				{
					return false;
				}
				else
				{
					stream.Close();
					flag = true;
				}
			}
			catch (Exception exception)
			{
				throw new StreamAccessException(exception.Message);
			}
			return flag;
		}
	}
}
