using System;
using System.Collections.Generic;
using System.Globalization;
using System.Linq;

namespace IXRARIX.Core.Utility
{
    /// <summary>
    /// Makes names that are not taken yet.
    /// </summary>
    public static class NameGenerator
    {
        /// <summary>
        /// The name itself when it is free, else the format (with {0} for a number) filled with the
        /// first number from start on that gives a free name.
        /// </summary>
        public static string Generate(string name, string format, Func<string, bool> isFree, int start)
        {
            if (isFree(name))
                return name;
            for (int i = start; ; i++)
            {
                string candidate = string.Format(CultureInfo.InvariantCulture, format, i);
                if (isFree(candidate))
                    return candidate;
            }
        }

        /// <summary>
        /// The base name followed by the number one past the highest one the existing names give
        /// it; the base name alone when it is free and a number is not asked for.
        /// </summary>
        public static string Generate(string baseName, IEnumerable<string> existingNames, bool ignoreCase, bool alwaysAddNumber)
        {
            StringComparison comparison = ignoreCase ? StringComparison.OrdinalIgnoreCase : StringComparison.Ordinal;
            var names = existingNames.Where(n => n != null).ToList();
            if (!alwaysAddNumber && !names.Any(n => string.Equals(n, baseName, comparison)))
                return baseName;
            int highest = 0;
            foreach (string name in names.Where(n => n.StartsWith(baseName, comparison)))
            {
                if (int.TryParse(name.Substring(baseName.Length).Trim(), NumberStyles.None, CultureInfo.InvariantCulture, out int number))
                    highest = Math.Max(highest, number);
            }
            return baseName + (highest + 1).ToString(CultureInfo.InvariantCulture);
        }
    }
}
