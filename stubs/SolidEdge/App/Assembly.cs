// Stands in for the CAD system's assembly documents: occurrences of part and assembly files placed by a matrix,
// assembly family members, and the mass properties of all parts in place.
using System;
using System.Collections;
using System.Collections.Generic;
using System.IO;
using System.Linq;
using SolidEdge.Assembly.Interop;
using SolidEdge.Framework.Interop;
using SEPart = SolidEdge.Part.Interop;

namespace SolidEdge.StandIn
{
    public class AssemblyDocument : Document, SolidEdge.Assembly.Interop.AssemblyDocument
    {
        public AssemblyDocument(Application app, string fullName, DocumentData data, bool readOnly)
            : base(app, fullName, data, readOnly)
        {
            CoordinateSystems = new CoordinateSystems(this);
            UnitsOfMeasure = new UnitList(this);
            Occurrences = new OccurrenceList(this);
            AssemblyFamilyMembers = new FamilyMemberList(this);
            PhysicalProperties = new AssemblyPhysicalProperties(this);
        }

        /// <summary>A linked file: as written when it exists, else the file of that name next to the assembly.</summary>
        internal static string Resolve(string assemblyPath, string fileName)
        {
            if (Path.IsPathRooted(fileName) && File.Exists(fileName))
            {
                return fileName;
            }
            return Path.Combine(Path.GetDirectoryName(assemblyPath) ?? "", Path.GetFileName(fileName.Replace('\\', Path.DirectorySeparatorChar)));
        }

        public override DocumentTypeConstants Type => DocumentTypeConstants.igAssemblyDocument;
        public SolidEdge.Framework.Interop.UnitsOfMeasure UnitsOfMeasure { get; }
        /// <summary>
        /// Windows always counts one window whose only item is null, and NamedViews and
        /// AssemblyBodies always count none, whatever the document holds. Solid Edge lists the
        /// document's actual window, view and body objects.
        /// </summary>
        public SolidEdge.Framework.Interop.Windows Windows => new Items(1);
        public NamedViews NamedViews => new Items(0);
        public SEPart.CoordinateSystems CoordinateSystems { get; }
        public PhysicalProperties PhysicalProperties { get; }
        public Occurrences Occurrences { get; }
        public AssemblyBodies AssemblyBodies => new Items(0);
        public bool IsFileFamilyByDocument => Data.FamilyMembers.Count > 0;
        public AssemblyFamilyMembers AssemblyFamilyMembers { get; }

        public IEnumerable<dynamic> Parts => Data.Occurrences.Select(x => new PartOccurrence(this, x)).ToList();

        /// <summary>
        /// Does nothing in this stub, whereas Solid Edge's UpdateDocument recomputes the assembly.
        /// Occurrences and properties here are read straight from the document data on each call.
        /// </summary>
        public void UpdateDocument()
        {
        }

        /// <summary>
        /// Always gives null for both outputs, whatever document is open, even where Solid Edge
        /// would report a containing document and occurrence.
        /// </summary>
        public void GetContainerDocumentAndOccurrenceOfIPADoc(out object ContainerDocument, out object IPAOccurrence)
        {
            ContainerDocument = null;
            IPAOccurrence = null;
        }
    }

    /// <summary>An occurrence as the parts of an assembly list it.</summary>
    public class PartOccurrence : Occurrence
    {
        private readonly AssemblyDocument _assembly;
        private readonly OccurrenceData _data;

        public PartOccurrence(AssemblyDocument assembly, OccurrenceData data)
        {
            _assembly = assembly;
            _data = data;
        }

        public string Name
        {
            get => _data.Name;
            set { _data.Name = value; _assembly.Changed(); }
        }

        public string OccurrenceFileName => AssemblyDocument.Resolve(_assembly.FullName, _data.FileName);
        public string PartFileName => OccurrenceFileName;

        /// <summary>The document of the occurrence, opened hidden; null when its file is missing.</summary>
        public object OccurrenceDocument => File.Exists(OccurrenceFileName) ? _assembly.App.Load(OccurrenceFileName, true, false) : null;
        public object PartDocument => OccurrenceDocument;

        public void GetMatrix(ref double[] Matrix)
        {
            Matrix = (double[])_data.Matrix.Clone();
        }
    }

    public class OccurrenceList : Occurrences
    {
        private readonly AssemblyDocument _assembly;

        public OccurrenceList(AssemblyDocument assembly)
        {
            _assembly = assembly;
        }

        private List<PartOccurrence> All => _assembly.Data.Occurrences.Select(x => new PartOccurrence(_assembly, x)).ToList();
        public int Count => _assembly.Data.Occurrences.Count;
        public Occurrence Item(object Index) => StandIn.Index.Find(All, Index, x => x.Name);
        public IEnumerator GetEnumerator() => All.GetEnumerator();

