// Stand-in for the Microsoft.Office.Interop.Excel enums that SEholeTxt passes to Range.Find.
namespace Microsoft.Office.Interop.Excel
{
    public enum XlFindLookIn { xlValues = -4163 }

    public enum XlLookAt { xlWhole = 1, xlPart = 2 }

    public enum XlSearchOrder { xlByRows = 1 }

    public enum XlSearchDirection { xlNext = 1, xlPrevious = 2 }
}
