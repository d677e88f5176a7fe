/*
 * Turns a comparison result into a set of report models that XmlSerializer can write, with a
 * public parameterless constructor on each type for that purpose. ReportModel's constructor reads
 * the result's settings and property lists and fills nested list-based models: title rows, grouped
 * property comparisons, mass properties, options used, legend colors and assembly part statuses.
 * Bitmaps, the source result and the path stay out of the XML. Each ComparisonItem fixes its
 * Highlight flag when it is built, by comparing the reference and modified strings.
 */
using PartCompare.Domain.Entities;
using PartCompare.Domain.Enumerations;
using System;
using System.Collections.Generic;
using System.Drawing;
using System.Linq;
using System.Security.Principal;
using System.Xml.Serialization;

namespace PartCompare.Application
{
    public class ReportModel
    {
        public bool Show3DViews;
        public bool ShowFrontView;
        public bool ShowTopView;
        public bool ShowLeftSideView;
        public bool ShowBackView;
        public bool ShowBottomView;
        public bool ShowRightSideView;
        public bool ShowAssemblyCompare;
        public string FilesDirectoryName;
        public bool ShowProperties;
        public ReportTitleModel Title;
        public ReportPropertiesComparisonModel PropertiesComparison;
        public ReportMassPropertiesModel MassProperties;
        public ReportOptionsUsedModel OptionsUsed;
        public ReportColorLegendModel Legend;
        public AssemblyPartsCompareModel AssemblyCompare;
        /// <summary>
        /// Kept only in memory for the report generator and excluded from the XML output; these
        /// getter-only values are set only by the constructors.
        /// </summary>
        [XmlIgnore]
        public Dictionary<CommonViews, Bitmap> ReferenceViews3D { get; }
        [XmlIgnore]
        public Dictionary<CommonViews, Bitmap> WorkingViews3D { get; }
        [XmlIgnore]
        public ComparisonResult Result { get; }
        [XmlIgnore]
        public string Path { get; }

        public ReportModel() { }

        /// <summary>
        /// Requires a non-null result with non-null Settings. Title, OptionsUsed, Legend and
        /// AssemblyCompare are always built, while PropertiesComparison and MassProperties stay
        /// null unless properties were compared.
        /// </summary>
        public ReportModel(ComparisonResult result, string exportPath)
        {
            FilesDirectoryName = Reports.HtmlReport.GetFilesDirectoryName(exportPath);
            Result = result;
            Path = exportPath;
            ShowProperties = result.Settings.CompareProperties;
            Show3DViews = result.Settings.CompareGeometry;
            // False for both a null and an empty dictionary.
            ShowAssemblyCompare = result.AssemblyCompare != null && result.AssemblyCompare.Any();

            Title = new ReportTitleModel(Result.Settings, Path);

            if (ShowProperties)
            {
                PropertiesComparison = new ReportPropertiesComparisonModel(
                    result.ReferenceModelProperties,
                    result.WorkingModelProperties);

                MassProperties = new ReportMassPropertiesModel(
                    result.ReferenceModelProperties,
                    result.WorkingModelProperties);
            }

            OptionsUsed = new ReportOptionsUsedModel(Result.Settings);
            Legend = new ReportColorLegendModel(Result.Legend);
            // An empty dictionary replaces a null one so that the model becomes an empty list
            // instead of failing on Select.
            AssemblyCompare = new AssemblyPartsCompareModel(Result.AssemblyCompare ?? new Dictionary<string, string>());
        }

