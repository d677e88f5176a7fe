/*
 * Holds the application's shared constants and its localized text lookups. Every localized
 * property passes a fixed key to GetLocalization, which uses the delegate installed by
 * SetLocalizationSource. If no delegate is installed or the delegate throws, GetLocalization
 * returns the key itself, so text read before SetLocalizationSource runs comes back as raw keys.
 * The string properties and the dictionary properties cache nothing: each read rebuilds its value
 * and calls the source again, so callers get a fresh instance that reflects the current source.
 * The remaining fields are fixed, untranslated values: file extensions, resource names, report
 * section IDs, style IDs, tolerances, category names and axis labels, plus a multilingual set of
 * property names that property comparison excludes.
 */
using System;
using System.Collections.Generic;
using System.Drawing.Imaging;
using System.Globalization;
using System.Linq;
using System.Runtime.CompilerServices;
using PartCompare.Domain.Enumerations;

namespace PartCompare
{
    /// <summary>
    /// Static class containing constants used in Part Compare application
    /// </summary>
    public static class AppConstants
    {
        #region Localizations

        /* IMPORTANT!
         * Try to ensure that localization keys in AppConstants are the same as localization keys in Localization.Designer.cs.
         * The reason is so that Visual Studio does not rename the keys for localization.
         * Localization.Designer.cs is machine-generated so do not modify anything in that file.
         * Because of the above it is best if variables in AppConstants are property and not fields.
         */

        static Func<string, string> _localizationSource;
        /// <summary>
        /// The text is looked up at the moment the property is read, not stored. A caller therefore
        /// gets whatever the last installed source returns for "BooleanOperationOnSolidFailed". If
        /// no source is set yet, the caller gets that key unchanged.
        /// </summary>
        public static string BooleanOperationOnSolidFailed { get { return GetLocalization("BooleanOperationOnSolidFailed"); } }
        public static string CompareAtPartLevel { get { return GetLocalization("CompareAtPartLevel"); } }
        public static string DefaultTitle { get { return GetLocalization("DefaultTitle"); } }
        /// <summary>
        /// This also goes through GetLocalization, so a source that throws while producing the
        /// critical-error text does not raise a second exception. The caller simply gets the bare
        /// key "CriticalError".
        /// </summary>
        public static string CriticalError { get { return GetLocalization("CriticalError"); } }

        /// <summary>
        /// Maps each of the seven CommonViews values to its translated caption. All seven STRID_
        /// keys used here are also in the ReportsTemplateSTRIDs list, so both lookups give the same
        /// text for the same view.
        /// </summary>
        public static Dictionary<CommonViews, string> WordReport_View_Names
        {
            get
            {
                // A new dictionary is built on every get, so changing a returned instance never
                // affects later reads. Each read also calls the localization source seven times.
                return new Dictionary<CommonViews, string>()
                {
                    { CommonViews.ISO, GetLocalization("STRID_ISO_View") },
                    { CommonViews.FrontView, GetLocalization("STRID_Front_View") },
                    { CommonViews.TopView, GetLocalization("STRID_Top_View") },
                    { CommonViews.LeftSideView, GetLocalization("STRID_Left_Side_View") },
                    { CommonViews.BackView, GetLocalization("STRID_Back_View") },
                    { CommonViews.BottomView, GetLocalization("STRID_Bottom_View") },
                    { CommonViews.RightSideView, GetLocalization("STRID_Right_Side_View") }
                };
            }
        }

        /// <summary>
        /// Gives display text for the SolidEdge interop DocumentStatus values. Indexing the
        /// returned dictionary with a status that is not listed here throws KeyNotFoundException;
        /// TryGetValue avoids that.
        /// </summary>
        public static Dictionary<SolidEdge.Constant.Interop.DocumentStatus, string> DocumentStatus_Names
        {
            get
            {
                // Seven entries, each with its own short key. For example, igStatusUnknown maps to
                // key "Unknown", which is also the text returned untranslated when no source is
                // set.
                return new Dictionary<SolidEdge.Constant.Interop.DocumentStatus, string>()
                {
                    {SolidEdge.Constant.Interop.DocumentStatus.igStatusAvailable, GetLocalization("Available")},
                    {SolidEdge.Constant.Interop.DocumentStatus.igStatusBaselined, GetLocalization("Baselined")},
                    {SolidEdge.Constant.Interop.DocumentStatus.igStatusInReview, GetLocalization("InReview")},
                    {SolidEdge.Constant.Interop.DocumentStatus.igStatusInWork, GetLocalization("InWork")},
                    {SolidEdge.Constant.Interop.DocumentStatus.igStatusObsolete, GetLocalization("Obsolete")},
                    {SolidEdge.Constant.Interop.DocumentStatus.igStatusReleased, GetLocalization("Released")},
                    {SolidEdge.Constant.Interop.DocumentStatus.igStatusUnknown, GetLocalization("Unknown")}
                };
            }
        }

