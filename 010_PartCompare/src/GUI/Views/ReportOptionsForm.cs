/*
 * Dialog where the user picks the linear and mass units for the report and which of six views to
 * include. The constructor copies unit mappings and defaults from a ComparisonViewModel, builds
 * the controls, and fills the combos and checkboxes from the model's current ReportOptions.
 * Changing a unit re-evaluates a warning label. When the dialog closes with OK, the control values
 * are read into a new ReportOptions stored in Tag.
 */
using System;
using System.Collections.Generic;
using System.Windows.Forms;
using PartCompare.Domain.Entities;
using PartCompare.GUI.ViewModels;
using SolidEdge.Constant.Interop;
using System.Threading;

namespace PartCompare.GUI.Views
{
    public partial class ReportOptionsForm : Form
    {
        private readonly Dictionary<UnitOfMeasureLengthReadoutConstants, string> _linearUnitsMapping;
        private readonly Dictionary<UnitOfMeasureAngleReadoutConstants, string> _angularUnitsMapping;
        private readonly Dictionary<UnitOfMeasureMassReadoutConstants, string> _massUnitsMapping;
        private readonly UnitOfMeasureLengthReadoutConstants _defaultLinearUnit;
        private readonly UnitOfMeasureMassReadoutConstants _defaultMassUnit;
        private readonly bool _isComparisonFinished;

        public ReportOptionsForm(ComparisonViewModel model)
        {
            // translate UI in according to current culture, since resource file contains translated text
            Thread.CurrentThread.CurrentUICulture = AppConstants.CurrentCulture;

            // The unit warning can become visible only when this is true.
            _isComparisonFinished = model.IsReportEnabled;
            _linearUnitsMapping = model.LinearUnitsMapping;
            _angularUnitsMapping = model.AngularUnitsMapping;
            _massUnitsMapping = model.MassUnitsMapping;
            _defaultLinearUnit = model.ReportOptions.LinearUnits;
            _defaultMassUnit = model.ReportOptions.MassUnits;

            // Must run before the population calls, which use controls created here. The UI
            // culture is already set, so translated resources apply.
            InitializeComponent();

            // populate combo boxes
            PopulateUnitsOfMeasureComboboxes();

            // populate check boxes
            PopulateCheckboxes(model.ReportOptions);
        }

        /// <summary>
        /// Overwrites the designer's defaults (front, top and left checked) with the model's
        /// current choices.
        /// </summary>
        private void PopulateCheckboxes(ReportOptions options)
        {
            checkBackView.Checked = options.BackView;
            checkBottomView.Checked = options.BottomView;
            checkFrontView.Checked = options.FrontView;
            checkLeftSideView.Checked = options.LeftSideView;
            checkRightSideView.Checked = options.RightSideView;
            checkTopView.Checked = options.TopView;
        }

        private void PopulateUnitsOfMeasureComboboxes()
        {
            PopulateUnitsList(comboLinearUnit, _linearUnitsMapping, _defaultLinearUnit);
            PopulateUnitsList(comboMassUnit, _massUnitsMapping, _defaultMassUnit);
        }

        /// <summary>
        /// Adds one item per mapping entry, in the dictionary's enumeration order, and selects the
        /// entry whose key equals the default. With three entries and the default as the second
        /// key, currentIndex runs 0, 1, 2 and selectedIndex ends at 1. Keys are unique, so at most
        /// one entry matches.
        /// </summary>
        private void PopulateUnitsList<T>(ComboBox control, Dictionary<T, string> mapping, T @default)
        {
            if (control == null || control.Items == null) throw new ArgumentNullException("control");
            if (mapping == null) throw new ArgumentNullException("mapping");

            control.Items.Clear();
            var selectedIndex = -1;
            var currentIndex = -1;
            foreach (var pair in mapping)
            {
                control.Items.Add(new UnitOfMeasureViewModel<T>(pair));
                currentIndex++;

                if (pair.Key.Equals(@default))
                {
                    selectedIndex = currentIndex;
                }
            }

            // If no key matched the default, the method returns without choosing any item.
            if (selectedIndex < 0) return;
            // Setting the index raises SelectedIndexChanged, so SetWarningVisibility runs. While
            // the linear combo is filled, the mass combo has no selected item yet, so that check
            // returns early.
            control.SelectedIndex = selectedIndex;
        }

