/*
 * Hosts the window that compares a reference part with a working part: the user picks two
 * documents, and optionally family members, sees each in its own 3D viewer, runs a comparison
 * through a modal progress dialog, and gets the geometry result in a third viewer and a property
 * and mass table. The constructor builds the view model and hands each DocumentViewModel its
 * viewer and combo boxes, binds the controls, forces handle creation, and then LoadDefault reads
 * face styles from a default part template. The Load event restores saved settings, window
 * geometry and legend colours. Face style IDs are found by matching localized colour names, kept
 * in AppConstants, and then used by PopulateBaseFaceStyles to fill the legend. Camera moves,
 * background colour, manipulation mode and bounding box are pushed to all three viewers through
 * _viewers3d, and closing the form saves window geometry and unloads every loaded document.
 */
using System;
using System.Collections.Generic;
using System.ComponentModel;
using System.Drawing;
using System.IO;
using System.Linq;
using System.Runtime.InteropServices;
using System.Threading;
using System.Windows.Forms;

using SolidEdge.Framework.Interop;

using PartCompare.Application;
using PartCompare.Application.Documents;
using PartCompare.Domain.Enumerations;
using PartCompare.Domain.Exceptions;
using PartCompare.GUI.ViewModels;

using PartCompare.Controls;
using PartCompare.GUI.Properties;

using PartCompareForSolidEdge.Views;
using PartCompare.Domain.Entities;

using PartCompare.Application.Interfaces;
using PartCompare.Domain.ValueObjects;
using ViewerControl3d.Models;

namespace PartCompare.GUI.Views
{
   public class ComparePartsForm : Form
   {
      /// <summary>
      /// Single view model shared by every binding and handler here; it holds both documents, the
      /// settings, the legend and the last comparison result, and is created in the constructor
      /// before any binding is added.
      /// </summary>
      public ComparisonViewModel Model { get; }

      /// <summary>
      /// Holds the viewers in the order reference, working, result, as added by InitializeViewer3d;
      /// camera sync, background, mode, axes and bounding box updates go to every entry.
      /// </summary>
      List<ViewerControl3d.ViewerControl3d> _viewers3d=new List<ViewerControl3d.ViewerControl3d>();
      /// <summary>
      /// Null while no view is maximized; MaximizeMinimazeButton_Click uses it as its toggle and,
      /// while it is set, as the layout to put the panel back into.
      /// </summary>
      TableLayoutPanel _parentOfMaximizedPanel=null;
      /// <summary>
      /// Cell the maximized panel came from; -1 until the first maximize, and only read while
      /// _parentOfMaximizedPanel is set.
      /// </summary>
      int _columnOfMaximizedPanel=-1, _rowOfMaximizedPanel=-1;

      /// <summary>
      /// Caches the first bounding box reported per viewer file and coordinate system, keyed
      /// "CSIndex-FileId" (for example "1-abc"). Viewer3d_VisualDataLoaded writes the combined box
      /// back into every viewer, so the union must be built from these cached originals and not
      /// from boxes it has already widened.
      /// </summary>
      Dictionary<string, BoundingBox> _originalBoundingBoxes = new Dictionary<string, BoundingBox>();

      /// <summary>
      /// Holds a path only while SelectModel is loading a browsed file;
      /// comboModel_SelectedIndexChanged ignores combo changes during that time so the same load is
      /// not started a second time through the combo.
      /// </summary>
      string selectedModel = "";

      /// <summary>
      /// Order matters: the culture is set before any resources load, the viewers exist before they
      /// are handed to the document view models, and the bindings exist before CreateHandles and
      /// LoadDefault fill the bound controls.
      /// </summary>
      public ComparePartsForm()
      {
         // Set before InitializeComponent so ComponentResourceManager and the Resources strings
         // load in AppConstants.CurrentCulture.
         Thread.CurrentThread.CurrentUICulture = AppConstants.CurrentCulture;
         // Paired with ResumeMRU in ComparePartsForm_FormClosed.
         SolidEdgeApplication.Instance.SuspendMRU();
         DocumentManager.Initialise(SolidEdgeApplication.Instance);
         Model = new ComparisonViewModel();
         InitializeComponent();
         InitializeViewer3d();
         InitializeBindings();
         // The tags let shared handlers work out from the sender which side, reference or working,
         // they act on.
         InitializeTags();

         // Each DocumentViewModel receives its own viewer, coordinate-system combo and
         // family-member combo so it can update them itself.
         Model.ReferenceDocument.Controls.Viewer3DControl = refViewer3d;
         Model.ReferenceDocument.Controls.ModelCSControl = comboReferenceModelCS;
         Model.ReferenceDocument.Controls.FamilyMembersControl = comboReferenceFamilyMember;

         Model.WorkingDocument.Controls.Viewer3DControl = modViewer3d;
         Model.WorkingDocument.Controls.ModelCSControl = comboWorkingModelCS;
         Model.WorkingDocument.Controls.FamilyMembersControl = comboWorkingFamilyMember;

         // FormClosing runs before FormClosed (wired in InitializeComponent), so window geometry
         // is saved before the documents are closed.
         FormClosing += ComparePartsForm_FormClosing;

         // Under Mono a data binding starts to work only once its control has a handle, and
         // LoadDefault already fills bound controls.
         CreateHandles(Controls);

         // When no default template exists, LoadDefault hides the form and sets bCloseMe, and
         // ComparePartsForm_Load then closes the window.
         LoadDefault();
      }

      /// <summary>
      /// Walks the control tree depth first. Reading Handle forces each control's native window to
      /// be created; the local variable only exists to make that read.
      /// </summary>
      static void CreateHandles(Control.ControlCollection controls)
      {
         foreach (Control control in controls)
         {
            var handle = control.Handle;
            CreateHandles(control.Controls);
         }
      }

      /// <summary>
      /// These four properties expose Location and Size as separate ints so each can be stored and
      /// restored under its own settings key; every setter keeps the other coordinate unchanged.
      /// </summary>
      int WindowPositionX
      {
         get
         {
            return this.Location.X;
         }
         set
         {
            this.Location = new Point(value, this.Location.Y);
         }
      }

      int WindowPositionY
      {
         get
         {
            return this.Location.Y;
         }
         set
         {
            this.Location = new Point(this.Location.X, value);
         }
      }

      int WindowSizeWidth
      {
         get
         {
            return this.Size.Width;
         }
         set
         {
            this.Size = new System.Drawing.Size(value, this.Size.Height);
         }
      }

      int WindowSizeHeight
      {
         get
         {
            return this.Size.Height;
         }
         set
         {
            this.Size = new System.Drawing.Size(this.Size.Width, value);
         }
      }

      /// <summary>
      /// Writes the four window values under the same keys that GetWindowPosition and GetWindowSize
      /// read in ComparePartsForm_Load; the storage object is disposed when the using block ends.
      /// </summary>
      private void ComparePartsForm_FormClosing(object sender, FormClosingEventArgs e)
      {
         using (ISettingsStorage storage = SolidEdgeApplication.GetSettingsStorage())
         {
            // Save position
            storage.Put("WindowPositionX", WindowPositionX);
            storage.Put("WindowPositionY", WindowPositionY);

            // Save size
            storage.Put("WindowSizeWidth", WindowSizeWidth);
            storage.Put("WindowSizeHeight", WindowSizeHeight);
         }
      }

      /// <summary>
      /// Every control that belongs to one side carries that side's DocumentViewModel.
      /// comboModel_SelectedIndexChanged, comboModelCS_SelectedIndexChanged,
      /// comboFamilyMember_SelectedIndexChanged and buttonSelectModel_Click read Tag, so each
      /// handler serves both sides.
      /// </summary>
      void InitializeTags()
      {
         comboReferenceModel.Tag = Model.ReferenceDocument;
         comboWorkingModel.Tag = Model.WorkingDocument;

         comboReferenceModelCS.Tag = Model.ReferenceDocument;
         comboWorkingModelCS.Tag = Model.WorkingDocument;

         comboReferenceFamilyMember.Tag = Model.ReferenceDocument;
         comboWorkingFamilyMember.Tag = Model.WorkingDocument;

         buttonBrowseReferenceModel.Tag = Model.ReferenceDocument;
         buttonBrowseWorkingModel.Tag = Model.WorkingDocument;
      }

      /// <summary>
      /// Connects controls to Model. Several of these bindings use the default update mode, so the
      /// handlers further down call WriteValue to push a changed value into the model at once
      /// rather than on validation.
      /// </summary>
      void InitializeBindings()
      {
         comboWorkingModel.DataBindings.Add("Text", Model.WorkingDocument, "DisplayName");
         comboReferenceModel.DataBindings.Add("Text", Model.ReferenceDocument, "DisplayName");
         comboReferenceModelCS.DataBindings.Add("Text", Model.Settings, "ReferenceCoordinateSystemName");
         comboWorkingModelCS.DataBindings.Add("Text", Model.Settings, "WorkingCoordinateSystemName");
         labelReferenceModel.DataBindings.Add("Text", Model.ReferenceDocument, "DisplayName");
         labelWorkingModel.DataBindings.Add("Text", Model.WorkingDocument, "DisplayName");

         // The DataSource is set before the SelectedItem binding so the binding finds the member
         // list already in place.
         comboReferenceFamilyMember.DataSource = Model.ReferenceDocument.FamilyMembers;
         comboReferenceFamilyMember.DataBindings.Add("SelectedItem", Model.ReferenceDocument, "FamilyMember");

         // Both model combos list the same open documents, but each side holds its own
         // DocumentViewModel instances, filled in LoadDefault.
         comboReferenceModel.DataSource = Model.ReferenceDocument.DocumentList;
         comboReferenceModel.DisplayMember = "DisplayName";
         comboWorkingModel.DataSource = Model.WorkingDocument.DocumentList;
         comboWorkingModel.DisplayMember = "DisplayName";

         // Enabled is bound to the FamilyMembers list itself;
         // FamilyMembersListEnabledBinding_Format turns the list into a bool so the combo is
         // enabled only when it has more than one member.
         var familyMembersBinding = new Binding("Enabled", Model.ReferenceDocument, "FamilyMembers");
         familyMembersBinding.Format += FamilyMembersListEnabledBinding_Format;
         comboReferenceFamilyMember.DataBindings.Add(familyMembersBinding);

         comboWorkingFamilyMember.DataSource = Model.WorkingDocument.FamilyMembers;
         comboWorkingFamilyMember.DataBindings.Add("SelectedItem", Model.WorkingDocument, "FamilyMember");

         familyMembersBinding = new Binding("Enabled", Model.WorkingDocument, "FamilyMembers");
         familyMembersBinding.Format += FamilyMembersListEnabledBinding_Format;
         comboWorkingFamilyMember.DataBindings.Add(familyMembersBinding);

         (lstPropertiesAndMaterialsComparison.Columns[1] as PartCompare.Controls.ColumnBindableHeader).DataBindings.Add("Text", Model.ReferenceDocument, "DisplayName");

         (lstPropertiesAndMaterialsComparison.Columns[2] as PartCompare.Controls.ColumnBindableHeader).DataBindings.Add("Text", Model.WorkingDocument, "DisplayName");

         // Compare and the alignment checkbox share IsComparisonEnabled, so alignment can only be
         // toggled while a comparison is possible.
         buttonCompare.DataBindings.Add("Enabled", Model, "IsComparisonEnabled");

         checkboxAlignParts.DataBindings.Add("Enabled", Model, "IsComparisonEnabled");
         checkboxAlignParts.DataBindings.Add("Checked", Model.Settings, "IsAlignmentEnabled");

         // The coordinate-system selectors are shown only while alignment is checked, following
         // the checkbox's Checked value directly.
         flowPanelAlignReferenceModel.DataBindings.Add("Visible", checkboxAlignParts, "Checked");
         flowPanelAlignWorkingModel.DataBindings.Add("Visible", checkboxAlignParts, "Checked");

         // Volume Changes data binding
         numericTolerance.DataBindings.Add("Value", Model.Settings, "VolumePercentageTolerance");
         // Formatting is enabled on these three bindings so Checked is converted to and from the
         // legend's property types.
         checkboxAddedVolume.DataBindings.Add("Checked", Model.Legend, "IsAddedVolumeChecked", true);
         checkboxRemovedVolume.DataBindings.Add("Checked", Model.Legend, "IsRemovedVolumeChecked", true);
         checkboxCommonVolume.DataBindings.Add("Checked", Model.Legend, "IsCommonVolumeChecked", true);
         colorBackground.DataBindings.Add("SelectedValue", Model.Legend, "Background");
         buttonGenerateReport.DataBindings.Add("Enabled", Model, "IsReportEnabled");

         colorAddedVolume.DataBindings.Add("SelectedTag", Model.Legend, "AddedVolume");
         colorCommonVolume.DataBindings.Add("SelectedTag", Model.Legend, "CommonVolume");
         colorRemovedVolume.DataBindings.Add("SelectedTag", Model.Legend, "RemovedVolume");
         colorChangedPosition.DataBindings.Add("SelectedTag", Model.Legend, "ChangedPosition");

         // Runs the handler once for each legend checkbox so that each colour picker's Enabled
         // state and the model's display state match the bound Checked values from the start.
         // checkboxRemovedVolume has an empty Tag, so it only writes its binding and refreshes.
         chkLegendVolume_CheckedChanged(checkboxAddedVolume, null);
         chkLegendVolume_CheckedChanged(checkboxCommonVolume, null);
         chkLegendVolume_CheckedChanged(checkboxRemovedVolume, null);
         // Any later background change is passed on to all viewers by Legend_BackgroundChanged.
         Model.Legend.BackgroundChanged += Legend_BackgroundChanged;
      }

      /// <summary>
      /// The viewers are built here rather than in InitializeComponent because their constructor
      /// needs SolidEdgeApplication.AppPtr. Each is added to its panel and moved to index 0, the
      /// front of the z-order; WinForms docks front controls last, so the Fill viewer takes the
      /// space the other docked children leave.
      /// </summary>
      void InitializeViewer3d()
      {
         refViewer3d = new ViewerControl3d.ViewerControl3d(SolidEdgeApplication.AppPtr);
         modViewer3d = new ViewerControl3d.ViewerControl3d(SolidEdgeApplication.AppPtr);
         resultViewer3d = new ViewerControl3d.ViewerControl3d(SolidEdgeApplication.AppPtr);

         panelReferenceModel.Controls.Add(refViewer3d);
         panelReferenceModel.Controls.SetChildIndex(refViewer3d, 0);
         refViewer3d.Dock = DockStyle.Fill;
         refViewer3d.Location = new System.Drawing.Point(3, 16);
         refViewer3d.Name = "refViewer3d";
         refViewer3d.Size = new System.Drawing.Size(430, 340);
         refViewer3d.TabIndex = 0;
         refViewer3d.TabStop = false;

         // The add order fixes the list order reference, working, result, which
         // Synchronize3dModelManipulation and the bounding-box code walk through.
         _viewers3d.Add(refViewer3d);

         panelWorkingModel.Controls.Add(modViewer3d);
         panelWorkingModel.Controls.SetChildIndex(modViewer3d, 0);
         modViewer3d.Dock = DockStyle.Fill;
         modViewer3d.Location = new System.Drawing.Point(3, 16);
         modViewer3d.Name = "modViewer3d";
         modViewer3d.Size = new System.Drawing.Size(430, 341);
         modViewer3d.TabIndex = 0;
         modViewer3d.TabStop = false;

         _viewers3d.Add(modViewer3d);

         panelComparisonResults.Controls.Add(resultViewer3d);
         panelComparisonResults.Controls.SetChildIndex(resultViewer3d, 0);
         resultViewer3d.Dock = DockStyle.Fill;
         resultViewer3d.Location = new System.Drawing.Point(3, 16);
         resultViewer3d.Name = "resultViewer3d";
         resultViewer3d.Size = new System.Drawing.Size(431, 706);
         resultViewer3d.TabIndex = 0;
         resultViewer3d.TabStop = false;

         _viewers3d.Add(resultViewer3d);

         // The same handlers serve all three viewers; the sender tells
         // Synchronize3dModelManipulation which camera to copy.
         foreach (var viewer3d in _viewers3d)
         {
            viewer3d.MouseMove += Viewer3d_MouseMove;
            viewer3d.MouseWheel += Viewer3d_MouseWheel;
            viewer3d.MouseDoubleClick += Viewer3d_MouseDoubleClick;

            viewer3d.VisualDataLoaded += Viewer3d_VisualDataLoaded;
         }

         // Sets the starting visibility of the result viewer and the property list for the tab
         // selected at start-up.
         tabsResult_SelectedIndexChanged(tabsResult, null);
      }

      /// <summary>
      /// Does nothing until a comparison has produced a result model path. The result document is
      /// opened only to read its face styles into the legend (updateOnly true) and is disposed
      /// straight away; the viewer then loads the same file with coordinate-system index 1, leaving
      /// out the faces that Model.GetExceptFaceIDs returns.
      /// </summary>
      void DisplayGeometryComparisonResult()
      {
         if (Model?.GeometryComparisonResult?.ResultModel == null)
         {
            return;
         }

         using (new EnableDisablePDMEvent(SolidEdgeApplication.Instance))
         {
            if (!string.IsNullOrEmpty(Model.GeometryComparisonResult?.ResultModel))
            {
               using (var doc = new DocumentFactory(SolidEdgeApplication.Instance, Model.GetSEDocumentType()).LoadDocument(Model.GeometryComparisonResult?.ResultModel, false))
               {
                  PopulateBaseFaceStyles(doc, true);
               }
            }
            resultViewer3d.LoadData(Model.GeometryComparisonResult?.ResultModel
                 , 1
                 , Model.GetExceptFaceIDs() );
         }

         // Loading into the host application can bring its window forward, so the form is raised
         // again afterwards.
         this.BringToFront();
      }

