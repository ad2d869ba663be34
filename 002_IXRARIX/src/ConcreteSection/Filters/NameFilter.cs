using System;
using System.IO;
using System.Linq;
using System.Text.RegularExpressions;

namespace IXRARIX.ConcreteSection.Filters
{
    /// <summary>
    /// Which objects a filter shows by name. The filter text is a comma-separated list of name
    /// prefixes: "A, B" shows the names starting with A or B; a leading "!" hides them instead
    /// ("!C, D" hides the names starting with C or D); a leading "@" takes the rest as a regular
    /// expression the name must match. Empty text shows everything, and so does an expression
    /// that does not parse. Names are compared without regard to case.
    /// </summary>
    public class NameFilter
    {
        private string[] mPrefixes = new string[0];
        private bool mExclude;
        private Regex mExpression;

        public NameFilter()
        {
            FilterString = "";
        }

        public string FilterString { get; private set; }

        public void SetFilter(string filter)
        {
            FilterString = filter ?? "";
            mPrefixes = new string[0];
            mExclude = false;
            mExpression = null;
            string text = FilterString.Trim();
            if (text.StartsWith("@"))
            {
                try
                {
                    mExpression = new Regex(text.Substring(1), RegexOptions.IgnoreCase);
                }
                catch (ArgumentException)
                {
                    mExpression = null;
                }
                return;
            }
            if (text.StartsWith("!"))
            {
                mExclude = true;
                text = text.Substring(1);
            }
            mPrefixes = text.Split(',').Select(p => p.Trim()).Where(p => p.Length > 0).ToArray();
        }

        public bool IsMatch(string name)
        {
            name = name ?? "";
            if (mExpression != null) return mExpression.IsMatch(name);
            if (mPrefixes.Length == 0) return true;
            bool listed = mPrefixes.Any(p => name.StartsWith(p, StringComparison.OrdinalIgnoreCase));
            return mExclude ? !listed : listed;
        }

        /// <summary>
        /// The filter is stored as its text.
        /// </summary>
        public void Write(BinaryWriter stream)
        {
            stream.Write(FilterString);
        }

        public void Read(BinaryReader stream)
        {
            SetFilter(stream.ReadString());
        }
    }
}
