/*
 * Status values for a license path. Unknown is the default zero value.
 */
namespace AlleVia.Licensing.MultiServerClient.Data
{
    public enum ELicensePathStatus
    {
        Unknown,
        Online,
        Offline,
        LocalOk,
        LocalFail,
    }
}