      /// <summary>
      /// Returns early when property comparison is off or when either side's properties are
      /// missing, so the previous table stays in place in those cases.
      /// </summary>
      void DisplayPropertiesComparisonResult()
      {
         if (!Model.Settings.CompareProperties)
         {
            return;
         }

         if (Model.GeometryComparisonResult?.ReferenceModelProperties == null || Model.GeometryComparisonResult?.WorkingModelProperties == null)
         {
            return;
         }

         using (new EnableDisablePDMEvent(SolidEdgeApplication.Instance))
         {

            // Items and groups are both cleared so a repeated comparison does not add duplicate
            // groups.
            lstPropertiesAndMaterialsComparison.Items.Clear();
            lstPropertiesAndMaterialsComparison.Groups.Clear();

            var massGroup = new ComparisonGroup(Resources.STRID_Mass_Properties, new ReportMassPropertiesModel(Model.GeometryComparisonResult.ReferenceModelProperties, Model.GeometryComparisonResult.WorkingModelProperties));
            // The mass group is added to the properties model through the collection initializer,
            // so the loop below lists it together with the groups the model creates itself.
            var comparison = new ReportPropertiesComparisonModel(Model.GeometryComparisonResult.ReferenceModelProperties, Model.GeometryComparisonResult.WorkingModelProperties, true) { massGroup };

            foreach (var group in comparison)
            {
               var listGroup = lstPropertiesAndMaterialsComparison.Groups.Add(group.Id, group.Name);

               foreach (var item in group.Items)
               {
                  // The row's text and two subitems fill the three columns: parameter, reference
                  // value and working value.
                  var lstViewItem = new ListViewItem(item.Key, listGroup);
                  lstViewItem.SubItems.Add(item.ReferenceValue);
                  lstViewItem.SubItems.Add(item.ModifiedValue);

                  lstPropertiesAndMaterialsComparison.Items.Add(lstViewItem);

                  // Rows whose two values differ under != are tinted light yellow; equal rows keep
                  // the default colour.
                  if (item.ReferenceValue != item.ModifiedValue)
                  {
                     lstViewItem.BackColor = System.Drawing.Color.LightYellow;
                  }
               }
            }
         }

         // Resized after filling so each column fits its longest value.
         lstPropertiesAndMaterialsComparison.AutoResizeColumns(ColumnHeaderAutoResizeStyle.ColumnContent);
      }

      /// <summary>
      /// Unloads the previous result document before a new run. When alignment is on, the chosen
      /// coordinate-system indices are copied from the combos into the documents so the progress
      /// dialog compares in those systems.
      /// </summary>
      void StartComparison()
      {
         DocumentManager.UnloadSolidEdgeDocument(Model.GeometryComparisonResult?.ResultModel);

         if (Model.Settings.IsAlignmentEnabled)
         {
            Model.ReferenceDocument.ModelCoordinateSystemIndex = (comboReferenceModelCS.SelectedItem as CoordinateSystemViewModel).Index;
            Model.WorkingDocument.ModelCoordinateSystemIndex = (comboWorkingModelCS.SelectedItem as CoordinateSystemViewModel).Index;
         }

         using (ComparisonProgressForm compare = new ComparisonProgressForm(Model))
         {
            // Modal; the comparison runs inside ComparisonProgressForm and its outcome comes back
            // through compare.Result.
            var result = compare.ShowDialog(this);

            if (result == DialogResult.OK)
            {
               // A properties-only run has no result model of its own. The previous result's model
               // path and except-face lists are copied onto the new result so the result viewer
               // keeps showing the last geometry comparison.
               if (IsComparedOnlyProperties(compare.Result))
               {
                  var prevResult = Model.GeometryComparisonResult;
                  Model.GeometryComparisonResult = compare.Result;
                  if (Model.GeometryComparisonResult != null)
                  {
                     Model.GeometryComparisonResult.CommonExceptFaces = prevResult.CommonExceptFaces;
                     Model.GeometryComparisonResult.RemoveExceptFaces = prevResult.RemoveExceptFaces;
                     Model.GeometryComparisonResult.ResultModel = prevResult.ResultModel;
                  }
               }
               else
               {
                  Model.GeometryComparisonResult = compare.Result;
               }

               // Settings are saved only after a successful run, so a cancelled or failed
               // comparison leaves the stored settings as they were.
               using (ISettingsStorage storage = SolidEdgeApplication.GetSettingsStorage())
               {
                  Model.Save(storage);
               }
            }
            else if (result == DialogResult.Cancel)
            {
               // Cancelled - delete stuff
               DocumentManager.UnloadSolidEdgeDocument(compare.Result?.ResultModel);
            }
         }
      }

      /// <summary>
      /// True only for a non-null result whose settings ask for properties and which has no result
      /// model; for example, the rerun started from buttonReportOptions_Click with CompareGeometry
      /// false.
      /// </summary>
      private bool IsComparedOnlyProperties(ComparisonResult result)
      {
         if (result == null)
         {
            return false;
         }

         return result.Settings.CompareProperties && result.ResultModel == null;
      }

      /// <summary>
      /// Given to Model.LoadPart as its callback whenever a newly loaded part makes the result
      /// stale. The result object is kept with its settings; only its model is unloaded, its path
      /// set to "", and the viewer reloaded with that empty path to clear it.
      /// </summary>
      void ClearComparisonResult()
      {
         if (Model.GeometryComparisonResult == null)
         {
            return;
         }

         DocumentManager.UnloadSolidEdgeDocument(Model.GeometryComparisonResult.ResultModel);
         Model.GeometryComparisonResult.ResultModel = "";
         lstPropertiesAndMaterialsComparison.Items.Clear();
         resultViewer3d.LoadData(Model.GeometryComparisonResult.ResultModel);
      }

      /// <summary>
      /// Copies the sender's camera to every other viewer, telling them apart by native handle.
      /// Non-viewer senders are ignored, but the form is still brought to the front.
      /// </summary>
      void Synchronize3dModelManipulation(Object control)
      {
         ViewerControl3d.ViewerControl3d sender = control as ViewerControl3d.ViewerControl3d;
         if (sender != null)
         {
            foreach (var recipient in _viewers3d.Where(v => v.Handle != sender.Handle))
            {
               recipient.SetCameraPosition(sender.GetCameraPosition());
            }
         }

         this.BringToFront();
      }

      /// <summary>
      /// Returns true only for a BindingList&lt;FamilyMemberViewModel&gt; holding at least two
      /// members: null, another type or a single-member list all give false, which disables the
      /// combo.
      /// </summary>
      void FamilyMembersListEnabledBinding_Format(object sender, ConvertEventArgs e)
      {
         e.Value = e.Value != null &&
            e.Value is BindingList<FamilyMemberViewModel> &&
            (e.Value as BindingList<FamilyMemberViewModel>)?.Count > 1;
      }

      /// <summary>
      /// Reports whether both sides point at the same member of the same file. That needs the same
      /// Model path, member names that are equal and not both empty, and at least one member whose
      /// IsEmpty is false. When all hold it shows a message naming the member and file and returns
      /// true, which makes FamilyMemberSelectedIndexChanged revert the selection.
      /// </summary>
      bool CheckIsFamilyMembersAreSame()
      {
         if (Model.ReferenceDocument.Model == Model.WorkingDocument.Model &&
            (!(string.IsNullOrEmpty(Model.ReferenceDocument.FamilyMember?.Name) &&
             string.IsNullOrEmpty(Model.WorkingDocument.FamilyMember?.Name))) &&
            Model.ReferenceDocument.FamilyMember?.Name == Model.WorkingDocument.FamilyMember?.Name &&
            (!Model.ReferenceDocument.FamilyMember.IsEmpty || !Model.WorkingDocument.FamilyMember.IsEmpty))
         {
            MessageBox.Show(string.Format(Resources.SelectedIdenticalFamilyMembersError, Model.WorkingDocument.FamilyMember.Name, Path.GetFileName(Model.WorkingDocument.Model)), this.Text, MessageBoxButtons.OK, MessageBoxIcon.Asterisk);
            return true;
         }

         return false;
      }

      /// <summary>
      /// Selects the picker entries for added volume, common volume and background to match the
      /// legend loaded from settings; ComparePartsForm_Load calls it after Model.Load for that
      /// reason.
      /// </summary>
      void RestoreColorsSelection(ComparisonLegendViewModel legend)
      {
         var colorAddedItem = colorAddedVolume.Items.OfType<ColorPicker.ColorInfo>().FirstOrDefault(x =>
         {
            int? itemId = (x.Tag as ColoredStyle)?.Id;
            return itemId == legend.AddedVolume.Id || (x.Tag as ColoredStyle)?.Color == legend.AddedVolume.Color;
         });

         colorAddedVolume.SelectedItem = GetColorSelectedItem(colorAddedVolume, legend.AddedVolume);
         colorCommonVolume.SelectedItem = GetColorSelectedItem(colorCommonVolume, legend.CommonVolume);
         colorBackground.SelectedItem = GetColorSelectedItem(colorBackground, legend.Background);
      }

      /// <summary>
      /// Looks for a picker entry by style Id first and only then by colour, so two styles with the
      /// same colour resolve to the right one; returns null when neither matches.
      /// </summary>
      ColorPicker.ColorInfo GetColorSelectedItem(ColorPicker control, ColoredStyle style)
      {
         var colors = control.Items.OfType<ColorPicker.ColorInfo>();
         return colors.FirstOrDefault(x =>
         {
            int? itemId = (x.Tag as ColoredStyle)?.Id;
            return itemId == style.Id;
         })
         ?? colors.FirstOrDefault(x => (x.Tag as ColoredStyle)?.Color == style.Color);
      }

      /// <summary>
      /// Compares the four ARGB channels one by one instead of using Color equality, because Color
      /// equality also compares name and known-colour state: Color.White would not equal
      /// Color.FromArgb(255, 255, 255, 255) although every channel matches.
      /// </summary>
      ColorPicker.ColorInfo GetColorSelectedItem(ColorPicker control, Color color)
      {
         return control.Items.OfType<ColorPicker.ColorInfo>()
            .FirstOrDefault(x => x.Color.R == color.R && x.Color.G == color.G && x.Color.B == color.B && x.Color.A == color.A);
      }

      /// <summary>
      /// Disables the form while the file query is open. When a reference model is loaded and the
      /// working side is being browsed, the query gets the reference document's type; otherwise it
      /// gets null.
      /// </summary>
      void SelectModel(DocumentViewModel documentViewModel)
      {
         if (documentViewModel == null)
         {
            return;
         }

         this.Enabled = false;

         DocumentType? referenceDocumentType = null;
         if (!string.IsNullOrEmpty(Model.ReferenceDocument.Model) && documentViewModel != Model.ReferenceDocument)
         {
            referenceDocumentType = Model.GetSEDocumentType(Model.ReferenceDocument.Model, false);
         }

         var filepath = Model.QuerySEDocumentFilename(referenceDocumentType);

         // Brings the form back to the front after the file query closes, before the form is
         // enabled again.
         Activate();

         this.Enabled = true;

         using (new EnableDisablePDMEvent(SolidEdgeApplication.Instance))
         {
            // selectedModel is set only for the length of LoadNewModel, so combo updates caused by
            // the load do not start a second load; browsed files are opened read-only.
            selectedModel = filepath;
            LoadNewModel(documentViewModel, filepath, bReadOnly: true);
            selectedModel = "";
         }
      }

      /// <summary>
      /// Loads the document picked in the combo, not read-only. If LoadPart leaves the side without
      /// a model, the combo selection is cleared so it does not show a document that was not
      /// loaded.
      /// </summary>
      void SelectedModelIndexChanged(DocumentViewModel documentViewModel, ComboBox comboBox)
      {
         using (new EnableDisablePDMEvent(SolidEdgeApplication.Instance))
         {
            string filepath = (comboBox.SelectedItem as DocumentViewModel).Model;

            LoadNewModel(documentViewModel, filepath, false);

            if (string.IsNullOrEmpty(documentViewModel.Model))
            {
               // invalid model selected - set selected item to blank entry
               comboBox.SelectedIndex = -1;
            }
         }
      }

      /// <summary>
      /// Returns the member name the other side uses when both sides hold the same file, compared
      /// without regard to case, and "" otherwise. Because the argument's own FamilyMember must be
      /// null while the matching side's must be non-null, each check can only match the opposite
      /// side.
      /// </summary>
      string GetOtherActiveMember(DocumentViewModel documentViewModel)
      {
         string activeFamilyMemberName = "";

         // for reference documents check if we use the same model for reference and working documents
         if (documentViewModel.FamilyMember == null && Model.ReferenceDocument.FamilyMember != null &&
            String.Equals(documentViewModel.Model, Model.ReferenceDocument.Model, StringComparison.OrdinalIgnoreCase))
         {
            activeFamilyMemberName = Model.ReferenceDocument.FamilyMember.Name;
         }

         // for working documents check if we use the same model for reference and working documents
         if (string.IsNullOrEmpty(activeFamilyMemberName) && documentViewModel.FamilyMember == null &&
            Model.WorkingDocument.FamilyMember != null &&
            String.Equals(documentViewModel.Model, Model.WorkingDocument.Model, StringComparison.OrdinalIgnoreCase))
         {
            activeFamilyMemberName = Model.WorkingDocument.FamilyMember.Name;
         }

         return activeFamilyMemberName;
      }

      /// <summary>
      /// Does nothing for an empty path or the path already loaded. Otherwise it unloads the old
      /// document, loads the new one through Model.LoadPart, settles the family member, updates
      /// display names and resets the report. Any exception is logged and the side keeps whatever
      /// state it had reached.
      /// </summary>
      void LoadNewModel(DocumentViewModel documentViewModel, string newPath, bool bReadOnly = false)
      {
         // perform update if we have old model path and it not equal new one
         if (!string.IsNullOrEmpty(newPath) && newPath != documentViewModel.Model)
         {
            try
            {
               DocumentManager.UnloadSolidEdgeDocument(documentViewModel.Model);

               documentViewModel.Model = Model.LoadPart(documentViewModel
                                                      , newPath
                                                      , ClearComparisonResult
                                                      , this.Text
                                                      , false
                                                      , bReadOnly);

               if (documentViewModel.FamilyMembers.Count > 0 &&
                   documentViewModel.Model.EndsWith(AppConstants.AssemblyDocumentExtension))
               {
                  string otherActiveMemberName = GetOtherActiveMember(documentViewModel);

                  // take family member name from the selected path
                  string activeFamilyMemberName = newPath.Split(AppConstants.AssemblyNameDelimiter).Last();
                  if (newPath == activeFamilyMemberName)
                  {
                     activeFamilyMemberName = (documentViewModel.FamilyMembers[0] as FamilyMemberViewModel).Name;
                  }

                  // if the other document uses the same model and member, pick a different member
                  if (!string.IsNullOrEmpty(otherActiveMemberName) && string.Equals(activeFamilyMemberName, otherActiveMemberName, StringComparison.OrdinalIgnoreCase))
                  {
                     foreach (var familyMemeber in documentViewModel.FamilyMembers)
                     {
                        if (!string.Equals(otherActiveMemberName, familyMemeber.Name, StringComparison.OrdinalIgnoreCase))
                        {
                           activeFamilyMemberName = familyMemeber.Name;
                           break;
                        }
                     }
                  }

                  // get selected family member and check initialize flag
                  documentViewModel.FamilyMember = documentViewModel.FamilyMembers.FirstOrDefault(x => x.Name == activeFamilyMemberName);

                  if (documentViewModel.FamilyMember.IsEmpty)
                  {
                     LoadCurrentFamilyMember(documentViewModel);
                  }
               }
               else
               {
                  documentViewModel.FamilyMember = null;
               }

               // When LoadPart returned a path different from the one requested, the matching
               // entries in both document lists are renamed, since both lists show the same files.
               if (newPath != documentViewModel.Model && !string.IsNullOrEmpty(documentViewModel.Model))
               {
                  Model.ReferenceDocument.ChangeDocumentListItemDisplayName(newPath, documentViewModel.Model);
                  Model.WorkingDocument.ChangeDocumentListItemDisplayName(newPath, documentViewModel.Model);
               }
               Model.ResetComparisonReport();
            }
            catch (Exception e)
            {
               Logger.Error(e);
            }
         }
      }

      /// <summary>
      /// Reloads the side's viewer in the chosen coordinate system. Any existing result is cleared
      /// and the report reset, since the result no longer matches the model's placement.
      /// </summary>
      void ShowModelWithCSIndex(DocumentViewModel documentViewModel, int csIndex)
      {
         documentViewModel.Controls.Viewer3DControl.LoadData(documentViewModel.CurrentModelPath, csIndex);

         if (Model.GeometryComparisonResult != null)
         {
            ClearComparisonResult();
         }
         Model.ResetComparisonReport();
      }

