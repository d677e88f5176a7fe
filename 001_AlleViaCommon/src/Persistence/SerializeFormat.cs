namespace AlleVia.Common.Persistence
{
	/// <summary>
	/// Represents the serialization format
	/// </summary>
	public enum SerializeFormat
	{
		/// <summary>
		/// <b>XML</b> serialization
		/// </summary>
		Xml,
		/// <summary>
		/// Binary serialization
		/// </summary>
		Binary,
		/// <summary>
		/// <b>DotNetSoap</b> serialization
		/// </summary>
		DotNetSoap,
		/// <summary>
		/// <b>.NET</b> <b>XML</b> serialization
		/// </summary>
		DotNetXml,
		/// <summary>
		/// <b>.NET</b> binary serialization
		/// </summary>
		DotNetBinary
	}
}
