/*
 * Declares one part, sheet metal or assembly document as the comparison sees it: its Solid Edge
 * interop collections, state flags and family members, and calls that add bodies, copied parts or
 * coordinate systems before commit, save and close. It extends IDisposable, so a holder disposes
 * it when done.
 */
using SolidEdge.Framework.Interop;
using SolidEdge.Part.Interop;
using System;
using System.Collections.Generic;

namespace PartCompare.Domain.Entities
{
    /// <summary>
    /// A part, sheet metal or assembly document as the comparison works with it.
    /// </summary>
    public interface ISEDocument : IDisposable
    {
        string FullName { get; }
        DocumentTypeConstants Type { get; }
        FaceStyles FaceStyles { get; }
        Models Models { get; }
        /// <summary>
        /// Typed as object, so callers must cast it or use late binding to reach the properties.
        /// </summary>
        object Properties { get; }
        Constructions Constructions { get; }
        UnitsOfMeasure UnitsOfMeasure { get; }
        CoordinateSystems CoordinateSystems { get; }
        SolidEdge.FrameworkSupport.Interop.PMI PMI { get; }
        Sketchs Sketches { get; }
        Windows Windows { get; }
        NamedViews NamedViews { get; }
        Variables Variables { get; }
        RefPlanes RefPlanes { get; }
        SolidEdge.Assembly.Interop.PhysicalProperties PhysicalProperties { get; }
        bool HasGeometry { get; }
        /// <summary>
        /// This is the only property in the interface that can be set.
        /// </summary>
        ModelingModeConstants ModelingMode { get; set; }
        bool InPlaceActivated { get; }
        bool Dirty { get; }
        bool ReadOnly { get; }
        IEnumerable<SEFamilyMember> FamilyMembers { get; }

        void AddBody(string name);
        void AddBodyByTag(int tag);
        /// <summary>
        /// Callers may pass just the file name; the coordinate system then defaults to null and
        /// both flags to false.
        /// </summary>
        Model AddCopiedPartEx(string FileName, CoordinateSystem CoordinateSystem = null, bool MergeIntoSingleBody = false, bool DeleteVoids = false);
        CoordinateSystem AddCSByMatrix(Array matrix);
        SEFamilyMember GetFamilyMember(string name);
        void Commit();
        void Save();
        void Close(object saveChanges);
    }
}
