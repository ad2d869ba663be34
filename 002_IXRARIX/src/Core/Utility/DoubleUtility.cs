using System;
using System.Collections.Generic;
using System.Globalization;
using System.Linq;

namespace IXRARIX.Core.Utility
{
    /// <summary>
    /// Comparisons of doubles within a tolerance, and small numeric helpers.
    /// </summary>
    public static class DoubleUtility
    {
        /// <summary>
        /// Default absolute tolerance for comparisons.
        /// </summary>
        public const double Tolerance = 1e-9;

        /// <summary>
        /// Compares doubles with the default tolerance.
        /// </summary>
        public static readonly IEqualityComparer<double> EqualityComparer = new ToleranceComparer(Tolerance);

        public static bool Equals(double a, double b) => EqualsWithTolerance(a, b, Tolerance);

        public static bool EqualsWithTolerance(double a, double b, double tolerance) => Math.Abs(a - b) <= tolerance;

        public static bool IsZero(this double value) => IsZeroWithTolerance(value, Tolerance);

        public static bool IsZeroWithTolerance(double value, double tolerance) => Math.Abs(value) <= tolerance;

        public static bool NotZero(this double value) => !IsZero(value);

        public static bool NotZeroWithTolerance(double value, double tolerance) => !IsZeroWithTolerance(value, tolerance);

        public static bool IsNanOrInfinity(double value) => double.IsNaN(value) || double.IsInfinity(value);

        public static double ToRadians(double degrees) => degrees * Math.PI / 180.0;

        public static double Min(IEnumerable<double> values) => values.Min();

        /// <summary>
        /// Clamps value to the range [min, max].
        /// </summary>
        public static double Bound(double value, double min, double max) => Math.Max(min, Math.Min(max, value));

        /// <summary>
        /// Moves value into the range [min, max].
        /// </summary>
        public static void CorrectForRangeAlways(ref double value, double min, double max)
        {
            value = Bound(value, min, max);
        }

        /// <summary>
        /// Parses an invariant-culture number; null when the text is not one.
        /// </summary>
        public static double? TryParse(this string text)
        {
            return double.TryParse(text, NumberStyles.Float, CultureInfo.InvariantCulture, out double value) ? value : (double?)null;
        }

        /// <summary>
        /// Finds a root of func between start and end by bisection, to the given tolerance on the argument.
        /// The function should change sign over the interval; otherwise the end nearer to zero is returned.
        /// </summary>
        public static double IntervalHalving(double start, double end, Func<double, double> func, double tolerance)
        {
            double a = start, b = end;
            double fa = func(a);
            if (fa == 0.0)
            {
                return a;
            }
            double fb = func(b);
            if (fb == 0.0)
            {
                return b;
            }
            if (Math.Sign(fa) == Math.Sign(fb))
            {
                return Math.Abs(fa) < Math.Abs(fb) ? a : b;
            }
            while (Math.Abs(b - a) > tolerance)
            {
                double m = 0.5 * (a + b);
                double fm = func(m);
                if (fm == 0.0)
                {
                    return m;
                }
                if (Math.Sign(fm) == Math.Sign(fa))
                {
                    a = m;
                    fa = fm;
                }
                else
                {
                    b = m;
                }
            }
            return 0.5 * (a + b);
        }

        private sealed class ToleranceComparer : IEqualityComparer<double>
        {
            private readonly double mTolerance;

            public ToleranceComparer(double tolerance)
            {
                mTolerance = tolerance;
            }

            public bool Equals(double x, double y) => EqualsWithTolerance(x, y, mTolerance);

            // Values within the tolerance must hash alike, so all hash together and Equals decides.
            public int GetHashCode(double obj) => 0;
        }
    }
}
