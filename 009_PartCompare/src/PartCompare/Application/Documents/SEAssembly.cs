using PartCompare.Domain.Entities;
using PartCompare.Utils;
using SolidEdge.Assembly.Interop;
using System;
using System.Collections.Generic;
using SolidEdge.Part.Interop;
using System.Linq;
using PartCompare.Domain.Enumerations;
using System.IO;
using SolidEdge.Framework.Interop;
using SolidEdge.FrameworkSupport.Interop;

namespace PartCompare.Application.Documents
{
    /// <summary>
    /// The class extends the ISEDocument interface of the Domain library.
    /// </summary>
    public class SEAssembly : SEBaseDocument, ISEDocument
    {
        private static readonly Dictionary<string, string> _map = new Dictionary<string, string>(StringComparer.OrdinalIgnoreCase);
        private ISEDocument _core;

        /// <summary>
        /// Solid Edge Assembly Document.
        /// </summary>
        private AssemblyDocument _document { get => (AssemblyDocument)Document; }

        public SEAssembly(SolidEdgeDocument document) : base(document) { }

        #region ISEDocument implementation

        /// <summary>
        /// The collection of coordinate systems that a document contains.
        /// </summary>
        public SolidEdge.Part.Interop.CoordinateSystems CoordinateSystems { get => _document.CoordinateSystems; }

        /// <summary>
        /// The collection of color settings for use each face in a variety of rendering environments. 
        /// </summary>
        public FaceStyles FaceStyles { get => GetCore().FaceStyles; }

        /// <summary>
        /// The collection of stored named view orientations for a document. 
        /// </summary>
        public NamedViews NamedViews { get => _document.NamedViews; }

        /// <summary>
        /// PMIs of the document.
        /// </summary>
        public PMI PMI { get => null; }

        /// <summary>
        /// The collection of reference planes in a document. 
        /// Not accessible via the assemblt document of Solid Edge.
        /// </summary>
        public RefPlanes RefPlanes { get => null; }

        /// <summary>
        /// The collection of Sketch objects in a document. 
        /// Not accessible via the assemblt document of Solid Edge.
        /// </summary>
        public Sketchs Sketches { get => null; }

        /// <summary>
        /// Returns a reference to the document's custom properties collection.
        /// </summary>
        public dynamic Properties { get => _document.Properties; }

        /// <summary>
        /// Returns a reference to the document's UOM units of measure information.
        /// </summary>
        public UnitsOfMeasure UnitsOfMeasure { get => _document.UnitsOfMeasure; }

        /// <summary>
        /// Returns a reference to the document's Variables collection.
        /// </summary>
        public Variables Variables { get => _document.Variables as Variables; }

        /// <summary>
        /// Returns a reference to the document's Windows collection.
        /// </summary>
        public Windows Windows { get => _document.Windows; }

        /// <summary>
        /// The physical properties of the assembly document.
        /// </summary>
        public override SolidEdge.Assembly.Interop.PhysicalProperties PhysicalProperties { get => _document.PhysicalProperties; }

        /// <summary>
        /// The collection of Model objects contained within the document. 
        /// The actual list of models depend on the current level of environment activation (if any).
        /// </summary>
        public Models Models { get => GetCore().Models; }

        /// <summary>
        /// The construction elements of a document which includes planes and sketches.
        /// </summary>
        public Constructions Constructions { get => GetCore().Constructions; }

        /// <summary>
        /// Tells whether a document has any geometry (bodies or children) or is empty.
        /// </summary>
        public bool HasGeometry { get => _document.Occurrences.Count > 0 || _document.AssemblyBodies.Count > 0; }

        /// <summary>
        /// Returns / sets Solid Edge modeling mode (synchronous or ordered modeling).
        /// </summary>
        public ModelingModeConstants ModelingMode
        {
            get => GetCore().ModelingMode;
            set => GetCore().ModelingMode = value;
        }

        #endregion

