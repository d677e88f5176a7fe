namespace AlleVia.Common.Streams
{
	/// <summary>
	/// exception type thrown by StreamBase classes when reading fails
	/// </summary>
	public class StreamReadException : MultiLangException
	{
		/// <summary>
		/// initializes a new instance of the StreamReadException class with a specified error message
		/// </summary>
		/// <param name="det">the error message</param>
		public StreamReadException(string det)
			: base(det)
		{
		}
	}

	/// <summary>
	/// exception type thrown by StreamBase classes when writing fails
	/// </summary>
	public class StreamWriteException : MultiLangException
	{
		/// <summary>
		/// initializes a new instance of the StreamWriteException class with a specified error message
		/// </summary>
		/// <param name="det">the error message</param>
		public StreamWriteException(string det)
			: base(det)
		{
		}
	}

}