      /// <summary>
      /// Responds to a new member chosen in a family combo: it unloads the previously opened member
      /// document, loads the new member, and reverts the choice if both sides would then show the
      /// same member.
      /// </summary>
      void FamilyMemberSelectedIndexChanged(DocumentViewModel documentViewModel, ComboBox comboBox)
      {
         using (new EnableDisablePDMEvent(SolidEdgeApplication.Instance))
         {
            // save original model, close all previously opened
            string originalPath = "";
            FamilyMemberViewModel item = comboBox.SelectedItem as FamilyMemberViewModel;

            // A member document is open whenever CurrentModelPath differs from the family file
            // itself; it is unloaded before any early return.
            if (documentViewModel.CurrentModelPath != documentViewModel.Model)
            {
               DocumentManager.UnloadSolidEdgeDocument(documentViewModel.CurrentModelPath);
            }

            // Nothing to load when the combo has no selection or the selected member's path is
            // already the current one.
            if (item == null || (documentViewModel.CurrentModelPath != null && item.Path != null &&
                documentViewModel.CurrentModelPath == item.Path))
            {
               return;
            }

            if (documentViewModel.FamilyMember != null && !string.IsNullOrEmpty(documentViewModel.FamilyMember.Name))
            {
               originalPath = documentViewModel.FamilyMember.Name;
            }

            // force bind family member value to available from dropdown list
            comboBox?.DataBindings?["SelectedItem"].WriteValue();

            if (CheckIsFamilyMembersAreSame())
            {
               // if family members are same we shouldn't re-load documents
               for (int i = 0; i < comboBox.Items.Count; i++)
               {
                  FamilyMemberViewModel member = comboBox.Items[i] as FamilyMemberViewModel;
                  if (String.Equals(member.Name, originalPath, StringComparison.OrdinalIgnoreCase))
                  {
                     // Setting SelectedIndex raises SelectedIndexChanged again, so this method
                     // runs once more for the restored member.
                     comboBox.SelectedIndex = i;
                     return;
                  }
               }
            }

            LoadCurrentFamilyMember(documentViewModel);
         }
      }

      /// <summary>
      /// Resolves the member through Model.GetFamilyMember and copies its path onto the list entry
      /// with the same non-empty name, so the path check in FamilyMemberSelectedIndexChanged can
      /// spot it later. It then loads the member's CurrentModelPath.
      /// </summary>
      private void LoadCurrentFamilyMember(DocumentViewModel documentViewModel)
      {
         documentViewModel.FamilyMember = Model.GetFamilyMember(documentViewModel, documentViewModel.FamilyMember);
         var existing = documentViewModel.FamilyMembers.FirstOrDefault(x => x.Name == documentViewModel.FamilyMember?.Name && !string.IsNullOrEmpty(x.Name));
         if (existing != null)
         {
            existing.Path = documentViewModel.FamilyMember.Path;
         }

         using (new EnableDisablePDMEvent(SolidEdgeApplication.Instance))
         {
            Model.LoadPart(documentViewModel, documentViewModel.CurrentModelPath, ClearComparisonResult, this.Text, true, false);
         }
      }

      /// <summary>
      /// Applies the legend's background to every viewer each time it changes.
      /// </summary>
      void Legend_BackgroundChanged(object sender, EventArgs e)
      {
         foreach (var viewer3d in _viewers3d)
         {
            viewer3d.SetBackgroundColor(Model.Legend.Background);
         }
      }

      #region ViewControl3d event handlers

      void Viewer3d_MouseDoubleClick(object sender, MouseEventArgs e)
      {
         Synchronize3dModelManipulation(sender);
      }

      void Viewer3d_MouseWheel(object sender, MouseEventArgs e)
      {
         Synchronize3dModelManipulation(sender);
      }

      /// <summary>
      /// Only drags with the left or right button move the camera, so only those are synchronized;
      /// wheel and double-click changes are synchronized every time.
      /// </summary>
      void Viewer3d_MouseMove(object sender, MouseEventArgs e)
      {
         if (MouseButtons.Left == e.Button || MouseButtons.Right == e.Button)
         {
            Synchronize3dModelManipulation(sender);
         }
      }

      #endregion

      #region Event handlers

      /// <summary>
      /// Disables the form and screen updating for the run; the finally block restores both,
      /// redisplays whatever result now exists and returns focus, even after an error.
      /// </summary>
      void compareButton_Click(object sender, EventArgs e)
      {
         this.Enabled = false;
         try
         {
            using (new EnableDisablePDMEvent(SolidEdgeApplication.Instance))
            {
               SolidEdgeApplication.Instance.ScreenUpdating = false;

               bool sameModels = false;
               if (string.Equals(Model.ReferenceDocument.Model, Model.WorkingDocument.Model, StringComparison.OrdinalIgnoreCase) &&
                   Model.ReferenceDocument.FamilyMember != null && !string.IsNullOrEmpty(Model.ReferenceDocument.FamilyMember.Name) &&
                   Model.WorkingDocument.FamilyMember != null && !string.IsNullOrEmpty(Model.WorkingDocument.FamilyMember.Name) &&
                   string.Equals(Model.ReferenceDocument.FamilyMember.Name, Model.WorkingDocument.FamilyMember.Name, StringComparison.OrdinalIgnoreCase))
               {
                  sameModels = true;
               }

               if (sameModels || string.Equals(Model.ReferenceDocument.CurrentModelPath, Model.WorkingDocument.CurrentModelPath, StringComparison.OrdinalIgnoreCase))
               {
                  MessageBox.Show(Resources.SelectedIdenticalModelsMessage, this.Text, MessageBoxButtons.OK, MessageBoxIcon.Asterisk);
               }
               else
               {
                  StartComparison();
               }
            }
         }
         catch (InvalidCastException cast)
         {
            Logger.Info(cast.Message);
            MessageBox.Show(Resources.CanNotCompareDifferentModelsMessage, this.Text, MessageBoxButtons.OK, MessageBoxIcon.Asterisk);
         }
         catch (Exception ex)
         {
            Logger.Error(ex);
            MessageBox.Show(string.Format(Resources.ComparisonServiceErrorMessageTemplate, ex.Message), this.Text, MessageBoxButtons.OK, MessageBoxIcon.Error);
         }
         finally
         {
            DisplayGeometryComparisonResult();
            DisplayPropertiesComparisonResult();
            this.Enabled = true;
            this.Focus();
            SolidEdgeApplication.Instance.ScreenUpdating = true;
         }
      }

      /// <summary>
      /// Shared by the legend checkboxes. An empty Tag only writes the Checked binding and
      /// refreshes. Otherwise Tag names the colour picker to enable or disable; for example,
      /// checkboxAddedVolume's Tag "colorAddedVolume" finds that picker anywhere in the control
      /// tree. The result viewer is reloaded only after the model's display state has been updated.
      /// </summary>
      private async void chkLegendVolume_CheckedChanged(object sender, EventArgs e)
      {
         if (!(sender is CheckBox checkBox))
         {
            return;
         }

         if (string.IsNullOrEmpty(checkBox.Tag?.ToString()))
         {
            // binding update
            checkBox.DataBindings?["Checked"]?.WriteValue();

            // update model
            await Model.ChangeModelDisplayState();
            DisplayGeometryComparisonResult();
            return;
         }

         var controls = Controls.Find(checkBox.Tag.ToString(), true);
         // A Tag that names no control ends the handler before the binding is written.
         if (controls == null || !controls.Any())
         {
            return;
         }

         var control = controls.First();
         control.Enabled = checkBox.Checked;

         // binding update
         checkBox.DataBindings?["Checked"]?.WriteValue();

         // update model
         await Model.ChangeModelDisplayState();
         DisplayGeometryComparisonResult();
      }

      /// <summary>
      /// Wired to the added-volume and common-volume pickers. It writes the picked style into the
      /// legend, waits for the model's display state to update, and then reloads the result view.
      /// </summary>
      private async void colorMaterial_SelectionChangeCommitted(object sender, EventArgs e)
      {
         if (!(sender is ColorPicker control))
         {
            return;
         }

         control.DataBindings?["SelectedTag"].WriteValue();

         // update model
         await Model.ChangeModelDisplayState();
         DisplayGeometryComparisonResult();
      }

      /// <summary>
      /// One-shot: after the one-second interval set in ComparePartsForm_Load, it refocuses and
      /// repaints the form and stops the timer; buttonSelectModel_Click starts it after each
      /// browse.
      /// </summary>
      void RefreshMe(object sender, EventArgs e)
      {
         Focus();
         Refresh();
         uiTimer.Stop();
      }

      void buttonSelectModel_Click(object sender, EventArgs e)
      {
         // show dialog
         DocumentViewModel documentViewModel = (sender as Control).Tag as DocumentViewModel;
         SelectModel(documentViewModel);
         uiTimer.Start();
      }

      /// <summary>
      /// ReportingForm does the report work modally. NoGeometryTypeIsSelectedException is shown as
      /// a warning with its own message, and every other exception is logged and shown through the
      /// report-saving template.
      /// </summary>
      void buttonGenerateReport_Click(object sender, EventArgs e)
      {
         this.Enabled = false;
         try
         {
            using (ReportingForm reportForm = new ReportingForm(Model))
            {
               var result = reportForm.ShowDialog(this);
            }
         }
         catch (NoGeometryTypeIsSelectedException msg)
         {
            MessageBox.Show(msg.Message, this.Text, MessageBoxButtons.OK, MessageBoxIcon.Warning);
         }
         catch (Exception ex)
         {
            Logger.Error(ex);
            MessageBox.Show(string.Format(Resources.ReportSavingErrorMessageTemplate, ex.Message, string.Empty), this.Text, MessageBoxButtons.OK, MessageBoxIcon.Error);
         }
         finally
         {
            this.Enabled = true;
         }
      }

      /// <summary>
      /// Closes both documents and unloads the result while PDM events are suspended, then resumes
      /// the MRU handling suspended in the constructor.
      /// </summary>
      void ComparePartsForm_FormClosed(object sender, FormClosedEventArgs e)
      {
         using (new EnableDisablePDMEvent(SolidEdgeApplication.Instance))
         {
            Model.ReferenceDocument.Close();
            Model.WorkingDocument.Close();
            DocumentManager.UnloadSolidEdgeDocument(Model.GeometryComparisonResult?.ResultModel);
            SolidEdgeApplication.Instance.ResumeMRU();
         }
      }

      /// <summary>
      /// Called through BeginInvoke from ComparePartsForm_Load so that Close runs after the Load
      /// handler returns.
      /// </summary>
      private void CloseMe()
      {
         Close();
      }
      /// <summary>
      /// Fills both document lists with the documents already open, then opens a temporary part
      /// from the default part template. From it the method maps face style IDs, fills the legend,
      /// sets report options and units, and records the geometry tab's caption, then closes the
      /// part without saving. Any exception in here is swallowed, leaving whatever had been set up.
      /// </summary>
      private void LoadDefault()
      {
         try
         {
            string filepath = "";

            // fill document lists with currently opened documents
            var openDocuments = SolidEdgeApplication.GetOpenedDocuments();
            foreach (var filename in openDocuments)
            {
               Model.ReferenceDocument.DocumentList.Add(new DocumentViewModel(filename));
               Model.WorkingDocument.DocumentList.Add(new DocumentViewModel(filename));
            }

            // The template path is fetched inside a CTurnOnDisplayAters scope that is disposed
            // right after the call.
            using (new CTurnOnDisplayAters(SolidEdgeApplication.Instance))
            {
               filepath = SolidEdgeApplication.Instance.GetDefaultTemplatePath(DocumentTypeConstants.igPartDocument);
            }
            // Without a template there are no face styles to read, so the form hides itself and
            // marks itself for closing in ComparePartsForm_Load.
            if (!File.Exists(filepath))
            {
               this.Visible = false;
               bCloseMe = true;
               return;
            }

            using (new EnableDisablePDMEvent(SolidEdgeApplication.Instance))
            {
               using (var defaultdoc = new DocumentFactory(SolidEdgeApplication.Instance, DocumentType.Part, filepath).CreateDocument(false))
               {
                  try
                  {
                     // MapStyles must run first: PopulateBaseFaceStyles looks styles up by the IDs
                     // it stores in AppConstants.
                     MapStyles(defaultdoc);
                     PopulateBaseFaceStyles(defaultdoc, false);
                     Model.SetReportOptions(defaultdoc.UnitsOfMeasure);

                     Model.SetupUnitsOfMeasure(defaultdoc.UnitsOfMeasure);

                     AppConstants.StrResultGeometry = tabResultGeometry.Text;
                  }
                  finally
                  {
                     defaultdoc.Close(false);
                  }
               }
            }
         }
         catch { }
      }

      /// <summary>
      /// Set by LoadDefault when no default template is found; read once in ComparePartsForm_Load.
      /// </summary>
      bool bCloseMe = false;

      /// <summary>
      /// Clears both model combos, because setting a DataSource selects its first item, and an
      /// automatic selection would load a document. Then it restores legend styles, settings,
      /// window geometry and colour selections, in that order.
      /// </summary>
      void ComparePartsForm_Load(object sender, EventArgs e)
      {
         comboReferenceModel.SelectedItem = null;
         comboWorkingModel.SelectedItem = null;

         if (bCloseMe)
         {
            BeginInvoke(new MethodInvoker(CloseMe));
            return;
         }

         using (ISettingsStorage storage = SolidEdgeApplication.GetSettingsStorage())
         {
            // Re-applies the default style names found in LoadDefault (updateOnly false) before
            // Model.Load replaces them with stored settings.
            PopulateBaseFaceStylesEx(false);

            Model.Load(storage);
            GetWindowPosition(storage);
            GetWindowSize(storage);
         }

         // Runs after Model.Load so the pickers reflect the legend that was just loaded.
         RestoreColorsSelection(Model.Legend);
         uiTimer.Interval = 1000;
         uiTimer.Tick += new EventHandler(RefreshMe);
      }

      #endregion Event handlers

      /// <summary>
      /// Works only after PopulateBaseFaceStyles has recorded default names for added and common
      /// volume. It passes the styles kept in docFaceStyles to the model together with the four
      /// pickers, then fixes removed-volume and changed-position: both pickers are disabled, and
      /// the changed-position checkbox is forced on and hidden.
      /// </summary>
      private void PopulateBaseFaceStylesEx(bool updateOnly = true)
      {
         if (!string.IsNullOrEmpty(DefaultAddedVolumeStyleName) &&
             !string.IsNullOrEmpty(DefaultCommonVolumeStyleName))
         {
            Model.PopulateBaseFaceStyles(docFaceStyles,
                new[]
                {
                                new ColorSelectViewModel(colorAddedVolume, AppConstants.AddedVolume, DefaultAddedVolumeStyleName),
                                new ColorSelectViewModel(colorCommonVolume, AppConstants.CommonVolume, DefaultCommonVolumeStyleName),
                                new ColorSelectViewModel(colorRemovedVolume, AppConstants.RemovedVolume, DefaultRemovedVolumeStyleName),
                    new ColorSelectViewModel(colorChangedPosition, AppConstants.ChangedPosition, DefaultChangedPositionStyleName)

                }, updateOnly);

            colorRemovedVolume.Enabled = false;
            colorChangedPosition.Enabled = false;
            checkBoxChangedPosition.Checked = true;
            checkBoxChangedPosition.Enabled = false;
            checkBoxChangedPosition.Visible = false;
         }
      }

      /// <summary>
      /// Matches the whole style name, case-sensitively, against a fixed list of localized names.
      /// On a match it stores the style's ID as the default added-volume ID and returns true so
      /// MapStyles stops testing this role.
      /// </summary>
      bool GetAddedVolumeId(FaceStyle faceStyle)
      {
         switch (faceStyle.StyleName)
         {
            case "Blue":
               AppConstants.DefaultAddedVolumeId = faceStyle.StyleID;
               return true;
            case "Azul":
               AppConstants.DefaultAddedVolumeId = faceStyle.StyleID;
               return true;
            case "Bleu":
               AppConstants.DefaultAddedVolumeId = faceStyle.StyleID;
               return true;
            case "Kék":
               AppConstants.DefaultAddedVolumeId = faceStyle.StyleID;
               return true;
            case "Modrá":
               AppConstants.DefaultAddedVolumeId = faceStyle.StyleID;
               return true;
            case "Blau":
               AppConstants.DefaultAddedVolumeId = faceStyle.StyleID;
               return true;
            case "Blu":
               AppConstants.DefaultAddedVolumeId = faceStyle.StyleID;
               return true;
            case "青":
               AppConstants.DefaultAddedVolumeId = faceStyle.StyleID;
               return true;
            case "파랑":
               AppConstants.DefaultAddedVolumeId = faceStyle.StyleID;
               return true;
            case "Niebieski":
               AppConstants.DefaultAddedVolumeId = faceStyle.StyleID;
               return true;
            case "Синий":
               AppConstants.DefaultAddedVolumeId = faceStyle.StyleID;
               return true;
            case "藍色":
               AppConstants.DefaultAddedVolumeId = faceStyle.StyleID;
               return true;
            case "蓝色":
               AppConstants.DefaultAddedVolumeId = faceStyle.StyleID;
               return true;


            default:
               return false;
         }
      }

