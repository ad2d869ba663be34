using System;
using System.Collections.Generic;
using System.Globalization;
using System.Linq;
using System.Reflection;
using IXRARIX.Core.Units;
using IXRARIX.Core.Utility;
using IXRARIX.Core.Utility.Reflection;

namespace IXRARIX.Data
{
    /// <summary>
    /// An inspector row for one public property of a UIObject. The object answers how the row is
    /// named, grouped, shown and whether it is visible or editable; the property's attributes say
    /// how it is edited: Units (a double typed and shown in the current display unit and kept in
    /// the base unit), BooleanText, IntValueRange, StringComboBox and DialogControl. Edits are
    /// written through the property's setter, so the object decides what an edit does.
    /// </summary>
    public class UIPropertyInfo : IXRARIXPropertyInfo
    {
        #region Fields
        private readonly UIObject mObject;
        private readonly PropertyInfo mProperty;
        private readonly UnitsAttribute mUnits;
        #endregion

        #region Constructors
        public UIPropertyInfo(UIObject obj, PropertyInfo property)
        {
            mObject = obj;
            mProperty = property;
            mUnits = property.PropertyType == typeof(double) ? property.GetCustomAttribute<UnitsAttribute>() : null;
        }

        /// <summary>
        /// A row for each public property the object's class adds to UIObject, visible or not. A
        /// property holding another UIObject (a part, such as a location) gives that object's rows
        /// in its place, when the owner shows the part.
        /// </summary>
        public static IEnumerable<IXRARIXPropertyInfo> Rows(UIObject obj)
        {
            var properties = obj.GetType()
                                .GetProperties(BindingFlags.Public | BindingFlags.Instance)
                                .Where(p => p.DeclaringType != typeof(UIObject) && p.GetGetMethod() != null && p.GetIndexParameters().Length == 0);
            foreach (var property in properties)
            {
                if (!typeof(UIObject).IsAssignableFrom(property.PropertyType))
                {
                    yield return new UIPropertyInfo(obj, property);
                }
                else if (property.GetValue(obj) is UIObject part && obj.Visible(property.Name, obj.Category(property.Name)))
                {
                    foreach (var row in part.BrowsableProperties())
                    {
                        yield return row;
                    }
                }
            }
        }
        #endregion

        #region Description
        public string ID => mProperty.Name;
        public string DisplayName => mObject.DisplayName(ID);
        public string Description => mObject.Description(ID);
        public string Category => mObject.Category(ID);
        public Type PropertyType => mProperty.PropertyType;

        public bool IsVisible => mObject.Visible(ID, Category);
        public bool IsPropertyReadOnly => mObject.IsPropertyReadOnly(ID);
        public bool IsDialogControl => mProperty.GetCustomAttribute<DialogControlAttribute>() != null;
        public bool IsStringComboBox => mProperty.GetCustomAttribute<StringComboBoxAttribute>() != null;
        public bool HasUnits => mUnits != null;
        public string UnitLabel => HasUnits ? Unit.showUnit(mUnits.Unit) : null;
        public IntValueRange IntRange => mProperty.GetCustomAttribute<IntValueRange>();

        /// <summary>
        /// For an enum: the object's texts for its values, or else every value by its nice name.
        /// </summary>
        public IReadOnlyDictionary<string, Enum> DropDownOptions =>
            !PropertyType.IsEnum ? null
            : mObject.EnumConverter(ID) ?? Enum.GetValues(PropertyType).Cast<Enum>().ToDictionary(e => e.GetNiceName(), e => e);

        public IReadOnlyList<string> StringDropDownOptions => IsStringComboBox ? mObject.StringDropDownOptions(ID) : null;

        /// <summary>
        /// The same property of another object of the same kind, as when several are selected.
        /// </summary>
        public bool IsSameProperty(IXRARIXPropertyInfo otherProp)
        {
            return otherProp is UIPropertyInfo other && other.ID == ID && other.PropertyType == PropertyType;
        }
        #endregion

        #region Values
        /// <summary>
        /// The value as the inspector shows it, without the unit (UnitLabel follows it).
        /// </summary>
        public object GetValue() => mObject.DisplayValue(ID, false);

