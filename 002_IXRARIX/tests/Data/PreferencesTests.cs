/*
 * Checks that user preferences and settings written to disk come back on a later load, and that
 * bad files change nothing. Each test instance points XDG_CONFIG_HOME at its own new temporary
 * folder in the constructor, and Dispose restores the old value and deletes the folder. The
 * preference objects are static, so each test sets values, saves, overwrites them, then loads
 * through a fresh instance. If the load worked, the values match what was saved.
 */
using System;
using System.IO;
using IXRARIX.ConcreteSection.Data;
using IXRARIX.Core.Utility;
using IXRARIX.Data.Preferences;
using Xunit;

namespace IXRARIX.ConcreteSection.Tests.Data
{
    /// <summary>
    /// Preferences and settings saved to and loaded from the user's data folder, here a temporary
    /// folder (the application data folder follows XDG_CONFIG_HOME on Linux, once it exists).
    /// </summary>
    public class PreferencesTests : IDisposable
    {
        /// <summary>
        /// Kept so Dispose can put the variable back; if it was unset this is null, and setting
        /// null removes the variable again.
        /// </summary>
        private readonly string mOldConfig = Environment.GetEnvironmentVariable("XDG_CONFIG_HOME");
        /// <summary>
        /// A new GUID per test instance, and xUnit builds one instance per test, so no test reads
        /// another's file.
        /// </summary>
        private readonly string mFolder = Path.Combine(Path.GetTempPath(), "prefs-" + Guid.NewGuid().ToString("N"));

        public PreferencesTests()
        {
            Directory.CreateDirectory(mFolder);
            Environment.SetEnvironmentVariable("XDG_CONFIG_HOME", mFolder);
        }

        public void Dispose()
        {
            Environment.SetEnvironmentVariable("XDG_CONFIG_HOME", mOldConfig);
            // Recursive, so the saved preference file goes with the folder.
            Directory.Delete(mFolder, true);
        }

        private class GridPreferences : UserPreferences
        {
            public static readonly FontPreference Font = new FontPreference("Font", new IXRARIXFont("Arial", 10), false);
            public static readonly OptionPreference Size = new OptionPreference("Size", 1, "Small", "Normal", "Large");

            /// <summary>
            /// These three strings make up the file name that the round-trip test expects:
            /// ConcreteSection 4 Preferences.xml under IXRARIX/ConcreteSection.
            /// </summary>
            public GridPreferences() : base("ConcreteSection", "4", "Preferences")
            {
                IPreferenceCategory g = AddCategory("Grid");
                g.AddPreference(ProductWidePreferences.GridLineColorPreference);
                g.AddPreference(ProductWidePreferences.GridLineThickness);
                g.AddPreference(ProductWidePreferences.ShowDefaultGrid);
                g.AddPreference(GraphicPrintResolution);
                g.AddPreference(Font);
                g.AddPreference(Size);
            }
        }

        [Fact]
        public void ChangedPreferencesAreSavedAndLoadedAgain()
        {
            var prefs = new GridPreferences();
            // SetValue returns true only when the text is accepted, so each assert also checks the
            // format used.
            Assert.True(ProductWidePreferences.GridLineColorPreference.SetValue("#FF102030"));
            Assert.True(ProductWidePreferences.GridLineThickness.SetValue("3"));
            ProductWidePreferences.ShowDefaultGrid.BoolValue = false;
            Assert.True(UserPreferences.GraphicPrintResolution.SetValue("600"));
            Assert.True(GridPreferences.Font.SetValue("Courier New;12.5;Bold, Italic"));
            Assert.True(GridPreferences.Size.SetValue("Large"));
            prefs.Save();

            // The values are changed after the save so the asserts below can only pass if Load
            // really reads the file back.
            ProductWidePreferences.GridLineColorPreference.SetValue("#FF000000");
            ProductWidePreferences.GridLineThickness.SetValue("1");
            ProductWidePreferences.ShowDefaultGrid.BoolValue = true;
            UserPreferences.GraphicPrintResolution.SetValue("300");
            GridPreferences.Font.SetValue("Arial;10;Regular");
            GridPreferences.Size.SetValue("Normal");
            // A separate instance loads, so nothing comes from the saving object.
            new GridPreferences().Load();

            Assert.True(File.Exists(Path.Combine(mFolder, "IXRARIX", "ConcreteSection", "ConcreteSection 4 Preferences.xml")));
            // The text #FF102030 is read as ARGB, giving 0xFF102030.
            Assert.Equal(0xFF102030u, ProductWidePreferences.GridLineColorPreference.ColorValue.Argb);
            Assert.Equal(3, ProductWidePreferences.GridLineThickness.IntValue);
            Assert.False(ProductWidePreferences.ShowDefaultGrid.BoolValue);
            Assert.Equal(600, UserPreferences.GraphicPrintResolution.DoubleValue);
            Assert.Equal("Courier New", GridPreferences.Font.FontValue.Name);
            Assert.Equal(12.5, GridPreferences.Font.FontValue.Size);
            Assert.True(GridPreferences.Font.FontValue.Bold && GridPreferences.Font.FontValue.Italic);
            // Large is the third option, so its index is 2; the default index 1 is Normal.
            Assert.Equal(2, GridPreferences.Size.CurrentOption);
        }

        /// <summary>
        /// Values out of their limits, in a file edited by hand, are refused; an unreadable file
        /// leaves every value as it is.
        /// </summary>
        [Fact]
        public void LoadKeepsValuesTheFileDoesNotValidlyHold()
        {
            // Known values first, so the checks show that Load left them untouched.
            ProductWidePreferences.GridLineThickness.SetValue("2");
            UserPreferences.GraphicPrintResolution.SetValue("300");
            string path = DataFolders.GetCustomerFilePath("ConcreteSection 4 Preferences.xml");
            // The file gives a thickness of 50 and a print resolution of -1, both outside their
            // limits.
            File.WriteAllText(path, "<UserPreferences><Category Name=\"Grid\"><Preference Name=\"GridLineThick\">50</Preference>" +
                                    "<Preference Name=\"Print Resolution\">-1</Preference></Category></UserPreferences>");
            new GridPreferences().Load();
            Assert.Equal(2, ProductWidePreferences.GridLineThickness.IntValue);
            Assert.Equal(300, UserPreferences.GraphicPrintResolution.DoubleValue);

            // The XML stops partway through, so the file can't be parsed at all.
            File.WriteAllText(path, "<UserPreferences><Category");
            new GridPreferences().Load();
            Assert.Equal(2, ProductWidePreferences.GridLineThickness.IntValue);
        }

        [Fact]
        public void SettingsRoundTrip()
        {
            // Same save, change and reload pattern, but through Settings rather than a preferences
            // class.
            Settings.LastOpenProjectPath.SetValue("/projects/columns");
            new Settings("ConcreteSection", "4").Save();
            Settings.LastOpenProjectPath.SetValue("/elsewhere");

            new Settings("ConcreteSection", "4").Load();

            Assert.Equal("/projects/columns", Settings.LastOpenProjectPath.ValueText);
        }
    }
}