        /// <summary>
        /// Display text for the three physical-properties status values.
        /// </summary>
        public static Dictionary<SolidEdge.Constant.Interop.PhysicalPropertiesStatusConstants, string> PhysicalPropertiesStatus_Names
        {
            get
            {
                // Here the localization keys are the enum member names themselves. For example,
                // sePhysicalPropertiesStatus_User looks up "sePhysicalPropertiesStatus_User",
                // unlike DocumentStatus_Names, which uses short words as keys.
                return new Dictionary<SolidEdge.Constant.Interop.PhysicalPropertiesStatusConstants, string>()
                {
                    {SolidEdge.Constant.Interop.PhysicalPropertiesStatusConstants.sePhysicalPropertiesStatus_Model, GetLocalization("sePhysicalPropertiesStatus_Model")},
                    {SolidEdge.Constant.Interop.PhysicalPropertiesStatusConstants.sePhysicalPropertiesStatus_None, GetLocalization("sePhysicalPropertiesStatus_None")},
                    {SolidEdge.Constant.Interop.PhysicalPropertiesStatusConstants.sePhysicalPropertiesStatus_User, GetLocalization("sePhysicalPropertiesStatus_User")}
                };
            }
        }

        /// <summary>
        /// Returns "NA" unchanged when no source is set or the lookup throws.
        /// </summary>
        public static string NA { get { return GetLocalization("NA"); } }

        // ReportTitleModel
        public static string ReportTitleModel_ReportName { get { return GetLocalization("STRID_Report_Name"); } }
        /// <summary>
        /// Like ReportTitleModel_ReportName above, these title captions use STRID_ keys that are
        /// also in ReportsTemplateSTRIDs. The report title and the template lookup therefore read
        /// the same translated text.
        /// </summary>
        public static string ReportTitleModel_ReferenceDocument { get { return GetLocalization("STRID_Reference_Document"); } }
        public static string ReportTitleModel_ModifiedDocument { get { return GetLocalization("STRID_Modified_Document"); } }
        public static string ReportTitleModel_CreatedOn { get { return GetLocalization("STRID_Created_On"); } }
        public static string ReportTitleModel_CreatedBy { get { return GetLocalization("STRID_Created_By"); } }

        // ReportOptionsUsedModel
        public static string ReportOptionsUsedModel_ModelsAlignment { get { return GetLocalization("STRID_Models_Alignment"); } }
        /// <summary>
        /// Of the option captions, Volumetric_Tolerance, Compare_Geometry, Compare_Properties,
        /// Document_Type and the two CS_Alignment keys also appear in ReportsTemplateSTRIDs.
        /// STRID_Models_Alignment and STRID_Angular_Tolerance are looked up only through these
        /// properties.
        /// </summary>
        public static string ReportOptionsUsedModel_VolumetricTolerance { get { return GetLocalization("STRID_Volumetric_Tolerance"); } }
        public static string ReportOptionsUsedModel_AngularTolerance { get { return GetLocalization("STRID_Angular_Tolerance"); } }
        public static string ReportOptionsUsedModel_CompareGeometry { get { return GetLocalization("STRID_Compare_Geometry"); } }
        public static string ReportOptionsUsedModel_CompareProperties { get { return GetLocalization("STRID_Compare_Properties"); } }
        public static string ReportOptionsUsedModel_DocumentType { get { return GetLocalization("STRID_Document_Type"); } }
        public static string ReportOptionsUsedModel_ReferenceCoordinateSystem { get { return GetLocalization("STRID_Working_CS_Alignment"); } }
        public static string ReportOptionsUsedModel_WorkingCoordinateSystem { get { return GetLocalization("STRID_Reference_CS_Alignment"); } }


        /// <summary>
        /// These mass-property captions use plain keys equal to their property names, not STRID_
        /// keys. The untranslated fallback still reads as a recognisable label, for example
        /// "CenterOfGravity".
        /// </summary>
        public static string PhysicalProperties { get { return GetLocalization("PhysicalProperties"); } }
        public static string CenterOfGravity { get { return GetLocalization("CenterOfGravity"); } }
        public static string CenterOfVolume { get { return GetLocalization("CenterOfVolume"); } }
        public static string GlobalMomentsOfInertia { get { return GetLocalization("GlobalMomentsOfInertia"); } }
        public static string PrincipalMomentsOfInertia { get { return GetLocalization("PrincipalMomentsOfInertia"); } }
        public static string PrincipalAxes { get { return GetLocalization("PrincipalAxes"); } }
        public static string RadiiOfGyration { get { return GetLocalization("RadiiOfGyration"); } }
        public static string Density { get { return GetLocalization("Density"); } }
        public static string Accuracy { get { return GetLocalization("Accuracy"); } }
        public static string Volume { get { return GetLocalization("Volume"); } }
        public static string Area { get { return GetLocalization("Area"); } }
        public static string Mass { get { return GetLocalization("Mass"); } }
        public static string RelativeAccuracyAchieved { get { return GetLocalization("RelativeAccuracyAchieved"); } }
        /// <summary>
        /// The key "Status" is separate from "PROPERTY_NAME_Status", which LocalizedPropertyNames
        /// uses for the status property, so the two can translate differently.
        /// </summary>
        public static string Status { get { return GetLocalization("Status"); } }


        // Exception localizations