        /// <summary>
        /// Get name for the assembly document to save, which should be located in temporary directory.
        /// </summary>
        /// <returns></returns>
        public static string GetTmpDocName()
        {
            var tmpFilename = PathHelper.GetUniqueFilename();
            return GetTmpDocName(tmpFilename, tmpFilename);
        }

        /// <summary>
        /// Get name for the assembly document to save in temporary directory.
        /// </summary>
        /// <param name="fileName"></param>
        /// <param name="subDirectory"></param>
        /// <returns></returns>
        public static string GetTmpDocName(string fileName, string subDirectory = null)
        {
            var documentExtension = AppConstants.AssemblyDocumentExtension;
            var tmpFolder = PathHelper.GetTmpFolder();

            // With a subdirectory, the folder is created on demand; GetTmpDocName() uses one
            // unique name for both, so each copy gets its own folder and its parts cannot clash
            // with another copy's.
            if (!string.IsNullOrEmpty(subDirectory))
            {
                tmpFolder = Path.Combine(tmpFolder, subDirectory);

                if (!Directory.Exists(tmpFolder))
                {
                    Directory.CreateDirectory(tmpFolder);
                }
            }

            return Path.Combine(tmpFolder, $"{fileName}{documentExtension}");
        }

        /// <summary>
        /// Copy assembly's parts to temporary directory.
        /// </summary>
        /// <param name="srcAsmPath"></param>
        /// <param name="tmpAsmPath"></param>
        public static void CopyAssembliesParts(string srcAsmPath, string tmpAsmPath)
        {
            var srcAsm = DocumentManager.LoadSolidEdgeDocument(srcAsmPath, pinned: false,
                hidden: true, bReadOnly: true) as AssemblyDocument;

            try
            {
                // Distinct drops files that occur more than once in the tree, since
                // GetAssemblyFiles yields one path per part and a sub-assembly may be used in
                // several places.
                var files = GetAssemblyFiles(srcAsm).Distinct();

                foreach (var filePath in files)
                {
                    // A single missing reference fails the whole copy with InvalidDataException,
                    // which FillFamilyMember turns into a null member.
                    if (!File.Exists(filePath))
                    {
                        throw new InvalidDataException("The references of assembly to the occurrence files are missed.");
                    }

                    // Family members are saved under a name that includes the member; the folder
                    // is taken from the path with the family part removed, so all referenced files
                    // land next to the copy that references them by file name.
                    var tmpFolder = Path.GetDirectoryName(PathHelper.GetAssemblyNameWithoutFamily(tmpAsmPath));
                    var filename = Path.GetFileName(filePath);
                    var path = Path.Combine(tmpFolder, filename);

                    try
                    {
                        // Files with the same name overwrite each other in the flat target folder;
                        // a file that cannot be copied, for example because it is locked, is only
                        // logged and the copy goes on.
                        File.Copy(filePath, path, true);
                    }
                    catch (IOException ex)
                    {
                        Logger.Warning($"Initial file of assembly {filePath} cannot be copied, reason: {(ex.Message)}.");
                    }
                }
            }
            finally
            {
                // The source assembly is unloaded even when a reference is missing, so it is not
                // left open hidden and read-only.
                DocumentManager.UnloadSolidEdgeDocument(srcAsm.FullName);
            }
        }

