using System;
using System.IO;
using OpenMcdf;
using Xunit;

// UnitMan loads its table on first use without a lock, so the tests run one at a time.
[assembly: CollectionBehavior(DisableTestParallelization = true)]

namespace AlleViaCommonStreams.Tests
{
	/// <summary>
	/// A new, empty compound file in the temp folder, deleted afterwards.
	/// </summary>
	sealed class CompoundFile : IDisposable
	{
		public readonly string Path;

		public CompoundFile(string ext = ".cfb")
		{
			Path = System.IO.Path.Combine(System.IO.Path.GetTempPath(), Guid.NewGuid().ToString("N") + ext);
			using (RootStorage.Create(Path, OpenMcdf.Version.V3, StorageModeFlags.None)) { }
		}

		public void Dispose()
		{
			File.SetAttributes(Path, FileAttributes.Normal);
			File.Delete(Path);
		}
	}
}
