/*
 * Backs a form that compares two Solid Edge documents, a reference and a working one, and owns the
 * state shared by the comparison, its legend, its settings and its report. LoadPart opens a chosen
 * file through DocumentFactory and checks it. It fills the document's family member list, model
 * tree and coordinate system list, then shows the file in the 3D viewer. A change to either
 * document's Model recomputes IsComparisonEnabled. Assigning GeometryComparisonResult recomputes
 * IsReportEnabled. The face style methods fill or reconcile the color pickers, and
 * SetupUnitsOfMeasure builds unit label maps for display.
 */
using System;
using System.Collections.Generic;
using System.ComponentModel;
using System.Linq;
using System.Threading.Tasks;
using System.Windows.Forms;
using PartCompare.Application;
using PartCompare.Application.Commands;
using PartCompare.Application.Documents;
using PartCompare.Application.Identity;
using PartCompare.Application.Interfaces;
using PartCompare.Domain.Entities;
using PartCompare.Domain.Enumerations;
using PartCompare.Domain.ValueObjects;
using PartCompare.GUI.Properties;
using PartCompare.GUI.Views;
using PartCompare.Utils;
using static PartCompareForSolidEdge.Views.ColorPicker;
using SolidEdge.Constant.Interop;
using SolidEdge.Framework.Interop;

namespace PartCompare.GUI.ViewModels
{
    public sealed class ComparisonViewModel : BaseViewModel, IStorable
    {
        /// <summary>
        /// Backing field for GeometryComparisonResult; writing it directly skips the change
        /// notification and the report flag update done by the property setter.
        /// </summary>
        private ComparisonResult _GeometryComparison;
        /// <summary>
        /// Paths that LoadPart has already loaded successfully; a dirty document whose path is in
        /// this set is not offered for saving again. Entries are added after a successful load and
        /// never removed here.
        /// </summary>
        private HashSet<string> openedDocumentsInTheSession = new HashSet<string>();
        public ComparisonResult GeometryComparisonResult
        {
            get => _GeometryComparison;
            // Any non-null result turns IsReportEnabled on and null turns it off, because
            // CheckReportEnabled runs after every assignment.
            set
            {
                _GeometryComparison = value;
                NotifyChanged(nameof(GeometryComparisonResult));
                CheckReportEnabled();
            }
        }

        public ComparisonSettingsViewModel Settings { get; }

        public ComparisonLegendViewModel Legend { get; }

        public ReportOptions ReportOptions { get; set; }

        /// <summary>
        /// Recomputed only by CheckComparisonEnabled, so it stays false until a Model change is
        /// raised by one of the two documents.
        /// </summary>
        public bool IsComparisonEnabled { get; private set; }

        /// <summary>
        /// Set by CheckReportEnabled and ResetComparisonReport; LoadPart reads it to decide whether
        /// a newly loaded document may overwrite the report's units.
        /// </summary>
        public bool IsReportEnabled { get; private set; }

        public DocumentType DocumentType { get; set; }

        /// <summary>
        /// Replaced as a whole by SetupUnitsOfMeasure; empty until that runs, like the angular and
        /// mass maps below.
        /// </summary>
        public Dictionary<UnitOfMeasureLengthReadoutConstants, string> LinearUnitsMapping { get; private set; }
            = new Dictionary<UnitOfMeasureLengthReadoutConstants, string>();

        public Dictionary<UnitOfMeasureAngleReadoutConstants, string> AngularUnitsMapping { get; private set; }
            = new Dictionary<UnitOfMeasureAngleReadoutConstants, string>();

        public Dictionary<UnitOfMeasureMassReadoutConstants, string> MassUnitsMapping { get; private set; }
            = new Dictionary<UnitOfMeasureMassReadoutConstants, string>();

