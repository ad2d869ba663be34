using System.Collections.Generic;
using System.Linq;

using IXRARIX.Core.Units;

namespace IXRARIX.Core.Engineering.Results
{
    /// <summary>
    /// The highest and lowest of a set of result values of one unit, shown as one value when
    /// they are the same.
    /// </summary>
    public class ResultRange
    {
        public ResultRange(double max, double min, ETUnit unit, string label)
        {
            Max = max;
            Min = min;
            Unit = unit;
            Label = label;
        }

        public ResultRange(double value, ETUnit unit, string label)
            : this(value, value, unit, label)
        {
        }

        public double Max { get; }

        public double Min { get; }

        public ETUnit Unit { get; }

        public string Label { get; }

        /// <summary>
        /// The range that holds all the ranges given; a single zero when there are none.
        /// </summary>
        public static ResultRange EnvelopeOrEmpty(IEnumerable<ResultRange> ranges, ETUnit unit)
        {
            var list = ranges.ToList();
            return list.Count == 0
                ? new ResultRange(0, unit, string.Empty)
                : new ResultRange(list.Max(r => r.Max), list.Min(r => r.Min), unit, string.Empty);
        }

        /// <summary>
        /// "min to max" in the current display unit, or the one value when min and max are equal;
        /// the unit, when asked for, comes once at the end.
        /// </summary>
        public string Show(ETUnitFormat format, int digits, ETShowUnit showUnit)
        {
            string max = Units.Unit.show(Unit, Max, format, digits, showUnit);
            if (Min == Max)
            {
                return max;
            }
            return Units.Unit.show(Unit, Min, format, digits, ETShowUnit.NO_UNIT) + " to " + max;
        }
    }
}