        /// <summary>
        /// Generate tree of assemblies structure.
        /// </summary>
        /// <param name="tree"></param>
        /// <param name="assembly"></param>
        /// <param name="parentName"></param>
        public void GenerateTree(Dictionary<string, string> tree, AssemblyDocument assembly = null, string parentName = "")
        {
            if (assembly == null)
            {
                assembly = _document;
            }

            foreach (var part in assembly.Parts)
            {
                if (File.Exists(part.PartFileName))
                {
                    if (part.PartDocument != null)
                    {
                        // Node names build a path from the delimiter and part names, such as
                        // delimiter plus "Sub" plus delimiter plus "Bolt"; a duplicate path makes
                        // Dictionary.Add throw.
                        string nodeName = $"{parentName}{AppConstants.AssemblyTreeDelimiter}{part.Name}";

                        // Only part and sheet metal files become leaves; sub-assemblies are walked
                        // and other document types are left out.
                        if (part.PartDocument is PartDocument || part.PartDocument is SheetMetalDocument)
                        {
                            tree.Add(nodeName, part.PartDocument.FullName);
                            continue;
                        }

                        if (part.PartDocument is AssemblyDocument)
                        {
                            GenerateTree(tree, part.PartDocument as AssemblyDocument, nodeName);
                        }
                    }
                }
            }
        }

        /// <summary>
        /// Getting path list to all assemblies occurrences used by the <paramref name="assembly"/>
        /// using the recurecive run throw parts collection.
        /// NOTE: <paramref name="assembly"/> should be opened.
        /// </summary>
        /// <param name="assembly">An opened instance of AssemblyDocument.</param>
        /// <returns>List of assemblies occurrences used by the referenced assembly.</returns>
        private static IEnumerable<string> GetAssemblyFiles(AssemblyDocument assembly)
        {
            foreach (var part in assembly.Parts)
            {
                if (File.Exists(part.PartFileName))
                {
                    if (part.PartDocument is AssemblyDocument)
                    {
                        foreach (var filePath in GetAssemblyFiles(part.PartDocument as AssemblyDocument))
                        {
                            yield return filePath;
                        }
                    }

                    // Sub-assembly contents are yielded before the sub-assembly file itself, and
                    // parts whose file does not exist are skipped silently here.
                    yield return (string)part.PartDocument.FullName;
                }
            }
        }

        /// <summary>
        /// Create temporary copy of the assembly.
        /// </summary>
        /// <param name="srcAsmPath">Source assembly path.</param>
        /// <returns></returns>
        public static string CreateCopy(string srcAsmPath)
        {
            var asmPath = PathHelper.GetAssemblyNameWithoutFamily(srcAsmPath);                    
            var tmpAsmPath = GetTmpDocName();
            CopyAssembliesParts(asmPath, tmpAsmPath);

            // The assembly file is copied after its parts, and this copy throws if the unique
            // temporary name already exists.
            File.Copy(asmPath, tmpAsmPath);
            return tmpAsmPath;
        }

        /// <summary>
        /// Verify assembly has subconstructions.
        /// </summary>
        /// <param name="assembly"></param>
        /// <returns></returns>
        private static bool HasSubConstructions(AssemblyDocument assembly)
        {
            try
            {
                foreach (var part in assembly.Parts)
                {
                    if (File.Exists(part.PartFileName) && part.PartDocument != null)
                    {
                        if (part.PartDocument is PartDocument || part.PartDocument is SheetMetalDocument)
                        {
                            // Errors while walking the tree are logged and reported as no
                            // subconstructions.
                            if (part.PartDocument.Constructions.Count > 0)
                            {
                                return true;
                            }

                            continue;
                        }

                        if (part.PartDocument is AssemblyDocument)
                        {
                            if (HasSubConstructions(part.PartDocument as AssemblyDocument))
                            {
                                return true;
                            }
                        }
                        else
                        {
                            Logger.Debug("The assembly contains unsupported node type.");
                        }
                    }
                }
            }
            catch (Exception ex)
            {
                Logger.Error(ex);
            }

            return false;
        }

        private void SEAssembly_BeforeClose()
        {
            // The core file is unloaded only if this wrapper created or loaded a core and the map
            // still knows the assembly; without a core there is nothing of this instance to
            // release.
            if (_document != null && _core != null && _map.ContainsKey(_document.FullName))
            {
                DocumentManager.UnloadSolidEdgeDocument(_map[_document.FullName]);
            }
        }