      /// <summary>
      /// Same exact-name matching as GetAddedVolumeId with a different list of localized names; a
      /// match stores the ID used for translated faces, which PopulateBaseFaceStyles also uses for
      /// changed position.
      /// </summary>
      bool GetTranslatedFaceStyleId(FaceStyle faceStyle)
      {
         switch (faceStyle.StyleName)
         {
            case "Red":
               AppConstants.TranslatedFaceStyleId = faceStyle.StyleID;
               return true;
            case "Rojo":
               AppConstants.TranslatedFaceStyleId = faceStyle.StyleID;
               return true;
            case "Rouge":
               AppConstants.TranslatedFaceStyleId = faceStyle.StyleID;
               return true;
            case "Piros":
               AppConstants.TranslatedFaceStyleId = faceStyle.StyleID;
               return true;
            case "Červená":
               AppConstants.TranslatedFaceStyleId = faceStyle.StyleID;
               return true;
            case "Rot":
               AppConstants.TranslatedFaceStyleId = faceStyle.StyleID;
               return true;
            case "Rosso":
               AppConstants.TranslatedFaceStyleId = faceStyle.StyleID;
               return true;
            case "赤":
               AppConstants.TranslatedFaceStyleId = faceStyle.StyleID;
               return true;
            case "빨강":
               AppConstants.TranslatedFaceStyleId = faceStyle.StyleID;
               return true;
            case "Czerwony":
               AppConstants.TranslatedFaceStyleId = faceStyle.StyleID;
               return true;
            case "Vermelho":
               AppConstants.TranslatedFaceStyleId = faceStyle.StyleID;
               return true;
            case "Красный":
               AppConstants.TranslatedFaceStyleId = faceStyle.StyleID;
               return true;
            case "紅色":
               AppConstants.TranslatedFaceStyleId = faceStyle.StyleID;
               return true;
            case "红色":
               AppConstants.TranslatedFaceStyleId = faceStyle.StyleID;
               return true;



            default:
               return false;
         }
      }

      /// <summary>
      /// Two-step substring test: a colour word picks the branch, and a second word must also
      /// appear in the same name. Only the first colour word found in the else-if chain is tested,
      /// so "Blanco" is checked before "Blanc", which it contains. Only the English branch ignores
      /// case, and only for "Glass"; "White Glass" matches through it.
      /// </summary>
      bool GetGlassStyleId(FaceStyle faceStyle)
      {
         if (faceStyle.StyleName.Contains("White"))
         {
            if (faceStyle.StyleName.ToUpper().Contains("Glass".ToUpper()))
            {
               AppConstants.GlassStyleId = faceStyle.StyleID;
               return true;
            }
         }
         else if (faceStyle.StyleName.Contains("Blanco"))
         {
            if (faceStyle.StyleName.Contains("Cristal"))
            {
               AppConstants.GlassStyleId = faceStyle.StyleID;
               return true;
            }
         }
         else if (faceStyle.StyleName.Contains("Blanc"))
         {
            if (faceStyle.StyleName.Contains("Glass"))
            {
               AppConstants.GlassStyleId = faceStyle.StyleID;
               return true;
            }
         }
         else if (faceStyle.StyleName.Contains("Fehér"))
         {
            if (faceStyle.StyleName.Contains("Üveg"))
            {
               AppConstants.GlassStyleId = faceStyle.StyleID;
               return true;
            }
         }
         else if (faceStyle.StyleName.Contains("Bílá"))
         {
            if (faceStyle.StyleName.Contains("Sklo"))
            {
               AppConstants.GlassStyleId = faceStyle.StyleID;
               return true;
            }
         }
         else if (faceStyle.StyleName.Contains("Weiß"))
         {
            if (faceStyle.StyleName.Contains("Glas"))
            {
               AppConstants.GlassStyleId = faceStyle.StyleID;
               return true;
            }
         }
         else if (faceStyle.StyleName.Contains("Bianco"))
         {
            if (faceStyle.StyleName.Contains("Vetro"))
            {
               AppConstants.GlassStyleId = faceStyle.StyleID;
               return true;
            }
         }
         else if (faceStyle.StyleName.Contains("白"))
         {
            if (faceStyle.StyleName.Contains("Glass"))
            {
               AppConstants.GlassStyleId = faceStyle.StyleID;
               return true;
            }
         }
         else if (faceStyle.StyleName.Contains("흰색"))
         {
            if ((faceStyle.StyleName.Contains("유리")) ||
                (faceStyle.StyleName.Contains("투명한")))
            {
               AppConstants.GlassStyleId = faceStyle.StyleID;
               return true;
            }
         }
         else if (faceStyle.StyleName.Contains("Biały"))
         {
            if (faceStyle.StyleName.Contains("Szkło"))
            {
               AppConstants.GlassStyleId = faceStyle.StyleID;
               return true;
            }
         }
         else if (faceStyle.StyleName.Contains("Branco"))
         {
            if ((faceStyle.StyleName.Contains("Vidro")))

            {
               AppConstants.GlassStyleId = faceStyle.StyleID;
               return true;
            }
         }
         else if (faceStyle.StyleName.Contains("Белый"))
         {
            if ((faceStyle.StyleName.Contains("стекло")))
            {
               AppConstants.GlassStyleId = faceStyle.StyleID;
               return true;
            }
         }
         else if (faceStyle.StyleName.Contains("白色"))
         {
            if (faceStyle.StyleName.Contains("玻璃"))
            {
               AppConstants.GlassStyleId = faceStyle.StyleID;
               return true;
            }
         }

         return false;
      }

      /// <summary>
      /// Exact-name matching as in GetAddedVolumeId; a match sets the default common-volume ID.
      /// </summary>
      bool GetCommonVolumeId(FaceStyle faceStyle)
      {
         switch (faceStyle.StyleName)
         {
            case "Green":
               AppConstants.DefaultCommonVolumeId = faceStyle.StyleID;
               return true;
            case "Verde":
               AppConstants.DefaultCommonVolumeId = faceStyle.StyleID;
               return true;
            case "Vert":
               AppConstants.DefaultCommonVolumeId = faceStyle.StyleID;
               return true;
            case "Zöld":
               AppConstants.DefaultCommonVolumeId = faceStyle.StyleID;
               return true;
            case "Zelená":
               AppConstants.DefaultCommonVolumeId = faceStyle.StyleID;
               return true;
            case "Grün":
               AppConstants.DefaultCommonVolumeId = faceStyle.StyleID;
               return true;
            case "緑":
               AppConstants.DefaultCommonVolumeId = faceStyle.StyleID;
               return true;
            case "녹색":
               AppConstants.DefaultCommonVolumeId = faceStyle.StyleID;
               return true;
            case "초록":
               AppConstants.DefaultCommonVolumeId = faceStyle.StyleID;
               return true;
            case "Zielony":
               AppConstants.DefaultCommonVolumeId = faceStyle.StyleID;
               return true;
            case "Зеленый":
               AppConstants.DefaultCommonVolumeId = faceStyle.StyleID;
               return true;
            case "Зелёный":
               AppConstants.DefaultCommonVolumeId = faceStyle.StyleID;
               return true;
            case "綠色":
               AppConstants.DefaultCommonVolumeId = faceStyle.StyleID;
               return true;
            case "绿色":
               AppConstants.DefaultCommonVolumeId = faceStyle.StyleID;
               return true;


            default:
               return false;
         }
      }

      /// <summary>
      /// Makes one pass over the document's face styles, and each role takes the first style its
      /// matcher accepts. Roles still unmatched then take a style by position in the 1-based
      /// collection: common the 1st, added the 2nd, translated the 3rd, glass the 4th, each only
      /// when that many styles exist. With three unmatched styles, for example, the glass ID keeps
      /// whatever value AppConstants held before.
      /// </summary>
      void MapStyles(ISEDocument document)
      {
         bool bFoundAddedVolumeFaceStyle = false;
         bool bFoundTranslatedFaceStyle = false;
         bool bFoundGlassFaceStyle = false;
         bool bFoundHandleCommonFaceStyle = false;

         foreach (FaceStyle item in document.FaceStyles)
         {
            if (!bFoundAddedVolumeFaceStyle)
            {
               bFoundAddedVolumeFaceStyle = GetAddedVolumeId(item);
            }
            if (!bFoundTranslatedFaceStyle)
            {
               bFoundTranslatedFaceStyle = GetTranslatedFaceStyleId(item);
            }
            if (!bFoundGlassFaceStyle)
            {
               bFoundGlassFaceStyle = GetGlassStyleId(item);
            }
            if (!bFoundHandleCommonFaceStyle)
            {
               bFoundHandleCommonFaceStyle = GetCommonVolumeId(item);
            }
         }

         // No matching colors found, then use the document's default styles instead.

         if (!bFoundHandleCommonFaceStyle && document.FaceStyles.Count > 0)
         {
            FaceStyle commonFaceStyle = (FaceStyle)document.FaceStyles.Item(1);
            AppConstants.DefaultCommonVolumeId = commonFaceStyle.StyleID;
         }

         if (!bFoundAddedVolumeFaceStyle && document.FaceStyles.Count > 1)
         {
            FaceStyle addedFaceStyle = (FaceStyle)document.FaceStyles.Item(2);
            AppConstants.DefaultAddedVolumeId = addedFaceStyle.StyleID;
         }

         if (!bFoundTranslatedFaceStyle && document.FaceStyles.Count > 2)
         {
            FaceStyle translatedFaceStyle = (FaceStyle)document.FaceStyles.Item(3);
            AppConstants.TranslatedFaceStyleId = translatedFaceStyle.StyleID;
         }

         if (!bFoundGlassFaceStyle && document.FaceStyles.Count > 3)
         {
            FaceStyle glassFaceStyle = (FaceStyle)document.FaceStyles.Item(4);
            AppConstants.GlassStyleId = glassFaceStyle.StyleID;

         }
      }

      /// <summary>
      /// Finds the styles whose IDs MapStyles stored, fills the legend's translated-volume entry,
      /// records the style names for PopulateBaseFaceStylesEx, and hands the pickers to the model.
      /// updateOnly is passed on: false from LoadDefault, true when redisplaying a result.
      /// </summary>
      private void PopulateBaseFaceStyles(ISEDocument document, bool updateOnly = true)
      {
         FaceStyle translatedFaceStyle = null;
         FaceStyle addedVolume = null;
         FaceStyle commonVolume = null;
         FaceStyle glassStyle = null;

         FaceStyle changedPosition = null;

         if (0 < document.FaceStyles.Count)
         {
            FaceStyle firstFaceStyle = null;

            foreach (FaceStyle item in document.FaceStyles)
            {

               // The else-if chain gives each style one role at most, tried in the order
               // translated, added, common, glass; if two roles share an ID, the later role falls
               // back to the first style.
               if (item.StyleID == AppConstants.TranslatedFaceStyleId)
               {
                  translatedFaceStyle = item;
                  changedPosition = item;
               }
               else if (item.StyleID == AppConstants.DefaultAddedVolumeId)
               {
                  addedVolume = item;
               }
               else if (item.StyleID == AppConstants.DefaultCommonVolumeId)
               {
                  commonVolume = item;
               }
               else if (item.StyleID == AppConstants.GlassStyleId)
               {
                  glassStyle = item;
               }

               if (firstFaceStyle == null)
               {
                  firstFaceStyle = item;
               }
            }

            if (translatedFaceStyle == null)
            {
               translatedFaceStyle = firstFaceStyle;
            }

            if (addedVolume == null)
            {
               addedVolume = firstFaceStyle;
            }

            if (commonVolume == null)
            {
               commonVolume = firstFaceStyle;
            }

            if (glassStyle == null)
            {
               glassStyle = firstFaceStyle;
            }


            if (changedPosition == null)
            {
               changedPosition = firstFaceStyle;
            }
         }

         if (translatedFaceStyle != null)
         {
            // Ambient channels run from 0 to 1 and are scaled to 0 to 255 with truncation; for
            // example, 0.5 gives (int)127.5, which is 127.
            Model.Legend.TranslatedVolume = new ColoredStyle
            {
               Id = translatedFaceStyle.StyleID,
               IsChecked = true,
               Name = AppConstants.TranslatedVolume,
               Color = Color.FromArgb((int)(translatedFaceStyle.AmbientRed * 255),
               (int)(translatedFaceStyle.AmbientGreen * 255),
               (int)(translatedFaceStyle.AmbientBlue * 255))
            };
         }

         if (addedVolume != null)
         {
            DefaultAddedVolumeStyleName = addedVolume.StyleName;
         }
         if (commonVolume != null)
         {
            DefaultCommonVolumeStyleName = commonVolume.StyleName;
         }

         if (glassStyle != null)
         {
            DefaultRemovedVolumeStyleName = glassStyle.StyleName;
         }

         if (changedPosition != null)
         {
            DefaultChangedPositionStyleName = changedPosition.StyleName;
         }

         // Kept so PopulateBaseFaceStylesEx can pass the same collection to the model again during
         // ComparePartsForm_Load.
         docFaceStyles = document.FaceStyles;

         if (addedVolume != null && commonVolume != null)
         {
            Model.PopulateBaseFaceStyles(docFaceStyles,
                new[]
                {
                                new ColorSelectViewModel(colorAddedVolume, AppConstants.AddedVolume, addedVolume.StyleName),
                                new ColorSelectViewModel(colorCommonVolume, AppConstants.CommonVolume, commonVolume.StyleName),
                                new ColorSelectViewModel(colorRemovedVolume, AppConstants.RemovedVolume, glassStyle.StyleName),
                                new ColorSelectViewModel(colorChangedPosition, AppConstants.ChangedPosition, changedPosition.StyleName)
                }, updateOnly);
         }
      }

      #region Legend manipulation handlers

      /// <summary>
      /// The button's grandparent is the bordered view panel (button, header panel, view panel). To
      /// maximize, it is moved into layoutMain's cell (column 1, row 0) while layoutViews is
      /// hidden, with layoutViews' margin added so it lines up. Restoring reverses each step. Other
      /// views are hidden with layoutViews, so only one panel can be maximized at a time.
      /// </summary>
      void MaximizeMinimazeButton_Click(object sender, EventArgs e)
      {
         Control panel = (sender as Control).Parent.Parent;
         if (_parentOfMaximizedPanel == null)
         {
            _parentOfMaximizedPanel = panel.Parent as TableLayoutPanel;
            _columnOfMaximizedPanel = _parentOfMaximizedPanel.GetColumn(panel);
            _rowOfMaximizedPanel = _parentOfMaximizedPanel.GetRow(panel);

            layoutViews.Visible = false;

            panel.Parent = layoutMain;
            panel.Margin = new Padding(panel.Margin.All + layoutViews.Margin.All);
            layoutMain.SetRow(panel, 0);
            layoutMain.SetColumn(panel, 1);
         }
         else
         {
            panel.Parent = _parentOfMaximizedPanel;
            panel.Margin = new Padding(panel.Margin.All - layoutViews.Margin.All);
            _parentOfMaximizedPanel.SetColumn(panel, _columnOfMaximizedPanel);
            _parentOfMaximizedPanel.SetRow(panel, _rowOfMaximizedPanel);

            _parentOfMaximizedPanel = null;

            layoutViews.Visible = true;
         }

      }

      /// <summary>
      /// The result viewer and the property list share panelComparisonResults; the selected tab
      /// decides which one is visible, and the tab pages themselves stay empty.
      /// </summary>
      private void tabsResult_SelectedIndexChanged(object sender, EventArgs e)
      {
         TabControl tabControl = sender as TabControl;
         resultViewer3d.Visible = (tabControl.SelectedTab == tabResultGeometry);
         lstPropertiesAndMaterialsComparison.Visible = (tabControl.SelectedTab == tabResultPropertiesAndMaterials);
      }
      #endregion

      /// <summary>
      /// The dialog returns its choice through Tag. When linear or mass units change and a report
      /// is possible, the comparison is rerun with CompareGeometry false, so StartComparison keeps
      /// the previous geometry and only the properties are recomputed in the new units.
      /// CompareGeometry is then set back to true on the settings and on the current result.
      /// </summary>
      private void buttonReportOptions_Click(object sender, EventArgs e)
      {
         this.Enabled = false;
         try
         {
            using (ReportOptionsForm reportOptions = new ReportOptionsForm(Model))
            {
               var result = reportOptions.ShowDialog(this);
               if (result == DialogResult.OK)
               {
                  var reportio = reportOptions.Tag as ReportOptions;
                  if (reportio.LinearUnits != Model.ReportOptions.LinearUnits || reportio.MassUnits != Model.ReportOptions.MassUnits)
                  {
                     Model.ReportOptions = reportio;
                     Model.Settings.CompareGeometry = false;
                     if (Model.IsReportEnabled)
                     {
                        compareButton_Click(buttonCompare, null);
                     }
                     Model.Settings.CompareGeometry = true;
                     if (Model.GeometryComparisonResult != null)
                     {
                        Model.GeometryComparisonResult.Settings.CompareGeometry = true;
                     }
                  }
                  else
                  {
                     Model.ReportOptions = reportio;
                  }

               }
            }
         }
         catch (Exception ex)
         {
            Logger.Error(ex);
            MessageBox.Show(Resources.ReportOptionsErrorMessageTemplate, this.Text, MessageBoxButtons.OK, MessageBoxIcon.Error);
         }
         finally
         {
            this.Enabled = true;
         }
      }

