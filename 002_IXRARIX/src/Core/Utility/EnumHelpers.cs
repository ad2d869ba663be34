using System;
using System.Collections.Generic;
using System.ComponentModel;
using System.Linq;
using System.Reflection;

namespace IXRARIX.Core.Utility
{
    /// <summary>
    /// Lists and names of enum values.
    /// </summary>
    public static class EnumHelpers
    {
        /// <summary>
        /// All values of the enum in declaration order, listed on first use.
        /// </summary>
        public static Lazy<IReadOnlyList<T>> BuildLazyCollection<T>() where T : struct, Enum =>
            new Lazy<IReadOnlyList<T>>(() => Enum.GetValues(typeof(T)).Cast<T>().ToList());

        /// <summary>
        /// The value's Description attribute, or else its name split into words ("PolarX" gives "Polar X").
        /// </summary>
        public static string GetNiceName(this Enum value)
        {
            string name = value.ToString();
            var description = value.GetType().GetField(name)?.GetCustomAttribute<DescriptionAttribute>();
            return description?.Description ?? StringHelpers.SplitCamelCase(name);
        }
    }
}
