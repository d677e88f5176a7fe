/*
 * Shows a progress dialog while a part comparison runs on a BackgroundWorker, then closes itself
 * with a dialog result. The view-model constructor maps settings and legend into a
 * ComparisonRequest whose Progress<CommandProgress> reporter drives the bar, status text and
 * percentage label. Loading the form starts the worker, which sends the request through
 * BridgeCQRS, stores Result, and on any exception cancels the token, logs and shows an error box.
 * Completion sets DialogResult to OK or None and closes, while the cancel button, Enter on it or
 * Escape on the form asks for confirmation first.
 */
using PartCompare.GUI.Properties;
using PartCompare.GUI.ViewModels;
using System;
using System.ComponentModel;
using System.Threading;
using System.Windows.Forms;
using PartCompare.Application;
using PartCompare.Application.Commands;
using PartCompare.Application.Documents;
using PartCompare.Domain.Entities;
using PartCompare.Domain.Enumerations;
using PartCompare.Domain.Exceptions;

namespace PartCompare.GUI.Views
{
    public class ComparisonProgressForm : Form
    {
        private BackgroundWorker _bw;

        private CancellationTokenSource _cts;

        private IContainer components;
        private ProgressBar progressBar;
        private Button cancelButton;
        private Label txtProgress;
        private Label percentageStatusLable;

        public ProgressFormViewModel Model { get; }
        public ComparisonResult Result { get; private set; }
        public ComparisonRequest Request { get; }

        protected override CreateParams CreateParams
        {
            get
            {
                CreateParams cp = base.CreateParams;
                // ORs extra class-style bits into the base parameters, keeping the existing ones,
                // so they take effect when the window handle is created.
                cp.ClassStyle |= AppConstants.DisableCloseButtonPropery;
                return cp;
            }
        }

        public ComparisonProgressForm()
        {
            // Set before InitializeComponent so ApplyResources loads resources for this UI
            // culture.
            System.Threading.Thread.CurrentThread.CurrentUICulture = AppConstants.CurrentCulture;
            InitializeComponent();
            Model = new ProgressFormViewModel();
            // Must follow the Model assignment; the label follows ProgressString through the
            // NotifyChanged call in its setter.
            percentageStatusLable.DataBindings.Add("Text", Model, "ProgressString");
        }

        public ComparisonProgressForm(ComparisonViewModel model) : this()
        {
            var modelType = model.GetSEDocumentType();
            var settings = model.Settings.Map(modelType, model.ReportOptions, model.ReferenceDocument, model.WorkingDocument);
            var legend = model.Legend.Map(modelType);

            // Progress<T> runs the handler on the SynchronizationContext captured here, so control
            // updates happen on the thread that built the form.
            var progress = new Progress<CommandProgress>(ProgressChanged_Handler);
            this.Request = new ComparisonRequest()
            {
                DocumentFactory = new DocumentFactory(SolidEdgeApplication.Instance, modelType),
                Legend = legend,
                Settings = settings,
                ProgressReporter = progress,
                ReportOptions = model.ReportOptions,
                refTree = model.ReferenceDocument.ModelTree,
                modTree = model.WorkingDocument.ModelTree
            };
            this.Text = Resources.ResourceManager.GetString("PartsComparingTitle");
        }

        private void Start()
        {
            _bw = new BackgroundWorker();
            _bw.WorkerSupportsCancellation = true;

            // Runs on a thread-pool thread; both catch blocks keep exceptions out of
            // RunWorkerCompleted.
            _bw.DoWork += (s, a) =>
            {
                try
                {
                    Logger.Info("Model Comparison started. Reference model: " + this.Request.Settings.ReferenceModel + "; Modified model: " + this.Request.Settings.WorkingModel);

                    _cts = new CancellationTokenSource();
                    // Blocks the worker thread until the asynchronous send finishes.
                    this.Result = BridgeCQRS.Send(this.Request, _cts.Token).GetAwaiter().GetResult();
                }
                catch (ZeroThicknessPartCompareException e)
                {
                    // Cancelling the token marks the run as failed so the check after the catch
                    // blocks unloads and reports it as cancelled.
                    _cts.Cancel();
                    Logger.Error(e);
                    // The message box is shown through Invoke because this code is off the UI
                    // thread; Invoke waits until the user dismisses it.
                    if (this.InvokeRequired)
                    {
                        this.Invoke(new Action(() => MessageBox.Show(e.Message, this.Text, MessageBoxButtons.OK, MessageBoxIcon.Error)));
                    }
                    else
                    {
                        MessageBox.Show(e.Message, this.Text, MessageBoxButtons.OK, MessageBoxIcon.Error);
                    }
                }
                catch (Exception e)
                {
                    _cts.Cancel();
                    Logger.Error(e);
                    if (this.InvokeRequired)
                    {
                        this.Invoke(new Action(() => MessageBox.Show(string.Format(Resources.ComparisonServiceErrorMessageTemplate, e.Message), this.Text, MessageBoxButtons.OK, MessageBoxIcon.Error)));
                    }
                    else
                    {
                        MessageBox.Show(string.Format(Resources.ComparisonServiceErrorMessageTemplate, e.Message), this.Text, MessageBoxButtons.OK, MessageBoxIcon.Error);
                    }
                }

                // Unloads any result document and sets a.Cancel so RunWorkerCompleted sees
                // Cancelled as true; Result may still be null, hence the null-conditional access.
                if (_cts.IsCancellationRequested)
                {
                    DocumentManager.UnloadSolidEdgeDocument(this.Result?.ResultModel);

                    DialogResult = DialogResult.None;
                    a.Cancel = true;
                }
            };

            _bw.RunWorkerCompleted += (s, a) =>
            {
                // Runs after DoWork on the thread that started the worker, here the UI thread from
                // the Load handler.
                Model.ProgressString = Resources.TaskComplete;
                if (a.Cancelled)
                {
                    Logger.Info("Model Comparison cancelled.");
                    DialogResult = DialogResult.None;
                }
                else
                {
                    Logger.Info("Model Comparison finished.");
                    DialogResult = DialogResult.OK;
                }
                this.Close();
            };

            _bw.RunWorkerAsync();
        }