        public static string CompareWorkingWithReference { get { return GetLocalization("CompareWorkingWithReference"); } }
        /// <summary>
        /// Exception message texts. Reading them never fails because of the lookup, since
        /// GetLocalization swallows any failure of the source and hands back the key.
        /// </summary>
        public static string ZeroThicknessPartCompareException { get { return GetLocalization("ZeroThicknessPartCompareException"); } }
        public static string ReportFileIsLockedException { get { return GetLocalization("ReportFileIsLockedException"); } }
        public static string NoGeometryTypeIsSelectedException { get { return GetLocalization("NoGeometryTypeIsSelectedException"); } }

        /// <summary>
        /// Caption for the combined result model; like the other localized properties, it is
        /// recomputed on every read.
        /// </summary>
        public static string CombinedModelsName { get { return GetLocalization("CombinedModelsName"); } }

        /// <summary>
        /// Sets the function that's used to translate keys into text
        /// </summary>
        /// <param name="source">Function that returns a string if it was provided a valid key</param>
        public static void SetLocalizationSource(Func<string, string> source)
        {
            // Rejecting null keeps the meaning of the null check in GetLocalization as "never
            // set". Once a source is installed, this method cannot clear it back to the key-echo
            // fallback.
            if (source == null)
                throw new ArgumentNullException(nameof(source));

            // Replaces any earlier source, so the last call wins for the whole process. Strings
            // and dictionaries already handed out keep the text they were built with; anything
            // read after this point is translated by the new source.
            _localizationSource = source;
        }

        /// <summary>
        /// Translates the key with the localization source; returns the key itself if no source is set or translation fails.
        /// </summary>
        static string GetLocalization([CallerMemberName] string key = "")
        {
            // Before a source is set, the key itself is the result. For example,
            // WordReport_View_Names[CommonViews.TopView] then reads "STRID_Top_View".
            // [CallerMemberName] would supply the caller's member name as the key if none were
            // passed, but every call in this class passes its key explicitly.
            if (_localizationSource == null)
                return key;

            try
            {
                // A null returned by the source is not caught here and passes straight through to
                // the caller. Only exceptions trigger the fallback.
                return _localizationSource(key);
            }
            catch
            {
                // The catch has no filter, so every exception type raised by the source ends here.
                // The caller sees the key instead of an error.
                return key;
            }
        }


        /// <summary>
        /// Dictionary of report template localization string IDs
        /// </summary>
        public static Dictionary<string, string> ReportsTemplateSTRIDs
        {
            // Rebuilt and retranslated on every get, so each read calls the source once for every
            // listed key.
            get
            {
                // Builds identity pairs from the key list. ToDictionary throws ArgumentException
                // on a repeated key, so each name may appear only once. For example,
                // "STRID_Results" starts mapped to itself, then the translate step below replaces
                // its value with the source's text, or leaves it as is when no source is set.
                Dictionary<string, string> localizationDictionary = (new List<string>() {
                    // localization names needs to be same with names in Solid Edge Database
                    "STRID_Added_Volume",
                    "STRID_Assemblies_Compare_at_Part_Level",
                    "STRID_Assembly_Compare",
                    "STRID_Back_View",
                    "STRID_Bottom_View",
                    "STRID_Common_Volume",
                    "STRID_Compare_Geometry",
                    "STRID_Compare_Geometry_Report",
                    "STRID_Compare_Properties",
                    "STRID_Created_By",
                    "STRID_Created_On", 
                    "STRID_Document_Type",
                    "STRID_Example",
                    "STRID_Front_View",
                    "STRID_ISO_View",
                    "STRID_Left_Side_View",
                    "STRID_Volumetric_Tolerance",
                    "STRID_Mass_Properties",
                    "STRID_Model_View_s",
                    "STRID_Modified_Document",
                    "STRID_Options_Used",
                    "STRID_Part_Name_in_Tree_Browser",
                    "STRID_Part_Type",
                    "STRID_Properties_Comparison",
                    "STRID_Property",
                    "STRID_Reference_CS_Alignment",
                    "STRID_Reference_Document",
                    "STRID_Report_Name",
                    "STRID_Results",
                    "STRID_Right_Side_View",
                    "STRID_SolidEdge_Compare_Models_Report",
                    "STRID_Top_View",
                    "STRID_Translated_Volume",
                    "STRID_Working_CS_Alignment"
                }).ToDictionary(x => x, x => x); // key and value will be same AT first

                // translate
                localizationDictionary.Keys.ToList().ForEach(x => localizationDictionary[x] = GetLocalization(x));

                // Add other value-pairs
                localizationDictionary["STRID_ResultGeometry"] = StrResultGeometry;

                // The result holds every listed STRID_ key plus STRID_ResultGeometry. That value
                // is copied from StrResultGeometry as it stands at this read and is not passed
                // through GetLocalization.
                return localizationDictionary;
            }
        }

