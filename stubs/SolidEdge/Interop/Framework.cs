// Stands in for the CAD system's framework interop (SolidEdge.Framework.Interop): the members that the
// project's code calls and that neither 009 nor 010 declares. Plain interfaces: no COM here, the
// stand-in application in stubs/SolidEdge/App implements them.
using System;
using System.Collections;
using System.Runtime.InteropServices;

namespace SolidEdge.Framework.Interop
{
    public partial interface Application
    {
        bool Visible { get; set; }
        object ActiveWindow { get; }
        string RegistryPath { get; }
        int hWnd { get; }
        bool ScreenUpdating { get; set; }
        void SuspendMRU();
        void ResumeMRU();
        object GetOpenFileNameWithOptions(uint NumberOfFiles, out LinksUpdateOption LinksUpdate, out string PartNumber, out DocumentAccess Access, out NotifyOption Notify, out object CustomProperty, [Optional] object Filter);
        string GetDocNameFormulaForFile(string FileName);
        void Quit();
    }

    public partial interface Documents
    {
        int Count { get; }
        SolidEdgeDocument Open(string Filename, [Optional] object DocRelationAutoServer, [Optional] object AltPath, [Optional] object RecognizeFeaturesIfPartTemplate, [Optional] object RevisionRuleOption, [Optional] object StopFileOpenIfRevisionRuleNotApplicable);
        SolidEdgeDocument Add([Optional] object ProgID, [Optional] object TemplateDoc);
        void Close();
    }

    public partial interface SolidEdgeTCE
    {
        void SetTeamCenterMode(bool bTeamCenterMode);
    }

    public enum ApplicationGlobalConstants
    {
        seApplicationGlobalDefaultUserLangID = 1,
        seApplicationGlobalOfflineMode = 2
    }

    public enum SeImageQualityType
    {
        seImageQualityLow = 1,
        seImageQualityMedium = 2,
        seImageQualityHigh = 3
    }

    /// <summary>What every document kind answers (part, sheet metal, assembly, draft).</summary>
    public interface SolidEdgeDocument
    {
        string FullName { get; }
        string Name { get; }
        DocumentTypeConstants Type { get; }
        Application Application { get; }
        object Properties { get; }
        object Variables { get; }
        bool InPlaceActivated { get; }
        bool Dirty { get; }
        bool ReadOnly { get; }
        void Activate();
        void Save();
        void SaveAs(string NewName, [Optional] object ReplaceExistingFile, [Optional] object UseDefaults, [Optional] object CreateCopy, [Optional] object Format, [Optional] object Revision, [Optional] object ReadOnly, [Optional] object NewName2, [Optional] object DocTemplate);
        void Close([Optional] object SaveChanges, [Optional] object FileName, [Optional] object RouteWorkbook);
    }

    public interface Windows : IEnumerable
    {
        int Count { get; }
    }

    public interface NamedViews : IEnumerable
    {
        int Count { get; }
    }

    public interface Variables : IEnumerable
    {
        int Count { get; }
        object Item(object Index);
    }

    public interface variable
    {
        string Name { get; }
        double Value { get; set; }
    }

    public interface PropertySets : IEnumerable
    {
        int Count { get; }
        object Item(object Index);
        void Save();
    }

    public interface Properties : IEnumerable
    {
        string Name { get; }
        int Count { get; }
        object Item(object Index);
        Property Add(object Name, object Value);
    }

    public interface Property
    {
        string Name { get; }
        object Value { get; set; }
    }

    /// <summary>The host's handle of an add-in, passed to ISolidEdgeAddIn.OnConnection.</summary>
    public interface AddIn
    {
        bool Visible { get; set; }
    }

    public interface ISEAddInEx : AddIn
    {
        void SetAddInInfoEx(string ResourceFilename, string EnvironmentCatID, string CategoryName, int IDColorBitmapMedium, int IDColorBitmapLarge, int IDMonochromeBitmapMedium, int IDMonochromeBitmapLarge, int NumberOfCommands, ref Array CommandNames, ref Array CommandIDs);
        CommandBarButton AddCommandBarButton(string EnvCatID, string CommandBarName, int CommandID);
    }

    public interface CommandBarButton
    {
        SeButtonStyle Style { get; set; }
    }
}
