using System;
using System.Collections.Generic;
using System.ComponentModel;
using System.Linq;
using System.Reflection;

namespace IXRARIX.Core.Utility
{
    /// <summary>
    /// Reads the browsable properties of a type and their categories, as the reports list them.
    /// </summary>
    public static class ReflectionUtility
    {
        /// <summary>
        /// The public instance properties not marked [Browsable(false)], in declaration order.
        /// </summary>
        public static IEnumerable<PropertyInfo> BrowsableProperties(Type type) =>
            type.GetProperties(BindingFlags.Public | BindingFlags.Instance)
                .Where(p => p.GetCustomAttribute<BrowsableAttribute>()?.Browsable ?? true);

        /// <summary>
        /// The property's Category attribute, or the default category ("Misc") without one.
        /// </summary>
        public static string PropertyCategory(PropertyInfo property) =>
            (property.GetCustomAttribute<CategoryAttribute>() ?? CategoryAttribute.Default).Category;
    }
}