      /// <summary>
      /// Ignores changes while SelectModel is loading and when the selection is cleared to -1, for
      /// example by ComparePartsForm_Load or by SelectedModelIndexChanged after a failed load.
      /// </summary>
      private void comboModel_SelectedIndexChanged(object sender, EventArgs e)
      {
         DocumentViewModel docVwMdl = (sender as Control).Tag as DocumentViewModel;
         if (docVwMdl != null && string.IsNullOrEmpty(selectedModel))
         {
            if ((sender as ComboBox).SelectedIndex != -1)
            {
               SelectedModelIndexChanged(docVwMdl, sender as ComboBox);
            }
         }
      }

      /// <summary>
      /// Writes the checkbox into IsAlignmentEnabled and logs any failure. Whatever happens, it
      /// then shows or hides the axes in every viewer, reloads both sides in their coordinate
      /// systems when either combo has something other than its first entry selected, and
      /// recombines the bounding boxes.
      /// </summary>
      private void checkboxAlignParts_CheckedChanged(object sender, EventArgs e)
      {
         CheckBox checkbox = sender as CheckBox;
         if (checkbox == null)
         {
            return;
         }

         try
         {
            checkbox.DataBindings?["Checked"].WriteValue();
         }
         catch (Exception exc)
         {
            Logger.Error(exc);
         }
         finally
         {
            _viewers3d.ForEach(x => x.ShowAxes = Model.Settings.IsAlignmentEnabled);
            if (comboReferenceModelCS.SelectedIndex > 0 || comboWorkingModelCS.SelectedIndex > 0)
            {
               comboModelCS_SelectedIndexChanged(comboReferenceModelCS, e);
               comboModelCS_SelectedIndexChanged(comboWorkingModelCS, e);
            }

            Viewer3d_VisualDataLoaded(resultViewer3d, new EventArgs());
         }
      }

      /// <summary>
      /// Combines the cached original box of every viewer that has a file, starting from
      /// BoundingBox(0), and assigns the combined box to all three viewers, including any that has
      /// no file. A file first seen under coordinate system 2 gets a new key, so it is cached apart
      /// from the same file under coordinate system 1.
      /// </summary>
      private void Viewer3d_VisualDataLoaded(object sender, EventArgs e)
      {
         BoundingBox boundingBox = new BoundingBox(0);

         _viewers3d.ForEach(x =>
         {
            if (string.IsNullOrEmpty(x.FileId))
            {
               return;
            }

            string key = string.Format("{0}-{1}", x.CSIndex, x.FileId);
            if (!_originalBoundingBoxes.ContainsKey(key))
            {
               _originalBoundingBoxes.Add(key, x.BoundingBox);
            }

            boundingBox += _originalBoundingBoxes[key];
         });

         _viewers3d.ForEach(x => x.BoundingBox = boundingBox);
      }

      /// <summary>
      /// Pushes the picked colour into the legend at once; the legend's BackgroundChanged event
      /// then updates the viewers.
      /// </summary>
      private void colorBackground_SelectionChangeCommitted(object sender, EventArgs e)
      {
         ColorPicker control = sender as ColorPicker;

         // update model
         control?.DataBindings?["SelectedValue"].WriteValue();
      }

      private void checkboxBackgroundColour_CheckedChanged(object sender, EventArgs e)
      {
         CheckBox checkBox = sender as CheckBox;

         checkBox?.DataBindings?["Checked"].WriteValue();
      }

      /// <summary>
      /// Skipped while Model.IsFamilyMembersChanging is set, so changes to the member list do not
      /// load members.
      /// </summary>
      private void comboFamilyMember_SelectedIndexChanged(object sender, EventArgs e)
      {
         if (Model.IsFamilyMembersChanging)
         {
            return;
         }

         DocumentViewModel docVwMdl = (sender as Control).Tag as DocumentViewModel;
         FamilyMemberSelectedIndexChanged(docVwMdl, sender as ComboBox);
      }

      private void ComparePartsForm_Activated(object sender, EventArgs e)
      {
         this.BringToFront();
      }

      /// <summary>
      /// RegisterWindowMessage returns the same message ID for the same name in every process, so
      /// the host window can recognise the help request; HelpID travels as the message's lParam.
      /// </summary>
      private void buttonHelp_Click(object sender, EventArgs e)
      {
         var nMsgId = HelpButtonUtils.RegisterWindowMessage(AppConstants.HelpCommandWindow);

         HelpButtonUtils.PostMessage(new HandleRef(SolidEdgeApplication.Instance, new IntPtr(SolidEdgeApplication.Instance.hWnd)), nMsgId, new IntPtr(0), AppConstants.HelpID);
      }

      /// <summary>
      /// Copies the selected text of the combo that opened the context menu. Clipboard.SetText
      /// throws on an empty string, which is why menuItem_Draw disables the item when nothing is
      /// selected; any failure here is only logged.
      /// </summary>
      private void menuItem_Click(object sender, EventArgs e)
      {
         ComboBox ctrlEdit;

         try
         {
            MenuItem mnu = (MenuItem)sender;
            ContextMenu cm = (ContextMenu)mnu.Parent;
            ctrlEdit = (ComboBox)cm.SourceControl; Clipboard.SetText(ctrlEdit.SelectedText);
         }
         catch (Exception ex)
         { Logger.Error(ex); }
      }

      /// <summary>
      /// Enables the first menu item only when the source combo has selected text.
      /// </summary>
      private void menuItem_Draw(object sender, System.EventArgs e)
      {
         try
         {
            //get selected text
            ComboBox txtBox = (ComboBox)((ContextMenu)sender).SourceControl;
            ((ContextMenu)sender).MenuItems[0].Enabled = !string.IsNullOrEmpty(txtBox.SelectedText);
         }
         catch (Exception ex)
         {
            Logger.Error(ex);
         }
      }

      /// <summary>
      /// The four checkboxes act as one radio group. Every other checked button is cleared, and all
      /// viewers are reset to None before the clicked mode is applied. Fit is applied on every
      /// click and then unchecked, so it acts once. For example, with Pan checked, clicking Rotate
      /// clears Pan and sets Rotate; clicking Rotate again leaves every viewer at None.
      /// </summary>
      private void buttonToolStrip_Click(object sender, EventArgs e)
      {
         CheckBox btn = sender as CheckBox;

         if (btn == null)
         {
            return;
         }

         Dictionary<CheckBox, ViewerControl3d.Models.ViewControl3dModes> keyValuePairs = new Dictionary<CheckBox, ViewerControl3d.Models.ViewControl3dModes>()
                {
                    { buttonPan, ViewerControl3d.Models.ViewControl3dModes.Pan },
                    { buttonRotate, ViewerControl3d.Models.ViewControl3dModes.Rotate },
                    { buttonZoom, ViewerControl3d.Models.ViewControl3dModes.Zoom },
                    { buttonFit, ViewerControl3d.Models.ViewControl3dModes.Fit }
                };

         foreach (CheckBox button in keyValuePairs.Keys.Where(x => x.Checked == true))
         {
            if (button.Handle != btn.Handle)
            {
               button.Checked = false;
            }
         }

         _viewers3d.ForEach((x) => x.SetMode(ViewerControl3d.Models.ViewControl3dModes.None));

         if (btn.Checked
             || btn == buttonFit)
         {
            if (keyValuePairs.ContainsKey(btn))
            {
               var mode = keyValuePairs[btn];
               _viewers3d.ForEach((x) => x.SetMode(mode));
            }
         }
         buttonFit.Checked = false;
      }

      private void checkbox_KeyDown(object sender, KeyEventArgs e)
      {
         if (e.KeyCode == Keys.Enter)
         {
            (sender as CheckBox).Checked = !(sender as CheckBox).Checked;
         }
      }

      /// <summary>
      /// Enter opens or closes a non-empty drop-down instead of acting on the form.
      /// </summary>
      private void comboBox_KeyDown(object sender, KeyEventArgs e)
      {
         if (e.KeyCode == Keys.Enter)
         {
            ComboBox cBox = sender as ComboBox;
            if (cBox.Items.Count > 0)
            {
               cBox.DroppedDown = !cBox.DroppedDown;
               e.SuppressKeyPress = true; // To avoid windows beep sound.
            }
         }
      }

      private void buttonBrowseReferenceModel_KeyDown(object sender, KeyEventArgs e)
      {
         if (e.KeyCode == Keys.Enter)
         {
            (sender as Button).PerformClick();
         }
      }

      /// <summary>
      /// Escape with no modifier first cancels any active manipulation mode and passes the key on
      /// to the base; only when no mode was active does it close the form. So the first press
      /// leaves a mode and a second press closes the window.
      /// </summary>
      protected override bool ProcessDialogKey(Keys keyData)
      {
         if ((ModifierKeys == Keys.None) && (keyData == Keys.Escape))
         {
            bool isPressedManipulation = false;

            Dictionary<CheckBox, ViewerControl3d.Models.ViewControl3dModes> keyValuePairs = new Dictionary<CheckBox, ViewerControl3d.Models.ViewControl3dModes>()
                    {
                        { buttonPan, ViewerControl3d.Models.ViewControl3dModes.Pan },
                        { buttonRotate, ViewerControl3d.Models.ViewControl3dModes.Rotate },
                        { buttonZoom, ViewerControl3d.Models.ViewControl3dModes.Zoom },
                        { buttonFit, ViewerControl3d.Models.ViewControl3dModes.Fit }
                    };

            foreach (CheckBox button in keyValuePairs.Keys.Where(x => x.Checked == true))
            {
               isPressedManipulation = true;
               button.Checked = false;
            }

            _viewers3d.ForEach((x) => x.SetMode(ViewerControl3d.Models.ViewControl3dModes.None));

            if (isPressedManipulation)
            {
               return base.ProcessDialogKey(keyData);
            }
            else
            {
               this.Close();
               return true;
            }

         }

         return base.ProcessDialogKey(keyData);
      }

      /// <summary>
      /// Ignores senders that are not tagged combos and skips while Model.IsCSChainging is set.
      /// When alignment is off, index 1 is used whatever the combo shows, so the model is
      /// redisplayed in that system.
      /// </summary>
      private void comboModelCS_SelectedIndexChanged(object sender, EventArgs e)
      {
         ComboBox csComboBox = sender as ComboBox;

         if (csComboBox == null || csComboBox.Tag == null || !(csComboBox.Tag is DocumentViewModel) || Model?.Settings == null || Model.IsCSChainging)
         {
            return;
         }

         if ((csComboBox.Tag as DocumentViewModel).Model != null)
         {
            int csIndex = Model.Settings.IsAlignmentEnabled ? (csComboBox.SelectedItem as CoordinateSystemViewModel).Index : 1;
            ShowModelWithCSIndex(csComboBox.Tag as DocumentViewModel, csIndex);
         }
      }

      /// <summary>
      /// The saved values default to the current position. A NullReferenceException resets it to
      /// the origin, as does an X or Y at or beyond the virtual screen's width or height; for
      /// example, X 5000 on a 3840-pixel-wide virtual screen becomes (0, 0).
      /// </summary>
      private void GetWindowPosition(ISettingsStorage storage)
      {
         try
         {
            this.WindowPositionX = storage.Get("WindowPositionX", WindowPositionX);
            this.WindowPositionY = storage.Get("WindowPositionY", WindowPositionY);
         }
         catch (NullReferenceException)
         {
            Location = new System.Drawing.Point(0, 0);
         }

         if (WindowPositionX >= System.Windows.Forms.SystemInformation.VirtualScreen.Width ||
             WindowPositionY >= System.Windows.Forms.SystemInformation.VirtualScreen.Height)
         {
            Location = new System.Drawing.Point(0, 0);
         }
      }

      /// <summary>
      /// Defaults to the current size; a NullReferenceException while reading falls back to
      /// MinimumSize.
      /// </summary>
      private void GetWindowSize(ISettingsStorage storage)
      {
         try
         {
            WindowSizeWidth = storage.Get("WindowSizeWidth", this.WindowSizeWidth);
            WindowSizeHeight = storage.Get("WindowSizeHeight", this.WindowSizeHeight);
         }
         catch (System.NullReferenceException)
         {
            Size = this.MinimumSize;
         }
      }

      #region Properties

      /// <summary>
      /// These four names are set by PopulateBaseFaceStyles and read by PopulateBaseFaceStylesEx.
      /// </summary>
      string DefaultAddedVolumeStyleName;
      string DefaultCommonVolumeStyleName;
      string DefaultRemovedVolumeStyleName;
      string DefaultChangedPositionStyleName;
      /// <summary>
      /// Its interval and Tick handler are set in ComparePartsForm_Load; it is started by
      /// buttonSelectModel_Click and stopped by RefreshMe.
      /// </summary>
      System.Windows.Forms.Timer uiTimer = new System.Windows.Forms.Timer();
      /// <summary>
      /// Face styles of the last document passed to PopulateBaseFaceStyles.
      /// </summary>
      FaceStyles docFaceStyles;
      BindingList<DocumentViewModel> _referenceDocumentList = new BindingList<DocumentViewModel>();
      BindingList<DocumentViewModel> _workingDocumentList = new BindingList<DocumentViewModel>();

      #endregion

      protected override void Dispose(bool disposing)
      {
         if (disposing && (components != null))
         {
            components.Dispose();
         }
         base.Dispose(disposing);
      }

      #region Windows Form Designer generated code

