// Stands in for the CAD system's assembly interop (SolidEdge.Assembly.Interop): the members the project's code calls.
using System;
using System.Collections;
using System.Collections.Generic;
using System.Runtime.InteropServices;

namespace SolidEdge.Assembly.Interop
{
    public interface AssemblyDocument
    {
        string FullName { get; }
        SolidEdge.Framework.Interop.Application Application { get; }
        object Properties { get; }
        object Variables { get; }
        SolidEdge.Framework.Interop.UnitsOfMeasure UnitsOfMeasure { get; }
        SolidEdge.Framework.Interop.Windows Windows { get; }
        SolidEdge.Framework.Interop.NamedViews NamedViews { get; }
        SolidEdge.Part.Interop.CoordinateSystems CoordinateSystems { get; }
        PhysicalProperties PhysicalProperties { get; }
        Occurrences Occurrences { get; }
        AssemblyBodies AssemblyBodies { get; }
        bool IsFileFamilyByDocument { get; }
        AssemblyFamilyMembers AssemblyFamilyMembers { get; }
        /// <summary>Every part of the assembly (Name, PartFileName, PartDocument, GetMatrix(ref double[])), bound late.</summary>
        IEnumerable<dynamic> Parts { get; }
        void UpdateDocument();
        void GetContainerDocumentAndOccurrenceOfIPADoc(out object ContainerDocument, out object IPAOccurrence);
    }

    public interface Occurrences : IEnumerable
    {
        int Count { get; }
        Occurrence Item(object Index);
        Occurrence AddByFilename(string OccurrenceFileName, [Optional] object Matrix);
    }

    public interface Occurrence
    {
        string Name { get; set; }
        string OccurrenceFileName { get; }
        object OccurrenceDocument { get; }
    }

    public interface AssemblyBodies : IEnumerable
    {
        int Count { get; }
    }

    public interface AssemblyFamilyMembers : IEnumerable
    {
        string ActiveMember { get; }
        void ActivateMember(string MemberName);
        void SaveMember(string MemberName, string FileName);
    }

    public interface AssemblyFamilyMember
    {
        string MemberName { get; }
    }

    public interface PhysicalProperties
    {
        bool IsUpToDate { get; }
        void Update();
        void GetAsmPhysicalPropsRelativeToCoordSystem(object CoordinateSystem, out double Mass, out double Volume, out double Area, ref Array CenterOfGravity, ref Array CenterOfVolume, ref Array GlobalMomentsOfInertia, ref Array PrincipalMomentsOfInertia, ref Array PrincipalAxis1, ref Array PrincipalAxis2, ref Array PrincipalAxis3, ref Array RadiiOfGyration, out bool FullyUpToDateWrtOccurrences, out bool AlignedToStructure);
    }
}
