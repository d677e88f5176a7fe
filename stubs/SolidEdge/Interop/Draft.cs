// Stands in for the CAD system's draft interop (SolidEdge.Draft.Interop): the draft members 007 calls.
using System.Collections;

namespace SolidEdge.Draft.Interop
{
    public interface DraftDocument : SolidEdge.Framework.Interop.SolidEdgeDocument
    {
        Sheets Sheets { get; }
        Sections Sections { get; }
        Sheet ActiveSheet { get; }
    }

    public interface Sheets : IEnumerable
    {
        int Count { get; }
        Sheet Item(object Index);
    }

    public interface Sheet
    {
        string Name { get; }
        SheetSectionTypeConstants SectionType { get; }
        void Activate();
    }

    public interface Sections : IEnumerable
    {
        int Count { get; }
        Section Item(object Index);
    }

    public interface Section
    {
        SheetSectionTypeConstants Type { get; }
        Sheets Sheets { get; }
    }

    public enum SheetSectionTypeConstants
    {
        igWorkingSection = 0,
        igBackgroundSection = 1
    }

    public enum SheetFitConstants
    {
        igFitWorkingAndBackgroundGraphics = 1,
        igFitWorkingGraphics = 2
    }
}