      /// <summary>
      /// Required method for Designer support - do not modify
      /// the contents of this method with the code editor.
      /// </summary>
      void InitializeComponent()
      {
         System.ComponentModel.ComponentResourceManager resources = new System.ComponentModel.ComponentResourceManager(typeof(ComparePartsForm));
         this.labelReferenceModel = new System.Windows.Forms.Label();
         this.btnRefMaxMinView = new System.Windows.Forms.Button();
         this.labelWorkingModel = new System.Windows.Forms.Label();
         this.btnModMaxMinView = new System.Windows.Forms.Button();
         this.tabsResult = new System.Windows.Forms.TabControl();
         this.tabResultGeometry = new System.Windows.Forms.TabPage();
         this.tabResultPropertiesAndMaterials = new System.Windows.Forms.TabPage();
         this.btnResultMaxMinView = new System.Windows.Forms.Button();
         this.labelBackgroundColour = new System.Windows.Forms.Label();
         this.labelChangedPosition = new System.Windows.Forms.Label();
         this.colorBackground = new PartCompareForSolidEdge.Views.ColorPicker();
         this.groupVolumeChanges = new System.Windows.Forms.GroupBox();
         this.checkboxAddedVolume = new System.Windows.Forms.CheckBox();
         this.colorAddedVolume = new PartCompareForSolidEdge.Views.ColorPicker();
         this.colorRemovedVolume = new PartCompareForSolidEdge.Views.ColorPicker();
         this.colorChangedPosition = new PartCompareForSolidEdge.Views.ColorPicker();
         this.checkboxRemovedVolume = new System.Windows.Forms.CheckBox();
         this.checkboxCommonVolume = new System.Windows.Forms.CheckBox();
         this.colorCommonVolume = new PartCompareForSolidEdge.Views.ColorPicker();
         this.numericTolerance = new PartCompare.Controls.FormatableNumericUpDown();
         this.comboWorkingFamilyMember = new System.Windows.Forms.ComboBox();
         this.comboWorkingModel = new PartCompare.Controls.ReadOnlyComboBox();
         this.buttonBrowseWorkingModel = new System.Windows.Forms.Button();
         this.comboReferenceFamilyMember = new System.Windows.Forms.ComboBox();
         this.comboReferenceModel = new PartCompare.Controls.ReadOnlyComboBox();
         this.buttonBrowseReferenceModel = new System.Windows.Forms.Button();
         this.colorDialog = new System.Windows.Forms.ColorDialog();
         this.BottomToolStripPanel = new System.Windows.Forms.ToolStripPanel();
         this.TopToolStripPanel = new System.Windows.Forms.ToolStripPanel();
         this.RightToolStripPanel = new System.Windows.Forms.ToolStripPanel();
         this.LeftToolStripPanel = new System.Windows.Forms.ToolStripPanel();
         this.ContentPanel = new System.Windows.Forms.ToolStripContentPanel();
         this.layoutMain = new System.Windows.Forms.TableLayoutPanel();
         this.panelComparisonSetup = new System.Windows.Forms.FlowLayoutPanel();
         this.groupConfigureComparison = new System.Windows.Forms.GroupBox();
         this.panelConfigureComparison = new System.Windows.Forms.FlowLayoutPanel();
         this.flowLayoutItemLevelPanel = new System.Windows.Forms.FlowLayoutPanel();
         this.checkboxAlignParts = new System.Windows.Forms.CheckBox();
         this.flowPanelAlignReferenceModel = new System.Windows.Forms.FlowLayoutPanel();
         this.comboReferenceModelCS = new System.Windows.Forms.ComboBox();
         this.flowPanelAlignWorkingModel = new System.Windows.Forms.FlowLayoutPanel();
         this.comboWorkingModelCS = new System.Windows.Forms.ComboBox();
         this.groupDisplayOptions = new System.Windows.Forms.GroupBox();
         this.flowLayoutPanelCompareReport = new System.Windows.Forms.FlowLayoutPanel();
         this.compareReportTableLayout = new System.Windows.Forms.TableLayoutPanel();
         this.groupOptions = new System.Windows.Forms.GroupBox();
         this.buttonGenerateReport = new System.Windows.Forms.Button();
         this.buttonReportOptions = new System.Windows.Forms.Button();
         this.compareHelpGroupBox = new System.Windows.Forms.GroupBox();
         this.buttonCompare = new System.Windows.Forms.Button();
         this.buttonHelp = new System.Windows.Forms.Button();
         this.manipulationButtonsTableLayout = new System.Windows.Forms.TableLayoutPanel();
         this.buttonZoom = new System.Windows.Forms.CheckBox();
         this.buttonFit = new System.Windows.Forms.CheckBox();
         this.buttonPan = new System.Windows.Forms.CheckBox();
         this.buttonRotate = new System.Windows.Forms.CheckBox();
         this.layoutViews = new System.Windows.Forms.TableLayoutPanel();
         this.panelReferenceModel = new System.Windows.Forms.Panel();
         this.panelWorkingModel = new System.Windows.Forms.Panel();
         this.panelComparisonResults = new System.Windows.Forms.Panel();
         this.lstPropertiesAndMaterialsComparison = new System.Windows.Forms.ListView();
         this.colParameter = ((System.Windows.Forms.ColumnHeader)(new System.Windows.Forms.ColumnHeader()));
         this.colReferenceModel = ((PartCompare.Controls.ColumnBindableHeader)(new PartCompare.Controls.ColumnBindableHeader()));
         this.colModifiedModel = ((PartCompare.Controls.ColumnBindableHeader)(new PartCompare.Controls.ColumnBindableHeader()));
         this.checkBoxChangedPosition = new System.Windows.Forms.CheckBox();
         System.Windows.Forms.Panel panelRefModel = new System.Windows.Forms.Panel();
         System.Windows.Forms.Label labelRefModelHeader = new System.Windows.Forms.Label();
         System.Windows.Forms.Panel panelWorkingModelHeader = new System.Windows.Forms.Panel();
         System.Windows.Forms.Label labelWorkingModelHeader = new System.Windows.Forms.Label();
         System.Windows.Forms.Panel panelResult = new System.Windows.Forms.Panel();
         System.Windows.Forms.StatusStrip statusStrip = new System.Windows.Forms.StatusStrip();
         System.Windows.Forms.FlowLayoutPanel flowLayoutPanelBackGround = new System.Windows.Forms.FlowLayoutPanel();
         System.Windows.Forms.FlowLayoutPanel flowLayoutDisplayOptions = new System.Windows.Forms.FlowLayoutPanel();
         System.Windows.Forms.FlowLayoutPanel flowLayoutVolumeChanges = new System.Windows.Forms.FlowLayoutPanel();
         System.Windows.Forms.FlowLayoutPanel flowLayoutChangedPosition;
         System.Windows.Forms.FlowLayoutPanel flowLayoutAddedVolume = new System.Windows.Forms.FlowLayoutPanel();
         System.Windows.Forms.FlowLayoutPanel flowLayoutRemovedVolume = new System.Windows.Forms.FlowLayoutPanel();
         flowLayoutChangedPosition = new System.Windows.Forms.FlowLayoutPanel();
         System.Windows.Forms.FlowLayoutPanel flowLayoutCommonVolume = new System.Windows.Forms.FlowLayoutPanel();
         System.Windows.Forms.Label labelWorkingModelCS = new System.Windows.Forms.Label();
         System.Windows.Forms.Label labelReferenceModelCS = new System.Windows.Forms.Label();
         System.Windows.Forms.FlowLayoutPanel flowLayoutVolumeTolerance = new System.Windows.Forms.FlowLayoutPanel();
         System.Windows.Forms.Label labelVolumetricTolerance = new System.Windows.Forms.Label();
         System.Windows.Forms.FlowLayoutPanel flowLayoutPanelModFamilyMember = new System.Windows.Forms.FlowLayoutPanel();
         System.Windows.Forms.Label labelModFemilyMember = new System.Windows.Forms.Label();
         System.Windows.Forms.FlowLayoutPanel flowLayoutPanelModModel = new System.Windows.Forms.FlowLayoutPanel();
         System.Windows.Forms.Label labelWorkingModelName = new System.Windows.Forms.Label();
         System.Windows.Forms.FlowLayoutPanel flowLayoutRefFamilyMember = new System.Windows.Forms.FlowLayoutPanel();
         System.Windows.Forms.Label labelRefFamilyMember = new System.Windows.Forms.Label();
         System.Windows.Forms.FlowLayoutPanel flowLayoutRefModel = new System.Windows.Forms.FlowLayoutPanel();
         System.Windows.Forms.Label labelRefModelName = new System.Windows.Forms.Label();
         panelRefModel.SuspendLayout();
         panelWorkingModelHeader.SuspendLayout();
         panelResult.SuspendLayout();
         this.tabsResult.SuspendLayout();
         flowLayoutPanelBackGround.SuspendLayout();
         flowLayoutDisplayOptions.SuspendLayout();
         this.groupVolumeChanges.SuspendLayout();
         flowLayoutVolumeChanges.SuspendLayout();
         flowLayoutAddedVolume.SuspendLayout();
         flowLayoutRemovedVolume.SuspendLayout();
         flowLayoutChangedPosition.SuspendLayout();
         flowLayoutCommonVolume.SuspendLayout();
         flowLayoutVolumeTolerance.SuspendLayout();
         ((System.ComponentModel.ISupportInitialize)(this.numericTolerance)).BeginInit();
         flowLayoutPanelModFamilyMember.SuspendLayout();
         flowLayoutPanelModModel.SuspendLayout();
         flowLayoutRefFamilyMember.SuspendLayout();
         flowLayoutRefModel.SuspendLayout();
         this.layoutMain.SuspendLayout();
         this.panelComparisonSetup.SuspendLayout();
         this.groupConfigureComparison.SuspendLayout();
         this.panelConfigureComparison.SuspendLayout();
         this.flowLayoutItemLevelPanel.SuspendLayout();
         this.flowPanelAlignReferenceModel.SuspendLayout();
         this.flowPanelAlignWorkingModel.SuspendLayout();
         this.groupDisplayOptions.SuspendLayout();
         this.compareReportTableLayout.SuspendLayout();
         this.groupOptions.SuspendLayout();
         this.compareHelpGroupBox.SuspendLayout();
         this.manipulationButtonsTableLayout.SuspendLayout();
         this.layoutViews.SuspendLayout();
         this.panelReferenceModel.SuspendLayout();
         this.panelWorkingModel.SuspendLayout();
         this.panelComparisonResults.SuspendLayout();
         this.SuspendLayout();
         // 
         // panelRefModel
         // 
         panelRefModel.Controls.Add(this.labelReferenceModel);
         panelRefModel.Controls.Add(labelRefModelHeader);
         panelRefModel.Controls.Add(this.btnRefMaxMinView);
         resources.ApplyResources(panelRefModel, "panelRefModel");
         panelRefModel.Name = "panelRefModel";
         // 
         // labelReferenceModel
         // 
         resources.ApplyResources(this.labelReferenceModel, "labelReferenceModel");
         this.labelReferenceModel.Name = "labelReferenceModel";
         // 
         // labelRefModelHeader
         // 
         resources.ApplyResources(labelRefModelHeader, "labelRefModelHeader");
         labelRefModelHeader.Name = "labelRefModelHeader";
         // 
         // btnRefMaxMinView
         // 
         resources.ApplyResources(this.btnRefMaxMinView, "btnRefMaxMinView");
         this.btnRefMaxMinView.Image = global::PartCompare.GUI.Properties.Resources.Full_Screen_24;
         this.btnRefMaxMinView.Name = "btnRefMaxMinView";
         this.btnRefMaxMinView.UseVisualStyleBackColor = true;
         this.btnRefMaxMinView.Click += new System.EventHandler(this.MaximizeMinimazeButton_Click);
         // 
         // panelWorkingModelHeader
         // 
         panelWorkingModelHeader.Controls.Add(this.labelWorkingModel);
         panelWorkingModelHeader.Controls.Add(labelWorkingModelHeader);
         panelWorkingModelHeader.Controls.Add(this.btnModMaxMinView);
         resources.ApplyResources(panelWorkingModelHeader, "panelWorkingModelHeader");
         panelWorkingModelHeader.Name = "panelWorkingModelHeader";
         // 
         // labelWorkingModel
         // 
         resources.ApplyResources(this.labelWorkingModel, "labelWorkingModel");
         this.labelWorkingModel.Name = "labelWorkingModel";
         // 
         // labelWorkingModelHeader
         // 
         resources.ApplyResources(labelWorkingModelHeader, "labelWorkingModelHeader");
         labelWorkingModelHeader.Name = "labelWorkingModelHeader";
         // 
         // btnModMaxMinView
         // 
         resources.ApplyResources(this.btnModMaxMinView, "btnModMaxMinView");
         this.btnModMaxMinView.Image = global::PartCompare.GUI.Properties.Resources.Full_Screen_24;
         this.btnModMaxMinView.Name = "btnModMaxMinView";
         this.btnModMaxMinView.UseVisualStyleBackColor = true;
         this.btnModMaxMinView.Click += new System.EventHandler(this.MaximizeMinimazeButton_Click);
         // 
         // panelResult
         // 
         panelResult.Controls.Add(this.tabsResult);
         panelResult.Controls.Add(this.btnResultMaxMinView);
         resources.ApplyResources(panelResult, "panelResult");
         panelResult.Name = "panelResult";
         // 
         // tabsResult
         // 
         resources.ApplyResources(this.tabsResult, "tabsResult");
         this.tabsResult.Controls.Add(this.tabResultGeometry);
         this.tabsResult.Controls.Add(this.tabResultPropertiesAndMaterials);
         this.tabsResult.Name = "tabsResult";
         this.tabsResult.SelectedIndex = 0;
         this.tabsResult.SelectedIndexChanged += new System.EventHandler(this.tabsResult_SelectedIndexChanged);
         // 
         // tabResultGeometry
         // 
         resources.ApplyResources(this.tabResultGeometry, "tabResultGeometry");
         this.tabResultGeometry.Name = "tabResultGeometry";
         // 
         // tabResultPropertiesAndMaterials
         // 
         resources.ApplyResources(this.tabResultPropertiesAndMaterials, "tabResultPropertiesAndMaterials");
         this.tabResultPropertiesAndMaterials.Name = "tabResultPropertiesAndMaterials";
         // 
         // btnResultMaxMinView
         // 
         resources.ApplyResources(this.btnResultMaxMinView, "btnResultMaxMinView");
         this.btnResultMaxMinView.Image = global::PartCompare.GUI.Properties.Resources.Full_Screen_24;
         this.btnResultMaxMinView.Name = "btnResultMaxMinView";
         this.btnResultMaxMinView.UseVisualStyleBackColor = true;
         this.btnResultMaxMinView.Click += new System.EventHandler(this.MaximizeMinimazeButton_Click);
         // 
         // statusStrip
         // 
         resources.ApplyResources(statusStrip, "statusStrip");
         statusStrip.GripMargin = new System.Windows.Forms.Padding(0);
         statusStrip.GripStyle = System.Windows.Forms.ToolStripGripStyle.Visible;
         statusStrip.ImageScalingSize = new System.Drawing.Size(32, 32);
         statusStrip.Name = "statusStrip";
         // 
         // flowLayoutPanelBackGround
         // 
         resources.ApplyResources(flowLayoutPanelBackGround, "flowLayoutPanelBackGround");
         flowLayoutPanelBackGround.Controls.Add(flowLayoutDisplayOptions);
         flowLayoutPanelBackGround.Controls.Add(this.groupVolumeChanges);
         flowLayoutPanelBackGround.Name = "flowLayoutPanelBackGround";
         // 
         // flowLayoutDisplayOptions
         // 
         resources.ApplyResources(flowLayoutDisplayOptions, "flowLayoutDisplayOptions");
         flowLayoutDisplayOptions.Controls.Add(this.labelBackgroundColour);
         flowLayoutDisplayOptions.Controls.Add(this.colorBackground);
         flowLayoutDisplayOptions.Name = "flowLayoutDisplayOptions";
         // 
         // labelBackgroundColour
         // 
         resources.ApplyResources(this.labelBackgroundColour, "labelBackgroundColour");
         this.labelBackgroundColour.Name = "labelBackgroundColour";
         // 
         // labelChangedPosition
         // 
         resources.ApplyResources(this.labelChangedPosition, "labelChangedPosition");
         this.labelChangedPosition.Name = "labelChangedPosition";
         // 
         // colorBackground
         // 
         this.colorBackground.BackColor = System.Drawing.Color.White;
         this.colorBackground.DrawMode = System.Windows.Forms.DrawMode.OwnerDrawFixed;
         this.colorBackground.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList;
         this.colorBackground.FormattingEnabled = true;
         resources.ApplyResources(this.colorBackground, "colorBackground");
         this.colorBackground.Name = "colorBackground";
         this.colorBackground.SelectedTag = ((object)(-1));
         this.colorBackground.SelectedValue = System.Drawing.Color.White;
         this.colorBackground.SelectionChangeCommitted += new System.EventHandler(this.colorBackground_SelectionChangeCommitted);
         this.colorBackground.KeyDown += new System.Windows.Forms.KeyEventHandler(this.comboBox_KeyDown);
         // 
         // groupVolumeChanges
         // 
         resources.ApplyResources(this.groupVolumeChanges, "groupVolumeChanges");
         this.groupVolumeChanges.Controls.Add(flowLayoutVolumeChanges);
         this.groupVolumeChanges.Name = "groupVolumeChanges";
         this.groupVolumeChanges.TabStop = false;
         // 
         // flowLayoutVolumeChanges
         // 
         resources.ApplyResources(flowLayoutVolumeChanges, "flowLayoutVolumeChanges");
         flowLayoutVolumeChanges.Controls.Add(flowLayoutAddedVolume);
         flowLayoutVolumeChanges.Controls.Add(flowLayoutRemovedVolume);
         flowLayoutVolumeChanges.Controls.Add(flowLayoutCommonVolume);
         flowLayoutVolumeChanges.Controls.Add(flowLayoutChangedPosition);
         flowLayoutVolumeChanges.Name = "flowLayoutVolumeChanges";
         // 
         // flowLayoutAddedVolume
         // 
         resources.ApplyResources(flowLayoutAddedVolume, "flowLayoutAddedVolume");
         flowLayoutAddedVolume.Controls.Add(this.checkboxAddedVolume);
         flowLayoutAddedVolume.Controls.Add(this.colorAddedVolume);
         flowLayoutAddedVolume.Name = "flowLayoutAddedVolume";
         // 
         // checkboxAddedVolume
         // 
         resources.ApplyResources(this.checkboxAddedVolume, "checkboxAddedVolume");
         this.checkboxAddedVolume.Name = "checkboxAddedVolume";
         this.checkboxAddedVolume.Tag = "colorAddedVolume";
         this.checkboxAddedVolume.UseVisualStyleBackColor = true;
         this.checkboxAddedVolume.CheckedChanged += new System.EventHandler(this.chkLegendVolume_CheckedChanged);
         this.checkboxAddedVolume.KeyDown += new System.Windows.Forms.KeyEventHandler(this.checkbox_KeyDown);
         // 
         // colorAddedVolume
         // 
         this.colorAddedVolume.BackColor = System.Drawing.Color.White;
         this.colorAddedVolume.DrawMode = System.Windows.Forms.DrawMode.OwnerDrawFixed;
         this.colorAddedVolume.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList;
         this.colorAddedVolume.FormattingEnabled = true;
         resources.ApplyResources(this.colorAddedVolume, "colorAddedVolume");
         this.colorAddedVolume.Name = "colorAddedVolume";
         this.colorAddedVolume.SelectedTag = ((object)(-1));
         this.colorAddedVolume.SelectedValue = System.Drawing.Color.White;
         this.colorAddedVolume.SelectionChangeCommitted += new System.EventHandler(this.colorMaterial_SelectionChangeCommitted);
         this.colorAddedVolume.KeyDown += new System.Windows.Forms.KeyEventHandler(this.comboBox_KeyDown);
         // 
         // flowLayoutRemovedVolume
         // 
         resources.ApplyResources(flowLayoutRemovedVolume, "flowLayoutRemovedVolume");
         flowLayoutRemovedVolume.Controls.Add(this.checkboxRemovedVolume);
         flowLayoutRemovedVolume.Controls.Add(this.colorRemovedVolume);
         flowLayoutRemovedVolume.Name = "flowLayoutRemovedVolume";
         // 
         // flowLayoutChangedPosition
         // 
         resources.ApplyResources(flowLayoutChangedPosition, "flowLayoutChangedPosition");
         flowLayoutChangedPosition.Controls.Add(this.checkBoxChangedPosition);
         flowLayoutChangedPosition.Controls.Add(this.labelChangedPosition);
         flowLayoutChangedPosition.Controls.Add(this.colorChangedPosition);
         flowLayoutChangedPosition.Name = "flowLayoutChangedPosition";
         // 
         // checkboxRemovedVolume
         // 
         resources.ApplyResources(this.checkboxRemovedVolume, "checkboxRemovedVolume");
         this.checkboxRemovedVolume.Name = "checkboxRemovedVolume";
         this.checkboxRemovedVolume.Tag = "";
         this.checkboxRemovedVolume.UseVisualStyleBackColor = true;
         this.checkboxRemovedVolume.CheckedChanged += new System.EventHandler(this.chkLegendVolume_CheckedChanged);
         this.checkboxRemovedVolume.KeyDown += new System.Windows.Forms.KeyEventHandler(this.checkbox_KeyDown);
         // 
         // colorRemovedVolume
         // 
         this.colorRemovedVolume.BackColor = System.Drawing.Color.White;
         this.colorRemovedVolume.DrawMode = System.Windows.Forms.DrawMode.OwnerDrawFixed;
         this.colorRemovedVolume.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList;
         this.colorRemovedVolume.FormattingEnabled = true;
         resources.ApplyResources(this.colorRemovedVolume, "colorRemovedVolume");
         this.colorRemovedVolume.Name = "colorRemovedVolume";
         this.colorRemovedVolume.SelectedTag = ((object)(-1));
         // 
         // colorChangedPosition
         //
         this.colorChangedPosition.BackColor = System.Drawing.Color.White;
         this.colorChangedPosition.DrawMode = System.Windows.Forms.DrawMode.OwnerDrawFixed;
         this.colorChangedPosition.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList;
         this.colorChangedPosition.FormattingEnabled = true;
         resources.ApplyResources(this.colorChangedPosition, "colorChangedPosition");
         this.colorChangedPosition.Name = "colorChangedPosition";
         this.colorChangedPosition.SelectedTag = ((object)(-1));
         this.colorChangedPosition.SelectedValue = System.Drawing.Color.White;
         // 
         // flowLayoutCommonVolume
         // 
         resources.ApplyResources(flowLayoutCommonVolume, "flowLayoutCommonVolume");
         flowLayoutCommonVolume.Controls.Add(this.checkboxCommonVolume);
         flowLayoutCommonVolume.Controls.Add(this.colorCommonVolume);
         flowLayoutCommonVolume.Name = "flowLayoutCommonVolume";
         // 
         // checkboxCommonVolume
         // 
         resources.ApplyResources(this.checkboxCommonVolume, "checkboxCommonVolume");
         this.checkboxCommonVolume.Name = "checkboxCommonVolume";
         this.checkboxCommonVolume.Tag = "colorCommonVolume";
         this.checkboxCommonVolume.UseVisualStyleBackColor = true;
         this.checkboxCommonVolume.CheckedChanged += new System.EventHandler(this.chkLegendVolume_CheckedChanged);
         this.checkboxCommonVolume.KeyDown += new System.Windows.Forms.KeyEventHandler(this.checkbox_KeyDown);
         // 
         // colorCommonVolume
         // 
         this.colorCommonVolume.BackColor = System.Drawing.Color.White;
         this.colorCommonVolume.DrawMode = System.Windows.Forms.DrawMode.OwnerDrawFixed;
         this.colorCommonVolume.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList;
         this.colorCommonVolume.FormattingEnabled = true;
         resources.ApplyResources(this.colorCommonVolume, "colorCommonVolume");
         this.colorCommonVolume.Name = "colorCommonVolume";
         this.colorCommonVolume.SelectedTag = ((object)(-1));
         this.colorCommonVolume.SelectedValue = System.Drawing.Color.White;
         this.colorCommonVolume.SelectionChangeCommitted += new System.EventHandler(this.colorMaterial_SelectionChangeCommitted);
         this.colorCommonVolume.KeyDown += new System.Windows.Forms.KeyEventHandler(this.comboBox_KeyDown);
         // 
         // labelWorkingModelCS
         // 
         resources.ApplyResources(labelWorkingModelCS, "labelWorkingModelCS");
         labelWorkingModelCS.Name = "labelWorkingModelCS";
         // 
         // labelRefModelCS
         // 
         resources.ApplyResources(labelReferenceModelCS, "labelRefModelCS");
         labelReferenceModelCS.Name = "labelRefModelCS";
         // 
         // flowLayoutVolumeTolerance
         // 
         resources.ApplyResources(flowLayoutVolumeTolerance, "flowLayoutVolumeTolerance");
         flowLayoutVolumeTolerance.Controls.Add(labelVolumetricTolerance);
         flowLayoutVolumeTolerance.Controls.Add(this.numericTolerance);
         flowLayoutVolumeTolerance.Name = "flowLayoutVolumeTolerance";
         // 
         // labelVolumetricTolerance
         // 
         resources.ApplyResources(labelVolumetricTolerance, "labelVolumetricTolerance");
         labelVolumetricTolerance.Name = "labelVolumetricTolerance";
         // 
         // numericTolerance
         // 
         this.numericTolerance.DecimalPlaces = 2;
         this.numericTolerance.FormatString = "{0:F2} %";
         this.numericTolerance.Increment = new decimal(new int[] {
            1,
            0,
            0,
            131072});
         resources.ApplyResources(this.numericTolerance, "numericTolerance");
         this.numericTolerance.Minimum = new decimal(new int[] {
            1,
            0,
            0,
            131072});
         this.numericTolerance.Name = "numericTolerance";
         this.numericTolerance.Value = new decimal(new int[] {
            1,
            0,
            0,
            65536});
         // 
         // flowLayoutPanelModFamilyMember
         // 
         resources.ApplyResources(flowLayoutPanelModFamilyMember, "flowLayoutPanelModFamilyMember");
         flowLayoutPanelModFamilyMember.Controls.Add(labelModFemilyMember);
         flowLayoutPanelModFamilyMember.Controls.Add(this.comboWorkingFamilyMember);
         flowLayoutPanelModFamilyMember.Name = "flowLayoutPanelModFamilyMember";
         // 
         // labelModFemilyMember
         // 
         resources.ApplyResources(labelModFemilyMember, "labelModFemilyMember");
         labelModFemilyMember.Name = "labelModFemilyMember";
         // 
         // comboWorkingFamilyMember
         // 
         this.comboWorkingFamilyMember.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList;
         this.comboWorkingFamilyMember.FormattingEnabled = true;
         resources.ApplyResources(this.comboWorkingFamilyMember, "comboWorkingFamilyMember");
         this.comboWorkingFamilyMember.Name = "comboWorkingFamilyMember";
         this.comboWorkingFamilyMember.SelectedIndexChanged += new System.EventHandler(this.comboFamilyMember_SelectedIndexChanged);
         this.comboWorkingFamilyMember.KeyDown += new System.Windows.Forms.KeyEventHandler(this.comboBox_KeyDown);
         // 
         // flowLayoutPanelModModel
         // 
         resources.ApplyResources(flowLayoutPanelModModel, "flowLayoutPanelModModel");
         flowLayoutPanelModModel.Controls.Add(labelWorkingModelName);
         flowLayoutPanelModModel.Controls.Add(this.comboWorkingModel);
         flowLayoutPanelModModel.Controls.Add(this.buttonBrowseWorkingModel);
         flowLayoutPanelModModel.Name = "flowLayoutPanelModModel";
         // 
         // labelWorkingModelName
         // 
         resources.ApplyResources(labelWorkingModelName, "labelWorkingModelName");
         labelWorkingModelName.Name = "labelWorkingModelName";
         // 
         // comboWorkingModel
         // 
         this.comboWorkingModel.FormattingEnabled = true;
         resources.ApplyResources(this.comboWorkingModel, "comboWorkingModel");
         this.comboWorkingModel.Name = "comboWorkingModel";
         this.comboWorkingModel.ReadOnly = true;
         this.comboWorkingModel.SelectedIndexChanged += new System.EventHandler(this.comboModel_SelectedIndexChanged);
         // 
         // buttonBrowseWorkingModel
         // 
         resources.ApplyResources(this.buttonBrowseWorkingModel, "buttonBrowseWorkingModel");
         this.buttonBrowseWorkingModel.Name = "buttonBrowseWorkingModel";
         this.buttonBrowseWorkingModel.UseVisualStyleBackColor = true;
         this.buttonBrowseWorkingModel.Click += new System.EventHandler(this.buttonSelectModel_Click);
         // 
         // flowLayoutRefFamilyMember
         // 
         resources.ApplyResources(flowLayoutRefFamilyMember, "flowLayoutRefFamilyMember");
         flowLayoutRefFamilyMember.Controls.Add(labelRefFamilyMember);
         flowLayoutRefFamilyMember.Controls.Add(this.comboReferenceFamilyMember);
         flowLayoutRefFamilyMember.Name = "flowLayoutRefFamilyMember";
         // 
         // labelRefFamilyMember
         // 
         resources.ApplyResources(labelRefFamilyMember, "labelRefFamilyMember");
         labelRefFamilyMember.Name = "labelRefFamilyMember";
         // 
         // comboReferenceFamilyMember
         // 
         this.comboReferenceFamilyMember.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList;
         this.comboReferenceFamilyMember.FormattingEnabled = true;
         resources.ApplyResources(this.comboReferenceFamilyMember, "comboReferenceFamilyMember");
         this.comboReferenceFamilyMember.Name = "comboReferenceFamilyMember";
         this.comboReferenceFamilyMember.SelectedIndexChanged += new System.EventHandler(this.comboFamilyMember_SelectedIndexChanged);
         this.comboReferenceFamilyMember.KeyDown += new System.Windows.Forms.KeyEventHandler(this.comboBox_KeyDown);
         // 
         // flowLayoutRefModel
         // 
         resources.ApplyResources(flowLayoutRefModel, "flowLayoutRefModel");
         flowLayoutRefModel.Controls.Add(labelRefModelName);
         flowLayoutRefModel.Controls.Add(this.comboReferenceModel);
         flowLayoutRefModel.Controls.Add(this.buttonBrowseReferenceModel);
         flowLayoutRefModel.Name = "flowLayoutRefModel";
         // 
         // labelRefModelName
         // 
         resources.ApplyResources(labelRefModelName, "labelRefModelName");
         labelRefModelName.Name = "labelRefModelName";
         // 
         // comboReferenceModel
         // 
         this.comboReferenceModel.BackColor = System.Drawing.SystemColors.Window;
         this.comboReferenceModel.FormattingEnabled = true;
         resources.ApplyResources(this.comboReferenceModel, "comboReferenceModel");
         this.comboReferenceModel.Name = "comboReferenceModel";
         this.comboReferenceModel.ReadOnly = true;
         this.comboReferenceModel.SelectedIndexChanged += new System.EventHandler(this.comboModel_SelectedIndexChanged);
         // 
         // buttonBrowseReferenceModel
         // 
         resources.ApplyResources(this.buttonBrowseReferenceModel, "buttonBrowseReferenceModel");
         this.buttonBrowseReferenceModel.Name = "buttonBrowseReferenceModel";
         this.buttonBrowseReferenceModel.UseVisualStyleBackColor = true;
         this.buttonBrowseReferenceModel.Click += new System.EventHandler(this.buttonSelectModel_Click);
         // 
         // BottomToolStripPanel
         // 
         resources.ApplyResources(this.BottomToolStripPanel, "BottomToolStripPanel");
         this.BottomToolStripPanel.Name = "BottomToolStripPanel";
         this.BottomToolStripPanel.Orientation = System.Windows.Forms.Orientation.Horizontal;
         this.BottomToolStripPanel.RowMargin = new System.Windows.Forms.Padding(3, 0, 0, 0);
         // 
         // TopToolStripPanel
         // 
         resources.ApplyResources(this.TopToolStripPanel, "TopToolStripPanel");
         this.TopToolStripPanel.Name = "TopToolStripPanel";
         this.TopToolStripPanel.Orientation = System.Windows.Forms.Orientation.Horizontal;
         this.TopToolStripPanel.RowMargin = new System.Windows.Forms.Padding(3, 0, 0, 0);
         // 
         // RightToolStripPanel
         // 
         resources.ApplyResources(this.RightToolStripPanel, "RightToolStripPanel");
         this.RightToolStripPanel.Name = "RightToolStripPanel";
         this.RightToolStripPanel.Orientation = System.Windows.Forms.Orientation.Horizontal;
         this.RightToolStripPanel.RowMargin = new System.Windows.Forms.Padding(3, 0, 0, 0);
         // 
         // LeftToolStripPanel
         // 
         resources.ApplyResources(this.LeftToolStripPanel, "LeftToolStripPanel");
         this.LeftToolStripPanel.Name = "LeftToolStripPanel";
         this.LeftToolStripPanel.Orientation = System.Windows.Forms.Orientation.Horizontal;
         this.LeftToolStripPanel.RowMargin = new System.Windows.Forms.Padding(3, 0, 0, 0);
         // 
         // ContentPanel
         // 
         resources.ApplyResources(this.ContentPanel, "ContentPanel");
         // 
         // layoutMain
         // 
         resources.ApplyResources(this.layoutMain, "layoutMain");
         this.layoutMain.Controls.Add(this.panelComparisonSetup, 0, 0);
         this.layoutMain.Controls.Add(this.layoutViews, 1, 0);
         this.layoutMain.Name = "layoutMain";
         // 
         // panelComparisonSetup
         // 
         this.panelComparisonSetup.BackColor = System.Drawing.Color.Transparent;
         resources.ApplyResources(this.panelComparisonSetup, "panelComparisonSetup");
         this.panelComparisonSetup.Controls.Add(this.groupConfigureComparison);
         this.panelComparisonSetup.Controls.Add(this.groupDisplayOptions);
         this.panelComparisonSetup.Controls.Add(this.flowLayoutPanelCompareReport);
         this.panelComparisonSetup.Controls.Add(this.compareReportTableLayout);
         this.panelComparisonSetup.Name = "panelComparisonSetup";
         // 
         // groupConfigureComparison
         // 
         resources.ApplyResources(this.groupConfigureComparison, "groupConfigureComparison");
         this.groupConfigureComparison.Controls.Add(this.panelConfigureComparison);
         this.groupConfigureComparison.Name = "groupConfigureComparison";
         this.groupConfigureComparison.TabStop = false;
         // 
         // panelConfigureComparison
         // 
         resources.ApplyResources(this.panelConfigureComparison, "panelConfigureComparison");
         this.panelConfigureComparison.Controls.Add(flowLayoutRefModel);
         this.panelConfigureComparison.Controls.Add(flowLayoutRefFamilyMember);
         this.panelConfigureComparison.Controls.Add(flowLayoutPanelModModel);
         this.panelConfigureComparison.Controls.Add(flowLayoutPanelModFamilyMember);
         this.panelConfigureComparison.Controls.Add(flowLayoutVolumeTolerance);
         this.panelConfigureComparison.Controls.Add(this.flowLayoutItemLevelPanel);
         this.panelConfigureComparison.Controls.Add(this.flowPanelAlignReferenceModel);
         this.panelConfigureComparison.Controls.Add(this.flowPanelAlignWorkingModel);
         this.panelConfigureComparison.Name = "panelConfigureComparison";
         // 
         // flowLayoutItemLevelPanel
         // 
         this.flowLayoutItemLevelPanel.Controls.Add(this.checkboxAlignParts);
         resources.ApplyResources(this.flowLayoutItemLevelPanel, "flowLayoutItemLevelPanel");
         this.flowLayoutItemLevelPanel.Name = "flowLayoutItemLevelPanel";
         // 
         // checkboxAlignParts
         // 
         resources.ApplyResources(this.checkboxAlignParts, "checkboxAlignParts");
         this.checkboxAlignParts.Name = "checkboxAlignParts";
         this.checkboxAlignParts.UseVisualStyleBackColor = true;
         this.checkboxAlignParts.CheckedChanged += new System.EventHandler(this.checkboxAlignParts_CheckedChanged);
         this.checkboxAlignParts.KeyDown += new System.Windows.Forms.KeyEventHandler(this.checkbox_KeyDown);
         // 
         // flowPanelAlignReferenceModel
         // 
         resources.ApplyResources(this.flowPanelAlignReferenceModel, "flowPanelAlignReferenceModel");
         this.flowPanelAlignReferenceModel.Controls.Add(labelReferenceModelCS);
         this.flowPanelAlignReferenceModel.Controls.Add(this.comboReferenceModelCS);
         this.flowPanelAlignReferenceModel.Name = "flowPanelAlignReferenceModel";
         // 
         // comboReferenceModelCS
         // 
         this.comboReferenceModelCS.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList;
         this.comboReferenceModelCS.FormattingEnabled = true;
         resources.ApplyResources(this.comboReferenceModelCS, "comboReferenceModelCS");
         this.comboReferenceModelCS.Name = "comboReferenceModelCS";
         this.comboReferenceModelCS.SelectedIndexChanged += new System.EventHandler(this.comboModelCS_SelectedIndexChanged);
         this.comboReferenceModelCS.KeyDown += new System.Windows.Forms.KeyEventHandler(this.comboBox_KeyDown);
         // 
         // flowPanelAlignWorkingModel
         // 
         resources.ApplyResources(this.flowPanelAlignWorkingModel, "flowPanelAlignWorkingModel");
         this.flowPanelAlignWorkingModel.Controls.Add(labelWorkingModelCS);
         this.flowPanelAlignWorkingModel.Controls.Add(this.comboWorkingModelCS);
         this.flowPanelAlignWorkingModel.Name = "flowPanelAlignWorkingModel";
         // 
         // comboWorkingModelCS
         // 
         this.comboWorkingModelCS.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList;
         this.comboWorkingModelCS.FormattingEnabled = true;
         resources.ApplyResources(this.comboWorkingModelCS, "comboWorkingModelCS");
         this.comboWorkingModelCS.Name = "comboWorkingModelCS";
         this.comboWorkingModelCS.SelectedIndexChanged += new System.EventHandler(this.comboModelCS_SelectedIndexChanged);
         this.comboWorkingModelCS.KeyDown += new System.Windows.Forms.KeyEventHandler(this.comboBox_KeyDown);
         // 
         // groupDisplayOptions
         // 
         resources.ApplyResources(this.groupDisplayOptions, "groupDisplayOptions");
         this.groupDisplayOptions.Controls.Add(flowLayoutPanelBackGround);
         this.groupDisplayOptions.Name = "groupDisplayOptions";
         this.groupDisplayOptions.TabStop = false;
         // 
         // flowLayoutPanelCompareReport
         // 
         resources.ApplyResources(this.flowLayoutPanelCompareReport, "flowLayoutPanelCompareReport");
         this.flowLayoutPanelCompareReport.Name = "flowLayoutPanelCompareReport";
         // 
         // compareReportTableLayout
         // 
         resources.ApplyResources(this.compareReportTableLayout, "compareReportTableLayout");
         this.compareReportTableLayout.Controls.Add(this.groupOptions, 1, 0);
         this.compareReportTableLayout.Controls.Add(this.compareHelpGroupBox, 0, 0);
         this.compareReportTableLayout.Controls.Add(this.manipulationButtonsTableLayout, 2, 0);
         this.compareReportTableLayout.Name = "compareReportTableLayout";
         // 
         // groupOptions
         // 
         this.groupOptions.Controls.Add(this.buttonGenerateReport);
         this.groupOptions.Controls.Add(this.buttonReportOptions);
         resources.ApplyResources(this.groupOptions, "groupOptions");
         this.groupOptions.Name = "groupOptions";
         this.groupOptions.TabStop = false;
         // 
         // buttonGenerateReport
         // 
         resources.ApplyResources(this.buttonGenerateReport, "buttonGenerateReport");
         this.buttonGenerateReport.Name = "buttonGenerateReport";
         this.buttonGenerateReport.UseVisualStyleBackColor = true;
         this.buttonGenerateReport.Click += new System.EventHandler(this.buttonGenerateReport_Click);
         // 
         // buttonReportOptions
         // 
         resources.ApplyResources(this.buttonReportOptions, "buttonReportOptions");
         this.buttonReportOptions.Name = "buttonReportOptions";
         this.buttonReportOptions.UseVisualStyleBackColor = true;
         this.buttonReportOptions.Click += new System.EventHandler(this.buttonReportOptions_Click);
         // 
         // compareHelpGroupBox
         // 
         this.compareHelpGroupBox.Controls.Add(this.buttonCompare);
         this.compareHelpGroupBox.Controls.Add(this.buttonHelp);
         resources.ApplyResources(this.compareHelpGroupBox, "compareHelpGroupBox");
         this.compareHelpGroupBox.Name = "compareHelpGroupBox";
         this.compareHelpGroupBox.TabStop = false;
         // 
         // buttonCompare
         // 
         resources.ApplyResources(this.buttonCompare, "buttonCompare");
         this.buttonCompare.Name = "buttonCompare";
         this.buttonCompare.UseVisualStyleBackColor = true;
         this.buttonCompare.Click += new System.EventHandler(this.compareButton_Click);
         // 
         // buttonHelp
         // 
         resources.ApplyResources(this.buttonHelp, "buttonHelp");
         this.buttonHelp.Cursor = System.Windows.Forms.Cursors.Default;
         this.buttonHelp.Name = "buttonHelp";
         this.buttonHelp.UseVisualStyleBackColor = true;
         this.buttonHelp.Click += new System.EventHandler(this.buttonHelp_Click);
         // 
         // manipulationButtonsTableLayout
         // 
         resources.ApplyResources(this.manipulationButtonsTableLayout, "manipulationButtonsTableLayout");
         this.manipulationButtonsTableLayout.Controls.Add(this.buttonZoom, 0, 0);
         this.manipulationButtonsTableLayout.Controls.Add(this.buttonFit, 0, 1);
         this.manipulationButtonsTableLayout.Controls.Add(this.buttonPan, 1, 0);
         this.manipulationButtonsTableLayout.Controls.Add(this.buttonRotate, 1, 1);
         this.manipulationButtonsTableLayout.Name = "manipulationButtonsTableLayout";
         // 
         // buttonZoom
         // 
         resources.ApplyResources(this.buttonZoom, "buttonZoom");
         this.buttonZoom.Image = global::PartCompare.GUI.Properties.Resources.Zoom;
         this.buttonZoom.Name = "buttonZoom";
         this.buttonZoom.UseVisualStyleBackColor = true;
         this.buttonZoom.Click += new System.EventHandler(this.buttonToolStrip_Click);
         // 
         // buttonFit
         // 
         resources.ApplyResources(this.buttonFit, "buttonFit");
         this.buttonFit.Image = global::PartCompare.GUI.Properties.Resources.Fit;
         this.buttonFit.Name = "buttonFit";
         this.buttonFit.Tag = "";
         this.buttonFit.UseVisualStyleBackColor = true;
         this.buttonFit.Click += new System.EventHandler(this.buttonToolStrip_Click);
         // 
         // buttonPan
         // 
         resources.ApplyResources(this.buttonPan, "buttonPan");
         this.buttonPan.Image = global::PartCompare.GUI.Properties.Resources.Pan;
         this.buttonPan.Name = "buttonPan";
         this.buttonPan.UseVisualStyleBackColor = true;
         this.buttonPan.Click += new System.EventHandler(this.buttonToolStrip_Click);
         // 
         // buttonRotate
         // 
         resources.ApplyResources(this.buttonRotate, "buttonRotate");
         this.buttonRotate.Image = global::PartCompare.GUI.Properties.Resources.Rotate;
         this.buttonRotate.Name = "buttonRotate";
         this.buttonRotate.UseVisualStyleBackColor = true;
         this.buttonRotate.Click += new System.EventHandler(this.buttonToolStrip_Click);
         // 
         // layoutViews
         // 
         resources.ApplyResources(this.layoutViews, "layoutViews");
         this.layoutViews.Controls.Add(this.panelReferenceModel, 0, 0);
         this.layoutViews.Controls.Add(this.panelWorkingModel, 0, 1);
         this.layoutViews.Controls.Add(this.panelComparisonResults, 1, 0);
         this.layoutViews.Name = "layoutViews";
         // 
         // panelReferenceModel
         // 
         this.panelReferenceModel.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle;
         this.panelReferenceModel.Controls.Add(panelRefModel);
         resources.ApplyResources(this.panelReferenceModel, "panelReferenceModel");
         this.panelReferenceModel.Name = "panelReferenceModel";
         // 
         // panelWorkingModel
         // 
         this.panelWorkingModel.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle;
         this.panelWorkingModel.Controls.Add(panelWorkingModelHeader);
         resources.ApplyResources(this.panelWorkingModel, "panelWorkingModel");
         this.panelWorkingModel.Name = "panelWorkingModel";
         // 
         // panelComparisonResults
         // 
         this.panelComparisonResults.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle;
         this.panelComparisonResults.Controls.Add(this.lstPropertiesAndMaterialsComparison);
         this.panelComparisonResults.Controls.Add(panelResult);
         resources.ApplyResources(this.panelComparisonResults, "panelComparisonResults");
         this.panelComparisonResults.Name = "panelComparisonResults";
         this.layoutViews.SetRowSpan(this.panelComparisonResults, 2);
         // 
         // lstPropertiesAndMaterialsComparison
         // 
         this.lstPropertiesAndMaterialsComparison.Columns.AddRange(new System.Windows.Forms.ColumnHeader[] {
            this.colParameter,
            this.colReferenceModel,
            this.colModifiedModel});
         resources.ApplyResources(this.lstPropertiesAndMaterialsComparison, "lstPropertiesAndMaterialsComparison");
         this.lstPropertiesAndMaterialsComparison.FullRowSelect = true;
         this.lstPropertiesAndMaterialsComparison.GridLines = true;
         this.lstPropertiesAndMaterialsComparison.Groups.AddRange(new System.Windows.Forms.ListViewGroup[] {
            ((System.Windows.Forms.ListViewGroup)(resources.GetObject("lstPropertiesAndMaterialsComparison.Groups")))});
         this.lstPropertiesAndMaterialsComparison.MultiSelect = false;
         this.lstPropertiesAndMaterialsComparison.Name = "lstPropertiesAndMaterialsComparison";
         this.lstPropertiesAndMaterialsComparison.TabStop = false;
         this.lstPropertiesAndMaterialsComparison.UseCompatibleStateImageBehavior = false;
         this.lstPropertiesAndMaterialsComparison.View = System.Windows.Forms.View.Details;
         // 
         // colParameter
         // 
         resources.ApplyResources(this.colParameter, "colParameter");
         // 
         // colReferenceModel
         // 
         resources.ApplyResources(this.colReferenceModel, "colReferenceModel");
         // 
         // colModifiedModel
         // 
         resources.ApplyResources(this.colModifiedModel, "colModifiedModel");
         // 
         // checkBoxChangedPosition
         // 
         resources.ApplyResources(this.checkBoxChangedPosition, "checkBoxChangedPosition");
         this.checkBoxChangedPosition.Name = "checkBoxChangedPosition";
         this.checkBoxChangedPosition.Tag = "colorChangedposition";
         this.checkBoxChangedPosition.UseVisualStyleBackColor = true;
         // 
         // ComparePartsForm
         // 
         resources.ApplyResources(this, "$this");
         this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font;
         this.Controls.Add(this.layoutMain);
         this.Controls.Add(statusStrip);
         this.DoubleBuffered = true;
         this.HelpButton = true;
         this.Name = "ComparePartsForm";
         this.ShowIcon = false;
         this.ShowInTaskbar = false;
         this.Activated += new System.EventHandler(this.ComparePartsForm_Activated);
         this.FormClosed += new System.Windows.Forms.FormClosedEventHandler(this.ComparePartsForm_FormClosed);
         this.Load += new System.EventHandler(this.ComparePartsForm_Load);
         panelRefModel.ResumeLayout(false);
         panelWorkingModelHeader.ResumeLayout(false);
         panelResult.ResumeLayout(false);
         this.tabsResult.ResumeLayout(false);
         flowLayoutPanelBackGround.ResumeLayout(false);
         flowLayoutPanelBackGround.PerformLayout();
         flowLayoutDisplayOptions.ResumeLayout(false);
         this.groupVolumeChanges.ResumeLayout(false);
         this.groupVolumeChanges.PerformLayout();
         flowLayoutVolumeChanges.ResumeLayout(false);
         flowLayoutVolumeChanges.PerformLayout();
         flowLayoutAddedVolume.ResumeLayout(false);
         flowLayoutRemovedVolume.ResumeLayout(false);
         flowLayoutChangedPosition.ResumeLayout(false);
         flowLayoutCommonVolume.ResumeLayout(false);
         flowLayoutVolumeTolerance.ResumeLayout(false);
         ((System.ComponentModel.ISupportInitialize)(this.numericTolerance)).EndInit();
         flowLayoutPanelModFamilyMember.ResumeLayout(false);
         flowLayoutPanelModModel.ResumeLayout(false);
         flowLayoutRefFamilyMember.ResumeLayout(false);
         flowLayoutRefModel.ResumeLayout(false);
         this.layoutMain.ResumeLayout(false);
         this.panelComparisonSetup.ResumeLayout(false);
         this.panelComparisonSetup.PerformLayout();
         this.groupConfigureComparison.ResumeLayout(false);
         this.groupConfigureComparison.PerformLayout();
         this.panelConfigureComparison.ResumeLayout(false);
         this.panelConfigureComparison.PerformLayout();
         this.flowLayoutItemLevelPanel.ResumeLayout(false);
         this.flowPanelAlignReferenceModel.ResumeLayout(false);
         this.flowPanelAlignWorkingModel.ResumeLayout(false);
         this.groupDisplayOptions.ResumeLayout(false);
         this.groupDisplayOptions.PerformLayout();
         this.compareReportTableLayout.ResumeLayout(false);
         this.groupOptions.ResumeLayout(false);
         this.compareHelpGroupBox.ResumeLayout(false);
         this.manipulationButtonsTableLayout.ResumeLayout(false);
         this.manipulationButtonsTableLayout.PerformLayout();
         this.layoutViews.ResumeLayout(false);
         this.panelReferenceModel.ResumeLayout(false);
         this.panelWorkingModel.ResumeLayout(false);
         this.panelComparisonResults.ResumeLayout(false);
         this.ResumeLayout(false);
         this.AutoSizeMode = System.Windows.Forms.AutoSizeMode.GrowOnly;

      }

