/*
 * Lets the user export a finished comparison as a report. The constructor copies the legend and
 * report options into the shared result and loads the reference and result models into two 3D
 * viewers. On load, the report types fill the combo box. Picking a file path enables Save.
 * btnSave_Click then sends a generate request, whose handler can call back into the viewers for
 * images, and passes the returned model to a save command. Enter and Escape keys are wired so the
 * dialog works from the keyboard.
 */
using System;
using System.Collections.Generic;
using System.Drawing;
using System.IO;
using System.Linq;
using System.Threading;
using System.Windows.Forms;
using PartCompare.Application;
using PartCompare.Application.Commands;
using PartCompare.Application.Documents;
using PartCompare.Application.Reports;
using PartCompare.Domain.Entities;
using PartCompare.Domain.Exceptions;
using PartCompare.GUI.Properties;
using PartCompare.GUI.ViewModels;
using ViewerControl3d;
using Application = PartCompare.Application;

namespace PartCompare.GUI.Views
{
    public partial class ReportingForm : Form
    {
        // Props
        private Dictionary<string, BaseReport> _reportExporters;
        private readonly ComparisonResult _result;

        private ViewerControl3d.ViewerControl3d _refPlotter;
        private ViewerControl3d.ViewerControl3d _resPlotter;

        /// <summary>
        /// The combo box text must be a key of _reportExporters. ReportingForm_Load binds the combo
        /// to exactly those keys, so this only holds after Load has run.
        /// </summary>
        public BaseReport SelectedExporter => _reportExporters[cmbReportType.Text];

        // Ctor
        public ReportingForm()
        {
            // Set before InitializeComponent because ComponentResourceManager.ApplyResources reads
            // localized strings for the current UI culture.
            Thread.CurrentThread.CurrentUICulture = AppConstants.CurrentCulture;
            InitializeComponent();
            InitializePlotters();
        }


        /// <summary>
        /// Chains to the parameterless constructor so that _refPlotter and _resPlotter exist before
        /// LoadData is called on them.
        /// </summary>
        public ReportingForm(ComparisonViewModel model) : this()
        {
            _result = model.GeometryComparisonResult;
            // These two assignments change the ComparisonResult owned by the view model, not a
            // copy, so the caller sees them too.
            _result.Legend = model.Legend.Map(model.DocumentType);
            _result.Settings.ReportOptions = model.ReportOptions;
            // A coordinate system index of 0 falls back to 1, for example 0 becomes 1, while 3
            // stays 3.
            var coordId = model.ReferenceDocument.ModelCoordinateSystemIndex != 0 ? model.ReferenceDocument.ModelCoordinateSystemIndex : 1;

            _refPlotter.LoadData(model.ReferenceDocument.CurrentModelPath,coordId, null);
            _refPlotter.SetBackgroundColor(model.Legend.Background);

            _resPlotter.LoadData(model.GeometryComparisonResult?.ResultModel, 1, model.GetExceptFaceIDs());
            _resPlotter.SetBackgroundColor(model.Legend.Background);
        }

        // Methods
        private void InitializePlotters()
        {
            // Both viewers sit at the origin with an empty size. Their SaveImage methods are
            // handed to the report request as image generators.
            _refPlotter = new ViewerControl3d.ViewerControl3d(SolidEdgeApplication.AppPtr);
            this.Controls.Add(_refPlotter);
            _refPlotter.Location = new System.Drawing.Point();
            _refPlotter.Name = "referencePlotter";
            _refPlotter.Size = new System.Drawing.Size();

            _resPlotter = new ViewerControl3d.ViewerControl3d(SolidEdgeApplication.AppPtr);
            Controls.Add(_resPlotter);
            _resPlotter.Location = new System.Drawing.Point();
            _resPlotter.Name = "resultPlotter";
            _resPlotter.Size = new System.Drawing.Size();
        }

        private void ReportingForm_Load(object sender, EventArgs e)
        {
            _reportExporters = SaveReportCommand.GetReportExporters();
            if (!_result.Settings.CompareGeometry)
            {
                // FirstOrDefault on a dictionary gives a default pair with a null Key when nothing
                // matches, which is why the null check follows.
                var keyToRemove = _reportExporters.FirstOrDefault(x => x.Value is PDF3DReport).Key;
                if (!string.IsNullOrEmpty(keyToRemove))
                {
                    _reportExporters.Remove(keyToRemove);
                }
            }
            // The list must have at least one entry, or SelectedIndex = 0 throws. Setting the
            // index raises SelectedIndexChanged, which clears the path.
            cmbReportType.DataSource = _reportExporters.Keys.ToList();
            cmbReportType.SelectedIndex = 0;
        }

