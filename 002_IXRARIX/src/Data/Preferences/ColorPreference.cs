/*
 * A colour preference that takes exactly eight hex digits, with or without a leading '#', and
 * refuses any other text, keeping the old colour.
 */
using System.Globalization;
using IXRARIX.Core.Utility;

namespace IXRARIX.Data.Preferences
{
    /// <summary>
    /// A colour, kept as "#AARRGGBB".
    /// </summary>
    public class ColorPreference : Preference
    {
        public ColorPreference(string name, IXRARIXColor defaultValue)
            : base(name)
        {
            ColorValue = defaultValue;
        }

        public IXRARIXColor ColorValue { get; private set; }

        public override string ValueText => ColorValue.ToString();

        public override bool SetValue(string text)
        {
            // TrimStart drops every leading '#', so a doubled '#' also passes, while six hex
            // digits fail the length test.
            string hex = text?.Trim().TrimStart('#');
            if (hex == null || hex.Length != 8 || !uint.TryParse(hex, NumberStyles.HexNumber, CultureInfo.InvariantCulture, out uint argb))
                return false;
            ColorValue = new IXRARIXColor(argb);
            return true;
        }
    }
}
