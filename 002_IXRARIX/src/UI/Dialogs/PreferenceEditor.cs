using System.Collections.Generic;
using System.Globalization;
using IXRARIX.Core.Units;
using IXRARIX.Data.Preferences;

namespace IXRARIX.UI.Dialogs
{
    /// <summary>
    /// How the preferences dialog shows a preference and takes a typed value back: a physical
    /// preference in its display unit (kept in its base unit), every other in its own text form.
    /// </summary>
    public static class PreferenceEditor
    {
        public static string DisplayText(Preference preference)
        {
            return preference is PhysicalPreference physical
                ? Unit.ShowWithUnit(physical.DoubleValue, physical.Unit)
                : preference.ValueText;
        }

        /// <summary>
        /// Sets every edited preference from its typed text. When one can't take its text, the ones
        /// already set get their values back and the message is returned; otherwise null.
        /// </summary>
        public static string ApplyAll(IEnumerable<KeyValuePair<Preference, string>> edits)
        {
            var applied = new List<KeyValuePair<Preference, string>>();
            foreach (var edit in edits)
            {
                var old = edit.Key.ValueText;
                var error = Apply(edit.Key, edit.Value);
                if (error != null)
                {
                    foreach (var undo in applied)
                    {
                        undo.Key.SetValue(undo.Value);
                    }
                    return error;
                }
                applied.Add(new KeyValuePair<Preference, string>(edit.Key, old));
            }
            return null;
        }

        private static string Apply(Preference preference, string text)
        {
            if (preference is PhysicalPreference physical)
            {
                double value = Unit.parse(physical.Unit, text, out ETUnitError error, ETUnitRange.ANY_VALUE);
                if (error != ETUnitError.NO_UNIT_ERROR)
                {
                    return string.Format("{0}: '{1}' is not a value in {2}.", preference.Name, text, Unit.showUnit(physical.Unit));
                }
                text = value.ToString("R", CultureInfo.InvariantCulture);
            }
            return preference.SetValue(text) ? null : string.Format("{0}: '{1}' is not a value it can take.", preference.Name, text);
        }
    }
}
