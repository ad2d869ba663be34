/*
 * Splits load labels of the form "Name (value)" into name and value text, and parses the value as
 * a positive pressure.
 */
using System;
using System.Collections.Generic;
using IXRARIX.Core.Units;

namespace IXRARIX.UI.Dialogs.LoadHelper
{
    public static class LoadHelpers
    {
        public static double LoadValue(string load)
        {
            string strNum = stripLoadValue(load);
            double num = 0;
            ETUnitError err = ETUnitError.NO_UNIT_ERROR;
            // Any reported parse error yields 0 instead of the parsed number.
            num = IXRARIX.Core.Units.Unit.parse(ETUnit.PRESSURE_UNIT, strNum, out err, ETUnitRange.POSITIVE_VALUE);
            if (err == ETUnitError.NO_UNIT_ERROR)
                return num;
            else
                return 0;
        }

        public static string stripLoadName(string fullText)
        {
            // Removes the first two characters only when the text starts with " (".
            string prefix = " (";
            if (fullText.StartsWith(prefix, StringComparison.Ordinal))
                fullText = fullText.Remove(0, prefix.Length);
            // Cuts from one character before the last '(', so "Dead (2.4 kPa)" gives "Dead"; a '('
            // at position 0 is left in place.
            int index = fullText.LastIndexOf('(');
            if (index > 0)
                return fullText.Remove(index - 1);

            return fullText;
        }

 
        public static string stripLoadValue(string fullText)
        {
            // Takes the text inside the last parentheses, so "Dead (2.4 kPa)" gives "2.4 kPa";
            // returns empty when either bracket is missing or they are out of order.
            int index = fullText.LastIndexOf('(');
            int index2 = fullText.LastIndexOf(')');
            if (index > 0 && index2 > index)
                return fullText.Substring(index + 1, index2 - index - 1);
            return "";
        }
    }
}
