using System;

namespace IXRARIX.Core.Utility.Reflection
{
    /// <summary>
    /// The values an int property may take, both limits included. Inspectors read it from the
    /// property (the type name has no Attribute suffix because property infos hand it out as a value).
    /// </summary>
    [AttributeUsage(AttributeTargets.Property)]
    public sealed class IntValueRange : Attribute
    {
        public IntValueRange(int maximum, int minimum)
        {
            Maximum = maximum;
            Minimum = minimum;
        }

        /// <summary>
        /// One limit: the minimum, or the maximum when isMaximum is true.
        /// </summary>
        public IntValueRange(int limit, bool isMaximum = false)
        {
            Minimum = isMaximum ? int.MinValue : limit;
            Maximum = isMaximum ? limit : int.MaxValue;
        }

        public int Minimum { get; }
        public int Maximum { get; }
    }
}