        private void btnSelectReportPath_Click(object sender, EventArgs e)
        {
            // The overwrite prompt is turned off here because btnSave_Click asks its own overwrite
            // question.
            using (var exportFileDialog = new SaveFileDialog()
            {
                OverwritePrompt = false
            })
            {
                // Each exporter type gets its own filter and extension. An exporter that matches
                // none of the three checks opens no dialog and leaves the path as it is.
                if (SelectedExporter is HtmlReport)
                {
                    exportFileDialog.Filter = Resources.ReportFilename_Html_Filter;

                    if (exportFileDialog.ShowDialog() == DialogResult.OK)
                    {
                        this.txtReportPath.Text = EnsureExtension(exportFileDialog.FileName, AppConstants.HtmlReportExtension);
                    }
                }

                if (SelectedExporter is WordReport)
                {
                    exportFileDialog.Filter = Resources.ReportFilename_Word_Filter;

                    if (exportFileDialog.ShowDialog() == DialogResult.OK)
                    {
                        this.txtReportPath.Text = EnsureExtension(exportFileDialog.FileName, AppConstants.WordReportExtension);
                    }
                }

                if (SelectedExporter is PDF3DReport)
                {
                    exportFileDialog.Filter = Resources.ReportFilename_3DPDF_Filter;

                    if (exportFileDialog.ShowDialog() == DialogResult.OK)
                    {
                        this.txtReportPath.Text = EnsureExtension(exportFileDialog.FileName, AppConstants.PDF3DReportExtension);
                    }
                }
            }
        }

        /// <summary>
        /// Uses case-sensitive string equality with Path.GetExtension, which includes the leading
        /// dot. So if the extension is ".docx", "r.docx" is kept as is, "r" becomes "r.docx", and
        /// "r.DOCX" becomes "r.DOCX.docx".
        /// </summary>
        private string EnsureExtension(string fileName, string extension)
        {
            if (Path.GetExtension(fileName) == extension)
                return fileName;
            return fileName + extension;
        }

        private void btnClose_Click(object sender, EventArgs e)
        {
            this.Close();
        }

