// Stands in for the CAD system's install-data interface (SolidEdge.SEInstall.Interop): the version calls of 007.
namespace SolidEdge.SEInstall.Interop
{
    public interface SEInstallData
    {
        string GetVersion();
        string GetServicePackVersion();
        int GetMajorVersion();
        int GetMinorVersion();
        int GetBuildNumber();
    }
}
