/*
 * Lists the license kinds, with Undefined as the last member.
 */
namespace AlleVia.Licensing
{
    public enum ELicenseType
    {
        NodeLocked,
        Floating,
        Local,
        Named,
        Undefined
    }
}
