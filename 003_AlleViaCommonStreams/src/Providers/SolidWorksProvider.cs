/*
 * Shares SolidWorksStoreProvider's extension filter but builds its Stream with the ThirdPty name.
 * It is registered later, so it is tried first.
 */
using CalumMcLellan.StructuredStorage;

namespace AlleVia.Common.Streams.Providers
{
	internal class SolidWorksProvider : SolidWorksStoreProvider
	{
		private const string ADDIN_SW2015 = "ThirdPty";

		public override CalumMcLellan.StructuredStorage.Stream CreateInstance()
		{
			return new CalumMcLellan.StructuredStorage.Stream(ADDIN_SW2015);
		}
	}
}