      #endregion

      private System.ComponentModel.IContainer components = null;
      private System.Windows.Forms.ColorDialog colorDialog;
      private System.Windows.Forms.ToolStripPanel BottomToolStripPanel;
      private System.Windows.Forms.ToolStripPanel TopToolStripPanel;
      private System.Windows.Forms.ToolStripPanel RightToolStripPanel;
      private System.Windows.Forms.ToolStripPanel LeftToolStripPanel;
      private System.Windows.Forms.ToolStripContentPanel ContentPanel;
      /// <summary>
      /// These three viewers are created in InitializeViewer3d, not in InitializeComponent, because
      /// their constructor needs the application pointer.
      /// </summary>
      private ViewerControl3d.ViewerControl3d refViewer3d;
      private ViewerControl3d.ViewerControl3d modViewer3d;
      private ViewerControl3d.ViewerControl3d resultViewer3d;
      private System.Windows.Forms.TableLayoutPanel layoutMain;
      private System.Windows.Forms.TableLayoutPanel layoutViews;
      private System.Windows.Forms.Label labelReferenceModel;
      private System.Windows.Forms.Button btnRefMaxMinView;
      private System.Windows.Forms.Label labelWorkingModel;
      private System.Windows.Forms.Button btnModMaxMinView;
      private System.Windows.Forms.Button btnResultMaxMinView;
      private System.Windows.Forms.Panel panelComparisonResults;
      private System.Windows.Forms.Panel panelReferenceModel;
      private System.Windows.Forms.Panel panelWorkingModel;
      private System.Windows.Forms.TabControl tabsResult;
      private System.Windows.Forms.TabPage tabResultGeometry;
      private System.Windows.Forms.TabPage tabResultPropertiesAndMaterials;
      private System.Windows.Forms.ListView lstPropertiesAndMaterialsComparison;
      private System.Windows.Forms.ColumnHeader colParameter;
      private PartCompare.Controls.ColumnBindableHeader colReferenceModel;
      private PartCompare.Controls.ColumnBindableHeader colModifiedModel;
      private System.Windows.Forms.FlowLayoutPanel panelComparisonSetup;
      private System.Windows.Forms.GroupBox groupConfigureComparison;
      private System.Windows.Forms.FlowLayoutPanel panelConfigureComparison;
      private PartCompare.Controls.ReadOnlyComboBox comboReferenceModel;
      private System.Windows.Forms.Button buttonBrowseReferenceModel;
      private System.Windows.Forms.ComboBox comboReferenceFamilyMember;
      private PartCompare.Controls.ReadOnlyComboBox comboWorkingModel;
      private System.Windows.Forms.Button buttonBrowseWorkingModel;
      private System.Windows.Forms.ComboBox comboWorkingFamilyMember;
      private PartCompare.Controls.FormatableNumericUpDown numericTolerance;
      private System.Windows.Forms.FlowLayoutPanel flowLayoutItemLevelPanel;
      private System.Windows.Forms.CheckBox checkboxAlignParts;
      private System.Windows.Forms.FlowLayoutPanel flowPanelAlignReferenceModel;
      private System.Windows.Forms.ComboBox comboReferenceModelCS;
      private System.Windows.Forms.FlowLayoutPanel flowPanelAlignWorkingModel;
      private System.Windows.Forms.ComboBox comboWorkingModelCS;
      private System.Windows.Forms.GroupBox groupDisplayOptions;
      private System.Windows.Forms.Label labelBackgroundColour;
      private System.Windows.Forms.Label labelChangedPosition;
      private PartCompareForSolidEdge.Views.ColorPicker colorBackground;
      private System.Windows.Forms.GroupBox groupVolumeChanges;
      private System.Windows.Forms.CheckBox checkboxAddedVolume;
      private PartCompareForSolidEdge.Views.ColorPicker colorAddedVolume;
      private PartCompareForSolidEdge.Views.ColorPicker colorRemovedVolume;
      private PartCompareForSolidEdge.Views.ColorPicker colorChangedPosition;
      private System.Windows.Forms.CheckBox checkboxRemovedVolume;
      private System.Windows.Forms.CheckBox checkboxCommonVolume;
      private PartCompareForSolidEdge.Views.ColorPicker colorCommonVolume;
      private System.Windows.Forms.FlowLayoutPanel flowLayoutPanelCompareReport;
      private System.Windows.Forms.TableLayoutPanel compareReportTableLayout;
      private System.Windows.Forms.GroupBox groupOptions;
      private System.Windows.Forms.Button buttonGenerateReport;
      private System.Windows.Forms.Button buttonReportOptions;
      private System.Windows.Forms.GroupBox compareHelpGroupBox;
      private System.Windows.Forms.Button buttonCompare;
      private System.Windows.Forms.Button buttonHelp;
      private System.Windows.Forms.TableLayoutPanel manipulationButtonsTableLayout;
      private System.Windows.Forms.CheckBox buttonZoom;
      private System.Windows.Forms.CheckBox buttonFit;
      private System.Windows.Forms.CheckBox buttonPan;
      private System.Windows.Forms.CheckBox buttonRotate;
      private System.Windows.Forms.CheckBox checkBoxChangedPosition;
   }
}
