/*
 * Keeps a category's preferences in the order they were added until Sort reorders them by name. A
 * description passed to AddPreference overwrites that preference object's own Description.
 */
using System;
using System.Collections.Generic;

namespace IXRARIX.Data.Preferences
{
    /// <summary>
    /// The category UserPreferences.AddCategory makes.
    /// </summary>
    internal class PreferenceCategory : IPreferenceCategory
    {
        private readonly List<Preference> mPreferences = new List<Preference>();

        public PreferenceCategory(string name)
        {
            Name = name;
        }

        public string Name { get; }

        public IReadOnlyList<Preference> Preferences => mPreferences;

        public void AddPreference(Preference preference, string description = null)
        {
            if (description != null)
                preference.Description = description;
            mPreferences.Add(preference);
        }

        public void Sort()
        {
            // The comparison ignores case under the current culture, so the sorted order can
            // differ between machines.
            mPreferences.Sort((a, b) => string.Compare(a.Name, b.Name, StringComparison.CurrentCultureIgnoreCase));
        }
    }
}