        /// <summary>
        /// The chained constructor runs first. Both dictionaries must be non-null, and a view is
        /// shown only when both sides have it. For example, a front view only in the reference
        /// gives ShowFrontView false. Show3DViews still comes only from the settings.
        /// </summary>
        public ReportModel(
            ComparisonResult result,
            string exportPath,
            Dictionary<CommonViews, Bitmap> referenceViews3D,
            Dictionary<CommonViews, Bitmap> workingViews3D)
            : this(result, exportPath)
        {
            ReferenceViews3D = referenceViews3D;
            WorkingViews3D = workingViews3D;
            ShowFrontView = ReferenceViews3D.ContainsKey(CommonViews.FrontView) && WorkingViews3D.ContainsKey(CommonViews.FrontView);
            ShowTopView = ReferenceViews3D.ContainsKey(CommonViews.TopView) && WorkingViews3D.ContainsKey(CommonViews.TopView);
            ShowLeftSideView = ReferenceViews3D.ContainsKey(CommonViews.LeftSideView) && WorkingViews3D.ContainsKey(CommonViews.LeftSideView);
            ShowBackView = ReferenceViews3D.ContainsKey(CommonViews.BackView) && WorkingViews3D.ContainsKey(CommonViews.BackView);
            ShowBottomView = ReferenceViews3D.ContainsKey(CommonViews.BottomView) && WorkingViews3D.ContainsKey(CommonViews.BottomView);
            ShowRightSideView = ReferenceViews3D.ContainsKey(CommonViews.RightSideView) && WorkingViews3D.ContainsKey(CommonViews.RightSideView);
        }
    }

    public class ReportTitleModel : List<Item>
    {
        public ReportTitleModel() { }
        /// <summary>
        /// Adds rows in a fixed order: the report file name, the reference and working display
        /// names, the current local time, and the current Windows account name.
        /// </summary>
        public ReportTitleModel(ComparisonSettings settings, string path)
        {
            var dir = System.IO.Path.GetDirectoryName(path);
            var file = System.IO.Path.GetFileName(path);
            this.Add(new Item(AppConstants.ReportTitleModel_ReportName, file));
            this.Add(new Item(AppConstants.ReportTitleModel_ReferenceDocument, settings.ReferenceDisplayName));
            this.Add(new Item(AppConstants.ReportTitleModel_ModifiedDocument, settings.WorkingDisplayName));
            this.Add(new Item(AppConstants.ReportTitleModel_CreatedOn, DateTime.Now.ToString()));
            var me = WindowsIdentity.GetCurrent().Name;
            this.Add(new Item(AppConstants.ReportTitleModel_CreatedBy, me));
        }
    }

    public class ReportPropertiesComparisonModel : List<ComparisonGroup>
    {
        public ReportPropertiesComparisonModel() { }

        /// <summary>
        /// Leaves the list empty when either side is null or has no properties. It builds one group
        /// per distinct reference group, except the center-of-gravity group, so a group found only
        /// in the working model is not listed.
        /// </summary>
        public ReportPropertiesComparisonModel(DocumentProperties referenceModelProperties, DocumentProperties modifiedModelProperties, bool skipProperties = true)
        {
            if (modifiedModelProperties == null || referenceModelProperties == null || !modifiedModelProperties.Any() || !referenceModelProperties.Any())
            {
                return;
            }

            // Distinct keeps the order in which each group first appears, so the groups follow the
            // reference property order.
            referenceModelProperties.Select(x => x.Group).Distinct().Where(x => x != AppConstants.CenterOfGravityProperty).ToList().ForEach(g =>
            {
                Add(new ComparisonGroup(g,
                    referenceModelProperties,
                    modifiedModelProperties, skipProperties));
            });
        }
    }

    public class ReportMassPropertiesModel : List<ComparisonItem>
    {
        public ReportMassPropertiesModel() { }

        /// <summary>
        /// Adds rows in the order area, volume, center of gravity, and each row appears only when
        /// both sides have a valid match.
        /// </summary>
        public ReportMassPropertiesModel(DocumentProperties referenceModelProperties, DocumentProperties modifiedModelProperties)
        {
            AddValues(AppConstants.SurfaceAreaProperty, AppConstants.Area, referenceModelProperties, modifiedModelProperties);
            AddValues(AppConstants.VolumeProperty, AppConstants.Volume, referenceModelProperties, modifiedModelProperties);
            AddValues(AppConstants.CenterOfGravityProperty, AppConstants.CenterOfGravity, referenceModelProperties, modifiedModelProperties);
        }

