/*
 * Length readout units are numbered 0 to 19 with no gaps; the foot, inch, yard and mile style
 * units come first and the metric ones run from seLengthMeter at 15 onward. The enum has no Flags
 * attribute, so each value names exactly one unit and values are not meant to be combined bitwise.
 */
namespace SolidEdge.Constant.Interop
{
    [global::System.Runtime.InteropServices.TypeIdentifierAttribute("C467A6F5-27ED-11D2-BE30-080036B4D502", "SolidEdge.Constant.Interop.UnitOfMeasureLengthReadoutConstants")]
    public enum UnitOfMeasureLengthReadoutConstants
    {

        seLengthInch = 0,

        seLengthFoot = 1,

        seLengthInchAbbr = 2,

        seLengthFootAbbr = 3,

        seLengthFootInch = 4,

        seLengthFootInchAbbr = 5,

        seLengthYard = 6,

        seLengthMile = 7,

        seLengthTenth = 8,

        seLengthHundredth = 9,

        seLengthThousandth = 10,

        seLengthRod = 11,

        seLengthPole = 12,

        seLengthChain = 13,

        seLengthFurlong = 14,

        seLengthMeter = 15,

        seLengthCentimeter = 16,

        seLengthMillimeter = 17,

        seLengthKilometer = 18,

        seLengthNanometer = 19,
    }

}
