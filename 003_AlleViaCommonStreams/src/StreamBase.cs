using System;
using System.Data;

using System.Runtime.InteropServices;
using CalumMcLellan.StructuredStorage;
using Microsoft.VisualStudio.OLE.Interop;

namespace AlleVia.Common.Streams
{
	/// <summary>
	/// a base class for stream writing and reading
	/// </summary>
	public abstract class StreamBase : ISerializableStream, IDisposable
	{
		/// <summary>
		/// the name of the stream that this class work on
		/// </summary>
		public abstract string strStreamName { get; }

		/// <summary>
		/// current version of the stream
		/// </summary>
		protected System.Version m_StreamVersion;

		/// <summary>
		/// read and write operations are performed through this member
		/// it must be disposed after use
		/// </summary>
		protected StreamMan sm;

		/// <summary>
		/// the DataSet that holds stream information
		/// </summary>
		public abstract DataSet ds { get; set; }


		/// <summary>
		/// checks if the stream in a file is available
		/// </summary>
		/// <param name="fn"></param>
		/// <returns></returns>
		public virtual bool HasStream(string fn)
		{
			return StreamMan.HasStream(fn, strStreamName);
		}

		/// <summary>
		/// checks if the stream in a file is available
		/// </summary>
		/// <param name="pIStream"></param>
		/// <returns></returns>
		public virtual bool HasStream(object pIStream)
		{
			CalumMcLellan.StructuredStorage.Stream s = new CalumMcLellan.StructuredStorage.Stream();
			// The COM object must implement the OLE IStream interface, or GetComInterfaceForObject
			// throws.
			s.OpenExternal(Marshal.GetComInterfaceForObject(pIStream, typeof(Microsoft.VisualStudio.OLE.Interop.IStream)));
			// A zero-length stream is reported as absent.
			bool bRet = s.GetSize() > 0;
			s.Close();
			return bRet;
		}

		/// <summary>
		/// read from a file
		/// if the data is corrupt an empty ds will be deserialized
		/// </summary>
		/// <param name="strFile"></param>
		public virtual void Read(string strFile, bool bIgnoreErrors = false)
		{
			try
			{
				sm = new StreamReader(strFile, strStreamName);
				Serialize(sm);
				// Dispose is skipped if Serialize throws; sm then stays open until Dispose or the
				// finalizer releases it.
				sm.Dispose();
			}
			catch (Exception ex)
			{
				// With bIgnoreErrors set, failures are swallowed and ds keeps whatever state it
				// had before the call.
				if (!bIgnoreErrors)
					throw new StreamReadException(ex.Message);
			}
		}

		/// <summary>
		/// read from a IStream object
		/// </summary>
		/// <param name="pIStream"></param>
		public virtual void Read(object pIStream, bool bIgnoreErrors = false)
		{
			try
			{
				// The dynamic cast picks the StreamReader constructor overload at run time from
				// the actual type of pIStream.
				sm = new StreamReader((dynamic)pIStream);
				Serialize(sm);
				sm.Dispose();
			}
			catch (Exception ex)
			{
				if (!bIgnoreErrors)
					throw new StreamReadException(ex.Message);
			}
		}

		/// <summary>
		/// write to a file
		/// </summary>
		/// <param name="strFile"></param>
		public virtual void Write(string strFile)
		{
			try
			{
				sm = new StreamWriter(strFile, strStreamName);
				Serialize(sm);
				sm.Dispose();
			}
			catch (Exception ex)
			{
				// Every write failure is rethrown as StreamWriteException carrying only the
				// message; the original stack trace is lost.
				throw new StreamWriteException(ex.Message);
			}
		}

		/// <summary>
		/// write to an IStream object
		/// </summary>
		/// <param name="pIStream"></param>
		public virtual void Write(object pIStream)
		{
			try
			{
				sm = new StreamWriter((dynamic)pIStream);
				Serialize(sm);
				sm.Dispose();
			}
			catch (Exception ex)
			{
				throw new StreamWriteException(ex.Message);
			}
		}

		/// <summary>
		/// deletes an existing stream from a file
		/// the file does not change if the stream is not found
		/// </summary>
		/// <param name="strFile"></param>
		public void Delete(string strFile)
		{
			StreamMan.Delete(strFile, this.strStreamName);
		}