        private void ProgressChanged_Handler(CommandProgress args)
        {
            // Maximum is set before Value so a new Value above the old Maximum stays in range;
            // e.g. Progress 3 of 12 gives "25%" by integer division, and Progress 0 clears the
            // label.
            progressBar.Maximum = args.MaxProgress;
            progressBar.Value = args.Progress;
            txtProgress.Text = args.Status;
            Model.ProgressString = args.Progress > 0 ? $"{args.Progress * 100 / args.MaxProgress}%" : string.Empty;
        }

        #region EventHandlers

        private void ProgressTrackingForm_Load(object sender, EventArgs e)
        {
            Start();
        }

        /// <summary>
        /// _cts may still be null if the worker has not created it yet, hence the null-conditional
        /// call.
        /// </summary>
        private void cancelButton_Click(object sender, EventArgs e)
        {
            if (MessageBox.Show(Resources.TaskCancelConfirmation, this.Text, MessageBoxButtons.YesNo, MessageBoxIcon.Question) == DialogResult.Yes)
            {
                _cts?.Cancel();
                _bw.CancelAsync();
                DialogResult = DialogResult.Cancel;
                Logger.Info("Model Comparison was canceled by the User.");
                this.Close();
            }
        }

        private void cancelButton_KeyDown(object sender, KeyEventArgs e)
        {
            // Lets Enter on the focused button go through the same confirmation path as a click.
            if (e.KeyCode == Keys.Return)
            {
                (sender as Button).PerformClick();
            }
        }

        private void ComparisonProgressForm_KeyDown(object sender, KeyEventArgs e)
        {
            // KeyPreview is true, so the form sees Escape before the focused control does.
            if (e.KeyCode == Keys.Escape)
            {
                cancelButton.PerformClick();
            }
        }

        #endregion

        protected override void Dispose(bool disposing)
        {
            if (disposing && components != null)
            {
                components.Dispose();
            }
            base.Dispose(disposing);
        }

        private void InitializeComponent()
        {
            ComponentResourceManager resources = new ComponentResourceManager(typeof(ComparisonProgressForm));
            this.progressBar = new ProgressBar();
            this.cancelButton = new Button();
            this.txtProgress = new Label();
            this.percentageStatusLable = new Label();
            this.SuspendLayout();
            // 
            // progressBar
            // 
            resources.ApplyResources(this.progressBar, "progressBar");
            this.progressBar.Name = "progressBar";
            // 
            // cancelButton
            // 
            resources.ApplyResources(this.cancelButton, "cancelButton");
            this.cancelButton.Name = "cancelButton";
            this.cancelButton.UseVisualStyleBackColor = true;
            this.cancelButton.Click += new EventHandler(this.cancelButton_Click);
            this.cancelButton.KeyDown += new KeyEventHandler(this.cancelButton_KeyDown);
            // 
            // txtProgress
            // 
            this.txtProgress.AutoEllipsis = true;
            resources.ApplyResources(this.txtProgress, "txtProgress");
            this.txtProgress.Name = "txtProgress";
            // 
            // percentageStatusLable
            // 
            resources.ApplyResources(this.percentageStatusLable, "percentageStatusLable");
            this.percentageStatusLable.Name = "percentageStatusLable";
            // 
            // ComparisonProgressForm
            // 
            resources.ApplyResources(this, "$this");
            this.AutoScaleMode = AutoScaleMode.Font;
            this.Controls.Add(this.percentageStatusLable);
            this.Controls.Add(this.txtProgress);
            this.Controls.Add(this.cancelButton);
            this.Controls.Add(this.progressBar);
            this.FormBorderStyle = FormBorderStyle.FixedDialog;
            this.KeyPreview = true;
            this.MaximizeBox = false;
            this.MinimizeBox = false;
            this.Name = "ComparisonProgressForm";
            this.ShowIcon = false;
            this.ShowInTaskbar = false;
            this.Load += new EventHandler(this.ProgressTrackingForm_Load);
            this.KeyDown += new KeyEventHandler(this.ComparisonProgressForm_KeyDown);
            this.ResumeLayout(false);
            this.PerformLayout();
        }
    }

    public class ProgressFormViewModel : BaseViewModel
    {
        private string _ProgressString;
        /// <summary>
        /// The property name passed to NotifyChanged must match the binding name used in the form
        /// constructor, or the label stops updating.
        /// </summary>
        public string ProgressString
        {
            get { return _ProgressString; }
            set
            {
                _ProgressString = value;
                NotifyChanged("ProgressString");
            }
        }
    }
}
