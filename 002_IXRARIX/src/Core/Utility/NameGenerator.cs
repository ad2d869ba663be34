using System;
using System.Collections.Generic;

namespace IXRARIX.Core.Utility
{
    /// <summary>
    /// Makes a name that no other object has yet by adding a number to a base name.
    /// </summary>
    public static class NameGenerator
    {
        /// <summary>
        /// The base name while it is free, else the format filled with the first number from
        /// first on whose result is free.
        /// </summary>
        public static string Generate(string baseName, string format, Func<string, bool> isFree, int first)
        {
            if (isFree(baseName))
            {
                return baseName;
            }
            for (int i = first; ; i++)
            {
                string name = string.Format(format, i);
                if (isFree(name))
                {
                    return name;
                }
            }
        }

        /// <summary>
        /// The base name while no existing name matches it (unless a number is always wanted),
        /// else the base name, a space and the first number from 1 on that makes it unique.
        /// </summary>
        public static string Generate(string baseName, IEnumerable<string> existingNames, bool ignoreCase, bool alwaysAddNumber)
        {
            var names = new HashSet<string>(existingNames, ignoreCase ? StringComparer.OrdinalIgnoreCase : StringComparer.Ordinal);
            if (!alwaysAddNumber && !names.Contains(baseName))
            {
                return baseName;
            }
            return Generate(baseName + " 1", baseName + " {0}", s => !names.Contains(s), 2);
        }
    }
}
