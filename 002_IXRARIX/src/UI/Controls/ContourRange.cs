using System;
using System.Collections.Generic;

namespace IXRARIX.UI.Controls
{
    /// <summary>
    /// The scale of a colour contour bar, apart from its colours: the range of the results, where
    /// the four colours of the bar stand along it, and the values at its band edges.
    /// </summary>
    /// <remarks>
    /// The four colours stand evenly at 0, 1/3, 2/3 and 1 of the bar. With a minimum tension
    /// share and a range across zero, the bar splits at zero instead: the first two colours run
    /// from the smallest value to zero, the last two from zero to the largest, and the part above
    /// zero takes at least that share of the bar so a small tension still shows. With band steps
    /// the bar is that many flat bands; without, a smooth gradient labelled at four equal steps.
    /// </remarks>
    public class ContourRange
    {
        private const int CONTINUOUS_LABEL_STEPS = 4;

        public ContourRange(double rangeStart, double rangeEnd, int bandSteps, double? minTension)
        {
            RangeStart = rangeStart;
            RangeEnd = rangeEnd;
            BandSteps = Math.Max(0, bandSteps);

            double zero = Width > 0 ? (0 - rangeStart) / Width : 0;
            if (minTension.HasValue && rangeStart < 0 && rangeEnd > 0)
            {
                zero = Math.Min(zero, 1 - minTension.Value);
                StopOffsets = new[] { 0, zero, zero, 1 };
            }
            else
            {
                StopOffsets = new[] { 0, 1.0 / 3, 2.0 / 3, 1 };
            }

            int steps = BandSteps > 0 ? BandSteps : CONTINUOUS_LABEL_STEPS;
            var edges = new double[steps + 1];
            for (int i = 0; i <= steps; i++)
            {
                edges[i] = rangeStart + Width * i / steps;
            }
            BandEdges = edges;
        }

        public double RangeStart { get; }

        public double RangeEnd { get; }

        public double Width => RangeEnd - RangeStart;

        /// <summary>
        /// Zero for a smooth gradient.
        /// </summary>
        public int BandSteps { get; }

        /// <summary>
        /// Where each of the four colours stands along the bar, from 0 to 1.
        /// </summary>
        public IReadOnlyList<double> StopOffsets { get; }

        /// <summary>
        /// The values at the edges of the bands (at the labels of a smooth bar), first to last.
        /// </summary>
        public IReadOnlyList<double> BandEdges { get; }

        /// <summary>
        /// Where a value stands along the bar, 0 at the start and 1 at the end; the value itself
        /// when the range has no width.
        /// </summary>
        public double Normalize(double value)
        {
            return Width > 0 ? (value - RangeStart) / Width : value;
        }

        /// <summary>
        /// Where the colour of a point of the bar is taken: the point itself on a smooth bar, the
        /// middle of its band on a banded one.
        /// </summary>
        public double ColorOffset(double offset)
        {
            if (BandSteps <= 0) return offset;
            int band = Math.Min(BandSteps - 1, Math.Max(0, (int)Math.Floor(offset * BandSteps)));
            return (band + 0.5) / BandSteps;
        }
    }
}
