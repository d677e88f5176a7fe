/*
 * SEPart and SESheetMetal expose the same modelling members over part and sheet metal documents,
 * casting the wrapped document on each access. Both forward body creation, copied parts and matrix
 * coordinate systems to the document's Models and CoordinateSystems, and supply family members to
 * the base lookup. CreateCopy copies a source file to a uniquely named file in the temp folder
 * with the matching extension, which the base class reports as a temporary document. The two
 * differ in how HasGeometry counts models.
 */
using PartCompare.Domain.Entities;
using PartCompare.Utils;
using SolidEdge.Framework.Interop;
using SolidEdge.Part.Interop;
using System;
using System.Collections.Generic;
using System.IO;
using System.Linq;

namespace PartCompare.Application.Documents
{
    public class SEPart : SEBaseDocument, ISEDocument
    {
        public SEPart(SolidEdgeDocument document) : base(document) { }
        /// <summary>
        /// Cast on every access, so it throws if the wrapped document is not a part document.
        /// </summary>
        private PartDocument _document => (PartDocument)Document;
        /// <summary>
        /// The as cast yields null instead of throwing when the returned collection is not
        /// FaceStyles.
        /// </summary>
        public FaceStyles FaceStyles => _document.FaceStyles as FaceStyles;
        public Models Models => _document.Models;
        public object Properties => _document.Properties;
        public Constructions Constructions => _document.Constructions;
        public UnitsOfMeasure UnitsOfMeasure => _document.UnitsOfMeasure;
        public CoordinateSystems CoordinateSystems => _document.CoordinateSystems;
        public SolidEdge.FrameworkSupport.Interop.PMI PMI => _document.PMI;
        public Sketchs Sketches => _document.Sketches;
        public Windows Windows => _document.Windows;
        public NamedViews NamedViews => _document.NamedViews;
        /// <summary>
        /// Read through the base document, not the part cast.
        /// </summary>
        public Variables Variables => Document.Variables as Variables;
        public SolidEdge.Part.Interop.RefPlanes RefPlanes => _document.RefPlanes;
        /// <summary>
        /// True only when at least one model has an active body; null or empty Models gives false.
        /// Example: three models with one active body counts 1 and returns true.
        /// </summary>
        public bool HasGeometry
        {
            get
            {
                var count = 0;
                if (Models?.Count > 0)
                    foreach (Model model in Models)
                    {
                        if (model.IsBodyActive)
                            count++;
                    }
                return count > 0;
            }
        }
        /// <summary>
        /// Only builds the path from the temp folder, a unique name and the part extension; no file
        /// is created.
        /// </summary>
        public static string GetTmpDocName()
        {
            return Path.Combine(PathHelper.GetTmpFolder(), $"{PathHelper.GetUniqueFilename()}{AppConstants.PartDocumentExtension}");
        }

        public ModelingModeConstants ModelingMode
        {
            get
            {
                return _document.ModelingMode;
            }
            set
            {
                _document.ModelingMode = value;
            }
        }

        public void AddBody(string name)
        {
            _document.Models.AddBody(AddBodyTypeConstants.igPartType, name);
        }
        public void AddBodyByTag(int tag)
        {
            _document.Models.AddBodyByTag(tag);
        }
        public Model AddCopiedPartEx(string FileName, CoordinateSystem CoordinateSystem = null, bool MergeIntoSingleBody = false, bool DeleteVoids = false)
        {
            // Named arguments pass the defaults through: no coordinate system, no merge into a
            // single body, voids kept.
            return _document.Models.AddCopiedPartEx(FileName, CoordinateSystem: CoordinateSystem, MergeIntoSingleBody: MergeIntoSingleBody, DeleteVoids: DeleteVoids);
        }
        public CoordinateSystem AddCSByMatrix(Array matrix)
        {
            // The by-ref parameter lets the interop call replace the local array without touching
            // the caller's variable.
            return _document.CoordinateSystems.AddByMatrix(ref matrix);
        }

        /// <summary>
        /// Deferred, so the document's family members are read only when the sequence is
        /// enumerated.
        /// </summary>
        protected override IEnumerable<SEFamilyMember> GetFamilyMembers()
        {
            return _document.FamilyMembers.OfType<FamilyMember>()
                .Select(x => new SEFamilyMember(x));
        }
        static internal string CreateCopy(string sourcePath)
        {
            var path = GetTmpDocName();
            // File.Copy without overwrite throws if the generated path already exists.
            System.IO.File.Copy(sourcePath, path);
            return path;
        }

    }
    /// <summary>
    /// Same members as SEPart over a sheet metal document, with the sheet metal extension for temp
    /// copies.
    /// </summary>
    public class SESheetMetal : SEBaseDocument, ISEDocument
    {
        public SESheetMetal(SolidEdgeDocument document) : base(document)
        { }
        /// <summary>
        /// Throws on access if the wrapped document is not a sheet metal document.
        /// </summary>
        private SheetMetalDocument _document => (SheetMetalDocument)Document;
        public FaceStyles FaceStyles => _document.FaceStyles as FaceStyles;
        public Models Models => _document.Models;
        public object Properties => _document.Properties;
        public Constructions Constructions => _document.Constructions;
        public UnitsOfMeasure UnitsOfMeasure => _document.UnitsOfMeasure;
        public CoordinateSystems CoordinateSystems => _document.CoordinateSystems;
        public SolidEdge.FrameworkSupport.Interop.PMI PMI => _document.PMI;
        public Sketchs Sketches => _document.Sketches;
        public Windows Windows => _document.Windows;
        public NamedViews NamedViews => _document.NamedViews;
        public Variables Variables => Document.Variables as Variables;
        public SolidEdge.Part.Interop.RefPlanes RefPlanes => _document.RefPlanes;
        /// <summary>
        /// Unlike SEPart, any model counts whether or not its body is active, and a null Models
        /// throws.
        /// </summary>
        public bool HasGeometry => Models.Count > 0;

        public ModelingModeConstants ModelingMode
        {
            get
            {
                return _document.ModelingMode;
            }
            set
            {
                _document.ModelingMode = value;
            }
        }

        public static string GetTmpDocName()
        {
            // Same as the part version but with the sheet metal extension.
            return Path.Combine(PathHelper.GetTmpFolder(), $"{PathHelper.GetUniqueFilename()}{AppConstants.SheetMetalDocumentExtension}");
        }
        public void AddBody(string name)
        {
            _document.Models.AddBody(AddBodyTypeConstants.igPartType, name);
        }
        public void AddBodyByTag(int tag)
        {
            _document.Models.AddBodyByTag(tag);
        }
        public Model AddCopiedPartEx(string FileName, CoordinateSystem CoordinateSystem = null, bool MergeIntoSingleBody = false, bool DeleteVoids = false)
        {
            return _document.Models.AddCopiedPartEx(FileName, CoordinateSystem: CoordinateSystem, MergeIntoSingleBody: MergeIntoSingleBody, DeleteVoids: DeleteVoids);
        }
        public CoordinateSystem AddCSByMatrix(Array matrix)
        {
            return _document.CoordinateSystems.AddByMatrix(ref matrix);
        }

        protected override IEnumerable<SEFamilyMember> GetFamilyMembers()
        {
            return _document.FamilyMembers.OfType<FamilyMember>()
                .Select(x => new SEFamilyMember(x));
        }

        /// <summary>
        /// Copies the source to a new temp path; throws if that path already exists.
        /// </summary>
        static internal string CreateCopy(string sourcePath)
        {
            var path = GetTmpDocName();
            System.IO.File.Copy(sourcePath, path);
            return path;
        }
    }


}