        /// <summary>
        /// Outer keys are property-set names and inner keys are untranslated property names, each
        /// mapped to its translated display name. A lookup needs both levels; for example,
        /// ["MechanicalModeling"]["Material"] gives the text for key "PROPERTY_NAME_Material".
        /// </summary>
        public static Dictionary<string, Dictionary<string, string>> LocalizedPropertyNames
        {
            get
            {
                // Five sets are covered: SummaryInformation, ExtendedSummaryInformation,
                // DocumentSummaryInformation, ProjectInformation and MechanicalModeling. There is
                // no entry for the Custom set, so custom property names get no mapping from this
                // dictionary. Indexing a missing set or name throws KeyNotFoundException.
                return new Dictionary<string, Dictionary<string, string>>()
                {
                    {
                        "SummaryInformation", new Dictionary<string, string>() {
                            { "Title", GetLocalization("PROPERTY_NAME_Title") },
                            { "Subject", GetLocalization("PROPERTY_NAME_Subject") },
                            { "Author", GetLocalization("PROPERTY_NAME_Author") },
                            { "Comments", GetLocalization("PROPERTY_NAME_Comments") },
                            { "Template", GetLocalization("PROPERTY_NAME_Template") },
                            { "Last Save Date", GetLocalization("PROPERTY_NAME_LastSaveDate") }
                        }
                    },
                    {
                        "ExtendedSummaryInformation", new Dictionary<string, string>() {
                            { "Name of Saving Application", GetLocalization("PROPERTY_NAME_NameOfSavingApplication") },
                            { "File Size", GetLocalization("PROPERTY_NAME_FileSize") },
                            { "Number of Sheets", GetLocalization("PROPERTY_NAME_NumberOfSheets") },
                            { "Number of Objects", GetLocalization("PROPERTY_NAME_NumberOfObjects") },
                            { "Status", GetLocalization("PROPERTY_NAME_Status") }
                        }
                    },
                    {
                        "DocumentSummaryInformation", new Dictionary<string, string>() {
                            { "Category", GetLocalization("PROPERTY_NAME_Category") },
                            { "Manager", GetLocalization("PROPERTY_NAME_Manager") },
                            { "Company", GetLocalization("PROPERTY_NAME_Company") }
                        }
                    },
                    {
                        "ProjectInformation", new Dictionary<string, string>() {
                            { "Document Number", GetLocalization("PROPERTY_NAME_DocumentNumber") },
                            { "Revision", GetLocalization("PROPERTY_NAME_Revision") },
                            { "Project Name", GetLocalization("PROPERTY_NAME_ProjectName") }
                        }
                    },
                    {
                        "MechanicalModeling", new Dictionary<string, string>() {
                            { "Material", GetLocalization("PROPERTY_NAME_Material") },
                            { "Face Style", GetLocalization("PROPERTY_NAME_FaceStyle") },
                            { "Fill Style", GetLocalization("PROPERTY_NAME_FillStyle") },
                            { "Virtual Style", GetLocalization("PROPERTY_NAME_VirtualStyle") },
                            { "Coef. of Thermal Exp", GetLocalization("PROPERTY_NAME_CoefOfThermalExp") },
                            { "Thermal Conductivity", GetLocalization("PROPERTY_NAME_ThermalConductivity") },
                            { "Specific Heat", GetLocalization("PROPERTY_NAME_SpecificHeat") },
                            { "Modulus of Elasticity", GetLocalization("PROPERTY_NAME_ModulusOfElasticity") },
                            // Thre is a misspelled version of property name in japan file data to fix PoissonsRatio and PoissionsRatio
                            { "Poisson's Ratio", GetLocalization("PROPERTY_NAME_PoissonsRatio") },
                            { "Poission's Ratio", GetLocalization("PROPERTY_NAME_PoissionsRatio") },
                            { "Yield Stress", GetLocalization("PROPERTY_NAME_YieldStress") },
                            { "Ultimate Stress", GetLocalization("PROPERTY_NAME_UltimateStress") },
                            { "Elongation", GetLocalization("PROPERTY_NAME_Elongation") }
                        }
                    }
                };
            }
        }

        /// <summary>
        /// Translated captions for property-set names, keyed by the same set names as
        /// LocalizedPropertyNames plus the Custom set.
        /// </summary>
        public static Dictionary<string, string> LocalizedGroupNames
        {
            get
            {
                // The Custom key comes from CustomPropertySetName, a static readonly field
                // declared further down. That works because this getter reads the field only after
                // static initialization has set it, so the group key always equals that constant.
                return new Dictionary<string, string>()
                {
                    { "SummaryInformation", GetLocalization("GROUP_NAME_SummaryInformation") },
                    { "ExtendedSummaryInformation", GetLocalization("GROUP_NAME_ExtendedSummaryInformation") },
                    { "DocumentSummaryInformation", GetLocalization("GROUP_NAME_DocumentSummaryInformation") },
                    { CustomPropertySetName, GetLocalization("GROUP_NAME_Custom") },
                    { "ProjectInformation", GetLocalization("GROUP_NAME_ProjectInformation") },
                    { "MechanicalModeling", GetLocalization("GROUP_NAME_MechanicalModeling") }
                };
            }
        }

        #endregion

        // culture used for posting messages to edge bars
        public static CultureInfo CurrentCulture = new CultureInfo("en-US");

        /// <summary>
        /// These values are static readonly rather than const, so other assemblies read them at run
        /// time instead of compiling the literal in. MaxComparisonSteps equals ComparisonStep6
        /// below.
        /// </summary>
        public static readonly int MaxComparisonSteps = 6;

