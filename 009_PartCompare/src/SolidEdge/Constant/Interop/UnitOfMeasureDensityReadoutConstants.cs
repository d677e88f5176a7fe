/*
 * Density readout units are numbered 0 to 12, with the pound, slug and slinch units first and then
 * the kilogram and gram units. Each integer identifies one unit, so reordering or renumbering
 * members changes which unit a stored or passed number means.
 */
namespace SolidEdge.Constant.Interop
{
    [global::System.Runtime.InteropServices.TypeIdentifierAttribute("C467A6F5-27ED-11D2-BE30-080036B4D502", "SolidEdge.Constant.Interop.UnitOfMeasureDensityReadoutConstants")]
    public enum UnitOfMeasureDensityReadoutConstants
    {

        seDensityPoundMassPerFootCubed = 0,

        seDensityPoundMassPerInchCubed = 1,

        seDensitySlugPerFootCubed = 2,

        seDensitySlinchPerFootCubed = 3,

        seDensityKilogramPerMeterCubed = 4,

        seDensityKilogramPerDecimeterCubed = 5,

        seDensityKilogramPerCentimeterCubed = 6,

        seDensityKilogramPerMillimeterCubed = 7,

        seDensityKilogramPerLiter = 8,

        seDensityGramPerMeterCubed = 9,

        seDensityGramPerDecimeterCubed = 10,

        seDensityGramPerCentimeterCubed = 11,

        seDensityGramPerMillimeterCubed = 12,
    }

}