        /// <summary>
        /// True only while LoadPart refills the coordinate system control, so handlers of that
        /// control can tell the refill apart from a user choice.
        /// </summary>
        public bool IsCSChainging { get; private set; }
        /// <summary>
        /// Set to true only while LoadPart refills the family member list. Selection events raised
        /// during that refill see it as true.
        /// </summary>
        public bool IsFamilyMembersChanging { get; private set; }
        public DocumentViewModel ReferenceDocument { get; }
        public DocumentViewModel WorkingDocument { get; }

        /// <summary>
        /// One handler is attached to both documents, so a Model change on either side recomputes
        /// IsComparisonEnabled.
        /// </summary>
        public ComparisonViewModel()
        {
            Settings = new ComparisonSettingsViewModel();
            Legend = new ComparisonLegendViewModel();
            ReportOptions = new ReportOptions();
            ReferenceDocument = new DocumentViewModel();
            WorkingDocument = new DocumentViewModel();

            ReferenceDocument.PropertyChanged += Settings_PropertyChanged;
            WorkingDocument.PropertyChanged += Settings_PropertyChanged;
        }

        /// <summary>
        /// Loads in order settings, legend, then report options; an exception stops the remaining
        /// steps but is only logged, not rethrown. ReportOptions is null-checked because its setter
        /// is public.
        /// </summary>
        public void Load(ISettingsStorage settingsStorage)
        {
            try
            {
                Settings.Load(settingsStorage);
                Legend.Load(settingsStorage);
                ReportOptions?.Load(settingsStorage);
            }
            catch (Exception ex)
            {
                Logger.Error(ex);
            }
        }

        /// <summary>
        /// Mirrors Load: saves in the same order, and a failure in one step skips the rest and is
        /// only logged.
        /// </summary>
        public void Save(ISettingsStorage settingsStorage)
        {
            try
            {
                Settings.Save(settingsStorage);
                Legend.Save(settingsStorage);
                ReportOptions?.Save(settingsStorage);
            }
            catch (Exception ex)
            {
                Logger.Error(ex);
            }
        }

        /// <summary>
        /// Copies only the distance and mass units into the report options; angular units are not
        /// copied. ToDictionary throws if two entries share a Type, and the indexer throws if
        /// either unit type is absent.
        /// </summary>
        public void SetReportOptions(UnitsOfMeasure unitsOfMeasure)
        {
            if (unitsOfMeasure == null)
            {
                throw new ArgumentNullException(nameof(unitsOfMeasure));
            }

            ReportOptions = ReportOptions ?? new ReportOptions();
            var uom = unitsOfMeasure.OfType<UnitOfMeasure>().ToDictionary(x => x.Type, x => x);
            ReportOptions.LinearUnits = (UnitOfMeasureLengthReadoutConstants)uom[UnitTypeConstants.igUnitDistance].Units;
            ReportOptions.MassUnits = (UnitOfMeasureMassReadoutConstants)uom[UnitTypeConstants.igUnitMass].Units;
        }

        /// <summary>
        /// Sorts by style name with string.Compare, a culture-sensitive, case-sensitive comparison;
        /// a null name sorts before any other name.
        /// </summary>
        public static int CompareFaceStyles(FaceStyle f1, FaceStyle f2)
        {
            return string.Compare(f1.StyleName, f2.StyleName);
        }

        /// <summary>
        /// Drops excluded style IDs, sorts the rest by name, then for each picker either reconciles
        /// its existing items (updateOnly, the default) or rebuilds them. If there are no styles,
        /// or all are excluded, the pickers are left untouched.
        /// </summary>
        public void PopulateBaseFaceStyles(FaceStyles faceStyles, IEnumerable<ColorSelectViewModel> coloeSelectModels, bool updateOnly = true)
        {
            if (faceStyles == null)
            {
                throw new ArgumentNullException(nameof(faceStyles));
            }

            var styles = faceStyles.OfType<FaceStyle>().ToArray();
            if (!styles.Any())
            {
                return;
            }
            var styleList = new List<FaceStyle>();
            foreach (var faceStyle in styles)
            {
                if (AppConstants.ExcludedColor.Contains(faceStyle.StyleID))
                { continue; }
                styleList.Add(faceStyle);
            }

            if (0 >= styleList.Count)
            {
                return;
            }

            // Sorted once and shared by every picker, so all pickers list the styles in the same
            // order.
            var rstyles = styleList.ToArray();
            Array.Sort(rstyles, CompareFaceStyles);

            foreach (var model in coloeSelectModels)
            {
                if (updateOnly)
                {
                    UpdateBaseFaceStyles(model, rstyles);
                }
                else
                {
                    PopulateBaseFaceStyles(model, rstyles);
                }
            }
        }

