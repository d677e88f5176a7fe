/*
 * Lists document status codes as explicit integers; the TypeIdentifier attribute lets the runtime
 * treat this enum as equivalent to any type sharing its scope GUID and name.
 */
namespace SolidEdge.Constant.Interop
{
    [global::System.Runtime.InteropServices.TypeIdentifierAttribute("C467A6F5-27ED-11D2-BE30-080036B4D502", "SolidEdge.Constant.Interop.DocumentStatus")]
    public enum DocumentStatus
    {

        igStatusAvailable = 0,

        igStatusInWork = 1,

        igStatusInReview = 2,

        igStatusReleased = 3,

        igStatusBaselined = 4,

        igStatusObsolete = 5,

        igStatusUnknown = 6,
    }

}
