// Stands in for the CAD system's part interop (SolidEdge.Part.Interop): the members the project's code calls and no part declares.
using System;
using System.Collections;

namespace SolidEdge.Part.Interop
{
    public interface Model
    {
        string BodyName { get; set; }
        object Body { get; }
        bool IsBodyActive { get; }
        void GetPhysicalProperties(out int Status, out double Density, out double Accuracy, out double Volume, out double Area, out double Mass, ref Array CenterOfGravity, ref Array CenterOfVolume, ref Array GlobalMomentsOfInertia, ref Array PrincipalMomentsOfInertia, ref Array PrincipalAxes, ref Array RadiiOfGyration, out double RelativeAccuracyAchieved);
        void ComputePhysicalProperties(double Density, double Accuracy, out double Volume, out double Area, out double Mass, ref Array CenterOfGravity, ref Array CenterOfVolume, ref Array GlobalMomentsOfInertia, ref Array PrincipalMomentsOfInertia, ref Array PrincipalAxes, ref Array RadiiOfGyration, out double RelativeAccuracyAchieved, out int Status);
    }

    public interface ToggleToDesign
    {
    }

    public interface Sketch
    {
    }

    public interface RefPlane
    {
    }
}
