namespace PartCompare.GUI.Views
{
    partial class ReportingForm
    {
        private System.ComponentModel.IContainer components = null;

        protected override void Dispose(bool disposing)
        {
            if (disposing && (components != null))
            {
                components.Dispose();
            }
            base.Dispose(disposing);
        }

        #region Windows Form Designer generated code

        private void InitializeComponent()
        {
            System.Windows.Forms.FlowLayoutPanel flowLayoutReportFolder;
            System.ComponentModel.ComponentResourceManager resources = new System.ComponentModel.ComponentResourceManager(typeof(ReportingForm));
            this.txtReportPath = new System.Windows.Forms.TextBox();
            this.btnSelectReportPath = new System.Windows.Forms.Button();
            this.panelMain = new System.Windows.Forms.FlowLayoutPanel();
            this.labelReportType = new System.Windows.Forms.Label();
            this.cmbReportType = new System.Windows.Forms.ComboBox();
            this.panel1 = new System.Windows.Forms.Panel();
            this.panelProgress = new System.Windows.Forms.FlowLayoutPanel();
            this.labelProgressMessage = new System.Windows.Forms.Label();
            this.progressBar = new System.Windows.Forms.ProgressBar();
            this.panelExportOptions = new System.Windows.Forms.FlowLayoutPanel();
            this.chkOpenReport = new System.Windows.Forms.CheckBox();
            this.flowLayoutPanel3 = new System.Windows.Forms.FlowLayoutPanel();
            this.btnClose = new System.Windows.Forms.Button();
            this.btnSave = new System.Windows.Forms.Button();
            this.tableLayoutPanel1 = new System.Windows.Forms.TableLayoutPanel();
            flowLayoutReportFolder = new System.Windows.Forms.FlowLayoutPanel();
            System.Windows.Forms.Label labelReportFolder = new System.Windows.Forms.Label();
            flowLayoutReportFolder.SuspendLayout();
            this.panelMain.SuspendLayout();
            this.panel1.SuspendLayout();
            this.panelProgress.SuspendLayout();
            this.panelExportOptions.SuspendLayout();
            this.flowLayoutPanel3.SuspendLayout();
            this.tableLayoutPanel1.SuspendLayout();
            this.SuspendLayout();
            // 
            // flowLayoutReportFolder
            // 
            resources.ApplyResources(flowLayoutReportFolder, "flowLayoutReportFolder");
            flowLayoutReportFolder.Controls.Add(this.txtReportPath);
            flowLayoutReportFolder.Controls.Add(this.btnSelectReportPath);
            flowLayoutReportFolder.Name = "flowLayoutReportFolder";
            // 
            // txtReportPath
            // 
            resources.ApplyResources(this.txtReportPath, "txtReportPath");
            this.txtReportPath.Name = "txtReportPath";
            this.txtReportPath.ReadOnly = true;
            this.txtReportPath.TextChanged += new System.EventHandler(this.txtReportPath_TextChanged);
            // 
            // btnSelectReportPath
            // 
            resources.ApplyResources(this.btnSelectReportPath, "btnSelectReportPath");
            this.btnSelectReportPath.Name = "btnSelectReportPath";
            this.btnSelectReportPath.UseVisualStyleBackColor = true;
            this.btnSelectReportPath.Click += new System.EventHandler(this.btnSelectReportPath_Click);
            this.btnSelectReportPath.KeyDown += new System.Windows.Forms.KeyEventHandler(this.btnSelectReportPath_KeyDown);
            // 
            // labelReportFolder
            // 
            resources.ApplyResources(labelReportFolder, "labelReportFolder");
            labelReportFolder.Name = "labelReportFolder";
            // 
            // panelMain
            // 
            resources.ApplyResources(this.panelMain, "panelMain");
            this.panelMain.Controls.Add(this.labelReportType);
            this.panelMain.Controls.Add(this.cmbReportType);
            this.panelMain.Controls.Add(this.panel1);
            this.panelMain.Controls.Add(this.chkOpenReport);
            this.panelMain.Name = "panelMain";
            // 
            // labelReportType
            // 
            resources.ApplyResources(this.labelReportType, "labelReportType");
            this.labelReportType.Name = "labelReportType";
            // 
            // cmbReportType
            // 
            this.cmbReportType.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList;
            this.cmbReportType.FormattingEnabled = true;
            this.cmbReportType.Items.AddRange(new object[] {
            resources.GetString("cmbReportType.Items"),
            resources.GetString("cmbReportType.Items1"),
            resources.GetString("cmbReportType.Items2")});
            resources.ApplyResources(this.cmbReportType, "cmbReportType");
            this.cmbReportType.Name = "cmbReportType";
            this.cmbReportType.SelectedIndexChanged += new System.EventHandler(this.cmbReportType_SelectedIndexChanged);
            this.cmbReportType.KeyDown += new System.Windows.Forms.KeyEventHandler(this.cmbReportType_KeyDown);
            // 
            // panel1
            // 
            this.panel1.Controls.Add(this.panelProgress);
            this.panel1.Controls.Add(this.panelExportOptions);
            resources.ApplyResources(this.panel1, "panel1");
            this.panel1.Name = "panel1";
            // 
            // panelProgress
            // 
            this.panelProgress.Controls.Add(this.labelProgressMessage);
            this.panelProgress.Controls.Add(this.progressBar);
            resources.ApplyResources(this.panelProgress, "panelProgress");
            this.panelProgress.Name = "panelProgress";
            // 
            // labelProgressMessage
            // 
            resources.ApplyResources(this.labelProgressMessage, "labelProgressMessage");
            this.labelProgressMessage.Name = "labelProgressMessage";
            // 
            // progressBar
            // 
            resources.ApplyResources(this.progressBar, "progressBar");
            this.progressBar.Name = "progressBar";
            // 
            // panelExportOptions
            // 
            this.panelExportOptions.Controls.Add(labelReportFolder);
            this.panelExportOptions.Controls.Add(flowLayoutReportFolder);
            resources.ApplyResources(this.panelExportOptions, "panelExportOptions");
            this.panelExportOptions.Name = "panelExportOptions";
            // 
            // chkOpenReport
            // 
            resources.ApplyResources(this.chkOpenReport, "chkOpenReport");
            this.chkOpenReport.Name = "chkOpenReport";
            this.chkOpenReport.UseVisualStyleBackColor = true;
            this.chkOpenReport.KeyDown += new System.Windows.Forms.KeyEventHandler(this.checkBox_KeyDown);
            // 
            // flowLayoutPanel3
            // 
            this.flowLayoutPanel3.Controls.Add(this.btnClose);
            this.flowLayoutPanel3.Controls.Add(this.btnSave);
            resources.ApplyResources(this.flowLayoutPanel3, "flowLayoutPanel3");
            this.flowLayoutPanel3.Name = "flowLayoutPanel3";
            // 
            // btnClose
            // 
            resources.ApplyResources(this.btnClose, "btnClose");
            this.btnClose.Name = "btnClose";
            this.btnClose.UseVisualStyleBackColor = true;
            this.btnClose.Click += new System.EventHandler(this.btnClose_Click);
            this.btnClose.KeyDown += new System.Windows.Forms.KeyEventHandler(this.btnSelectReportPath_KeyDown);
            // 
            // btnSave
            // 
            resources.ApplyResources(this.btnSave, "btnSave");
            this.btnSave.Name = "btnSave";
            this.btnSave.UseVisualStyleBackColor = true;
            this.btnSave.Click += new System.EventHandler(this.btnSave_Click);
            this.btnSave.KeyDown += new System.Windows.Forms.KeyEventHandler(this.btnSelectReportPath_KeyDown);
            // 
            // tableLayoutPanel1
            // 
            resources.ApplyResources(this.tableLayoutPanel1, "tableLayoutPanel1");
            this.tableLayoutPanel1.Controls.Add(this.panelMain, 0, 0);
            this.tableLayoutPanel1.Controls.Add(this.flowLayoutPanel3, 0, 1);
            this.tableLayoutPanel1.Name = "tableLayoutPanel1";
            // 
            // ReportingForm
            // 
            resources.ApplyResources(this, "$this");
            this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font;
            this.Controls.Add(this.tableLayoutPanel1);
            this.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog;
            this.KeyPreview = true;
            this.MaximizeBox = false;
            this.MinimizeBox = false;
            this.Name = "ReportingForm";
            this.ShowInTaskbar = false;
            this.Load += new System.EventHandler(this.ReportingForm_Load);
            flowLayoutReportFolder.ResumeLayout(false);
            flowLayoutReportFolder.PerformLayout();
            this.panelMain.ResumeLayout(false);
            this.panelMain.PerformLayout();
            this.panel1.ResumeLayout(false);
            this.panelProgress.ResumeLayout(false);
            this.panelProgress.PerformLayout();
            this.panelExportOptions.ResumeLayout(false);
            this.panelExportOptions.PerformLayout();
            this.flowLayoutPanel3.ResumeLayout(false);
            this.tableLayoutPanel1.ResumeLayout(false);
            this.tableLayoutPanel1.PerformLayout();
            this.ResumeLayout(false);
            this.PerformLayout();
        }

        #endregion

        private System.Windows.Forms.FlowLayoutPanel panelMain;
        private System.Windows.Forms.Label labelReportType;
        private System.Windows.Forms.ComboBox cmbReportType;
        private System.Windows.Forms.FlowLayoutPanel flowLayoutPanel3;
        private System.Windows.Forms.Button btnClose;
        private System.Windows.Forms.Button btnSave;
        private System.Windows.Forms.CheckBox chkOpenReport;
        private System.Windows.Forms.Label labelProgressMessage;
        private System.Windows.Forms.ProgressBar progressBar;
        private System.Windows.Forms.FlowLayoutPanel panelProgress;
        private System.Windows.Forms.FlowLayoutPanel panelExportOptions;
        private System.Windows.Forms.TextBox txtReportPath;
        private System.Windows.Forms.Button btnSelectReportPath;
        private System.Windows.Forms.TableLayoutPanel tableLayoutPanel1;
        private System.Windows.Forms.Panel panel1;
    }
}
