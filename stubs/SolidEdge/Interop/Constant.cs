// Stands in for the CAD system's constants (SolidEdge.Constant.Interop) that the project's code calls and no part declares.
namespace SolidEdge.Constant.Interop
{
    public enum UnitOfMeasureAngleReadoutConstants
    {
        seAngleDegree = 0,
        seAngleRadian = 1,
        seAngleGradient = 2
    }
}
