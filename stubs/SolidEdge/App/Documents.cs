// Stands in for the CAD system's documents: part, sheet metal, assembly and draft. Each is the content of its file
// (DocumentData) while open; Save/SaveAs write it back, SaveAs to another format writes that file (PDF, image, text).
using System;
using System.IO;
using System.Linq;
using System.Runtime.InteropServices;
using SolidEdge.Framework.Interop;
using SEPart = SolidEdge.Part.Interop;

namespace SolidEdge.StandIn
{
    public abstract class Document : SolidEdgeDocument
    {
        private readonly Application _app;
        private string _fullName;
        private bool _geometryChanged;

        protected Document(Application app, string fullName, DocumentData data, bool readOnly)
        {
            _app = app;
            _fullName = fullName;
            Data = data;
            ReadOnly = readOnly;
            Properties = new PropertySets(this);
            Variables = new VariableList(this);
        }

        internal static Document Create(Application app, string kind, string fullName, DocumentData data, bool readOnly)
        {
            data.Kind = kind;
            switch (kind)
            {
                case "Part": return new PartDocument(app, fullName, data, readOnly);
                case "SheetMetal": return new SheetMetalDocument(app, fullName, data, readOnly);
                case "Assembly": return new AssemblyDocument(app, fullName, data, readOnly);
                case "Draft": return new DraftDocument(app, fullName, data, readOnly);
                default: throw new COMException($"Unknown document kind '{kind}'.");
            }
        }

        internal static string KindOf(DocumentTypeConstants type)
        {
            switch (type)
            {
                case DocumentTypeConstants.igSheetMetalDocument: return "SheetMetal";
                case DocumentTypeConstants.igAssemblyDocument: return "Assembly";
                case DocumentTypeConstants.igDraftDocument: return "Draft";
                default: return "Part";
            }
        }

        internal static string ExtensionOf(string kind)
        {
            switch (kind)
            {
                case "SheetMetal": return ".psm";
                case "Assembly": return ".asm";
                case "Draft": return ".dft";
                default: return ".par";
            }
        }

        internal static string WithoutMember(string path)
        {
            int bang = path.IndexOf(".asm!", StringComparison.OrdinalIgnoreCase);
            return bang >= 0 ? path.Substring(0, bang + 4) : path;
        }

        internal DocumentData Data { get; }
        internal string Kind => Data.Kind;
        internal string Untitled { get; set; }
        internal Application App => _app;

        internal void Changed(bool geometry = false)
        {
            Dirty = true;
            _geometryChanged |= geometry;
        }

        public string FullName => _fullName ?? string.Empty;
        public string Name => _fullName == null ? Untitled : Path.GetFileName(_fullName);
        public abstract DocumentTypeConstants Type { get; }
        public SolidEdge.Framework.Interop.Application Application => _app;
        public object Properties { get; }
        public object Variables { get; }
        /// <summary>
        /// Always false in this stub, whereas Solid Edge reports true while the document is open
        /// for in-place editing inside an assembly.
        /// </summary>
        public bool InPlaceActivated => false;
        public bool Dirty { get; private set; }
        public bool ReadOnly { get; private set; }

        public void Activate()
        {
            _app.Activate(this);
        }

        public void Save()
        {
            if (_fullName == null)
            {
                throw new COMException("The document has no file name yet; use SaveAs.");
            }
            if (ReadOnly)
            {
                throw new COMException($"'{_fullName}' is open read-only.");
            }
            if (_geometryChanged)
            {
                Data.GeometricVersion++;
                _geometryChanged = false;
            }
            DocumentFile.Save(_fullName, Data);
            Dirty = false;
        }

