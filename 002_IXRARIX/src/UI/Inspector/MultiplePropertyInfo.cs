using System;
using System.Collections.Generic;
using System.Linq;
using IXRARIX.Core.Utility.Reflection;
using IXRARIX.Data;

namespace IXRARIX.UI.Inspector
{
    /// <summary>
    /// One inspector row for the same property of several objects. It is described by the first
    /// object's row, shows the value only where all agree, and an edit goes to every object.
    /// </summary>
    public class MultiplePropertyInfo : IXRARIXPropertyInfo
    {
        private readonly IReadOnlyList<IXRARIXPropertyInfo> mRows;

        public MultiplePropertyInfo(IReadOnlyList<IXRARIXPropertyInfo> rows)
        {
            mRows = rows;
        }

        private IXRARIXPropertyInfo First => mRows[0];

        public string ID => First.ID;
        public string DisplayName => First.DisplayName;
        public string Description => First.Description;
        public string Category => First.Category;
        public Type PropertyType => First.PropertyType;

        public bool IsVisible => mRows.All(r => r.IsVisible);
        public bool IsPropertyReadOnly => mRows.Any(r => r.IsPropertyReadOnly);
        public bool IsDialogControl => First.IsDialogControl;
        public bool IsStringComboBox => First.IsStringComboBox;
        public bool HasUnits => First.HasUnits;
        public string UnitLabel => First.UnitLabel;
        public IntValueRange IntRange => First.IntRange;
        public IReadOnlyDictionary<string, Enum> DropDownOptions => First.DropDownOptions;
        public IReadOnlyList<string> StringDropDownOptions => First.StringDropDownOptions;

        public bool IsSameProperty(IXRARIXPropertyInfo otherProp) => First.IsSameProperty(otherProp);

        public double Parse(string var, out string error) => First.Parse(var, out error);

        public string DisplayBoolean() => AllAgree(r => r.DisplayBoolean()) as string;

        public void ShowDialog()
        {
            First.ShowDialog();
        }

        /// <summary>
        /// The shown value, or an empty text when the objects' values differ.
        /// </summary>
        public object GetValue() => AllAgree(r => r.GetValue()) ?? string.Empty;

        /// <summary>
        /// The common value, or null when the objects' values differ.
        /// </summary>
        public object GetRawValue() => AllAgree(r => r.GetRawValue());

        public void SetValue(object value)
        {
            foreach (var row in mRows)
            {
                row.SetValue(value);
            }
        }

        private object AllAgree(Func<IXRARIXPropertyInfo, object> value)
        {
            var first = value(First);
            return mRows.Skip(1).All(r => Equals(value(r), first)) ? first : null;
        }
    }
}