        /// <summary>
        /// Keeps an item whose tag ID still exists unchanged, including its old color. An item
        /// found only by name gets a new tag with the current ID and color. Any other item is
        /// removed.
        /// </summary>
        private void UpdateBaseFaceStyles(ColorSelectViewModel model, FaceStyle[] faceStyles)
        {
            var toBeRemoved = new List<ColorInfo>();
            foreach (ColorInfo item in model.Picker.Items)
            {
                var faceStyle = faceStyles.FirstOrDefault(x => x.StyleID == (item.Tag as ColoredStyle).Id);
                if (faceStyle == null)
                {
                    faceStyle = faceStyles.FirstOrDefault(x => x.StyleName == item.Text);
                    if (faceStyle == null)
                    {
                        toBeRemoved.Add(item);
                        continue;
                    }
                    else
                    {
                        // Ambient components are scaled by 255 and truncated, so 0.5 becomes 127;
                        // the three-argument FromArgb gives an opaque color.
                        item.Tag = new ColoredStyle()
                        {
                            Id = faceStyle.StyleID,
                            IsChecked = true,
                            Name = model.PartName,
                            Color = System.Drawing.Color.FromArgb((int)(faceStyle.AmbientRed * 255), (int)(faceStyle.AmbientGreen * 255), (int)(faceStyle.AmbientBlue * 255))
                        };
                    }
                }
            }

            // Removal happens in a second loop because changing Picker.Items while the first loop
            // enumerates it would throw.
            foreach (var item in toBeRemoved)
            {
                model.Picker.Items.Remove(item);
            }
        }

        /// <summary>
        /// Rebuilds the picker from scratch. The default selection is the last style whose name
        /// contains model.DefaultColor, since later matches overwrite defTag; with no match the
        /// first item is selected.
        /// </summary>
        private void PopulateBaseFaceStyles(ColorSelectViewModel model, FaceStyle[] faceStyles)
        {
            model.Picker.Items.Clear();
            object defTag = null;
            foreach (var faceStyle in faceStyles)
            {
                var item = new ColorInfo(faceStyle.StyleName, faceStyle.AmbientRed, faceStyle.AmbientGreen, faceStyle.AmbientBlue, new ColoredStyle()
                {
                    Id = faceStyle.StyleID,
                    IsChecked = true,
                    Name = model.PartName,
                    Color = System.Drawing.Color.FromArgb((int)(faceStyle.AmbientRed * 255), (int)(faceStyle.AmbientGreen * 255), (int)(faceStyle.AmbientBlue * 255))
                });
                if (item.Text.Contains(model.DefaultColor))
                {
                    defTag = item.Tag;
                }
                model.Picker.Items.Add(item);
            }

            if (0 < model.Picker.Items.Count)
            {
                if (defTag == null)
                {
                    defTag = (model.Picker.Items[0] as ColorInfo).Tag;
                }
                model.Picker.SelectedTag = defTag;
                // Pushes the new SelectedTag into the bound source at once, as a programmatic
                // assignment may not update the binding; it is skipped when no SelectedTag binding
                // exists.
                model.Picker.DataBindings["SelectedTag"]?.WriteValue();
            }
        }

