using System;

namespace IXRARIX.Data.Preferences
{
    /// <summary>
    /// One choice out of a list of named options. It is kept by the option's name, so a saved
    /// choice survives a change in the order of the options.
    /// </summary>
    public class OptionPreference : Preference
    {
        private readonly string[] mOptions;

        public OptionPreference(string name, int defaultOption, params string[] options)
            : base(name)
        {
            mOptions = options;
            CurrentOption = defaultOption;
        }

        /// <summary>
        /// The position of the chosen option in the list.
        /// </summary>
        public int CurrentOption { get; private set; }

        public override string ValueText => mOptions[CurrentOption];

        /// <summary>
        /// Takes an option's name; a name not in the list is refused.
        /// </summary>
        public override bool SetValue(string text)
        {
            int option = Array.IndexOf(mOptions, text?.Trim());
            if (option < 0)
                return false;
            CurrentOption = option;
            return true;
        }
    }
}