        /// <summary>
        /// Finds each side by matching the internal name against either Name or Group, and only if
        /// that fails, the localized name. The row key is always the localized name.
        /// </summary>
        private void AddValues(string name, string localizedName, DocumentProperties referenceModelProperties, DocumentProperties modifiedModelProperties)
        {
            // get values - in events when we compare 2 independent Part instances, the property group name is the main group "Custom". The localized name is the global group, where we have properties earlier intended with localized values.
            var modifiedValue = modifiedModelProperties?.FirstOrDefault(x => x.Name == name || x.Group == name);
            var referenceValue = referenceModelProperties?.FirstOrDefault(x => x.Name == name || x.Group == name);
            // get the localized values, if we still got null for the referenceValue or modifiedValue.
            if (referenceValue == null)
            {
                referenceValue = referenceModelProperties?.FirstOrDefault(x => x.Name == localizedName || x.Group == localizedName);
            }
            if (modifiedValue == null)
            {
                modifiedValue = modifiedModelProperties?.FirstOrDefault(x => x.Name == localizedName || x.Group == localizedName);
            }

            if (referenceValue == null || modifiedValue == null)
            {
                return;
            }

            if (!referenceValue.IsValid || !modifiedValue.IsValid)
            {
                return;
            }

            // Trimming stops leading or trailing spaces from counting as a difference, and a null
            // value shows as NA.
            var modifiedStr = (modifiedValue?.Value ?? AppConstants.NA).Trim();
            var referenceStr = (referenceValue?.Value ?? AppConstants.NA).Trim();
            Add(new ComparisonItem(localizedName, referenceStr, modifiedStr));
        }
    }

    /// <summary>
    /// Only the added, common and translated volume colors are converted to strings for the report;
    /// the source legend is not serialized.
    /// </summary>
    public class ReportColorLegendModel
    {
        [XmlIgnore]
        public ComparisonLegend Source;
        public string AddedVolume;
        public string CommonVolume;
        public string TranslatedVolume;
        public ReportColorLegendModel() { }

        public ReportColorLegendModel(ComparisonLegend legend)
        {
            Source = legend;
            AddedVolume = ColorToHexString(legend.AddedVolume.Color);
            CommonVolume = ColorToHexString(legend.CommonVolume.Color);
            TranslatedVolume = ColorToHexString(legend.TranslatedVolume.Color);
        }

        /// <summary>
        /// Gets the color in hex string.
        /// </summary>
        /// <param name="c">The c.</param>
        /// <returns></returns>
        private string ColorToHexString(Color c)
        {
            // Alpha is dropped. For example, R=255, G=128, B=0 gives "#FF8000".
            return $"#{c.R:X2}{c.G:X2}{c.B:X2}";
        }
    }

    public class ReportOptionsUsedModel : List<Item>
    {
        public ReportOptionsUsedModel() { }

        /// <summary>
        /// The tolerance uses the percent format, and the document type's enum name is split from
        /// camel case into ordinary words.
        /// </summary>
        public ReportOptionsUsedModel(ComparisonSettings settings)
        {
            this.Add(new Item(AppConstants.ReportOptionsUsedModel_VolumetricTolerance, settings.VolumePercentageTolerance.ToString(AppConstants.PercentFormat)));
            this.Add(new Item(AppConstants.ReportOptionsUsedModel_DocumentType, settings.DocumentType.ToString().CamelCaseToOrdinaryString()));
            this.Add(new Item(AppConstants.ReportOptionsUsedModel_ReferenceCoordinateSystem, settings.ReferenceModelCoordinateSystemName));
            this.Add(new Item(AppConstants.ReportOptionsUsedModel_WorkingCoordinateSystem, settings.WorkingModelCoordinateSystemName));
        }
    }

    public class AssemblyPartsCompareModel : List<Item>
    {
        public AssemblyPartsCompareModel() { }

