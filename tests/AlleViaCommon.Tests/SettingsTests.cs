/*
 * Round-trips a local settings manager: a string and a CheckBox state are saved to a file, then
 * read back by a second manager built from the same options. A second test checks that
 * initializing again throws and keeps unsaved values.
 */
using System;
using System.IO;
using System.Windows.Forms;
using AlleVia.Common.Persistence;
using Xunit;

namespace AlleViaCommon.Tests
{
    public class SettingsTests
    {
        [Fact]
        public void SettingsManager_SavesValueAndReadsItBackFromFile()
        {
            // A new GUID in the company name gives each run its own folder, so no earlier file can
            // be read back.
            SettingsManagerOptions options = new SettingsManagerOptions { Company = "AlleViaTest" + Guid.NewGuid().ToString("N"), Product = "Common", Application = "Tests" };
            SettingsManagerFactory factory = new SettingsManagerFactory();
            ISettingsManager sm = factory.CreateLocal(options);
            try
            {
                sm["LastFolder"] = @"C:\Parts";
                ((IObjectSettingsManager)sm).SaveObject("UseGrid", new CheckBox { CheckState = CheckState.Indeterminate });
                sm.Save();
                Assert.True(File.Exists(sm.SettingFilePath));

                ISettingsManager read = factory.CreateLocal(options);
                Assert.Equal(@"C:\Parts", read["LastFolder"]);
                Assert.Null(read["Missing"]);
                CheckBox box = new CheckBox();
                Assert.True(((IObjectSettingsManager)read).LoadObject("UseGrid", box));
                Assert.Equal(CheckState.Indeterminate, box.CheckState);
            }
            finally
            {
                // Removes the folder two levels above the settings file, with everything below it.
                Directory.Delete(Path.GetDirectoryName(Path.GetDirectoryName(sm.SettingFilePath)), true);
            }
        }

        [Fact]
        public void SettingsManager_SecondInitializeThrowsAndKeepsUnsavedValues()
        {
            SettingsManagerOptions options = new SettingsManagerOptions { Company = "AlleViaTest" + Guid.NewGuid().ToString("N"), Product = "Common", Application = "Tests" };
            // CreateLocal returns a manager that is already initialized, so calling
            // InitializeSettings again must throw.
            SettingsManager sm = (SettingsManager)new SettingsManagerFactory().CreateLocal(options);
            sm["LastFolder"] = @"C:\Parts";
            Assert.Throws<InvalidOperationException>(() => sm.InitializeSettings());
            Assert.Equal(@"C:\Parts", sm["LastFolder"]);
        }
    }
}
