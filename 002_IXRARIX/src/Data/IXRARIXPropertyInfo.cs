using System;
using System.Collections.Generic;
using IXRARIX.Core.Utility.Reflection;

namespace IXRARIX.Data
{
    /// <summary>
    /// One row of the property inspector: how it is named, grouped, shown and edited, and its value.
    /// </summary>
    public interface IXRARIXPropertyInfo
    {
        string ID { get; }
        string DisplayName { get; }
        string Description { get; }
        string Category { get; }
        Type PropertyType { get; }

        bool IsVisible { get; }
        bool IsPropertyReadOnly { get; }
        bool IsDialogControl { get; }
        bool IsStringComboBox { get; }
        bool HasUnits { get; }
        string UnitLabel { get; }
        IntValueRange IntRange { get; }
        IReadOnlyDictionary<string, System.Enum> DropDownOptions { get; }
        IReadOnlyList<string> StringDropDownOptions { get; }

        /// <summary>
        /// True when this row and otherProp are the same property of two objects shown together.
        /// </summary>
        bool IsSameProperty(IXRARIXPropertyInfo otherProp);

        double Parse(string var, out string error);
        string DisplayBoolean();
        void ShowDialog();

        object GetValue();
        object GetRawValue();
        void SetValue(object value);
    }
}
