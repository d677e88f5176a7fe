// Stands in for the CAD application (a host program): the object that CreateObject("SolidEdge.Application") makes.
// Nothing is shown; documents are files on disk (DocumentFile) opened into plain objects.
using System;
using System.Collections;
using System.Collections.Generic;
using System.IO;
using System.Linq;
using System.Runtime.InteropServices;
using SolidEdge.Framework.Interop;

namespace SolidEdge.StandIn
{
    [ComVisible(true)]
    [ProgId("SolidEdge.Application")]
    public class Application : SolidEdge.Framework.Interop.Application
    {
        private const int OpenHidden = 8;
        private readonly Dictionary<ApplicationGlobalConstants, object> _globals = new Dictionary<ApplicationGlobalConstants, object>
        {
            { ApplicationGlobalConstants.seApplicationGlobalDefaultUserLangID, 1033 },
            { ApplicationGlobalConstants.seApplicationGlobalOfflineMode, false }
        };
        private readonly DocumentList _documents;
        private Document _active;
        private int _mruSuspended;

        public Application()
        {
            _documents = new DocumentList(this);
            SolidEdgeTCE = new TeamCenter();
        }

        /// <summary>Where GetDefaultTemplatePath keeps the templates it makes.</summary>
        public static string TemplateFolder { get; set; } = Path.Combine(Path.GetTempPath(), "SolidEdgeStandIn", "Template");

        /// <summary>The files the next calls of GetOpenFileNameWithOptions answer (no dialog here); empty means cancelled.</summary>
        public Queue<string> OpenFileNames { get; } = new Queue<string>();

        public object ActiveDocument => _active;
        public bool DisplayAlerts { get; set; } = true;
        public bool Visible { get; set; }
        public bool ScreenUpdating { get; set; } = true;
        public bool DelayCompute { get; set; }
        /// <summary>
        /// This is always 0 here, as no window exists; the application gives the handle of its main
        /// window.
        /// </summary>
        public int hWnd => 0;
        public string RegistryPath => @"Software\Unigraphics Solutions\Solid Edge\Version " + InstallData.MajorVersion;
        public Documents Documents => _documents;
        public SolidEdgeTCE SolidEdgeTCE { get; }
        public object ActiveWindow => _active == null ? null : new Window(_active);
        internal IList<Document> Open => _documents.List;

        public void GetGlobalParameter(ApplicationGlobalConstants Parameter, ref object Value)
        {
            // A parameter that was never set gives null here; the application answers each
            // parameter with its current setting.
            _globals.TryGetValue(Parameter, out Value);
        }

        public void SetGlobalParameter(ApplicationGlobalConstants Parameter, object Value)
        {
            _globals[Parameter] = Value;
        }

        /// <summary>An empty document of the type, made in TemplateFolder the first time it is asked for.</summary>
        public string GetDefaultTemplatePath(DocumentTypeConstants DocType)
        {
            string kind = Document.KindOf(DocType);
            string path = Path.Combine(TemplateFolder, "Normal" + Document.ExtensionOf(kind));
            if (!File.Exists(path))
            {
                Directory.CreateDirectory(TemplateFolder);
                DocumentFile.Save(path, DocumentFile.New(kind));
            }
            return path;
        }

        /// <summary>
        /// This does nothing here, like EnableEventsForGivenAddIn; in the application they turn
        /// event delivery to the add-in with that CLSID off and on.
        /// </summary>
        public void DisableEventsForGivenAddIn(string bstrClsid)
        {
        }

        public void EnableEventsForGivenAddIn(string bstrClsid)
        {
        }

        public void SuspendMRU()
        {
            _mruSuspended++;
        }

        public void ResumeMRU()
        {
            _mruSuspended = Math.Max(0, _mruSuspended - 1);
        }

        public object GetOpenFileNameWithOptions(uint NumberOfFiles, out LinksUpdateOption LinksUpdate, out string PartNumber, out DocumentAccess Access, out NotifyOption Notify, out object CustomProperty, object Filter = null)
        {
            LinksUpdate = LinksUpdateOption.igNoLinksUpdate;
            PartNumber = string.Empty;
            Access = DocumentAccess.igReadWrite;
            Notify = NotifyOption.igNoNotify;
            CustomProperty = null;
            return OpenFileNames.Count > 0 ? OpenFileNames.Dequeue() : string.Empty;
        }

        public string GetDocNameFormulaForFile(string FileName)
        {
            return Path.GetFileName(FileName);
        }

        public MatTable GetMaterialTable()
        {
            return new MatTable();
        }

        public void Quit()
        {
            // Only the open documents are closed, without saving, and this object keeps working
            // afterwards; the application's process ends on Quit.
            foreach (var doc in _documents.List.ToList())
            {
                doc.Close(false);
            }
        }

        internal Document Find(string path)
        {
            return _documents.List.FirstOrDefault(x => string.Equals(x.FullName, path, StringComparison.OrdinalIgnoreCase));
        }

        /// <summary>The document's content as it stands now: from the open document, else from its file.</summary>
        internal DocumentData Read(string path)
        {
            path = Document.WithoutMember(path);
            var open = Find(path);
            return open != null ? open.Data : DocumentFile.Load(path);
        }

