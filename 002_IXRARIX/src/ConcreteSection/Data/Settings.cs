using System;
using IXRARIX.Data;
using IXRARIX.Data.Preferences;

namespace IXRARIX.ConcreteSection.Data
{
    /// <summary>
    /// What the program remembers between runs beside the user's preferences, kept in its own
    /// file ("&lt;product&gt; &lt;version&gt; Settings.xml") in the user's data folder.
    /// </summary>
    public class Settings : UserPreferences
    {
        /// <summary>
        /// The folder the open and save dialogs start in; the user's documents until a project is
        /// opened or saved.
        /// </summary>
        public static readonly StringPreference LastOpenProjectPath =
            new StringPreference("Last Open Project Path", Environment.GetFolderPath(Environment.SpecialFolder.MyDocuments));

        public Settings(string productName, string majorVersion) :
            base(productName, majorVersion, "Settings")
        {
            IPreferenceCategory f = AddCategory("Files");
            f.AddPreference(LastOpenProjectPath);
            f.AddPreference(HistoryFiles.RecentFiles);
        }
    }
}
