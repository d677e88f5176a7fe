using System;
using System.Windows.Forms;
using System.Threading;

namespace PartCompare.GUI.Views
{
    public partial class SaveDocumentForm : Form
    {
        public SaveDocumentForm()
        {
            // translate UI in according to current culture, since resource file contains translated text
            Thread.CurrentThread.CurrentUICulture = AppConstants.CurrentCulture;

            InitializeComponent();

            // Set to No, so that when this dialog closes itself, saving doesn't happen
            this.DialogResult = DialogResult.No;
            
        }

        /// <summary>
        /// This is the only path that yields OK. Cancel and the window's close box keep the No set
        /// in the constructor.
        /// </summary>
        private void btnOk_Click(object sender, EventArgs e)
        {
            this.DialogResult = DialogResult.OK;
            this.Close();
        }

        private void btnCancel_Click(object sender, EventArgs e)
        {
            this.Close();
        }
    }
}
