namespace IXRARIX.Data.Preferences
{
    /// <summary>
    /// One user preference: a named value with a text form, which is how it is kept in the
    /// preferences file and read back.
    /// </summary>
    public abstract class Preference
    {
        protected Preference(string name, string description = null)
        {
            Name = name;
            Description = description;
        }

        /// <summary>
        /// Names the preference in its category and in the preferences file.
        /// </summary>
        public string Name { get; }

        /// <summary>
        /// Help text shown with the preference; null when there is none.
        /// </summary>
        public string Description { get; internal set; }

        /// <summary>
        /// The value in the text form SetValue takes back.
        /// </summary>
        public abstract string ValueText { get; }

        /// <summary>
        /// Sets the value from its text form. Text that is no valid value leaves the value as it
        /// was and returns false.
        /// </summary>
        public abstract bool SetValue(string text);
    }
}