        public object GetRawValue() => mProperty.GetValue(mObject);

        /// <summary>
        /// The BooleanText of a bool property's value, or null for other properties.
        /// </summary>
        public string DisplayBoolean() => PropertyType == typeof(bool) ? mObject.DisplayValue(ID, true) : null;

        public void ShowDialog()
        {
            mObject.ShowDialog(ID);
        }

        /// <summary>
        /// Reads a typed number: a value with Units in the display unit (or with a unit of its own
        /// after the number) as the base unit, within the attribute's range; an int within its
        /// IntValueRange. The error is null when the text could be read.
        /// </summary>
        public double Parse(string var, out string error)
        {
            error = null;
            if (HasUnits)
            {
                double value = Unit.parse(mUnits.Unit, var, out ETUnitError unitError, mUnits.Range, mUnits.Minimum, mUnits.Maximum);
                error = UnitErrorText(unitError, var);
                return error == null ? value : 0;
            }

            if (PropertyType == typeof(int))
            {
                if (!int.TryParse(var, NumberStyles.Integer | NumberStyles.AllowThousands, CultureInfo.CurrentCulture, out int number))
                {
                    error = string.Format("'{0}' is not a whole number.", var);
                    return 0;
                }
                var range = IntRange;
                if (range != null && (number < range.Minimum || number > range.Maximum))
                {
                    error = string.Format("{0} must be from {1} to {2}.", DisplayName, range.Minimum, range.Maximum);
                    return 0;
                }
                return number;
            }

            if (PropertyType == typeof(double) && double.TryParse(var, NumberStyles.Float | NumberStyles.AllowThousands, CultureInfo.CurrentCulture, out double plain))
            {
                return plain;
            }

            error = string.Format("'{0}' is not a number.", var);
            return 0;
        }

        private string UnitErrorText(ETUnitError unitError, string text)
        {
            switch (unitError)
            {
                case ETUnitError.NO_UNIT_ERROR:
                    return null;
                case ETUnitError.NOT_A_NUMBER_ERROR:
                    return string.Format("'{0}' is not a number.", text);
                case ETUnitError.UNKNOWN_UNIT_ERROR:
                    return string.Format("'{0}' has a unit {1} can't be given in.", text, DisplayName);
                default:
                    switch (mUnits.Range)
                    {
                        case ETUnitRange.POSITIVE_VALUE:
                            return DisplayName + " must be greater than zero.";
                        case ETUnitRange.NOT_NEGATIVE_VALUE:
                            return DisplayName + " can't be negative.";
                        case ETUnitRange.NOT_ZERO_VALUE:
                            return DisplayName + " can't be zero.";
                        default:
                            return string.Format("{0} must be from {1} to {2}.", DisplayName,
                                                 Unit.ShowWithUnit(mUnits.Minimum, mUnits.Unit), Unit.ShowWithUnit(mUnits.Maximum, mUnits.Unit));
                    }
            }
        }

        /// <summary>
        /// Writes the value through the property's setter. Text is read as the property's type: a
        /// number through Parse (so a value with Units arrives in the base unit), an enum by its
        /// drop-down text, a bool by its BooleanText. Text that can't be read throws.
        /// </summary>
        public void SetValue(object value)
        {
            if (value is string text && PropertyType != typeof(string))
            {
                value = FromText(text);
            }
            mProperty.SetValue(mObject, value);
        }

        private object FromText(string text)
        {
            if (PropertyType.IsEnum)
            {
                return DropDownOptions.TryGetValue(text, out Enum option) ? option : Enum.Parse(PropertyType, text, true);
            }
            if (PropertyType == typeof(bool))
            {
                var words = mProperty.GetCustomAttribute<BooleanTextAttribute>();
                return words != null ? text == words.TrueText : bool.Parse(text);
            }

            double number = Parse(text, out string error);
            if (error != null)
            {
                throw new ArgumentException(error);
            }
            return PropertyType == typeof(int) ? (object)(int)number : number;
        }
        #endregion
    }
}
