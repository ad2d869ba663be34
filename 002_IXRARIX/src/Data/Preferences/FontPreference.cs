using System;
using System.Globalization;
using IXRARIX.Core.Utility;

namespace IXRARIX.Data.Preferences
{
    /// <summary>
    /// A font, kept as "name;size;style", e.g. "Arial;12;Bold".
    /// </summary>
    public class FontPreference : Preference
    {
        public FontPreference(string name, IXRARIXFont defaultValue, bool fixedPitchOnly)
            : base(name)
        {
            FontValue = defaultValue;
            FixedPitchOnly = fixedPitchOnly;
        }

        public IXRARIXFont FontValue { get; private set; }

        /// <summary>
        /// True when only fixed-pitch fonts may be chosen for this text.
        /// </summary>
        public bool FixedPitchOnly { get; }

        public override string ValueText =>
            FontValue.Name + ";" + FontValue.Size.ToString(CultureInfo.InvariantCulture) + ";" + FontValue.Style;

        /// <summary>
        /// Refuses text without a name, a positive size and a known style.
        /// </summary>
        public override bool SetValue(string text)
        {
            string[] parts = (text ?? "").Split(';');
            if (parts.Length != 3 || parts[0].Trim().Length == 0
                || !double.TryParse(parts[1], NumberStyles.Float, CultureInfo.InvariantCulture, out double size) || !(size > 0)
                || !Enum.TryParse(parts[2], out IXRARIXFontStyle style))
                return false;
            FontValue = new IXRARIXFont(parts[0].Trim(), size, style);
            return true;
        }
    }
}