        /// <summary>
        /// The dictionary must be non-null. Each key is kept as it is, and each value goes from
        /// camel case to ordinary words.
        /// </summary>
        public AssemblyPartsCompareModel(Dictionary<string, string> assemblyCompare)
        {
            AddRange(assemblyCompare.Select(x => new Item(x.Key, x.Value.CamelCaseToOrdinaryString())));
        }
    }

    public class Item
    {
        [XmlAttribute] public string Key;
        [XmlAttribute] public string Value;

        public Item() { }

        public Item(string key, string value)
        {
            Key = key;
            Value = value;
        }
    }

    /// <summary>
    /// Id holds the raw group name and Name its display form, and Items holds one row per property
    /// name in the group.
    /// </summary>
    public class ComparisonGroup
    {
        [XmlAttribute] public string Id;
        [XmlElement] public string Name;
        [XmlArray] public List<ComparisonItem> Items;

        public ComparisonGroup()
        {
            Items = new List<ComparisonItem>();
        }

        public ComparisonGroup(string id, IEnumerable<ComparisonItem> items)
        {
            Id = id;
            Name = Id.CamelCaseToOrdinaryString();
            Items = items.ToList();
        }

        /// <summary>
        /// Throws when either side is null. Valid properties are keyed by name, so a duplicate name
        /// within the group throws inside the try, and the empty catch leaves Items empty.
        /// </summary>
        public ComparisonGroup(string id, DocumentProperties referenceModelProperties, DocumentProperties modifiedModelProperties, bool skipProperties = true) : this()
        {
            if (referenceModelProperties == null || modifiedModelProperties == null)
            {
                throw new ArgumentNullException("items");
            }

            // Temporarily for evaluation purpose, skip displaying properties "Center Of Gravity", "Volume" and "Surface Area" for the final comparison.
            var skipProps = new[] { AppConstants.CenterOfGravityProperty, AppConstants.SurfaceAreaProperty, AppConstants.VolumeProperty };
            try
            {
                Id = id;
                Name = Id.CamelCaseToOrdinaryString();

                var propsReferenceModel = referenceModelProperties.Where(x => x.Group == id && x.IsValid).ToDictionary(x => x.Name, x => x.Value);
                var propsModifiedModel = modifiedModelProperties.Where(x => x.Group == id && x.IsValid).ToDictionary(x => x.Name, x => x.Value);
                // The working side's names come first, then the names only the reference has. For
                // example, reference {A,B} and working {B,C} give B, C, A, and A's modified value
                // becomes NA.
                var propsPerReference = propsModifiedModel.Keys.Union(propsReferenceModel.Keys);
                foreach (var prop in propsPerReference)
                {
                    // Surface area, volume and center of gravity are dropped only while
                    // skipProperties is true.
                    if (skipProps.Contains(prop) && skipProperties)
                        continue;

                    var modifiedStr = (propsModifiedModel.ContainsKey(prop) ? propsModifiedModel[prop] : AppConstants.NA).Trim();
                    var referenceStr = (propsReferenceModel.ContainsKey(prop) ? propsReferenceModel[prop] : AppConstants.NA).Trim();
                    Items.Add(new ComparisonItem(prop, referenceStr, modifiedStr));
                }
            }
            catch
            {
            }
        }
    }

    /// <summary>
    /// One report row comparing a single value, serialized as XML attributes.
    /// </summary>
    public class ComparisonItem
    {
        [XmlAttribute] public string Key;
        [XmlAttribute] public string ReferenceValue;
        [XmlAttribute] public string ModifiedValue;
        [XmlAttribute] public bool Highlight;

        public ComparisonItem()
        {
        }

        public ComparisonItem(string key, string referenceValue, string modifiedValue)
        {
            Key = key;
            ReferenceValue = referenceValue;
            ModifiedValue = modifiedValue;
            // Computed once with an ordinal, case-sensitive comparison, so "NA" against "10"
            // highlights and later changes to the values do not update it.
            Highlight = ReferenceValue != ModifiedValue;
        }
    }
}
