/*
 * Builds temporary file paths and reads names from document paths. Before an assembly name is used
 * for its file name or extension, a family member suffix is stripped from it.
 */
using System;
using System.IO;
using System.Linq;

namespace PartCompare.Utils
{
    public static class PathHelper
    {
        public static string GetUniqueFilename()
        {
            // The "N" format gives 32 hex digits with no hyphens or braces.
            return Guid.NewGuid().ToString("N");
        }

        public static string GetTmpFolder()
        {
            // The folder is created when it is missing, so later calls find it already there.
            var folder = Path.Combine(Path.GetTempPath(), AppConstants.TmpFolderName);
            if (!Directory.Exists(folder))
            {
                Directory.CreateDirectory(folder);
            }
            return folder;
        }

        public static string GetFilename(this string path)
        {
            // If stripping the suffix or Path.GetFileName throws, the input is returned unchanged.
            try
            {
                return Path.GetFileName(GetAssemblyNameWithoutFamily(path));
            }
            catch
            {
                return path;
            }
        }

        public static string GetFileDirectory(this string path)
        {
            // Only existing paths work: a file gives its directory, a directory gives itself, and
            // anything else throws ArgumentException.
            if (File.Exists(path))
                return Path.GetDirectoryName(path);
            if (Directory.Exists(path))
                return path;

            // can't get path name - raise error
            throw new ArgumentException();
        }


        public static string GetTmpFilename(string extension)
        {
            // extension is appended as is, so it must carry its own leading dot.
            return Path.Combine(GetTmpFolder(), GetUniqueFilename() + extension);
        }

        public static string GetTmpFilename(string extension, string subfolder)
        {
            // The subfolder is only combined into the path and not created here, so it must exist
            // before the file is written.
            return Path.Combine(GetTmpFolder(), subfolder, GetUniqueFilename() + extension);
        }

        public static string GetAssemblyNameWithoutFamily(string asmFullName)
        {
            // Only names that hold the assembly extension directly followed by the delimiter are
            // split, and the text before the first delimiter is kept.
            if (!asmFullName.Contains(AppConstants.AssemblyDocumentExtension + AppConstants.AssemblyNameDelimiter))
            {
                return asmFullName;
            }

            return asmFullName.Split(AppConstants.AssemblyNameDelimiter).First();
        }

        public static bool IsAssembly(string fullName)
        {
            var asmName = GetAssemblyNameWithoutFamily(fullName);
            // The extension is lowercased before it is compared with the constant.
            return AppConstants.AssemblyDocumentExtension == Path.GetExtension(asmName).ToLower();
        }
    }
}