        /// <summary>
        /// Does nothing without a result model. GetSEDocumentType loads both documents and throws
        /// if either Model is empty or their types differ. The command is sent only when BridgeCQRS
        /// reports a handler; otherwise the call ends quietly.
        /// </summary>
        public async Task ChangeModelDisplayState()
        {
            if (!string.IsNullOrEmpty(GeometryComparisonResult?.ResultModel))
            {
                PartCompare.Domain.Enumerations.DocumentType documentType = GetSEDocumentType();
                var reportLegend = Legend.Map(documentType);
                DocumentFactory factory = new DocumentFactory(SolidEdgeApplication.Instance, documentType);
                ChangeStateCommand request = new ChangeStateCommand()
                    { Factory = factory, Legend = reportLegend, DocumentPath = GeometryComparisonResult.ResultModel, OverlapedBodies = GeometryComparisonResult.OverlapedBodies };
                if (BridgeCQRS.CanHandle(request))
                {
                    await BridgeCQRS.Send(request);
                }
            }
        }

        /// <summary>
        /// Loads the document, passing the read-only flag through, and maps its Solid Edge type to
        /// the domain enum. Any type other than part, sheet metal or assembly throws
        /// NotSupportedException.
        /// </summary>
        public DocumentType GetSEDocumentType(string path, bool bReadOnly = false)
        {
            if (string.IsNullOrEmpty(path))
            {
                throw new ArgumentNullException(nameof(path));
            }
            var doc = DocumentManager.LoadSolidEdgeDocument(path, false, true, bReadOnly);
            switch (doc.Type)
            {
                case DocumentTypeConstants.igPartDocument:
                    return PartCompare.Domain.Enumerations.DocumentType.Part;
                case DocumentTypeConstants.igSheetMetalDocument:
                    return PartCompare.Domain.Enumerations.DocumentType.SheetMetal;
                case DocumentTypeConstants.igAssemblyDocument:
                    return PartCompare.Domain.Enumerations.DocumentType.Assembly;
                default:
                    throw new NotSupportedException();
            }
        }

        /// <summary>
        /// Both documents must be set and of the same Solid Edge type; a part against a sheet metal
        /// document throws InvalidCastException before any mapping is done.
        /// </summary>
        public DocumentType GetSEDocumentType()
        {
            if (string.IsNullOrEmpty(ReferenceDocument.Model) || string.IsNullOrEmpty(WorkingDocument.Model))
            {
                throw new InvalidOperationException("The 'ReferenceModel' and 'ModifiedModel' must be set.");
            }

            var refDoc = DocumentManager.LoadSolidEdgeDocument(ReferenceDocument.Model, false, true, false);
            var wrkDoc = DocumentManager.LoadSolidEdgeDocument(WorkingDocument.Model, false, true, false);

            if (refDoc.Type != wrkDoc.Type)
            {
                throw new InvalidCastException("You can only compare documents of the same type.");
            }

            switch (refDoc.Type)
            {
                case DocumentTypeConstants.igPartDocument:
                    return PartCompare.Domain.Enumerations.DocumentType.Part;
                case DocumentTypeConstants.igSheetMetalDocument:
                    return PartCompare.Domain.Enumerations.DocumentType.SheetMetal;
                case DocumentTypeConstants.igAssemblyDocument:
                    return PartCompare.Domain.Enumerations.DocumentType.Assembly;
                default:
                    throw new NotSupportedException();
            }

        }

