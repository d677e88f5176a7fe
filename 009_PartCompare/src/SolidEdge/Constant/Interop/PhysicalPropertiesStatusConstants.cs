/*
 * Three physical-properties status codes, 0 to 2; only the integer is passed, so changing a number
 * changes the value sent.
 */
namespace SolidEdge.Constant.Interop
{
    [global::System.Runtime.InteropServices.TypeIdentifierAttribute("C467A6F5-27ED-11D2-BE30-080036B4D502", "SolidEdge.Constant.Interop.PhysicalPropertiesStatusConstants")]
    public enum PhysicalPropertiesStatusConstants
    {

        sePhysicalPropertiesStatus_None = 0,

        sePhysicalPropertiesStatus_Model = 1,

        sePhysicalPropertiesStatus_User = 2,
    }

}
