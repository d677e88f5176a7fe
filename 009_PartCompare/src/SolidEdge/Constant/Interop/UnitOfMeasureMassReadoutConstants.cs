/*
 * Mass readout units are numbered 0 to 8; the underlying type is the default int, which matches
 * the four-byte integer that a COM enum argument carries.
 */
namespace SolidEdge.Constant.Interop
{
    [global::System.Runtime.InteropServices.TypeIdentifierAttribute("C467A6F5-27ED-11D2-BE30-080036B4D502", "SolidEdge.Constant.Interop.UnitOfMeasureMassReadoutConstants")]
    public enum UnitOfMeasureMassReadoutConstants
    {

        seMassSlug = 0,

        seMassSlinch = 1,

        seMassPoundMass = 2,

        seMassTon = 3,

        seMassNetTon = 4,

        seMassKilogram = 5,

        seMassGram = 6,

        seMassMegagram = 7,

        seMassTonne = 8,
    }
}
