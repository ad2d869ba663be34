namespace IXRARIX.ConcreteSection.Data
{
    /// <summary>
    /// Tells the drawing that the user's preferences have been applied. The program applies
    /// edited preferences by setting up the graphic sizes and then the colours, so the news goes
    /// out when the colours are updated, with sizes and colours both in force.
    /// </summary>
    public static class ProgramPreferences
    {
        public delegate void PreferenceChangedHandler(object sender, string prefType);

        static ProgramPreferences()
        {
            ProgramColors.ColorsUpdated += (sender, args) => PreferenceChanged?.Invoke(sender, "Colors");
        }

        /// <summary>
        /// Raised with the kind of preference applied.
        /// </summary>
        public static event PreferenceChangedHandler PreferenceChanged;
    }
}