        /// <summary>
        /// Runs as an async void event handler in two steps, so the progress bar maximum is 2.
        /// Declining the overwrite prompt returns before anything is disabled.
        /// </summary>
        private async void btnSave_Click(object sender, EventArgs e)
        {
            string path = this.txtReportPath.Text;
            Cursor.Current = Cursors.WaitCursor;

            if (File.Exists(path))
            {
                if (MessageBox.Show(string.Format(Resources.OverwriteFileQuestionFormat, Path.GetFileName(path)), this.Text, MessageBoxButtons.YesNo, MessageBoxIcon.Warning) != DialogResult.Yes)
                    return;
            }

            // The whole form is disabled while the awaits run, so the path and exporter cannot
            // change between the generate step and the save step.
            this.Enabled = false;
            panelExportOptions.Visible = false;
            panelProgress.Visible = true;
            progressBar.Maximum = 2;
            progressBar.Value = 0;

            try
            {
                var request = new GenerateReportRequest()
                {
                    Path = path,
                    Result = _result
                };
                request.Factory = new DocumentFactory(SolidEdgeApplication.Instance, _result.Settings.DocumentType);
                request.Exporter = this.SelectedExporter;
                // Method-group delegates, so the viewers render images only when the generate
                // handler invokes them.
                request.ReferenceImageGenerator = _refPlotter.SaveImage;
                request.ResultImageGenerator = _resPlotter.SaveImage;

                labelProgressMessage.Text = Resources.ReportStepGenerate;
                progressBar.Value = 1;
                var model = await BridgeCQRS.Send(request);

                var saveRequest = new SaveReportCommand
                {
                    Path = txtReportPath.Text,
                    Exporter = SelectedExporter,
                    ReportModel = model
                };

                // Checked only after the report model has been generated. The return still runs
                // the finally block, which re-enables the form.
                if (saveRequest.Exporter is WordReport && !WordReport.WordIsInstalled)
                {
                    MessageBox.Show(GUI.Properties.Resources.WordIsNotInstalled, this.Text, MessageBoxButtons.OK, MessageBoxIcon.Error);
                    return;
                }

                labelProgressMessage.Text = Resources.ReportStepSave;
                progressBar.Value = 2;
                var result = await BridgeCQRS.Send(saveRequest);
                if (result)
                {
                    MessageBox.Show(string.Format(Resources.ReportSavedSuccessfully, path), this.Text, MessageBoxButtons.OK, MessageBoxIcon.Information);
                }
                else
                {
                    MessageBox.Show(Resources.ReportWasNotSaved, this.Text, MessageBoxButtons.OK, MessageBoxIcon.Warning);
                }
                labelProgressMessage.Text = Resources.ReportStepDone;
                progressBar.Value = 0;

                // Both operands are already-computed bools, so & behaves like && here. The report
                // is opened only if saving succeeded and the box is ticked.
                if (chkOpenReport.Checked & result)
                {
                    OpenReport();
                }
            }
            catch (ReportFileIsLockedException ex)
            {
                Logger.Error(ex);
                MessageBox.Show(ex.Message, this.Text, MessageBoxButtons.OK, MessageBoxIcon.Warning);
            }
            catch (NoGeometryTypeIsSelectedException ex)
            {
                Logger.Error(ex);
                MessageBox.Show(ex.Message, this.Text, MessageBoxButtons.OK, MessageBoxIcon.Warning);
            }
            catch (Exception ex)
            {
                Logger.Error(ex);
                MessageBox.Show(string.Format(Resources.ReportSavingErrorMessageTemplate, ex.Message, path), this.Text, MessageBoxButtons.OK, MessageBoxIcon.Error);
            }
            finally
            {
                this.Enabled = true;
                panelProgress.Visible = false;
                panelExportOptions.Visible = true;
            }
            Cursor.Current = Cursors.Default;
        }

        private void OpenReport()
        {
            SelectedExporter.Open(txtReportPath.Text);
        }

        /// <summary>
        /// Clearing the path also disables Save through txtReportPath_TextChanged, so the user must
        /// choose a file with the new type's extension.
        /// </summary>
        private void cmbReportType_SelectedIndexChanged(object sender, EventArgs e)
        {
            txtReportPath.Text = string.Empty;
        }

        private void txtReportPath_TextChanged(object sender, EventArgs e)
        {
            btnSave.Enabled = !string.IsNullOrWhiteSpace((sender as TextBox).Text);
        }

        /// <summary>
        /// Shared by btnSelectReportPath, btnClose and btnSave, so Enter clicks whichever of them
        /// raised the event.
        /// </summary>
        private void btnSelectReportPath_KeyDown(object sender, KeyEventArgs e)
        {
            if(e.KeyCode == Keys.Return)
            {
                (sender as Button).PerformClick();
            }
        }

        /// <summary>
        /// Enter opens or closes the drop-down list. SuppressKeyPress stops the key from being
        /// handled any further.
        /// </summary>
        private void cmbReportType_KeyDown(object sender, KeyEventArgs e)
        {
            if (e.KeyCode == Keys.Return)
            {
                var comboBox = sender as ComboBox;
                if (comboBox.Items.Count > 0)
                {
                    comboBox.DroppedDown = !comboBox.DroppedDown;
                    e.SuppressKeyPress = true;
                }
            }
        }

        /// <summary>
        /// Escape with no modifier keys closes the form from any control. Other keys go on to the
        /// base handling.
        /// </summary>
        protected override bool ProcessDialogKey(Keys keyData)
        {
            if (ModifierKeys == Keys.None && keyData == Keys.Escape)
            {
                Close();
                return true;
            }
            return base.ProcessDialogKey(keyData);
        }

        /// <summary>
        /// Enter toggles the check box, to match the Enter handling on the buttons and combo box.
        /// </summary>
        private void checkBox_KeyDown(object sender, KeyEventArgs e)
        {
            if (e.KeyCode == Keys.Return)
            {
                (sender as CheckBox).Checked = !(sender as CheckBox).Checked;
            }
        }
    }
}
