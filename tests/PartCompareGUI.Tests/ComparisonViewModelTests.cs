/*
 * Drives ComparisonViewModel as the compare form does. LoadedModel opens two parts through Host,
 * gives each document the controls the view model loads into, and loads both. Compare sends the
 * request that the progress form builds. One test checks the volumes of the result bodies. The
 * other steers the report form's save dialog with a timer and checks the extension added to the
 * chosen path.
 */
using System;
using System.Linq;
using System.Threading.Tasks;
using System.Windows.Forms;
using PartCompare;
using PartCompare.Application;
using PartCompare.Application.Documents;
using PartCompare.GUI.ViewModels;
using PartCompare.GUI.Views;
using Xunit;

namespace PartCompareGUI.Tests
{
    public class ComparisonViewModelTests
    {
        /// <summary>
        /// A 0.1 × 0.06 × 0.02 m plate; the longer plate is 0.12 m in x.
        /// </summary>
        private static readonly double[] Plate = { 0, 0, 0, 0.1, 0.06, 0.02 };

        [Fact]
        public async Task LoadsTwoPartsAndComparesThem()
        {
            var model = LoadedModel(Host.OpenPart("plate", Plate), Host.OpenPart("longer_plate", new[] { 0, 0, 0, 0.12, 0.06, 0.02 }));

            Assert.True(model.IsComparisonEnabled);

            model.GeometryComparisonResult = await Compare(model);

            Assert.True(model.IsReportEnabled);
            var bodies = SolidEdge.StandIn.DocumentFile.Load(model.GeometryComparisonResult.ResultModel).Models;
            // The longer plate adds 0.02 × 0.06 × 0.02 = 0.000024 m³ and shares 0.1 × 0.06 × 0.02
            // = 0.00012 m³ with the plate, each checked to within 1e-9.
            Assert.Contains(bodies, x => x.Name.EndsWith(AppConstants.AddedVolume) && Math.Abs(SolidEdge.StandIn.Shape.Volume(x.Boxes) - 0.02 * 0.06 * 0.02) < 1e-9);
            Assert.Contains(bodies, x => x.Name.EndsWith(AppConstants.CommonVolume) && Math.Abs(SolidEdge.StandIn.Shape.Volume(x.Boxes) - 0.1 * 0.06 * 0.02) < 1e-9);
        }

        [Fact]
        public async Task ReportPathChosenWithoutExtensionGetsTheReportsOwn()
        {
            // The names differ from the first test because Host saves every part into one folder
            // for the whole process.
            var model = LoadedModel(Host.OpenPart("report_plate", Plate), Host.OpenPart("report_longer_plate", new[] { 0, 0, 0, 0.12, 0.06, 0.02 }));
            model.GeometryComparisonResult = await Compare(model);
            using (var form = new ReportingForm(model))
            using (var timer = new Timer { Interval = 200 })
            {
                form.Show();
                // Types the name "report" into the save dialog and clicks Save.
                timer.Tick += (s, e) =>
                {
                    // Each tick looks for a modal form, which is the save dialog while it is open,
                    // and does nothing when there is none.
                    var dialog = Application.OpenForms.Cast<Form>().FirstOrDefault(x => x.Modal)?.Controls.Cast<Control>().ToList();
                    if (dialog == null) return;
                    // The file name box is the combo box that takes typed text. Only the bare name
                    // is entered, so the extension must come from the report form.
                    dialog.OfType<ComboBox>().First(x => x.DropDownStyle == ComboBoxStyle.DropDown).Text = "report";
                    dialog.OfType<Button>().First(x => x.Text == "Save").PerformClick();
                };
                timer.Start();
                foreach (var type in new[] { "Word", "3D PDF" })
                {
                    ((ComboBox)form.Controls.Find("cmbReportType", true)[0]).SelectedItem = type;
                    ((Button)form.Controls.Find("btnSelectReportPath", true)[0]).PerformClick();

                    // Word reports get .docx and 3D PDF reports get .pdf.
                    Assert.Equal("report" + (type == "Word" ? ".docx" : ".pdf"), System.IO.Path.GetFileName(form.Controls.Find("txtReportPath", true)[0].Text));
                }
                form.Close();
            }
        }

        /// <summary>Both documents loaded through the view model, with the controls the compare form gives it.</summary>
        private static ComparisonViewModel LoadedModel(string reference, string working)
        {
            // Registers the application instance the add-in connected to, so documents are opened
            // through it.
            DocumentManager.Initialise(SolidEdgeApplication.Instance);
            var model = new ComparisonViewModel();

            foreach (var document in new[] { model.ReferenceDocument, model.WorkingDocument })
            {
                // IntPtr.Zero gives the viewer control no window handle.
                document.Controls.Viewer3DControl = new ViewerControl3d.ViewerControl3d(IntPtr.Zero);
                document.Controls.ModelCSControl = new ComboBox();
                document.Controls.FamilyMembersControl = new ComboBox();
            }

            model.ReferenceDocument.Model = model.LoadPart(model.ReferenceDocument, reference, () => { }, "test");
            model.WorkingDocument.Model = model.LoadPart(model.WorkingDocument, working, () => { }, "test");
            return model;
        }

        /// <summary>Sends the request the progress form makes for the loaded documents.</summary>
        private static Task<PartCompare.Domain.Entities.ComparisonResult> Compare(ComparisonViewModel model)
        {
            // The request is read while the form exists; the returned task is not awaited before
            // the form is disposed.
            using (var progress = new ComparisonProgressForm(model))
            {
                return BridgeCQRS.Send(progress.Request);
            }
        }
    }
}
