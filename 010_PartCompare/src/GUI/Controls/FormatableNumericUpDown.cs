using System;
using System.Globalization;
using System.Text.RegularExpressions;
using System.Windows.Forms;

namespace PartCompare.Controls
{
    /// <summary>
    /// NumericUpDown that shows its value through FormatString, e.g. "{0:F2} %".
    /// </summary>
    public class FormatableNumericUpDown : NumericUpDown
    {
        private string _formatString = "{0}";
        private bool _formatting;

        public string FormatString
        {
            get => _formatString;
            set
            {
                _formatString = string.IsNullOrEmpty(value) ? "{0}" : value;
                UpdateEditText();
            }
        }

        protected override void UpdateEditText()
        {
            // Reading Value may validate the typed text, which formats it again.
            if (_formatting)
            {
                return;
            }

            _formatting = true;

            try
            {
                UserEdit = false;
                ChangingText = true;
                Text = string.Format(CultureInfo.CurrentCulture, FormatString ?? "{0}", Value);
            }
            finally
            {
                _formatting = false;
            }
        }

        protected override void ValidateEditText()
        {
            if (_formatting)
            {
                return;
            }

            // Only the number is read back; the text around it comes from FormatString.
            var match = Regex.Match(Text ?? string.Empty, @"[-+]?\d+([.,]\d+)?");
            UserEdit = false;

            if (match.Success && decimal.TryParse(match.Value.Replace(',', '.'), NumberStyles.Number, CultureInfo.InvariantCulture, out decimal value))
            {
                Value = Math.Max(Minimum, Math.Min(Maximum, value));
            }

            UpdateEditText();
        }
    }
}
