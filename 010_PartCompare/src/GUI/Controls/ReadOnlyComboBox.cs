using System.Windows.Forms;

namespace PartCompare.Controls
{
    /// <summary>
    /// Combo box whose text cannot be typed into while ReadOnly is set; the list still drops down.
    /// </summary>
    public class ReadOnlyComboBox : ComboBox
    {
        public bool ReadOnly { get; set; }

        protected override void OnKeyPress(KeyPressEventArgs e)
        {
            if (ReadOnly)
            {
                e.Handled = true;
            }

            base.OnKeyPress(e);
        }

        protected override void OnKeyDown(KeyEventArgs e)
        {
            if (ReadOnly && (e.KeyCode == Keys.Delete || e.KeyCode == Keys.Back))
            {
                e.Handled = true;
            }

            base.OnKeyDown(e);
        }
    }
}
