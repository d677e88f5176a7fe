using PartCompare.Utils;
using SolidEdge.Framework.Interop;
using System;
using System.Collections.Generic;
using System.IO;
using System.Linq;

namespace PartCompare.Application.Documents
{
    /// <summary>
    /// Document manager.
    /// </summary>
    public static class DocumentManager
    {
        private const int OpenHiddenOption = 8;
        private const int OpenDefaultOption = 0;

        private static SolidEdge.Framework.Interop.Application _app;
        /// <summary>
        /// Per-document pin counts keyed by path without family member, compared
        /// case-insensitively; a document with a nonzero count stays open on unload.
        /// </summary>
        private static readonly Dictionary<string, int> _pinned = new Dictionary<string, int>(StringComparer.OrdinalIgnoreCase);
        /// <summary>
        /// Paths of documents open when Initialise ran; these are never pinned or closed by the
        /// manager.
        /// </summary>
        private static readonly HashSet<string> _secure = new HashSet<string>(StringComparer.OrdinalIgnoreCase);
        private static object _locker = new object();
        /// <summary>
        /// Path of the document to reactivate after temporary documents are closed.
        /// </summary>
        private static string activeDocumentPath = "";

        /// <summary>
        /// Recursive function find top container model of active document.
        /// </summary>
        /// <param name="seDocument">container document dependency of the active solid edge document.</param>
        /// <param name="breakloop">counter</param>
        private static void GetContainerDocument(SolidEdgeDocument seDocument, int breakloop)
        {
            // The depth counter caps the recursion at 100 levels in case container links loop.
            breakloop++;
            object top_level = null;
            object top_occurence = null;


            // Find the container model dependency of the active document. 
            if (seDocument is SolidEdge.Part.Interop.PartDocument)
            {
                SolidEdge.Part.Interop.PartDocument partdoc = (seDocument as SolidEdge.Part.Interop.PartDocument);
                partdoc.GetContainerDocumentAndOccurrenceOfIPADoc(out top_level, out top_occurence);
            }
            else if (seDocument is SolidEdge.Part.Interop.SheetMetalDocument)
            {
                SolidEdge.Part.Interop.SheetMetalDocument smetdoc = (seDocument as SolidEdge.Part.Interop.SheetMetalDocument);
                smetdoc.GetContainerDocumentAndOccurrenceOfIPADoc(out top_level, out top_occurence);
            }
            else if (seDocument is SolidEdge.Assembly.Interop.AssemblyDocument)
            {
                SolidEdge.Assembly.Interop.AssemblyDocument asmdoc = (seDocument as SolidEdge.Assembly.Interop.AssemblyDocument);
                asmdoc.GetContainerDocumentAndOccurrenceOfIPADoc(out top_level, out top_occurence);
            }

            // Each level found overwrites activeDocumentPath, so after recursion it holds the
            // outermost container.
            if (breakloop < 100 && top_level != null)
            {
                SolidEdgeDocument aSolidEdgeDocument = top_level as SolidEdgeDocument;
                activeDocumentPath = PathHelper.GetAssemblyNameWithoutFamily(aSolidEdgeDocument.FullName);
                GetContainerDocument(aSolidEdgeDocument, breakloop);
            }
        }

        /// <summary>
        /// Initializes the DocumentManager.
        /// </summary>
        /// <param name="app"></param>
        public static void Initialise(SolidEdge.Framework.Interop.Application app)
        {
            _app = app;
            _pinned.Clear();
            _secure.Clear();

            try
            {
                if (_app != null && _app.ActiveDocument != null)
                {
                    SolidEdgeDocument aParentdoc = _app.ActiveDocument as SolidEdgeDocument;
                    activeDocumentPath = PathHelper.GetAssemblyNameWithoutFamily(aParentdoc.FullName);

                    // For an in-place activated document the container, not the document itself,
                    // is remembered as the one to reactivate.
                    if (aParentdoc.InPlaceActivated)
                    {
                        GetContainerDocument(aParentdoc, 0);
                    }
                }
            }
            catch (Exception ex)
            {
                Logger.Error(ex);
            }

            // Runs after the try block, so a null application makes this loop throw.
            foreach (SolidEdgeDocument doc in _app.Documents.Cast<SolidEdgeDocument>())
            {
                string fkey = PathHelper.GetAssemblyNameWithoutFamily(doc.FullName);
                _secure.Add(fkey);
            }
        }

