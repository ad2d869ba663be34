using System;
using System.Collections.Generic;
using System.ComponentModel;
using System.Linq;
using System.Reflection;
using IXRARIX.Core.Units;
using IXRARIX.Core.Utility.Reflection;

namespace IXRARIX.Data
{
    /// <summary>
    /// Base of the objects the property inspector shows. The inspector asks, property by property,
    /// how to name, describe, group, show and edit it; by default the answers come from the
    /// property's attributes (DisplayName, Description, Category, Browsable, Units, BooleanText)
    /// and derived classes override them where a rule depends on the object's state.
    /// </summary>
    public abstract class UIObject : INotifyPropertyChanged
    {
        /// <summary>
        /// Enter in an inspector row moves on to the next row, as Tab does.
        /// </summary>
        public static readonly Preferences.BoolPreference TreatEnterAsTab =
            new Preferences.BoolPreference("Enter Moves to Next Field", true, Preferences.BoolPreference.Display.YesNo);

        #region Property rules

        /// <summary>
        /// Shown unless the property is marked [Browsable(false)].
        /// </summary>
        public virtual bool Visible(string propertyName, string categoryName)
        {
            return GetProperty(propertyName)?.GetCustomAttribute<BrowsableAttribute>()?.Browsable ?? true;
        }

        /// <summary>
        /// A property without a public setter can't be edited.
        /// </summary>
        public virtual bool IsPropertyReadOnly(string propertyName)
        {
            return GetProperty(propertyName)?.GetSetMethod() == null;
        }

        public virtual string DisplayName(string propertyName)
        {
            return GetProperty(propertyName)?.GetCustomAttribute<DisplayNameAttribute>()?.DisplayName ?? propertyName;
        }

        public virtual string Description(string propertyName)
        {
            return GetProperty(propertyName)?.GetCustomAttribute<DescriptionAttribute>()?.Description ?? string.Empty;
        }

        public virtual string Category(string propertyName)
        {
            return GetProperty(propertyName)?.GetCustomAttribute<CategoryAttribute>()?.Category ?? CategoryAttribute.Default.Category;
        }

        public virtual bool CategoryStartsExpanded(string categoryName)
        {
            return true;
        }

        /// <summary>
        /// Display texts of the values of an enum property, or null to show the enum names.
        /// </summary>
        public virtual IReadOnlyDictionary<string, System.Enum> EnumConverter(string propertyName)
        {
            return null;
        }

        /// <summary>
        /// The choices of a string property edited with a drop-down, or null when it is typed.
        /// </summary>
        public virtual IReadOnlyList<string> StringDropDownOptions(string propertyName)
        {
            return null;
        }

        /// <summary>
        /// Opens the editor dialog of a property that is edited in a dialog.
        /// </summary>
        public virtual void ShowDialog(string propertyName)
        {
        }

        /// <summary>
        /// The rows the inspector shows for this object: by default one for each of its public
        /// properties (UIPropertyInfo); the inspector keeps the visible ones.
        /// </summary>
        public virtual IEnumerable<IXRARIXPropertyInfo> BrowsableProperties()
        {
            return UIPropertyInfo.Rows(this);
        }

        /// <summary>
        /// Null when the values can be used, otherwise a message for the user.
        /// </summary>
        public virtual string IsValid()
        {
            return null;
        }

        /// <summary>
        /// An EnumConverter map built on first use: each value under the name given for it.
        /// </summary>
        public static Lazy<IReadOnlyDictionary<string, System.Enum>> MakeLazyMap<T>(IEnumerable<T> values, Func<T, string> name) where T : System.Enum
        {
            return new Lazy<IReadOnlyDictionary<string, System.Enum>>(() => values.ToDictionary(name, v => (System.Enum)v));
        }
        #endregion

        #region Values

        protected PropertyInfo GetProperty(string propertyName)
        {
            return GetType().GetProperty(propertyName, BindingFlags.Public | BindingFlags.Instance);
        }

        protected object GetRawValue(string propertyName)
        {
            return GetProperty(propertyName)?.GetValue(this);
        }

        /// <summary>
        /// Values are written in the nice format with the unit's own number of digits.
        /// </summary>
        protected virtual void GetFormat(string propertyName, PropertyInfo propertyInfo, out ETUnitFormat format, out int significantFigures)
        {
            format = ETUnitFormat.NICE_UNIT;
            significantFigures = -1;
        }

        /// <summary>
        /// The text the inspector shows: a double with a Units attribute in the current display
        /// unit, a bool with its BooleanText, an enum through EnumConverter.
        /// </summary>
        public virtual string DisplayValue(string propertyName, bool showUnit)
        {
            var propertyInfo = GetProperty(propertyName);
            var value = propertyInfo?.GetValue(this);
            switch (value)
            {
                case null:
                    return string.Empty;
                case double d when propertyInfo.GetCustomAttribute<UnitsAttribute>() is UnitsAttribute units:
                    GetFormat(propertyName, propertyInfo, out var format, out var digits);
                    return Unit.show(units.Unit, d, format, digits, showUnit ? ETShowUnit.SHOW_UNIT : ETShowUnit.NO_UNIT);
                case bool b when propertyInfo.GetCustomAttribute<BooleanTextAttribute>() is BooleanTextAttribute text:
                    return b ? text.TrueText : text.FalseText;
                case System.Enum e when EnumConverter(propertyName) is IReadOnlyDictionary<string, System.Enum> names:
                    return names.FirstOrDefault(n => Equals(n.Value, e)).Key ?? e.ToString();
                default:
                    return value.ToString();
            }
        }

        #endregion

        #region Notification

        public event PropertyChangedEventHandler PropertyChanged;

        protected virtual void OnPropertyChanged(string propertyName)
        {
            PropertyChanged?.Invoke(this, new PropertyChangedEventArgs(propertyName));
        }

        /// <summary>
        /// Set by the inspector showing this object; called when the set of categories or
        /// properties to show has changed.
        /// </summary>
        public Action CategoriesInvalid { get; set; }

        protected void InvalidateCategories()
        {
            CategoriesInvalid?.Invoke();
        }

        #endregion
    }
}
