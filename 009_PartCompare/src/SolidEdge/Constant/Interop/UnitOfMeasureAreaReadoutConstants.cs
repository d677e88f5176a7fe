/*
 * Area readout units are numbered 0 through 8 in a fixed order; a value outside that range still
 * casts to this enum but matches no named member, so ToString yields the bare number.
 */
namespace SolidEdge.Constant.Interop
{
    [global::System.Runtime.InteropServices.TypeIdentifierAttribute("C467A6F5-27ED-11D2-BE30-080036B4D502", "SolidEdge.Constant.Interop.UnitOfMeasureAreaReadoutConstants")]
    public enum UnitOfMeasureAreaReadoutConstants
    {

        seAreaInchSquared = 0,

        seAreaFootSquared = 1,

        seAreaYardSquared = 2,

        seAreaMileSquared = 3,

        seAreaAcre = 4,

        seAreaMeterSquared = 5,

        seAreaCentimeterSquared = 6,

        seAreaMillimeterSquared = 7,

        seAreaKilometerSquared = 8,
    }

}