        // Comparison step 5 is when we generate the images for the report. If we want to speed up part compare, -
        // we could do this step after the comparison is done. This would also mean that if you generate more than 1, -
        // report you would still have all images, and would not have to regenerate them. This step is moved to after -
        // step 6, so that it would not affect existing functions
        public static readonly int ComparisonStep5 = 5;

        /// <summary>
        /// Same value as MaxComparisonSteps, so step 6 is the highest step number counted.
        /// </summary>
        public static readonly int ComparisonStep6 = 6;

        /// <summary>
        /// BoxTolerance (1e-06) is 10,000 times smaller than BodyFaceTolerance (0.01). Neither
        /// value carries a unit here.
        /// </summary>
        public static readonly double BodyFaceTolerance = 0.01;

        public static readonly double BoxTolerance = 1e-06;

        // flag for hiding close button on message box
        public static readonly int DisableCloseButtonPropery = 0x0200;

        // Number that holds the ID of the help topics
        public static readonly IntPtr HelpID = new IntPtr(100757);

        // Help command used to open the right help page for Visual Basic commands
        public static readonly string HelpCommandWindow = "JContextHelpByHelpID";

        // Part Compare registry settings large path for write log files
        public static readonly string RegistrySettingsPath = "General\\SolidEdgeCompareModels";

        /// <summary>
        /// Copy option text
        /// </summary>
        public static readonly string ContextMenuCopyItem = "Copy";

        /// <summary>
        /// Name of the part that is created while comparing two models
        /// </summary>
        public static readonly string ComparisonSuffix = "comparison";

        /// <summary>
        /// Name of the part extension
        /// </summary>
        public static readonly string PartDocumentExtension = ".par";

        /// <summary>
        /// Name of the sheet metal extension
        /// </summary>
        public static readonly string SheetMetalDocumentExtension = ".psm";

        /// <summary>
        /// Name of the assembly extension
        /// </summary>
        public static readonly string AssemblyDocumentExtension = ".asm";

        /// <summary>
        /// Name of the design body
        /// </summary>
        public static readonly string DesignBodyName = "Design Body";

        /// <summary>
        /// Temp folder used to store temporary snapshot images and reports
        /// </summary>
        public static readonly string TmpFolderName = "CompareModels";

        /// <summary>
        /// Template ansi inch name
        /// </summary>
        public static readonly string TemplateAnsiInch = "ANSI Inch";

        /// <summary>
        /// Template ansi inch part name
        /// </summary>
        public static readonly string TemplateAnsiInchPart = "ansi inch part.par";

        /// <summary>
        /// Template ansi inch sheetmetal name
        /// </summary>
        public static readonly string TemplateAnsiInchSheetMetal = "ansi inch sheet metal.psm";

        /// <summary>
        /// Template ansi inch assembly name
        /// </summary>
        public static readonly string TemplateAnsiInchAssembly = "ansi inch assembly.asm";

        /// <summary>
        /// Registry key name for MRU for Part Compare
        /// </summary>
        public static readonly string MRU1RegistryKey = "MRU";

        /// <summary>
        /// Registry key name for MRUex for Part Compare
        /// </summary>
        public static readonly string MRU2RegistryKey = "MRUex";

        /// <summary>
        /// Result-category names are plain identifiers that never go through GetLocalization. They
        /// stay the same whatever localization source is set, unlike the translated captions above.
        /// </summary>
        public static readonly string AddedVolume = "AddedVolume";

        public static readonly string RemovedVolume = "RemovedVolume";

        public static readonly string CommonVolume = "CommonVolume";

        public static readonly string TranslatedVolume = "TranslatedVolume";

        public static readonly string ModifiedVolume = "ModifiedVolume";

        public static readonly string ChangedPosition = "ChangedPosition";

        public static readonly string ChangedFaces = "ChangedFaces";

        public static readonly string UnalteredFaces = "UnalteredFaces";

        public static readonly string NewFaces = "NewFaces";

        /// <summary>
        /// Color used for the combined model to show the added volume
        /// </summary>
        public static int DefaultAddedVolumeId = unchecked((int)0x8000000C);

        /// <summary>
        /// Color used for the combined model to show the common volume
        /// </summary>
        public static int DefaultCommonVolumeId = unchecked((int)0x80000024);

        /// <summary>
        /// ByStyle Glass color
        /// </summary>
        public static int GlassStyleId = unchecked((int)0x80000070);

        /// <summary>
        /// Color used for the translated faces
        /// </summary>
        public static int TranslatedFaceStyleId = unchecked((int)0x8000002C);

        /// <summary>
        /// Excluded colors id values used for removing background colors from symmetric difference
        /// </summary>
        public static readonly HashSet<int> ExcludedColor = new HashSet<int>()
        {
            unchecked((int)0x8000000F),
            unchecked((int)0x8000000E),
            unchecked((int)0x80000010),
            unchecked((int)0x80000011)
        };

        /// <summary>
        /// Character used to split path for assembly documents
        /// </summary>
        public static readonly char AssemblyNameDelimiter = '!';

