// Stands in for Word's interop enums (Microsoft.Office.Interop.Word): the values the Word report uses.
namespace Microsoft.Office.Interop.Word
{
    public enum WdReplace
    {
        wdReplaceNone = 0,
        wdReplaceOne = 1,
        wdReplaceAll = 2
    }

    public enum WdFindWrap
    {
        wdFindStop = 0,
        wdFindContinue = 1
    }

    /// <summary>An OLE colour (0x00BBGGRR).</summary>
    public enum WdColor
    {
        wdColorAutomatic = -16777216
    }

    public enum WdColorIndex
    {
        wdAuto = 0,
        wdYellow = 7
    }

    public enum WdParagraphAlignment
    {
        wdAlignParagraphLeft = 0,
        wdAlignParagraphCenter = 1
    }

    public enum WdRowAlignment
    {
        wdAlignRowLeft = 0,
        wdAlignRowCenter = 1
    }

    public enum WdPreferredWidthType
    {
        wdPreferredWidthPercent = 2,
        wdPreferredWidthPoints = 3
    }
}
