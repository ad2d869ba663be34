using System.Globalization;
using IXRARIX.Core.Units;

namespace IXRARIX.Data.Preferences
{
    /// <summary>
    /// A number with a unit (length, angle, or none), held and kept in base units. Its values are
    /// limited either by a range kind (positive, not negative...) or by a minimum and a maximum.
    /// </summary>
    public class PhysicalPreference : Preference
    {
        private readonly ETUnitRange mRange;
        private readonly double mMinimum;
        private readonly double mMaximum;

        public PhysicalPreference(string name, double defaultValue, ETUnit unit, double minimum, double maximum)
            : this(name, defaultValue, unit, ETUnitRange.SPECIFIED_RANGE)
        {
            mMinimum = minimum;
            mMaximum = maximum;
        }

        public PhysicalPreference(string name, double defaultValue, ETUnit unit, ETUnitRange range)
            : base(name)
        {
            DoubleValue = defaultValue;
            Unit = unit;
            mRange = range;
        }

        /// <summary>
        /// The value in base units; the program sets it directly (unchecked) for its own defaults.
        /// </summary>
        public double DoubleValue { get; set; }

        /// <summary>
        /// The unit the value is shown in.
        /// </summary>
        public ETUnit Unit { get; }

        public override string ValueText => DoubleValue.ToString("R", CultureInfo.InvariantCulture);

        /// <summary>
        /// Takes a number in base units; one outside the preference's range is refused.
        /// </summary>
        public override bool SetValue(string text)
        {
            if (!double.TryParse(text, NumberStyles.Float, CultureInfo.InvariantCulture, out double value) || !double.IsFinite(value))
                return false;

            if (!IXRARIX.Core.Units.Unit.InRange(value, mRange, mMinimum, mMaximum))
                return false;
            DoubleValue = value;
            return true;
        }
    }
}