        /// <summary>
        /// Character used to split path for assembly documents in tree browser
        /// </summary>
        public static readonly char AssemblyTreeDelimiter = ':';

        /// <summary>
        /// Custom property for density
        /// </summary>
        public static readonly string PhysicalProperties_Density = "PhysicalProperties_Density";

        /// <summary>
        /// Custom property for accuracy
        /// </summary>
        public static readonly string PhysicalProperties_Accuracy = "PhysicalProperties_Accuracy";


        // -> This will change when new formats for reports are added <-
        /// <summary>
        /// 3D PDF report file extension
        /// </summary>
        public static readonly string PDF3DReportExtension = ".pdf";

        /// <summary>
        /// Word report file extension
        /// </summary>
        public static readonly string WordReportExtension = ".docx";

        /// <summary>
        /// HTML report file extension
        /// </summary>
        public static readonly string HtmlReportExtension = ".html";

        /// <summary>
        /// 3D PDF report file view constants
        /// </summary>
        public static readonly string ReportModel_Views3D_Reference = "reference";
        /// <summary>
        /// The 3D view names "reference", "modified" and "result" are lowercase literals. Default
        /// string equality is ordinal and case-sensitive, so a differently cased name does not
        /// match them.
        /// </summary>
        public static readonly string ReportModel_Views3D_Modified = "modified";
        public static readonly string ReportModel_Views3D_Result = "result";

        /// <summary>
        /// HTML Report images extension (used for template)
        /// </summary>
        public static readonly string HTMLReport_ImageExtension = ".png";

        /// <summary>
        /// Besides the ".png" default above, the HTML report names ".jpg" and ".bmp". Each includes
        /// the leading dot, like the other extension constants.
        /// </summary>
        public static readonly string HTMLReport_JpgImageExtension = ".jpg";

        public static readonly string HTMLReport_BmpImageExtension = ".bmp";

        /// <summary>
        /// HTML XSLT template resource name
        /// </summary>
        public static readonly string HTMLReport_TransformTemplateResource = "PartCompare.Application.Reports.ReportToHTMLTransformation.xslt";

        /// <summary>
        /// HTML report style resource
        /// </summary>
        public static readonly string HTMLReport_StyleResource = "PartCompare.Application.Reports.ReportToHTMLCssStyle.css";

        /// <summary>
        /// HTML report style filename
        /// </summary>
        public static readonly string HTMLReport_StyleFilename = "style.css";

        /// <summary>
        /// Suffix for the HTMl report images folder
        /// </summary>
        public static readonly string HTMLReport_FilesDirectorySufix = "_files";

        /// <summary>
        /// Word report windows registry application key
        /// </summary>
        public static readonly string WordReport_WordApplicationRegistryKey = "Word.Application";

        /// <summary>
        /// Template resource name
        /// </summary>
        public static readonly string WordReport_Template = "PartCompare.Application.Reports.ReportToWordTemplate.docx";

        // Report template content control IDs
        public static readonly string WordReport_Section_Title = "Title";
        /// <summary>
        /// These are the section IDs after Title, six in all counting Title. They are plain
        /// untranslated strings, unlike the section captions from ReportsTemplateSTRIDs.
        /// </summary>
        public static readonly string WordReport_Section_PropertiesComparison = "PropertiesComparison";
        public static readonly string WordReport_Section_MassProperties = "MassProperties";
        public static readonly string WordReport_Section_ModelViews = "ModelViews";
        public static readonly string WordReport_Section_OptionsUsed = "OptionsUsed";
        public static readonly string WordReport_Section_AssembliesComparePartLevel = "AssembliesComparePartLevel";

        /// <summary>
        /// Normal style name for Word 2007+
        /// </summary>
        public static readonly string WordReport_Style_Normal = "Normal";

