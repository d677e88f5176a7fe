/*
 * Numbers the supported CAD systems, with EMPTY at 0 and gaps between the explicit values.
 */
namespace AlleVia.Common.Streams
{
    #region Enums

    public enum CAD_TYPE
    {
        EMPTY = 0,
        SOLIDEDGE = 1,
        SOLIDWORKS = 4,
        INVENTOR = 5
    };

    #endregion
}
