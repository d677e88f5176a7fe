/*
 * Opens the compare form twice and checks that the size and tolerance saved by the first form come
 * back in the second. Host's static constructor connects the add-in to the CAD application before
 * the part is opened.
 */
using System.Drawing;
using System.Windows.Forms;
using PartCompare;
using PartCompare.GUI.Views;
using Xunit;

namespace PartCompareGUI.Tests
{
    public class ComparePartsFormTests
    {
        [Fact]
        public void SettingsSavedOnCloseAreReadOnNextOpen()
        {
            Host.OpenPart("listed", new double[] { 0, 0, 0, 0.1, 0.1, 0.1 });

            using (var form = new ComparePartsForm())
            {
                form.Show();
                // Processes pending window messages so the shown form handles its start-up events
                // before it is changed.
                Application.DoEvents();
                form.Size = new Size(1010, 707);
                form.Model.Settings.VolumePercentageTolerance = 2.5;
                // The form keeps the model's settings after a comparison, the window on closing.
                using (var storage = SolidEdgeApplication.GetSettingsStorage())
                {
                    form.Model.Save(storage);
                }
                form.Close();
            }

            using (var form = new ComparePartsForm())
            {
                form.Show();
                Application.DoEvents();

                // Both values can only come back through what the first form saved.
                Assert.Equal(new Size(1010, 707), form.Size);
                Assert.Equal(2.5, form.Model.Settings.VolumePercentageTolerance);
                form.Close();
            }
        }
    }
}