        /// <summary>
        /// Returns the chosen path, or null after logging any exception. DisplayAlerts is forced on
        /// for the dialog, and the original value is restored in finally on every path.
        /// </summary>
        public string QuerySEDocumentFilename(DocumentType? docType = null)
        {
            object customProperty = null;
            string PartNumber = string.Empty;
            string Configuration = "";
            bool isPDMControlled = SolidEdgeApplication.Instance.DisplayAlerts;
            bool isPDMEnable = false;
            

            try
            {
                SolidEdgeApplication.Instance.DisplayAlerts = true;
                uint nbr = 1;
                //set filter according to the selected document type
                string filter = GetFileFilter(docType);
                // The type filter limits the dialog to the requested document kind; a null docType
                // shows the generic filter.
                var path = SolidEdgeApplication.Instance.GetOpenFileNameWithOptions(nbr, out LinksUpdateOption linksUpdateOpt, out PartNumber,
                                    out DocumentAccess docAccessOpt, out NotifyOption notifyOption, out customProperty, filter);
                string ActiveDocFullName = PathHelper.GetAssemblyNameWithoutFamily(path as string);
                //Retrieve the NameFormula from PDM and assign it to DocName column of the corresponding model
                SolidEdgeApplication.Instance.SolidEdgeTCE.GetTeamCenterMode(out isPDMEnable);
                // A name formula is fetched only when PDM mode is on and the path is not cached
                // yet. In every other case, including an already cached path, the entry is set to
                // the file name from PathHelper.GetFilename.
                if (!DocumentViewModel.mapOfdocNameFormulas.ContainsKey(ActiveDocFullName) && isPDMEnable != false)
                    DocumentViewModel.mapOfdocNameFormulas[ActiveDocFullName] =
                    SolidEdgeApplication.Instance.GetDocNameFormulaForFile(ActiveDocFullName);
                else
                {
                    Configuration = PathHelper.GetFilename(ActiveDocFullName);
                    DocumentViewModel.mapOfdocNameFormulas[ActiveDocFullName] = Configuration;
                }
                return path as string;
            }
            catch (Exception ex)
            {
                Logger.Error(ex);
                return null;
            }
            finally
            {
                SolidEdgeApplication.Instance.DisplayAlerts = isPDMControlled;
            }
        }

