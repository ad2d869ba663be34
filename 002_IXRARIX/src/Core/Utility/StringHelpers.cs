using System;
using System.Collections.Generic;
using System.Security.Cryptography;
using System.Text;
using System.Text.RegularExpressions;

namespace IXRARIX.Core.Utility
{
    /// <summary>
    /// Small string conversions.
    /// </summary>
    public static class StringHelpers
    {
        private static readonly Regex sLeadingInt = new Regex(@"^\s*[-+]?\d+");
        private static readonly Regex sWordStart = new Regex(@"(?<=[a-z0-9])(?=[A-Z])|(?<=[A-Z])(?=[A-Z][a-z])");

        /// <summary>
        /// Reads the integer at the start of the text, as C's atoi: leading blanks are skipped,
        /// reading stops at the first non-digit, and text without a number (or too large) gives 0.
        /// </summary>
        public static int atoi(string text)
        {
            var match = sLeadingInt.Match(text ?? "");
            return match.Success && int.TryParse(match.Value, out int value) ? value : 0;
        }

        /// <summary>
        /// "ToggleFindTool" becomes "Toggle Find Tool"; a run of capitals stays one word.
        /// </summary>
        public static string SplitCamelCase(this string text) => sWordStart.Replace(text, " ");

        /// <summary>
        /// The MD5 hash of the UTF-8 text, as 32 lower-case hex digits.
        /// </summary>
        public static string MD5Hash(string text) =>
            Convert.ToHexString(MD5.HashData(Encoding.UTF8.GetBytes(text))).ToLowerInvariant();

        public static string NullIfWhiteSpace(this string text) => string.IsNullOrWhiteSpace(text) ? null : text;

        public static string YesNoText(this bool value) => value ? "Yes" : "No";

        /// <summary>
        /// The lines joined by line breaks, each broken between words so no line is longer than
        /// width (a longer word keeps a line of its own).
        /// </summary>
        public static string WordWrap(this IEnumerable<string> lines, int width)
        {
            var builder = new StringBuilder();
            foreach (var line in lines)
            {
                int length = 0;
                foreach (var word in line.Split(' ', StringSplitOptions.RemoveEmptyEntries))
                {
                    if (length > 0 && length + 1 + word.Length > width)
                    {
                        builder.AppendLine();
                        length = 0;
                    }
                    else if (length > 0)
                    {
                        builder.Append(' ');
                        length++;
                    }
                    builder.Append(word);
                    length += word.Length;
                }
                builder.AppendLine();
            }
            return builder.ToString().TrimEnd();
        }
    }
}