        /// <summary>
        /// Registers a new named link to the document.
        /// </summary>
        /// <param name="docName">Document absolut path.</param>
        private static void DoPin(string docName)
        {
            var docPath = PathHelper.GetAssemblyNameWithoutFamily(docName);
            if (!_pinned.ContainsKey(docPath))
                _pinned[docPath] = 0;

            // A path seen for the first time starts at zero, so the first pin gives a count of
            // one.
            ++_pinned[docPath];
        }

        /// <summary>
        /// Removes a named link from the document.
        /// </summary>
        /// <param name="docName">Document absolut path.</param>
        private static void UnPin(string docName)
        {
            var docPath = PathHelper.GetAssemblyNameWithoutFamily(docName);
            if (!_pinned.ContainsKey(docPath))
                _pinned[docPath] = 0;

            // An unknown path is decremented from zero to minus one, which IsPined then treats as
            // pinned.
            --_pinned[docPath];
        }

        /// <summary>
        /// Checks if at least one link is attached to the document.
        /// </summary>
        /// <param name="docName">Document absolut path.</param>
        /// <returns>True if document is linked and false otherwise.</returns>
        private static bool IsPined(string docName)
        {
            var table = _pinned;
            var docPath = PathHelper.GetAssemblyNameWithoutFamily(docName);
            // Any nonzero count, including a negative one, counts as pinned.
            return table.ContainsKey(docPath) && table[docPath] != 0;
        }

        /// <summary>
        /// Checks if document is open before the manager is started up.
        /// </summary>
        /// <param name="docName">Document absolut path.</param>
        /// <returns>True if document is open and false otherwise.</returns>
        public static bool IsSecure(string docName)
        {
            var docPath = PathHelper.GetAssemblyNameWithoutFamily(docName);
            return _secure.Contains(docPath);
        }

        /// <summary>
        /// Substitutes the name of the document if it was open before the manager is started up.
        /// </summary>
        /// <param name="oldName">Old document name.</param>
        /// <param name="newName">New document name.</param>
        public static void SubstitutePinedDocument(string oldName, string newName)
        {
            // Keeps the user's document protected after it has been renamed; unknown names are
            // ignored.
            if (IsSecure(oldName))
            {
                var oldPath = PathHelper.GetAssemblyNameWithoutFamily(oldName);
                _secure.Remove(oldPath);
                var newPath = PathHelper.GetAssemblyNameWithoutFamily(newName);
                _secure.Add(newPath);
            }
        }

        /// <summary>
        /// Search an Solid Edge Document from active Solid Edge Documents.
        /// </summary>
        /// <param name="docName">Document absolut path.</param>
        /// <returns>Returns the Solid Edge Document if it is loaded, null otherwise.</returns>
        private static SolidEdgeDocument GetSolidEdgeDocument(string docName)
        {
            lock (_locker)
            {
                foreach (var doc in _app.Documents.OfType<SolidEdgeDocument>())
                {
                    var docPath = PathHelper.GetAssemblyNameWithoutFamily(doc.FullName);
                    var path = PathHelper.GetAssemblyNameWithoutFamily(docName);

                    // Both sides drop the family member before comparing, so a family member
                    // resolves to its parent file.
                    if (String.Equals(docPath, path, StringComparison.OrdinalIgnoreCase))
                    {
                        return doc;
                    }
                }
            }
            return null;
        }

        /// <summary>
        /// Closes the document if it is not a part of the secure list and if it is not
        /// linked by third-party documents.
        /// </summary>
        /// <param name="docName">Document absolut path.</param>
        public static void UnloadSolidEdgeDocument(string docName)
        {
            if (String.IsNullOrEmpty(docName))
            {
                return;
            }

            var doc = GetSolidEdgeDocument(docName);
            // Documents the user already had open are never closed here.
            if (doc != null && !IsSecure(docName))
            {
                // Releases one pin; the document closes only when no pins remain, and without
                // saving.
                if (IsPined(docName))
                    UnPin(docName);

                if (!IsPined(docName))
                    doc.Close(false);
            }
        }