        /// <summary>
        /// Get core of the assembly.
        /// </summary>
        /// <returns></returns>
        private ISEDocument GetCore()
        {
            // The hidden part copy is built once per assembly path and reused: the static map keys
            // the assembly's full name (case-insensitive) to the saved core file, so a second
            // wrapper of the same assembly loads that file instead of copying the geometry again.
            if (_core == null)
            {
                var docFactory = new DocumentFactory(_document.Application, DocumentType.PartDocument);

                if (!_map.ContainsKey(FullName))
                {
                    _core = docFactory.CreateDocument(pinned: false);

                    // An assembly without occurrences or bodies gets an empty core, but its path
                    // is still recorded so that Commit can later add it as the single occurrence.
                    if (this.HasGeometry)
                    {
                        // The core is saved right after the copy so that the path recorded in the
                        // map points to a file that already holds the geometry when another
                        // wrapper loads it.
                        _core.AddCopiedPartEx(FullName, null, true, true);
                        _core.Save();
                    }

                    _map[FullName] = _core.FullName;
                }
                else
                {
                    _core = docFactory.LoadDocument(_map[FullName], pinned: false);
                }
                
            }

            return _core;
        }

        /// <summary>
        /// Parse family members.
        /// </summary>
        /// <returns></returns>
        protected override IEnumerable<SEFamilyMember> GetFamilyMembers()
        {
            if (_document.IsFileFamilyByDocument)
            {
                try
                {
                    // The query is deferred, so errors while enumerating the members occur at the
                    // caller, outside this catch.
                    return _document.AssemblyFamilyMembers.OfType<AssemblyFamilyMember>().Select(x => new SEFamilyMember(x.MemberName));
                }
                catch (Exception ex)
                {
                    Logger.Error(ex);
                }
            }

            return null;
        }

        public override SEFamilyMember GetFamilyMember(string name)
        {
            var member = _document.AssemblyFamilyMembers.OfType<AssemblyFamilyMember>().FirstOrDefault(x => x.MemberName == name);

            if (member == null)
            {
                return null;
            }

            return FillFamilyMember(member);
        }

        /// <summary>
        /// Determines that all parts of an assembly have raferonces to real files without any exceptions.
        /// </summary>
        /// <param name="assembly"></param>
        /// <returns></returns>
        public bool IsAssemblyContainsAllFiles(AssemblyDocument assembly = null)
        {
            if (assembly == null)
            {
                assembly = _document;
            }

            foreach (var part in assembly.Parts)
            {
                // Unlike GenerateTree, one missing file anywhere in the tree makes the whole
                // result false.
                if (!File.Exists(part.PartFileName))
                {
                    return false;
                }

                if (part.PartDocument is AssemblyDocument)
                {
                    if (!IsAssemblyContainsAllFiles(part.PartDocument as AssemblyDocument))
                    {
                        return false;
                    }
                }
            }

            return true;
        }

        /// <summary>
        /// Create formily member.
        /// </summary>
        /// <param name="member"></param>
        /// <returns></returns>
        private SEFamilyMember FillFamilyMember(AssemblyFamilyMember member)
        {
            string memberDocPath;

            var packedFolder = PathHelper.GetUniqueFilename();

            var targetMemberDocPath = GetTmpDocName(member.MemberName, subDirectory: packedFolder);
            string activeMember = "";
                       
            try
            {
                // The member is activated only if it differs from the current one; the previous
                // member is remembered, and restored in finally, only when
                // DocumentManager.IsSecure holds for the document.
                if (!String.Equals(_document.AssemblyFamilyMembers.ActiveMember, member.MemberName, StringComparison.OrdinalIgnoreCase))
                {
                    if (DocumentManager.IsSecure(_document.FullName))
                    {
                        activeMember = _document.AssemblyFamilyMembers.ActiveMember;
                    }

                    _document.AssemblyFamilyMembers.ActivateMember(member.MemberName);
                }

                // A member file already present is reused, though the folder name comes from a
                // fresh unique name.
                if (!File.Exists(targetMemberDocPath))
                {
                    _document.AssemblyFamilyMembers.SaveMember(member.MemberName, targetMemberDocPath);
                }

                try
                {
                    CopyAssembliesParts(_document.FullName, targetMemberDocPath);
                }
                catch (InvalidDataException)
                {
                    return null;
                }

                memberDocPath = targetMemberDocPath;
            }
            finally
            {
                try
                {
                    if (!string.IsNullOrEmpty(activeMember))
                    {
                        _document.AssemblyFamilyMembers.ActivateMember(activeMember);
                    }

                }
                catch { }


            }

            return new SEFamilyMember(member, memberDocPath);
        }

