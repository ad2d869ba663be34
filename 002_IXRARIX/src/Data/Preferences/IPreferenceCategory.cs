using System.Collections.Generic;

namespace IXRARIX.Data.Preferences
{
    /// <summary>
    /// A named group of preferences, listed together in the preferences dialog and the
    /// preferences file.
    /// </summary>
    public interface IPreferenceCategory
    {
        string Name { get; }

        IReadOnlyList<Preference> Preferences { get; }

        /// <summary>
        /// Adds a preference at the end of the category; a description given here replaces the
        /// preference's own.
        /// </summary>
        void AddPreference(Preference preference, string description = null);

        /// <summary>
        /// Orders the preferences by name.
        /// </summary>
        void Sort();
    }
}
