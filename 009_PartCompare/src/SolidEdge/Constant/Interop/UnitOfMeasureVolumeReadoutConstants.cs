/*
 * Volume readout units are numbered 0 to 11 with no gaps. seVolumeDecimeterCubed sits last at 11
 * rather than beside the other metric cubes, so the metric units do not form one contiguous block
 * of values.
 */
namespace SolidEdge.Constant.Interop
{
    [global::System.Runtime.InteropServices.TypeIdentifierAttribute("C467A6F5-27ED-11D2-BE30-080036B4D502", "SolidEdge.Constant.Interop.UnitOfMeasureVolumeReadoutConstants")]
    public enum UnitOfMeasureVolumeReadoutConstants
    {

        seVolumeInchCubed = 0,

        seVolumeFootCubed = 1,

        seVolumeYardCubed = 2,

        seVolumeGallon = 3,

        seVolumeQuart = 4,

        seVolumePint = 5,

        seVolumeOunce = 6,

        seVolumeMiterCubed = 7,

        seVolumeCentimeterCubed = 8,

        seVolumeMillimeterCubed = 9,

        seVolumeLiter = 10,

        seVolumeDecimeterCubed = 11,
    }
}