        internal Document Load(string path, bool hidden, bool readOnly)
        {
            string member = null;
            int bang = path.IndexOf(".asm!", StringComparison.OrdinalIgnoreCase);
            if (bang >= 0)
            {
                member = path.Substring(bang + 5);
                path = path.Substring(0, bang + 4);
            }
            var doc = Find(path);
            if (doc == null)
            {
                if (!File.Exists(path))
                {
                    throw new COMException($"The file '{path}' does not exist.", unchecked((int)0x80070002));
                }
                doc = Document.Create(this, DocumentFile.KindOf(path) ?? DocumentFile.Load(path).Kind, path, DocumentFile.Load(path), readOnly);
                _documents.List.Add(doc);
            }
            if (member != null && doc is AssemblyDocument asm)
            {
                asm.AssemblyFamilyMembers.ActivateMember(member);
            }
            if (!hidden)
            {
                _active = doc;
            }
            return doc;
        }

        internal Document Add(string kind, string template)
        {
            var data = string.IsNullOrEmpty(template) ? DocumentFile.New(kind) : DocumentFile.Copy(Read(template));
            var doc = Document.Create(this, kind, null, data, false);
            doc.Untitled = kind + (_documents.List.Count(x => x.Kind == kind) + 1);
            _documents.List.Add(doc);
            _active = doc;
            return doc;
        }

        internal void Activate(Document doc)
        {
            _active = doc;
        }

        internal void Closed(Document doc)
        {
            _documents.List.Remove(doc);
            if (_active == doc)
            {
                _active = _documents.List.LastOrDefault();
            }
        }

        private class DocumentList : Documents
        {
            private readonly Application _app;
            public readonly List<Document> List = new List<Document>();

            public DocumentList(Application app)
            {
                _app = app;
            }

            public int Count => List.Count;

            public object Item(object Index)
            {
                // An unknown name throws InvalidOperationException here and a bad index
                // ArgumentOutOfRangeException; the application fails with a COMException for both.
                return Index is string name ? (object)List.First(x => string.Equals(x.Name, name, StringComparison.OrdinalIgnoreCase) || string.Equals(x.FullName, name, StringComparison.OrdinalIgnoreCase))
                    : List[Convert.ToInt32(Index) - 1];
            }

            /// <summary>
            /// Filename may carry options after newlines ("path\nReadOnlyAllLevels\n1"); DocRelationAutoServer 8 opens
            /// it hidden (not made the active document).
            /// </summary>
            public SolidEdgeDocument Open(string Filename, object DocRelationAutoServer = null, object AltPath = null, object RecognizeFeaturesIfPartTemplate = null, object RevisionRuleOption = null, object StopFileOpenIfRevisionRuleNotApplicable = null)
            {
                // AltPath and the feature-recognition and revision-rule arguments are ignored
                // here, where the application uses them.
                var parts = Filename.Split('\n');
                bool readOnly = parts.Length > 2 && parts[1] == "ReadOnlyAllLevels" && parts[2] != "0";
                bool hidden = DocRelationAutoServer is int option && (option & OpenHidden) != 0;
                return _app.Load(parts[0], hidden, readOnly);
            }

            /// <summary>ProgID "SolidEdge.PartDocument", "SolidEdge.SheetMetalDocument", "SolidEdge.AssemblyDocument" or "SolidEdge.DraftDocument".</summary>
            public SolidEdgeDocument Add(object ProgID = null, object TemplateDoc = null)
            {
                string kind = ProgID is string id ? id.Replace("SolidEdge.", "").Replace("Document", "") : "Part";
                return _app.Add(kind, TemplateDoc as string);
            }

            public void Close()
            {
                foreach (var doc in List.ToList())
                {
                    doc.Close(false);
                }
            }

            public IEnumerator GetEnumerator()
            {
                return List.ToList().GetEnumerator();
            }
        }

        private class TeamCenter : SolidEdgeTCE
        {
            private bool _mode;

            public void GetTeamCenterMode(out bool bIsTeamCenterMode)
            {
                bIsTeamCenterMode = _mode;
            }

            public void SetTeamCenterMode(bool bTeamCenterMode)
            {
                _mode = bTeamCenterMode;
            }
        }
    }

    /// <summary>The window of the active document: fitting does nothing, SaveAsImage writes a real (blank) image.</summary>
    public class Window
    {
        private readonly Document _document;

        public Window(Document document)
        {
            _document = document;
        }

        public void FitEx(object FitOption)
        {
        }

        public void SaveAsImage(string Filename, object Width = null, object Height = null, object AltViewStyle = null, object Resolution = null, object ColorDepth = null, object ImageQuality = null, object Invert = null)
        {
            // Without a size the image is 640 by 480, sizes are clamped to 1 to 4000, and the view
            // style, resolution, colour and quality options are ignored; the application renders
            // the window with them.
            int width = Width == null ? 640 : Math.Max(1, Math.Min(4000, Convert.ToInt32(Width)));
            int height = Height == null ? 480 : Math.Max(1, Math.Min(4000, Convert.ToInt32(Height)));
            Export.Image(Filename, width, height);
        }
    }

    /// <summary>Version data of the installed application.</summary>
    [ComVisible(true)]
    [ProgId("SolidEdge.InstallData")]
    public class InstallData : SolidEdge.SEInstall.Interop.SEInstallData
    {
        public const int MajorVersion = 220;

        /// <summary>
        /// All of these are fixed values here; the real object reports the installed release.
        /// </summary>
        public string GetVersion() => $"{MajorVersion}.00.00.001";
        public string GetServicePackVersion() => "0";
        public int GetMajorVersion() => MajorVersion;
        public int GetMinorVersion() => 0;
        public int GetBuildNumber() => 1;
    }
}
