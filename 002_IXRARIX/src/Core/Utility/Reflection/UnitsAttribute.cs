using System;
using IXRARIX.Core.Units;

namespace IXRARIX.Core.Utility.Reflection
{
    /// <summary>
    /// Tags a double property with the physical quantity it holds, so it is shown and typed in the
    /// current display unit, and with the values it may take (minimum and maximum in internal units).
    /// </summary>
    [AttributeUsage(AttributeTargets.Property | AttributeTargets.Field)]
    public sealed class UnitsAttribute : Attribute
    {
        public UnitsAttribute(ETUnit unit)
            : this(unit, ETUnitRange.ANY_VALUE)
        {
        }

        public UnitsAttribute(ETUnit unit, ETUnitRange range)
            : this(unit, range, double.MinValue, double.MaxValue)
        {
        }

        public UnitsAttribute(ETUnit unit, ETUnitRange range, double minimum, double maximum)
        {
            Unit = unit;
            Range = range;
            Minimum = minimum;
            Maximum = maximum;
        }

        public ETUnit Unit { get; }
        public ETUnitRange Range { get; }
        public double Minimum { get; }
        public double Maximum { get; }
    }
}
