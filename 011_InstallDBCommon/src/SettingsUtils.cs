/*
 * Builds file paths from the file server settings: a log file path in the temp directory, and the
 * QuickDB database path under the standard parts folder. Each method throws TransformException
 * with a localized message when its folder does not exist.
 */
using System.IO;

namespace InstallDBCommon
{
  internal static class SettingsUtils
  {
    static internal void GetGlobalLogFullName(string logName, out string globalLogFolderFullName)
    {
      globalLogFolderFullName = string.Empty;
      var tempFolder = SMAP6.Base.FileServer.GetTempDirectory();

      if (!Directory.Exists(tempFolder))
      {
        throw new TransformException(AlleVia.Common.Singleton<AlleVia.Common.LRS>.Instance["dblCannotCreateLogFoler", "#Creation of logging folder failed."]);
      }

      globalLogFolderFullName = SMAP6.Base.FileServer.BuildPath(tempFolder, logName);
    }

    /// <summary>
    /// Builds the full name of the QuickDB file, with the version of the standard parts fixed (3D-Standard_Parts_V17.00)
    /// </summary>
    /// <returns></returns>
    static internal string GetInstallDbFullName()
    {
      // Yields the fixed folder name 3D-Standard_Parts_V17.00.
      var stdFolder = string.Format("{0}_V{1}", "3D-Standard_Parts", "17.00");

      // Parent parts folder
      var qdbPath = SMAP6.Base.FileServer.BuildPath(SMAP6.Base.Settings.StandardFolder, stdFolder, "Parent_Parts");
      if (!Directory.Exists(qdbPath))
      {
        throw new TransformException(AlleVia.Common.Singleton<AlleVia.Common.LRS>.Instance["dblCannotFindQuickDBFolder", "#QuickDB parent parts folder does not exist."]);
      }

      // Only the parent parts folder must exist; the file itself is not checked here.
      return System.IO.Path.Combine(qdbPath, "QuickDB_V17_00.mdf");
    }
  }
}