        /// <summary>
        /// Returns the normalized path on success and an empty string on any rejection or failure.
        /// The viewer is loaded, the path is recorded for the session and clear is invoked only
        /// when the returned path is non-empty. clear runs only if a previous result model exists.
        /// </summary>
        public string LoadPart(DocumentViewModel documentViewModel, string newPathRaw, Action clear, string text,
            bool ignoreFamilyMembers = false, bool bReadOnly = false)
        {
            string oldPath = string.Empty;
            var newPath = PathHelper.GetAssemblyNameWithoutFamily(newPathRaw);

            if (string.IsNullOrEmpty(newPath))
            {
                return oldPath;
            }
            // The list is cleared before loading, so a rejected file leaves it empty rather than
            // showing the previous document's members.
            if (!ignoreFamilyMembers)
            {
                documentViewModel.FamilyMembers.Clear();
            }
            string fullName = string.Empty;

            try
            {
                // This call loads the document once to read its type; the factory below loads it
                // again as the typed wrapper.
                DocumentType? docType = GetSEDocumentType(newPath, bReadOnly);
                ISEDocument newDoc = null;

                try
                {
                    newDoc = new DocumentFactory(SolidEdgeApplication.Instance, docType.Value)
                            .LoadDocument(newPath, true);


                    // Once this is set, a later exception still leaves it non-empty. The outer
                    // finally then loads the viewer and records the path, and the method returns
                    // it.
                    oldPath = newPath;
                    // A document activated in place is unloaded and rejected with an information
                    // message.
                    if (newDoc.InPlaceActivated)
                    {
                        //The document opened in place and from the same time opened as a stand alone. Warn the user and set the 3D viewer null wittout sending error

                        MessageBox.Show(string.Format(Resources.InPlaceActivatedMsgInfo, newPath), text, MessageBoxButtons.OK, MessageBoxIcon.Information);
                        DocumentManager.UnloadSolidEdgeDocument(newPath);
                        oldPath = "";
                        return oldPath;
                    }
                    // Read-only documents and paths already loaded this session are not prompted.
                    // Choosing OK saves and updates the pinned entry, and newPath is taken from
                    // the saved full name. Any other answer unloads the document and rejects it.
                    if(newDoc.Dirty && !newDoc.ReadOnly && !openedDocumentsInTheSession.Contains(oldPath))
                    {
                        SaveDocumentForm docForm = new SaveDocumentForm();
                        if (docForm.ShowDialog() == DialogResult.OK)
                        {
                            newDoc.Save();
                            DocumentManager.SubstitutePinedDocument(newPath, newDoc.FullName);
                            newPath = PathHelper.GetAssemblyNameWithoutFamily(newDoc.FullName);
                        }
                        else
                        {
                            DocumentManager.UnloadSolidEdgeDocument(newPath);
                            oldPath = "";
                            return oldPath;
                        }
                    }
                    // The viewer is given this full name, not the normalized path that is
                    // returned.
                    fullName = newDoc.FullName;

                    // A document without geometry cannot be compared, so it is unloaded and
                    // rejected.
                    if (!newDoc.HasGeometry)
                    {
                        MessageBox.Show(Resources.CompareVolumeEmptyModelsError, text,
                            MessageBoxButtons.OK, MessageBoxIcon.Error);
                        DocumentManager.UnloadSolidEdgeDocument(newPath);
                        oldPath = "";
                        return oldPath;
                    }

                    // The tree is rebuilt only for assemblies and only when family members are not
                    // ignored. More than 50 entries, so 51 or more, asks for confirmation; any
                    // answer but Yes rejects the load.
                    if (newDoc is PartCompare.Application.Documents.SEAssembly && !ignoreFamilyMembers)
                    {
                        documentViewModel.ModelTree.Clear();
                        (newDoc as Application.Documents.SEAssembly)
                            .GenerateTree(documentViewModel.ModelTree, null);
                        if (documentViewModel.ModelTree.Count > 50)
                        {
                            if (MessageBox.Show(string.Format(Resources.LargeAsmWarningMsg, ""), text,
                                MessageBoxButtons.YesNo, MessageBoxIcon.Warning) != DialogResult.Yes)
                            {
                                oldPath = "";
                                return oldPath;
                            }
                        }
                    }

                    // Parts and sheet metal get a blank first entry; assemblies do not. Only
                    // up-to-date members are listed, and an information message follows if any
                    // member is out of date.
                    if (!ignoreFamilyMembers && newDoc.FamilyMembers != null)
                    {
                        IsFamilyMembersChanging = true;
                        if (newDoc.Type != DocumentTypeConstants.igAssemblyDocument)
                        {
                            documentViewModel.FamilyMembers.Add(new FamilyMemberViewModel(string.Empty, string.Empty));
                        }
                        newDoc.FamilyMembers.Where(x => x.IsUpToDate)
                            .Select(x => new FamilyMemberViewModel(x.DisplayName, x.DocumentName))
                            .ToList()
                            .ForEach(x => documentViewModel.FamilyMembers.Add(x));
                        IsFamilyMembersChanging = false;
                        if (newDoc.FamilyMembers.Any(x => !x.IsUpToDate))
                        {
                            MessageBox.Show(Resources.DocumentContainsNonPopulatedMembers, text,
                                MessageBoxButtons.OK, MessageBoxIcon.Information);
                        }
                    }

                    // Missing component files only raise a warning; loading continues.
                    if (newDoc is Application.Documents.SEAssembly && !(newDoc as Application.Documents.SEAssembly).IsAssemblyContainsAllFiles())
                    {
                        MessageBox.Show(string.Format(Resources.AssemblyContainsNotAllParts, newDoc.FullName), text,
                            MessageBoxButtons.OK, MessageBoxIcon.Warning);
                    }

                    // Units come from this document only while no comparison result exists, so
                    // loading a file later does not change the units of an existing report.
                    if (IsReportEnabled == false)
                    {
                        SetReportOptions(newDoc.UnitsOfMeasure);
                    }

                    // Coordinate systems are numbered from 1 in document order, and the first is
                    // selected. If the document has none, the control keeps its previous items.
                    var newCS = newDoc.CoordinateSystems.OfType<SolidEdge.Part.Interop.CoordinateSystem>()
                     .Select((x, i) => new CoordinateSystemViewModel(i + 1, x.DisplayName))
                     .ToArray();
                    if (newCS.Any())
                    {
                        IsCSChainging = true;
                        documentViewModel.Controls.ModelCSControl.Items.Clear();
                        documentViewModel.Controls.ModelCSControl.Items.AddRange(newCS);
                        documentViewModel.Controls.ModelCSControl.SelectedIndex = 0;
                        IsCSChainging = false;
                    }
                }
                finally
                {
                    // Disposing here releases the document wrapper on every exit, including the
                    // early returns above.
                    newDoc?.Dispose();
                }
                // newPath may differ from the path originally passed in if the document was saved
                // above.
                oldPath = newPath;
            }
            catch (Exception ex)
            {
                Logger.Error(ex);
                MessageBox.Show(string.Format(Resources.DocumentLoadError, ex.Message), text, MessageBoxButtons.OK, MessageBoxIcon.Error);
            }
            finally
            {
                // Every early rejection above sets oldPath to empty, so this block runs only for
                // an accepted document or for an exception raised after oldPath was set.
                if (!string.IsNullOrEmpty(oldPath))
                {
                    documentViewModel.Controls.Viewer3DControl.LoadData(fullName, 1, null);
                    openedDocumentsInTheSession.Add(oldPath);                    
                    if (GeometryComparisonResult?.ResultModel != null && clear != null)
                    {
                        clear();
                    }
                }
            }

            return oldPath;
        }

