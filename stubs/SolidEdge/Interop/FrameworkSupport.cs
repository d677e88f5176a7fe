// Stands in for the CAD system's PMI interface (SolidEdge.FrameworkSupport.Interop); the project's code only passes it on.
namespace SolidEdge.FrameworkSupport.Interop
{
    public interface PMI
    {
    }
}
