using System;
using System.Collections.Generic;
using IXRARIX.Core.Utility.Reflection;

namespace IXRARIX.Data
{
    /// <summary>
    /// An inspector row that only shows a text, such as a total or a message; it can't be edited.
    /// </summary>
    public class ReadOnlyPropertyInfo : IXRARIXPropertyInfo
    {
        private object mValue;

        public ReadOnlyPropertyInfo(string id, string displayName, string description, string category, object value)
        {
            ID = id;
            DisplayName = displayName;
            Description = description;
            Category = category;
            mValue = value;
        }

        public string ID { get; }
        public string DisplayName { get; }
        public string Description { get; }
        public string Category { get; }
        public Type PropertyType => typeof(string);

        public bool IsVisible => true;
        public bool IsPropertyReadOnly => true;
        public bool IsDialogControl => false;
        public bool IsStringComboBox => false;
        public bool HasUnits => false;
        public string UnitLabel => null;
        public IntValueRange IntRange => null;
        public IReadOnlyDictionary<string, System.Enum> DropDownOptions => null;
        public IReadOnlyList<string> StringDropDownOptions => null;

        /// <summary>
        /// Rows with the same ID are merged when several objects are shown.
        /// </summary>
        public bool IsSameProperty(IXRARIXPropertyInfo otherProp) => otherProp != null && otherProp.ID == ID;

        public double Parse(string var, out string error)
        {
            error = DisplayName + " can't be edited.";
            return 0;
        }

        public string DisplayBoolean() => null;

        public void ShowDialog()
        {
        }

        public object GetValue() => mValue?.ToString();

        public object GetRawValue() => mValue;

        /// <summary>
        /// The row is read-only, so an edit from the inspector is ignored.
        /// </summary>
        public void SetValue(object value)
        {
        }

        /// <summary>
        /// The owner of the row (an inspector) updates the value it shows, such as a total that
        /// depends on the selection.
        /// </summary>
        public void UpdateValue(object value)
        {
            mValue = value;
        }
    }
}