        private void ReportOptionsForm_FormClosing(object sender, FormClosingEventArgs e)
        {
            // Any close other than OK leaves Tag untouched, so callers read Tag only after an OK
            // result.
            if (this.DialogResult != DialogResult.OK)
            {
                return;
            }

            // Both combos must hold a selected item of the same generic types that
            // PopulateUnitsList added.
            var selectedLinearUnit = (comboLinearUnit.SelectedItem as UnitOfMeasureViewModel<UnitOfMeasureLengthReadoutConstants>).Value;
            var selectedMassUnit = (comboMassUnit.SelectedItem as UnitOfMeasureViewModel<UnitOfMeasureMassReadoutConstants>).Value;

            var result = new ReportOptions
            {
                LinearUnits = selectedLinearUnit,
                MassUnits = selectedMassUnit,
                BackView = checkBackView.Checked,
                BottomView = checkBottomView.Checked,
                FrontView = checkFrontView.Checked,
                LeftSideView = checkLeftSideView.Checked,
                RightSideView = checkRightSideView.Checked,
                TopView = checkTopView.Checked
            };

            Tag = result;
        }

        private void comboLinearUnit_SelectedIndexChanged(object sender, EventArgs e)
        {
            SetWarningVisibility();
        }

        private void comboMassUnit_SelectedIndexChanged(object sender, EventArgs e)
        {
            SetWarningVisibility();
        }

        /// <summary>
        /// The warning shows only after a finished comparison and only when either unit differs
        /// from its default. For example, if the length unit changed and the comparison is
        /// finished, it is visible; the same change before the comparison finished leaves it
        /// hidden.
        /// </summary>
        private void SetWarningVisibility()
        {
            // Either combo may have no selection yet, as during construction. In that case the
            // label keeps its current visibility.
            if (!(comboMassUnit.SelectedItem is UnitOfMeasureViewModel<UnitOfMeasureMassReadoutConstants>) ||
                !(comboLinearUnit.SelectedItem is UnitOfMeasureViewModel<UnitOfMeasureLengthReadoutConstants>))
            {
                return;
            }

            var selectedMassUnit = (comboMassUnit.SelectedItem as UnitOfMeasureViewModel<UnitOfMeasureMassReadoutConstants>).Value;
            var selectedLinearUnit = (comboLinearUnit.SelectedItem as UnitOfMeasureViewModel<UnitOfMeasureLengthReadoutConstants>).Value;
            labelWarning.Visible = (selectedMassUnit != _defaultMassUnit || selectedLinearUnit != _defaultLinearUnit) && _isComparisonFinished;
        }

        // Return keyDown event on ComboBoxes shows/hides dropdown lists
        private void comboUnit_KeyDown(object sender, KeyEventArgs e)
        {
            if (e.KeyCode == Keys.Return)
            {
                var control = sender as ComboBox;
                // With an empty list, the key press is not suppressed and is handled as usual.
                if (control.Items.Count > 0)
                {
                    control.DroppedDown = !control.DroppedDown;
                    e.SuppressKeyPress = true;
                }
            }
        }

        // Return keyDown event on checkboxes check/uncheck them
        private void checkFrontView_KeyDown(object sender, KeyEventArgs e)
        {
            // Wired to all six view checkboxes despite its name, so sender is whichever checkbox
            // has focus.
            if (e.KeyCode == Keys.Return)
            {
                (sender as CheckBox).Checked = !(sender as CheckBox).Checked;
            }
        }

        // Return keyDown event on buttons results with button's OnClick event 
        private void button_KeyDown(object sender, KeyEventArgs e)
        {
            // Each button has a DialogResult, so the simulated click sets the form's result (OK or
            // Cancel) just as a mouse click would.
            if (e.KeyCode == Keys.Return)
            {
                (sender as Button).PerformClick();
            }
        }

        // Escape key closes Form with DialogResult.Cancel
        protected override bool ProcessDialogKey(Keys keyData)
        {
            // Escape with Shift, Ctrl or Alt held falls through to the base handling.
            if (Control.ModifierKeys == Keys.None && keyData == Keys.Escape)
            {
                Close();
                return true;
            }
            return base.ProcessDialogKey(keyData);
        }

        
    }
}