        /// <summary>
        /// This property will be excluded if it exists in both documents (it makes no sense to compare them or it is statistical -
        /// change every save)
        /// </summary>
        public static readonly HashSet<string> ExcludedProperties = new HashSet<string>()
        {
            "Keywords",
            "Last Author",
            "Číslo revize",
            "Total Editing Time",
            "Last Print Date",
            "Origination Date",
            "Number of pages",
            "Number of words",
            "Number of characters",
            "Application Name",
            "Security",
            "DocumentID",
            "Uživatelské jméno",
            "Místo tvorby",
            "Hardware",
            "FriendlyUserName",
            "Presentation Format",
            "Byte Count",
            "Hidden Objects",
            "Lines",
            "Paragraphs",
            "Slides",
            "Poznámky",
            "Multimedia Clips",
            "Stichwörter",
            "Letzer Autor",
            "Revisionsnummer",
            "Bearbeitungszeit",
            "Letztes Druckdatum",
            "Ursprungsdatum",
            "Seitenzahl",
            "Wortzahl",
            "Zeichenanzahl",
            "Anwendungsname",
            "Datensicherheit",
            "Dokument-ID",
            "Benutzername",
            "Erstellungsort",
            "Normteil",
            "Benutzeranzeigename",
            "Präsentationsformat",
            "Anzahl der Bytes",
            "Verdeckte Objekte",
            "Linien",
            "Absätze",
            "Folien",
            "Notizen",
            "Multimediaclips",
            "Parole chiave",
            "Ultimo autore",
            "Numero revisione",
            "Tempo totale di modifica",
            "Ultima data di stampa",
            "Data di origine",
            "Num. di pagine",
            "Num. di parole",
            "Num. di caratteri",
            "Nome applicazione",
            "Sicurezza",
            "DocumentID",
            "Nome_utente",
            "CreationLocale",
            "Hardware",
            "FriendlyUserName",
            "Formato di presentazione",
            "Totale byte",
            "Oggetti nascosti",
            "Linee",
            "Paragrafi",
            "Diapositive",
            "Note",
            "Clip Multimediali",
            "キーワード",
            "更新者",
            "改訂番号",
            "編集時間",
            "最終印刷日",
            "元の作成日時",
            "ページ数",
            "単語数",
            "文字数",
            "アプリケーション名",
            "セキュリティ",
            "DocumentID",
            "ユーザー名",
            "作成ロケール",
            "非切断部品",
            "FriendlyUserName",
            "プレゼンテーション形式",
            "バイト数",
            "非表示のスライド数",
            "行数",
            "段落数",
            "スライド数",
            "注記",
            "マルチメディア クリップ数",
            "키워드",
            "최종 작성자",
            "리비전 번호",
            "총 편집 시간",
            "최종 인쇄 날짜",
            "시작 날짜",
            "쪽 수",
            "단어 수",
            "문자 수",
            "응용 프로그램 이름",
            "보안",
            "DocumentID",
            "사용자 이름",
            "CreationLocale",
            "하드웨어",
            "FriendlyUserName",
            "프레젠테이션 형식",
            "바이트 수",
            "숨겨진 오브젝트",
            "선",
            "문단",
            "슬라이드",
            "노트",
            "멀티미디어 클립",
            "Słowa kluczowe",
            "Ostatni autor",
            "Numer rewizji",
            "Całkowity czas edycji",
            "Data ostatniego wydruku",
            "Data powstania",
            "Liczba stron",
            "Liczba słów",
            "Liczba znaków",
            "Nazwa aplikacji",
            "Zabezpieczenie",
            "ID dokumentu",
            "Nazwa użytkownika",
            "CreationLocale",
            "Części konstrukcyjne",
            "FriendlyUserName",
            "Format prezentacji",
            "Liczba bajtów",
            "Obiekty ukryte",
            "Linie",
            "Akapity",
            "Slajdy",
            "Uwagi",
            "Klipów multimedialnych",
            "Palavras-chave",
            "Último Autor",
            "Número da revisão",
            "Tempo total de edição",
            "Data da Última Impressão",
            "Data de Criação",
            "Número de páginas",
            "Número de palavras",
            "Número de caracteres",
            "Nome do aplicativo",
            "Segurança",
            "ID do Documento",
            "Nome do Usuário",
            "Local de Criação",
            "Ferragem",
            "FriendlyUserName",
            "Formato de Apresentação",
            "Contagem de Bytes",
            "Objetos Ocultos",
            "Linhas",
            "Parágrafos",
            "Slides",
            "Notas",
            "Clipes Multimídia",
            "關鍵字",
            "最終作者",
            "版本號",
            "總編輯時間",
            "上次列印日期",
            "建立日期",
            "頁數",
            "字數",
            "字元數",
            "應用程式名",
            "安全性",
            "文件 ID",
            "使用者名稱",
            "建立語言環境",
            "緊固件",
            "友好使用者名稱",
            "投影片格式",
            "位元組數",
            "隱藏物件",
            "列",
            "段落",
            "投影片張數",
            "備註",
            "多媒體剪輯",
            "关键字",
            "最终作者",
            "版本号",
            "总编辑时间",
            "上次打印日期",
            "创建日期",
            "页数",
            "字数",
            "字符数",
            "应用程序名",
            "安全性",
            "文档 ID",
            "用户名",
            "创建语言环境",
            "紧固件",
            "友好用户名",
            "幻灯片格式",
            "字节数",
            "隐藏对象",
            "行",
            "段落",
            "幻灯片张数",
            "备注",
            "多媒体剪辑",
            "Keywords",
            "Last Author",
            "Revision Number",
            "Total Editing Time",
            "Last Print Date",
            "Origination Date",
            "Number of pages",
            "Number of words",
            "Number of characters",
            "Application Name",
            "Security",
            "DocumentID",
            "Username",
            "CreationLocale",
            "Hardware",
            "FriendlyUserName",
            "Presentation Format",
            "Byte Count",
            "Hidden Objects",
            "Lines",
            "Paragraphs",
            "Slides",
            "Notes",
            "Multimedia Clips",
            "Palabras clave",
            "Último autor",
            "Número de revisión",
            "Tiempo total de edición",
            "Fecha de última impresión",
            "Fecha de origen",
            "Número de páginas",
            "Número de palabras",
            "Número de caracteres",
            "Nombre de aplicación",
            "Seguridad",
            "DocumentID",
            "Nombre de usuario",
            "CreationLocale",
            "Accesorios",
            "NombreDeUsuarioFamiliar",
            "Formato de presentación",
            "Número de bytes",
            "Objetos ocultos",
            "Líneas",
            "Párrafos",
            "Transparencias",
            "Notas",
            "Clips multimedia",
            "Ключевые слова",
            "Последний автор",
            "Номер ревизии",
            "Время редактирования",
            "Дата печати",
            "Дата создания",
            "Страниц",
            "Слов",
            "Символов",
            "Приложение",
            "Безопасность",
            "DocumentID",
            "Пользователь",
            "CreationLocale",
            "Крепежные детали",
            "FriendlyUserName",
            "Формат",
            "Байт",
            "Скрытых объектов",
            "Строк",
            "Абзацев",
            "Слайдов",
            "Примечания",
            "Клипов",
            "Mots-clés",
            "Dernier auteur",
            "Numéro de révision",
            "Temps total d'édition",
            "Dernière impression",
            "Date d'origine",
            "Nombre de pages",
            "Nombre de mots",
            "Nombre de caractères",
            "Nom de l'application",
            "Sécurité",
            "ID du document",
            "Nom de l'utilisateur",
            "Langue d'origine",
            "Quincaillerie",
            "FriendlyUserName",
            "Format de présentation",
            "Nombre d'octets",
            "Objets cachés",
            "Lignes",
            "Paragraphes",
            "Diapositives",
            "Notes",
            "Clips multimédia",
            "Kulcsszavak",
            "Utoljára szerkesztette",
            "Revíziószám",
            "Összes szerkesztési idő",
            "Utolsó nyomtatás dátuma",
            "Kezdési dátum",
            "Oldalak száma",
            "Szavak száma",
            "Karakterek száma",
            "Alkalmazás neve",
            "Biztonság",
            "DokumentumID",
            "Felhasználó",
            "Készítési nyelv",
            "Hardver",
            "FriendlyUserName",
            "Bemutató formátum",
            "Bájtszám",
            "Rejtett objektumok",
            "Sorok",
            "Bekezdések",
            "Diák száma",
            "Jegyzetek",
            "Multimédia klippek"
        };

