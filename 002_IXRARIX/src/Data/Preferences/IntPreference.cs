using System.Globalization;

namespace IXRARIX.Data.Preferences
{
    /// <summary>
    /// A whole number between a minimum and a maximum, both allowed.
    /// </summary>
    public class IntPreference : Preference
    {
        private readonly int mMinimum;
        private readonly int mMaximum;

        public IntPreference(string name, int defaultValue, int minimum, int maximum)
            : base(name)
        {
            IntValue = defaultValue;
            mMinimum = minimum;
            mMaximum = maximum;
        }

        public int IntValue { get; private set; }

        public override string ValueText => IntValue.ToString(CultureInfo.InvariantCulture);

        /// <summary>
        /// A number outside the limits is refused.
        /// </summary>
        public override bool SetValue(string text)
        {
            if (!int.TryParse(text, NumberStyles.Integer, CultureInfo.InvariantCulture, out int value) || value < mMinimum || value > mMaximum)
                return false;
            IntValue = value;
            return true;
        }
    }
}