        /// <summary>
        /// A null or unrecognized type falls back to the generic filter that covers all supported
        /// documents.
        /// </summary>
        private string GetFileFilter(DocumentType? docType)
        {
            if (docType.HasValue == false)
            {
                return Resources.QuerySEDocumentFilename_Filter;
            }

            switch (docType.Value)
            {
                case PartCompare.Domain.Enumerations.DocumentType.Part:
                    return Resources.QuerySEDocumentPart_Filter;
                case PartCompare.Domain.Enumerations.DocumentType.SheetMetal:
                    return Resources.QuerySEDocumentSheetMetal_Filter;
                case PartCompare.Domain.Enumerations.DocumentType.Assembly:
                    return Resources.QuerySEDocumentAssembly_Filter;
                default:
                    return Resources.QuerySEDocumentFilename_Filter;
            }
        }

        /// <summary>
        /// Attached to both documents; only Model changes matter, and all other property names are
        /// ignored.
        /// </summary>
        private void Settings_PropertyChanged(object sender, PropertyChangedEventArgs e)
        {
            if (e.PropertyName == nameof(DocumentViewModel.Model))
            {
                CheckComparisonEnabled();
            }
        }

        private void CheckComparisonEnabled()
        {
            IsComparisonEnabled = !string.IsNullOrEmpty(ReferenceDocument.Model) && !string.IsNullOrEmpty(WorkingDocument.Model);
            NotifyChanged(nameof(IsComparisonEnabled));
        }

        private void CheckReportEnabled()
        {
            IsReportEnabled = GeometryComparisonResult != null;
            NotifyChanged(nameof(IsReportEnabled));
        }

        /// <summary>
        /// Builds display labels for every length, angle and mass readout value. It throws if
        /// unitsOfMeasure has duplicate types or lacks any of the three unit types.
        /// </summary>
        internal void SetupUnitsOfMeasure(UnitsOfMeasure unitsOfMeasure)
        {
            var uom = unitsOfMeasure.OfType<UnitOfMeasure>().ToDictionary(x => x.Type, x => x);

            LinearUnitsMapping = this.GetUnitsOfMeasureMapping<UnitOfMeasureLengthReadoutConstants>(unitsOfMeasure, uom[UnitTypeConstants.igUnitDistance])
                .ToDictionary(x => x.Key, x => x.Value);

            AngularUnitsMapping = this.GetUnitsOfMeasureMapping<UnitOfMeasureAngleReadoutConstants>(unitsOfMeasure, uom[UnitTypeConstants.igUnitAngle])
                .ToDictionary(x => x.Key, x => x.Value);

            MassUnitsMapping = this.GetUnitsOfMeasureMapping<UnitOfMeasureMassReadoutConstants>(unitsOfMeasure, uom[UnitTypeConstants.igUnitMass])
                .ToDictionary(x => x.Key, x => x.Value);
        }