		/// <summary>
		/// version of this stream
		/// </summary>
		public virtual System.Version CurrentVersion
		{
			get { return new System.Version(10, 0); }
		}

		/// <summary>
		/// version of the stream that was read or will be written
		/// </summary>
		public System.Version StreamVersion
		{
			get { return m_StreamVersion; }
			set { m_StreamVersion = value; }
		}

		/// <summary>
		/// returns informations about the current version of the stream
		/// </summary>
		/// <returns></returns>
		protected abstract StreamVersionInfo GetVersionInfo();

		/// <summary>
		/// serialize to and from xml. checks all versions and uses the right serializer
		/// </summary>
		/// <param name="sm"></param>
		public virtual void Serialize(StreamMan sm)
		{
			if (sm.Mode == StreamAccess.WRITE)
			{
				// Writing always stamps the current version, so older formats are only ever read,
				// never written.
				StreamVersion = CurrentVersion;
			}
			// The version is read or written first because it chooses the serializer and character
			// set for the rest of the stream.
			sm.Access(ref m_StreamVersion);
			StreamVersionInfo svi = GetVersionInfo();
			sm.CharSet = svi.Encoding;

			if (sm.Mode == StreamAccess.WRITE)
			{
				// Data is set only when writing; on read the serializer fills svi.Data.
				svi.Data = ds;
			}

			svi.Serializer.SerializeDataSet(svi.Data, sm);

			// fill ds with dat from an older version
			if (sm.Mode == StreamAccess.READ)
			{
				// Data read in an older format is converted to the current layout before it
				// replaces ds.
				ds = svi.Convert();
			}

		}

		/// <summary>
		/// initializes a new instance of the StreamBase class
		/// </summary>
		public StreamBase()
		{
			// A new instance assumes the current version until Read overwrites it from the stream.
			m_StreamVersion = CurrentVersion;
		}

		/// <summary>
		/// disposes all memory and closes the stream file
		/// </summary>
		public virtual void Dispose()
		{
			if (sm != null)
			{
				sm.Dispose();
				sm = null;
			}
			if (ds != null)
			{
				ds.Dispose();
				ds = null;
			}
		}

		/// <summary>
		/// calls Dispose from the parent
		/// </summary>
		~StreamBase()
		{
			try
			{
				// The finalizer swallows every exception, because one escaping a finalizer would
				// end the process.
				this.Dispose();
				return;
			}
			catch
			{
				return;
			}
		}

		/// <summary>
		/// display stream name and version information
		/// </summary>
		/// <returns></returns>
		public override string ToString()
		{
			return strStreamName + " " + StreamVersion.ToString();
		}

	}

	/// <summary>
	/// describes a version of a stream and selects the matching serializer
	/// </summary>
	public abstract class StreamVersionInfo
	{
		/// <summary>
		/// version of the stream data
		/// </summary>
		public abstract System.Version InfoVersion { get; }

		/// <summary>
		/// the DataSet that holds the data in the format of this version
		/// </summary>
		public abstract DataSet Data { get; set; }

		/// <summary>
		/// character set used for reading and writing
		/// </summary>
		public virtual CHAR_SET Encoding
		{
			get { return CHAR_SET.CS_UNICODE; }
		}

		/// <summary>
		/// serializer that matches InfoVersion
		/// </summary>
		public virtual ISerialization Serializer
		{
			get
			{
				// Versions below 5.5 use ser50, 5.5 up to 6.0 use ser55, and 6.0 and later use
				// ser60.
				if (InfoVersion.CompareTo(new System.Version(5, 5)) < 0)
					return ser50;
				if (InfoVersion.CompareTo(new System.Version(6, 0)) < 0)
					return ser55;
				return ser60;
			}
		}

		/// <summary>
		/// converts Data to the current format
		/// </summary>
		/// <returns></returns>
		public virtual DataSet Convert()
		{
			return Data;
		}

		/// <summary>
		/// The serializers are shared static instances, used by every version info.
		/// </summary>
		internal static Serialization ser50 = new Serialization();
		internal static Serialization55 ser55 = new Serialization55();
		internal static Serialization60 ser60 = new Serialization60();
	}

}