        /// <summary>
        /// To a document file of the same kind: the file is copied with all its streams and the document goes on
        /// under the new name. To any other extension: that file is written (pdf, image, else text) and the
        /// document keeps its name.
        /// </summary>
        public void SaveAs(string NewName, object ReplaceExistingFile = null, object UseDefaults = null, object CreateCopy = null, object Format = null, object Revision = null, object ReadOnly = null, object NewName2 = null, object DocTemplate = null)
        {
            NewName = Path.GetFullPath(NewName);
            if (DocumentFile.KindOf(NewName) == null)
            {
                Export.Write(NewName, this);
                return;
            }
            if (_fullName != null && File.Exists(_fullName) && !string.Equals(Path.GetFullPath(_fullName), NewName, StringComparison.OrdinalIgnoreCase))
            {
                File.Copy(_fullName, NewName, true);
                File.SetAttributes(NewName, FileAttributes.Normal);
            }
            _fullName = NewName;
            this.ReadOnly = false;
            Save();
        }

        public void Close(object SaveChanges = null, object FileName = null, object RouteWorkbook = null)
        {
            if (SaveChanges is bool save && save && Dirty && !ReadOnly)
            {
                Save();
            }
            _app.Closed(this);
        }

        internal string[] Describe()
        {
            return new[] { Name, Kind + " document" };
        }
    }

    /// <summary>What part and sheet metal documents share.</summary>
    public abstract class ModelDocument : Document
    {
        protected ModelDocument(Application app, string fullName, DocumentData data, bool readOnly)
            : base(app, fullName, data, readOnly)
        {
            Models = new Models(this);
            Constructions = new Constructions(this);
            CoordinateSystems = new CoordinateSystems(this);
            UnitsOfMeasure = new UnitList(this);
            FaceStyles = new FaceStyles(this);
            FamilyMembers = new FamilyMembers(this);
        }

        public SolidEdge.Framework.Interop.Windows Windows => new Items(1);
        public SolidEdge.Framework.Interop.UnitsOfMeasure UnitsOfMeasure { get; }
        public SolidEdge.Framework.Interop.NamedViews NamedViews => new Items(0);
        public SEPart.RefPlanes RefPlanes => new Items(3);
        public SEPart.Models Models { get; }
        public SEPart.Sketchs Sketches => new Items(0);
        public SEPart.Constructions Constructions { get; }
        public SEPart.FamilyMembers FamilyMembers { get; }
        public SEPart.CoordinateSystems CoordinateSystems { get; }
        public object FaceStyles { get; }
        public int GeometricVersion => Data.GeometricVersion;
        /// <summary>
        /// Always null here, whereas Solid Edge returns the document's PMI collection.
        /// </summary>
        public SolidEdge.FrameworkSupport.Interop.PMI PMI => null;

        public SEPart.ModelingModeConstants ModelingMode
        {
            get => (SEPart.ModelingModeConstants)Data.ModelingMode;
            set { Data.ModelingMode = (int)value; Changed(); }
        }

        /// <summary>
        /// Both outputs are always null in this stub; Solid Edge fills them with the containing
        /// assembly document and occurrence while the document is in-place activated.
        /// </summary>
        public void GetContainerDocumentAndOccurrenceOfIPADoc(out object ContainerDocument, out object IPAOccurrence)
        {
            ContainerDocument = null;
            IPAOccurrence = null;
        }

        internal double Density => Data.Variables.FirstOrDefault(x => x.Name == "PhysicalProperties_Density")?.Value ?? 0;
    }

    public class PartDocument : ModelDocument, SEPart.PartDocument
    {
        public PartDocument(Application app, string fullName, DocumentData data, bool readOnly)
            : base(app, fullName, data, readOnly)
        {
        }

        public override DocumentTypeConstants Type => DocumentTypeConstants.igPartDocument;
    }

    public class SheetMetalDocument : ModelDocument, SEPart.SheetMetalDocument
    {
        public SheetMetalDocument(Application app, string fullName, DocumentData data, bool readOnly)
            : base(app, fullName, data, readOnly)
        {
        }

        public override DocumentTypeConstants Type => DocumentTypeConstants.igSheetMetalDocument;
    }
}