        /// <summary>
        /// "Area", "Volume" and "Center of Gravity" are untranslated property names. They differ
        /// from the localized Area, Volume and CenterOfGravity captions, which go through
        /// GetLocalization.
        /// </summary>
        public static readonly string SurfaceAreaProperty = "Area";

        public static readonly string VolumeProperty = "Volume";

        public static readonly string CenterOfGravityProperty = "Center of Gravity";

        /// <summary>
        /// The backslash in the format string makes "%" a literal character instead of the percent
        /// specifier, which would multiply the value by 100. For example, 12.3456 formats as
        /// "12.35%"; without the escape it would format as "1234.56%".
        /// </summary>
        public static readonly string PercentFormat = "0.00\\%";

        /// <summary>
        /// Separator between components; joining 1, 2 and 3 with it gives "1, 2, 3".
        /// </summary>
        public static readonly string CoordinateSplitByComma = ", ";

        /// <summary>
        /// Name of the custom property set; LocalizedGroupNames uses it as a key.
        /// </summary>
        public static readonly string CustomPropertySetName = "Custom";

        /// <summary>
        /// Plain property name, used without translation, unlike the localized Status caption.
        /// </summary>
        public static readonly string StatusPropertyName = "Status";

        /// <summary>
        /// Seven lowercase view names, matching the seven views captioned in WordReport_View_Names.
        /// </summary>
        public static readonly string GetCommonViewsRequest_iso = "iso";
        public static readonly string GetCommonViewsRequest_front = "front";
        public static readonly string GetCommonViewsRequest_back = "back";
        public static readonly string GetCommonViewsRequest_left = "left";
        public static readonly string GetCommonViewsRequest_right = "right";
        public static readonly string GetCommonViewsRequest_top = "top";
        public static readonly string GetCommonViewsRequest_bottom = "bottom";

        /// <summary>
        /// Labels that each name three components: XYZ for a point, IxxIyyIzz and IxyIxzIyz for
        /// inertia terms, and X1Y1Z1 to X3Y3Z3 for three separate vectors.
        /// </summary>
        public static readonly string XYZ = "(X, Y, Z)";
        public static readonly string IxxIyyIzz = "(Ixx, Iyy, Izz)";
        public static readonly string IxyIxzIyz = "(Ixy, Ixz, Iyz)";
        public static readonly string X1Y1Z1 = "(X1, Y1, Z1)";
        public static readonly string X2Y2Z2 = "(X2, Y2, Z2)";
        public static readonly string X3Y3Z3 = "(X3, Y3, Z3)";

        /// <summary>
        /// Single-axis labels, the one-letter counterparts of XYZ.
        /// </summary>
        public static readonly string XCoordindate = "X";
        public static readonly string YCoordinate = "Y";
        public static readonly string ZCoordinate = "Z";

        /// <summary>
        /// ReportsTemplateSTRIDs reads this on each access and stores it as the
        /// STRID_ResultGeometry value without translation. It is a writable static, so the next
        /// read of that dictionary sees whatever was last assigned here.
        /// </summary>
        public static string StrResultGeometry = "";
    }
}
