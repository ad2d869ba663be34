using System;
using System.Collections.Generic;
using System.Linq;
using System.Text.RegularExpressions;

namespace IXRARIX.Data
{
    /// <summary>
    /// Compares object names. A whole-word match compares the names as they are; otherwise the
    /// names are compared with their outer white space trimmed and inner runs of white space taken
    /// as one space, so "Dead  Load " matches "Dead Load". Case is ignored when asked.
    /// </summary>
    public class NameComparer
    {
        private readonly HashSet<string> mNames;

        /// <summary>
        /// Holds a set of names to test new names against; the names are kept in loose form, and
        /// also in lower case when ignoreCase is set.
        /// </summary>
        public NameComparer(IEnumerable<string> names, bool ignoreCase)
        {
            mNames = new HashSet<string>(names.Select(n => Key(n, ignoreCase, false)));
        }

        public bool Contains(string name, bool ignoreCase) => mNames.Contains(Key(name, ignoreCase, false));

        public void Add(string name, bool ignoreCase) => mNames.Add(Key(name, ignoreCase, false));

        public static bool AreEqual(string a, string b, bool ignoreCase, bool matchWholeWord)
        {
            if (a == null || b == null)
                return a == b;
            return Key(a, ignoreCase, matchWholeWord) == Key(b, ignoreCase, matchWholeWord);
        }

        public static bool AreEqual(IBaseData obj, string name, bool ignoreCase = true, bool matchWholeWord = true)
            => obj != null && AreEqual(obj.Name, name, ignoreCase, matchWholeWord);

        /// <summary>
        /// True when name would equal one of names.
        /// </summary>
        public static bool WouldDuplicate(IEnumerable<string> names, string name, bool ignoreCase, bool matchWholeWord)
            => names.Any(n => AreEqual(n, name, ignoreCase, matchWholeWord));

        private static string Key(string name, bool ignoreCase, bool matchWholeWord)
        {
            var key = name ?? string.Empty;
            if (!matchWholeWord)
                key = Regex.Replace(key.Trim(), @"\s+", " ");
            return ignoreCase ? key.ToLowerInvariant() : key;
        }
    }
}
