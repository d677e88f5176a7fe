/*
 * Provider for sldprt, sldasm, slddrw and slddwg files in any letter case, which builds its Stream
 * with the ThirdPtyStore name.
 */
using System;
using System.IO;
using CalumMcLellan.StructuredStorage;

namespace AlleVia.Common.Streams.Providers
{
	internal class SolidWorksStoreProvider : CompoundFileProvider
	{
		private const string ADDIN_SW = "ThirdPtyStore";

		public override bool IsFileSupported(string path)
		{
			if (string.IsNullOrEmpty(Path.GetExtension(path)))
			{
				return false;
			}
			// Lowercasing makes "Part.SLDPRT" match, and Substring(1) removes the dot.
			string lower = Path.GetExtension(path).ToLower().Substring(1);
			if (lower == "sldprt" || lower == "sldasm" || lower == "slddrw" || lower == "slddwg")
			{
				return true;
			}
			return false;
		}

		public override CalumMcLellan.StructuredStorage.Stream CreateInstance()
		{
			return new CalumMcLellan.StructuredStorage.Stream(ADDIN_SW);
		}
	}
}
