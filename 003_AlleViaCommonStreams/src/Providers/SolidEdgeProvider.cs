/*
 * Provider for par, asm, dft, pwd and psm files in any letter case, which builds its Stream with
 * the AddInsStorage name.
 */
using System;
using System.IO;
using CalumMcLellan.StructuredStorage;

namespace AlleVia.Common.Streams.Providers
{
	internal class SolidEdgeProvider : CompoundFileProvider
	{
		protected const string ADDIN_SE = "AddInsStorage";

		public override bool IsFileSupported(string path)
		{
			if (string.IsNullOrEmpty(Path.GetExtension(path)))
			{
				return false;
			}
			// Substring(1) drops the leading dot, and the check above keeps it from running on an
			// empty extension.
			string lower = Path.GetExtension(path).ToLower().Substring(1);
			if (lower == "par" || lower == "asm" || lower == "dft" || lower == "pwd" || lower == "psm")
			{
				return true;
			}
			return false;
		}

		public override CalumMcLellan.StructuredStorage.Stream CreateInstance()
		{
			return new CalumMcLellan.StructuredStorage.Stream(ADDIN_SE);
		}
	}
}
