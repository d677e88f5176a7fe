namespace PartCompare.GUI.Views
{
    partial class ReportOptionsForm
    {
        /// <summary>
        /// Required designer variable.
        /// </summary>
        private System.ComponentModel.IContainer components = null;

        /// <summary>
        /// Clean up any resources being used.
        /// </summary>
        /// <param name="disposing">true if managed resources should be disposed; otherwise, false.</param>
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
        private void InitializeComponent()
        {
            System.ComponentModel.ComponentResourceManager resources = new System.ComponentModel.ComponentResourceManager(typeof(ReportOptionsForm));
            this.flowLayoutUnits = new System.Windows.Forms.FlowLayoutPanel();
            this.flowLayoutLinearUnits = new System.Windows.Forms.FlowLayoutPanel();
            this.comboLinearUnit = new System.Windows.Forms.ComboBox();
            this.flowLayoutMassUnits = new System.Windows.Forms.FlowLayoutPanel();
            this.comboMassUnit = new System.Windows.Forms.ComboBox();
            this.checkRightSideView = new System.Windows.Forms.CheckBox();
            this.checkBottomView = new System.Windows.Forms.CheckBox();
            this.checkBackView = new System.Windows.Forms.CheckBox();
            this.checkLeftSideView = new System.Windows.Forms.CheckBox();
            this.checkTopView = new System.Windows.Forms.CheckBox();
            this.checkFrontView = new System.Windows.Forms.CheckBox();
            this.labelWarning = new System.Windows.Forms.Label();
            this.flowLayoutButtons = new System.Windows.Forms.FlowLayoutPanel();
            this.buttonCancel = new System.Windows.Forms.Button();
            this.button3 = new System.Windows.Forms.Button();
            System.Windows.Forms.GroupBox groupBoxUnits = new System.Windows.Forms.GroupBox();
            System.Windows.Forms.Label labelLinearUnits = new System.Windows.Forms.Label();
            System.Windows.Forms.Label labelMassUnits = new System.Windows.Forms.Label();
            System.Windows.Forms.GroupBox groupBoxViews = new System.Windows.Forms.GroupBox();
            System.Windows.Forms.Label labelIncludeMsg = new System.Windows.Forms.Label();
            System.Windows.Forms.Panel panelNotification = new System.Windows.Forms.Panel();
            groupBoxUnits.SuspendLayout();
            this.flowLayoutUnits.SuspendLayout();
            this.flowLayoutLinearUnits.SuspendLayout();
            this.flowLayoutMassUnits.SuspendLayout();
            groupBoxViews.SuspendLayout();
            panelNotification.SuspendLayout();
            this.flowLayoutButtons.SuspendLayout();
            this.SuspendLayout();
            // 
            // groupBoxUnits
            // 
            groupBoxUnits.Controls.Add(this.flowLayoutUnits);
            resources.ApplyResources(groupBoxUnits, "groupBoxUnits");
            groupBoxUnits.Name = "groupBoxUnits";
            groupBoxUnits.TabStop = false;
            // 
            // flowLayoutUnits
            // 
            this.flowLayoutUnits.Controls.Add(this.flowLayoutLinearUnits);
            this.flowLayoutUnits.Controls.Add(this.flowLayoutMassUnits);
            resources.ApplyResources(this.flowLayoutUnits, "flowLayoutUnits");
            this.flowLayoutUnits.Name = "flowLayoutUnits";
            // 
            // flowLayoutLinearUnits
            // 
            resources.ApplyResources(this.flowLayoutLinearUnits, "flowLayoutLinearUnits");
            this.flowLayoutLinearUnits.Controls.Add(labelLinearUnits);
            this.flowLayoutLinearUnits.Controls.Add(this.comboLinearUnit);
            this.flowLayoutLinearUnits.Name = "flowLayoutLinearUnits";
            // 
            // labelLinearUnits
            // 
            resources.ApplyResources(labelLinearUnits, "labelLinearUnits");
            labelLinearUnits.Name = "labelLinearUnits";
            // 
            // comboLinearUnit
            // 
            this.comboLinearUnit.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList;
            this.comboLinearUnit.FormattingEnabled = true;
            resources.ApplyResources(this.comboLinearUnit, "comboLinearUnit");
            this.comboLinearUnit.Name = "comboLinearUnit";
            this.comboLinearUnit.SelectedIndexChanged += new System.EventHandler(this.comboLinearUnit_SelectedIndexChanged);
            this.comboLinearUnit.KeyDown += new System.Windows.Forms.KeyEventHandler(this.comboUnit_KeyDown);
            // 
            // flowLayoutMassUnits
            // 
            resources.ApplyResources(this.flowLayoutMassUnits, "flowLayoutMassUnits");
            this.flowLayoutMassUnits.Controls.Add(labelMassUnits);
            this.flowLayoutMassUnits.Controls.Add(this.comboMassUnit);
            this.flowLayoutMassUnits.Name = "flowLayoutMassUnits";
            // 
            // labelMassUnits
            // 
            resources.ApplyResources(labelMassUnits, "labelMassUnits");
            labelMassUnits.Name = "labelMassUnits";
            // 
            // comboMassUnit
            // 
            this.comboMassUnit.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList;
            this.comboMassUnit.FormattingEnabled = true;
            resources.ApplyResources(this.comboMassUnit, "comboMassUnit");
            this.comboMassUnit.Name = "comboMassUnit";
            this.comboMassUnit.SelectedIndexChanged += new System.EventHandler(this.comboMassUnit_SelectedIndexChanged);
            this.comboMassUnit.KeyDown += new System.Windows.Forms.KeyEventHandler(this.comboUnit_KeyDown);
            // 
            // groupBoxViews
            // 
            groupBoxViews.Controls.Add(this.checkRightSideView);
            groupBoxViews.Controls.Add(this.checkBottomView);
            groupBoxViews.Controls.Add(this.checkBackView);
            groupBoxViews.Controls.Add(this.checkLeftSideView);
            groupBoxViews.Controls.Add(this.checkTopView);
            groupBoxViews.Controls.Add(this.checkFrontView);
            groupBoxViews.Controls.Add(labelIncludeMsg);
            resources.ApplyResources(groupBoxViews, "groupBoxViews");
            groupBoxViews.Name = "groupBoxViews";
            groupBoxViews.TabStop = false;
            // 
            // checkRightSideView
            // 
            resources.ApplyResources(this.checkRightSideView, "checkRightSideView");
            this.checkRightSideView.Name = "checkRightSideView";
            this.checkRightSideView.UseVisualStyleBackColor = true;
            this.checkRightSideView.KeyDown += new System.Windows.Forms.KeyEventHandler(this.checkFrontView_KeyDown);
            // 
            // checkBottomView
            // 
            resources.ApplyResources(this.checkBottomView, "checkBottomView");
            this.checkBottomView.Name = "checkBottomView";
            this.checkBottomView.UseVisualStyleBackColor = true;
            this.checkBottomView.KeyDown += new System.Windows.Forms.KeyEventHandler(this.checkFrontView_KeyDown);
            // 
            // checkBackView
            // 
            resources.ApplyResources(this.checkBackView, "checkBackView");
            this.checkBackView.Name = "checkBackView";
            this.checkBackView.UseVisualStyleBackColor = true;
            this.checkBackView.KeyDown += new System.Windows.Forms.KeyEventHandler(this.checkFrontView_KeyDown);
            // 
            // checkLeftSideView
            // 
            resources.ApplyResources(this.checkLeftSideView, "checkLeftSideView");
            this.checkLeftSideView.Checked = true;
            this.checkLeftSideView.CheckState = System.Windows.Forms.CheckState.Checked;
            this.checkLeftSideView.Name = "checkLeftSideView";
            this.checkLeftSideView.UseVisualStyleBackColor = true;
            this.checkLeftSideView.KeyDown += new System.Windows.Forms.KeyEventHandler(this.checkFrontView_KeyDown);
            // 
            // checkTopView
            // 
            resources.ApplyResources(this.checkTopView, "checkTopView");
            this.checkTopView.Checked = true;
            this.checkTopView.CheckState = System.Windows.Forms.CheckState.Checked;
            this.checkTopView.Name = "checkTopView";
            this.checkTopView.UseVisualStyleBackColor = true;
            this.checkTopView.KeyDown += new System.Windows.Forms.KeyEventHandler(this.checkFrontView_KeyDown);
            // 
            // checkFrontView
            // 
            resources.ApplyResources(this.checkFrontView, "checkFrontView");
            this.checkFrontView.Checked = true;
            this.checkFrontView.CheckState = System.Windows.Forms.CheckState.Checked;
            this.checkFrontView.Name = "checkFrontView";
            this.checkFrontView.UseVisualStyleBackColor = true;
            this.checkFrontView.KeyDown += new System.Windows.Forms.KeyEventHandler(this.checkFrontView_KeyDown);
            // 
            // labelIncludeMsg
            // 
            resources.ApplyResources(labelIncludeMsg, "labelIncludeMsg");
            labelIncludeMsg.Name = "labelIncludeMsg";
            // 
            // panelNotification
            // 
            panelNotification.Controls.Add(this.labelWarning);
            resources.ApplyResources(panelNotification, "panelNotification");
            panelNotification.Name = "panelNotification";
            // 
            // labelWarning
            // 
            resources.ApplyResources(this.labelWarning, "labelWarning");
            this.labelWarning.ForeColor = System.Drawing.SystemColors.Highlight;
            this.labelWarning.Name = "labelWarning";
            // 
            // flowLayoutButtons
            // 
            this.flowLayoutButtons.Controls.Add(this.buttonCancel);
            this.flowLayoutButtons.Controls.Add(this.button3);
            resources.ApplyResources(this.flowLayoutButtons, "flowLayoutButtons");
            this.flowLayoutButtons.Name = "flowLayoutButtons";
            // 
            // buttonCancel
            // 
            this.buttonCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel;
            resources.ApplyResources(this.buttonCancel, "buttonCancel");
            this.buttonCancel.Name = "buttonCancel";
            this.buttonCancel.UseVisualStyleBackColor = true;
            this.buttonCancel.KeyDown += new System.Windows.Forms.KeyEventHandler(this.button_KeyDown);
            // 
            // button3
            // 
            this.button3.DialogResult = System.Windows.Forms.DialogResult.OK;
            resources.ApplyResources(this.button3, "button3");
            this.button3.Name = "button3";
            this.button3.UseVisualStyleBackColor = true;
            this.button3.KeyDown += new System.Windows.Forms.KeyEventHandler(this.button_KeyDown);
            // 
            // ReportOptionsForm
            // 
            resources.ApplyResources(this, "$this");
            this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font;
            this.Controls.Add(this.flowLayoutButtons);
            this.Controls.Add(groupBoxViews);
            this.Controls.Add(panelNotification);
            this.Controls.Add(groupBoxUnits);
            this.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog;
            this.KeyPreview = true;
            this.MaximizeBox = false;
            this.MinimizeBox = false;
            this.Name = "ReportOptionsForm";
            this.ShowIcon = false;
            this.ShowInTaskbar = false;
            this.FormClosing += new System.Windows.Forms.FormClosingEventHandler(this.ReportOptionsForm_FormClosing);
            groupBoxUnits.ResumeLayout(false);
            this.flowLayoutUnits.ResumeLayout(false);
            this.flowLayoutUnits.PerformLayout();
            this.flowLayoutLinearUnits.ResumeLayout(false);
            this.flowLayoutMassUnits.ResumeLayout(false);
            groupBoxViews.ResumeLayout(false);
            groupBoxViews.PerformLayout();
            panelNotification.ResumeLayout(false);
            this.flowLayoutButtons.ResumeLayout(false);
            this.ResumeLayout(false);

        }

        #endregion
        private System.Windows.Forms.FlowLayoutPanel flowLayoutUnits;
        private System.Windows.Forms.FlowLayoutPanel flowLayoutLinearUnits;
        private System.Windows.Forms.ComboBox comboLinearUnit;
        private System.Windows.Forms.CheckBox checkRightSideView;
        private System.Windows.Forms.CheckBox checkBottomView;
        private System.Windows.Forms.CheckBox checkBackView;
        private System.Windows.Forms.CheckBox checkLeftSideView;
        private System.Windows.Forms.CheckBox checkTopView;
        private System.Windows.Forms.CheckBox checkFrontView;
        private System.Windows.Forms.Label labelWarning;
        private System.Windows.Forms.FlowLayoutPanel flowLayoutButtons;
        private System.Windows.Forms.Button buttonCancel;
        private System.Windows.Forms.Button button3;
        private System.Windows.Forms.FlowLayoutPanel flowLayoutMassUnits;
        private System.Windows.Forms.ComboBox comboMassUnit;
    }
}