        /// <summary>
        /// Loads Solid Edge document into the application.
        /// </summary>
        /// <param name="docName">Document absolut path.</param>
        /// <param name="pinned">If true a named link will be raed to the document.</param>
        /// <param name="hidden">If true a hidden document will be opened.</param>
        /// <returns>Loaded Solid Edge Document.</returns>
        public static SolidEdgeDocument LoadSolidEdgeDocument(string docName, bool pinned = false, bool hidden = true, bool bReadOnly = false)
        {
            var doc = GetSolidEdgeDocument(docName);

            // A missing file returns the already open document, or null if none, and adds no pin.
            if (File.Exists(docName))
            {
                if (doc == null)
                {
                    string strDocNameWithOption = docName;
                    if (bReadOnly){
                        string delimiter = "\n";
                        long readOnlyValue = 1L;
                        // The read-only option is appended to the file name, separated by
                        // newlines.
                        strDocNameWithOption = docName + delimiter + "ReadOnlyAllLevels" + delimiter + readOnlyValue;
                    } 
                    doc = _app.Documents.Open(strDocNameWithOption, hidden ? OpenHiddenOption : OpenDefaultOption) as SolidEdgeDocument;
                }

                // Pinning is counted whether the document was opened now or was already open, but
                // secure documents are never pinned.
                if (pinned && !IsSecure(docName))
                    DoPin(docName);
            }

            return doc;
        }
        
        /// <summary>
        /// Gets the files temporary preserved in the temp directory.
        /// </summary>
        /// <param name="path">Temporary directory path.</param>
        /// <returns>Files of the temporary directory.</returns>
        public static IEnumerable<FileInfo> GetTempFiles(string path)
        {
            var directory = new DirectoryInfo(path);
            return directory.EnumerateFiles();
        }

        /// <summary>
        /// Closes SolidEdge documents without a permission to save changes.
        /// </summary>
        public static void CloseTempDocuments()
        {
            string tmpDirectory = PathHelper.GetTmpFolder();

            // Any document whose path begins with the temporary folder is closed without saving,
            // whatever its pin count.
            var docs = _app.Documents.OfType<SolidEdgeDocument>().Where(x => x.FullName.StartsWith(tmpDirectory)).ToList();

            if (docs.Any())
            {
                foreach (SolidEdgeDocument doc in docs)
                {
                    doc.Close(false);
                }
            }

            // Activates document which was active before compare with Child option command execution.
            try
            {
                // Reactivation runs after the closes so the last activated document is the one the
                // user had active.
                if (!string.IsNullOrEmpty(activeDocumentPath))
                {
                    var docsPage = _app.Documents.OfType<SolidEdgeDocument>();

                    if (docsPage.Any())
                    {
                        foreach (SolidEdgeDocument doc in docsPage)
                        {
                            if (String.Equals(PathHelper.GetAssemblyNameWithoutFamily(doc.FullName), activeDocumentPath, StringComparison.OrdinalIgnoreCase))
                            {
                                doc.Activate();
                                break;
                            }
                        }
                    }
                }
            }
            catch (Exception ex)
            {
                Logger.Error(ex);
            }
        }
            
        /// <summary>
        /// Deletes all temporary directories and files for comparing purpose.
        /// </summary>
        public static void CleanTmpFiles()
        {
            // Directories are deleted recursively first, then loose files; each failure is logged
            // and the rest still proceed.
            string[] dirs = Directory.EnumerateDirectories(PathHelper.GetTmpFolder()).ToArray();

            foreach (string tempDirPath in dirs)
            {
                try
                {
                    Directory.Delete(tempDirPath, true);
                }
                catch (Exception ex)
                {
                    Logger.Error(ex);
                }
            }

            foreach (var f in GetTempFiles(PathHelper.GetTmpFolder()))
            {
                try
                {
                    f.Delete();
                }
                catch (Exception ex)
                {
                    Logger.Error(ex);
                }
            }
        }

        public static string CreateCopy(string sourcePath)
        {
            // The extension is read after removing the family member, and chooses which document
            // type makes the copy.
            string ext = Path.GetExtension(PathHelper.GetAssemblyNameWithoutFamily(sourcePath)).ToLower();

            if (string.Compare(ext, AppConstants.PartDocumentExtension, true) == 0)
            {
                return SEPart.CreateCopy(sourcePath);
            }

            if (string.Compare(ext, AppConstants.SheetMetalDocumentExtension, true) == 0)
            {
                return SESheetMetal.CreateCopy(sourcePath);
            }

            if (string.Compare(ext, AppConstants.AssemblyDocumentExtension, true) == 0)
            {
                return SEAssembly.CreateCopy(sourcePath);
            }

            throw new InvalidDataException($"Unsupported extension in '{sourcePath}'.");
        }
    }
}