        /// <summary>
        /// Sets uom.Units to each enum value in turn and formats zero to read that unit's label
        /// with digits removed. The passed uom is left holding the last value's units. As an
        /// iterator, the work runs only when the result is enumerated, which ToDictionary does at
        /// once.
        /// </summary>
        private IEnumerable<KeyValuePair<TEnum, string>> GetUnitsOfMeasureMapping<TEnum>(UnitsOfMeasure unitsOfMeasure, UnitOfMeasure uom)
            where TEnum : struct, IComparable
        {
            foreach (TEnum value in Enum.GetValues(typeof(TEnum)))
            {
                var constant = (TEnum)Enum.Parse(typeof(TEnum), value.ToString());
                uom.Units = Convert.ToInt32(constant);
                var displayName = StringHelper.RemoveDigits(unitsOfMeasure.FormatUnit((int)uom.Type, 0d).ToString());
                yield return new KeyValuePair<TEnum, string>(value, displayName);
            }
        }

        /// <summary>
        /// Always includes the removed-except faces and adds the common-except faces only when the
        /// removed-volume option is checked. The faces are then grouped by body: (A,3), (A,5),
        /// (B,2) gives {A:[3,5], B:[2]}. The dictionary is empty when there is no result.
        /// </summary>
        public Dictionary<string, int[]> GetExceptFaceIDs()
        {
            var faces = new List<FaceInfo>();
            if (GeometryComparisonResult != null)
            {
                faces.AddRange(GeometryComparisonResult.RemoveExceptFaces);
                if (Legend.IsRemovedVolumeChecked)
                    faces.AddRange(GeometryComparisonResult.CommonExceptFaces);
            }
            return faces.GroupBy(x => x.BodyName).ToDictionary(k => k.Key, v => v.Select(x => x.ID).ToArray());
        }


        /// <summary>
        /// Turns the report off without clearing GeometryComparisonResult; the next assignment to
        /// that property recomputes the flag.
        /// </summary>
        public void ResetComparisonReport()
        {
            IsReportEnabled = false;
            NotifyChanged(nameof(IsReportEnabled));
        }
        /// <summary>
        /// Returns the given member unchanged when its Path exists on disk. Otherwise it reloads
        /// the parent document and looks the member up by name. It returns null if the member is
        /// not found or loading fails, after showing an error in the latter case. The PDM object is
        /// held for the whole lookup and disposed on every return.
        /// </summary>
        public FamilyMemberViewModel GetFamilyMember(DocumentViewModel documentViewModel, FamilyMemberViewModel familyMember)
        {
            using (var enablePDM = new EnableDisablePDMEvent(SolidEdgeApplication.Instance))
            {
                if (!string.IsNullOrEmpty(familyMember.Path) && System.IO.File.Exists(familyMember.Path))
                    return familyMember;
                FamilyMemberViewModel result = null;
                try
                {
                    var newDoc = new DocumentFactory(SolidEdgeApplication.Instance, GetSEDocumentType(documentViewModel.Model))
                               .LoadDocument(documentViewModel.Model, true);

                    using (newDoc)
                    {
                        var memeber = newDoc.GetFamilyMember(familyMember.Name);
                        if (memeber != null)
                        {
                            result = new FamilyMemberViewModel(memeber.DisplayName, memeber.DocumentName);
                        }
                    }
                }
                catch (Exception ex)
                {
                    Logger.Error(ex);
                    MessageBox.Show(string.Format(Resources.DocumentLoadError, ex.Message), string.Empty, MessageBoxButtons.OK, MessageBoxIcon.Error);
                }
                return result;
            }
        }
    }
}
