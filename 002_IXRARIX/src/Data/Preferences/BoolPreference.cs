/*
 * A yes/no preference that shows its value as Yes/No or True/False by its display, while SetValue
 * takes either pair of words, so a file saved under one display still reads under the other.
 */
using IXRARIX.Core.Utility;

namespace IXRARIX.Data.Preferences
{
    /// <summary>
    /// A yes/no preference, shown and kept as Yes/No or True/False.
    /// </summary>
    public class BoolPreference : Preference
    {
        public enum Display
        {
            YesNo,
            TrueFalse
        }

        private readonly Display mDisplay;

        public BoolPreference(string name, bool defaultValue, Display display, string description = null)
            : base(name, description)
        {
            BoolValue = defaultValue;
            mDisplay = display;
        }

        public bool BoolValue { get; set; }

        /// <summary>
        /// TrueFalse uses bool.ToString, giving "True" or "False", which SetValue takes back after
        /// lower-casing.
        /// </summary>
        public override string ValueText => mDisplay == Display.YesNo ? BoolValue.YesNoText() : BoolValue.ToString();

        /// <summary>
        /// Takes either form, Yes/No or True/False, whatever the display.
        /// </summary>
        public override bool SetValue(string text)
        {
            // Null text falls to the default case and leaves BoolValue unchanged; " YES " or
            // "True" pass after trimming and lower-casing.
            switch (text?.Trim().ToLowerInvariant())
            {
                case "yes":
                case "true":
                    BoolValue = true;
                    return true;
                case "no":
                case "false":
                    BoolValue = false;
                    return true;
                default:
                    return false;
            }
        }
    }
}
