using System.IO;

namespace AlleVia.Common.Streams.Properties
{
	/// <summary>
	/// The embedded data files of this assembly.
	/// </summary>
	internal class Resources
	{
		/// <summary>
		/// The unit table (UnitManDataSet as XML).
		/// </summary>
		internal static byte[] UnitManData
		{
			get { return Read("UnitManData.xml"); }
		}

		/// <summary>
		/// Data for reading pre-5.5 streams (OldStreamSet as XML).
		/// </summary>
		internal static byte[] OldStreamData
		{
			get { return Read("OldStreamData.xml"); }
		}

		private static byte[] Read(string name)
		{
			using (Stream s = typeof(Resources).Assembly.GetManifestResourceStream("AlleVia.Common.Streams.Resources." + name))
			using (MemoryStream ms = new MemoryStream())
			{
				s.CopyTo(ms);
				return ms.ToArray();
			}
		}
	}
}
