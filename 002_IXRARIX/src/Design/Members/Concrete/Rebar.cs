using System;
using System.Collections.Generic;
using System.Linq;
using IXRARIX.Core.Utility;

namespace IXRARIX.Design.Members.Concrete
{
    /// <summary>
    /// Nominal bar diameters, in inches: ASTM A615 for the imperial sizes, CSA G30.18 for the
    /// metric ones.
    /// </summary>
    public static class Rebar
    {
        private static readonly Dictionary<RebarSize, double> sDiameters = new Dictionary<RebarSize, double>
        {
            { RebarSize.REBAR_3, 0.375 }, { RebarSize.REBAR_4, 0.500 }, { RebarSize.REBAR_5, 0.625 },
            { RebarSize.REBAR_6, 0.750 }, { RebarSize.REBAR_7, 0.875 }, { RebarSize.REBAR_8, 1.000 },
            { RebarSize.REBAR_9, 1.128 }, { RebarSize.REBAR_10, 1.270 }, { RebarSize.REBAR_11, 1.410 },
            { RebarSize.REBAR_14, 1.693 }, { RebarSize.REBAR_18, 2.257 },
            { RebarSize.REBAR_10M, 11.3 / 25.4 }, { RebarSize.REBAR_15M, 16.0 / 25.4 }, { RebarSize.REBAR_20M, 19.5 / 25.4 },
            { RebarSize.REBAR_25M, 25.2 / 25.4 }, { RebarSize.REBAR_30M, 29.9 / 25.4 }, { RebarSize.REBAR_35M, 35.7 / 25.4 },
            { RebarSize.REBAR_45M, 43.7 / 25.4 }, { RebarSize.REBAR_55M, 56.4 / 25.4 },
        };

        public static double RebarDiameter(RebarSize size) => sDiameters[size];

        /// <summary>
        /// "#8", "25M".
        /// </summary>
        public static string RebarSizeName(RebarSize size) => size.GetNiceName();

        /// <summary>
        /// The sizes of one system by name ("25M", "#8"), for the size drop-downs.
        /// </summary>
        public static readonly IReadOnlyDictionary<string, Enum> MetricSizeMap = SizeMap(IsMetric);
        public static readonly IReadOnlyDictionary<string, Enum> ImperialSizeMap = SizeMap(s => !IsMetric(s));

        private static IReadOnlyDictionary<string, Enum> SizeMap(Func<RebarSize, bool> inSystem) =>
            sDiameters.Keys.Where(inSystem).ToDictionary(RebarSizeName, s => (Enum)s);

        private static bool IsMetric(RebarSize size) => size >= RebarSize.REBAR_10M;

        /// <summary>
        /// The metric bar nearest in diameter; a metric size is kept.
        /// </summary>
        public static RebarSize ClosestMetricRebar(RebarSize size) => Closest(size, IsMetric);

        /// <summary>
        /// The imperial bar nearest in diameter; an imperial size is kept.
        /// </summary>
        public static RebarSize ClosestUSRebar(RebarSize size) => Closest(size, s => !IsMetric(s));

        private static RebarSize Closest(RebarSize size, Func<RebarSize, bool> inSystem)
        {
            return sDiameters.Keys.Where(inSystem).OrderBy(s => Math.Abs(sDiameters[s] - sDiameters[size])).First();
        }
    }
}