        /// <summary>Matrix: 16 values placing the file (identity when left out).</summary>
        public Occurrence AddByFilename(string OccurrenceFileName, object Matrix = null)
        {
            string name = Path.GetFileNameWithoutExtension(OccurrenceFileName);
            var data = new OccurrenceData
            {
                Name = name + ":" + (_assembly.Data.Occurrences.Count(x => x.Name.StartsWith(name + ":")) + 1),
                FileName = Path.GetFullPath(OccurrenceFileName),
                Matrix = Matrix is Array m ? m.Cast<object>().Select(Convert.ToDouble).ToArray() : Shape.Identity()
            };
            _assembly.Data.Occurrences.Add(data);
            _assembly.Changed(true);
            return new PartOccurrence(_assembly, data);
        }
    }

    public class FamilyMemberList : AssemblyFamilyMembers
    {
        private readonly AssemblyDocument _assembly;

        public FamilyMemberList(AssemblyDocument assembly)
        {
            _assembly = assembly;
        }

        public string ActiveMember => _assembly.Data.ActiveMember;
        public IEnumerator GetEnumerator() => _assembly.Data.FamilyMembers.Select(x => new FamilyMemberName(x)).ToList().GetEnumerator();

        /// <summary>
        /// Only records the active member's name. Nothing about the occurrences changes, unlike
        /// activating a member in Solid Edge, which updates the assembly to that member.
        /// </summary>
        public void ActivateMember(string MemberName)
        {
            _assembly.Data.ActiveMember = StandIn.Index.Find(_assembly.Data.FamilyMembers, MemberName, x => x);
        }

        /// <summary>Writes the member as an assembly of its own.</summary>
        public void SaveMember(string MemberName, string FileName)
        {
            var data = DocumentFile.Copy(_assembly.Data);
            data.FamilyMembers.Clear();
            data.ActiveMember = StandIn.Index.Find(_assembly.Data.FamilyMembers, MemberName, x => x);
            foreach (var occurrence in data.Occurrences)
            {
                occurrence.FileName = AssemblyDocument.Resolve(_assembly.FullName, occurrence.FileName);
            }
            DocumentFile.Save(FileName, data);
        }
    }

    public class FamilyMemberName : AssemblyFamilyMember
    {
        public FamilyMemberName(string name)
        {
            MemberName = name;
        }

        public string MemberName { get; }
    }

    public class AssemblyPhysicalProperties : PhysicalProperties
    {
        private readonly AssemblyDocument _assembly;

        public AssemblyPhysicalProperties(AssemblyDocument assembly)
        {
            _assembly = assembly;
        }

        public bool IsUpToDate { get; private set; }

        /// <summary>
        /// Only marks the properties as up to date, unlike Solid Edge's Update, which recomputes
        /// them. The values below are worked out afresh on each call anyway.
        /// </summary>
        public void Update()
        {
            IsUpToDate = true;
        }

        /// <summary>All parts in place at their densities, in the coordinates of the coordinate system.</summary>
        public void GetAsmPhysicalPropsRelativeToCoordSystem(object CoordinateSystem, out double Mass, out double Volume, out double Area, ref Array CenterOfGravity, ref Array CenterOfVolume, ref Array GlobalMomentsOfInertia, ref Array PrincipalMomentsOfInertia, ref Array PrincipalAxis1, ref Array PrincipalAxis2, ref Array PrincipalAxis3, ref Array RadiiOfGyration, out bool FullyUpToDateWrtOccurrences, out bool AlignedToStructure)
        {
            var frame = (CoordinateSystem as CoordinateSystem)?.Data.Matrix ?? Shape.Identity();
            var bodies = Copies.Of(_assembly.App, _assembly.FullName, Inverse(frame));
            var boxes = bodies.SelectMany(x => x.Boxes).ToList();
            var densities = bodies.SelectMany(x => x.Boxes.Select(b => x.Density)).ToList();
            Volume = Shape.Volume(boxes);
            Area = bodies.Sum(x => Shape.Area(x.Boxes));
            Shape.MassProperties(boxes, densities, out Mass, out double[] center, out double[] global, out double[] principal, out double[] axes, out double[] radii);
            CenterOfGravity = center;
            CenterOfVolume = (double[])center.Clone();
            GlobalMomentsOfInertia = global;
            PrincipalMomentsOfInertia = principal;
            PrincipalAxis1 = axes.Take(3).ToArray();
            PrincipalAxis2 = axes.Skip(3).Take(3).ToArray();
            PrincipalAxis3 = axes.Skip(6).ToArray();
            RadiiOfGyration = radii;
            FullyUpToDateWrtOccurrences = IsUpToDate;
            AlignedToStructure = false;
        }

        /// <summary>Of a turn and move: the turn transposed, the move turned back.</summary>
        private static double[] Inverse(double[] m)
        {
            var r = Shape.Identity();
            for (int i = 0; i < 3; i++)
            {
                for (int j = 0; j < 3; j++)
                {
                    r[i * 4 + j] = m[j * 4 + i];
                }
            }
            for (int j = 0; j < 3; j++)
            {
                r[12 + j] = -(m[12] * r[j] + m[13] * r[4 + j] + m[14] * r[8 + j]);
            }
            return r;
        }
    }
}