        /// <summary>
        /// Adds a body to the current document.
        /// </summary>
        /// <param name="name"></param>
        public void AddBody(string name)
        {
            GetCore().AddBody(name);
        }

        /// <summary>
        /// Adds a body to the current document.
        /// </summary>
        /// <param name="tag"></param>
        public void AddBodyByTag(int tag)
        {
            GetCore().AddBodyByTag(tag);
        }

        /// <summary>
        /// Add copied part to document.
        /// </summary>
        /// <param name="FileName"></param>
        /// <param name="CoordinateSystem"></param>
        /// <param name="MergeIntoSingleBody"></param>
        /// <param name="DeleteVoids"></param>
        /// <returns></returns>
        public SolidEdge.Part.Interop.Model AddCopiedPartEx(string FileName, SolidEdge.Part.Interop.CoordinateSystem CoordinateSystem = null,
            bool MergeIntoSingleBody = false, bool DeleteVoids = false)
        {
            return GetCore().AddCopiedPartEx(FileName, CoordinateSystem, MergeIntoSingleBody, DeleteVoids);
        }

        /// <summary>
        /// Create coordinate system of document by matrix.
        /// </summary>
        /// <param name="matrix"></param>
        /// <returns></returns>
        public SolidEdge.Part.Interop.CoordinateSystem AddCSByMatrix(Array matrix)
        {
            return GetCore().CoordinateSystems.AddByMatrix(ref matrix);
        }

        /// <summary>
        /// Add models from model document to top level of assembly structure.
        /// Has effect only for blank assemblies.
        /// Has to save document after calling.
        /// </summary>
        public override void Commit()
        {
            // Commit works only on an assembly that was empty or already holds exactly the core as
            // its one occurrence, so calling it twice is allowed while any other content raises an
            // exception.
            if (_document.Occurrences.Count == 0)
            {
                // GetCore builds the core here if no geometry or model access has built it yet.
                var occurrence = _document.Occurrences.AddByFilename(GetCore().FullName);

                occurrence.Name = AppConstants.CombinedModelsName;
                _document.UpdateDocument();
            }
            else if (_document.Occurrences.Count != 1 || _document.Occurrences.Item(1).OccurrenceFileName != _core.FullName)
            {
                throw new InvalidOperationException("The 'Commit' operation can not be performed for initialy not empty Assembly.");
            }
            
            // Saving here goes through the override, so the core is saved before the assembly that
            // references it.
            Save();
        }

        /// <summary>
        /// Save the core
        /// </summary>
        public override void Save()
        {
            // The core is saved, closed and disposed before the assembly in Save, Close and
            // Dispose, and only if it was ever built; GetCore builds it lazily.
            if (_core != null)
            {
                _core.Save();
            }

            base.Save();
        }

        /// <summary>
        /// Close the core.
        /// </summary>
        /// <param name="SaveChanges"></param>
        public override void Close(object SaveChanges)
        {
            if (_core != null)
            {
                _core.Close(SaveChanges);
            }
            
            base.Close(SaveChanges);
        }
     
        /// <summary>
        /// Dispose the core.
        /// </summary>
        public override void Dispose()
        {
            if (_core != null)
            {
                _core.Dispose();
            }

            base.Dispose();
        }
    }
}
